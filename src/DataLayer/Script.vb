Namespace Passwordstate

    ''' <summary>
    ''' Password reset scripts, their ordered commands and their result conditions.
    ''' </summary>
    Public Class Script

        ''' <summary>
        ''' The script's row; no row for an unknown ScriptID. The three flags are passed on by the
        ''' callers and select nothing here.
        ''' </summary>
        Public Shared Function QueryScripts(ByVal ScriptID As String, ByVal Flag1 As Boolean, ByVal Flag2 As Boolean, ByVal Flag3 As Boolean) As DataTable
            ' The three flags do not change the query; a ScriptID that matches no row gives an
            ' empty table rather than an error.
            Return Common.Query("SELECT * FROM Scripts WHERE ScriptID = @p0", ScriptID)
        End Function

        ''' <summary>
        ''' Only the name, description and script text of the matching row are changed; a ScriptID
        ''' that matches no row changes nothing and raises no error.
        ''' </summary>
        Public Shared Sub UpdatePasswordResetScript(ByVal ScriptID As String, ByVal ScriptName As String, ByVal ScriptDescription As String, ByVal Script As String, ByVal Flag As Boolean)
            Common.Execute("UPDATE Scripts SET ScriptName = @p1, ScriptDescription = @p2, Script = @p3 WHERE ScriptID = @p0", ScriptID, ScriptName, ScriptDescription, Script)
        End Sub

        Public Shared Function QueryScriptCommands(ByVal ScriptID As String) As DataTable
            ' Rows come back sorted by OrderIndex, so the row at position 0 is the first command
            ' when positions run from 0 without gaps. EditCommand finds a single command by
            ' scanning these rows.
            Return Common.Query("SELECT ScriptCommandID, OrderIndex, Command, WaitForOutput, Comment FROM ScriptCommands WHERE ScriptID = @p0 ORDER BY OrderIndex", ScriptID)
        End Function

        ''' <summary>
        ''' Adds the command after the script's last one.
        ''' </summary>
        Public Shared Sub AddScriptCommand(ByVal ScriptID As String, ByVal Command As String, ByVal WaitForOutput As String, ByVal Comment As String)
            ' INSERT … SELECT takes the next position from the script's own commands. With
            ' OrderIndex 0, 1 and 2 the new command gets 3. With no commands, MAX is null and
            ' IFNULL gives 0. The aggregate always yields one row, so exactly one command is
            ' inserted even for an empty script.
            Common.Execute("INSERT INTO ScriptCommands (ScriptID, OrderIndex, Command, WaitForOutput, Comment) SELECT @p0, IFNULL(MAX(OrderIndex) + 1, 0), @p1, @p2, @p3 FROM ScriptCommands WHERE ScriptID = @p0", ScriptID, Command, WaitForOutput, Comment)
        End Sub

        Public Shared Sub UpdateScriptCommand(ByVal ScriptCommandID As String, ByVal Command As String, ByVal WaitForOutput As String, ByVal Comment As String)
            Common.Execute("UPDATE ScriptCommands SET Command = @p1, WaitForOutput = @p2, Comment = @p3 WHERE ScriptCommandID = @p0", ScriptCommandID, Command, WaitForOutput, Comment)
        End Sub

        Public Shared Sub DeleteScriptCommand(ByVal ScriptCommandID As String)
            ' The other commands keep their OrderIndex, so deleting position 1 of 0, 1, 2 leaves 0
            ' and 2. This method does not renumber them, and AddScriptCommand still appends at 3
            ' because it uses MAX.
            Common.Execute("DELETE FROM ScriptCommands WHERE ScriptCommandID = @p0", ScriptCommandID)
        End Sub

        Public Shared Sub UpdateOrderIndexForScriptCommand(ByVal ScriptCommandID As String, ByVal OrderIndex As String)
            ' OrderIndex is converted with CInt first, so a non-numeric string throws before the
            ' database is touched. Only this row moves, so keeping positions unique and gap-free
            ' is up to the caller.
            Common.Execute("UPDATE ScriptCommands SET OrderIndex = @p1 WHERE ScriptCommandID = @p0", ScriptCommandID, CInt(OrderIndex))
        End Sub

        ''' <summary>
        ''' Moves the command at position FromIndex to position ToIndex; the commands between shift by
        ''' one. Positions are counted from 0 without gaps.
        ''' </summary>
        Public Shared Sub ReorderScriptCommands(ByVal FromIndex As String, ByVal ToIndex As String, ByVal ScriptID As String)
            ' Rows in a single UPDATE each read their old OrderIndex, so no temporary value is
            ' needed. For positions 0 to 4, From 1 To 3 touches rows 1 to 3: 1 becomes 3, while 2
            ' and 3 drop to 1 and 2. From 3 To 1 sets 3 to 1 and raises 1 and 2 to 2 and 3. Equal
            ' indexes rewrite one row to its own value. Two-argument MIN and MAX are SQLite's
            ' scalar functions.
            Common.Execute("UPDATE ScriptCommands SET OrderIndex = CASE WHEN OrderIndex = @p0 THEN @p1 WHEN @p0 < @p1 THEN OrderIndex - 1 ELSE OrderIndex + 1 END " &
                           "WHERE ScriptID = @p2 AND OrderIndex BETWEEN MIN(@p0, @p1) AND MAX(@p0, @p1)", CInt(FromIndex), CInt(ToIndex), ScriptID)
        End Sub

        Public Shared Function QueryScriptConditions(ByVal ScriptID As String) As DataTable
            ' Conditions have no position column, so they are listed by ScriptConditionID.
            Return Common.Query("SELECT ScriptConditionID, ResultsMatch, ResultsType FROM ScriptConditions WHERE ScriptID = @p0 ORDER BY ScriptConditionID", ScriptID)
        End Function

        Public Shared Sub AddScriptConditions(ByVal ScriptID As String, ByVal ResultsMatch As String, ByVal ResultsType As String)
            Common.Execute("INSERT INTO ScriptConditions (ScriptID, ResultsMatch, ResultsType) VALUES (@p0, @p1, @p2)", ScriptID, ResultsMatch, ResultsType)
        End Sub

        Public Shared Sub DeleteScriptCondition(ByVal ScriptConditionID As String)
            Common.Execute("DELETE FROM ScriptConditions WHERE ScriptConditionID = @p0", ScriptConditionID)
        End Sub

    End Class

End Namespace
