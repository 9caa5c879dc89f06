''' <summary>
''' Integration tests that run whole blackjack simulations through Game.Play and check both the HTML
''' it returns and the rows it writes to the database. Each test starts from Game.Rules, gets its
''' own settings id from Game.NewSettings so that per-settings queries see only its own run, and
''' then overrides a few rule keys. Shown runs are checked by parsing the HTML with RoundsAddUp and
''' Money. Saved runs (PRType "Save") are checked through SaveGameResultLogic and direct SQL via
''' Db.Scalar. Checks on rows shared by all runs, under fixed Save_ID or Settings_ID values, compare
''' counts taken before and after instead of absolute totals.
''' </summary>
Public Class SimulationTests

    <Fact>
    Public Sub ShownRunHandsBackTheRoundAndFinalTablesThatAddUp()
        Dim rule = Game.Rules()
        rule("PSimID") = Game.NewSettings("shown")
        Dim html = Game.Play(rule)
        Assert.Contains("Final Results 200 Rounds", html)
        RoundsAddUp(html, 200, 2)
        ' A run that is only shown must leave no saved results under its settings id.
        Assert.Empty(New SaveGameResultLogic().FetchAllResult_BySettingId(CStr(rule("PSimID"))).Rows)
    End Sub

    <Fact>
    Public Sub AShortShoeServesEveryRoundOfFivePlayers()
        ' One deck at 75% leaves 13 cards at the shuffle point, fewer than a round of 5 may take.
        Dim rule = Game.Rules()
        rule("PSimID") = Game.NewSettings("short shoe")
        rule("Pdeckno") = 1
        rule("PPlayerCnt") = 5
        rule("PRounds") = 100L
        ' Each of the 100 rounds must appear, and there must be exactly five player rows whose sum
        ' the dealer's total balances.
        RoundsAddUp(Game.Play(rule), 100, 5)
    End Sub

    <Fact>
    Public Sub AShownRunPastTheDisplaysRowsStillEndsWithItsFinalResults()
        ' One deck and 7 players shuffle nearly every round, so 3,000 rounds pass the 5,000 display rows.
        Dim rule = Game.Rules()
        rule("PSimID") = Game.NewSettings("long shown run")
        rule("Pdeckno") = 1
        rule("PPlayerCnt") = 7
        rule("PRounds") = 3000L
        ' The Char "Y" turns card display on; the heading checked below prints the round count
        ' with a thousands separator.
        rule("Pshowcards") = "Y"c
        Assert.Contains("Final Results 3,000 Rounds", Game.Play(rule))
    End Sub

    ''' <summary>Every round is shown, and the dealer wins what the players lose.</summary>
    Private Shared Sub RoundsAddUp(ByVal html As String, ByVal rounds As Integer, ByVal playerCount As Integer)
        ' Each "Dealer showing" marks one displayed round, so a dropped or repeated round changes
        ' this count.
        Assert.Equal(rounds, Text.RegularExpressions.Regex.Matches(html, "Dealer showing").Count)
        ' The pattern matches the exact row markup, including its double space, and captures a
        ' player's amount, which may be negative and carry commas; the dealer's amount carries "$"
        ' and may have a minus on either side of it.
        Dim players = Text.RegularExpressions.Regex.Matches(html, "<tr  bgcolor=#F0F8FF><td>\d+</td><td><b>(-?[\d,]+)</b>")
        Dim dealer = Text.RegularExpressions.Regex.Match(html, "<td>Dealer</td><td><b>(-?\$[-\d,]+)</b>")
        Assert.Equal(playerCount, players.Count)
        Dim sum = 0D
        For Each m As Text.RegularExpressions.Match In players
            sum += Money(m.Groups(1).Value)
        Next
        ' For example, players at +10 and -30 sum to -20, so the dealer must read $20.
        Assert.Equal(-sum, Money(dealer.Groups(1).Value))
    End Sub

    <Fact>
    Public Sub CountsOfARunWhoseResultHeadWasNotSavedAreRefused()
        ' FetchResultOfHead_Mod answers 0 when the head could not be saved.
        Dim row As New Collections.Generic.List(Of String) From {"1 ", "-100", "0", "5", "2.5", "1.2", "1", "2", "1", "0", "0", "0", "0"}
        ' This counts rows in both count tables under either Save_ID, so a write that slips
        ' through under the refused head shows up as a change.
        Dim stored = Function() Convert.ToInt64(Db.Scalar("SELECT (SELECT COUNT(*) FROM Blackjack_Simulator_ResultCount WHERE Save_ID IN (0, 373)) + (SELECT COUNT(*) FROM Blackjack_Simulator_BustCount WHERE Save_ID IN (0, 373))"))
        Dim before = stored()
        ' A head id of 0 must raise ArgumentException, and the check below shows nothing was
        ' written first.
        Assert.Throws(Of ArgumentException)(Sub() Call New SaveGameResultLogic().SaveCountResult(New ArrayList From {row}, 0))
        Assert.Throws(Of ArgumentException)(Sub() Call New SaveGameResultLogic().SaveBustCount(New ArrayList From {row}, 0))
        Assert.Equal(before, stored())
    End Sub

    Private Shared Function Money(ByVal text As String) As Decimal
        ' This strips "$" and commas before parsing, so "-$1,250" becomes -1250.
        Return Decimal.Parse(text.Replace("$", "").Replace(",", ""))
    End Function

    <Fact>
    Public Sub ASavedRunWithRangeFlagsStoresEveryGameWhenItsStrategyHasNoBands()
        Dim rule = Game.Rules()
        rule("PSimID") = Game.NewSettings("no bands")
        rule("PRType") = "Save"
        rule("PRange1") = 1
        rule("PRange2") = 1
        ' The new settings have no strategy bands, yet the range flags must not stop any of the
        ' three games from being stored.
        rule("PCntgame") = 3
        Game.Play(rule)
        Assert.Equal(3, New SaveGameResultLogic().FetchAllResult_BySettingId(CStr(rule("PSimID"))).Rows.Count)
    End Sub

    <Fact>
    Public Sub SavedRunStoresWhatItReturned()
        Dim rule = Game.Rules()
        Dim settingsId = Game.NewSettings("saved")
        ' Strategy ranges are keyed by simulator id, which is read from the settings row created
        ' above.
        Dim simulatorId = Convert.ToInt64(Db.Scalar("SELECT Simulator_Id FROM Blackjack_Simulator_UserSettings WHERE Settings_ID = @p0", settingsId))
        Dim strategy As New StrategyLogic()
        strategy.Insert_Range(New DataLayer.StrategyObject With {.Simulator_Id = simulatorId.ToString(), .Simulator_BetAmount_HL = 10})
        ' This gives the strategy one band (HL bet 10), so the saved games produce range counts.
        strategy.Update_RangeTables(simulatorId)
        rule("PSimID") = settingsId
        rule("PRType") = "Save"
        rule("PRange1") = 1
        rule("PCntgame") = 2
        Dim html = Game.Play(rule)

        Dim results As New SaveGameResultLogic()
        Dim saves = results.FetchAllResult_BySettingId(settingsId.ToString())
        Assert.Equal(2, saves.Rows.Count)
        ' The second returned row is used as the last save.
        Dim lastSave = Convert.ToInt64(saves.Rows(1)("Save_ID"))
        ' Every save balances: what the players win the dealer loses.
        For Each save As DataRow In saves.Rows
            Assert.Equal(0D, Convert.ToDecimal(Db.Scalar("SELECT SUM(Win_Lost_Amount) FROM Blackjack_ResultFinal WHERE Save_ID = @p0", save("Save_ID"))))
        Next
        Dim dealer = Convert.ToDecimal(Db.Scalar("SELECT Win_Lost_Amount FROM Blackjack_ResultFinal WHERE Save_ID = @p0 AND Player_Seq = 'Dealer'", lastSave))
        ' The alternate data stored after the last game holds the figures over both games.
        Dim alternate = Function(column As String) Convert.ToDouble(Db.Scalar("SELECT " & column & " FROM Blackjack_Simulator_AlternateData WHERE Settings_ID = @p0", settingsId))
        ' 400 is the total number of rounds over both games, matching TotalRound; the 0.006 margin
        ' allows for rounding in the stored per-round figure.
        Dim dealerPerRound = Convert.ToDouble(Db.Scalar("SELECT SUM(f.Win_Lost_Amount) FROM Blackjack_ResultFinal f JOIN Blackjack_Simulator_SaveResult s ON s.Save_ID = f.Save_ID WHERE s.Settings_ID = @p0 AND f.Player_Seq = 'Dealer'", settingsId)) / 400
        Assert.Equal(400.0, alternate("TotalRound"))
        Assert.InRange(alternate("PerRound"), dealerPerRound - 0.006, dealerPerRound + 0.006)
        ' With this format, 1234 prints as "$1,234" and -1234 as "-$1,234".
        Assert.Contains("<td>Dealer</td><td><b>" & dealer.ToString("$###,###,##0") & "</b>", html)
        ' One range count a game (a dealer's result of 0 falls in no band), bust counts for every
        ' save, and their sums per settings id.
        Dim counted = results.highrange(simulatorId.ToString()).Rows(0)(0)
        Dim lost = New SaveGameResultLogic().lowrange(simulatorId.ToString()).Rows(0)(0)
        Dim even = Convert.ToInt64(Db.Scalar("SELECT COUNT(*) FROM Blackjack_ResultFinal f JOIN Blackjack_Simulator_SaveResult s ON s.Save_ID = f.Save_ID WHERE s.Settings_ID = @p0 AND f.Player_Seq = 'Dealer' AND f.Win_Lost_Amount = 0", settingsId))
        ' Each game whose dealer result is not 0 adds one high or low range count, and a DBNull
        ' sum counts as 0.
        Assert.Equal(2L - even, If(IsDBNull(counted), 0L, Convert.ToInt64(counted)) + If(IsDBNull(lost), 0L, Convert.ToInt64(lost)))
        Assert.NotEmpty(New SaveGameResultLogic().FetchResult_ForBusterWithCount_ForSummeryOfCount(lastSave.ToString()).Rows)
        Assert.NotEmpty(New SaveGameResultLogic().GetBusterCount(settingsId).Rows)
        Assert.NotEmpty(New SaveGameResultLogic().GetRoutineCount(settingsId).Rows)
        Dim games = Function() Convert.ToInt64(Db.Scalar("SELECT No_Of_Game FROM Blackjack_Simulator_No_Of_Game WHERE Settings_Id = @p0", settingsId))
        Assert.Equal(2L, games())
        ' This overwrites the stored game count with 7 before UpdateNoofGames is checked for
        ' restoring it.
        Call New SaveGameResultLogic().InsertNoOfGames(New DataLayer.StrategyObject With {.Simulator_SettingId = settingsId, .Simulator_No_Of_Game = 7})
        Assert.Equal(7L, games())
        Call New SaveGameResultLogic().UpdateNoofGames(settingsId)
        ' After the update, the stored count is back to 2, matching the two saves.
        Assert.Equal(2L, games())
        Dim blankHeads = Function() Convert.ToInt64(Db.Scalar("SELECT COUNT(*) FROM Blackjack_Simulator_SaveResult WHERE Settings_ID = 0"))
        Dim before = blankHeads()
        ' Earlier runs may already have left heads under Settings_ID 0, so the check expects
        ' exactly one more rather than a fixed total.
        Call New SaveGameResultLogic().UpdateIntoResultFinal()
        Assert.Equal(before + 1, blankHeads())
    End Sub

End Class
