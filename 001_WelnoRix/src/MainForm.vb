' Main window of the transfer client: it lays out the account, uploads, downloads and settings
' panels, switches between them through toggle tab buttons and repaints them from a timer. Load
' runs a version check, then signs the user in, starts the transfer managers and turns on the
' timer. Each tick updates the speed graph and refreshes the visible panel. Downloads and uploads
' from drag and drop, buttons, the command line or a second launch are queued here and handed to
' modal dialogs or the shared managers. Closing either hides to the tray or saves state and stops
' the transfers.
Imports System.Net
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Web.HttpUtility


Public Class MainForm

    ''' <summary>
    ''' When True, FormClosing skips the minimize-or-exit prompt and the tray check and shuts down
    ''' at once; CloseImmediately sets it.
    ''' </summary>
    Public skipExitPrompt As Boolean = False

    ''' <summary>
    ''' The tab button currently shown as checked; SelectTab keeps it and the visible panel in step,
    ''' and RefreshControls uses it to pick which panel to redraw.
    ''' </summary>
    Public selectedTab As CustomToggleButton = Nothing

    ''' <summary>
    ''' The download dialog while DoDownloads is showing it modally, so a nested DoDownloads call
    ''' can feed it more URLs instead of opening a second dialog; Nothing otherwise.
    ''' </summary>
    Private downloadDialog As DownloadDialog = Nothing
    ''' <summary>
    ''' Set when DoDownloads has to wait for a login to finish; RefreshControls clears it and calls
    ''' DoDownloads again once the account is no longer authenticating.
    ''' </summary>
    Private doDownloadAfterLogin As Boolean = False


    ''' <summary>
    ''' Guards AddUpload against reentry while its dialog loop is running, so a nested call only
    ''' queues its file.
    ''' </summary>
    Private showingUpload As Boolean = False
    ''' <summary>
    ''' FileInfo objects waiting for an upload dialog; AddUpload takes them from the front.
    ''' </summary>
    Private queuedUploads As New ArrayList
    ''' <summary>
    ''' SavedURL objects waiting to be handed to the download dialog; DoDownloads empties it.
    ''' </summary>
    Private queuedDownloads As New ArrayList

    ''' <summary>
    ''' The account page last sent to the web browser control, compared against the user's URL so
    ''' the page is reloaded only when it changes.
    ''' </summary>
    Private userURL As Uri


    ''' <summary>
    ''' False until Load has signed in and started the managers; RefreshControls does nothing until
    ''' then, since it reaches into the managers and the user.
    ''' </summary>
    Private loaded As Boolean

    ''' <summary>
    ''' Time of the last premium-only warning, used to show it at most once per 10 seconds; it holds
    ''' the default Date until the first warning.
    ''' </summary>
    Private lastDownloadWarning As Date

