' Stand-in for the hospital program's own sign-in page, which is not part of this project: it only asks for the hospital code.
Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Served at ~/Login.aspx. A form asks for the hospital code; posting it keeps the code in
''' Session("HoCode") and returns to ReturnUrl.
''' </summary>
Public Class LoginHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim returnUrl As String = If(context.Request.QueryString("ReturnUrl"), VirtualPathUtility.ToAbsolute("~/FAInterface/TallyXMLGenerator.aspx"))
        Dim hoCode As String = context.Request.Form("HoCode")
        If context.Request.HttpMethod = "POST" AndAlso Not String.IsNullOrEmpty(hoCode) Then
            context.Session("HoCode") = hoCode
            context.Response.Redirect(returnUrl, False)
            Return
        End If
        context.Response.ContentType = "text/html"
        context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body>" &
            "<form method=""post"" action=""?ReturnUrl=" & HttpUtility.UrlEncode(returnUrl) & """>" &
            "<label>Hospital code <input name=""HoCode"" autofocus /></label> <input type=""submit"" value=""Sign in"" />" &
            "</form></body></html>")
    End Sub

End Class
