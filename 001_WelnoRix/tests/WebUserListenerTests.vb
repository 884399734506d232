Imports System.IO

''' <summary>
''' The account page's script calls on WebUserListener, made as the page would make them.
''' </summary>
<Collection("StandIns")>
Public Class WebUserListenerTests

    <Fact>
    Public Sub StartDownloadGivesTheCookiesToTheURLsHost()
        ' A premium account is needed for downloads, unlike the premium-only message in
        ' ProgramTests. The setting is turned off again in Finally.
        StandIns.SignIn.SetPremium("demo", True)
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Try
            StandIns.RandomFile(Path.Combine("source", "page.bin"), 2000)
            WelnoRix.My.MySettings.Default.DownloadFolder = StandIns.Folder
            Dim accept = StandIns.AcceptDialogLater(Of WelnoRix.DownloadDialog)()
            Dim url As New Uri("http://127.0.0.1:17080/source/page.bin")
            ' The cookie string splits on "; " and "&", and each value keeps everything after its
            ' first "=": sid=42, lang=en, theme=x=y.
            Call New WelnoRix.WebUserListener().StartDownload(url.AbsoluteUri, "sid=42; lang=en&theme=x=y")
            Assert.NotNull(accept.Result)

            Dim download As WelnoRix.DownloadFile = WelnoRix.Main.downloadManager.Files.Cast(Of WelnoRix.DownloadFile)().Last()
            Assert.Equal(url, download.SourceURI)
            ' GetCookies returns the cookies stored for the URL's host, which shows they were tied
            ' to 127.0.0.1.
            Dim cookies As Net.CookieCollection = download.Cookies.GetCookies(url)
            Assert.Equal("42", cookies("sid").Value)
            Assert.Equal("en", cookies("lang").Value)
            Assert.Equal("x=y", cookies("theme").Value)
        Finally
            WelnoRix.My.MySettings.Default.DownloadFolder = ""
            StandIns.SignIn.SetPremium("demo", False)
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub LaunchBrowserOpensOnlyWebAddresses()
        ' The stubs/desktop folder is put first on PATH. The test expects an opener found there to
        ' write each address it opens to the file named by WELNORIX_OPENED.
        Dim desktop As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "desktop"))
        Dim opened As String = Path.Combine(StandIns.Folder, "opened.log")
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", desktop & Path.PathSeparator & searchPath)
        Environment.SetEnvironmentVariable("WELNORIX_OPENED", opened)
        Try
            Dim listener As New WelnoRix.WebUserListener()
            ' The ftp and file addresses must not reach the opener; only the https one may.
            listener.LaunchBrowser("ftp://files.example/a")
            listener.LaunchBrowser("file:///etc/hosts")
            listener.LaunchBrowser("https://www.example.com/account")
            Assert.True(StandIns.WaitFor(Function() File.Exists(opened), 5))
            ' The short sleep lets any later write reach the log before it is read, so a second
            ' line would be caught.
            Threading.Thread.Sleep(200)
            Assert.Equal(New String() {"https://www.example.com/account"}, File.ReadAllLines(opened))
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
    End Sub

End Class
