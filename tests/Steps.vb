''' <summary>The steps a user takes on the page, shared by the tests.</summary>
Public Module Steps
    ''' <summary>A new document at Action=1, in Construct status.</summary>
    Public Function NewDocument() As PageClient
        Return New PageClient().Open().PostBack("btnCreateDocument")
    End Function

    ''' <summary>A new document with its header saved, at Action=2, in WaitForApprove.</summary>
    Public Function NewSavedDocument() As PageClient
        Return NewDocument().PostBack("btnSave")
    End Function

    ''' <summary>Enters the code, then the amount, and saves the line.</summary>
    Public Function AddLine(ByVal page As PageClient, ByVal code As String, ByVal amount As String) As PageClient
        Return page.PostBack("txtCode", "txtCode", code).PostBack("btnSaveMaterial", "txtAmount", amount)
    End Function

    ''' <summary>A saved document with one of each of these materials.</summary>
    Public Function NewDocumentWithLines(ParamArray ByVal codes() As String) As PageClient
        Dim page As PageClient = NewSavedDocument()
        For Each code As String In codes
            AddLine(page, code, "1")
        Next
        Return page
    End Function

    ''' <summary>The query string of the edit link (the material code) of a line.</summary>
    Public Function EditLink(ByVal page As PageClient, ByVal line As Integer) As String
        Return WebUtility.HtmlDecode(Regex.Matches(page.Html, "href=""TransferWithCostDocument.aspx\?([^""]*)""")(line).Groups(1).Value)
    End Function

    Public Function DocumentStatus(ByVal page As PageClient) As Integer
        Return CInt(Db.Scalar("SELECT DocumentStatus FROM document WHERE DocumentID = @p0", page.Value("hdfDocumentID")))
    End Function
End Module
