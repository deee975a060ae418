' Fills the header, summary, footer and buttons of an inventory transfer document page, and builds
' the unit drop-down for a material line. DisplayDocumentHeaderAndSummary copies a Document_Data
' into the controls, calling ShopInfo and the ShowYear/ShowMonth/ShowDay builders when the
' document already has a status. DisableButton then enables, disables or hides the toolbar
' according to that status. ShopInfo fills the source inventory list, and ToShopInfo reads its
' selection to fill the destination list, so the source must be set first. UnitName packs each
' unit's id, stock text and price into one "id|stock|price" list value, which
' RetrieveAllUnitValueFromUnitCombo splits again.
Imports System.Data
Imports ClsWebInventory

Imports System.Collections.Generic
Imports System.Web.UI.WebControls

Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule

Imports pRoMiSeLanguage
Imports System.Text

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

#Region "DisplayDocumentHeaderAndSummary"
    ''' <summary>
    ''' Copies one document into the header controls, summary labels and audit footer. A document
    ''' with a status rebuilds the shop and date lists, so each date list holds only the document's
    ''' own value. A new document only reselects the inventories if both lists already have items.
    ''' </summary>
    Private Sub DisplayDocumentHeaderAndSummary(ByVal dData As Document_Data)
        Dim lColumnQty As Integer = 0

        ' The status label shows the Text of the first status list entry whose Value equals the
        ' document's status. If no entry matches, the label keeps its previous text.
        If dData.DocumentStatus = eDocumentStatus.None Then
            lbDocumentStatus.Text = "-"
        Else
            Dim objDocumentStatus As List(Of ClsWebInventory.ListItem_Data) = ClsWebInventory.Documents.Status(langID)
            If objDocumentStatus.Count > 0 Then
                For i As Integer = 0 To objDocumentStatus.Count - 1
                    If objDocumentStatus(i).Value = dData.DocumentStatus Then
                        lbDocumentStatus.Text = objDocumentStatus(i).Text
                        Exit For
                    End If
                Next
            End If
        End If

        ' ShowYear, ShowMonth and ShowDay with a non-zero argument each add only the one matching
        ' entry, which fixes the saved document's date. ShopInfo runs before the inventory
        ' selections are assigned because it clears and refills ddlInv.
        If dData.DocumentStatus > 0 Then
            ShopInfo(dData.DocumentShopID)
            ShowYear(dData.DocumentDate.Year)
            ShowMonth(dData.DocumentDate.Month)
            ShowDay(dData.DocumentDate.Day)
            ddlInv.SelectedValue = dData.DocumentInventoryID
            ddlToInv.SelectedValue = dData.DocumentToInventoryID
        Else
            ' For an unsaved document, SelectedValue is only set when both lists have items, so an
            ' empty list is not given a value.
            If ddlInv.Items.Count > 0 And ddlToInv.Items.Count > 0 Then
                ddlInv.SelectedValue = dData.DocumentInventoryID
                ddlToInv.SelectedValue = dData.DocumentToInventoryID
            End If
        End If

        lbDocumentName.Text = dData.DocumentTypeName
        lbDocumentNumber.Text = dData.DocumentNumber
        ' Date.MinValue marks a missing document date, and today's date is then preselected.
        ' Assigning SelectedValue to a value the list does not contain raises an error, so each
        ' date list must include the value being set.
        If dData.DocumentDate = Date.MinValue Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = dData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = dData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = dData.DocumentDate.Year
        End If

        ' A document linked to another one (non-zero DocumentRefID) shows that document's number
        ' in the invoice box. Otherwise it shows the free-text invoice reference.
        If dData.DocumentRefID <> 0 Then
            txtInvoice.Text = dData.DocumentRefNumber
        Else
            txtInvoice.Text = dData.InvoiceRef
        End If
        txtNote.Text = dData.DocumentNote

        ' A missing due date selects -1 in each of the three due lists, so those lists need a -1
        ' entry for "no date".
        If dData.DueDate = Date.MinValue Then
            RdoDues_DdlDay.SelectedValue = -1
            RdoDues_DdlMonth.SelectedValue = -1
            RdoDues_DdlYear.SelectedValue = -1
        Else
            RdoDues_DdlDay.SelectedValue = dData.DueDate.Day
            RdoDues_DdlMonth.SelectedValue = dData.DueDate.Month
            RdoDues_DdlYear.SelectedValue = dData.DueDate.Year
        End If
        ' The Action query value is compared with the eAction members through Visual Basic's
        ' implicit conversion. Edit and any other value both show Save and Delete. Post swaps
        ' Delete for the cancel button. Without an Action parameter, the three buttons keep their
        ' current visibility.
        If Request.QueryString("Action") IsNot Nothing Then
            If Request.QueryString("Action") = eAction.Edit Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = eAction.Post Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = False
                btnCancelMaterial.Visible = True
            Else
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            End If
        End If
        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"
        ' Totals are shown only for a document with status 1 or higher, using the currency format
        ' and the InvC culture. Other statuses leave the summary labels as they were.
        If dData.DocumentStatus >= 1 Then
            lbSubTotal.Text = dData.DocSummary.SubTotal.ToString(formatObject.CurrencyFormat, InvC)
            lbDiscount.Text = dData.DocSummary.Discount.ToString(formatObject.CurrencyFormat, InvC)
            lbNetPrice.Text = dData.DocSummary.NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            lbTotalVAT.Text = dData.DocSummary.TotalVAT.ToString(formatObject.CurrencyFormat, InvC)
            lbGrandTotal.Text = dData.DocSummary.GrandTotal.ToString(formatObject.CurrencyFormat, InvC)
        End If

        ' The footer cell spans lColumnQty columns. This must match the detail table's column
        ' count for the footer to cover the full width.
        If docTypeProperty.IsUseCompareForm = True Then
            lColumnQty = 16
        Else
            lColumnQty = COLSPAN_COMPAREFORM
        End If


        ' Builds a tfoot row as raw HTML and assigns it to the ft literal. It lists who created,
        ' updated, approved and cancelled the document. Each name appears only when its staff id
        ' is positive, so a new document gets an empty pagination div.
        Dim sb_footer As New StringBuilder

        sb_footer.Append("<tfoot>")

        sb_footer.Append("<tr style=""height:25px;"">")
        sb_footer.Append("<td colspan=""" & lColumnQty & """>")

        sb_footer.Append("<div class=""pagination"">")

        If dData.InsertStaffID > 0 Then sb_footer.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(dData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        If dData.UpdateStaffID > 0 Then sb_footer.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(dData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        If dData.ApproveDocStaffID > 0 Then sb_footer.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(dData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        If dData.CancelStaffID > 0 Then sb_footer.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(dData.CancelStaffID) & "</span> &nbsp;&nbsp;")

        sb_footer.Append("</div>")

        sb_footer.Append("</td>")
        sb_footer.Append("</tr>")
        sb_footer.Append("</tfoot>")

        ft.Text = sb_footer.ToString
    End Sub
#End Region

    ''' <summary>
    ''' Refills the document year list. A selYear of 0 adds every year from startYearInCombo to
    ''' endYearInCombo. Any other value adds only the entry whose Value equals selYear, so the list
    ''' has one item, or none if the year is out of range.
    ''' </summary>
    Public Sub ShowYear(ByVal selYear As Integer)
        Dim objListItem As ListItem
        Dim ydata As List(Of DropDownListDate_Data)
        Dim i As Integer

        Me.RdoDocs_DdlYear.Items.Clear()
        ydata = ClsWebInventory.Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        If ydata.Count > 0 Then
            If selYear = 0 Then
                For i = 0 To ydata.Count - 1
                    objListItem = New ListItem
                    objListItem.Text = ydata.Item(i).Text
                    objListItem.Value = ydata.Item(i).Value
                    Me.RdoDocs_DdlYear.Items.Add(objListItem)
                Next
            Else
                For i = 0 To ydata.Count - 1
                    If selYear = ydata.Item(i).Value Then
                        objListItem = New ListItem
                        objListItem.Text = ydata.Item(i).Text
                        objListItem.Value = ydata.Item(i).Value
                        Me.RdoDocs_DdlYear.Items.Add(objListItem)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills the due-date year list with the full range, because a due date stays selectable and
    ''' never shrinks to one entry.
    ''' </summary>
    Public Sub ShowDueYear()
        Dim objListItem As ListItem
        Dim ydata As List(Of DropDownListDate_Data)
        Dim i As Integer

        Me.RdoDues_DdlYear.Items.Clear()
        ydata = ClsWebInventory.Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        If ydata.Count > 0 Then
            For i = 0 To ydata.Count - 1
                objListItem = New ListItem
                objListItem.Text = ydata.Item(i).Text
                objListItem.Value = ydata.Item(i).Value
                Me.RdoDues_DdlYear.Items.Add(objListItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same rule as ShowYear for months: 0 lists all months returned for langID, and any other
    ''' value keeps only the matching month.
    ''' </summary>
    Public Sub ShowMonth(ByVal selMonth As Integer)
        Dim objListItem As ListItem
        Dim mdata As List(Of DropDownListDate_Data)
        Dim i As Integer

        Me.RdoDocs_DdlMonth.Items.Clear()
        mdata = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        If mdata.Count > 0 Then
            If selMonth = 0 Then
                For i = 0 To mdata.Count - 1
                    objListItem = New ListItem
                    objListItem.Text = mdata.Item(i).Text
                    objListItem.Value = mdata.Item(i).Value
                    Me.RdoDocs_DdlMonth.Items.Add(objListItem)
                Next
            Else
                For i = 0 To mdata.Count - 1
                    If selMonth = mdata.Item(i).Value Then
                        objListItem = New ListItem
                        objListItem.Text = mdata.Item(i).Text
                        objListItem.Value = mdata.Item(i).Value
                        Me.RdoDocs_DdlMonth.Items.Add(objListItem)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always lists every month for the due date.
    ''' </summary>
    Public Sub ShowDueMonth()
        Dim objListItem As ListItem
        Dim mdata As List(Of DropDownListDate_Data)
        Dim i As Integer

        Me.RdoDues_DdlMonth.Items.Clear()
        mdata = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        If mdata.Count > 0 Then
            For i = 0 To mdata.Count - 1
                objListItem = New ListItem
                objListItem.Text = mdata.Item(i).Text
                objListItem.Value = mdata.Item(i).Value
                Me.RdoDues_DdlMonth.Items.Add(objListItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same rule as ShowYear for days: 0 lists every day, and any other value keeps only the
    ''' matching day, so a saved document shows a one-item day list.
    ''' </summary>
    Public Sub ShowDay(ByVal selDay As Integer)
        Dim objListItem As ListItem
        Dim ddata As List(Of DropDownListDate_Data)
        Dim i As Integer

        Me.RdoDocs_DdlDay.Items.Clear()
        ddata = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        If ddata.Count > 0 Then
            If selDay = 0 Then
                For i = 0 To ddata.Count - 1
                    objListItem = New ListItem
                    objListItem.Text = ddata.Item(i).Text
                    objListItem.Value = ddata.Item(i).Value
                    Me.RdoDocs_DdlDay.Items.Add(objListItem)
                Next
            Else
                For i = 0 To ddata.Count - 1
                    If selDay = ddata.Item(i).Value Then
                        objListItem = New ListItem
                        objListItem.Text = ddata.Item(i).Text
                        objListItem.Value = ddata.Item(i).Value
                        Me.RdoDocs_DdlDay.Items.Add(objListItem)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always lists every day for the due date.
    ''' </summary>
    Public Sub ShowDueDay()
        Dim objListItem As ListItem
        Dim ddata As List(Of DropDownListDate_Data)
        Dim i As Integer

        Me.RdoDues_DdlDay.Items.Clear()
        ddata = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        If ddata.Count > 0 Then
            For i = 0 To ddata.Count - 1
                objListItem = New ListItem
                objListItem.Text = ddata.Item(i).Text
                objListItem.Value = ddata.Item(i).Value
                Me.RdoDues_DdlDay.Items.Add(objListItem)
            Next
        End If
    End Sub

#Region "ShopInfo"
    ''' <summary>
    ''' Fills the source inventory list from the inventories allowed for the staff role and document
    ''' type. If that query returns nothing, it falls back to GetInventoryView for InvId. The
    ''' selection always comes from the page-level InvId, and the selShop argument is not read here.
    ''' </summary>
    Public Sub ShopInfo(ByVal selShop As Integer)
        Dim sdata As New List(Of Shop_Data)
        Dim i As Integer
        Dim listInventory_obj As New List(Of ListInventory_Data)

        objInv.ListInventoryName(staffRoleID, DocumentTypeID, listInventory_obj, "")

        If listInventory_obj.Count > 0 Then
            ' Clear empties the list, so the Count = 0 check that follows always passes and the
            ' list is rebuilt from scratch. Each item's text is the inventory name and its value
            ' is the inventory id.
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To listInventory_obj.Count - 1
                    ddlInv.Items.Insert(i, listInventory_obj(i).InventoryName)
                    ddlInv.Items(i).Value = listInventory_obj(i).InventoryID
                Next
            End If
        Else
            sdata = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To sdata.Count - 1
                    ddlInv.Items.Insert(i, sdata(i).ProductLevelName)
                    ddlInv.Items(i).Value = sdata(i).ProductLevelID
                Next
            End If
        End If

        ' Only selects when there are items. InvId must appear among the values or the assignment
        ' raises an error.
        If ddlInv.Items.Count > 0 Then
            ddlInv.SelectedValue = InvId
        End If
    End Sub

    ''' <summary>
    ''' Fills the destination inventory list with the inventories reachable from the currently
    ''' selected source in ddlInv. ddlInv must therefore be filled and selected first. The fallback
    ''' query uses fromInvID, while the first query uses the live ddlInv selection.
    ''' </summary>
    Public Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As Integer)
        Dim sdata As New List(Of Shop_Data)
        Dim i As Integer
        Dim listInventory_obj As New List(Of ListInventory_Data)

        objInv.ListInventoryViewForSelectInventory(ddlInv.SelectedValue, DocumentTypeID, listInventory_obj, "")

        If listInventory_obj.Count > 0 Then
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To listInventory_obj.Count - 1
                    ddlToInv.Items.Insert(i, listInventory_obj(i).InventoryName)
                    ddlToInv.Items(i).Value = listInventory_obj(i).InventoryID
                Next
            End If
        Else
            sdata = ClsWebInventory.Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To sdata.Count - 1
                    ddlToInv.Items.Insert(i, sdata(i).ProductLevelName)
                    ddlToInv.Items(i).Value = sdata(i).ProductLevelID
                Next
            End If
        End If

        ' Tries to preselect the destination whose value is 1. If no item has that value, the
        ' error is swallowed and the list keeps its default first item.
        If ddlToInv.Items.Count > 0 Then
            Try
                ddlToInv.SelectedValue = 1
            Catch ex As Exception

            End Try
        End If
    End Sub
