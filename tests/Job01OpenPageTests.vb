Imports System.Net.Http

Public Class Job01OpenPageTests

    <Fact>
    Public Sub SignedInStaffSeesLabelsListsAndNoDocument()
        Dim b As Browser = Browser.SignedIn()
        b.Open("")
        Assert.Equal(200, CInt(b.Status))
        Assert.Equal("Receive from PO", b.Text("lt"))
        Assert.Equal("Save", b.Text("btnSave"))
        Assert.Equal("Grand Total", b.Text("lf5"))
        ' "-" is the status text expected when no document is loaded.
        Assert.Equal("-", b.Text("lbDocumentStatus"))
        Assert.Contains(">Main Store</option>", b.Html)
        Assert.Contains(">Food Suppliers</option>", b.Html)
        ' The year list must preselect the current year.
        Assert.Equal(CStr(Now.Year), b.Selected("RdoDocs_DdlYear"))
        ' The search window is opened by script, so only the page source shows its URL.
        Assert.Contains("window.open('SearchDocument.aspx", b.Html)
    End Sub

    <Fact>
    Public Sub UnsignedOrWithoutLangIDGoesToLogout()
        ' Built without SignedIn, this browser carries staff values but is not signed in, so the
        ' page must redirect it to logout.
        Dim stranger As New Browser With {.StaffID = 1, .StaffRoleID = 1}
        stranger.Open("")
        Assert.Equal("/logout.aspx", stranger.Location.AbsolutePath)

        Dim b As Browser = Browser.SignedIn()
        ' Signed in, but the query leaves out LangID, which must also send the request to logout.
        b.Send(HttpMethod.Get, New Uri(Browser.BaseUrl, "Inventory/ReceiveFromPO.aspx?StaffID=" & b.StaffID & "&StaffRoleID=1&InvenID=1"))
        Assert.Equal("/logout.aspx", b.Location.AbsolutePath)
    End Sub

End Class
