''' <summary>
''' Asked when the main window is closed: Yes keeps the program in the tray, No exits and Cancel
''' keeps the window open. Leaving "ask me again" unticked stores the choice in MinimizeAskAgain,
''' so the next close follows MinimizeToTray without asking.
''' </summary>
Public Class MinimizeDialog
    Inherits CustomDialog

    Private mAskAgain As New CheckBox

    Public Sub New()
        MyBase.New()
        Message = My.Resources.MinimizeQuestion
        SetButtons(My.Resources.MinimizeMinimize, DialogResult.Yes, My.Resources.DialogExit, DialogResult.No, My.Resources.DialogCancel, DialogResult.Cancel)
        mAskAgain.Text = My.Resources.MinimizeAskAgain
        mAskAgain.Location = New Point(16, 80)
        mAskAgain.AutoSize = True
        Controls.Add(mAskAgain)
        mAskAgain.BringToFront()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        mAskAgain.Checked = My.Settings.MinimizeAskAgain
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If DialogResult = DialogResult.Yes OrElse DialogResult = DialogResult.No Then
            My.Settings.MinimizeAskAgain = mAskAgain.Checked
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class
