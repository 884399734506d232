Imports System.Net
Imports System.Threading
Imports System.Io
Imports System.Web.HttpUtility
''' <summary>
''' One download. Segments fill a temporary ".part" file, which is renamed on completion.
''' NonSerialized fields are rebuilt on first use after loading.
''' </summary>
<Serializable()> Public Class DownloadFile
  Inherits TransferFile

    Private mResponseContentSize As Long
    Private mResponseSupportsRange As Boolean
    Private mResponseETag As String
    Private mSourceURI As Uri
    Private mFinalFolder As String
    Private mFinalFilename As String
    Private mTempFilename As String
    ''' <summary>
    ''' LoadNew sets this False when the caller names the file, so a server-supplied
    ''' Content-Disposition name is then ignored.
    ''' </summary>
    Private mAutoFilename As Boolean = True 'Determines wether the filename is automatically returned by the server and should be replaced
    Private mCookies As CookieContainer

    <NonSerialized()> Private mServicePoint As ServicePoint
    <NonSerialized()> Private mFileInfo As FileInfo
    <NonSerialized()> Private mFileStream As FileStream
    <NonSerialized()> Private mBinaryWriter As BinaryWriter
    <NonSerialized()> Private mFileMutex As New Mutex

    Public Sub New(ByRef transferManager As TransferManager)
      MyBase.New(transferManager)
      ' A FileLength of 0 marks a new, un-negotiated file. WriteToFile and PadFile treat 0 and
      ' below as an unknown length.
      mFileLength = 0 'Needed to know if new file
        mResponseSupportsRange = False 'assume not
    End Sub

    '/// <summary>
    '/// Get the ServicePoint object used for this request.
    '/// </summary>
    '/// <remarks>
    '/// Links a ServicePoint to current file transfer. Determined from link.
    '/// </remarks>
    Public ReadOnly Property ServicePoint() As System.Net.ServicePoint
      Get
        If mServicePoint Is Nothing Then
          ' For a relative source URI this stays Nothing.
          If mSourceURI.IsAbsoluteUri Then
            mServicePoint = ServicePointManager.FindServicePoint(mSourceURI)
            mServicePoint.ConnectionLimit = mTransferManager.SegmentCount
          End If
        End If
        Return mServicePoint
      End Get
    End Property

    Public Sub LoadNew(ByVal sourceURI As Uri, Optional ByVal sourceCookies As CookieCollection = Nothing, _
                       Optional ByVal folder As String = Nothing, Optional ByVal filename As String = Nothing)
      mSourceURI = sourceURI

      If folder = Nothing Then 'get default folder
        folder = CType(mTransferManager, DownloadManager).DownloadFolder
      End If

      If filename = Nothing Then 'create filename from URL
        filename = mSourceURI.LocalPath
        ' Takes the last path part, so "/files/a.zip" gives "a.zip" and "/dl/" gives an empty
        ' name, which becomes the default name.
        filename = filename.Substring(Math.Max(filename.LastIndexOf("\"), filename.LastIndexOf("/")) + 1)
        If filename = Nothing Then
          filename = My.Resources.DefaultFilename
        End If
        mAutoFilename = True
      Else
        mAutoFilename = False
        mName = filename 'If user specified a name (no-autoname) then use this name as the display name
      End If

      mFinalFolder = CleanFolderName(folder)
      mFinalFilename = folder & "\" & CleanFileName(filename)
      mTempFilename = Nothing
      If mAutoFilename Then mName = sourceURI.AbsoluteUri
      mCookies = New CookieContainer 'Create new cookie container
      If sourceCookies IsNot Nothing Then
        'Add source cookies
        mCookies.Add(sourceCookies)
      End If
      ' The check comes after the fields are set. Throwing here makes CreateDownload skip this
      ' URL.
      If Not Directory.Exists(folder) Then
        Throw New DirectoryNotFoundException()
      End If
    End Sub

    Public Function GetFreeFilename(ByVal filename As String) As String
      'Get a filename that does not exist on the drive
      Dim temppath As String
      Dim tempfilename As String
      Dim exts As String
      Dim count As Integer

      ' For "C:\d\a.b.zip" the result is path "C:\d\", base "a_b" and extension "zip", tried as
      ' a_b.zip, then a_b(1).zip, and so on. A leading dot is not an extension, so ".cfg" becomes
      ' "_cfg".
      temppath = filename.Substring(0, Math.Max(filename.LastIndexOf("\"), filename.LastIndexOf("/")) + 1)
      tempfilename = filename.Substring(Math.Max(filename.LastIndexOf("\"), filename.LastIndexOf("/")) + 1)

      exts = "" 'no default extension on failure
      'replace characters that can effect extension retrival
      tempfilename = tempfilename.Replace("=", "_")
      tempfilename = tempfilename.Replace("?", "_")
      tempfilename = tempfilename.Replace("&", "_")
      If tempfilename.LastIndexOf(".") > 0 Then
        exts = tempfilename.Substring(tempfilename.LastIndexOf(".") + 1)
        tempfilename = tempfilename.Substring(0, tempfilename.LastIndexOf("."))
      End If
      tempfilename = CleanFileName(tempfilename.Replace(".", "_"))

      count = 0
      Dim file As String = ""

      Do 'increment while loop until the file found that does not exist.
        file = temppath & tempfilename
        If count > 0 Then
          file = file & "(" & count & ")"
        End If
        If exts <> "" Then
          file = file & "." & exts
        End If
        count = count + 1
      Loop While IO.File.Exists(file)

      Return file
    End Function


  Public Overrides Sub DrawGrid()
    MyBase.DrawGrid()
    If mControl IsNot Nothing Then
      mControl.TransferType = TransferFile.TransferTypes.Download
    End If
  End Sub

  Public Overrides Sub SyncroniseTransfer()
    If Not IO.File.Exists(mTempFilename) Then
      Exception = New FileNotFoundException(String.Format(My.Resources.TransferFileErrorNotExist, mTempFilename))
    Else
      If SegmentsComplete Then
        CompleteTransfer()
      Else
        mStatus = FileStatus.Transferring
      End If
    End If

    mSynchronised = True
  End Sub

  'Negotiates on the size of the transfer based on start of file
  Public Overrides Sub NegotiateTransfer()
    ' The test segment starts at offset 0 and reads headers that decide size, name and range
    ' support.
    Dim segment As New DownloadSegment(Me, 0, My.Settings.UploadFileFirstSegmentSize, True)
    Try
      ' FileMutex is held through all of negotiation, so any write by the test segment waits until
      ' the temp name is chosen.
      FileMutex.WaitOne()
      Dim filename As String
      segment.StartTransfer()
      ' Polls every 100 ms until headers are parsed or the segment has ended.
      Do
        Thread.Sleep(100)
      Loop Until segment.ResponseHeadersRecieved OrElse Not segment.Active
      If (segment.ResponseHeadersRecieved OrElse segment.Complete) Then
        'Headers recieved
        mResponseETag = segment.ResponseETag
        mResponseSupportsRange = segment.ResponseSupportsRange
        mResponseContentSize = segment.ResponseContentSize
        ' This is -1 when the server gave no size.
        mFileLength = mResponseContentSize
        filename = segment.ResponseFilename

        If mAutoFilename AndAlso filename IsNot Nothing Then
          filename = CleanFileName(filename)
          If filename <> "" Then
            mFinalFilename = Path.Combine(mFinalFolder, filename)
            mName = filename 'set the display name to the filename
          End If
        End If

          Dim mtxFileName As Mutex = CType(mTransferManager, DownloadManager).FileNameMutex
          Try
            mtxFileName.WaitOne()
            ' The manager-wide FileNameMutex serialises name choice across files. With ".part"
            ' appended, "x.zip" becomes "x_zip.part".
            mTempFilename = GetFreeFilename(mFinalFilename & ".part")
          Catch ex As Exception
            Exception = ex
          Finally
            mtxFileName.ReleaseMutex()
          End Try

          ' Any exception already recorded on this file, including one from the test segment,
          ' fails negotiation.
          If Exception IsNot Nothing Then
            mStatus = FileStatus.Failed
            mUpdateNeeded = True
            segment.KillTransfer()
          Else
            If FileLength > 0 Then
              PadFile(FileLength)
            Else
              PadFile(0)
            End If
            If Not mResponseSupportsRange Then
              'If this server does not support download ranges we only want 1 segment allowed
              SegmentCount = 1
            End If
            mUpdateNeeded = True
            ' The test segment is kept as the file's first segment, so its bytes count toward the
            ' transfer.
            mSegments.Add(segment)
          End If

          ' Set even on failure, so negotiation is not retried.
          mNegotiated = True
          mSynchronised = True
        End If
      Catch Ex As Exception
        Exception = Ex
      Finally
        FileMutex.ReleaseMutex()
      End Try
    End Sub

    Public Overrides Sub StopTransfer()
      MyBase.StopTransfer()
      ' Releases the file handle. BinaryWriter reopens the file when it is next needed.
      If mFileStream IsNot Nothing Then mFileStream.Close()
    End Sub

    Public Overrides Sub KillTransfer()
      MyBase.KillTransfer()
      If mFileStream IsNot Nothing Then mFileStream.Close()
    End Sub

    Public Overrides Sub Cleanup()
      'remove file
      If mTempFilename IsNot Nothing Then
        Try
          FileMutex.WaitOne()
          Dim fi As New FileInfo(mTempFilename)
          If fi.Exists Then
            fi.Delete()
          End If
        Finally
          FileMutex.ReleaseMutex()
        End Try
      End If
    End Sub

    Public Overrides Sub CompleteTransfer()
      'Rename file to acutal filename
      'Close the temp filestream
      Dim mtxFileName As Mutex = CType(mTransferManager, DownloadManager).FileNameMutex
      Try
        mtxFileName.WaitOne()
        ' The final name is chosen again at completion, so a file created there meanwhile leads to
        ' a "(n)" suffix.
        mFinalFilename = GetFreeFilename(mFinalFilename) 'May be done twice, but will have moved on a step to choose different name
      Finally
        mtxFileName.ReleaseMutex()
      End Try
      Try
        FileMutex.WaitOne()
        ' The temp file must be closed before File.Move can rename it.
        If mBinaryWriter IsNot Nothing Then BinaryWriter.Close()
        File.Move(mTempFilename, mFinalFilename) 'move to final filename
        mStatus = FileStatus.Complete
        ' The Complete status is persisted at once.
        mTransferManager.SaveFiles(True)
      Catch ex As Exception
        mException = ex
        mStatus = FileStatus.Failed
      Finally
        FileMutex.ReleaseMutex()
        mUpdateNeeded = True
        If mFileStream IsNot Nothing Then mFileStream.Close()
      End Try
    End Sub


    Public Sub WriteToFile(ByRef bytes() As Byte, Optional ByVal offset As Long = 0, _
                           Optional ByVal size As Long = 0)

      ' Clamps writes to the known length. With FileLength 1000, offset 900 and size 200, only 100
      ' bytes are written.
      If (FileLength > 0) Then
        'Dont write over the predefined Filelength (if exists)
        If (size + offset) > FileLength Then
          size = FileLength - offset
        End If
      End If

      If size <= 0 Then Exit Sub
      FileMutex.WaitOne()
      Try
        BinaryWriter.BaseStream.Seek(offset, SeekOrigin.Begin)
        BinaryWriter.Write(bytes, 0, CType(size, Integer))
      Catch ex As Exception
        ' The segment fails rather than count bytes the file does not hold.
        Throw
      Finally
        FileMutex.ReleaseMutex()
      End Try
    End Sub

    ''' <summary>
    ''' Appends zero bytes from the current end until the file holds size bytes, under FileMutex.
    ''' </summary>
    Public Sub PadFile(ByVal size As Long)
      If size < 1 Then Exit Sub
      FileMutex.WaitOne()
      Try
        With BinaryWriter
          Dim totlen As Long
          Dim ilen, length As Long
          .Seek(0, SeekOrigin.End)
          totlen = size - .BaseStream.Length


          ilen = 0
          length = 65536

          Dim buffer(length - 1) As Byte
          Do
            ' Once half is written the rest goes in one block. For 100000 bytes that is 65536 then
            ' 34464.
            If (2 * ilen) >= totlen Then
              length = totlen - ilen
              ReDim buffer(length - 1)
            End If
            .Write(buffer) 'pad the file
            ilen += length
          Loop Until (ilen >= totlen)
          ' Closing ends the stream too. BinaryWriter sees CanWrite False and reopens on the next
          ' write.
          .Close()
        End With
      Catch ex As Exception
      Finally
        FileMutex.ReleaseMutex()
      End Try
    End Sub

  Public Overrides Sub GoToFile()
    Dim fi As FileInfo = New FileInfo(mFinalFilename)
    If Status = FileStatus.Complete Then
      If fi.Exists Then
        Try
          Shell.ForceOpen(fi.FullName)
        Catch ex As Exception
          Dialog.ShowError(String.Format(My.Resources.TransferFileGotoError, fi.FullName, ex.Message), CustomDialog.CustomDialogStyle.OK, My.Forms.MainForm, Nothing)
        End Try
      Else
        Dialog.ShowError(String.Format(My.Resources.TransferFileGotoError, fi.FullName, My.Resources.FileDoesNotExist), CustomDialog.CustomDialogStyle.OK, My.Forms.MainForm, Nothing)
      End If
    End If
  End Sub

  Public Sub GoToFolder()
    ' The folder is taken from the final name, set when the download is made; the temp name lies
    ' in the same folder but is only chosen at negotiation.
    Dim fi As FileInfo = New FileInfo(mFinalFilename)
    If fi.Directory.Exists Then
      Try
        Shell.OpenFolder(fi.Directory.FullName)
      Catch ex As Exception
      End Try
    End If
  End Sub

  Public Overrides Function GetTransferSegment(ByRef file As TransferFile, ByVal offset As Long, ByVal bytes As Long) As TransferSegment
    Return New DownloadSegment(file, offset, bytes)
  End Function

  Public Property SourceURI() As Uri
    Get
      Return mSourceURI
    End Get
    Set(ByVal Value As Uri)
      mSourceURI = Value
    End Set
  End Property

  Public ReadOnly Property DownloadURI() As Uri
    Get
      If Main.user IsNot Nothing AndAlso Main.user.Premium Then
        Try
          ' Only hosts ending in DownloadProcessHost go through the processing URL with the user's
          ' credentials. Other hosts, non-premium users and formatting failures use SourceURI.
          If Right(mSourceURI.Host, My.Resources.DownloadProcessHost.Length) = My.Resources.DownloadProcessHost Then
            Return New System.Uri(String.Format(My.Resources.DownloadProcessURL, _
                                   Main.user.UserName, Main.user.PassKey, Main.user.TimeStamp, _
                                   UrlEncode(mSourceURI.AbsoluteUri), UrlEncode(Main.user.Password)))
          End If
        Catch ex As Exception
        End Try
      End If
      Return SourceURI
    End Get
  End Property

  Protected Overrides Function StartSegment() As Boolean
    ' A segment is not started while this host's connections are at their limit. False means try
    ' again later.
    If ServicePoint.CurrentConnections >= ServicePoint.ConnectionLimit Then
      Return False 'Can't start because no available connection
    Else
      Return MyBase.StartSegment()
    End If
  End Function

  Public ReadOnly Property BinaryWriter() As BinaryWriter
    Get
      ' Reopens when there is no stream (after loading) or it is closed (after padding, stop or
      ' kill). A FileNotFoundException is recorded on the file, and Nothing may be returned.
      If mFileStream Is Nothing OrElse Not mFileStream.CanWrite Then
        Try
          mFileStream = New FileStream(mTempFilename, FileMode.OpenOrCreate)
          mBinaryWriter = New BinaryWriter(mFileStream)
        Catch ex As FileNotFoundException
          Exception = ex
        End Try
      End If
      Return mBinaryWriter
    End Get
  End Property

  Private ReadOnly Property FileMutex() As Mutex
    Get
      If mFileMutex Is Nothing Then
        mFileMutex = New Mutex
      End If
      Return mFileMutex
    End Get
  End Property

  Public ReadOnly Property SavedName() As String
    Get
      'Returns the name of the saved file, even after this file has been completed
      Return mFinalFilename
    End Get
  End Property

  Public ReadOnly Property Cookies() As CookieContainer
    Get
      Return mCookies
    End Get
  End Property

  Public Overrides ReadOnly Property CanResume() As Boolean
    Get
      ' Before negotiation a download counts as resumable. Afterwards it is resumable only if the
      ' server answered 206 with a total size.
      If Not mNegotiated Then
        Return True
      Else
        Return mResponseSupportsRange 'File can only be resumable if supports range
      End If
    End Get
  End Property


End Class
