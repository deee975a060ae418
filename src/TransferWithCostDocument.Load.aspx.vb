Imports pRoMiSeLanguage
Imports POSMySQL
Imports POSMySQL.POSControl
Imports MySql
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports ClsWebInventory
Imports ClsWebInventory.InventoryUtil
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports POSInventoryPOROModule

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the normal-form document; the approve handler checks its DocDetailList when the
    ''' compare form is off, and a new empty instance is made on every request at 467.
    ''' </summary>
    Private docTransferData As Document_Data
    ''' <summary>
    ''' Holds the compare-form document; when IsUseCompareForm is true, the approve handler checks
    ''' stock and empty lines against its MainDocument instead of docTransferData.
    ''' </summary>
    Private docTransferCompareData As DocumentWithCompareMaterial_Data
    ''' <summary>
    ''' Set from the TransferWithCostDocument type settings in
    ''' InitialDocumentFormFromDocumentTypeProperty. It decides the normal or compare layout, which
    ''' buttons are hidden, the amount-only edit rule and the percent cap that SetLanguage puts into
    ''' msgTransferUpToAmount.
    ''' </summary>
    Private docTypeProperty As DocumentTypeProperty_Data
    ''' <summary>
    ''' Built at 469 from the open connection, staff, inventory and language.
    ''' InitialDocumentFormFromDocumentTypeProperty calls it, so it must exist before that call.
    ''' </summary>
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Column span of the footer total cells. It is 10 in the normal form and 12 in the compare
    ''' form with both request columns shown. SetDisplayLastRequestAmountColumn uses a literal 11
    ''' when only the original request column is shown.
    ''' </summary>
    Private Const COLSPAN_NORMALFORM As Integer = 10
    Private Const COLSPAN_COMPAREFORM As Integer = 12

    Protected WithEvents lt As System.Web.UI.WebControls.Label
    Protected WithEvents btnCreateDocument As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSearchRequestDocument As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCreateDocumentfromTemplate As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSeachDocument As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnSave As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnAppove As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelDocment As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPrint As System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' The hidden document keys survive postbacks, and the event handlers build every Action 2
    ''' redirect and popup URL from them.
    ''' </summary>
    Protected WithEvents hdfDocumentID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfDocumentShopID As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Set to 1 or 0 from the inventory module's authorize-on-approve setting, so the setting is
    ''' there for the client side of the page.
    ''' </summary>
    Protected WithEvents hdfAuthoizeWindows As System.Web.UI.WebControls.HiddenField
    Protected WithEvents lb1 As System.Web.UI.WebControls.Label
    Protected WithEvents lb2 As System.Web.UI.WebControls.Label
    Protected WithEvents lb3 As System.Web.UI.WebControls.Label
    Protected WithEvents ddlInv As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb6 As System.Web.UI.WebControls.Label
    Protected WithEvents lb4 As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Anyone not signed in goes to logout. Each request opens the connection, reads the required
    ''' query values, builds pms_url, loads settings, sets up the form from the document type, and
    ''' applies language texts. Dates, shops and the Action dispatch run only on the first load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated = True Then
            Documents.ClickOnceButton(Me.Page, btnSaveMaterial)
            ' The connection opened here is the objCnn that later event handlers in the same
            ' request use for their property queries.
            objCnn = objDB.EstablishConnection
            ' รับค่า Parameter ที่ส่งมา
            ' ASSIGN language environment variables

            If Request.QueryString("LangID") IsNot Nothing And IsNumeric(Request.QueryString("LangID")) Then
                ' LangID, StaffID, StaffRoleID, DocumentTypeID and RequestDocumentTypeID must each
                ' be present and numeric. Otherwise the request goes to logout, and
                ' Response.Redirect ends the response there.
                langID = CInt(Request.QueryString("LangID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffID") IsNot Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffRoleID") IsNot Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("DocumentTypeID") IsNot Nothing And IsNumeric(Request.QueryString("DocumentTypeID")) Then
                DocumentTypeID = CInt(Request.QueryString("DocumentTypeID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("RequestDocumentTypeID") IsNot Nothing And IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
                RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            'End
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")

            ' One message buffer shared by the shop, load and create calls below; whatever they
            ' leave in it is shown or passed to CheckForWorkingDocument.
            Dim xErr As String = ""
            Dim shopData As New List(Of Shop_Data)
            Shops.InventoryDefault(objDB, objCnn, staffRoleID, shopData, xErr)

            ' InvenID 1 gives headHQOrBranch 0 and any other value gives 1. For example, InvenID=3
            ' gives 1, and 465 appends "&headHQOrBranch=1" to pms_url, so every later redirect and
            ' popup URL carries it.
            InvId = CInt(Request.QueryString("InvenID"))
            If (Request.QueryString("InvenID") = 1) Then
                'Center
                headHQOrBranch = 0
            Else
                'Branch
                headHQOrBranch = 1
            End If

            ' These property values are kept for the print handler, which picks the report page
            ' from PrintDefaultCystalOrPrintOtherCystal.
            ReceiveSetting = Shops.GetPropertyValue(objDB, objCnn)

            pms_url &= "&headHQOrBranch=" & headHQOrBranch

            ' Fresh, empty containers are made on every request, so the handlers call
            ' LoadNewDocument before they read document lines.
            docTransferData = New Document_Data
            docTransferCompareData = New DocumentWithCompareMaterial_Data
            ' objInv must be created before 470, because the form setup asks it about templates,
            ' multi-line editing and authorization.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
            ' This runs before SetLanguage, which reads docTypeProperty. If the order were
            ' reversed, the read would fail inside SetLanguage's empty Catch and the labels after
            ' that point would keep their markup text.
            InitialDocumentFormFromDocumentTypeProperty()

            xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            ' A fixed en-US culture, independent of the chosen language.
            InvC = New CultureInfo("en-US")

            '-- Set Language
            SetLanguage()

            ' Defaults are set only on the first load, so values chosen on the page survive
            ' postbacks through view state.
            If Page.IsPostBack = False Then
                '-------------- Date --------------
                '--ฝ่ายออกเอกสาร
                ShowYear(0)
                ' The document date defaults to today's year, month and day.
                RdoDocs_DdlYear.SelectedValue = Now.Year
                '--ฝ่ายครบกำหนด
                ShowDueYear()
                ' The due-date year, month and day dropdowns are each preset to the value -1.
                RdoDues_DdlYear.SelectedValue = -1
                '--ฝ่ายออกเอกสาร
                ShowMonth(0)
                RdoDocs_DdlMonth.SelectedValue = Now.Month
                '--ฝ่ายครบกำหนด
                ShowDueMonth()
                RdoDues_DdlMonth.SelectedValue = -1
                '--ฝ่ายออกเอกสาร
                ShowDay(0)
                RdoDocs_DdlDay.SelectedValue = Now.Day
                '--ฝ่ายครบกำหนด
                ShowDueDay()
                RdoDues_DdlDay.SelectedValue = -1
                'End 
                '------------------------------------
                '-- แสดงข้อมูลร้าน Center และ Shop
                If InvId = 1 Then
                    ' The center inventory (1) loads shop info with 0, and every other inventory
                    ' loads its own ID.
                    ShopInfo(0)
                Else
                    ShopInfo(InvId)
                End If
                ' The source list starts on the request's inventory. Destinations are then filled
                ' from it, just as a later change of ddlInv does.
                ddlInv.SelectedValue = InvId
                ToShopInfo(0, ddlInv.SelectedValue)
                'End

                '-- แสดงข้อมูลสำหรับ Controls อื่นๆ
                If checkConHQ = True Then

                    ' Dispatch on Action: none checks for a working document; 1 opens a searched
                    ' document; 2 reopens the current one; 3 loads only with ModeEdit; 4 copies; 5
                    ' builds from a template. A non-numeric Action does nothing, and all of this
                    ' needs checkConHQ to be true.
                    If Request.QueryString("Action") IsNot Nothing Then
                        If IsNumeric(Request.QueryString("Action")) Then
                            ' มาจากการค้นหา
                            If Request.QueryString("Action") = 1 Then
                                ' A DocumentID of zero or below skips loading and falls back to
                                ' the working-document check.
                                If Request.QueryString("DocumentID") > 0 Then
                                    ' สามารถโหลดเอกสารได้
                                    If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), xErr) = True Then
                                        ' After a successful load, buttons are adjusted and the
                                        ' detail table is drawn with no focus target.
                                        DisableButton()
                                        ShowReport(FocusControl.Initail)
                                    Else
                                        ' ไม่สามารถโหลดเอกสารได้เพราะเงื่อนไข
                                        CheckForWorkingDocument(staffID, xErr)
                                    End If
                                Else
                                    CheckForWorkingDocument(staffID, xErr)
                                End If

                                ' มาจากการสร้าง Document ใหม่
                            ElseIf Request.QueryString("Action") = 2 Then
                                ' Unlike Action 3, Action 2 passes the OldDocument keys through
                                ' from the query string.
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), xErr) = True Then
                                    DisableButton()
                                    ShowReport(FocusControl.Initail)
                                    ' ให้ Focus ที่ช่อง Code ที่จะทำการเพิ่ม Material
                                    If Request.QueryString("ModeEdit") IsNot Nothing Then
                                    Else
                                        ' The cursor goes to the code box for a new line, except
                                        ' when ModeEdit is present.
                                        txtCode.Focus()
                                    End If
                                Else
                                    ' Show Message
                                    msgResponse.Text = xErr
                                    CheckForWorkingDocument(staffID, xErr)
                                End If

                                ' มาจากการค้นหาใน หน้าจอของ Material Search
                            ElseIf Request.QueryString("Action") = 3 Then
                                ' Action 3 without ModeEdit loads nothing on the first load.
                                If Request.QueryString("ModeEdit") IsNot Nothing Then
                                    ' No old document keys are passed for an edit from material
                                    ' search, so both are 0.
                                    If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, xErr) = True Then
                                        DisableButton()
                                        ShowReport(FocusControl.Initail)
                                    Else
                                        msgResponse.Text = xErr
                                        CheckForWorkingDocument(staffID, xErr)
                                    End If
                                End If

                                ' มาจากการค้นหา ในหน้าจอของ Copy
                            ElseIf Request.QueryString("Action") = 4 Then
                                ' The argument order here is DocumentID then DocumentShopID, the
                                ' reverse of LoadNewDocument's shop-first order.
                                If CreateNewDocument(Request.QueryString("DocumentID"), Request.QueryString("DocumentShopID"), Request.QueryString("DocumentStatus"), Request.QueryString("RefDocumentShopID"), xErr) = True Then
                                    ' On success the redirect reads the keys from the hidden
                                    ' fields, so the new document opens through the Action 2 path.
                                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                Else
                                    msgResponse.Text = xErr
                                    CheckForWorkingDocument(staffID, xErr)
                                End If
                            ElseIf Request.QueryString("Action") = 5 Then
                                ' Building from a template also ends in the Action 2 view, using
                                ' the keys found in the hidden fields.
                                If CreateNewDocumentFromTemplate(Request.QueryString("DocumentID"), Request.QueryString("DocumentShopID"), xErr) = True Then
                                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                Else
                                    msgResponse.Text = xErr
                                    CheckForWorkingDocument(staffID, xErr)
                                End If
                            End If
                        End If
                    Else
                        ' ตรวจสอบว่ามีเอกสารอยู่แล้วหรือไม่
                        CheckForWorkingDocument(staffID, xErr)
                    End If
                End If
            End If
        Else
            ' Requests that are not authenticated never reach any page setup.
            Response.Redirect("../logout.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Shapes the form from the document type. It hides the template, create and multi-edit buttons
    ''' when they are not allowed, limits line editing to the amount when required, and switches
    ''' between the normal layout and the compare layout, whose request columns change the footer
    ''' column spans. It also records the authorize-on-approve setting.
    ''' </summary>
    Private Sub InitialDocumentFormFromDocumentTypeProperty()

        ' Without a template for this document type, the template button is hidden but still
        ' rendered.
        If objInv.HasTemplateForThisDocumentType(DocumentType.TransferWithCostDocument) = False Then
            btnCreateDocumentfromTemplate.Style.Add("display", "none")
        End If

        ' Loaded after the template check and before every rule below that reads it.
        docTypeProperty = objInv.GetDocumentTypePropertyData(DocumentType.TransferWithCostDocument)

        'check this document type can create new document from template only
        If docTypeProperty.NewDocumentOnlyFromTemplate Then btnCreateDocument.Style.Add("display", "none")

        'check this document can edit at detail level only amount
        If docTypeProperty.CanEditDocDetailOnlyAmount = 1 Then
            ' When CanEditDocDetailOnlyAmount is 1, price, discount and discount type are locked,
            ' leaving amount, unit and VAT editable on a line.
            txtPricePerUnit.Enabled = False 'control disabled
            txtDiscount.Enabled = False ''control disabled
            ddlDiscount.Enabled = False 'control disabled
        End If

        If objInv.CanEditMultipleDocDetail = False Then
            cmdEditMultipleDocDetail.Style.Add("display", "none")
        End If

        ' The normal form hides both request-amount columns and spans totals over 10 cells. It
        ' also enables code entry and material search.
        If docTypeProperty.IsUseCompareForm = False Then
            'หน้าจอคำขอและการเบิก ไม่แสดงข้อมูลส่วนนี้
            thRequestAmount.Style.Add("display", "none")
            thRequestOriginalAmount.Style.Add("display", "none")
            tdRequestAmount.Style.Add("display", "none")
            tdRequestOriginalAmount.Style.Add("display", "none")
            lblOriginalRequestAmount.Style.Add("display", "none")
            lblRequestAmount.Style.Add("display", "none")

            tdDocumentSubTotal.ColSpan = COLSPAN_NORMALFORM
            tdDocumentDiscount.ColSpan = COLSPAN_NORMALFORM
            tdDocumentNetPrice.ColSpan = COLSPAN_NORMALFORM
            tdDocumentTotalVAT.ColSpan = COLSPAN_NORMALFORM
            tdDocumentGrandTotal.ColSpan = COLSPAN_NORMALFORM

            txtCode.Enabled = True
            btnSearchMaterial.Visible = True
        Else
            'Show Original Request Qty
            thRequestOriginalAmount.Style.Add("display", "")
            tdRequestOriginalAmount.Style.Add("display", "")
            lblOriginalRequestAmount.Style.Add("display", "")

            'By default, don't show last request amount column
            SetDisplayLastRequestAmountColumn(False)

            txtCode.Enabled = False
            btnSearchMaterial.Visible = False
        End If

        '-------------- Reviced Windows Form ----------------------
        If objInv.AuthorizeWindowWhenApproveDocument = True Then
            ' The setting is first kept in the page field and then copied into the hidden field as
            ' 1 or 0.
            propertyAuthoizeWindows = 1
        Else
            propertyAuthoizeWindows = 0
        End If

        If propertyAuthoizeWindows = 1 Then
            hdfAuthoizeWindows.Value = 1
        Else
            hdfAuthoizeWindows.Value = 0
        End If
    End Sub
    ''' <summary>
    ''' Shows or hides the "#" request-amount column and keeps the footer spans in step with it. For
    ''' example, the compare-form default hides it, so the original column plus 10 gives 11 cells;
    ''' showing it gives 12.
    ''' </summary>
    Private Sub SetDisplayLastRequestAmountColumn(ByVal isDisplayColumn As Boolean)
        If isDisplayColumn Then
            thRequestAmount.Style.Add("display", "")
            tdRequestAmount.Style.Add("display", "")
            lblRequestAmount.Style.Add("display", "")

            tdDocumentSubTotal.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentDiscount.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentNetPrice.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentTotalVAT.ColSpan = COLSPAN_COMPAREFORM
            tdDocumentGrandTotal.ColSpan = COLSPAN_COMPAREFORM

        Else
            thRequestAmount.Style.Add("display", "none")
            tdRequestAmount.Style.Add("display", "none")
            lblRequestAmount.Style.Add("display", "none")

            tdDocumentSubTotal.ColSpan = 11
            tdDocumentDiscount.ColSpan = 11
            tdDocumentNetPrice.ColSpan = 11
            tdDocumentTotalVAT.ColSpan = 11
            tdDocumentGrandTotal.ColSpan = 11

        End If
    End Sub

    ''' <summary>
    ''' Reads label and message texts from Resources\Language02.xml by group and fixed position for
    ''' langID. ListLangData is reloaded for each group. GetLangText calls supply fallback text. Any
    ''' exception, such as a missing file or a short list, stops the rest silently.
    ''' </summary>
    Sub SetLanguage()
        Dim langFileName As String
        Dim langPath As String
        Try
            langFileName = "Language02.xml"
            langPath = Request.PhysicalApplicationPath
            langPath &= "\Resources\"
            langPath &= langFileName
            '-- DOCUMENT Button 
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 1, -1, langID, langPath)

            btnCreateDocument.InnerText = ListLangData(0).Lang       'สร้างใบเบิกใหม่
            btnSeachDocument.InnerText = ListLangData(1).Lang          'ค้นหาใบเบิก
            btnSave.InnerText = ListLangData(2).Lang            'บันทึก
            btnAppove.InnerText = ListLangData(3).Lang          'อนุมัติ
            btnCancelDocment.InnerText = ListLangData(4).Lang      'ยกเลิกเอกสาร
            btnPrint.InnerText = ListLangData(5).Lang         'พิมพ์เอกสาร
            btnSaveMaterial.InnerText = ListLangData(6).Lang       'บันทึกสินค้า
            btnCancelMaterial.InnerText = ListLangData(7).Lang         'ยกเลิกสินค้า
            btnDelete.InnerText = ListLangData(8).Lang         'ลบสินค้า
            btnSearchRequestDocument.InnerText = ListLangData(9).Lang   ' ค้นหารายการ คำขอสินค้า
            ' This overwrites the text just set at 697, so the button shows index 9 or its
            ' fallback text.
            btnSearchRequestDocument.InnerText = GetLangText(ListLangData, 9, "สร้างเอกสารจากใบขอสินค้า") 'สร้างเอกสารจากใบขอสินค้า
            btnCreateDocumentfromTemplate.InnerText = GetLangText(ListLangData, 10, "สร้างเอกสารใหม่จากเทมเพลท") 'สร้างเอกสารใหม่จากเทมเพลท
            cmdEditMultipleDocDetail.InnerText = GetLangText(ListLangData, 12, "Edit Multiple Detail") 'Edit Multiple Document Detail

            ' Group 2 supplies the header field labels, and index 10 gives the page title.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 2, -1, langID, langPath)

            lb1.Text = ListLangData(0).Lang  'เลขที่
            lb2.Text = ListLangData(1).Lang  'เลขที่พาเลท
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang    'ประเภท
            lb5.Text = ListLangData(4).Lang    'วันที่
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang   'วันที่ครบกำหนดชำระ
            lb8.Text = ListLangData(7).Lang
            lt.Text = ListLangData(10).Lang   'ใบเบิกสินค้าสำหรับการโอน 
            '--List 3
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 3, -1, langID, langPath)
            'Code  ---- Label Header
            lh1.Text = ListLangData(0).Lang '"รหัส"
            lh2.Text = ListLangData(1).Lang '"สินค้า"

            ' The compare form takes its amount and total headers from indexes 12 and 13, with
            ' fallback text. The normal form uses fixed indexes 2 and 10.
            If docTypeProperty.IsUseCompareForm Then
                lblAmount.Text = GetLangText(ListLangData, 12, "Qty(Transfer)") 'จำนวน
                lh8.Text = GetLangText(ListLangData, 13, "Total(Transfer)")  'รวม(โอน)
            Else
                lblAmount.Text = ListLangData(2).Lang
                lh8.Text = ListLangData(10).Lang 'รวม
            End If

            lblRequestOriginalAmount.Text = GetLangText(ListLangData, 11, "Qty(Request)")  'จำนวน (ขอ)
            ' The same text as the original request label plus "#", so the two request columns can
            ' be told apart.
            lblRequestAmount.Text = GetLangText(ListLangData, 11, "Qty (Request)") & "#"  'จำนวน (ขอ)
            lh4.Text = ListLangData(6).Lang       'ราคาต่อหน่วย
            lh5.Text = ListLangData(7).Lang       'ส่วนลด
            lh6.Text = ListLangData(8).Lang       'ส่วนลด
            lh7.Text = ListLangData(9).Lang       'VAT

            lblCurrentStock.Text = ListLangData(5).Lang 'สินค้า
            '-- List 4
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10003, 4, -1, langID, langPath)

            lf1.Text = ListLangData(0).Lang  'ยอดรวมก่อนหักส่วนลด
            lf2.Text = ListLangData(1).Lang  'ส่วนลด
            lf3.Text = ListLangData(2).Lang    'ราคาหลังหักส่วนลด
            lf4.Text = ListLangData(3).Lang     'ภาษีมูลค่าเพิ่ม
            '-- Total
            lf5.Text = ListLangData(4).Lang       'ยอดเงินสุทธิ
            '-- List 5
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 5, -1, langID, langPath)
            msgSave = ListLangData(0).Lang 'บันทึกข้อมูลเรียบร้อยแล้ว
            msgApprove = ListLangData(1).Lang  'อนุมัติการทำงานเรียบร้อยแล้ว
            msgCancel = ListLangData(2).Lang  'ยกเลิกการทำงานเรียบร้อยแล้ว
            msgDelete = ListLangData(3).Lang  'ลบสินค้าออกจากเอกสารเรียบร้อยแล้ว
            msgCheckMaterial = ListLangData(4).Lang  'กรุณาตรวจสอบรายการสินค้าก่อนนำเข้าสต๊อก

            ' Built with the percent from docTypeProperty. For example, a percent of 10 gives text
            ' 5, then " 10 ", then text 6. The save handler shows this when an Action 3 amount is
            ' over the cap.
            msgTransferUpToAmount = GetLangText(ListLangData, 5, "ระบบไม่อนุญาตให้โอนสินค้าเกิน") & " " & docTypeProperty.CanReceiveAmountUpToPercent & " " & GetLangText(ListLangData, 6, "% ของจำนวนขอสินค้า") 'ระบบไม่อนุญาตให้ตรวจรับเกิน XX % ของจำนวนขอสินค้า

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draws the detail table with the compare or normal renderer chosen by the document type;
    ''' actionBy tells it which control triggered the redraw.
    ''' </summary>
    Private Sub ShowReport(ByVal actionBy As FocusControl)
        If (docTypeProperty.IsUseCompareForm) Then
            ShowReport_CompareDocument(actionBy)
        Else
            ShowReport_NormalDocument(actionBy)
        End If
    End Sub


End Class
