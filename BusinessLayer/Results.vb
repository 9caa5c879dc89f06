' Adds a parameterless constructor, with no setup, to the partial Results class.
#Region "Usings"

Imports BusinessLayer
Imports DataLayer

#End Region

Partial Public Class Results

    Public Sub New()
        ' no implementation
    End Sub

End Class
