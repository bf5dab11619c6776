Namespace Passwordstate
    Public Class SecurityAdmin
        ' True when the session's user holds RoleName in App_Data/SecurityAdministrators.xml.
        Public Shared Function QueryIfSecurityAdminRole(ByVal RoleName As String) As Boolean
            Dim context As HttpContext = HttpContext.Current
            ' The administrators file is loaded from disk on each call, so a change to it counts
            ' from the next request on, and a missing or malformed file makes Load throw.
            Dim administrators As XDocument = XDocument.Load(context.Server.MapPath("~/App_Data/SecurityAdministrators.xml"))
            ' True only when a single SecurityAdministrator element carries both the session's
            ' UserID and RoleName.
            Return administrators.Root.Elements("SecurityAdministrator").Any(
                Function(admin) admin.@UserID = CStr(context.Session("UserID")) AndAlso admin.@Role = RoleName)
        End Function
    End Class
End Namespace
