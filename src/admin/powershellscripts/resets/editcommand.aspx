<%@ Page Language="VB" AutoEventWireup="false" Inherits="admin_powershellscripts_resets_editcommand" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <title>Edit Command</title>
    <asp:Literal ID="litHead" runat="server" />
    <script type="text/javascript">
        // Refreshes the editor's command grid after a save; opened in the editor's own window, goes back to it.
        function CloseWindow(saved) {
            if (!window.opener) {
                location.href = 'edittemplatescript.aspx' + location.search.replace(/&ScriptCommandID=\d+/, '');
                return;
            }
            if (saved) window.opener.__doPostBack('RadAjaxManager1', 'Rebind');
            window.close();
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
        <div class="paddingContainer" style="padding: 15px;">
            <div class="title">Edit Command</div>
            <div class="line" style="width: 260px;"></div>
            <br />
            <table style="padding: 0px; border: 0px;">
                <tr>
                    <td><strong>Command</strong></td>
                    <td><strong>Wait For Output</strong></td>
                    <td><strong>Comment</strong></td>
                </tr>
                <tr>
                    <td><asp:TextBox ID="TemplateCommand" runat="server" Width="280px" MaxLength="200" /></td>
                    <td><asp:TextBox ID="TemplateWaitForOutput" runat="server" Width="100px" MaxLength="200" /></td>
                    <td><asp:TextBox ID="TemplateComment" runat="server" Width="280px" MaxLength="200" /></td>
                </tr>
            </table>
            <div style="text-align: right; padding-top: 10px;">
                <asp:LinkButton ID="SaveButton" runat="server" CssClass="stLink2" Text="Save" />
                <a class="stLink2" href="javascript:CloseWindow(false);">Cancel</a>
            </div>
        </div>
    </form>
</body>
</html>
