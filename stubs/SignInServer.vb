' Stand-in for the sign-in and billing service that WelnoRix.User talks to. It checks names and
' passwords against an accounts file (one "name:password" a line) and answers with an empty file
' table and the account's folders from folders.txt beside it (one "name:id:folder name" a line).
' No account is premium: only a test's own call to SetPremium makes one premium.

''' <summary>
''' Answers "Request: Authenticate" with Success, Files, Folders and Type.
''' </summary>
Public Class SignInServer
    Inherits LineServer

    Private mAccountsFile As String
    Private mPremium As New Hashtable

    Public Sub New(ByVal accountsFile As String)
        mAccountsFile = accountsFile
    End Sub

    ''' <summary>
    ''' Marks an account as paid; for tests only.
    ''' </summary>
    Public Sub SetPremium(ByVal name As String, ByVal premium As Boolean)
        SyncLock mPremium
            mPremium(name.ToLower()) = premium
        End SyncLock
    End Sub

    ''' <summary>
    ''' True when the accounts file has the name (any case) with exactly this password.
    ''' </summary>
    Public Function CheckPassword(ByVal name As String, ByVal password As String) As Boolean
        If name Is Nothing OrElse password Is Nothing Then Return False
        For Each line As String In File.ReadAllLines(mAccountsFile)
            Dim colon As Integer = line.IndexOf(":")
            If colon > 0 AndAlso line.Substring(0, colon).Trim().ToLower() = name.Trim().ToLower() AndAlso line.Substring(colon + 1) = password Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The account's folders as table rows "id,name", from folders.txt beside the accounts file.
    ''' </summary>
    Public Function Folders(ByVal name As String) As List(Of String)
        Dim rows As New List(Of String)
        Dim foldersFile As String = Path.Combine(Path.GetDirectoryName(mAccountsFile), "folders.txt")
        If Not File.Exists(foldersFile) Then Return rows
        For Each line As String In File.ReadAllLines(foldersFile)
            Dim fields As String() = line.Split(New Char() {":"c}, 3)
            If fields.Length = 3 AndAlso fields(0).Trim().ToLower() = name.Trim().ToLower() Then rows.Add(fields(1).Trim() & "," & Web.HttpUtility.UrlEncode(fields(2).Trim()))
        Next
        Return rows
    End Function

    Public Function IsPremium(ByVal name As String) As Boolean
        SyncLock mPremium
            Return name IsNot Nothing AndAlso CBool(If(mPremium(name.ToLower()), False))
        End SyncLock
    End Function

    Protected Overrides Sub Handle(ByVal reader As LineReader, ByVal answer As StringBuilder)
        Dim request As Hashtable = reader.ReadHeaders()
        If CStr(request("request")) <> "Authenticate" Then Exit Sub
        Dim name As String = CStr(request("username"))
        Dim success As Boolean = CheckPassword(name, CStr(request("password")))
        AddLine(answer, "Response", "Authenticate")
        AddLine(answer, "Success", If(success, "1", "0"))
        If success Then
            AddTable(answer, "Files", "name,url", New String() {})
            AddTable(answer, "Folders", "id,name", Folders(name))
            AddLine(answer, "Type", If(IsPremium(name), "premium", "standard"))
        End If
    End Sub

End Class
