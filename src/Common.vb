Namespace Passwordstate
    Public Class Common
        ' Sends a request whose session has no signed-in user to the sign-in, which brings it back to PagePath.
        Public Shared Sub QuerySessionStatus(ByVal PagePath As String)
            Dim context As HttpContext = HttpContext.Current
            If CStr(context.Session("UserID")) = "" Then
                context.Response.Redirect("/logon.aspx?ReturnUrl=" & HttpUtility.UrlEncode(PagePath), True)
            End If
        End Sub

        ' The site's styling rules, kept as the appSettings value CSSStyling.
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & System.Configuration.ConfigurationManager.AppSettings("CSSStyling") & "</style>"
        End Function
    End Class
End Namespace
