Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The Account tab: logging in through the login row against the sign-in stand-in, and the rules
''' the login rests on.
''' </summary>
<Collection("StandIns")>
Public Class AccountTests

    ''' <summary>
    ''' The shared settings instance the application reads; tests change it and restore it in
    ''' Finally blocks.
    ''' </summary>
    Private Shared ReadOnly Settings As WelnoRix.My.MySettings = WelnoRix.My.MySettings.Default

    Private Shared Function AnswerDialog(ByVal answer As DialogResult) As String
        ' Returns the message text of the dialog that gets answered with the given result, which
        ' the tests compare with resource strings.
        Return StandIns.AnswerDialogLater(answer).Result
    End Function

    <Fact>
    Public Sub LoginRememberedLogsInAgainAtTheNextStart()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            form.chkRemember.Checked = True
            form.chkLogin.Checked = True
            form.cmbUsername.Text = "Demo"
            form.txtPassword.Text = "secret"
            form.btnLogin.PerformClick()
            Assert.True(StandIns.WaitFor(Function() WelnoRix.Main.user.Authenticated))
            ' The label shows the name lowercased even though "Demo" was typed, and the saved user
            ' list holds the lowercased name as well.
            Assert.True(StandIns.WaitFor(Function() form.lblLoggedIn.Text = String.Format(WelnoRix.My.Resources.LoginLoggedIn, "demo")))
            Assert.True(form.tblLogout.Visible)
            Assert.Contains("demo", Settings.Users.Cast(Of String)())
            ' The remembered password is not kept as it was typed
            Assert.DoesNotContain("secret", Settings.UserActivePassword)
            Assert.False(WelnoRix.Main.user.Premium)
        Finally
            form.CloseImmediately()
        End Try

        ' A second main form starts with the remembered settings: the password box is refilled and
        ' auto-login signs in without a click.
        form = StandIns.ShowMainForm()
        Try
            Assert.Equal("secret", form.txtPassword.Text)
            Assert.True(StandIns.WaitFor(Function() WelnoRix.Main.user.Authenticated))
            form.btnLogout.PerformClick()
            Assert.True(StandIns.WaitFor(Function() form.tblLogin.Visible AndAlso Not form.tblLogout.Visible))
            ' Settings, User: delete the saved password and the usernames
            form.btnTabSettings.PerformClick()
            ' Selects the fourth settings page, whose buttons delete the saved password and the
            ' saved user names.
            form.lstSettings.Items(3).Selected = True
            form.btnSDeleteActiveUser.PerformClick()
            form.btnSDeleteUsernames.PerformClick()
            Assert.Null(Settings.UserActivePassword)
            Assert.Equal(0, Settings.Users.Count)
            Assert.Equal(0, form.cmbUsername.Items.Count)
        Finally
            ' Auto-login and remember are switched off again so later tests in the collection do
            ' not start signed in.
            Settings.UserAutoLogin = False
            Settings.UserRememberPassword = False
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub AutoLoginNeedsBothStoredValues()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            Settings.UserAutoLogin = True
            Settings.UserActiveUsername = "demo"
            Settings.UserActivePassword = ""
            ' With the password empty, LoadUser and LoginUser must not start a sign-in, while the
            ' auto-login box still shows as checked.
            WelnoRix.Main.LoadUser()
            WelnoRix.Main.LoginUser()
            Assert.False(WelnoRix.Main.user.Authenticating)
            Assert.True(form.chkLogin.Checked)
        Finally
            Settings.UserAutoLogin = False
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub FailedLoginsOfferRetry()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Dim port As Integer = Settings.UserServerPort
        Try
            ' Waits for any sign-in started by ShowMainForm to finish before starting one by hand.
            StandIns.WaitFor(Function() Not WelnoRix.Main.user.Authenticating)
            WelnoRix.Main.user.Authenticate("demo", "wrong")
            ' Answering Retry makes the client ask the server again, so the same error dialog
            ' appears a second time. Abort then ends the attempt.
            Assert.Equal(WelnoRix.My.Resources.LoginErrorDetails, AnswerDialog(DialogResult.Retry))
            ' Retry asks the server again, with the same answer
            Assert.Equal(WelnoRix.My.Resources.LoginErrorDetails, AnswerDialog(DialogResult.Abort))
            Assert.True(StandIns.WaitFor(Function() Not WelnoRix.Main.user.Authenticating))
            Assert.False(WelnoRix.Main.user.Authenticated)

            ' No server
            Dim closed As New TcpListener(IPAddress.Loopback, 0)
            closed.Start()
            Settings("UserServerPort") = CType(closed.LocalEndpoint, IPEndPoint).Port
            closed.Stop()
            WelnoRix.Main.user.Authenticate("demo", "secret")
            Assert.Equal(WelnoRix.My.Resources.LoginErrorConnection, AnswerDialog(DialogResult.Abort))
            Assert.True(StandIns.WaitFor(Function() Not WelnoRix.Main.user.Authenticating))
            Assert.False(WelnoRix.Main.user.Authenticated)
        Finally
            Settings("UserServerPort") = port
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub AccountPageAddressCarriesThePassKey()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            StandIns.WaitFor(Function() Not WelnoRix.Main.user.Authenticating)
            WelnoRix.Main.user.Logout()
            ' Before sign-in the account address is the default one, formatted with the
            ' application version.
            Dim version As String = WelnoRix.My.MyProject.Application.Info.Version.ToString()
            Assert.Equal(New Uri(String.Format(WelnoRix.My.Resources.UserDefaultURL, version)), WelnoRix.Main.user.URL)

            form.cmbUsername.Text = "demo"
            form.txtPassword.Text = "secret"
            form.btnLogin.PerformClick()
            Assert.True(StandIns.WaitFor(Function() WelnoRix.Main.user.Authenticated))
            Dim user As WelnoRix.User = WelnoRix.Main.user
            Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
                ' The pass key is the lowercase hex MD5 of the user name, the password and today's
                ' date in yyyyMMdd form, computed from the ASCII bytes.
                Dim hash As Byte() = md5.ComputeHash(Text.Encoding.ASCII.GetBytes("demosecret" & Date.Now.ToString("yyyyMMdd")))
                Assert.Equal(BitConverter.ToString(hash).Replace("-", "").ToLower(), user.PassKey)
            End Using
            ' After sign-in the address carries the user name, pass key, time stamp, version and
            ' password, in that order.
            Assert.Equal(New Uri(String.Format(WelnoRix.My.Resources.UserPremiumURL, "demo", user.PassKey, user.TimeStamp, version, "secret")), user.URL)
        Finally
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub SocketConnectionReadsValuesAndTables()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint.
        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Dim answer As New Threading.Thread(Sub()
                                                 Using client As TcpClient = server.AcceptTcpClient()
                                                     ' Each line is "Key: value". "12x" is not a number,
                                                     ' values are percent-encoded, and Files holds a
                                                     ' table whose first row gives the column names and
                                                     ' whose later rows are separated by semicolons. A
                                                     ' line follows the OK line.
                                                     Dim text As String = "Response: Test" & vbCrLf & "Success: yes" & vbCrLf & "Size: 12x" & vbCrLf &
                                                         "Files: Name,URL;a%20b,http%3A%2F%2Fh%2F1;c,d,e" & vbCrLf & "Name: x%3Ay" & vbCrLf & "OK" & vbCrLf & "After: 1" & vbCrLf
                                                     Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(text)
                                                     client.GetStream().Write(bytes, 0, bytes.Length)
                                                     ' Keeps the connection open long enough for the
                                                     ' client to read everything before the socket
                                                     ' closes.
                                                     Threading.Thread.Sleep(200)
                                                 End Using
                                             End Sub)
        answer.Start()
        Try
            Dim conn As New WelnoRix.SocketConnection("127.0.0.1", CType(server.LocalEndpoint, IPEndPoint).Port)
            Assert.True(conn.ReadAll())
            ' Keys match regardless of case, since "response" finds the "Response" line.
            Assert.Equal("Test", conn.ReadLineString("response"))
            Assert.True(conn.ReadLineBoolean("Success"))
            Assert.False(conn.ReadLineBoolean("Missing"))
            ' A value that is not a number reads as 0.
            Assert.Equal(0L, conn.ReadLineLong("Size"))
            Assert.Equal("x:y", conn.ReadLineString("Name"))
            Dim files As ArrayList = conn.ReadLineArray("Files")
            Assert.Equal(2, files.Count)
            ' Table column names come back lowercased, and cell values are percent-decoded.
            Assert.Equal("a b", CType(files(0), Hashtable)("name"))
            Assert.Equal("http://h/1", CType(files(0), Hashtable)("url"))
            conn.Disconnect(True)
        Finally
            ' Waits for the answering thread to finish with its client before the listener is
            ' stopped.
            answer.Join()
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SocketConnectionConnectsAgainAfterTheServerDropsIt()
        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Try
            Dim conn As New WelnoRix.SocketConnection("127.0.0.1", CType(server.LocalEndpoint, IPEndPoint).Port)
            Dim line As Byte() = Text.Encoding.ASCII.GetBytes("Request: Test" & vbCrLf)
            Assert.True(conn.Connect())
            Dim dropped As TcpClient = server.AcceptTcpClient()
            ' A linger time of zero makes Close reset the connection instead of closing it
            ' gracefully, so the client's sends start failing.
            dropped.Client.LingerState = New LingerOption(True, 0)
            dropped.Close()
            ' Send reports -1 once the reset is noticed, which can take a few attempts. The wait
            ' allows 5 seconds.
            Assert.True(StandIns.WaitFor(Function() conn.Send(line) = -1, 5))
            ' The next Send connects again and reports the full line length. The accept below
            ' takes that new connection.
            Assert.Equal(CLng(line.Length), conn.Send(line))
            server.AcceptTcpClient().Close()
        Finally
            server.Stop()
        End Try
    End Sub

End Class
