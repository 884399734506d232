''' <summary>
''' A button with an on/off Checked state that, while on, switches to a checked image, a selected
''' color and a bold font. Setting Checked redraws only on a real change, and each overridden getter
''' reads Checked whenever it is called, so the redraw picks up the current look.
''' </summary>
Public Class CustomToggleButton
    Inherits WelnoRix.CustomButton

    Public Overrides ReadOnly Property StateImageIndex() As Integer
        Get
            If Checked = True Then
                ' Checked images sit four slots after their unchecked ones: state 1 uses image 5
                ' when the list holds at least 6 images, and otherwise falls back to image 1.
                If ButtonState + 4 < StateImageList.Images.Count Then
                    Return ButtonState + 4
                Else
                    Return ButtonState
                End If
            End If
            Return MyBase.StateImageIndex
        End Get
    End Property

    Private mChecked As Boolean
    Public Property Checked() As Boolean
        Get
            Return mChecked
        End Get
        Set(ByVal value As Boolean)
            ' Setting the same value again causes no repaint.
            If mChecked <> value Then
                mChecked = value
                Redraw(Nothing)
            End If
        End Set
    End Property

    Private mSelectedColor As Color
    Public Property SelectedColor() As Color
        Get
            Return mSelectedColor
        End Get
        Set(ByVal value As Color)
            mSelectedColor = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentColor() As Color
        Get
            ' An unset SelectedColor equals Nothing (the empty Color), so the base color is kept.
            If Checked = True AndAlso mSelectedColor <> Nothing Then
                Return mSelectedColor
            End If
            Return MyBase.CurrentColor
        End Get
    End Property

    Private mBoldFont As Font
    Protected Overrides ReadOnly Property CurrentFont() As System.Drawing.Font
        Get
            If Checked = True Then
                ' Made once for the base font, not anew on every redraw.
                If mBoldFont Is Nothing OrElse mBoldFont.Name <> MyBase.CurrentFont.Name OrElse mBoldFont.Size <> MyBase.CurrentFont.Size Then
                    mBoldFont = New Font(MyBase.CurrentFont, FontStyle.Bold)
                End If
                Return mBoldFont
            End If
            Return MyBase.CurrentFont
        End Get
    End Property
End Class