#Region " Main / Utility "

    Public Sub New()

        InitializeComponent()


        ' A second launch of the single-instance application raises this event here, instead of
        ' opening another window.
        AddHandler My.Application.StartupNextInstance, AddressOf StartupNextInstance

        Try

            ' Painting all in WM_PAINT, by the control itself and double buffered cuts flicker; a
            ' failure to set the styles is ignored, as they only affect drawing.
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)

        Catch ex As Exception
        End Try

        ' These two handlers have no Handles clause, so they are wired up here by hand.
        AddHandler btnRemoveUpload.Click, AddressOf btnRemoveUpload_Click
        AddHandler btnRemoveDownload.Click, AddressOf btnRemoveDownload_Click

    End Sub

    Public Sub StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs)

        ' Brings the window back first, even when the second launch carries no arguments.
        ShowOnTop()

        ' Arguments of the second launch are parsed the same way as those of the first, so a
        ' download or upload started from outside lands in this instance.
        If Not e.CommandLine Is Nothing AndAlso e.CommandLine.Count > 0 Then
            HandleCommandline(e.CommandLine)
        End If

    End Sub

    ''' <summary>
    ''' Restores the window from the tray or minimized state and raises it; any failure is ignored.
    ''' </summary>
    Public Sub ShowOnTop()
        Try
            ' Restore the application from tray or minimized state
            Me.Visible = True
            Me.WindowState = FormWindowState.Normal
            Me.Show()
            Me.Focus()
            'Bring to front
            Me.TopMost = True
            ' Turning TopMost on and straight off again lifts the window above others without
            ' keeping it pinned on top.
            Me.TopMost = False

        Catch ex As Exception
        End Try
    End Sub
    Public Sub CloseImmediately()
        Me.skipExitPrompt = True
        ' Mono ignores Close on a disabled form, as the form is while the version check runs.
        Me.Enabled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' On a user close, either hides to the tray and cancels, cancels outright, or lets the close
    ''' go on; going on stops the manager thread, saves settings and saves and stops both managers'
    ''' transfers.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' If the user is closing it the normal way
            If (Not Me.skipExitPrompt AndAlso e.CloseReason = CloseReason.UserClosing) Then

                ' Ask to minimize or exit
                If My.Settings.MinimizeAskAgain Then
                    ' No means exit and remember that choice; Yes means hide to the tray and
                    ' remember it; Cancel keeps the window open. Any other result falls through to
                    ' the shutdown below.
                    Select Case WelnoRix.MinimizeDialog.ShowDialog()

                        ' The user wants to exit.  The program will exit now
                        Case Windows.Forms.DialogResult.No
                            ' Only the remembered choice changes here; the close then goes on to
                            ' the shutdown steps below.
                            My.Settings.MinimizeToTray = False

                            ' The user wants to minimize to tray
                        Case Windows.Forms.DialogResult.Yes
                            ' The program will be minimized to tray now.  No more code needed
                            My.Settings.MinimizeToTray = True

                            Me.Visible = False
                            e.Cancel = True
                            Exit Sub

                            ' The user wants to cancel
                        Case Windows.Forms.DialogResult.Cancel
                            e.Cancel = True
                            Exit Sub

                    End Select
                Else
                    ' With the prompt turned off, the stored choice alone decides between hiding
                    ' and exiting.
                    If My.Settings.MinimizeToTray Then
                        Me.Visible = False
                        e.Cancel = True
                        Exit Sub
                    End If
                End If

            End If

        Catch ex As Exception
        End Try

        ' The window is hidden before the slower saves and stops, so it disappears at once.
        Me.Visible = False

        Try
            ' Each shutdown step has its own Try so that a failure in one still lets the settings
            ' save and both managers stop.
            Main.KillManagerThread()
        Catch ex As Exception
        End Try

        Try
            My.Settings.Save()
        Catch ex As Exception
        End Try

        Try
            If Not Main.uploadManager Is Nothing Then
                ' Files are saved before the transfers are killed, so their state is written while
                ' it is still current.
                Main.uploadManager.SaveFiles(True)
                Main.uploadManager.KillTransfers()
            End If
        Catch ex As Exception
        End Try

        Try
            If Not Main.downloadManager Is Nothing Then
                Main.downloadManager.SaveFiles(True)
                Main.downloadManager.KillTransfers()
            End If
        Catch ex As Exception
        End Try


    End Sub

#End Region

#Region " Main Tick & Resize "

    ''' <summary>
    ''' Lays out the panels, then blocks for up to 10 seconds on the version check, then signs in
    ''' and starts the managers; only once all of that succeeds is loaded set and the command line
    ''' handled.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Kept hidden while set up; ShowOnTop makes it visible again during or after the version
        ' check.
        Me.Visible = False
        loaded = False

        ' Add version number
        lblVersion.Text = lblVersion.Text.Replace("Beta", My.Application.Info.Version.ToString)

        ' Keeps the check link 5 pixels right of the label, whose width changes with the version
        ' text.
        lnkCheck.Left = lblVersion.Left + lblVersion.Width + 5

        ' Initialize panels
        pnlAccount.Top = 153
        pnlAccount.Left = 25
        pnlAccount.Height = ClientSize.Height - 165
        pnlAccount.Width = ClientSize.Width - 48

        pnlUploads.Top = 153
        pnlUploads.Left = 25
        pnlUploads.Height = ClientSize.Height - 165
        pnlUploads.Width = ClientSize.Width - 48

        pnlDownloads.Top = 153
        pnlDownloads.Left = 25
        pnlDownloads.Height = ClientSize.Height - 165
        pnlDownloads.Width = ClientSize.Width - 48

        pnlSettings.Top = 153
        pnlSettings.Left = 25
        pnlSettings.Height = ClientSize.Height - 165
        pnlSettings.Width = ClientSize.Width - 48

        ' Only the account panel starts visible, in line with the account tab selected below.
        pnlSettings.Visible = False
        pnlUploads.Visible = False
        pnlDownloads.Visible = False
        pnlAccount.Visible = True

        ' The maximum size is clamped to the working area of the screen holding the window's top
        ' left corner, so the form can't grow beyond that screen.
        Dim screenSize As Size = Screen.GetWorkingArea(New Point(Me.Left, Me.Top)).Size
        Dim maxSize As Size = New Size(Math.Min(Me.MaximumSize.Width, screenSize.Width), Math.Min(Me.MaximumSize.Height, screenSize.Height))
        Me.MaximumSize = maxSize

        ' Show tray icon
        Tray.LoadTrayIcon()
        ' Selects the account tab before loaded is True, so the RefreshControls call in SelectTab
        ' does nothing yet.
        SelectTab(btnTabAccount)

        ' Check version
        Try
            ' Polls the check every 100 ms for at most 10000 ms, so about 100 sleeps. On the first
            ' pass the window is shown, disabled and given a wait cursor; Me.Enabled being False
            ' stops that block from running again.
            Dim check As New VersionCheck
            Dim count As Integer = 0
            Dim wait As Integer = 100
            While count < 10000 AndAlso Not check.CheckComplete
                Threading.Thread.Sleep(wait)
                count += wait

                If Me.Enabled Then
                    Me.ShowOnTop()
                    Me.Enabled = False
                    Me.Cursor = Cursors.WaitCursor
                End If

            End While
            ' If the check didn't finish in time, no message is shown and startup goes on.
            If check.CheckComplete Then
                check.ShowMessage()
                If check.ForceUpgrade Then
                    ' A forced upgrade ends Load here, before the block that re-enables the form,
                    ' so no login, managers or timer are started.
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ' A failed version check is reported but doesn't stop startup.
            Dialog.ShowError(My.Resources.VersionCheckError, CustomDialog.CustomDialogStyle.OkOnly)
        End Try

        Try

            ' Undoes the disabled state and wait cursor set during the version check.
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Me.ShowOnTop()


            ' Load the user so the button will be enabled
            LoadUser()
            ' Webbrowser access to prevent direct login with js
            webUser.ObjectForScripting = New WebUserListener
            ' The scripting object is set before login, so it is in place when the account page
            ' loads.
            LoginUser()

            ' Start up the seperate threads
            StartManagers()

            ' Runs after StartManagers.
            InitSettingControls()

            ' Reset the timer so is will fire
            tmrUpdate.Enabled = True

            ' From here on the timer's refreshes actually update the panels.
            loaded = True
        Catch ex As Exception
            ' Any failure in login or manager startup is shown and closes the form; the close
            ' still goes through FormClosing.
            Dialog.ShowError(ex.Message, CustomDialog.CustomDialogStyle.OkOnly)
            Me.Close()
            Exit Sub
        End Try

        Try

            RefreshControls()
            If Not My.Application.CommandLineArgs Is Nothing AndAlso My.Application.CommandLineArgs.Count > 0 Then
                ' The first launch's arguments are handled only after loaded is True, so downloads
                ' and uploads see started managers and a user.
                HandleCommandline(My.Application.CommandLineArgs)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each tick advances the shared speed graph, paints it onto the form and refreshes the panel
    ''' of the selected tab.
    ''' </summary>
    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrUpdate.Tick

        Main.graph.Update()
        DrawGraph()
        RefreshControls()

    End Sub

    ''' <summary>
    ''' Redraws the visible panel once the user finishes resizing.
    ''' </summary>
    Private Sub MainForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        RefreshControls()

    End Sub

