' Stand-in for the upload server that WelnoRix.UploadFile and UploadSegment talk to. It keeps each
' upload's folder id and its bytes at their offsets, answers "File Status" with the ranges it
' holds, and once every byte is there reports Complete with the MD5 of the content and copies the
' finished file to <folder>/files/<hash>/<name>, where the web stand-in serves the upload's URL.
' What it holds is kept in <folder>/uploads, so an upload can go on after a restart.

''' <summary>
''' Answers "File Start", "File Status" and "Thread Start".
''' </summary>
Public Class UploadServer
    Inherits LineServer

    ''' <summary>
    ''' One upload: its name, size, passkey, folder id, the file holding the bytes and the ranges
    ''' received.
    ''' </summary>
    Private Class Upload
        Public Name As String
        Public Size As Long
        Public FolderID As Long
        Public PassKey As String
        Public DataFile As String
        Public Ranges As New List(Of Long())
        Public Hash As String
    End Class

    Private mFolder As String
    Private mUploads As New Hashtable

    ''' <summary>
    ''' Uploads are kept under folder.
    ''' </summary>
    Public Sub New(ByVal folder As String)
        mFolder = folder
        Directory.CreateDirectory(Path.Combine(mFolder, "uploads"))
    End Sub

    ''' <summary>
    ''' The stored bytes of the upload with this id.
    ''' </summary>
    Public Function StoredBytes(ByVal fileID As String) As Byte()
        Return File.ReadAllBytes(CType(mUploads(fileID), Upload).DataFile)
    End Function

    ''' <summary>
    ''' The folder id that the upload with this id was started with.
    ''' </summary>
    Public Function StoredFolderID(ByVal fileID As String) As Long
        Return CType(mUploads(fileID), Upload).FolderID
    End Function

    Protected Overrides Sub Handle(ByVal reader As LineReader, ByVal answer As StringBuilder)
        Dim request As Hashtable = reader.ReadHeaders("data")
        Select Case CStr(request("request"))
            Case "File Start"
                Dim upload As New Upload
                upload.Name = CStr(request("filename"))
                upload.Size = CLng(request("size"))
                upload.FolderID = CLng(If(request("folder-id"), 0))
                upload.PassKey = Guid.NewGuid().ToString("N")
                Dim id As String = Guid.NewGuid().ToString("N")
                upload.DataFile = Path.Combine(mFolder, "uploads", id)
                File.WriteAllBytes(upload.DataFile, New Byte() {})
                SyncLock mUploads
                    mUploads(id) = upload
                End SyncLock
                Save(upload)
                AddLine(answer, "Response", "File Start")
                AddLine(answer, "Success", "1")
                AddLine(answer, "Server-Addr", "127.0.0.1:" & Port)
                AddLine(answer, "File-ID", id)
                AddLine(answer, "Passkey", upload.PassKey)

            Case "File Status"
                Dim upload As Upload = Find(request, answer)
                If upload Is Nothing Then Exit Sub
                SyncLock upload
                    Dim rows As New List(Of String)
                    For Each range As Long() In upload.Ranges
                        rows.Add(range(0) & "," & (range(1) - range(0)))
                    Next
                    Dim complete As Boolean = Held(upload) >= upload.Size
                    If complete AndAlso upload.Hash Is Nothing Then Finish(upload)
                    AddLine(answer, "Complete", If(complete, "1", "0"))
                    AddLine(answer, "Size", upload.Size.ToString())
                    AddLine(answer, "Filename", upload.Name)
                    If complete Then AddLine(answer, "Hash", upload.Hash)
                    AddTable(answer, "Threads", "offset,received", rows)
                End SyncLock

            Case "Thread Start"
                Dim upload As Upload = Find(request, answer)
                If upload Is Nothing Then Exit Sub
                Dim offset As Long = CLng(request("offset"))
                Dim size As Integer = CInt(request("data"))
                Dim buffer(size - 1) As Byte
                Dim received As Integer = reader.ReadBytes(buffer, 0, size)
                Store(upload, offset, buffer, received)
                reader.ReadHeaders()
                AddLine(answer, "Success", If(received = size, "1", "0"))
        End Select
    End Sub

    ''' <summary>
    ''' Starts the answer to the request and returns the upload it names; an unknown id or a wrong
    ''' passkey is answered with an error and gives Nothing.
    ''' </summary>
    Private Function Find(ByVal request As Hashtable, ByVal answer As StringBuilder) As Upload
        AddLine(answer, "Response", CStr(request("request")))
        Dim upload As Upload = Load(CStr(request("file-id")))
        If upload Is Nothing OrElse upload.PassKey <> CStr(request("passkey")) Then
            AddLine(answer, "Error-No", "1")
            AddLine(answer, "Error-Desc", "Unknown file")
            Return Nothing
        End If
        Return upload
    End Function

    ''' <summary>
    ''' The upload with this id, read back from its folder when the server has restarted.
    ''' </summary>
    Private Function Load(ByVal id As String) As Upload
        SyncLock mUploads
            Dim upload As Upload = CType(mUploads(id), Upload)
            Dim saved As String = Path.Combine(mFolder, "uploads", id & ".txt")
            If upload Is Nothing AndAlso id IsNot Nothing AndAlso File.Exists(saved) Then
                ' Name, size, passkey, folder id, then one received range "start-end" a line.
                Dim lines As String() = File.ReadAllLines(saved)
                upload = New Upload With {.Name = lines(0), .Size = CLng(lines(1)), .PassKey = lines(2), .FolderID = CLng(lines(3)), .DataFile = Path.Combine(mFolder, "uploads", id)}
                For i As Integer = 4 To lines.Length - 1
                    Dim bounds As String() = lines(i).Split("-"c)
                    upload.Ranges.Add(New Long() {CLng(bounds(0)), CLng(bounds(1))})
                Next
                mUploads(id) = upload
            End If
            Return upload
        End SyncLock
    End Function

    Private Sub Save(ByVal upload As Upload)
        Dim lines As New List(Of String) From {upload.Name, upload.Size.ToString(), upload.PassKey, upload.FolderID.ToString()}
        For Each range As Long() In upload.Ranges
            lines.Add(range(0) & "-" & range(1))
        Next
        File.WriteAllLines(upload.DataFile & ".txt", lines)
    End Sub

    ''' <summary>
    ''' Writes the bytes at their offset and merges their range with the ones held.
    ''' </summary>
    Private Sub Store(ByVal upload As Upload, ByVal offset As Long, ByVal buffer As Byte(), ByVal count As Integer)
        If count <= 0 Then Exit Sub
        SyncLock upload
            Using stream As New FileStream(upload.DataFile, FileMode.Open)
                stream.Seek(offset, SeekOrigin.Begin)
                stream.Write(buffer, 0, count)
            End Using
            upload.Ranges.Add(New Long() {offset, offset + count})
            upload.Ranges.Sort(Function(a, b) a(0).CompareTo(b(0)))
            Dim merged As New List(Of Long())
            For Each range As Long() In upload.Ranges
                If merged.Count > 0 AndAlso range(0) <= merged(merged.Count - 1)(1) Then
                    merged(merged.Count - 1)(1) = Math.Max(merged(merged.Count - 1)(1), range(1))
                Else
                    merged.Add(New Long() {range(0), range(1)})
                End If
            Next
            upload.Ranges = merged
            Save(upload)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The bytes held from offset 0 without a gap.
    ''' </summary>
    Private Function Held(ByVal upload As Upload) As Long
        If upload.Ranges.Count = 0 OrElse upload.Ranges(0)(0) > 0 Then Return 0
        Return upload.Ranges(0)(1)
    End Function

    Private Sub Finish(ByVal upload As Upload)
        Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            upload.Hash = BitConverter.ToString(md5.ComputeHash(File.ReadAllBytes(upload.DataFile))).Replace("-", "").ToLower()
        End Using
        Dim target As String = Path.Combine(mFolder, "files", upload.Hash)
        Directory.CreateDirectory(target)
        Dim name As String = Text.RegularExpressions.Regex.Replace(upload.Name, "[^a-zA-Z0-9\-]+", "_")
        File.Copy(upload.DataFile, Path.Combine(target, name), True)
    End Sub

End Class
