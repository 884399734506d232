''' <summary>
''' Asked when the main window is closed: Yes keeps the program in the tray, No exits and Cancel
''' keeps the window open. Leaving "ask me again" unticked stores the choice in MinimizeAskAgain,
''' so the next close follows MinimizeToTray without asking.
''' </summary>
Public Class MinimizeDialog
    Inherits Form

    Private mQuestion As New Label
    Private mAskAgain As New CheckBox
    Private mButtonPanel As New FlowLayoutPanel

    Public Sub New()
        MyBase.New()
        Text = My.Resources.DialogTitle
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(400, 140)

        mQuestion.Text = My.Resources.MinimizeQuestion
        mQuestion.Location = New Point(16, 16)
        mQuestion.Size = New Size(368, 48)
        mAskAgain.Text = My.Resources.MinimizeAskAgain
        mAskAgain.Location = New Point(16, 68)
        mAskAgain.AutoSize = True

        mButtonPanel.FlowDirection = FlowDirection.RightToLeft
        mButtonPanel.Location = New Point(8, 98)
        mButtonPanel.Size = New Size(384, 34)
        mButtonPanel.Controls.Add(NewButton(My.Resources.DialogCancel, DialogResult.Cancel))
        mButtonPanel.Controls.Add(NewButton(My.Resources.DialogExit, DialogResult.No))
        mButtonPanel.Controls.Add(NewButton(My.Resources.MinimizeMinimize, DialogResult.Yes))

        Controls.Add(mQuestion)
        Controls.Add(mAskAgain)
        Controls.Add(mButtonPanel)
        AcceptButton = CType(mButtonPanel.Controls(2), Button)
        CancelButton = CType(mButtonPanel.Controls(0), Button)
    End Sub

    Private Function NewButton(ByVal caption As String, ByVal result As DialogResult) As Button
        Dim button As New Button
        button.Text = caption
        button.DialogResult = result
        button.Size = New Size(88, 26)
        Return button
    End Function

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
