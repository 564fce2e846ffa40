Imports Mono.Data.Sqlite

''' <summary>
''' The site's database, which the test command recreates empty; the "Database" connection string
''' of App.config points the data layer there too.
''' </summary>
Public Module Database

    Public Function Scalar(ByVal SQL As String) As Object
        Using Connection As New SqliteConnection(Configuration.ConfigurationManager.ConnectionStrings("Database").ConnectionString)
            Connection.Open()
            Return New SqliteCommand(SQL, Connection).ExecuteScalar()
        End Using
    End Function

    ''' <summary>A new script with the given commands, in that order; returns its ScriptID.</summary>
    Public Function NewScript(ByVal ParamArray Commands As String()) As String
        Dim ScriptID As String = Scalar("INSERT INTO Scripts (ScriptName, ScriptDescription) VALUES ('Name', 'Description'); SELECT last_insert_rowid();").ToString()
        For Each Command As String In Commands
            Passwordstate.Script.AddScriptCommand(ScriptID, Command, "#", "")
        Next
        Return ScriptID
    End Function

    ''' <summary>The script's commands in their stored order, joined by commas.</summary>
    Public Function Commands(ByVal ScriptID As String) As String
        Return If(Scalar("SELECT group_concat(Command) FROM (SELECT Command FROM ScriptCommands WHERE ScriptID = " & ScriptID & " ORDER BY OrderIndex)"), "").ToString()
    End Function

    Public Const EditorPath As String = "/admin/powershellscripts/resets/edittemplatescript.aspx?ScriptID="

    ''' <summary>A browser signed in as user 1, a security administrator for scripts.</summary>
    Public Function Admin(Optional ByVal PassiveNode As Boolean = False) As Browser
        Scalar("INSERT OR IGNORE INTO SecurityAdminRoles VALUES ('1', 'PS PowerShell Scripts')")
        Return New Browser("1", PassiveNode)
    End Function

    ''' <summary>Admin's browser on the editor of a new script with the given commands.</summary>
    Public Function OpenEditor(ByRef ScriptID As String, ByVal ParamArray Commands As String()) As Browser
        ScriptID = NewScript(Commands)
        Dim Browser As Browser = Admin()
        Browser.Open(EditorPath & ScriptID)
        Return Browser
    End Function

End Module
