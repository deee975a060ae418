' Stand-in for the maker's POSMySQL library (POSMySQL.POSControl), which cannot be had:
' the database connection, the query helper and the number formats, on MariaDB.
Namespace POSMySQL.POSControl

    Public Class CDBUtil
        ''' <summary>An open connection to the database named Inventory in web.config.</summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("Inventory").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Return List(sql, cnn, New MySqlParameter() {})
        End Function

        ''' <summary>The rows of a query whose values come in as parameters.</summary>
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray params() As MySqlParameter) As DataTable
            Dim table As New DataTable
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.Parameters.AddRange(params)
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function

        ''' <summary>Runs a statement with parameters and returns the last inserted id.</summary>
        Public Function Execute(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray params() As MySqlParameter) As Long
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.Parameters.AddRange(params)
                cmd.ExecuteNonQuery()
                Return cmd.LastInsertedId
            End Using
        End Function
    End Class

    Public Class FormatClass
        Public CurrencyFormat As String = "#,##0.00"
        Public MaterialQtyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction
        ''' <summary>Fills both formats from the digits kept in table property.</summary>
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            Dim table As DataTable = New CDBUtil().List("SELECT CurrencyDigits, QtyDigits FROM property", cnn)
            If table.Rows.Count = 0 Then Exit Sub
            formatObject.CurrencyFormat = NumberFormat(CInt(table.Rows(0)("CurrencyDigits")))
            formatObject.MaterialQtyFormat = NumberFormat(CInt(table.Rows(0)("QtyDigits")))
        End Sub

        Private Function NumberFormat(ByVal digits As Integer) As String
            If digits <= 0 Then Return "#,##0"
            Return "#,##0." & New String("0"c, digits)
        End Function
    End Class

End Namespace
