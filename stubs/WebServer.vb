' Stand-in for the web servers the program talks to: the version check (answered from a version
' file, so a newer version or a forced upgrade can be announced without a code change), the error
' report (each report is appended to <folder>/reports.log), the account pages, the register and
' download pages, download processing for premium accounts, the finished uploads
' (<folder>/files/<hash>/<name>) and a download source (/source/<name>, from <folder>/source)
' that answers Range requests with 206 and Content-Range.

''' <summary>
''' A loopback HTTP server on HttpListener.
''' </summary>
Public Class WebServer

    Private mListener As New HttpListener
    Private mFolder As String
    Private mVersionFile As String
    Private mSignIn As SignInServer

    Public Sub New(ByVal folder As String, ByVal versionFile As String, ByVal signIn As SignInServer)
        mFolder = folder
        mVersionFile = versionFile
        mSignIn = signIn
        Directory.CreateDirectory(Path.Combine(mFolder, "source"))
    End Sub

    Public Sub Start(ByVal port As Integer)
        mListener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        mListener.Start()
        Dim listener As New Thread(AddressOf Listen)
        listener.IsBackground = True
        listener.Start()
    End Sub

    Public Sub [Stop]()
        mListener.Stop()
    End Sub

    Private Sub Listen()
        Try
            Do
                Dim context As HttpListenerContext = mListener.GetContext()
                Dim worker As New Thread(AddressOf Serve)
                worker.IsBackground = True
                worker.Start(context)
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Serve(ByVal state As Object)
        Dim context As HttpListenerContext = CType(state, HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim response As HttpListenerResponse = context.Response
        Try
            Dim parts As String() = request.Url.AbsolutePath.Trim("/"c).Split("/"c)
            Select Case parts(0)
                Case "version"
                    Text(response, File.ReadAllText(mVersionFile).Trim())
                Case "report"
                    Dim body As String = New StreamReader(request.InputStream).ReadToEnd()
                    SyncLock Me
                        File.AppendAllText(Path.Combine(mFolder, "reports.log"), body & vbLf)
                    End SyncLock
                    Text(response, "OK")
                Case "user", "register", "download"
                    Text(response, "<html><body><h1>WelnoRix Turbo</h1><p>" & Web.HttpUtility.HtmlEncode(request.Url.PathAndQuery) & "</p></body></html>", "text/html")
                Case "process"
                    ' Only a premium account with the right passkey gets the file the url names.
                    Dim user As String = request.QueryString("user")
                    Dim password As String = request.QueryString("password")
                    If mSignIn.CheckPassword(user, password) AndAlso mSignIn.IsPremium(user) AndAlso request.QueryString("passkey") = PassKey(user, password) Then
                        Dim source As New Uri(request.QueryString("url"))
                        SendFile(request, response, Path.Combine(mFolder, "source", Path.GetFileName(source.LocalPath)))
                    Else
                        response.StatusCode = 403
                    End If
                Case "files"
                    SendFile(request, response, Path.Combine(mFolder, "files", parts(1), parts(2)))
                Case "source"
                    SendFile(request, response, Path.Combine(mFolder, "source", parts(1)))
                Case Else
                    response.StatusCode = 404
            End Select
        Catch ex As Exception
            response.StatusCode = 500
        Finally
            Try
                response.Close()
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' The passkey the program sends: MD5 of name, password and today's date (yyyyMMdd).
    ''' </summary>
    Private Shared Function PassKey(ByVal user As String, ByVal password As String) As String
        Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            Dim hash As Byte() = md5.ComputeHash(Encoding.ASCII.GetBytes(user & password & Date.Now.ToString("yyyyMMdd")))
            Return BitConverter.ToString(hash).Replace("-", "").ToLower()
        End Using
    End Function

    Private Shared Sub Text(ByVal response As HttpListenerResponse, ByVal body As String, Optional ByVal type As String = "text/plain")
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
        response.ContentType = type
        response.ContentLength64 = bytes.Length
        response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Sends a file whole, or the part a "Range: bytes=a-b" header asks for with 206 and
    ''' Content-Range (an end past the file is cut to the file).
    ''' </summary>
    Private Shared Sub SendFile(ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse, ByVal fileName As String)
        If Not File.Exists(fileName) Then
            response.StatusCode = 404
            Exit Sub
        End If
        Dim length As Long = New FileInfo(fileName).Length
        Dim first As Long = 0
        Dim last As Long = length - 1
        Dim range As String = request.Headers("Range")
        If range IsNot Nothing AndAlso range.StartsWith("bytes=") Then
            Dim bounds As String() = range.Substring(6).Split("-"c)
            first = CLng(bounds(0))
            If bounds(1) <> "" Then last = Math.Min(last, CLng(bounds(1)))
            If first > last Then
                response.StatusCode = 416
                response.AddHeader("Content-Range", "bytes */" & length)
                Exit Sub
            End If
            response.StatusCode = 206
            response.AddHeader("Content-Range", "bytes " & first & "-" & last & "/" & length)
        End If
        response.AddHeader("Accept-Ranges", "bytes")
        response.AddHeader("Content-Disposition", "attachment; filename=""" & Path.GetFileName(fileName) & """")
        response.ContentType = "application/octet-stream"
        response.ContentLength64 = last - first + 1
        ' Read from the file as it is sent, so a source of any size can be served.
        Using source As FileStream = File.OpenRead(fileName)
            Try
                source.Seek(first, SeekOrigin.Begin)
                Dim buffer(65535) As Byte
                Dim left As Long = last - first + 1
                While left > 0
                    Dim count As Integer = source.Read(buffer, 0, CInt(Math.Min(buffer.Length, left)))
                    response.OutputStream.Write(buffer, 0, count)
                    left -= count
                End While
            Catch ex As Exception
                ' The client closed the connection, as a paused download does.
            End Try
        End Using
    End Sub

End Class
