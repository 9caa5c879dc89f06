' Keeps a card shoe as a 1-based array of card values, with ace as 1 and tens and faces all as 10,
' and shuffles it in place. It also places forced cards at the top of the shoe, applies a counting
' method's weights to a running count, and turns result arrays into a string or single-column
' DataViews for display. ShuffleAgain ties the shoe parts together: it takes a seed from the old
' shoe and calls SHUFFLE. It then moves forced values into the first 20 places and can render the
' shoe with showcardsaftershuffle. Callers keep the shoe, ShuffleSeed, CardPos and the count state
' between calls; these are passed ByRef or as arrays.
Imports System
Imports DataLayer
Imports System.Text
Imports System.Collections
Imports System.Data

Partial Public Class Results

    ''' <summary>
    ''' Works in place on Cards(1) to Cards(deckno*52) and leaves index 0 unused. It rebuilds the
    ''' shoe if needed, then runs four swap passes: random, clock-based, fixed-step and mirror.
    ''' shuffleno only shifts the random positions.
    ''' </summary>
    Public Sub SHUFFLE(ByVal Cards, ByVal Display, ByVal roundplaying, ByVal deckno, ByVal shuffleno)

        ' declare variables
        Dim N1, N2 As Integer
        Dim Sfrom, Sto, Sx, I As Integer
        Dim N, I2, Card As Integer


        ' now execute process

        '----------------------------------------------------
        ' Random shuffle 1 - 3*DeckNo deck
        ' into the original order  
        '----------------------------------------------------

        Dim r As New Random   ' create new randomize object

        ' shuffling process
        Dim cardcount As Integer = deckno * 52

        '--------------------- if card shoe not all there------------------- re - create cards ------------

        ' take the total of all the cards then make sure that the cards are the original card numbers follow

        Dim cardtotal As Integer = 0
        Dim r1, rx As Integer

        ' Each deck adds up to 4 × (1+2+…+9+10+10+10+10) = 340, so two decks must total 680. On
        ' round 0, or with any other total, the shoe is rebuilt in rank order before shuffling.
        If roundplaying > 0 Then
            r1 = cardcount
            For rx = 1 To r1
                cardtotal = cardtotal + Cards(rx)

            Next
        End If

        Card = 0

        If roundplaying = 0 Or cardtotal <> (deckno * 340) Then 'not enough cards

            ' if not enough cards, reset them all

            r1 = deckno * 4
            For rx = 1 To r1
                For I2 = 1 To 13
                    Card = Card + 1
                    Cards(Card) = I2
                    ' Ranks 11 to 13 are stored as 10, so every ten-value card is the same number.
                    If I2 > 10 Then Cards(Card) = 10
                Next I2
            Next rx


        End If

        ' shuffle cards to get original random pack

        N = deckno * 52 * 3

        For I = 1 To N

            ' Random.Next excludes its upper bound, so each draw is 1 to deckno*52-1 before the
            ' offset.
            N1 = r.Next(1, deckno * 52)
            N2 = r.Next(1, deckno * 52)


            ' Example with one deck and shuffleno 5: N1 = 50 becomes 55, which is over 52, so it
            ' becomes 47. N2 = 3 becomes -2, which is below 0, so it becomes 57.
            N1 = N1 + shuffleno
            N2 = N2 - shuffleno
            If N1 > deckno * 52 Then N1 = (deckno * 52) - shuffleno

            If N2 < 0 Then N2 = (deckno * 52) + shuffleno

            ' Any equal or out-of-range pair, such as N2 = 57 above or N2 = 0 when the draw equals
            ' shuffleno, swaps the first and last cards instead.
            If N1 = N2 Or N1 > deckno * 52 Or N1 < 1 Or N2 > deckno * 52 Or N2 < 1 Then


                N1 = 1
                N2 = deckno * 52


            End If

            Sx = Cards(N1)
            Cards(N1) = Cards(N2)
            Cards(N2) = Sx

        Next

        ' use time of day for
        ' another random shuffle 1 - DeckNo deck

        Sfrom = Now.Second
        Sto = Now.Minute

        For I = 1 To cardcount

            ' Sfrom keeps adding the previous Sto, and Sto is set to I. Once Sfrom passes the shoe
            ' size it is divided by 43 and rounded to an Integer: 60 gives 1, and 100 gives 2.
            Sfrom = Sfrom + Sto
            If Sfrom > (deckno * 52) Then Sfrom = Sfrom / 43
            Sto = I
            If Sfrom = Sto Or Sfrom > deckno * 52 Or Sfrom < 1 Or Sto > deckno * 52 Or Sto < 1 Then
                Sfrom = 1
                Sto = deckno * 52
            End If
            Sx = Cards(Sfrom)
            Cards(Sfrom) = Cards(Sto)
            Cards(Sto) = Sx

        Next

        ' another shuffle
        For I = 1 To cardcount

            ' Sto still holds deckno*52 from the previous loop, so the value that counts is I*3,
            ' swapped with the last place. With one deck, I = 1 to 17 swap places 3, 6, … 51 with
            ' 52. After that, every pass falls back to swapping 1 and 52.
            Sfrom = I * 7
            Sfrom = I * 3
            If Sfrom = Sto Or Sfrom > deckno * 52 Or Sfrom < 1 Or Sto > deckno * 52 Or Sto < 1 Then
                Sfrom = 1
                Sto = deckno * 52
            End If
            Sx = Cards(Sfrom)
            Cards(Sfrom) = Cards(Sto)
            Cards(Sto) = Sx

        Next

        ' first and last
        Sto = deckno * 52

        For I = 1 To cardcount / 2
            Sto = Sto - 1

            If I = 0 Or Sto = 0 Then I = 1 : Sto = deckno * 52

            If Sto = I Or I > deckno * 52 Or Sto > deckno * 52 Then I = 1 : Sto = deckno * 52
            Sx = Cards(I)
            Cards(I) = Cards(Sto)
            Cards(Sto) = Sx

        Next

        cardtotal = 0

    End Sub

    ''' <summary>
    ''' Shuffles the shoe: for a game's first shoe, at the shuffle point between rounds, and
    ''' whenever a deal reaches the shoe's last place, which is not dealt (no true count can be
    ''' taken with no cards left); the deal then goes on from the top of the new shoe.
    ''' </summary>
    Private Sub ShuffleAgain(ByVal ShuffleCards() As Integer, ByVal DisplayRound As Char, ByVal RoundNo As Long, ByVal CardDivide As Integer, ByRef ShuffleSeed As Long, ByVal Forcecode() As Char, ByVal ShowCard As Char, ByRef ShuffleCardsText As String, ByRef RunningCount As Decimal, ByVal cntmethodNameV() As String, ByRef ShowShuffleFlag As Char, ByRef CardPos As Integer, ByVal TcCntA23() As Long)
        Dim Idx, J, TempInt, ForcedCard, SwapCard As Integer
        Dim ForceCardStr As String
        ' The seed is taken from places 3 and 7 of the shoe before it is shuffled. It is kept in
        ' ByRef across calls, and once it grows past 30 it is replaced by a single card value.
        ShuffleSeed = ShuffleSeed + ShuffleCards(3)
        If ShuffleSeed > 30 Then ShuffleSeed = ShuffleCards(7)
        ' When RoundNo is 0, SHUFFLE rebuilds the shoe before shuffling.
        SHUFFLE(ShuffleCards, DisplayRound, RoundNo, CardDivide, ShuffleSeed)
        ' After a shuffle the forced cards are placed again, the running count
        ' returns to the method's starting value and no card counts as dealt for A23.
        ' The shuffle row is then shown again with the next displayed round.
        CardPos = 1
        Array.Clear(TcCntA23, 0, TcCntA23.Length)
        ' Forcecode(1 to 20) names the value wanted at each of the first 20 places, which are
        ' dealt first because CardPos is reset to 1. "J" means 10 and "A" means 1. Any other
        ' character must be a digit or Convert.ToInt32 throws, and "0" leaves that place as
        ' shuffled.
        For Idx = 1 To 20
            If Forcecode(Idx) = "J" Then
                ForcedCard = 10
            ElseIf Forcecode(Idx) = "A" Then
                ForcedCard = 1
            Else
                ForceCardStr = CStr(Forcecode(Idx))
                ForcedCard = Convert.ToInt32(ForceCardStr)
            End If
            If ForcedCard > 0 And Not (ShuffleCards(Idx) = ForcedCard) Then
                ' The first hit, scanning down, pulls the value into place Idx. If place 1 holds
                ' the value, it comes from the last place when that holds it too, and otherwise
                ' from place 1. Without a hit at place 1, it comes from the highest place holding
                ' it. Later hits swap equal values, so they leave the shoe unchanged.
                For J = CardDivide * 52 To 1 Step -1
                    If ShuffleCards(J) = ForcedCard Or ShuffleCards(1) = ForcedCard Then
                        If ShuffleCards(J) = ForcedCard Then
                            TempInt = J
                        Else
                            TempInt = 1
                        End If
                        SwapCard = ShuffleCards(Idx)
                        ShuffleCards(Idx) = ForcedCard
                        ShuffleCards(TempInt) = SwapCard
                    End If
                Next
            End If
        Next
        If ShowCard = "Y" Then ShuffleCardsText = CStr(showcardsaftershuffle(CardDivide, ShuffleCards))
        RunningCount = CDec(cntmethodNameV(11))
        ShowShuffleFlag = "Y"c
    End Sub

    ''' <summary>
    ''' Lists every card value followed by a comma and adds an HTML "&lt;br&gt;" after every 45th
    ''' card. For 104 cards, breaks follow cards 45 and 90.
    ''' </summary>
    Function showcardsaftershuffle(ByVal deckno, ByVal cards)

        'let's see where the cards are now


        Dim I3 As Integer
        Dim R3 As Integer
        Dim saveCARDS As String

        R3 = deckno * 52

        For I3 = 1 To R3

            saveCARDS = saveCARDS + cards(I3).ToString + ","

            ' The loop bound was fixed when the loop began, so reusing R3 here does not shorten
            ' the loop.
            R3 = I3 Mod 45

            If R3 = 0 Then saveCARDS = saveCARDS + "<br>"

        Next

        Return saveCARDS

    End Function

    ''' <summary>
    ''' Adds the weight for card values 1 to 10 from CntmethodNameV(value) and returns the new
    ''' count. Any other value returns the count unchanged.
    ''' </summary>
    Function calccardcounter(ByVal card1, ByVal cardcounter, ByVal CntmethodNameV)

        Select Case card1

            Case 1
                ' Only the whole part of the weight before "." is used. "-1.00" subtracts 1, "1.0"
                ' adds 1, and "-0.5" subtracts 0. A weight with no "." gives Substring a negative
                ' length and throws.
                If CntmethodNameV(1).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(1).ToString().Substring(1, CntmethodNameV(1).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(1).ToString().Substring(0, CntmethodNameV(1).ToString().IndexOf(".")))
                End If
            Case 10
                If CntmethodNameV(10).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(10).ToString().Substring(1, CntmethodNameV(10).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(10).ToString().Substring(0, CntmethodNameV(10).ToString().IndexOf(".")))
                End If
            Case 2
                If CntmethodNameV(2).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(2).ToString().Substring(1, CntmethodNameV(2).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(2).ToString().Substring(0, CntmethodNameV(2).ToString().IndexOf(".")))
                End If
            Case 3
                If CntmethodNameV(3).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(3).ToString().Substring(1, CntmethodNameV(3).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(3).ToString().Substring(0, CntmethodNameV(3).ToString().IndexOf(".")))
                End If
            Case 4
                If CntmethodNameV(4).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(4).ToString().Substring(1, CntmethodNameV(4).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(4).ToString().Substring(0, CntmethodNameV(4).ToString().IndexOf(".")))
                End If
            Case 5
                If CntmethodNameV(5).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(5).ToString().Substring(1, CntmethodNameV(5).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(5).ToString().Substring(0, CntmethodNameV(5).ToString().IndexOf(".")))
                End If
            Case 6
                If CntmethodNameV(6).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(6).ToString().Substring(1, CntmethodNameV(6).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(6).ToString().Substring(0, CntmethodNameV(6).ToString().IndexOf(".")))
                End If
            Case 7
                If CntmethodNameV(7).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(7).ToString().Substring(1, CntmethodNameV(7).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(7).ToString().Substring(0, CntmethodNameV(7).ToString().IndexOf(".")))
                End If
            Case 8
                If CntmethodNameV(8).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(8).ToString().Substring(1, CntmethodNameV(8).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(8).ToString().Substring(0, CntmethodNameV(8).ToString().IndexOf(".")))
                End If
            Case 9
                If CntmethodNameV(9).ToString.Substring(0, 1) = "-" Then
                    cardcounter = cardcounter - Convert.ToInt32(CntmethodNameV(9).ToString().Substring(1, CntmethodNameV(9).ToString().IndexOf(".") - 1))
                Else
                    cardcounter = cardcounter + Convert.ToInt32(CntmethodNameV(9).ToString().Substring(0, CntmethodNameV(9).ToString().IndexOf(".")))
                End If
        End Select


        Return cardcounter

    End Function

    ''' <summary>
    ''' Joins columns 1 to 10 of each round row without separators, then the final-result rows. The
    ''' round rows stop at the first row whose first column is blank or Nothing, and never go past
    ''' maxDisplayResults - 100.
    ''' </summary>
    Public Function CreateDataSource(ByVal DisplayResultsCards, ByVal FinalResults, ByVal maxDisplayResults) As String

        Dim str As StringBuilder = New StringBuilder
        Dim io, io2 As Integer
        Dim stx As String

        ' Rows 1 to maxDisplayResults - 100 are read. With maxDisplayResults = 600, at most 500
        ' round rows are joined.
        For io = 1 To maxDisplayResults - 100

            If DisplayResultsCards(io, 1) > " " Then
                For io2 = 1 To 10
                    str.Append(DisplayResultsCards(io, io2))
                Next io2
            Else
                ' Moving io past the bound ends the loop at the next Next, so the round rows stop
                ' at the first blank row.
                io = maxDisplayResults + 1

            End If


        Next

        ' Final rows are read from row 1 to the last row. Row 0 and column 0 are skipped here, as
        ' in the round rows.
        For io = 1 To UBound(FinalResults, 1)
            For io2 = 1 To 10
                str.Append(FinalResults(io, io2))
            Next io2
        Next

        stx = str.ToString()

        Return stx

    End Function

    ' use this function for single card splits

    Public Function CreateDataSourceSplit(ByVal DisplaySplit) As ICollection

        Dim datainfo2 As DataTable
        Dim dr2 As DataRow
        Dim io, maxsplitcombo As Integer

        maxsplitcombo = 110

        datainfo2 = New DataTable

        datainfo2.Columns.Add(New DataColumn("SplitStatDisplay", GetType(String)))

        ' Reads DisplaySplit(0) to DisplaySplit(110), one row per entry, and stops at the first
        ' entry that does not compare above a space. The DataView returned can be bound directly
        ' as an ICollection.
        For io = 0 To maxsplitcombo

            If DisplaySplit(io) > " " Then

                dr2 = datainfo2.NewRow
                dr2(0) = DisplaySplit(io)
                datainfo2.Rows.Add(dr2)

            Else
                io = maxsplitcombo + 1  'end loop 
            End If
        Next

        Return New DataView(datainfo2)

    End Function

    ' use this function for double card splits

    Public Function CreateDataSourceDouble(ByVal DisplayDouble) As ICollection

        Dim datainfo2 As DataTable
        Dim dr2 As DataRow
        Dim io, maxdoublecombo As Integer

        maxdoublecombo = 120

        datainfo2 = New DataTable

        datainfo2.Columns.Add(New DataColumn("DoubleStatDisplay", GetType(String)))

        ' Works the same way as the split table, but over DisplayDouble(0) to DisplayDouble(120).
        For io = 0 To maxdoublecombo

            If DisplayDouble(io) > " " Then

                dr2 = datainfo2.NewRow
                dr2(0) = DisplayDouble(io)
                datainfo2.Rows.Add(dr2)

            Else
                io = maxdoublecombo + 1  'end loop 
            End If
        Next

        Return New DataView(datainfo2)

    End Function

    Public Function CreateDataSourceDoubleS(ByVal DisplayDoubleS) As ICollection

        Dim datainfo2 As DataTable
        Dim dr2 As DataRow
        Dim io, maxdoublecombo As Integer

        maxdoublecombo = 90

        datainfo2 = New DataTable

        datainfo2.Columns.Add(New DataColumn("DoubleSStatDisplay", GetType(String)))

        ' Works the same way over DisplayDoubleS(0) to DisplayDoubleS(90), so at most 91 rows are
        ' returned.
        For io = 0 To maxdoublecombo

            If DisplayDoubleS(io) > " " Then

                dr2 = datainfo2.NewRow
                dr2(0) = DisplayDoubleS(io)
                datainfo2.Rows.Add(dr2)

            Else
                io = maxdoublecombo + 1  'end loop 
            End If
        Next

        Return New DataView(datainfo2)

    End Function

End Class
