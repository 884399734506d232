' Keeps the list of download entries and creates new ones. The constructor loads the saved entries
' and settings, then limits connections for the download process host. CreateDownload builds one
' DownloadFile per URL, adds them all under the files mutex, saves the list and can start each
' one. FileNameMutex is shared with every DownloadFile, so only one of them at a time picks a free
' name on disk, both when the ".part" file is chosen and when the final name is chosen.
Imports System.Io
Imports System.Net
Imports System.Web.HttpUtility
Imports System.Threading
<Serializable()> Public Class DownloadManager
  Inherits TransferManager

  <NonSerialized()> Private mFileNameMutex As Mutex = New Mutex

  Public Sub New()
    MyBase.New()
    mDataFile = "download.dat"
    LoadFiles()
    LoadSettings()
    ' The host in DownloadProcessURL gets the same limit, SegmentCount, that
    ' DownloadFile.ServicePoint sets for each source host, so premium requests routed there are
    ' capped as well.
    Dim uri As New System.Uri(My.Resources.DownloadProcessURL)
    Dim sp As System.Net.ServicePoint = ServicePointManager.FindServicePoint(uri)
    sp.ConnectionLimit = SegmentCount
  End Sub

  Public Sub LoadSettings()
    FileSegmentCount = My.Settings.DownloadFileSegmentCount
    SegmentCount = My.Settings.DownloadSegmentCount
    TransferLimit = My.Settings.DownloadTransferLimit
  End Sub

  ''' <summary>
  ''' Overloads hides the base Update, which then runs only for a premium user.
  ''' </summary>
  Public Overloads Sub Update()
    If Main.user IsNot Nothing AndAlso Main.user.Premium Then
      'Only update when premium enabled
      MyBase.Update()
    End If
  End Sub

  'Takes a sourceURI, creates a downloadfile, adds to the manager and starts it
  Public Function CreateDownload(ByVal urls As SavedURL(), _
                                 Optional ByVal folder As String = Nothing, _
                                 Optional ByVal filename As String = Nothing, _
                                 Optional ByVal autoStart As Boolean = True) As DownloadFile()
    ' The single-URL overload always passes one element, so it never gets Nothing back from here.
    If urls.Length = 0 Then
      Return Nothing
    End If

    Dim files As New ArrayList()

    ' The same folder and filename go to every URL. If LoadNew throws (for example
    ' DirectoryNotFoundException for a missing folder), that URL is dropped without notice and is
    ' left out of the returned array.
    For Each url In urls
      Try
        Dim file As New DownloadFile(Me) 'Create new DownloadFile
        file.SegmentCount = FileSegmentCount
        file.LoadNew(url.URL, url.Cookies, folder, filename) 'Add to manager
        files.Add(file)
      Catch Ex As Exception

      End Try
    Next

    'Update Grid
    Me.GridControl.SuspendLayout()
    Try
      ' The new files are added while mFilesMutex is held, so they join the list together.
      mFilesMutex.WaitOne()
      For Each file As TransferFile In files
        Me.AddFile(file)
      Next
    Finally
      mFilesMutex.ReleaseMutex()
    End Try
    mGridControl.Update()
    Me.GridControl.ResumeLayout()

    ' The list is saved before any transfer starts, so the new entries are stored even if starting
    ' fails.
    Me.SaveFiles(True) 'Save the files

    If autoStart Then 'Force start the transfer
      Me.GridControl.SuspendLayout()
      For Each file As TransferFile In files
        file.StartTransfer()
      Next
      Me.GridControl.ResumeLayout()
    End If

    ' This can be an empty array when every URL failed. The single-URL overload then returns
    ' Nothing.
    Return files.ToArray(GetType(DownloadFile))
  End Function

  Public Function CreateDownload(ByVal sourceURI As Uri, _
                                 Optional ByVal sourceCookies As CookieCollection = Nothing, _
                                 Optional ByVal folder As String = Nothing, _
                                 Optional ByVal filename As String = Nothing, _
                                 Optional ByVal autoStart As Boolean = True) As DownloadFile

    Dim files = CreateDownload(New SavedURL() {New SavedURL(sourceURI, sourceCookies)}, folder, filename, autoStart)
    If files.Length > 0 Then
      Return files(0)
    End If
    Return Nothing
  End Function

  Public Property DownloadFolder() As String
    Get
      ' An unset folder falls back to the Desktop, and that path is written back to the setting.
      If My.Settings.DownloadFolder = Nothing Then
        My.Settings.DownloadFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
      End If
      Return My.Settings.DownloadFolder
    End Get
    Set(ByVal Value As String)
      My.Settings.DownloadFolder = Value
    End Set
  End Property

  Public Overrides Sub GridContextDetailsClick(ByVal sender As Object, ByVal e As System.EventArgs)
    'Retrieve selected file and show the results
    Dim files As ArrayList = Me.SelectedFiles
    Dim result As String = Nothing

    For Each file As DownloadFile In files
      result += file.Name & " - "
      If file.Status = TransferFile.FileStatus.Complete Then
        result += My.Resources.TransferComplete & vbCrLf
        result += file.SavedName & vbCrLf
      ElseIf file.Status = TransferFile.FileStatus.Failed Or file.Status = TransferFile.FileStatus.Killed Then
        result += My.Resources.TransferFailed & vbCrLf
      Else
        result += My.Resources.TransferIncomplete & vbCrLf
      End If
      result += vbCrLf
    Next
    Main.ShowLog(result, MainForm)
  End Sub

  Public ReadOnly Property FileNameMutex() As Mutex
    Get
      ' The field is NonSerialized, so after deserialization it is Nothing and is created here on
      ' first use.
      If mFileNameMutex Is Nothing Then
        mFileNameMutex = New Mutex()
      End If
      Return mFileNameMutex
    End Get
  End Property

End Class
