Namespace Cylaza.Mediware.CAS.Core
    Public Class GenFunction
        ' A request with no clinic in the session goes to the TV sign-in page.
        Public Sub CheckTVSession()
            If HttpContext.Current.Session("HoCode") Is Nothing Then
                HttpContext.Current.Response.Redirect("TVLogin.aspx")
            End If
        End Sub

        ' Runs the script in the browser once the page, or its partial postback, has loaded; a script is registered once.
        ' The page passes either value of the flag: both run the same way.
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal flag As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), script, script, True)
        End Sub

        ' Appends the message and the exception to App_Data/ErrorLog.txt of the site.
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal detail1 As String, ByVal detail2 As String)
            Dim folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), String.Join(" ", DateTime.Now.ToString("s"), message, detail1, detail2) &
                Environment.NewLine & Convert.ToString(ex) & Environment.NewLine)
        End Sub
    End Class
End Namespace