#End Region

#Region " Tray Icon Events "

    ''' <summary>
    ''' A single click or a double click on the tray icon both restore the window.
    ''' </summary>
    Private Sub NotifyIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon.Click
        ShowOnTop()
    End Sub
    Private Sub NotifyIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDoubleClick
        ShowOnTop()
    End Sub

#End Region

#Region " Tab Click Events "

    Private Sub btnTabAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTabAccount.Click
        SelectTab(btnTabAccount)
    End Sub
    Private Sub btnTabDownloads_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTabDownloads.Click
        SelectTab(btnTabDownloads)
        ' Focus goes to the list so that Delete works from the keyboard at once.
        lstDownload.Focus()
    End Sub
    Private Sub btnTabUploads_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTabUploads.Click
        SelectTab(btnTabUploads)
        lstUpload.Focus()
    End Sub
    Private Sub btnTabSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTabSettings.Click
        SelectTab(btnTabSettings)
    End Sub

    ''' <summary>
    ''' Makes the given tab the only checked one and shows its panel. If the button is already
    ''' checked, it is only taken as the selection when none is recorded, and the panels are left as
    ''' they are.
    ''' </summary>
    Private Sub SelectTab(ByVal button As CustomToggleButton)

        If button.Checked Then
            If selectedTab Is Nothing Then
                selectedTab = button
            End If
        Else
            If Not selectedTab Is Nothing Then
                ' The previous tab is unchecked first, so just one tab shows as checked.
                selectedTab.Checked = False
            End If
            selectedTab = button
            selectedTab.Checked = True

            ' Make Panels visible and invisible respectivley
            pnlSettings.Visible = button Is btnTabSettings
            pnlUploads.Visible = button Is btnTabUploads
            pnlDownloads.Visible = button Is btnTabDownloads
            pnlAccount.Visible = button Is btnTabAccount

            ' Refresh controls on selected panel
            RefreshControls()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Redraws whichever panel belongs to the selected tab. Non-premium users get a warning instead
    ''' of the download list. The account panel follows the login state and runs a download that was
    ''' deferred until login ended.
    ''' </summary>
    Private Sub RefreshControls()

        If Not loaded Then Exit Sub

        ' Download and upload grids are drawn only once their manager exists.
        If selectedTab Is btnTabDownloads And Not Main.downloadManager Is Nothing Then
            Main.downloadManager.DrawGrid()
            ' Don't let non premium users download
            If Main.user Is Nothing OrElse Not Main.user.Premium Then
                pnlDownloadWarning.Top = 100
                pnlDownloadWarning.Visible = True
                lstDownload.Visible = False
                btnAddDownload.Enabled = False
            Else
                lstDownload.Visible = True
                pnlDownloadWarning.Visible = False
                btnAddDownload.Enabled = True
            End If

        ElseIf selectedTab Is btnTabUploads And Not Main.uploadManager Is Nothing Then
            Main.uploadManager.DrawGrid()

        ElseIf selectedTab Is btnTabAccount Then

            Dim url As Uri = Main.user.URL
            ' The browser is told to navigate only when the account page address changes, not on
            ' every timer tick.
            If userURL Is Nothing OrElse url.AbsoluteUri <> userURL.AbsoluteUri Then
                webUser.Navigate(url)
                userURL = url
            End If

            ' While a login is running, the login form stays up with a disabled button, so a
            ' second login can't be started.
            If Main.user.Authenticating Then

                btnLogin.Text = My.Resources.LoginLoggingIn
                btnLogin.Enabled = False

                tblLogout.Visible = False
                tblLogin.Visible = True

                btnWebsite.Visible = False

            Else

                ' Downloads asked for during login go ahead here, once authenticating has ended,
                ' whether it succeeded or not; DoDownloads itself then checks premium status.
                If doDownloadAfterLogin Then
                    doDownloadAfterLogin = False
                    DoDownloads()
                End If

                If Main.user.Authenticated Then

                    lblLoggedIn.Text = String.Format(My.Resources.LoginLoggedIn, Main.user.UserName)
                    ' The logout table takes the place of the login panel.
                    tblLogout.Top = pnlLogin.Top

                    tblLogout.Visible = True
                    tblLogin.Visible = False
                    btnWebsite.Visible = True


                Else

                    btnLogin.Text = My.Resources.LoginLogIn
                    btnLogin.Enabled = True

                    tblLogout.Visible = False
                    tblLogin.Visible = True

                    btnWebsite.Visible = False

                End If

            End If
        End If

    End Sub

#Region " Transfer Lists "


    ''' <summary>
    ''' Paints the graph buffer straight onto the form at 400,35. The graph is sized to leave 40
    ''' pixels to the right edge, so on an 800 wide client it is 360 by 42. Such drawing isn't kept
    ''' by the form, so the timer repaints it every tick.
    ''' </summary>
    Public Sub DrawGraph()

        Dim g As Graphics

        Try


            g = Me.CreateGraphics

            Main.graph.Width = ClientSize.Width - 440
            Main.graph.Height = 42

            g.DrawImage(Main.graph.Buffer, 400, 35)
            g.Dispose()

        Catch ex As Exception
        End Try

    End Sub
