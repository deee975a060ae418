' Stand-in for the maker's POSInventoryPOROModule library, which cannot be had: transfer documents,
' their lines, stock checks and stock movement, staff rights and settings, on MariaDB.
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule

    Public Enum DocumentType
        TransferWithCostDocument = 46
    End Enum

    Public Enum eDocumentStatus
        None = -1
        Construct = 0
        WaitForApprove = 1
        Approved = 2
        Cancel = 5
        Deleted = 6
        Waste2 = 7
    End Enum

    Public Enum eAction
        Edit = 2
        Post = 3
    End Enum

    Public Enum Document_ShopType
        Center = 1
    End Enum

    Public Class DataControl
        Public Enum TransferDocument_State
            Temporary = eDocumentStatus.WaitForApprove
        End Enum
    End Class

    Public Class DocumentTypeProperty_Data
        Public NewDocumentOnlyFromTemplate As Boolean
        Public CanEditDocDetailOnlyAmount As Integer
        Public IsUseCompareForm As Boolean
        Public CanReceiveAmountUpToPercent As Decimal
    End Class

    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        Public Amount As Decimal
        Public PricePerUnit As Decimal
        Public DiscountAmount As Decimal
        Public DiscountPercent As Decimal
        Public MaterialDiscount As Decimal
        Public MaterialNetPrice As Decimal
        Public MaterialVAT As Decimal
        Public MaterialVATType As Integer
        Public ExtraText1 As String = ""
        Friend MaterialID As Integer
        ''' <summary>Small units in one unit of this line.</summary>
        Friend SmallPerUnit As Decimal
    End Class

    Public Class DocSummary_Data
        Public SubTotal As Decimal
        Public Discount As Decimal
        Public NetPrice As Decimal
        Public TotalVAT As Decimal
        Public GrandTotal As Decimal
    End Class

    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentStatus As Integer = eDocumentStatus.None
        Public DocumentNumber As String = ""
        Public DocumentTypeName As String = ""
        Public DocumentDate As Date = Date.MinValue
        Public DueDate As Date = Date.MinValue
        Public DocumentInventoryID As Integer
        Public DocumentToInventoryID As Integer
        Public DocumentNote As String = ""
        Public InvoiceRef As String = ""
        Public DocumentRefID As Integer
        Public DocumentRefNumber As String = ""
        Public DocumentRefStatus As Integer
        Public CountNoForCompare As Integer
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        Public DocDetailList As New List(Of DocDetail_Data)
        Public DocSummary As New DocSummary_Data
    End Class

    Public Class MaterialUnitCompare_Data
        ''' <summary>Small units still to move.</summary>
        Public UnitSmallAmount As Decimal
        ''' <summary>Small units times UnitRatio give the line's unit.</summary>
        Public UnitRatio As Decimal
    End Class

    Public Class CompareMaterial_Data
        Public OriginalSmallAmount As Decimal
        Public RequestSmallAmount As Decimal
        Public OriginalDisplayAmount As Decimal
        Public MainMaterialData As New MaterialUnitCompare_Data
    End Class

    Public Class DocumentWithCompareMaterial_Data
        Public MainDocument As New Document_Data
        Public CompareWithMaterialList As New List(Of CompareMaterial_Data)
    End Class

    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String = ""
    End Class

    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String = ""
        Public AddAmount As Decimal
        Public MaterialTaxType As Integer
        Public AddUnitLargeID As Integer
    End Class

    Public Class MaterialUnitForDocDetail_Data
        Public UnitLargeID As Integer
        Public UnitLargeName As String = ""
        Public UnitLargeRatio As Decimal
        Public UnitSmallRatio As Decimal
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

    Public Class MaterialTransferAndCurrentAmount_Data
        Public MaterialID As Integer
        Public TransferAmount As Decimal
        Public CurrentAmount As Decimal
    End Class

    Public Class POSInventoryPOROModule
        Private ReadOnly db As CDBUtil
        Private ReadOnly cnn As MySqlConnection
        Private ReadOnly staffID As Integer
        Private Const NotEditable As String = "This document can not be changed in its status."
        ' Small units of one line: one large unit holds UnitSmallRatio / UnitLargeRatio small units.
        Private Const SmallAmountSql As String = "l.Amount * u.UnitSmallRatio / u.UnitLargeRatio"
        Private Const UnitJoin As String = " JOIN materialunit u ON u.MaterialID = l.MaterialID AND u.UnitLargeID = l.UnitLargeID "

        Public Sub New(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.db = db
            Me.cnn = cnn
            Me.staffID = staffID
        End Sub

        Private Shared Function P(ByVal name As String, ByVal value As Object) As MySqlParameter
            Return New MySqlParameter(name, value)
        End Function

        Private Function Scalar(ByVal sql As String, ByVal ParamArray params() As MySqlParameter) As Object
            Dim table As DataTable = db.List(sql, cnn, params)
            If table.Rows.Count = 0 OrElse IsDBNull(table.Rows(0)(0)) Then Return Nothing
            Return table.Rows(0)(0)
        End Function

#Region "Rights and settings"
        Private Function RoleRight(ByVal column As String) As Boolean
            Return CInt(If(Scalar("SELECT r." & column & " FROM staffs s JOIN staffrole r ON r.StaffRoleID = s.StaffRoleID WHERE s.StaffID = @staff", P("@staff", staffID)), 0)) <> 0
        End Function

        Private Function Setting(ByVal column As String) As Decimal
            Return CDec(If(Scalar("SELECT " & column & " FROM property"), 0))
        End Function

        Public ReadOnly Property StaffCanPODocument As Boolean
            Get
                Return RoleRight("CanCreateDocument")
            End Get
        End Property

        Public ReadOnly Property StaffCanApproveDocument As Boolean
            Get
                Return RoleRight("CanApproveDocument")
            End Get
        End Property

        Public ReadOnly Property StaffCanCancelDocument As Boolean
            Get
                Return RoleRight("CanCancelDocument")
            End Get
        End Property

        Public ReadOnly Property CanEditMultipleDocDetail As Boolean
            Get
                Return Setting("CanEditMultipleDocDetail") <> 0
            End Get
        End Property

        Public ReadOnly Property AuthorizeWindowWhenApproveDocument As Boolean
            Get
                Return Setting("AuthorizeWindowWhenApproveDocument") <> 0
            End Get
        End Property

        Public Function GetDocumentTypePropertyData(ByVal type As DocumentType) As DocumentTypeProperty_Data
            Dim data As New DocumentTypeProperty_Data
            Dim table As DataTable = db.List("SELECT * FROM documenttype WHERE DocumentTypeID = @type", cnn, P("@type", CInt(type)))
            If table.Rows.Count > 0 Then
                Dim row As DataRow = table.Rows(0)
                data.NewDocumentOnlyFromTemplate = CInt(row("NewDocumentOnlyFromTemplate")) <> 0
                data.CanEditDocDetailOnlyAmount = CInt(row("CanEditDocDetailOnlyAmount"))
                data.IsUseCompareForm = CInt(row("IsUseCompareForm")) <> 0
                data.CanReceiveAmountUpToPercent = CDec(row("CanReceiveAmountUpToPercent"))
            End If
            Return data
        End Function

        Public Function HasTemplateForThisDocumentType(ByVal type As DocumentType) As Boolean
            Return Scalar("SELECT 1 FROM template WHERE DocumentTypeID = @type LIMIT 1", P("@type", CInt(type))) IsNot Nothing
        End Function
#End Region

#Region "Inventories and materials"
        ''' <summary>The source inventories the staff role may use.</summary>
        Public Sub ListInventoryName(ByVal staffRoleID As Integer, ByVal docTypeID As Integer, ByRef list As List(Of ListInventory_Data), ByRef err As String)
            list = ToInventoryList(ClsWebInventory.Shops.RoleInventories(db, cnn, staffRoleID))
        End Sub

        ''' <summary>The destinations for a source: every other inventory.</summary>
        Public Sub ListInventoryViewForSelectInventory(ByVal fromInvID As Integer, ByVal docTypeID As Integer, ByRef list As List(Of ListInventory_Data), ByRef err As String)
            list = ToInventoryList(ClsWebInventory.Shops.OtherInventories(db, cnn, fromInvID))
        End Sub

        Private Shared Function ToInventoryList(ByVal table As DataTable) As List(Of ListInventory_Data)
            Return (From r As DataRow In table.Rows Select New ListInventory_Data With {.InventoryID = CInt(r("InventoryID")), .InventoryName = CStr(r("InventoryName"))}).ToList()
        End Function

        Public Sub Material_GetMaterialByCode(ByVal code As String, ByVal doc As Document_Data, ByRef list As List(Of ListMaterialDetail_Data), ByRef result As String)
            list = (From r As DataRow In db.List("SELECT * FROM materials WHERE MaterialCode = @code", cnn, P("@code", code)).Rows
                    Select New ListMaterialDetail_Data With {.MaterialID = CInt(r("MaterialID")), .MaterialName = CStr(r("MaterialName")),
                        .AddAmount = CDec(r("AddAmount")), .MaterialTaxType = CInt(r("MaterialTaxType")), .AddUnitLargeID = CInt(r("AddUnitLargeID"))}).ToList()
        End Sub

        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal doc As Document_Data, ByVal docDetailID As Integer, ByVal materialID As Integer, ByVal onlySmallUnit As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Return (From r As DataRow In db.List("SELECT * FROM materialunit WHERE MaterialID = @material ORDER BY UnitLargeID", cnn, P("@material", materialID)).Rows
                    Select New MaterialUnitForDocDetail_Data With {.UnitLargeID = CInt(r("UnitLargeID")), .UnitLargeName = CStr(r("UnitLargeName")),
                        .UnitLargeRatio = CDec(r("UnitLargeRatio")), .UnitSmallRatio = CDec(r("UnitSmallRatio")),
                        .DefaultPrice = CDec(r("DefaultPrice")), .IsDefault = CInt(r("IsDefault")) <> 0}).ToList()
        End Function

        ''' <summary>The line total as the list shows it: net of discount, plus VAT when it is added on top (type 2).</summary>
        Public Function CalculateMaterialTotalPrice(ByVal amount As Decimal, ByVal price As Decimal, ByVal discount As Decimal, ByVal isPercent As Boolean, ByVal vatType As Integer) As Decimal
            Dim lineDiscount, net, vat As Decimal
            LinePrice(amount, price, If(isPercent, 0D, discount), If(isPercent, discount, 0D), vatType, lineDiscount, net, vat)
            Return net + If(vatType = 2, vat, 0D)
        End Function

        ''' <summary>VAT type 0 has none, 1 is included in the price, 2 is added on top.</summary>
        Private Sub LinePrice(ByVal amount As Decimal, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer,
                              ByRef discount As Decimal, ByRef net As Decimal, ByRef vat As Decimal)
            Dim rate As Decimal = Setting("VATPercent")
            Dim gross As Decimal = amount * price
            discount = Math.Round(If(discountPercent > 0, gross * discountPercent / 100, discountAmount), 2, MidpointRounding.AwayFromZero)
            net = gross - discount
            Select Case vatType
                Case 1 : vat = net * rate / (100 + rate)
                Case 2 : vat = net * rate / 100
                Case Else : vat = 0
            End Select
            vat = Math.Round(vat, 2, MidpointRounding.AwayFromZero)
        End Sub
#End Region

#Region "Documents"
        Private Function Fill(ByVal doc As Document_Data, ByVal docID As Integer, ByVal shopID As Integer, ByRef result As String) As Boolean
            Dim head As DataTable = db.List("SELECT d.*, t.DocumentTypeName, COALESCE(r.DocumentNumber, '') AS RefNumber FROM document d JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID " &
                                            "LEFT JOIN document r ON r.DocumentID = d.DocumentRefID WHERE d.DocumentID = @doc AND d.ShopID = @shop", cnn, P("@doc", docID), P("@shop", shopID))
            If head.Rows.Count = 0 Then
                result = "Document not found."
                Return False
            End If
            Dim h As DataRow = head.Rows(0)
            doc.DocumentID = docID
            doc.DocumentShopID = shopID
            doc.DocumentStatus = CInt(h("DocumentStatus"))
            doc.DocumentNumber = CStr(h("DocumentNumber"))
            doc.DocumentTypeName = CStr(h("DocumentTypeName"))
            doc.DocumentDate = CDate(h("DocumentDate"))
            doc.DueDate = If(IsDBNull(h("DueDate")), Date.MinValue, CDate(h("DueDate")))
            doc.DocumentInventoryID = CInt(h("InventoryID"))
            doc.DocumentToInventoryID = CInt(h("ToInventoryID"))
            doc.DocumentNote = CStr(h("DocumentNote"))
            doc.InvoiceRef = CStr(h("InvoiceRef"))
            doc.DocumentRefID = CInt(h("DocumentRefID"))
            doc.DocumentRefNumber = CStr(h("RefNumber"))
            doc.DocumentRefStatus = CInt(h("DocumentRefStatus"))
            doc.CountNoForCompare = CInt(Scalar("SELECT COUNT(*) FROM document WHERE DocumentRefID = @ref AND DocumentRefID <> 0 AND DocumentTypeID = @type AND DocumentStatus <> @cancel",
                                                P("@ref", doc.DocumentRefID), P("@type", h("DocumentTypeID")), P("@cancel", eDocumentStatus.Cancel)))
            doc.InsertStaffID = CInt(h("InsertStaffID"))
            doc.UpdateStaffID = CInt(h("UpdateStaffID"))
            doc.ApproveDocStaffID = CInt(h("ApproveStaffID"))
            doc.CancelStaffID = CInt(h("CancelStaffID"))

            doc.DocDetailList = (From r As DataRow In db.List("SELECT l.*, m.MaterialCode, m.MaterialName, u.UnitLargeName, u.UnitSmallRatio / u.UnitLargeRatio AS SmallPerUnit FROM docdetail l " &
                                                              "JOIN materials m ON m.MaterialID = l.MaterialID" & UnitJoin & "WHERE l.DocumentID = @doc ORDER BY l.DocDetailID", cnn, P("@doc", docID)).Rows
                                 Select New DocDetail_Data With {.DocDetailID = CInt(r("DocDetailID")), .MaterialID = CInt(r("MaterialID")),
                                     .MaterialCode = CStr(r("MaterialCode")), .MaterialName = CStr(r("MaterialName")), .UnitID = CInt(r("UnitLargeID")),
                                     .UnitName = CStr(r("UnitLargeName")), .SmallPerUnit = CDec(r("SmallPerUnit")), .Amount = CDec(r("Amount")),
                                     .PricePerUnit = CDec(r("PricePerUnit")), .DiscountAmount = CDec(r("DiscountAmount")), .DiscountPercent = CDec(r("DiscountPercent")),
                                     .MaterialDiscount = CDec(r("MaterialDiscount")), .MaterialNetPrice = CDec(r("MaterialNetPrice")), .MaterialVAT = CDec(r("MaterialVAT")),
                                     .MaterialVATType = CInt(r("MaterialVATType")), .ExtraText1 = CStr(r("ExtraText1"))}).ToList()

            Dim sum As New DocSummary_Data
            For Each line As DocDetail_Data In doc.DocDetailList
                sum.SubTotal += line.Amount * line.PricePerUnit
                sum.Discount += line.MaterialDiscount
                sum.NetPrice += line.MaterialNetPrice
                sum.TotalVAT += line.MaterialVAT
                If line.MaterialVATType = 2 Then sum.GrandTotal += line.MaterialVAT
            Next
            sum.GrandTotal += sum.NetPrice
            doc.DocSummary = sum
            Return True
        End Function

        Public Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal forCopy As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer,
                                           ByVal doc As Document_Data, ByRef result As String) As Boolean
            Return Fill(doc, docID, shopID, result)
        End Function

        ''' <summary>The staff's newest document of the type that is still being built or waits for approval.</summary>
        Public Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal typeID As Integer, ByRef have As Boolean, ByVal doc As Document_Data, ByRef result As String) As Boolean
            Dim found As DataTable = db.List("SELECT DocumentID, ShopID FROM document WHERE InsertStaffID = @staff AND DocumentTypeID = @type AND DocumentStatus IN (@construct, @wait) ORDER BY DocumentID DESC LIMIT 1", cnn,
                                             P("@staff", staffID), P("@type", typeID), P("@construct", eDocumentStatus.Construct), P("@wait", eDocumentStatus.WaitForApprove))
            have = found.Rows.Count > 0
            Return have AndAlso Fill(doc, CInt(found.Rows(0)("DocumentID")), CInt(found.Rows(0)("ShopID")), result)
        End Function

        Public Function CompareDocument_LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal forCopy As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer,
                                                           ByVal data As DocumentWithCompareMaterial_Data, ByRef result As String) As Boolean
            Return Fill(data.MainDocument, docID, shopID, result) AndAlso FillCompare(data)
        End Function

        Public Function CompareDocument_SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal typeID As Integer, ByRef have As Boolean, ByVal data As DocumentWithCompareMaterial_Data, ByRef result As String) As Boolean
            Return SearchWorkingDocumentForThisStaff(staffID, typeID, have, data.MainDocument, result) AndAlso FillCompare(data)
        End Function

        ''' <summary>One entry per line: what the request asked, and what it still asks for once other approved transfers of it have moved their part.</summary>
        Private Function FillCompare(ByVal data As DocumentWithCompareMaterial_Data) As Boolean
            Dim doc As Document_Data = data.MainDocument
            Dim requested As Dictionary(Of Integer, Decimal) = SmallAmounts("l.DocumentID = @ref", doc)
            Dim moved As Dictionary(Of Integer, Decimal) = SmallAmounts("d.DocumentRefID = @ref AND d.DocumentTypeID = @type AND d.DocumentStatus = @approved AND d.DocumentID <> @doc", doc)
            data.CompareWithMaterialList = New List(Of CompareMaterial_Data)
            For Each line As DocDetail_Data In doc.DocDetailList
                Dim item As New CompareMaterial_Data
                requested.TryGetValue(line.MaterialID, item.OriginalSmallAmount)
                Dim movedSmall As Decimal
                moved.TryGetValue(line.MaterialID, movedSmall)
                item.RequestSmallAmount = item.OriginalSmallAmount - movedSmall
                item.MainMaterialData.UnitSmallAmount = item.RequestSmallAmount
                item.MainMaterialData.UnitRatio = 1 / line.SmallPerUnit
                item.OriginalDisplayAmount = item.OriginalSmallAmount * item.MainMaterialData.UnitRatio
                data.CompareWithMaterialList.Add(item)
            Next
            Return True
        End Function

        Private Function SmallAmounts(ByVal where As String, ByVal doc As Document_Data) As Dictionary(Of Integer, Decimal)
            Return (From r As DataRow In db.List("SELECT l.MaterialID, SUM(" & SmallAmountSql & ") AS Small FROM docdetail l JOIN document d ON d.DocumentID = l.DocumentID" & UnitJoin &
                                                 "WHERE " & where & " GROUP BY l.MaterialID", cnn, P("@ref", doc.DocumentRefID), P("@doc", doc.DocumentID),
                                                 P("@type", DocumentType.TransferWithCostDocument), P("@approved", eDocumentStatus.Approved)).Rows).
                    ToDictionary(Function(r) CInt(r("MaterialID")), Function(r) CDec(r("Small")))
        End Function

        ''' <summary>A new document in Construct status, dated today and numbered.</summary>
        Private Function CreateDocument(ByVal typeID As Integer, ByVal fromInvID As Integer, ByVal toInvID As Integer, ByVal refID As Integer, ByVal refStatus As Integer,
                                        ByVal doc As Document_Data, ByRef result As String) As Boolean
            If toInvID = 0 Then
                Dim destinations As New List(Of ListInventory_Data)
                ListInventoryViewForSelectInventory(fromInvID, typeID, destinations, result)
                If destinations.Count = 0 Then
                    result = "No destination inventory."
                    Return False
                End If
                toInvID = If(destinations.Exists(Function(i) i.InventoryID = 1), 1, destinations(0).InventoryID)
            End If
            Dim running As Integer = CInt(Scalar("SELECT COUNT(*) + 1 FROM document WHERE DocumentTypeID = @type AND ShopID = @shop AND YEAR(DocumentDate) = YEAR(CURDATE()) AND MONTH(DocumentDate) = MONTH(CURDATE())",
                                                 P("@type", typeID), P("@shop", fromInvID)))
            Dim number As String = CStr(Scalar("SELECT DocumentTypeHeader FROM documenttype WHERE DocumentTypeID = @type", P("@type", typeID))) &
                                   fromInvID & "-" & Today.ToString("yyMM") & "-" & running.ToString("0000")
            Dim docID As Integer = CInt(db.Execute("INSERT INTO document (ShopID, DocumentTypeID, DocumentStatus, DocumentNumber, DocumentDate, InventoryID, ToInventoryID, DocumentRefID, DocumentRefStatus, InsertStaffID) " &
                                                   "VALUES (@shop, @type, @status, @number, CURDATE(), @shop, @to, @ref, @refStatus, @staff)", cnn,
                                                   P("@shop", fromInvID), P("@type", typeID), P("@status", eDocumentStatus.Construct), P("@number", number), P("@to", toInvID),
                                                   P("@ref", refID), P("@refStatus", refStatus), P("@staff", staffID)))
            Return Fill(doc, docID, fromInvID, result)
        End Function

        Public Function NewTransferDocument(ByVal typeID As Integer, ByVal fromInvID As Integer, ByVal doc As Document_Data, ByRef result As String) As Boolean
            Return CreateDocument(typeID, fromInvID, 0, 0, 0, doc, result)
        End Function

        ''' <summary>A new document with the request's lines, sent to the shop that asked.</summary>
        Public Function NewTransferDocument(ByVal typeID As Integer, ByVal fromInvID As Integer, ByVal requestID As Integer, ByVal requestShopID As Integer, ByVal requestStatus As Integer,
                                            ByVal refShopID As Integer, ByVal doc As Document_Data, ByRef result As String) As Boolean
            If Scalar("SELECT 1 FROM document WHERE DocumentID = @doc AND ShopID = @shop", P("@doc", requestID), P("@shop", requestShopID)) Is Nothing Then
                result = "Request document not found."
                Return False
            End If
            If Not CreateDocument(typeID, fromInvID, refShopID, requestID, requestStatus, doc, result) Then Return False
            db.Execute("INSERT INTO docdetail (DocumentID, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType, ExtraText1) " &
                       "SELECT @doc, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType, ExtraText1 " &
                       "FROM docdetail WHERE DocumentID = @request ORDER BY DocDetailID", cnn, P("@doc", doc.DocumentID), P("@request", requestID))
            Return Fill(doc, doc.DocumentID, doc.DocumentShopID, result)
        End Function

        ''' <summary>A new document with the template's lines at each unit's default price.</summary>
        Public Function NewTransferDocumentFromTemplate(ByVal typeID As Integer, ByVal fromInvID As Integer, ByVal templateID As Integer, ByVal templateShopID As Integer,
                                                        ByVal doc As Document_Data, ByRef result As String) As Boolean
            Dim lines As DataTable = db.List("SELECT l.MaterialID, l.UnitLargeID, l.Amount, u.DefaultPrice, m.MaterialTaxType FROM templatedetail l JOIN materials m ON m.MaterialID = l.MaterialID" & UnitJoin &
                                             "WHERE l.TemplateID = @template AND l.ShopID = @shop ORDER BY l.TemplateDetailID", cnn, P("@template", templateID), P("@shop", templateShopID))
            If lines.Rows.Count = 0 Then
                result = "Template not found."
                Return False
            End If
            If Not CreateDocument(typeID, fromInvID, 0, 0, 0, doc, result) Then Return False
            For Each r As DataRow In lines.Rows
                WriteLine(0, doc.DocumentID, CInt(r("MaterialID")), CDec(r("Amount")), CInt(r("UnitLargeID")), CDec(r("DefaultPrice")), 0, 0, CInt(r("MaterialTaxType")), "")
            Next
            Return Fill(doc, doc.DocumentID, doc.DocumentShopID, result)
        End Function

        ''' <summary>Inserts a line (docDetailID 0) or replaces one, with its discount, net price and VAT.</summary>
        Private Sub WriteLine(ByVal docDetailID As Integer, ByVal docID As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal,
                              ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal extraText1 As String)
            Dim discount, net, vat As Decimal
            LinePrice(amount, price, discountAmount, discountPercent, vatType, discount, net, vat)
            db.Execute("REPLACE INTO docdetail (DocDetailID, DocumentID, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType, ExtraText1) " &
                       "VALUES (NULLIF(@id, 0), @doc, @material, @unit, @amount, @price, @discountAmount, @discountPercent, @discount, @net, @vat, @vatType, @extra)", cnn,
                       P("@id", docDetailID), P("@doc", docID), P("@material", materialID), P("@unit", unitID), P("@amount", amount), P("@price", price),
                       P("@discountAmount", discountAmount), P("@discountPercent", discountPercent), P("@discount", discount), P("@net", net), P("@vat", vat),
                       P("@vatType", vatType), P("@extra", extraText1))
        End Sub

        Private Function Editable(ByVal doc As Document_Data, ByRef result As String) As Boolean
            If doc.DocumentStatus = eDocumentStatus.WaitForApprove Then Return True
            result = NotEditable
            Return False
        End Function

        Public Function AddDocDetailForRODocument(ByVal doc As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal,
                                                  ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal lotNumber As String,
                                                  ByVal extraValue1 As Decimal, ByVal extraValue2 As Decimal, ByVal extraValue3 As Decimal, ByVal extraValue4 As Decimal,
                                                  ByVal extraValue5 As Decimal, ByVal extraValue6 As Decimal, ByVal extraValue7 As Decimal, ByVal extraText1 As String,
                                                  ByVal extraText2 As String, ByVal extraText3 As String, ByVal extraText4 As String, ByVal extraText5 As String, ByRef result As String) As Boolean
            If Not Editable(doc, result) Then Return False
            WriteLine(0, doc.DocumentID, materialID, amount, unitID, price, discountAmount, discountPercent, vatType, extraText1)
            Return Fill(doc, doc.DocumentID, doc.DocumentShopID, result)
        End Function

        ''' <summary>Replaces the line at that position of DocDetailList.</summary>
        Public Function UpdateDocDetailForRODocument(ByVal doc As Document_Data, ByVal index As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer,
                                                     ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer,
                                                     ByVal lotID As Integer, ByVal extraValue1 As Decimal, ByVal extraValue2 As Decimal, ByVal extraValue3 As Decimal,
                                                     ByVal extraValue4 As Decimal, ByVal extraValue5 As Decimal, ByVal extraValue6 As Decimal, ByVal extraValue7 As Decimal,
                                                     ByVal extraText1 As String, ByVal extraText2 As String, ByVal extraText3 As String, ByVal extraText4 As String,
                                                     ByVal extraText5 As String, ByRef result As String) As Boolean
            If Not Editable(doc, result) Then Return False
            If index < 0 OrElse index >= doc.DocDetailList.Count Then
                result = "No such line."
                Return False
            End If
            WriteLine(doc.DocDetailList(index).DocDetailID, doc.DocumentID, materialID, amount, unitID, price, discountAmount, discountPercent, vatType, extraText1)
            Return Fill(doc, doc.DocumentID, doc.DocumentShopID, result)
        End Function

        Public Function DeleteDocDetail(ByVal docDetailIDs() As Integer, ByVal doc As Document_Data, ByRef result As String) As Boolean
            If Not Editable(doc, result) Then Return False
            For Each id As Integer In docDetailIDs
                db.Execute("DELETE FROM docdetail WHERE DocDetailID = @id AND DocumentID = @doc", cnn, P("@id", id), P("@doc", doc.DocumentID))
            Next
            Return Fill(doc, doc.DocumentID, doc.DocumentShopID, result)
        End Function

        ''' <summary>Writes the header; a document in Construct becomes WaitForApprove.</summary>
        Public Function SaveTransferOrRequestDocumentDataIntoDB(ByVal doc As Document_Data, ByVal fromInvID As Integer, ByVal toInvID As Integer, ByVal documentDate As Date,
                                                                ByVal note As String, ByVal dueDate As Date, ByVal invoiceRef As String, ByRef result As String) As Boolean
            If doc.DocumentStatus <> eDocumentStatus.Construct AndAlso Not Editable(doc, result) Then Return False
            db.Execute("UPDATE document SET ShopID = @from, InventoryID = @from, ToInventoryID = @to, DocumentDate = @date, DueDate = @due, DocumentNote = @note, InvoiceRef = @invoice, " &
                       "UpdateStaffID = @staff, DocumentStatus = @status WHERE DocumentID = @doc", cnn,
                       P("@from", fromInvID), P("@to", toInvID), P("@date", documentDate), P("@due", If(dueDate = Date.MinValue, CObj(DBNull.Value), dueDate)),
                       P("@note", note), P("@invoice", invoiceRef), P("@staff", staffID), P("@status", eDocumentStatus.WaitForApprove), P("@doc", doc.DocumentID))
            Return Fill(doc, doc.DocumentID, fromInvID, result)
        End Function

        Public Function Document_CheckValidDateForApproveDocument(ByVal doc As Document_Data, ByRef approveDate As DateTime, ByRef result As String) As Boolean
            If doc.DocumentDate > Today Then
                result = "The document date " & doc.DocumentDate.ToString("dd/MM/yyyy") & " is after today, approve it on that day."
                Return False
            End If
            approveDate = doc.DocumentDate
            Return True
        End Function

        ''' <summary>False when a material's lines need more small units than the source holds, with one entry per short material.</summary>
        Public Function CheckMaterialInStockEnoughForTransferDocument(ByVal doc As Document_Data, ByRef list As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
            list = (From r As DataRow In db.List("SELECT l.MaterialID, SUM(" & SmallAmountSql & ") AS Needed, COALESCE(MAX(s.Qty), 0) AS OnHand FROM docdetail l" & UnitJoin &
                                                 "LEFT JOIN stock s ON s.MaterialID = l.MaterialID AND s.InventoryID = @inv WHERE l.DocumentID = @doc GROUP BY l.MaterialID HAVING Needed > OnHand", cnn,
                                                 P("@inv", doc.DocumentInventoryID), P("@doc", doc.DocumentID)).Rows
                    Select New MaterialTransferAndCurrentAmount_Data With {.MaterialID = CInt(r("MaterialID")), .TransferAmount = CDec(r("Needed")), .CurrentAmount = CDec(r("OnHand"))}).ToList()
            Return list.Count = 0
        End Function

        ''' <summary>Adds the document's small units to an inventory's stock, or takes them away with sign -1.</summary>
        Private Sub MoveStock(ByVal doc As Document_Data, ByVal inventoryID As Integer, ByVal sign As Integer)
            db.Execute("INSERT INTO stock (InventoryID, MaterialID, Qty) SELECT @inv, l.MaterialID, @sign * SUM(" & SmallAmountSql & ") FROM docdetail l" & UnitJoin &
                       "WHERE l.DocumentID = @doc GROUP BY l.MaterialID ON DUPLICATE KEY UPDATE Qty = stock.Qty + VALUES(Qty)", cnn,
                       P("@inv", inventoryID), P("@sign", sign), P("@doc", doc.DocumentID))
        End Sub

        Private Function SetStatus(ByVal doc As Document_Data, ByVal status As eDocumentStatus, ByVal staffColumn As String, ByRef result As String) As Boolean
            db.Execute("UPDATE document SET DocumentStatus = @status, " & staffColumn & " = @staff WHERE DocumentID = @doc", cnn,
                       P("@status", status), P("@staff", staffID), P("@doc", doc.DocumentID))
            Return Fill(doc, doc.DocumentID, doc.DocumentShopID, result)
        End Function

        ''' <summary>Approves the document: the stock leaves the source and arrives at the destination.</summary>
        Public Function ApproveTransferDocumentData(ByVal doc As Document_Data, ByVal approveDate As DateTime, ByRef result As String) As Boolean
            If Not Editable(doc, result) Then Return False
            MoveStock(doc, doc.DocumentInventoryID, -1)
            MoveStock(doc, doc.DocumentToInventoryID, 1)
            Return SetStatus(doc, eDocumentStatus.Approved, "ApproveStaffID", result)
        End Function

        ''' <summary>Cancels the document; an approved one gives its stock back.</summary>
        Public Function CancelDocument(ByVal doc As Document_Data, ByRef result As String) As Boolean
            If doc.DocumentStatus = eDocumentStatus.Cancel Then
                result = "This document is cancelled already."
                Return False
            End If
            If doc.DocumentStatus = eDocumentStatus.Approved Then
                MoveStock(doc, doc.DocumentToInventoryID, -1)
                MoveStock(doc, doc.DocumentInventoryID, 1)
            End If
            Return SetStatus(doc, eDocumentStatus.Cancel, "CancelStaffID", result)
        End Function
#End Region

    End Class

End Namespace
