' Stand-in for the larger program's sign-in (the real one is another program's).
' Web.config maps it to logout.aspx, the page's redirect target. GET signs out and shows
' a form for StaffID, StaffRoleID, LangID and InvenID; POST signs in with Forms
' authentication and opens Inventory/ReceiveFromPO.aspx with those values.
Imports System.Web
Imports System.Web.Security

Namespace SignIn
    Public Class LogoutHandler
        Implements IHttpHandler

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

        Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim req As HttpRequest = context.Request
            Dim staffID As String = If(req("StaffID"), "").Trim()
            Dim roleID As String = If(req("StaffRoleID"), "").Trim()
            Dim langID As String = If(req("LangID"), "1").Trim()
            Dim invenID As String = If(req("InvenID"), "").Trim()
            If req.HttpMethod = "POST" AndAlso staffID <> "" Then
                FormsAuthentication.SetAuthCookie(staffID, False)
                context.Response.Redirect("Inventory/ReceiveFromPO.aspx?LangID=" & HttpUtility.UrlEncode(langID) &
                    "&StaffID=" & HttpUtility.UrlEncode(staffID) & "&StaffRoleID=" & HttpUtility.UrlEncode(roleID) &
                    "&InvenID=" & HttpUtility.UrlEncode(invenID), False)
                Return
            End If
            FormsAuthentication.SignOut()
            context.Response.ContentType = "text/html; charset=utf-8"
            context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body>" &
                "<h1>Sign in (stand-in)</h1><form method=""post"" action=""logout.aspx"">" &
                Field("StaffID", staffID) & Field("StaffRoleID", roleID) &
                Field("LangID", langID) & Field("InvenID", invenID) &
                "<p><input type=""submit"" value=""Sign in"" /></p></form></body></html>")
        End Sub

        Private Shared Function Field(name As String, value As String) As String
            Return "<p><label>" & name & " <input type=""text"" name=""" & name & """ value=""" &
                HttpUtility.HtmlAttributeEncode(value) & """ /></label></p>"
        End Function
    End Class
End Namespace
