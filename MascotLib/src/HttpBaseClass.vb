Imports System.Net

''' <summary>
''' Builds the HttpWebRequest HttpRequestResponse sends: method, content type, user agent, length,
''' credentials, proxy by access type (0 system proxy, 1 direct, 2 the given proxy), HTTP/1.0 or 1.1
''' by the minor protocol number and the timeout from Utilities.InetTimeOut (seconds).
''' </summary>
Public Class HttpBaseClass
    ''' <summary>
    ''' Credentials and proxy settings are kept as given and applied to every request
    ''' CreateWebRequest builds.
    ''' </summary>
    Private UserName As String
    Private UserPwd As String
    Private ProxyServer As String
    Private ProxyUsrName As String
    Private ProxyUserPwd As String
    Private AccessType As Integer
    Private ProtocolMinor As Integer
    Private ContentType As String
    Private UserAgent As String

    Public Sub New(pUserName As String, pUserPwd As String, pProxyServer As String, pProxyUsrName As String, pProxyUserPwd As String,
                   pAccessType As Integer, pProtocolMinor As Integer, pContentType As String, pUserAgent As String, pRequest As String)
        UserName = pUserName
        UserPwd = pUserPwd
        ProxyServer = pProxyServer
        ProxyUsrName = pProxyUsrName
        ProxyUserPwd = pProxyUserPwd
        AccessType = pAccessType
        ProtocolMinor = pProtocolMinor
        ContentType = pContentType
        UserAgent = pUserAgent
    End Sub

    ''' <summary>
    ''' A negative content length leaves the length unset (GET).
    ''' </summary>
    Public Function CreateWebRequest(URI As String, Attributes As System.Collections.Specialized.NameValueCollection, Method As String, ContentLength As Long) As HttpWebRequest
        Dim req As HttpWebRequest = DirectCast(WebRequest.Create(URI), HttpWebRequest)
        req.Method = Method
        req.ContentType = ContentType
        req.UserAgent = UserAgent
        ' Zero is a valid length and is set, which suits a POST with an empty body; only negative
        ' values skip it.
        If ContentLength >= 0 Then req.ContentLength = ContentLength
        ' Each name and value of Attributes is added as a request header.
        If Attributes IsNot Nothing Then req.Headers.Add(Attributes)
        ' Only a minor number of 0 gives HTTP/1.0; any other value gives 1.1.
        req.ProtocolVersion = If(ProtocolMinor = 0, HttpVersion.Version10, HttpVersion.Version11)
        If Utilities.InetTimeOut > 0 Then
            ' Seconds become milliseconds, for example 30 gives 30000, for both the connect and
            ' the read or write timeout; a value of zero or less leaves the HttpWebRequest
            ' defaults.
            req.Timeout = Utilities.InetTimeOut * 1000
            req.ReadWriteTimeout = Utilities.InetTimeOut * 1000
        End If
        ' Access type 0 and any unknown value fall through, leaving the default system proxy in
        ' place; type 2 with an empty server name does the same.
        Select Case AccessType
            Case 1
                req.Proxy = Nothing
            Case 2
                If Not String.IsNullOrEmpty(ProxyServer) Then
                    req.Proxy = New WebProxy(ProxyServer)
                    If Not String.IsNullOrEmpty(ProxyUsrName) Or Not String.IsNullOrEmpty(ProxyUserPwd) Then
                        ' If() turns a Nothing name or password into an empty string, so a proxy
                        ' with only a password still gets a credential.
                        req.Proxy.Credentials = New NetworkCredential(If(ProxyUsrName, ""), If(ProxyUserPwd, ""))
                    End If
                End If
        End Select
        ' Server credentials are set in the same way, when either the name or the password is
        ' non-empty.
        If Not String.IsNullOrEmpty(UserName) Or Not String.IsNullOrEmpty(UserPwd) Then
            req.Credentials = New NetworkCredential(If(UserName, ""), If(UserPwd, ""))
        End If
        Return req
    End Function
End Class
