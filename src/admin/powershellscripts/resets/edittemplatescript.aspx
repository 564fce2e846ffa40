<%@ Page Language="VB" AutoEventWireup="false" Inherits="admin_powershellscripts_resets_edittemplatescript" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-3.4.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8806.min.js"></script>
    <title></title>
    <asp:Literal ID="litHead" runat="server" />
    <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
        <script type="text/javascript" id="telerikClientEvents1">           
            function GridDeleteConfirmation(sender, args) {
                var menu = sender.get_parent();
                var grid = $find('RadGrid1');
                var masterTable = grid.get_masterTableView();
                var row = masterTable.get_dataItems()[args.get_itemIndexHierarchical()];                
                if (menu.get_id() == 'RadMenu1') {
                    args.set_cancel(!confirm("Are you sure you want to delete this command?"));
                }
                if (masterTable.get_dataItems().length == 1) { // delete last row
                    $find('RadAjaxManager1').ajaxRequest("Rebind");
                }
                else {
                    $find('RadAjaxManager1').ajaxRequest("Rebind");
                }
            }
            function GridDeleteConfirmation2(sender, args) {
                var menu = sender.get_parent();
                var grid = $find('RadGrid2');
                var masterTable = grid.get_masterTableView();
                var row = masterTable.get_dataItems()[args.get_itemIndexHierarchical()];
                if (menu.get_id() == 'RadMenu2') {
                    args.set_cancel(!confirm("Are you sure you want to delete this condition?"));
                }
                if (masterTable.get_dataItems().length == 1) { // delete last row
                    $find("<%= RadAjaxManager1.ClientID %>").ajaxRequest("Rebind");
                }
                else {
                    $find("<%= RadAjaxManager1.ClientID %>").ajaxRequest("Rebind");
                }
            }
            function OpenEditCommandWindow(ScriptCommandID) {
                var url = 'editcommand.aspx' + location.search + '&ScriptCommandID=' + ScriptCommandID;
                if (!window.open(url, 'EditCommand', 'width=800,height=260')) location.href = url; // pop-up blocked
            }
        </script>
    </telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600">
        </telerik:RadScriptManager>
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
            <AjaxSettings>
                <telerik:AjaxSetting AjaxControlID="RadAjaxManager1">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                    </UpdatedControls>
                </telerik:AjaxSetting>              
                <telerik:AjaxSetting AjaxControlID="SaveButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="SaveButton" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                 <telerik:AjaxSetting AjaxControlID="RadGrid1">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
            </AjaxSettings>
        </telerik:RadAjaxManager>
        <div id="outerPageContainer" class="outerPageContainer">
            <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
                <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
                    <div id="paddingContainer" class="paddingContainer">
                        <div class="title">
                            <asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-powershell-16.png" ImageAlign="Baseline" />&nbsp;Edit Password Reset Script</div>
                        <div class="line" style="width: 260px;"></div>
                        <br />
                            Please make changes to the script's settings as appropriate below, then click on the 'Save' button. Please refer to the Security Admininistrator's Manual for instructions for each of these tabs.                       
                            <br /><br />
                            <telerik:RadTabStrip ID="RadTabStrip1" CausesValidation="false" SelectedIndex="0" runat="server" Orientation="HorizontalTop" MultiPageID="RadMultiPage1" Skin="Metro" Width="1002px">
                                <Tabs>
                                    <telerik:RadTab Text="Script Details" />
                                    <telerik:RadTab Text="Commands to Execute" />
                                    <telerik:RadTab Text="Success and Error Conditions" />
                                </Tabs>
                            </telerik:RadTabStrip>

                            <telerik:RadMultiPage ID="RadMultiPage1" runat="server" SelectedIndex="0" CssClass="multiPage" Width="1000px">

                                <telerik:RadPageView ID="ScriptPage" runat="server">
                                    <div style="padding: 15px;">
                                        Please specify the Name and Description for the script.
                                        <br /><br />

                                       <table cellpadding="0" cellspacing="0" style="height: 100%;">
                                        <tr>
                                            <td>
                                                <table>
                                                    <tr>
                                                        <td>
                                                            <table cellpadding="0" cellspacing="0" style="height: 100%;">
                                                                <tr>
                                                                    <td style="height: 35px; width: 200px;">
                                                                        <asp:Label ID="Label1" runat="server" Text="Script Name : " /><span class="requiredField">*</span>
                                                                    </td>
                                                                    <td style="height: 35px;">
                                                                        <asp:TextBox ID="ScriptName" runat="server" Width="500px" MaxLength="100" />
                                                                    </td>
                                                                </tr>
                                                                <tr>
                                                                    <td style="height: 35px; width: 200px;">
                                                                        <asp:Label ID="Label3" runat="server" Text="Script Description : " /><span class="requiredField">*</span>
                                                                    </td>
                                                                    <td style="height: 35px;">
                                                                        <asp:TextBox ID="ScriptDescription" runat="server" Width="500px" MaxLength="300" />
                                                                    </td>
                                                                </tr>
                                                            </table>
                                                        </td>
                                                    </tr>
                                                </table>
                                            </td>
                                        </tr>
                                    </table>                          
                                </div>
                                </telerik:RadPageView>

                                 <telerik:RadPageView ID="CommandsPage" runat="server">
                                    <div style="padding: 15px;">

                                    Please specify your reset commands as appropriate, and reorder them in the order they need to be executed in.<br /><br />

                                    <table style="padding: 0px; border: 0px;">
                                        <tr>
                                            <td><strong>Command</strong></td>
                                            <td style="width: 10px;"></td>
                                            <td id="WFO_TD1" runat="server"><strong>Wait For Output</strong></td>
                                            <td id="WFO_TD2" runat="server" style="width: 10px;"></td>
                                            <td><strong>Comment</strong></td>
                                            <td style="width: 40px;"></td>
                                        </tr>
                                         <tr>
                                            <td><asp:TextBox ID="TemplateCommand" runat="server" Width="280px" MaxLength="200" AutoPostBack="false"/> </td>
                                            <td style="width: 10px;"></td>
                                            <td id="WFO_TD3" runat="server"><asp:TextBox ID="TemplateWaitForOutput" runat="server" Width="100px" MaxLength="200" AutoPostBack="false" Text="*"/></td>
                                            <td id="WFO_TD4" runat="server" style="width: 10px;"></td>
                                            <td><asp:TextBox ID="TemplateComment" runat="server" Width="280px" MaxLength="200" AutoPostBack="false" /></td>
                                            <td style="width: 40px;"><asp:LinkButton ID="AddButton" runat="server" CssClass="stLink2" CausesValidation="false">Add</asp:LinkButton></td>
                                        </tr>
                                    </table>
                                                                        
                                    <br />

                                     <telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="false" AllowSorting="true" Skin="Metro" AutoGenerateColumns="false" AllowColumnResize="True" PageSize="10" ShowStatusBar="true" EnableLinqExpressions="false" OnRowDrop="RadGrid_RowDrop">
                                        <MasterTableView DataKeyNames="ScriptCommandID,OrderIndex" ClientDataKeyNames="ScriptCommandID,OrderIndex" AllowFilteringByColumn="false">
                                            <PagerStyle Mode="Advanced" />
                                            <Columns>

                                                <telerik:GridTemplateColumn DataField="ScriptCommandID" UniqueName="ScriptCommandID" SortExpression="ScriptCommandID" HeaderText="ScriptCommandID" DataType="System.Int32" Visible="false">
                                                    <ItemTemplate>
                                                    <%# Eval("ScriptCommandID") %></ItemTemplate>
                                                    <ItemStyle />
                                                </telerik:GridTemplateColumn>

                                                <telerik:GridTemplateColumn UniqueName="ActionsColumn" HeaderText="Actions" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Left" HeaderStyle-Width="60px" ItemStyle-Width="60px" >
                                                    <ItemTemplate>
                                            <telerik:RadMenu ID="RadMenu1" runat="server" Skin="Metro" style="padding-left: 15px; z-index: 10;" CausesValidation="false" OnClientItemClicking="onGridMenuClicked" BorderColor="Transparent" BackColor="Transparent" ForeColor="Transparent" ClickToOpen="true" OnItemClick="RadMenu1_ItemClick">
                                                            <Items>
                                                                <telerik:RadMenuItem GroupSettings-OffsetY="2" GroupSettings-OffsetX="1" PostBack="false" Style="height:18px; margin-top: -2px; cursor: pointer;" ImageUrl="~/images/action3.png" 
                                                                    HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png" Value="RootMenu">                                                        
                                                                    <Items>
                                                                        <telerik:RadMenuItem Text="Edit Command" FocusedCssClass="BaseColor" ImageUrl="~/images/black-scripts-16.png" style="cursor: pointer;"></telerik:RadMenuItem>
                                                                        <telerik:RadMenuItem Text="Delete" FocusedCssClass="BaseColor" ImageUrl="~/images/black-delete-16.png" style="cursor: pointer;"></telerik:RadMenuItem>
                                                                    </Items>
                                                                </telerik:RadMenuItem>
                                                            </Items>
                                                            <CollapseAnimation Duration="1" />
                                                            <ExpandAnimation Duration="1" />
                                                        </telerik:RadMenu>
                                                        </ItemTemplate>
                                             </telerik:GridTemplateColumn>

                                                <telerik:GridDragDropColumn HeaderStyle-Width="65px" Visible="true" HeaderText="Order" />

                                                <telerik:GridTemplateColumn DataField="Command" UniqueName="Command" SortExpression="Command" HeaderText="Command" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" ItemStyle-Wrap="true">
                                                    <ItemTemplate>
                                                        <%# HttpUtility.HtmlEncode(Eval("Command")) %>
                                                </ItemTemplate>
                                                </telerik:GridTemplateColumn>

                                                <telerik:GridTemplateColumn DataField="WaitForOutput" UniqueName="WaitForOutput" SortExpression="WaitForOutput" HeaderText="Wait For Output" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" ItemStyle-Wrap="true">
                                                    <ItemTemplate>
                                                        <%# HttpUtility.HtmlEncode(Eval("WaitForOutput")) %>
                                                </ItemTemplate>
                                                </telerik:GridTemplateColumn>

                                                 <telerik:GridTemplateColumn DataField="Comment" UniqueName="Comment" SortExpression="Comment" HeaderText="Comment" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" ItemStyle-Wrap="true">
                                                    <ItemTemplate>
                                                        <%# HttpUtility.HtmlEncode(Eval("Comment")) %>
                                                </ItemTemplate>
                                                </telerik:GridTemplateColumn>

                                            </Columns>
                                        </MasterTableView>
                                        <GroupingSettings CaseSensitive="false" />
                                        <ClientSettings EnableRowHoverStyle="true" AllowRowsDragDrop="true">
                                            <Selecting AllowRowSelect="true" EnableDragToSelectRows="false" />
                                            <Resizing AllowResizeToFit="true" AllowColumnResize="true" AllowRowResize="false" ResizeGridOnColumnResize="false" ClipCellContentOnResize="false" EnableRealTimeResize="false" />
                                        </ClientSettings>
                                        <FilterMenu Skin="Metro" EnableTheming="true">                                           
                                            <CollapseAnimation Duration="200" Type="OutQuint" />
                                        </FilterMenu>
                                    </telerik:RadGrid>

                                    </div>
                                </telerik:RadPageView>

                                 <telerik:RadPageView ID="ConditionsPage" runat="server">
                                    <div style="padding: 15px;">
                                        The Templated Scripts provide error capturing for host connectivity, and you are also able to add your own Success and Error Condition checking for the execution of commands on the 'Commands to Execute' tab.
                                        <br /><br />
                                        Please refer to the Security Administrators guide for recommendations on specifying Success and Error Condition capturing.
                                        <br /><br />
                                        <table style="padding: 0px; border: 0px;">
                                        <tr>
                                            <td><strong>Result Type</strong></td>
                                            <td style="width: 10px;"></td>
                                            <td><strong>Results Match</strong></td>
                                            <td style="width: 40px;"></td>
                                        </tr>
                                         <tr>
                                            <td>
                                                <asp:RadioButtonList ID="ResultType" runat="server" RepeatDirection="Horizontal" AutoPostBack="true">
                                                    <asp:ListItem Value="Error Condition" Selected="True" Text="Error Condition" />
                                                    <asp:ListItem Value="Success Condition" Text="Success Condition" />
                                                </asp:RadioButtonList>   
                                            <td style="width: 10px;"></td>
                                            <td>
                                                <asp:TextBox ID="ResultsMatch" runat="server" Width="280px" MaxLength="100" AutoPostBack="false" /> </td>
                                            </td>
                                            <td style="width: 40px;"><asp:LinkButton ID="AddButton2" runat="server" CssClass="stLink2" CausesValidation="false">Add</asp:LinkButton></td>
                                        </tr>
                                    </table>

                                        <br />

                                     <telerik:RadGrid ID="RadGrid2" runat="server" AllowPaging="false" AllowSorting="true" Skin="Metro" AutoGenerateColumns="false" AllowColumnResize="True" PageSize="10" ShowStatusBar="true" EnableLinqExpressions="false">
                                        <MasterTableView DataKeyNames="ScriptConditionID" ClientDataKeyNames="ScriptConditionID" AllowFilteringByColumn="false">
                                            <PagerStyle Mode="Advanced" />
                                            <Columns>

                                                <telerik:GridTemplateColumn DataField="ScriptCommandID" UniqueName="ScriptCommandID" SortExpression="ScriptCommandID" HeaderText="ScriptCommandID" DataType="System.Int32" Visible="false">
                                                    <ItemTemplate>
                                                    <%# Eval("ScriptConditionID") %></ItemTemplate>
                                                    <ItemStyle />
                                                </telerik:GridTemplateColumn>

                                                <telerik:GridTemplateColumn UniqueName="ActionsColumn" HeaderText="Actions" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Left" HeaderStyle-Width="60px" ItemStyle-Width="60px" >
                                                    <ItemTemplate>
                                            <telerik:RadMenu ID="RadMenu2" runat="server" Skin="Metro" style="padding-left: 15px; z-index: 10;" CausesValidation="false" OnClientItemClicking="onGridMenu2Clicked" BorderColor="Transparent" BackColor="Transparent" ForeColor="Transparent" ClickToOpen="true" OnItemClick="RadMenu2_ItemClick">
                                                            <Items>
                                                                <telerik:RadMenuItem GroupSettings-OffsetY="2" GroupSettings-OffsetX="1" PostBack="false" Style="height:18px; margin-top: -2px; cursor: pointer;" ImageUrl="~/images/action3.png" 
                                                                    HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png" Value="RootMenu">                                                        
                                                                    <Items>
                                                                        <telerik:RadMenuItem Text="Delete" FocusedCssClass="BaseColor" ImageUrl="~/images/black-delete-16.png" style="cursor: pointer;"></telerik:RadMenuItem>
                                                                    </Items>
                                                                </telerik:RadMenuItem>
                                                            </Items>
                                                            <CollapseAnimation Duration="1" />
                                                            <ExpandAnimation Duration="1" />
                                                        </telerik:RadMenu>
                                                        </ItemTemplate>
                                             </telerik:GridTemplateColumn>

                                                <telerik:GridTemplateColumn DataField="ResultsMatch" UniqueName="ResultsMatch" SortExpression="ResultsMatch" HeaderText="Results Match" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" ItemStyle-Wrap="true">
                                                    <ItemTemplate>
                                                        <%# HttpUtility.HtmlEncode(Eval("ResultsMatch")) %>
                                                </ItemTemplate>
                                                </telerik:GridTemplateColumn>

                                                <telerik:GridTemplateColumn DataField="ResultsType" UniqueName="ResultsType" SortExpression="ResultsType" HeaderText="Results Type" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" ItemStyle-Wrap="true">
                                                    <ItemTemplate>
                                                        <%# HttpUtility.HtmlEncode(Eval("ResultsType")) %>
                                                </ItemTemplate>
                                                </telerik:GridTemplateColumn>

                                            </Columns>
                                        </MasterTableView>
                                        <GroupingSettings CaseSensitive="false" />
                                        <ClientSettings EnableRowHoverStyle="true" AllowRowsDragDrop="false">
                                            <Scrolling AllowScroll="true" />
                                        </ClientSettings>
                                        <FilterMenu Skin="Metro" EnableTheming="true">                                           
                                            <CollapseAnimation Duration="200" Type="OutQuint" />
                                        </FilterMenu>
                                    </telerik:RadGrid>
                                    </div>
                                </telerik:RadPageView>

                            </telerik:RadMultiPage>
 
                                                       
                            <div id="buttonTable" style="width: 1005px; text-align: right; padding-top: 10px;">
                                 <asp:LinkButton ID="SaveButton" runat="server" CssClass="stLink2" Text="Save"></asp:LinkButton>
                                <asp:LinkButton ID="CancelButton" runat="server" CssClass="stLink2" CausesValidation="false" Text="Cancel"></asp:LinkButton>
                            </div>
                        </div>
                </div>
            </telerik:RadAjaxPanel>

        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="ScriptName" Display="None" ErrorMessage="Script Name is a required field" />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ScriptDescription" Display="None" ErrorMessage="Script Description is a required field" />
        <asp:ValidationSummary ID="ValidationSummary1" runat="server" Height="67px" ShowMessageBox="True" ShowSummary="False" />
            
        </div>
       
    </form>
</body>
</html>
