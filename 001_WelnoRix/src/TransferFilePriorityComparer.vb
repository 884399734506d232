' Orders transfer files for sorting: higher Priority comes first, ties go to the larger FileIndex
' first, then Name ascending, and identical keys return 0.
Imports System.Collections

Public Class TransferFilePriorityComparer
    Implements IComparer

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare

        ' Any exception, such as an argument that is Nothing or not a TransferFile, is swallowed
        ' and the pair is reported as equal.
        Try

            Dim fileA As TransferFile = a
            Dim fileB As TransferFile = b

            If fileA.Priority > fileB.Priority Then
                Return -1
            ElseIf fileA.Priority < fileB.Priority Then
                Return 1
            ElseIf fileA.FileIndex > fileB.FileIndex Then
                Return -1
            ElseIf fileA.FileIndex < fileB.FileIndex Then
                Return 1
            ElseIf fileA.Name < fileB.Name Then
                Return -1
            ElseIf fileA.Name > fileB.Name Then
                Return 1
            End If

        Catch ex As Exception
            'Do nothing
        End Try

        Return 0

    End Function


End Class
