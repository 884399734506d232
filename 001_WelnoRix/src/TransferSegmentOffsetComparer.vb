''' <summary>
''' Sorts segments by ascending Offset. At equal offsets, the one with more BytesTransferred comes
''' first. Exact ties return 0, and so does a null or non-segment argument, since the exception it
''' causes is swallowed.
''' </summary>
Public Class TransferSegmentOffsetComparer
    Implements System.Collections.IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim segmentA As ITransferSegment
        Dim segmentB As ITransferSegment

        Try

            segmentA = DirectCast(x, ITransferSegment)
            segmentB = DirectCast(y, ITransferSegment)

            If segmentA.Offset < segmentB.Offset Then
                Return -1
            ElseIf segmentA.Offset > segmentB.Offset Then
                Return 1
            ElseIf segmentA.BytesTransferred > segmentB.BytesTransferred Then
                Return -1
            ElseIf segmentA.BytesTransferred < segmentB.BytesTransferred Then
                Return 1
            End If
        Catch ex As Exception
        End Try

        Return 0

    End Function
End Class
