Imports System.Net.Sockets
Imports System.IO
Imports System.Text.RegularExpressions

<Serializable()> Public Class UploadFile
    Inherits TransferFile

    'upload specific properties
    Protected mFileName As String
    ''' <summary>
    ''' File-ID and Passkey come from the File Start reply and are sent with every later status and
    ''' thread request.
    ''' </summary>
    Protected mFileID As String
    Protected mPassKey As String
    Protected mMD5 As String

    Protected mFileInfo As FileInfo
    ''' <summary>
    ''' Set only when a status reply says the upload is complete.
    ''' </summary>
    Protected mURL As String

    ''' <summary>
    ''' Taken from the Server-Addr reply. When it has no ":port" part, mServerPort keeps its
    ''' previous value (0 for a new upload).
    ''' </summary>
    Protected mServerAddress As String
    Protected mServerPort As Integer

    Protected mDescription As String
    Protected mUserName As String
    Protected mFolderID As Long

    ''' <summary>
    ''' May be Nothing; the Recipients property replaces it with an empty list on first read.
    ''' </summary>
    Protected mRecipients As ArrayList

    ''' <summary>
    ''' A new upload of fileName, shown as name (the file's own name when none is given). A file
    ''' that does not exist throws, so CreateUpload can offer to retry.
    ''' </summary>
    Public Sub New(ByRef transferManager As TransferManager, ByVal fileName As String, ByVal name As String, _
                   ByVal description As String, ByVal recipients As ArrayList, ByVal folderID As Long)
        MyBase.New(transferManager)
        mFileInfo = New FileInfo(fileName)
        If Not mFileInfo.Exists Then
            Throw New FileNotFoundException(String.Format(My.Resources.TransferFileErrorNotExist, fileName), fileName)
        End If
        ' Full path is stored, so later changes to the working directory do not change which file
        ' is read.
        mFileName = mFileInfo.FullName
        ' A name of only spaces counts as missing too.
        If name Is Nothing OrElse name.Trim() = "" Then name = mFileInfo.Name
        mName = name
        ' Length is fixed here. It is sent as Size and limits segment ranges in the
        ' TransferSegment constructor.
        mFileLength = mFileInfo.Length
        mDescription = description
        mRecipients = recipients
        mFolderID = folderID
    End Sub

    ''' <summary>
    ''' Tries to reconnect the existing connection first. If that throws or leaves it disconnected,
    ''' the old one is closed forcibly and a new one to ServerAddress:ServerPort replaces it. An
    ''' error from that second Connect is not caught here.
    ''' </summary>
    Private Function GetConnection() As SocketConnection

        Try
            If mSocketConnection IsNot Nothing Then
                mSocketConnection.Connect()
            End If
        Catch ex As Exception
        Finally
            If mSocketConnection Is Nothing OrElse Not mSocketConnection.Connected Then
                If mSocketConnection IsNot Nothing Then mSocketConnection.Disconnect(True)
                mSocketConnection = New SocketConnection(mServerAddress, mServerPort)
                mSocketConnection.Connect()
            End If

        End Try
        Return mSocketConnection
    End Function

    ''' <summary>
    ''' A FileInfo read back from the saved queue is refreshed, so Exists looks at the disk again.
    ''' </summary>
    Public Overrides Sub Loaded()
        MyBase.Loaded()
        mFileInfo.Refresh()
    End Sub

    Public Overrides Sub DrawGrid()
        MyBase.DrawGrid()
        If mControl IsNot Nothing Then
            ' Marks the grid row as an upload once the base has drawn it.
            mControl.TransferType = TransferFile.TransferTypes.Upload
        End If
    End Sub

    ''' <summary>
    ''' Asks the per-file server for a File Status. There are three outcomes: complete, which builds
    ''' the URL; a reported error, which becomes Exception; or still in progress, which rebuilds the
    ''' segment list from the server's threads. Any thrown exception is also stored in Exception
    ''' rather than raised.
    ''' </summary>
    Public Overrides Sub SyncroniseTransfer()
        Try
            If (Not FileInfo.Exists) Then
                ' The message is formatted with the file's folder, not its full path.
                Throw New TransferFileException(String.Format(My.Resources.TransferFileErrorNotExist, FileInfo.Directory.FullName))
            End If

            Dim conn As SocketConnection = GetConnection()

            'send required login information
            conn.SendLine("Request", "File Status")
            conn.SendLine("File-ID", mFileID)
            conn.SendLine("Passkey", mPassKey)

            conn.SendDone()

            'recieve all data
            conn.ReadAll()

            ' Response must equal "file status" ignoring case; otherwise only Exception is set and
            ' mSynchronised stays unchanged.
            If (conn.ReadLineString("Response") IsNot Nothing) AndAlso (conn.ReadLineString("Response").ToLower() = "file status") Then


                Dim complete As Boolean = conn.ReadLineBoolean("Complete")
                Dim hash As String = conn.ReadLineString("Hash")
                Dim serverFileName As String = conn.ReadLineString("Filename")
                Dim threads As ArrayList = conn.ReadLineArray("Threads")

                Dim errorDesc As String = conn.ReadLineString("Error-Desc")
                Dim errorNo As Long = conn.ReadLineLong("Error-No")

                If complete Then
                    ' Replaces each run of characters other than ASCII letters, digits and "-"
                    ' with one "_". Example: "My Photo (1).jpg" becomes "My_Photo_1_jpg".
                    Dim badChars As New Text.RegularExpressions.Regex("[^a-z0-9\-]+", RegexOptions.IgnoreCase)
                    Dim tempFileName As String = serverFileName
                    ' Falls back to the display name when the server sends no file name.
                    If tempFileName Is Nothing OrElse tempFileName.Length = 0 Then
                        tempFileName = Name
                    End If
                    ' The UploadFileURL setting receives the hash as {0} and the cleaned name as
                    ' {1}.
                    mURL = String.Format(My.Settings.UploadFileURL, hash, badChars.Replace(tempFileName, "_"))
                    mUpdateNeeded = True
                    CompleteTransfer()
                ElseIf errorNo > 0 Then
                    Exception = New TransferFileException(String.Format(My.Resources.TransferFileErrorDescription, errorDesc), errorNo)
                Else

                    Try

                        ' Running UploadSegments are asked to stop before the list is emptied.
                        ' StopTransfer does not wait, so their threads end after their current
                        ' chunk.
                        If ActiveSegments > 0 Then
                            For i As Integer = 0 To mSegments.Count - 1
                                If TypeOf mSegments(i) Is UploadSegment Then DirectCast(mSegments(i), UploadSegment).StopTransfer()
                            Next
                        End If

                    Catch ex As Exception
                    End Try

                    mSegments.Clear()

                    ' Each server thread entry must carry both "offset" and "received"; entries
                    ' missing either are skipped, not turned into segments.
                    For Each thread As Hashtable In threads
                        If (thread("offset") IsNot Nothing) And (thread("received") IsNot Nothing) Then
                            Dim segment As New TransferSegmentProxy()
                            ' Each proxy records where the server's part starts and how much it
                            ' already holds, for display and for sorting by
                            ' TransferSegmentOffsetComparer.
                            segment.Offset = CLng(thread("offset"))
                            segment.BytesTransferred = CLng(thread("received"))
                            segment.Complete = False
                            mSegments.Add(segment)
                        End If
                    Next

                    mStatus = TransferFile.FileStatus.Transferring

                End If

                ' Set for the complete, error and resumed outcomes alike.
                mSynchronised = True

            Else
                'server did not respond correctly
                Exception = New TransferFileException(My.Resources.UploadErrorUnexpectedResponse)
            End If

            conn.Disconnect(False)


        Catch ex As Exception
            Exception = ex
        End Try

    End Sub

    ''' <summary>
    ''' Starts a new upload with the main server from the settings, not the per-file server. On
    ''' success it stores the File-ID, Passkey and the per-file server that later requests go to.
    ''' </summary>
    Public Overrides Sub NegotiateTransfer()

        Dim conn As New SocketConnection(My.Settings.UploadServerAddress, My.Settings.UploadServerPort)
        Try

            Dim arrFields As String() = New String() {"Email"}

            conn.SendLine("Request", "File Start")

            ' Credentials go only when the user is signed in; otherwise the upload is anonymous.
            If Main.user.Authenticated Then
                conn.SendLine("Username", Main.user.UserName)
                conn.SendLine("Password", Main.user.Password)
            End If

            conn.SendLine("Filename", Name)
            conn.SendLine("Description", Description)
            ' Recipients are sent with the field list {"Email"}.
            conn.SendLine("Recipients", Recipients.ToArray(), arrFields)
            conn.SendLine("Size", FileLength.ToString())
            conn.SendLine("Folder-ID", FolderID.ToString())

            conn.SendDone()
            conn.ReadAll()

            Dim response As String = conn.ReadLineString("Response")

            ' In Visual Basic a string compared with Nothing treats it as "", so an empty Response
            ' also fails this check.
            If (response <> Nothing) AndAlso (response.ToLower() = "file start") Then
                Dim success As Boolean = conn.ReadLineBoolean("Success")
                Dim errorDesc As String = conn.ReadLineString("Error-Desc")
                Dim errorNo As Long = conn.ReadLineLong("Error-No")
                Dim serverAddr As String = conn.ReadLineString("Server-Addr")
                Dim newFileID As String = conn.ReadLineString("File-ID")
                Dim newPassKey As String = conn.ReadLineString("Passkey")

                If success Then
                    mNegotiated = True
                    mSynchronised = True
                    mFileID = newFileID
                    mPassKey = newPassKey

                    ' "host:8080" yields address "host" and port 8080. A port that is not numeric
                    ' makes CInt throw, which ends in the Catch below.
                    Dim addressParts As String() = serverAddr.Split(":"c)
                    If addressParts.Length > 1 Then
                        mServerAddress = addressParts(0)
                        mServerPort = CInt(addressParts(1))
                    Else
                        mServerAddress = serverAddr
                    End If

                    mStatus = TransferFile.FileStatus.Transferring

                    ' check if the user supplied a name/password
                    If Main.user IsNot Nothing And Main.user.Authenticated Then

                        ' Recorded only for signed-in users; Message shows the anonymous text when
                        ' this stays Nothing.
                        mUserName = Main.user.UserName

                    End If


                ElseIf errorNo > 0 Then

                    'there was an expected error
                    Exception = New TransferFileException(String.Format(My.Resources.TransferFileErrorDescription, errorDesc), errorNo)

                End If

            End If

            conn.Disconnect(False)

        Catch ex As Exception
            'unexpected error
            Exception = ex
            ' On an error the connection is closed forcibly instead of normally.
            conn.Disconnect(True)
        End Try

    End Sub


    ''' <summary>
    ''' Only marks the file complete; it sends nothing to the server.
    ''' </summary>
    Public Overrides Sub CompleteTransfer()

        mStatus = TransferFile.FileStatus.Complete

    End Sub

    ''' <summary>
    ''' Every segment built through this reads from this file's FileInfo and sends to its
    ''' ServerAddress and ServerPort.
    ''' </summary>
    Public Overrides Function GetTransferSegment(ByRef file As TransferFile, ByVal offset As Long, ByVal bytes As Long) As TransferSegment
        Return New UploadSegment(file, offset, bytes)
    End Function


    Public Overrides Sub GoToFile()

        ' Does nothing when the local file is gone; failures to open are shown to the user, not
        ' thrown.
        If mFileInfo.Exists Then
            Try
                Shell.ForceOpen(mFileInfo.FullName)
            Catch ex As Exception
                Dialog.ShowError(String.Format(My.Resources.TransferFileGotoError, mFileInfo.FullName, ex.Message), , MainForm)
            End Try
        End If

    End Sub

    Public Sub GoToURL()

        ' All three conditions are evaluated, since And does not short-circuit; the link opens
        ' only for a complete upload with a URL whose local file still exists.
        If mFileInfo.Exists And Status = TransferFile.FileStatus.Complete And mURL IsNot Nothing Then
            Try
                Shell.OpenLink(mURL)
            Catch ex As Exception
                Dialog.ShowError(String.Format(My.Resources.TransferFileGotoURLError, mURL, ex.Message), CustomDialog.CustomDialogStyle.OkOnly, MainForm, ex)
            End Try
        End If

    End Sub


    Public ReadOnly Property URL() As String
        Get
            Return mURL
        End Get
    End Property

    Public ReadOnly Property FileID() As String
        Get
            Return mFileID
        End Get
    End Property

    Public ReadOnly Property PassKey() As String
        Get
            Return mPassKey
        End Get
    End Property


    Public ReadOnly Property FileInfo() As FileInfo
        Get
            Return mFileInfo
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get
    End Property

    Public ReadOnly Property MD5() As String
        Get
            ' Always returns "0", whatever the file's content.
            Return "0"
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return mDescription
        End Get
    End Property

    Public ReadOnly Property Recipients() As ArrayList
        Get
            ' Created on demand so NegotiateTransfer can call Recipients.ToArray() even when the
            ' constructor received Nothing.
            If mRecipients Is Nothing Then
                mRecipients = New ArrayList()
            End If
            Return mRecipients
        End Get
    End Property

    Public ReadOnly Property FolderID() As Long
        Get
            Return mFolderID
        End Get
    End Property


    Public ReadOnly Property ServerAddress() As String
        Get
            Return mServerAddress
        End Get
    End Property

    Public ReadOnly Property ServerPort() As Integer
        Get
            Return mServerPort
        End Get
    End Property

    Public Overrides ReadOnly Property Message() As String
        Get
            ' Nothing until negotiation succeeds; after that it names the signed-in uploader or
            ' shows the anonymous text.
            If mNegotiated Then
                If mUserName Is Nothing Then
                    Return My.Resources.UploadUserAnonymous
                Else
                    Return String.Format(My.Resources.UploadUser, mUserName)
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property



End Class
