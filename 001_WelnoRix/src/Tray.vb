''' <summary>
''' The notification area icon. Clicking it brings the main window back (MainForm handles the
''' icon's Click and MouseDoubleClick).
''' </summary>
Module Tray

    Public Sub LoadTrayIcon()
        Try
            Dim form As MainForm = My.Forms.MainForm
            If form.NotifyIcon.Icon Is Nothing Then form.NotifyIcon.Icon = form.Icon
            form.NotifyIcon.Text = My.Resources.DialogTitle
            form.NotifyIcon.Visible = True
        Catch ex As Exception
        End Try
    End Sub

End Module
