' Exposed to COM, it turns a URL plus a cookie string into a download that is queued and started
' on the main form. It also opens web links in the browser.
Imports System.Net
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(True), System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public Class WebUserListener

    Public Sub StartDownload(ByVal urlSource As String, ByVal cookieSource As String)

        Dim InputURI As New Uri(urlSource)
        Dim InputCollection As New CookieCollection

        ' Semicolons become ampersands so cookie-header and query-style separators split alike.
        ' The value is everything after the first "=", so "a=1; b=x=y" gives a=1 and b=x=y.
        For Each cookieString As String In cookieSource.Replace(";", "&").Split("&"c)
            Dim cookiePart() As String = cookieString.Split(New Char() {"="c}, 2)
            If cookiePart.Length >= 2 Then
                cookiePart(0) = cookiePart(0).Trim()
                cookiePart(1) = cookiePart(1).Trim()
                Try
                    ' Each cookie is scoped to the URL's host with path /; a name the Cookie class
                    ' rejects is skipped.
                    InputCollection.Add(New System.Net.Cookie(cookiePart(0), cookiePart(1), "/", InputURI.Host))
                Catch e As Exception
                End Try
            End If
        Next

        ' The download is added first, and then DoDownloads is called to start processing.
        My.Forms.MainForm.AddDownload(InputURI, InputCollection)
        My.Forms.MainForm.DoDownloads()

    End Sub

    Public Sub LaunchBrowser(ByVal url As String)
        Dim target As Uri = Nothing
        ' Only absolute http or https addresses are opened; anything else is ignored without
        ' notice.
        If Uri.TryCreate(url, UriKind.Absolute, target) AndAlso _
           (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
            Shell.OpenLink(url)
        End If
    End Sub

End Class
