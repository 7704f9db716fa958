' The PO's status over the life of its ROs.
Public Class PurchaseOrderRuleTests

    <Fact>
    Public Sub APOIsPartlyThenFullyReceivedOverTwoROs_TheSecondGetsTheOpenAmount_CancellingPutsItBack()
        Dim b As Browser = Browser.SignedIn()
        Dim first As Integer = b.NewRO()
        Dim po As Integer = CInt(Db.Scalar("select RefDocumentID from document where DocumentID = @p0", first))
        b.PostBack("btnSave")
        Dim coffee As Integer = CInt(Db.Scalar("select DocDetailID from docdetail where DocumentID = @p0 and MaterialID = 1", first))
        b.Open("Action=3&ModeEdit=1&DocDetailID=" & coffee & "&DocumentID=" & first & "&DocumentShopID=1")
        ' Only 4 of the 10 coffee are received, while milk and syrup are received in full.
        ' Approval therefore leaves the PO at 3.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "4"}})
        b.Follow()
        b.PostBack("btnAppove")
        Assert.Equal(2, DocumentStatus(first))
        Assert.Equal(3, DocumentStatus(po))

        ' a second RO of the same PO: only the 6 coffee still open
        b.Open("Action=4&DocumentID=" & po & "&DocumentShopID=1&DocumentStatus=3")
        b.Follow()
        ' The newest document that refers to the PO is the second RO. Its single line is coffee 6,
        ' which is 10 less the 4 received.
        Dim second As Integer = CInt(Db.Scalar("select max(DocumentID) from document where RefDocumentID = @p0", po))
        Assert.Equal(1, CInt(Db.Scalar("select count(*) from docdetail where DocumentID = @p0", second)))
        Assert.Equal(6D, CDec(Db.Scalar("select Amount from docdetail where DocumentID = @p0 and MaterialID = 1", second)))
        Assert.Matches("Coffee Beans 1kg</td><td[^>]*>6.00</td>", b.Html)
        Assert.DoesNotContain("Fresh Milk 1L", b.Html)
        b.PostBack("btnSave")
        b.Follow()
        ' The two ROs together received 4 + 6 = 10 coffee, so the PO becomes fully received (4).
        b.PostBack("btnAppove")
        Assert.Equal(2, DocumentStatus(second))
        Assert.Equal(4, DocumentStatus(po))

        ' cancelling an approved RO: the PO follows what the others received
        b.Open("Action=2&DocumentID=" & second & "&DocumentShopID=1")
        ' With the second RO cancelled (99), only the first RO's 4 of 10 count, and the PO returns
        ' to partly received.
        b.PostBack("btnCancelDocment")
        Assert.Equal(99, DocumentStatus(second))
        Assert.Equal(3, DocumentStatus(po))
    End Sub

End Class