#End Region

#Region "DisableButton"
    ''' <summary>
    ''' Sets confirm prompts on the action buttons, then enables, disables or hides them according
    ''' to the current document's status. The document comes from the compare-form wrapper or the
    ''' plain transfer data, matching how the page stores it.
    ''' </summary>
    Public Sub DisableButton()



        Dim dData As Document_Data
        If docTypeProperty.IsUseCompareForm Then
            dData = docTransferCompareData.MainDocument
        Else
            dData = docTransferData
        End If

        btnSave.Attributes.Item("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnDelete.Attributes.Item("onclick") = "if (! confirm('" & msgDelete & "')) return false;"

        ' When propertyAuthoizeWindows is non-zero, Approve and Cancel get an onclick that returns
        ' false, so clicking them in the browser never posts back. When it is zero, they ask for
        ' confirmation first.
        If propertyAuthoizeWindows = 0 Then
            btnAppove.Attributes.Item("onclick") = "if (! confirm('" & msgApprove & "')) return false;"
            btnCancelDocment.Attributes.Item("onclick") = "if (! confirm('" & msgCancel & "')) return false;"
        Else
            btnAppove.Attributes.Item("onclick") = "return false;"
            btnCancelDocment.Attributes.Item("onclick") = "return false;"
        End If

        Select Case dData.DocumentStatus
            ' While a document is being constructed, only Save and Cancel stay usable. The create,
            ' search, approve, print and multi-edit controls are also hidden with display:none,
            ' which hides them as well as disabling them.
            Case eDocumentStatus.Construct
                btnCreateDocument.Disabled = True
                btnCreateDocumentfromTemplate.Disabled = True
                btnSearchRequestDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnCreateDocument.Style.Add("display", "none")
                btnCreateDocumentfromTemplate.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

            ' With no document loaded, only creation and search are offered. Creation also depends
            ' on the staff's PO permission. The source inventory list is rebuilt for InvId, and
            ' every header input is locked until a document is created or opened.
            Case eDocumentStatus.None
                If objInv.StaffCanPODocument Then
                    btnCreateDocument.Disabled = False
                    btnCreateDocumentfromTemplate.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                    btnCreateDocumentfromTemplate.Disabled = True
                End If
                btnSearchRequestDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True

                ShopInfo(InvId)
                ddlInv.Enabled = False
                ddlToInv.Enabled = False
                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                RdoDues_DdlDay.Enabled = False
                RdoDues_DdlMonth.Enabled = False
                RdoDues_DdlYear.Enabled = False
                txtInvoice.ReadOnly = True
                txtNote.ReadOnly = True

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

            ' A document awaiting approval enables editing and printing. Approve and Cancel depend
            ' on the staff's approve and cancel permissions. Print is made visible again by
            ' clearing its display style.
            Case eDocumentStatus.WaitForApprove
                btnCreateDocument.Disabled = False
                btnCreateDocumentfromTemplate.Disabled = False
                btnSeachDocument.Disabled = False
                btnSearchRequestDocument.Disabled = False
                btnSave.Disabled = False

                If objInv.StaffCanApproveDocument Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If

                If objInv.StaffCanCancelDocument Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If

                btnPrint.Disabled = False
                btnPrint.Style.Add("display", "")

            ' Finished documents (approved, cancelled, deleted, Waste2) can be printed, and the
            ' Cancel button stays enabled. Save, Approve and multi-edit are disabled and hidden.
            Case eDocumentStatus.Approved, eDocumentStatus.Cancel, eDocumentStatus.Deleted, eDocumentStatus.Waste2
                btnCreateDocument.Disabled = False
                btnCreateDocumentfromTemplate.Disabled = False
                btnSearchRequestDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = False

                cmdEditMultipleDocDetail.Style.Add("display", "none")
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")

        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Packs one unit into a list item value as "UnitLargeID|stock|price". For example, unit 5 with
    ''' price "12.50" gives "5|&lt;span ...&gt;...&lt;/span&gt;|12.50". The pieces must not contain
    ''' "|", or the split in RetrieveAllUnitValueFromUnitCombo would shift the fields.
    ''' </summary>
    Private Function GetUnitValueFromMaterialUnitForDocDetail(ByVal materialUnitForDocDetail As List(Of MaterialUnitForDocDetail_Data), ByVal index As Integer, _
                                                             ByVal strCurrentStockAmount As String, ByVal strDefaultPrice As String) As String
        Return materialUnitForDocDetail(index).UnitLargeID & "|" & strCurrentStockAmount & "|" & strDefaultPrice
    End Function

    ''' <summary>
    ''' Reverses GetUnitValueFromMaterialUnitForDocDetail. An empty value yields id 0 and empty
    ''' stock text. A non-numeric first piece leaves the id at 0. strDefaultPrice is written only
    ''' when a third piece exists, so otherwise it keeps the caller's value.
    ''' </summary>
    Private Sub RetrieveAllUnitValueFromUnitCombo(ByVal unitValue As String, ByRef unitLargeID As Integer, ByRef strCurrentStockAmount As String, ByRef strDefaultPrice As String)
        unitLargeID = 0
        strCurrentStockAmount = ""

        If unitValue = "" Then Exit Sub
        Dim strVal() As String = Split(unitValue, "|")

        If strVal.Length > 0 Then
            If IsNumeric(strVal(0)) Then
                unitLargeID = CInt(strVal(0))
            End If
        End If

        If strVal.Length > 1 Then
            strCurrentStockAmount = strVal(1)
        End If

        If strVal.Length > 2 Then
            strDefaultPrice = strVal(2)
        End If
    End Sub

    ''' <summary>
    ''' Returns only the unit id from a packed unit value, or 0 when the value is empty or its first
    ''' piece is not numeric.
    ''' </summary>
    Private Function RetrieveUnitLargeIDFromUnitCombo(ByVal unitValue As String) As Integer
        Dim strCurrentStockAmount As String = ""
        Dim strDefaultPrice As String = ""
        Dim unitLargeID As Integer

        RetrieveAllUnitValueFromUnitCombo(unitValue, unitLargeID, strCurrentStockAmount, strDefaultPrice)

        Return unitLargeID
    End Function

    ''' <summary>
    ''' Rebuilds ddlUnit for one material and picks a unit. With selUnitID above -1 (editing a
    ''' line), it picks the unit with that id. Otherwise it picks the unit flagged IsDefault. It
    ''' also fills the stock label, the hidden fields and, depending on actionby, the price box.
    ''' </summary>
    Private Sub UnitName(ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        Dim listMaterialUnit_obj As New List(Of MaterialUnitForDocDetail_Data)
        Dim sValue As String = ""
        Dim sUnitStock As String = ""
        Dim sSelectedUnitStock As String = ""
        Dim sSelectedUnitPrice As String = ""
        Dim sUnitPrice As String = ""
        Dim listItem_obj As ListItem

        ddlUnit.Items.Clear()
        Dim dtCurrentStock As DataTable = New DataTable
        Dim sSearchCurrentStock As String
        Dim qty As Decimal = 0
        Dim unitQty As Decimal = 0
        Dim dData As Document_Data

        ' Current stock is taken over the current month, from the first of the month up to today
        ' at midnight, for the document's shop.
        Dim FDate As New DateTime(Date.Now.Year, Date.Now.Month, 1)
        Dim TDate As New DateTime(Date.Now.Year, Date.Now.Month, Date.Now.Day)

        If docTypeProperty.IsUseCompareForm Then
            dData = docTransferCompareData.MainDocument
        Else
            dData = docTransferData
        End If

        ' If the stock query fails, the error text goes to msgResponse with a "1 :" prefix.
        ' dtCurrentStock then stays an empty table, so the base quantity stays 0.
        Try
            dtCurrentStock = ClsWebInventory.Documents.CreateDummyCurrentStockByMaterial(objDB, objCnn, FDate, TDate, dData.DocumentShopID, materialID)
        Catch ex As Exception
            msgResponse.Text = "1 : " & ex.ToString
        End Try

        sSearchCurrentStock = ""
        unitQty = 0
        qty = 0
        sValue = ""
        sUnitStock = ""
        sSelectedUnitStock = ""
        sUnitPrice = ""
        sSelectedUnitPrice = ""

        Try

            If dtCurrentStock.Rows.Count > 0 Then
                sSearchCurrentStock = "productid=" & materialID
                Dim drsCurrentStock() As DataRow
                ' Picks the first stock row whose productid equals the material. With no matching
                ' row, qty stays 0 and every unit shows zero stock.
                drsCurrentStock = dtCurrentStock.Select(sSearchCurrentStock)
                If drsCurrentStock.GetUpperBound(0) >= 0 Then
                    qty = drsCurrentStock(0).Item("qty")
                End If
            End If

            listMaterialUnit_obj = objInv.GetMaterialUnitNameForAddUpdateDocDetail(dData, editDocDetailID, materialID, False, ShopID)

            If listMaterialUnit_obj.Count > 0 Then
                For i As Integer = 0 To listMaterialUnit_obj.Count - 1
                    ' Converts the base quantity into each unit as qty × UnitLargeRatio ÷
                    ' UnitSmallRatio. For example, qty 24 with ratios 1 and 12 gives 2. A zero or
                    ' negative UnitSmallRatio shows 0 instead of dividing.
                    If listMaterialUnit_obj.Item(i).UnitSmallRatio > 0 Then
                        unitQty = (qty * listMaterialUnit_obj.Item(i).UnitLargeRatio) / listMaterialUnit_obj.Item(i).UnitSmallRatio
                    Else
                        unitQty = 0
                    End If
                    sUnitStock = "<span style=""color:blue;"">" & unitQty.ToString(formatObject.MaterialQtyFormat, InvC) & " " & listMaterialUnit_obj.Item(i).UnitLargeName & "</span>"

                    ' A default price of zero or less is stored as an empty string. The unit
                    ' change further down then leaves the price box unchanged.
                    If listMaterialUnit_obj.Item(i).DefaultPrice > 0 Then
                        sUnitPrice = listMaterialUnit_obj.Item(i).DefaultPrice.ToString(formatObject.CurrencyFormat, InvC)
                    Else
                        sUnitPrice = ""
                    End If
                    listItem_obj = New ListItem
                    listItem_obj.Text = listMaterialUnit_obj.Item(i).UnitLargeName
                    listItem_obj.Value = GetUnitValueFromMaterialUnitForDocDetail(listMaterialUnit_obj, i, sUnitStock, sUnitPrice)

                    ddlUnit.Items.Add(listItem_obj)

                    ' If several units match (the same id or more than one IsDefault), the last
                    ' one in the loop wins. hdfStockOnHand is formatted with the currency format,
                    ' while the label uses the material quantity format.
                    If selUnitID > -1 Then ' Edit
                        If listMaterialUnit_obj.Item(i).UnitLargeID = selUnitID Then
                            sValue = listItem_obj.Value
                            hdfStockOnHand.Value = unitQty.ToString(formatObject.CurrencyFormat, InvC)
                            sSelectedUnitStock = sUnitStock
                            sSelectedUnitPrice = sUnitPrice
                        End If
                    Else
                        If listMaterialUnit_obj.Item(i).IsDefault Then
                            sValue = listItem_obj.Value
                            hdfStockOnHand.Value = unitQty.ToString(formatObject.CurrencyFormat, InvC)
                            sSelectedUnitStock = sUnitStock
                            sSelectedUnitPrice = sUnitPrice
                        End If
                    End If
                Next

            Else
                ' With no units, a single "--" item with value -1 is shown. sValue stays empty, so
                ' nothing is selected and hdfMaterialUnitID is cleared.
                ddlUnit.Items.Insert(0, "--")
                ddlUnit.Items(0).Value = -1
            End If

            ' A looked-up material shows the selected unit's price; on other actions the price
            ' box keeps what it holds.
            If sValue <> "" Then
                ddlUnit.SelectedValue = sValue
                If actionby = FocusControl.Code Then txtPricePerUnit.Text = sSelectedUnitPrice
            End If

            ' A change of unit replaces the price box with the selected unit's price, only when
            ' that unit has a positive default price.
            Select Case actionby
                Case FocusControl.Unit
                    If sSelectedUnitPrice <> "" Then
                        txtPricePerUnit.Text = sSelectedUnitPrice
                    End If
            End Select

            lbMaterialStock.Text = sSelectedUnitStock

            ' The hidden fields keep the material, the packed unit value and the detail line id
            ' across postbacks. The packed value can be split with
            ' RetrieveAllUnitValueFromUnitCombo.
            hdfMaterialID.Value = materialID
            hdfMaterialUnitID.Value = sValue
            hdfDocDetailID.Value = editDocDetailID

        Catch ex As Exception
            ' Any failure while building the list is written to msgResponse with a "2 :" prefix.
            ' The controls keep whatever state they had reached.
            msgResponse.Text = "2 : " & ex.ToString
        End Try

    End Sub
End Class