#Region " Uploads "


    Private Sub lstUpload_Context(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstUpload.Context
        Try

            ' The manager supplies the context menu, shown at the mouse position within the list;
            ' a missing manager is ignored.
            Main.uploadManager.GetGridContext.Show(CType(sender, Control), New Point(e.X, e.Y))

        Catch ex As Exception
        End Try
    End Sub
    Private Sub lstUpload_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstUpload.DragEnter
        ' Only dragged files are accepted for upload.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub
    Private Sub lstUpload_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstUpload.DragDrop

        Try
            Dim paths() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

            ' All dropped paths go to the upload manager in one call.
            Main.uploadManager.CreateUpload(paths, Nothing, Nothing, Nothing, 0, True)
        Catch ex As Exception
            Dialog.ShowError(My.Resources.UploadErrorFileOpen, CustomDialog.CustomDialogStyle.OkOnly, Me)
        End Try

    End Sub
    Private Sub lstUpload_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstUpload.KeyDown
        If e.KeyCode = Keys.Delete AndAlso Not Main.uploadManager Is Nothing Then
            ' Delete does the same as the context menu's remove-all entry.
            Main.uploadManager.GridContextRemoveAllClick(sender, e)
        End If
    End Sub
    Private Sub btnAddUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddUpload.Click

        AddUpload()

    End Sub
    Private Sub btnSortUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSortUpload.Click
        Dim mnu As New ContextMenu
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferListMostRecent, AddressOf UploadSortRecent))
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferListProgress, AddressOf UploadSortStatus))
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferListName, AddressOf UploadSortName))
        ' The check mark shows which order the list currently uses.
        mnu.MenuItems(0).Checked = lstUpload.Order = TransferList.TransferListOrder.Recent
        mnu.MenuItems(1).Checked = lstUpload.Order = TransferList.TransferListOrder.Progress
        mnu.MenuItems(2).Checked = lstUpload.Order = TransferList.TransferListOrder.Name

        mnu.Show(btnSortUpload, New Point(15, btnSortUpload.Height))
    End Sub
    Private Sub btnStartUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStartUpload.Click
        Main.uploadManager.GridContextStartClick(sender, e)
    End Sub
    Private Sub btnPauseUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPauseUpload.Click
        Main.uploadManager.GridContextPauseClick(sender, e)
    End Sub
    Private Sub btnKillUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKillUpload.Click
        Main.uploadManager.GridContextCancelClick(sender, e)
    End Sub
    Private Sub btnRemoveUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowRemoveMenu(btnRemoveUpload, Main.uploadManager)
    End Sub
    ''' <summary>
    ''' The remove buttons drop down the manager's two remove choices, as the sort buttons drop down
    ''' the orders.
    ''' </summary>
    Private Sub ShowRemoveMenu(ByVal button As Control, ByVal manager As TransferManager)
        ' Before the manager has started there is no menu to show.
        If manager Is Nothing Then Exit Sub
        Dim mnu As New ContextMenu
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferContextRemoveAll, AddressOf manager.GridContextRemoveAllClick))
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferContextRemoveComplete, AddressOf manager.GridContextRemoveCompleteClick))
        mnu.Show(button, New Point(15, button.Height))
    End Sub
    Private Sub UploadSortStatus(ByVal sender As Object, ByVal e As System.EventArgs)
        lstUpload.Order = TransferList.TransferListOrder.Progress
    End Sub
    Private Sub UploadSortName(ByVal sender As Object, ByVal e As System.EventArgs)
        lstUpload.Order = TransferList.TransferListOrder.Name
    End Sub
    Private Sub UploadSortProgress(ByVal sender As Object, ByVal e As System.EventArgs)
        lstUpload.Order = TransferList.TransferListOrder.Progress
    End Sub
    Private Sub UploadSortRecent(ByVal sender As Object, ByVal e As System.EventArgs)
        lstUpload.Order = TransferList.TransferListOrder.Recent
    End Sub
    Private Sub lstUpload_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUpload.DoubleClick
        If Not Main.uploadManager Is Nothing Then
            Main.uploadManager.GridContextDoubleClick(sender, e)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Parses switches starting with - or /; the word url is stored as d and cookies as c. A switch
    ''' takes at most one following value; repeating a switch collects more values. A value with no
    ''' switch before it is dropped. URLs under d are queued, with the parsed cookies, and offered
    ''' in the download dialog. Otherwise the first path under u is offered for upload, or an empty
    ''' upload dialog is shown.
    ''' </summary>
    Private Sub HandleCommandline(ByVal arguments As System.Collections.ObjectModel.ReadOnlyCollection(Of String))
        Dim args As New Hashtable

        Dim arg As String = Nothing
        Try
            For Each x As String In arguments
                ' An empty argument makes Substring throw, and the Catch below ends parsing with
                ' what has been collected so far.
                If x.Substring(0, 1) = "-" Or x.Substring(0, 1) = "/" Then
                    arg = x.Substring(1)
                    Select Case arg
                        Case "url"
                            arg = "d"
                        Case "cookies"
                            arg = "c"
                    End Select
                    If Not args.ContainsKey(arg) Then
                        args.Add(arg, New ArrayList)
                    End If
                ElseIf Not arg Is Nothing Then
                    CType(args.Item(arg), ArrayList).Add(x)
                    ' Resetting arg means only the first value after a switch is kept, e.g. -u a b
                    ' keeps a and drops b.
                    arg = Nothing
                End If
            Next
        Catch ex As Exception
        End Try

        Try
            If args.ContainsKey("d") Then
                Dim urls As ArrayList = CType(args.Item("d"), ArrayList)
                Dim allCookies As ArrayList = CType(args.Item("c"), ArrayList)
                Dim cookies As New CookieCollection
                ' When all URLs share one host, cookies given without a host are scoped to it;
                ' with mixed hosts it stays Nothing.
                Dim onehost As String = Nothing
                If Not urls Is Nothing Then
                    For Each u As String In urls
                        Dim test As Uri = New Uri(u)
                        If onehost Is Nothing Then
                            onehost = test.Host()
                        ElseIf onehost <> test.Host() Then
                            onehost = Nothing
                            Exit For
                        End If
                    Next
                End If
                If Not allCookies Is Nothing Then
                    For Each allc As String In allCookies
                        ' Each cookies value is split on & into entries of the form
                        ' host:name=value or name=value, each part URL-decoded. For example
                        ' tok=abc&h2:sid=1 gives tok for the single download host and sid for host
                        ' h2.
                        For Each c As String In allc.Split("&")
                            Dim host As String = Nothing
                            Dim name As String = Nothing
                            Dim value As String = Nothing
                            ' A colon at index 0 doesn't count as a host prefix, so the host falls
                            ' back to the shared one and the colon stays in the name.
                            If c.IndexOf(":") > 0 Then
                                host = UrlDecode(c.Substring(0, c.IndexOf(":")).Trim)
                                c = c.Substring(c.IndexOf(":") + 1)
                            Else
                                host = onehost
                            End If
                            If c.IndexOf("=") > 0 Then
                                name = UrlDecode(c.Substring(0, c.IndexOf("=")).Trim)
                                value = UrlDecode(c.Substring(c.IndexOf("=") + 1).Trim)
                            End If
                            ' Entries without an = after index 0 are skipped; cookies the Cookie
                            ' class rejects are dropped one by one.
                            If Not name Is Nothing And Not value Is Nothing Then
                                Try
                                    cookies.Add(New Cookie(name, value, "/", host))
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    Next
                End If
                If Not urls Is Nothing Then
                    For Each u As String In urls
                        ' Every URL gets the same cookie collection, with cookies for all hosts.
                        AddDownload(New Uri(u), cookies)
                    Next
                End If
                ' DoDownloads still runs when no URL was given, which shows an empty download
                ' dialog.
                DoDownloads()

            ElseIf args.ContainsKey("u") Then

                Dim uploads As ArrayList = CType(args.Item("u"), ArrayList)
                If Not uploads Is Nothing AndAlso uploads.Count > 0 Then
                    ' Only the first path after -u is used.
                    AddUpload(New FileInfo(uploads(0).ToString))
                Else
                    AddUpload()
                End If

            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Only queues the URL with its cookies; nothing is shown until DoDownloads runs.
    ''' </summary>
    Public Sub AddDownload(Optional ByVal url As Uri = Nothing, Optional ByVal cookies As CookieCollection = Nothing)

        If Not url Is Nothing Then
            Dim dl As New SavedURL(url, cookies)
            queuedDownloads.Add(dl)
        End If

    End Sub
    ''' <summary>
    ''' Hands the queued URLs to the download dialog. It defers while a login is pending or running,
    ''' and for a non-premium user it warns and drops the queue.
    ''' </summary>
    Public Sub DoDownloads()
        ' With no user yet but auto login on, a login is still to come, so the request waits for
        ' RefreshControls to run it.
        If (Main.user Is Nothing AndAlso My.Settings.UserAutoLogin) OrElse (Not Main.user Is Nothing AndAlso Main.user.Authenticating) Then
            doDownloadAfterLogin = True
            Exit Sub
        End If


        If Not Main.user Is Nothing AndAlso Not Main.user.Premium Then
            ' Only allow a warning every 10 seconds
            If lastDownloadWarning = Nothing Or DateTime.Now.Subtract(lastDownloadWarning).TotalSeconds > 10 Then
                lastDownloadWarning = DateTime.Now
                Dialog.ShowError(My.Resources.DownloadPremiumOnly, CustomDialog.CustomDialogStyle.OkOnly)
                queuedDownloads.Clear()
            End If
            Exit Sub
        End If

        ' If a dialog is already open, this call was nested inside its modal loop; the URLs are
        ' added to it and no second dialog is shown.
        Dim needsDialog As Boolean = downloadDialog Is Nothing OrElse downloadDialog.IsDisposed
        Try

            If needsDialog Then
                Me.Focus()
                downloadDialog = New DownloadDialog
            End If
            ' The queue is copied and then cleared, so URLs queued while the dialog runs go to a
            ' later call.
            Dim dls As ArrayList = CType(queuedDownloads.Clone(), ArrayList)
            queuedDownloads.Clear()
            downloadDialog.LoadURLs(dls)
            If needsDialog AndAlso downloadDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                SelectTab(btnTabDownloads)
            End If
        Catch exception As Exception
            Dialog.ShowError(My.Resources.UnexpectedError, CustomDialog.CustomDialogStyle.OkOnly, Me, exception)
        Finally
            ' Only the call that created the dialog clears it, so nested calls leave it in place.
            If needsDialog Then
                downloadDialog = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Queues the file, if one is given, and unless a dialog loop is already running, shows one
    ''' upload dialog per queued file. With nothing queued, a single empty dialog is shown.
    ''' </summary>
    Public Sub AddUpload(Optional ByVal file As FileInfo = Nothing)

        If Not file Is Nothing Then
            queuedUploads.Add(file)
        End If

        ' If the upload dialog is already showing then exit sub.
        If showingUpload Then
            Exit Sub
        End If

        ' Otherwise show the upload
        Try
            showingUpload = True
            Me.Focus()
            ' The loop checks the queue again after each dialog, so files added by nested calls
            ' while a dialog was open get their own dialog.
            Do
                Dim dialog As New UploadDialog
                If queuedUploads.Count > 0 Then
                    dialog.LoadFile(CType(queuedUploads(0), FileInfo))
                    queuedUploads.RemoveAt(0)
                End If
                If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                    SelectTab(btnTabUploads)
                End If
                dialog.Dispose()
            Loop While queuedUploads.Count > 0
        Catch ex As Exception
            Dialog.ShowError(My.Resources.UnexpectedError, CustomDialog.CustomDialogStyle.OkOnly, Me, ex)
        Finally
            ' Cleared in Finally so that an error doesn't block later uploads.
            showingUpload = False
        End Try

    End Sub

