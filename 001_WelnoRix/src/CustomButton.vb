''' <summary>
''' A button that paints itself: its background colour, the state image for the mouse state
''' (normal, hover, pressed, disabled) stretched over it, then its image and text.
''' </summary>
Public Class CustomButton
    Inherits Button

    Private mStateImageList As ImageList
    Private mButtonState As Integer = 0
    Private mClickColor As Color = Color.Empty

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

#Region " Properties "

    ''' <summary>
    ''' The state images: 0 normal, 1 hover, 2 pressed, 3 disabled.
    ''' </summary>
    Public Property StateImageList() As ImageList
        Get
            Return mStateImageList
        End Get
        Set(ByVal value As ImageList)
            mStateImageList = value
            Redraw(Nothing)
        End Set
    End Property

    ''' <summary>
    ''' The mouse state, an index into StateImageList.
    ''' </summary>
    Public Property ButtonState() As Integer
        Get
            Return mButtonState
        End Get
        Set(ByVal value As Integer)
            If mButtonState <> value Then
                mButtonState = value
                Redraw(Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The background while the button is pressed; Color.Empty keeps the back colour.
    ''' </summary>
    Public Property ClickColor() As Color
        Get
            Return mClickColor
        End Get
        Set(ByVal value As Color)
            mClickColor = value
        End Set
    End Property

    ''' <summary>
    ''' A disabled button always shows the disabled image.
    ''' </summary>
    Public Overridable ReadOnly Property StateImageIndex() As Integer
        Get
            If Not Enabled Then Return 3
            Return ButtonState
        End Get
    End Property

    Protected Overridable ReadOnly Property CurrentColor() As Color
        Get
            If ButtonState = 2 AndAlso mClickColor <> Color.Empty Then Return mClickColor
            Return BackColor
        End Get
    End Property

    Protected Overridable ReadOnly Property CurrentFont() As Font
        Get
            Return Font
        End Get
    End Property

#End Region

#Region " Drawing "

    Public Sub Redraw(ByVal e As EventArgs)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.Clear(CurrentColor)

        Try
            If mStateImageList IsNot Nothing AndAlso StateImageIndex >= 0 AndAlso StateImageIndex < mStateImageList.Images.Count Then
                g.DrawImage(mStateImageList.Images(StateImageIndex), ClientRectangle)
            End If
        Catch ex As Exception
        End Try

        ' The image sits at the left, the text fills what is left of the button.
        Dim textBounds As Rectangle = ClientRectangle
        If Image IsNot Nothing Then
            g.DrawImage(Image, 6, (Height - Image.Height) \ 2, Image.Width, Image.Height)
            textBounds = New Rectangle(Image.Width + 8, 0, Math.Max(0, Width - Image.Width - 10), Height)
        End If

        Dim textColor As Color = ForeColor
        If Not Enabled Then textColor = Color.FromArgb(200, 200, 200)
        TextRenderer.DrawText(g, Text, CurrentFont, textBounds, textColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        ButtonState = 1
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        ButtonState = 0
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then ButtonState = 2
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ButtonState = 1
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        Redraw(Nothing)
        MyBase.OnEnabledChanged(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Redraw(Nothing)
        MyBase.OnTextChanged(e)
    End Sub

#End Region

End Class
