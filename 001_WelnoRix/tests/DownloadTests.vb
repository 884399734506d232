Imports System.IO

''' <summary>
''' Downloads through DownloadManager and DownloadFile from the web stand-in, behind the premium
''' gate; premium is set by the test's own call on the sign-in stand-in.
''' </summary>
<Collection("StandIns")>
Public Class DownloadTests

    Private Shared Function NewFolder() As String
        ' A GUID in "N" form gives 32 hex digits without dashes, so each test gets its own empty
        ' folder.
        Dim folder As String = Path.Combine(StandIns.Folder, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub NonPremiumAccountsDownloadNothing()
        StandIns.SignIn.SetPremium("demo", False)
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Try
            ' The answer is arranged before DoDownloads because the warning dialog is modal and
            ' would otherwise block the test.
            Dim answer = StandIns.AnswerDialogLater(DialogResult.OK)
            form.AddDownload(New Uri("http://127.0.0.1:17080/source/gate.bin"))
            form.DoDownloads()
            Assert.Equal(WelnoRix.My.Resources.DownloadPremiumOnly, answer.Result)
            ' At most one warning every 10 seconds
            answer = StandIns.AnswerDialogLater(DialogResult.OK, 2)
            form.DoDownloads()
            ' A second attempt right after the first shows no warning, so no dialog is answered
            ' and the result is Nothing.
            Assert.Null(answer.Result)

            form.btnTabDownloads.PerformClick()
            Assert.True(form.pnlDownloadWarning.Visible)
            Assert.False(form.btnAddDownload.Enabled)

            ' Even a download put straight into the manager does not move.
            StandIns.RandomFile(Path.Combine("source", "gate.bin"), 1000)
            Dim folder As String = NewFolder()
            Dim download As WelnoRix.DownloadFile = WelnoRix.Main.downloadManager.CreateDownload(New Uri("http://127.0.0.1:17080/source/gate.bin"), Nothing, folder)
            ' Two seconds is long enough for a download to start if the gate let it.
            Threading.Thread.Sleep(2000)
            Assert.Equal(WelnoRix.TransferFile.FileStatus.Queued, download.Status)
            Assert.Empty(Directory.GetFiles(folder))
            ' Its folder opens before the download has begun
            WelnoRix.Main.downloadManager.GridControl.SelectedItems = WelnoRix.Main.downloadManager.GridControl.Items
            WelnoRix.Main.downloadManager.GridContextGotoFolderClick(Nothing, EventArgs.Empty)
        Finally
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub PremiumDownloadFillsThePartFileAndRenamesIt()
        StandIns.SignIn.SetPremium("demo", True)
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Try
            Assert.True(WelnoRix.Main.user.Premium)
            Dim source As String = StandIns.RandomFile(Path.Combine("source", "archive.zip"), 1500000)
            Dim folder As String = NewFolder()
            ' A file with the target name already exists, so the download must pick a free name.
            File.WriteAllText(Path.Combine(folder, "archive.zip"), "already here")

            WelnoRix.My.MySettings.Default.DownloadFolder = folder
            form.AddDownload(New Uri("http://127.0.0.1:17080/source/archive.zip"))
            ' Arranged before DoDownloads, whose download dialog is modal.
            Dim accept = StandIns.AcceptDialogLater(Of WelnoRix.DownloadDialog)()
            form.DoDownloads()
            Assert.NotNull(accept.Result)

            ' The new download is the last one in the manager's list.
            Dim download As WelnoRix.DownloadFile = WelnoRix.Main.downloadManager.Files.Cast(Of WelnoRix.DownloadFile)().Last()
            Assert.True(StandIns.WaitFor(Function() download.Status = WelnoRix.TransferFile.FileStatus.Transferring))
            Assert.True(download.CanResume)
            Assert.True(StandIns.WaitFor(Function() download.Status = WelnoRix.TransferFile.FileStatus.Complete, 60))
            ' The name taken gets a free one, and no .part is left.
            Assert.Equal(Path.Combine(folder, "archive(1).zip"), download.SavedName)
            Assert.Equal(File.ReadAllBytes(source), File.ReadAllBytes(download.SavedName))
            Assert.Empty(Directory.GetFiles(folder, "*.part"))
        Finally
            ' Restores the download folder and the non-premium account for the tests that follow.
            WelnoRix.My.MySettings.Default.DownloadFolder = ""
            StandIns.SignIn.SetPremium("demo", False)
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub PausedDownloadResumesAndARemovedOneLeavesNoPartFile()
        StandIns.SignIn.SetPremium("demo", True)
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Dim manager As WelnoRix.DownloadManager = WelnoRix.Main.downloadManager
        Try
            ' The limit slows the 3000000 byte file enough that the pause lands in the middle of
            ' the transfer.
            manager.TransferLimit = 100 * 1024
            Dim source As String = StandIns.RandomFile(Path.Combine("source", "slow.bin"), 3000000)
            Dim folder As String = NewFolder()
            Dim download As WelnoRix.DownloadFile = manager.CreateDownload(New Uri("http://127.0.0.1:17080/source/slow.bin"), Nothing, folder)
            Assert.True(StandIns.WaitFor(Function() download.Status = WelnoRix.TransferFile.FileStatus.Transferring AndAlso download.BytesTransferred > 0))
            manager.GridControl.SelectedItems = manager.GridControl.Items
            manager.GridContextPauseClick(Nothing, EventArgs.Empty)
            Assert.Equal(WelnoRix.TransferFile.FileStatus.Stopped, download.Status)
            ' A paused download keeps its one .part file, which the restart then continues.
            Assert.Single(Directory.GetFiles(folder, "*.part"))

            ' -1 removes the limit so the resumed download finishes within the wait.
            manager.TransferLimit = -1
            manager.GridContextStartClick(Nothing, EventArgs.Empty)
            Assert.True(StandIns.WaitFor(Function() download.Status = WelnoRix.TransferFile.FileStatus.Complete, 60))
            Assert.Equal(File.ReadAllBytes(source), File.ReadAllBytes(download.SavedName))

            manager.TransferLimit = 100 * 1024
            Dim removed As WelnoRix.DownloadFile = manager.CreateDownload(New Uri("http://127.0.0.1:17080/source/slow.bin"), Nothing, folder)
            Assert.True(StandIns.WaitFor(Function() removed.Status = WelnoRix.TransferFile.FileStatus.Transferring))
            ' Removing a download while it is transferring deletes its .part file and takes it out
            ' of the manager's list.
            manager.RemoveFile(removed)
            Assert.Empty(Directory.GetFiles(folder, "*.part"))
            Assert.DoesNotContain(removed, manager.Files.Cast(Of WelnoRix.DownloadFile)())
        Finally
            manager.TransferLimit = -1
            StandIns.SignIn.SetPremium("demo", False)
            form.CloseImmediately()
        End Try
    End Sub

    ''' <summary>
    ''' A 3 GB source in four segments of 768 MB: the fourth ends and the fifth starts past 2 GB.
    ''' The marker lies 1 MB into the fifth.
    ''' </summary>
    <Fact>
    Public Sub SegmentsPastTwoGigabytesAreFetchedAndWritten()
        StandIns.SignIn.SetPremium("demo", True)
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Dim manager As WelnoRix.DownloadManager = WelnoRix.Main.downloadManager
        Dim settings As WelnoRix.My.MySettings = WelnoRix.My.MySettings.Default
        Dim maxSize As Long = settings.TransferFileSegmentMaxSize
        Dim source As String = Path.Combine(StandIns.Folder, "source", "large.bin")
        ' 3 GiB is 3221225472 bytes, and a quarter of it is 805306368 bytes, which is 768 MiB.
        Dim size As Long = 3L * 1024 * 1024 * 1024
        ' The offset is UploadFileFirstSegmentSize + 2415919104 + 1048576, which is beyond the
        ' largest Int32 value, 2147483647.
        Dim fifth As Long = settings.UploadFileFirstSegmentSize + 3 * (size \ 4) + 1024 * 1024
        Dim marker(65535) As Byte
        ' A fixed seed makes the marker the same on every run. The rest of the source is zeros
        ' after SetLength.
        Call New Random(3).NextBytes(marker)
        Using stream As New FileStream(source, FileMode.Create)
            stream.SetLength(size)
            stream.Seek(fifth, SeekOrigin.Begin)
            stream.Write(marker, 0, marker.Length)
        End Using
        Dim download As WelnoRix.DownloadFile = Nothing
        Try
            ' The segment size limit is set to 1 GiB here and put back in Finally.
            settings("TransferFileSegmentMaxSize") = 1024L * 1024 * 1024
            Dim folder As String = NewFolder()
            download = manager.CreateDownload(New Uri("http://127.0.0.1:17080/source/large.bin"), Nothing, folder)
            Dim written(marker.Length - 1) As Byte
            Assert.True(StandIns.WaitFor(Function()
                                             Dim parts As String() = Directory.GetFiles(folder, "*.part")
                                             ' The .part file is checked for length before
                                             ' reading, because it may not yet reach the marker's
                                             ' offset.
                                             If parts.Length = 0 OrElse New FileInfo(parts(0)).Length < fifth + marker.Length Then Return False
                                             ' FileShare.ReadWrite is needed because the download
                                             ' still has the .part file open for writing.
                                             Using part As New FileStream(parts(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                                 part.Seek(fifth, SeekOrigin.Begin)
                                                 part.Read(written, 0, written.Length)
                                             End Using
                                             Return written.SequenceEqual(marker)
                                         End Function, 90))
            Assert.Null(download.Exception)
            Assert.Equal(WelnoRix.TransferFile.FileStatus.Transferring, download.Status)
        Finally
            ' Removing the download stops the transfer and deletes its .part file before the 3 GB
            ' source is deleted.
            If download IsNot Nothing Then manager.RemoveFile(download)
            File.Delete(source)
            settings("TransferFileSegmentMaxSize") = maxSize
            StandIns.SignIn.SetPremium("demo", False)
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub DownloadKeepsToItsTransferLimit()
        StandIns.SignIn.SetPremium("demo", True)
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Dim manager As WelnoRix.DownloadManager = WelnoRix.Main.downloadManager
        Try
            StandIns.RandomFile(Path.Combine("source", "limited.bin"), 6000000)
            ' The 6000000 byte file gives AssertKeepsToLimit enough data to measure the rate. The
            ' limit is reset in Finally whatever it sets.
            StandIns.AssertKeepsToLimit(manager, Function() manager.CreateDownload(New Uri("http://127.0.0.1:17080/source/limited.bin"), Nothing, NewFolder()))
        Finally
            manager.TransferLimit = -1
            StandIns.SignIn.SetPremium("demo", False)
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub ProcessedHostsGoThroughTheProcessingAddress()
        StandIns.SignIn.SetPremium("demo", True)
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm(True)
        Try
            Dim source As String = StandIns.RandomFile(Path.Combine("source", "movie.avi"), 400000)
            Dim folder As String = NewFolder()
            Dim download As WelnoRix.DownloadFile = WelnoRix.Main.downloadManager.CreateDownload(New Uri("http://files.welnorix.com/get/movie.avi"), Nothing, folder)
            Assert.StartsWith("http://127.0.0.1:17080/process?user=demo&", download.DownloadURI.AbsoluteUri)
            Assert.True(StandIns.WaitFor(Function() download.Status = WelnoRix.TransferFile.FileStatus.Complete, 60))
            ' The saved file keeps the name from the original address, not from the processing
            ' address.
            Assert.Equal(File.ReadAllBytes(source), File.ReadAllBytes(Path.Combine(folder, "movie.avi")))
        Finally
            StandIns.SignIn.SetPremium("demo", False)
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub FreeFileNamesKeepTheExtension()
        Dim folder As String = NewFolder()
        Dim download As New WelnoRix.DownloadFile(Nothing)
        ' Dots in the base name become underscores while the extension is kept. A taken name gets
        ' "(1)" before the extension, and ".cfg" alone becomes "_cfg".
        Assert.Equal(Path.Combine(folder, "a_b.zip"), download.GetFreeFilename(Path.Combine(folder, "a.b.zip")))
        File.WriteAllText(Path.Combine(folder, "a_b.zip"), "")
        Assert.Equal(Path.Combine(folder, "a_b(1).zip"), download.GetFreeFilename(Path.Combine(folder, "a.b.zip")))
        Assert.Equal(Path.Combine(folder, "_cfg"), download.GetFreeFilename(Path.Combine(folder, ".cfg")))
    End Sub

End Class
