' Jobs 11-13 of ReceiveFromPO.aspx: approve, cancel, finish the PO.
Public Class Job11To13ApproveTests

    Private Shared Function FinishShown(ByVal b As Browser) As Boolean
        Return Not Regex.IsMatch(b.Html, "<input[^>]*id=""btnFinishDocument""[^>]*display:none")
    End Function

    <Fact>
    Public Sub Job11_ApproveMakesTheROApprovedAndThePOReceived_NoLinesOrALaterDateAreRefused()
        Dim b As Browser = Browser.SignedIn()
        Dim id As Integer = b.NewDraft()
        ' A fresh draft of sample PO 1 keeps every line as ordered. Approving it sets the RO to 2
        ' and the PO to 4, and the redirect goes to Action=2 of the same document.
        b.PostBack("btnAppove")
        Assert.StartsWith("?Action=2&DocumentID=" & id & "&", b.Location.Query)
        Assert.Equal(2, DocumentStatus(id))
        Assert.Equal(b.StaffID, CInt(Db.Scalar("select ApproveStaffID from document where DocumentID = @p0", id)))
        Assert.Equal(4, DocumentStatus(RefPO(id)))
        b.Follow()
        Assert.Equal("Approved", b.Text("lbDocumentStatus"))

        ' This draft is dated tomorrow, so approval is refused. The RO stays 1, and the PO stays 2
        ' because nothing was approved against it.
        Dim later As Integer = b.NewDraft(1, Date.Today.AddDays(1))
        b.PostBack("btnAppove")
        Assert.Contains("alert('The document date cannot be after today.')", b.Html)
        Assert.Equal(1, DocumentStatus(later))
        Assert.Equal(2, DocumentStatus(RefPO(later)))

        ' The line ids come from the checkbox values, three for sample PO 1. PostBack never sends
        ' checkboxes itself, so only these ids go out as chk values to btnDelete.
        Dim lines() As String = (From m As Match In Regex.Matches(b.Html, "name=""chk"" value=""(\d+)""") Select m.Groups(1).Value).ToArray()
        Assert.Equal(3, lines.Length)
        b.PostBack("btnDelete", Nothing, Array.ConvertAll(lines, Function(s) CInt(s)))
        b.Follow()
        ' The date is still tomorrow, yet the test expects the lines message and not the date
        ' message.
        b.PostBack("btnAppove")
        Assert.Contains("alert('Please check the material lines before approving')", b.Html)
        Assert.Equal(1, DocumentStatus(later))
    End Sub

    <Fact>
    Public Sub Job12_CancelMakesTheDraftCancelled_AndGoesToDefault()
        Dim b As Browser = Browser.SignedIn()
        Dim id As Integer = b.NewDraft()
        b.PostBack("btnCancelDocment")
        Assert.Equal(302, CInt(b.Status))
        Assert.Equal("/default.aspx", b.Location.AbsolutePath)
        ' Cancelling a draft gives 99 and records who cancelled. The PO stays 2.
        Assert.Equal(99, DocumentStatus(id))
        Assert.Equal(b.StaffID, CInt(Db.Scalar("select CancelStaffID from document where DocumentID = @p0", id)))
        Assert.Equal(2, DocumentStatus(RefPO(id)))
        ' An empty query opens the page with only the staff values, so there is no document and
        ' the label shows "-".
        b.Open("")
        Assert.Equal("-", b.Text("lbDocumentStatus"))
    End Sub

    <Fact>
    Public Sub Job13_FinishShowsWhileThePOIsPartlyReceived_AndMakesItReceived()
        Dim b As Browser = Browser.SignedIn()
        Dim id As Integer = b.NewDraft()
        Dim po As Integer = RefPO(id)
        Assert.False(FinishShown(b))
        ' Coffee is set from 10 to 4 straight in the database. Approval then leaves the PO partly
        ' received (3), which is when Finish shows.
        Db.Scalar("update docdetail set Amount = 4 where DocumentID = @p0 and MaterialID = 1", id)
        b.PostBack("btnAppove")
        b.Follow()
        Assert.Equal(3, DocumentStatus(po))
        Assert.True(FinishShown(b))
        b.PostBack("btnFinishDocument")
        Assert.Equal("/default.aspx", b.Location.AbsolutePath)
        ' Finish closes the PO (4) and leaves the RO approved.
        Assert.Equal(4, DocumentStatus(po))
        Assert.Equal(2, DocumentStatus(id))
        b.Open("Action=2&DocumentID=" & id & "&DocumentShopID=1")
        Assert.False(FinishShown(b))
    End Sub

End Class
