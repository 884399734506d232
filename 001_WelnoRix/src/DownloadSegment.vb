' Fetches one byte range of a DownloadFile over HTTP and writes it into the file at that range's
' offset. Transfer sends a ranged GET and checks the status and headers. It then records the
' content size, range support and ETag, and for a test segment also the filename. Next it sets
' ResponseHeadersRecieved, streams the body into the file and reports success or an exception to
' the owning file. DownloadFile.NegotiateTransfer polls ResponseHeadersRecieved and Active on a
' test segment to learn the file's size and name before any other segment runs.
Imports System.Io
Imports System.Net
<Serializable()> Public Class DownloadSegment
  Inherits TransferSegment

  'If not active, this is only a test segment, and will just prime the file safely
  Private mTestSegment As Boolean
  Private mResponseContentSize As Long
  Private mResponseSupportsRange As Boolean
  Private mResponseETag As String
  Private mResponseFilename As String
  Private mResponseHeadersRecieved As Boolean


  ''' <summary>
  ''' A testSegment is the probe made at negotiation. It reads Content-Disposition, stores the final
  ''' response URI and resizes itself to the content size.
  ''' </summary>
  Public Sub New(ByRef file As TransferFile, ByVal offset As Long, ByVal bytes As Long, Optional ByVal testSegment As Boolean = False)
    MyBase.New(file, offset, bytes)
    mTestSegment = testSegment
    mResponseHeadersRecieved = False
  End Sub

  'Do it to it!!!!
  Protected Overrides Sub Transfer()
    If mStop Then
      'Stop before it begins
    Else
      Dim myHttpWebRequest As HttpWebRequest = Nothing
      Dim myHttpWebResponse As HttpWebResponse = Nothing
      Dim myHttpWebStream As Stream = Nothing
      Dim bReader As BinaryReader = Nothing
      Try
        Dim value As String
        Dim intEnd, intStart As Integer

        myHttpWebRequest = DirectCast(WebRequest.Create(CType(mTransferFile, DownloadFile).DownloadURI), HttpWebRequest)
        myHttpWebRequest.UserAgent = My.Settings.DownloadUserAgent
        ' Asks for bytes mOffset through mOffset + mBytes. A server without range support ignores
        ' this and sends the whole body.
        myHttpWebRequest.AddRange(mOffset, mOffset + mBytes)
        myHttpWebRequest.KeepAlive = False
        myHttpWebRequest.Method = "GET"
        myHttpWebRequest.CookieContainer = CType(mTransferFile, DownloadFile).Cookies
        ' Timeout is in milliseconds, so this is 90 seconds.
        myHttpWebRequest.Timeout = 90000

        If My.Settings.HTTPProxy() Then
          Try
            myHttpWebRequest.Proxy = New WebProxy(My.Settings.HTTPProxyHost, My.Settings.HTTPProxyPort)
          Catch ex As Exception
            ' If the proxy cannot be built, the request is sent with no proxy.
            myHttpWebRequest.Proxy = Nothing
          End Try
          End If

          ' GetResponse throws a WebException for error statuses, which the transient/permanent
          ' check below handles.
          myHttpWebResponse = DirectCast(myHttpWebRequest.GetResponse(), HttpWebResponse)
          mResponseSupportsRange = False
          mResponseContentSize = -1
          mResponseETag = Nothing


          ' A reply outside 2xx that still arrives, such as an unfollowed redirect, is treated as
          ' a permanent error.
          If myHttpWebResponse.StatusCode >= HttpStatusCode.OK And myHttpWebResponse.StatusCode < 300 Then
            'Recieved 2xx success
            'Get the content range returned
            value = myHttpWebResponse.Headers.[Get]("Content-Range")
            If value <> Nothing Then
              'Content-Range found
              mResponseContentSize = -1
              ' For example, "bytes 0-1023/5000" gives a size of 5000. Range support is set only
              ' when the status is 206 and the size parses.
              If value.IndexOf("/") > 0 Then
                Try
                  mResponseContentSize = CType(value.Substring(value.IndexOf("/") + 1), Long)
                  If myHttpWebResponse.StatusCode = HttpStatusCode.PartialContent And mResponseContentSize >= 0 Then
                    mResponseSupportsRange = True
                  End If
                Catch
                  'Could not convert from the value
                End Try
              End If
              ' A Content-Range header without valid range support counts as a bad reply rather
              ' than a whole-file one.
              If Not mResponseSupportsRange Then
                Throw New Exception("Server sent invalid Content-Range headers")
              End If
            Else
              'Other method of content range: nothing provided at all
              'No Content-range header
              mOffset = 0
              Try
                value = myHttpWebResponse.Headers.[Get]("Content-Length")
                If value IsNot Nothing Then
                  mResponseContentSize = CType(value, Long)
                End If
              Catch
                mResponseContentSize = -1
              End Try
            End If
          Else
            Throw New Exception("Server replied with error code")
          End If

          'Get original filename only if during testing phase
          If mTestSegment Then
            Try
              'use content-disposition
              value = myHttpWebResponse.Headers.[Get]("Content-Disposition")
              If value IsNot Nothing Then
                ' IndexOf returns -1 when "filename" is absent, which makes intStart 8, so "> 8"
                ' means it was found. For example, with `attachment; filename="a.zip"`, "filename"
                ' is at 12 and intStart is 21. With no ";" after it, the substring is `"a.zip"`,
                ' which becomes a.zip once the quotes are removed.
                intStart = value.ToLower.IndexOf("filename") + 9
                intEnd = value.ToLower.IndexOf(";", intStart)
                mResponseFilename = Nothing
                If intStart > 8 Then
                  If intEnd > 0 Then
                    value = value.Substring(intStart, intEnd - intStart)
                  Else
                    value = value.Substring(intStart)
                  End If
                  mResponseFilename = value.Replace("""", "").Trim
                End If
              End If
            Catch
            End Try
          End If

          'Get ETag
          Try
            value = myHttpWebResponse.Headers.[Get]("ETag")
            If value IsNot Nothing Then
              mResponseETag = value
            End If
          Catch
          End Try

          'Check for file size matched
          If Not mTestSegment Then
            ' A normal segment whose server ignores ranges gets the whole file. It is allowed only
            ' when the reported size matches the file length fixed at negotiation.
            If Not mResponseSupportsRange AndAlso (mResponseContentSize > 0) AndAlso (mTransferFile.FileLength <> mResponseContentSize) Then
              Throw New Exception("Destination or source file do not match filesize")
            End If
          Else
            'setup initial settings if tester segment
            CType(mTransferFile, DownloadFile).SourceURI = myHttpWebResponse.ResponseUri
            If mResponseSupportsRange Then
              If mBytes > mResponseContentSize Then
                mBytes = mResponseContentSize
              End If
            Else
              ' Without range support the probe reads the whole body. Its size is -1 when no
              ' length was given.
              mBytes = mResponseContentSize
            End If
          End If

          mResponseHeadersRecieved = True

          If Not mStop Then
            myHttpWebStream = myHttpWebResponse.GetResponseStream()

            bReader = New BinaryReader(myHttpWebStream)


            Dim bytesToRead As Integer = CType(mTransferFile.SegmentBufferLength, Integer) 'buffer
            ' When mBytes is positive, the buffer is shrunk to the bytes left in the segment. For
            ' example, with 10000 bytes left and a 65536-byte buffer, it becomes 10000 bytes.
            If mBytes > 0 And (mBytes - mBytesTransferred) < bytesToRead Then
              bytesToRead = CType(mBytes - mBytesTransferred, Integer) 'we dont want to read more bytes than the segment size
            End If
            Dim bytesBuffer(bytesToRead - 1) As Byte
            Dim bytesRead As Integer = 0
            Dim bytesChunk As Integer = 0
            mBytesBuffered = 0

            Do
              ' Each read fills the next part of the buffer, up to SegmentChunkLength bytes. The
              ' file is written only once the buffer is full, at mOffset + mBytesTransferred.
              bytesChunk = CType(Math.Min(mTransferFile.SegmentChunkLength, bytesToRead - mBytesBuffered), Integer)
              bytesRead = bReader.Read(bytesBuffer, mBytesBuffered, bytesChunk)
              If bytesRead > 0 Then
                mBytesBuffered += bytesRead
                If (mBytesBuffered) >= bytesToRead Then
                  'Only write to file once the complete buffer has been filled
                  CType(mTransferFile, DownloadFile).WriteToFile(bytesBuffer, mOffset + mBytesTransferred, mBytesBuffered)
                  mBytesTransferred += mBytesBuffered
                  mBytesBuffered = 0
                  If mBytesTransferred > Bytes Then
                    mStop = True
                  End If
                End If
              End If

              ' Sleeps 100 ms per Throttle unit on every pass, which slows the segment.
              Thread.Sleep(CType(100 * Throttle, Integer))
            Loop While (bytesRead > 0 AndAlso Not mStop)

            ' Writes whatever is left in a partly filled buffer after the stream ends or a stop.
            ' WriteToFile returns at once when the size is 0.
            CType(mTransferFile, DownloadFile).WriteToFile(bytesBuffer, mOffset + mBytesTransferred, mBytesBuffered)
            mBytesTransferred += mBytesBuffered
            mBytesBuffered = 0

            mComplete = True

            bReader.Close()
            myHttpWebStream.Close()
          End If

          myHttpWebResponse.Close()
          mTransferFile.SegmentSuccess(Me)
        Catch ex As System.Threading.ThreadAbortException
          'Aborted
        Catch ex As Exception
          ' A WebException is transient, so the file can resume, unless this is the probe and
          ' nothing has been transferred yet. Every other failure is set as the file's exception.
          If TypeOf (ex) Is WebException AndAlso (Not mTestSegment OrElse mTransferFile.BytesTransferred <> 0) Then
            'Add transient failure, resume needed
            mTransferFile.NonFatalSegmentException(ex)
          Else
            'Permanent failure, nothing could be transferred
            mTransferFile.Exception = ex
          End If
        Finally
          mBytesBuffered = 0
          If myHttpWebStream IsNot Nothing Then
            myHttpWebStream.Close()
          End If
          If bReader IsNot Nothing Then
            bReader.Close()
          End If
          If myHttpWebResponse IsNot Nothing Then
            myHttpWebResponse.Close()
          End If
        End Try
      End If

    ' Clearing mActive also ends the wait loop in DownloadFile.NegotiateTransfer when the headers
    ' never arrive.
    mActive = False
  End Sub

  Public ReadOnly Property ResponseETag() As String
    Get
      Return mResponseETag
    End Get
  End Property

  Public ReadOnly Property ResponseContentSize() As Long
    Get
      Return mResponseContentSize
    End Get
  End Property
  Public ReadOnly Property ResponseFilename() As String
    Get
      Return mResponseFilename
    End Get
  End Property

  Public ReadOnly Property ResponseSupportsRange() As Boolean
    Get
      Return mResponseSupportsRange
    End Get
  End Property

  Public ReadOnly Property ResponseHeadersRecieved() As Boolean
    Get
      Return mResponseHeadersRecieved
    End Get
  End Property



End Class
