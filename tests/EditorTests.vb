Imports Passwordstate

''' <summary>The editor's jobs, through the started site.</summary>
Public Class EditorTests

    ''' <summary>
    ''' Seeds two commands, then adds a condition straight through Script after the page is built;
    ''' the page must show the name and description fields, the conditions tab, the commands in
    ''' their given order, that condition, and a colour style block inside head.
    ''' </summary>
    <Fact>
    Public Sub OpenShowsScriptTabsCommandsConditionsAndStyling()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID, "first", "second")
        Script.AddScriptConditions(ScriptID, "denied", "Error Condition")
        ' The page is opened again so the condition added after OpenEditor is read into the new
        ' page.
        Browser.Open(EditorPath & ScriptID)
        Assert.Contains("value=""Name""", Browser.Html)
        Assert.Contains("value=""Description""", Browser.Html)
        Assert.Contains(">Success and Error Conditions</a>", Browser.Html)
        ' "first" must come before "second" in the markup, which shows the grid keeps the order
        ' the commands were seeded in.
        Assert.True(Browser.Html.IndexOf("first") < Browser.Html.IndexOf("second"))
        Assert.Contains("denied", Browser.Html)
        ' Line feeds are removed because "." in a .NET pattern does not match a newline by
        ' default, so ".*" could not otherwise reach from head to the style block.
        Assert.Matches("<head.*<style type=""text/css"">\.BaseColor \{ background-color: #", Browser.Html.Replace(vbLf, ""))
    End Sub

    <Fact>
    Public Sub AccessNeedsSignInRoleAndKnownScript()
        ' A browser built with no arguments is sent to sign-in, and ReturnURL holds the encoded
        ' editor path.
        Dim Browser As New Browser()
        Browser.Open(EditorPath & NewScript())
        Assert.StartsWith("/signin.axd?ReturnURL=%2fadmin%2fpowershellscripts", Browser.Location)
        ' A browser built with "2" gets through sign-in but is expected to land on the
        ' non-security-admin error page instead of the editor.
        Browser = New Browser("2")
        Browser.Open(EditorPath & NewScript())
        Assert.Equal("/error/nonsecurityadmin.aspx", Browser.Location)
        Browser = Admin()
        ' ID 999999 is expected to match no script, so the editor redirects to the
        ' record-not-found page.
        Browser.Open(EditorPath & "999999")
        Assert.Equal("/error/recordnotfound.aspx", Browser.Location)
    End Sub

    <Fact>
    Public Sub SaveStoresNameAndDescription()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID)
        ' After the event target and argument, PostBack takes field name and value pairs, so both
        ' edited fields go out in one request; the concatenated query checks both stored values in
        ' one read.
        Browser.PostBack("SaveButton", "", "ScriptName", "New name", "ScriptDescription", "New description")
        Assert.Equal("/admin/powershellscripts/resets/default.aspx", Browser.Location)
        Assert.Equal("New name|New description", Scalar("SELECT ScriptName || '|' || ScriptDescription FROM Scripts WHERE ScriptID = " & ScriptID))
    End Sub

    <Fact>
    Public Sub CancelStoresNothing()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID)
        ' Cancel also posts a changed name, and the stored name must stay "Name", the value it had
        ' when the editor opened.
        Browser.PostBack("CancelButton", "", "ScriptName", "New name")
        Assert.Equal("/admin/powershellscripts/resets/default.aspx", Browser.Location)
        Assert.Equal("Name", Scalar("SELECT ScriptName FROM Scripts WHERE ScriptID = " & ScriptID))
    End Sub

    <Fact>
    Public Sub AddCommandGoesLastAndNeedsCommandAndWaitForOutput()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID, "first")
        ' "$" fills the wait-for-output field; the added command must come after "first".
        Browser.PostBack("AddButton", "", "TemplateCommand", "added", "TemplateWaitForOutput", "$")
        Assert.Equal("first,added", Commands(ScriptID))
        Assert.Contains("added", Browser.Html)
        ' An empty wait-for-output must be rejected with the alert, and the stored list must stay
        ' "first,added".
        Browser.PostBack("AddButton", "", "TemplateCommand", "more", "TemplateWaitForOutput", "")
        Assert.Contains("alert(""Please specify values for \u0027Command\u0027 and \u0027Wait for Output\u0027"");", Browser.Html)
        Assert.Equal("first,added", Commands(ScriptID))
    End Sub

    <Fact>
    Public Sub DeleteCommandFromRowMenu()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID, "first", "second")
        ' On the commands grid, menu item "2" on row 0 deletes that row, while item "1" opens the
        ' edit window.
        Browser.PostBack("RadGrid1$i0$RadMenu1", "2")
        Assert.Equal("second", Commands(ScriptID))
        Assert.DoesNotContain("first", Browser.Html)
    End Sub

    <Fact>
    Public Sub EditCommandWindowSavesTheRow()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID, "first")
        Dim ScriptCommandID As String = Scalar("SELECT ScriptCommandID FROM ScriptCommands WHERE ScriptID = " & ScriptID).ToString()
        Browser.PostBack("RadGrid1$i0$RadMenu1", "1")
        Assert.Contains("OpenEditCommandWindow(" & ScriptCommandID & ");", Browser.Html)
        ' A second admin browser opens the edit-command page directly with both IDs, as the popup
        ' would.
        Dim Window As Browser = Admin()
        Window.Open("/admin/powershellscripts/resets/editcommand.aspx?ScriptID=" & ScriptID & "&ScriptCommandID=" & ScriptCommandID)
        Assert.Contains("value=""first""", Window.Html)
        Window.PostBack("SaveButton", "", "TemplateCommand", "edited", "TemplateWaitForOutput", "")
        Assert.Contains("alert(""Please specify values for \u0027Command\u0027 and \u0027Wait for Output\u0027"");", Window.Html)
        Window.PostBack("SaveButton", "", "TemplateCommand", "edited", "TemplateWaitForOutput", "$")
        ' A valid save only closes the window; the editor grid shows the new text after the
        ' "Rebind" request.
        Assert.Contains("CloseWindow(true);", Window.Html)
        Assert.Equal("edited", Commands(ScriptID))
        Browser.PostBack("RadAjaxManager1", "Rebind")
        Assert.Contains("edited", Browser.Html)
    End Sub

    <Fact>
    Public Sub DropReordersCommands()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID, "A", "B", "C")
        ' "2,0" moves the row at index 2 to index 0, so A,B,C becomes C,A,B and a confirmation
        ' popup is written.
        Browser.PostBack("RadGrid1", "2,0")
        Assert.Equal("C,A,B", Commands(ScriptID))
        Assert.Contains("displayPopupMessage('Script Commands Successfully Reordered.');", Browser.Html)
    End Sub

    <Fact>
    Public Sub AddAndDeleteCondition()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID)
        ' An empty match must be rejected before any condition is stored.
        Browser.PostBack("AddButton2", "", "ResultsMatch", "")
        Assert.Contains("alert(""Please specify values for the \u0027ResultsMatch\u0027 field."");", Browser.Html)
        Browser.PostBack("AddButton2", "", "ResultsMatch", "completed", "ResultType", "Success Condition")
        Assert.Equal("completed|Success Condition", Scalar("SELECT group_concat(ResultsMatch || '|' || ResultsType) FROM ScriptConditions WHERE ScriptID = " & ScriptID))
        ' On the conditions grid, menu item "1" deletes, unlike the commands grid where "1" edits.
        Browser.PostBack("RadGrid2$i0$RadMenu2", "1", "ResultsMatch", "")
        Assert.Equal(0L, Scalar("SELECT count(*) FROM ScriptConditions WHERE ScriptID = " & ScriptID))
        Assert.DoesNotContain("completed", Browser.Html)
    End Sub

    <Fact>
    Public Sub RebindRequestsShowCommandsAddedMeanwhile()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID)
        ' Each request name gets its own command, added after the page loaded, so each request has
        ' to read the commands again to show it.
        For Each Request As String In {"Rebind", "RebindAndNavigate"}
            Script.AddScriptCommand(ScriptID, "after " & Request, "#", "")
            Browser.PostBack("RadAjaxManager1", Request)
            Assert.Contains("after " & Request, Browser.Html)
        Next
    End Sub

    <Fact>
    Public Sub RemoteCommandsTemplateHidesWaitForOutput()
        Dim ScriptID As String = NewScript("first")
        Dim Browser As Browser = Admin()
        ' Spaces in the template type are URL-encoded; the Wait For Output column must be missing
        ' on first load and again after a tab postback.
        Browser.Open(EditorPath & ScriptID & "&TemplateType=SSH%20Template%20-%20Remote%20Commands")
        For Each Page As String In {"first load", "postback"}
            Assert.DoesNotContain("WFO_TD", Browser.Html)
            Assert.DoesNotContain("<th>Wait For Output</th>", Browser.Html)
            Browser.PostBack("RadTabStrip1", "1")
        Next
    End Sub

    <Fact>
    Public Sub PassiveNodeDisablesSaveRowMenusAndDrops()
        Dim ScriptID As String = NewScript("A", "B")
        ' On a passive node, Save is rendered disabled, rows get no menu, and the drop "1,0" must
        ' leave A,B unchanged.
        Dim Browser As Browser = Admin(PassiveNode:=True)
        Browser.Open(EditorPath & ScriptID)
        Assert.Matches("<a id=""SaveButton"" class=""[^""]*stLink2_Disabled"">", Browser.Html)
        Assert.DoesNotContain("RadMenu1&#39;", Browser.Html)
        Browser.PostBack("RadGrid1", "1,0")
        Assert.Equal("A,B", Commands(ScriptID))
    End Sub

    <Fact>
    Public Sub TabsSwitchPageViews()
        Dim ScriptID As String = Nothing
        Dim Browser As Browser = OpenEditor(ScriptID)
        ' Tab "2" hides ScriptPage and shows ConditionsPage; a rejected add on that tab must keep
        ' ConditionsPage visible.
        Browser.PostBack("RadTabStrip1", "2")
        Assert.Contains("<div id=""ScriptPage"" style=""display:none;"">", Browser.Html)
        Assert.Contains("<div id=""ConditionsPage"" style=""display:block;"">", Browser.Html)
        Browser.PostBack("AddButton2", "", "ResultsMatch", "")
        Assert.Contains("<div id=""ConditionsPage"" style=""display:block;"">", Browser.Html)
    End Sub

End Class
