Imports System.Globalization
Imports System.Web
Imports System.Web.UI

''' <summary>
''' Shared helpers of the hospital pages: the sign-in check, client scripts, the error log and
''' date text in a fixed format.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Sends a request whose session holds no hospital code to the sign-in page, which returns to
    ''' the current URL.
    ''' </summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context.Session("HoCode") Is Nothing Then
            context.Response.Redirect(VirtualPathUtility.ToAbsolute("~/Login.aspx") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
        End If
    End Sub

    ''' <summary>
    ''' Runs the script in the browser once the page, or a partial postback of its update panel,
    ''' has loaded. Each call has its own key, so every script of a request runs.
    ''' </summary>
    Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTags As Boolean)
        ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString("N"), script, addScriptTags)
    End Sub

    ''' <summary>
    ''' Appends a dated line to App_Data/ErrorLog.txt under the site.
    ''' </summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal detail As String)
        Dim folder As String = IO.Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
        IO.Directory.CreateDirectory(folder)
        IO.File.AppendAllText(IO.Path.Combine(folder, "ErrorLog.txt"), String.Join(" | ", Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), message, Convert.ToString(ex), source, detail) & Environment.NewLine)
    End Sub

    Public Sub ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String)
        value = Date.ParseExact(text, format, CultureInfo.InvariantCulture)
    End Sub

    Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
        Return value.ToString(format, CultureInfo.InvariantCulture)
    End Function

End Class
