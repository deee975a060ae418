' Stand-in for the maker's ClsWebInventory library, which cannot be had: texts, statuses, date
' lists, inventories, settings, staff and stock on hand, read from MariaDB.
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule

Namespace ClsWebInventory

    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    Public Class PropertyValue_Data
        Public PrintDefaultCystalOrPrintOtherCystal As Integer
    End Class

    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    Public Class InventoryUtil
        ''' <summary>The entry's text, or defaultText when the list has no such entry or it is empty.</summary>
        Public Shared Function GetLangText(ByVal list As List(Of pRoMiSeLanguage.Language_Data), ByVal index As Integer, ByVal defaultText As String) As String
            If index < 0 OrElse index >= list.Count OrElse list(index).Lang = "" Then Return defaultText
            Return list(index).Lang
        End Function
    End Class

    Public Class Documents
        ''' <summary>Client script that disables the button once it is clicked.</summary>
        Public Shared Sub ClickOnceButton(ByVal page As Page, ByVal button As HtmlButton)
            button.Attributes("onclick") = "this.disabled=true;"
        End Sub

        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim names As New Dictionary(Of eDocumentStatus, String())From {
                {eDocumentStatus.Construct, {"กำลังสร้าง", "Working"}},
                {eDocumentStatus.WaitForApprove, {"รออนุมัติ", "Wait for approve"}},
                {eDocumentStatus.Approved, {"อนุมัติแล้ว", "Approved"}},
                {eDocumentStatus.Cancel, {"ยกเลิก", "Cancelled"}},
                {eDocumentStatus.Deleted, {"ลบแล้ว", "Deleted"}},
                {eDocumentStatus.Waste2, {"ตัดเสีย", "Waste"}}}
            Return (From n In names Select New ListItem_Data With {.Value = n.Key, .Text = n.Value(If(langID = 1, 0, 1))}).ToList()
        End Function

        ''' <summary>The material's stock on hand in that inventory, in small units.</summary>
        Public Shared Function CreateDummyCurrentStockByMaterial(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal fromDate As DateTime, ByVal toDate As DateTime, ByVal shopID As Integer, ByVal materialID As Integer) As DataTable
            Return db.List("SELECT MaterialID AS productid, Qty AS qty FROM stock WHERE InventoryID = @shop AND MaterialID = @material", cnn,
                           New MySqlParameter("@shop", shopID), New MySqlParameter("@material", materialID))
        End Function
    End Class

    Public Class Shops
        Public Shared Function InventoryDefault(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef shops As List(Of Shop_Data), ByRef err As String) As Boolean
            shops = ToShopList(RoleInventories(db, cnn, staffRoleID))
            Return True
        End Function

        Public Shared Function GetInventoryView(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            Return ToShopList(OtherInventories(db, cnn, 0))
        End Function

        ''' <summary>Every inventory but the source.</summary>
        Public Shared Function GetToInventoryView(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal fromInvID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            Return ToShopList(OtherInventories(db, cnn, fromInvID))
        End Function

        Public Shared Function GetPropertyValue(ByVal db As CDBUtil, ByVal cnn As MySqlConnection) As PropertyValue_Data
            Dim table As DataTable = db.List("SELECT PrintDefaultCystalOrPrintOtherCystal FROM property", cnn)
            Dim data As New PropertyValue_Data
            If table.Rows.Count > 0 Then data.PrintDefaultCystalOrPrintOtherCystal = CInt(table.Rows(0)(0))
            Return data
        End Function

        Friend Shared Function RoleInventories(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffRoleID As Integer) As DataTable
            Return db.List("SELECT i.InventoryID, i.InventoryName FROM inventory i JOIN staffroleinventory r ON r.InventoryID = i.InventoryID WHERE r.StaffRoleID = @role ORDER BY i.InventoryID", cnn,
                           New MySqlParameter("@role", staffRoleID))
        End Function

        Friend Shared Function OtherInventories(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal fromInvID As Integer) As DataTable
            Return db.List("SELECT InventoryID, InventoryName FROM inventory WHERE InventoryID <> @from ORDER BY InventoryID", cnn,
                           New MySqlParameter("@from", fromInvID))
        End Function

        Private Shared Function ToShopList(ByVal table As DataTable) As List(Of Shop_Data)
            Return (From r As DataRow In table.Rows Select New Shop_Data With {.ProductLevelID = CInt(r("InventoryID")), .ProductLevelName = CStr(r("InventoryName"))}).ToList()
        End Function

        Public Class DropDownListDate
            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBack As Integer, ByVal yearsAhead As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = Blank()
                For y As Integer = Now.Year - yearsBack To Now.Year + yearsAhead
                    list.Add(New DropDownListDate_Data With {.Value = y, .Text = CStr(If(langID = 1, y + 543, y))})
                Next
                Return list
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim names() As String = If(langID = 1, ThaiMonths, CultureInfo.GetCultureInfo("en-US").DateTimeFormat.MonthNames)
                Dim list As List(Of DropDownListDate_Data) = Blank()
                For m As Integer = 1 To 12
                    list.Add(New DropDownListDate_Data With {.Value = m, .Text = names(m - 1)})
                Next
                Return list
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = Blank()
                For d As Integer = 1 To 31
                    list.Add(New DropDownListDate_Data With {.Value = d, .Text = CStr(d)})
                Next
                Return list
            End Function

            ' Mono's culture data has no Thai month names.
            Private Shared ReadOnly ThaiMonths() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน",
                "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}

            Private Shared Function Blank() As List(Of DropDownListDate_Data)
                Return New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = "--"}}
            End Function
        End Class
    End Class

    Public Class Staffs
        Public Shared Function StaffInfo(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByRef staffData As Staff_Data, ByRef result As String) As Boolean
            Dim table As DataTable = db.List("SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID = @staff", cnn, New MySqlParameter("@staff", staffID))
            If table.Rows.Count = 0 Then
                result = "No staff " & staffID
                Return False
            End If
            staffData.StaffFirstName = CStr(table.Rows(0)("StaffFirstName"))
            staffData.StaffLastName = CStr(table.Rows(0)("StaffLastName"))
            Return True
        End Function
    End Class

End Namespace
