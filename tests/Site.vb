' Starts the site as ./start does, on a free loopback port and from its own copy of the built
' site, and stops it afterwards.
Public Class Site
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Host As Process
    Private ReadOnly Address As Uri

    Public Sub New()
        Me.New(Nothing)
    End Sub

    ' prepare may change the copy, its web.config for one, before the host starts.
    Friend Sub New(ByVal prepare As Action(Of String))
        Dim repository As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        FileIO.FileSystem.CopyDirectory(Path.Combine(repository, "src"), Root)
        If prepare IsNot Nothing Then prepare(Root)
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Address = New Uri("http://127.0.0.1:" & port & "/")
        Dim start As New ProcessStartInfo("bash", """" & Path.Combine(repository, "start") & """ """ & Root & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("PORT") = port.ToString()
        Host = Process.Start(start)
        Using client As HttpClient = NewClient()
            For attempt As Integer = 1 To 120
                Try
                    If client.GetAsync("/logon.aspx").Result.StatusCode = HttpStatusCode.OK Then Return
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(500)
            Next
        End Using
        Throw New TimeoutException("The site did not start at " & Address.ToString())
    End Sub

    ' A browser of its own: its own session cookie, and redirects left for the test to read.
    Public Function NewClient() As HttpClient
        Dim handler As New HttpClientHandler() With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()}
        Return New HttpClient(handler) With {.BaseAddress = Address}
    End Function

    Public Function SignIn(ByVal userID As String) As HttpClient
        Dim client As HttpClient = NewClient()
        client.GetAsync("/logon.aspx?UserID=" & userID & "&ReturnUrl=/").Wait()
        Return client
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", Host.Id.ToString()).WaitForExit()
        Host.WaitForExit()
        Directory.Delete(Root, True)
    End Sub
End Class
