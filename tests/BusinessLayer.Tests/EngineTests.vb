''' <summary>The parts of the engine that need no database.</summary>
Public Class EngineTests

    <Fact>
    Public Sub ShuffleKeepsEveryCardOfTheShoe()
        ' Slots 1 to 104 must come back holding two full decks, and slot 105 staying 0 shows that
        ' the shuffle writes no further than that.
        Dim cards(832) As Integer
        Dim results As New Results()
        results.SHUFFLE(cards, Nothing, 0, 2, 0)
        ' Counts are indexed by card value, with every ten-valued card counted as 10, so two decks
        ' give 8 of each value from 1 to 9 and 32 tens.
        Dim counts(10) As Integer
        For i = 1 To 104
            counts(cards(i)) += 1
        Next
        For value = 1 To 9
            Assert.Equal(8, counts(value))
        Next
        Assert.Equal(32, counts(10))
        Assert.Equal(0, cards(105))
    End Sub

    <Fact>
    Public Sub CardCounterAddsTheWholeWeightOfEachCard()
        ' Name, then the weights of ace, 2 ... 9, ten, then the starting count.
        Dim method = "Test,-1.0,2.0,1.0,1.0,-3.5,1.0,0.0,0.0,0.0,-2.0,0".Split(","c)
        Dim results As New Results()
        Assert.Equal(2, CInt(results.calccardcounter(2, 0, method)))
        Assert.Equal(-3, CInt(results.calccardcounter(5, 0, method)))
        Assert.Equal(-1, CInt(results.calccardcounter(1, 0, method)))
        Assert.Equal(1, CInt(results.calccardcounter(10, 3, method)))
        Assert.Equal(4, CInt(results.calccardcounter(11, 4, method)))
    End Sub

    <Fact>
    Public Sub DataSourceJoinsTheRoundRowsThenTheFinalRows()
        Dim rounds(20, 10) As String
        Dim finals(3, 10) As String
        rounds(1, 1) = "<tr>" : rounds(1, 9) = "<td>a</td>" : rounds(1, 10) = "</tr>"
        rounds(2, 1) = "<tr>" : rounds(2, 2) = "<td>b</td></tr>"
        ' Row 4 comes after the empty row 3 and is missing from the expected text, while the final
        ' rows are read past their empty row 2.
        rounds(4, 1) = "<tr>never</tr>"
        finals(1, 1) = "<table>" : finals(3, 10) = "</table>"
        Assert.Equal("<tr><td>a</td></tr><tr><td>b</td></tr><table></table>", New Results().CreateDataSource(rounds, finals, 120))
    End Sub

End Class
