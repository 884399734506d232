''' <summary>
''' Orders SavedURL objects by their absolute URI using Visual Basic string comparison; a null, a
''' failed cast or equal URIs all compare as 0.
''' </summary>
Public Class SavedURLComparer
    Implements IComparer
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare

        Try
            Dim au As SavedURL = DirectCast(a, SavedURL)
            Dim bu As SavedURL = DirectCast(b, SavedURL)
            If au.URL.AbsoluteUri < bu.URL.AbsoluteUri Then Return -1
            If au.URL.AbsoluteUri > bu.URL.AbsoluteUri Then Return 1
        Catch ex As Exception
        End Try

        Return 0
    End Function

End Class
