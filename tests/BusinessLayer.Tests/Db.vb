Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>Test helper: plain SQL for checks and for rows that no library call writes.</summary>
Friend Module Db

    Friend Function Scalar(ByVal sql As String, ParamArray values() As Object) As Object
        Using con As New SqlConnection(ConfigurationManager.AppSettings("BlackJackConnection")), cmd As New SqlCommand(sql, con)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            con.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Module
