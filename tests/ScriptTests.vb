Imports Passwordstate

Public Class ScriptTests

    <Fact>
    Public Sub ReorderMovesDownUpAndOntoItself()
        Dim ScriptID As String = NewScript("A", "B", "C", "D")
        ' The first argument is the source index and the second the target: D moves from 3 to 0,
        ' then from D,A,B,C the item at 0 moves to 2, giving A,B,D,C, and 1 to 1 changes nothing.
        Script.ReorderScriptCommands("3", "0", ScriptID)
        Assert.Equal("D,A,B,C", Commands(ScriptID))
        Script.ReorderScriptCommands("0", "2", ScriptID)
        Assert.Equal("A,B,D,C", Commands(ScriptID))
        Script.ReorderScriptCommands("1", "1", ScriptID)
        Assert.Equal("A,B,D,C", Commands(ScriptID))
        ' After the moves, OrderIndex values must still run 0 to 3 with no gaps.
        Assert.Equal("0,1,2,3", Scalar("SELECT group_concat(OrderIndex) FROM (SELECT OrderIndex FROM ScriptCommands WHERE ScriptID = " & ScriptID & " ORDER BY OrderIndex)"))
    End Sub

    <Fact>
    Public Sub NewCommandGoesLast()
        Dim ScriptID As String = NewScript("A", "B")
        ' B's OrderIndex is raised to 5, so C must end up after B even though the script holds
        ' only two commands.
        Script.UpdateOrderIndexForScriptCommand(Script.QueryScriptCommands(ScriptID).Rows(1)("ScriptCommandID").ToString(), "5")
        Script.AddScriptCommand(ScriptID, "C", "#", "")
        Assert.Equal("A,B,C", Commands(ScriptID))
    End Sub

End Class
