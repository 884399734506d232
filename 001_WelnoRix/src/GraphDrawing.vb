Imports System.Math
Partial Public Class Graph

    ''' <summary>
    ''' Draws one rate history as a line across the graph, oldest sample at the left, between the
    ''' 20 px ends of the background, scaled so maxRate touches the top.
    ''' </summary>
    Protected Sub DrawLine(ByVal g As Graphics, ByVal rates() As Long, ByVal lineColor As Color, ByVal maxRate As Long)

        If rates.Length = 0 OrElse maxRate <= 0 Then Return

        Dim points(rates.Length - 1) As PointF
        Dim span As Single = Max(1, Width - 40)
        Dim stepX As Single = span / Max(1, mTransferColumns - 1)
        ' The newest sample sits at the right end, so a short history grows in from the right.
        Dim startX As Single = 20 + span - stepX * (rates.Length - 1)
        For i As Integer = 0 To rates.Length - 1
            Dim y As Single = CSng((1 - rates(i) / maxRate) * (Height - 2)) + 1
            points(i) = New PointF(startX + stepX * i, y)
        Next

        Using linePen As New Pen(lineColor, 2)
            If points.Length = 1 Then
                g.DrawLine(linePen, points(0).X - 1, points(0).Y, points(0).X, points(0).Y)
            Else
                g.DrawLines(linePen, points)
            End If
        End Using

    End Sub

End Class
