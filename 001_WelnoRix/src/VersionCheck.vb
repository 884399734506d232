' Asks a version service whether this build is current, on a separate thread started by the
' constructor. The reply's message, forced-upgrade flag, latest version and upgrade link are
' stored in public fields. CheckComplete is set once the thread ends, whatever happened, so
' callers should wait for it before calling ShowMessage. ShowMessage then decides from those
' fields whether to offer the upgrade link, and on a forced upgrade it closes the main window.
Imports System.Security.Permissions
Imports System.Web


Public Class VersionCheck
    ''' <summary>
    ''' Set true by the worker thread's Finally, whether the check succeeded or not.
    ''' </summary>
    Public CheckComplete As Boolean = False
    ''' <summary>
    ''' True once the reply held at least one of the message, run, version or url keys.
    ''' </summary>
    Public ValidResponse As Boolean = False
    Public ForceUpgrade As Boolean = False
    Public Version As String
    Public Message As String
    Public URL As Uri

    Public Sub New()
        ' Run the version check off the current thread
        Dim tmpThread As New Threading.Thread(AddressOf VersionCheckThread)
        tmpThread.Start()
    End Sub

    Private Sub VersionCheckThread()
        Try
            ' Create the web request
            Dim tmpQueryString As String = "version=" + HttpUtility.UrlEncode(My.Application.Info.Version.ToString())

            Dim versionRequest As System.Net.HttpWebRequest = Nothing
            Dim versionResponse As System.Net.WebResponse = Nothing
            Dim streamReader As IO.StreamReader = Nothing
            Dim readData As String = Nothing
            Dim queryURL As Uri = Nothing

            Try
                queryURL = New Uri(My.Resources.VersionCheckURL + "?" + tmpQueryString)
                versionRequest = CType(System.Net.WebRequest.Create(queryURL), System.Net.HttpWebRequest)
                versionRequest.Timeout = 15000
                versionRequest.Method = "GET"

                ' Setup the proxy to use
                If My.Settings.HTTPProxy = True Then
                    Try
                        versionRequest.Proxy = New System.Net.WebProxy(My.Settings.HTTPProxyHost, My.Settings.HTTPProxyPort)
                    Catch ex As Exception
                        versionRequest.Proxy = Nothing
                    End Try
                End If

                ' Get the response
                versionResponse = versionRequest.GetResponse()
                streamReader = New IO.StreamReader(versionResponse.GetResponseStream())
                readData = streamReader.ReadToEnd()
                versionResponse.Close()

                ' Parse the response
                Dim responsePairs As String() = readData.Split("&"c)
                Dim responseSplit As String() = Nothing
                Dim responseHash As New Hashtable

                ' The reply is parsed as a form string such as message=Hi&run=1. Keys are trimmed
                ' and lower-cased, values are trimmed and URL-decoded, and any piece without
                ' exactly one = is dropped.
                For Each responsePair In responsePairs
                    responseSplit = responsePair.Split("="c)
                    If responseSplit.Length = 2 Then
                        ' A repeated key makes Hashtable.Add throw, which jumps to the catch below
                        ' before any field is set.
                        responseHash.Add(responseSplit(0).ToLower().Trim(), HttpUtility.UrlDecode(responseSplit(1).Trim()))
                    End If
                Next
                ' Get the message
                Try
                    If responseHash.ContainsKey("message") Then
                        ValidResponse = True
                        Message = responseHash("message").ToString()
                    End If
                Catch ex As Exception
                End Try

                ' Get the run
                If responseHash.ContainsKey("run") Then
                    ValidResponse = True
                    ' A run value of exactly "0" forces the upgrade; any other value, or no run
                    ' key, does not.
                    ForceUpgrade = responseHash("run").ToString() = "0"
                Else
                    ForceUpgrade = False
                End If

                ' Get the version
                If responseHash.ContainsKey("version") Then
                    Try
                        ValidResponse = True
                        Version = responseHash("version").ToString()
                    Catch ex As Exception
                    End Try
                End If
                ' Get the update URL
                If responseHash.ContainsKey("url") Then
                    Try
                        ValidResponse = True
                        URL = New Uri(responseHash("url").ToString)
                    Catch ex As Exception
                    End Try
                End If
                ' Make sure there's a final URL, even if it's the default
                If URL Is Nothing OrElse Not URL.IsAbsoluteUri OrElse _
                   Not (URL.Scheme = Uri.UriSchemeHttp OrElse URL.Scheme = Uri.UriSchemeHttps) Then
                    ' This is reached only when the request and parse got this far, so after an
                    ' earlier exception URL can stay Nothing. Here a missing, relative or
                    ' non-HTTP(S) link falls back to the resource default.
                    URL = New Uri(My.Resources.VersionDefaultURL)
                End If
            Catch ex As Exception
            Finally
                If versionResponse IsNot Nothing Then versionResponse.Close()
            End Try
        Catch ex As Exception
        Finally
            CheckComplete = True
        End Try
    End Sub

    Public Sub ShowMessage()
        ' A forced upgrade always shows the prompt. Otherwise it is shown only when the user
        ' allows version messages and the server's version is newer.
        Dim showMsg As Boolean = ForceUpgrade

        If Not ForceUpgrade AndAlso My.Settings.VersionCheckMessage AndAlso Version IsNot Nothing Then
            Try
                Dim versionSplit As String() = Version.Split(".")
                Dim major As Int32
                Dim minor As Int32
                Dim build As Int32
                ' Versions compare major, then minor, then build, and missing or unparsable parts
                ' count as 0. With this build at 2.3.5, a reply of 2.4 gives minor 4 > 3 and the
                ' prompt shows, 2.3.5 does not, and a single-part reply like 3 is ignored.
                If versionSplit.Length >= 2 Then
                    Int32.TryParse(versionSplit(0), major)
                    Int32.TryParse(versionSplit(1), minor)
                    If versionSplit.Length >= 3 Then
                        Int32.TryParse(versionSplit(2), build)
                    End If
                    If major > My.Application.Info.Version.Major OrElse _
                       (major = My.Application.Info.Version.Major AndAlso minor > My.Application.Info.Version.Minor) OrElse _
                       (major = My.Application.Info.Version.Major AndAlso minor = My.Application.Info.Version.Minor AndAlso build > My.Application.Info.Version.Build) Then
                        showMsg = True
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        If showMsg Then
            ' The server's message takes precedence; the resource text is used only when that
            ' message is empty.
            Dim versionMsg As String = Message
            If versionMsg Is Nothing OrElse versionMsg = "" Then
                If ForceUpgrade Then
                    versionMsg = My.Resources.VersionForcedUpgradeMessage
                Else
                    versionMsg = My.Resources.VersionUpgradeMessage
                End If
            End If
            Dim result As DialogResult = Dialog.ShowError(versionMsg, CustomDialog.CustomDialogStyle.YesNo, My.Forms.MainForm)

            If result = DialogResult.Yes Then
                Try
                    Shell.OpenLink(URL.AbsoluteUri)
                Catch ex As Exception
                    Dialog.ShowError("Your browser could not be launched. Please go to http://www.turbo-download.example/turbo/ to upgrade.")
                End Try
            End If

            ' On a forced upgrade the main window closes after the prompt, whichever button was
            ' chosen.
            If ForceUpgrade Then
                My.Forms.MainForm.CloseImmediately()
            End If
        End If
    End Sub

End Class
