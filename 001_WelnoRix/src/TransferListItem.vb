''' <summary>
''' One row of a TransferList: the name, a progress bar with the bytes done, the status, rate,
''' time left, priority and the file's message. TransferFile.DrawGrid sets the values; each
''' change repaints the row.
''' </summary>
Public Class TransferListItem
    Inherits UserControl

    ''' <summary>
    ''' Rows are laid out for this height: the name at y 4 to 20, the bar at 22 to 32, the message
    ''' and priority at 34 to 50, and the divider on row Height - 1, which is 51.
    ''' </summary>
    Public Const ItemHeight As Integer = 52

    ''' <summary>
    ''' Kept only so the row can be matched to its file; it is never drawn, so its setter does not
    ''' repaint.
    ''' </summary>
    Private mTransferFileIndex As Long
    Private mSecondsLeft As Long
    Private mMessage As String
    Private mFileStatus As TransferFile.FileStatus
    Private mBytes As Long
    Private mBytesTransferred As Long
    Private mPriority As Integer
    Private mSupportResume As Boolean
    Private mTransferRate As Long
    Private mTransferType As TransferFile.TransferTypes
    Private mTransferList As TransferList

    Public Sub New()
        MyBase.New()
        ' OnPaint clears and draws the whole row into a double buffer, so frequent Invalidate
        ' calls from progress updates do not flicker. ResizeRedraw is needed because the bar width
        ' and text rectangles depend on Width.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        Height = ItemHeight
        BackColor = Color.White
    End Sub

#Region " Properties "

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' The name is compared first, so assigning the same name again does not cause a
            ' repaint.
            If MyBase.Text <> value Then
                MyBase.Text = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property TransferFileIndex() As Long
        Get
            Return mTransferFileIndex
        End Get
        Set(ByVal value As Long)
            mTransferFileIndex = value
        End Set
    End Property

    Public Property SecondsLeft() As Long
        Get
            Return mSecondsLeft
        End Get
        Set(ByVal value As Long)
            SetValue(mSecondsLeft, value)
        End Set
    End Property

    Public Property Message() As String
        Get
            Return mMessage
        End Get
        Set(ByVal value As String)
            SetValue(mMessage, value)
        End Set
    End Property

    Public Property FileStatus() As TransferFile.FileStatus
        Get
            Return mFileStatus
        End Get
        Set(ByVal value As TransferFile.FileStatus)
            SetValue(mFileStatus, value)
        End Set
    End Property

    Public Property Bytes() As Long
        Get
            Return mBytes
        End Get
        Set(ByVal value As Long)
            SetValue(mBytes, value)
        End Set
    End Property

    Public Property BytesTransferred() As Long
        Get
            Return mBytesTransferred
        End Get
        Set(ByVal value As Long)
            SetValue(mBytesTransferred, value)
        End Set
    End Property

    Public Property Priority() As Integer
        Get
            Return mPriority
        End Get
        Set(ByVal value As Integer)
            SetValue(mPriority, value)
        End Set
    End Property

    ''' <summary>
    ''' SupportResume and TransferType are not used by OnPaint, so their setters store the value
    ''' without going through SetValue.
    ''' </summary>
    Public Property SupportResume() As Boolean
        Get
            Return mSupportResume
        End Get
        Set(ByVal value As Boolean)
            mSupportResume = value
        End Set
    End Property

    Public Property TransferRate() As Long
        Get
            Return mTransferRate
        End Get
        Set(ByVal value As Long)
            SetValue(mTransferRate, value)
        End Set
    End Property

    Public Property TransferType() As TransferFile.TransferTypes
        Get
            Return mTransferType
        End Get
        Set(ByVal value As TransferFile.TransferTypes)
            mTransferType = value
        End Set
    End Property

    ''' <summary>
    ''' The list holding this item; set by TransferListItemCollection.
    ''' </summary>
    Public Property TransferList() As TransferList
        Get
            Return mTransferList
        End Get
        Set(ByVal value As TransferList)
            mTransferList = value
        End Set
    End Property

    ''' <summary>
    ''' Stores a shown value and repaints the row when it changed.
    ''' </summary>
    Private Sub SetValue(Of T)(ByRef field As T, ByVal value As T)
        ' The default comparer compares strings by value and treats two Nothing values as equal.
        ' Setting BytesTransferred to 500 twice therefore repaints only once.
        If Not Collections.Generic.EqualityComparer(Of T).Default.Equals(field, value) Then
            field = value
            Invalidate()
        End If
    End Sub

    Public ReadOnly Property Selected() As Boolean
        Get
            ' A row not yet attached to a list is never selected, and OnPaint then uses the normal
            ' background.
            Return mTransferList IsNot Nothing AndAlso mTransferList.SelectedItems.IndexOf(Me) >= 0
        End Get
    End Property

#End Region

#Region " Drawing "

    ''' <summary>
    ''' Bytes, KB or MB with one decimal, as the graph shows rates.
    ''' </summary>
    Private Shared Function FormatBytes(ByVal value As Long) As String
        ' The tests are strictly greater than, so 1024 prints as "1024 B" and 1048576 as "1024
        ' KB". 1536 gives "1.5 KB". Negative values fall through to the bytes case.
        If value > 1024 * 1024 Then Return Math.Round(value / (1024 * 1024), 1) & " MB"
        If value > 1024 Then Return Math.Round(value / 1024, 1) & " KB"
        Return value & " B"
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        If Selected Then
            ' A selected row gets a light blue background.
            g.Clear(Color.FromArgb(220, 232, 246))
        Else
            g.Clear(BackColor)
        End If

        ' A bold copy of the control font is made on each paint and disposed at the end of
        ' OnPaint.
        Dim boldFont As New Font(Font, FontStyle.Bold)
        ' The bar leaves 260 px on the right for the details text and is never narrower than 40
        ' px. A width of 500 gives a 240 px bar, and a width of 250 gives 40.
        Dim barWidth As Integer = Math.Max(40, Width - 260)
        TextRenderer.DrawText(g, Text, boldFont, New Rectangle(8, 4, Width - 16, 16), Color.Black, TextFormatFlags.EndEllipsis Or TextFormatFlags.Left)

        ' Progress bar
        g.FillRectangle(Brushes.Gainsboro, 8, 22, barWidth, 10)
        Dim done As Integer = 0
        If mBytes > 0 Then
            ' Long divided by Long with / gives a Double, and Math.Min caps the bar at full when
            ' more bytes than the size have arrived. With barWidth 240 and 750 of 1000 bytes done,
            ' the fill is 180 px.
            done = CInt(barWidth * Math.Min(1, mBytesTransferred / mBytes))
        ElseIf mFileStatus = TransferFile.FileStatus.Complete Then
            done = barWidth
        End If
        Using barBrush As New SolidBrush(Color.FromArgb(95, 179, 224))
            g.FillRectangle(barBrush, 8, 22, done, 10)
        End Using
        g.DrawRectangle(Pens.Gray, 8, 22, barWidth, 10)

        ' Status, bytes, rate and time left beside the bar
        Dim status As String = My.Resources.ResourceManager.GetString("TransferStatus" & CInt(mFileStatus))
        Dim details As String = status & "  " & FormatBytes(mBytesTransferred) & " / " & FormatBytes(Math.Max(0, mBytes))
        If mFileStatus = TransferFile.FileStatus.Transferring Then
            details &= "  " & FormatBytes(mTransferRate) & "/s"
            ' Time left appears only while transferring and when positive. TimeSpan formats 3725
            ' seconds as "01:02:05".
            If mSecondsLeft > 0 Then details &= "  " & String.Format(My.Resources.TransferTimeLeft, TimeSpan.FromSeconds(mSecondsLeft).ToString())
        End If
        ' The details text starts 16 px right of the bar and is cut with an ellipsis when the row
        ' is narrow.
        TextRenderer.DrawText(g, details, Font, New Rectangle(barWidth + 16, 19, Width - barWidth - 24, 16), Color.DimGray, TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)

        ' Message and priority
        Dim priority As String = String.Format(My.Resources.TransferContextPriority, My.Resources.ResourceManager.GetString("TransferPriority" & mPriority))
        ' The message gets Width - 160, which leaves the 142 px right-aligned priority column at
        ' Width - 150 clear.
        TextRenderer.DrawText(g, mMessage, Font, New Rectangle(8, 34, Width - 160, 16), Color.DimGray, TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        TextRenderer.DrawText(g, priority, Font, New Rectangle(Width - 150, 34, 142, 16), Color.DimGray, TextFormatFlags.Right)

        g.DrawLine(Pens.LightGray, 0, Height - 1, Width, Height - 1)
        boldFont.Dispose()
    End Sub

#End Region

End Class
