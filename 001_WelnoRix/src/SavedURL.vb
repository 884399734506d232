''' <summary>
''' Pairs a web address with its cookie collection in one serializable object, and shows as the
''' address text.
''' </summary>
<Serializable()> _
Public Class SavedURL
    Public Sub New(ByVal url As Uri, ByVal cookies As Net.CookieCollection)
        mURL = url
        mCookies = cookies
    End Sub

    Private mURL As Uri
    Public Overrides Function ToString() As String
        ' Text display of this object, for example in a list, shows the address.
        Return mURL.ToString
    End Function

    Public Property URL() As Uri
        Get
            Return mURL
        End Get
        Set(ByVal value As Uri)
            mURL = value
        End Set
    End Property

    Private mCookies As Net.CookieCollection
    Public Property Cookies() As Net.CookieCollection
        Get
            Return mCookies
        End Get
        Set(ByVal value As Net.CookieCollection)
            mCookies = value
        End Set
    End Property
End Class
