Namespace ASP
    ' Turns maintenance mode on for the signed-in security administrator and returns to the key
    ' rotation page, which reads Application("MaintenanceModeUserID").
    Public Class admin_encryptionkeys_maintenancemode_aspx
        Inherits System.Web.UI.Page
        Implements IRequiresSessionState

        ' Page_Load is wired by Handles, so automatic event wiring stays off.
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            If Passwordstate.SecurityAdmin.QueryIfSecurityAdminRole("PS Encryption Keys") = False
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            Application("MaintenanceModeUserID") = Session("UserID")
            Response.Redirect("keyrotation1.aspx")
        End Sub
    End Class
End Namespace
