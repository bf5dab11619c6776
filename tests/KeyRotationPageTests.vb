''' <summary>
''' These tests drive the key rotation page over real HTTP against a host started by the shared
''' Site. They check what a signed-in security administrator sees with maintenance mode off, and
''' that a request without a sign-in goes to the sign-in and comes back. They also check that a user
''' without the role is turned away from both the page and the maintenance mode switch, and how
''' encrypted appSettings are reported. Through IClassFixture, xUnit builds one Site for the whole
''' class and hands it to the constructor, so these tests share one host and its application state.
''' The encryption test starts a host of its own because web.config must be rewritten before the
''' host starts.
''' </summary>
Public Class KeyRotationPageTests
    Implements IClassFixture(Of Site)

    Public Const PagePath As String = "/admin/encryptionkeys/keyrotation1.aspx"
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub SecurityAdministratorSeesThePageWithMaintenanceModeOff()
        Dim page As String = Site.SignIn("admin").GetStringAsync(PagePath).Result
        Assert.Contains("Ensure you have a backup of your web.config file", page)
        Assert.Contains("<style type=""text/css"">body { font-family", page)
        Assert.Contains("(currently it is not encrypted)", page)
        Assert.DoesNotContain("(currently it is encrypted)", page)
        Assert.Contains(">Enable Maintenance Mode</a>", page)
        ' The pattern allows other classes ahead of stLink2_Disabled; with maintenance mode off
        ' the rotation link renders disabled and no acknowledgement checkbox is rendered.
        Assert.Matches("<a id=""KeyRotationButton"" class=""[^""]*stLink2_Disabled""", page)
        Assert.DoesNotContain("IAgreeCheckbox", page)
    End Sub

    <Fact>
    Public Sub RequestWithoutSignInGoesToTheSignInAndBack()
        Dim client As HttpClient = Site.NewClient()
        Dim toSignIn As Uri = client.GetAsync(PagePath).Result.Headers.Location
        ' The server encodes with HttpUtility.UrlEncode, which writes lowercase escapes such as
        ' %2f, while WebUtility.UrlEncode writes %2F, hence the comparison ignores case.
        Assert.Equal("/logon.aspx?ReturnUrl=" & WebUtility.UrlEncode(PagePath), toSignIn.OriginalString, ignoreCase:=True)
        ' Adding UserID to the sign-in URL signs this client in, and the answer's Location is the
        ' ReturnUrl decoded back to the plain page path.
        Dim back As Uri = client.GetAsync(toSignIn.OriginalString & "&UserID=admin").Result.Headers.Location
        Assert.Equal(PagePath, back.OriginalString)
        Assert.Equal(HttpStatusCode.OK, client.GetAsync(back).Result.StatusCode)
    End Sub

    <Fact>
    Public Sub UserWithoutTheRoleIsRedirected()
        Dim client As HttpClient = Site.SignIn("someone")
        For Each path As String In {PagePath, "/admin/encryptionkeys/maintenancemode.aspx"}
            Assert.Equal("/error/nonsecurityadmin.aspx", client.GetAsync(path).Result.Headers.Location.OriginalString)
        Next
    End Sub

    <Fact>
    Public Sub EncryptedAppSettingsShowAsEncrypted()
        Using encryptedSite As New Site(AddressOf EncryptAppSettings)
            Dim page As String = encryptedSite.SignIn("admin").GetStringAsync(PagePath).Result
            Assert.Contains("(currently it is encrypted)", page)
            Assert.DoesNotContain("(currently it is not encrypted)", page)
        End Using
    End Sub

    ' Encrypts appSettings as the RsaProtectedConfigurationProvider reads it: TripleDES, its key
    ' under the RSA key of the container that Mono's machine.config names.
    Private Shared Sub EncryptAppSettings(ByVal root As String)
        Dim config As New Xml.XmlDocument()
        config.Load(Path.Combine(root, "web.config"))
        Dim appSettings As Xml.XmlElement = config.SelectSingleNode("/configuration/appSettings")
        Dim sessionKey As TripleDES = TripleDES.Create()
        ' Opening the named container in the machine key store gives the RSA key pair that the
        ' host reads when it decrypts the section.
        Dim rsa As New RSACryptoServiceProvider(New CspParameters() With {.KeyContainerName = "MonoFrameworkConfigurationKey", .Flags = CspProviderFlags.UseMachineKeyStore})
        Dim encryptedKey As New EncryptedKey() With {.EncryptionMethod = New EncryptionMethod(EncryptedXml.XmlEncRSA15Url), .CipherData = New CipherData(EncryptedXml.EncryptKey(sessionKey.Key, rsa, False))}
        encryptedKey.KeyInfo.AddClause(New KeyInfoName("Rsa Key"))
        ' Passing False to EncryptData encrypts the whole appSettings element, tag included, which
        ' is what the XmlEncElementUrl type declares.
        Dim encrypted As New EncryptedData() With {.Type = EncryptedXml.XmlEncElementUrl, .EncryptionMethod = New EncryptionMethod(EncryptedXml.XmlEncTripleDESUrl), .CipherData = New CipherData(New EncryptedXml().EncryptData(appSettings, sessionKey, False))}
        encrypted.KeyInfo.AddClause(New KeyInfoEncryptedKey(encryptedKey))
        ' RemoveAll drops the plain settings and the element's attributes, so the provider
        ' attribute and the EncryptedData become the section's only content.
        appSettings.RemoveAll()
        appSettings.SetAttribute("configProtectionProvider", "RsaProtectedConfigurationProvider")
        appSettings.AppendChild(config.ImportNode(encrypted.GetXml(), True))
        config.Save(Path.Combine(root, "web.config"))
    End Sub
End Class
