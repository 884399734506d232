Imports System.IO
Imports System.Threading.Tasks

''' <summary>
''' The stand-in servers for the tests that talk to them: sign-in and upload on free ports (the
''' settings are pointed there), the web server on 17080, where the program's resource URLs point.
''' The accounts file holds demo:secret, with two folders, and tester:letmein, with none. Started once for the collection and stopped after it. The
''' program's queues and settings are kept in the test folder, not the user's.
''' </summary>
Public Class StandIns
    Implements IDisposable

    Public Shared Folder As String
    Public Shared SignIn As Stubs.SignInServer
    Public Shared Upload As Stubs.UploadServer
    Public Shared Web As Stubs.WebServer

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "welnorix-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Folder, "config"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Folder, "data"))
        File.WriteAllText(Path.Combine(Folder, "accounts.txt"), "demo:secret" & vbLf & "tester:letmein" & vbLf)
        File.WriteAllText(Path.Combine(Folder, "folders.txt"), "demo:7:Holiday photos" & vbLf & "demo:8:Work" & vbLf)
        SetVersion("1.0.0", "1")

        SignIn = New Stubs.SignInServer(Path.Combine(Folder, "accounts.txt"))
        SignIn.Start(0)
        Upload = New Stubs.UploadServer(Folder)
        Upload.Start(0)
        Web = New Stubs.WebServer(Folder, Path.Combine(Folder, "version.txt"), SignIn)
        Web.Start(17080)

        WelnoRix.My.MySettings.Default("UserServerPort") = SignIn.Port
        WelnoRix.My.MySettings.Default("UploadServerPort") = Upload.Port
    End Sub

    ''' <summary>
    ''' What the version check answers from now on.
    ''' </summary>
    Public Shared Sub SetVersion(ByVal version As String, ByVal run As String)
        File.WriteAllText(Path.Combine(Folder, "version.txt"), "message=&run=" & run & "&version=" & version & "&url=http://127.0.0.1:17080/download")
    End Sub

    ''' <summary>
    ''' Polls until the condition holds, letting the window handle its messages; False after the
    ''' time runs out.
    ''' </summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Date.Now < until
            If condition() Then Return True
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' Sets a 16 KB/s limit on the idle manager, as a Save in Settings does, starts the transfer
    ''' and asserts that its average rate over 10 seconds, after three in which the throttle
    ''' settles, is within 1.5 times the limit; then removes the transfer.
    ''' </summary>
    Public Shared Sub AssertKeepsToLimit(ByVal manager As WelnoRix.TransferManager, ByVal start As Func(Of WelnoRix.TransferFile))
        manager.TransferLimit = 16 * 1024
        Assert.True(WaitFor(Function() manager.Throttle = 1))
        Dim file As WelnoRix.TransferFile = start()
        Assert.True(WaitFor(Function() file.Status = WelnoRix.TransferFile.FileStatus.Transferring))
        WaitFor(Function() False, 3)
        Dim first As Long = file.BytesTransferred
        Dim started As Date = Date.Now
        WaitFor(Function() False, 10)
        Dim rate As Double = (file.BytesTransferred - first) / (Date.Now - started).TotalSeconds
        Assert.InRange(rate, manager.TransferLimit / 1.5, manager.TransferLimit * 1.5)
        manager.RemoveFile(file)
    End Sub

    ''' <summary>
    ''' Shows the main window as the program starts it, logged in as demo when login is True.
    ''' </summary>
    Public Shared Function ShowMainForm(Optional ByVal login As Boolean = False) As WelnoRix.MainForm
        Dim form As WelnoRix.MainForm = WelnoRix.My.MyProject.Forms.MainForm
        form.Show()
        If login Then
            form.cmbUsername.Text = "demo"
            form.txtPassword.Text = "secret"
            form.btnLogin.PerformClick()
            Assert.True(WaitFor(Function() WelnoRix.Main.user.Authenticated))
        End If
        Return form
    End Function

    ''' <summary>
    ''' From a worker thread, finds the next dialog of type T that opens and acts on it on the
    ''' dialog's own thread, so the test thread can sit in the modal dialog meanwhile. Nothing when
    ''' none opens in time, else what act returns.
    ''' </summary>
    Public Shared Function OnDialog(Of T As Form)(ByVal act As Func(Of T, String), Optional ByVal seconds As Integer = 15) As Task(Of String)
        Return Task.Run(Function()
                            Dim until As Date = Date.Now.AddSeconds(seconds)
                            While Date.Now < until
                                Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(d) d.Visible)
                                If dialog IsNot Nothing Then Return CStr(dialog.Invoke(act, dialog))
                                Threading.Thread.Sleep(50)
                            End While
                            Return Nothing
                        End Function)
    End Function

    ''' <summary>
    ''' Answers the next message dialog and returns its message.
    ''' </summary>
    Public Shared Function AnswerDialogLater(ByVal answer As DialogResult, Optional ByVal seconds As Integer = 15) As Task(Of String)
        Return OnDialog(Of WelnoRix.CustomDialog)(Function(dialog)
                                                      dialog.DialogResult = answer
                                                      Return dialog.Message
                                                  End Function, seconds)
    End Function

    ''' <summary>
    ''' Presses OK (the accept button) on the next dialog of type T.
    ''' </summary>
    Public Shared Function AcceptDialogLater(Of T As Form)() As Task(Of String)
        Return OnDialog(Of T)(Function(dialog)
                                  CType(dialog.AcceptButton, Button).PerformClick()
                                  Return dialog.Text
                              End Function)
    End Function

    ''' <summary>
    ''' A file of random bytes in the test folder.
    ''' </summary>
    Public Shared Function RandomFile(ByVal name As String, ByVal size As Integer) As String
        Dim bytes(size - 1) As Byte
        Dim random As New Random(size)
        random.NextBytes(bytes)
        Dim fileName As String = Path.Combine(Folder, name)
        File.WriteAllBytes(fileName, bytes)
        Return fileName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Web.Stop()
        Upload.Stop()
        SignIn.Stop()
    End Sub

End Class

<CollectionDefinition("StandIns")>
Public Class StandInsCollection
    Implements ICollectionFixture(Of StandIns)
End Class
