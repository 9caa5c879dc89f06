Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class Results

    ''' <summary>
    ''' Builds a one-column view of the hit lines, in source order. The argument is untyped, so
    ''' it is indexed late-bound and must hold at least 271 entries unless an earlier entry ends
    ''' the list.
    ''' </summary>
    Public Function CreateDataSourceHit(ByVal DisplayHitStand) As System.Collections.ICollection

        Dim intCt As Integer
        ' Bound is inclusive, so 0 To 270 reads up to 271 entries.
        Dim intRows As Integer = 270
        Dim dTable As DataTable
        Dim dRow As DataRow

        'We define a table.
        dTable = New DataTable

        'We create the columns 
        dTable.Columns.Add(New DataColumn("HitStatDisplay", GetType(String)))

        'We create the rows to populate the table.
        For intCt = 0 To intRows

            'If we have something to add then add it
            If DisplayHitStand(intCt) > " " Then

                'Create a new row
                dRow = dTable.NewRow()

                'Put the Data in the row
                dRow(0) = DisplayHitStand(intCt)

                'Add the row to the table.
                dTable.Rows.Add(dRow)

            Else 'Otherwsie break out of the for loop

                ' Setting the counter past the bound makes Next leave the loop, so nothing
                ' after the first entry not greater than " " is shown.
                intCt = intRows + 1

            End If

        Next intCt

        ' Create a Dataview from the DataTable.
        Dim dv As DataView
        dv = New DataView(dTable)
        Return dv

    End Function


    ''' <summary>
    ''' Same as CreateDataSourceHit, but reads up to 301 entries (0 To 300).
    ''' </summary>
    Public Function CreateDataSourceMisc(ByVal DisplayMisc) As System.Collections.ICollection

        Dim intCt As Integer
        Dim intRows As Integer = 300
        Dim dTable As DataTable
        Dim dRow As DataRow

        'We define a table.
        dTable = New DataTable

        'We create the columns 
        dTable.Columns.Add(New DataColumn("MiscStatDisplay", GetType(String)))

        'We create the rows to populate the table.
        For intCt = 0 To intRows

            'If we have something to add then add it
            If DisplayMisc(intCt) > " " Then

                'Create a new row
                dRow = dTable.NewRow()

                'Put the Data in the row
                dRow(0) = DisplayMisc(intCt)

                'Add the row to the table.
                dTable.Rows.Add(dRow)

            Else 'Otherwsie break out of the for loop

                ' Ends the loop at the first entry not greater than " ".
                intCt = intRows + 1

            End If

        Next intCt

        ' Create a Dataview from the DataTable.
        Dim dv As DataView
        dv = New DataView(dTable)
        Return dv

    End Function

    Private Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

End Class
