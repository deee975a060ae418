''' <summary>Code look-up, recalculation, unit change, add, edit and delete lines.</summary>
Public Class LineTests
    <Fact>
    Public Sub CodeFillsTheEditRow()
        Dim page As PageClient = Steps.NewSavedDocument().PostBack("txtCode", "txtCode", "M002")
        Assert.Equal("Fish sauce", page.Text("lbMaterialName"))
        Assert.Equal("2.00", page.Value("txtAmount"))
        Assert.Equal(2, page.Options("ddlUnit").Count)
        ' The stock shown is inventory 1's quantity in the two-decimal format, followed by the
        ' unit name.
        Assert.Equal(Db.Stock(1, 2).ToString("#,##0.00") & " Bottle", page.Text("lbMaterialStock"))
        Assert.Equal("25.00", page.Value("txtPricePerUnit"))
        Assert.Equal("2", page.Selected("ddlVAT"))
        ' 53.50 is 2 × 25.00 = 50.00 plus 7% VAT under option 2.
        Assert.Equal("53.50", page.Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub UnknownCodeShowsNoDataAndBlocksSaving()
        Dim page As PageClient = Steps.NewSavedDocument().PostBack("txtCode", "txtCode", "NOPE")
        Assert.Equal("No Data", page.Text("lbMaterialName"))
        Assert.Contains("color:Red", page.Tag("lbMaterialName"))
        ' An unknown code is marked red and the save button is disabled, so no line can be added
        ' from it.
        Assert.Contains("disabled", page.Tag("btnSaveMaterial"))
    End Sub

    <Fact>
    Public Sub ChangesRecalculateTheTotalAndMoveFocus()
        Dim page As PageClient = Steps.NewSavedDocument().PostBack("txtCode", "txtCode", "M001")
        ' Each change recomputes the total and moves focus to the next field: 3 × 150 = 450, 3 ×
        ' 160 = 480, less 10 gives 470, discount option 2 makes the 10 a percent so 480 − 48 =
        ' 432, and VAT option 2 adds 7%, so 432 × 1.07 = 462.24.
        page.PostBack("txtAmount", "txtAmount", "3")
        Assert.Equal("450.00", page.Text("lbTotal"))
        Assert.Contains("WebForm_AutoFocus('txtPricePerUnit')", page.Html)
        page.PostBack("txtPricePerUnit", "txtPricePerUnit", "160")
        Assert.Equal("480.00", page.Text("lbTotal"))
        Assert.Contains("WebForm_AutoFocus('txtDiscount')", page.Html)
        page.PostBack("txtDiscount", "txtDiscount", "10")
        Assert.Equal("470.00", page.Text("lbTotal"))
        page.PostBack("ddlDiscount", "ddlDiscount", "2")
        Assert.Equal("432.00", page.Text("lbTotal"))
        Assert.Contains("WebForm_AutoFocus('ddlVAT')", page.Html)
        page.PostBack("ddlVAT", "ddlVAT", "2")
        Assert.Equal("462.24", page.Text("lbTotal"))
        Assert.Contains("WebForm_AutoFocus('btnSaveMaterial')", page.Html)
        ' An emptied amount is read as 0, so the amount and the total both show 0.00.
        page.PostBack("txtAmount", "txtAmount", "")
        Assert.Equal({"0.00", "0.00"}, {page.Value("txtAmount"), page.Text("lbTotal")})
    End Sub

    <Fact>
    Public Sub UnitChangeShowsItsStockAndPrice()
        Dim page As PageClient = Steps.NewSavedDocument().PostBack("txtCode", "txtCode", "M001")
        ' The second unit is a pack of 10: stock is shown divided by 10, and the price is the
        ' pack's own 1,450.00, not ten times 150.
        page.PostBack("ddlUnit", "ddlUnit", page.Options("ddlUnit")(1))
        Assert.Equal((Db.Stock(1, 1) / 10).ToString("#,##0.00") & " Pack of 10", page.Text("lbMaterialStock"))
        Assert.Equal("1,450.00", page.Value("txtPricePerUnit"))
    End Sub

    <Fact>
    Public Sub AddedLinesShowInTheListAndTheSummary()
        Dim page As PageClient = Steps.AddLine(Steps.NewSavedDocument(), "M001", "2")
        ' M002 takes a 10% discount (2 × 25 = 50, less 5 = 45, and V adds 7% for 48.15); M003
        ' takes a 2.00 discount off 52.00, giving 50.00.
        page = page.PostBack("txtCode", "txtCode", "M002").PostBack("txtDiscount", "txtDiscount", "10").PostBack("ddlDiscount", "ddlDiscount", "2").PostBack("btnSaveMaterial")
        page = page.PostBack("txtCode", "txtCode", "M003").PostBack("txtDiscount", "txtDiscount", "2").PostBack("btnSaveMaterial")
        Dim rows As List(Of String()) = page.Rows("tr1")
        Assert.Equal({"M001", "Rice 5 kg", "2.00", "Bag", "150.00", "0.00", "N", "300.00"}, rows(0).Skip(2).Take(9).Where(Function(c, i) i <> 2).ToArray())
        Assert.Equal({"Bottle", "25.00", "5.00", "V", "48.15"}, rows(1).Skip(6).Take(5).ToArray())
        Assert.Contains("<td><span style=""color:blue;"">" & Db.Stock(1, 2).ToString("#,##0.00") & " Bottle</span></td>", page.Html)
        Assert.Equal({"Bottle", "52.00", "2.00", "E", "50.00"}, rows(2).Skip(6).Take(5).ToArray())
        ' 402 = 300 + 50 + 52 before discounts, 7 = 5 + 2, and 395 is net; VAT 6.42 is 3.15 from
        ' the V line plus 50 × 7/107 ≈ 3.27 from the E line, yet the grand total 398.15 adds only
        ' the 3.15, so the E line's VAT sits within its price.
        Assert.Equal("402.00", page.Text("lbSubTotal"))
        Assert.Equal("7.00", page.Text("lbDiscount"))
        Assert.Equal("395.00", page.Text("lbNetPrice"))
        Assert.Equal("6.42", page.Text("lbTotalVAT"))
        Assert.Equal("398.15", page.Text("lbGrandTotal"))
        page.Open(query:=Steps.EditLink(page, 1))
        Assert.Equal("2", page.Selected("ddlDiscount"))
        Assert.Equal("48.15", page.Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub AmountAboveStockIsRefusedWhenNotAllowed()
        ' One unit above inventory 1's stock, under the default setting, brings the short-stock
        ' alert and writes no docdetail row.
        Dim page As PageClient = Steps.AddLine(Steps.NewSavedDocument(), "M003", CStr(Db.Stock(1, 3) + 1))
        Assert.Contains("alert('! สต๊อกสินค้าไม่เพียงพอ", page.Html)
        Assert.Equal(0L, CLng(Db.Scalar("SELECT COUNT(*) FROM docdetail WHERE DocumentID = @p0", page.Value("hdfDocumentID"))))
        ' An oversized price is refused with a message naming PricePerUnit, and still no row is
        ' written.
        page.PostBack("btnSaveMaterial", "txtAmount", "1", "txtPricePerUnit", "100000000000000")
        Assert.Contains("PricePerUnit", page.Text("msgResponse"))
        Assert.Equal(0L, CLng(Db.Scalar("SELECT COUNT(*) FROM docdetail WHERE DocumentID = @p0", page.Value("hdfDocumentID"))))
    End Sub

    <Fact>
    Public Sub EditedLineIsReplacedInItsPlace()
        Dim page As PageClient = Steps.NewDocumentWithLines("M001", "M002", "M003")
        Dim link As String = Steps.EditLink(page, 1)
        page.Open(query:=link)
        Assert.Equal("M002", page.Value("txtCode"))
        Assert.Equal("M001", page.Rows("tr1").Single()(2))
        Assert.Equal("M003", page.Rows("tr2").Single()(2))
        Assert.True(page.Shown("btnCancelMaterial"))

        page.PostBack("txtAmount", "txtAmount", "4")
        ' 4 × 25.00 = 100.00, plus 7% VAT, gives 107.00.
        Assert.Equal("107.00", page.Text("lbTotal"))
        page.PostBack("btnSaveMaterial")
        ' Saving the edit keeps the line in its place, and cell 5 holds its amount.
        Assert.Equal({"M001", "M002", "M003"}, page.Rows("tr1").Select(Function(r) r(2)).ToArray())
        Assert.Equal("4.00", page.Rows("tr1")(1)(5))

        ' A non-numeric price yields a 0.00 total.
        Assert.Equal("0.00", page.Open(query:=link).PostBack("txtPricePerUnit", "txtPricePerUnit", "x").Text("lbTotal"))
        ' Cancelling the edit discards the amount 9 and returns to Action=2, with the saved 4.00
        ' kept.
        page.PostBack("txtAmount", "txtAmount", "9").PostBack("btnCancelMaterial")
        Assert.Equal("2", page.Query("Action"))
        Assert.Equal("4.00", page.Rows("tr1")(1)(5))
    End Sub

    <Fact>
    Public Sub CheckedLinesAreDeleted()
        Dim page As PageClient = Steps.NewDocumentWithLines("M001", "M002", "M003")
        Dim ids As List(Of String) = Regex.Matches(page.Html, "name=""chk"" value=""(\d+)""").Select(Function(m) m.Groups(1).Value).ToList()
        ' The checkbox values are line ids; the two chosen boxes are posted as one comma-joined
        ' value, the way ASP.NET reads a repeated form field.
        page.PostBack("btnDelete", "chk", ids(0) & "," & ids(2))
        Assert.Equal({"M002"}, page.Rows("tr1").Select(Function(r) r(2)).ToArray())
    End Sub
End Class
