Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MascotLib
Imports Xunit

' HTTP calls against a small server on 127.0.0.1 started by the test.
Public Class HttpTests
    Implements IDisposable

    Private m_Listener As New HttpListener
    Private m_Url As String

    Public Sub New()
        ' Binding to port 0 lets the system choose a free port; the probe is stopped so that
        ' HttpListener can take that port for its prefix.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ' HttpListener prefixes must end with "/", which the format string supplies.
        m_Url = String.Format("http://127.0.0.1:{0}/", CType(probe.LocalEndpoint, IPEndPoint).Port)
        probe.Stop()
        m_Listener.Prefixes.Add(m_Url)
        m_Listener.Start()
        Dim t As New Thread(AddressOf Serve)
        ' A background thread does not keep the test process alive after the tests finish.
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Serve()
        Try
            Do
                ' GetContext blocks until a request arrives and throws once Dispose closes the
                ' listener, which is how the loop ends.
                Dim ctx As HttpListenerContext = m_Listener.GetContext()
                Dim sBody As String
                Select Case ctx.Request.Url.AbsolutePath
                    Case "/cgi/get_params.pl"
                        ' errorcode 0 here and 327 under /down/ are what GetAndServerChecks
                        ' expects IsServerAlive to report as True and False.
                        sBody = "<msst:status><msst:errorcode>0</msst:errorcode></msst:status>"
                    Case "/down/get_params.pl"
                        sBody = "<msst:status><msst:errorcode>327</msst:errorcode></msst:status>"
                    Case "/cgi/export_dat_2.pl"
                        ' The multipart body uses boundary B: the first part is text, and the
                        ' second is an attachment named F981.csv whose two lines the MIME test
                        ' expects in sBase & ".F981.csv".
                        sBody = "--B" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "summary" & vbCrLf &
                                "--B" & vbCrLf & "Content-Disposition: attachment; filename=F981.csv" & vbCrLf & vbCrLf &
                                "a,1" & vbCrLf & "b,2" & vbCrLf & "--B--" & vbCrLf
                    Case "/cgi/doc.txt"
                        sBody = "café"
                    Case Else
                        ' Any other path gets 404, which the test expects SendRequest to raise as
                        ' a WebException whose message starts with "HTTP error: ".
                        ctx.Response.StatusCode = 404
                        sBody = "no"
                End Select
                ' The body is sent in code page 1252 with no charset, so "café" comes back equal
                ' only if the client decodes it the same way.
                Dim data As Byte() = Encoding.GetEncoding(1252).GetBytes(sBody)
                ctx.Response.ContentLength64 = data.Length
                ctx.Response.OutputStream.Write(data, 0, data.Length)
                ctx.Response.Close()
            Loop
        Catch ex As Exception
            ' listener stopped
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Close()
    End Sub

    <Fact>
    Public Sub GetAndServerChecks()
        Dim sDoc As String = Nothing
        Assert.True(New HttpRequestResponse("", m_Url & "cgi/doc.txt").SendRequest(sDoc))
        Assert.Equal("café", sDoc)
        Assert.True(Utilities.GetHttpDocWrapper(m_Url & "cgi/doc.txt", False, sDoc))
        Assert.True(Utilities.IsServerAlive(m_Url & "cgi/"))
        Assert.False(Utilities.IsServerAlive(m_Url & "down/"))
        Dim ex = Assert.Throws(Of WebException)(Function() New HttpRequestResponse("", m_Url & "missing").SendRequest(sDoc))
        Assert.StartsWith("HTTP error: ", ex.Message)
    End Sub

    <Fact>
    Public Sub MimeDownloadWritesTheSecondPart()
        ' A unique name under the temp folder keeps runs from reading each other's output.
        Dim sBase As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Assert.True(New HttpRequestResponse("", m_Url & "cgi/export_dat_2.pl?file=F981.dat").SendRequestMime(sBase, ""))
        Assert.Equal({"a,1", "b,2"}, File.ReadAllLines(sBase & ".F981.csv"))
    End Sub
End Class
