' Jobs 1-4 of ReceiveFromPO.aspx: the working document, a new RO from a PO, opening a document, saving it.
Public Class Job01To04DocumentTests

    ''' <summary>
    ''' Turns alternating name and value arguments into a form-field map; for example,
    ''' Fields("a","1","b","2") gives a=1 and b=2. The argument count must be even, and a repeated
    ''' name keeps its last value.
    ''' </summary>
    Private Shared Function Fields(ByVal ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    <Fact>
    Public Sub Job01_NoActionShowsTheWorkingDraft_ANewLeftoverIsCancelled()
        Dim b As Browser = Browser.SignedIn()
        ' A newly created RO that was never saved is the leftover that a plain open is expected to
        ' cancel.
        Dim leftover As Integer = b.NewRO()
        b.Open("")
        ' The test expects status 99 for the cancelled leftover, with the signed-in staff recorded
        ' as the canceller.
        Assert.Equal(99, DocumentStatus(leftover))
        Assert.Equal(b.StaffID, CInt(Db.Scalar("select CancelStaffID from document where DocumentID = @p0", leftover)))
        Assert.Equal("-", b.Text("lbDocumentStatus"))

        Dim id As Integer = b.NewRO()
        ' Once saved, the RO becomes the staff's draft, status 1, which a plain open must show
        ' instead of cancelling.
        b.PostBack("btnSave")
        b.Open("")
        Assert.Equal("Draft", b.Text("lbDocumentStatus"))
        Assert.Equal(CStr(id), b.Value("hdfDocumentID"))
        Assert.Equal(1, DocumentStatus(id))
    End Sub

    <Fact>
    Public Sub Job02_Action4CreatesANewROWithThePOsOpenLines_AReceivedPOIsRefused()
        Dim b As Browser = Browser.SignedIn()
        Dim po As Integer = NewPO(2)
        ' Action 4 reads the PO's ID, shop and status from the query and is expected to answer
        ' with a redirect.
        b.Open("Action=4&DocumentID=" & po & "&DocumentShopID=1&DocumentStatus=2")
        ' The new RO is found through its RefDocumentID; max picks the newest if others refer to
        ' the same PO.
        Dim id As Integer = CInt(Db.Scalar("select max(DocumentID) from document where RefDocumentID = @p0", po))
        Assert.Equal(302, CInt(b.Status))
        Assert.StartsWith("?Action=2&DocumentID=" & id & "&DocumentShopID=1&", b.Location.Query)
        ' Status 0 is the unsaved state that the page shows as New after the redirect.
        Assert.Equal(0, DocumentStatus(id))
        ' The vendor is expected to be copied from the PO.
        Assert.Equal(3, CInt(Db.Scalar("select VendorID from document where DocumentID = @p0", id)))
        ' one line per PO line, same material, unit, amount, price and money
        Assert.Equal(2, CInt(Db.Scalar("select count(*) from docdetail r join docdetail p on p.DocDetailID = r.RefDocDetailID " &
            "where r.DocumentID = @p0 and p.DocumentID = @p1 and r.MaterialID = p.MaterialID and r.UnitID = p.UnitID and r.Amount = p.Amount " &
            "and r.PricePerUnit = p.PricePerUnit and r.MaterialNetPrice = p.MaterialNetPrice and r.MaterialVAT = p.MaterialVAT", id, po)))
        ' Counting all lines as well rules out extra lines beyond the two matched ones.
        Assert.Equal(2, CInt(Db.Scalar("select count(*) from docdetail where DocumentID = @p0", id)))
        b.Follow()
        Assert.Equal("New", b.Text("lbDocumentStatus"))
        Assert.Equal("3", b.Selected("ddlVendor"))
        ' Saving makes this RO the staff's draft, which the refused request below must leave
        ' showing.
        b.PostBack("btnSave")

        Dim received As Integer = NewPO(2)
        ' Status 4 is the state this test uses for a PO that the page must refuse.
        Db.Scalar("update document set DocumentStatus = 4 where DocumentID = @p0", received)
        b.Open("Action=4&DocumentID=" & received & "&DocumentShopID=1&DocumentStatus=4")
        Assert.Equal(200, CInt(b.Status))
        Assert.Equal("This purchase order cannot be received.", b.Text("msgResponse"))
        Assert.Equal("Draft", b.Text("lbDocumentStatus"))
        Assert.Equal(CStr(id), b.Value("hdfDocumentID"))
        ' No RO refers to the refused PO, so nothing was created before the refusal.
        Assert.Equal(0, CInt(Db.Scalar("select count(*) from document where RefDocumentID = @p0", received)))
    End Sub

    <Fact>
    Public Sub Job03_Action2And1OpenADocument_AnUnknownOneGivesTheAlert()
        Dim b As Browser = Browser.SignedIn()
        Dim id As Integer = b.NewRO()
        ' The invoice and note are posted with the save so that reopening can show them back.
        b.PostBack("btnSave", Fields("txtInvoice", "INV-3", "txtNote", "third"))
        b.Open("Action=2&DocumentID=" & id & "&DocumentShopID=1")
        Assert.Equal(CStr(Db.Scalar("select DocumentNumber from document where DocumentID = @p0", id)), b.Text("lbDocumentNumber"))
        Assert.Equal("Draft", b.Text("lbDocumentStatus"))
        Assert.Equal("1", b.Selected("ddlVendorGroup"))
        Assert.Equal("1", b.Selected("ddlVendor"))
        Assert.Equal("INV-3", b.Value("txtInvoice"))
        Assert.Equal("third", b.Text("txtNote"))
        ' The regex lets each td carry any attributes, while the cell text and order must match
        ' exactly.
        Assert.Matches(">M004</a></td> <td[^>]*>Sugar Syrup</td><td[^>]*>5.00</td><td[^>]*>Piece</td>", b.Html)
        Assert.Equal("4,480.00", b.Text("lbSubTotal"))
        Assert.Equal("227.99", b.Text("lbTotalVAT"))
        Assert.Equal("4,535.00", b.Text("lbGrandTotal"))
        Assert.Contains("Created by: </span><span>Test  Staff" & b.StaffID & "</span>", b.Html)

        Dim leftover As Integer = b.NewRO()
        ' Action 1 opens one document and names an old one; the old, never-saved leftover is
        ' expected to be cancelled.
        b.Open("Action=1&DocumentID=" & id & "&DocumentShopID=1&OldDocumentID=" & leftover & "&OldDocumentShopID=1")
        Assert.Equal(CStr(id), b.Value("hdfDocumentID"))
        Assert.Equal("INV-3", b.Value("txtInvoice"))
        Assert.Equal(99, DocumentStatus(leftover))

        ' An ID absent from the database must raise a script alert while the previously shown
        ' draft stays loaded.
        b.Open("Action=2&DocumentID=999999&DocumentShopID=1")
        Assert.Contains("alert('Document not found.')", b.Html)
        Assert.Equal(CStr(id), b.Value("hdfDocumentID"))
        Assert.Equal("Draft", b.Text("lbDocumentStatus"))
    End Sub

    <Fact>
    Public Sub Job04_SaveStoresDateInvoiceAndNote_NewBecomesDraft()
        Dim b As Browser = Browser.SignedIn()
        Dim id As Integer = b.NewRO()
        ' Using a date other than today means the stored value can only come from the posted day,
        ' month and year lists.
        Dim day As Date = Date.Today.AddDays(-2)
        b.PostBack("btnSave", Fields("RdoDocs_DdlDay", day.Day, "RdoDocs_DdlMonth", day.Month, "RdoDocs_DdlYear", day.Year, "txtInvoice", "INV-4", "txtNote", "fourth"))
        ' The save must answer with a redirect to Action 2 on the same document.
        Assert.StartsWith("?Action=2&DocumentID=" & id & "&", b.Location.Query)
        Assert.Equal(1, DocumentStatus(id))
        Assert.Equal(day, CDate(Db.Scalar("select DocumentDate from document where DocumentID = @p0", id)))
        Assert.Equal("INV-4", CStr(Db.Scalar("select DocumentRefNumber from document where DocumentID = @p0", id)))
        Assert.Equal("fourth", CStr(Db.Scalar("select DocumentNote from document where DocumentID = @p0", id)))
        ' The saving staff must be recorded as UpdateStaffID.
        Assert.Equal(b.StaffID, CInt(Db.Scalar("select UpdateStaffID from document where DocumentID = @p0", id)))
        b.Follow()
        ' After following the redirect, the day list must preselect the saved day.
        Assert.Equal(CStr(day.Day), b.Selected("RdoDocs_DdlDay"))
    End Sub

End Class
