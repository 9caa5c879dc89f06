Imports System.Linq

Public Class ReportTests

    Private Shared Function Saves(ByVal settingsId As Integer) As Long()
        Return New SaveGameResultLogic().FetchAllResult_BySettingId(settingsId.ToString()).Rows.Cast(Of DataRow)().
            Select(Function(r) Convert.ToInt64(r("Save_ID"))).ToArray()
    End Function

    <Fact>
    Public Sub SavedResultsAreReportedBack()
        Dim settingsId = Game.SavedRun("reported")
        Dim save = Saves(settingsId)(0)
        Dim results As New SaveGameResultLogic()
        Dim html = results.FetchResult_ForUser(save.ToString()).ToString()
        Assert.Contains("Final Results 200 Rounds", html)
        Assert.Contains(">Dealer<", html)
        Assert.Equal(settingsId, Convert.ToInt32(New SaveGameResultLogic().Fetch_SettingsIdBySaveId(save).Rows(0)("Settings_ID")))
        Assert.Equal(200.0, New SaveGameResultLogic().CalculaterGRounds(save.ToString()))
        Assert.Equal(200L, Convert.ToInt64(New SaveGameResultLogic().Fetch_CroundsBySaveId(save).Rows(0)("CRounds")))
        Assert.Equal("reported", New SaveGameResultLogic().GetSimulatorName(settingsId.ToString())(0))
        Assert.Equal(2, New SaveGameResultLogic().GetSavedSummary(settingsId.ToString()).Rows.Count)
        Assert.Equal(2, New SaveGameResultLogic().FetchResult_BySettingId(settingsId.ToString()).Rows.Count)
        Assert.Equal(6, New SaveGameResultLogic().FetchResult_BySettingId_ForAllPlayer(settingsId.ToString()).Rows.Count)

        ' The count report, read through one object as a page does: GetPlyr_betamnt_rnd hands back
        ' and keeps the players, bet and rounds an hour of the save for FetchResult_ForUserWithCount.
        Dim counts As New SaveGameResultLogic()
        Assert.Equal(2, Convert.ToInt32(counts.GetPlyr_betamnt_rnd(save).Rows(0)("Players")))
        Dim countHtml = counts.FetchResult_ForUserWithCount(save.ToString()).ToString()
        ' Original bets: units of the range times 2 players times a bet of 10.
        Assert.Contains("<td>4</td><td>$80</td>", countHtml)
        ' Every round falls in a range: 200 occurrences, 60 of them an hour at 60 rounds an hour.
        Assert.Matches("<td>Total</td><td></td><td>200</td><td >[\d.]+%</td><td ></td><td></td><td></td><td>60</td>", countHtml)
        Dim rows = New SaveGameResultLogic().FetchResult_ForUserWithCount_ForSummeryOfCount(save.ToString())
        Assert.Equal(200.0, rows.Rows.Cast(Of DataRow)().Sum(Function(r) Convert.ToDouble(r("Save_Occurs"))))
        Assert.NotEmpty(New SaveGameResultLogic().GetCombinedRoutineCount(settingsId.ToString(), save).Rows)

        Dim summary = New SaveGameResultLogic().GetSelectedData(settingsId)
        Assert.Equal(settingsId, Convert.ToInt32(summary.Rows(0)("Settings_ID")))
        Assert.True(summary.Columns.Contains("AVERAGEEV"))
        Assert.Equal(1, New SaveGameResultLogic().GetSelectedDataFor_SummaryofCount(settingsId).Rows.Count)
    End Sub

    <Fact>
    Public Sub TheCountReportShowsTheUnitsOfRange24()
        ' Range 4 is left empty and range 24 takes its counts, at 7 units.
        Dim rule = Game.Rules()
        rule("PSimID") = Game.NewSettings("range 24", 7D)
        rule("PRType") = "Save"
        rule("PEndGRP4") = 2D
        rule("PBetGRP24") = 7D : rule("PstartGRP24") = 2D : rule("PEndGRP24") = 100D
        Game.Play(rule)
        Dim save = Saves(CInt(rule("PSimID")))(0)
        Dim counts As New SaveGameResultLogic()
        counts.GetPlyr_betamnt_rnd(save)
        Assert.Contains("<td>7</td><td>$140</td>", counts.FetchResult_ForUserWithCount(save.ToString()).ToString())
    End Sub

    <Fact>
    Public Sub BetsInUnitsComeFromTheCountRangeOfTheSettings()
        Dim settingsId = Game.NewSettings("units")
        Assert.Equal(2D, Convert.ToDecimal(New SaveGameResultLogic().GetBet_in_Units("3", settingsId.ToString()).Rows(0)("BetAmt")))
        Assert.Equal(4D, Convert.ToDecimal(New SaveGameResultLogic().GetBet_in_Units("4", settingsId.ToString()).Rows(0)("BetAmt")))
    End Sub

    <Fact>
    Public Sub SummariesSumEverySaveOfTheSettings()
        Dim settingsId = Game.SavedRun("summed")
        Dim saves = ReportTests.Saves(settingsId)
        Dim perSave = saves.Select(Function(s) New SaveGameResultLogic().FetchResult_ForUserWithCount_ForSummeryOfCount(s.ToString())).ToArray()
        Dim summary = New SummeryCls().CountTheSummery(settingsId.ToString())
        For Each row As DataRow In summary.Rows
            Dim from = Convert.ToDouble(row("Save_From"))
            Dim matching = perSave.SelectMany(Function(t) t.Rows.Cast(Of DataRow)()).Where(Function(r) Convert.ToDouble(r("Save_From")) = from).ToArray()
            Dim occurs = matching.Sum(Function(r) Convert.ToDouble(r("Save_Occurs")))
            Assert.Equal(occurs, Convert.ToDouble(row("Save_Occurs")))
            Assert.Equal(Math.Round(occurs / 400, 5) * 100, Convert.ToDouble(row("Save_OccursPercent")), 6)
            ' The EV is weighted by occurrences.
            Dim ev = matching.Sum(Function(r) Convert.ToDouble(r("Save_EV")) * Convert.ToDouble(r("Save_Occurs"))) / occurs
            Assert.Equal(ev, Convert.ToDouble(row("Save_EV")), 6)
        Next

        Dim busts = New Buster().BusterSummery(settingsId.ToString())
        Dim bustsPerSave = saves.Select(Function(s) New SaveGameResultLogic().FetchResult_ForBusterWithCount_ForSummeryOfCount(s.ToString())).ToArray()
        Assert.NotEmpty(busts.Rows)
        For Each row As DataRow In busts.Rows
            Dim from = Convert.ToDouble(row("Bust_From"))
            Dim expected = bustsPerSave.SelectMany(Function(t) t.Rows.Cast(Of DataRow)()).Where(Function(r) Convert.ToDouble(r("Bust_From")) = from).Sum(Function(r) Convert.ToInt64(r("No_Bust")))
            Assert.Equal(expected, Convert.ToInt64(row("No_Bust")))
        Next
        ' What page_load stored after its games is the same summary.
        Assert.Equal(busts.Rows.Count, New SaveGameResultLogic().GetBusterCount(settingsId).Rows.Count)
        Assert.Equal(summary.Rows.Count, New SaveGameResultLogic().GetRoutineCount(settingsId).Rows.Count)
    End Sub

    <Fact>
    Public Sub DeletesRemoveWhatTheyNameAndNothingElse()
        Dim settingsId = Game.SavedRun("deleted")
        Dim other = Game.SavedRun("kept")
        Dim saves = ReportTests.Saves(settingsId)
        Dim results = Function() New SaveGameResultLogic()

        results().DeleteResultBySaveId(saves(0))
        Assert.Empty(results().FetchResult_ForUserWithCount_ForSummeryOfCount(saves(0).ToString()).Rows)
        Assert.NotEmpty(results().FetchResult_ForUserWithCount_ForSummeryOfCount(saves(1).ToString()).Rows)
        results().DeleteBusterResultBy_SaveId(saves(0))
        Assert.Empty(results().FetchResult_ForBusterWithCount_ForSummeryOfCount(saves(0).ToString()).Rows)
        Assert.NotEmpty(results().FetchResult_ForBusterWithCount_ForSummeryOfCount(saves(1).ToString()).Rows)
        results().DeleteSavedResult(saves(0))
        Assert.Equal({saves(1)}, ReportTests.Saves(settingsId))

        results().DeleteRoutineCount(settingsId)
        results().DeleteBusterCount(settingsId)
        Assert.Empty(results().GetRoutineCount(settingsId).Rows)
        Assert.Empty(results().GetBusterCount(settingsId).Rows)
        results().DeleteAlternateBusterResultBy_SaveId(other)
        Assert.Empty(results().GetBusterCount(other).Rows)
        Assert.NotEmpty(results().GetRoutineCount(other).Rows)
        results().DeleteTotalNoOfgames(settingsId)
        Assert.Null(Db.Scalar("SELECT No_Of_Game FROM Blackjack_Simulator_No_Of_Game WHERE Settings_Id = @p0", settingsId))
        results().DeleteAlternateRoutineCount(settingsId)
        Assert.Null(Db.Scalar("SELECT Settings_ID FROM Blackjack_Simulator_AlternateData WHERE Settings_ID = @p0", settingsId))
        Assert.NotNull(Db.Scalar("SELECT Settings_ID FROM Blackjack_Simulator_AlternateData WHERE Settings_ID = @p0", other))

        results().DeleteAllBusterResult(settingsId)
        Assert.Empty(results().FetchResult_ForBusterWithCount_ForSummeryOfCount(saves(1).ToString()).Rows)
        results().DeleteAllSavedResult(settingsId)
        Assert.Empty(ReportTests.Saves(settingsId))
        Assert.Equal(2, ReportTests.Saves(other).Length)
    End Sub

End Class
