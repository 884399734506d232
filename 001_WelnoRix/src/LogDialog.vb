''' <summary>
''' Shows a transfer log or details text that can be read and copied.
''' </summary>
Public Class LogDialog
    Inherits Form

    Private mLogText As New TextBox
    Private mCloseButton As New Button

    Public Sub New()
        MyBase.New()
        Text = My.Resources.LogDialogTitle
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(480, 320)
        MinimizeBox = False
        ShowInTaskbar = False

        ' A read-only text box still lets the user select and copy the text, and ScrollBars.Both
        ' reaches long lines and long logs.
        mLogText.Multiline = True
        mLogText.ReadOnly = True
        mLogText.ScrollBars = ScrollBars.Both
        mLogText.Location = New Point(8, 8)
        mLogText.Size = New Size(464, 270)
        ' Anchored on all four sides, the text box grows with the form, while the button is
        ' anchored bottom-right and stays in the corner.
        mLogText.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom

        mCloseButton.Text = My.Resources.DialogOK
        mCloseButton.DialogResult = DialogResult.OK
        mCloseButton.Size = New Size(88, 26)
        mCloseButton.Location = New Point(384, 286)
        mCloseButton.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom

        Controls.Add(mLogText)
        Controls.Add(mCloseButton)
        AcceptButton = mCloseButton
        ' One button serves as both accept and cancel, so Enter and Escape both close the dialog
        ' with OK.
        CancelButton = mCloseButton
    End Sub

    Public Property Message() As String
        Get
            Return mLogText.Text
        End Get
        Set(ByVal value As String)
            mLogText.Text = value
            ' Clearing the selection leaves none of the new text highlighted when it is shown.
            mLogText.SelectionLength = 0
        End Set
    End Property

End Class
