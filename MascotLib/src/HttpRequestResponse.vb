Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Collections.Specialized

''' <summary>
''' Encapsulates the rules for making an HTTP request and recieving the response.
''' </summary>
''' <remarks>
''' Since the default part of Mascot Daemon is within a 
''' company firewall, this class will require the proper
''' configuration parameters to connect to the QuasaNix
''' web site.
''' </remarks>
Public Class HttpRequestResponse
    Private URI, Request As String
    ''' <summary>
    ''' Defaults are read from Utilities when the object is created. The properties override them
    ''' for this instance only and must be set before SendRequest or SendRequestMime.
    ''' </summary>
    Private UserName As String = Utilities.WebUserName
    Private UserPwd As String = Utilities.WebPassword
    Private ProxyServer As String = Utilities.InetProxy
    Private ProxyUserName As String = Utilities.ProxyUserName
    Private ProxyUserPwd As String = Utilities.ProxyPassword
    Private RequestMethod As String = "GET"
    Private AccessType As Integer = Utilities.InetAccessType
    Private ProtocolMinor As Integer = Utilities.InetProtocolMinor
    Private ContentType As String = "text/html"
    ''' <summary>
    ''' Define an HttpRequest object.
    ''' </summary>
    ''' <param name="pRequest">The html command which comprises the request.</param>
    Public Sub New(ByVal pRequest As String, ByVal pURI As String)
        Request = pRequest
        URI = pURI
    End Sub
    ''' <summary>
    ''' Gets or sets the name of the requestor (user name).
    ''' </summary>
    Public Property HTTP_USER_NAME() As String
        Get
            Return UserName
        End Get
        Set(ByVal Value As String)
            UserName = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the privilege (password) to request the action.
    ''' </summary>
    Public Property HTTP_USER_PASSWORD() As String
        Get
            Return UserPwd
        End Get
        Set(ByVal Value As String)
            UserPwd = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the proxy server for the network interface.
    ''' </summary>
    Public Property PROXY_SERVER() As String
        Get
            Return ProxyServer
        End Get
        Set(ByVal Value As String)
            ProxyServer = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the user name for the proxy server.
    ''' </summary>
    Public Property PROXY_USERNAME() As String
        Get
            Return ProxyUserName
        End Get
        Set(ByVal Value As String)
            ProxyUserName = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the proxy password.
    ''' </summary>
    Public Property PROXY_USERPWD() As String
        Get
            Return ProxyUserPwd
        End Get
        Set(ByVal Value As String)
            ProxyUserPwd = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the network method (GET, POST, PUT) which is used on the HTTP request.
    ''' </summary>
    Public Property REQUEST_METHOD() As String
        Get
            Return RequestMethod
        End Get
        Set(ByVal Value As String)
            RequestMethod = Value
        End Set
    End Property

    Public Property ACCESS_TYPE() As Integer
        Get
            Return AccessType
        End Get
        Set(ByVal Value As Integer)
            AccessType = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the minor version of the HTTP protocol supported by the client.
    ''' </summary>
    Public Property PROTOCOL_MINOR() As Integer
        Get
            Return ProtocolMinor
        End Get
        Set(ByVal Value As Integer)
            ProtocolMinor = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the data type of the request.
    ''' </summary>
    Public Property CONTENT_TYPE() As String
        Get
            Return ContentType
        End Get
        Set(ByVal Value As String)
            ContentType = Value
        End Set
    End Property
    ''' <summary>
    ''' Send an HTTP request and receive a response based on either the GET or POST methods.
    ''' </summary>
    ''' <param name="sResponse">Data returned from the request.</param>
    ''' <returns>True if the response status code is below 300, False otherwise.</returns>
    Function SendRequest(ByRef sResponse As String) As Boolean
        Dim blnStatus As Boolean = False
        ' Never populated here, so CreateWebRequest always receives an empty collection.
        Dim NameValues As New NameValueCollection  'populate if collect any posts
        Dim httpClientBase As HttpBaseClass

        httpClientBase = New HttpBaseClass(UserName, UserPwd, ProxyServer, ProxyUserName, ProxyUserPwd, AccessType, ProtocolMinor, ContentType, Request)

        ' Cleared first so a caller never sees a value left from a previous call.
        sResponse = ""

        Try
            Dim HttpWebResponse As HttpWebResponse
            Dim HttpWebRequest = httpClientBase.CreateWebRequest(URI, NameValues, RequestMethod)
            HttpWebResponse = CType(HttpWebRequest.GetResponse(), HttpWebResponse)

            'don't need to specify response encodings
            Dim ReadingStreamEncoding As Encoding = Encoding.GetEncoding(1252)
            Using ReadUsing As New StreamReader(HttpWebResponse.GetResponseStream(), ReadingStreamEncoding)
                sResponse = ReadUsing.ReadToEnd
                ReadUsing.Close()
            End Using
            ' A status of 300 or above that reaches this point yields False rather than an
            ' exception.
            blnStatus = CInt(HttpWebResponse.StatusCode) < 300

            'release resources before going out
            HttpWebResponse.Close()
        Catch NetExcept As WebException
            ' A WebException is replaced by a new one whose message starts with "HTTP error: ",
            ' and the original status and response are not carried over. sResponse holds the bare
            ' message.
            Throw CatchHttpExceptions(InlineAssignHelper(sResponse, NetExcept.Message))
        Catch ex As Exception
            Throw New Exception(InlineAssignHelper(sResponse, ex.Message))
        Finally
            httpClientBase = Nothing
        End Try

        Return blnStatus
    End Function

    'use this when don't know what will return
    Public Function SendRequestMime(ByVal sFilePath As String, ByRef sError As String) As Boolean
        Dim blnStatus As Boolean = False
        Dim iFileHandle As Short
        Dim NameValues As New NameValueCollection  'populate if collect any posts
        Dim httpClientBase As HttpBaseClass

        httpClientBase = New HttpBaseClass(UserName, UserPwd, ProxyServer, ProxyUserName, ProxyUserPwd, AccessType, ProtocolMinor, ContentType, Request)


        Try
            Dim HttpWebResponse As HttpWebResponse
            Dim HttpWebRequest = httpClientBase.CreateWebRequest(URI, NameValues, RequestMethod)
            HttpWebResponse = CType(HttpWebRequest.GetResponse(), HttpWebResponse)

            'don't need to specify response encodings
            Dim ReadingStreamEncoding As Encoding = Encoding.GetEncoding(1252)
            Using ReadUsing As New StreamReader(HttpWebResponse.GetResponseStream(), ReadingStreamEncoding)
                Dim sRead As String, sBoundary As String
                Dim iPos As Integer, sFileName As String

                sRead = ""
                sBoundary = ""
                'get the boundary header for the MIME content
                Do While Not ReadUsing.EndOfStream()
                    sRead = ReadUsing.ReadLine
                    If sBoundary = "" And Left(sRead, 2) = "--" Then
                        sBoundary = sRead
                        Exit Do
                    End If
                Loop
                ' This skips to the next boundary line, so the first part is never written. The
                ' saved file comes from the part after the second boundary line.
                Do While ReadUsing.EndOfStream() = False
                    sRead = ReadUsing.ReadLine
                    If sRead = sBoundary Then Exit Do
                Loop
                Do While Not ReadUsing.EndOfStream
                    sRead = ReadUsing.ReadLine
                    ' The file name is everything after the last "=", reduced to its name portion.
                    ' With sFilePath "C:\out\job1" and "...; filename=result.txt", the file is
                    ' C:\out\job1.result.txt, overwritten if it exists.
                    If Left(sRead, 20) = "Content-Disposition:" Then
                        iPos = InStrRev(sRead, "=", , CompareMethod.Text)
                        sFileName = Path.GetFileName(Mid(sRead, iPos + 1))
                        iFileHandle = CType(FreeFile(), Short)
                        FileOpen(iFileHandle, sFilePath & "." & sFileName, OpenMode.Output)
                    ElseIf sRead = "" Then  'blank line as we leave header
                        Exit Do
                    End If
                Loop
                ' Only the closing delimiter, the boundary plus "--", stops the copy.
                sBoundary = sBoundary & "--"
                Do While Not ReadUsing.EndOfStream
                    sRead = ReadUsing.ReadLine
                    If sRead = sBoundary Then Exit Do
                    ' PrintLine ends every copied line with a new line, so the saved file uses the
                    ' platform line ending and ends with one.
                    PrintLine(iFileHandle, sRead)
                Loop
                ReadUsing.Close()
            End Using

            blnStatus = CInt(HttpWebResponse.StatusCode) < 300

            'release resources before going out
            HttpWebResponse.Close()
        Catch NetExcept As WebException
            Throw CatchHttpExceptions(InlineAssignHelper(sError, NetExcept.Message))
        Catch ex As Exception
            Throw New Exception(InlineAssignHelper(sError, ex.Message))
        Finally
            If iFileHandle <> 0 Then FileClose(iFileHandle)
            httpClientBase = Nothing
        End Try

        Return blnStatus
    End Function

    ''' <summary>
    ''' Only the message survives; no status, response or inner exception is attached.
    ''' </summary>
    Private Function CatchHttpExceptions(ByVal ErrMsg As String) As WebException
        ErrMsg = "HTTP error: " & ErrMsg
        Return New WebException(ErrMsg)
    End Function

    ''' <summary>
    ''' Assigns value to target and returns it, so a message can be stored and thrown in one
    ''' expression.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
End Class
