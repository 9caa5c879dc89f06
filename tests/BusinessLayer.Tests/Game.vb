Imports System.Collections.Generic
Imports System.Reflection

''' <summary>
''' Test helper: calls Results.page_load the way a site's page does, by parameter name, with a
''' plain rule set (6 decks, 3 to 2, dealer stands on soft 17, basic strategy from the seeded
''' charts) where a test names no value of its own.
''' </summary>
Friend Module Game

    ' The first (basic strategy) chart of a seeded chart table.
    Friend Function Chart(ByVal table As String, ByVal column As String) As String
        Return Convert.ToString(Db.Scalar("SELECT " & column & " FROM " & table & " LIMIT 1"))
    End Function

    Friend Function Rules() As Dictionary(Of String, Object)
        Dim rule As New Dictionary(Of String, Object) From {
            {"PCntgame", 1}, {"PTCShuffle", -100D}, {"PCntUpto", 1}, {"PUType", "User"}, {"PTempDisp", "Y"c}, {"PRounds", 200L},
            {"PBetAmt", 10L}, {"Pdeckno", 6}, {"PShuffleprc", 75}, {"Pshowcards", "N"c}, {"PMaxSplit", 4},
            {"PMaxSplita", 2}, {"PDoubleAftSplit", "Y"c}, {"PBJpay", 1.5D}, {"PSrndOptions", "N"c},
            {"PDLRHitSoft17", "N"c}, {"PEvenMoney", "N"}, {"PEvenMoneyText", "Never"}, {"PInsurance", "N"},
            {"PInsuranceText", "Never"}, {"PGameStyle", "S"c}, {"PGameStyleText", "Standard"}, {"PPlayerCnt", 2},
            {"PSplitCode", Chart("Blackjack_Simulator_Split", "Split_Code")},
            {"PDoubleCode", Chart("Blackjack_Simulator_DoubleHard", "DoubleHard_Code")},
            {"PDoubleSCode", Chart("Blackjack_Simulator_DoubleHitSoft", "DoubleHitSoft_Code")},
            {"PSrndCode", Chart("Blackjack_Simulator_SurrenderGame", "SurrenderGame_Code")},
            {"PHitCode", Chart("Blackjack_Simulator_Hit", "Hit_Code")},
            {"PHitsCode", Chart("Blackjack_Simulator_Hit", "HitSoft_Code")},
            {"Padmincode1", ""}, {"Pbankcover", 100D}, {"PCodeCnt", "T"c}, {"PMax_Bet", 500L}, {"PMin_Bet", 10L},
            {"PTrip_bankroll_per_player", 10000L}, {"PStrategyType", "Basic"},
            {"PCntmethodNameV", "Hi-Lo,-1.0,1.0,1.0,1.0,1.0,1.0,0.0,0.0,0.0,-1.0,0"},
            {"PIncludeStat", New String("Y"c, 25).ToCharArray()}, {"PForceCode", New String("0"c, 21)},
            {"PRType", "Show"}, {"PSimName", "Test run"}, {"PSimDesc", "plain rules"}, {"PBuster", "True"},
            {"SpotTruecountfrom", NoSpots}, {"SpotTruecountto", NoSpots}, {"SpotDecksPlayedOrMore", NoSpots},
            {"SpotNoofplay", NoSpots}, {"PA23", "0"}, {"PAOr23", ""}, {"PProgressiveWin", "0"}, {"PProgressiveLose", "0"}}
        ' Count ranges: true count below -2, -2 to 0, 0 to 2, 2 and above; bets of 1, 1, 2 and 4 units.
        Dim bounds() As Decimal = {-100, -2, 0, 2, 100}
        Dim units() As Decimal = {1, 1, 2, 4}
        For group = 1 To 24
            Dim i = Math.Min(group, 4) - 1
            rule("PBetGRP" & group) = If(group <= 4, units(i), 0D)
            rule("PstartGRP" & group) = If(group <= 4, bounds(i), 0D)
            rule("PEndGRP" & group) = If(group <= 4, bounds(i + 1), 0D)
        Next
        Return rule
    End Function

    ''' <summary>A new strategy with one settings row, saved through StrategyLogic; returns the settings id.</summary>
    Friend Function NewSettings(ByVal name As String, Optional ByVal unitsOfRange24 As Decimal = 0) As Integer
        Dim logic As New StrategyLogic()
        Dim strategy As New DataLayer.StrategyObject With {.Simulator_Name = name, .Simulator_Description = "test strategy"}
        logic.Strategy_Insert(strategy)
        Dim owner As Long = New Random().Next(100000, 999999)
        Dim settings As New DataLayer.StrategyObject With {.Simulator_Id = strategy.Simulator_Id, .Simulator_UserId = owner,
            .Simulator_DecksID = 4, .Simulator_Player_Id = 2, .Simulator_CardCountingId = 1, .Simulator_BetAmount = 10D, .Simulator_Handsperround = 60,
            .Simulator_G1BetAmount = 1, .Simulator_G2BetAmount = 1, .Simulator_G3BetAmount = 2, .Simulator_G4BetAmount = 4, .Simulator_G24BetAmount = unitsOfRange24}
        logic.Strategy_Insert_ForUserSettings(settings)
        Return CInt(logic.Strategy_Fetch_FromUserSettingByUserID(settings).Rows(0)("Settings_ID"))
    End Function

    ' A strategy with settings, saved with two games of 200 rounds; returns the settings id.
    Friend Function SavedRun(ByVal name As String) As Integer
        Dim rule = Rules()
        rule("PSimID") = NewSettings(name)
        rule("PRType") = "Save"
        rule("PCntgame") = 2
        Play(rule)
        Return CInt(rule("PSimID"))
    End Function

    Private Const NoSpots As String = "NA,NA,NA,NA,NA,NA,NA,NA,NA,NA"

    ''' <summary>Runs page_load with these values (and empty ones for the rest); returns dtRESULT.</summary>
    Friend Function Play(ByVal rule As Dictionary(Of String, Object)) As String
        Dim method As MethodInfo = GetType(Results).GetMethod("page_load")
        Dim parameters = method.GetParameters()
        Dim args(parameters.Length - 1) As Object
        For i = 0 To parameters.Length - 1
            Dim type As Type = parameters(i).ParameterType
            If type.IsByRef Then type = type.GetElementType()
            Dim value As Object = Nothing
            If rule.TryGetValue(parameters(i).Name, value) Then
                args(i) = Convert.ChangeType(value, type)
            ElseIf type Is GetType(String) Then
                args(i) = ""
            ElseIf type Is GetType(Char) Then
                args(i) = " "c
            Else
                args(i) = Convert.ChangeType(0, type)
            End If
        Next
        method.Invoke(New Results(), args)
        Return CStr(args(Array.FindIndex(parameters, Function(p) p.Name = "dtRESULT")))
    End Function

End Module
