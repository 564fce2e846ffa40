' Edits a script template chosen by the ScriptID query-string value: its name and description, an
' ordered list of commands in RadGrid1, and a list of result-match conditions in RadGrid2. On the
' first request the page checks the session and role, fills the name fields, and locks editing
' when the session marks a passive node. Later postbacks only repeat the hiding of the WFO_TD
' cells. Each grid loads its rows through NeedDataSource, so the add, delete, reorder and ajax
' handlers change data through the Script class and then call Rebind to refresh. Save writes only
' the name and description, then returns to default.aspx.
Imports Telerik.Web.UI
Imports System.Web.UI
Imports Passwordstate

Public Class admin_powershellscripts_resets_edittemplatescript
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These fields refer to the server controls in the markup by ID, and WithEvents lets the
    ''' Handles clauses below bind events to them.
    ''' </summary>
    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents RadTabStrip1 As Global.Telerik.Web.UI.RadTabStrip
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ScriptName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ScriptDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ScriptPage As Global.Telerik.Web.UI.RadPageView
    ''' <summary>
    ''' The four WFO_TD cells are hidden as a group whenever TemplateType is the SSH remote-commands
    ''' value.
    ''' </summary>
    Protected WithEvents WFO_TD1 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents WFO_TD2 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents TemplateCommand As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TemplateWaitForOutput As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents WFO_TD3 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents WFO_TD4 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents TemplateComment As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents AddButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents CommandsPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents ResultType As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents ResultsMatch As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents AddButton2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents RadGrid2 As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents ConditionsPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Global.Telerik.Web.UI.RadMultiPage
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session check, styling, role check and field population run once, on the first
        ' request; on postbacks the controls keep their posted values.
        If Page.IsPostBack = False Then
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = System.Environment.NewLine + Common.ReturnCSSStyling()

            ' A redirect with endResponse True stops the page here, so a user without the role
            ' never reaches PopulateFields.
            If SecurityAdmin.QueryIfSecurityAdminRole("PS PowerShell Scripts") = False Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            PopulateFields()

            ScriptName.Focus()

            If Request.QueryString("TemplateType") = "SSH Template - Remote Commands" Then
                WFO_TD1.Visible = False
                WFO_TD2.Visible = False
                WFO_TD3.Visible = False
                WFO_TD4.Visible = False
            End If

            ' On a passive node the Save link is disabled and its client click script is cleared,
            ' so no save can start from the browser; the grid menu items are disabled the same way
            ' in the ItemDataBound handlers.
            If Session("PassiveNode") = True Then
                SaveButton.Enabled = False
                SaveButton.OnClientClick = Nothing
                SaveButton.CssClass = "stLink2_Disabled"
            End If
        Else
            ' The hiding is repeated here so the cells stay hidden whichever branch of Page_Load
            ' runs.
            If Request.QueryString("TemplateType") = "SSH Template - Remote Commands" Then
                WFO_TD1.Visible = False
                WFO_TD2.Visible = False
                WFO_TD3.Visible = False
                WFO_TD4.Visible = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Loads the script by ScriptID and copies its name and description into the text boxes; if
    ''' several rows came back, the last row's values would remain, since each pass overwrites the
    ''' boxes.
    ''' </summary>
    Public Sub PopulateFields()

        Dim DT As DataTable

        DT = Script.QueryScripts(Request.QueryString("ScriptID"), False, False, False)

        If DT.Rows.Count = 0 Then
            ' Records the page path and method name in the session before the not-found redirect;
            ' endResponse False lets execution continue, so DT.Dispose still runs.
            System.Web.HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod.Name
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else
            For Each DR As DataRow In DT.Rows
                ScriptName.Text = DR("ScriptName").ToString()
                ScriptDescription.Text = DR("ScriptDescription").ToString()
            Next
        End If

        DT.Dispose()

    End Sub


    Protected Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click

        Response.Redirect("default.aspx")

    End Sub


    ''' <summary>
    ''' Only the name and description are written here, with an empty string and False as the last
    ''' two arguments; commands and conditions are saved as soon as they are added, deleted or
    ''' reordered, so Save needs no grid data.
    ''' </summary>
    Protected Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click

        Script.UpdatePasswordResetScript(Request.QueryString("ScriptID"), ScriptName.Text, ScriptDescription.Text, "", False)

        Response.Redirect("default.aspx")

    End Sub

    ''' <summary>
    ''' The clicked item's Value holds the ScriptCommandID set in RadGrid1_ItemDataBound; it is
    ''' split on the ¿ character and only the first part is used, so a value without the separator
    ''' still yields the full ID.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(sender As Object, e As Telerik.Web.UI.RadMenuEventArgs)

        Dim IDs As String() = e.Item.Value.Split("¿"c)
        Dim menuText As String = e.Item.Text

        If menuText = "Edit Command" Then

            Dim ScriptCommandID As String = IDs(0)

            ' For an ID of 42 this registers "OpenEditCommandWindow(42);", which the browser runs
            ' after the response arrives.
            Dim Retval As String = "OpenEditCommandWindow(" & ScriptCommandID & ");"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenEditCommandWindow", Retval, True)

        ElseIf menuText = "Delete" Then

            Script.DeleteScriptCommand(IDs(0))
            ' Rebind raises RadGrid1_NeedDataSource, so the grid reloads without the deleted
            ' command.
            RadGrid1.Rebind()
        End If

    End Sub


    Protected Sub RadMenu2_ItemClick(sender As Object, e As Telerik.Web.UI.RadMenuEventArgs)

        ' Works like RadMenu1_ItemClick but only offers Delete, using the ScriptConditionID stored
        ' by RadGrid2_ItemDataBound.
        Dim IDs As String() = e.Item.Value.Split("¿"c)
        Dim menuText As String = e.Item.Text

        If menuText = "Delete" Then
            Script.DeleteScriptCondition(IDs(0))
            RadGrid2.Rebind()
        End If

    End Sub


    Protected Sub RadGrid1_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound

        ' The type check skips header, footer and other non-data items, which have no menu or data
        ' key.
        If TypeOf e.Item Is GridDataItem Then
            Dim RadMenu1 As RadMenu = DirectCast(e.Item.FindControl("RadMenu1"), RadMenu)
            ' The ID is read from the table view's DataKeyValues at this item's index and stored
            ' in both menu items, where the click handler reads it back.
            Dim ScriptCommandID As String = CType(CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex), System.Collections.Hashtable)("ScriptCommandID").ToString()

            RadMenu1.FindItemByText("Edit Command").Value = ScriptCommandID
            RadMenu1.FindItemByText("Delete").Value = ScriptCommandID

            If Session("PassiveNode") = True Then
                RadMenu1.FindItemByText("Delete").Enabled = False
                RadMenu1.FindItemByText("Edit Command").Enabled = False
            End If
        End If

    End Sub


    Protected Sub RadGrid2_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid2.ItemDataBound

        If TypeOf e.Item Is GridDataItem Then
            Dim RadMenu2 As RadMenu = DirectCast(e.Item.FindControl("RadMenu2"), RadMenu)
            Dim ScriptConditionID As String = CType(CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex), System.Collections.Hashtable)("ScriptConditionID").ToString()

            RadMenu2.FindItemByText("Delete").Value = ScriptConditionID

            If Session("PassiveNode") = True Then
                RadMenu2.FindItemByText("Delete").Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' This handler runs on the first bind and again on every Rebind call in this page.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(sender As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        RadGrid1.DataSource = Script.QueryScriptCommands(Request.QueryString("ScriptID"))

    End Sub


    Protected Sub RadGrid2_NeedDataSource(sender As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid2.NeedDataSource

        RadGrid2.DataSource = Script.QueryScriptConditions(Request.QueryString("ScriptID"))

    End Sub


    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click

        ' Command and Wait for Output are both required, while Comment may be left empty.
        If TemplateCommand.Text = "" Or TemplateWaitForOutput.Text = "" Then
            RadAjaxManager1.Alert("Please specify values for 'Command' and 'Wait for Output'")
        Else
            Script.AddScriptCommand(Request.QueryString("ScriptID"), TemplateCommand.Text, TemplateWaitForOutput.Text, TemplateComment.Text)
            RadGrid1.Rebind()
        End If

    End Sub


    Private Sub AddButton2_Click(sender As Object, e As EventArgs) Handles AddButton2.Click

        If ResultsMatch.Text = "" Then
            RadAjaxManager1.Alert("Please specify values for the 'ResultsMatch' field.")
        Else
            ' The selected radio value is passed along with the match text, and the grid is
            ' rebound to show the new condition.
            Script.AddScriptConditions(Request.QueryString("ScriptID"), ResultsMatch.Text, ResultType.SelectedValue)
            RadGrid2.Rebind()
        End If

    End Sub


    ''' <summary>
    ''' Runs two steps on a non-passive node. First, each row whose stored OrderIndex differs from
    ''' its current position gets that position saved; for example, a row shown at index 2 with
    ''' OrderIndex 5 is updated to 2. Then, if the first dragged row was dropped onto a row of
    ''' RadGrid1, the commands are reordered from the dragged index to the destination index.
    ''' </summary>
    Protected Sub RadGrid_RowDrop(sender As Object, e As GridDragDropEventArgs)

        If Session("PassiveNode") = False Then
            For Each item As GridDataItem In RadGrid1.Items
                Dim Origindex As String = item.ItemIndex.ToString()
                Dim OrderIndex As String = CStr(item.GetDataKeyValue("OrderIndex"))
                Dim ScriptCommandID As String = CStr(item.GetDataKeyValue("ScriptCommandID"))

                If Origindex <> OrderIndex Then
                    Script.UpdateOrderIndexForScriptCommand(ScriptCommandID, Origindex)
                End If
            Next

            ' An empty HtmlElement means the drop landed on a grid row rather than on a plain HTML
            ' element, so only grid-to-grid drops reach the reorder.
            If String.IsNullOrEmpty(e.HtmlElement) Then

                ' Only the first dragged item is used, and both its grid and the destination must
                ' be RadGrid1, so drops onto RadGrid2 or outside any row are ignored.
                If e.DraggedItems(0).OwnerGridID = RadGrid1.ClientID AndAlso e.DestDataItem IsNot Nothing AndAlso e.DestDataItem.OwnerGridID = RadGrid1.ClientID Then
                    If Session("PassiveNode") = False Then
                        Script.ReorderScriptCommands(e.DraggedItems(0).ItemIndex.ToString(), e.DestDataItem.ItemIndex.ToString(), Request.QueryString("ScriptID"))
                        RadGrid1.Rebind()

                        Dim Retval As String = "displayPopupMessage('Script Commands Successfully Reordered.');"
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", Retval, True)
                    End If
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Hiding the column in PreRender applies it after any rebind earlier in the same request.
    ''' </summary>
    Private Sub RadGrid1_PreRender(sender As Object, e As EventArgs) Handles RadGrid1.PreRender

        If Request.QueryString("TemplateType") = "SSH Template - Remote Commands" Then
            RadGrid1.MasterTableView.GetColumn("WaitForOutput").Visible = False
        End If

    End Sub


    ''' <summary>
    ''' The client sends these arguments through the ajax manager; clearing sort and group
    ''' expressions shows the rows in the order the data source returns them.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        If e.Argument = "Rebind" Then
            RadGrid1.MasterTableView.SortExpressions.Clear()
            RadGrid1.MasterTableView.GroupByExpressions.Clear()
            RadGrid1.Rebind()
        ElseIf e.Argument = "RebindAndNavigate" Then
            RadGrid1.MasterTableView.SortExpressions.Clear()
            RadGrid1.MasterTableView.GroupByExpressions.Clear()
            ' With a PageCount of 3, the page index becomes 2, so the grid opens on its last page.
            RadGrid1.MasterTableView.CurrentPageIndex = RadGrid1.MasterTableView.PageCount - 1
            RadGrid1.Rebind()
        End If
    End Sub

End Class
