Imports System.IO
Imports System.Linq
Imports ClsWebInventory
Imports pRoMiSeLanguage.pRoMiSeLanguage

' The rules of the helper libraries: language fallback, the year list, staff names.
Public Class HelperRuleTests

    ''' <summary>src/Resources/Language02.xml, found upwards from the test assembly.</summary>
    Private Shared Function LanguageFile() As String
        ' Starts at the test assembly's base directory and climbs parent folders until one holds
        ' src/Resources/Language02.xml; Parent gives Nothing above the root, which also ends the
        ' loop.
        Dim folder As DirectoryInfo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until folder Is Nothing OrElse File.Exists(Path.Combine(folder.FullName, "src", "Resources", "Language02.xml"))
            folder = folder.Parent
        Loop
        ' A Nothing folder means the climb passed the root without finding the file, so the test
        ' fails here instead of combining a path with Nothing.
        Assert.NotNull(folder)
        Return Path.Combine(folder.FullName, "src", "Resources", "Language02.xml")
    End Function

    <Fact>
    Public Sub MissingLanguageItemFallsBackToItsDefault()
        ' Eleven items are expected for these arguments, so indexes 0 to 10 exist.
        Dim toolbar As List(Of pRoMiSeLanguage.Language_Data) = ListLangInfo(10002, 1, -1, 1, LanguageFile())
        Assert.Equal(11, toolbar.Count)
        Assert.Equal("Edit Multiple Detail", GetLangText(toolbar, 10, "default"))
        ' Index 11 is one past the last of the eleven items, so GetLangText must hand back the
        ' caller's default instead of failing.
        Assert.Equal("default", GetLangText(toolbar, 11, "default"))
        Dim otherLanguage As List(Of pRoMiSeLanguage.Language_Data) = ListLangInfo(10002, 1, -1, 2, LanguageFile())
        ' The expected text equals the default passed in, so this holds whether the item is found
        ' for the fourth argument 2 or the fallback is used.
        Assert.Equal("Create", GetLangText(otherLanguage, 0, "Create"))
    End Sub

    <Fact>
    Public Sub YearListFollowsStartAndEndYears()
        ' Both lists are checked relative to the current year, so the test passes in any year.
        Dim y As Integer = Date.Today.Year
        Dim years As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(1, 2, 3)
        ' With y as the current year, the expected values are y-2 through y+3, six entries, and
        ' the first entry's text is its own year.
        Assert.Equal(Enumerable.Range(y - 2, 6), years.Select(Function(d) d.Value))
        Assert.Equal((y - 2).ToString(), years(0).Text)

        ' The page reads StartYearInCombo = 5 and EndYearInCombo = 5 from Web.config.
        Dim b As Browser = Browser.SignedIn()
        b.Open("")
        ' Takes the inner HTML of the select with id RdoDocs_DdlYear; Singleline lets .*? cross
        ' line breaks, and the lazy match stops at the first closing select.
        Dim list As String = Regex.Match(b.Html, "<select\b[^>]*\bid=""RdoDocs_DdlYear""[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Dim shown = From m As Match In Regex.Matches(list, "value=""(\d+)""") Select CInt(m.Groups(1).Value)
        ' With five years back and five ahead, the page should offer y-5 through y+5, eleven
        ' values.
        Assert.Equal(Enumerable.Range(y - 5, 11), shown)
    End Sub

    <Fact>
    Public Sub UnknownStaffHasAnEmptyNameAndTheFooterNamesKnownOnes()
        Dim staff As Staff_Data = Nothing
        Dim err As String = ""
        Using cnn As MySqlConnection = Db.Open()
            ' The staff ID is expected to be unknown to the test database, so the lookup must
            ' report failure.
            Assert.False(Staffs.StaffInfo(New POSMySQL.POSControl.CDBUtil, cnn, 999999, staff, err))
        End Using
        ' Joining the two names checks that both are empty in a single assertion.
        Assert.Equal("", staff.StaffFirstName & staff.StaffLastName)
        Assert.NotEqual("", err)

        Dim b As Browser = Browser.SignedIn()
        Dim doc As Integer = b.NewRO()
        ' Pointing the document's updater at the unknown staff ID shows how the page renders a
        ' name that cannot be found.
        Db.Scalar("update document set UpdateStaffID = 999999 where DocumentID = @p0", doc)
        b.Open("Action=2&DocumentID=" & doc & "&DocumentShopID=1")
        ' The two spaces between the name parts belong to the expected markup for the signed-in
        ' test staff.
        Assert.Contains("Created by: </span><span>Test  Staff" & b.StaffID & "</span>", b.Html)
        ' The unknown updater must render as an empty span, not as an error.
        Assert.Contains("Updated by: </span><span></span>", b.Html)
    End Sub

End Class
