' Builds HttpWebRequest objects for the WWW classes. It validates the input, sets the HTTP method,
' optionally adds a Basic Authorization header, and applies one of four proxy modes from a
' ProxyConfiguration. WebGetter calls the three-argument overload, which forwards to the full one
' with no user credentials.
Imports System.Net
Imports GARTERO.WWW

Namespace WWW
Friend Class RequestFactory

    ''' <summary>
    ''' Throws ArgumentNullException when proxyConfiguration is Nothing or url is empty; method is
    ''' passed through without any check.
    ''' </summary>
    Public Shared Function BuildRequest(username As String, password As String, proxyConfiguration As ProxyConfiguration, url As String, method As String) As HttpWebRequest
        Dim proxy As WebProxy
        Dim Request As HttpWebRequest

        If proxyConfiguration Is Nothing Then
            Throw New ArgumentNullException("proxyConfiguration")
        End If
        If String.IsNullOrEmpty(url) Then
            Throw New ArgumentNullException("url")
        End If

        Request = CType(WebRequest.Create(url), HttpWebRequest)
        Request.Method = method

        ' The header is added only when both username and password are non-empty, so a request
        ' with either one missing sends no Authorization header.
        If (Not String.IsNullOrEmpty(username) AndAlso (Not String.IsNullOrEmpty(password))) Then
            Request.Headers.Add("Authorization", CreateBasicCredentials(username, password))
        End If

        ' Proxy authentication
        If proxyConfiguration.ProxyType = ProxyType.UseWindowsProxy Then
            ' Windows mode uses the system default proxy with the logged-on user's credentials. A
            ' ProxyType outside the four handled modes leaves whatever proxy WebRequest.Create
            ' assigned.
            Request.Proxy = WebRequest.DefaultWebProxy
            Request.Proxy.Credentials = CredentialCache.DefaultCredentials

        ElseIf proxyConfiguration.ProxyType = ProxyType.UseManualProxy Then
            proxy = New WebProxy(proxyConfiguration.Address, proxyConfiguration.Port)
            proxy.UseDefaultCredentials = True
            Request.Proxy = proxy

        ElseIf proxyConfiguration.ProxyType = ProxyType.UseManualProxyWithAuthentication Then
            proxy = New WebProxy(proxyConfiguration.Address, proxyConfiguration.Port)
            ' Only this mode sends the configured username, password and domain to the proxy; the
            ' plain manual mode above sends the current user's credentials instead.
            proxy.Credentials = New NetworkCredential(proxyConfiguration.Username, proxyConfiguration.Password, proxyConfiguration.Domain)
            proxy.UseDefaultCredentials = False
            Request.Proxy = proxy

        ElseIf proxyConfiguration.ProxyType = ProxyType.UseNoProxy Then
            ' Nothing means a direct connection that bypasses even the system proxy.
            Request.Proxy = Nothing
        End If

        BuildRequest = Request
    End Function

    Public Shared Function BuildRequest(proxyConfiguration As ProxyConfiguration, url As String, method As String) As HttpWebRequest
        BuildRequest = RequestFactory.BuildRequest(Nothing, Nothing, proxyConfiguration, url, method)
    End Function

    ''' <summary>
    ''' Encodes "user:password" as ISO-8859-1 and then Base64. For user "a" and password "b", the
    ''' bytes of "a:b" encode to "YTpi", giving "Basic YTpi".
    ''' </summary>
    Private Shared Function CreateBasicCredentials(ByVal userName As String, ByVal password As String) As String
        Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")
        Dim credentials As String = Convert.ToBase64String(encoding.GetBytes(String.Format("{0}:{1}", userName, password)))
        CreateBasicCredentials = String.Format("Basic {0}", credentials)
    End Function

End Class
End Namespace
