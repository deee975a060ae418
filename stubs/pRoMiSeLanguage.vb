' Stand-in for the maker's pRoMiSeLanguage library, which cannot be had: reads the page texts
' from the language XML file (Resources/Language02.xml).
Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage
        ''' <summary>
        ''' The texts of one list of one page in one language, in index order. textID -1 gives
        ''' every text of the list.
        ''' </summary>
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal listNo As Integer, ByVal textID As Integer, ByVal langID As Integer, ByVal path As String) As List(Of Language_Data)
            Dim doc As XDocument
            Using stream As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
                doc = XDocument.Load(stream)
            End Using
            Return (From page In doc.Root.Elements("Page") Where CInt(page.@ID) = pageID
                    From list In page.Elements("List") Where CInt(list.@No) = listNo
                    From text In list.Elements("Text") Where textID = -1 OrElse CInt(text.@ID) = textID
                    Order By CInt(text.@ID)
                    From lang In text.Elements("Lang") Where CInt(lang.@ID) = langID
                    Select New Language_Data With {.Lang = lang.Value}).ToList()
        End Function
    End Class

End Namespace
