''' <summary>
''' Sums the bust counts of every saved result of one settings id, range by range, the way
''' SummeryCls.CountTheSummery sums the count ranges. The first save that has bust rows gives
''' the layout; a row of a later save adds to the row with the same Bust_From and Bust_To, or is
''' added as a row of its own when no save before it met that range.
''' </summary>
Public Class Buster

    Private ReadOnly SumColumns() As String = {"No_Bust", "Bust_3", "Bust_4", "Bust_5", "Bust_6", "Bust_7", "Bust_8"}

    Public Function BusterSummery(ByVal settingsId As String) As DataTable
        Dim lgc As New SaveGameResultLogic
        Dim summary As DataTable = Nothing
        For Each save As DataRow In lgc.FetchAllResult_BySettingId(settingsId).Rows
            Dim busts As DataTable = lgc.FetchResult_ForBusterWithCount_ForSummeryOfCount(Convert.ToString(save("Save_ID")))
            If summary Is Nothing Then
                If busts.Rows.Count > 0 Then summary = busts.Copy()
                Continue For
            End If
            For Each row As DataRow In busts.Rows
                Dim met As Boolean = False
                For Each total As DataRow In summary.Rows
                    If Convert.ToDouble(total("Bust_From")) = Convert.ToDouble(row("Bust_From")) AndAlso
                       Convert.ToDouble(total("Bust_To")) = Convert.ToDouble(row("Bust_To")) Then
                        For Each name As String In SumColumns
                            total(name) = Convert.ToInt64(total(name)) + Convert.ToInt64(row(name))
                        Next
                        met = True
                    End If
                Next
                If Not met Then summary.ImportRow(row)
            Next
        Next
        If summary Is Nothing Then summary = New DataTable()
        Return summary
    End Function

End Class
