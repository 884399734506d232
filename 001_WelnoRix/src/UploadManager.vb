''' <summary>
''' Upload side of TransferManager. It keeps its queue in "upload.dat", takes segment counts and the
''' transfer limit from application settings, and turns file paths into UploadFile entries.
''' CreateUpload builds every file, asks the user what to do when one fails, then adds the batch to
''' the grid and file list or throws it away, and saves the queue. GridContextDetailsClick writes a
''' plain-text status report for the selected uploads.
''' </summary>
<Serializable()> Public Class UploadManager
    Inherits TransferManager

    Public Sub New()
        MyBase.New()
        ' Set before LoadFiles is called, so loading uses the upload queue's file name.
        mDataFile = "upload.dat"
        LoadFiles()
        LoadSettings()
    End Sub

    Public Sub LoadSettings()
        FileSegmentCount = My.Settings.UploadFileSegmentCount
        SegmentCount = My.Settings.UploadSegmentCount
        TransferLimit = My.Settings.UploadTransferLimit
    End Sub

    Public Overloads Function CreateUpload(ByVal fileNames As String(), _
                                            Optional ByVal name As String = Nothing, _
                                            Optional ByVal description As String = Nothing, _
                                            Optional ByVal recipients As ArrayList = Nothing, _
                                            Optional ByVal folderID As Integer = Nothing, _
                                            Optional ByVal autoStart As Boolean = True) As UploadFile()

        Dim result As System.Windows.Forms.DialogResult

        ' An empty input returns Nothing, not an empty array.
        If fileNames.Length = 0 Then Return Nothing

        Dim dlgStyle As CustomDialog.CustomDialogStyle
        ' A single file offers Retry or Cancel. Several files offer Abort, Retry or Ignore, so one
        ' bad file can be skipped or the whole batch dropped.
        If fileNames.Length = 1 Then
            dlgStyle = CustomDialog.CustomDialogStyle.RetryCancel
        Else
            dlgStyle = CustomDialog.CustomDialogStyle.AbortRetryIgnore
        End If

        Dim list As New ArrayList()
        For Each fileName As String In fileNames
            fileName = fileName.Trim()
            ' Repeats the same file while the user picks Retry. Resetting result to None each time
            ' means a success ends the loop.
            Do
                Try
                    result = DialogResult.None
                    Dim newFile As New UploadFile(Me, fileName, name, description, recipients, folderID)
                    list.Add(newFile)
                Catch ex As Exception
                    result = Dialog.ShowError(String.Format(My.Resources.UploadFileErrorRetry, fileName), dlgStyle, MainForm, ex)
                    ' Abort leaves the For loop at once, so later file names are never tried.
                    If result = DialogResult.Abort Then Exit For
                End Try
            Loop While result = DialogResult.Retry
        Next

        GridControl.SuspendLayout()

        ' result holds only the last answer given. Example: three files, the second fails and the
        ' user picks Ignore, the third succeeds; result is None, so files one and three are added.
        ' Abort at any point, or Cancel for a single file, discards everything built so far.
        If result = Windows.Forms.DialogResult.Abort Or result = DialogResult.Cancel Then
            For Each file As TransferFile In list
                file.StopTransfer()
                mGridControl.Items.Remove(file.Control)
                mFiles.Remove(file)
            Next

        Else
            For Each file As TransferFile In list
                AddFile(file)
            Next
            mGridControl.Update()
        End If


        GridControl.ResumeLayout()
        SaveFiles(True)

        ' The returned array comes from list, which is not emptied on Abort or Cancel, so
        ' discarded files are still returned.
        Return DirectCast(list.ToArray(GetType(UploadFile)), UploadFile())

    End Function

    Public Overloads Function CreateUpload(ByVal fileName As String, _
                                ByVal name As String, _
                                ByVal description As String, _
                                ByVal recipients As ArrayList, _
                                ByVal folderID As Integer, _
                                Optional ByVal autoStart As Boolean = True) As UploadFile

        Dim arr As String() = New String() {fileName}
        Dim newFiles As UploadFile()
        newFiles = CreateUpload(arr, name, description, recipients, folderID, autoStart)
        ' Returns the first file built, or Nothing when none was.
        If newFiles.Length > 0 Then
            Return newFiles(0)
        End If
        Return Nothing

    End Function

    Public Overrides Sub GridContextDetailsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim result As String

        Dim files As ArrayList = SelectedFiles
        result = Nothing
        ' Each selected file is cast to UploadFile. Complete uploads also list their URL; Failed
        ' and Killed both count as failed.
        For Each file As UploadFile In files
            result &= file.Name & " - "
            If file.Status = TransferFile.FileStatus.Complete Then
                result &= My.Resources.TransferComplete & vbNewLine
                result &= file.URL & vbNewLine
            ElseIf file.Status = TransferFile.FileStatus.Failed Or file.Status = TransferFile.FileStatus.Killed Then
                result &= My.Resources.TransferFailed & vbNewLine
            Else
                result &= My.Resources.TransferIncomplete & vbNewLine
            End If
            result &= vbNewLine
        Next
        Main.ShowLog(result, MainForm)

    End Sub


End Class
