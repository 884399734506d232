' The project's settings, as the settings designer lays them out: user-scoped values are written
' back by Save, application-scoped ones are read-only defaults.

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property


        <Global.System.Configuration.UserScopedSettingAttribute()> _
        Public Property Users() As Global.System.Collections.ArrayList
            Get
                Return CType(Me("Users"), Global.System.Collections.ArrayList)
            End Get
            Set(ByVal value As Global.System.Collections.ArrayList)
                Me("Users") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property UserActiveUsername() As String
            Get
                Return CType(Me("UserActiveUsername"), String)
            End Get
            Set(ByVal value As String)
                Me("UserActiveUsername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property UserActivePassword() As String
            Get
                Return CType(Me("UserActivePassword"), String)
            End Get
            Set(ByVal value As String)
                Me("UserActivePassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property UserAutoLogin() As Boolean
            Get
                Return CType(Me("UserAutoLogin"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UserAutoLogin") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property UserRememberPassword() As Boolean
            Get
                Return CType(Me("UserRememberPassword"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UserRememberPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property MinimizeAskAgain() As Boolean
            Get
                Return CType(Me("MinimizeAskAgain"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("MinimizeAskAgain") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property MinimizeToTray() As Boolean
            Get
                Return CType(Me("MinimizeToTray"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("MinimizeToTray") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property HTTPProxy() As Boolean
            Get
                Return CType(Me("HTTPProxy"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("HTTPProxy") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property HTTPProxyHost() As String
            Get
                Return CType(Me("HTTPProxyHost"), String)
            End Get
            Set(ByVal value As String)
                Me("HTTPProxyHost") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("8080")> _
        Public Property HTTPProxyPort() As Integer
            Get
                Return CType(Me("HTTPProxyPort"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("HTTPProxyPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property VersionCheckMessage() As Boolean
            Get
                Return CType(Me("VersionCheckMessage"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("VersionCheckMessage") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property WindowsStart() As Boolean
            Get
                Return CType(Me("WindowsStart"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("WindowsStart") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property DownloadIntegrateIE() As Boolean
            Get
                Return CType(Me("DownloadIntegrateIE"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DownloadIntegrateIE") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property DownloadIntegrateFirefox() As Boolean
            Get
                Return CType(Me("DownloadIntegrateFirefox"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DownloadIntegrateFirefox") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DownloadFolder() As String
            Get
                Return CType(Me("DownloadFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("DownloadFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()> _
        Public Property DownloadURLs() As Global.System.Collections.ArrayList
            Get
                Return CType(Me("DownloadURLs"), Global.System.Collections.ArrayList)
            End Get
            Set(ByVal value As Global.System.Collections.ArrayList)
                Me("DownloadURLs") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("4")> _
        Public Property DownloadFileSegmentCount() As Integer
            Get
                Return CType(Me("DownloadFileSegmentCount"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DownloadFileSegmentCount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("10")> _
        Public Property DownloadSegmentCount() As Integer
            Get
                Return CType(Me("DownloadSegmentCount"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DownloadSegmentCount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")> _
        Public Property DownloadTransferLimit() As Long
            Get
                Return CType(Me("DownloadTransferLimit"), Long)
            End Get
            Set(ByVal value As Long)
                Me("DownloadTransferLimit") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("4")> _
        Public Property UploadFileSegmentCount() As Integer
            Get
                Return CType(Me("UploadFileSegmentCount"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("UploadFileSegmentCount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("10")> _
        Public Property UploadSegmentCount() As Integer
            Get
                Return CType(Me("UploadSegmentCount"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("UploadSegmentCount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")> _
        Public Property UploadTransferLimit() As Long
            Get
                Return CType(Me("UploadTransferLimit"), Long)
            End Get
            Set(ByVal value As Long)
                Me("UploadTransferLimit") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")> _
        Public ReadOnly Property UserServerAddress() As String
            Get
                Return CType(Me("UserServerAddress"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("17001")> _
        Public ReadOnly Property UserServerPort() As Integer
            Get
                Return CType(Me("UserServerPort"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")> _
        Public ReadOnly Property UploadServerAddress() As String
            Get
                Return CType(Me("UploadServerAddress"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("17002")> _
        Public ReadOnly Property UploadServerPort() As Integer
            Get
                Return CType(Me("UploadServerPort"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:17080/files/{0}/{1}")> _
        Public ReadOnly Property UploadFileURL() As String
            Get
                Return CType(Me("UploadFileURL"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:17080/register")> _
        Public ReadOnly Property RegisterURL() As String
            Get
                Return CType(Me("RegisterURL"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:17080/download")> _
        Public ReadOnly Property DownloadURL() As String
            Get
                Return CType(Me("DownloadURL"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("WelnoRix Turbo")> _
        Public ReadOnly Property DownloadUserAgent() As String
            Get
                Return CType(Me("DownloadUserAgent"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("65536")> _
        Public ReadOnly Property TransferFileSegmentBufferLength() As Long
            Get
                Return CType(Me("TransferFileSegmentBufferLength"), Long)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1024")> _
        Public ReadOnly Property TransferFileSegmentChunkLength() As Long
            Get
                Return CType(Me("TransferFileSegmentChunkLength"), Long)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("10485760")> _
        Public ReadOnly Property TransferFileSegmentMaxSize() As Long
            Get
                Return CType(Me("TransferFileSegmentMaxSize"), Long)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("262144")> _
        Public ReadOnly Property TransferFileSegmentMinSize() As Long
            Get
                Return CType(Me("TransferFileSegmentMinSize"), Long)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("65536")> _
        Public ReadOnly Property UploadFileFirstSegmentSize() As Long
            Get
                Return CType(Me("UploadFileFirstSegmentSize"), Long)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.WelnoRix.My.MySettings
            Get
                Return Global.WelnoRix.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
