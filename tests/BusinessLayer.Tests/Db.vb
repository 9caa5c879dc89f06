Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>Test helper: plain SQL for checks and for rows that no library call writes.</summary>
Friend Module Db

    ' Mono's System.Web swaps in its own configuration system, once, when the library first
    ' HTML-encodes; outside a web host that system reads the test host's config instead of this
    ' one. The swap is made here at once and undone, so the library keeps reading this config.
    Sub New()
        Dim field = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Dim unused = ConfigurationManager.AppSettings("BlackJackConnection")
        Dim own = field.GetValue(Nothing)
        Web.HttpUtility.HtmlEncode("")
        field.SetValue(Nothing, own)
    End Sub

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
