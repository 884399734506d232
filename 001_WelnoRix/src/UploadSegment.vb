Imports System.Net.Sockets
Imports System.IO
Imports System.Threading

<Serializable()> Public Class UploadSegment
    Inherits TransferSegment


    ''' <summary>
    ''' Not read by the members here; the MD5 property returns a constant.
    ''' </summary>
    Private mMD5 As String

    Public Sub New(ByRef file As TransferFile, ByVal offset As Long, ByVal bytes As Long)
        MyBase.New(file, offset, bytes)
    End Sub

    ''' <summary>
    ''' Runs on the segment's own thread. It opens the file at Offset, sends a Thread Start header
    ''' to the per-file server, streams mBytes bytes in chunks, then reads the server's verdict.
    ''' </summary>
    Protected Overrides Sub Transfer()

        ' If a stop was requested before the thread ran, nothing is sent, but mActive is still
        ' cleared below.
        If Not mStop Then

            Dim stream As FileStream = Nothing
            Dim reader As BinaryReader = Nothing
            Dim conn As SocketConnection = Nothing

            Try
                ' Open the file to be reading from
                stream = DirectCast(mTransferFile, UploadFile).FileInfo.OpenRead()

                'see if we need to seek to the desired position in the file
                stream.Seek(Offset, SeekOrigin.Begin)

                reader = New BinaryReader(stream)

                conn = New SocketConnection(DirectCast(Me.mTransferFile, UploadFile).ServerAddress, DirectCast(Me.mTransferFile, UploadFile).ServerPort)


                conn.SendLine("Request", "Thread Start")
                conn.SendLine("File-ID", DirectCast(Me.mTransferFile, UploadFile).FileID)
                conn.SendLine("Passkey", DirectCast(Me.mTransferFile, UploadFile).PassKey)
                conn.SendLine("MD5", MD5)
                ' Offset, Size and Data values come from this segment's own range.
                conn.SendLine("Offset", mOffset)
                conn.SendLine("Size", mBytes)
                conn.SendLine("Data", mBytes)

                Thread.Sleep(100)    'let the code wait

                Dim keepSending As Boolean = True
                Dim transferComplete As Boolean = False

                Do
                    ' The last chunk is cut to what remains. Example: mBytes 1000, chunk 256, 768
                    ' sent, so 768 + 256 ≥ 1000 and the chunk becomes 232.
                    Dim length As Long = mTransferFile.SegmentChunkLength
                    If (mBytesTransferred + length >= mBytes) Then length = mBytes - mBytesTransferred

                    ' A send that returns fewer bytes than asked ends the loop and is reported to
                    ' the file as non-fatal, without any reply being read.
                    If conn.Send(reader.ReadBytes(CInt(length)), length) = length Then
                        mBytesTransferred += length
                        If mBytesTransferred >= mBytes Then
                            keepSending = False
                            transferComplete = True
                        Else
                            ' The stop flag is checked only between chunks, so StopTransfer takes
                            ' effect after the current chunk.
                            keepSending = Not mStop
                        End If
                        ' Throttle 0.5 gives a 50 ms pause after each chunk.
                        Thread.Sleep(CInt(100 * Throttle))
                    Else
                        'an error occured
                        keepSending = False
                        mTransferFile.NonFatalSegmentException(Nothing)
                    End If
                Loop While keepSending

                ' The reply is read only after every byte went out; a stopped segment closes
                ' without one.
                If transferComplete Then
                    conn.SendLine("")
                    conn.SendDone()
                    conn.ReadAll()

                    Dim response As String = conn.ReadLineString("Response")
                    Dim success As Boolean = conn.ReadLineBoolean("Success")
                    Dim errorNo As Long = conn.ReadLineLong("Error-No")
                    Dim errorDesc As String = conn.ReadLineString("Error-Desc")


                    ' Success marks the segment complete and tells the file. A positive Error-No
                    ' sets the file's Exception. Any other reply changes nothing.
                    If (response IsNot Nothing) AndAlso (response.ToLower() = "thread start") Then
                        If success Then
                            mComplete = True
                            mTransferFile.SegmentSuccess(Me)
                        ElseIf errorNo > 0 Then
                            mTransferFile.Exception = New TransferFileException(String.Format(My.Resources.TransferFileErrorDescription, errorDesc), errorNo)
                        End If
                    End If
                End If

                stream.Close()
                reader.Close()
                conn.Disconnect(True)


            Catch ex As Threading.ThreadAbortException
                'the thread was aborted, die peacefully
            Catch ex As Exception
                mTransferFile.Exception = ex
            Finally
                ' Closing again in Finally covers every exit path, including errors thrown partway
                ' through.
                If stream IsNot Nothing Then
                    stream.Close()
                End If
                If reader IsNot Nothing Then
                    reader.Close()
                End If
                If conn IsNot Nothing Then
                    conn.Disconnect(False)
                End If
            End Try
        End If
        ' Skipped after an abort because the abort is raised again; KillTransfer clears mActive
        ' itself in that case.
        mActive = False
    End Sub


    Public ReadOnly Property MD5() As String
        Get
            Return "..."
        End Get
    End Property

End Class
