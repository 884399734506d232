' Holds the application's shared state: the upload and download managers, the graph, the user, and
' the background thread that polls the managers. It also sends error reports over HTTP, looks up
' the install and data paths, and fills the login controls from saved settings. StartManagers
' creates the managers before starting the thread, and KillManagerThread stops the timer and
' aborts that thread; the thread-error handler in Dialog calls both. LoadUser has to run before
' LoginUser, which may call Authenticate on the user it creates.
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.IO
Imports System.Collections
Imports System.Net
Imports System.Web


Module Main

    Public mainWindow As MainForm = My.Forms.MainForm
    Public uploadManager As UploadManager
    Public downloadManager As DownloadManager
    Public graph As Graph
    Public user As User

    Private settings As New Hashtable
    ''' <summary>
    ''' Cached by GetApplicationPath; Nothing means the path has not been looked up yet.
    ''' </summary>
    Private installPath As String = Nothing

    Dim updateThread As Threading.Thread

    Public Sub KillManagerThread()
        Try
            ' Disabled first, so the timer is already stopped even if the abort below throws.
            My.Forms.MainForm.tmrUpdate.Enabled = False

            If updateThread IsNot Nothing AndAlso updateThread.IsAlive Then
                updateThread.Abort()
            End If
        Catch e As Exception
        End Try
    End Sub

    Public Sub StartManagers()
        ' The managers must exist before the thread starts, because UpdateManagers calls Update on
        ' them with no null check.
        LoadManagers()

        updateThread = New Threading.Thread(AddressOf UpdateManagers)
        updateThread.Priority = Threading.ThreadPriority.Normal
        updateThread.Start()

        My.Forms.MainForm.tmrUpdate.Enabled = True
    End Sub

    Public Sub UpdateManagers()
        ' Runs until KillManagerThread aborts the thread. Each pass updates downloads, then
        ' uploads, then waits 350 ms, so there are roughly three passes a second at most.
        While True
            downloadManager.Update()
            uploadManager.Update()
            Threading.Thread.Sleep(350)
        End While
    End Sub


    Public Function ShowLog(ByVal message As String, Optional ByVal parent As Form = Nothing) As MsgBoxResult
        Try

            Dim LogBox As New LogDialog
            LogBox.Message = message
            LogBox.Focus()
            LogBox.TopMost = True
            ' Same owner rule as ShowError: a parent on another thread is not used as owner.
            If parent Is Nothing OrElse parent.InvokeRequired Then
                LogBox.ShowDialog()
            Else
                LogBox.ShowDialog(parent)
            End If
            LogBox.Dispose()
        Catch e As Exception
        End Try
    End Function

    ''' <summary>
    ''' Asks a yes/no question using the UnexpectedError resource text and sends a report only on
    ''' Yes. Unlike ShowError it has no catch, so a failure here reaches the caller.
    ''' </summary>
    Public Sub UnexpectedError(Optional ByRef e As Exception = Nothing)

        Dim ErrorBox As New CustomDialog
        ErrorBox.DialogType = CustomDialog.CustomDialogStyle.YesNo
        ErrorBox.Message = My.Resources.UnexpectedError
        ErrorBox.Focus()
        ErrorBox.TopMost = True
        ErrorBox.ShowDialog()

        If ErrorBox.DialogResult = DialogResult.Yes Then
            ReportUnexpectedError(e)
        End If
        ErrorBox.Dispose()

    End Sub

    Public Sub ReportUnexpectedError(Optional ByRef e As Exception = Nothing)

        ' Any failure, including network errors, is swallowed by the outer catch, so callers get
        ' no signal about whether the report was sent.
        Try

            Dim osString As String = My.Computer.Info.OSPlatform + " " + My.Computer.Info.OSVersion
            Dim versionString As String = My.Application.Info.Version.ToString()
            Dim stackTrace As String = Nothing
            ' Machine details are gathered first; exception details are appended only when an
            ' exception was passed.
            Dim errorDetails As String = "Physical Memory: " + My.Computer.Info.AvailablePhysicalMemory.ToString() + " / " + My.Computer.Info.TotalPhysicalMemory.ToString() + vbNewLine + _
                                         "Virtual Memory: " + My.Computer.Info.AvailableVirtualMemory.ToString() + " / " + My.Computer.Info.TotalVirtualMemory.ToString() + vbNewLine + _
                                         "Culture: " + My.Computer.Info.InstalledUICulture.DisplayName + vbNewLine + _
                                         "Screen Bounds: " + My.Computer.Screen.Bounds.ToString() + vbNewLine + _
                                         "Directory: " + My.Computer.FileSystem.CurrentDirectory() + vbNewLine

            If e IsNot Nothing Then
                If e.StackTrace IsNot Nothing Then
                    stackTrace = e.StackTrace.ToString()
                End If

                errorDetails += "Error Source: " + e.Source + vbNewLine
                errorDetails += "Error Message: " + e.Message + vbNewLine
                If e.InnerException IsNot Nothing Then
                    errorDetails += "InnerError Message: " + e.InnerException.Message + vbNewLine
                End If
            End If

            Dim runningProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
            errorDetails = errorDetails + "Processes: " + vbNewLine

            For Each runningProcess As System.Diagnostics.Process In runningProcesses
                ' Reading another process's main module can throw, for example on processes
                ' without access rights. The catch skips the rest of that entry, but text already
                ' appended for it stays, without its closing newline.
                Try
                    errorDetails += vbTab + """" + runningProcess.ProcessName
                    errorDetails += """, Window title """
                    If runningProcess.MainWindowTitle IsNot Nothing Then _
                        errorDetails += runningProcess.MainWindowTitle
                    errorDetails += """, Main module """
                    If runningProcess.MainModule IsNot Nothing AndAlso runningProcess.MainModule.FileName IsNot Nothing Then _
                        errorDetails += runningProcess.MainModule.FileName
                    errorDetails += """ version """
                    If runningProcess.MainModule IsNot Nothing _
                            AndAlso runningProcess.MainModule.FileVersionInfo IsNot Nothing _
                            AndAlso runningProcess.MainModule.FileVersionInfo.ProductVersion IsNot Nothing Then _
                        errorDetails += runningProcess.MainModule.FileVersionInfo.ProductVersion.ToString()
                    errorDetails += """" + vbNewLine
                Catch ex As Exception

                End Try
            Next

            ' Each value is URL-encoded so the body forms a valid form post.
            Dim tmpQueryString As String = "os=" + HttpUtility.UrlEncode(osString) _
                                         + "&version=" + HttpUtility.UrlEncode(versionString) _
                                         + "&stacktrace=" + HttpUtility.UrlEncode(stackTrace) _
                                         + "&details=" + HttpUtility.UrlEncode(errorDetails)

            ' ASCII is enough because URL-encoded text holds only ASCII characters; ContentLength
            ' below must equal the byte count written.
            Dim queryEncoding As New System.Text.ASCIIEncoding()
            Dim queryBuffer As Byte() = queryEncoding.GetBytes(tmpQueryString)

            Dim errorRequest As HttpWebRequest = Nothing
            Dim errorResponse As WebResponse = Nothing
            Dim dataStream As Stream = Nothing
            Dim streamReader As StreamReader = Nothing
            Dim readData As String = Nothing

            errorRequest = CType(WebRequest.Create(My.Resources.ErrorReportURL), HttpWebRequest)

            errorRequest.Method = "POST"
            errorRequest.Timeout = 30000
            errorRequest.ContentType = "application/x-www-form-urlencoded"
            errorRequest.ContentLength = queryBuffer.Length

            If My.Settings.HTTPProxy = True Then
                Try
                    ' If the proxy settings can't be used to build a WebProxy, the request goes
                    ' out with no proxy at all.
                    errorRequest.Proxy = New WebProxy(My.Settings.HTTPProxyHost, My.Settings.HTTPProxyPort)
                Catch ex As Exception
                    errorRequest.Proxy = Nothing
                End Try
            End If

            dataStream = errorRequest.GetRequestStream()
            dataStream.Write(queryBuffer, 0, queryBuffer.Length)
            dataStream.Close()

            ' The reply text is read but not used; the response is closed in Finally even if
            ' reading fails.
            errorResponse = errorRequest.GetResponse()
            Try
                streamReader = New StreamReader(errorResponse.GetResponseStream())
                readData = streamReader.ReadToEnd()
            Finally
                errorResponse.Close()
            End Try

        Catch x As Exception
            'Nothing we can do if error reporting fails
        End Try
     
    End Sub

    Public Function GetApplicationPath() As String

        ' Looked up once: the per-user registry value wins, otherwise the executable's base
        ' directory is used, and the result is cached for later calls.
        If installPath Is Nothing Then
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\WelnoRix Turbo", True)
            If regKey IsNot Nothing Then
                Dim appPath As Object = regKey.GetValue("Application Path")
                regKey.Close()
                If appPath IsNot Nothing Then
                    installPath = appPath.ToString()
                End If
            End If
            If installPath Is Nothing Then
                installPath = AppDomain.CurrentDomain.BaseDirectory
            End If
        End If

        Return installPath

    End Function

    Public Function GetApplicationDataPath(Optional ByVal filename As String = Nothing) As String
        ' The folder under the roaming application-data directory is created on first use, so
        ' callers can write to the returned path straight away.
        Dim appData As New System.IO.DirectoryInfo(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "WelnoRix Turbo"))
        If Not appData.Exists Then
            appData.Create()
        End If
        ' With no filename the folder itself is returned; otherwise the filename is joined onto
        ' it.
        If filename Is Nothing Then
            Return appData.FullName
        Else
            Return System.IO.Path.Combine(appData.FullName, filename)
        End If
    End Function

    Public Sub LoadManagers()
        ' Each manager is bound to its list control on the main form.
        uploadManager = New UploadManager()
        uploadManager.GridControl = My.Forms.MainForm.lstUpload

        downloadManager = New DownloadManager()
        downloadManager.GridControl = My.Forms.MainForm.lstDownload

        graph = New Graph()
    End Sub

    Public Sub LoadUser()
        user = New User()
    End Sub

    Public Sub LoginUser()
        ' A missing saved user list is replaced by an empty one so the loop below can run.
        If My.Settings.Users Is Nothing Then
            My.Settings.Users = New ArrayList()
        End If

        My.Forms.MainForm.cmbUsername.Items.Clear()
        ' This loop variable shadows the module-level user only inside the loop. The Authenticate
        ' call further down uses the module field created by LoadUser.
        For Each user As String In My.Settings.Users
            My.Forms.MainForm.cmbUsername.Items.Add(user)
        Next

        Dim rememberUser As String = My.Settings.UserActiveUsername
        Dim rememberPw As String = My.Settings.UserActivePassword
        ' The password is kept protected for this user; one that cannot be read counts as none.
        Try
            If rememberPw <> "" Then rememberPw = Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(rememberPw), Nothing, DataProtectionScope.CurrentUser))
        Catch ex As Exception
            rememberPw = Nothing
        End Try

        My.Forms.MainForm.cmbUsername.Text = rememberUser

        ' Auto-login authenticates only when both a username and a readable password exist, but
        ' the checkbox reflects the setting either way.
        If My.Settings.UserAutoLogin Then
            If rememberUser IsNot Nothing AndAlso rememberUser <> "" AndAlso rememberPw IsNot Nothing AndAlso rememberPw <> "" Then
                user.Authenticate(rememberUser, rememberPw)
            End If
            My.Forms.MainForm.chkLogin.Checked = True
        End If
        If My.Settings.UserRememberPassword Then
            ' The decrypted password is shown in the box. It is empty or Nothing when none was
            ' saved or it couldn't be unprotected.
            My.Forms.MainForm.txtPassword.Text = rememberPw
            My.Forms.MainForm.chkRemember.Checked = True
        End If
    End Sub

End Module
