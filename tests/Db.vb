Imports MySql.Data.MySqlClient

''' <summary>Reads and sets rows of the site's database, for what the page itself cannot set.</summary>
Public Module Db
    ''' <summary>
    ''' INVENTORY_DB overrides the default local MariaDB on port 3317.
    ''' </summary>
    Private ReadOnly Connection As String = If(Environment.GetEnvironmentVariable("INVENTORY_DB"), "Server=127.0.0.1;Port=3317;Database=inventory;Uid=inventory;Pwd=inventory;SslMode=None")

    Public Function Scalar(ByVal sql As String, ParamArray ByVal values() As Object) As Object
        Using cnn As New MySqlConnection(Connection)
            cnn.Open()
            Using cmd As New MySqlCommand(sql, cnn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Runs the test with a setting changed, then puts the old value back.</summary>
    Public Sub WithSetting(ByVal table As String, ByVal column As String, ByVal value As Object, ByVal test As Action)
        ' Table and column go into the SQL as text; documenttype is narrowed to row 46, while
        ' other tables are read and updated with no WHERE.
        Dim old As Object = Scalar("SELECT " & column & " FROM " & table & If(table = "documenttype", " WHERE DocumentTypeID = 46", ""))
        Dim update As String = "UPDATE " & table & " SET " & column & " = @p0" & If(table = "documenttype", " WHERE DocumentTypeID = 46", "")
        Scalar(update, value)
        Try
            test()
        Finally
            ' This runs in Finally, so the old value goes back even when an assertion in the test
            ' throws.
            Scalar(update, old)
        End Try
    End Sub

    Public Function Stock(ByVal inventoryID As Integer, ByVal materialID As Integer) As Decimal
        ' A material with no stock row counts as 0.
        Return CDec(If(Scalar("SELECT Qty FROM stock WHERE InventoryID = @p0 AND MaterialID = @p1", inventoryID, materialID), 0D))
    End Function
End Module
