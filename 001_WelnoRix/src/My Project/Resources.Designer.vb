' The project's resources, as the resource designer lays them out: every entry of Resources.resx
' is a read-only property of My.Resources.

Namespace My.Resources

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WelnoRix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property


        Friend ReadOnly Property Bar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Bar", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ButtonCancel() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ButtonCancel", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ButtonGo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ButtonGo", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ButtonPause() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ButtonPause", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ButtonStart() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ButtonStart", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DownArrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DownArrow", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DefaultFilename() As String
            Get
                Return ResourceManager.GetString("DefaultFilename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogAbort() As String
            Get
                Return ResourceManager.GetString("DialogAbort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogCancel() As String
            Get
                Return ResourceManager.GetString("DialogCancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogExit() As String
            Get
                Return ResourceManager.GetString("DialogExit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogIgnore() As String
            Get
                Return ResourceManager.GetString("DialogIgnore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogNo() As String
            Get
                Return ResourceManager.GetString("DialogNo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogOK() As String
            Get
                Return ResourceManager.GetString("DialogOK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogReport() As String
            Get
                Return ResourceManager.GetString("DialogReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogRetry() As String
            Get
                Return ResourceManager.GetString("DialogRetry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogTitle() As String
            Get
                Return ResourceManager.GetString("DialogTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogYes() As String
            Get
                Return ResourceManager.GetString("DialogYes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DownloadDialogTitle() As String
            Get
                Return ResourceManager.GetString("DownloadDialogTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DownloadError() As String
            Get
                Return ResourceManager.GetString("DownloadError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DownloadPremiumOnly() As String
            Get
                Return ResourceManager.GetString("DownloadPremiumOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DownloadProcessHost() As String
            Get
                Return ResourceManager.GetString("DownloadProcessHost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DownloadProcessURL() As String
            Get
                Return ResourceManager.GetString("DownloadProcessURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorReportURL() As String
            Get
                Return ResourceManager.GetString("ErrorReportURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("FileDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LogDialogTitle() As String
            Get
                Return ResourceManager.GetString("LogDialogTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoginErrorConnection() As String
            Get
                Return ResourceManager.GetString("LoginErrorConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoginErrorDetails() As String
            Get
                Return ResourceManager.GetString("LoginErrorDetails", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoginErrorUnexpected() As String
            Get
                Return ResourceManager.GetString("LoginErrorUnexpected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoginLogIn() As String
            Get
                Return ResourceManager.GetString("LoginLogIn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoginLoggedIn() As String
            Get
                Return ResourceManager.GetString("LoginLoggedIn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoginLoggingIn() As String
            Get
                Return ResourceManager.GetString("LoginLoggingIn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MinimizeAskAgain() As String
            Get
                Return ResourceManager.GetString("MinimizeAskAgain", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MinimizeMinimize() As String
            Get
                Return ResourceManager.GetString("MinimizeMinimize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MinimizeQuestion() As String
            Get
                Return ResourceManager.GetString("MinimizeQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferBs() As String
            Get
                Return ResourceManager.GetString("TransferBs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferComplete() As String
            Get
                Return ResourceManager.GetString("TransferComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextCancel() As String
            Get
                Return ResourceManager.GetString("TransferContextCancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextDownloadFolderGoto() As String
            Get
                Return ResourceManager.GetString("TransferContextDownloadFolderGoto", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextDownloadGoto() As String
            Get
                Return ResourceManager.GetString("TransferContextDownloadGoto", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextError() As String
            Get
                Return ResourceManager.GetString("TransferContextError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextPause() As String
            Get
                Return ResourceManager.GetString("TransferContextPause", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextPriority() As String
            Get
                Return ResourceManager.GetString("TransferContextPriority", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextRemoveAll() As String
            Get
                Return ResourceManager.GetString("TransferContextRemoveAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextRemoveComplete() As String
            Get
                Return ResourceManager.GetString("TransferContextRemoveComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextRetry() As String
            Get
                Return ResourceManager.GetString("TransferContextRetry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextSelectAll() As String
            Get
                Return ResourceManager.GetString("TransferContextSelectAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextShowLog() As String
            Get
                Return ResourceManager.GetString("TransferContextShowLog", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextStart() As String
            Get
                Return ResourceManager.GetString("TransferContextStart", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextUploadGoto() As String
            Get
                Return ResourceManager.GetString("TransferContextUploadGoto", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferContextUploadURLGoto() As String
            Get
                Return ResourceManager.GetString("TransferContextUploadURLGoto", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferDialogBrowse() As String
            Get
                Return ResourceManager.GetString("TransferDialogBrowse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferDialogDescription() As String
            Get
                Return ResourceManager.GetString("TransferDialogDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferDialogFile() As String
            Get
                Return ResourceManager.GetString("TransferDialogFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferDialogFolder() As String
            Get
                Return ResourceManager.GetString("TransferDialogFolder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferDialogName() As String
            Get
                Return ResourceManager.GetString("TransferDialogName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferDialogRecipients() As String
            Get
                Return ResourceManager.GetString("TransferDialogRecipients", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferFailed() As String
            Get
                Return ResourceManager.GetString("TransferFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferFileErrorDescription() As String
            Get
                Return ResourceManager.GetString("TransferFileErrorDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferFileErrorMessageBox() As String
            Get
                Return ResourceManager.GetString("TransferFileErrorMessageBox", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferFileErrorNotExist() As String
            Get
                Return ResourceManager.GetString("TransferFileErrorNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferFileGotoError() As String
            Get
                Return ResourceManager.GetString("TransferFileGotoError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferFileGotoURLError() As String
            Get
                Return ResourceManager.GetString("TransferFileGotoURLError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferIncomplete() As String
            Get
                Return ResourceManager.GetString("TransferIncomplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferKBs() As String
            Get
                Return ResourceManager.GetString("TransferKBs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferListMostRecent() As String
            Get
                Return ResourceManager.GetString("TransferListMostRecent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferListName() As String
            Get
                Return ResourceManager.GetString("TransferListName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferListProgress() As String
            Get
                Return ResourceManager.GetString("TransferListProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferMBs() As String
            Get
                Return ResourceManager.GetString("TransferMBs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferManagerFileError() As String
            Get
                Return ResourceManager.GetString("TransferManagerFileError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferPriority1() As String
            Get
                Return ResourceManager.GetString("TransferPriority1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferPriority2() As String
            Get
                Return ResourceManager.GetString("TransferPriority2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferPriority3() As String
            Get
                Return ResourceManager.GetString("TransferPriority3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferStatus1() As String
            Get
                Return ResourceManager.GetString("TransferStatus1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferStatus2() As String
            Get
                Return ResourceManager.GetString("TransferStatus2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferStatus3() As String
            Get
                Return ResourceManager.GetString("TransferStatus3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferStatus4() As String
            Get
                Return ResourceManager.GetString("TransferStatus4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferStatus5() As String
            Get
                Return ResourceManager.GetString("TransferStatus5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferStatus6() As String
            Get
                Return ResourceManager.GetString("TransferStatus6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferStatus7() As String
            Get
                Return ResourceManager.GetString("TransferStatus7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferTimeLeft() As String
            Get
                Return ResourceManager.GetString("TransferTimeLeft", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnexpectedError() As String
            Get
                Return ResourceManager.GetString("UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Unlimited() As String
            Get
                Return ResourceManager.GetString("Unlimited", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UploadDialogTitle() As String
            Get
                Return ResourceManager.GetString("UploadDialogTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UploadErrorFileOpen() As String
            Get
                Return ResourceManager.GetString("UploadErrorFileOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UploadErrorUnexpectedResponse() As String
            Get
                Return ResourceManager.GetString("UploadErrorUnexpectedResponse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UploadFileErrorRetry() As String
            Get
                Return ResourceManager.GetString("UploadFileErrorRetry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UploadUser() As String
            Get
                Return ResourceManager.GetString("UploadUser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UploadUserAnonymous() As String
            Get
                Return ResourceManager.GetString("UploadUserAnonymous", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UserDefaultURL() As String
            Get
                Return ResourceManager.GetString("UserDefaultURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UserErrorURI() As String
            Get
                Return ResourceManager.GetString("UserErrorURI", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UserPremiumURL() As String
            Get
                Return ResourceManager.GetString("UserPremiumURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VersionCheckError() As String
            Get
                Return ResourceManager.GetString("VersionCheckError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VersionCheckURL() As String
            Get
                Return ResourceManager.GetString("VersionCheckURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VersionDefaultURL() As String
            Get
                Return ResourceManager.GetString("VersionDefaultURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VersionForcedUpgradeMessage() As String
            Get
                Return ResourceManager.GetString("VersionForcedUpgradeMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VersionUpgradeMessage() As String
            Get
                Return ResourceManager.GetString("VersionUpgradeMessage", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
