' Job 14 of ReceiveFromPO.aspx: the compare form (document type 2 with IsUseCompareForm).
Public Class Job14CompareFormTests

    <Fact>
    Public Sub Job14_ADifferingLineIsRedWithTheCross_AnAmountAboveTheAllowedPercentIsRefused()
        Dim b As Browser = Browser.SignedIn()
        ' NewRO only opens the new document, and btnSave stores it. The lowest DocDetailID is then
        ' the coffee line, with 10 ordered.
        Dim id As Integer = b.NewRO()
        b.PostBack("btnSave")
        Dim line As Integer = CInt(Db.Scalar("select min(DocDetailID) from docdetail where DocumentID = @p0", id))
        Dim edit As String = "Action=3&ModeEdit=1&DocDetailID=" & line & "&DocumentID=" & id & "&DocumentShopID=1"
        b.Open(edit)
        ' 8 of the 10 is stored before the flag is turned on. It is the one line that differs from
        ' the PO.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "8"}})
        Dim list As String
        ' The flag is shared with whoever uses the site now: keep the window short.
        Try
            ' Both page loads and the 11.5 post happen while the flag is on. Finally turns it off
            ' even when a request throws.
            Db.Scalar("update documenttype set IsUseCompareForm = 1 where DocumentTypeID = 2")
            b.Open("Action=2&DocumentID=" & id & "&DocumentShopID=1")
            list = b.Html
            b.Open(edit)
            ' 11.5 against 10 ordered is 15 percent over, beyond the 10 percent the alert names.
            b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "11.5"}})
        Finally
            Db.Scalar("update documenttype set IsUseCompareForm = 0 where DocumentTypeID = 2")
        End Try

        ' line 1: PO 10, received 8: red, cross; PO total 2,500.00, received total 2,000.00
        Assert.Matches("<tr class=""row1"" style=""color:red;""><td[^>]*>1</td><td[^>]*><img src=""../Images/crossbl.gif"" /></td>" &
            "<td[^>]*><a [^>]*>M001</a></td> <td[^>]*>Coffee Beans 1kg</td> <td[^>]*>10.00</td><td[^>]*>8.00<input[^>]*></td>" &
            "<td[^>]*>Piece</td>.*?<td[^>]*>E</td><td[^>]*>2,500.00</td><td[^>]*>2,000.00</td>", list)
        ' line 2: as ordered: not red, check icon
        Assert.Matches("<tr class=""row0""><td[^>]*>2</td><td[^>]*><img src=""../Images/checkbl.gif"" /></td>.*?Fresh Milk 1L</td> <td[^>]*>24.00</td><td[^>]*>24.00<", list)
        ' Only the coffee line differs, so exactly one cross is expected.
        Assert.Equal(1, Regex.Matches(list, "crossbl\.gif").Count)
        Assert.Matches("<span id=""lblAmount"">Qty\(RO\)</span>", list)
        Assert.Contains("<th id=""thPOOriginalAmount"" style=""display:;"">", list)
        Assert.Contains("<th id=""thPOTotalPrice"" style=""display:;"">", list)

        ' b.Html is still the answer to the refused post. It has no redirect, and the stored
        ' amount stays 8.
        Assert.Matches("alert\('Receiving more than 10(\.0+)? % of the ordered amount is not allowed'\)", b.Html)
        Assert.Null(b.Location)
        Assert.Equal(8D, CDec(Db.Scalar("select Amount from docdetail where DocDetailID = @p0", line)))
    End Sub

    <Fact>
    Public Sub Job14_EditingAPercentLineOfAPartlyReceivedPOKeepsPercentAndShowsOpenAmountsAfterIt()
        Dim b As Browser = Browser.SignedIn()
        Dim first As Integer = b.NewDraft()
        Dim po As Integer = RefPO(first)
        ' Every line is lowered by one before approval: coffee 9 of 10, milk 23 of 24, syrup 4 of
        ' 5. This leaves the PO partly received.
        Db.Scalar("update docdetail set Amount = Amount - 1 where DocumentID = @p0", first)
        b.PostBack("btnAppove")
        ' Action=4 on the partly received PO creates a second RO with only the open amounts, one
        ' of each. Its id is read from the followed URL.
        b.Open("Action=4&DocumentID=" & po & "&DocumentShopID=1&DocumentStatus=3")
        b.Follow()
        Dim id As Integer = CInt(Web.HttpUtility.ParseQueryString(b.Url.Query)("DocumentID"))
        b.PostBack("btnSave")
        Dim milk As Integer = CInt(Db.Scalar("select DocDetailID from docdetail where DocumentID = @p0 and MaterialID = 2", id))
        Dim edit As String = "Action=3&ModeEdit=1&DocDetailID=" & milk & "&DocumentID=" & id & "&DocumentShopID=1"
        b.Open(edit)
        ' ddlDiscount 2 is the percent kind. 10 percent of 1 x 45 is 4.50, so the line total
        ' expected is 40.50.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtDiscount", "10"}, {"ddlDiscount", "2"}})
        Try
            Db.Scalar("update documenttype set IsUseCompareForm = 1 where DocumentTypeID = 2")
            ' The page asserted below is this load, made while the compare form is on.
            b.Open(edit)
        Finally
            Db.Scalar("update documenttype set IsUseCompareForm = 0 where DocumentTypeID = 2")
        End Try

        ' milk: 1 x 45 less 10 percent
        Assert.Equal("2", b.Selected("ddlDiscount"))
        Assert.Equal("40.50", b.Text("lbTotal"))
        ' syrup after it: 1 of the PO's 5 still open, 1 received
        Assert.Matches("Sugar Syrup</td> <td[^>]*>1.00</td><td[^>]*>1.00<input", b.Html)
    End Sub

End Class
