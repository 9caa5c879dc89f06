Imports System.Collections.Generic
Imports System.Text.RegularExpressions

''' <summary>
''' The rules of the engine, one round of one player with the deal forced: the shoe positions
''' are dealt player, dealer's up card, player, hole card, then the draws in order.
''' </summary>
Public Class RuleTests

    Private Shared ReadOnly SettingsId As Integer = Game.NewSettings("rules")

    ''' <summary>Plays the forced round; returns the player's result and the tables.</summary>
    Private Shared Function Round(ByVal cards As String, ByVal ParamArray changes() As Object) As (Result As Decimal, Html As String)
        Dim rule = Game.Rules()
        rule("PSimID") = SettingsId
        rule("PRounds") = 1L
        rule("PPlayerCnt") = 1
        rule("PCodeCnt") = "N"c
        rule("PForceCode") = "00" & cards.PadRight(19, "0"c)
        For i = 0 To changes.Length - 1 Step 2
            rule(CStr(changes(i))) = changes(i + 1)
        Next
        Dim html = Game.Play(rule)
        Dim result = Regex.Match(html, "<tr  bgcolor=#F0F8FF><td>1</td><td><b>(-?[\d,]+)</b>").Groups(1).Value
        Return (Decimal.Parse(result), html)
    End Function

    <Fact>
    Public Sub DealerHitsSoft17OnlyWhenTheRuleSaysSo()
        ' Player 10,8 stands; dealer 6,A is soft 17 and would draw a 4.
        Assert.Equal(10D, Round("J68A4", "PDLRHitSoft17", "N"c).Result)
        Assert.Equal(-10D, Round("J68A4", "PDLRHitSoft17", "Y"c).Result)
    End Sub

    <Fact>
    Public Sub TheTenOfThe20CardListIsForced()
        ' Player 10,10 against the dealer's 9,8.
        Dim ten = New StrategyLogic().Strategy_Fetch_From20Cards().Select("Card_Name = '10'")(0)("Card_Code")
        Assert.Equal(10D, Round(ten & "9" & ten & "8").Result)
    End Sub

    <Fact>
    Public Sub BlackjackPaysThePayout()
        Assert.Equal(15D, Round("A9J8").Result)
        Assert.Equal(12D, Round("A9J8", "PBJpay", 1.2D).Result)
    End Sub

    <Fact>
    Public Sub PairsSplitUpToTheMaximum()
        ' Eights against a 6, and more eights to come.
        Dim hands = Function(html As String) Regex.Matches(html, "Split 8 On 6").Count
        Dim twoHands = Round("868J88888888", "PMaxSplit", 2, "PMaxSplita", 4).Html
        Dim fourHands = Round("868J88888888", "PMaxSplit", 4, "PMaxSplita", 4).Html
        Assert.True(hands(fourHands) > hands(twoHands))
        Assert.Equal(2, Regex.Matches(twoHands, "<tr bgcolor=#F0F8FF><td>(Split )?1").Count)
        Assert.Equal(4, Regex.Matches(fourHands, "<tr bgcolor=#F0F8FF><td>(Split )?1").Count)
    End Sub

    <Fact>
    Public Sub DoubleAfterSplitOnlyWhenAllowed()
        ' Eights split against a 6; the first hand draws a 3 and holds 11.
        Assert.Contains("Double  11 On 6", Round("868J3J7", "PDoubleAftSplit", "Y"c, "PMaxSplit", 2).Html)
        Assert.DoesNotContain("Double  11 On 6", Round("868J3J7", "PDoubleAftSplit", "N"c, "PMaxSplit", 2).Html)
    End Sub

    <Fact>
    Public Sub TheHandsOfASplitExtendOneStreak()
        ' Eights split against the dealer's 19 both lose; against a 6 that busts both win.
        Assert.Contains("<td>L2</td>", Round("8J89JJ").Html)
        Assert.Contains("<td>W2</td>", Round("868JJJJ").Html)
    End Sub

    <Fact>
    Public Sub TheA23CountTakesTheCardsDealtSinceTheShuffle()
        ' Round 1 deals an ace and three other cards of 6 decks; round 2 then expects
        ' 4 * 6 * 4 / 312 aces, has seen 1, and has 6 * 308 / 312 decks left.
        Dim html = Round("A9J8", "PRounds", 2L, "PCodeCnt", "T"c, "PAOr23", "A").Html
        Assert.Contains("<b>A23:</b>-0.12&nbsp;", html)
        Assert.Contains("<b>Deck remaining:<b>5.92<", html)
    End Sub

    <Fact>
    Public Sub SurrenderLosesHalf()
        ' Hard 16 against a ten; the next card would bust it.
        Assert.Equal(-5D, Round("JJ67J", "PSrndOptions", "T"c).Result)
        Assert.Equal(-10D, Round("JJ67J", "PSrndOptions", "N"c).Result)
    End Sub

    <Fact>
    Public Sub EvenMoneyAndInsuranceAgainstAnAce()
        ' Blackjack against an ace without a dealer blackjack: even money pays 1 to 1.
        Assert.Equal(10D, Round("AAJ9", "PEvenMoney", "A").Result)
        Assert.Equal(15D, Round("AAJ9", "PEvenMoney", "N").Result)
        ' 19 against a dealer blackjack: insurance makes up for the lost bet.
        Assert.Equal(-10D, Round("JA9J", "PInsurance", "N").Result)
        Assert.Equal(0D, Round("JA9J", "PInsurance", "A").Result)
    End Sub

End Class
