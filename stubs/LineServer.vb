' Stand-in support: the line protocol that the sign-in and upload servers speak. A request is
' "Name: value" lines (values URL-encoded) ended by a line "OK"; so is the answer.

''' <summary>
''' A loopback TCP server that reads one request a connection and hands it to Handle.
''' </summary>
Public MustInherit Class LineServer

    Private mListener As TcpListener
    Private mThread As Thread

    ''' <summary>
    ''' Starts listening on 127.0.0.1; port 0 takes a free port, which Port then tells.
    ''' </summary>
    Public Sub Start(ByVal port As Integer)
        mListener = New TcpListener(IPAddress.Loopback, port)
        mListener.Start()
        mThread = New Thread(AddressOf Listen)
        mThread.IsBackground = True
        mThread.Start()
    End Sub

    Public Sub [Stop]()
        mListener.Stop()
    End Sub

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(mListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Listen()
        Try
            Do
                Dim client As TcpClient = mListener.AcceptTcpClient()
                Dim worker As New Thread(AddressOf Serve)
                worker.IsBackground = True
                worker.Start(client)
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Serve(ByVal state As Object)
        Dim client As TcpClient = CType(state, TcpClient)
        Try
            Using stream As NetworkStream = client.GetStream()
                Dim answer As New StringBuilder
                Handle(New LineReader(stream), answer)
                answer.Append("OK" & vbCrLf)
                Dim bytes As Byte() = Encoding.ASCII.GetBytes(answer.ToString())
                stream.Write(bytes, 0, bytes.Length)
            End Using
        Catch ex As Exception
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the request from reader and writes the answer lines into answer.
    ''' </summary>
    Protected MustOverride Sub Handle(ByVal reader As LineReader, ByVal answer As StringBuilder)

    Protected Shared Sub AddLine(ByVal answer As StringBuilder, ByVal name As String, ByVal value As String)
        answer.Append(name & ": " & Web.HttpUtility.UrlEncode(value) & vbCrLf)
    End Sub

    ''' <summary>
    ''' A table line as the client reads it: a header row, then one row a line of values.
    ''' </summary>
    Protected Shared Sub AddTable(ByVal answer As StringBuilder, ByVal name As String, ByVal header As String, ByVal rows As IEnumerable)
        answer.Append(name & ": " & header)
        For Each row As String In rows
            answer.Append(";" & row)
        Next
        answer.Append(vbCrLf)
    End Sub

End Class

''' <summary>
''' Reads request lines, and raw bytes where a request carries them.
''' </summary>
Public Class LineReader

    Private mStream As Stream

    Public Sub New(ByVal stream As Stream)
        mStream = stream
    End Sub

    ''' <summary>
    ''' The next line without its line end, or Nothing at the end of the stream.
    ''' </summary>
    Public Function ReadLine() As String
        Dim line As New List(Of Byte)
        Do
            Dim b As Integer = mStream.ReadByte()
            If b < 0 Then
                If line.Count = 0 Then Return Nothing
                Exit Do
            End If
            If b = 10 Then Exit Do
            If b <> 13 Then line.Add(CByte(b))
        Loop
        Return Encoding.ASCII.GetString(line.ToArray())
    End Function

    ''' <summary>
    ''' Header lines up to "OK" (or up to stopAt, whose line is included), names in lower case,
    ''' values decoded.
    ''' </summary>
    Public Function ReadHeaders(Optional ByVal stopAt As String = Nothing) As Hashtable
        Dim headers As New Hashtable
        Do
            Dim line As String = ReadLine()
            If line Is Nothing OrElse line.Trim().ToLower() = "ok" Then Exit Do
            Dim colon As Integer = line.IndexOf(":")
            If colon > 0 Then
                Dim name As String = line.Substring(0, colon).Trim().ToLower()
                headers(name) = Web.HttpUtility.UrlDecode(line.Substring(colon + 1).Trim())
                If stopAt IsNot Nothing AndAlso name = stopAt Then Exit Do
            End If
        Loop
        Return headers
    End Function

    ''' <summary>
    ''' Reads up to count bytes into buffer at offset and returns how many came before the stream
    ''' ended.
    ''' </summary>
    Public Function ReadBytes(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer
        Dim total As Integer = 0
        While total < count
            Dim n As Integer = mStream.Read(buffer, offset + total, count - total)
            If n <= 0 Then Exit While
            total += n
        End While
        Return total
    End Function

End Class
