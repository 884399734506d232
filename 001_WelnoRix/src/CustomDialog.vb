''' <summary>
''' The program's message box. DialogType chooses the buttons; each button closes the dialog
''' with its own DialogResult. In the error styles Exit answers Cancel and Report answers OK.
''' </summary>
Public Class CustomDialog
    Inherits Form

    ''' <summary>
    ''' OK and OkOnly have no case of their own in DialogType, so both fall to Case Else and get the
    ''' same single OK button.
    ''' </summary>
    Public Enum CustomDialogStyle
        OkOnly
        OK
        YesNo
        AbortRetry
        RetryCancel
        AbortRetryIgnore
        RetryExitReport
        ExitReport
    End Enum

    ''' <summary>
    ''' The constructor assigns DialogType again, so a new dialog already holds its OK button before
    ''' any caller changes the style.
    ''' </summary>
    Private mDialogType As CustomDialogStyle = CustomDialogStyle.OkOnly
    Private mMessageLabel As New Label
    ''' <summary>
    ''' The panel lays out its children right to left, which is why SetButtons adds the buttons in
    ''' reverse.
    ''' </summary>
    Private mButtonPanel As New FlowLayoutPanel

    Public Sub New()
        MyBase.New()
        Text = My.Resources.DialogTitle
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(400, 150)

        mMessageLabel.Location = New Point(16, 16)
        mMessageLabel.Size = New Size(368, 82)
        mButtonPanel.FlowDirection = FlowDirection.RightToLeft
        mButtonPanel.Location = New Point(8, 108)
        mButtonPanel.Size = New Size(384, 34)
        Controls.Add(mMessageLabel)
        Controls.Add(mButtonPanel)
        ' Going through the property rather than the field builds the button and sets AcceptButton
        ' and CancelButton, so even an unconfigured dialog can be closed with Enter or Escape.
        DialogType = CustomDialogStyle.OkOnly
    End Sub

    Public Property Message() As String
        Get
            Return mMessageLabel.Text
        End Get
        Set(ByVal value As String)
            mMessageLabel.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the buttons, first button first. The first is the accept button and the last the
    ''' cancel button.
    ''' </summary>
    Public Property DialogType() As CustomDialogStyle
        Get
            Return mDialogType
        End Get
        Set(ByVal value As CustomDialogStyle)
            mDialogType = value
            ' Each case passes the buttons in reading order, e.g. RetryExitReport gives Retry,
            ' Report, Exit from left to right, with Retry on Enter and Exit, answering Cancel, on
            ' Escape.
            Select Case value
                Case CustomDialogStyle.YesNo
                    SetButtons(My.Resources.DialogYes, DialogResult.Yes, My.Resources.DialogNo, DialogResult.No)
                Case CustomDialogStyle.AbortRetry
                    SetButtons(My.Resources.DialogRetry, DialogResult.Retry, My.Resources.DialogAbort, DialogResult.Abort)
                Case CustomDialogStyle.RetryCancel
                    SetButtons(My.Resources.DialogRetry, DialogResult.Retry, My.Resources.DialogCancel, DialogResult.Cancel)
                Case CustomDialogStyle.AbortRetryIgnore
                    SetButtons(My.Resources.DialogRetry, DialogResult.Retry, My.Resources.DialogIgnore, DialogResult.Ignore, My.Resources.DialogAbort, DialogResult.Abort)
                Case CustomDialogStyle.RetryExitReport
                    SetButtons(My.Resources.DialogRetry, DialogResult.Retry, My.Resources.DialogReport, DialogResult.OK, My.Resources.DialogExit, DialogResult.Cancel)
                Case CustomDialogStyle.ExitReport
                    SetButtons(My.Resources.DialogReport, DialogResult.OK, My.Resources.DialogExit, DialogResult.Cancel)
                Case Else
                    SetButtons(My.Resources.DialogOK, DialogResult.OK)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Takes pairs of caption and result.
    ''' </summary>
    Protected Sub SetButtons(ByVal ParamArray captionsAndResults() As Object)
        ' The old buttons are dropped, so changing DialogType replaces the buttons rather than
        ' adding to them.
        mButtonPanel.Controls.Clear()
        Dim buttons As New ArrayList
        ' The array must hold at least one pair and an even count; with an odd count
        ' captionsAndResults(i + 1) runs past the end, and with none buttons(0) below fails.
        For i As Integer = 0 To captionsAndResults.Length - 1 Step 2
            Dim button As New Button
            button.Text = CStr(captionsAndResults(i))
            ' The result arrives boxed as Object, so it is cast back to DialogResult, and clicking
            ' the button closes the form with that value.
            button.DialogResult = CType(captionsAndResults(i + 1), DialogResult)
            button.Size = New Size(88, 26)
            buttons.Add(button)
        Next
        ' A right-to-left flow shows the last button rightmost, so they are added in reverse.
        For i As Integer = buttons.Count - 1 To 0 Step -1
            mButtonPanel.Controls.Add(CType(buttons(i), Button))
        Next
        ' With a single pair the same button is both accept and cancel, so in the OK style Enter
        ' and Escape both close the dialog with OK.
        AcceptButton = CType(buttons(0), Button)
        CancelButton = CType(buttons(buttons.Count - 1), Button)
    End Sub

End Class
