' Shows modal error dialogs and carries errors from worker threads onto the main window's thread.
' There, the background managers are torn down and the user picks retry, exit, or exit with a
' report. ThreadError blocks the calling thread until the handler on the UI thread has finished.
Imports System.Windows.Forms


Module Dialog

    ''' <summary>
    ''' Delegate instance that ThreadError passes to Invoke; its signature must match the
    ''' three-element argument array built there.
    ''' </summary>
    Public ThreadErrorHandlerMarshaler As New ThreadErrorHandlerDelegate(AddressOf ThreadErrorHandler)

    Public Delegate Sub ThreadErrorHandlerDelegate(ByVal message As String, ByVal e As Exception, ByVal tryAgain As Boolean)

    Public Function ShowError(ByVal message As String, Optional ByVal style As CustomDialog.CustomDialogStyle = CustomDialog.CustomDialogStyle.OkOnly, Optional ByVal parent As Form = Nothing, Optional ByRef e As Exception = Nothing) As DialogResult
        ' If anything in here throws, the function returns its default value, DialogResult.None,
        ' which matches no case in ThreadErrorHandler.
        Try

            Dim ErrorBox As New CustomDialog
            ErrorBox.DialogType = style
            ErrorBox.Message = message
            ErrorBox.Focus()
            ErrorBox.TopMost = True
            ' A parent owned by another thread can't serve as owner, so in that case the dialog is
            ' shown unowned.
            If parent Is Nothing OrElse parent.InvokeRequired Then
                ErrorBox.ShowDialog()
            Else
                ErrorBox.ShowDialog(parent)
            End If
            ShowError = ErrorBox.DialogResult
            ErrorBox.Dispose()

        Catch ex As Exception
        End Try

    End Function

    Public Sub ThreadError(ByVal message As String, Optional ByRef e As Exception = Nothing, Optional ByVal tryAgain As Boolean = True)
        Dim args(2) As Object
        args(0) = message
        args(1) = e
        args(2) = tryAgain
        mainWindow.Invoke(ThreadErrorHandlerMarshaler, args)
    End Sub

    Public Sub ThreadErrorHandler(ByVal message As String, ByVal e As Exception, ByVal tryAgain As Boolean)
        Try
            KillManagerThread()
        Catch ex As Exception
            ' If stopping the thread throws, the retry option is dropped from the dialog.
            tryAgain = False
        Finally
            ' The managers are cleared whether or not the kill succeeded, so Retry rebuilds fresh
            ' ones through StartManagers.
            Main.uploadManager = Nothing
            Main.downloadManager = Nothing
        End Try

        Dim dialogStyle As CustomDialog.CustomDialogStyle
        If tryAgain Then
            dialogStyle = CustomDialog.CustomDialogStyle.RetryExitReport
        Else
            dialogStyle = CustomDialog.CustomDialogStyle.ExitReport
        End If
        Select Case ShowError(message, dialogStyle, Nothing, e)
            Case DialogResult.Retry
                StartManagers()
            Case DialogResult.Cancel
                My.Forms.MainForm.skipExitPrompt = True
                My.Forms.MainForm.Close()
            Case DialogResult.OK
                ReportUnexpectedError(e)
                My.Forms.MainForm.skipExitPrompt = True
                My.Forms.MainForm.Close()
        End Select
    End Sub

End Module
