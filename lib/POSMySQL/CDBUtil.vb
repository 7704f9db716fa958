Namespace POSMySQL.POSControl

    ''' <summary>Opens the inventory database and reads rows from it.</summary>
    Public Class CDBUtil

        ''' <summary>An open connection built from the connection string "Inventory" in Web.config.</summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("Inventory").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ''' <summary>The rows of a query; values go in as parameters (@p0, @p1, ...).</summary>
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using cmd As New MySqlCommand(sql, cnn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function

    End Class

    ''' <summary>Number formats of the inventory screens (.NET numeric format strings).</summary>
    Public Class FormatClass
        Public MaterialQtyFormat As String = "#,##0.00"
        Public CurrencyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction

        ''' <summary>Fills the formats from the settings MaterialQtyFormat and CurrencyFormat.</summary>
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            Dim table As DataTable = New CDBUtil().List("select SettingName, SettingValue from setting where SettingName in ('MaterialQtyFormat', 'CurrencyFormat')", cnn)
            For Each row As DataRow In table.Rows
                If row("SettingName") = "MaterialQtyFormat" Then
                    formatObject.MaterialQtyFormat = row("SettingValue")
                Else
                    formatObject.CurrencyFormat = row("SettingValue")
                End If
            Next
        End Sub

    End Class

End Namespace
