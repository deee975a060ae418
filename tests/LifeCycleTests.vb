''' <summary>Create, save the header, approve, cancel, the working document.</summary>
Public Class LifeCycleTests
    <Fact>
    Public Sub CreateShowsNewDocumentInConstruct()
        ' A new document gets Action=1, a TC1- number with the current year and month, status 0
        ' shown as Working, and today as its date, and only Save and Cancel are offered.
        Dim page As PageClient = Steps.NewDocument()
        Assert.Equal("1", page.Query("Action"))
        Assert.StartsWith("TC1-" & Today.ToString("yyMM"), page.Text("lbDocumentNumber"))
        Assert.Equal("Working", page.Text("lbDocumentStatus"))
        Assert.Equal(0, Steps.DocumentStatus(page))
        Assert.Equal(CStr(Today.Day), page.Selected("RdoDocs_DdlDay"))
        Assert.True(page.Shown("btnSave"))
        Assert.True(page.Shown("btnCancelDocment"))
        Assert.False(page.Shown("btnCreateDocument"))
        Assert.False(page.Shown("btnAppove"))
    End Sub

    <Fact>
    Public Sub SaveStoresHeaderAndWaitsForApproval()
        Dim due As Date = Today.AddDays(10)
        ' The note and invoice carry quotes and an equals sign, and the stored values come back
        ' without them; the double space in the note is where the '=' stood, so only that
        ' character is dropped.
        Dim page As PageClient = Steps.NewDocument().PostBack("btnSave", "txtNote", "Rice for 'the' branch = urgent", "txtInvoice", "INV='7'",
            "ddlToInv", "3", "RdoDues_DdlDay", CStr(due.Day), "RdoDues_DdlMonth", CStr(due.Month), "RdoDues_DdlYear", CStr(due.Year))
        ' Saving moves the page to Action=2 and the document to status 1, waiting for approval,
        ' with Approve now shown.
        Assert.Equal("2", page.Query("Action"))
        Assert.Equal("Wait for approve", page.Text("lbDocumentStatus"))
        Assert.Equal("Rice for the branch  urgent", page.Value("txtNote"))
        Assert.Equal("INV7", page.Value("txtInvoice"))
        Assert.Equal("3", page.Selected("ddlToInv"))
        Assert.Equal(CStr(due.Day), page.Selected("RdoDues_DdlDay"))
        Assert.Contains("Created by: </span><span>Somchai  Jaidee", page.Html)
        Assert.Contains("Updated by: </span><span>Somchai  Jaidee", page.Html)
        Assert.True(page.Shown("btnAppove"))

        ' 31 February is not a date, so the page answers with a message and the stored DueDate
        ' keeps the ten-days-ahead value.
        page.PostBack("btnSave", "RdoDues_DdlDay", "31", "RdoDues_DdlMonth", "2")
        Assert.NotEqual("", page.Text("msgResponse"))
        Assert.Equal(due, CDate(Db.Scalar("SELECT DueDate FROM document WHERE DocumentID = @p0", page.Value("hdfDocumentID"))))
    End Sub

    <Fact>
    Public Sub ApproveMovesStockFromSourceToDestination()
        Dim page As PageClient = Steps.AddLine(Steps.NewSavedDocument(), "M001", "3")
        ' Stock is read after the line is added but before approval, so the checks see only what
        ' approving moves: 3 units of material 1 out of inventory 1 into inventory 2.
        Dim source As Decimal = Db.Stock(1, 1), destination As Decimal = Db.Stock(2, 1)
        page.PostBack("btnAppove")
        Assert.Equal("Approved", page.Text("lbDocumentStatus"))
        Assert.Equal(source - 3, Db.Stock(1, 1))
        Assert.Equal(destination + 3, Db.Stock(2, 1))
        Assert.Contains("Approve by: ", page.Html)
        Assert.False(page.Shown("btnSave"))
        Assert.False(page.Shown("btnAppove"))
        Assert.True(page.Shown("btnPrint"))
    End Sub

    <Fact>
    Public Sub ApproveWithoutLinesOnlyAlerts()
        ' With no lines, Approve only raises the alert, and the document stays at status 1.
        Dim page As PageClient = Steps.NewSavedDocument().PostBack("btnAppove")
        Assert.Contains("alert('Please check the material lines before moving the stock.')", page.Html)
        Assert.Equal(1, Steps.DocumentStatus(page))
    End Sub

    <Fact>
    Public Sub ApproveOfFutureDocumentIsRefused()
        Dim tomorrow As Date = Today.AddDays(1)
        ' A document dated tomorrow can be saved but not approved, and it stays at status 1.
        Dim page As PageClient = Steps.NewDocument().PostBack("btnSave", "RdoDocs_DdlDay", CStr(tomorrow.Day), "RdoDocs_DdlMonth", CStr(tomorrow.Month), "RdoDocs_DdlYear", CStr(tomorrow.Year))
        page = Steps.AddLine(page, "M001", "1").PostBack("btnAppove")
        Assert.Contains("is after today", page.Text("msgResponse"))
        Assert.Equal(1, Steps.DocumentStatus(page))
    End Sub

    <Fact>
    Public Sub ShortStockOpensStockPopupAndApprovesOnlyWhenAllowed()
        ' With AllowTranferWhenNoMaterialInStock set, a line of 1000 of M003, which the test takes
        ' to be more than its stock, still approves to status 2 while the stock pop-up opens.
        Db.WithSetting("property", "AllowTranferWhenNoMaterialInStock", 1,
            Sub()
                Dim allowed As PageClient = Steps.AddLine(Steps.NewSavedDocument(), "M003", "1000")
                allowed.PostBack("btnAppove")
                Assert.Contains("window.open('MaterialInSockForTransfer.aspx?Action=1&DocumentID=" & allowed.Value("hdfDocumentID"), allowed.Html)
                Assert.Equal(2, Steps.DocumentStatus(allowed))
                Assert.Equal("Approved", allowed.Text("lbDocumentStatus"))
                ' Cancelling the approved document puts the stock back for the later tests.
                allowed.PostBack("btnCancelDocment")
            End Sub)
        Dim refused As PageClient = Nothing
        ' Only the line is added under the setting; Approve is posted after WithSetting has put
        ' the old value back, so the pop-up still opens but the document stays at status 1.
        Db.WithSetting("property", "AllowTranferWhenNoMaterialInStock", 1, Sub() refused = Steps.AddLine(Steps.NewSavedDocument(), "M003", "1000"))
        refused.PostBack("btnAppove")
        Assert.Contains("window.open('MaterialInSockForTransfer.aspx", refused.Html)
        Assert.Equal(1, Steps.DocumentStatus(refused))
    End Sub

    <Fact>
    Public Sub CancelOfApprovedDocumentReturnsStock()
        Dim page As PageClient = Steps.AddLine(Steps.NewSavedDocument(), "M002", "2").PostBack("btnAppove")
        ' Stock is read after approval, so the checks show cancelling sends 2 units of material 2
        ' back from inventory 2 to inventory 1.
        Dim source As Decimal = Db.Stock(1, 2), destination As Decimal = Db.Stock(2, 2)
        page.PostBack("btnCancelDocment")
        Assert.Equal("Cancelled", page.Text("lbDocumentStatus"))
        Assert.Contains("Cancel by: ", page.Html)
        Assert.Equal(source + 2, Db.Stock(1, 2))
        Assert.Equal(destination - 2, Db.Stock(2, 2))
    End Sub

    <Fact>
    Public Sub WorkingDocumentReappearsAndAbandonedNewOneIsCancelled()
        Dim saved As PageClient = Steps.NewSavedDocument()
        ' A fresh client opens the page on the staff's saved working document rather than on a
        ' blank one.
        Dim again As PageClient = New PageClient().Open()
        Assert.Equal(saved.Text("lbDocumentNumber"), again.Text("lbDocumentNumber"))

        ' An unsaved new document left at status 0 is set to 5 when the page is opened again, and
        ' that visit then shows '-' with no document.
        Dim abandoned As PageClient = Steps.NewDocument()
        Dim blank As PageClient = New PageClient().Open()
        Assert.Equal(5, Steps.DocumentStatus(abandoned))
        Assert.Equal("-", blank.Text("lbDocumentStatus"))
    End Sub

    <Fact>
    Public Sub ButtonsFollowTheRoleRights()
        ' Without the approve right, the Approve button is rendered disabled.
        Db.WithSetting("staffrole", "CanApproveDocument", 0, Sub() Assert.Contains("disabled", Steps.NewSavedDocument().Tag("btnAppove")))
        ' A new document left in Construct is cancelled on the next visit, which then shows the blank state.
        Steps.NewDocument()
        ' The create right governs the create button on the blank page.
        Db.WithSetting("staffrole", "CanCreateDocument", 0, Sub() Assert.Contains("disabled", New PageClient().Open().Tag("btnCreateDocument")))
    End Sub
End Class
