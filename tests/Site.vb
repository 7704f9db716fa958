Imports System.Net
Imports System.Net.Http
Imports System.Web

' Test helpers: the database that the started site uses, and a browser that signs in through
' /logout.aspx and posts the page's own form fields back.
Public Module Db
    Public ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("INVENTORY_DB"), "Server=127.0.0.1;Database=inventory;Uid=inventory;Pwd=inventory;SslMode=None")

    Public Function Open() As MySqlConnection
        Dim cnn As New MySqlConnection(ConnectionString)
        cnn.Open()
        Return cnn
    End Function

    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cnn As MySqlConnection = Open(), cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A new staff of that role, so that each test has its own working documents.</summary>
    Public Function NewStaff(ByVal roleID As Integer) As Integer
        Dim id As Integer = Scalar("select max(StaffID) + 1 from staffs")
        Scalar("insert into staffs values (@p0, @p1, 'Test', @p2)", id, roleID, "Staff" & id)
        Return id
    End Function

    Public Function DocumentStatus(ByVal documentID As Integer) As Integer
        Return CInt(Scalar("select DocumentStatus from document where DocumentID = @p0", documentID))
    End Function

    Public Function RefPO(ByVal documentID As Integer) As Integer
        Return CInt(Scalar("select RefDocumentID from document where DocumentID = @p0", documentID))
    End Function

    ''' <summary>A new approved purchase order (status 2, shop 1), a copy of one in stubs/sample.sql.</summary>
    Public Function NewPO(ByVal samplePO As Integer) As Integer
        Scalar("insert into document (ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, VendorGroupID, VendorID, InsertStaffID, ApproveStaffID) " &
               "select ShopID, 1, DocumentNumber, DocumentDate, 2, VendorGroupID, VendorID, 1, 1 from document where DocumentID = @p0", samplePO)
        Dim id As Integer = Scalar("select max(DocumentID) from document")
        Scalar("insert into docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType) " &
               "select @p0, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType from docdetail where DocumentID = @p1 order by DocDetailID", id, samplePO)
        Return id
    End Function
End Module

Public Class Browser
    Public Shared ReadOnly BaseUrl As New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/"))
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer})
    Public Url As Uri
    Public Html As String = ""
    Public Status As HttpStatusCode
    ''' <summary>Where the last answer redirected to, or Nothing.</summary>
    Public Location As Uri
    Public StaffID, StaffRoleID As Integer

    ''' <summary>A browser signed in as a new staff of that role (1 may approve and cancel, 2 may not).</summary>
    Public Shared Function SignedIn(Optional ByVal roleID As Integer = 1) As Browser
        Dim b As New Browser With {.StaffRoleID = roleID, .StaffID = NewStaff(roleID)}
        b.Send(HttpMethod.Post, New Uri(BaseUrl, "logout.aspx"), New Dictionary(Of String, String) From {{"StaffID", b.StaffID}, {"StaffRoleID", roleID}, {"LangID", "1"}, {"InvenID", "1"}})
        Return b
    End Function

    ''' <summary>The query values that every URL of the page carries.</summary>
    Public ReadOnly Property Query As String
        Get
            Return "LangID=1&StaffID=" & StaffID & "&StaffRoleID=" & StaffRoleID & "&InvenID=1"
        End Get
    End Property

    Public Sub Send(ByVal method As HttpMethod, ByVal target As Uri, Optional ByVal fields As Dictionary(Of String, String) = Nothing)
        Dim request As New HttpRequestMessage(method, target)
        If fields IsNot Nothing Then request.Content = New FormUrlEncodedContent(fields)
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Url = target
        Status = response.StatusCode
        Location = If(response.Headers.Location Is Nothing, Nothing, New Uri(target, response.Headers.Location))
        Html = response.Content.ReadAsStringAsync().Result
    End Sub

    ''' <summary>Opens the page with these query values (the staff's values are added).</summary>
    Public Sub Open(ByVal query As String)
        Send(HttpMethod.Get, New Uri(BaseUrl, "Inventory/ReceiveFromPO.aspx?" & query & If(query = "", "", "&") & Me.Query))
    End Sub

    ''' <summary>Follows the last redirect.</summary>
    Public Sub Follow()
        Send(HttpMethod.Get, Location)
    End Sub

    ''' <summary>Posts the form back as a browser does: every enabled field, with these changes and event target.</summary>
    Public Sub PostBack(ByVal eventTarget As String, Optional ByVal changes As Dictionary(Of String, String) = Nothing, Optional ByVal checkedLines() As Integer = Nothing)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim type As String = Attr(m.Value, "type")
            If Attr(m.Value, "name") = "" Or m.Value.Contains("disabled") Or type = "checkbox" Or type = "submit" Then Continue For
            fields(Attr(m.Value, "name")) = Attr(m.Value, "value")
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If m.Groups(1).Value.Contains("disabled") Then Continue For
            Dim options As MatchCollection = Regex.Matches(m.Groups(2).Value, "<option\b[^>]*>")
            Dim chosen As String = Nothing
            For Each o As Match In options
                If chosen Is Nothing Or o.Value.Contains("selected") Then chosen = Attr(o.Value, "value")
                If o.Value.Contains("selected") Then Exit For
            Next
            If chosen IsNot Nothing Then fields(Attr(m.Groups(1).Value, "name")) = chosen
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline)
            fields(Attr(m.Groups(1).Value, "name")) = HttpUtility.HtmlDecode(m.Groups(2).Value).TrimStart(vbCr, vbLf)
        Next
        fields("__EVENTTARGET") = eventTarget
        fields("__EVENTARGUMENT") = ""
        If changes IsNot Nothing Then
            For Each c In changes
                fields(c.Key) = c.Value
            Next
        End If
        Dim pairs As New List(Of KeyValuePair(Of String, String))(fields)
        If checkedLines IsNot Nothing Then
            For Each id As Integer In checkedLines
                pairs.Add(New KeyValuePair(Of String, String)("chk", id))
            Next
        End If
        Dim request As New HttpRequestMessage(HttpMethod.Post, Url) With {.Content = New FormUrlEncodedContent(pairs)}
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Status = response.StatusCode
        Location = If(response.Headers.Location Is Nothing, Nothing, New Uri(Url, response.Headers.Location))
        Html = response.Content.ReadAsStringAsync().Result
    End Sub

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\b" & name & "=""([^""]*)""")
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(1).Value), "")
    End Function

    ''' <summary>The text of the element with that id, tags removed.</summary>
    Public Function Text(ByVal id As String) As String
        Dim m As Match = Regex.Match(Html, "<(\w+)[^>]*\bid=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        Return If(m.Success, HttpUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "<[^>]*>", "")).Trim(), Nothing)
    End Function

    ''' <summary>The document summary as shown: sub total|discount|net price|total VAT|grand total.</summary>
    Public Function Summary() As String
        Return String.Join("|", Text("lbSubTotal"), Text("lbDiscount"), Text("lbNetPrice"), Text("lbTotalVAT"), Text("lbGrandTotal"))
    End Function

    ''' <summary>The value of the input with that id.</summary>
    Public Function Value(ByVal id As String) As String
        Dim m As Match = Regex.Match(Html, "<input\b[^>]*\bid=""" & id & """[^>]*>")
        Return If(m.Success, Attr(m.Value, "value"), Nothing)
    End Function

    ''' <summary>The selected option's value of the select with that id.</summary>
    Public Function Selected(ByVal id As String) As String
        Dim m As Match = Regex.Match(Html, "<select\b[^>]*\bid=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Dim o As Match = Regex.Match(m.Groups(1).Value, "<option\b[^>]*selected[^>]*>")
        Return If(o.Success, Attr(o.Value, "value"), Nothing)
    End Function

    ''' <summary>Creates a receive document from a new copy of a sample PO and opens it (Action=2); gives its id.</summary>
    Public Function NewRO(Optional ByVal samplePO As Integer = 1) As Integer
        Open("Action=4&DocumentID=" & NewPO(samplePO) & "&DocumentShopID=1&DocumentStatus=2")
        Follow()
        Return CInt(HttpUtility.ParseQueryString(Url.Query)("DocumentID"))
    End Function

    ''' <summary>As NewRO, then saved (a draft, dated day when given) and opened again; gives its id.</summary>
    Public Function NewDraft(Optional ByVal samplePO As Integer = 1, Optional ByVal day As Date = Nothing) As Integer
        Dim id As Integer = NewRO(samplePO)
        PostBack("btnSave", If(day = Nothing, Nothing, New Dictionary(Of String, String) From {{"RdoDocs_DdlDay", day.Day}, {"RdoDocs_DdlMonth", day.Month}, {"RdoDocs_DdlYear", day.Year}}))
        Follow()
        Return id
    End Function
End Class
