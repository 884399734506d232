Imports System.IO
Imports System.Collections.ObjectModel

''' <summary>
''' Settings, closing, the command line handed over by a later start, the version check and error
''' reports, through MainForm and the modules it starts.
''' </summary>
<Collection("StandIns")>
Public Class ProgramTests

    Private Shared ReadOnly Settings As WelnoRix.My.MySettings = WelnoRix.My.MySettings.Default

    <Fact>
    Public Sub SettingsAreMarkedSavedAppliedAndReset()
        ' ShowMainForm without login shows the My.Forms default instance of MainForm, so each test
        ' gets the same window type the program starts, with nobody signed in.
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            ' The second settings entry shows the upload connections group. A Save button drawn in
            ' bold marks unsaved changes, and it is plain right after the page opens.
            form.btnTabSettings.PerformClick()
            form.lstSettings.Items(1).Selected = True
            Assert.True(form.grpUploadConnections.Visible)
            Assert.False(form.btnSettingsSave.Font.Bold)

            ' Between slider positions 9 and 12 the shown limit grows eightfold, from 512 KB/s to
            ' 4 MB/s (4096 KB/s). Any slider change makes Save bold.
            form.trkSUploadTransferLimit.Value = 9
            Assert.Equal(String.Format(WelnoRix.My.Resources.TransferKBs, 512), form.txtSUploadTransferLimit.Text)
            Assert.True(form.btnSettingsSave.Font.Bold)
            form.trkSUploadTransferLimit.Value = 12
            Assert.Equal(String.Format(WelnoRix.My.Resources.TransferMBs, 4), form.txtSUploadTransferLimit.Text)
            form.trkSUploadSegmentCount.Value = 5
            form.btnSettingsSave.PerformClick()
            Assert.False(form.btnSettingsSave.Font.Bold)
            ' The stored limit is in bytes: 4 MB/s is 4096 × 1024 = 4194304. Save also passes the
            ' limit and the segment count to the running upload manager, not just to the settings.
            Assert.Equal(4096L * 1024, Settings.UploadTransferLimit)
            Assert.Equal(4096L * 1024, WelnoRix.Main.uploadManager.TransferLimit)
            Assert.Equal(5, WelnoRix.Main.uploadManager.SegmentCount)

            ' The top position is no limit
            form.trkSUploadTransferLimit.Value = form.trkSUploadTransferLimit.Maximum
            ' The top slider position shows Unlimited and is stored as -1.
            Assert.Equal(WelnoRix.My.Resources.Unlimited, form.txtSUploadTransferLimit.Text)
            form.btnSettingsSave.PerformClick()
            Assert.Equal(-1L, Settings.UploadTransferLimit)

            ' Reset brings the stored values back
            form.lstSettings.Items(0).Selected = True
            ' Inverting the stored proxy flag guarantees a real change, so Save turns bold. Reset
            ' then reloads both controls from the settings and clears the bold.
            form.chkSHTTPProxy.Checked = Not Settings.HTTPProxy
            form.txtSHTTPProxyPort.Text = "3128"
            Assert.True(form.btnSettingsSave.Font.Bold)
            form.btnSettingsReset.PerformClick()
            Assert.Equal(Settings.HTTPProxy, form.chkSHTTPProxy.Checked)
            Assert.Equal(Settings.HTTPProxyPort.ToString(), form.txtSHTTPProxyPort.Text)
            Assert.False(form.btnSettingsSave.Font.Bold)

            ' A port that is not a number keeps the stored one
            form.txtSHTTPProxyPort.Text = "none"
            ' A port that does not parse is not saved, and the text box shows the stored port
            ' again after Save.
            form.btnSettingsSave.PerformClick()
            Assert.Equal(Settings.HTTPProxyPort.ToString(), form.txtSHTTPProxyPort.Text)
        Finally
            ' Settings is shared by every test in the collection, so the segment count saved as 5
            ' above is put back to 10. The transfer limit is left at the -1 saved last.
            Settings.UploadSegmentCount = 10
            ' CloseImmediately is used here rather than Close, which the next test shows can stop
            ' to ask about minimizing.
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingAsksToMinimizeOrExit()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            ' With MinimizeAskAgain on, Close opens MinimizeDialog modally. The answering task is
            ' started first so it can press Yes from another thread while Close blocks.
            Settings.MinimizeAskAgain = True
            Dim answer = StandIns.OnDialog(Of WelnoRix.MinimizeDialog)(Function(dialog)
                                                                             dialog.DialogResult = DialogResult.Yes
                                                                             Return dialog.Text
                                                                         End Function)
            form.Close()
            ' Result is the dialog's title, and it is Nothing only if no dialog opened within 15
            ' seconds. Yes means minimize: the form is hidden but not disposed, the choice is
            ' stored and the tray icon shows.
            Assert.NotNull(answer.Result)
            Assert.False(form.IsDisposed)
            Assert.False(form.Visible)
            Assert.True(Settings.MinimizeToTray)
            Assert.True(form.NotifyIcon.Visible)

            ' Without asking, the stored choice decides: exit
            Settings.MinimizeAskAgain = False
            Settings.MinimizeToTray = False
            ' The form is shown again because the Yes answer above only hid it.
            form.Show()
            form.Close()
            Assert.True(form.IsDisposed)
        Finally
            ' The default choice is restored for later tests; the exit branch has already disposed
            ' the form, so CloseImmediately runs only if it is still open.
            Settings.MinimizeAskAgain = True
            Settings.MinimizeToTray = True
            If Not form.IsDisposed Then form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub LaterStartHandsItsCommandLineOver()
        ' Logging in as demo lets the handed-over upload be accepted.
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Try
            Dim fileName As String = StandIns.RandomFile("handed over.bin", 5000)
            ' The upload dialog is modal, so the task that presses its accept button must be
            ' running before the command line is handed over.
            Dim accept = StandIns.AcceptDialogLater(Of WelnoRix.UploadDialog)()
            Dim count As Integer = WelnoRix.Main.uploadManager.Files.Count
            ' A value starting with "/" reads as a switch, so the file is named relative to the
            ' running program's folder.
            Environment.CurrentDirectory = StandIns.Folder
            ' This calls the handler a second start would raise, with its arguments. The relative
            ' name resolves against the current directory set above, so the full path must equal
            ' the one RandomFile returned.
            form.StartupNextInstance(Nothing, New Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs(New ReadOnlyCollection(Of String)({"-u", "handed over.bin"}), True))
            Assert.NotNull(accept.Result)
            ' New uploads are added at the end, so Last is the handed-over file, and the count
            ' check shows it was the only one.
            Dim upload As WelnoRix.UploadFile = WelnoRix.Main.uploadManager.Files.Cast(Of WelnoRix.UploadFile)().Last()
            Assert.Equal(count + 1, WelnoRix.Main.uploadManager.Files.Count)
            Assert.Equal(fileName, upload.FileInfo.FullName)
            Assert.True(form.pnlUploads.Visible)

            ' A download request from a non-premium account gets the premium-only message.
            Dim answer = StandIns.AnswerDialogLater(DialogResult.OK)
            ' Demo is not premium at this point because other tests turn premium off again. The
            ' dialog is answered OK, and Result holds its message.
            form.StartupNextInstance(Nothing, New Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs(New ReadOnlyCollection(Of String)({"-d", "http://127.0.0.1:17080/source/x.bin", "-c", "sid=1"}), True))
            Assert.Equal(WelnoRix.My.Resources.DownloadPremiumOnly, answer.Result)
        Finally
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub NewerVersionAsksToUpgradeAndForcedUpgradeCloses()
        Try
            StandIns.SetVersion("9.0", "1")
            Dim answer = StandIns.AnswerDialogLater(DialogResult.No)
            Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
            Assert.Equal(WelnoRix.My.Resources.VersionUpgradeMessage, answer.Result)
            Assert.True(form.Enabled)
            form.CloseImmediately()

            ' With the message turned off a newer version does not ask.
            Settings.VersionCheckMessage = False
            ' Only three seconds are allowed because no dialog is expected here, and Nothing shows
            ' none appeared.
            answer = StandIns.AnswerDialogLater(DialogResult.No, 3)
            form = StandIns.ShowMainForm()
            Assert.Null(answer.Result)
            form.CloseImmediately()
            Settings.VersionCheckMessage = True

            ' With the same version but run 0, the check shows the forced-upgrade message and the
            ' form closes itself within five seconds.
            StandIns.SetVersion("1.0.0", "0")
            answer = StandIns.AnswerDialogLater(DialogResult.No)
            form = StandIns.ShowMainForm()
            Assert.Equal(WelnoRix.My.Resources.VersionForcedUpgradeMessage, answer.Result)
            Assert.True(StandIns.WaitFor(Function() form.IsDisposed, 5))
            ' Mono lists a form that closed while loading among the open forms after Show returns;
            ' the program has ended by then, but the tests go on, so the entry is taken out.
            Dim openForms As ArrayList = CType(GetType(ReadOnlyCollectionBase).GetProperty("InnerList", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Application.OpenForms), ArrayList)
            openForms.Remove(form)
        Finally
            Settings.VersionCheckMessage = True
            ' These are the values the StandIns constructor set, so later ShowMainForm calls start
            ' without an upgrade prompt.
            StandIns.SetVersion("1.0.0", "1")
        End Try
    End Sub

    <Fact>
    Public Sub UnexpectedErrorIsReportedWhenTheUserAgrees()
        Dim reports As String = Path.Combine(StandIns.Folder, "reports.log")
        ' An old report is deleted first so that the check after the No answer cannot see a file
        ' left by an earlier run.
        If File.Exists(reports) Then File.Delete(reports)
        Dim answer = StandIns.AnswerDialogLater(DialogResult.No)
        ' Answering No closes the prompt without writing a report.
        WelnoRix.Main.UnexpectedError(New Exception("not sent"))
        Assert.Equal(WelnoRix.My.Resources.UnexpectedError, answer.Result)
        Assert.False(File.Exists(reports))

        answer = StandIns.AnswerDialogLater(DialogResult.Yes)
        WelnoRix.Main.UnexpectedError(New InvalidOperationException("disk on fire"))
        Assert.NotNull(answer.Result)
        Dim report As String = File.ReadAllText(reports)
        Assert.Contains("details=", report)
        Assert.Contains("disk+on+fire", report)
    End Sub

    <Fact>
    Public Sub UnhandledErrorAsksOnceThoughAnotherThreadReadMyApplication()
        ' The running application, and the one a worker thread makes as the version check does.
        Dim running As Object = WelnoRix.My.MyProject.Application
        ' My.MyProject.Application is kept per thread, so reading it on the worker builds a second
        ' application object. Join makes sure that object exists before the error is raised.
        Dim worker As New Threading.Thread(Sub() running = WelnoRix.My.MyProject.Application.Info)
        worker.Start()
        worker.Join()
        ' For three seconds the task answers No to each visible CustomDialog it has not already
        ' answered, setting the result on the dialog's own thread through Invoke.
        Dim asked As New List(Of WelnoRix.CustomDialog)
        Dim answering = Threading.Tasks.Task.Run(Sub()
                                                     Dim until As Date = Date.Now.AddSeconds(3)
                                                     While Date.Now < until
                                                         For Each dialog In Application.OpenForms.OfType(Of WelnoRix.CustomDialog)().Where(Function(d) d.Visible AndAlso Not asked.Contains(d)).ToList()
                                                             asked.Add(dialog)
                                                             dialog.Invoke(Sub() dialog.DialogResult = DialogResult.No)
                                                         Next
                                                         Threading.Thread.Sleep(50)
                                                     End While
                                                 End Sub)
        ' OnThreadException raises the unhandled-error path on this thread. Waiting the full three
        ' seconds afterwards lets a second, late dialog be counted, and Single requires exactly
        ' one.
        Application.OnThreadException(New Exception("asked once"))
        answering.Wait()
        Assert.Single(asked)
    End Sub

    <Fact>
    Public Sub WorkerErrorOffersRetry()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            Dim answer = StandIns.AnswerDialogLater(DialogResult.Retry)
            ' The dialog is answered Retry and shows the passed text unchanged. Afterwards an
            ' upload manager exists and the form's update timer runs again.
            WelnoRix.Dialog.ThreadErrorHandler("The queue could not be saved.", New IOException(), True)
            Assert.Equal("The queue could not be saved.", answer.Result)
            ' Retry starts new managers.
            Assert.NotNull(WelnoRix.Main.uploadManager)
            Assert.True(form.tmrUpdate.Enabled)
        Finally
            form.CloseImmediately()
        End Try
    End Sub

End Class
