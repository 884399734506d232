Imports System.Math
Partial Public Class Graph

    ''' <summary>
    ''' mTransferColumns caps how many samples each history keeps and draws. mTransferRate(0) holds
    ''' download rates and mTransferRate(1) holds upload rates, and Update appends to both in step.
    ''' </summary>
    Protected mTransferColumns As Integer = 50, mTransferRate(1) As ArrayList
    Protected mBuffer As Bitmap
    Protected mWidth, mHeight As Integer
    Protected mBackgroundImage As Bitmap
    ''' <summary>
    ''' Starts True so that the first read of Buffer paints a bitmap before anything is returned.
    ''' </summary>
    Protected mRedraw As Boolean = True
    Protected mFont As Font = Nothing

    Public Sub New()

        'Create storage
        mTransferRate(0) = New ArrayList
        mTransferRate(1) = New ArrayList

        ' The font falls back from Arial to the generic sans serif family, and from Regular to
        ' Bold; if neither style works, mFont stays Nothing and Redraw skips the legend text.
        Dim ff As FontFamily = Nothing
        Try
            ff = New FontFamily("Arial")
        Catch ex As Exception
            ff = Nothing
        End Try

        Try
            If ff Is Nothing OrElse Not ff.IsStyleAvailable(FontStyle.Regular) Then ff = FontFamily.GenericSansSerif
            If ff.IsStyleAvailable(FontStyle.Regular) Then
                mFont = New Font(ff, 7, FontStyle.Regular, GraphicsUnit.Point)
            ElseIf ff.IsStyleAvailable(FontStyle.Bold) Then
                mFont = New Font(ff, 7, FontStyle.Bold, GraphicsUnit.Point)
            End If
        Catch ex As Exception
            mFont = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Each call appends one sample per series, then drops the oldest entry once a list grows past
    ''' mTransferColumns, so after every call each list holds at most 50 entries. Painting is
    ''' deferred to Buffer through the redraw flag.
    ''' </summary>
    Public Sub Update()

        'Get actual transfer rates
        mTransferRate(0).Add(Main.downloadManager.TransferRate)
        mTransferRate(1).Add(Main.uploadManager.TransferRate)

        'Original intent of redraw is to mark redrawing in Update, actual redrawing on Property Buffer prevents lots of creating of unused bmp's

        'Remove extra
        For i As Integer = 0 To mTransferRate.Length - 1
            If mTransferRate(i).Count > mTransferColumns Then mTransferRate(i).RemoveAt(0)
        Next
        mRedraw = True

    End Sub

    ''' <summary>
    ''' Finds the peak across both series so they share one vertical scale, then draws the
    ''' background strip, both rate lines and three scale labels into mBuffer.
    ''' </summary>
    Public Sub Redraw()

        ' A zero or negative size would make Bitmap creation fail, so nothing is drawn and mRedraw
        ' stays True.
        If Me.Width <= 0 OrElse Me.Height <= 0 Then Return

        'Find peak
        Dim maxRate As Long = 0
        For i As Integer = 0 To mTransferRate.Length - 1
            Dim l As Long
            For Each l In mTransferRate(i)
                maxRate = Max(maxRate, l)
            Next
        Next

        'Create
        If mBuffer Is Nothing OrElse mBuffer.Width <> Width OrElse mBuffer.Height <> Height Then
            If mBuffer IsNot Nothing Then mBuffer.Dispose()
            mBuffer = New Bitmap(Width, Height)
        End If
        Dim g As Graphics = Graphics.FromImage(mBuffer)
        g.Clear(Color.Transparent)
        Dim bgImage As Bitmap = My.Resources.Bar
        ' The left 20 px of the Bar image are copied unscaled at x 0, the right 20 px at Width-20,
        ' and the middle is stretched to fill Width-40. For example, Width 200 stretches the
        ' source middle into 160 px.
        g.DrawImage(bgImage, 0, 0, New RectangleF(0, 0, 20, bgImage.Height), GraphicsUnit.Pixel)
        g.DrawImage(bgImage, Width - 20, 0, New RectangleF(bgImage.Width - 20, 0, 20, bgImage.Height), GraphicsUnit.Pixel)
        g.DrawImage(bgImage, New RectangleF(20, 0, Width - 40, bgImage.Height), New RectangleF(20, 0, bgImage.Width - 40, bgImage.Height), GraphicsUnit.Pixel)
        bgImage.Dispose()
        ' With no traffic (peak 0), only the background is shown, which also avoids scaling by
        ' zero.
        If maxRate > 0 Then
            Dim lstLine1, lstLine2 As ArrayList
            ' Takes the newest mTransferColumns samples. Upload is passed to DrawLine first in
            ' red, then download in blue.
            If mTransferRate(1).Count > mTransferColumns Then lstLine1 = mTransferRate(1).GetRange(Max(0, mTransferRate(0).Count - mTransferColumns), mTransferColumns) Else lstLine1 = mTransferRate(1)
            If mTransferRate(0).Count > mTransferColumns Then lstLine2 = mTransferRate(0).GetRange(Max(0, mTransferRate(0).Count - mTransferColumns), mTransferColumns) Else lstLine2 = mTransferRate(0)
            DrawLine(g, lstLine1.ToArray(GetType(Long)), Color.FromArgb(209, 36, 48), maxRate)
            DrawLine(g, lstLine2.ToArray(GetType(Long)), Color.FromArgb(95, 179, 224), maxRate)

            'Draw legends
            If mFont IsNot Nothing Then
                ' Labels sit at quarter, half and three-quarter height. For Height 50 and i=1, y =
                ' floor(0.75*48)-3 = 33. With a peak of 2,000,000, the half line is 1,000,000,
                ' which is not over 1,048,576, so it prints 976.6 in the KB format.
                For i As Integer = 1 To 3
                    Dim nLine As Decimal = CType(i / 4, Decimal)
                    Dim y As Long = CType(Floor((1 - nLine) * (Height - 2)) - 3, Long)
                    Dim nSpeed As Long = CType(nLine * maxRate, Long)
                    Dim s As String
                    If nSpeed > 1024 * 1024 Then
                        s = String.Format(My.Resources.TransferMBs, Round(nSpeed / (1024 * 1024), 1))
                    ElseIf nSpeed > 1024 Then
                        s = String.Format(My.Resources.TransferKBs, Round(nSpeed / 1024, 1))
                    Else
                        s = String.Format(My.Resources.TransferBs, nSpeed)
                    End If
                    g.DrawString(s, mFont, Brushes.Black, 4, y)
                Next
            End If
        End If
        g.Dispose()

        mRedraw = False
    End Sub

    Public ReadOnly Property Buffer() As Bitmap
        Get
            ' Repaints only when Update or a size or background change has set the flag.
            If mRedraw Then Redraw()
            Return mBuffer
        End Get
    End Property

    Public Property Width() As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value does not force a repaint.
            If mWidth <> value Then
                mRedraw = True
                mWidth = value
            End If
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return mHeight
        End Get
        Set(ByVal value As Integer)
            If mHeight <> value Then
                mRedraw = True
                mHeight = value
            End If
        End Set
    End Property

    Public Property BackgroundImage() As Bitmap
        Get
            Return mBackgroundImage
        End Get
        Set(ByVal value As Bitmap)
            If mBackgroundImage IsNot value Then
                mRedraw = True
                mBackgroundImage = value
            End If
        End Set
    End Property

End Class
