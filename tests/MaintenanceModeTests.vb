' Maintenance mode lives in application state, so each test runs on a fresh host of its own.
Public Class MaintenanceModeTests
    Implements IDisposable

    Private Const PagePath As String = KeyRotationPageTests.PagePath
    Private ReadOnly Site As New Site()
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own Site and an admin
    ''' client signed in to it.
    ''' </summary>
    Private ReadOnly Admin As HttpClient = Site.SignIn("admin")

    Public Sub Dispose() Implements IDisposable.Dispose
        Site.Dispose()
    End Sub

    ' Posts the page back as a browser does, with its hidden fields and the checkbox's value.
    Private Function PostBack(ByVal page As String, ByVal eventTarget As String, ByVal boxTicked As Boolean) As HttpResponseMessage
        Dim fields As New Dictionary(Of String, String)
        ' Collects each hidden input, such as __VIEWSTATE and __EVENTVALIDATION, without which the
        ' page would not accept the postback; values are HTML-decoded because the page writes them
        ' encoded.
        For Each hidden As Match In Regex.Matches(page, "<input type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""")
            fields(hidden.Groups(1).Value) = WebUtility.HtmlDecode(hidden.Groups(2).Value)
        Next
        ' __EVENTTARGET names the control whose postback event is raised, here MaintenanceButton,
        ' IAgreeCheckbox or KeyRotationButton.
        fields("__EVENTTARGET") = eventTarget
        ' An unticked box is left out of the form entirely, as a browser leaves it, which is how
        ' the page sees it cleared.
        If boxTicked Then fields("IAgreeCheckbox") = "on"
        Return Admin.PostAsync(PagePath, New FormUrlEncodedContent(fields)).Result
    End Function

    Private Function EnableMaintenanceMode() As String
        ' The button's postback answers with a redirect to the maintenance mode page, whose Load
        ' stores the admin's UserID in application state and redirects back to the key rotation
        ' page.
        Dim toMaintenance As Uri = PostBack(Admin.GetStringAsync(PagePath).Result, "MaintenanceButton", False).Headers.Location
        Assert.Equal("/admin/encryptionkeys/maintenancemode.aspx", toMaintenance.OriginalString)
        Assert.Equal(PagePath, Admin.GetAsync(toMaintenance).Result.Headers.Location.OriginalString)
        Return Admin.GetStringAsync(PagePath).Result
    End Function

    <Fact>
    Public Sub EnablingMaintenanceModeShowsTheAcknowledgement()
        Dim page As String = EnableMaintenanceMode()
        Assert.Contains("<span id=""IAgreeSpan"">", page)
        Assert.DoesNotContain("Enable Maintenance Mode", page)
        Assert.Matches("<a id=""KeyRotationButton"" class=""[^""]*stLink2_Disabled""", page)
    End Sub

    <Fact>
    Public Sub TickingTheBoxEnablesKeyRotationAndUntickingDisablesIt()
        Dim ticked As String = PostBack(EnableMaintenanceMode(), "IAgreeCheckbox", True).Content.ReadAsStringAsync().Result
        Assert.Contains("<a id=""KeyRotationButton"" class=""stLink2""", ticked)
        Dim unticked As String = PostBack(ticked, "IAgreeCheckbox", False).Content.ReadAsStringAsync().Result
        Assert.Matches("<a id=""KeyRotationButton"" class=""[^""]*stLink2_Disabled""", unticked)
    End Sub

    <Fact>
    Public Sub BeginKeyRotationRedirectsToTheRotation()
        Dim ticked As String = PostBack(EnableMaintenanceMode(), "IAgreeCheckbox", True).Content.ReadAsStringAsync().Result
        ' Only the last path segment is compared, so the test holds whether Location is relative
        ' or absolute.
        Assert.Equal("keyrotation2.aspx", PostBack(ticked, "KeyRotationButton", True).Headers.Location.OriginalString.Split("/"c).Last())
    End Sub
End Class
