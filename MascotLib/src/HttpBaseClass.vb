Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Collections.Specialized

''' <summary>
''' Builds the HttpWebRequest for HttpRequestResponse from its settings: web credentials, proxy
''' (access type 0 = system proxy, 1 = none, 2 = the given proxy with its credentials), HTTP/1.0
''' or 1.1 and the time-out of the Utilities globals.
''' </summary>
Public Class HttpBaseClass
    ''' <summary>
    ''' The passwords may be Nothing. CreateWebRequest replaces a Nothing password with "" when it
    ''' builds a NetworkCredential, and uses a user name only when it is non-empty.
    ''' </summary>
    Private m_UserName, m_UserPwd, m_ProxyServer, m_ProxyUserName, m_ProxyUserPwd As String
    ''' <summary>
    ''' Only m_AccessType 1 and 2 change the proxy; any other value, 0 included, leaves the
    ''' request's default proxy. m_ProtocolMinor 0 selects HTTP/1.0 and every other value HTTP/1.1.
    ''' </summary>
    Private m_AccessType, m_ProtocolMinor As Integer
    Private m_ContentType, m_Request As String

    Public Sub New(ByVal UserName As String, ByVal UserPwd As String, ByVal ProxyServer As String, _
                   ByVal ProxyUserName As String, ByVal ProxyUserPwd As String, ByVal AccessType As Integer, _
                   ByVal ProtocolMinor As Integer, ByVal ContentType As String, ByVal Request As String)
        m_UserName = UserName
        m_UserPwd = UserPwd
        m_ProxyServer = ProxyServer
        m_ProxyUserName = ProxyUserName
        m_ProxyUserPwd = ProxyUserPwd
        m_AccessType = AccessType
        m_ProtocolMinor = ProtocolMinor
        m_ContentType = ContentType
        m_Request = Request
    End Sub

    ''' <summary>
    ''' A request for sUri followed by the request text. The name/value pairs, if any, go in the
    ''' query string for GET and in a form body for any other method.
    ''' </summary>
    Public Function CreateWebRequest(ByVal sUri As String, ByVal NameValues As NameValueCollection, ByVal sMethod As String) As HttpWebRequest
        Dim sbPairs As New StringBuilder
        ' NameValues must not be Nothing. NameValueCollection returns a key with several values as
        ' one comma-joined string, so a=1 and a=2 become "a=1%2C2".
        For Each sKey As String In NameValues.Keys
            If sbPairs.Length > 0 Then sbPairs.Append("&")
            sbPairs.Append(Uri.EscapeDataString(sKey) & "=" & Uri.EscapeDataString(NameValues(sKey)))
        Next
        Dim sUrl As String = sUri & m_Request
        If sMethod = "GET" AndAlso sbPairs.Length > 0 Then
            sUrl &= If(sUrl.Contains("?"), "&", "?") & sbPairs.ToString()
        End If

        Dim request As HttpWebRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
        request.Method = sMethod
        request.ContentType = m_ContentType
        request.UserAgent = "Mascot Daemon"
        ' InetTimeOut is in seconds, so 30 becomes 30000 ms; zero or below keeps the
        ' HttpWebRequest default.
        If Utilities.InetTimeOut > 0 Then request.Timeout = Utilities.InetTimeOut * 1000
        request.ProtocolVersion = If(m_ProtocolMinor = 0, HttpVersion.Version10, HttpVersion.Version11)

        Select Case m_AccessType
            Case 1
                request.Proxy = Nothing
            Case 2
                ' With access type 2 but no proxy server, the default proxy stays in place and the
                ' proxy credentials are ignored.
                If Not String.IsNullOrEmpty(m_ProxyServer) Then
                    request.Proxy = New WebProxy(m_ProxyServer)
                    If Not String.IsNullOrEmpty(m_ProxyUserName) Then
                        request.Proxy.Credentials = New NetworkCredential(m_ProxyUserName, If(m_ProxyUserPwd, ""))
                    End If
                End If
        End Select

        If Not String.IsNullOrEmpty(m_UserName) Then
            Dim cred As New NetworkCredential(m_UserName, If(m_UserPwd, ""))
            Dim cache As New CredentialCache
            ' The credentials are keyed on the final request URI for Basic, NTLM and Digest, so
            ' the server's challenge picks the scheme. This step must follow WebRequest.Create so
            ' that the key is the URI built above.
            cache.Add(request.RequestUri, "Basic", cred)
            cache.Add(request.RequestUri, "NTLM", cred)
            cache.Add(request.RequestUri, "Digest", cred)
            request.Credentials = cache
        End If

        ' This step comes last because ContentType and ContentLength must be set before
        ' GetRequestStream, and headers cannot change once the body is written. The form content
        ' type therefore overrides m_ContentType, and the caller only has to get the response.
        If sMethod <> "GET" AndAlso sbPairs.Length > 0 Then
            Dim body As Byte() = Encoding.UTF8.GetBytes(sbPairs.ToString())
            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = body.Length
            Using s As Stream = request.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Return request
    End Function
End Class
