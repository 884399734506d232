<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DownloadFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LogInToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StopAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.pnlSettings = New System.Windows.Forms.Panel
        Me.btnSettingsReset = New WelnoRix.CustomButton
        Me.imglstButtons = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSettingsSave = New WelnoRix.CustomButton
        Me.pnlSubSettings = New System.Windows.Forms.Panel
        Me.grpNetwork = New System.Windows.Forms.GroupBox
        Me.chkSHTTPProxy = New System.Windows.Forms.CheckBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtSHTTPProxyPort = New System.Windows.Forms.TextBox
        Me.txtSHTTPProxyHost = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.grpUploadConnections = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.trkSUploadFileSegmentCount = New System.Windows.Forms.TrackBar
        Me.txtSUploadTransferLimit = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtSUploadFileSegmentCount = New System.Windows.Forms.TextBox
        Me.trkSUploadSegmentCount = New System.Windows.Forms.TrackBar
        Me.txtSUploadSegmentCount = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.trkSUploadTransferLimit = New System.Windows.Forms.TrackBar
        Me.grpDownloadConnections = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.trkSDownloadFileSegmentCount = New System.Windows.Forms.TrackBar
        Me.txtSDownloadTransferLimit = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtSDownloadFileSegmentCount = New System.Windows.Forms.TextBox
        Me.trkSDownloadSegmentCount = New System.Windows.Forms.TrackBar
        Me.txtSDownloadSegmentCount = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.trkSDownloadTransferLimit = New System.Windows.Forms.TrackBar
        Me.grpBrowser = New System.Windows.Forms.GroupBox
        Me.chkDownloadIntegrateFirefox = New System.Windows.Forms.CheckBox
        Me.chkDownloadIntegrateIE = New System.Windows.Forms.CheckBox
        Me.grpProgram = New System.Windows.Forms.GroupBox
        Me.lnkCheck = New System.Windows.Forms.LinkLabel
        Me.lblVersion = New System.Windows.Forms.Label
        Me.chkSVersionCheckMessage = New System.Windows.Forms.CheckBox
        Me.chkSWindowsStart = New System.Windows.Forms.CheckBox
        Me.grpClose = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.radSMinimizeToTray = New System.Windows.Forms.RadioButton
        Me.radSClose = New System.Windows.Forms.RadioButton
        Me.chkSMinimizeAskAgain = New System.Windows.Forms.CheckBox
        Me.grpUser = New System.Windows.Forms.GroupBox
        Me.btnSDeleteActiveUser = New WelnoRix.CustomButton
        Me.btnSDeleteUsernames = New WelnoRix.CustomButton
        Me.chkSUserRememberPassword = New System.Windows.Forms.CheckBox
        Me.chkSUserAutoLogin = New System.Windows.Forms.CheckBox
        Me.lstSettings = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.imglstSettings = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlAccount = New System.Windows.Forms.Panel
        Me.tblLogout = New System.Windows.Forms.Panel
        Me.brnRefresh = New WelnoRix.CustomButton
        Me.imglstBar = New System.Windows.Forms.ImageList(Me.components)
        Me.lblLoggedIn = New System.Windows.Forms.Label
        Me.btnLogout = New WelnoRix.CustomButton
        Me.btnWebsite = New WelnoRix.CustomButton
        Me.webUser = New System.Windows.Forms.WebBrowser
        Me.tblLogin = New System.Windows.Forms.TableLayoutPanel
        Me.pnlLogin = New System.Windows.Forms.Panel
        Me.chkLogin = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkRemember = New System.Windows.Forms.CheckBox
        Me.btnLogin = New WelnoRix.CustomButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.cmbUsername = New System.Windows.Forms.ComboBox
        Me.lnkRegister = New System.Windows.Forms.LinkLabel
        Me.pnlDownloads = New System.Windows.Forms.Panel
        Me.pnlDownloadWarning = New System.Windows.Forms.Panel
        Me.lblDownloadWarning = New System.Windows.Forms.Label
        Me.btnRemoveDownload = New WelnoRix.CustomButton
        Me.btnPauseDownload = New WelnoRix.CustomButton
        Me.btnKillDownload = New WelnoRix.CustomButton
        Me.btnStartDownload = New WelnoRix.CustomButton
        Me.btnAddDownload = New WelnoRix.CustomButton
        Me.lstDownload = New WelnoRix.TransferList
        Me.btnSortDownload = New WelnoRix.CustomButton
        Me.pnlUploads = New System.Windows.Forms.Panel
        Me.btnRemoveUpload = New WelnoRix.CustomButton
        Me.btnPauseUpload = New WelnoRix.CustomButton
        Me.btnKillUpload = New WelnoRix.CustomButton
        Me.btnStartUpload = New WelnoRix.CustomButton
        Me.btnSortUpload = New WelnoRix.CustomButton
        Me.btnAddUpload = New WelnoRix.CustomButton
        Me.lstUpload = New WelnoRix.TransferList
        Me.imglstTabs = New System.Windows.Forms.ImageList(Me.components)
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnTabSettings = New WelnoRix.CustomToggleButton
        Me.btnTabUploads = New WelnoRix.CustomToggleButton
        Me.btnTabDownloads = New WelnoRix.CustomToggleButton
        Me.btnTabAccount = New WelnoRix.CustomToggleButton
        Me.TransferList1 = New WelnoRix.TransferList
        Me.pnlSettings.SuspendLayout()
        Me.pnlSubSettings.SuspendLayout()
        Me.grpNetwork.SuspendLayout()
        Me.grpUploadConnections.SuspendLayout()
        CType(Me.trkSUploadFileSegmentCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkSUploadSegmentCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkSUploadTransferLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDownloadConnections.SuspendLayout()
        CType(Me.trkSDownloadFileSegmentCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkSDownloadSegmentCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkSDownloadTransferLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBrowser.SuspendLayout()
        Me.grpProgram.SuspendLayout()
        Me.grpClose.SuspendLayout()
        Me.grpUser.SuspendLayout()
        Me.pnlAccount.SuspendLayout()
        Me.tblLogout.SuspendLayout()
        Me.tblLogin.SuspendLayout()
        Me.pnlLogin.SuspendLayout()
        Me.pnlDownloads.SuspendLayout()
        Me.pnlDownloadWarning.SuspendLayout()
        Me.pnlUploads.SuspendLayout()
        Me.SuspendLayout()
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DownloadFileToolStripMenuItem, Me.NewToolStripMenuItem, Me.LogInToolStripMenuItem, Me.ExitToolStripMenuItem, Me.StopAllToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        resources.ApplyResources(Me.FileToolStripMenuItem, "FileToolStripMenuItem")
        '
        'DownloadFileToolStripMenuItem
        '
        Me.DownloadFileToolStripMenuItem.Name = "DownloadFileToolStripMenuItem"
        resources.ApplyResources(Me.DownloadFileToolStripMenuItem, "DownloadFileToolStripMenuItem")
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        resources.ApplyResources(Me.NewToolStripMenuItem, "NewToolStripMenuItem")
        '
        'LogInToolStripMenuItem
        '
        Me.LogInToolStripMenuItem.Name = "LogInToolStripMenuItem"
        resources.ApplyResources(Me.LogInToolStripMenuItem, "LogInToolStripMenuItem")
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        resources.ApplyResources(Me.ExitToolStripMenuItem, "ExitToolStripMenuItem")
        '
        'StopAllToolStripMenuItem
        '
        Me.StopAllToolStripMenuItem.Name = "StopAllToolStripMenuItem"
        resources.ApplyResources(Me.StopAllToolStripMenuItem, "StopAllToolStripMenuItem")
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        resources.ApplyResources(Me.SettingsToolStripMenuItem, "SettingsToolStripMenuItem")
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        resources.ApplyResources(Me.HelpToolStripMenuItem, "HelpToolStripMenuItem")
        '
        'tmrUpdate
        '
        Me.tmrUpdate.Interval = 1000
        '
        'NotifyIcon
        '
        resources.ApplyResources(Me.NotifyIcon, "NotifyIcon")
        '
        'pnlSettings
        '
        resources.ApplyResources(Me.pnlSettings, "pnlSettings")
        Me.pnlSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.pnlSettings.Controls.Add(Me.btnSettingsReset)
        Me.pnlSettings.Controls.Add(Me.btnSettingsSave)
        Me.pnlSettings.Controls.Add(Me.pnlSubSettings)
        Me.pnlSettings.Controls.Add(Me.lstSettings)
        Me.pnlSettings.Name = "pnlSettings"
        '
        'btnSettingsReset
        '
        resources.ApplyResources(Me.btnSettingsReset, "btnSettingsReset")
        Me.btnSettingsReset.ClickColor = System.Drawing.Color.Empty
        Me.btnSettingsReset.ForeColor = System.Drawing.Color.White
        Me.btnSettingsReset.Name = "btnSettingsReset"
        Me.btnSettingsReset.StateImageList = Me.imglstButtons
        Me.btnSettingsReset.UseVisualStyleBackColor = True
        '
        'imglstButtons
        '
        Me.imglstButtons.ImageStream = CType(resources.GetObject("imglstButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstButtons.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstButtons.Images.SetKeyName(0, "button_0.png")
        Me.imglstButtons.Images.SetKeyName(1, "button_1.png")
        Me.imglstButtons.Images.SetKeyName(2, "button_2.png")
        Me.imglstButtons.Images.SetKeyName(3, "button_3.png")
        '
        'btnSettingsSave
        '
        resources.ApplyResources(Me.btnSettingsSave, "btnSettingsSave")
        Me.btnSettingsSave.ClickColor = System.Drawing.Color.Empty
        Me.btnSettingsSave.ForeColor = System.Drawing.Color.White
        Me.btnSettingsSave.Name = "btnSettingsSave"
        Me.btnSettingsSave.StateImageList = Me.imglstButtons
        Me.btnSettingsSave.UseVisualStyleBackColor = True
        '
        'pnlSubSettings
        '
        resources.ApplyResources(Me.pnlSubSettings, "pnlSubSettings")
        Me.pnlSubSettings.Controls.Add(Me.grpNetwork)
        Me.pnlSubSettings.Controls.Add(Me.grpUploadConnections)
        Me.pnlSubSettings.Controls.Add(Me.grpDownloadConnections)
        Me.pnlSubSettings.Controls.Add(Me.grpBrowser)
        Me.pnlSubSettings.Controls.Add(Me.grpProgram)
        Me.pnlSubSettings.Controls.Add(Me.grpClose)
        Me.pnlSubSettings.Controls.Add(Me.grpUser)
        Me.pnlSubSettings.Name = "pnlSubSettings"
        '
        'grpNetwork
        '
        resources.ApplyResources(Me.grpNetwork, "grpNetwork")
        Me.grpNetwork.Controls.Add(Me.chkSHTTPProxy)
        Me.grpNetwork.Controls.Add(Me.Label13)
        Me.grpNetwork.Controls.Add(Me.Label12)
        Me.grpNetwork.Controls.Add(Me.txtSHTTPProxyPort)
        Me.grpNetwork.Controls.Add(Me.txtSHTTPProxyHost)
        Me.grpNetwork.Controls.Add(Me.Label6)
        Me.grpNetwork.Name = "grpNetwork"
        Me.grpNetwork.TabStop = False
        '
        'chkSHTTPProxy
        '
        resources.ApplyResources(Me.chkSHTTPProxy, "chkSHTTPProxy")
        Me.chkSHTTPProxy.Name = "chkSHTTPProxy"
        Me.chkSHTTPProxy.UseVisualStyleBackColor = True
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'txtSHTTPProxyPort
        '
        resources.ApplyResources(Me.txtSHTTPProxyPort, "txtSHTTPProxyPort")
        Me.txtSHTTPProxyPort.Name = "txtSHTTPProxyPort"
        '
        'txtSHTTPProxyHost
        '
        resources.ApplyResources(Me.txtSHTTPProxyHost, "txtSHTTPProxyHost")
        Me.txtSHTTPProxyHost.Name = "txtSHTTPProxyHost"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'grpUploadConnections
        '
        resources.ApplyResources(Me.grpUploadConnections, "grpUploadConnections")
        Me.grpUploadConnections.Controls.Add(Me.Label9)
        Me.grpUploadConnections.Controls.Add(Me.trkSUploadFileSegmentCount)
        Me.grpUploadConnections.Controls.Add(Me.txtSUploadTransferLimit)
        Me.grpUploadConnections.Controls.Add(Me.Label10)
        Me.grpUploadConnections.Controls.Add(Me.txtSUploadFileSegmentCount)
        Me.grpUploadConnections.Controls.Add(Me.trkSUploadSegmentCount)
        Me.grpUploadConnections.Controls.Add(Me.txtSUploadSegmentCount)
        Me.grpUploadConnections.Controls.Add(Me.Label11)
        Me.grpUploadConnections.Controls.Add(Me.trkSUploadTransferLimit)
        Me.grpUploadConnections.Name = "grpUploadConnections"
        Me.grpUploadConnections.TabStop = False
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'trkSUploadFileSegmentCount
        '
        Me.trkSUploadFileSegmentCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        resources.ApplyResources(Me.trkSUploadFileSegmentCount, "trkSUploadFileSegmentCount")
        Me.trkSUploadFileSegmentCount.Minimum = 1
        Me.trkSUploadFileSegmentCount.Name = "trkSUploadFileSegmentCount"
        Me.trkSUploadFileSegmentCount.Value = 1
        '
        'txtSUploadTransferLimit
        '
        resources.ApplyResources(Me.txtSUploadTransferLimit, "txtSUploadTransferLimit")
        Me.txtSUploadTransferLimit.Name = "txtSUploadTransferLimit"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'txtSUploadFileSegmentCount
        '
        resources.ApplyResources(Me.txtSUploadFileSegmentCount, "txtSUploadFileSegmentCount")
        Me.txtSUploadFileSegmentCount.Name = "txtSUploadFileSegmentCount"
        '
        'trkSUploadSegmentCount
        '
        Me.trkSUploadSegmentCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        resources.ApplyResources(Me.trkSUploadSegmentCount, "trkSUploadSegmentCount")
        Me.trkSUploadSegmentCount.Maximum = 20
        Me.trkSUploadSegmentCount.Minimum = 1
        Me.trkSUploadSegmentCount.Name = "trkSUploadSegmentCount"
        Me.trkSUploadSegmentCount.Value = 1
        '
        'txtSUploadSegmentCount
        '
        resources.ApplyResources(Me.txtSUploadSegmentCount, "txtSUploadSegmentCount")
        Me.txtSUploadSegmentCount.Name = "txtSUploadSegmentCount"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'trkSUploadTransferLimit
        '
        Me.trkSUploadTransferLimit.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        resources.ApplyResources(Me.trkSUploadTransferLimit, "trkSUploadTransferLimit")
        Me.trkSUploadTransferLimit.Maximum = 19
        Me.trkSUploadTransferLimit.Name = "trkSUploadTransferLimit"
        '
        'grpDownloadConnections
        '
        resources.ApplyResources(Me.grpDownloadConnections, "grpDownloadConnections")
        Me.grpDownloadConnections.Controls.Add(Me.Label7)
        Me.grpDownloadConnections.Controls.Add(Me.trkSDownloadFileSegmentCount)
        Me.grpDownloadConnections.Controls.Add(Me.txtSDownloadTransferLimit)
        Me.grpDownloadConnections.Controls.Add(Me.Label5)
        Me.grpDownloadConnections.Controls.Add(Me.txtSDownloadFileSegmentCount)
        Me.grpDownloadConnections.Controls.Add(Me.trkSDownloadSegmentCount)
        Me.grpDownloadConnections.Controls.Add(Me.txtSDownloadSegmentCount)
        Me.grpDownloadConnections.Controls.Add(Me.Label4)
        Me.grpDownloadConnections.Controls.Add(Me.trkSDownloadTransferLimit)
        Me.grpDownloadConnections.Name = "grpDownloadConnections"
        Me.grpDownloadConnections.TabStop = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'trkSDownloadFileSegmentCount
        '
        Me.trkSDownloadFileSegmentCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        resources.ApplyResources(Me.trkSDownloadFileSegmentCount, "trkSDownloadFileSegmentCount")
        Me.trkSDownloadFileSegmentCount.Minimum = 1
        Me.trkSDownloadFileSegmentCount.Name = "trkSDownloadFileSegmentCount"
        Me.trkSDownloadFileSegmentCount.Value = 1
        '
        'txtSDownloadTransferLimit
        '
        resources.ApplyResources(Me.txtSDownloadTransferLimit, "txtSDownloadTransferLimit")
        Me.txtSDownloadTransferLimit.Name = "txtSDownloadTransferLimit"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtSDownloadFileSegmentCount
        '
        resources.ApplyResources(Me.txtSDownloadFileSegmentCount, "txtSDownloadFileSegmentCount")
        Me.txtSDownloadFileSegmentCount.Name = "txtSDownloadFileSegmentCount"
        '
        'trkSDownloadSegmentCount
        '
        Me.trkSDownloadSegmentCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        resources.ApplyResources(Me.trkSDownloadSegmentCount, "trkSDownloadSegmentCount")
        Me.trkSDownloadSegmentCount.Maximum = 20
        Me.trkSDownloadSegmentCount.Minimum = 1
        Me.trkSDownloadSegmentCount.Name = "trkSDownloadSegmentCount"
        Me.trkSDownloadSegmentCount.Value = 1
        '
        'txtSDownloadSegmentCount
        '
        resources.ApplyResources(Me.txtSDownloadSegmentCount, "txtSDownloadSegmentCount")
        Me.txtSDownloadSegmentCount.Name = "txtSDownloadSegmentCount"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'trkSDownloadTransferLimit
        '
        Me.trkSDownloadTransferLimit.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        resources.ApplyResources(Me.trkSDownloadTransferLimit, "trkSDownloadTransferLimit")
        Me.trkSDownloadTransferLimit.Maximum = 19
        Me.trkSDownloadTransferLimit.Name = "trkSDownloadTransferLimit"
        '
        'grpBrowser
        '
        resources.ApplyResources(Me.grpBrowser, "grpBrowser")
        Me.grpBrowser.Controls.Add(Me.chkDownloadIntegrateFirefox)
        Me.grpBrowser.Controls.Add(Me.chkDownloadIntegrateIE)
        Me.grpBrowser.Name = "grpBrowser"
        Me.grpBrowser.TabStop = False
        '
        'chkDownloadIntegrateFirefox
        '
        resources.ApplyResources(Me.chkDownloadIntegrateFirefox, "chkDownloadIntegrateFirefox")
        Me.chkDownloadIntegrateFirefox.Name = "chkDownloadIntegrateFirefox"
        Me.chkDownloadIntegrateFirefox.UseVisualStyleBackColor = True
        '
        'chkDownloadIntegrateIE
        '
        resources.ApplyResources(Me.chkDownloadIntegrateIE, "chkDownloadIntegrateIE")
        Me.chkDownloadIntegrateIE.Name = "chkDownloadIntegrateIE"
        Me.chkDownloadIntegrateIE.UseVisualStyleBackColor = True
        '
        'grpProgram
        '
        resources.ApplyResources(Me.grpProgram, "grpProgram")
        Me.grpProgram.Controls.Add(Me.lnkCheck)
        Me.grpProgram.Controls.Add(Me.lblVersion)
        Me.grpProgram.Controls.Add(Me.chkSVersionCheckMessage)
        Me.grpProgram.Controls.Add(Me.chkSWindowsStart)
        Me.grpProgram.Name = "grpProgram"
        Me.grpProgram.TabStop = False
        '
        'lnkCheck
        '
        resources.ApplyResources(Me.lnkCheck, "lnkCheck")
        Me.lnkCheck.Name = "lnkCheck"
        Me.lnkCheck.TabStop = True
        '
        'lblVersion
        '
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.Name = "lblVersion"
        '
        'chkSVersionCheckMessage
        '
        resources.ApplyResources(Me.chkSVersionCheckMessage, "chkSVersionCheckMessage")
        Me.chkSVersionCheckMessage.Name = "chkSVersionCheckMessage"
        Me.chkSVersionCheckMessage.UseVisualStyleBackColor = True
        '
        'chkSWindowsStart
        '
        resources.ApplyResources(Me.chkSWindowsStart, "chkSWindowsStart")
        Me.chkSWindowsStart.Name = "chkSWindowsStart"
        Me.chkSWindowsStart.UseVisualStyleBackColor = True
        '
        'grpClose
        '
        resources.ApplyResources(Me.grpClose, "grpClose")
        Me.grpClose.Controls.Add(Me.Label3)
        Me.grpClose.Controls.Add(Me.radSMinimizeToTray)
        Me.grpClose.Controls.Add(Me.radSClose)
        Me.grpClose.Controls.Add(Me.chkSMinimizeAskAgain)
        Me.grpClose.Name = "grpClose"
        Me.grpClose.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'radSMinimizeToTray
        '
        resources.ApplyResources(Me.radSMinimizeToTray, "radSMinimizeToTray")
        Me.radSMinimizeToTray.Checked = True
        Me.radSMinimizeToTray.Name = "radSMinimizeToTray"
        Me.radSMinimizeToTray.TabStop = True
        Me.radSMinimizeToTray.UseVisualStyleBackColor = True
        '
        'radSClose
        '
        resources.ApplyResources(Me.radSClose, "radSClose")
        Me.radSClose.Name = "radSClose"
        Me.radSClose.TabStop = True
        Me.radSClose.UseVisualStyleBackColor = True
        '
        'chkSMinimizeAskAgain
        '
        resources.ApplyResources(Me.chkSMinimizeAskAgain, "chkSMinimizeAskAgain")
        Me.chkSMinimizeAskAgain.Name = "chkSMinimizeAskAgain"
        Me.chkSMinimizeAskAgain.UseVisualStyleBackColor = True
        '
        'grpUser
        '
        resources.ApplyResources(Me.grpUser, "grpUser")
        Me.grpUser.Controls.Add(Me.btnSDeleteActiveUser)
        Me.grpUser.Controls.Add(Me.btnSDeleteUsernames)
        Me.grpUser.Controls.Add(Me.chkSUserRememberPassword)
        Me.grpUser.Controls.Add(Me.chkSUserAutoLogin)
        Me.grpUser.Name = "grpUser"
        Me.grpUser.TabStop = False
        '
        'btnSDeleteActiveUser
        '
        resources.ApplyResources(Me.btnSDeleteActiveUser, "btnSDeleteActiveUser")
        Me.btnSDeleteActiveUser.ClickColor = System.Drawing.Color.Empty
        Me.btnSDeleteActiveUser.ForeColor = System.Drawing.Color.White
        Me.btnSDeleteActiveUser.Name = "btnSDeleteActiveUser"
        Me.btnSDeleteActiveUser.StateImageList = Me.imglstButtons
        Me.btnSDeleteActiveUser.UseVisualStyleBackColor = True
        '
        'btnSDeleteUsernames
        '
        resources.ApplyResources(Me.btnSDeleteUsernames, "btnSDeleteUsernames")
        Me.btnSDeleteUsernames.ClickColor = System.Drawing.Color.Empty
        Me.btnSDeleteUsernames.ForeColor = System.Drawing.Color.White
        Me.btnSDeleteUsernames.Name = "btnSDeleteUsernames"
        Me.btnSDeleteUsernames.StateImageList = Me.imglstButtons
        Me.btnSDeleteUsernames.UseVisualStyleBackColor = True
        '
        'chkSUserRememberPassword
        '
        resources.ApplyResources(Me.chkSUserRememberPassword, "chkSUserRememberPassword")
        Me.chkSUserRememberPassword.Name = "chkSUserRememberPassword"
        Me.chkSUserRememberPassword.UseVisualStyleBackColor = True
        '
        'chkSUserAutoLogin
        '
        resources.ApplyResources(Me.chkSUserAutoLogin, "chkSUserAutoLogin")
        Me.chkSUserAutoLogin.Name = "chkSUserAutoLogin"
        Me.chkSUserAutoLogin.UseVisualStyleBackColor = True
        '
        'lstSettings
        '
        resources.ApplyResources(Me.lstSettings, "lstSettings")
        Me.lstSettings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lstSettings.FullRowSelect = True
        Me.lstSettings.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("lstSettings.Items"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lstSettings.Items1"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lstSettings.Items2"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lstSettings.Items3"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lstSettings.Items4"), System.Windows.Forms.ListViewItem)})
        Me.lstSettings.LargeImageList = Me.imglstSettings
        Me.lstSettings.MultiSelect = False
        Me.lstSettings.Name = "lstSettings"
        Me.lstSettings.SmallImageList = Me.imglstSettings
        Me.lstSettings.UseCompatibleStateImageBehavior = False
        Me.lstSettings.View = System.Windows.Forms.View.List
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'imglstSettings
        '
        Me.imglstSettings.ImageStream = CType(resources.GetObject("imglstSettings.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstSettings.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstSettings.Images.SetKeyName(0, "settings_0general.png")
        Me.imglstSettings.Images.SetKeyName(1, "settings_1upload.png")
        Me.imglstSettings.Images.SetKeyName(2, "settings_2download.png")
        Me.imglstSettings.Images.SetKeyName(3, "settings_3user.png")
        Me.imglstSettings.Images.SetKeyName(4, "settings_4browser.png")
        '
        'pnlAccount
        '
        resources.ApplyResources(Me.pnlAccount, "pnlAccount")
        Me.pnlAccount.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.pnlAccount.Controls.Add(Me.tblLogout)
        Me.pnlAccount.Controls.Add(Me.webUser)
        Me.pnlAccount.Controls.Add(Me.tblLogin)
        Me.pnlAccount.Name = "pnlAccount"
        '
        'tblLogout
        '
        resources.ApplyResources(Me.tblLogout, "tblLogout")
        Me.tblLogout.Controls.Add(Me.brnRefresh)
        Me.tblLogout.Controls.Add(Me.lblLoggedIn)
        Me.tblLogout.Controls.Add(Me.btnLogout)
        Me.tblLogout.Controls.Add(Me.btnWebsite)
        Me.tblLogout.Name = "tblLogout"
        '
        'brnRefresh
        '
        resources.ApplyResources(Me.brnRefresh, "brnRefresh")
        Me.brnRefresh.ClickColor = System.Drawing.Color.Empty
        Me.brnRefresh.ForeColor = System.Drawing.Color.White
        Me.brnRefresh.Name = "brnRefresh"
        Me.brnRefresh.StateImageList = Me.imglstBar
        Me.brnRefresh.UseVisualStyleBackColor = True
        '
        'imglstBar
        '
        Me.imglstBar.ImageStream = CType(resources.GetObject("imglstBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstBar.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstBar.Images.SetKeyName(0, "bar2_0.png")
        Me.imglstBar.Images.SetKeyName(1, "bar2_1.png")
        Me.imglstBar.Images.SetKeyName(2, "bar2_2.png")
        Me.imglstBar.Images.SetKeyName(3, "bar2_3.png")
        '
        'lblLoggedIn
        '
        resources.ApplyResources(Me.lblLoggedIn, "lblLoggedIn")
        Me.lblLoggedIn.Name = "lblLoggedIn"
        '
        'btnLogout
        '
        resources.ApplyResources(Me.btnLogout, "btnLogout")
        Me.btnLogout.ClickColor = System.Drawing.Color.Empty
        Me.btnLogout.ForeColor = System.Drawing.Color.White
        Me.btnLogout.Image = My.Resources.Resources.ButtonCancel
        Me.btnLogout.Name = "btnLogout"
        Me.btnLogout.StateImageList = Me.imglstButtons
        Me.btnLogout.UseVisualStyleBackColor = True
        '
        'btnWebsite
        '
        resources.ApplyResources(Me.btnWebsite, "btnWebsite")
        Me.btnWebsite.ClickColor = System.Drawing.Color.Empty
        Me.btnWebsite.ForeColor = System.Drawing.Color.White
        Me.btnWebsite.Image = My.Resources.Resources.ButtonGo
        Me.btnWebsite.Name = "btnWebsite"
        Me.btnWebsite.StateImageList = Me.imglstButtons
        Me.btnWebsite.UseVisualStyleBackColor = True
        '
        'webUser
        '
        Me.webUser.AllowWebBrowserDrop = False
        resources.ApplyResources(Me.webUser, "webUser")
        Me.webUser.CausesValidation = False
        Me.webUser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webUser.Name = "webUser"
        Me.webUser.ScriptErrorsSuppressed = True
        Me.webUser.Url = New System.Uri("http://www.welnorix.com/turbo/standard.php", System.UriKind.Absolute)
        Me.webUser.WebBrowserShortcutsEnabled = False
        '
        'tblLogin
        '
        resources.ApplyResources(Me.tblLogin, "tblLogin")
        Me.tblLogin.Controls.Add(Me.pnlLogin, 0, 0)
        Me.tblLogin.Controls.Add(Me.lnkRegister, 1, 0)
        Me.tblLogin.Name = "tblLogin"
        '
        'pnlLogin
        '
        resources.ApplyResources(Me.pnlLogin, "pnlLogin")
        Me.pnlLogin.Controls.Add(Me.chkLogin)
        Me.pnlLogin.Controls.Add(Me.Label2)
        Me.pnlLogin.Controls.Add(Me.chkRemember)
        Me.pnlLogin.Controls.Add(Me.btnLogin)
        Me.pnlLogin.Controls.Add(Me.Label1)
        Me.pnlLogin.Controls.Add(Me.txtPassword)
        Me.pnlLogin.Controls.Add(Me.cmbUsername)
        Me.pnlLogin.Name = "pnlLogin"
        '
        'chkLogin
        '
        resources.ApplyResources(Me.chkLogin, "chkLogin")
        Me.chkLogin.Name = "chkLogin"
        Me.chkLogin.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'chkRemember
        '
        resources.ApplyResources(Me.chkRemember, "chkRemember")
        Me.chkRemember.Name = "chkRemember"
        Me.chkRemember.UseVisualStyleBackColor = True
        '
        'btnLogin
        '
        Me.btnLogin.ClickColor = System.Drawing.Color.Empty
        Me.btnLogin.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnLogin, "btnLogin")
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.StateImageList = Me.imglstButtons
        Me.btnLogin.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'cmbUsername
        '
        Me.cmbUsername.FormattingEnabled = True
        resources.ApplyResources(Me.cmbUsername, "cmbUsername")
        Me.cmbUsername.Name = "cmbUsername"
        '
        'lnkRegister
        '
        resources.ApplyResources(Me.lnkRegister, "lnkRegister")
        Me.lnkRegister.Name = "lnkRegister"
        Me.lnkRegister.TabStop = True
        '
        'pnlDownloads
        '
        resources.ApplyResources(Me.pnlDownloads, "pnlDownloads")
        Me.pnlDownloads.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.pnlDownloads.Controls.Add(Me.pnlDownloadWarning)
        Me.pnlDownloads.Controls.Add(Me.btnRemoveDownload)
        Me.pnlDownloads.Controls.Add(Me.btnPauseDownload)
        Me.pnlDownloads.Controls.Add(Me.btnKillDownload)
        Me.pnlDownloads.Controls.Add(Me.btnStartDownload)
        Me.pnlDownloads.Controls.Add(Me.btnAddDownload)
        Me.pnlDownloads.Controls.Add(Me.lstDownload)
        Me.pnlDownloads.Controls.Add(Me.btnSortDownload)
        Me.pnlDownloads.Name = "pnlDownloads"
        '
        'pnlDownloadWarning
        '
        resources.ApplyResources(Me.pnlDownloadWarning, "pnlDownloadWarning")
        Me.pnlDownloadWarning.BackColor = System.Drawing.Color.Transparent
        Me.pnlDownloadWarning.Controls.Add(Me.lblDownloadWarning)
        Me.pnlDownloadWarning.Name = "pnlDownloadWarning"
        '
        'lblDownloadWarning
        '
        resources.ApplyResources(Me.lblDownloadWarning, "lblDownloadWarning")
        Me.lblDownloadWarning.BackColor = System.Drawing.Color.Transparent
        Me.lblDownloadWarning.Name = "lblDownloadWarning"
        '
        'btnRemoveDownload
        '
        resources.ApplyResources(Me.btnRemoveDownload, "btnRemoveDownload")
        Me.btnRemoveDownload.ClickColor = System.Drawing.Color.Empty
        Me.btnRemoveDownload.ForeColor = System.Drawing.Color.White
        Me.btnRemoveDownload.Image = My.Resources.Resources.DownArrow
        Me.btnRemoveDownload.Name = "btnRemoveDownload"
        Me.btnRemoveDownload.StateImageList = Me.imglstBar
        Me.btnRemoveDownload.UseVisualStyleBackColor = True
        '
        'btnPauseDownload
        '
        resources.ApplyResources(Me.btnPauseDownload, "btnPauseDownload")
        Me.btnPauseDownload.ClickColor = System.Drawing.Color.Empty
        Me.btnPauseDownload.ForeColor = System.Drawing.Color.White
        Me.btnPauseDownload.Image = My.Resources.Resources.ButtonPause
        Me.btnPauseDownload.Name = "btnPauseDownload"
        Me.btnPauseDownload.StateImageList = Me.imglstBar
        Me.btnPauseDownload.UseVisualStyleBackColor = True
        '
        'btnKillDownload
        '
        resources.ApplyResources(Me.btnKillDownload, "btnKillDownload")
        Me.btnKillDownload.ClickColor = System.Drawing.Color.Empty
        Me.btnKillDownload.ForeColor = System.Drawing.Color.White
        Me.btnKillDownload.Image = My.Resources.Resources.ButtonCancel
        Me.btnKillDownload.Name = "btnKillDownload"
        Me.btnKillDownload.StateImageList = Me.imglstBar
        Me.btnKillDownload.UseVisualStyleBackColor = True
        '
        'btnStartDownload
        '
        resources.ApplyResources(Me.btnStartDownload, "btnStartDownload")
        Me.btnStartDownload.ClickColor = System.Drawing.Color.Empty
        Me.btnStartDownload.ForeColor = System.Drawing.Color.White
        Me.btnStartDownload.Image = My.Resources.Resources.ButtonStart
        Me.btnStartDownload.Name = "btnStartDownload"
        Me.btnStartDownload.StateImageList = Me.imglstButtons
        Me.btnStartDownload.UseVisualStyleBackColor = True
        '
        'btnAddDownload
        '
        Me.btnAddDownload.ClickColor = System.Drawing.Color.Empty
        Me.btnAddDownload.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnAddDownload, "btnAddDownload")
        Me.btnAddDownload.Name = "btnAddDownload"
        Me.btnAddDownload.StateImageList = Me.imglstButtons
        Me.btnAddDownload.UseVisualStyleBackColor = True
        '
        'lstDownload
        '
        Me.lstDownload.AllowDrop = True
        resources.ApplyResources(Me.lstDownload, "lstDownload")
        Me.lstDownload.BackColor = System.Drawing.Color.Transparent
        Me.lstDownload.Name = "lstDownload"
        Me.lstDownload.Order = WelnoRix.TransferList.TransferListOrder.Recent
        '
        'btnSortDownload
        '
        resources.ApplyResources(Me.btnSortDownload, "btnSortDownload")
        Me.btnSortDownload.ClickColor = System.Drawing.Color.Empty
        Me.btnSortDownload.ForeColor = System.Drawing.Color.White
        Me.btnSortDownload.Image = My.Resources.Resources.DownArrow
        Me.btnSortDownload.Name = "btnSortDownload"
        Me.btnSortDownload.StateImageList = Me.imglstButtons
        Me.btnSortDownload.UseVisualStyleBackColor = True
        '
        'pnlUploads
        '
        resources.ApplyResources(Me.pnlUploads, "pnlUploads")
        Me.pnlUploads.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.pnlUploads.Controls.Add(Me.btnRemoveUpload)
        Me.pnlUploads.Controls.Add(Me.btnPauseUpload)
        Me.pnlUploads.Controls.Add(Me.btnKillUpload)
        Me.pnlUploads.Controls.Add(Me.btnStartUpload)
        Me.pnlUploads.Controls.Add(Me.btnSortUpload)
        Me.pnlUploads.Controls.Add(Me.btnAddUpload)
        Me.pnlUploads.Controls.Add(Me.lstUpload)
        Me.pnlUploads.Name = "pnlUploads"
        '
        'btnRemoveUpload
        '
        resources.ApplyResources(Me.btnRemoveUpload, "btnRemoveUpload")
        Me.btnRemoveUpload.ClickColor = System.Drawing.Color.Empty
        Me.btnRemoveUpload.ForeColor = System.Drawing.Color.White
        Me.btnRemoveUpload.Image = My.Resources.Resources.DownArrow
        Me.btnRemoveUpload.Name = "btnRemoveUpload"
        Me.btnRemoveUpload.StateImageList = Me.imglstBar
        Me.btnRemoveUpload.UseVisualStyleBackColor = True
        '
        'btnPauseUpload
        '
        resources.ApplyResources(Me.btnPauseUpload, "btnPauseUpload")
        Me.btnPauseUpload.ClickColor = System.Drawing.Color.Empty
        Me.btnPauseUpload.ForeColor = System.Drawing.Color.White
        Me.btnPauseUpload.Image = My.Resources.Resources.ButtonPause
        Me.btnPauseUpload.Name = "btnPauseUpload"
        Me.btnPauseUpload.StateImageList = Me.imglstBar
        Me.btnPauseUpload.UseVisualStyleBackColor = True
        '
        'btnKillUpload
        '
        resources.ApplyResources(Me.btnKillUpload, "btnKillUpload")
        Me.btnKillUpload.ClickColor = System.Drawing.Color.Empty
        Me.btnKillUpload.ForeColor = System.Drawing.Color.White
        Me.btnKillUpload.Image = My.Resources.Resources.ButtonCancel
        Me.btnKillUpload.Name = "btnKillUpload"
        Me.btnKillUpload.StateImageList = Me.imglstBar
        Me.btnKillUpload.UseVisualStyleBackColor = True
        '
        'btnStartUpload
        '
        resources.ApplyResources(Me.btnStartUpload, "btnStartUpload")
        Me.btnStartUpload.ClickColor = System.Drawing.Color.Empty
        Me.btnStartUpload.ForeColor = System.Drawing.Color.White
        Me.btnStartUpload.Image = My.Resources.Resources.ButtonStart
        Me.btnStartUpload.Name = "btnStartUpload"
        Me.btnStartUpload.StateImageList = Me.imglstButtons
        Me.btnStartUpload.UseVisualStyleBackColor = True
        '
        'btnSortUpload
        '
        resources.ApplyResources(Me.btnSortUpload, "btnSortUpload")
        Me.btnSortUpload.ClickColor = System.Drawing.Color.Empty
        Me.btnSortUpload.ForeColor = System.Drawing.Color.White
        Me.btnSortUpload.Image = My.Resources.Resources.DownArrow
        Me.btnSortUpload.Name = "btnSortUpload"
        Me.btnSortUpload.StateImageList = Me.imglstButtons
        Me.btnSortUpload.UseVisualStyleBackColor = True
        '
        'btnAddUpload
        '
        Me.btnAddUpload.ClickColor = System.Drawing.Color.Empty
        Me.btnAddUpload.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnAddUpload, "btnAddUpload")
        Me.btnAddUpload.Name = "btnAddUpload"
        Me.btnAddUpload.StateImageList = Me.imglstButtons
        Me.btnAddUpload.UseVisualStyleBackColor = True
        '
        'lstUpload
        '
        Me.lstUpload.AllowDrop = True
        resources.ApplyResources(Me.lstUpload, "lstUpload")
        Me.lstUpload.BackColor = System.Drawing.Color.Transparent
        Me.lstUpload.Name = "lstUpload"
        Me.lstUpload.Order = WelnoRix.TransferList.TransferListOrder.Recent
        '
        'imglstTabs
        '
        Me.imglstTabs.ImageStream = CType(resources.GetObject("imglstTabs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstTabs.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstTabs.Images.SetKeyName(0, "tab_0_0.png")
        Me.imglstTabs.Images.SetKeyName(1, "tab_0_1.png")
        Me.imglstTabs.Images.SetKeyName(2, "tab_0_2.png")
        Me.imglstTabs.Images.SetKeyName(3, "tab_0_3.png")
        Me.imglstTabs.Images.SetKeyName(4, "tab_1_0.png")
        Me.imglstTabs.Images.SetKeyName(5, "tab_1_1.png")
        Me.imglstTabs.Images.SetKeyName(6, "tab_1_2.png")
        Me.imglstTabs.Images.SetKeyName(7, "tab_1_3.png")
        Me.imglstTabs.Images.SetKeyName(8, "tab_1_4.png")
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnTabSettings
        '
        Me.btnTabSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.btnTabSettings.Checked = False
        Me.btnTabSettings.ClickColor = System.Drawing.Color.Empty
        resources.ApplyResources(Me.btnTabSettings, "btnTabSettings")
        Me.btnTabSettings.ForeColor = System.Drawing.Color.White
        Me.btnTabSettings.Name = "btnTabSettings"
        Me.btnTabSettings.SelectedColor = System.Drawing.Color.FromArgb(CType(CType(209, Byte), Integer), CType(CType(36, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.btnTabSettings.StateImageList = Me.imglstTabs
        Me.btnTabSettings.UseVisualStyleBackColor = False
        '
        'btnTabUploads
        '
        Me.btnTabUploads.BackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.btnTabUploads.Checked = False
        Me.btnTabUploads.ClickColor = System.Drawing.Color.Empty
        resources.ApplyResources(Me.btnTabUploads, "btnTabUploads")
        Me.btnTabUploads.ForeColor = System.Drawing.Color.White
        Me.btnTabUploads.Name = "btnTabUploads"
        Me.btnTabUploads.SelectedColor = System.Drawing.Color.FromArgb(CType(CType(209, Byte), Integer), CType(CType(36, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.btnTabUploads.StateImageList = Me.imglstTabs
        Me.btnTabUploads.UseVisualStyleBackColor = False
        '
        'btnTabDownloads
        '
        Me.btnTabDownloads.BackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.btnTabDownloads.Checked = False
        Me.btnTabDownloads.ClickColor = System.Drawing.Color.Empty
        resources.ApplyResources(Me.btnTabDownloads, "btnTabDownloads")
        Me.btnTabDownloads.ForeColor = System.Drawing.Color.White
        Me.btnTabDownloads.Name = "btnTabDownloads"
        Me.btnTabDownloads.SelectedColor = System.Drawing.Color.FromArgb(CType(CType(209, Byte), Integer), CType(CType(36, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.btnTabDownloads.StateImageList = Me.imglstTabs
        Me.btnTabDownloads.UseVisualStyleBackColor = False
        '
        'btnTabAccount
        '
        Me.btnTabAccount.BackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.btnTabAccount.Checked = False
        Me.btnTabAccount.ClickColor = System.Drawing.Color.Empty
        resources.ApplyResources(Me.btnTabAccount, "btnTabAccount")
        Me.btnTabAccount.ForeColor = System.Drawing.Color.White
        Me.btnTabAccount.Name = "btnTabAccount"
        Me.btnTabAccount.SelectedColor = System.Drawing.Color.FromArgb(CType(CType(209, Byte), Integer), CType(CType(36, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.btnTabAccount.StateImageList = Me.imglstTabs
        Me.btnTabAccount.UseVisualStyleBackColor = False
        '
        'TransferList1
        '
        resources.ApplyResources(Me.TransferList1, "TransferList1")
        Me.TransferList1.BackColor = System.Drawing.Color.Transparent
        Me.TransferList1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TransferList1.Name = "TransferList1"
        Me.TransferList1.Order = WelnoRix.TransferList.TransferListOrder.Name
        '
        'MainForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnTabSettings)
        Me.Controls.Add(Me.btnTabUploads)
        Me.Controls.Add(Me.btnTabDownloads)
        Me.Controls.Add(Me.pnlAccount)
        Me.Controls.Add(Me.pnlSettings)
        Me.Controls.Add(Me.pnlDownloads)
        Me.Controls.Add(Me.pnlUploads)
        Me.Controls.Add(Me.btnTabAccount)
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.pnlSettings.ResumeLayout(False)
        Me.pnlSubSettings.ResumeLayout(False)
        Me.grpNetwork.ResumeLayout(False)
        Me.grpNetwork.PerformLayout()
        Me.grpUploadConnections.ResumeLayout(False)
        Me.grpUploadConnections.PerformLayout()
        CType(Me.trkSUploadFileSegmentCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkSUploadSegmentCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkSUploadTransferLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDownloadConnections.ResumeLayout(False)
        Me.grpDownloadConnections.PerformLayout()
        CType(Me.trkSDownloadFileSegmentCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkSDownloadSegmentCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkSDownloadTransferLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBrowser.ResumeLayout(False)
        Me.grpBrowser.PerformLayout()
        Me.grpProgram.ResumeLayout(False)
        Me.grpProgram.PerformLayout()
        Me.grpClose.ResumeLayout(False)
        Me.grpClose.PerformLayout()
        Me.grpUser.ResumeLayout(False)
        Me.grpUser.PerformLayout()
        Me.pnlAccount.ResumeLayout(False)
        Me.tblLogout.ResumeLayout(False)
        Me.tblLogout.PerformLayout()
        Me.tblLogin.ResumeLayout(False)
        Me.tblLogin.PerformLayout()
        Me.pnlLogin.ResumeLayout(False)
        Me.pnlLogin.PerformLayout()
        Me.pnlDownloads.ResumeLayout(False)
        Me.pnlDownloadWarning.ResumeLayout(False)
        Me.pnlUploads.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownloadFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogInToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StopAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrUpdate As System.Windows.Forms.Timer
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents TransferList1 As WelnoRix.TransferList
    Friend WithEvents imglstSettings As System.Windows.Forms.ImageList
    Friend WithEvents pnlAccount As System.Windows.Forms.Panel
    Friend WithEvents webUser As System.Windows.Forms.WebBrowser
    Friend WithEvents lblLoggedIn As System.Windows.Forms.Label
    Friend WithEvents chkRemember As System.Windows.Forms.CheckBox
    Friend WithEvents pnlDownloads As System.Windows.Forms.Panel
    Friend WithEvents lstDownload As WelnoRix.TransferList
    Friend WithEvents pnlUploads As System.Windows.Forms.Panel
    Friend WithEvents lstUpload As WelnoRix.TransferList
    Friend WithEvents pnlSettings As System.Windows.Forms.Panel
    Friend WithEvents pnlSubSettings As System.Windows.Forms.Panel
    Friend WithEvents grpUploadConnections As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents trkSUploadFileSegmentCount As System.Windows.Forms.TrackBar
    Friend WithEvents txtSUploadTransferLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtSUploadFileSegmentCount As System.Windows.Forms.TextBox
    Friend WithEvents trkSUploadSegmentCount As System.Windows.Forms.TrackBar
    Friend WithEvents txtSUploadSegmentCount As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents trkSUploadTransferLimit As System.Windows.Forms.TrackBar
    Friend WithEvents grpDownloadConnections As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents trkSDownloadFileSegmentCount As System.Windows.Forms.TrackBar
    Friend WithEvents txtSDownloadTransferLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSDownloadFileSegmentCount As System.Windows.Forms.TextBox
    Friend WithEvents trkSDownloadSegmentCount As System.Windows.Forms.TrackBar
    Friend WithEvents txtSDownloadSegmentCount As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents trkSDownloadTransferLimit As System.Windows.Forms.TrackBar
    Friend WithEvents grpProgram As System.Windows.Forms.GroupBox
    Friend WithEvents chkSWindowsStart As System.Windows.Forms.CheckBox
    Friend WithEvents grpClose As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents radSMinimizeToTray As System.Windows.Forms.RadioButton
    Friend WithEvents radSClose As System.Windows.Forms.RadioButton
    Friend WithEvents chkSMinimizeAskAgain As System.Windows.Forms.CheckBox
    Friend WithEvents grpBrowser As System.Windows.Forms.GroupBox
    Friend WithEvents chkDownloadIntegrateFirefox As System.Windows.Forms.CheckBox
    Friend WithEvents chkDownloadIntegrateIE As System.Windows.Forms.CheckBox
    Friend WithEvents grpUser As System.Windows.Forms.GroupBox
    Friend WithEvents chkSUserRememberPassword As System.Windows.Forms.CheckBox
    Friend WithEvents chkSUserAutoLogin As System.Windows.Forms.CheckBox
    Friend WithEvents lstSettings As System.Windows.Forms.ListView
    Friend WithEvents btnAddUpload As WelnoRix.CustomButton
    Friend WithEvents imglstButtons As System.Windows.Forms.ImageList
    Friend WithEvents btnAddDownload As WelnoRix.CustomButton
    Friend WithEvents btnSettingsReset As WelnoRix.CustomButton
    Friend WithEvents btnSettingsSave As WelnoRix.CustomButton
    Friend WithEvents btnTabAccount As WelnoRix.CustomToggleButton
    Friend WithEvents btnTabDownloads As WelnoRix.CustomToggleButton
    Friend WithEvents btnTabUploads As WelnoRix.CustomToggleButton
    Friend WithEvents btnTabSettings As WelnoRix.CustomToggleButton
    Friend WithEvents btnSDeleteActiveUser As WelnoRix.CustomButton
    Friend WithEvents btnSDeleteUsernames As WelnoRix.CustomButton
    Friend WithEvents imglstTabs As System.Windows.Forms.ImageList
    Friend WithEvents btnStartDownload As WelnoRix.CustomButton
    Friend WithEvents btnSortDownload As WelnoRix.CustomButton
    Friend WithEvents imglstBar As System.Windows.Forms.ImageList
    Friend WithEvents btnRemoveUpload As WelnoRix.CustomButton
    Friend WithEvents btnPauseUpload As WelnoRix.CustomButton
    Friend WithEvents btnKillUpload As WelnoRix.CustomButton
    Friend WithEvents btnStartUpload As WelnoRix.CustomButton
    Friend WithEvents btnSortUpload As WelnoRix.CustomButton
    Friend WithEvents btnRemoveDownload As WelnoRix.CustomButton
    Friend WithEvents btnPauseDownload As WelnoRix.CustomButton
    Friend WithEvents btnKillDownload As WelnoRix.CustomButton
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnLogout As WelnoRix.CustomButton
    Friend WithEvents btnWebsite As WelnoRix.CustomButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnLogin As WelnoRix.CustomButton
    Friend WithEvents chkLogin As System.Windows.Forms.CheckBox
    Friend WithEvents lnkRegister As System.Windows.Forms.LinkLabel
    Friend WithEvents cmbUsername As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents pnlLogin As System.Windows.Forms.Panel
    Friend WithEvents tblLogin As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblLogout As System.Windows.Forms.Panel
    Friend WithEvents brnRefresh As WelnoRix.CustomButton
    Friend WithEvents chkSVersionCheckMessage As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents grpNetwork As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtSHTTPProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents txtSHTTPProxyHost As System.Windows.Forms.TextBox
    Friend WithEvents chkSHTTPProxy As System.Windows.Forms.CheckBox
    Friend WithEvents lblDownloadWarning As System.Windows.Forms.Label
    Friend WithEvents pnlDownloadWarning As System.Windows.Forms.Panel
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lnkCheck As System.Windows.Forms.LinkLabel
End Class
