''' <summary>Source inventory, from a request (and the compare form), from a template, from the material search.</summary>
Public Class SourceTests
    ''' <summary>
    ''' The page opens as a return from the request search (Action=4) for document 1 of shop 2.
    ''' Callers append the request's status after the trailing "DocumentStatus=".
    ''' </summary>
    Private Const FromRequest As String = "&Action=4&DocumentID=1&DocumentShopID=2&RefDocumentShopID=2&DocumentStatus="

    <Fact>
    Public Sub SourceChangeRebuildsTheDestinations()
        ' Passing ddlInv as both target and field mimics choosing source 2. The destinations are
        ' rebuilt without it, leaving 1 and 3, and the first is selected.
        Dim page As PageClient = Steps.NewDocument().PostBack("ddlInv", "ddlInv", "2")
        Assert.Equal({"1", "3"}, page.Options("ddlToInv"))
        Assert.Equal("1", page.Selected("ddlToInv"))
    End Sub

    <Fact>
    Public Sub RequestGivesLinesReferenceAndDestination()
        Dim page As PageClient = New PageClient().Open(FromRequest & "2")
        ' Query reads the final Url after redirects, so this checks that the page moved on to
        ' Action=2.
        Assert.Equal("2", page.Query("Action"))
        Assert.Equal("RQ2-0001", page.Value("txtInvoice"))
        Assert.Equal("2", page.Selected("ddlToInv"))
        ' Cells 2, 5 and 6 of each row are joined so that one assertion checks code, amount and
        ' unit of both lines in order.
        Assert.Equal({"M001 10.00 Bag", "M002 2.00 Case of 12"}, page.Rows("tr1").Select(Function(r) r(2) & " " & r(5) & " " & r(6)).ToArray())
    End Sub

    ''' <summary>A saved document from the request in the compare form, with the line of M001 (10 bags asked) set to an amount.</summary>
    Private Shared Function CompareDocument(ByVal requestStatus As String, ByVal amount As String) As PageClient
        Dim page As PageClient = New PageClient().Open(FromRequest & requestStatus).PostBack("btnSave")
        ' EditLink(page, 0) reopens the first line for editing. The amount is posted as a
        ' txtAmount change, and then btnSaveMaterial saves the line.
        Return page.Open(query:=Steps.EditLink(page, 0)).PostBack("txtAmount", "txtAmount", amount).PostBack("btnSaveMaterial")
    End Function

    <Fact>
    Public Sub CompareFormMarksLinesThatDifferFromTheRequest()
        Db.WithSetting("documenttype", "IsUseCompareForm", 1,
            Sub()
                Dim page As PageClient = CompareDocument("2", "8")
                Dim rows As List(Of String()) = page.Rows("tr1")
                ' Cell 4 holds the requested amount and cell 6 the transferred one, so M001 shows
                ' 10 asked against 8 sent.
                Assert.Equal({"M001", "10.00", "8.00"}, {rows(0)(2), rows(0)(4), rows(0)(6)})
                ' The differing line is drawn red with the cross image, while the unchanged M002
                ' line gets the check image.
                Assert.Contains("crossbl.gif", Regex.Match(page.Html, "<tr class=""row1"" style=""color:red;"">.*?</tr>").Value)
                Assert.Equal({"M002", "2.00", "2.00"}, {rows(1)(2), rows(1)(4), rows(1)(6)})
                Assert.Contains("<tr class=""row0""><td style=""text-align:center;"">2</td><td style=""text-align:center;""><img src=""../Images/checkbl.gif""", page.Html)
                ' With a status 2 request the request-amount column stays hidden.
                Assert.False(page.Shown("thRequestAmount"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CompareFormShowsTheLastRequestForStatesThreeAndFour()
        Db.WithSetting("documenttype", "IsUseCompareForm", 1,
            Sub()
                ' The first document sends 4 of M001, then 1 of M002, and is approved. A second
                ' document from the same status 3 request then shows these as earlier transfers.
                Dim first As PageClient = CompareDocument("3", "4")
                first.Open(query:=Steps.EditLink(first, 1)).PostBack("txtAmount", "txtAmount", "1").PostBack("btnSaveMaterial").PostBack("btnAppove")
                Dim page As PageClient = New PageClient().Open(FromRequest & "3").PostBack("btnSave")
                Assert.True(page.Shown("thRequestAmount"))
                Dim rows As List(Of String()) = page.Rows("tr1")
                Assert.Equal({"M001", "10.00", "4", "10.00"}, {rows(0)(2), rows(0)(4), rows(0)(5), rows(0)(7)})
                Assert.Equal({"M002", "2.00", "1"}, {rows(1)(2), rows(1)(4), rows(1)(5)})
                Assert.Contains("color:red", page.Html)
                page.Open(query:=Steps.EditLink(page, 0))
                Assert.Equal({rows(0)(4), "4.00", "6.00"}, {page.Text("lblOriginalRequestAmount"), page.Text("lbRequestAmount"), page.Value("hdfCompareRequestAmount")})
                ' The edit view's tr2 holds one row, and its first six cells match the second line
                ' of the list.
                Assert.Equal(rows(1).Take(6), page.Rows("tr2").Single().Take(6))
                ' Cancelling the first document after the checks.
                first.PostBack("btnCancelDocment")
            End Sub)
    End Sub

    <Fact>
    Public Sub CompareFormCapsTheAmountAboveTheRequest()
        Db.WithSetting("documenttype", "IsUseCompareForm", 1,
            Sub()
                Db.WithSetting("documenttype", "CanReceiveAmountUpToPercent", 10,
                    Sub()
                        ' A 10% cap on 10 asked allows up to 11, so 12 raises the alert and the
                        ' stored amount stays 10.
                        Dim page As PageClient = CompareDocument("2", "12")
                        Assert.Contains("alert('The system does not allow a transfer above 10.00 % of the requested amount.')", page.Html)
                        Assert.Equal(10D, CDec(Db.Scalar("SELECT Amount FROM docdetail WHERE DocumentID = @p0 AND MaterialID = 1", page.Value("hdfDocumentID"))))
                        ' 11 is exactly 10 plus 10%, so it is accepted.
                        page.PostBack("btnSaveMaterial", "txtAmount", "11")
                        Assert.Equal(11D, CDec(Db.Scalar("SELECT Amount FROM docdetail WHERE DocumentID = @p0 AND MaterialID = 1", page.Value("hdfDocumentID"))))
                    End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub CompareFormEditRowKeepsWhatWasTyped()
        Db.WithSetting("documenttype", "IsUseCompareForm", 1,
            Sub()
                Dim page As PageClient = New PageClient().Open(FromRequest & "2").PostBack("btnSave")
                Dim link As String = Steps.EditLink(page, 0)
                ' Each change is its own postback, as leaving each box would be, so the total is
                ' recomputed after both.
                page.Open(query:=link).PostBack("txtDiscount", "txtDiscount", "10").PostBack("ddlDiscount", "ddlDiscount", "2")
                Assert.Equal({"2", "1,350.00"}, {page.Selected("ddlDiscount"), page.Text("lbTotal")})
                ' Saving and then reopening the link must keep the discount choice and the total.
                page.PostBack("btnSaveMaterial").Open(query:=link)
                Assert.Equal({"2", "1,350.00"}, {page.Selected("ddlDiscount"), page.Text("lbTotal")})
                ' A non-numeric price gives a total of 0.00. Send also asserts a success status,
                ' so an error page would fail here.
                Assert.Equal("0.00", page.PostBack("txtPricePerUnit", "txtPricePerUnit", "x").Text("lbTotal"))
            End Sub)
    End Sub

    <Fact>
    Public Sub TemplateGivesItsLines()
        ' Action=5 returns from the template search with template 1 of shop 1.
        Dim page As PageClient = New PageClient().Open("&Action=5&DocumentID=1&DocumentShopID=1")
        Assert.Equal("2", page.Query("Action"))
        Assert.Equal({"M001 4.00 Bag 150.00", "M003 6.00 Bottle 52.00"}, page.Rows("tr1").Select(Function(r) r(2) & " " & r(5) & " " & r(6) & " " & r(7)).ToArray())
    End Sub

    <Fact>
    Public Sub TemplateSwitchesHideTheirButtons()
        Assert.True(New PageClient().Open().Shown("btnCreateDocumentfromTemplate"))
        ' Tag returns only the opening tag, so the inline display:none set by each switch can be
        ' found there.
        Db.WithSetting("template", "DocumentTypeID", 0, Sub() Assert.Contains("display:none", New PageClient().Open().Tag("btnCreateDocumentfromTemplate")))
        Db.WithSetting("documenttype", "NewDocumentOnlyFromTemplate", 1, Sub() Assert.Contains("display:none", New PageClient().Open().Tag("btnCreateDocument")))
    End Sub

    <Fact>
    Public Sub PickedMaterialFillsTheEditRow()
        Dim page As PageClient = Steps.NewSavedDocument()
        ' back mimics returning from the material search, and the code is appended last.
        Dim back As String = "&Action=2&DocumentID=" & page.Value("hdfDocumentID") & "&DocumentShopID=1&selMaterial=1&MaterialCode="
        page.Open(back & "M002")
        Assert.Equal("M002", page.Value("txtCode"))
        Assert.Equal("Fish sauce", page.Text("lbMaterialName"))
        Assert.Equal("25.00", page.Value("txtPricePerUnit"))
        Assert.Equal("53.50", page.Text("lbTotal"))
        ' An unknown code fills the name with "No Data" instead of failing.
        Assert.Equal("No Data", page.Open(back & "NOPE").Text("lbMaterialName"))
    End Sub
End Class
