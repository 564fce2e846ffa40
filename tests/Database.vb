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

End Module
