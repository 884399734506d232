''' <summary>
''' Three IComparer implementations give alternative sort orders for TransferListItem objects: by
''' text, by status and progress, and by recency of TransferFileIndex. Each converts both arguments
''' to TransferListItem, then compares keys in order until one differs and returns -1 or 1 for it.
''' Returning -1 when the first item's key is larger is what puts larger values first. When every
''' key matches, or any conversion or property access throws, the empty Catch leads to the final
''' Return 0, so such pairs count as equal.
''' </summary>
Public Class TransferListItemNameComparer
    Implements IComparer

    ''' <summary>
    ''' Text ascending, ties by TransferFileIndex ascending. String &lt; and &gt; follow the
    ''' project's Option Compare setting.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Try
            ' Assigning Object to a typed local converts at run time, so an argument of another
            ' type throws here and the pair compares as equal.
            Dim a As TransferListItem = x
            Dim b As TransferListItem = y

            If a.Text < b.Text Then
                Return -1
            ElseIf a.Text > b.Text Then
                Return 1
            ElseIf a.TransferFileIndex < b.TransferFileIndex Then
                Return -1
            ElseIf a.TransferFileIndex > b.TransferFileIndex Then
                Return 1
            End If
        Catch ex As Exception
        End Try
        Return 0
    End Function

End Class

Public Class TransferListItemProgressComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Try
            Dim a As TransferListItem = x
            Dim b As TransferListItem = y

            ' Higher FileStatus first, then the larger transferred fraction, then the lower
            ' TransferFileIndex.
            If a.FileStatus > b.FileStatus Then
                Return -1
            ElseIf a.FileStatus < b.FileStatus Then
                Return 1
            ElseIf (a.BytesTransferred / a.Bytes) > (b.BytesTransferred / b.Bytes) Then
                Return -1
            ElseIf (a.BytesTransferred / a.Bytes) < (b.BytesTransferred / b.Bytes) Then
                Return 1
            ElseIf a.TransferFileIndex < b.TransferFileIndex Then
                Return -1
            ElseIf a.TransferFileIndex > b.TransferFileIndex Then
                Return 1
            End If
        Catch ex As Exception
        End Try
        Return 0
    End Function
End Class

Public Class TransferListItemRecentComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Try
            Dim a As TransferListItem = x
            Dim b As TransferListItem = y

            ' Highest TransferFileIndex first, ties by text.
            If a.TransferFileIndex > b.TransferFileIndex Then
                Return -1
            ElseIf a.TransferFileIndex < b.TransferFileIndex Then
                Return 1
            ElseIf a.Text < b.Text Then
                Return -1
            ElseIf a.Text > b.Text Then
                Return 1
            End If
        Catch ex As Exception
        End Try
        Return 0
    End Function
End Class