#End Region

#Region " Downloads "

    Private Sub lstDownload_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDownload.DoubleClick

        If Not Main.downloadManager Is Nothing Then
            Main.downloadManager.GridContextDoubleClick(sender, e)
        End If

    End Sub
    Private Sub lstDownload_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDownload.KeyDown
        If e.KeyCode = Keys.Delete AndAlso Not Main.downloadManager Is Nothing Then
            Main.downloadManager.GridContextRemoveAllClick(sender, e)
        End If
    End Sub
    Private Sub lstDownload_Context(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDownload.Context

        Try
            Main.downloadManager.GetGridContext.Show(CType(sender, Control), New Point(e.X, e.Y))
        Catch ex As Exception
        End Try

    End Sub
    Private Sub lstDownload_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstDownload.DragEnter

        ' A drag is accepted only when its text starts with the file, http or https scheme; other
        ' text is refused.
        If e.Data.GetDataPresent(DataFormats.StringFormat) Then
            Dim url As String = CType(e.Data.GetData(DataFormats.Text), String)
            If url.IndexOf("file://") = 0 Or url.IndexOf("http://") = 0 Or url.IndexOf("https://") = 0 Then
                e.Effect = DragDropEffects.Copy
            End If
        End If

    End Sub
    Private Sub lstDownload_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstDownload.DragDrop

        Try

            Dim url As String = CType(e.Data.GetData(DataFormats.Text), String)
            ' A dropped string that isn't a well-formed absolute URI is quietly ignored.
            If System.Uri.IsWellFormedUriString(url, UriKind.Absolute) Then
                Main.downloadManager.CreateDownload(New Uri(url), Nothing, Nothing, Nothing, True)
            End If

        Catch ex As Exception
            Dialog.ShowError(My.Resources.DownloadError, CustomDialog.CustomDialogStyle.OkOnly, Me)
        End Try

    End Sub
    Private Sub btnAddDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddDownload.Click
        ' The button only opens the dialog with whatever is queued; the premium and login checks
        ' in DoDownloads still apply.
        DoDownloads()
    End Sub
    Private Sub btnSortDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSortDownload.Click

        Dim mnu As New ContextMenu
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferListMostRecent, AddressOf DownloadSortRecent))
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferListProgress, AddressOf DownloadSortProgress))
        mnu.MenuItems.Add(New MenuItem(My.Resources.TransferListName, AddressOf DownloadSortName))
        mnu.MenuItems(0).Checked = lstDownload.Order = TransferList.TransferListOrder.Recent
        mnu.MenuItems(1).Checked = lstDownload.Order = TransferList.TransferListOrder.Progress
        mnu.MenuItems(2).Checked = lstDownload.Order = TransferList.TransferListOrder.Name

        mnu.Show(btnSortDownload, New Point(15, btnSortDownload.Height))

    End Sub
    Private Sub btnStartDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStartDownload.Click
        Main.downloadManager.GridContextStartClick(sender, e)
    End Sub
    Private Sub btnPauseDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPauseDownload.Click
        Main.downloadManager.GridContextPauseClick(sender, e)
    End Sub
    Private Sub btnKillDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKillDownload.Click
        Main.downloadManager.GridContextCancelClick(sender, e)
    End Sub
    Private Sub btnRemoveDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowRemoveMenu(btnRemoveDownload, Main.downloadManager)
    End Sub
    Private Sub DownloadSortStatus(ByVal sender As Object, ByVal e As System.EventArgs)
        lstDownload.Order = TransferList.TransferListOrder.Progress
    End Sub
    Private Sub DownloadSortName(ByVal sender As Object, ByVal e As System.EventArgs)
        lstDownload.Order = TransferList.TransferListOrder.Name
    End Sub
    Private Sub DownloadSortProgress(ByVal sender As Object, ByVal e As System.EventArgs)
        lstDownload.Order = TransferList.TransferListOrder.Progress
    End Sub
    Private Sub DownloadSortRecent(ByVal sender As Object, ByVal e As System.EventArgs)
        lstDownload.Order = TransferList.TransferListOrder.Recent
    End Sub

