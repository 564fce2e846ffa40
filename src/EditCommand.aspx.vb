Imports Telerik.Web.UI
Imports System.Web.UI
Imports Passwordstate

''' <summary>
''' Edits one command of a password-reset script template, in the window that the template editor's
''' Edit Command opens. The IDs come from the ScriptID and ScriptCommandID query strings.
''' </summary>
Public Class admin_powershellscripts_resets_editcommand
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents TemplateCommand As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TemplateWaitForOutput As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TemplateComment As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' All work is done only on the first GET. On a postback the text boxes keep what the user
    ''' typed, so filling them again would overwrite the edits before SaveButton_Click reads them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            ' The redirect passes True to end the response, so nothing below runs for a session
            ' without a user.
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = System.Environment.NewLine + Common.ReturnCSSStyling()

            ' This check comes after the sign-in check. Its redirect also ends the request, so the
            ' command is never loaded for a non-administrator.
            If SecurityAdmin.QueryIfSecurityAdminRole("PS PowerShell Scripts") = False Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' Every command of ScriptID is scanned, and the IDs are compared as strings. If no row
            ' has the given ScriptCommandID, the three boxes stay empty.
            For Each DR As DataRow In Script.QueryScriptCommands(Request.QueryString("ScriptID")).Rows
                If DR("ScriptCommandID").ToString() = Request.QueryString("ScriptCommandID") Then
                    TemplateCommand.Text = DR("Command").ToString()
                    TemplateWaitForOutput.Text = DR("WaitForOutput").ToString()
                    TemplateComment.Text = DR("Comment").ToString()
                End If
            Next
        End If
    End Sub


    Protected Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click

        ' Comment may be left empty; only Command and Wait for Output are required. The alert
        ' leaves the window open with the typed values.
        If TemplateCommand.Text = "" Or TemplateWaitForOutput.Text = "" Then
            RadAjaxManager1.Alert("Please specify values for 'Command' and 'Wait for Output'")
        Else
            ' The row is updated by ScriptCommandID alone, and OrderIndex is not written, so the
            ' command keeps its position in the script.
            Script.UpdateScriptCommand(Request.QueryString("ScriptCommandID"), TemplateCommand.Text, TemplateWaitForOutput.Text, TemplateComment.Text)
            ' The startup script calls the page's client-side CloseWindow function with true once
            ' the returned page loads; nothing is registered when validation fails.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CloseWindow", "CloseWindow(true);", True)
        End If

    End Sub

End Class
