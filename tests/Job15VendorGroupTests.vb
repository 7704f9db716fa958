' Job 15 of ReceiveFromPO.aspx: changing the vendor group lists that group's vendors.
Public Class Job15VendorGroupTests

    <Fact>
    Public Sub ChangedVendorGroupListsThatGroupsVendors()
        Dim b As Browser = Browser.SignedIn()
        ' The new RO lists the vendors of sample PO 1's group.
        b.NewRO()
        Assert.Contains(">Fresh Farm Co.</option>", b.Html)
        ' The vendor group is the event target. Its new value 2 should leave only that group's two
        ' vendors after the placeholder, in this order.
        b.PostBack("ddlVendorGroup", New Dictionary(Of String, String) From {{"ddlVendorGroup", "2"}})
        Dim vendors As String = Regex.Match(b.Html, "<select\b[^>]*\bid=""ddlVendor""[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Dim names As New List(Of String)
        For Each m As Match In Regex.Matches(vendors, ">([^<]*)</option>")
            names.Add(m.Groups(1).Value)
        Next
        Assert.Equal({"-- Select --", "Box and Cup Co.", "Pack Plus"}, names)
    End Sub

End Class
