''' <summary>Each pop-up button registers its window.open script with the page's values.</summary>
Public Class PopupTests
    ''' <summary>
    ''' Rest follows every expected pop-up URL. It is PageQuery with a leading "&amp;" plus
    ''' headHQOrBranch=0.
    ''' </summary>
    Private Const Rest As String = "&LangID=2&StaffID=1&StaffRoleID=1&DocumentTypeID=46&RequestDocumentTypeID=17&InvenID=1&headHQOrBranch=0"

    Private Shared Function Script(ByVal page As PageClient) As String
        ' Captures the first window.open argument up to its closing quote. With no script it
        ' returns "", so the equality fails instead of throwing.
        Return Regex.Match(page.Html, "window\.open\('([^']*)'").Groups(1).Value
    End Function

    ''' <summary>
    ''' Each URL keeps {0} for the document id, which is filled in after the save. Source 1 and
    ''' destination 2 appear only where a button passes them.
    ''' </summary>
    <Theory>
    <InlineData("btnSeachDocument", "SearchTranferOrRequestDocument.aspx?RequestFormID=TransferWithCostDocument&DocumentID={0}&DocumentShopID=1&selInvID=1&selToInvID=2")>
    <InlineData("btnSearchRequestDocument", "SearchTranferOrRequestDocument.aspx?Action=4&RequestFormID=TransferWithCostDocument&DocumentID={0}&DocumentShopID=1&selInvID=1&selToInvID=2")>
    <InlineData("btnCreateDocumentfromTemplate", "SearchDocumentTemplate.aspx?Action=5&RequestFormID=TransferWithCostDocument&DocumentID={0}&DocumentShopID=1&selInvID=1")>
    <InlineData("btnSearchMaterial", "SearchMaterials.aspx?Action=2&RequestFormID=TransferWithCostDocument&DocumentID={0}&DocumentShopID=1")>
    <InlineData("cmdEditMultipleDocDetail", "DocumentTemplate_EditMultiMaterials.aspx?Action=6&requestFormID=TransferWithCostDocument&DocumentID={0}&DocumentShopID=1&DisplayPrice=1&DisplayCurrentStock=1")>
    Public Sub ButtonOpensItsPage(ByVal button As String, ByVal url As String)
        ' The document must be saved first so that hdfDocumentID holds an id for the URL.
        Dim page As PageClient = Steps.NewSavedDocument()
        Dim id As String = page.Value("hdfDocumentID")
        Assert.Equal(String.Format(url, id) & Rest, Script(page.PostBack(button)))
    End Sub

    ''' <summary>
    ''' Setting 1 opens the shared request-and-transfer report. Setting 0 opens the document's own
    ''' report, with ViewRPT=1 when txtInvoice is empty and ViewRPT=2 when it holds a value such as
    ''' INV9.
    ''' </summary>
    <Theory>
    <InlineData(1, "", "Report/CrDocRequestAndTransfer.aspx?docID={0}&docShopID=1&docTypeID=46" & Rest)>
    <InlineData(0, "", "Report/CRReportTransferWithCostDocument.aspx?ViewRPT=1&DocumentID={0}&DocumentShopID=1&selInvID=1&selToInvID=2" & Rest & "&UseCompareForm=0")>
    <InlineData(0, "INV9", "Report/CRReportTransferWithCostDocument.aspx?ViewRPT=2&DocumentID={0}&DocumentShopID=1&selInvID=1&selToInvID=2" & Rest & "&UseCompareForm=0")>
    Public Sub PrintOpensTheReportTheSettingChooses(ByVal setting As Integer, ByVal invoice As String, ByVal url As String)
        Db.WithSetting("property", "PrintDefaultCystalOrPrintOtherCystal", setting,
            Sub()
                ' The invoice is sent as a changed field in the same postback as the print click,
                ' so the report choice sees it.
                Dim page As PageClient = Steps.NewSavedDocument().PostBack("btnPrint", "txtInvoice", invoice)
                Assert.Equal(String.Format(url, page.Value("hdfDocumentID")), Script(page))
            End Sub)
    End Sub
End Class
