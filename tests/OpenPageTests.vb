''' <summary>Opening the page.</summary>
Public Class OpenPageTests
    <Fact>
    Public Sub SignedInPageShowsLabelsDatesAndInventories()
        ' Open sends a GET with PageQuery after the constructor has posted the sign-in, and Text,
        ' Selected and Options then read the returned Html by regex.
        Dim page As PageClient = New PageClient().Open()
        Assert.Equal("Transfer with cost", page.Text("lt"))
        Assert.Equal("New document", page.Text("btnCreateDocument"))
        Assert.Equal("Grand total", page.Text("lf5"))
        Assert.Equal(CStr(Today.Day), page.Selected("RdoDocs_DdlDay"))
        Assert.Equal(CStr(Today.Month), page.Selected("RdoDocs_DdlMonth"))
        Assert.Equal(CStr(Today.Year), page.Selected("RdoDocs_DdlYear"))
        ' Unlike the documents search lists, the dues year list is marked on "-1" rather than on a
        ' year.
        Assert.Equal("-1", page.Selected("RdoDues_DdlYear"))
        Assert.Equal({"1", "2", "3"}, page.Options("ddlInv"))
        Assert.Equal("1", page.Selected("ddlInv"))
        ' The destination list leaves out inventory 1, the selected source, so it holds only the
        ' other two.
        Assert.Equal({"2", "3"}, page.Options("ddlToInv"))
        Assert.True(page.Shown("btnCreateDocument"))
        Assert.True(page.Shown("btnSeachDocument"))
    End Sub

    <Fact>
    Public Sub NotSignedInGoesToSignIn()
        ' With signIn False the constructor skips the post, so no session cookie is sent and the
        ' redirect lands on the sign-in page.
        Dim page As PageClient = New PageClient(signIn:=False).Open()
        Assert.Equal("/logout.aspx", page.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub MissingStaffGoesToSignIn()
        ' Dropping "StaffID=1&" removes only the staff id and keeps every other parameter.
        Dim page As PageClient = New PageClient().Open(query:=PageClient.PageQuery.Replace("StaffID=1&", ""))
        Assert.Equal("/logout.aspx", page.Url.AbsolutePath)
    End Sub
End Class
