''' <summary>
''' Asks for the file to upload, its name and description, who is e-mailed its address (one
''' address a line, or separated by commas) and, for a logged-in user, the folder. OK hands the
''' upload to the upload manager.
''' </summary>
Public Class UploadDialog
    Inherits Form

    Private mFile As New TextBox
    Private mBrowse As New Button
    Private mName As New TextBox
    Private mDescription As New TextBox
    Private mRecipients As New TextBox
    Private mFolder As New ComboBox
    Private mOK As New Button
    Private mCancel As New Button
    ''' <summary>
    ''' Starts empty, so pressing OK before any file is chosen passes an empty array to
    ''' CreateUpload.
    ''' </summary>
    Private mFileNames() As String = New String() {}

    Public Sub New()
        MyBase.New()
        Text = My.Resources.UploadDialogTitle
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(480, 290)

        ' Single-line rows are 32 px apart. The two multiline boxes are 50 px high, so the row
        ' after each of them is placed 58 px lower.
        AddRow(My.Resources.TransferDialogFile, mFile, 12, 294)
        mBrowse.Text = My.Resources.TransferDialogBrowse
        mBrowse.Location = New Point(400, 10)
        mBrowse.Size = New Size(68, 24)
        AddRow(My.Resources.TransferDialogName, mName, 44, 368)
        AddRow(My.Resources.TransferDialogDescription, mDescription, 76, 368)
        mDescription.Multiline = True
        mDescription.Height = 50
        AddRow(My.Resources.TransferDialogRecipients, mRecipients, 134, 368)
        mRecipients.Multiline = True
        mRecipients.Height = 50
        AddRow(My.Resources.TransferDialogFolder, mFolder, 192, 368)
        mFolder.DropDownStyle = ComboBoxStyle.DropDownList

        mOK.Text = My.Resources.DialogOK
        mOK.Location = New Point(286, 252)
        mOK.Size = New Size(88, 26)
        mCancel.Text = My.Resources.DialogCancel
        mCancel.DialogResult = DialogResult.Cancel
        mCancel.Location = New Point(380, 252)
        mCancel.Size = New Size(88, 26)
        Controls.AddRange(New Control() {mBrowse, mOK, mCancel})
        AcceptButton = mOK
        CancelButton = mCancel
        AddHandler mBrowse.Click, AddressOf BrowseClick
        AddHandler mOK.Click, AddressOf OKClick
        ' BrowseClick sets mFile.Text before it assigns mFileNames, so this handler first stores
        ' the joined text as one name. BrowseClick then overwrites that with the real array, and
        ' that order must be kept.
        AddHandler mFile.TextChanged, AddressOf FileTextChanged

        ' Folders come from the signed-in user's folder table; without one the upload goes to 0.
        mFolder.Items.Add(New DictionaryEntry("", 0L))
        If Main.user IsNot Nothing AndAlso Main.user.Authenticated AndAlso Main.user.Folders IsNot Nothing Then
            For Each folder As Hashtable In Main.user.Folders
                ' Each folder is a Hashtable read by its "name" and "id" keys, and the ID is
                ' converted to Long to match the default entry's 0L.
                mFolder.Items.Add(New DictionaryEntry(folder("name"), CLng(folder("id"))))
            Next
        End If
        ' The combo shows each entry's Key, the folder name, while OKClick reads its Value.
        mFolder.DisplayMember = "Key"
        mFolder.SelectedIndex = 0
    End Sub

    Private Sub AddRow(ByVal caption As String, ByVal field As Control, ByVal top As Integer, ByVal width As Integer)
        Dim label As New Label
        label.Text = caption
        label.Location = New Point(12, top + 3)
        label.AutoSize = True
        field.Location = New Point(100, top)
        field.Width = width
        Controls.Add(label)
        Controls.Add(field)
    End Sub

    ''' <summary>
    ''' Setting the text raises FileTextChanged, which also fills in the name box.
    ''' </summary>
    Public Sub LoadFile(ByVal file As IO.FileInfo)
        mFile.Text = file.FullName
    End Sub

    Private Sub FileTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        mFileNames = New String() {mFile.Text}
        mName.Text = IO.Path.GetFileName(mFile.Text)
    End Sub

    Private Sub BrowseClick(ByVal sender As Object, ByVal e As EventArgs)
        Using browser As New OpenFileDialog
            browser.Multiselect = True
            If browser.ShowDialog(Me) = DialogResult.OK Then
                mFile.Text = String.Join(", ", browser.FileNames)
                mFileNames = browser.FileNames
                If mFileNames.Length > 1 Then mName.Text = Nothing
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Hands the file(s) to the upload manager and closes with OK. A name is only passed for a
    ''' single file, so several files keep their own names.
    ''' </summary>
    Private Sub OKClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim recipients As New ArrayList
        ' Blank pieces left between CR and LF are dropped by RemoveEmptyEntries, and pieces that
        ' are only spaces by the Trim test. For example, "a@x, b@y" followed by two line breaks
        ' gives a@x and b@y.
        For Each address As String In mRecipients.Text.Split(New Char() {","c, ";"c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            If address.Trim() <> "" Then recipients.Add(address.Trim())
        Next
        Dim name As String = Nothing
        If mFileNames.Length = 1 AndAlso mName.Text.Trim() <> "" Then name = mName.Text.Trim()
        Dim folderID As Long = CLng(CType(mFolder.SelectedItem, DictionaryEntry).Value)

        Main.uploadManager.CreateUpload(mFileNames, name, mDescription.Text, recipients, folderID)
        ' Setting DialogResult closes the modal dialog with OK.
        DialogResult = DialogResult.OK
    End Sub

End Class
