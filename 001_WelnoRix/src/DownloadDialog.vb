''' <summary>
''' Lists the addresses waiting to be downloaded and the folder they go to. OK creates the
''' downloads through the download manager. More addresses can be loaded while it is open.
''' </summary>
Public Class DownloadDialog
    Inherits Form

    Private mURLs As New ArrayList
    Private mURLList As New ListBox
    Private mFolderLabel As New Label
    Private mFolder As New TextBox
    Private mBrowse As New Button
    Private mOK As New Button
    Private mCancel As New Button

    Public Sub New()
        MyBase.New()
        Text = My.Resources.DownloadDialogTitle
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(480, 260)

        mURLList.Location = New Point(12, 12)
        mURLList.Size = New Size(456, 160)
        mURLList.HorizontalScrollbar = True
        mFolderLabel.Text = My.Resources.TransferDialogFolder
        mFolderLabel.Location = New Point(12, 186)
        mFolderLabel.AutoSize = True
        mFolder.Location = New Point(80, 183)
        mFolder.Size = New Size(294, 20)
        mFolder.Text = Main.downloadManager.DownloadFolder
        mBrowse.Text = My.Resources.TransferDialogBrowse
        mBrowse.Location = New Point(380, 181)
        mBrowse.Size = New Size(88, 24)
        mOK.Text = My.Resources.DialogOK
        mOK.Location = New Point(286, 222)
        mOK.Size = New Size(88, 26)
        mCancel.Text = My.Resources.DialogCancel
        mCancel.DialogResult = DialogResult.Cancel
        mCancel.Location = New Point(380, 222)
        mCancel.Size = New Size(88, 26)

        Controls.AddRange(New Control() {mURLList, mFolderLabel, mFolder, mBrowse, mOK, mCancel})
        AcceptButton = mOK
        CancelButton = mCancel
        AddHandler mBrowse.Click, AddressOf BrowseClick
        AddHandler mOK.Click, AddressOf OKClick
    End Sub

    ''' <summary>
    ''' Adds SavedURL items to the list, sorted by address; an address already listed is kept once.
    ''' </summary>
    Public Sub LoadURLs(ByVal urls As ArrayList)
        Dim comparer As New SavedURLComparer
        For Each url As SavedURL In urls
            Dim known As Boolean = False
            For Each other As SavedURL In mURLs
                If comparer.Compare(url, other) = 0 Then known = True
            Next
            If Not known Then mURLs.Add(url)
        Next
        mURLs.Sort(comparer)
        mURLList.Items.Clear()
        mURLList.Items.AddRange(mURLs.ToArray())
    End Sub

    Private Sub BrowseClick(ByVal sender As Object, ByVal e As EventArgs)
        Using browser As New FolderBrowserDialog
            browser.SelectedPath = mFolder.Text
            If browser.ShowDialog(Me) = DialogResult.OK Then mFolder.Text = browser.SelectedPath
        End Using
    End Sub

    ''' <summary>
    ''' Creates the downloads into the chosen folder and closes with OK.
    ''' </summary>
    Private Sub OKClick(ByVal sender As Object, ByVal e As EventArgs)
        If mURLs.Count > 0 Then
            Main.downloadManager.CreateDownload(CType(mURLs.ToArray(GetType(SavedURL)), SavedURL()), mFolder.Text)
        End If
        DialogResult = DialogResult.OK
    End Sub

End Class
