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

    Public Function DocumentStatus(ByVal page As PageClient) As Integer
        Return CInt(Db.Scalar("SELECT DocumentStatus FROM document WHERE DocumentID = @p0", page.Value("hdfDocumentID")))
    End Function
End Module
