' Stand-in for the sign-in of the rest of the program, registered at /logon.aspx in web.config:
' given a UserID it signs that user into the session and returns to ReturnUrl; given none it
' answers a one-field form.
Public Class LogonHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim userID As String = context.Request("UserID")
        If userID = "" Then
            context.Response.Write("<form method=""post"">UserID <input name=""UserID"" /> <input type=""submit"" value=""Sign in"" /></form>")
        Else
            context.Session("UserID") = userID
            context.Response.Redirect(context.Request("ReturnUrl"), False)
        End If
    End Sub
End Class
