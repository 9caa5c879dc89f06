Imports DataLayer

Partial Public Class Results

    ''' <summary>
    ''' Runs PCntgame games of PRounds blackjack rounds each under one rule set. It builds HTML
    ''' rows for the rounds, final results and decision statistics. When PRType is "Save" it
    ''' also stores headers, summaries, range rows and counting statistics, and PUpdateValue
    ''' suppresses some of those writes.
    ''' </summary>
    Public Sub page_load(ByVal PRange1 As Integer, _
                                ByVal PRange2 As Integer, _
                                ByVal PRange3 As Integer, _
                                ByVal PRange4 As Integer, _
                                ByVal PRange5 As Integer, _
                                ByVal PRange6 As Integer, _
                                ByVal PRange7 As Integer, _
                                ByVal PRange8 As Integer, _
                                ByVal PRange9 As Integer, _
                                ByVal PRange10 As Integer, _
                                ByVal PRange11 As Integer, _
                                ByVal PRange12 As Integer, _
                                ByVal PRange13 As Integer, _
                                ByVal PRange14 As Integer, _
                                ByVal PRange15 As Integer, _
                                ByVal PRange16 As Integer, _
                                ByVal PRange17 As Integer, _
                                ByVal PRange18 As Integer, _
                                ByVal PRange19 As Integer, _
                                ByVal PRange20 As Integer, _
                                ByVal PRange21 As Integer, _
                                ByVal PUpdateValue As Integer, _
                                ByVal PCntUpto As Integer, _
                                ByVal PCntgame As Integer, _
                                ByVal PUType As String, _
                                ByVal PTCShuffle As Decimal, _
                                ByVal PTempDisp As Char, _
                                ByVal PRounds As Long, _
                                ByVal Pdisplayevery As String, _
                                ByVal PBetAmt As Long, _
                                ByVal Pdeckno As Integer, _
                                ByVal PShuffleprc As Integer, _
                                ByVal Pshowcards As Char, _
                                ByVal PMaxSplit As Integer, _
                                ByVal PMaxSplita As Integer, _
                                ByVal PDoubleAftSplit As Char, _
                                ByVal PBJpay As Decimal, _
                                ByVal PSrndOptions As Char, _
                                ByVal PDLRHitSoft17 As Char, _
                                ByVal PEvenMoney As String, _
                                ByVal PEvenMoneyText As String, _
                                ByVal PInsurance As String, _
                                ByVal PInsuranceText As String, _
                                ByVal PGameStyle As Char, _
                                ByVal PGameStyleText As String, _
                                ByVal PPlayerCnt As Integer, _
                                ByVal Pdesc1 As String, _
                                ByVal Pdesc2 As String, _
                                ByVal PSplitCode As String, _
                                ByVal PDoubleCode As String, _
                                ByVal PDoubleSCode As String, _
                                ByVal PSrndCode As String, _
                                ByVal PHitCode As String, _
                                ByVal PHitsCode As String, _
                                ByVal Padmincode1 As String, _
                                ByVal Pbankcover As Decimal, _
                                ByVal PCodeCnt As Char, _
                                ByVal PMax_Bet As Long, _
                                ByVal PTrip_bankroll_per_player As Long, _
                                ByVal PHeader_Unlimited As Integer, _
                                ByVal PDoubleCode_Greater_VC As String, _
                                ByVal PDoubleCode_Smaller_VC As String, _
                                ByVal PDoubleSCode_Greater_VC As String, _
                                ByVal PDoubleSCode_Smaller_VC As String, _
                                ByVal PSplitCode_Greater_VC As String, _
                                ByVal PSplitCode_Samller_VC As String, _
                                ByVal PHitCode_Greater_VC As String, _
                                ByVal PHitCode_Smaller_VC As String, _
                                ByVal PSrndCode_Greater_VC As String, _
                                ByVal PSrndCode_Smaller_VC As String, _
                                ByVal PHitSCode_Greater_VC As String, _
                                ByVal PHitSCode_Smaller_VC As String, _
                                ByVal PProgressiveWin As String, _
                                ByVal PProgressiveLose As String, _
                                ByVal PCntmethodNameV As String, _
                                ByVal PStrategyType As String, _
                                ByVal PBetGRP1 As Decimal, _
                                ByVal PBetGRP2 As Decimal, _
                                ByVal PBetGRP3 As Decimal, _
                                ByVal PBetGRP4 As Decimal, _
                                ByVal PBetGRP5 As Decimal, _
                                ByVal PBetGRP6 As Decimal, _
                                ByVal PBetGRP7 As Decimal, _
                                ByVal PBetGRP8 As Decimal, _
                                ByVal PBetGRP9 As Decimal, _
                                ByVal PBetGRP10 As Decimal, _
                                ByVal PBetGRP11 As Decimal, _
                                ByVal PBetGRP12 As Decimal, _
                                ByVal PBetGRP13 As Decimal, _
                                ByVal PBetGRP14 As Decimal, _
                                ByVal PBetGRP15 As Decimal, _
                                ByVal PBetGRP16 As Decimal, _
                                ByVal PBetGRP17 As Decimal, _
                                ByVal PBetGRP18 As Decimal, _
                                ByVal PBetGRP19 As Decimal, _
                                ByVal PBetGRP20 As Decimal, _
                                ByVal PBetGRP21 As Decimal, _
                                ByVal PBetGRP22 As Decimal, _
                                ByVal PBetGRP23 As Decimal, _
                                ByVal PBetGRP24 As Decimal, _
                                ByVal PstartGRP1 As Decimal, _
                                ByVal PEndGRP1 As Decimal, _
                                ByVal PstartGRP2 As Decimal, _
                                ByVal PEndGRP2 As Decimal, _
                                ByVal PstartGRP3 As Decimal, _
                                ByVal PEndGRP3 As Decimal, _
                                ByVal PstartGRP4 As Decimal, _
                                ByVal PEndGRP4 As Decimal, _
                                ByVal PstartGRP5 As Decimal, _
                                ByVal PEndGRP5 As Decimal, _
                                ByVal PstartGRP6 As Decimal, _
                                ByVal PEndGRP6 As Decimal, _
                                ByVal PstartGRP7 As Decimal, _
                                ByVal PEndGRP7 As Decimal, _
                                ByVal PstartGRP8 As Decimal, _
                                ByVal PEndGRP8 As Decimal, _
                                ByVal PstartGRP9 As Decimal, _
                                ByVal PEndGRP9 As Decimal, _
                                ByVal PstartGRP10 As Decimal, _
                                ByVal PEndGRP10 As Decimal, _
                                ByVal PstartGRP11 As Decimal, _
                                ByVal PEndGRP11 As Decimal, _
                                ByVal PstartGRP12 As Decimal, _
                                ByVal PEndGRP12 As Decimal, _
                                ByVal PstartGRP13 As Decimal, _
                                ByVal PEndGRP13 As Decimal, _
                                ByVal PstartGRP14 As Decimal, _
                                ByVal PEndGRP14 As Decimal, _
                                ByVal PstartGRP15 As Decimal, _
                                ByVal PEndGRP15 As Decimal, _
                                ByVal PstartGRP16 As Decimal, _
                                ByVal PEndGRP16 As Decimal, _
                                ByVal PstartGRP17 As Decimal, _
                                ByVal PEndGRP17 As Decimal, _
                                ByVal PstartGRP18 As Decimal, _
                                ByVal PEndGRP18 As Decimal, _
                                ByVal PstartGRP19 As Decimal, _
                                ByVal PEndGRP19 As Decimal, _
                                ByVal PstartGRP20 As Decimal, _
                                ByVal PEndGRP20 As Decimal, _
                                ByVal PstartGRP21 As Decimal, _
                                ByVal PEndGRP21 As Decimal, _
                                ByVal PstartGRP22 As Decimal, _
                                ByVal PEndGRP22 As Decimal, _
                                ByVal PstartGRP23 As Decimal, _
                                ByVal PEndGRP23 As Decimal, _
                                ByVal PstartGRP24 As Decimal, _
                                ByVal PEndGRP24 As Decimal, _
                                ByVal PIncludeStat() As Char, _
                                ByVal PForceCode As String, _
                                ByVal Pfilename As String, _
                                ByVal PSimID As Integer, _
                                ByVal PRType As String, _
                                ByVal PSimName As String, _
                                ByVal PSimDesc As String, _
                                ByVal Pcodebank As String, _
                                ByVal PchkClearWinLose As Integer, _
                                ByRef dtRESULT As String, _
                                ByVal PMin_Bet As Long, _
                                ByVal PBuster As String, _
                                ByVal SpotTruecountfrom As String, _
                                ByVal SpotTruecountto As String, _
                                ByVal SpotDecksPlayedOrMore As String, _
                                ByVal SpotNoofplay As String, _
                                ByVal PA23 As String, ByVal PAOr23 As String)

        ' ResultHeadId names the stored header of one game. It is assigned only in the last round,
        ' and only when PRType is "Save", from the value FetchResultOfHead_Mod returns. Every
        ' later insert of that game passes it back: the final rows, the range rows, and the count
        ' and bust lists. Without saving it is never assigned and stays 0.
        Dim ResultHeadId As Long
        ' A23Value starts at 0 for the call. With an A23OR_Method other than "A", "23" or "A23" it
        ' stays 0 throughout. An "A23---0n" rule then forces every matched bet to 1, and it also
        ' keeps every round out of the bust statistics, because 0 never reaches n.
        Dim A23Value As Decimal
        ' HeadHtml collects the header rows of the final table as one string for
        ' FetchResultOfHead_Mod. It is set back to "" after each save, so the next game's header
        ' starts empty and does not carry the previous game's rows.
        Dim HeadHtml As String = Nothing
        ' GameCnt is the 1-based number of the game being played. At the end of each game it also
        ' decides whether the stored summary and bust counts are rebuilt, which happens at
        ' multiples of 100 or after the last game.
        Dim GameCnt As Integer
        ' Cntgame is the number of games to run. A value of 0 or less skips the loop body
        ' entirely, so nothing is simulated or saved and dtRESULT keeps the value the caller
        ' passed in.
        Dim Cntgame As Integer
        ' CntUpto goes to every result insert through CShort. It must therefore lie in the Short
        ' range, -32,768 to 32,767, or the conversion throws before the insert runs.
        Dim CntUpto As Long

        '-------------------------------------------------------------------------------------
        ' Range flags, used when inserting data into the result range tables
        Dim Prangevalue1 As Integer
        ' The Prangevalue copies choose which of the 21 range tables receive the dealer's final
        ' row. Only the value 1 triggers the matching InsertIntoRange call, and any other value, 0
        ' included, skips that table. They are read once per game, at the end of its last round,
        ' and only when saving with UpdateValues other than 2.
        Dim Prangevalue2 As Integer
        Dim Prangevalue3 As Integer
        Dim Prangevalue4 As Integer
        Dim Prangevalue5 As Integer
        Dim Prangevalue6 As Integer
        Dim Prangevalue7 As Integer
        Dim Prangevalue8 As Integer
        Dim Prangevalue9 As Integer
        Dim Prangevalue10 As Integer
        Dim Prangevalue11 As Integer
        Dim Prangevalue12 As Integer
        Dim Prangevalue13 As Integer
        Dim Prangevalue14 As Integer
        Dim Prangevalue15 As Integer
        Dim Prangevalue16 As Integer
        Dim Prangevalue17 As Integer
        Dim Prangevalue18 As Integer
        Dim Prangevalue19 As Integer
        Dim Prangevalue20 As Integer
        Dim Prangevalue21 As Integer
        ' UpdateValues holds PUpdateValue for the whole call. It is compared only with 3 and with
        ' 2, so any other value lets every insert it guards run.
        Dim UpdateValues As Integer

        ' The range flags are copied once, before the game loop, and never change. Every game of
        ' one call therefore writes to the same set of range tables.
        Prangevalue1 = PRange1
        Prangevalue2 = PRange2
        Prangevalue3 = PRange3
        Prangevalue4 = PRange4
        Prangevalue5 = PRange5
        Prangevalue6 = PRange6
        Prangevalue7 = PRange7
        Prangevalue8 = PRange8
        Prangevalue9 = PRange9
        Prangevalue10 = PRange10
        Prangevalue11 = PRange11
        Prangevalue12 = PRange12
        Prangevalue13 = PRange13
        Prangevalue14 = PRange14
        Prangevalue15 = PRange15
        Prangevalue16 = PRange16
        Prangevalue17 = PRange17
        Prangevalue18 = PRange18
        Prangevalue19 = PRange19
        Prangevalue20 = PRange20
        Prangevalue21 = PRange21
        '-------------------------------------------------------------------------
        Dim UserId As String = Guid.NewGuid().ToString()

        ' UpdateValues 3 skips the result-final, alternate-data and summary-count inserts; 2
        ' skips the range inserts.
        UpdateValues = PUpdateValue
        ' CntUpto is copied once, so every game of this call passes the same value with its rows.
        ' It does not count games.
        CntUpto = PCntUpto
        ' Cntgame is fixed for the call. The summary rebuild at the end compares it with 100 to
        ' choose between rebuilding after every hundredth game and rebuilding once after the last
        ' game.
        Cntgame = PCntgame

        ' Every array and every local with an initializer declared inside this loop is created
        ' anew for each game, so no round or statistic data passes from one game to the next.
        ' Only the variables declared above the loop persist: ResultHeadId, A23Value, HeadHtml
        ' and the UserId generated once per call. All games of one call therefore save under
        ' the same UserId. dtRESULT is overwritten at the end of each game, so the caller
        ' receives the last game's tables.
        For GameCnt = 1 To Cntgame

            ' Idx is the shared index of most For loops in this method. Several of them end early
            ' by assigning it past their bound: 99 in the range search, 10 in the card scans. Its
            ' value after such a loop is therefore not the loop's last index, and no later step
            ' relies on it. In the every-Nth display mode it also holds RoundNo Mod
            ' DisplayInterval.
            Dim Idx As Integer = 0
            ' J holds a hand slot number modulo 10. Zero marks a base hand slot (10, 20 … 90), and
            ' 1 to 9 mark that player's split slots. Deal, play, settlement and display all use it
            ' to tell base hands from split hands.
            Dim J As Integer = 0
            ' TempInt holds the length of the streak shown on a round row. It is a positive number
            ' for both win and loss streaks; the letter W or L carries the direction.
            Dim TempInt As Integer = 0
            ' CardA and CardB receive the two halves of a decoded statistic index when the
            ' decision tables are built: the player's card or total, then the dealer's card.
            ' CardLast keeps the last split card label.
            Dim CardA As String = " ", CardB As String = " ", CardLast As String = " "
            ' The shoe is read from index 1 to decks*52, so up to 16 decks fit in 832 places;
            ' index 0 is unused.
            Dim ShuffleCards(832) As Integer
            ' Hand table. Row N*10 holds player N's base hand, rows N*10+1 upward hold that
            ' player's split hands, and row 100 holds the dealer. Columns 1 to 9 hold card
            ' values, with ace = 1 and all ten-value cards = 10; the first 0 ends the hand.
            ' Column 10 holds the hand total. Because the dealer takes row 100, at most 9
            ' players fit: with 9, base slots are 10..90 and the loop reaches slot 95.
            Dim Dealershowcard(100, 10) As Integer           ' Show All Cards
            ' The per-slot arrays are indexed by hand slot, and index 100 belongs to the dealer.
            ' FDoubleCode is "Y" on a slot that doubled, and settlement doubles that slot's stake
            ' from it.
            Dim FDoubleCode(100) As Char                      ' Show Double
            ' FSurrender is "Y" on a slot that surrendered. That makes its result "Lose half" and
            ' keeps the hand out of the stand statistic.
            Dim FSurrender(100) As Char
            ' FBlackjack is "Y" on a base slot holding a two-card 21, and at index 100 on a dealer
            ' blackjack. Split slots never get it, because only base slots are tested.
            Dim FBlackjack(100) As Char
            ' Resultstr holds each slot's settlement text. Later branches compare the exact text,
            ' so each of "Win", "Lose", "Lose half", "Push", "Push " (with its space), "Win
            ' Blackjack" and "Win Blackjack Even Money" selects a different path. Insurance then
            ' appends its own markup.
            Dim Resultstr(100) As String                      ' Win/Lose/Push
            ' SplitIdx, DoubleIdx, DoubleSIdx, SurrenderIdx, HitIdx and StandIdx record, per slot,
            ' the strategy-table index of the decision the hand made this round, with 0 meaning
            ' none. Settlement uses them directly as indexes into the matching statistic counters,
            ' so every recorded index must fall inside those arrays.
            Dim SplitIdx(100) As Long
            Dim DoubleIdx(100) As Long
            Dim DoubleSIdx(100) As Long
            Dim SurrenderIdx(100) As Long
            ' Notes collects readable text per slot, such as the split, double or surrender made,
            ' or the dealer's blackjack at index 100. It is shown in the round row.
            Dim Notes(100) As String
            Dim HitIdx(100) As Long
            Dim StandIdx(100) As Long
            ' HandBet keeps each slot's stake rounded to Long, for display only. Settlement works
            ' with the unrounded HandBetVal.
            Dim HandBet(100) As Long
            ' Streak is kept per base slot: positive values count consecutive wins and negative
            ' values count consecutive losses. It is not cleared between rounds, so a streak runs
            ' across rounds. Under progressive betting it also sizes the stake.
            Dim Streak(100) As Integer
            ' OrigHands counts the rounds in which a base slot held a hand, and it is the divisor
            ' of the blackjack percentage.
            Dim OrigHands(100) As Long
            ' HandsPlayed counts every hand a player settled, split hands included, at the
            ' player's base slot. It is the divisor of the bust and no-bust percentages.
            Dim HandsPlayed(100) As Long
            ' BustCnt counts busted hands at the player's base slot. At index 100 it counts rounds
            ' in which the dealer busted against at least one live hand.
            Dim BustCnt(100) As Long
            ' BlackjackCnt counts hands paid as "Win Blackjack" at the base slot; even-money hands
            ' are not included. At index 100 it counts rounds in which the dealer's blackjack beat
            ' at least one hand.
            Dim BlackjackCnt(100) As Long
            ' WorstStreak and BestStreak start at 0 and are updated after every hand, so the worst
            ' streak is never above 0 and the best never below 0.
            Dim WorstStreak(100) As Integer
            Dim BestStreak(100) As Integer
            ' LowBalance and HighBalance also start at 0. The lowest balance reported is therefore
            ' at most 0, and the highest at least 0, even when the balance never crossed zero.
            Dim LowBalance(100) As Long
            Dim HighBalance(100) As Long
            ' NoBustPush counts, at the base slot, the busted hands that a no-bust rule turned
            ' into pushes.
            Dim NoBustPush(100) As Long
            ' Forcecode is replaced further down by the characters of PForceCode and handed to
            ' every ShuffleAgain call, so its declared size does not limit that input.
            Dim Forcecode(20) As Char
            ' IncludeFlag gates the decision statistics. It starts as "N" in each game, and only
            ' the betting range search sets it, to the matched range's Includestat character.
            ' Under progressive betting, or with counting off, no range search runs, so it stays
            ' "N" for the whole game and no decision statistic is gathered.
            Dim IncludeFlag As Char = "N"c
            ' TempDisp must also be "Y" before the decision statistics are gathered and before the
            ' surrender table header is shown.
            Dim TempDisp As Char = " "c
            ' TotalBets and OrigBets both add the round bet once per base hand, and index 100 sums
            ' all players. In the last round TotalBets(100) is overwritten with the dealer's
            ' exposure, when the cover is below 5 and again for each BJ1 row.
            Dim TotalBets(100) As Long
            Dim OrigBets(100) As Long
            ' Balance is Decimal, so half stakes from surrender and insurance and fractional
            ' progressive stakes are kept exactly. A base slot sums its player's whole result and
            ' a split slot keeps its own. Index 100 is the dealer, whose side of each hand is
            ' capped by the bankroll cover.
            Dim Balance(100) As Decimal
            ' The thirteen DlrBal values shadow the dealer balance under alternative covers. They
            ' change only when the bank code is "BJ1", and they appear only in the last round's
            ' extra dealer rows.
            Dim DlrBal40 As Decimal = 0, DlrBal50 As Decimal = 0, DlrBal60 As Decimal = 0, DlrBal65 As Decimal = 0
            Dim DlrBal70 As Decimal = 0, DlrBal75 As Decimal = 0, DlrBal80 As Decimal = 0, DlrBal85 As Decimal = 0
            Dim DlrBal90 As Decimal = 0, DlrBal150 As Decimal = 0, DlrBal100 As Decimal = 0, DlrBal110 As Decimal = 0
            Dim DlrBal200 As Decimal = 0
            ' SpCode, DBCode, DBSCode, ScCode, HiCode and HSCode are replaced further down by the
            ' characters of the strategy strings. The limits on indexing are therefore the string
            ' lengths, not these declared sizes.
            Dim SpCode(110) As Char
            ' The split counters are indexed by pair card × 10 + dealer card. The highest value is
            ' 10 × 10 + 10 = 110, for a pair of tens against a ten.
            Dim CntSplitHandPlayed(110) As Long
            Dim CntSplitWin(110) As Long
            Dim CntSplitLose(110) As Long
            Dim CntSplitTotalBet(110) As Long
            Dim CntSplitOrigBet(110) As Long
            Dim CntSplitWinLoseV(110) As Long
            ' The hard double counters are indexed by total × 10 + dealer card for totals 8 to 11.
            ' The highest value is 11 × 10 + 10 = 120.
            Dim DBCode(120) As Char
            Dim CntDoubleHandPlayed(120) As Long
            Dim CntDoubleWin(120) As Long
            Dim CntDoubleLose(120) As Long
            Dim CntDoubleTotalBet(120) As Long
            Dim CntDoubleOrigBet(120) As Long
            Dim CntDoubleWinLoseV(120) As Long
            ' The soft double counters use the ace-as-one total, 2 to 10. The highest index is 10
            ' × 10 + 10 = 110.
            Dim DBSCode(110) As Char
            Dim CntDoubleSHandPlayed(110) As Long
            Dim CntDoubleSWin(110) As Long
            Dim CntDoubleSLose(110) As Long
            Dim CntDoubleSTotalBet(110) As Long
            Dim CntDoubleSOrigBet(110) As Long
            Dim CntDoubleSWinLoseV(110) As Long
            Dim ScCode(200) As Char
            ' The surrender counters use hard totals below 18. The highest index, 17 × 10 + 10 =
            ' 180, fits in 200.
            Dim CntSurrHandPlayed(200) As Long
            ' CntSurrDlrBust counts surrendered hands in rounds where the dealer finished above
            ' 21.
            Dim CntSurrDlrBust(200) As Long
            Dim HiCode(300) As Char
            Dim HSCode(300) As Char
            ' The hit counters accept indexes up to 200, which is 19 × 10 + 10. A hit recorded for
            ' settlement must therefore come from a hard total of 19 or less.
            Dim CntHitHandPlayed(200) As Long
            Dim CntHitWin(200) As Long
            Dim CntHitLose(200) As Long
            ' The stand counters reach 300 because soft stands are keyed by their soft total, and
            ' soft 21 against a ten gives 21 × 10 + 10 = 220.
            Dim CntStandHandPlayed(300) As Long
            Dim CntStandWin(300) As Long
            Dim CntStandLose(300) As Long
            ' PlayerNo is a player number, 1 to PlayerCnt, only in the deal loops. Everywhere else
            ' it is a hand slot number, 10 and up.
            Dim PlayerNo As Integer = 0
            ' ProgIdx is the streak that picks the progressive multiplier. It is Decimal, and its
            ' sign is tested on its text, so a negative streak is read through the digits after
            ' the minus sign.
            Dim ProgIdx As Decimal = 0
            ' CntGo is the base slot of the player being dealt to; player 3's cards go to slot 30.
            Dim CntGo As Integer = 0
            Dim Card1 As Integer = 0, Card2 As Integer = 0, Card3 As Integer = 0
            ' DealerUpCard forms the last part of every strategy-table index, with an ace as 1 and
            ' any ten-value card as 10.
            Dim DealerUpCard As Integer = 0
            Dim dlrshowcard As String = " "
            Dim PlayerTotal As Integer = 0
            Dim DealerTotal As Integer = 0
            ' RoundNo counts the rounds of one game and starts again at 1 in each game.
            Dim RoundNo As Long = 0
            ' BetRounds counts only rounds with a positive bet. The dealer's bust and blackjack
            ' percentages are divided by it.
            Dim BetRounds As Long = 0
            ' The Push counters tally ordinary pushes by the shared total, 17 to 21.
            Dim Push17 As Long = 0, Push18 As Long = 0, Push19 As Long = 0, Push20 As Long = 0, Push21 As Long = 0
            ' BJPush counts hands where the player and the dealer both had blackjack.
            Dim BJPush As Long = 0
            ' NoBustPushCnt totals the no-bust pushes of all players together.
            Dim NoBustPushCnt As Long = 0
            ' PushFlag is raised by any push in the game.
            Dim PushFlag As Char = " "c
            Dim DealerStartBal As Long = 0
            ' CardPos is the shoe position of the card read last. Each deal step advances it
            ' before reading and checks it against the shoe's end.
            Dim CardPos As Integer = 0
            ' BankCover and the BC values are the dealer's bankroll cover for the current round
            ' and are recomputed at every round start. They are Integer, so players × bet × cover
            ' must stay within the Integer range.
            Dim BankCover As Integer = 0, BC40 As Integer = 0, BC50 As Integer = 0, BC60 As Integer = 0, BC65 As Integer = 0
            Dim BC70 As Integer = 0, BC75 As Integer = 0, BC80 As Integer = 0, BC85 As Integer = 0, BC90 As Integer = 0
            Dim BC150 As Integer = 0, BC100 As Integer = 0, BC110 As Integer = 0, BC200 As Integer = 0
            ' Avail is the cover still open for the current hand, recomputed before every hand
            ' that does not push.
            Dim Avail As Decimal = 0, Avail40 As Decimal = 0, Avail50 As Decimal = 0, Avail60 As Decimal = 0, Avail65 As Decimal = 0
            Dim Avail70 As Decimal = 0, Avail75 As Decimal = 0, Avail80 As Decimal = 0, Avail85 As Decimal = 0, Avail90 As Decimal = 0
            Dim Avail150 As Decimal = 0, Avail100 As Decimal = 0, Avail110 As Decimal = 0, Avail200 As Decimal = 0
            ' Used is the amount the dealer has paid out or taken in this round. It is reset
            ' before each round's settlement, so the cover limits money moved per round, not per
            ' game.
            Dim Used As Long = 0, Used40 As Long = 0, Used50 As Long = 0, Used60 As Long = 0, Used65 As Long = 0
            Dim Used70 As Long = 0, Used75 As Long = 0, Used80 As Long = 0, Used85 As Long = 0, Used90 As Long = 0
            Dim Used150 As Long = 0, Used100 As Long = 0, Used110 As Long = 0, Used200 As Long = 0
            ' MaxRunUp and MaxRunDown keep the largest rise and the largest fall of the dealer
            ' balance in the game. RunUp and RunDown are the runs in progress.
            Dim MaxRunUp As Long = 0, MaxRunDown As Long = 0, RunUp As Long = 0, RunDown As Long = 0
            ' PrevDlrBal is the dealer balance after the previous slot. It starts at 0, like
            ' Balance(100).
            Dim PrevDlrBal As Long = 0, CurDlrBal As Long = 0
            ' Pay is the dealer's side of the current hand after the cover cap; the Pay40 to
            ' Pay200 values do the same for the alternative covers.
            Dim Pay As Decimal = 0, Pay40 As Decimal = 0, Pay50 As Decimal = 0, Pay60 As Decimal = 0, Pay65 As Decimal = 0
            Dim Pay70 As Decimal = 0, Pay75 As Decimal = 0, Pay80 As Decimal = 0, Pay85 As Decimal = 0, Pay90 As Decimal = 0
            Dim Pay150 As Decimal = 0, Pay100 As Decimal = 0, Pay110 As Decimal = 0, Pay200 As Decimal = 0
            ' BJWin is the blackjack win rounded to Long. It is compared with Avail and added to
            ' the range result, while the player's balance receives the unrounded amount.
            Dim BJWin As Long = 0
            ' SoftFlag marks a soft hand during play, Action is the player's current decision, and
            ' DlrAction is the dealer's.
            Dim SoftFlag As Char = " "c, Action As Char = " "c, DlrAction As Char = " "c
            ' CardCnt counts the cards of the hand being played, and the next card drawn goes into
            ' column CardCnt + 1.
            Dim CardCnt As Integer = 0
            ' RangeCount is compared with the betting ranges. It is the true count when
            ' CountingFlag is "T" and the running count otherwise. Only the betting step sets it,
            ' so with counting off or under progressive betting it stays 0 all game. The bust
            ' statistics then count every round under the ranges that contain 0.
            Dim RunningCount As Decimal = 0, RangeCount As Decimal = 0, RC As Decimal = 0, TrueCount As Decimal = 0
            ' EditSplita is the ace-split limit, counted like EditSplitCount as splits beyond the
            ' first hand.
            Dim EditSplita As Integer = 0
            ' SplitCount counts the splits made from the current base hand, and it is also the
            ' offset of the newest split slot.
            Dim SplitCount As Integer = 0
            ' These hold the table index of the decision being evaluated in the current pass.
            Dim SplitIdxVal As Integer = 0, DoubleIdxVal As Integer = 0, SurrIdxVal As Integer = 0
            Dim HitIdxVal As Integer = 0, StandIdxVal As Integer = 0
            ' DlrBJCounted and DlrBustCounted let the dealer's blackjack and bust count at most
            ' once per round, however many hands they beat.
            Dim DlrBJCounted As Char = " "c, DlrBustCounted As Char = " "c
            Dim SoftHitIdxVal As Integer = 0
            Dim TempStr As String = " "
            Dim TempDec As Decimal = 0
            ' SplitAces is "Y" while the hands from a split pair of aces are played. It limits
            ' each hand to one card and keeps those hands out of the stand statistic.
            Dim SplitAces As Char = "N"c
            Dim HitFlag As Char = "N"c
            ' BaseHand is the base slot of the player whose hands are being handled. Slots are
            ' visited in ascending order, so a split slot always sees its own player's base slot
            ' here.
            Dim BaseHand As Integer = 0
            Dim EVValue As Decimal = 0, EVTemp As Decimal = 0, PctValue As Decimal = 0, PctTemp As Decimal = 0
            Dim CardValue As Integer = 0
            Dim HandBetVal As Decimal = 0, LoseAmt As Decimal = 0
            ' RowColor alternates between 0 and 1 to shade the rows of the statistic tables, and
            ' each table resets it.
            Dim RowColor As Integer = 0
            ' DoubleafterSplit, DivideShuffle and BankCoverFlag hold rule switches that are read
            ' during play and settlement.
            Dim DoubleafterSplit As Char = " "c
            Dim DivideShuffle As Char = " "c
            Dim BankCoverFlag As Char = " "c
            ' BetVal is the round bet. It is reset to the base bet at each round start and then
            ' resized by the range search, the A23 rules and the table limits.
            Dim BetVal As Long = 0
            ' Max_Bet_Val and Min_Bet_Val bound the range bet. Trip_Bankroll_Per_player is the
            ' loss limit per slot, which applies when Header_Unlimited is 0.
            Dim Max_Bet_Val As Long = 0, Min_Bet_Val As Long = 0, Trip_Bankroll_Per_player As Long = 0
            Dim Header_Unlimited As Integer = 0
            ' OrigBetVal keeps the base bet, so range multipliers never compound and the dealer
            ' exposure figures use the unscaled bet.
            Dim OrigBetVal As Long = 0
            ' CardDivide is the number of decks, so the shoe holds CardDivide × 52 cards.
            Dim CardDivide As Integer = 0
            ' PlayerCnt is the number of players for the current round; it can be at most 9,
            ' because slot 100 is the dealer's.
            Dim PlayerCnt As Integer = 0
            ' RoundsVal is the number of rounds in each game.
            Dim RoundsVal As Long = 0
            Dim EditSplitCount As Integer = 0
            ' DisplayRound is "Y" when the current round is rendered.
            Dim DisplayRound As Char = " "c
            Dim DlrHitSoft17 As Char = " "c
            Dim DisplayEvery As String = " "
            ' DisplayCnt is the round count of the display mode, and DisplayInterval is the
            ' spacing used by the every-Nth mode.
            Dim DisplayCnt As Integer = 0
            Dim DisplayInterval As Integer = 0
            ' CBool("false") is False and CBool("true") is True, so these two are plain Boolean
            ' mode flags.
            Dim DisplayFirst As Boolean = CBool("false")
            Dim DisplayLast As Boolean = CBool("false")
            ' ShuffleSeed is passed to every ShuffleAgain call.
            Dim ShuffleSeed As Long = 0
            ' ShuffleCardprc is the percentage of the shoe after which a round ends with a
            ' reshuffle; the value 1 reshuffles after every round.
            Dim ShuffleCardprc As Integer = 0
            ' The even money and insurance rule codes are matched exactly against "A", "N", "R0"
            ' to "R5" and "T0" to "T15". Any other code leaves the take flag at "N".
            Dim even_money_rule As String = " ", even_money_rule_Text As String = " ", EvenMoneyTake As String = " "
            Dim insurance_rule As String = " ", insurance_rule_text As String = " ", InsuranceTake As String = " "
            ' CodeFromBank enables the alternative dealer balances when it equals "BJ1" in any
            ' letter case, because every comparison goes through UCase.
            Dim CodeFromBank As String = " "
            ' BankRollCoverPct is the cover multiple from the settings; below 5 it selects the
            ' limited-cover model.
            Dim BankRollCoverPct As Decimal = 0, BankCoverPct As Decimal = 0
            ' CountingFlag "N" turns counting off. "T" matches ranges on the true count and any
            ' other value on the running count. The counting table names the method for "R" and
            ' "T".
            Dim CountingFlag As Char = " "c
            ' RangeOccurs counts the rounds whose count fell in each range. Only the first
            ' matching range is counted, and index 0 stays unused.
            Dim RangeOccurs(24) As Long
            ' RangeBust is indexed by range, then by bust column. Columns 1 and 2 are never
            ' written, because a dealer cannot pass 21 with two cards.
            Dim RangeBust(24, 8) As Long
            ' BetGrp holds each range's bet multiplier. A multiplier of 0 makes the round's bet 0,
            ' so that round is dealt but not played.
            Dim BetGrp(24) As Decimal
            ' startpoint1 and endpoint1 are the range bounds; the start is inclusive and the end
            ' exclusive.
            Dim startpoint1(24) As Decimal
            Dim endpoint1(24) As Decimal
            ' RangeBets and RangeWinLose sum base bets and net results per range, and the range EV
            ' divides the second by the first. Index 0 collects rounds in which no range matched.
            Dim RangeBets(24) As Decimal
            Dim RangeWinLose(24) As Decimal
            ' Includestat receives the PIncludeStat array itself and is read at indexes 1 to 24,
            ' so PIncludeStat needs at least 25 elements.
            Dim Includestat(24) As Char
            ' RangeNo is the range matched this round, or 0 when none matched.
            Dim RangeNo As Integer = 0
            Dim RangeFrom As Decimal = 0, RangeTo As Decimal = 0
            ' ColSpan is the width of the round header's first cell.
            Dim ColSpan As Integer = 0
            ' The Tot values sum the split, double and soft double counters for the summary row of
            ' each table.
            Dim SplitTotHands As Long = 0, SplitTotWin As Long = 0, SplitTotLose As Long = 0
            Dim SplitTotBet As Decimal = 0, SplitTotOrig As Decimal = 0, SplitTotWinLose As Decimal = 0
            Dim DblTotHands As Long = 0, DblTotWin As Long = 0, DblTotLose As Long = 0
            Dim DblTotBet As Decimal = 0, DblTotOrig As Decimal = 0, DblTotWinLose As Decimal = 0
            Dim DblSTotHands As Long = 0, DblSTotWin As Long = 0, DblSTotLose As Long = 0
            Dim DblSTotBet As Decimal = 0, DblSTotOrig As Decimal = 0, DblSTotWinLose As Decimal = 0
            ' NoBustTot and NoBustHands sum the no-bust table for its "All" row.
            Dim NoBustTot As Long = 0, NoBustHands As Long = 0
            Dim CardText As String = " "
            ' NoBustRule is "N", "Y" or "C", chosen from the game style.
            Dim NoBustRule As String = " "
            Dim game_style As Char = " "c
            Dim game_style_text As String = " "
            ' BJpayouts is the blackjack payout multiple; game style "C" forces it to 1.
            Dim BJpayouts As Decimal = 0
            ' RoundRows holds up to 5000 rendered rows of 10 cells each, and RoundRowMax is passed
            ' along with it to CreateDataSource.
            Dim RoundRows(5000, 10) As String
            Dim RoundRowMax As Integer = 5000
            ' FinalRows has rows 1 to 25. The header takes 3 to 5 rows, followed by one row per
            ' base hand, one for the dealer and 13 for BJ1. With both descriptions and BJ1 at most
            ' 6 players fit; without the descriptions, at most 8.
            Dim FinalRows(25, 10) As String
            ' SplitRows, DoubleRows, DoubleSRows and HitRows hold the rendered decision tables,
            ' each with its header at index 0. OtherRows holds the surrender, counting and no-bust
            ' tables one after another.
            Dim SplitRows(110) As String
            Dim DoubleRows(100) As String
            Dim DoubleSRows(100) As String
            Dim OtherRows(300) As String
            Dim HitRows(100) As String
            ' RowNo is reused as the row index of whichever table is being built. FinalRowNo
            ' counts the header rows of the final table, and SummaryRowNo the summary rows that
            ' follow them.
            Dim RowNo As Integer = 0, FinalRowNo As Integer = 0, SummaryRowNo As Integer = 0
            ' ShowCard "Y" renders the shuffled shoe's text before the next displayed round.
            Dim ShowCard As Char = " "c
            Dim ShuffleCardsText As String = " ", SoftText As String = " "
            Dim Dealer_Text1 As String = " ", Dealer_Text2 As String = " "
            ' ShowShuffleFlag is "Y" while shuffle text is waiting to be shown. The display clears
            ' it, and it is passed to every ShuffleAgain call.
            Dim ShowShuffleFlag As Char = "Y"c
            ' StartTime is printed as the begin time in the final results header.
            Dim StartTime As String = " ", ResultFileName As String = " "
            ' Toptentype is the user type text, which is mapped to a role priority below.
            Dim Toptentype As String = " "

            Toptentype = PUType
            Dim ProgCount As Decimal
            ProgCount = 0
            ' ProgCount takes PTCShuffle, the true count at or below which the shoe is reshuffled
            ' after a round. The 0 assigned just before is overwritten at once.
            ProgCount = PTCShuffle

            ' RolePriority becomes 1 for "User" or Nothing, 5 for "Admin" and 9 for "SuperAdmin".
            ' Any other text leaves the CommonModel default.
            Dim UserPriority As New CommonModel()
            If (Toptentype = "User") Then
                UserPriority.RolePriority = 1
            ElseIf (Toptentype = "Admin") Then
                UserPriority.RolePriority = 5
            ElseIf (Toptentype = "SuperAdmin") Then
                UserPriority.RolePriority = 9
            ElseIf (Toptentype Is Nothing) Then
                UserPriority.RolePriority = 1
            End If

            ' returnresultlist first collects the final table's header cells, which are joined and
            ' saved as the head. It is then cleared and refilled with the ten values of each
            ' summary row before every InsertIntoResultFinal call.
            Dim returnresultlist As New System.Collections.ArrayList()
            ' returnresulttable and returnresulttable_Buster receive one list per range, for
            ' SaveCountResult and SaveBustCount.
            Dim returnresulttable As New System.Collections.ArrayList()
            Dim returnresulttable_Buster As New System.Collections.ArrayList()

            ' savingbusterstr must be exactly "True" for the dealer bust statistics to be counted.
            Dim savingbusterstr As String = " "
            ' A23_method selects the A23 bet rule: "A23---01" to "A23---08", "A23---Press" or "0".
            ' A23OR_Method selects the ranks the A23 value is built from: "A", "23" or "A23".
            Dim A23_method As String = ""
            Dim A23OR_Method As String = ""
            ' Cards of each rank dealt since the last shuffle, for the A23 count.
            Dim TcCntA23(10) As Long
            ' CardsExpected, CardsDiff and CardsPerDeck are rebuilt each round from the share of
            ' the shoe dealt and from TcCntA23.
            Dim CardsExpected(10) As Decimal
            Dim CardsDiff(10) As Decimal
            Dim CardsPerDeck(10) As Decimal
            ' DeckPrc is the share of the shoe already dealt and DeckRemaining the number of decks
            ' left; both are recomputed every round.
            Dim DeckPrc As Decimal = 0
            Dim DeckRemaining As Decimal = 0

            ' StartTime records when this game began.
            StartTime = DateTime.Now.ToString("M/d/yyyy, h:mmm:ss tt")
            ' The parameters are copied into the game's locals again at the start of every game,
            ' from the same values each time.
            TempDisp = PTempDisp
            RoundsVal = PRounds
            DisplayEvery = "F500"
            ' BetVal starts from the base bet PBetAmt.
            BetVal = PBetAmt
            CardDivide = Pdeckno
            ShuffleCardprc = PShuffleprc
            ShowCard = Pshowcards
            ' Split limits are stored as splits beyond the first hand: PMaxSplit 4 allows 3
            ' splits. The rules row adds 1 back for display.
            EditSplitCount = (PMaxSplit - 1)
            EditSplita = (PMaxSplita - 1)
            ' DoubleafterSplit "Y" lets split hands double on hard totals.
            DoubleafterSplit = PDoubleAftSplit
            BJpayouts = PBJpay
            ' DivideShuffle holds the surrender option. "T" allows surrender on any pass, "L" only
            ' while the hand has no third card, and "N" hides the surrender table header.
            DivideShuffle = PSrndOptions
            ' DlrHitSoft17 "N" makes the dealer stand on soft 17; any other value makes the dealer
            ' draw to it.
            DlrHitSoft17 = PDLRHitSoft17
            even_money_rule = PEvenMoney
            even_money_rule_Text = PEvenMoneyText
            insurance_rule = PInsurance
            insurance_rule_text = PInsuranceText
            ' Game style "N" or "C" selects a no-bust rule below, and any other style leaves them
            ' off.
            game_style = PGameStyle
            game_style_text = PGameStyleText
            ' PlayerCnt is set back to PPlayerCnt at every round start, so a spot-betting change
            ' lasts one round.
            PlayerCnt = PPlayerCnt
            ' Dealer_Text1 and Dealer_Text2 appear, HTML-encoded, under the rules row when they
            ' sort after a single space.
            Dealer_Text1 = Pdesc1
            Dealer_Text2 = Pdesc2
            ' Each strategy table is a string whose character at index total*10 + dealer up
            ' card is "Y" when the action is taken. Ace counts as 1 and the dealer ten is 10,
            ' so a pair of 8s against a 6 is 86 and A,A against a ten is 20. The arrays are
            ' replaced by the string's characters, so each string must be long enough for the
            ' highest index used: split 110, hard double 120, surrender 17*10+10, soft hit
            ' 21*10+10. The hit table is also reached by busted totals.
            SpCode = CType(PSplitCode, Char())
            DBCode = CType(PDoubleCode, Char())
            DBSCode = CType(PDoubleSCode, Char())
            ScCode = CType(PSrndCode, Char())
            HiCode = CType(PHitCode, Char())
            HSCode = CType(PHitsCode, Char())
            ' CodeFromBank is tested for "BJ1" wherever the alternative dealer balances are
            ' updated or shown.
            CodeFromBank = Padmincode1
            BankRollCoverPct = Pbankcover
            CountingFlag = PCodeCnt
            ' Max_Bet_Val caps every range bet; Min_Bet_Val raises positive bets below it.
            Max_Bet_Val = PMax_Bet
            Min_Bet_Val = PMin_Bet
            Trip_Bankroll_Per_player = PTrip_bankroll_per_player
            ' Header_Unlimited 0 turns on the per-slot loss limit taken from
            ' Trip_Bankroll_Per_player.
            Header_Unlimited = PHeader_Unlimited
            savingbusterstr = PBuster
            A23_method = PA23
            A23OR_Method = PAOr23

            Dim FDoubleCode_greater_VC(121) As String
            ' Split replaces the pre-sized array with one sized by the input, so each
            ' variation list must have at least as many comma-separated entries as the highest
            ' index read from it. Each entry must be "NA" or text CDbl can parse.
            FDoubleCode_greater_VC = PDoubleCode_Greater_VC.Split(","c)
            ' The "smaller" list gives the upper true-count bound and the "greater" list the lower
            ' one, both at the same index. Hard doubles read indexes up to 120, so each list needs
            ' at least 121 entries.
            Dim FDoubleCode_Smaller_VC(121) As String
            FDoubleCode_Smaller_VC = PDoubleCode_Smaller_VC.Split(","c)
            ' The soft double variation lists use the ace-as-one total × 10 + dealer card, up to
            ' 110, so each needs at least 111 entries.
            Dim FDoubleSCode_greater_VC(111) As String
            FDoubleSCode_greater_VC = PDoubleSCode_Greater_VC.Split(","c)
            Dim FDoubleSCode_Smaller_VC(111) As String
            FDoubleSCode_Smaller_VC = PDoubleSCode_Smaller_VC.Split(","c)
            ' The split variation lists use pair card × 10 + dealer card, up to 110, so each needs
            ' at least 111 entries.
            Dim FSplitCode_greater_VC(111) As String
            FSplitCode_greater_VC = PSplitCode_Greater_VC.Split(","c)
            Dim FSplitCode_smaller_VC(111) As String
            FSplitCode_smaller_VC = PSplitCode_Samller_VC.Split(","c)
            ' The hit variation lists are read for every hard total above 11, busted ones
            ' included, so they need an entry at each index such a total can reach.
            Dim FHitCode_greater_VC(301) As String
            FHitCode_greater_VC = PHitCode_Greater_VC.Split(","c)
            Dim FHitCode_smaller_VC(301) As String
            FHitCode_smaller_VC = PHitCode_Smaller_VC.Split(","c)
            ' The Tempsoft17 lists hold the surrender variation bounds. They are indexed like the
            ' surrender table, hard total × 10 + dealer card, up to 180.
            Dim Tempsoft17_greater_vc(221) As String
            Tempsoft17_greater_vc = PSrndCode_Greater_VC.Split(","c)
            Dim Tempsoft17_smaller_vc(221) As String
            Tempsoft17_smaller_vc = PSrndCode_Smaller_VC.Split(","c)
            ' The THSCode lists hold the soft-hit variation bounds, indexed by soft total × 10 +
            ' dealer card. Soft 12 to soft 21 give 121 to 220, so each list needs at least 221
            ' entries.
            Dim THSCode_greater_VC(301) As String
            THSCode_greater_VC = PHitSCode_Greater_VC.Split(","c)
            Dim THSCode_Smaller_VC(301) As String
            THSCode_Smaller_VC = PHitSCode_Smaller_VC.Split(","c)
            ' The win list gives the progressive multiplier for a win streak of n at entry n.
            ' Entry 0 is never read for a win.
            Dim sev_strategy_arraydata_Win(21) As String
            sev_strategy_arraydata_Win = PProgressiveWin.Split(","c)
            ' The loss list gives the multiplier for a loss streak of n at entry n, and its entry
            ' 0 also serves a streak of 0.
            Dim sev_strategy_arraydata_losse(21) As String
            sev_strategy_arraydata_losse = PProgressiveLose.Split(","c)
            ' Local_Strategy_type is compared with "Progressive betting" and "Counting with
            ' Variation". Any other text plays the base tables and, with counting on, bets by
            ' count range.
            Dim Local_Strategy_type As String
            Dim cntmethodNameV(12) As String
            ' Entry 11 of the counting-method list is the starting running count, set here and
            ' after each shuffle. The whole list is also passed to calccardcounter, so it
            ' needs at least 12 entries.
            cntmethodNameV = PCntmethodNameV.Split(","c)
            Local_Strategy_type = PStrategyType

            'Here we break the string value to display in the table
            Dim TrueCountFrom(10) As String
            TrueCountFrom = SpotTruecountfrom.Split(","c)
            Dim TrueCountTo(10) As String
            TrueCountTo = SpotTruecountto.Split(","c)
            Dim SpotDecksPlayedOrMoreVal(10) As String
            SpotDecksPlayedOrMoreVal = SpotDecksPlayedOrMore.Split(","c)
            Dim SpotNoOfPlayVal(10) As String
            SpotNoOfPlayVal = SpotNoofplay.Split(","c)
            Dim percentdeck As Decimal
            percentdeck = 0

            BetGrp(1) = PBetGRP1
            BetGrp(2) = PBetGRP2
            BetGrp(3) = PBetGRP3
            BetGrp(4) = PBetGRP4
            BetGrp(5) = PBetGRP5
            BetGrp(6) = PBetGRP6
            BetGrp(7) = PBetGRP7
            BetGrp(8) = PBetGRP8
            BetGrp(9) = PBetGRP9
            BetGrp(10) = PBetGRP10
            BetGrp(11) = PBetGRP11
            BetGrp(12) = PBetGRP12
            BetGrp(13) = PBetGRP13
            BetGrp(14) = PBetGRP14
            BetGrp(15) = PBetGRP15
            BetGrp(16) = PBetGRP16
            BetGrp(17) = PBetGRP17
            BetGrp(18) = PBetGRP18
            BetGrp(19) = PBetGRP19
            BetGrp(20) = PBetGRP20
            BetGrp(21) = PBetGRP21
            BetGrp(22) = PBetGRP22
            BetGrp(23) = PBetGRP23
            BetGrp(24) = PBetGRP24

            startpoint1(1) = PstartGRP1
            endpoint1(1) = PEndGRP1
            ' Reversed bounds are swapped so start <= end always holds for the range test.
            ' Example: 2 to -1 becomes -1 to 2, matching -1, 0, 1 and 1.9 but not 2, because
            ' the end is exclusive.
            If (endpoint1(1) < startpoint1(1)) Then
                startpoint1(1) = PEndGRP1
                endpoint1(1) = PstartGRP1
            End If
            startpoint1(2) = PstartGRP2
            endpoint1(2) = PEndGRP2
            If (endpoint1(2) < startpoint1(2)) Then
                startpoint1(2) = PEndGRP2
                endpoint1(2) = PstartGRP2
            End If
            startpoint1(3) = PstartGRP3
            endpoint1(3) = PEndGRP3
            If (endpoint1(3) < startpoint1(3)) Then
                startpoint1(3) = PEndGRP3
                endpoint1(3) = PstartGRP3
            End If
            startpoint1(4) = PstartGRP4
            endpoint1(4) = PEndGRP4
            If (endpoint1(4) < startpoint1(4)) Then
                startpoint1(4) = PEndGRP4
                endpoint1(4) = PstartGRP4
            End If
            startpoint1(5) = PstartGRP5
            endpoint1(5) = PEndGRP5
            If (endpoint1(5) < startpoint1(5)) Then
                startpoint1(5) = PEndGRP5
                endpoint1(5) = PstartGRP5
            End If
            startpoint1(6) = PstartGRP6
            endpoint1(6) = PEndGRP6
            If (endpoint1(6) < startpoint1(6)) Then
                startpoint1(6) = PEndGRP6
                endpoint1(6) = PstartGRP6
            End If
            startpoint1(7) = PstartGRP7
            endpoint1(7) = PEndGRP7
            If (endpoint1(7) < startpoint1(7)) Then
                startpoint1(7) = PEndGRP7
                endpoint1(7) = PstartGRP7
            End If
            startpoint1(8) = PstartGRP8
            endpoint1(8) = PEndGRP8
            If (endpoint1(8) < startpoint1(8)) Then
                startpoint1(8) = PEndGRP8
                endpoint1(8) = PstartGRP8
            End If
            startpoint1(9) = PstartGRP9
            endpoint1(9) = PEndGRP9
            If (endpoint1(9) < startpoint1(9)) Then
                startpoint1(9) = PEndGRP9
                endpoint1(9) = PstartGRP9
            End If
            startpoint1(10) = PstartGRP10
            endpoint1(10) = PEndGRP10
            If (endpoint1(10) < startpoint1(10)) Then
                startpoint1(10) = PEndGRP10
                endpoint1(10) = PstartGRP10
            End If
            startpoint1(11) = PstartGRP11
            endpoint1(11) = PEndGRP11
            If (endpoint1(11) < startpoint1(11)) Then
                startpoint1(11) = PEndGRP11
                endpoint1(11) = PstartGRP11
            End If
            startpoint1(12) = PstartGRP12
            endpoint1(12) = PEndGRP12
            If (endpoint1(12) < startpoint1(12)) Then
                startpoint1(12) = PEndGRP12
                endpoint1(12) = PstartGRP12
            End If
            startpoint1(13) = PstartGRP13
            endpoint1(13) = PEndGRP13
            If (endpoint1(13) < startpoint1(13)) Then
                startpoint1(13) = PEndGRP13
                endpoint1(13) = PstartGRP13
            End If
            startpoint1(14) = PstartGRP14
            endpoint1(14) = PEndGRP14
            If (endpoint1(14) < startpoint1(14)) Then
                startpoint1(14) = PEndGRP14
                endpoint1(14) = PstartGRP14
            End If
            startpoint1(15) = PstartGRP15
            endpoint1(15) = PEndGRP15
            If (endpoint1(15) < startpoint1(15)) Then
                startpoint1(15) = PEndGRP15
                endpoint1(15) = PstartGRP15
            End If
            startpoint1(16) = PstartGRP16
            endpoint1(16) = PEndGRP16
            If (endpoint1(16) < startpoint1(16)) Then
                startpoint1(16) = PEndGRP16
                endpoint1(16) = PstartGRP16
            End If
            startpoint1(17) = PstartGRP17
            endpoint1(17) = PEndGRP17
            If (endpoint1(17) < startpoint1(17)) Then
                startpoint1(17) = PEndGRP17
                endpoint1(17) = PstartGRP17
            End If
            startpoint1(18) = PstartGRP18
            endpoint1(18) = PEndGRP18
            If (endpoint1(18) < startpoint1(18)) Then
                startpoint1(18) = PEndGRP18
                endpoint1(18) = PstartGRP18
            End If
            startpoint1(19) = PstartGRP19
            endpoint1(19) = PEndGRP19
            If (endpoint1(19) < startpoint1(19)) Then
                startpoint1(19) = PEndGRP19
                endpoint1(19) = PstartGRP19
            End If
            startpoint1(20) = PstartGRP20
            endpoint1(20) = PEndGRP20
            If (endpoint1(20) < startpoint1(20)) Then
                startpoint1(20) = PEndGRP20
                endpoint1(20) = PstartGRP20
            End If
            startpoint1(21) = PstartGRP21
            endpoint1(21) = PEndGRP21
            If (endpoint1(21) < startpoint1(21)) Then
                startpoint1(21) = PEndGRP21
                endpoint1(21) = PstartGRP21
            End If
            startpoint1(22) = PstartGRP22
            endpoint1(22) = PEndGRP22
            If (endpoint1(22) < startpoint1(22)) Then
                startpoint1(22) = PEndGRP22
                endpoint1(22) = PstartGRP22
            End If
            startpoint1(23) = PstartGRP23
            endpoint1(23) = PEndGRP23
            If (endpoint1(23) < startpoint1(23)) Then
                startpoint1(23) = PEndGRP23
                endpoint1(23) = PstartGRP23
            End If
            startpoint1(24) = PstartGRP24
            endpoint1(24) = PEndGRP24
            If (endpoint1(24) < startpoint1(24)) Then
                startpoint1(24) = PEndGRP24
                endpoint1(24) = PstartGRP24
            End If

            ' The include flags come from the settings as one character per range.
            Includestat = PIncludeStat
            ' The forced-card string becomes a character array, which ShuffleAgain receives at
            ' every shuffle.
            Forcecode = CType(PForceCode, Char())
            ' ResultFileName is shown HTML-encoded at the end of the rules row.
            ResultFileName = Pfilename

            Dim prfilname As String = PSimName
            ' prfilid, the simulation id as text, goes to the head insert, the alternate strategy
            ' lookup and the summary rebuild.
            Dim prfilid As String = CStr(PSimID)
            ' A prrestype of "Save" enables the head, final, range, count and bust writes. The
            ' alternate data insert and the summary rebuild run whatever PRType is.
            Dim prrestype As String = PRType
            ' saveGameResult performs the head, final-result, range, count and bust writes of this
            ' game.
            Dim saveGameResult As New SaveGameResultLogic

            ' DisplayEvery is set to "F500" above, so this selects the first-500-rounds mode.
            ' The last round is always displayed as well, because the final tables are built
            ' there.
            Select Case DisplayEvery
                ' Mode "1" sets DisplayCnt 0 with DisplayFirst, so RoundNo < 1 never holds and
                ' only the last round is rendered.
                Case "1"
                    DisplayCnt = 0
                    DisplayFirst = CBool("true")
                ' The plain counts use the every-Nth mode, whose interval is RoundsVal /
                ' DisplayCnt rounded by CInt. That quotient must round to at least 1, because the
                ' interval is used as a Mod divisor.
                Case "10"
                    DisplayCnt = 10
                Case "50"
                    DisplayCnt = 50
                Case "100"
                    DisplayCnt = 100
                Case "250"
                    DisplayCnt = 250
                Case "500"
                    DisplayCnt = 500
                Case "F10"
                    DisplayCnt = 10
                    DisplayFirst = CBool("true")
                Case "F50"
                    DisplayCnt = 50
                    DisplayFirst = CBool("true")
                Case "F100"
                    DisplayCnt = 100
                    DisplayFirst = CBool("true")
                Case "F250"
                    DisplayCnt = 250
                    DisplayFirst = CBool("true")
                Case "F500"
                    DisplayCnt = 500
                    DisplayFirst = CBool("true")
                Case "L10"
                    DisplayCnt = 10
                    DisplayLast = CBool("true")
                Case "L50"
                    DisplayCnt = 50
                    DisplayLast = CBool("true")
                Case "L100"
                    DisplayCnt = 100
                    DisplayLast = CBool("true")
                Case "L250"
                    DisplayCnt = 250
                    DisplayLast = CBool("true")
                Case "L500"
                    DisplayCnt = 500
                    DisplayLast = CBool("true")
                Case "Final"
                    ' "Final" renders round 1 and the last round, and it is also the mode that
                    ' forces IncludeFlag to "N" every round.
                    DisplayCnt = 1
                    DisplayFirst = CBool("true")
            End Select

            ' OrigBetVal keeps the base bet for the resets and the exposure figures.
            OrigBetVal = BetVal
            ' BankCoverFlag "Y" selects the cover of 100 times the table stake.
            BankCoverFlag = "Y"c
            NoBustRule = "N"
            ' A cover percentage below 5 switches to the limited-cover model; the final dealer
            ' EV uses the same threshold.
            If BankRollCoverPct < 5 Then BankCoverFlag = "N"c
            ' Game style "N" turns on the three-card no-bust push, and "C" turns on the
            ' any-card no-bust push and pays blackjack 1:1.
            Select Case game_style
                Case "N"c
                    NoBustRule = "Y"
                Case "C"c
                    NoBustRule = "C"
                    BJpayouts = 1
            End Select

            ' CardPos 1 means no card has been read yet.
            CardPos = 1
            ' The count starts from the method's initial value, which is not necessarily 0.
            RunningCount = CDec(cntmethodNameV(11))
            ' RC starts from the same initial count as RunningCount.
            RC = CDec(cntmethodNameV(11))
            CardPos = 1
            ' Every-Nth-round display only. Example: 10,000 rounds with "100" shows rounds
            ' 100, 200 and so on. The first/last modes leave DisplayInterval at 0 and never
            ' reach the Mod below.
            If DisplayFirst = CBool("false") And DisplayLast = CBool("false") Then DisplayInterval = CInt(RoundsVal / DisplayCnt)
            ' The game's first shoe, with the forced cards at its top. The new shoe holds no cards
            ' yet, so the seed stays 1.
            ShuffleSeed = 1
            ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23)

            ' Each round bets, deals, plays, settles, optionally renders, and may reshuffle.
            For RoundNo = 1 To RoundsVal

                ' DisplayRound is chosen before any card is dealt, so it also controls whether a
                ' mid-round shuffle's text is recorded.
                If DisplayFirst = CBool("true") Then
                    If RoundNo < DisplayCnt + 1 Then
                        DisplayRound = "Y"c
                    Else
                        DisplayRound = "N"c
                    End If
                ElseIf DisplayLast = CBool("true") Then
                    ' Last-N mode shows rounds from RoundsVal - DisplayCnt onward, which is
                    ' DisplayCnt + 1 rounds. With 1,000 rounds and L10, that is rounds 990 to
                    ' 1000.
                    If Not (RoundNo < RoundsVal - DisplayCnt) Then
                        DisplayRound = "Y"c
                    Else
                        DisplayRound = "N"c
                    End If
                Else
                    ' Idx is borrowed here to hold the remainder.
                    Idx = CInt(RoundNo Mod DisplayInterval)
                    If Idx = 0 Then
                        DisplayRound = "Y"c
                    Else
                        DisplayRound = "N"c
                    End If
                End If

                ' With progressive betting or counting off, BetVal stays the base bet every round,
                ' because the range search never runs.
                BetVal = OrigBetVal
                PlayerCnt = PPlayerCnt
                ' RC keeps the running count as it stood before this round's deal, and the
                ' display, even money and insurance use it. RunningCount itself keeps changing
                ' as cards are dealt.
                RC = RunningCount
                ' True count is the running count divided by decks remaining. With 6 decks,
                ' CardPos 104 and RC 8, the remaining (312-104)/52 = 4 decks give TC 2.
                TempDec = CDec(CDbl(RC) / ((CardDivide * 52 - CardPos) / 52))
                ' This TrueCount serves spot betting, the variation rules, even money and
                ' insurance for the whole round. The betting step recomputes it from the same
                ' values.
                TrueCount = TempDec
                ' Percentage of the shoe dealt, compared with the spot rows. 156 of 312 cards
                ' is 50.
                percentdeck = CDec(CardPos / (CardDivide * 52) * 100)

                ' Spot betting: number of players by true count and decks played
                For SpotNo As Integer = 0 To 9
                    ' Spot betting. The first of rows 0..9 whose true-count window and
                    ' percentage of shoe dealt both match sets the number of players for this
                    ' round only, because PlayerCnt is reset to PPlayerCnt at each round
                    ' start. A row with "NA" in any of its three bounds is skipped. Each of
                    ' the four lists needs at least 10 comma-separated entries.
                    If TrueCountFrom(SpotNo) <> "NA" And TrueCountTo(SpotNo) <> "NA" And SpotDecksPlayedOrMoreVal(SpotNo) <> "NA" Then
                        ' For a negative true count, "from" is the upper bound and "to" the
                        ' lower one. From -1 to -3 matches -2, while from 1 to 3 matches 2.
                        ' The sign is read from the text of TrueCount.
                        If TrueCount.ToString().Substring(0, 1) = "-" Then
                            ' CDbl converts each bound as text, so every entry that is not "NA"
                            ' must parse as a number.
                            If CDbl(TrueCount) <= CDbl(TrueCountFrom(SpotNo)) And CDbl(TrueCount) >= CDbl(TrueCountTo(SpotNo)) And CDbl(Decimal.Round(percentdeck, 2)) >= CDbl(SpotDecksPlayedOrMoreVal(SpotNo)) Then
                                ' The row's player count replaces the configured one for this
                                ' round, so it must be 0 to 9.
                                PlayerCnt = CInt(SpotNoOfPlayVal(SpotNo))
                                Exit For
                            End If
                        Else
                            If CDbl(TrueCount) >= CDbl(TrueCountFrom(SpotNo)) And CDbl(TrueCount) <= CDbl(TrueCountTo(SpotNo)) And CDbl(Decimal.Round(percentdeck, 2)) >= CDbl(SpotDecksPlayedOrMoreVal(SpotNo)) Then
                                PlayerCnt = CInt(SpotNoOfPlayVal(SpotNo))
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' A23 counting
                DeckPrc = CDec((CardPos - 1) / (CardDivide * 52))
                ' Share of the shoe already dealt, as a fraction, and the decks not yet dealt.
                ' With 6 decks and 157 cards read, (157-1)/312 = 0.5 and 3 decks remain.
                DeckRemaining = CardDivide * (1 - DeckPrc)
                ' Expected cards of each rank dealt so far: 4 per deck per rank, and 16 for
                ' the ten-value rank. With 6 decks half dealt, 12 of each rank and 48 tens are
                ' expected.
                For CardNo As Integer = 1 To 10
                    If CardNo = 10 Then
                        CardsExpected(CardNo) = 16 * CardDivide * DeckPrc
                    Else
                        CardsExpected(CardNo) = 4 * CardDivide * DeckPrc
                    End If
                    ' CardsDiff is the expected number minus the number dealt, so it is positive
                    ' when fewer cards of that rank have come out than expected. With 6 decks half
                    ' dealt and 8 aces seen, the ace gives 12 − 8 = 4.
                    CardsDiff(CardNo) = CardsExpected(CardNo) - TcCntA23(CardNo)
                    ' Dividing by the decks left spreads that surplus over the remaining shoe: 4
                    ' over 3 decks is about 1.33 for the ace.
                    CardsPerDeck(CardNo) = CardsDiff(CardNo) / DeckRemaining
                Next
                ' The A23 value comes from ranks A, 2 and 3 as chosen by the method. A23Value
                ' is declared above the game loop, so with any other method it keeps its value
                ' from earlier rounds and games.
                If A23OR_Method = "A" Then A23Value = CardsPerDeck(1)
                ' "23" adds the twos' and threes' surplus per deck and leaves the aces out.
                If A23OR_Method = "23" Then A23Value = CardsPerDeck(2) + CardsPerDeck(3)
                If A23OR_Method = "A23" Then A23Value = CardsPerDeck(1) + CardsPerDeck(2) + CardsPerDeck(3)

                ' Betting by count range
                If Local_Strategy_type <> "Progressive betting" Then
                    ' With counting off, ranges never change the bet and RangeNo stays 0.
                    If CountingFlag <> "N" Then
                        ' RC and TrueCount are recomputed from the same values as at round start,
                        ' since no card has been dealt in between.
                        RC = RunningCount
                        TempDec = CDec(CDbl(RC) / ((CardDivide * 52 - CardPos) / 52))
                        TrueCount = TempDec
                        If CountingFlag = "T" Then
                            RangeCount = TrueCount
                        Else
                            RangeCount = RunningCount
                        End If
                        RangeNo = 0
                        ' The first range in 1..24 whose start is at or below the count and
                        ' whose end is above it sets the bet. The end is exclusive, and
                        ' assigning 99 to Idx ends the For. If no range matches, BetVal stays
                        ' the base bet, RangeNo stays 0, and IncludeFlag keeps its value from
                        ' the last round that matched.
                        For Idx = 1 To 24
                            If RangeCount >= startpoint1(Idx) And RangeCount < endpoint1(Idx) Then
                                ' Occurrences are counted for the first matching range only, and
                                ' they include rounds whose bet ends up 0.
                                RangeOccurs(Idx) = RangeOccurs(Idx) + 1
                                ' The multiplier applies to the base bet, which is reset each
                                ' round, so it never compounds. CLng rounds half to even: base
                                ' 10 with multiplier 2.5 gives 25, and base 5 with 2.5 gives
                                ' 12.
                                BetVal = CLng(BetGrp(Idx) * BetVal)
                                ' A23 gating. For "A23---0n", when A23Value is below n the bet
                                ' is forced to 1, a minimum stake rather than a skipped round.
                                ' With "A23---03" and A23Value 2.4, the bet becomes 1.
                                If A23_method = "A23---01" And A23Value < 1 Or A23_method = "A23---02" And A23Value < 2 Or A23_method = "A23---03" And A23Value < 3 Or A23_method = "A23---04" And A23Value < 4 Or A23_method = "A23---05" And A23Value < 5 Or A23_method = "A23---06" And A23Value < 6 Or A23_method = "A23---07" And A23Value < 7 Or A23_method = "A23---08" And A23Value < 8 Then BetVal = 1
                                ' A23 press scales the bet by (1 + A23Value / 2). Example: 20
                                ' with A23Value 2 becomes 40. Decimal.Round also rounds half
                                ' to even.
                                If A23_method = "A23---Press" Then BetVal = CLng(Decimal.Round(BetVal * (1 + A23Value / 2)))
                                ' The maximum is applied before the minimum. A bet of 0, from
                                ' a 0 multiplier, stays 0 and the round is then dealt but not
                                ' settled. Any positive bet below the minimum is raised to it.
                                If BetVal > Max_Bet_Val Then BetVal = Max_Bet_Val
                                If BetVal > 0 And BetVal < Min_Bet_Val Then BetVal = Min_Bet_Val
                                ' RangeNo carries the matched range to settlement, which adds this
                                ' round's base bets and results to it.
                                RangeNo = Idx
                                ' The matched range's Includestat character decides whether this
                                ' round's hands feed the decision statistics.
                                IncludeFlag = Includestat(Idx)
                                Idx = 99
                            End If
                        Next
                    End If
                End If

                ' Bank roll cover for the dealer
                BankCoverPct = BankRollCoverPct
                ' Bankroll cover for this round, from the round's bet and player count. Below
                ' 5% the cover is the given multiple of the table stake: 3 players × 10 × 0.75
                ' = 22.5, which CInt rounds half to even to 22. From 5 upward the cover is 100
                ' times the table stake.
                If BankCoverFlag = "Y" Then
                    BankCover = CInt(PlayerCnt * BetVal * 100)
                Else
                    BankCover = CInt(PlayerCnt * BetVal * BankCoverPct)
                    ' The thirteen alternative covers are computed only in the limited model, from
                    ' the same players and bet, at fixed multiples from 0.4 to 2. Each is rounded
                    ' half to even by CInt.
                    BC40 = CInt(PlayerCnt * BetVal * 0.4)
                    BC50 = CInt(PlayerCnt * BetVal * 0.5)
                    BC60 = CInt(PlayerCnt * BetVal * 0.6)
                    BC65 = CInt(PlayerCnt * BetVal * 0.65)
                    BC70 = CInt(PlayerCnt * BetVal * 0.7)
                    BC75 = CInt(PlayerCnt * BetVal * 0.75)
                    BC80 = CInt(PlayerCnt * BetVal * 0.8)
                    BC85 = CInt(PlayerCnt * BetVal * 0.85)
                    BC90 = CInt(PlayerCnt * BetVal * 0.9)
                    BC150 = CInt(PlayerCnt * BetVal * 1.5)
                    BC100 = CInt(PlayerCnt * BetVal * 1)
                    BC110 = CInt(PlayerCnt * BetVal * 1.1)
                    BC200 = CInt(PlayerCnt * BetVal * 2)
                End If
                ' Under "Final" the flag is forced off each round, after the range search has set
                ' it.
                If DisplayEvery = "Final" Then IncludeFlag = "N"c

                ' ReDim without Preserve clears these per-round arrays to zero or Nothing
                ' before each deal. Balance, Streak, HandsPlayed, BustCnt, OrigBets, TotalBets
                ' and the statistic counters are not listed, so they keep accumulating through
                ' all rounds of the current game.
                ReDim Dealershowcard(100, 10)
                ReDim FDoubleCode(100)
                ReDim FBlackjack(100)
                ReDim Resultstr(100)
                ReDim SplitIdx(100)
                ReDim DoubleIdx(100)
                ReDim DoubleSIdx(100)
                ReDim SurrenderIdx(100)
                ReDim Notes(100)
                ReDim HandBet(100)
                ReDim FSurrender(100)
                ReDim HitIdx(100)
                ReDim StandIdx(100)

                ' Deal the first card to each player
                For PlayerNo = 1 To PlayerCnt
                    ' Cards are dealt in table order: one card to each player, the dealer's up
                    ' card, a second card to each player, then the dealer's hole card. CardPos
                    ' is advanced before each read, so the first card dealt after a shuffle is
                    ' ShuffleCards(2). With 2 players, players take 2 and 3, the up card is 4,
                    ' players take 5 and 6, and the hole card is 7. Forced shoe positions map
                    ' onto hands through this order.
                    CardPos = CardPos + 1
                    ' A shoe that runs out mid-deal is shuffled and dealing resumes at position 2.
                    ' Cards already in hands stay there, and TcCntA23 and RunningCount are handed
                    ' to ShuffleAgain together with the shoe.
                    If CardPos >= CardDivide * 52 Then ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23) : CardPos = 2
                    ' Each player's first card goes to column 1 of that player's base slot.
                    CntGo = PlayerNo * 10
                    Dealershowcard(CntGo, 1) = ShuffleCards(CardPos)
                    ' TcCntA23 is indexed by card value, from 1 for an ace to 10 for any ten-value
                    ' card, so it counts ranks rather than individual cards.
                    TcCntA23(ShuffleCards(CardPos)) = TcCntA23(ShuffleCards(CardPos)) + 1
                    ' Column 10 starts at the first card's value and grows as cards arrive.
                    Dealershowcard(CntGo, 10) = Dealershowcard(CntGo, 1)
                    ' With counting on, each dealt card's value goes to calccardcounter together
                    ' with the method list, and the result becomes the new running count.
                    If CountingFlag <> "N" Then
                        CardValue = ShuffleCards(CardPos)
                        RunningCount = CDec(calccardcounter(CardValue, RunningCount, cntmethodNameV))
                    End If
                Next
                ' Now assign the first card to the dealer
                CardPos = CardPos + 1
                If CardPos >= CardDivide * 52 Then ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23) : CardPos = 2
                ' The dealer's up card goes to column 1 of slot 100.
                Dealershowcard(100, 1) = ShuffleCards(CardPos)
                TcCntA23(ShuffleCards(CardPos)) = TcCntA23(ShuffleCards(CardPos)) + 1
                Dealershowcard(100, 10) = Dealershowcard(100, 1)
                DealerUpCard = Dealershowcard(100, 1)
                ' dlrshowcard is the up card as text, "A" for an ace, and it is used in notes and
                ' headers.
                If DealerUpCard = 1 Then
                    dlrshowcard = "A"
                Else
                    dlrshowcard = DealerUpCard.ToString()
                End If
                If CountingFlag <> "N" Then
                    CardValue = ShuffleCards(CardPos)
                    RunningCount = CDec(calccardcounter(CardValue, RunningCount, cntmethodNameV))
                End If
                ' Deal the second card to each player
                For PlayerNo = 1 To PlayerCnt
                    CardPos = CardPos + 1
                    If CardPos >= CardDivide * 52 Then ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23) : CardPos = 2
                    CntGo = PlayerNo * 10
                    ' Each player's second card goes to column 2, and its value is added to the
                    ' column 10 total.
                    Dealershowcard(CntGo, 2) = ShuffleCards(CardPos)
                    TcCntA23(ShuffleCards(CardPos)) = TcCntA23(ShuffleCards(CardPos)) + 1
                    Dealershowcard(CntGo, 10) = Dealershowcard(CntGo, 10) + Dealershowcard(CntGo, 2)
                    If CountingFlag <> "N" Then
                        CardValue = ShuffleCards(CardPos)
                        RunningCount = CDec(calccardcounter(CardValue, RunningCount, cntmethodNameV))
                    End If
                Next
                CardPos = CardPos + 1
                If CardPos >= CardDivide * 52 Then ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23) : CardPos = 2
                ' The hole card goes to column 2 of the dealer's row. It is counted into the
                ' running count as soon as it is dealt, before any player acts.
                Dealershowcard(100, 2) = ShuffleCards(CardPos)
                TcCntA23(ShuffleCards(CardPos)) = TcCntA23(ShuffleCards(CardPos)) + 1
                Dealershowcard(100, 10) = Dealershowcard(100, 10) + Dealershowcard(100, 2)
                If CountingFlag <> "N" Then
                    CardValue = ShuffleCards(CardPos)
                    RunningCount = CDec(calccardcounter(CardValue, RunningCount, cntmethodNameV))
                End If

                ' A round with a zero bet is dealt and counted but not played or settled.
                ' BetRounds counts only rounds with a positive bet and is the divisor for the
                ' dealer's bust and blackjack percentages.
                If BetVal > 0 Then
                    ' Only rounds with a positive bet are counted here and settled below.
                    BetRounds = BetRounds + 1
                    ' DealerTotal is the raw two-card sum, so an ace with a ten reads 11 here.
                    DealerTotal = Dealershowcard(100, 10)
                    ' The dealer has blackjack when the two cards are an ace and a ten-value
                    ' card in either order. The column 10 total is then set to 21 for
                    ' settlement and display.
                    If DealerTotal = 11 And Dealershowcard(100, 3) = 0 And (Dealershowcard(100, 2) = 10 Or DealerUpCard = 10) Then
                        FBlackjack(100) = "Y"c
                        Dealershowcard(100, 10) = 21
                        Notes(100) = "Dlr Blackjack"
                    End If
                    ' Only base slots (J = 0) are tested for blackjack, although the loop steps
                    ' through every slot between them.
                    For PlayerNo = 10 To PlayerCnt * 10
                        J = PlayerNo Mod 10
                        If J = 0 Then
                            Card1 = Dealershowcard(PlayerNo, 1)
                            Card2 = Dealershowcard(PlayerNo, 2)
                            Card3 = Dealershowcard(PlayerNo, 3)
                            PlayerTotal = Dealershowcard(PlayerNo, 10)
                            ' Player blackjack is tested on base hands only, so a split hand
                            ' making 21 in two cards is an ordinary 21.
                            If PlayerTotal = 11 And Card3 = 0 And (Card1 = 10 Or Card2 = 10) Then
                                FBlackjack(PlayerNo) = "Y"c
                                Notes(PlayerNo) = "Player Blackjack"
                                ' Column 10 is set to 21 so display and settlement see 21 rather
                                ' than 11.
                                Dealershowcard(PlayerNo, 10) = 21
                            End If
                        End If
                    Next

                    ' On a dealer blackjack, no player acts and the dealer draws nothing; all
                    ' hands settle as dealt.
                    If FBlackjack(100) <> "Y" Then
                        ' Play each player hand
                        For PlayerNo = 10 To PlayerCnt * 10 + 5
                            ' Hand slots are played in ascending order, and a split always
                            ' writes its new hand into a slot above the one being played
                            ' (BaseHand + SplitCount). The slot loop therefore reaches every
                            ' split hand later in this same pass. For the last player the loop
                            ' reaches five slots past the base slot; a slot with no first card
                            ' is skipped.
                            Action = " "c
                            Card1 = Dealershowcard(PlayerNo, 1)
                            Card2 = Dealershowcard(PlayerNo, 2)
                            Card3 = Dealershowcard(PlayerNo, 3)
                            PlayerTotal = Dealershowcard(PlayerNo, 10)
                            ' A slot with no first card holds no hand, which is the case for split
                            ' slots never used.
                            If Card1 > 0 Then
                                ' A blackjack starts with Action "S", so its decision loop never
                                ' runs.
                                If FBlackjack(PlayerNo) = "Y" Then Action = "S"c
                                ' SplitCount, SplitAces and BaseHand are reset only on a base
                                ' slot. The split slots that follow inherit the base hand's
                                ' values, which is why split hands sit directly after their
                                ' base hand.
                                J = PlayerNo Mod 10
                                If J = 0 Then
                                    SplitCount = 0
                                    SplitAces = "N"c
                                    BaseHand = PlayerNo
                                End If
                                ' Action "H" means a card is due after a hit or split, "D"
                                ' means a double awaiting its single card, and " " means
                                ' decide again. "S" ends the hand. A blackjack starts at "S",
                                ' so its loop never runs.
                                While Action <> "S"
                                    Card1 = Dealershowcard(PlayerNo, 1)
                                    Card2 = Dealershowcard(PlayerNo, 2)
                                    Card3 = Dealershowcard(PlayerNo, 3)
                                    ' CardCnt and the total are rebuilt in this pass from the
                                    ' cards actually held.
                                    CardCnt = 0
                                    SoftFlag = "N"c
                                    Dealershowcard(PlayerNo, 10) = 0
                                    ' The total is rebuilt from the card columns on every
                                    ' pass, with every ace counted as one, and SoftFlag is
                                    ' raised if any ace is present. Setting Idx to 10 ends the
                                    ' For at the first empty column. Any earlier +10 soft
                                    ' adjustment is discarded here, so it must be reapplied
                                    ' wherever the hand ends.
                                    For Idx = 1 To 9
                                        If Dealershowcard(PlayerNo, Idx) > 0 Then
                                            CardCnt = CardCnt + 1
                                            Dealershowcard(PlayerNo, 10) = Dealershowcard(PlayerNo, 10) + Dealershowcard(PlayerNo, Idx)
                                            If Dealershowcard(PlayerNo, Idx) = 1 Then SoftFlag = "Y"c
                                        Else
                                            Idx = 10
                                        End If
                                    Next
                                    PlayerTotal = Dealershowcard(PlayerNo, 10)
                                    ' A lone ace, such as a split ace waiting for its second
                                    ' card, is counted as 11 and not soft, so the hit step
                                    ' draws to it.
                                    If CardCnt = 1 And Card1 = 1 Then
                                        SoftFlag = "N"c
                                        PlayerTotal = 11
                                        Dealershowcard(PlayerNo, 10) = 11
                                    End If
                                    ' When the ace-as-one total is above 11, the ace can no
                                    ' longer count as 11, and the hand is played as hard.
                                    If PlayerTotal > 11 And SoftFlag = "Y" Then SoftFlag = "N"c
                                    ' HitFlag is reset on each pass.
                                    HitFlag = "N"c
                                    ' SplitIdxVal and DoubleIdxVal are cleared on every pass. The
                                    ' stand statistic later uses DoubleIdxVal = 0 to leave out a
                                    ' hand that doubled in this pass.
                                    SplitIdxVal = 0
                                    DoubleIdxVal = 0
                                    ' Split and double are only considered on a two-card hand
                                    ' at the start of a decision. After a split, Action is
                                    ' "H", so the current hand takes its second card first.
                                    ' The pass after that sees two cards again, which allows a
                                    ' resplit or, when permitted, a double after split.
                                    If CardCnt = 2 And Action = " " Then
                                        ' Split
                                        If SplitCount < EditSplitCount And SplitCount < EditSplita Then
                                            ' Both limits apply to every pair, so the smaller of
                                            ' EditSplitCount and EditSplita caps all splits.
                                            ' Example: PMaxSplit 4 gives up to 3 splits, or 4
                                            ' hands. A pair of 5s is absent from this list and
                                            ' is played as a hard 10.
                                            If Card1 = 1 And Card2 = 1 Or Card1 = 2 And Card2 = 2 Or Card1 = 3 And Card2 = 3 Or Card1 = 4 And Card2 = 4 Or Card1 = 6 And Card2 = 6 Or Card1 = 7 And Card2 = 7 Or Card1 = 8 And Card2 = 8 Or Card1 = 9 And Card2 = 9 Or Card1 = 10 And Card2 = 10 Then
                                                ' Example index: pair of 8s against a 6 is 86; A,A
                                                ' against a ten is 20.
                                                SplitIdxVal = Card1 * 10 + DealerUpCard
                                                If Local_Strategy_type = "Counting with Variation" Then
                                                    ' Counting with variation. The base table is
                                                    ' reloaded from PSplitCode before each decision, so
                                                    ' an override made for an earlier hand does not
                                                    ' persist. The entry is then overridden by the count
                                                    ' bounds. With both bounds, the true count must lie
                                                    ' in the inclusive range. With only "greater", TC >=
                                                    ' it; with only "smaller", TC <= it. With both "NA",
                                                    ' the base table stands. ChrW(0) means "do not
                                                    ' split". Example: greater "1", smaller "NA", TC 1.5
                                                    ' gives split.
                                                    SpCode = CType(PSplitCode, Char())
                                                    If FSplitCode_greater_VC(SplitIdxVal) <> "NA" And FSplitCode_smaller_VC(SplitIdxVal) <> "NA" Then
                                                        If CDbl(TrueCount) >= CDbl(FSplitCode_greater_VC(SplitIdxVal)) And CDbl(TrueCount) <= CDbl(FSplitCode_smaller_VC(SplitIdxVal)) Then
                                                            SpCode(SplitIdxVal) = "Y"c
                                                        Else
                                                            SpCode(SplitIdxVal) = ChrW(0)
                                                        End If
                                                    End If
                                                    If FSplitCode_greater_VC(SplitIdxVal) <> "NA" And FSplitCode_smaller_VC(SplitIdxVal) = "NA" Then
                                                        If CDbl(TrueCount) >= CDbl(FSplitCode_greater_VC(SplitIdxVal)) Then
                                                            SpCode(SplitIdxVal) = "Y"c
                                                        Else
                                                            SpCode(SplitIdxVal) = ChrW(0)
                                                        End If
                                                    End If
                                                    If FSplitCode_greater_VC(SplitIdxVal) = "NA" And FSplitCode_smaller_VC(SplitIdxVal) <> "NA" Then
                                                        If CDbl(TrueCount) <= CDbl(FSplitCode_smaller_VC(SplitIdxVal)) Then
                                                            SpCode(SplitIdxVal) = "Y"c
                                                        Else
                                                            SpCode(SplitIdxVal) = ChrW(0)
                                                        End If
                                                    End If
                                                End If
                                                ' Split mechanics. This hand keeps card 1 and loses
                                                ' card 2. The slot BaseHand + SplitCount receives a
                                                ' copy of card 1 and gets its second card when the
                                                ' slot loop reaches it. Both hands carry the split
                                                ' index for the split statistics, and a lone split
                                                ' ace counts as 11.
                                                If SpCode(SplitIdxVal) = "Y" Then
                                                    ' SplitAces is raised only for a pair of aces while
                                                    ' ace splits remain. It stays "Y" for the later
                                                    ' slots of the same base hand, which is what limits
                                                    ' every split ace to one card.
                                                    If Card1 = 1 And Card2 = 1 And SplitCount < EditSplita Then SplitAces = "Y"c
                                                    ' SplitCount grows before it is used as the offset,
                                                    ' so the first split writes to slot BaseHand + 1.
                                                    SplitCount = SplitCount + 1
                                                    ' Action "H" makes this same pass draw the current
                                                    ' hand's second card, and CardCnt 1 places it in
                                                    ' column 2.
                                                    Action = "H"c
                                                    CardCnt = 1
                                                    Dealershowcard(PlayerNo, 2) = 0
                                                    Card2 = 0
                                                    ' The new slot receives only the copied card and its
                                                    ' total; its second card is drawn when the slot loop
                                                    ' reaches it. With base slot 20 holding 8,8, the
                                                    ' first split writes 8 into slot 21, and slot 20
                                                    ' keeps its 8 and draws.
                                                    Dealershowcard(BaseHand + SplitCount, 1) = Dealershowcard(PlayerNo, 1)
                                                    Dealershowcard(PlayerNo, 10) = Dealershowcard(PlayerNo, 1)
                                                    Dealershowcard(BaseHand + SplitCount, 10) = Dealershowcard(PlayerNo, 1)
                                                    PlayerTotal = Dealershowcard(PlayerNo, 1)
                                                    ' Both slots carry the split index, so each
                                                    ' resulting hand is counted in the split statistics.
                                                    SplitIdx(PlayerNo) = SplitIdxVal
                                                    SplitIdx(BaseHand + SplitCount) = SplitIdxVal
                                                    If SplitAces = "Y" Then
                                                        Dealershowcard(PlayerNo, 10) = 11
                                                        PlayerTotal = 11
                                                    End If
                                                    ' Both hands record the split in their notes.
                                                    Notes(PlayerNo) = Notes(PlayerNo) & "Split " & CStr(Card1) & " On " & dlrshowcard & " "
                                                    Notes(BaseHand + SplitCount) = Notes(BaseHand + SplitCount) & "Split " & CStr(Card1) & " On " & dlrshowcard & " "
                                                End If
                                            End If
                                        End If
                                        ' Double
                                        DoubleIdxVal = 0
                                        ' Hard doubles cover totals 8 to 11 only; soft doubles
                                        ' cover ace-as-one totals 2 to 10, which is soft 12 to
                                        ' soft 20. A hard double after a split also needs
                                        ' DoubleafterSplit "Y". Index example: hard 11 against
                                        ' a ten is 120.
                                        If Action = " " Then
                                            If SoftFlag <> "Y" Then
                                                If PlayerTotal > 7 And PlayerTotal < 12 Then
                                                    ' Example: hard 9 against a 6 gives 96.
                                                    DoubleIdxVal = PlayerTotal * 10 + DealerUpCard
                                                    If Local_Strategy_type = "Counting with Variation" Then
                                                        DBCode = CType(PDoubleCode, Char())
                                                        If FDoubleCode_greater_VC(DoubleIdxVal) <> "NA" And FDoubleCode_Smaller_VC(DoubleIdxVal) <> "NA" Then
                                                            If CDbl(TrueCount) >= CDbl(FDoubleCode_greater_VC(DoubleIdxVal)) And CDbl(TrueCount) <= CDbl(FDoubleCode_Smaller_VC(DoubleIdxVal)) Then
                                                                DBCode(DoubleIdxVal) = "Y"c
                                                            Else
                                                                DBCode(DoubleIdxVal) = ChrW(0)
                                                            End If
                                                        End If
                                                        If FDoubleCode_greater_VC(DoubleIdxVal) <> "NA" And FDoubleCode_Smaller_VC(DoubleIdxVal) = "NA" Then
                                                            If CDbl(TrueCount) >= CDbl(FDoubleCode_greater_VC(DoubleIdxVal)) Then
                                                                DBCode(DoubleIdxVal) = "Y"c
                                                            Else
                                                                DBCode(DoubleIdxVal) = ChrW(0)
                                                            End If
                                                        End If
                                                        If FDoubleCode_greater_VC(DoubleIdxVal) = "NA" And FDoubleCode_Smaller_VC(DoubleIdxVal) <> "NA" Then
                                                            If CDbl(TrueCount) <= CDbl(FDoubleCode_Smaller_VC(DoubleIdxVal)) Then
                                                                DBCode(DoubleIdxVal) = "Y"c
                                                            Else
                                                                DBCode(DoubleIdxVal) = ChrW(0)
                                                            End If
                                                        End If
                                                    End If
                                                    ' A hard double after a split needs DoubleafterSplit
                                                    ' "Y"; the first hand of a round (SplitCount 0) may
                                                    ' always double.
                                                    If DBCode(DoubleIdxVal) = "Y" And (SplitCount = 0 Or SplitCount > 0 And DoubleafterSplit = "Y") Then Action = "D"c
                                                End If
                                            End If
                                            ' Soft doubles are not tested against
                                            ' DoubleafterSplit. SoftFlag is "Y" here only while
                                            ' the ace-as-one total is 11 or less.
                                            If SoftFlag = "Y" Then
                                                If PlayerTotal > 1 And PlayerTotal < 11 Then
                                                    ' Example: A,6 (low total 7) against a 5 gives 75.
                                                    DoubleIdxVal = PlayerTotal * 10 + DealerUpCard
                                                    If Local_Strategy_type = "Counting with Variation" Then
                                                        DBSCode = CType(PDoubleSCode, Char())
                                                        If FDoubleSCode_greater_VC(DoubleIdxVal) <> "NA" And FDoubleSCode_Smaller_VC(DoubleIdxVal) <> "NA" Then
                                                            If CDbl(TrueCount) >= CDbl(FDoubleSCode_greater_VC(DoubleIdxVal)) And CDbl(TrueCount) <= CDbl(FDoubleSCode_Smaller_VC(DoubleIdxVal)) Then
                                                                DBSCode(DoubleIdxVal) = "Y"c
                                                            Else
                                                                DBSCode(DoubleIdxVal) = ChrW(0)
                                                            End If
                                                        End If
                                                        If FDoubleSCode_greater_VC(DoubleIdxVal) <> "NA" And FDoubleSCode_Smaller_VC(DoubleIdxVal) = "NA" Then
                                                            If CDbl(TrueCount) >= CDbl(FDoubleSCode_greater_VC(DoubleIdxVal)) Then
                                                                DBSCode(DoubleIdxVal) = "Y"c
                                                            Else
                                                                DBSCode(DoubleIdxVal) = ChrW(0)
                                                            End If
                                                        End If
                                                        If FDoubleSCode_greater_VC(DoubleIdxVal) = "NA" And FDoubleSCode_Smaller_VC(DoubleIdxVal) <> "NA" Then
                                                            If CDbl(TrueCount) <= CDbl(FDoubleSCode_Smaller_VC(DoubleIdxVal)) Then
                                                                DBSCode(DoubleIdxVal) = "Y"c
                                                            Else
                                                                DBSCode(DoubleIdxVal) = ChrW(0)
                                                            End If
                                                        End If
                                                    End If
                                                    If DBSCode(DoubleIdxVal) = "Y" Then Action = "D"c
                                                End If
                                            End If
                                            ' FDoubleCode doubles this hand's stake at
                                            ' settlement. The index goes to the soft or hard
                                            ' double counters, which are kept apart.
                                            If Action = "D" Then
                                                ' FDoubleCode makes settlement stake twice the round
                                                ' bet on this hand.
                                                FDoubleCode(PlayerNo) = "Y"c
                                                If SoftFlag = "Y" Then Notes(PlayerNo) = Notes(PlayerNo) & "Soft"
                                                Notes(PlayerNo) = Notes(PlayerNo) & " Double  " & CStr(PlayerTotal) & " On " & dlrshowcard & " "
                                                If SoftFlag = "Y" Then
                                                    ' Soft and hard indexes can coincide: hard 9 and A,8
                                                    ' against a 6 both give 96. They are therefore kept
                                                    ' in separate arrays.
                                                    DoubleSIdx(PlayerNo) = DoubleIdxVal
                                                Else
                                                    DoubleIdx(PlayerNo) = DoubleIdxVal
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Surrender
                                    If PlayerTotal < 18 And Action = " " And SoftFlag <> "Y" And (DivideShuffle = "T" Or DivideShuffle = "L" And Dealershowcard(PlayerNo, 3) = 0) Then
                                        ' Surrender is considered on hard totals below 18 with
                                        ' no action chosen yet. Option "T" allows it on any
                                        ' pass, including after hits. Option "L" requires that
                                        ' the hand has no third card. A surrendered hand
                                        ' stands at once and settles as "Lose half".
                                        SurrIdxVal = PlayerTotal * 10 + DealerUpCard
                                        If Local_Strategy_type = "Counting with Variation" Then
                                            ScCode = CType(PSrndCode, Char())
                                            If Tempsoft17_greater_vc(SurrIdxVal) <> "NA" And Tempsoft17_smaller_vc(SurrIdxVal) <> "NA" Then
                                                If CDbl(TrueCount) >= CDbl(Tempsoft17_greater_vc(SurrIdxVal)) And CDbl(TrueCount) <= CDbl(Tempsoft17_smaller_vc(SurrIdxVal)) Then
                                                    ScCode(SurrIdxVal) = "Y"c
                                                Else
                                                    ScCode(SurrIdxVal) = ChrW(0)
                                                End If
                                            End If
                                            If Tempsoft17_greater_vc(SurrIdxVal) <> "NA" And Tempsoft17_smaller_vc(SurrIdxVal) = "NA" Then
                                                If CDbl(TrueCount) >= CDbl(Tempsoft17_greater_vc(SurrIdxVal)) Then
                                                    ScCode(SurrIdxVal) = "Y"c
                                                Else
                                                    ScCode(SurrIdxVal) = ChrW(0)
                                                End If
                                            End If
                                            If Tempsoft17_greater_vc(SurrIdxVal) = "NA" And Tempsoft17_smaller_vc(SurrIdxVal) <> "NA" Then
                                                If CDbl(TrueCount) <= CDbl(Tempsoft17_smaller_vc(SurrIdxVal)) Then
                                                    ScCode(SurrIdxVal) = "Y"c
                                                Else
                                                    ScCode(SurrIdxVal) = ChrW(0)
                                                End If
                                            End If
                                        End If
                                        ' A "Y" entry, from the base table or from a variation
                                        ' override, surrenders the hand.
                                        If ScCode(SurrIdxVal) = "Y" Then
                                            Action = "S"c
                                            FSurrender(PlayerNo) = "Y"c
                                            Notes(PlayerNo) = Notes(PlayerNo) & "Surrender  " & CStr(PlayerTotal) & " On " & dlrshowcard & " "
                                            SurrenderIdx(PlayerNo) = SurrIdxVal
                                        End If
                                    End If
                                    ' Soft hit
                                    If SoftFlag = "Y" And Action = " " Then
                                        ' Soft-hit entries are keyed by the soft total: A,6
                                        ' (low 7) against a 6 is (7+10)*10+6 = 176. Soft 19 to
                                        ' 21 always stand. Soft 17 and 18 stand unless the
                                        ' table says "Y". Soft 12 to 16 fall through to the
                                        ' hit step, which always hits a total of 11 or less.
                                        SoftHitIdxVal = (PlayerTotal + 10) * 10 + DealerUpCard
                                        If Local_Strategy_type = "Counting with Variation" Then
                                            HSCode = CType(PHitsCode, Char())
                                            If THSCode_greater_VC(SoftHitIdxVal) <> "NA" And THSCode_Smaller_VC(SoftHitIdxVal) <> "NA" Then
                                                If CDbl(TrueCount) >= CDbl(THSCode_greater_VC(SoftHitIdxVal)) And CDbl(TrueCount) <= CDbl(THSCode_Smaller_VC(SoftHitIdxVal)) Then
                                                    HSCode(SoftHitIdxVal) = "Y"c
                                                Else
                                                    HSCode(SoftHitIdxVal) = ChrW(0)
                                                End If
                                            End If
                                            If THSCode_greater_VC(SoftHitIdxVal) <> "NA" And THSCode_Smaller_VC(SoftHitIdxVal) = "NA" Then
                                                If CDbl(TrueCount) >= CDbl(THSCode_greater_VC(SoftHitIdxVal)) Then
                                                    HSCode(SoftHitIdxVal) = "Y"c
                                                Else
                                                    HSCode(SoftHitIdxVal) = ChrW(0)
                                                End If
                                            End If
                                            If THSCode_greater_VC(SoftHitIdxVal) = "NA" And THSCode_Smaller_VC(SoftHitIdxVal) <> "NA" Then
                                                If CDbl(TrueCount) <= CDbl(THSCode_Smaller_VC(SoftHitIdxVal)) Then
                                                    HSCode(SoftHitIdxVal) = "Y"c
                                                Else
                                                    HSCode(SoftHitIdxVal) = ChrW(0)
                                                End If
                                            End If
                                        End If
                                        Select Case PlayerTotal
                                            Case 9
                                                Action = "S"c
                                            Case 10
                                                Action = "S"c
                                            Case 11
                                                Action = "S"c
                                            ' Soft 17 and 18 stand unless the entry is "Y"; under
                                            ' variation a ChrW(0) override also means stand.
                                            Case 7
                                                If HSCode(SoftHitIdxVal) <> "Y" Or HSCode(SoftHitIdxVal) = "" Then Action = "S"c
                                            Case 8
                                                If HSCode(SoftHitIdxVal) <> "Y" Or HSCode(SoftHitIdxVal) = "" Then Action = "S"c
                                        End Select
                                        ' On a soft stand, column 10 becomes the total with
                                        ' the ace counted as 11, and PlayerTotal keeps the
                                        ' lower value. For A,7 (low 8), column 10 becomes 18.
                                        ' Settlement compares column 10, so this step is what
                                        ' makes the soft hand worth 18.
                                        If Action = "S" Then
                                            SoftFlag = "N"c
                                            PlayerTotal = Dealershowcard(PlayerNo, 10)
                                            Dealershowcard(PlayerNo, 10) = Dealershowcard(PlayerNo, 10) + 10
                                        End If
                                    End If
                                    ' Hit
                                    If Action = " " Then
                                        ' Hard totals of 11 or less always take a card. From
                                        ' 12 up, only a "Y" in the hit table takes one. A hand
                                        ' that has gone over 21 also comes through here, keyed
                                        ' like any other total (25 against a 6 is 256), and it
                                        ' stands because that entry is not "Y".
                                        If Not (PlayerTotal > 11) Then
                                            Action = "H"c
                                        Else
                                            ' Example: hard 16 against a ten gives 170.
                                            HitIdxVal = PlayerTotal * 10 + DealerUpCard
                                            If Local_Strategy_type = "Counting with Variation" Then
                                                HiCode = CType(PHitCode, Char())
                                                If FHitCode_greater_VC(HitIdxVal) <> "NA" And FHitCode_smaller_VC(HitIdxVal) <> "NA" Then
                                                    If CDbl(TrueCount) >= CDbl(FHitCode_greater_VC(HitIdxVal)) And CDbl(TrueCount) <= CDbl(FHitCode_smaller_VC(HitIdxVal)) Then
                                                        HiCode(HitIdxVal) = "Y"c
                                                    Else
                                                        HiCode(HitIdxVal) = ChrW(0)
                                                    End If
                                                End If
                                                If FHitCode_greater_VC(HitIdxVal) <> "NA" And FHitCode_smaller_VC(HitIdxVal) = "NA" Then
                                                    If CDbl(TrueCount) >= CDbl(FHitCode_greater_VC(HitIdxVal)) Then
                                                        HiCode(HitIdxVal) = "Y"c
                                                    Else
                                                        HiCode(HitIdxVal) = ChrW(0)
                                                    End If
                                                End If
                                                If FHitCode_greater_VC(HitIdxVal) = "NA" And FHitCode_smaller_VC(HitIdxVal) <> "NA" Then
                                                    If CDbl(TrueCount) <= CDbl(FHitCode_smaller_VC(HitIdxVal)) Then
                                                        HiCode(HitIdxVal) = "Y"c
                                                    Else
                                                        HiCode(HitIdxVal) = ChrW(0)
                                                    End If
                                                End If
                                            End If
                                            ' Only a "Y" takes a card; any other character,
                                            ' including a variation override to ChrW(0), stands.
                                            If HiCode(HitIdxVal) = "Y" Then
                                                Action = "H"c
                                                ' Overwritten on each hit, so the hit statistics
                                                ' record the last hit decision the hand made.
                                                HitIdx(PlayerNo) = HitIdxVal
                                            Else
                                                Action = "S"c
                                            End If
                                        End If
                                    End If
                                    ' Take the next card
                                    If Action <> "S" Then
                                        ' The shoe position advances before each drawn card, as in
                                        ' the deal.
                                        CardPos = CardPos + 1
                                        If CardPos >= CardDivide * 52 Then ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23) : CardPos = 2
                                        ' The drawn card goes into the column after the last card
                                        ' held.
                                        CardCnt = CardCnt + 1
                                        Dealershowcard(PlayerNo, CardCnt) = ShuffleCards(CardPos)
                                        TcCntA23(ShuffleCards(CardPos)) = TcCntA23(ShuffleCards(CardPos)) + 1
                                        Dealershowcard(PlayerNo, 10) = Dealershowcard(PlayerNo, 10) + Dealershowcard(PlayerNo, CardCnt)
                                        ' This total counts aces as one; the next pass rebuilds it
                                        ' from the columns anyway.
                                        PlayerTotal = Dealershowcard(PlayerNo, 10)
                                        If CountingFlag <> "N" Then
                                            CardValue = ShuffleCards(CardPos)
                                            RunningCount = CDec(calccardcounter(CardValue, RunningCount, cntmethodNameV))
                                        End If
                                        ' After a soft double, the ace becomes 11 if that
                                        ' keeps the hand at 21 or less. A,6 drawing a 3 has a
                                        ' low total of 10, which becomes 20.
                                        If Action = "D" And SoftFlag = "Y" Then
                                            If PlayerTotal < 12 Then
                                                Dealershowcard(PlayerNo, 10) = Dealershowcard(PlayerNo, 10) + 10
                                                PlayerTotal = Dealershowcard(PlayerNo, 10)
                                            End If
                                        End If
                                        ' A hard double that draws an ace counts it as 11 when
                                        ' possible. 9 drawing an ace has a low total of 10,
                                        ' which becomes 20.
                                        If Action = "D" And SoftFlag <> "Y" And Dealershowcard(PlayerNo, CardCnt) = 1 Then
                                            If PlayerTotal < 12 Then
                                                Dealershowcard(PlayerNo, 10) = Dealershowcard(PlayerNo, 10) + 10
                                                PlayerTotal = Dealershowcard(PlayerNo, 10)
                                            End If
                                        End If
                                        ' Split aces take exactly one card. The hand stands
                                        ' after its second card unless that card is another
                                        ' ace and ace splits remain (SplitCount < EditSplita).
                                        ' In that case Action is cleared and the next pass can
                                        ' resplit.
                                        If SplitAces = "Y" And CardCnt = 2 And (Dealershowcard(PlayerNo, CardCnt) > 1 Or SplitCount = EditSplita) Then
                                            Action = "S"c
                                        ElseIf Action = "D" Then
                                            ' A double takes exactly one card and then stands.
                                            Action = "S"c
                                        Else
                                            ' Any other draw clears Action, so the next pass
                                            ' decides again on the new total.
                                            Action = " "c
                                        End If
                                    End If
                                    ' Stand statistic
                                    If SoftFlag = "N" And PlayerTotal < 17 And Action = "S" And FSurrender(PlayerNo) <> "Y" And FBlackjack(PlayerNo) <> "Y" And DoubleIdxVal = 0 And SplitAces = "N" Then
                                        ' Column 10 is read again here because a soft hand
                                        ' that stood has already had 10 added at the soft-hit
                                        ' step. Stand statistics are therefore keyed by the
                                        ' soft total. A,7 standing against a 6 gives 18*10+6 =
                                        ' 186, while hard stands of 12 to 16 land in 121..170.
                                        ' The "Soft" label in the stay table relies on that
                                        ' split.
                                        PlayerTotal = Dealershowcard(PlayerNo, 10)
                                        StandIdxVal = PlayerTotal * 10 + DealerUpCard
                                        StandIdx(PlayerNo) = StandIdxVal
                                    End If
                                End While
                            End If
                        Next

                        ' Dealer play
                        DlrAction = " "c
                        ' The dealer's soft flag starts cleared; the row is scanned again on every
                        ' pass.
                        SoftFlag = "N"c
                        ' The dealer plays out whether or not the players have busted. Cards
                        ' are counted in the same way as the players' cards.
                        While DlrAction <> "S"
                            ' Unlike a player's hand, the dealer's column 10 is not rebuilt on
                            ' each pass. It accumulates the drawn cards and gains the +10 at most
                            ' once, because a promoted total is already 17 or more.
                            DealerTotal = Dealershowcard(100, 10)
                            CardCnt = 0
                            ' The scan only finds aces and counts the cards held, which gives the
                            ' next free column.
                            For Idx = 1 To 9
                                If Dealershowcard(100, Idx) > 0 Then
                                    CardCnt = CardCnt + 1
                                    If Dealershowcard(100, Idx) = 1 Then SoftFlag = "Y"c
                                Else
                                    Idx = 10
                                End If
                            Next
                            ' Ace promotion for the dealer. Because And binds tighter than Or,
                            ' an ace-as-one total of 8 to 11 (soft 18 to 21) becomes hard by
                            ' adding 10. A total of 7 (soft 17) is promoted only when the
                            ' dealer stands on soft 17 (DlrHitSoft17 "N"). Lower soft totals
                            ' keep drawing. Example: A,6 with DlrHitSoft17 "Y" stays at 7 and
                            ' draws.
                            If SoftFlag = "Y" And (DealerTotal > 7 Or DlrHitSoft17 = "N" And DealerTotal > 6) And DealerTotal < 12 Then
                                SoftFlag = "N"c
                                Dealershowcard(100, 10) = Dealershowcard(100, 10) + 10
                                DealerTotal = Dealershowcard(100, 10)
                            End If
                            ' An ace that can no longer count as 11 leaves the dealer's hand hard.
                            If SoftFlag = "Y" And DealerTotal > 11 Then SoftFlag = "N"c
                            ' The dealer stands on 17 or more after any ace promotion above.
                            If DealerTotal > 16 Then DlrAction = "S"c
                            If DlrAction <> "S" Then
                                ' Dealer draws use the same shoe check as the players' draws.
                                CardPos = CardPos + 1
                                If CardPos >= CardDivide * 52 Then ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23) : CardPos = 2
                                CardCnt = CardCnt + 1
                                Dealershowcard(100, CardCnt) = ShuffleCards(CardPos)
                                TcCntA23(ShuffleCards(CardPos)) = TcCntA23(ShuffleCards(CardPos)) + 1
                                Dealershowcard(100, 10) = Dealershowcard(100, 10) + Dealershowcard(100, CardCnt)
                                If CountingFlag <> "N" Then
                                    CardValue = ShuffleCards(CardPos)
                                    RunningCount = CDec(calccardcounter(CardValue, RunningCount, cntmethodNameV))
                                End If
                            End If
                        End While
                    End If
                    ' The dealer's final total, or 21 on a dealer blackjack, settles every hand.
                    DealerTotal = Dealershowcard(100, 10)

                    ' Dealer buster statistics by count range
                    If savingbusterstr = "True" Then
                        ' Dealer bust statistics by count range. Unlike betting, every range
                        ' containing the round's count is incremented, not only the first.
                        ' Column 0 counts rounds without a dealer bust, and columns 3 to 8
                        ' count busts with 3, 4, 5, 6, 7, or 8 or more cards.
                        For Idx = 1 To 24
                            ' The range test reuses RangeCount from this round's betting step.
                            If RangeCount >= startpoint1(Idx) And RangeCount < endpoint1(Idx) Then
                                ' With "A23---0n" a round is counted only when A23Value
                                ' reaches n; method "0" counts every round.
                                If A23_method = "A23---01" And A23Value >= 1 Or A23_method = "A23---02" And A23Value >= 2 Or A23_method = "A23---03" And A23Value >= 3 Or A23_method = "A23---04" And A23Value >= 4 Or A23_method = "A23---05" And A23Value >= 5 Or A23_method = "A23---06" And A23Value >= 6 Or A23_method = "A23---07" And A23Value >= 7 Or A23_method = "A23---08" And A23Value >= 8 Or A23_method = "0" Then
                                    ' A dealer blackjack counts as a round without a bust, since
                                    ' its total is 21.
                                    If Not (DealerTotal > 21) Then RangeBust(Idx, 0) = RangeBust(Idx, 0) + 1
                                    If DealerTotal > 21 Then
                                        ' An empty column 4 means the bust came with the third
                                        ' card, two dealt and one drawn; 10, 6, 9 is a three-card
                                        ' bust.
                                        If Dealershowcard(100, 4) = 0 Then
                                            RangeBust(Idx, 3) = RangeBust(Idx, 3) + 1
                                        ElseIf Dealershowcard(100, 5) = 0 And Dealershowcard(100, 4) > 0 Then
                                            RangeBust(Idx, 4) = RangeBust(Idx, 4) + 1
                                        ElseIf Dealershowcard(100, 6) = 0 And Dealershowcard(100, 5) > 0 Then
                                            RangeBust(Idx, 5) = RangeBust(Idx, 5) + 1
                                        ElseIf Dealershowcard(100, 7) = 0 And Dealershowcard(100, 6) > 0 Then
                                            RangeBust(Idx, 6) = RangeBust(Idx, 6) + 1
                                        ElseIf Dealershowcard(100, 8) = 0 And Dealershowcard(100, 7) > 0 Then
                                            RangeBust(Idx, 7) = RangeBust(Idx, 7) + 1
                                        Else
                                            RangeBust(Idx, 8) = RangeBust(Idx, 8) + 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' The cover used is cleared before settlement, so each round starts with its
                    ' full cover.
                    Used = 0
                    Used40 = 0
                    Used50 = 0
                    Used60 = 0
                    Used65 = 0
                    Used70 = 0
                    Used75 = 0
                    Used80 = 0
                    Used85 = 0
                    Used90 = 0
                    Used150 = 0
                    Used100 = 0
                    Used110 = 0
                    Used200 = 0
                    ' The once-per-round markers for the dealer's blackjack and bust are cleared
                    ' here.
                    DlrBJCounted = "N"c
                    DlrBustCounted = "N"c
                    DealerStartBal = CLng(Balance(100))

                    ' Results of each hand
                    For PlayerNo = 10 To PlayerCnt * 10 + 5
                        ' Settlement covers every slot that holds a hand. HandsPlayed includes
                        ' split hands, while OrigHands, OrigBets and TotalBets add once per
                        ' base hand using the round bet. Doubled, split or progressive stakes
                        ' are therefore not in these totals.
                        If Dealershowcard(PlayerNo, 1) > 0 Then
                            J = PlayerNo Mod 10
                            ' Because slots are visited in ascending order, every split slot after
                            ' a base slot uses that base slot.
                            If J = 0 Then BaseHand = PlayerNo
                            ' Every settled hand, split or not, counts as played for its player.
                            HandsPlayed(BaseHand) = HandsPlayed(BaseHand) + 1
                            ' Original hands and original bets count only the base slot.
                            If BaseHand = PlayerNo Then
                                OrigHands(BaseHand) = OrigHands(BaseHand) + 1
                                ' Original bets and total bets use the round bet, so doubles
                                ' and splits do not enlarge them.
                                OrigBets(BaseHand) = OrigBets(BaseHand) + BetVal
                                OrigBets(100) = OrigBets(100) + BetVal
                            End If
                            ' A single space marks the hand as not yet settled; the bust and total
                            ' comparisons test for it.
                            Resultstr(PlayerNo) = " "
                            ' Stake for this hand: the round bet, doubled if the hand doubled.
                            ' Under progressive betting it is then scaled by the streak
                            ' multiplier.
                            HandBetVal = BetVal
                            ' A doubled hand stakes twice the round bet.
                            If FDoubleCode(PlayerNo) = "Y" Then HandBetVal = HandBetVal * 2
                            ' J still holds the slot value read above.
                            If J = 0 Then
                                TotalBets(BaseHand) = TotalBets(BaseHand) + BetVal
                                TotalBets(100) = TotalBets(100) + BetVal
                            End If
                            ' Column 10 includes any soft promotion, so soft hands settle at their
                            ' higher total.
                            PlayerTotal = Dealershowcard(PlayerNo, 10)
                            ' Progressive betting scales the hand bet by the base slot's
                            ' current streak. Wins index the win list, and losses index the
                            ' loss list by streak size. A list entry of 0 leaves the bet
                            ' unchanged. Example: streak -2 with loss list "1,1,2,3" picks
                            ' entry 2 = 2, so a 10 bet becomes 20. Split slots (not multiples
                            ' of 10) keep the ProgIdx of the hand before them. A streak of 0
                            ' reads loss entry 0.
                            If Local_Strategy_type = "Progressive betting" Then
                                ' ProgIdx is reloaded only on base slots 10 to 100; other slots
                                ' reuse the last value.
                                If PlayerNo = 10 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 20 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 30 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 40 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 50 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 60 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 70 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 80 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 90 Then
                                    ProgIdx = Streak(PlayerNo)
                                ElseIf PlayerNo = 100 Then
                                    ProgIdx = Streak(PlayerNo)
                                End If
                                ' A positive streak reads the win list at the streak length. A
                                ' 2-win streak with a win list of "0,1,2,3" reads entry 2, so the
                                ' stake is doubled.
                                If ProgIdx > 0 Then
                                    If Convert.ToDouble(sev_strategy_arraydata_Win(CInt(ProgIdx))) = 0 Then
                                        HandBetVal = HandBetVal * 1
                                    Else
                                        HandBetVal = CDec(CDbl(HandBetVal) * Convert.ToDouble(sev_strategy_arraydata_Win(CInt(ProgIdx))))
                                    End If
                                Else
                                    ' The sign is tested on the text of ProgIdx, and the
                                    ' digits after "-" give the loss-list index. A streak of
                                    ' -3 therefore reads entry 3. Both lists need entries up
                                    ' to the longest streak reached.
                                    If ProgIdx.ToString().Substring(0, 1) = "-" Then
                                        If Convert.ToDouble(sev_strategy_arraydata_losse(CInt(ProgIdx.ToString().Substring(1, ProgIdx.ToString().Length - 1)))) = 0 Then
                                            HandBetVal = HandBetVal * 1
                                        Else
                                            HandBetVal = CDec(CDbl(HandBetVal) * Convert.ToDouble(sev_strategy_arraydata_losse(CInt(ProgIdx.ToString().Substring(1, ProgIdx.ToString().Length - 1)))))
                                        End If
                                    Else
                                        ' A streak of 0 reads loss entry 0, and an entry of 0
                                        ' there leaves the stake unchanged.
                                        If Convert.ToDouble(sev_strategy_arraydata_losse(CInt(ProgIdx))) = 0 Then
                                            HandBetVal = HandBetVal * 1
                                        Else
                                            HandBetVal = CDec(CDbl(HandBetVal) * Convert.ToDouble(sev_strategy_arraydata_losse(CInt(ProgIdx))))
                                        End If
                                    End If
                                End If
                            End If
                            ' With a limited trip bankroll (Header_Unlimited 0), a hand slot
                            ' whose loss exceeds the per-player amount bets 0. The hand still
                            ' settles with zero amounts.
                            If Header_Unlimited = 0 And Balance(PlayerNo) * -1 > Trip_Bankroll_Per_player Then HandBetVal = 0
                            ' The displayed stake is rounded to Long, while settlement keeps the
                            ' exact amount.
                            HandBet(PlayerNo) = CLng(HandBetVal)

                            ' Even money
                            EvenMoneyTake = "N"
                            ' Even money and insurance decide on RC and TrueCount as captured
                            ' at the start of the round, before this round's cards changed the
                            ' count. Integer up card 1 (ace) is compared with "1" through
                            ' Visual Basic conversion.
                            If Dealershowcard(100, 1) = "1" And FBlackjack(PlayerNo) = "Y" Then
                                ' Even money applies only when the dealer shows an ace and this
                                ' hand has blackjack.
                                Select Case even_money_rule
                                    Case "A"
                                        EvenMoneyTake = "Y"
                                    Case "N"
                                        EvenMoneyTake = "N"
                                    Case "R0"
                                        ' The "R" codes compare RC, the running count taken at
                                        ' round start.
                                        If CountingFlag <> "N" And RC >= 0 Then EvenMoneyTake = "Y"
                                    Case "R1"
                                        If CountingFlag <> "N" And RC >= 1 Then EvenMoneyTake = "Y"
                                    Case "R2"
                                        If CountingFlag <> "N" And RC >= 2 Then EvenMoneyTake = "Y"
                                    Case "R3"
                                        If CountingFlag <> "N" And RC >= 3 Then EvenMoneyTake = "Y"
                                    Case "R4"
                                        If CountingFlag <> "N" And RC >= 4 Then EvenMoneyTake = "Y"
                                    Case "R5"
                                        If CountingFlag <> "N" And RC >= 5 Then EvenMoneyTake = "Y"
                                    Case "T0"
                                        ' The "T" codes compare the round-start true count.
                                        If CountingFlag <> "N" And TrueCount >= 0 Then EvenMoneyTake = "Y"
                                    Case "T1"
                                        If CountingFlag <> "N" And TrueCount >= 1 Then EvenMoneyTake = "Y"
                                    Case "T2"
                                        If CountingFlag <> "N" And TrueCount >= 2 Then EvenMoneyTake = "Y"
                                    Case "T3"
                                        If CountingFlag <> "N" And TrueCount >= 3 Then EvenMoneyTake = "Y"
                                    Case "T4"
                                        If CountingFlag <> "N" And TrueCount >= 4 Then EvenMoneyTake = "Y"
                                    Case "T5"
                                        If CountingFlag <> "N" And TrueCount >= 5 Then EvenMoneyTake = "Y"
                                    Case "T6"
                                        If CountingFlag <> "N" And TrueCount >= 6 Then EvenMoneyTake = "Y"
                                    Case "T7"
                                        If CountingFlag <> "N" And TrueCount >= 7 Then EvenMoneyTake = "Y"
                                    Case "T8"
                                        If CountingFlag <> "N" And TrueCount >= 8 Then EvenMoneyTake = "Y"
                                    Case "T9"
                                        If CountingFlag <> "N" And TrueCount >= 9 Then EvenMoneyTake = "Y"
                                    Case "T10"
                                        If CountingFlag <> "N" And TrueCount >= 10 Then EvenMoneyTake = "Y"
                                    Case "T11"
                                        If CountingFlag <> "N" And TrueCount >= 11 Then EvenMoneyTake = "Y"
                                    Case "T12"
                                        If CountingFlag <> "N" And TrueCount >= 12 Then EvenMoneyTake = "Y"
                                    Case "T13"
                                        If CountingFlag <> "N" And TrueCount >= 13 Then EvenMoneyTake = "Y"
                                    Case "T14"
                                        If CountingFlag <> "N" And TrueCount >= 14 Then EvenMoneyTake = "Y"
                                    Case "T15"
                                        If CountingFlag <> "N" And TrueCount >= 15 Then EvenMoneyTake = "Y"
                                End Select
                            End If

                            ' Insurance
                            InsuranceTake = "N"
                            ' Same count thresholds as even money: "A" always, "N" never, "Rn"
                            ' running count >= n, "Tn" true count >= n. The count-based
                            ' options only take effect when counting is on. This applies to
                            ' hands without blackjack.
                            If Dealershowcard(100, 1) = "1" And FBlackjack(PlayerNo) <> "Y" Then
                                ' Every slot without blackjack decides separately, so split hands
                                ' also take insurance when the dealer shows an ace.
                                Select Case insurance_rule
                                    Case "A"
                                        InsuranceTake = "Y"
                                    Case "N"
                                        InsuranceTake = "N"
                                    Case "R0"
                                        If CountingFlag <> "N" And RC >= 0 Then InsuranceTake = "Y"
                                    Case "R1"
                                        If CountingFlag <> "N" And RC >= 1 Then InsuranceTake = "Y"
                                    Case "R2"
                                        If CountingFlag <> "N" And RC >= 2 Then InsuranceTake = "Y"
                                    Case "R3"
                                        If CountingFlag <> "N" And RC >= 3 Then InsuranceTake = "Y"
                                    Case "R4"
                                        If CountingFlag <> "N" And RC >= 4 Then InsuranceTake = "Y"
                                    Case "R5"
                                        If CountingFlag <> "N" And RC >= 5 Then InsuranceTake = "Y"
                                    Case "T0"
                                        If CountingFlag <> "N" And TrueCount >= 0 Then InsuranceTake = "Y"
                                    Case "T1"
                                        If CountingFlag <> "N" And TrueCount >= 1 Then InsuranceTake = "Y"
                                    Case "T2"
                                        If CountingFlag <> "N" And TrueCount >= 2 Then InsuranceTake = "Y"
                                    Case "T3"
                                        If CountingFlag <> "N" And TrueCount >= 3 Then InsuranceTake = "Y"
                                    Case "T4"
                                        If CountingFlag <> "N" And TrueCount >= 4 Then InsuranceTake = "Y"
                                    Case "T5"
                                        If CountingFlag <> "N" And TrueCount >= 5 Then InsuranceTake = "Y"
                                    Case "T6"
                                        If CountingFlag <> "N" And TrueCount >= 6 Then InsuranceTake = "Y"
                                    Case "T7"
                                        If CountingFlag <> "N" And TrueCount >= 7 Then InsuranceTake = "Y"
                                    Case "T8"
                                        If CountingFlag <> "N" And TrueCount >= 8 Then InsuranceTake = "Y"
                                    Case "T9"
                                        If CountingFlag <> "N" And TrueCount >= 9 Then InsuranceTake = "Y"
                                    Case "T10"
                                        If CountingFlag <> "N" And TrueCount >= 10 Then InsuranceTake = "Y"
                                    Case "T11"
                                        If CountingFlag <> "N" And TrueCount >= 11 Then InsuranceTake = "Y"
                                    Case "T12"
                                        If CountingFlag <> "N" And TrueCount >= 12 Then InsuranceTake = "Y"
                                    Case "T13"
                                        If CountingFlag <> "N" And TrueCount >= 13 Then InsuranceTake = "Y"
                                    Case "T14"
                                        If CountingFlag <> "N" And TrueCount >= 14 Then InsuranceTake = "Y"
                                    Case "T15"
                                        If CountingFlag <> "N" And TrueCount >= 15 Then InsuranceTake = "Y"
                                End Select
                            End If

                            ' Result precedence: surrender, then even money, then player
                            ' blackjack, then dealer blackjack, then both blackjacks. Even
                            ' money is paid 1:1 through the win branch whether or not the
                            ' dealer has blackjack. Only hands still " " go on to the bust and
                            ' total comparisons.
                            If FSurrender(PlayerNo) = "Y" Then
                                ' A surrendered hand settles at half its stake, whatever the
                                ' dealer holds.
                                Resultstr(PlayerNo) = "Lose half"
                            ElseIf EvenMoneyTake = "Y" Then
                                ' Even money settles as a win of the full stake, checked before
                                ' the blackjack cases.
                                Resultstr(PlayerNo) = "Win Blackjack Even Money"
                            ElseIf FBlackjack(PlayerNo) = "Y" And FBlackjack(100) <> "Y" Then
                                ' A player blackjack against a dealer without one pays the
                                ' blackjack multiple.
                                Resultstr(PlayerNo) = "Win Blackjack"
                            ElseIf FBlackjack(PlayerNo) <> "Y" And FBlackjack(100) = "Y" Then
                                ' Every hand without blackjack loses to a dealer blackjack, split
                                ' slots included, although a dealer blackjack ends the round
                                ' before any split.
                                Resultstr(PlayerNo) = "Lose"
                            ElseIf FBlackjack(PlayerNo) = "Y" And FBlackjack(100) = "Y" Then
                                ' A blackjack push is "Push " with a trailing space. It passes
                                ' the bank-cover step, which tests "Push", but neither the
                                ' loss nor the win branch matches it, so no balance moves.
                                Resultstr(PlayerNo) = "Push "
                                PushFlag = "Y"c
                                BJPush = BJPush + 1
                            End If
                            ' The dealer's blackjack is counted once per round, and only when
                            ' at least one hand did not also have blackjack.
                            If FBlackjack(PlayerNo) <> "Y" And FBlackjack(100) = "Y" Then
                                If DlrBJCounted = "N" Then
                                    BlackjackCnt(100) = BlackjackCnt(100) + 1
                                    DlrBJCounted = "Y"c
                                End If
                            End If
                            ' Counts surrenders where the dealer then busted; the surrender
                            ' table weighs this against the half stakes given up.
                            If SurrenderIdx(PlayerNo) > 0 And DealerTotal > 21 Then
                                CntSurrDlrBust(CInt(SurrenderIdx(PlayerNo))) = CntSurrDlrBust(CInt(SurrenderIdx(PlayerNo))) + 1
                            End If
                            If Resultstr(PlayerNo) = " " Then
                                ' Player busts are settled before the dealer's total is looked at.
                                If PlayerTotal > 21 Then
                                    ' Each busted hand counts once, at its player's base slot.
                                    BustCnt(BaseHand) = BustCnt(BaseHand) + 1
                                    ' No-bust rule "Y" (game style N). A busted hand pushes
                                    ' when it has no fourth card, its total is above 22, the
                                    ' dealer busts, and the player's total is lower. Two cards
                                    ' cannot exceed 21, so this means exactly three cards.
                                    ' Example: 24 against a dealer 26 pushes. BustCnt still
                                    ' counts the bust.
                                    If NoBustRule = "Y" And Dealershowcard(PlayerNo, 4) = 0 And PlayerTotal > 22 And DealerTotal > 21 And PlayerTotal < DealerTotal Then
                                        Resultstr(PlayerNo) = "Push"
                                        NoBustPush(BaseHand) = NoBustPush(BaseHand) + 1
                                        Notes(PlayerNo) = Notes(PlayerNo) & "No Bust Push"
                                        PushFlag = "Y"c
                                        NoBustPushCnt = NoBustPushCnt + 1
                                    Else
                                        ' No-bust rule "C" ignores the card count and the 22
                                        ' limit: any busted total below a busted dealer total
                                        ' pushes.
                                        If NoBustRule = "C" And PlayerTotal > 21 And DealerTotal > 21 And PlayerTotal < DealerTotal Then
                                            Resultstr(PlayerNo) = "Push"
                                            NoBustPush(BaseHand) = NoBustPush(BaseHand) + 1
                                            Notes(PlayerNo) = Notes(PlayerNo) & "No Bust Push"
                                            PushFlag = "Y"c
                                            NoBustPushCnt = NoBustPushCnt + 1
                                        Else
                                            ' Any bust not saved by a no-bust rule is a loss.
                                            Resultstr(PlayerNo) = "Lose"
                                        End If
                                    End If
                                End If
                            End If
                            If Resultstr(PlayerNo) = " " Then
                                ' The dealer's bust is counted once per round, and only when
                                ' some hand reaches this comparison unbusted and without a
                                ' blackjack. Busted players are settled before this point, so
                                ' they lose even when the dealer also busts.
                                If DealerTotal > 21 Then
                                    If DlrBustCounted = "N" Then
                                        BustCnt(100) = BustCnt(100) + 1
                                        DlrBustCounted = "Y"c
                                    End If
                                    Resultstr(PlayerNo) = "Win"
                                ElseIf PlayerTotal > DealerTotal Then
                                    ' The totals compared are column 10 values, with soft hands at
                                    ' their promoted total.
                                    Resultstr(PlayerNo) = "Win"
                                ElseIf PlayerTotal < DealerTotal Then
                                    Resultstr(PlayerNo) = "Lose"
                                ElseIf PlayerTotal = DealerTotal Then
                                    Resultstr(PlayerNo) = "Push"
                                    PushFlag = "Y"c
                                    ' Pushes are tallied by the shared total for the no-bust and
                                    ' push figures.
                                    Select Case PlayerTotal
                                        Case 17
                                            Push17 = Push17 + 1
                                        Case 18
                                            Push18 = Push18 + 1
                                        Case 19
                                            Push19 = Push19 + 1
                                        Case 20
                                            Push20 = Push20 + 1
                                        Case 21
                                            Push21 = Push21 + 1
                                    End Select
                                End If
                            End If

                            ' Hands played statistics
                            If IncludeFlag = "Y" And TempDisp = "Y" Then
                                ' Decision statistics are gathered only when the round's count
                                ' range is marked to include them and TempDisp is "Y". Each
                                ' hand adds to the counters of the split, double, surrender,
                                ' hit and stand indexes it recorded.
                                If SplitIdx(PlayerNo) > 0 Then
                                    CntSplitHandPlayed(CInt(SplitIdx(PlayerNo))) = CntSplitHandPlayed(CInt(SplitIdx(PlayerNo))) + 1
                                    ' The split total bet adds the hand's actual stake, doubled or
                                    ' progressive-scaled. The original bet adds the round bet
                                    ' once, at the base slot.
                                    CntSplitTotalBet(CInt(SplitIdx(PlayerNo))) = CLng(CntSplitTotalBet(CInt(SplitIdx(PlayerNo))) + HandBetVal)
                                    If PlayerNo = BaseHand Then CntSplitOrigBet(CInt(SplitIdx(PlayerNo))) = CntSplitOrigBet(CInt(SplitIdx(PlayerNo))) + BetVal
                                End If
                                If DoubleIdx(PlayerNo) > 0 Then
                                    ' Double counters use the same split between actual stake and
                                    ' original bet.
                                    CntDoubleHandPlayed(CInt(DoubleIdx(PlayerNo))) = CntDoubleHandPlayed(CInt(DoubleIdx(PlayerNo))) + 1
                                    CntDoubleTotalBet(CInt(DoubleIdx(PlayerNo))) = CLng(CntDoubleTotalBet(CInt(DoubleIdx(PlayerNo))) + HandBetVal)
                                    If PlayerNo = BaseHand Then CntDoubleOrigBet(CInt(DoubleIdx(PlayerNo))) = CntDoubleOrigBet(CInt(DoubleIdx(PlayerNo))) + BetVal
                                End If
                                If DoubleSIdx(PlayerNo) > 0 Then
                                    CntDoubleSHandPlayed(CInt(DoubleSIdx(PlayerNo))) = CntDoubleSHandPlayed(CInt(DoubleSIdx(PlayerNo))) + 1
                                    CntDoubleSTotalBet(CInt(DoubleSIdx(PlayerNo))) = CLng(CntDoubleSTotalBet(CInt(DoubleSIdx(PlayerNo))) + HandBetVal)
                                    If PlayerNo = BaseHand Then CntDoubleSOrigBet(CInt(DoubleSIdx(PlayerNo))) = CntDoubleSOrigBet(CInt(DoubleSIdx(PlayerNo))) + BetVal
                                End If
                                If SurrenderIdx(PlayerNo) > 0 Then
                                    ' Only the surrendered hands are counted here; dealer busts
                                    ' were counted above.
                                    CntSurrHandPlayed(CInt(SurrenderIdx(PlayerNo))) = CntSurrHandPlayed(CInt(SurrenderIdx(PlayerNo))) + 1
                                End If
                                If HitIdx(PlayerNo) > 0 Then
                                    ' The hit counter records the last hit index of the hand.
                                    CntHitHandPlayed(CInt(HitIdx(PlayerNo))) = CntHitHandPlayed(CInt(HitIdx(PlayerNo))) + 1
                                End If
                                If StandIdx(PlayerNo) > 0 Then
                                    CntStandHandPlayed(CInt(StandIdx(PlayerNo))) = CntStandHandPlayed(CInt(StandIdx(PlayerNo))) + 1
                                End If
                            End If
                            ' Base-hand bets go to the round's range for the range EV. When no
                            ' range matched, RangeNo is 0 and the amount lands in slot 0,
                            ' which is never reported.
                            If CountingFlag <> "N" Then
                                J = PlayerNo Mod 10
                                If J = 0 Then RangeBets(RangeNo) = RangeBets(RangeNo) + BetVal
                            End If

                            ' Dealer bank roll cover
                            If Resultstr(PlayerNo) <> "Push" Then
                                ' Dealer bankroll cover for one round. Avail is what remains
                                ' of this round's cover after earlier hands, and the dealer's
                                ' side of a hand is capped at it. Used grows on both wins and
                                ' losses, so the cap limits money moved, not the net result.
                                ' Example: cover 22 with three 10 hands: a loss pays 10 (Used
                                ' 10), a win pays 10 (Used 20), and the third hand can move
                                ' only 2.
                                Avail = CDec(BankCover - Used)
                                ' Pay is the smaller of the cover still open and the hand's stake.
                                If Avail > HandBetVal Then Pay = HandBetVal Else Pay = Avail
                                ' On surrender, the cover is applied to half the stake.
                                If Resultstr(PlayerNo) = "Lose half" Then
                                    ' A surrender pays at most half the stake, or whatever cover
                                    ' remains.
                                    If Not (Avail < HandBetVal / 2) Then Pay = HandBetVal / 2 Else Pay = Avail
                                End If
                                ' "BJ1" additionally keeps 13 alternative dealer balances,
                                ' each with its own cover (0.4 to 2 times the table stake).
                                ' They are computed exactly like the main one.
                                If UCase(CodeFromBank) = "BJ1" Then
                                    ' Each alternative cover follows the same steps with its own
                                    ' remaining amount.
                                    Avail40 = CDec(BC40 - Used40)
                                    If Avail40 > HandBetVal Then Pay40 = HandBetVal Else Pay40 = Avail40
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail40 < HandBetVal / 2) Then Pay40 = HandBetVal / 2 Else Pay40 = Avail40
                                    End If
                                    Avail50 = CDec(BC50 - Used50)
                                    If Avail50 > HandBetVal Then Pay50 = HandBetVal Else Pay50 = Avail50
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail50 < HandBetVal / 2) Then Pay50 = HandBetVal / 2 Else Pay50 = Avail50
                                    End If
                                    Avail60 = CDec(BC60 - Used60)
                                    If Avail60 > HandBetVal Then Pay60 = HandBetVal Else Pay60 = Avail60
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail60 < HandBetVal / 2) Then Pay60 = HandBetVal / 2 Else Pay60 = Avail60
                                    End If
                                    Avail65 = CDec(BC65 - Used65)
                                    If Avail65 > HandBetVal Then Pay65 = HandBetVal Else Pay65 = Avail65
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail65 < HandBetVal / 2) Then Pay65 = HandBetVal / 2 Else Pay65 = Avail65
                                    End If
                                    Avail70 = CDec(BC70 - Used70)
                                    If Avail70 > HandBetVal Then Pay70 = HandBetVal Else Pay70 = Avail70
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail70 < HandBetVal / 2) Then Pay70 = HandBetVal / 2 Else Pay70 = Avail70
                                    End If
                                    Avail75 = CDec(BC75 - Used75)
                                    If Avail75 > HandBetVal Then Pay75 = HandBetVal Else Pay75 = Avail75
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail75 < HandBetVal / 2) Then Pay75 = HandBetVal / 2 Else Pay75 = Avail75
                                    End If
                                    Avail80 = CDec(BC80 - Used80)
                                    If Avail80 > HandBetVal Then Pay80 = HandBetVal Else Pay80 = Avail80
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail80 < HandBetVal / 2) Then Pay80 = HandBetVal / 2 Else Pay80 = Avail80
                                    End If
                                    Avail85 = CDec(BC85 - Used85)
                                    If Avail85 > HandBetVal Then Pay85 = HandBetVal Else Pay85 = Avail85
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail85 < HandBetVal / 2) Then Pay85 = HandBetVal / 2 Else Pay85 = Avail85
                                    End If
                                    Avail90 = CDec(BC90 - Used90)
                                    If Avail90 > HandBetVal Then Pay90 = HandBetVal Else Pay90 = Avail90
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail90 < HandBetVal / 2) Then Pay90 = HandBetVal / 2 Else Pay90 = Avail90
                                    End If
                                    Avail150 = CDec(BC150 - Used150)
                                    If Avail150 > HandBetVal Then Pay150 = HandBetVal Else Pay150 = Avail150
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail150 < HandBetVal / 2) Then Pay150 = HandBetVal / 2 Else Pay150 = Avail150
                                    End If
                                    Avail100 = CDec(BC100 - Used100)
                                    If Avail100 > HandBetVal Then Pay100 = HandBetVal Else Pay100 = Avail100
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail100 < HandBetVal / 2) Then Pay100 = HandBetVal / 2 Else Pay100 = Avail100
                                    End If
                                    Avail110 = CDec(BC110 - Used110)
                                    If Avail110 > HandBetVal Then Pay110 = HandBetVal Else Pay110 = Avail110
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail110 < HandBetVal / 2) Then Pay110 = HandBetVal / 2 Else Pay110 = Avail110
                                    End If
                                    Avail200 = CDec(BC200 - Used200)
                                    If Avail200 > HandBetVal Then Pay200 = HandBetVal Else Pay200 = Avail200
                                    If Resultstr(PlayerNo) = "Lose half" Then
                                        If Not (Avail200 < HandBetVal / 2) Then Pay200 = HandBetVal / 2 Else Pay200 = Avail200
                                    End If
                                End If
                            End If

                            ' Player loses
                            If Resultstr(PlayerNo) = "Lose" Or Resultstr(PlayerNo) = "Lose half" Then
                                If Resultstr(PlayerNo) = "Lose half" Then
                                    ' A surrender loses half the stake: 5 on a bet of 10.
                                    LoseAmt = HandBetVal / 2
                                Else
                                    LoseAmt = HandBetVal
                                End If
                                ' The base slot's balance collects its own and its split
                                ' hands' results. A split slot also keeps its own balance,
                                ' which is shown on its row.
                                Balance(BaseHand) = Balance(BaseHand) - LoseAmt
                                If PlayerNo > BaseHand Then Balance(PlayerNo) = Balance(PlayerNo) - LoseAmt
                                ' The player's balance moves by the full LoseAmt, but the
                                ' dealer's moves by Pay, which the cover may have cut. Player
                                ' and dealer balances therefore need not mirror each other
                                ' once the cover is exhausted.
                                Balance(100) = Balance(100) + Pay
                                If UCase(CodeFromBank) = "BJ1" Then
                                    DlrBal40 = DlrBal40 + Pay40
                                    DlrBal50 = DlrBal50 + Pay50
                                    DlrBal60 = DlrBal60 + Pay60
                                    DlrBal65 = DlrBal65 + Pay65
                                    DlrBal70 = DlrBal70 + Pay70
                                    DlrBal75 = DlrBal75 + Pay75
                                    DlrBal80 = DlrBal80 + Pay80
                                    DlrBal85 = DlrBal85 + Pay85
                                    DlrBal90 = DlrBal90 + Pay90
                                    DlrBal150 = DlrBal150 + Pay150
                                    DlrBal100 = DlrBal100 + Pay100
                                    DlrBal110 = DlrBal110 + Pay110
                                    DlrBal200 = DlrBal200 + Pay200
                                End If
                                ' Used grows by the capped amount, as it does for wins.
                                Used = CLng(Used + Pay)
                                If UCase(CodeFromBank) = "BJ1" Then
                                    Used40 = CLng(Used40 + Pay40)
                                    Used50 = CLng(Used50 + Pay50)
                                    Used60 = CLng(Used60 + Pay60)
                                    Used65 = CLng(Used65 + Pay65)
                                    Used70 = CLng(Used70 + Pay70)
                                    Used75 = CLng(Used75 + Pay75)
                                    Used80 = CLng(Used80 + Pay80)
                                    Used85 = CLng(Used85 + Pay85)
                                    Used90 = CLng(Used90 + Pay90)
                                    Used150 = CLng(Used150 + Pay150)
                                    Used100 = CLng(Used100 + Pay100)
                                    Used110 = CLng(Used110 + Pay110)
                                    Used200 = CLng(Used200 + Pay200)
                                End If
                                If IncludeFlag = "Y" And TempDisp = "Y" Then
                                    ' Losing hands add a loss and subtract the lost amount from
                                    ' each recorded decision.
                                    If SplitIdx(PlayerNo) > 0 Then
                                        CntSplitLose(CInt(SplitIdx(PlayerNo))) = CntSplitLose(CInt(SplitIdx(PlayerNo))) + 1
                                        CntSplitWinLoseV(CInt(SplitIdx(PlayerNo))) = CLng(CntSplitWinLoseV(CInt(SplitIdx(PlayerNo))) - LoseAmt)
                                    End If
                                    If DoubleIdx(PlayerNo) > 0 Then
                                        CntDoubleLose(CInt(DoubleIdx(PlayerNo))) = CntDoubleLose(CInt(DoubleIdx(PlayerNo))) + 1
                                        CntDoubleWinLoseV(CInt(DoubleIdx(PlayerNo))) = CLng(CntDoubleWinLoseV(CInt(DoubleIdx(PlayerNo))) - LoseAmt)
                                    End If
                                    If DoubleSIdx(PlayerNo) > 0 Then
                                        CntDoubleSLose(CInt(DoubleSIdx(PlayerNo))) = CntDoubleSLose(CInt(DoubleSIdx(PlayerNo))) + 1
                                        CntDoubleSWinLoseV(CInt(DoubleSIdx(PlayerNo))) = CLng(CntDoubleSWinLoseV(CInt(DoubleSIdx(PlayerNo))) - LoseAmt)
                                    End If
                                    If HitIdx(PlayerNo) > 0 Then
                                        CntHitLose(CInt(HitIdx(PlayerNo))) = CntHitLose(CInt(HitIdx(PlayerNo))) + 1
                                    End If
                                    If StandIdx(PlayerNo) > 0 Then
                                        CntStandLose(CInt(StandIdx(PlayerNo))) = CntStandLose(CInt(StandIdx(PlayerNo))) + 1
                                    End If
                                End If
                                ' Streak rule. Positive counts consecutive wins and negative
                                ' counts consecutive losses. A loss extends a losing streak.
                                ' Otherwise it starts one at -1, except under progressive
                                ' betting, where a loss after a win streak first resets the
                                ' streak to 0. Example progressive: 3, loss gives 0, next loss
                                ' gives -1. The streak is the base hand's, so a split hand
                                ' extends or breaks it like the base hand itself.
                                If Streak(BaseHand) < 0 Then
                                    Streak(BaseHand) = Streak(BaseHand) - 1
                                Else
                                    If Local_Strategy_type = "Progressive betting" And Streak(BaseHand) <> 0 Then
                                        Streak(BaseHand) = 0
                                    Else
                                        Streak(BaseHand) = -1
                                    End If
                                End If
                                ' The range result loses the full amount, which is not capped by
                                ' the cover.
                                If CountingFlag <> "N" Then RangeWinLose(RangeNo) = RangeWinLose(RangeNo) - LoseAmt
                            End If

                            ' Player wins
                            If Resultstr(PlayerNo) = "Win" Or Resultstr(PlayerNo) = "Win Blackjack Even Money" Then
                                ' A win credits the full stake to the player's base slot.
                                Balance(BaseHand) = Balance(BaseHand) + HandBetVal
                                If PlayerNo > BaseHand Then Balance(PlayerNo) = Balance(PlayerNo) + HandBetVal
                                ' The dealer pays only Pay, which may be less than the player
                                ' receives.
                                Balance(100) = Balance(100) - Pay
                                If UCase(CodeFromBank) = "BJ1" Then
                                    DlrBal40 = DlrBal40 - Pay40
                                    DlrBal50 = DlrBal50 - Pay50
                                    DlrBal60 = DlrBal60 - Pay60
                                    DlrBal65 = DlrBal65 - Pay65
                                    DlrBal70 = DlrBal70 - Pay70
                                    DlrBal75 = DlrBal75 - Pay75
                                    DlrBal80 = DlrBal80 - Pay80
                                    DlrBal85 = DlrBal85 - Pay85
                                    DlrBal90 = DlrBal90 - Pay90
                                    DlrBal150 = DlrBal150 - Pay150
                                    DlrBal100 = DlrBal100 - Pay100
                                    DlrBal110 = DlrBal110 - Pay110
                                    DlrBal200 = DlrBal200 - Pay200
                                End If
                                ' Used grows on wins as well as losses.
                                Used = CLng(Used + Pay)
                                If UCase(CodeFromBank) = "BJ1" Then
                                    Used40 = CLng(Used40 + Pay40)
                                    Used50 = CLng(Used50 + Pay50)
                                    Used60 = CLng(Used60 + Pay60)
                                    Used65 = CLng(Used65 + Pay65)
                                    Used70 = CLng(Used70 + Pay70)
                                    Used75 = CLng(Used75 + Pay75)
                                    Used80 = CLng(Used80 + Pay80)
                                    Used85 = CLng(Used85 + Pay85)
                                    Used90 = CLng(Used90 + Pay90)
                                    Used150 = CLng(Used150 + Pay150)
                                    Used100 = CLng(Used100 + Pay100)
                                    Used110 = CLng(Used110 + Pay110)
                                    Used200 = CLng(Used200 + Pay200)
                                End If
                                If IncludeFlag = "Y" And TempDisp = "Y" Then
                                    ' Winning hands add a win and the won amount to each recorded
                                    ' decision.
                                    If SplitIdx(PlayerNo) > 0 Then
                                        CntSplitWin(CInt(SplitIdx(PlayerNo))) = CntSplitWin(CInt(SplitIdx(PlayerNo))) + 1
                                        CntSplitWinLoseV(CInt(SplitIdx(PlayerNo))) = CLng(CntSplitWinLoseV(CInt(SplitIdx(PlayerNo))) + HandBetVal)
                                    End If
                                    If DoubleIdx(PlayerNo) > 0 Then
                                        CntDoubleWin(CInt(DoubleIdx(PlayerNo))) = CntDoubleWin(CInt(DoubleIdx(PlayerNo))) + 1
                                        CntDoubleWinLoseV(CInt(DoubleIdx(PlayerNo))) = CLng(CntDoubleWinLoseV(CInt(DoubleIdx(PlayerNo))) + HandBetVal)
                                    End If
                                    If DoubleSIdx(PlayerNo) > 0 Then
                                        CntDoubleSWin(CInt(DoubleSIdx(PlayerNo))) = CntDoubleSWin(CInt(DoubleSIdx(PlayerNo))) + 1
                                        CntDoubleSWinLoseV(CInt(DoubleSIdx(PlayerNo))) = CLng(CntDoubleSWinLoseV(CInt(DoubleSIdx(PlayerNo))) + HandBetVal)
                                    End If
                                    If HitIdx(PlayerNo) > 0 Then
                                        CntHitWin(CInt(HitIdx(PlayerNo))) = CntHitWin(CInt(HitIdx(PlayerNo))) + 1
                                    End If
                                    If StandIdx(PlayerNo) > 0 Then
                                        CntStandWin(CInt(StandIdx(PlayerNo))) = CntStandWin(CInt(StandIdx(PlayerNo))) + 1
                                    End If
                                End If
                                ' Mirror of the losing rule. Under progressive betting, a win
                                ' after a losing streak first resets to 0; otherwise the win
                                ' starts or extends the streak at +1.
                                If Streak(BaseHand) > 0 Then
                                    Streak(BaseHand) = Streak(BaseHand) + 1
                                Else
                                    If Local_Strategy_type = "Progressive betting" And Streak(BaseHand) <> 0 Then
                                        Streak(BaseHand) = 0
                                    Else
                                        Streak(BaseHand) = 1
                                    End If
                                End If
                                ' The range result gains the full stake.
                                If CountingFlag <> "N" Then RangeWinLose(RangeNo) = RangeWinLose(RangeNo) + HandBetVal
                            End If

                            ' Player wins with blackjack
                            If Resultstr(PlayerNo) = "Win Blackjack" Then
                                ' Blackjacks are counted for the player's blackjack percentage.
                                BlackjackCnt(BaseHand) = BlackjackCnt(BaseHand) + 1
                                ' Blackjack pays HandBetVal * BJpayouts to the player. A bet
                                ' of 10 at 1.5 pays 15; style C sets the payout to 1. BJWin
                                ' rounds half to even, so 25 at 1.5 (37.5) becomes 38. The
                                ' dealer side is capped by the Avail left from the cover step
                                ' for this hand.
                                Balance(BaseHand) = Balance(BaseHand) + HandBetVal * BJpayouts
                                BJWin = CLng(HandBetVal * BJpayouts)
                                ' The dealer pays the whole blackjack win only when the cover
                                ' still open exceeds it; otherwise only what is left.
                                If Avail > BJWin Then
                                    Balance(100) = Balance(100) - HandBetVal * BJpayouts
                                    Used = CLng(Used + HandBetVal * BJpayouts)
                                Else
                                    Balance(100) = Balance(100) - Avail
                                    Used = CLng(Used + Avail)
                                End If
                                If UCase(CodeFromBank) = "BJ1" Then
                                    ' Each alternative balance caps the blackjack payment by its
                                    ' own remaining cover.
                                    If Avail40 > BJWin Then
                                        DlrBal40 = DlrBal40 - HandBetVal * BJpayouts
                                        Used40 = CLng(Used40 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal40 = DlrBal40 - Avail40
                                        Used40 = CLng(Used40 + Avail40)
                                    End If
                                    If Avail50 > BJWin Then
                                        DlrBal50 = DlrBal50 - HandBetVal * BJpayouts
                                        Used50 = CLng(Used50 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal50 = DlrBal50 - Avail50
                                        Used50 = CLng(Used50 + Avail50)
                                    End If
                                    If Avail60 > BJWin Then
                                        DlrBal60 = DlrBal60 - HandBetVal * BJpayouts
                                        Used60 = CLng(Used60 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal60 = DlrBal60 - Avail60
                                        Used60 = CLng(Used60 + Avail60)
                                    End If
                                    If Avail65 > BJWin Then
                                        DlrBal65 = DlrBal65 - HandBetVal * BJpayouts
                                        Used65 = CLng(Used65 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal65 = DlrBal65 - Avail65
                                        Used65 = CLng(Used65 + Avail65)
                                    End If
                                    If Avail70 > BJWin Then
                                        DlrBal70 = DlrBal70 - HandBetVal * BJpayouts
                                        Used70 = CLng(Used70 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal70 = DlrBal70 - Avail70
                                        Used70 = CLng(Used70 + Avail70)
                                    End If
                                    If Avail75 > BJWin Then
                                        DlrBal75 = DlrBal75 - HandBetVal * BJpayouts
                                        Used75 = CLng(Used75 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal75 = DlrBal75 - Avail75
                                        Used75 = CLng(Used75 + Avail75)
                                    End If
                                    If Avail80 > BJWin Then
                                        DlrBal80 = DlrBal80 - HandBetVal * BJpayouts
                                        Used80 = CLng(Used80 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal80 = DlrBal80 - Avail80
                                        Used80 = CLng(Used80 + Avail80)
                                    End If
                                    If Avail85 > BJWin Then
                                        DlrBal85 = DlrBal85 - HandBetVal * BJpayouts
                                        Used85 = CLng(Used85 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal85 = DlrBal85 - Avail85
                                        Used85 = CLng(Used85 + Avail85)
                                    End If
                                    If Avail90 > BJWin Then
                                        DlrBal90 = DlrBal90 - HandBetVal * BJpayouts
                                        Used90 = CLng(Used90 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal90 = DlrBal90 - Avail90
                                        Used90 = CLng(Used90 + Avail90)
                                    End If
                                    If Avail150 > BJWin Then
                                        DlrBal150 = DlrBal150 - HandBetVal * BJpayouts
                                        Used150 = CLng(Used150 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal150 = DlrBal150 - Avail150
                                        Used150 = CLng(Used150 + Avail150)
                                    End If
                                    If Avail100 > BJWin Then
                                        DlrBal100 = DlrBal100 - HandBetVal * BJpayouts
                                        Used100 = CLng(Used100 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal100 = DlrBal100 - Avail100
                                        Used100 = CLng(Used100 + Avail100)
                                    End If
                                    If Avail110 > BJWin Then
                                        DlrBal110 = DlrBal110 - HandBetVal * BJpayouts
                                        Used110 = CLng(Used110 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal110 = DlrBal110 - Avail110
                                        Used110 = CLng(Used110 + Avail110)
                                    End If
                                    If Avail200 > BJWin Then
                                        DlrBal200 = DlrBal200 - HandBetVal * BJpayouts
                                        Used200 = CLng(Used200 + HandBetVal * BJpayouts)
                                    Else
                                        DlrBal200 = DlrBal200 - Avail200
                                        Used200 = CLng(Used200 + Avail200)
                                    End If
                                End If
                                ' Blackjack is flagged only on base slots, so PlayerNo equals
                                ' BaseHand here and this reads the base slot's streak.
                                If Streak(PlayerNo) > 0 Then
                                    Streak(BaseHand) = Streak(BaseHand) + 1
                                Else
                                    If Local_Strategy_type = "Progressive betting" And Streak(BaseHand) <> 0 Then
                                        Streak(BaseHand) = 0
                                    Else
                                        Streak(BaseHand) = 1
                                    End If
                                End If
                                ' The range result gains the rounded blackjack win.
                                If CountingFlag <> "N" Then RangeWinLose(RangeNo) = RangeWinLose(RangeNo) + BJWin
                            End If

                            ' Insurance result
                            If InsuranceTake = "Y" Then
                                ' Insurance costs half the hand bet and pays 2:1. If the hole
                                ' card is a ten-value card the player gains HandBetVal,
                                ' otherwise the player loses HandBetVal / 2. For a bet of 10
                                ' that is +10 or -5. These amounts bypass the bankroll cover
                                ' and Used.
                                If Dealershowcard(100, 2) = 10 Then
                                    Balance(100) = Balance(100) - HandBetVal
                                    If UCase(CodeFromBank) = "BJ1" Then
                                        DlrBal40 = DlrBal40 - HandBetVal
                                        DlrBal50 = DlrBal50 - HandBetVal
                                        DlrBal60 = DlrBal60 - HandBetVal
                                        DlrBal65 = DlrBal65 - HandBetVal
                                        DlrBal70 = DlrBal70 - HandBetVal
                                        DlrBal75 = DlrBal75 - HandBetVal
                                        DlrBal80 = DlrBal80 - HandBetVal
                                        DlrBal85 = DlrBal85 - HandBetVal
                                        DlrBal90 = DlrBal90 - HandBetVal
                                        DlrBal150 = DlrBal150 - HandBetVal
                                        DlrBal100 = DlrBal100 - HandBetVal
                                        DlrBal110 = DlrBal110 - HandBetVal
                                        DlrBal200 = DlrBal200 - HandBetVal
                                    End If
                                    ' The insurance win goes to the player's base slot, not to a
                                    ' split slot.
                                    Balance(BaseHand) = Balance(BaseHand) + HandBetVal
                                    ' The result text gains markup here, so it no longer equals
                                    ' any settlement text.
                                    Resultstr(PlayerNo) = Resultstr(PlayerNo) & "<br> &Win Ins"
                                Else
                                    ' A lost insurance stake goes to the dealer in full,
                                    ' without the cover.
                                    Balance(100) = Balance(100) + HandBetVal / 2
                                    If UCase(CodeFromBank) = "BJ1" Then
                                        DlrBal40 = DlrBal40 + HandBetVal / 2
                                        DlrBal50 = DlrBal50 + HandBetVal / 2
                                        DlrBal60 = DlrBal60 + HandBetVal / 2
                                        DlrBal65 = DlrBal65 + HandBetVal / 2
                                        DlrBal70 = DlrBal70 + HandBetVal / 2
                                        DlrBal75 = DlrBal75 + HandBetVal / 2
                                        DlrBal80 = DlrBal80 + HandBetVal / 2
                                        DlrBal85 = DlrBal85 + HandBetVal / 2
                                        DlrBal90 = DlrBal90 + HandBetVal / 2
                                        DlrBal150 = DlrBal150 + HandBetVal / 2
                                        DlrBal100 = DlrBal100 + HandBetVal / 2
                                        DlrBal110 = DlrBal110 + HandBetVal / 2
                                        DlrBal200 = DlrBal200 + HandBetVal / 2
                                    End If
                                    ' A lost insurance stake is half the hand's stake: 5 on a bet
                                    ' of 10.
                                    Balance(BaseHand) = Balance(BaseHand) - HandBetVal / 2
                                    Resultstr(PlayerNo) = Resultstr(PlayerNo) & "<br> &Lose Ins"
                                End If
                            End If
                            ' High, low and streak records are updated after every hand, so
                            ' they include intermediate values within a round.
                            If Balance(BaseHand) > HighBalance(BaseHand) Then HighBalance(BaseHand) = CLng(Balance(BaseHand))
                            If Balance(BaseHand) < LowBalance(BaseHand) Then LowBalance(BaseHand) = CLng(Balance(BaseHand))
                            If Balance(100) > HighBalance(100) Then HighBalance(100) = CLng(Balance(100))
                            If Balance(100) < LowBalance(100) Then LowBalance(100) = CLng(Balance(100))
                            If Streak(BaseHand) > BestStreak(BaseHand) Then BestStreak(BaseHand) = Streak(BaseHand)
                            If Streak(BaseHand) < WorstStreak(BaseHand) Then WorstStreak(BaseHand) = Streak(BaseHand)
                        End If
                        ' The dealer's run is measured after every slot, including empty ones,
                        ' which leave it unchanged.
                        CurDlrBal = CLng(Balance(100))
                        ' RunUp and RunDown track the largest rise and fall in the dealer
                        ' balance, measured hand by hand. A rise resets a running fall and a
                        ' fall resets a running rise. Example: 0 to 10 gives RunUp 10; then
                        ' down to 4 gives RunUp 4 and RunDown -6.
                        RunUp = RunUp + CurDlrBal - PrevDlrBal
                        ' Both runs add the same change, and the reset below keeps each run
                        ' one-sided.
                        RunDown = RunDown + CurDlrBal - PrevDlrBal
                        If CurDlrBal > PrevDlrBal Then
                            If RunDown > 0 Then RunDown = 0
                        Else
                            If RunUp < 0 Then RunUp = 0
                        End If
                        If RunUp > MaxRunUp Then MaxRunUp = RunUp
                        If RunDown < MaxRunDown Then MaxRunDown = RunDown
                        ' The next slot's change is measured from this balance.
                        PrevDlrBal = CLng(Balance(100))
                    Next
                End If

                ' Display the round
                If DisplayRound = "Y" Or RoundNo = RoundsVal Then
                    ' The round is rendered when selected for display and always in the last
                    ' round. The final summary rows and their database inserts are built only
                    ' inside this block.
                    For PlayerNo = 10 To PlayerCnt * 10 + 5
                        ' The base slot is set on every slot before the display checks it.
                        J = PlayerNo Mod 10
                        If J = 0 Then BaseHand = PlayerNo
                        If Dealershowcard(PlayerNo, 1) > 0 Then
                            ' The round's header rows are written once, on the first player's
                            ' slot.
                            If PlayerNo = 10 Then
                                If ShowCard = "Y" And ShowShuffleFlag = "Y" Then
                                    RowNo = RowNo + 1
                                    ' Row indexes stop at 5000, and later rows overwrite row 5000.
                                    If RowNo > 5000 Then RowNo = 5000
                                    RoundRows(RowNo, 1) = "<table border=1 cellpadding=1  width=100% > <tr bgcolor=#F5F5DC><td colspan=10> <font size=-1> Shuffle - Cards are :<br> " & ShuffleCardsText & "</font></tr> </table>"
                                    ShowShuffleFlag = "N"c
                                End If
                                ' In the last round with DisplayRound "N", the row index still
                                ' advances but no round header is written, so that row is left
                                ' empty.
                                RowNo = RowNo + 1
                                ' Once 5000 rows are used, later rows overwrite row 5000.
                                If RowNo > 5000 Then RowNo = 5000
                                ' Counting adds a second header cell spanning 4 columns, so
                                ' the first cell spans 6 instead of 10.
                                If CountingFlag = "N" Then
                                    ColSpan = 10
                                Else
                                    ColSpan = 6
                                End If
                                ' The round header and column titles are written only for selected
                                ' rounds.
                                If DisplayRound = "Y" Then
                                    RoundRows(RowNo, 1) = "<table border=1 cellpadding=1  width=100% > <tr bgcolor=#F5F5DC><td colspan=" & CStr(ColSpan) & "> <font size=4><b>Round</b>&nbsp;</font>"
                                    RoundRows(RowNo, 2) = "<b>" & RoundNo.ToString()
                                    RoundRows(RowNo, 5) = "&nbsp;Dealer showing   "
                                    RoundRows(RowNo, 6) = dlrshowcard & "</b></td>"
                                    If CountingFlag <> "N" Then
                                        ' With counting on, the header shows the round-start
                                        ' counts, the A23 value and the shoe figures.
                                        RoundRows(RowNo, 7) = "<TD colspan=4> <font size=-1> Running count:" & CStr(RC) & "           True Count:" & TrueCount.ToString("#0.##") & "</font> &nbsp;<b>A23:</b>" & CStr(Decimal.Round(A23Value, 2)) & "&nbsp;<b>prc of deck:<b>" & CStr(Decimal.Round(DeckPrc, 2)) & "&nbsp;<b>Card Count<b>:" & CStr(CardPos) & "&nbsp;<b>Deck remaining:<b>" & CStr(Decimal.Round(DeckRemaining, 2)) & "</td></tr>"
                                    Else
                                        RoundRows(RowNo, 7) = "</tr>"
                                    End If
                                    ' The column title row follows the round header.
                                    RowNo = RowNo + 1
                                    If RowNo > 5000 Then RowNo = 5000
                                    RoundRows(RowNo, 1) = "<tr bgcolor=#F5F5DC><td> Player </td>"
                                    RoundRows(RowNo, 2) = "<td>Cards</td>"
                                    RoundRows(RowNo, 3) = "<td>Sum</td>"
                                    RoundRows(RowNo, 4) = "<td>Win/Lose</td>"
                                    RoundRows(RowNo, 5) = "<td>Bet</td>"
                                    RoundRows(RowNo, 6) = "<td>Balance</td>"
                                    RoundRows(RowNo, 7) = "<td>Notes</td>"
                                    RoundRows(RowNo, 8) = "<td>EV(%Win)</td>"
                                    RoundRows(RowNo, 9) = "<td colspan=2 >Strike</td>"
                                    RoundRows(RowNo, 10) = "</tr>"
                                End If
                                ' On the last round the header rows for the final table are
                                ' built once, on the first player's row. When saving, they are
                                ' joined and stored first, because the returned ResultHeadId
                                ' is needed by every later insert.
                                If RoundsVal = RoundNo Then
                                    FinalRowNo = FinalRowNo + 1
                                    ' The rules row shows split limits with 1 added back, so they
                                    ' read as hands allowed.
                                    FinalRows(FinalRowNo, 1) = "<table border=1 cellpadding=1  width=100% > <tr bgcolor=#F5F5DC><td colspan=10> <font size=2<b>Deck no:" & CStr(CardDivide) & "&nbsp&nbsp&nbspBlackjack Pay: " & CStr(BJpayouts) & "&nbsp&nbsp&nbsp Surrender:" & CStr(DivideShuffle) & "&nbsp&nbsp&nbsp  Shuffle Prc: " & CStr(ShuffleCardprc) & "&nbsp&nbsp&nbsp Split Allowed: " & CStr(EditSplitCount + 1) & "&nbsp&nbsp&nbsp Split A allowed: " & CStr(EditSplita + 1) & "<br>Double After Split: " & CStr(DoubleafterSplit) & "&nbsp&nbsp&nbsp Dealer hit Soft 17: " & CStr(DlrHitSoft17) & "&nbsp&nbsp&nbsp Even Money Rules: " & even_money_rule_Text & "&nbsp&nbsp&nbsp Insurance Rules: " & insurance_rule_text & "&nbsp&nbsp&nbsp Game Style: " & game_style_text & "<br>Counting Flag:" & CStr(CountingFlag) & " " & System.Net.WebUtility.HtmlEncode(ResultFileName) & "</font></td></tr>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 1))
                                    ' Only descriptions that sort after a single space are
                                    ' shown; they are HTML-encoded.
                                    If Dealer_Text1 > " " Then
                                        FinalRowNo = FinalRowNo + 1
                                        FinalRows(FinalRowNo, 1) = "<tr bgcolor=#E8E8E8><td colspan=10> <font size=2>" & System.Net.WebUtility.HtmlEncode(Dealer_Text1) & "</font></td></tr>"
                                        returnresultlist.Add(FinalRows(FinalRowNo, 1))
                                    End If
                                    If Dealer_Text2 > " " Then
                                        FinalRowNo = FinalRowNo + 1
                                        FinalRows(FinalRowNo, 1) = "<tr bgcolor=#E8E8E8><td colspan=10> <font size=2>" & System.Net.WebUtility.HtmlEncode(Dealer_Text2) & "</font></td></tr></table>"
                                        returnresultlist.Add(FinalRows(FinalRowNo, 1))
                                    End If
                                    ' The final results row opens a new table with the game's
                                    ' begin and end times.
                                    FinalRowNo = FinalRowNo + 1
                                    FinalRows(FinalRowNo, 1) = "</table><table border=1 cellpadding=1  width=100% ><tr bgcolor=#F5F5DC><td colspan=10> <font size=4><b>Final Results " & RoundsVal.ToString("###,###,##0") & " Rounds</b></font><font size=2>&nbsp&nbsp&nbsp Begin at:" & StartTime & " &nbsp&nbsp&nbspEnd at:" & DateTime.Now.ToString("M/d/yyyy, h:mmm:ss tt") & "</font></td></tr>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 1))
                                    FinalRowNo = FinalRowNo + 1
                                    ' Each header cell is also added to the list that becomes the
                                    ' stored head.
                                    FinalRows(FinalRowNo, 1) = "<tr bgcolor=#F5F5DC><td width=10%> Plr/Dlr </td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 1))
                                    FinalRows(FinalRowNo, 2) = "<td width=11%><b>Win <BR> Lose </b></td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 2))
                                    FinalRows(FinalRowNo, 3) = "<td width=12%><b>EV(%Win)<br> (Orig Bets) </b></td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 3))
                                    FinalRows(FinalRowNo, 4) = "<td width=11%>Total Bets <br> (All Hands)</td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 4))
                                    FinalRows(FinalRowNo, 5) = "<td width=11%>Bust </td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 5))
                                    FinalRows(FinalRowNo, 6) = "<td width=11%>Blackjack</td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 6))
                                    FinalRows(FinalRowNo, 7) = "<td width=11%>Worst Strike</td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 7))
                                    FinalRows(FinalRowNo, 8) = "<td width=11%>Best Strike</td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 8))
                                    FinalRows(FinalRowNo, 9) = "<td width=11%>Lowest </td>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 9))
                                    FinalRows(FinalRowNo, 10) = "<td width=11%>Highest </td></tr>"
                                    returnresultlist.Add(FinalRows(FinalRowNo, 10))
                                    ' Summary rows continue the numbering after the header rows.
                                    SummaryRowNo = FinalRowNo
                                    If prrestype = "Save" Then
                                        ' The header cells are joined in the order they were
                                        ' added.
                                        For HeadNo As Integer = 0 To returnresultlist.Count - 1
                                            HeadHtml = CStr(HeadHtml + returnresultlist(HeadNo))
                                        Next
                                        ' FetchResultOfHead_Mod stores the head with the
                                        ' simulation id, rounds, name and description and returns
                                        ' the id used by every later insert of this game.
                                        ResultHeadId = saveGameResult.FetchResultOfHead_Mod(HeadHtml, prfilid, RoundsVal, PSimName, PSimDesc)
                                        HeadHtml = ""
                                    End If
                                End If
                            End If
                            ' Each hand slot gets its own row.
                            RowNo = RowNo + 1
                            If RowNo > 5000 Then RowNo = 5000
                            RoundRows(RowNo, 1) = "<tr bgcolor=#F0F8FF><td>"
                            ' Split slots are labelled "Split" before the player number.
                            If PlayerNo > BaseHand Then RoundRows(RowNo, 1) = RoundRows(RowNo, 1) & "Split "
                            ' Player number is the base slot divided by 10, so slot 30 gives
                            ' "3". Split rows are prefixed "Split".
                            RoundRows(RowNo, 1) = RoundRows(RowNo, 1) & (BaseHand / 10).ToString() & "</td>"
                            RoundRows(RowNo, 2) = "<td>"
                            ' Cards are listed comma-separated with aces as "A", and setting
                            ' CardCnt to 9 stops at the first empty column.
                            For CardCnt = 1 To 9
                                If Dealershowcard(PlayerNo, CardCnt) > 0 Then
                                    If Dealershowcard(PlayerNo, CardCnt) = 1 Then
                                        CardText = "A"
                                    Else
                                        CardText = CStr(Dealershowcard(PlayerNo, CardCnt))
                                    End If
                                    If CardCnt > 1 Then RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & ","
                                    RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & CardText
                                Else
                                    CardCnt = 9
                                End If
                            Next
                            RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & "</td>"
                            ' The sum shown is column 10, including soft promotions and the 21 of
                            ' a blackjack.
                            RoundRows(RowNo, 3) = "<td> " & Dealershowcard(PlayerNo, 10).ToString() & "</td>"
                            RoundRows(RowNo, 4) = "<td>  " & Resultstr(PlayerNo) & "</td>"
                            ' The displayed stake is the rounded HandBet.
                            RoundRows(RowNo, 5) = "<td> " & HandBet(PlayerNo).ToString("$###,###,##0.##") & "</td>"
                            RoundRows(RowNo, 6) = "<td> " & Balance(PlayerNo).ToString("$###,###,##0.##") & "</td>"
                            RoundRows(RowNo, 7) = "<td> " & Notes(PlayerNo) & "</td>"
                            ' EV per slot = balance / original bets × 100. A balance of 50 on
                            ' 1,000 of bets is 5%. Split slots have no original bets and show
                            ' 0.
                            If OrigBets(PlayerNo) > 0 Then
                                EVTemp = Balance(PlayerNo) / OrigBets(PlayerNo) * 100
                            Else
                                EVTemp = 0
                            End If
                            EVValue = EVTemp
                            RoundRows(RowNo, 8) = "<td> " & EVValue.ToString("#0.##") & "%</td>"
                            ' Streak is only updated at base slots, so a split slot's streak is 0
                            ' and its row shows no streak.
                            If Streak(PlayerNo) > 0 Then
                                RoundRows(RowNo, 9) = "W"
                                TempInt = Streak(PlayerNo)
                            ElseIf Streak(PlayerNo) < 0 Then
                                RoundRows(RowNo, 9) = "L"
                                TempInt = Streak(BaseHand) * -1
                            Else
                                TempInt = 0
                            End If
                            RoundRows(RowNo, 9) = "<td colspan=2> " & RoundRows(RowNo, 9) & CStr(TempInt) & "</td></tr>"
                            ' Summary rows are built only in the last round and only for base
                            ' slots.
                            If RoundsVal = RoundNo Then
                                If BaseHand = PlayerNo Then
                                    SummaryRowNo = SummaryRowNo + 1
                                    ' The list is cleared and refilled for each base hand, and
                                    ' holds ten values in a fixed order: player, balance, EV,
                                    ' total bets, bust %, blackjack %, worst streak (as a
                                    ' positive number), best streak, lowest, highest. The
                                    ' dealer row below uses the same order.
                                    returnresultlist.Clear()
                                    ' The player number is the base slot divided by 10.
                                    FinalRows(SummaryRowNo, 1) = "<tr  bgcolor=#F0F8FF><td>" & (BaseHand / 10).ToString() & "</td>"
                                    returnresultlist.Add((BaseHand / 10).ToString())
                                    ' The balance is formatted without decimals for both the row
                                    ' and the list.
                                    FinalRows(SummaryRowNo, 2) = "<td><b>" & Balance(PlayerNo).ToString("###,###,##0") & "</b></td>"
                                    returnresultlist.Add(Balance(PlayerNo).ToString("###,###,##0"))
                                    FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</b></td>"
                                    returnresultlist.Add(EVValue.ToString("#0.###"))
                                    FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(PlayerNo).ToString("###,###,##0") & "</td>"
                                    ' The list receives the total bets unformatted, while the row
                                    ' formats them.
                                    returnresultlist.Add(TotalBets(PlayerNo).ToString())
                                    ' Bust rate is taken over all hands including splits;
                                    ' blackjack rate is taken over original hands only. 30
                                    ' busts in 200 hands is 15%.
                                    If HandsPlayed(BaseHand) > 0 Then
                                        PctTemp = CDec(BustCnt(BaseHand) / HandsPlayed(BaseHand) * 100)
                                    Else
                                        PctTemp = 0
                                    End If
                                    PctValue = PctTemp
                                    FinalRows(SummaryRowNo, 5) = "<td>" & PctValue.ToString("#0.###") & "%</td>"
                                    returnresultlist.Add(PctValue.ToString("#0.###"))
                                    If OrigHands(BaseHand) > 0 Then
                                        PctTemp = CDec(BlackjackCnt(BaseHand) / OrigHands(BaseHand) * 100)
                                    Else
                                        PctTemp = 0
                                    End If
                                    PctValue = PctTemp
                                    FinalRows(SummaryRowNo, 6) = "<td> " & PctValue.ToString("#0.###") & "%</td>"
                                    returnresultlist.Add(PctValue.ToString("#0.###"))
                                    FinalRows(SummaryRowNo, 7) = "<td>L" & CStr(WorstStreak(BaseHand) * -1) & "</td>"
                                    ' The worst and best streaks enter the list as Integers, not
                                    ' text.
                                    returnresultlist.Add(WorstStreak(BaseHand) * -1)
                                    FinalRows(SummaryRowNo, 8) = "<td>W" & CStr(BestStreak(BaseHand)) & "</td>"
                                    returnresultlist.Add(BestStreak(BaseHand))
                                    FinalRows(SummaryRowNo, 9) = "<td>" & LowBalance(BaseHand).ToString("$###,###,##0") & "</td>"
                                    returnresultlist.Add(LowBalance(BaseHand).ToString())
                                    FinalRows(SummaryRowNo, 10) = "<td>" & HighBalance(BaseHand).ToString("$###,###,##0") & " </td></tr>"
                                    returnresultlist.Add(HighBalance(BaseHand).ToString())
                                    If prrestype = "Save" Then
                                        ' UpdateValues 3 skips this insert.
                                        If Not (UpdateValues = 3) Then saveGameResult.InsertIntoResultFinal(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' The dealer row follows the players' rows.
                    RowNo = RowNo + 1
                    If RowNo > 5000 Then RowNo = 5000
                    RoundRows(RowNo, 1) = "<tr bgcolor=#E8E8E8  ><td>Dealer</td>"
                    RoundRows(RowNo, 2) = "<td>"
                    For CardCnt = 1 To 9
                        If Dealershowcard(100, CardCnt) > 0 Then
                            If Dealershowcard(100, CardCnt) = 1 Then
                                CardText = "A"
                            Else
                                CardText = CStr(Dealershowcard(100, CardCnt))
                            End If
                            ' The dealer's up card is shown in bold; later cards follow
                            ' comma-separated.
                            If CardCnt = 1 Then RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & "<b>"
                            If CardCnt = 2 Then RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & "</b>,"
                            If Not (CardCnt < 3) Then RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & ","
                            RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & CardText
                        Else
                            CardCnt = 9
                        End If
                    Next
                    RoundRows(RowNo, 2) = RoundRows(RowNo, 2) & "</td>"
                    ' The dealer sum is column 10, with 21 for a blackjack.
                    RoundRows(RowNo, 3) = "<td>" & Dealershowcard(100, 10).ToString() & "</td>"
                    RoundRows(RowNo, 4) = "<td></td>"
                    RoundRows(RowNo, 5) = "<td></td>"
                    RoundRows(RowNo, 6) = "<td>" & Balance(100).ToString("$###,###,##0.##") & "</td>"
                    RoundRows(RowNo, 7) = "<td> " & Notes(100) & "</td>"
                    ' The dealer EV is the dealer balance over all original bets of the game.
                    If OrigBets(100) > 0 Then
                        EVTemp = Balance(100) / OrigBets(100) * 100
                    Else
                        EVTemp = 0
                    End If
                    EVValue = EVTemp
                    ' This EV uses a format with two fixed decimals, unlike the player rows.
                    RoundRows(RowNo, 8) = "<td> " & EVValue.ToString("##.#0") & "%</td>"
                    RoundRows(RowNo, 9) = "<td colspan=2 >N/A</td></tr></table>"
                End If

                ' Final results for the dealer
                If RoundsVal = RoundNo Then
                    ' When the cover is 5 or more, EVValue still holds the dealer figure
                    ' computed in the round display just above: dealer balance over all
                    ' original bets. That display always runs in the last round, so it must
                    ' stay ahead of this block. Below 5, EV is measured against the cover
                    ' exposure. Example: base 10, 1,000 rounds, cover 0.75, 3 players gives
                    ' 22,500, and a dealer balance of 450 gives 2%.
                    If CDbl(BankCoverPct) < 5 Then
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * BankCoverPct * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = Balance(100) / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                    End If
                    ' The same dealer row is sent to the final results and to each flagged
                    ' range table. UpdateValues 3 skips the first insert, and 2 skips the
                    ' range inserts.
                    returnresultlist.Clear()
                    SummaryRowNo = SummaryRowNo + 1
                    ' The dealer's summary row follows the players' summary rows.
                    FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer</td>"
                    returnresultlist.Add("Dealer")
                    FinalRows(SummaryRowNo, 2) = "<td><b>" & Balance(100).ToString("$###,###,##0") & "</b></td>"
                    ' The list receives the dealer balance unformatted.
                    returnresultlist.Add(Balance(100).ToString())
                    FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                    returnresultlist.Add(EVValue.ToString("#0.###"))
                    FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                    returnresultlist.Add(TotalBets(100).ToString())
                    ' Dealer bust and blackjack rates are per round with a positive bet, not
                    ' per hand.
                    If BetRounds > 0 Then
                        ' The dealer's percentages divide by rounds with a positive bet.
                        PctTemp = CDec(BustCnt(100) / BetRounds * 100)
                    Else
                        PctTemp = 0
                    End If
                    PctValue = PctTemp
                    FinalRows(SummaryRowNo, 5) = "<td> " & PctValue.ToString("#0.###") & "%</td>"
                    returnresultlist.Add(PctValue.ToString("#0.###"))
                    If BetRounds > 0 Then
                        PctTemp = CDec(BlackjackCnt(100) / BetRounds * 100)
                    Else
                        PctTemp = 0
                    End If
                    PctValue = PctTemp
                    FinalRows(SummaryRowNo, 6) = "<td> " & PctValue.ToString("#0.###") & "%</td>"
                    returnresultlist.Add(PctValue.ToString("#0.###"))
                    FinalRows(SummaryRowNo, 7) = "<td>N/A</td>"
                    returnresultlist.Add("N/A")
                    FinalRows(SummaryRowNo, 8) = "<td>N/A</td>"
                    returnresultlist.Add("N/A")
                    FinalRows(SummaryRowNo, 9) = "<td>" & LowBalance(100).ToString("$###,###,##0") & " </td>"
                    returnresultlist.Add(LowBalance(100).ToString())
                    ' A cover of exactly 5 takes the second branch, whose row does not close the
                    ' table.
                    If CDbl(BankCoverPct) > 5 Then
                        FinalRows(SummaryRowNo, 10) = "<td>" & HighBalance(100).ToString("$###,###,##0") & " </td></tr><tr><td></td></tr></table>"
                        returnresultlist.Add(HighBalance(100).ToString())
                    Else
                        FinalRows(SummaryRowNo, 10) = "<td>" & HighBalance(100).ToString("$###,###,##0") & " </td></tr><tr><td></td></tr>"
                        returnresultlist.Add(HighBalance(100).ToString())
                    End If
                    If prrestype = "Save" Then
                        ' The dealer row goes to the final results unless UpdateValues is 3.
                        If Not (UpdateValues = 3) Then saveGameResult.InsertIntoResultFinal(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                        ' The same dealer row goes to each range table whose flag is 1, unless
                        ' UpdateValues is 2.
                        If Not (UpdateValues = 2) Then
                            If Prangevalue1 = 1 Then saveGameResult.InsertIntoRange(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue2 = 1 Then saveGameResult.InsertIntoRange_2(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue3 = 1 Then saveGameResult.InsertIntoRange_3(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue4 = 1 Then saveGameResult.InsertIntoRange_4(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue5 = 1 Then saveGameResult.InsertIntoRange_5(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue6 = 1 Then saveGameResult.InsertIntoRange_6(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue7 = 1 Then saveGameResult.InsertIntoRange_7(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue8 = 1 Then saveGameResult.InsertIntoRange_8(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue9 = 1 Then saveGameResult.InsertIntoRange_9(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue10 = 1 Then saveGameResult.InsertIntoRange_10(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue11 = 1 Then saveGameResult.InsertIntoRange_11(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue12 = 1 Then saveGameResult.InsertIntoRange_12(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue13 = 1 Then saveGameResult.InsertIntoRange_13(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue14 = 1 Then saveGameResult.InsertIntoRange_14(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue15 = 1 Then saveGameResult.InsertIntoRange_15(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue16 = 1 Then saveGameResult.InsertIntoRange_16(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue17 = 1 Then saveGameResult.InsertIntoRange_17(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue18 = 1 Then saveGameResult.InsertIntoRange_18(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue19 = 1 Then saveGameResult.InsertIntoRange_19(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue20 = 1 Then saveGameResult.InsertIntoRange_20(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                            If Prangevalue21 = 1 Then saveGameResult.InsertIntoRange_21(returnresultlist, ResultHeadId, CShort(CntUpto), UserId)
                        End If
                    End If
                    ' The alternative dealer rows are shown only for "BJ1".
                    If UCase(CodeFromBank) = "BJ1" Then
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer40</td>"
                        ' Exposure for each alternative cover = base bet × rounds × cover ×
                        ' players. For 10, 1,000, 0.4 and 3 that is 12,000. These rows are
                        ' shown but not saved.
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.4 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal40 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal40.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer50</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.5 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal50 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal50.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer60</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.6 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal60 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal60.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer65</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.65 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal65 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal65.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer70</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.7 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal70 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal70.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer75</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.75 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal75 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal75.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td></td>"
                        FinalRows(SummaryRowNo, 6) = "<td></td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td></td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer80</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.8 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal80 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal80.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer85</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.85 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal85 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal85.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer90</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 0.9 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal90 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal90.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer150</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 1.5 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal150 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal150.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer100</td>"
                        ' The factor 1 is whole, so the product stays Long without CLng.
                        TotalBets(100) = OrigBetVal * RoundsVal * 1 * PlayerCnt
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal100 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal100.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer110</td>"
                        TotalBets(100) = CLng(OrigBetVal * RoundsVal * 1.1 * PlayerCnt)
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal110 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal110.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                        SummaryRowNo = SummaryRowNo + 1
                        FinalRows(SummaryRowNo, 1) = "<tr bgcolor=#E8E8E8><td>Dealer200</td>"
                        TotalBets(100) = OrigBetVal * RoundsVal * 2 * PlayerCnt
                        If TotalBets(100) > 0 Then
                            EVTemp = DlrBal200 / TotalBets(100) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        FinalRows(SummaryRowNo, 2) = "<td><b>" & DlrBal200.ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 3) = "<td><b>" & EVValue.ToString("#0.###") & "%</td>"
                        FinalRows(SummaryRowNo, 4) = "<td>" & TotalBets(100).ToString("$###,###,##0") & "</b></td>"
                        FinalRows(SummaryRowNo, 5) = "<td> </td>"
                        FinalRows(SummaryRowNo, 6) = "<td> </td>"
                        FinalRows(SummaryRowNo, 7) = "<td></td>"
                        FinalRows(SummaryRowNo, 8) = "<td></td>"
                        FinalRows(SummaryRowNo, 9) = "<td> </td>"
                        FinalRows(SummaryRowNo, 10) = "<td></td></tr><tr><td></td></tr>"
                    End If
                End If

                ' Shuffle again when the shuffle point is reached
                RC = RunningCount
                TempDec = CDec(CDbl(RC) / ((CardDivide * 52 - CardPos) / 52))
                TrueCount = TempDec
                ' Reshuffle after a round when the shoe has passed the shuffle percentage,
                ' when that percentage is 1 (every round), or when the true count is at or
                ' below PTCShuffle. Example: 6 decks at 75% reshuffles once CardPos exceeds
                ' 234. Only a deal that reaches the shoe's end shuffles mid-hand (ShuffleAgain).
                If CardPos > CardDivide * 52 * (ShuffleCardprc / 100) Or ShuffleCardprc = 1 Or TrueCount <= ProgCount Then
                    ' A reshuffle after the round restores the count through the method list
                    ' passed to ShuffleAgain.
                    ShuffleAgain(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed, Forcecode, ShowCard, ShuffleCardsText, RunningCount, cntmethodNameV, ShowShuffleFlag, CardPos, TcCntA23)
                    ' RC returns to the method's initial count after the reshuffle.
                    RC = CDec(cntmethodNameV(11))
                End If
            Next

            ' Split, double and hit/stay statistics
            If IncludeFlag = "Y" And TempDisp = "Y" Then
                ' The decision tables depend on the IncludeFlag of the game's last round.
                RowNo = 0
                ' The split table header sits at row 0, and each split index with hands adds one
                ' row.
                SplitRows(RowNo) = "<table border=1 cellpadding=1  width=100%><tr bgcolor=#F5F5DC><td>Split </td><td>Hands <br> Played</td><td>Win</td><td>Lose</td><td>Push</td><td>Bet Amt<br> Include DAS</td><td>Win/Lose<br> Amt </td><td>EV(%Win)</td></tr>"
                ' SplitIdxVal is reused as the loop bound, the highest split index.
                SplitIdxVal = 110
                For Idx = 1 To SplitIdxVal
                    ' Only indexes with at least one hand get a row.
                    If CntSplitHandPlayed(Idx) > 0 Then
                        TempStr = Idx.ToString()
                        ' Index decoding: the leading digit or digits are the pair card and
                        ' the last digit is the dealer's card. A trailing 0 means a dealer
                        ' ten, so the multiples of 10 are spelled out below; for example, 90
                        ' is 8 on a ten and 101 is 10 on an ace.
                        If Idx < 100 Then
                            CardA = TempStr.Substring(0, 1)
                            CardB = TempStr.Substring(1, 1)
                        Else
                            CardA = TempStr.Substring(0, 2)
                            CardB = TempStr.Substring(2, 1)
                        End If
                        ' Indexes whose last digit is 0 belong to a dealer ten and are spelled
                        ' out, because plain digit slicing would read the 0 as the dealer card.
                        Select Case Idx
                            Case 20
                                CardA = "A"
                                CardB = "10"
                            Case 90
                                CardA = "8"
                                CardB = "10"
                            Case 100
                                CardA = "9"
                                CardB = "10"
                            Case 110
                                CardA = "10"
                                CardB = "10"
                        End Select
                        ' A card label of "1" is shown as "A".
                        If CardA = "1" Then CardA = "A"
                        If CardB = "1" Then CardB = "A"
                        ' Each listed index adds to the summary totals.
                        SplitTotHands = SplitTotHands + CntSplitHandPlayed(Idx)
                        SplitTotWin = SplitTotWin + CntSplitWin(Idx)
                        SplitTotLose = SplitTotLose + CntSplitLose(Idx)
                        SplitTotBet = SplitTotBet + CntSplitTotalBet(Idx)
                        SplitTotOrig = SplitTotOrig + CntSplitOrigBet(Idx)
                        SplitTotWinLose = SplitTotWinLose + CntSplitWinLoseV(Idx)
                        CardLast = CardA
                        RowNo = RowNo + 1
                        If RowColor = 0 Then
                            SplitRows(RowNo) = "<tr bgcolor=#F0F8FF> <td> Split " & CardA & " On " & CardB & "</td>"
                            RowColor = 1
                        Else
                            SplitRows(RowNo) = "<tr bgcolor=#E8E8E8  > <td> Split " & CardA & " On " & CardB & "</td>"
                            RowColor = 0
                        End If
                        ' Split EV = net win/loss of split hands over the original bets of the
                        ' hands that were split.
                        If CntSplitOrigBet(Idx) > 0 Then
                            EVTemp = CDec(CntSplitWinLoseV(Idx) / CntSplitOrigBet(Idx) * 100)
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & CntSplitHandPlayed(Idx).ToString("###,###,##0") & "</td>"
                        SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & CntSplitWin(Idx).ToString("###,###,##0") & "</td>"
                        SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & CntSplitLose(Idx).ToString("###,###,##0") & "</td>"
                        ' Pushes are derived as hands played minus wins minus losses, because
                        ' they are not counted separately.
                        SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & (CntSplitHandPlayed(Idx) - CntSplitWin(Idx) - CntSplitLose(Idx)).ToString() & "</td>"
                        SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & CntSplitTotalBet(Idx).ToString("$###,###,##0") & "</td>"
                        SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & CntSplitWinLoseV(Idx).ToString("$###,###,##0") & "</td>"
                        SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                    End If
                Next
                ' The summary row is added only when some split was counted.
                If SplitTotHands > 0 Then
                    RowNo = RowNo + 1
                    If SplitTotOrig > 0 Then
                        EVTemp = SplitTotWinLose / SplitTotOrig * 100
                    Else
                        EVTemp = 0
                    End If
                    EVValue = EVTemp
                    SplitRows(RowNo) = "<tr bgcolor=#F5F5DC> <td  > Summary for All Splits</td>"
                    SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & SplitTotHands.ToString("###,###,##0") & "</td>"
                    SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & SplitTotWin.ToString("###,###,##0") & "</td>"
                    SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & SplitTotLose.ToString("###,###,##0") & "</td>"
                    SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & (SplitTotHands - SplitTotWin - SplitTotLose).ToString() & "</td>"
                    SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & SplitTotBet.ToString("$###,###,##0") & "</td>"
                    SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & SplitTotWinLose.ToString("$###,###,##0") & "</td>"
                    SplitRows(RowNo) = SplitRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                End If
                ' The closing tag is added to whichever row was written last.
                SplitRows(RowNo) = SplitRows(RowNo) & "</table>"

                RowColor = 0
                RowNo = 0
                DoubleRows(RowNo) = "<table border=1 cellpadding=1  width=100%><tr bgcolor=#F5F5DC><td>Double </td><td>Hands<br> Played</td><td>Win</td><td>Lose</td><td>Push</td><td>Bet Amt<br> (doubled)</td><td>Win/Lose<br> Amt </td><td>EV(%Win)</td></tr>"
                ' Hard double indexes run from 8 on an ace (81) to 11 on a ten (120).
                For Idx = 80 To 120
                    ' Only double indexes with hands get a row.
                    If CntDoubleHandPlayed(Idx) > 0 Then
                        TempStr = Idx.ToString()
                        If Idx < 100 Then
                            CardA = TempStr.Substring(0, 1)
                            CardB = TempStr.Substring(1, 1)
                        Else
                            CardA = TempStr.Substring(0, 2)
                            CardB = TempStr.Substring(2, 1)
                        End If
                        Select Case Idx
                            Case 90
                                CardA = "8"
                                CardB = "10"
                            Case 100
                                CardA = "9"
                                CardB = "10"
                            Case 110
                                CardA = "10"
                                CardB = "10"
                            ' Index 120 is 11 against a ten.
                            Case 120
                                CardA = "11"
                                CardB = "10"
                        End Select
                        If CardA = "1" Then CardA = "A"
                        If CardB = "1" Then CardB = "A"
                        DblTotHands = DblTotHands + CntDoubleHandPlayed(Idx)
                        DblTotWin = DblTotWin + CntDoubleWin(Idx)
                        DblTotLose = DblTotLose + CntDoubleLose(Idx)
                        DblTotBet = DblTotBet + CntDoubleTotalBet(Idx)
                        DblTotOrig = DblTotOrig + CntDoubleOrigBet(Idx)
                        DblTotWinLose = DblTotWinLose + CntDoubleWinLoseV(Idx)
                        RowNo = RowNo + 1
                        If RowColor = 0 Then
                            DoubleRows(RowNo) = "<tr bgcolor=#F0F8FF> <td> Double " & CardA & " On " & CardB & "</td>"
                            RowColor = 1
                        Else
                            DoubleRows(RowNo) = "<tr bgcolor=#E8E8E8  > <td> Double " & CardA & " On " & CardB & "</td>"
                            RowColor = 0
                        End If
                        ' Double EV is the net result over the original bets of the doubled base
                        ' hands.
                        If CntDoubleOrigBet(Idx) > 0 Then
                            EVTemp = CDec(CntDoubleWinLoseV(Idx) / CntDoubleOrigBet(Idx) * 100)
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & CntDoubleHandPlayed(Idx).ToString("###,###,##0") & "</td>"
                        DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & CntDoubleWin(Idx).ToString("###,###,##0") & "</td>"
                        DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & CntDoubleLose(Idx).ToString("###,###,##0") & "</td>"
                        DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & (CntDoubleHandPlayed(Idx) - CntDoubleWin(Idx) - CntDoubleLose(Idx)).ToString()
                        DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & CntDoubleTotalBet(Idx).ToString("$###,###,##0") & "</td>"
                        DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & CntDoubleWinLoseV(Idx).ToString("$###,###,##0") & "</td>"
                        DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                    End If
                Next
                ' The summary row is added only when some double was counted.
                If DblTotHands > 0 Then
                    RowNo = RowNo + 1
                    If DblTotOrig > 0 Then
                        EVTemp = DblTotWinLose / DblTotOrig * 100
                    Else
                        EVTemp = 0
                    End If
                    EVValue = EVTemp
                    DoubleRows(RowNo) = "<tr bgcolor=#F5F5DC> <td  > Summary for All Doubles</td>"
                    DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & DblTotHands.ToString("###,###,##0") & "</td>"
                    DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & DblTotWin.ToString("###,###,##0") & "</td>"
                    DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & DblTotLose.ToString("###,###,##0") & "</td>"
                    DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & (DblTotHands - DblTotWin - DblTotLose).ToString() & "</td>"
                    DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & DblTotBet.ToString("$###,###,##0") & "</td>"
                    DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & DblTotWinLose.ToString("$###,###,##0") & "</td>"
                    DoubleRows(RowNo) = DoubleRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                End If
                DoubleRows(RowNo) = DoubleRows(RowNo) & "</table>"

                RowColor = 0
                RowNo = 0
                DoubleSRows(RowNo) = "<table border=1 cellpadding=1  width=100%><tr bgcolor=#F5F5DC><td>Double Soft </td><td>Hands<br> Played</td><td>Win</td><td>Lose</td><td>Push</td><td>Bet Amt<br> (Doubled)</td><td>Win/Lose<br> Amt </td><td>EV(%Win)</td></tr>"
                ' The soft double label shows the total with the ace counted as one, so "7 On
                ' 6" is a soft 17 such as A,6.
                For Idx = 30 To 110
                    ' Soft double rows use the same index slicing as hard doubles.
                    If CntDoubleSHandPlayed(Idx) > 0 Then
                        TempStr = Idx.ToString()
                        If Idx < 100 Then
                            CardA = TempStr.Substring(0, 1)
                            CardB = TempStr.Substring(1, 1)
                        Else
                            CardA = TempStr.Substring(0, 2)
                            CardB = TempStr.Substring(2, 1)
                        End If
                        DblSTotHands = DblSTotHands + CntDoubleSHandPlayed(Idx)
                        DblSTotWin = DblSTotWin + CntDoubleSWin(Idx)
                        DblSTotLose = DblSTotLose + CntDoubleSLose(Idx)
                        DblSTotBet = DblSTotBet + CntDoubleSTotalBet(Idx)
                        DblSTotOrig = DblSTotOrig + CntDoubleSOrigBet(Idx)
                        DblSTotWinLose = DblSTotWinLose + CntDoubleSWinLoseV(Idx)
                        RowNo = RowNo + 1
                        If RowColor = 0 Then
                            DoubleSRows(RowNo) = "<tr bgcolor=#F0F8FF> <td> Double Soft " & CardA & " On " & CardB & "</td>"
                            RowColor = 1
                        Else
                            DoubleSRows(RowNo) = "<tr bgcolor=#E8E8E8  > <td> Double Soft " & CardA & " On " & CardB & "</td>"
                            RowColor = 0
                        End If
                        ' Soft double EV uses the same ratio as hard doubles.
                        If CntDoubleSOrigBet(Idx) > 0 Then
                            EVTemp = CDec(CntDoubleSWinLoseV(Idx) / CntDoubleSOrigBet(Idx) * 100)
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & CntDoubleSHandPlayed(Idx).ToString("###,###,##0") & "</td>"
                        DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & CntDoubleSWin(Idx).ToString("###,###,##0") & "</td>"
                        DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & CntDoubleSLose(Idx).ToString("###,###,##0") & "</td>"
                        DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & (CntDoubleSHandPlayed(Idx) - CntDoubleSWin(Idx) - CntDoubleSLose(Idx)).ToString() & "</td>"
                        DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & CntDoubleSTotalBet(Idx).ToString("$###,###,##0") & "</td>"
                        DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & CntDoubleSWinLoseV(Idx).ToString("$###,###,##0") & "</td>"
                        DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                    End If
                Next
                ' The summary row is added only when some soft double was counted.
                If DblSTotHands > 0 Then
                    RowNo = RowNo + 1
                    If DblSTotOrig > 0 Then
                        EVTemp = DblSTotWinLose / DblSTotOrig * 100
                    Else
                        EVTemp = 0
                    End If
                    EVValue = EVTemp
                    DoubleSRows(RowNo) = "<tr bgcolor=#F5F5DC> <td  > Summary for All Double Soft</td>"
                    DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & DblSTotHands.ToString("###,###,##0") & "</td>"
                    DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & DblSTotWin.ToString("###,###,##0") & "</td>"
                    DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & DblSTotLose.ToString("###,###,##0") & "</td>"
                    DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & (DblSTotHands - DblSTotWin - DblSTotLose).ToString() & "</td>"
                    DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & DblSTotBet.ToString("$###,###,##0") & "</td>"
                    DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & DblSTotWinLose.ToString("$###,###,##0") & "</td>"
                    DoubleSRows(RowNo) = DoubleSRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                End If
                DoubleSRows(RowNo) = DoubleSRows(RowNo) & "</table>"

                RowColor = 0
                RowNo = 0
                ' Hit and stay rows share one table.
                HitRows(RowNo) = "<table border=1 cellpadding=1  width=100%><tr bgcolor=#F5F5DC><td>Hit/Stay </td><td>Hands<br> Played</td><td>Win</td><td>Lose</td><td>Push</td><td>EV(%Win)</td></tr>"
                For Idx = 120 To 200
                    If CntHitHandPlayed(Idx) > 0 Then
                        TempStr = Idx.ToString()
                        ' Hit indexes start at 121, so the first two characters are always the
                        ' total.
                        CardA = TempStr.Substring(0, 2)
                        CardB = TempStr.Substring(2, 1)
                        Select Case Idx
                            Case 130
                                CardA = "12"
                                CardB = "10"
                            Case 140
                                CardA = "13"
                                CardB = "10"
                            Case 150
                                CardA = "14"
                                CardB = "10"
                            Case 160
                                CardA = "15"
                                CardB = "10"
                            Case 170
                                CardA = "16"
                                CardB = "10"
                            Case 180
                                CardA = "17"
                                CardB = "10"
                        End Select
                        If CardB = "1" Then CardB = "A"
                        RowNo = RowNo + 1
                        If RowColor = 0 Then
                            HitRows(RowNo) = "<tr bgcolor=#F0F8FF> <td> Hit " & CardA & " On " & CardB & "</td>"
                            RowColor = 1
                        Else
                            HitRows(RowNo) = "<tr bgcolor=#E8E8E8  > <td> Hit " & CardA & " On " & CardB & "</td>"
                            RowColor = 0
                        End If
                        ' Hit and stay EV is (wins - losses) / hands; money is not weighted
                        ' here.
                        If CntHitWin(Idx) > 0 Or CntHitLose(Idx) > 0 Then
                            ' Example: 50 hands with 20 wins and 25 losses give −10%.
                            EVTemp = CDec((CntHitWin(Idx) - CntHitLose(Idx)) / CntHitHandPlayed(Idx) * 100)
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & CntHitHandPlayed(Idx).ToString("###,###,##0") & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & CntHitWin(Idx).ToString("###,###,##0") & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & CntHitLose(Idx).ToString("###,###,##0") & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & (CntHitHandPlayed(Idx) - CntHitWin(Idx) - CntHitLose(Idx)).ToString() & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                    End If
                Next
                ' Stand rows are listed for indexes 120 to 190.
                For Idx = 120 To 190
                    If CntStandHandPlayed(Idx) > 0 Then
                        TempStr = Idx.ToString()
                        CardA = TempStr.Substring(0, 2)
                        CardB = TempStr.Substring(2, 1)
                        Select Case Idx
                            Case 130
                                CardA = "12"
                                CardB = "10"
                            Case 140
                                CardA = "13"
                                CardB = "10"
                            Case 150
                                CardA = "14"
                                CardB = "10"
                            Case 160
                                CardA = "15"
                                CardB = "10"
                            Case 170
                                CardA = "16"
                                CardB = "10"
                            Case 180
                                CardA = "17"
                                CardB = "10"
                            Case 190
                                CardA = "18"
                                CardB = "10"
                            Case 200
                                CardA = "19"
                                CardB = "10"
                        End Select
                        If CardB = "1" Then CardB = "A"
                        RowNo = RowNo + 1
                        ' Soft stands are stored under their soft total (see the stand
                        ' statistic), so 171 and above are soft. Index 180 is soft 17 against
                        ' a ten-value card; hard 17 and above are never recorded.
                        If Idx > 170 Then
                            SoftText = "Soft "
                        Else
                            SoftText = ""
                        End If
                        If RowColor = 0 Then
                            HitRows(RowNo) = "<tr bgcolor=#F0F8FF> <td> Stay " & SoftText & CardA & " On " & CardB & "</td>"
                            RowColor = 1
                        Else
                            HitRows(RowNo) = "<tr bgcolor=#E8E8E8  > <td> Stay " & SoftText & CardA & " On " & CardB & "</td>"
                            RowColor = 0
                        End If
                        ' Stand EV uses the same win-minus-loss ratio as hits.
                        If CntStandWin(Idx) > 0 Or CntStandLose(Idx) > 0 Then
                            EVTemp = CDec((CntStandWin(Idx) - CntStandLose(Idx)) / CntStandHandPlayed(Idx) * 100)
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & CntStandHandPlayed(Idx).ToString("###,###,##0") & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & CntStandWin(Idx).ToString("###,###,##0") & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & CntStandLose(Idx).ToString("###,###,##0") & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & (CntStandHandPlayed(Idx) - CntStandWin(Idx) - CntStandLose(Idx)).ToString() & "</td>"
                        HitRows(RowNo) = HitRows(RowNo) & "<td>" & EVValue.ToString("#0.##") & "%</td></tr>"
                    End If
                Next
                ' The hit and stay table closes after its last row.
                HitRows(RowNo) = HitRows(RowNo) & "</table>"
            End If

            ' Surrender statistics
            RowColor = 0
            ' Starting at -1 lets the surrender header, when shown, take row 0.
            RowNo = -1
            ' The surrender header is written only when TempDisp is "Y" and surrender is allowed.
            If TempDisp = "Y" Then
                If DivideShuffle <> "N" Then
                    RowNo = RowNo + 1
                    OtherRows(RowNo) = "<table border=1 cellpadding=1  width=100%><tr bgcolor=#F5F5DC><TD colspan=6> <font size=4<b>Surrender </b></font></td> </tr><TR bgcolor=#F5F5DC> <td>Surrender</td><td>Hands<br> Played</td><td>Dlr Bust</td><td>Lost with Surrender 50%</td><td>If not Surrender</td><td>Surrender impact </td></tr>"
                End If
            End If
            For Idx = 120 To 200
                ' Surrender counters fill only when decision statistics are gathered, so without
                ' them no rows appear.
                If CntSurrHandPlayed(Idx) > 0 Then
                    TempStr = Idx.ToString()
                    CardA = TempStr.Substring(0, 2)
                    CardB = TempStr.Substring(2, 1)
                    Select Case Idx
                        Case 130
                            CardA = "12"
                            CardB = "10"
                        Case 140
                            CardA = "13"
                            CardB = "10"
                        Case 150
                            CardA = "14"
                            CardB = "10"
                        Case 160
                            CardA = "15"
                            CardB = "10"
                        Case 170
                            CardA = "16"
                            CardB = "10"
                        Case 180
                            CardA = "17"
                            CardB = "10"
                    End Select
                    If CardA = "1" Then CardA = "A"
                    If CardB = "1" Then CardB = "A"
                    RowNo = RowNo + 1
                    If RowColor = 0 Then
                        OtherRows(RowNo) = "<tr bgcolor=#F0F8FF> <td> Surrender " & CardA & " On " & CardB & "</td>"
                        RowColor = 1
                    Else
                        OtherRows(RowNo) = "<tr bgcolor=#E8E8E8  > <td> Surrender " & CardA & " On " & CardB & "</td>"
                        RowColor = 0
                    End If
                    ' The row shows hands surrendered, then dealer busts in those rounds.
                    OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & CntSurrHandPlayed(Idx).ToString() & "</td>"
                    OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & CntSurrDlrBust(Idx).ToString() & "</td>"
                    ' Surrender weighed in stakes: hands / 2 lost by surrendering against
                    ' dealer busts × 2 if played on. Example: 40 hands with 12 dealer busts
                    ' gives 20 against 24, a difference of 4, labelled "Not Good".
                    TempDec = CDec(CntSurrHandPlayed(Idx) / 2)
                    OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & TempDec.ToString("###,###.##0") & "</td>"
                    TempDec = CntSurrDlrBust(Idx) * 2
                    OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & TempDec.ToString("###,###.##0") & "</td>"
                    ' The impact compares the dealer busts given up, counted double, with the half
                    ' stakes saved.
                    TempDec = CDec(CntSurrDlrBust(Idx) * 2 - CntSurrHandPlayed(Idx) / 2)
                    If TempDec > 0 Then
                        TempStr = "Not Good"
                    ElseIf TempDec < 0 Then
                        TempStr = "Good"
                    Else
                        TempStr = "No impact"
                    End If
                    OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & TempStr & "</td></TR>"
                End If
            Next
            If TempDisp = "Y" Then
                ' The surrender table closes only when its header was written.
                If DivideShuffle <> "N" Then OtherRows(RowNo) = OtherRows(RowNo) & "</table>"
            End If

            ' Card counting statistics
            RowColor = 0
            ' Counting statistics are built only when a counting method is active.
            If CountingFlag <> "N" Then
                ' The counting table opens a new OtherRows entry after any surrender rows.
                RowNo = RowNo + 1
                OtherRows(RowNo) = "<table border=1 cellpadding=1  width=100%><tr bgcolor=#F5F5DC><TD colspan=6> <font size=4<b>Cards Counting Statistics</b></font> </td> </tr>"
                ' Only "R" and "T" name the method; any other flag keeps the previous text.
                If CountingFlag = "R" Then
                    TempStr = "Running Count"
                ElseIf CountingFlag = "T" Then
                    TempStr = "True Count"
                End If
                OtherRows(RowNo) = OtherRows(RowNo) & "<tr bgcolor=#F5F5DC><TD colspan=6> <font size=4<b>Method:" & TempStr & " </b></font> </td> </tr>"
                OtherRows(RowNo) = OtherRows(RowNo) & "<TR bgcolor=#F5F5DC> <td>Cards</td><td> From </td> <td> To </td><td>Occurs</td> <td >%Occurs</td><td >EV(%Win)</td></tr>"
                ' One list per range 1..24 is added when saving, including empty ones for
                ' ranges that never occurred, so a list's position gives its range number.
                For Idx = 1 To 24
                    ' New lists are made for each range, so every range adds its own list.
                    Dim CountRow As New List(Of String)
                    Dim BustRow As New List(Of String)
                    CountRow.Clear()
                    BustRow.Clear()
                    ' Ranges that never occurred leave their lists empty.
                    If RangeOccurs(Idx) > 0 Then
                        RowNo = RowNo + 1
                        ' The range number is shown with a trailing space and stored the same way.
                        TempStr = CStr(Idx) & " "
                        RangeFrom = startpoint1(Idx)
                        RangeTo = endpoint1(Idx)
                        If RowColor = 0 Then
                            OtherRows(RowNo) = "<tr bgcolor=#F0F8FF> <td> " & TempStr & "</td>"
                            RowColor = 1
                        Else
                            OtherRows(RowNo) = "<tr bgcolor=#E8E8E8  > <td> " & TempStr & "</td>"
                            RowColor = 0
                        End If
                        CountRow.Add(TempStr)
                        BustRow.Add(TempStr)
                        OtherRows(RowNo) = OtherRows(RowNo) & "<td> " & CStr(RangeFrom) & "</td>"
                        CountRow.Add(CStr(RangeFrom))
                        BustRow.Add(CStr(RangeFrom))
                        OtherRows(RowNo) = OtherRows(RowNo) & "<td> " & CStr(RangeTo) & "</td>"
                        CountRow.Add(CStr(RangeTo))
                        BustRow.Add(CStr(RangeTo))
                        OtherRows(RowNo) = OtherRows(RowNo) & "<td> " & CStr(RangeOccurs(Idx)) & "</td>"
                        CountRow.Add(CStr(RangeOccurs(Idx)))
                        ' Bust list after the bounds: non-bust rounds, then busts with 3, 4,
                        ' 5, 6, 7, and 8 or more cards.
                        BustRow.Add(CStr(RangeBust(Idx, 0)))
                        BustRow.Add(CStr(RangeBust(Idx, 3)))
                        BustRow.Add(CStr(RangeBust(Idx, 4)))
                        BustRow.Add(CStr(RangeBust(Idx, 5)))
                        BustRow.Add(CStr(RangeBust(Idx, 6)))
                        BustRow.Add(CStr(RangeBust(Idx, 7)))
                        BustRow.Add(CStr(RangeBust(Idx, 8)))
                        If RoundsVal > 0 Then
                            ' The occurrence percentage divides by all rounds, including rounds
                            ' with a zero bet.
                            EVTemp = CDec(RangeOccurs(Idx) / RoundsVal * 100)
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        OtherRows(RowNo) = OtherRows(RowNo) & "<td  >" & EVValue.ToString("#0.##") & "%</td>"
                        CountRow.Add(EVValue.ToString("#0.##"))
                        ' Range EV = net win/loss of rounds in that range over their base
                        ' bets.
                        If RangeBets(Idx) > 0 Then
                            ' Range EV uses the base bets of rounds matched to that range.
                            EVTemp = RangeWinLose(Idx) / RangeBets(Idx) * 100
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        OtherRows(RowNo) = OtherRows(RowNo) & "<td  >" & EVValue.ToString("#0.##") & "%</td></tr>"
                        CountRow.Add(EVValue.ToString("#0.##"))
                    End If
                    ' Every range adds its lists when saving, so a list's position gives its
                    ' range.
                    If prrestype = "Save" Then
                        returnresulttable.Add(CountRow)
                        returnresulttable_Buster.Add(BustRow)
                    End If
                Next
                ' The closing tag goes to the next row index.
                RowNo = RowNo + 1
                If prrestype = "Save" Then
                    ' Both lists are saved under this game's head id.
                    saveGameResult.SaveCountResult(returnresulttable, ResultHeadId)
                    saveGameResult.SaveBustCount(returnresulttable_Buster, ResultHeadId)
                End If
                OtherRows(RowNo) = OtherRows(RowNo) & "</table>"
            End If

            ' No bust statistics
            RowColor = 0
            ' The no-bust table appears only under one of the two no-bust game styles.
            If NoBustRule <> "N" Then
                ' The no-bust table opens after the counting rows.
                RowNo = RowNo + 1
                OtherRows(RowNo) = "<table border=1 cellpadding=1  width=100%><tr bgcolor=#F5F5DC><TD colspan=6> <font size=4<b>No Bust </b></font></td> </tr>"
                OtherRows(RowNo) = OtherRows(RowNo) & "<TR bgcolor=#F5F5DC> <td>Player</td><td>Occurs</td> <td>Hands Played </td> <TD colspan=3 >% Occurs</td></tr>"
                ' No-bust pushes are recorded on base slots, so slot numbers divided by 10
                ' give the player.
                For Idx = 1 To 100
                    If NoBustPush(Idx) > 0 Then
                        RowNo = RowNo + 1
                        If RowColor = 0 Then
                            ' The player number is the slot divided by 10.
                            OtherRows(RowNo) = "<TR bgcolor=#F0F8FF> <td>" & CStr(Idx / 10) & " </td>"
                            RowColor = 1
                        Else
                            OtherRows(RowNo) = "<TR bgcolor=#E8E8E8> <td>" & CStr(Idx / 10) & " </td>"
                            RowColor = 0
                        End If
                        OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & CStr(NoBustPush(Idx)) & "</td> "
                        OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & CStr(HandsPlayed(Idx)) & "</td> "
                        ' The percentage is taken over all hands the player settled.
                        If HandsPlayed(Idx) > 0 Then
                            EVTemp = CDec(NoBustPush(Idx) / HandsPlayed(Idx) * 100)
                        Else
                            EVTemp = 0
                        End If
                        EVValue = EVTemp
                        OtherRows(RowNo) = OtherRows(RowNo) & "<TD colspan=3 >" & EVValue.ToString("#0.##") & "%</td></tr>"
                        ' Each listed player adds to the "All" row.
                        NoBustTot = NoBustTot + NoBustPush(Idx)
                        NoBustHands = NoBustHands + HandsPlayed(Idx)
                    End If
                Next
                ' The "All" row appears only when some push occurred.
                If NoBustTot > 0 Then
                    RowNo = RowNo + 1
                    OtherRows(RowNo) = OtherRows(RowNo) & "<TR bgcolor=#F5F5DC> <td>All</td>"
                    OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & CStr(NoBustTot) & "</td> "
                    OtherRows(RowNo) = OtherRows(RowNo) & "<td>" & CStr(NoBustHands) & "</td> "
                    If NoBustHands > 0 Then
                        EVTemp = CDec(NoBustTot / NoBustHands * 100)
                    Else
                        EVTemp = 0
                    End If
                    EVValue = EVTemp
                    OtherRows(RowNo) = OtherRows(RowNo) & "<TD colspan=3 >" & EVValue.ToString("#0.##") & "%</td></tr>"
                End If
                If NoBustRule <> "N" Then OtherRows(RowNo) = OtherRows(RowNo) & "</table>"
            End If

            ' Only the round rows and final rows go into dtRESULT.
            dtRESULT = CreateDataSource(RoundRows, FinalRows, RoundRowMax)

            'Insert data into simulator setting table
            Dim alternateresults As New DataTable
            ' oStrategy reads the alternate record and SaveGresult writes the copy held in
            ' oStrategyObject.
            Dim oStrategy As New StrategyLogic
            Dim oStrategyObject As New DataLayer.StrategyObject
            Dim SaveGresult As New SaveGameResultLogic
            ' The alternate record is looked up by the simulation id.
            alternateresults = oStrategy.Strategy_Fetch_FromAlternateTable(Convert.ToInt32(prfilid))
            ' The first row of the alternate strategy record for this simulation is required.
            ' Blank columns fall back to 60 hands per round and 0 elsewhere.
            oStrategyObject.Simulator_SettingId = Convert.ToInt64(alternateresults.Rows(0)("Settings_ID").ToString())
            ' Each column is read as text; empty text falls back to its default, and any other
            ' text must parse as the target type.
            If alternateresults.Rows(0)("HandsPerRound").ToString() = "" Then
                oStrategyObject.Simulator_Handsperround = 60
            Else
                oStrategyObject.Simulator_Handsperround = Convert.ToInt32(alternateresults.Rows(0)("HandsPerRound").ToString())
            End If
            If alternateresults.Rows(0)("Tips_Per_Hour").ToString() = "" Then
                oStrategyObject.Simulator_Tips_Per_Hour = 0
            Else
                oStrategyObject.Simulator_Tips_Per_Hour = Convert.ToInt64(alternateresults.Rows(0)("Tips_Per_Hour").ToString())
            End If
            If alternateresults.Rows(0)("Expense_Income").ToString() = "" Then
                oStrategyObject.Simulator_Income_Expense = 0
            Else
                oStrategyObject.Simulator_Income_Expense = CDec(Convert.ToDouble(alternateresults.Rows(0)("Expense_Income").ToString()))
            End If
            If alternateresults.Rows(0)("SDEPR").ToString() = "" Then
                oStrategyObject.Simulator_DealerEarningPerRound = 0
            Else
                oStrategyObject.Simulator_DealerEarningPerRound = CDec(Convert.ToDouble(alternateresults.Rows(0)("SDEPR").ToString()))
            End If
            If alternateresults.Rows(0)("PerHour").ToString() = "" Then
                oStrategyObject.Simulator_PerHour = 0
            Else
                oStrategyObject.Simulator_PerHour = CDec(Convert.ToDouble(alternateresults.Rows(0)("PerHour").ToString()))
            End If
            If alternateresults.Rows(0)("PerRound").ToString() = "" Then
                oStrategyObject.Simulator_PerRound = 0
            Else
                oStrategyObject.Simulator_PerRound = CDec(Convert.ToDouble(alternateresults.Rows(0)("PerRound").ToString()))
            End If
            If alternateresults.Rows(0)("PerHand").ToString() = "" Then
                oStrategyObject.Simulator_Perhand = 0
            Else
                oStrategyObject.Simulator_Perhand = CDec(Convert.ToDouble(alternateresults.Rows(0)("PerHand").ToString()))
            End If
            If alternateresults.Rows(0)("TotalRound").ToString() = "" Then
                oStrategyObject.Simulator_TotalRound = 0
            Else
                ' TotalRound is converted to Double, unlike the Decimal fields.
                oStrategyObject.Simulator_TotalRound = Convert.ToDouble(alternateresults.Rows(0)("TotalRound").ToString())
            End If
            If alternateresults.Rows(0)("Simulatednewdealerearningperhour").ToString() = "" Then
                oStrategyObject.Simulator_Simulated_New_Dealer_Earning_Per_Hour = 0
            Else
                oStrategyObject.Simulator_Simulated_New_Dealer_Earning_Per_Hour = CDec(Convert.ToDouble(alternateresults.Rows(0)("Simulatednewdealerearningperhour").ToString()))
            End If
            If alternateresults.Rows(0)("PerHourPerPlayer").ToString() = "" Then
                oStrategyObject.Simulator_Per_Hour_Per_Player = 0
            Else
                oStrategyObject.Simulator_Per_Hour_Per_Player = CDec(Convert.ToDouble(alternateresults.Rows(0)("PerHourPerPlayer").ToString()))
            End If

            ' UpdateValues 3 skips this insert.
            If Not (UpdateValues = 3) Then SaveGresult.InsertAlternateData(oStrategyObject)

            ' With 100 or more games, the stored summary and buster counts are rebuilt after
            ' every 100th game, for example after games 100 and 200 of 250. With fewer games
            ' they are rebuilt once, after the last game.
            If Not (Cntgame < 100) Then
                ' Rebuilds run only at multiples of 100.
                If (GameCnt > 99) Then
                    If (GameCnt Mod 100 = 0) Then
                        ' Fresh logic objects are created for each rebuild.
                        Dim SaveGObj As New SaveGameResultLogic
                        Dim SummeryObj As New SummeryCls
                        Dim BusterObj As New Buster
                        Dim ToptenTable As New DataTable
                        Dim BusterTable As New DataTable
                        ' Both summaries are computed before anything is deleted.
                        Try
                            ToptenTable = SummeryObj.CountTheSummery(prfilid)
                            BusterTable = BusterObj.BusterSummery(prfilid)
                        Catch ex As Exception
                            ' The stored counts stay as they are: the failure reaches the caller.
                            Throw
                        End Try
                        ' The stored counts are deleted only after both summaries succeed.
                        SaveGObj.DeleteRoutineCount(Convert.ToInt64(prfilid))
                        SaveGObj.DeleteBusterCount(Convert.ToInt64(prfilid))
                        ' UpdateValues 3 deletes the counts without reinserting them.
                        If Not (UpdateValues = 3) Then
                            SaveGObj.InsertAlternateRoutineCount(ToptenTable, CLng(prfilid))
                            SaveGObj.InsertAlternateBusterCount(BusterTable, CLng(prfilid))
                        End If
                        ' The games count is updated whatever UpdateValues is.
                        SaveGObj.UpdateNoofGames(CLng(prfilid))
                    End If
                End If
            Else
                ' With fewer than 100 games, the rebuild runs once, after the last game.
                If (GameCnt = Cntgame) Then
                    Dim SaveGObj As New SaveGameResultLogic
                    Dim SummeryObj As New SummeryCls
                    Dim BusterObj As New Buster
                    Dim ToptenTable As New DataTable
                    Dim BusterTable As New DataTable
                    Try
                        ToptenTable = SummeryObj.CountTheSummery(prfilid)
                        BusterTable = BusterObj.BusterSummery(prfilid)
                    Catch ex As Exception
                        ' The stored counts stay as they are: the failure reaches the caller.
                        Throw
                    End Try
                    ' Deletion again follows both successful summaries.
                    SaveGObj.DeleteRoutineCount(Convert.ToInt64(prfilid))
                    SaveGObj.DeleteBusterCount(Convert.ToInt64(prfilid))
                    If Not (UpdateValues = 3) Then
                        SaveGObj.InsertAlternateRoutineCount(ToptenTable, CLng(prfilid))
                        SaveGObj.InsertAlternateBusterCount(BusterTable, Convert.ToInt64(prfilid))
                    End If
                    ' The games count is updated after the single rebuild.
                    SaveGObj.UpdateNoofGames(CLng(prfilid))
                End If
            End If
        Next

    End Sub

End Class