#End Region

#Region " Account "

    Private Sub lnkRegister_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRegister.LinkClicked
        Try

            OpenLink(My.Settings.RegisterURL)
            e.Link.Visited = True

        Catch ex As Exception
        End Try
    End Sub

    Private Sub brnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brnRefresh.Click
        ' If the browser has moved away from the account page, it is sent back; otherwise the
        ' current page is reloaded.
        If webUser.Url <> userURL Then
            webUser.Url = userURL
        Else
            webUser.Refresh()
        End If
    End Sub

    Private Sub btnLogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogout.Click
        Main.user.Logout()
    End Sub
    ''' <summary>
    ''' Starts authentication, then stores the chosen options: a remembered password is encrypted
    ''' with DPAPI for the current Windows user and stored as Base64, and the lower-cased username
    ''' is added to the saved list. Everything is saved at once.
    ''' </summary>
    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Try

            My.Settings.UserAutoLogin = chkLogin.Checked

            ' Without a user object there is nothing to authenticate; only the auto-login choice
            ' above has been changed.
            If Main.user Is Nothing Then Exit Sub

            btnLogin.Enabled = False
            btnLogin.Text = My.Resources.LoginLoggingIn

            Main.user.Authenticate(cmbUsername.Text, txtPassword.Text)

            ' If the user wishes to remember the password
            If chkRemember.Checked Then
                ' With CurrentUser scope, only the same Windows account can decrypt the stored
                ' password.
                My.Settings.UserActivePassword = Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(txtPassword.Text), Nothing, DataProtectionScope.CurrentUser))
            Else
                My.Settings.UserActivePassword = Nothing
                ' Without remember, the password is cleared from the box as well as from the
                ' settings.
                txtPassword.Text = Nothing
            End If

            My.Settings.UserActiveUsername = cmbUsername.Text

            ' Add the user to the database so it appears in the drop down menu
            ' Add the username to the list of users

            If My.Settings.Users Is Nothing Then
                My.Settings.Users = New ArrayList
            End If
            ' Names are stored lower-cased so that the same name in other casing isn't added
            ' twice.
            If Not My.Settings.Users.Contains(cmbUsername.Text.ToLower()) Then
                My.Settings.Users.Add(cmbUsername.Text.ToLower)
            End If

            Dim str As String
            ' The drop-down is rebuilt from the stored list so that it takes in the new name.
            cmbUsername.Items.Clear()
            For Each str In My.Settings.Users
                cmbUsername.Items.Add(str)
            Next

            My.Settings.UserAutoLogin = chkLogin.Checked
            ' Mirrors the login choices into the matching settings controls.
            chkSUserAutoLogin.Checked = chkLogin.Checked

            My.Settings.UserRememberPassword = chkRemember.Checked
            chkSUserRememberPassword.Checked = chkRemember.Checked

            My.Settings.Save()

        Catch ex As Exception
            Dialog.ShowError(My.Resources.LoginErrorUnexpected, CustomDialog.CustomDialogStyle.OkOnly, Me, ex)
        End Try
    End Sub
    Private Sub cmbUsername_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbUsername.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
            ' Enter in the username or password box acts like a login click.
            btnLogin_Click(sender, e)
        End If
    End Sub
    Private Sub txtPassword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
            btnLogin_Click(sender, e)
        End If
    End Sub
    Private Sub chkRemember_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRemember.CheckedChanged
        ' Auto login needs a remembered password, so it is offered only when remember is checked,
        ' and while auto login is on, remember can't be unchecked.
        chkLogin.Enabled = chkRemember.Checked
    End Sub
    Private Sub chkLogin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLogin.CheckedChanged
        chkRemember.Enabled = Not chkLogin.Checked
    End Sub
    Private Sub btnWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWebsite.Click
        Try
            OpenLink("http://www.welnorix.com/")
        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region " Settings "


    ''' <summary>
    ''' Trackbar value v stands for 2 to the power v kB; from v of 10 up it is shown in MB, and the
    ''' maximum means unlimited. For example, 5 shows 32 kB and 12 shows 4096 / 1024 = 4 MB.
    ''' </summary>
    Private Sub trkSDownloadTransferLimit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkSDownloadTransferLimit.ValueChanged

        If trkSDownloadTransferLimit.Value = trkSDownloadTransferLimit.Maximum Then
            txtSDownloadTransferLimit.Text = My.Resources.Unlimited
        ElseIf trkSDownloadTransferLimit.Value >= 10 Then
            txtSDownloadTransferLimit.Text = String.Format(My.Resources.TransferMBs, Math.Pow(2, trkSDownloadTransferLimit.Value) / 1024)
        Else
            txtSDownloadTransferLimit.Text = String.Format(My.Resources.TransferKBs, Math.Pow(2, trkSDownloadTransferLimit.Value))
        End If

    End Sub
    Private Sub trkSDownloadFileSegmentCount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkSDownloadFileSegmentCount.ValueChanged
        txtSDownloadFileSegmentCount.Text = trkSDownloadFileSegmentCount.Value.ToString
    End Sub
    Private Sub trkSDownloadSegmentCount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkSDownloadSegmentCount.ValueChanged
        txtSDownloadSegmentCount.Text = trkSDownloadSegmentCount.Value.ToString
    End Sub
    ''' <summary>
    ''' Same scale as the download limit: 2 to the power v kB, MB from 10 up, unlimited at the
    ''' maximum.
    ''' </summary>
    Private Sub trkSUploadTransferLimit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkSUploadTransferLimit.ValueChanged

        If trkSUploadTransferLimit.Value = trkSUploadTransferLimit.Maximum Then
            txtSUploadTransferLimit.Text = My.Resources.Unlimited
        ElseIf trkSUploadTransferLimit.Value >= 10 Then
            txtSUploadTransferLimit.Text = String.Format(My.Resources.TransferMBs, Math.Pow(2, trkSUploadTransferLimit.Value) / 1024)
        Else
            txtSUploadTransferLimit.Text = String.Format(My.Resources.TransferKBs, Math.Pow(2, trkSUploadTransferLimit.Value))
        End If

    End Sub
    Private Sub trkSUploadFileSegmentCount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkSUploadFileSegmentCount.ValueChanged
        txtSUploadFileSegmentCount.Text = CStr(trkSUploadFileSegmentCount.Value)
    End Sub
    Private Sub trkSUploadSegmentCount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkSUploadSegmentCount.ValueChanged
        txtSUploadSegmentCount.Text = CStr(trkSUploadSegmentCount.Value)
    End Sub

    Private Sub btnSettingsSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSettingsSave.Click
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Reloads the settings controls from the stored values, which is also what the reset button
    ''' does to drop unsaved edits.
    ''' </summary>
    Public Sub ShowSettings()

        ShowSettingControls()
        Settings.ShowSettings()

    End Sub

    Private Sub btnSDeleteUsernames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSDeleteUsernames.Click
        ' Only clears the stored list; it reaches disk at the next save of My.Settings, such as on
        ' close.
        My.Settings.Users.Clear()
        cmbUsername.Items.Clear()
        cmbUsername.Text = Nothing
    End Sub
    Private Sub btnSDeleteActiveUser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSDeleteActiveUser.Click
        ' Forgets the remembered password both in settings and in the box.
        My.Settings.UserActivePassword = Nothing
        txtPassword.Text = Nothing
    End Sub
    Private Sub btnSDeleteDownloadURLs_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        My.Settings.DownloadURLs = Nothing
    End Sub

    Private Sub lstSettings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSettings.SelectedIndexChanged
        ShowSettingControls()
    End Sub
    Private Sub btnSettingsReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSettingsReset.Click
        ShowSettings()
    End Sub

    ''' <summary>
    ''' Same pairing as the login panel: auto login only with a remembered password.
    ''' </summary>
    Private Sub chkSUserRememberPassword_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSUserRememberPassword.CheckedChanged
        chkSUserAutoLogin.Enabled = chkSUserRememberPassword.Checked
    End Sub

    Private Sub chkSUserAutoLogin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSUserAutoLogin.CheckedChanged
        chkSUserRememberPassword.Enabled = Not chkSUserAutoLogin.Checked
    End Sub

    ''' <summary>
    ''' Shared change handler for settings controls. Once a change is detected, the flag stays set
    ''' and CheckChanges isn't called again; the save button is bold and tinted while changes are
    ''' unsaved.
    ''' </summary>
    Public Sub ControlCheckSettings(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not SettingsChanged Then
            SettingsChanged = CheckChanges()
        End If

        ' The font is replaced only when the bold state has to change, not on every event.
        If SettingsChanged And Not btnSettingsSave.Font.Bold Then
            btnSettingsSave.Font = New Font(btnSettingsSave.Font, FontStyle.Bold)
            btnSettingsSave.ForeColor = Color.FromArgb(255, 200, 200)
        ElseIf Not SettingsChanged And btnSettingsSave.Font.Bold Then
            btnSettingsSave.Font = New Font(btnSettingsSave.Font, FontStyle.Regular)
            btnSettingsSave.ForeColor = Color.FromArgb(255, 255, 255)
        End If
    End Sub

#End Region

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button1_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Throw New Exception("Yaaaaaay!")
    End Sub

    Private Sub lstDownload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDownload.Load

    End Sub

    Private Sub lstUpload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstUpload.Load

    End Sub

    Private Sub Label13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label13.Click

    End Sub

    Private Sub lnkCheck_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCheck.LinkClicked

        Try

            ' Opens the download page kept in settings; a failure is reported as a version check
            ' error.
            OpenLink(My.Settings.DownloadURL)
            e.Link.Visited = True

        Catch ex As Exception
            Dialog.ShowError(My.Resources.VersionCheckError)
        End Try

    End Sub

End Class
