' Jobs 5-10 of ReceiveFromPO.aspx: type a code, pick a material, change the unit,
' add, edit and delete lines of a draft receive document.
Public Class Job05To10LineTests

    Private Shared Function Tag(ByVal b As Browser, ByVal id As String) As String
        ' Returns the opening tag of the element with this id, or an empty string if none matches.
        ' The id is inserted into the pattern unescaped, so it must contain no regex
        ' metacharacters.
        Return Regex.Match(b.Html, "<\w+\b[^>]*\bid=""" & id & """[^>]*>").Value
    End Function

    ''' <summary>One stored line, counted from the newest: Amount|Price|DiscAmount|DiscPercent|Discount|Net|VAT|VATType.</summary>
    Private Shared Function Line(ByVal docID As Integer, Optional ByVal fromNewest As Integer = 0) As String
        ' Sorts the document's lines newest first by DocDetailID and skips fromNewest of them, so
        ' 0 is the newest and 1 the one before it. MySQL concat_ws joins the eight columns with
        ' '|' and leaves out NULL columns.
        Return Db.Scalar("select concat_ws('|', Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType) " &
                         "from docdetail where DocumentID = @p0 order by DocDetailID desc limit 1 offset " & fromNewest, docID)
    End Function

    <Fact>
    Public Sub Job05_TypedCodeShowsNameUnitPriceTotal_UnknownCodeShowsNoData()
        Dim b As Browser = Browser.SignedIn()
        b.NewDraft()
        ' Raises the code box's postback with M003 typed into it.
        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", "M003"}})
        Assert.Equal("Paper Cup", b.Text("lbMaterialName"))
        Assert.Equal("6", b.Selected("ddlUnit"))
        Assert.Equal("28.00", b.Value("txtPricePerUnit"))
        Assert.Equal("1", b.Selected("ddlVAT"))
        ' 28.00 at VAT type 1 gives 28 × 1.07 = 29.96, meaning 7% VAT is added on top of the
        ' price.
        Assert.Equal("29.96", b.Text("lbTotal"))
        Assert.DoesNotContain("disabled=""disabled""", Tag(b, "btnSaveMaterial"))

        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", "X999"}})
        Assert.Equal("No Data", b.Text("lbMaterialName"))
        Assert.Contains("color:Red", Tag(b, "lbMaterialName"))
        ' An unknown code must disable the add button, so no line can be stored without a
        ' material.
        Assert.Contains("disabled=""disabled""", Tag(b, "btnSaveMaterial"))
    End Sub

    <Fact>
    Public Sub Job06_PickedMaterialFillsTheEditRowWithWhatThePOHasOpen()
        Dim b As Browser = Browser.SignedIn()
        Dim doc As Integer = b.NewDraft()
        ' The picked material arrives as query values; the amount box is expected to show what the
        ' PO still has open, 5.
        b.Open("Action=2&DocumentID=" & doc & "&DocumentShopID=1&selMaterial=1&MaterialCode=M004")
        Assert.Equal("M004", b.Value("txtCode"))
        Assert.Equal("Sugar Syrup", b.Text("lbMaterialName"))
        Assert.Equal("5.00", b.Value("txtAmount"))
        Assert.Equal("7", b.Selected("ddlUnit"))
        Assert.Equal("180.00", b.Value("txtPricePerUnit"))
        Assert.Equal("2", b.Selected("ddlVAT"))
        ' 5 × 180 = 900 with VAT type 2, so the total equals the gross amount and no VAT is added
        ' on top.
        Assert.Equal("900.00", b.Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub Job07_ChangedUnitShowsThatUnitsPrice()
        Dim b As Browser = Browser.SignedIn()
        b.NewDraft()
        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", "M003"}})
        b.PostBack("ddlUnit", New Dictionary(Of String, String) From {{"ddlUnit", "5"}})
        Assert.Equal(200, CInt(b.Status))
        Assert.Equal("5", b.Selected("ddlUnit"))
        ' For M003, unit 5 is expected to cost 2.50, where unit 6 costs 28.00.
        Assert.Equal("2.50", b.Value("txtPricePerUnit"))
    End Sub

    <Fact>
    Public Sub Job08_AddedLinesWithAmountAndPercentDiscountAreStoredAndSummed()
        Dim b As Browser = Browser.SignedIn()
        Dim doc As Integer = b.NewDraft()
        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", "M003"}})
        ' The onclick attribute is HTML-decoded so its script can be read; the button disables
        ' itself before posting, which keeps a double click from adding the line twice.
        Dim onclick As String = Web.HttpUtility.HtmlDecode(Regex.Match(Tag(b, "btnSaveMaterial"), "onclick=""([^""]*)""").Groups(1).Value)
        Assert.StartsWith("this.disabled=true;", onclick)
        Assert.Contains("__doPostBack('btnSaveMaterial'", onclick)
        ' ddlDiscount 1 treats the 10 as an amount: 2 × 28 = 56, less 10 gives 46 net, plus 7% VAT
        ' gives 3.22.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "2"}, {"txtDiscount", "10"}, {"ddlDiscount", "1"}})
        Assert.Equal(302, CInt(b.Status))
        b.Follow()
        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", "M002"}})
        ' ddlDiscount 2 treats the 10 as a percent: 3 × 45 = 135, 10% gives 13.5, leaving 121.5
        ' net with no VAT under type 0.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "3"}, {"txtDiscount", "10"}, {"ddlDiscount", "2"}})
        b.Follow()

        Assert.Equal("2.0000|28.0000|10.0000|0.0000|10.0000|46.0000|3.2200|1", Line(doc, 1))
        Assert.Equal("3.0000|45.0000|0.0000|10.0000|13.5000|121.5000|0.0000|0", Line(doc))
        ' The subtotal grows by 56 + 135 from 4,480 to 4,671, and the VAT grows by 3.22 from
        ' 227.99 to 231.21. The grand total grows by 46 × 1.07 = 49.22 plus 121.5, from 4,535 to
        ' 4,705.72.
        Assert.Equal("4,671.00|143.50|4,527.50|231.21|4,705.72", b.Summary())

        ' an amount the database cannot store: the error is shown, nothing is added
        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", "M003"}})
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "1000000000000000"}})
        ' No redirect means the save failed, and the page shows the database error instead.
        Assert.Null(b.Location)
        Assert.NotEqual("", b.Text("msgResponse"))
        ' Five lines remain: the draft's three plus the two added above.
        Assert.Equal(5L, Db.Scalar("select count(*) from docdetail where DocumentID = @p0", doc))
    End Sub

    <Fact>
    Public Sub Job09_EditedLineKeepsItsPercentDiscountAndStoresTheNewAmount()
        Dim b As Browser = Browser.SignedIn()
        Dim doc As Integer = b.NewDraft()
        Dim syrup As Integer = Db.Scalar("select DocDetailID from docdetail where DocumentID = @p0 and MaterialID = 4", doc)
        ' Action 3 with ModeEdit=1 loads the chosen line into the edit row.
        b.Open("Action=3&ModeEdit=1&DocDetailID=" & syrup & "&DocumentID=" & doc & "&DocumentShopID=1")
        Assert.Equal("M004", b.Value("txtCode"))
        Assert.Equal("5.00", b.Value("txtAmount"))
        Assert.Equal("2", b.Selected("ddlDiscount"))
        ' 5 × 180 = 900, less its 10% discount, gives 810.
        Assert.Equal("810.00", b.Text("lbTotal"))
        ' Only the amount is posted; the discount type and other fields keep the values the edit
        ' row was loaded with.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "4"}})
        Assert.Equal(302, CInt(b.Status))
        ' 4 x 180 = 720, 10% = 72, VAT included: 648 x 7 / 107
        Assert.Equal("4.0000|180.0000|0.0000|10.0000|72.0000|605.6075|42.3925|2", Line(doc))
        ' A count of three shows that the edit changed a line and added none.
        Assert.Equal(3L, Db.Scalar("select count(*) from docdetail where DocumentID = @p0", doc))

        ' editing the first line: the rows after it have as many cells as the header
        b.Open("Action=3&ModeEdit=1&DocDetailID=" & Db.Scalar("select min(DocDetailID) from docdetail where DocumentID = @p0", doc) & "&DocumentID=" & doc & "&DocumentShopID=1")
        ' With one of the three lines in the edit row, the other two should still render as row0
        ' or row1 rows.
        Dim rows As MatchCollection = Regex.Matches(b.Html, "<tr class=""row[01]"">(.*?)</tr>", RegexOptions.Singleline)
        Assert.Equal(2, rows.Count)
        For Each row As Match In rows
            ' Each row must hold 11 cells; a missing or extra cell would shift every column after
            ' it.
            Assert.Equal(11, Regex.Matches(row.Groups(1).Value, "<td").Count)
        Next
    End Sub

    <Fact>
    Public Sub Job10_DeleteRemovesBothCheckedLines()
        Dim b As Browser = Browser.SignedIn()
        Dim doc As Integer = b.NewDraft()
        ' Each line's checkbox carries its DocDetailID as the value; a new draft has three lines.
        Dim ids As MatchCollection = Regex.Matches(b.Html, "name=""chk"" value=""(\d+)""")
        Assert.Equal(3, ids.Count)
        ' The first and third IDs are sent as checked boxes.
        b.PostBack("btnDelete", Nothing, {CInt(ids(0).Groups(1).Value), CInt(ids(2).Groups(1).Value)})
        Assert.Equal(302, CInt(b.Status))
        ' Only the middle line's ID may remain.
        Assert.Equal(ids(1).Groups(1).Value, CStr(Db.Scalar("select group_concat(DocDetailID) from docdetail where DocumentID = @p0", doc)))
    End Sub

End Class
