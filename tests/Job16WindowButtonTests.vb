' Job 16 of ReceiveFromPO.aspx: the buttons that open another screen's window, and Cancel material.
Public Class Job16WindowButtonTests

    ''' <summary>The address of the last window.open script of the answer.</summary>
    Private Shared Function Opened(ByVal b As Browser) As String
        ' RightToLeft finds the last window.open of the answer. The result is an empty string when
        ' there is none.
        Return Regex.Match(b.Html, "window\.open\('([^']*)'", RegexOptions.RightToLeft).Groups(1).Value
    End Function

    <Fact>
    Public Sub Job16_WindowButtonsOpenTheirScreenWithThisDocument_CancelMaterialGoesBackToAction2()
        Dim b As Browser = Browser.SignedIn()
        Dim id As Integer = b.NewDraft()
        ' This is the expected query: document and shop, then the staff values with
        ' DocumentTypeID=2 put before InvenID.
        Dim ids As String = "DocumentID=" & id & "&DocumentShopID=1&" & b.Query.Replace("&InvenID", "&DocumentTypeID=2&InvenID")

        ' Each post replaces Html, so Opened reads only the script of that answer.
        b.PostBack("btnCreateDocument")
        Assert.Equal("SearchDocument.aspx?RequestFormID=ReceiveFromPO&" & ids & "&ROPOAction=1", Opened(b))
        b.PostBack("btnSeachDocument")
        Assert.Equal("SearchDocument.aspx?RequestFormID=ReceiveFromPO&" & ids & "&ROPOAction=2", Opened(b))
        b.PostBack("btnPrint")
        ' The compare form flag is off here, so the report is asked for with UseCompareForm=0.
        Assert.Equal("Report/CRReportReceivePurchase.aspx?" & ids & "&UseCompareForm=0&ROPOAction=1", Opened(b))
        b.PostBack("cmdEditMultipleDocDetail")
        Assert.Equal("DocumentTemplate_EditMultiMaterials.aspx?Action=6&requestFormID=ReceiveFromPO&DocumentID=" & id & "&DocumentShopID=1&DisplayPrice=1&" &
            b.Query.Replace("&InvenID", "&DocumentTypeID=2&InvenID"), Opened(b))

        Dim line As Integer = CInt(Db.Scalar("select min(DocDetailID) from docdetail where DocumentID = @p0", id))
        b.Open("Action=3&ModeEdit=1&DocDetailID=" & line & "&DocumentID=" & id & "&DocumentShopID=1")
        ' Cancel material leaves the line page and goes back to Action=2 of the same document,
        ' with the same query values.
        b.PostBack("btnCancelMaterial")
        Assert.Equal("/Inventory/ReceiveFromPO.aspx", b.Location.AbsolutePath)
        Assert.StartsWith("?Action=2&" & ids, b.Location.Query)
    End Sub

End Class
