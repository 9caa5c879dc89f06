Imports System.Linq

''' <summary>
''' Each test saves games through page_load or StrategyLogic, then reads them back through
''' SaveGameResultLogic, SummeryCls and Buster; each one makes new settings and checks only rows
''' under those ids.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Gives the save ids of every saved game of the settings, in the order the fetch returns them;
    ''' the tests take element 0 as the run's first game.
    ''' </summary>
    Private Shared Function Saves(ByVal settingsId As Integer) As Long()
        Return New SaveGameResultLogic().FetchAllResult_BySettingId(settingsId.ToString()).Rows.Cast(Of DataRow)().
            Select(Function(r) Convert.ToInt64(r("Save_ID"))).ToArray()
    End Function

    <Fact>
    Public Sub SavedResultsAreReportedBack()
        ' A run of two games gives two saves of 200 rounds each under these settings.
        Dim settingsId = Game.SavedRun("reported")
        Dim save = Saves(settingsId)(0)
        Dim results As New SaveGameResultLogic()
        Dim html = results.FetchResult_ForUser(save.ToString()).ToString()
        Assert.Contains("Final Results 200 Rounds", html)
        Assert.Contains(">Dealer<", html)
        ' The save points back to the settings it was made under.
        Assert.Equal(settingsId, Convert.ToInt32(New SaveGameResultLogic().Fetch_SettingsIdBySaveId(save).Rows(0)("Settings_ID")))
        ' Each save holds one game, so its rounds are the 200 of PRounds, not the 400 of the whole
        ' run.
        Assert.Equal(200.0, New SaveGameResultLogic().CalculaterGRounds(save.ToString()))
        Assert.Equal(200L, Convert.ToInt64(New SaveGameResultLogic().Fetch_CroundsBySaveId(save).Rows(0)("CRounds")))
        Assert.Equal("reported", New SaveGameResultLogic().GetSimulatorName(settingsId.ToString())(0))
        ' Summaries and results are kept per save, so the two games give two rows.
        Assert.Equal(2, New SaveGameResultLogic().GetSavedSummary(settingsId.ToString()).Rows.Count)
        Assert.Equal(2, New SaveGameResultLogic().FetchResult_BySettingId(settingsId.ToString()).Rows.Count)
        ' This gives three rows for each of the two saves.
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
        ' The stored per-range rows of this save agree with the report, since their occurrences
        ' sum to its 200 rounds.
        Assert.Equal(200.0, rows.Rows.Cast(Of DataRow)().Sum(Function(r) Convert.ToDouble(r("Save_Occurs"))))
        Assert.NotEmpty(New SaveGameResultLogic().GetCombinedRoutineCount(settingsId.ToString(), save).Rows)

        ' The readers hand the connection back, so one object reads them all, as a page does.
        Dim reader As New SaveGameResultLogic()
        Assert.NotEmpty(reader.GetRoutineCount(settingsId).Rows)
        Assert.NotEmpty(reader.GetBusterCount(settingsId).Rows)
        Assert.NotEmpty(reader.GetCombinedRoutineCount(settingsId.ToString(), save).Rows)
        Assert.Equal(2, reader.GetSavedSummary(settingsId.ToString()).Rows.Count)
        Dim summary = reader.GetSelectedData(settingsId)
        Assert.Equal(settingsId, Convert.ToInt32(summary.Rows(0)("Settings_ID")))
        Assert.True(summary.Columns.Contains("AVERAGEEV"))
        ' Unlike the per-save summary, this holds one row for the settings as a whole.
        Assert.Equal(1, reader.GetSelectedDataFor_SummaryofCount(settingsId).Rows.Count)
        ' The range number is passed as a string.
        Assert.NotEmpty(reader.GetBet_in_Units("3", settingsId.ToString()).Rows)
        ' The first read is repeated at the end, after every other reader has used the same
        ' object.
        Assert.NotEmpty(reader.GetRoutineCount(settingsId).Rows)
    End Sub

    ''' <summary>
    ''' Range 24 must show on the count report with its own units, not only ranges 1 to 4.
    ''' </summary>
    <Fact>
    Public Sub TheCountReportShowsTheUnitsOfRange24()
        ' Range 4 is left empty and range 24 takes its counts, at 7 units.
        Dim rule = Game.Rules()
        ' Both the settings row and the rules below carry 7 units for range 24.
        rule("PSimID") = Game.NewSettings("range 24", 7D)
        rule("PRType") = "Save"
        rule("PEndGRP4") = 2D
        rule("PBetGRP24") = 7D : rule("PstartGRP24") = 2D : rule("PEndGRP24") = 100D
        Game.Play(rule)
        Dim save = Saves(CInt(rule("PSimID")))(0)
        Dim counts As New SaveGameResultLogic()
        ' This is called only for what the object keeps for the report; its returned table is not
        ' used.
        counts.GetPlyr_betamnt_rnd(save)
        ' 7 units times 2 players times a bet of 10 gives $140.
        Assert.Contains("<td>7</td><td>$140</td>", counts.FetchResult_ForUserWithCount(save.ToString()).ToString())
    End Sub

    <Fact>
    Public Sub BetsInUnitsComeFromTheCountRangeOfTheSettings()
        Dim settingsId = Game.NewSettings("units")
        ' NewSettings stores 2 units for range 3 and 4 units for range 4.
        Assert.Equal(2D, Convert.ToDecimal(New SaveGameResultLogic().GetBet_in_Units("3", settingsId.ToString()).Rows(0)("BetAmt")))
        Assert.Equal(4D, Convert.ToDecimal(New SaveGameResultLogic().GetBet_in_Units("4", settingsId.ToString()).Rows(0)("BetAmt")))
    End Sub

    <Fact>
    Public Sub SettingsWithNoSavedRunHaveEmptySummaries()
        Dim settingsId = Game.NewSettings("never saved").ToString()
        ' With no save, both summaries come back as empty tables rather than failing.
        Assert.Empty(New SummeryCls().CountTheSummery(settingsId).Rows)
        Assert.Empty(New Buster().BusterSummery(settingsId).Rows)
    End Sub

    <Fact>
    Public Sub SummariesSumEverySaveOfTheSettingsRangeByRange()
        ' Two games of the same rules.
        CheckSummaries(Game.SavedRun("summed"), 400)
        ' Saves that met different ranges: with a reshuffle every round the true count stays at its
        ' start, -20 (below -2) in the first game and 6 (0 to 2) in the next two.
        Dim rule = Game.Rules()
        rule("PSimID") = Game.NewSettings("summed apart")
        rule("PRType") = "Save"
        rule("PShuffleprc") = 1
        ' The last field of the count method string is the starting count.
        rule("PCntmethodNameV") = "Hi-Lo,-1.0,1.0,1.0,1.0,1.0,1.0,0.0,0.0,0.0,-1.0,-20"
        Game.Play(rule)
        rule("PCntmethodNameV") = "Hi-Lo,-1.0,1.0,1.0,1.0,1.0,1.0,0.0,0.0,0.0,-1.0,6"
        ' This call adds two more saves, three in all, so the settings cover 600 rounds.
        rule("PCntgame") = 2
        Game.Play(rule)
        CheckSummaries(CInt(rule("PSimID")), 600)
    End Sub

    ''' <summary>
    ''' Both summaries hold one row per range that any save met, with the counts of the saves that
    ''' met it summed, and are what page_load stored after its games.
    ''' </summary>
    Private Shared Sub CheckSummaries(ByVal settingsId As Integer, ByVal rounds As Double)
        Dim saves = ReportTests.Saves(settingsId)
        ' The count rows of every save of the settings are flattened into one list for comparison.
        Dim perSave = saves.SelectMany(Function(s) New SaveGameResultLogic().FetchResult_ForUserWithCount_ForSummeryOfCount(s.ToString()).Rows.Cast(Of DataRow)()).ToArray()
        Dim summer As New SummeryCls()
        Dim summary = summer.CountTheSummery(settingsId.ToString())
        ' The summary has one row for each distinct Save_From, the start of a range, across all
        ' saves.
        Assert.Equal(perSave.Select(Function(r) Convert.ToDouble(r("Save_From"))).Distinct().Count(), summary.Rows.Count)
        ' The same object sums the same again.
        Dim again = summer.CountTheSummery(settingsId.ToString())
        ' Summing twice on one object gives the same rows, so CountTheSummery adds nothing to what
        ' an earlier call left behind.
        Assert.Equal(summary.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)),
                     again.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)))
        For Each row As DataRow In summary.Rows
            Dim from = Convert.ToDouble(row("Save_From"))
            Dim matching = perSave.Where(Function(r) Convert.ToDouble(r("Save_From")) = from).ToArray()
            Dim occurs = matching.Sum(Function(r) Convert.ToDouble(r("Save_Occurs")))
            Assert.Equal(occurs, Convert.ToDouble(row("Save_Occurs")))
            ' The percent is occurrences over all rounds of the settings, rounded to 5 places and
            ' then times 100: 200 of 400 gives 0.5, then 50.
            Assert.Equal(Math.Round(occurs / rounds, 5) * 100, Convert.ToDouble(row("Save_OccursPercent")), 6)
            ' The EV is weighted by occurrences.
            Dim ev = matching.Sum(Function(r) Convert.ToDouble(r("Save_EV")) * Convert.ToDouble(r("Save_Occurs"))) / occurs
            Assert.Equal(ev, Convert.ToDouble(row("Save_EV")), 6)
        Next

        Dim busts = New Buster().BusterSummery(settingsId.ToString())
        ' Bust counts are checked the same way, keyed by Bust_From.
        Dim bustsPerSave = saves.SelectMany(Function(s) New SaveGameResultLogic().FetchResult_ForBusterWithCount_ForSummeryOfCount(s.ToString()).Rows.Cast(Of DataRow)()).ToArray()
        Assert.Equal(bustsPerSave.Select(Function(r) Convert.ToDouble(r("Bust_From"))).Distinct().Count(), busts.Rows.Count)
        For Each row As DataRow In busts.Rows
            Dim from = Convert.ToDouble(row("Bust_From"))
            ' Each of these seven columns must equal that column summed over the saves' rows for
            ' this range.
            For Each name In {"No_Bust", "Bust_3", "Bust_4", "Bust_5", "Bust_6", "Bust_7", "Bust_8"}
                Assert.Equal(bustsPerSave.Where(Function(r) Convert.ToDouble(r("Bust_From")) = from).Sum(Function(r) Convert.ToInt64(r(name))), Convert.ToInt64(row(name)))
            Next
        Next
        ' What page_load stored after its games is the same summary.
        Assert.Equal(busts.Rows.Count, New SaveGameResultLogic().GetBusterCount(settingsId).Rows.Count)
        ' The stored routine count holds one row per range, as many as the freshly summed summary.
        Assert.Equal(summary.Rows.Count, New SaveGameResultLogic().GetRoutineCount(settingsId).Rows.Count)
    End Sub

    ''' <summary>
    ''' Deletes by save id touch only that save, and deletes by settings id touch only those
    ''' settings, leaving the other run whole.
    ''' </summary>
    <Fact>
    Public Sub DeletesRemoveWhatTheyNameAndNothingElse()
        Dim settingsId = Game.SavedRun("deleted")
        Dim other = Game.SavedRun("kept")
        Dim saves = ReportTests.Saves(settingsId)
        ' Each call makes a new logic object, so nothing from one delete carries into the next
        ' read.
        Dim results = Function() New SaveGameResultLogic()

        ' The first save's count rows go, while the second save's remain.
        results().DeleteResultBySaveId(saves(0))
        Assert.Empty(results().FetchResult_ForUserWithCount_ForSummeryOfCount(saves(0).ToString()).Rows)
        Assert.NotEmpty(results().FetchResult_ForUserWithCount_ForSummeryOfCount(saves(1).ToString()).Rows)
        results().DeleteBusterResultBy_SaveId(saves(0))
        Assert.Empty(results().FetchResult_ForBusterWithCount_ForSummeryOfCount(saves(0).ToString()).Rows)
        Assert.NotEmpty(results().FetchResult_ForBusterWithCount_ForSummeryOfCount(saves(1).ToString()).Rows)
        results().DeleteSavedResult(saves(0))
        ' After the saved result itself is removed, only the second save id is listed.
        Assert.Equal({saves(1)}, ReportTests.Saves(settingsId))

        ' Stored routine and bust counts are removed by settings id.
        results().DeleteRoutineCount(settingsId)
        results().DeleteBusterCount(settingsId)
        Assert.Empty(results().GetRoutineCount(settingsId).Rows)
        Assert.Empty(results().GetBusterCount(settingsId).Rows)
        ' Given the other settings id, this removes its stored bust counts but leaves its routine
        ' counts.
        results().DeleteAlternateBusterResultBy_SaveId(other)
        Assert.Empty(results().GetBusterCount(other).Rows)
        Assert.NotEmpty(results().GetRoutineCount(other).Rows)
        results().DeleteTotalNoOfgames(settingsId)
        ' ExecuteScalar gives Nothing when no row matches, so Null means the game-count row is
        ' gone.
        Assert.Null(Db.Scalar("SELECT No_Of_Game FROM Blackjack_Simulator_No_Of_Game WHERE Settings_Id = @p0", settingsId))
        results().DeleteAlternateRoutineCount(settingsId)
        Assert.Null(Db.Scalar("SELECT Settings_ID FROM Blackjack_Simulator_AlternateData WHERE Settings_ID = @p0", settingsId))
        ' The alternate data of the other settings is kept.
        Assert.NotNull(Db.Scalar("SELECT Settings_ID FROM Blackjack_Simulator_AlternateData WHERE Settings_ID = @p0", other))

        ' Deleting by settings id also removes the bust rows of the remaining save.
        results().DeleteAllBusterResult(settingsId)
        Assert.Empty(results().FetchResult_ForBusterWithCount_ForSummeryOfCount(saves(1).ToString()).Rows)
        results().DeleteAllSavedResult(settingsId)
        Assert.Empty(ReportTests.Saves(settingsId))
        ' The other run keeps both of its saves.
        Assert.Equal(2, ReportTests.Saves(other).Length)
    End Sub

    ''' <summary>
    ''' InsertAlternateBusterCount and InsertAlternateRoutineCount must store every row or none.
    ''' </summary>
    <Fact>
    Public Sub ACountCopyThatFailsPartwayStoresNoRow()
        ' A saved run's stored bust counts and its count summary, each with its second row deleted,
        ' so that the copy fails after its first row was sent.
        Dim saved = Game.SavedRun("copied")
        Dim settingsId = Game.NewSettings("copy")
        Dim busts = New SaveGameResultLogic().GetBusterCount(saved)
        ' DataRow.Delete on a row that came unchanged from a fetch only marks it, and any later
        ' read of its fields throws DeletedRowInaccessibleException.
        busts.Rows(1).Delete()
        Assert.Throws(Of DeletedRowInaccessibleException)(Sub() Call New SaveGameResultLogic().InsertAlternateBusterCount(busts, settingsId))
        ' Nothing is stored under the target settings, not even row 0, which was sent before the
        ' failure.
        Assert.Empty(New SaveGameResultLogic().GetBusterCount(settingsId).Rows)

        ' The count summary of the saved run is the second table to copy.
        Dim counts = New SummeryCls().CountTheSummery(saved.ToString())
        counts.Rows(1).Delete()
        Assert.Throws(Of DeletedRowInaccessibleException)(Sub() Call New SaveGameResultLogic().InsertAlternateRoutineCount(counts, settingsId))
        ' The routine copy likewise leaves no row behind.
        Assert.Empty(New SaveGameResultLogic().GetRoutineCount(settingsId).Rows)
    End Sub

End Class
