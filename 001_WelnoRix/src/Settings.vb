''' <summary>
''' The Settings tab. A control named chkS…, txtS…, trkS…, radS… (or chk… for the browser boxes)
''' stands for the My.Settings value of the same name; a text box that only shows a slider's value
''' is left to its slider. Transfer-limit sliders stand for 2^v KB/s, and their Maximum for no
''' limit (-1).
''' </summary>
Module Settings

    ''' <summary>
    ''' True once a control differs from its setting; ShowSettings and SaveSettings clear it.
    ''' </summary>
    Public SettingsChanged As Boolean = False

    Private mShowing As Boolean = False

#Region " Controls "

    ''' <summary>
    ''' The setting a control stands for, or Nothing when there is no such setting.
    ''' </summary>
    Private Function SettingName(ByVal control As Control) As String
        Dim name As String = Nothing
        For Each prefix As String In New String() {"chkS", "txtS", "trkS", "radS", "chk"}
            If control.Name.StartsWith(prefix) Then
                name = control.Name.Substring(prefix.Length)
                Exit For
            End If
        Next
        If name Is Nothing OrElse My.Settings.Properties(name) Is Nothing Then Return Nothing
        Return name
    End Function

    ''' <summary>
    ''' Every setting control of the Settings tab, keyed by its setting name.
    ''' </summary>
    Private Function SettingControls() As Hashtable
        Dim result As New Hashtable
        AddSettingControls(My.Forms.MainForm.pnlSubSettings, result)
        Return result
    End Function

    Private Sub AddSettingControls(ByVal parent As Control, ByVal result As Hashtable)
        For Each control As Control In parent.Controls
            Dim name As String = SettingName(control)
            If name IsNot Nothing AndAlso Not (TypeOf control Is TextBox AndAlso TypeOf result(name) Is TrackBar) Then
                result(name) = control
            End If
            AddSettingControls(control, result)
        Next
    End Sub

    Private Function ControlValue(ByVal control As Control, ByVal name As String) As Object
        If TypeOf control Is CheckBox Then Return CType(control, CheckBox).Checked
        If TypeOf control Is RadioButton Then Return CType(control, RadioButton).Checked
        If TypeOf control Is TrackBar Then
            Dim slider As TrackBar = CType(control, TrackBar)
            If name.EndsWith("TransferLimit") Then
                If slider.Value = slider.Maximum Then Return -1L
                Return CLng(Math.Pow(2, slider.Value) * 1024)
            End If
            Return slider.Value
        End If
        Return control.Text
    End Function

    Private Sub ShowValue(ByVal control As Control, ByVal name As String, ByVal value As Object)
        If TypeOf control Is CheckBox Then
            CType(control, CheckBox).Checked = CBool(value)
        ElseIf TypeOf control Is RadioButton Then
            CType(control, RadioButton).Checked = CBool(value)
            ' Unticking one of a pair of options ticks the other.
            If Not CBool(value) Then
                For Each other As Control In control.Parent.Controls
                    If TypeOf other Is RadioButton AndAlso other IsNot control Then CType(other, RadioButton).Checked = True
                Next
            End If
        ElseIf TypeOf control Is TrackBar Then
            Dim slider As TrackBar = CType(control, TrackBar)
            Dim position As Integer
            If name.EndsWith("TransferLimit") Then
                If CLng(value) < 0 Then
                    position = slider.Maximum
                Else
                    position = Math.Min(slider.Maximum - 1, CInt(Math.Round(Math.Log(Math.Max(1, CLng(value) / 1024), 2))))
                End If
            Else
                position = CInt(value)
            End If
            slider.Value = Math.Max(slider.Minimum, Math.Min(slider.Maximum, position))
        Else
            control.Text = CStr(value)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Marks the Save button through MainForm.ControlCheckSettings whenever a setting control
    ''' changes, then shows the first category with the stored values.
    ''' </summary>
    Public Sub InitSettingControls()
        Dim form As MainForm = My.Forms.MainForm
        For Each control As Control In SettingControls().Values
            If TypeOf control Is CheckBox Then
                AddHandler CType(control, CheckBox).CheckedChanged, AddressOf form.ControlCheckSettings
            ElseIf TypeOf control Is RadioButton Then
                AddHandler CType(control, RadioButton).CheckedChanged, AddressOf form.ControlCheckSettings
            ElseIf TypeOf control Is TrackBar Then
                AddHandler CType(control, TrackBar).ValueChanged, AddressOf form.ControlCheckSettings
            Else
                AddHandler control.TextChanged, AddressOf form.ControlCheckSettings
            End If
        Next
        If form.lstSettings.Items.Count > 0 Then form.lstSettings.Items(0).Selected = True
        form.ShowSettings()
    End Sub

    ''' <summary>
    ''' Shows only the group boxes of the category chosen in lstSettings (general, upload,
    ''' download, user, browser), stacked from the top.
    ''' </summary>
    Public Sub ShowSettingControls()
        Dim form As MainForm = My.Forms.MainForm
        If form.lstSettings.SelectedIndices.Count = 0 Then Exit Sub

        Dim groups As GroupBox()
        Select Case form.lstSettings.SelectedIndices(0)
            Case 1
                groups = New GroupBox() {form.grpUploadConnections}
            Case 2
                groups = New GroupBox() {form.grpDownloadConnections}
            Case 3
                groups = New GroupBox() {form.grpUser}
            Case 4
                groups = New GroupBox() {form.grpBrowser}
            Case Else
                groups = New GroupBox() {form.grpProgram, form.grpClose, form.grpNetwork}
        End Select

        For Each group As Control In form.pnlSubSettings.Controls
            group.Visible = False
        Next
        Dim top As Integer = 0
        For Each group As GroupBox In groups
            group.Top = top
            group.Left = 0
            group.Visible = True
            top += group.Height + 6
        Next
    End Sub

    ''' <summary>
    ''' Puts the stored values into the controls and clears the changed mark.
    ''' </summary>
    Public Sub ShowSettings()
        mShowing = True
        Try
            For Each entry As DictionaryEntry In SettingControls()
                Try
                    ShowValue(CType(entry.Value, Control), CStr(entry.Key), My.Settings(CStr(entry.Key)))
                Catch ex As Exception
                End Try
            Next
        Finally
            mShowing = False
        End Try
        SettingsChanged = False
        My.Forms.MainForm.ControlCheckSettings(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' True when any control differs from its stored value. A value that cannot be stored, such
    ''' as a port that is not a number, still counts as a change.
    ''' </summary>
    Public Function CheckChanges() As Boolean
        If mShowing Then Return False
        For Each entry As DictionaryEntry In SettingControls()
            If CStr(ControlValue(CType(entry.Value, Control), CStr(entry.Key))) <> CStr(My.Settings(CStr(entry.Key))) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Stores every control's value, saves, and hands the new limits and segment counts to the
    ''' managers. A value that cannot be converted keeps the stored one, which is shown again.
    ''' </summary>
    Public Sub SaveSettings()
        For Each entry As DictionaryEntry In SettingControls()
            Dim name As String = CStr(entry.Key)
            Try
                My.Settings(name) = Convert.ChangeType(ControlValue(CType(entry.Value, Control), name), My.Settings.Properties(name).PropertyType)
            Catch ex As Exception
            End Try
        Next
        My.Settings.Save()

        Try
            If Main.uploadManager IsNot Nothing Then Main.uploadManager.LoadSettings()
            If Main.downloadManager IsNot Nothing Then Main.downloadManager.LoadSettings()
        Catch ex As Exception
            Dialog.ShowError(ex.Message, CustomDialog.CustomDialogStyle.OkOnly, My.Forms.MainForm)
        End Try

        ShowSettings()
    End Sub

End Module
