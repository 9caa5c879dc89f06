Public Class ShuffleTests

    <Fact>
    Public Sub ShuffleKeepsEveryCardOfTheShoe()
        Dim cards(832) As Integer
        Dim results As New Results()
        results.SHUFFLE(cards, Nothing, 0, 2, 0)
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

End Class
