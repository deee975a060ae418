' Handles the material lines and the document life cycle of a stock transfer document that carries
' cost. Every method works on one shared document object: the compare-form wrapper's MainDocument
' when docTypeProperty.IsUseCompareForm is set, and docTransferData otherwise. LoadNewDocument
' refills that object from the DocumentShopID, DocumentID, OldDocumentShopID and OldDocumentID
' query values, so most methods call it first and then hand the object to objInv to search, add,
' update, delete, save, cancel or approve. The hidden fields hdfDocumentID and hdfDocumentShopID
' carry the current ids into the redirect URLs. When a load fails, CheckForWorkingDocument falls
' back to the staff's working document.
Imports POSInventoryPOROModule
Imports ClsWebInventory

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

    Public Sub InitailMaterialInControl(ByVal actionBy As FocusControl)
        Dim result As String = ""
        Dim totalPrice As Decimal = 0
        Dim amount As Decimal
        Dim lMaterial As List(Of ListMaterialDetail_Data)
        Dim pricePerUnit As Decimal
        Dim discount As Decimal
        Dim isDiscount As Boolean = False
        ' Only the value 2 of the discount list sends True as the isDiscount flag to
        ' CalculateMaterialTotalPrice; any other value sends False.
        If (ddlDiscount.SelectedValue = 2) Then isDiscount = True
        amount = 0
        pricePerUnit = 0
        discount = 0

        ' The document must be loaded before the search, because SearchMaterialByCodeAndName reads
        ' the shared document object that this call fills.
        If (LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), result)) Then
            ' DisableButton runs after every successful load, before the controls are filled.
            DisableButton()
            ' In edit mode, the first call only refreshes the report and skips the material
            ' lookup. Later focus changes in edit mode take the lookup branch below, because
            ' actionBy is no longer Initail.
            If ((Not Request.QueryString("ModeEdit") Is Nothing) And actionBy = FocusControl.Initail) Then
                ShowReport(FocusControl.Initail)
            Else

                ' Only the first match is used, even when the code matches several materials.
                lMaterial = SearchMaterialByCodeAndName(txtCode.Text, result)
                If (lMaterial.Count > 0) Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = lMaterial.Item(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    ' The amount starts at the material's AddAmount, formatted with the quantity
                    ' format, and the discount is reset to zero.
                    txtAmount.Text = lMaterial.Item(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    Dim unitID As Integer = -1
                    ' unitID stays -1 when reading AddUnitLargeID throws or when the ID is not
                    ' positive. The -1 is passed on to UnitName in place of a concrete unit.
                    Try
                        If lMaterial(0).AddUnitLargeID > 0 Then
                            unitID = lMaterial(0).AddUnitLargeID
                        Else
                            unitID = -1
                        End If
                    Catch ex As Exception

                    End Try
                    '--------แก้เพื่อ หาหน่วย ต่ำสุด ในหน่วยของเอกสาร
                    Call UnitName(FocusControl.Code, -1, lMaterial(0).MaterialID, _
                                     unitID, Request.QueryString("DocumentShopID"))
                    ' These values are read back from the boxes after UnitName has run. The price
                    ' is therefore whatever txtPricePerUnit holds at that moment, and a box that
                    ' is not numeric counts as 0.
                    If IsNumeric(txtAmount.Text) Then
                        amount = CDec(txtAmount.Text)
                    End If
                    If IsNumeric(txtPricePerUnit.Text) Then
                        pricePerUnit = CDec(txtPricePerUnit.Text)
                    End If
                    If IsNumeric(txtDiscount.Text) Then
                        discount = CDec(txtDiscount.Text)
                    End If
                    ' On first load the material's own tax type both selects the VAT list entry
                    ' and drives the total, so the list and the total agree.
                    ddlVAT.SelectedValue = lMaterial.Item(0).MaterialTaxType
                    totalPrice = objInv.CalculateMaterialTotalPrice(amount, pricePerUnit, discount, isDiscount, lMaterial.Item(0).MaterialTaxType)
                    lbTotal.Text = totalPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    ' With no match, saving is blocked, the name shows a red "No Data" and the
                    ' cursor returns to the code box, so the user can type a new code.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    '--------แก้เพื่อ หาหน่วย ต่ำสุด ในหน่วยของเอกสาร
                    Call UnitName(FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            End If
        Else
            ' The load failure message is shown first. CheckForWorkingDocument then replaces the
            ' shared document with the staff's working document or with an empty one.
            msgResponse.Text = result
            Call CheckForWorkingDocument(staffID, result)
        End If
    End Sub

    ''' <summary>
    ''' Recalculates the line after the user edits one field. Unlike InitailMaterialInControl, it
    ''' keeps the typed amount and discount, the chosen unit and the chosen VAT type, and it then
    ''' moves focus to the next field.
    ''' </summary>
    Public Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim result As String = ""
        Dim searchCode As String = ""
        Dim amount As Decimal = 0
        Dim discount As Decimal = 0
        Dim pricePerUnit As Decimal = 0
        Dim totalPrice As Decimal = 0
        Dim lMaterial As List(Of ListMaterialDetail_Data)
        Dim isDiscount As Boolean = False
        If (ddlDiscount.SelectedValue = 2) Then isDiscount = True
        ' When a grid row is being updated, the caller's materialCode is searched instead of the
        ' code box.
        If (Not updateRows) Then
            searchCode = txtCode.Text
        Else
            searchCode = materialCode
        End If

        ' A box that does not hold a number leaves its value at 0.
        If IsNumeric(txtAmount.Text) Then amount = CDec(txtAmount.Text)
        If IsNumeric(txtDiscount.Text) Then discount = CDec(txtDiscount.Text)

        ' The load comes after the amount and discount are read, so the values the user typed are
        ' kept when the controls are rewritten below.
        If (LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), result)) Then
            DisableButton()
            ' Here the ModeEdit check alone decides, so in edit mode every call only refreshes the
            ' report.
            If (Not Request.QueryString("ModeEdit") Is Nothing) Then
                ShowReport(focusControls)
            Else

                lMaterial = SearchMaterialByCodeAndName(searchCode, result)
                If (lMaterial.Count > 0) Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = lMaterial.Item(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    ' The typed amount is written back in the standard format. For example, an
                    ' amount box that holds a number comes back formatted with MaterialQtyFormat
                    ' and InvC.
                    txtAmount.Text = amount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = discount.ToString(formatObject.CurrencyFormat, InvC)
                    ' The unit chosen in the list stays selected, with its stock.
                    Call UnitName(focusControls, -1, lMaterial(0).MaterialID, _
                                    RetrieveUnitLargeIDFromUnitCombo(ddlUnit.SelectedValue), Request.QueryString("DocumentShopID"))
                    If IsNumeric(txtAmount.Text) Then
                        amount = CDec(txtAmount.Text)
                    End If
                    If IsNumeric(txtPricePerUnit.Text) Then
                        pricePerUnit = CDec(txtPricePerUnit.Text)
                    End If
                    If IsNumeric(txtDiscount.Text) Then
                        discount = CDec(txtDiscount.Text)
                    End If
                    ' The VAT type chosen in the list counts.
                    totalPrice = objInv.CalculateMaterialTotalPrice(amount, pricePerUnit, discount, isDiscount, CInt(ddlVAT.SelectedValue))
                    lbTotal.Text = totalPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    '----------------------------ให้เป็้นหน่วยที่เลือกไว้
                    Call UnitName(focusControls, -1, 0, RetrieveUnitLargeIDFromUnitCombo(ddlUnit.SelectedValue), Request.QueryString("DocumentShopID"))
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
                ' Focus moves through the entry order. Amount goes to price, price to discount,
                ' discount to the discount-type list, the discount-type list to VAT, and unit to
                ' discount. After VAT the Save button gets focus only when Action is 2 or 3. Any
                ' other value leaves the focus where it was.
                Select Case focusControls
                    Case FocusControl.Amount : txtPricePerUnit.Focus()
                    Case FocusControl.Price : txtDiscount.Focus()
                    Case FocusControl.Discount : ddlDiscount.Focus()
                    Case FocusControl.isDiscount : ddlVAT.Focus()
                    Case FocusControl.VAT
                        If (Not Request.QueryString("Action") Is Nothing) Then
                            If Request.QueryString("Action") = 2 Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit : txtDiscount.Focus()
                End Select
            End If
        Else
            msgResponse.Text = result
            Call CheckForWorkingDocument(staffID, result)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the document, then appends one line to it through objInv. True means both the load
    ''' and the add succeeded. On failure, resultText holds the message from whichever step failed.
    ''' </summary>
    Public Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal, _
                        ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, _
                        ByVal vatType As Integer, ByVal extra_text1 As String, _
                        ByRef resultText As String) As Boolean

        If (LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)) Then

            Dim docData As Document_Data
            If (docTypeProperty.IsUseCompareForm) Then
                docData = docTransferCompareData.MainDocument
            Else
                docData = docTransferData
            End If

            ' Only the material, amount, unit, price, discounts, VAT type and extra_text1 come
            ' from the caller. Every other detail field is sent as zero or an empty string.
            If (Not objInv.AddDocDetailForRODocument(docData, materialId, Amount, UnitId, price, _
                                        discountAmount, discountPercent, vatType, _
                                        "", _
                                        Decimal.Zero, Decimal.Zero, _
                                        Decimal.Zero, Decimal.Zero, Decimal.Zero, Decimal.Zero, Decimal.Zero, _
                                        extra_text1, "", "", "", "", resultText)) Then

                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Works like AddMaterialInDocDetial, but replaces the line at indexList. The index is passed
    ''' to objInv without any range check here.
    ''' </summary>
    Public Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitID As Integer, ByVal price As Decimal, _
                        ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, _
                        ByVal vatType As Integer, ByVal extra_text1 As String, _
                        ByRef resultText As String) As Boolean

        If (LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)) Then

            Dim docData As Document_Data
            If (docTypeProperty.IsUseCompareForm) Then
                docData = docTransferCompareData.MainDocument
            Else
                docData = docTransferData
            End If

            If (Not objInv.UpdateDocDetailForRODocument(docData, indexList, materialId, _
                                        Amount, UnitID, price, _
                                        discountAmount, discountPercent, vatType, _
                                        0, Decimal.Zero, _
                                        Decimal.Zero, Decimal.Zero, Decimal.Zero, Decimal.Zero, Decimal.Zero, _
                                        Decimal.Zero, extra_text1, "", _
                                        "", "", "", resultText)) Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reloads the document, then deletes the detail rows whose IDs are in docDetailId, all in one
    ''' objInv call.
    ''' </summary>
    Public Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean
        Dim docData As Document_Data
        If (LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText)) Then
            If (docTypeProperty.IsUseCompareForm) Then
                docData = docTransferCompareData.MainDocument
            Else
                docData = docTransferData

            End If
            If (objInv.DeleteDocDetail(docDetailId, docData, resultText)) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Does not load the document itself, so it relies on a preceding LoadNewDocument. The returned
    ''' list can be empty, and resultText then carries objInv's message.
    ''' </summary>
    Public Function SearchMaterialByCodeAndName(ByVal searchCode As String, ByRef resultText As String) As List(Of ListMaterialDetail_Data)
        Dim lMaterial As New List(Of ListMaterialDetail_Data)
        Dim docData As Document_Data
        If (docTypeProperty.IsUseCompareForm) Then
            docData = docTransferCompareData.MainDocument
        Else
            docData = docTransferData
        End If

        objInv.Material_GetMaterialByCode(searchCode, docData, lMaterial, resultText)

        Return lMaterial

    End Function

    ''' <summary>
    ''' Returns the first and last name joined by two spaces, or an empty string when the staff
    ''' lookup fails.
    ''' </summary>
    Public Function StaffInfo(ByVal staffId As Integer) As String
        Dim staffData As New Staff_Data
        Dim result As String = ""

        If (Staffs.StaffInfo(objDB, objCnn, staffId, staffData, result)) Then
            Return staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Creates a new transfer document in the shared object. Whether the call succeeds or fails,
    ''' the hidden fields take the object's ids, so the caller's redirect always has ids to use.
    ''' </summary>
    Public Function CreateNewDocument(ByRef resultText As String) As Boolean

        Dim newDocData As Document_Data
        If (docTypeProperty.IsUseCompareForm) Then
            newDocData = docTransferCompareData.MainDocument
        Else
            newDocData = docTransferData
        End If

        Dim tmpInvIDFrom As Integer
        ' The value -1 in the source inventory list means that no inventory was picked, so the
        ' page's InvId is used instead. With ddlInv at -1, InvId becomes the source inventory;
        ' with ddlInv at 5, inventory 5 is used.
        If (ddlInv.SelectedValue = -1) Then
            tmpInvIDFrom = InvId
        Else
            tmpInvIDFrom = CInt(ddlInv.SelectedValue)
        End If
        If (objInv.NewTransferDocument(DocumentTypeID, tmpInvIDFrom, newDocData, resultText)) Then
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Does the same as the overload above, but also passes a given document id, shop id, status
    ''' and reference shop to NewTransferDocument.
    ''' </summary>
    Public Function CreateNewDocument(ByVal documentId As Integer, ByVal documentShopId As Integer, ByVal documentStatusID As Integer, ByVal refDocumentShopID As Integer, ByRef resultText As String) As Boolean
        Dim newDocData As Document_Data
        If (docTypeProperty.IsUseCompareForm) Then
            newDocData = docTransferCompareData.MainDocument
        Else
            newDocData = docTransferData
        End If

        Dim tmpInvIDFrom As Integer
        If (ddlInv.SelectedValue = -1) Then
            tmpInvIDFrom = InvId
        Else
            tmpInvIDFrom = CInt(ddlInv.SelectedValue)
        End If
        If (objInv.NewTransferDocument(DocumentTypeID, tmpInvIDFrom, documentId, documentShopId, documentStatusID, refDocumentShopID, newDocData, resultText)) Then
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a new document from the template identified by templateID and templateShopID. The
    ''' source inventory falls back in the same way as in CreateNewDocument.
    ''' </summary>
    Public Function CreateNewDocumentFromTemplate(ByVal templateID As Integer, ByVal templateShopID As Integer, ByRef resultText As String) As Boolean

        Dim newDocData As Document_Data
        If (docTypeProperty.IsUseCompareForm) Then
            newDocData = docTransferCompareData.MainDocument
        Else
            newDocData = docTransferData
        End If

        Dim tmpInvIDFrom As Integer
        If (ddlInv.SelectedValue = -1) Then
            tmpInvIDFrom = InvId
        Else
            tmpInvIDFrom = CInt(ddlInv.SelectedValue)
        End If
        If (objInv.NewTransferDocumentFromTemplate(DocumentTypeID, tmpInvIDFrom, templateID, templateShopID, newDocData, resultText)) Then
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return False
        End If
    End Function

    Public Function SaveDocument(ByRef resultText As String) As Boolean
        Dim newDocData As Document_Data
        Dim newDocumentDate As Date
        Dim invDueDate As Date
        ' A selected day that the month and year do not have, such as 30 with month 2, makes the
        ' Date constructor throw; the save is then refused with its message.
        Try
            newDocumentDate = New Date(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
            ' The due date is set only when day, month and year are all above -1. Otherwise it is
            ' Nothing, which for a Date is the type's default value.
            If (RdoDues_DdlDay.SelectedValue > -1 And RdoDues_DdlMonth.SelectedValue > -1 And RdoDues_DdlYear.SelectedValue > -1) Then
                invDueDate = New Date(RdoDues_DdlYear.SelectedValue, RdoDues_DdlMonth.SelectedValue, RdoDues_DdlDay.SelectedValue)
            Else
                invDueDate = Nothing
            End If
        Catch ex As ArgumentOutOfRangeException
            resultText = ex.Message
            Return False
        End Try

        Dim newInvNote As String = txtNote.Text
        ' Single quotes and equals signs are removed from the note and the invoice number before
        ' saving. For example, a note "it's a=b" is saved as "its ab".
        newInvNote = newInvNote.Replace("'", "")
        newInvNote = newInvNote.Replace("=", "")

        Dim newInvNumber As String = txtInvoice.Text
        newInvNumber = newInvNumber.Replace("'", "")
        newInvNumber = newInvNumber.Replace("=", "")

        If (docTypeProperty.IsUseCompareForm) Then
            newDocData = docTransferCompareData.MainDocument
        Else
            newDocData = docTransferData
        End If

        ' The source and target inventories are passed as the lists' selected values as they
        ' stand. Unlike document creation, this call has no fallback to InvId.
        If (objInv.SaveTransferOrRequestDocumentDataIntoDB(newDocData, ddlInv.SelectedValue, ddlToInv.SelectedValue, _
                                                           newDocumentDate, newInvNote, invDueDate, newInvNumber, resultText)) Then
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = newDocData.DocumentID
            hdfDocumentShopID.Value = newDocData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Cancels the shared document through objInv and, in either outcome, copies its ids into the
    ''' hidden fields.
    ''' </summary>
    Public Function CancelDocment(ByRef resultText As String) As Boolean
        Dim cancelDocData As Document_Data
        If (docTypeProperty.IsUseCompareForm) Then
            cancelDocData = docTransferCompareData.MainDocument
        Else
            cancelDocData = docTransferData
        End If

        If (objInv.CancelDocument(cancelDocData, resultText)) Then
            hdfDocumentID.Value = cancelDocData.DocumentID
            hdfDocumentShopID.Value = cancelDocData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = cancelDocData.DocumentID
            hdfDocumentShopID.Value = cancelDocData.DocumentShopID
            Return False
        End If
    End Function

    Public Function ApproveDocument(ByRef resultText As String) As Boolean
        Dim approveDocData As Document_Data
        If (docTypeProperty.IsUseCompareForm) Then
            approveDocData = docTransferCompareData.MainDocument
        Else
            approveDocData = docTransferData
        End If

        ' Gets its value from CheckApproveDateDocument; ApproveTransferDocumentData then receives
        ' it.
        Dim newDocLimit_Date As DateTime
        ' When the date check fails, approval is not attempted and the hidden fields are left as
        ' they were.
        If CheckApproveDateDocument(approveDocData, newDocLimit_Date, resultText) Then
            If (objInv.ApproveTransferDocumentData(approveDocData, newDocLimit_Date, resultText)) Then
                hdfDocumentID.Value = approveDocData.DocumentID
                hdfDocumentShopID.Value = approveDocData.DocumentShopID
                Return True
            Else
                hdfDocumentID.Value = approveDocData.DocumentID
                hdfDocumentShopID.Value = approveDocData.DocumentShopID
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' newDocumentDate is filled by Document_CheckValidDateForApproveDocument. When that check
    ''' fails, the date is reset to the document's own date and False is returned, so
    ''' ApproveDocument stops.
    ''' </summary>
    Public Function CheckApproveDateDocument(ByRef docData As Document_Data, ByRef newDocumentDate As DateTime, ByRef resultText As String) As Boolean
        If Not objInv.Document_CheckValidDateForApproveDocument(docData, newDocumentDate, resultText) Then
            newDocumentDate = docData.DocumentDate
            Return False
        Else
            If newDocumentDate = docData.DocumentDate Then
                newDocumentDate = docData.DocumentDate
            Else
                newDocumentDate = newDocumentDate
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Passes the list through, to be filled with the stock position of each material, and returns
    ''' whether the stock covers the transfer.
    ''' </summary>
    Public Function CheckMaterialInSockForTransfer(ByVal docData As Document_Data, ByRef dtMaterialInStock As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
        If (objInv.CheckMaterialInStockEnoughForTransferDocument(docData, dtMaterialInStock)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gives the page a document to show after a failure. A working document that is still under
    ''' construction is cancelled and replaced by an empty one with status None. When no working
    ''' document is found, an empty one is used as well. The hidden fields then take the resulting
    ''' ids, and the report is refreshed.
    ''' </summary>
    Private Sub CheckForWorkingDocument(ByVal StaffID As Integer, ByRef resultText As String)
        Dim haveWorkingDocument As Boolean
        If (docTypeProperty.IsUseCompareForm) Then
            If (objInv.CompareDocument_SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, haveWorkingDocument, docTransferCompareData, resultText)) Then
                ' Only a document in the Construct status is cancelled here. A working document in
                ' any other status stays loaded as it is.
                If (docTransferCompareData.MainDocument.DocumentStatus = eDocumentStatus.Construct) Then
                    ' The result of the cancel is not checked. The shared object is replaced in
                    ' either case, and resultText may be overwritten.
                    objInv.CancelDocument(docTransferCompareData.MainDocument, resultText)
                    docTransferCompareData = New DocumentWithCompareMaterial_Data
                    docTransferCompareData.MainDocument.DocumentStatus = eDocumentStatus.None
                End If
            Else
                docTransferCompareData = New DocumentWithCompareMaterial_Data
                docTransferCompareData.MainDocument.DocumentStatus = eDocumentStatus.None
            End If
            hdfDocumentID.Value = docTransferCompareData.MainDocument.DocumentID
            hdfDocumentShopID.Value = docTransferCompareData.MainDocument.DocumentShopID

        Else

            If (objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, haveWorkingDocument, docTransferData, resultText)) Then
                If (docTransferData.DocumentStatus = eDocumentStatus.Construct) Then
                    objInv.CancelDocument(docTransferData, resultText)
                    docTransferData = New Document_Data
                    docTransferData.DocumentStatus = eDocumentStatus.None
                End If
            Else
                docTransferData = New Document_Data
                docTransferData.DocumentStatus = eDocumentStatus.None
            End If

            hdfDocumentID.Value = docTransferData.DocumentID
            hdfDocumentShopID.Value = docTransferData.DocumentShopID

        End If

        DisableButton()
        ShowReport(FocusControl.Initail)
    End Sub

    ''' <summary>
    ''' Takes the shop id before the document id. objInv's load methods take them the other way
    ''' round. The old ids go with them to the load call.
    ''' </summary>
    Public Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, _
                                       ByVal oldShopID As Integer, ByVal oldDocID As Integer, _
                                       ByRef resultText As String) As Boolean
        If (docTypeProperty.IsUseCompareForm) Then
            If objInv.CompareDocument_LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docTransferCompareData, resultText) Then
                hdfDocumentID.Value = DocID
                hdfDocumentShopID.Value = ShopID
                Return True
            Else
                ' A failed load zeroes the hidden fields and shows the message in a browser alert.
                ' JavaScriptStringEncode keeps quotes or line breaks in the message from breaking
                ' the script string.
                hdfDocumentID.Value = 0
                hdfDocumentShopID.Value = 0
                ClientScript.RegisterStartupScript(Me.GetType, "myalert", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(resultText) & "');", True)
                Return False
            End If
        Else
            If objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docTransferData, resultText) Then
                hdfDocumentID.Value = DocID
                hdfDocumentShopID.Value = ShopID
                Return True
            Else
                hdfDocumentID.Value = 0
                hdfDocumentShopID.Value = 0
                ClientScript.RegisterStartupScript(Me.GetType, "myalert", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(resultText) & "');", True)
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' The shared connection is closed when each request ends, so every request works on a fresh
    ''' open of objCnn.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    Protected Sub btnCreateDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateDocument.ServerClick
        Dim resultText As String = ""
        ' Both branches redirect with Action=1. After a failure the redirect carries whatever ids
        ' CheckForWorkingDocument left in the hidden fields.
        If (CreateNewDocument(resultText)) Then
            Response.Redirect("TransferWithCostDocument.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
        Else
            msgResponse.Text = resultText
            Call CheckForWorkingDocument(staffID, resultText)
            Response.Redirect("TransferWithCostDocument.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
        End If
    End Sub

    Protected Sub btnSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.ServerClick
        Dim resultText As String = ""
        Dim documentId As Integer = 0
        Dim documentShopId As Integer = 0
        ' For a new document (Action missing or 1), the ids come from the hidden fields. Otherwise
        ' they come from the query string, and a value that is missing there stays 0.
        If (Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1) Then
            documentId = CInt(hdfDocumentID.Value)
            documentShopId = CInt(hdfDocumentShopID.Value)
        Else
            If (Not Request.QueryString("DocumentID") Is Nothing) Then documentId = CInt(Request.QueryString("DocumentID"))
            If (Not Request.QueryString("DocumentShopID") Is Nothing) Then documentShopId = CInt(Request.QueryString("DocumentShopID"))
        End If
        ' The old ids are passed as 0 here, unlike the other loads, which take them from the query
        ' string.
        If (LoadNewDocument(documentShopId, documentId, 0, 0, resultText)) Then
            If (SaveDocument(resultText)) Then
                ' A successful save redirects with Action=2 so the page reopens the saved
                ' document.
                Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            Else
                msgResponse.Text = resultText
                Call CheckForWorkingDocument(staffID, resultText)
            End If
        End If
    End Sub

End Class
