Public Class SimulationTests

    <Fact>
    Public Sub ShownRunHandsBackTheRoundAndFinalTables()
        Dim rule = Game.Rules()
        rule("PSimID") = Game.NewSettings("shown")
        Dim html = Game.Play(rule)
        Assert.Contains("Final Results 200 Rounds", html)
        Assert.Contains("Dealer", html)
    End Sub

    <Fact>
    Public Sub SavedRunStoresItsResults()
        Dim rule = Game.Rules()
        Dim settingsId = Game.NewSettings("saved")
        Dim simulatorId = Convert.ToInt64(Db.Scalar("SELECT Simulator_Id FROM Blackjack_Simulator_UserSettings WHERE Settings_ID = @p0", settingsId))
        Dim strategy As New StrategyLogic()
        strategy.Insert_Range(New DataLayer.StrategyObject With {.Simulator_Id = simulatorId.ToString(), .Simulator_BetAmount_HL = 10})
        strategy.Update_RangeTables(simulatorId)
        rule("PSimID") = settingsId
        rule("PRType") = "Save"
        rule("PRange1") = 1
        rule("PCntgame") = 2
        Game.Play(rule)
        IO.File.WriteAllText("/tmp/ids", settingsId & " " & simulatorId)
    End Sub

End Class
