' Runs the first step of an encryption key rotation for security admins. On first load it checks
' the session and role, then allows the rotation button only when maintenance mode is held and the
' agreement checkbox is ticked. It also shows one of two notices, depending on whether appSettings
' is encrypted. The checkbox handler repeats the button logic on postback, and each button
' redirects onward.
Imports System.Configuration
Imports System.Web.Configuration
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports Telerik.Web.UI

Partial Class admin_encryptionkeys_keyrotation1
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setup runs only on the first request; later checkbox changes go through
        ' IAgreeCheckbox_CheckedChanged.
        If Page.IsPostBack = False Then
            Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = System.Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            ' Passing True to Redirect ends the response, so nothing below runs for users without
            ' this role.
            If Passwordstate.SecurityAdmin.QueryIfSecurityAdminRole("PS Encryption Keys") = False
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' A non-empty MaintenanceModeUserID means maintenance mode is on, so the maintenance
            ' button is hidden and the agreement is offered; otherwise rotation stays disabled.
            If Application("MaintenanceModeUserID") <> "" Then
                MaintenanceButton.Visible = False

                IAgreeSpan.Visible = True
                
                ' Same enable and disable branch as IAgreeCheckbox_CheckedChanged; keep both in
                ' step.
                If IAgreeCheckbox.Checked = True Then
                    KeyRotationButton.Enabled = True
                    KeyRotationButton.Attributes("OnClick") = ""
                    KeyRotationButton.CssClass = "stLink2"
                Else
                    KeyRotationButton.Enabled = False
                    KeyRotationButton.OnClientClick = Nothing
                    KeyRotationButton.CssClass = "stLink2_Disabled"
                End If
            Else
                IAgreeSpan.Visible = False

                KeyRotationButton.Enabled = False
                KeyRotationButton.OnClientClick = Nothing
                KeyRotationButton.CssClass = "stLink2_Disabled"
            End If
            
            ' "~" opens the root web.config of the site.
            Dim config As Configuration = WebConfigurationManager.OpenWebConfiguration("~")
            Dim section As AppSettingsSection = TryCast(config.GetSection("appSettings"), AppSettingsSection)

            ' IsProtected is True when a protected configuration provider has encrypted
            ' appSettings.
            If section.SectionInformation.IsProtected = True
                AppSettingsEncrypted1.Visible = True
                AppSettingsEncrypted2.Visible = False
            Else
                AppSettingsEncrypted1.Visible = False
                AppSettingsEncrypted2.Visible = True
            End If


        End If
    End Sub

    Private Sub IAgreeCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles IAgreeCheckbox.CheckedChanged
        If IAgreeCheckbox.Checked = True Then
            KeyRotationButton.Enabled = True
            KeyRotationButton.Attributes("OnClick") = ""
            KeyRotationButton.CssClass = "stLink2"
        Else
            KeyRotationButton.Enabled = False
            KeyRotationButton.OnClientClick = Nothing
            KeyRotationButton.CssClass = "stLink2_Disabled"
        End If
    End Sub

    Private Sub KeyRotationButton_Click(sender As Object, e As EventArgs) Handles KeyRotationButton.Click
        Response.Redirect("keyrotation2.aspx")
    End Sub

    Private Sub MaintenanceButton_Click(sender As Object, e As EventArgs) Handles MaintenanceButton.Click
        Response.Redirect("maintenancemode.aspx")
    End Sub
 
End Class
