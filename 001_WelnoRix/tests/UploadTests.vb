Imports System.IO

''' <summary>
''' Uploads through UploadManager and UploadFile against the upload stand-in.
''' </summary>
<Collection("StandIns")>
Public Class UploadTests

    ''' <summary>
    ''' The context menu offered for this file alone.
    ''' </summary>
    Private Shared Function MenuTexts(ByVal manager As WelnoRix.TransferManager, ByVal file As WelnoRix.TransferFile) As String()
        ' Only this file's control is put in the grid selection, so GetGridContext builds the menu
        ' for it alone.
        Dim selected As New WelnoRix.TransferListItemCollection
        selected.Add(file.Control)
        manager.GridControl.SelectedItems = selected
        Return manager.GetGridContext().MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToArray()
    End Function

    <Fact>
    Public Sub UploadReachesCompleteWithItsURL()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Try
            Dim fileName As String = StandIns.RandomFile("holiday photos.bin", 700000)
            Dim recipients As New ArrayList From {"friend@example.com"}
            ' The arguments are title, description, recipients and a folder ID of 0. This
            ' single-file overload returns the UploadFile it created.
            Dim upload As WelnoRix.UploadFile = WelnoRix.Main.uploadManager.CreateUpload(fileName, "Holiday photos", "From the beach", recipients, 0)

            Assert.True(StandIns.WaitFor(Function() upload.Status = WelnoRix.TransferFile.FileStatus.Complete))
            Dim content As Byte() = File.ReadAllBytes(fileName)
            Assert.Equal(content, StandIns.Upload.StoredBytes(upload.FileID))
            Dim hash As String
            Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
                ' Lower-case hex without dashes, as used in the expected URL.
                hash = BitConverter.ToString(md5.ComputeHash(content)).Replace("-", "").ToLower()
            End Using
            ' The URL is built from the content's MD5 and the title, with the space turned to an
            ' underscore: "Holiday photos" becomes "Holiday_photos". The capital H shows it comes
            ' from the title, not the lower-case file name.
            Assert.Equal(String.Format(WelnoRix.My.MySettings.Default.UploadFileURL, hash, "Holiday_photos"), upload.URL)
            Assert.Equal(content, New Net.WebClient().DownloadData(upload.URL))
            Assert.Equal(String.Format(WelnoRix.My.Resources.UploadUser, "demo"), upload.Message)

            ' A complete upload offers going to its URL and removing completed files, but not
            ' Pause.
            Dim menu As String() = MenuTexts(WelnoRix.Main.uploadManager, upload)
            Assert.Contains(WelnoRix.My.Resources.TransferContextUploadURLGoto, menu)
            Assert.Contains(WelnoRix.My.Resources.TransferContextRemoveComplete, menu)
            Assert.DoesNotContain(WelnoRix.My.Resources.TransferContextPause, menu)

            ' The queue is kept in upload.dat, saved on exit, and read back by the next manager.
            WelnoRix.Main.uploadManager.SaveFiles(True)
            ' A second manager built now reads the saved queue. The upload comes back with its ID
            ' and its Complete status.
            Dim reloaded As New WelnoRix.UploadManager()
            Assert.Contains(reloaded.Files.Cast(Of WelnoRix.UploadFile)(), Function(f) f.FileID = upload.FileID AndAlso f.Status = WelnoRix.TransferFile.FileStatus.Complete)

            ' This call is made only for its side effect of selecting this upload again, before
            ' the remove handler is called directly.
            MenuTexts(WelnoRix.Main.uploadManager, upload)
            WelnoRix.Main.uploadManager.GridContextRemoveCompleteClick(Nothing, EventArgs.Empty)
            Assert.DoesNotContain(upload, WelnoRix.Main.uploadManager.Files.Cast(Of WelnoRix.UploadFile)())
        Finally
            form.CloseImmediately()
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the next upload dialog: chooses the folder at index (when there is one), presses OK
    ''' and returns the folder names it listed.
    ''' </summary>
    Private Shared Function ChooseFolderLater(ByVal index As Integer) As Threading.Tasks.Task(Of String)
        ' The dialog's only ComboBox holds DictionaryEntry items keyed by folder name. For demo
        ' the keys are a blank entry, Holiday photos and Work, which join to "|Holiday
        ' photos|Work".
        Return StandIns.OnDialog(Of WelnoRix.UploadDialog)(Function(dialog)
                                                                Dim folders As ComboBox = dialog.Controls.OfType(Of ComboBox)().Single()
                                                                Dim names As String = String.Join("|", folders.Items.Cast(Of DictionaryEntry)().Select(Function(f) CStr(f.Key)))
                                                                ' An index past the last item leaves the default
                                                                ' selection, which is how the folderless account
                                                                ' keeps its blank entry.
                                                                If index < folders.Items.Count Then folders.SelectedIndex = index
                                                                CType(dialog.AcceptButton, Button).PerformClick()
                                                                Return names
                                                            End Function)
    End Function

    <Fact>
    Public Sub UploadGoesIntoTheFolderChosenInTheDialog()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Try
            Dim chosen = ChooseFolderLater(2)
            ' AddUpload blocks in the modal dialog until the task picks index 2 (Work) and presses
            ' OK.
            form.AddUpload(New FileInfo(StandIns.RandomFile("work.bin", 5000)))
            Assert.Equal("|Holiday photos|Work", chosen.Result)
            Dim upload As WelnoRix.UploadFile = WelnoRix.Main.uploadManager.Files.Cast(Of WelnoRix.UploadFile)().Last()
            Assert.True(StandIns.WaitFor(Function() upload.Status = WelnoRix.TransferFile.FileStatus.Complete))
            ' Work has ID 8 in folders.txt (demo:8:Work).
            Assert.Equal(8L, StandIns.Upload.StoredFolderID(upload.FileID))

            ' An account without folders is offered only the blank entry, which uploads to 0.
            WelnoRix.Main.user.Authenticate("tester", "letmein")
            Assert.True(StandIns.WaitFor(Function() WelnoRix.Main.user.Authenticated))
            chosen = ChooseFolderLater(1)
            form.AddUpload(New FileInfo(StandIns.RandomFile("loose.bin", 5000)))
            ' A single blank key joins to the empty string.
            Assert.Equal("", chosen.Result)
            upload = WelnoRix.Main.uploadManager.Files.Cast(Of WelnoRix.UploadFile)().Last()
            ' Only the file ID is awaited here, since the stored folder is all this part checks.
            Assert.True(StandIns.WaitFor(Function() upload.FileID IsNot Nothing))
            Assert.Equal(0L, StandIns.Upload.StoredFolderID(upload.FileID))
        Finally
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub PausedUploadResumesFromWhatTheServerHolds()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Dim manager As WelnoRix.UploadManager = WelnoRix.Main.uploadManager
        Try
            ' At 100 KB/s the 3,000,000-byte file needs about 29 seconds (3000000 / 102400), which
            ' leaves time to see several segments and to pause midway.
            manager.TransferLimit = 100 * 1024
            Dim fileName As String = StandIns.RandomFile("big.bin", 3000000)
            Dim upload As WelnoRix.UploadFile = manager.CreateUpload(fileName, Nothing, Nothing, Nothing, 0)
            Assert.True(StandIns.WaitFor(Function() upload.Status = WelnoRix.TransferFile.FileStatus.Transferring AndAlso upload.ActiveSegments > 1))
            ' Fewer connections per file take out the surplus segments, and the upload goes on
            manager.FileSegmentCount = 1
            Assert.True(StandIns.WaitFor(Function() upload.ActiveSegments = 1))
            Assert.Equal(WelnoRix.TransferFile.FileStatus.Transferring, upload.Status)

            Dim menu As String() = MenuTexts(manager, upload)
            Assert.Contains(WelnoRix.My.Resources.TransferContextPause, menu)
            ' The handlers are called directly and act on the selection MenuTexts just set.
            manager.GridContextPauseClick(Nothing, EventArgs.Empty)
            Assert.Equal(WelnoRix.TransferFile.FileStatus.Stopped, upload.Status)
            menu = MenuTexts(manager, upload)
            Assert.Contains(WelnoRix.My.Resources.TransferContextStart, menu)
            ' The paused upload's menu offers Start, and its priority entry is formatted with
            ' TransferPriority3.
            Assert.Contains(String.Format(WelnoRix.My.Resources.TransferContextPriority, WelnoRix.My.Resources.TransferPriority3), menu)
            Threading.Thread.Sleep(500)

            ' The limit is lifted so the remaining bytes go fast, within the 60 seconds allowed.
            manager.TransferLimit = -1
            manager.GridContextStartClick(Nothing, EventArgs.Empty)
            Assert.True(StandIns.WaitFor(Function() upload.Status = WelnoRix.TransferFile.FileStatus.Complete, 60))
            Assert.Equal(File.ReadAllBytes(fileName), StandIns.Upload.StoredBytes(upload.FileID))
        Finally
            manager.TransferLimit = -1
            ' The limit and segment count are put back so later tests see the manager as the
            ' settings describe it.
            manager.FileSegmentCount = WelnoRix.My.MySettings.Default.UploadFileSegmentCount
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub UploadKeepsToItsTransferLimit()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Dim manager As WelnoRix.UploadManager = WelnoRix.Main.uploadManager
        Try
            ' At 16 KB/s (16384 B/s) the 6,000,000-byte file would take about 366 seconds, so it
            ' is still running through the 13 seconds measured. The accepted rate is 10923 to
            ' 24576 B/s.
            StandIns.AssertKeepsToLimit(manager, Function() manager.CreateUpload(StandIns.RandomFile("limited.bin", 6000000), Nothing, Nothing, Nothing, 0))
        Finally
            manager.TransferLimit = -1
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub UnfinishedUploadFinishesAfterRestart()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Dim fileName As String = StandIns.RandomFile("restart.bin", 2000000)
        Dim fileID As String
        Try
            ' At 100 KB/s the 2,000,000-byte file needs about 19.5 seconds, so it is unfinished
            ' when the form closes a moment later.
            WelnoRix.Main.uploadManager.TransferLimit = 100 * 1024
            Dim upload As WelnoRix.UploadFile = WelnoRix.Main.uploadManager.CreateUpload(fileName, Nothing, Nothing, Nothing, 0)
            Assert.True(StandIns.WaitFor(Function() upload.Status = WelnoRix.TransferFile.FileStatus.Transferring AndAlso upload.BytesTransferred > 0))
            ' The ID is kept because the upload must be found again in the queue the next start
            ' reads.
            fileID = upload.FileID
        Finally
            form.CloseImmediately()
        End Try

        ' The disposed window is replaced by a new default instance, whose manager loads the saved
        ' queue.
        form = StandIns.ShowMainForm(True)
        Try
            ' Single also checks that the restart did not duplicate the entry.
            Dim upload As WelnoRix.UploadFile = WelnoRix.Main.uploadManager.Files.Cast(Of WelnoRix.UploadFile)().Single(Function(f) f.FileID = fileID)
            Assert.True(StandIns.WaitFor(Function() upload.Status = WelnoRix.TransferFile.FileStatus.Complete, 60))
            Assert.Equal(File.ReadAllBytes(fileName), StandIns.Upload.StoredBytes(fileID))
        Finally
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub MissingFileAsksToRetry()
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            Dim missing As String = Path.Combine(StandIns.Folder, "missing.bin")
            Dim count As Integer = WelnoRix.Main.uploadManager.Files.Count
            ' Cancel declines the retry for the missing file.
            Dim answer = StandIns.AnswerDialogLater(DialogResult.Cancel)
            ' The array overload returns only the uploads it created, so a declined missing file
            ' leaves both the result and the queue unchanged.
            Dim created As WelnoRix.UploadFile() = WelnoRix.Main.uploadManager.CreateUpload(New String() {missing}, Nothing, Nothing, Nothing, 0)
            Assert.Equal(String.Format(WelnoRix.My.Resources.UploadFileErrorRetry, missing), answer.Result)
            Assert.Empty(created)
            Assert.Equal(count, WelnoRix.Main.uploadManager.Files.Count)
        Finally
            form.CloseImmediately()
        End Try
    End Sub

End Class
