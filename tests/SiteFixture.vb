Imports System.Net
Imports System.Net.Sockets

''' <summary>Starts the site through host/start.sh on a data folder of its own and a free loopback port.</summary>
Public Class SiteFixture
    Implements IDisposable

    ''' <summary>
    ''' The folder found by walking up from the test output folder until host/start.sh exists. The
    ''' reminder test also uses it to place files.
    ''' </summary>
    Public ReadOnly Root As String
    ''' <summary>
    ''' A new temp folder for each fixture, holding hospital.db and ErrorLog.txt. Dispose deletes
    ''' it.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "print-preview-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly BaseUrl As String
    Private ReadOnly _site As Process

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Root, "host", "start.sh"))
            Root = Path.GetDirectoryName(Root)
        Loop
        ' Port 0 lets the OS choose a free loopback port. The listener is stopped so start.sh can
        ' bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseUrl = "http://127.0.0.1:" & port
        _site = Process.Start(New ProcessStartInfo("bash", $"""{Root}/host/start.sh"" {port} ""{DataFolder}""") With {.UseShellExecute = False})
        ' Polls up to 120 times, 500 ms apart, which is about a minute. The When filter lets the
        ' last WebException escape, so fixture construction fails. Send returns error-status
        ' responses instead of throwing, so any HTTP answer counts as ready.
        For attempt = 1 To 120
            Try
                Call New Browser(Me).Send("/Login.aspx").Close()
                Exit For
            Catch ex As WebException When attempt < 120
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    ''' <summary>Runs SQL on the site's database, to load a test's own rows.</summary>
    Public Sub Execute(ByVal sql As String)
        ' The SQL is piped to sqlite3 on the data folder's database. Asserting exit code 0 makes a
        ' failing statement fail the test.
        Dim sqlite = Process.Start(New ProcessStartInfo("sqlite3", $"""{DataFolder}/hospital.db""") With {.UseShellExecute = False, .RedirectStandardInput = True})
        sqlite.StandardInput.Write(sql)
        ' Closing stdin ends sqlite3's input; without it WaitForExit would not return.
        sqlite.StandardInput.Close()
        sqlite.WaitForExit()
        Assert.Equal(0, sqlite.ExitCode)
    End Sub

    ''' <summary>What the site logged through GenFunction.AddToLogFile.</summary>
    Public Function ErrorLog() As String
        Dim logFile = Path.Combine(DataFolder, "ErrorLog.txt")
        ' Returns an empty string when nothing has been logged yet.
        Return If(File.Exists(logFile), File.ReadAllText(logFile), "")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' kill sends the default signal to the bash process started above. The folder is deleted
        ' only after that process has exited.
        Process.Start("kill", _site.Id.ToString()).WaitForExit()
        _site.WaitForExit()
        Directory.Delete(DataFolder, True)
    End Sub

End Class

''' <summary>
''' Every class marked Collection("site") shares one SiteFixture, created once and disposed after
''' the last of them.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>Asks for pages as a browser would, keeping the session cookie.</summary>
Public Class Browser
    Private ReadOnly _site As SiteFixture
    ''' <summary>
    ''' Each Browser keeps its own cookies, so a new Browser starts a new session.
    ''' </summary>
    Private ReadOnly _cookies As New CookieContainer

    Public Sub New(ByVal site As SiteFixture)
        _site = site
    End Sub

    ''' <summary>The response to one request, not following a redirect.</summary>
    Public Function Send(ByVal url As String) As HttpWebResponse
        Dim request = CType(WebRequest.Create(_site.BaseUrl & url), HttpWebRequest)
        request.CookieContainer = _cookies
        ' Redirects are not followed, so callers can read the 302 status and its Location header.
        request.AllowAutoRedirect = False
        Try
            Return CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            Return CType(ex.Response, HttpWebResponse)
        End Try
    End Function

    ''' <summary>Signs in through the sign-in stand-in and returns the page it sends back to.</summary>
    Public Function SignInAndOpen(ByVal url As String, Optional ByVal userCode As String = "ADMIN") As String
        ' The sign-in page takes UserCode and ReturnUrl and redirects to ReturnUrl. Its session
        ' cookie goes into _cookies before the Location is opened.
        Using response = Send("/Login.aspx?UserCode=" & userCode & "&ReturnUrl=" & Uri.EscapeDataString(url))
            Return Open(response.Headers("Location"))
        End Using
    End Function

    Public Function Open(ByVal url As String) As String
        ' Reads the body whatever the status code.
        Using response = Send(url), reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function
End Class
