Imports POSInventoryPOROModule

' The line rules: line money for each VAT type and both discount kinds, and no line
' change on an approved document.
Public Class LineRuleTests

    ''' <summary>The stored lines: Amount|Price|DiscAmount|DiscPercent|Discount|Net|VAT|VATType, one per line.</summary>
    Private Shared Function Lines(ByVal docID As Integer) As String
        Return Db.Scalar("select group_concat(concat_ws('|', Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType) " &
                         "order by DocDetailID separator ' / ') from docdetail where DocumentID = @p0", docID)
    End Function

    <Fact>
    Public Sub LinesOfEachVatTypeAndDiscountKindAreComputedAndSummed()
        ' Sample PO 1: M001 excluded VAT, no discount; M002 no VAT, amount discount 30;
        ' M004 included VAT, 10 percent. The new receive document recomputes every line.
        Dim b As Browser = Browser.SignedIn()
        Dim doc As Integer = b.NewDraft()
        Assert.Equal("10.0000|250.0000|0.0000|0.0000|0.0000|2500.0000|175.0000|1 / " &
                     "24.0000|45.0000|30.0000|0.0000|30.0000|1050.0000|0.0000|0 / " &
                     "5.0000|180.0000|0.0000|10.0000|90.0000|757.0093|52.9907|2", Lines(doc))
        Assert.Equal("4,480.00|120.00|4,360.00|227.99|4,535.00", b.Summary())
    End Sub

    <Fact>
    Public Sub ApprovedDocumentRefusesAddingEditingAndDeletingLines()
        Dim b As Browser = Browser.SignedIn()
        Dim doc As Integer = b.NewDraft()
        Dim before As String = Lines(doc)
        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", "M003"}})
        Db.Scalar("update document set DocumentStatus = 2 where DocumentID = @p0", doc)

        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "2"}})
        Assert.Equal("/default.aspx", b.Location.AbsolutePath)

        Using cnn As MySqlConnection = Db.Open()
            Dim inv As New POSInventoryPOROModule.POSInventoryPOROModule(New POSMySQL.POSControl.CDBUtil, cnn, b.StaffID, 1, 1)
            Dim d As New Document_Data
            Dim err As String = ""
            Assert.True(inv.LoadDocumentDetail(doc, 1, False, 0, 0, d, err))
            Assert.False(inv.UpdateDocDetailForRODocument(d, 0, 1, 99D, 1, 250D, 0D, 0D, 1, err))
            Assert.NotEqual("", err)
            err = ""
            Assert.False(inv.DeleteDocDetail({d.DocDetailList(0).DocDetailID}, d, err))
            Assert.NotEqual("", err)
        End Using
        Assert.Equal(before, Lines(doc))
    End Sub

End Class
