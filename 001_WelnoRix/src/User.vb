Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports System.Threading
Public Class User

    ''' <summary>
    ''' Credentials are kept as given; PassKey and URL are built from them.
    ''' </summary>
    Private mUserName, mPassword As String
    Private mAuthenticated As Boolean
    Private mAuthenticating As Boolean
    Private mPremium As Boolean
    Private mFiles, mFolders As ArrayList 'Of SavedURL, String
    ''' <summary>
    ''' Guards the hand-off of mSilent and mUpdate to the worker thread, and the result fields the
    ''' worker writes.
    ''' </summary>
    Private mMutex As New Mutex
    Private mSilent As Boolean
    Private mUpdate As Boolean
    Private mURL As Uri
    ''' <summary>
    ''' Set once building the premium URL fails, so URL stops retrying and showing the error until
    ''' Logout clears it.
    ''' </summary>
    Private mURLException As Boolean

    ''' <summary>
    ''' Logout doubles as the field reset.
    ''' </summary>
    Public Sub New()
        Logout()
    End Sub

    Public Sub Logout()
        mUserName = Nothing
        mPassword = Nothing
        mAuthenticated = False
        mPremium = False
        mFiles = Nothing
        mFolders = Nothing
        mURL = Nothing
        mURLException = False
    End Sub

    ''' <summary>
    ''' Clears the previous session, stores the credentials and starts an interactive check that
    ''' sends Update "0". The result arrives later on a worker thread, so callers poll
    ''' Authenticating and Authenticated.
    ''' </summary>
    Public Sub Authenticate(ByVal username As String, ByVal password As String)
        Logout()
        mUserName = username
        mPassword = password
        StartAuthentication(True, False)
    End Sub

    ''' <summary>
    ''' Re-checks in the background with the stored credentials, silently and with Update "1".
    ''' </summary>
    Public Sub Refresh()
        StartAuthentication()
    End Sub

    ''' <summary>
    ''' mAuthenticating is set before the thread starts and is cleared only at the end of the
    ''' worker, so a call made while one is running is ignored and its options are dropped.
    ''' </summary>
    Private Sub StartAuthentication(Optional ByVal update As Boolean = True, Optional ByVal silent As Boolean = True)
        'Threads will make sure that any calls of these two methods would know that a call has been made already and wait for the result
        If Not Authenticating Then
            mAuthenticating = True
            mSilent = silent
            mUpdate = update
            Dim t As New Thread(AddressOf Authenticate)
            t.Start()
        End If
    End Sub

    ''' <summary>
    ''' The worker thread copies the options, sends the request, reads the whole reply and
    ''' disconnects before parsing, then publishes the results under the mutex.
    ''' </summary>
    Private Sub Authenticate()
        'General Authentication
        mMutex.WaitOne()
        Dim silent, bUpdate As Boolean
        Try
            silent = mSilent
            bUpdate = mUpdate
        Finally
            mMutex.ReleaseMutex()
        End Try

        Dim conn As New SocketConnection(My.Settings.UserServerAddress, My.Settings.UserServerPort)
        Dim response As String = Nothing
        Dim success As Boolean = False
        'Request Authentication
        Try
            'Loop to make sure authentication succeeds if necessary, e.g way server also checks if request is from a bot
            Dim result As DialogResult
            ' Silent runs send once because result stays None. Interactive runs repeat only when
            ' the user picks Retry in an error dialog, and a good response leaves result None,
            ' which ends the loop.
            Do
                result = DialogResult.None
                'while there is no normal response and user doesn't want it to stop
                conn.SendLine("Request", "Authenticate")
                conn.SendLine("Username", mUserName)
                conn.SendLine("Password", mPassword)
                conn.SendLine("Update", CStr(IIf(bUpdate, "1", "0")))
                conn.SendDone()
                conn.ReadAll()
                conn.Disconnect()
                response = conn.ReadLineString("Response")
                success = conn.ReadLineBoolean("Success")

                If Not silent Then
                    'User is interested in handling case manually
                    Dim frmParent As Form = My.Application.OpenForms("MainForm")
                    ' The order sets the message: no response means a connection error, a wrong
                    ' response name is unexpected, and otherwise a false Success means the login
                    ' details were rejected.
                    If response = Nothing Then
                        'No connection
                        result = Dialog.ShowError(My.Resources.LoginErrorConnection, CustomDialog.CustomDialogStyle.AbortRetry, frmParent, Nothing)
                    ElseIf Not response.ToLower = "authenticate" Then
                        'Unexpected response
                        result = Dialog.ShowError(My.Resources.LoginErrorUnexpected, CustomDialog.CustomDialogStyle.AbortRetry, frmParent, Nothing)
                    ElseIf success = False Then
                        'Authentication failed
                        result = Dialog.ShowError(My.Resources.LoginErrorDetails, CustomDialog.CustomDialogStyle.AbortRetry, frmParent, Nothing)
                    End If
                End If
            Loop While result = DialogResult.Retry And Not silent
        Catch ex As Exception
        End Try

        'Storage of user information
        mMutex.WaitOne()
        ' Clearing first means a lost or wrong response, including one left by an exception
        ' swallowed in the loop, ends unauthenticated.
        Try
            mFiles = Nothing
            mFolders = Nothing
            mAuthenticated = False

            If Not response Is Nothing AndAlso response.ToLower = "authenticate" Then
                ' mURL is cleared so that URL rebuilds from the current credentials.
                mAuthenticated = success
                'If authentication succeeds read rest of file
                mURL = Nothing

                ' Files, Folders and Type are read only on success; a Type of "premium" in any
                ' letter case sets Premium.
                If mAuthenticated Then
                    'Get files and other variables as told by the server
                    mFiles = conn.ReadLineArray("Files")
                    mFolders = conn.ReadLineArray("Folders")
                    Dim sType As String = conn.ReadLineString("Type")
                    mPremium = (Not sType Is Nothing AndAlso sType.ToLower = "premium")
                End If
            End If
        Finally
            ' Cleared in Finally so a failure while reading the fields still lets a later Refresh
            ' start.
            mAuthenticating = False
            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Takes the MD5 hash of UserName, Password and TimeStamp joined as ASCII and writes it as 32
    ''' lowercase hex digits. Because TimeStamp is today's local date, the key changes each day.
    ''' </summary>
    Public ReadOnly Property PassKey() As String
        Get
            Dim s As String = UserName & Password & TimeStamp
            Dim m As New MD5CryptoServiceProvider
            'create string builder for easier process of collating encryption
            Dim sb As New StringBuilder
            Dim hash As Byte() = m.ComputeHash(System.Text.Encoding.ASCII.GetBytes(s))
            For x As Integer = 0 To hash.Length - 1
                'Create encryption
                sb.Append(hash(x).ToString("x2"))
            Next
            'return the encryption
            Return sb.ToString
        End Get
    End Property

    Public ReadOnly Property TimeStamp() As String
        Get
            Return Date.Now.ToString("yyyyMMdd")
        End Get
    End Property

    ''' <summary>
    ''' The result is cached. The premium URL is built only when authenticated and no earlier
    ''' attempt failed, with format arguments in this order: user name, PassKey, TimeStamp,
    ''' application version and URL-encoded password. If that throws, the error is shown once and
    ''' the version-only default URL is built and cached.
    ''' </summary>
    Public ReadOnly Property URL() As Uri
        Get
            If mURL Is Nothing Then
                If Not mURLException And Authenticated Then
                    Try
                        'Authenticate will return subpolicy
                        mURL = New Uri(String.Format(My.Resources.UserPremiumURL, UserName, PassKey, TimeStamp, My.Application.Info.Version, UrlEncode(Password)))
                        Return mURL
                    Catch ex As Exception
                        'This would mean URL user supplied is erroneous
                        mURLException = True
                        Dialog.ShowError(String.Format(My.Resources.UserErrorURI, ex.Message), CustomDialog.CustomDialogStyle.OkOnly, Nothing, ex)
                    End Try
                End If
                mURL = New Uri(String.Format(My.Resources.UserDefaultURL, My.Application.Info.Version))
            End If
            Return mURL
        End Get
    End Property

    Public ReadOnly Property Files() As ArrayList
        Get
            Return mFiles
        End Get
    End Property

    Public ReadOnly Property Folders() As ArrayList
        Get
            Return mFolders
        End Get
    End Property

    Public ReadOnly Property Authenticated() As Boolean
        Get
            Return mAuthenticated
        End Get
    End Property

    Public ReadOnly Property Authenticating() As Boolean
        Get
            Return mAuthenticating
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return mUserName
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return mPassword
        End Get
    End Property

    Public ReadOnly Property Premium() As Boolean
        Get
            Return mPremium
        End Get
    End Property
End Class
