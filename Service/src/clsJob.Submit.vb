' Builds and sends one search job to a remote server over HTTP. MakeMime resolves placeholders in
' the search title and assembles the leading multipart/form-data parts into strMime, so it must
' run before SubmitSearch. SubmitSearch checks that there is data, asks client.pl for a task ID
' and action string, then hands the header bytes, the data source and a closing footer to
' Head2Post. Head2Post sends a HEAD probe and then streams the POST body, calling setCredentials
' on each request it creates. On success SubmitSearch records the task ID and title on the current
' file record and saves it.
Imports System.IO

Imports MascotDataAccess
Imports MascotLib.Utilities
Imports System.Configuration
Imports System.Windows.Forms
Imports System.Net

Partial Class clsJob


    ''' <summary>
    ''' Writes the parts in a fixed order: COM (the title), then six _DAEMON_ fields when enabled,
    ''' then an opened FILE part. The FILE part is left without data or a closing boundary, because
    ''' Head2Post appends the data and SubmitSearch's footer. Any runtime error jumps to L0.
    ''' </summary>
    Protected Sub MakeMime()
        Dim Tags() As String
        Dim indexT As Integer
        Dim strT As String

        Dim sb As New System.Text.StringBuilder

        Console.WriteLine(Now & " " & uID & " Enter MakeMime")
        On Error GoTo L0

        ' A Nothing comment is treated as empty. If the tagged title is "Run A" and the comment is
        ' "rep 2", the title becomes "Run A (rep 2)". Either one alone is used as is, and two
        ' empty values give "".
        If m_CurrentFile.file_comment Is Nothing Then secondary_search_title = "" Else secondary_search_title = m_CurrentFile.file_comment
        If tagged_search_title <> "" And secondary_search_title = "" Then
            my_search_title = tagged_search_title
        ElseIf tagged_search_title = "" And secondary_search_title <> "" Then
            my_search_title = secondary_search_title
        ElseIf tagged_search_title <> "" And secondary_search_title <> "" Then
            my_search_title = tagged_search_title & " (" & secondary_search_title & ")"
        Else
            my_search_title = ""
        End If

        'process substitutions in search title
        Dim item As Object
        ' Each tag_list entry is a search text and a replacement joined by Chr(0). Only the first
        ' case-insensitive match of each entry is replaced. Entries are applied in list order, so
        ' a later entry sees the text produced by earlier ones.
        For Each item In tag_list
            Tags = Split(item, Chr(0))
            indexT = InStr(1, my_search_title, Tags(0), CompareMethod.Text)
            If indexT > 0 Then
                ' Worked example: title "abcXYZdef" with Tags(0) "xyz" and Tags(1) "Q" gives
                ' indexT 4. Left keeps "abc" and Right keeps 9-4+1-3 = 3 characters, "def", so the
                ' result is "abcQdef".
                my_search_title = Left(my_search_title, indexT - 1) & Tags(1) & Right(my_search_title, Len(my_search_title) - indexT + 1 - Len(Tags(0)))
            End If
        Next 'item

        ' The fixed placeholders are also replaced only at their first occurrence, ignoring case.
        indexT = InStr(1, my_search_title, "<datafilename>", CompareMethod.Text)
        If indexT > 0 Then
            my_search_title = Left(my_search_title, indexT - 1) & my_data_file & Right(my_search_title, Len(my_search_title) - indexT + 1 - Len("<datafilename>"))
        End If
        indexT = InStr(1, my_search_title, "<datafilepath>", CompareMethod.Text)
        If indexT > 0 Then
            my_search_title = Left(my_search_title, indexT - 1) & my_data_path & Right(my_search_title, Len(my_search_title) - indexT + 1 - Len("<datafilepath>"))
        End If
        ' When peak_list is empty, the <cachedpeaklist> text is left in the title unchanged.
        If MascotLib.Utilities.GetFieldOrDefault(m_CurrentFile.peak_list, "") <> "" Then
            indexT = InStr(1, my_search_title, "<cachedpeaklist>", CompareMethod.Text)
            If indexT > 0 Then
                my_search_title = Left(my_search_title, indexT - 1) & MascotLib.Utilities.GetFieldOrDefault(m_CurrentFile.peak_list, "") & Right(my_search_title, Len(my_search_title) - indexT + 1 - Len("<cachedpeaklist>"))
            End If
        End If
        ' The sample number is substituted only when it is greater than zero, so a zero sample
        ' leaves <samplenumber> in place.
        If MascotLib.Utilities.GetFieldOrDefault(m_CurrentFile.sample_number, 0) > 0 Then
            indexT = InStr(1, my_search_title, "<samplenumber>", CompareMethod.Text)
            If indexT > 0 Then
                my_search_title = Left(my_search_title, indexT - 1) & MascotLib.Utilities.GetFieldOrDefault(m_CurrentFile.sample_number, 0) & Right(my_search_title, Len(my_search_title) - indexT + 1 - Len("<samplenumber>"))
            End If
        End If

        ' Every part starts with "--" plus strBoundary, then strContent and a quoted field name, a
        ' blank line and the value. strMimeProto comes before the first boundary.
        sb.Append(strMimeProto)
        sb.Append("--")
        sb.Append(strBoundary)
        sb.Append(vbNewLine)
        sb.Append(strContent)
        sb.Append("""COM""")
        sb.Append(vbNewLine)
        sb.Append(vbNewLine)
        sb.Append(my_search_title)
        sb.Append(vbNewLine)

        ' The six extra fields are added only when insight_integration is positive and the import
        ' filter equals this exact string.
        If (insight_integration > 0) And import_filter = "Mascot Distiller" Then

            ' TagArr and MacroArr are parallel arrays. A VB bound of 5 gives six elements, indexed
            ' 0 to 5 by the loop below.
            Dim TagArr(5) As String
            Dim MacroArr(5) As String
            TagArr(0) = "_DAEMON_tasknumber"
            MacroArr(0) = uID
            TagArr(1) = "_DAEMON_taskname"
            MacroArr(1) = task_label
            TagArr(2) = "_DAEMON_localhost"
            MacroArr(2) = myComputerName
            TagArr(3) = "_DAEMON_datafilename"
            MacroArr(3) = my_data_file
            TagArr(4) = "_DAEMON_datafilepath"
            MacroArr(4) = my_data_path
            TagArr(5) = "_DAEMON_samplenumber"
            MacroArr(5) = CurrentDistillerSample
            For indexM As Integer = 0 To 5
                sb.Append("--")
                sb.Append(strBoundary)
                sb.Append(vbNewLine)
                sb.Append(strContent)
                sb.Append("""")
                sb.Append(TagArr(indexM))
                sb.Append("""")
                sb.Append(vbNewLine)
                sb.Append(vbNewLine)
                sb.Append(MacroArr(indexM))
                sb.Append(vbNewLine)
            Next indexM
        End If

        ' This is the last part and it stays open. Its body continues with the bytes that
        ' Head2Post writes.
        sb.Append("--")
        sb.Append(strBoundary)
        sb.Append(vbNewLine)
        sb.Append(strContent)

        ' With an intermediate value, FILE carries only the path as a plain field value. Otherwise
        ' it is declared as a file upload with a filename, and sFormat, if set, becomes the first
        ' body line in place of a Content-Type header.
        If MascotLib.Utilities.GetFieldOrDefault(m_CurrentFile.intermediate, "") <> "" Then
            sb.Append("""FILE""")
            sb.Append(vbNewLine)
            sb.Append(vbNewLine)
            sb.Append(my_data_path)
            sb.Append(vbNewLine)
        Else
            sb.Append("""FILE""; filename=")
            sb.Append("""")
            sb.Append(my_data_path)
            sb.Append("""")
            sb.Append(vbNewLine)
            sb.Append(vbNewLine)
            'Omit Content-Type for format parameter
            If sFormat <> "" Then
                sb.Append(sFormat)
                sb.Append(vbNewLine)
            End If
        End If

        ' strMime is assigned only when the whole build succeeds, so after an error it keeps its
        ' earlier value.
        strMime = sb.ToString()

        Exit Sub

' The error is logged with its number and description and is not rethrown.
L0:     strT = "(MDS1034) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strT)
    End Sub

    ''' <summary>
    ''' Submits in two stages: a create_task_id request returns key=value lines, then the POST goes
    ''' to a URL built from the returned action string and task ID.
    ''' </summary>
    Protected Sub SubmitSearch()

        Dim strT As String
        Dim rawResponse As String 'String returned from client.pl
        'get the taskID from response (version 2.4)
        'Note that we are not doing this for eh versions of Mascot, as they shouldn"t respond to "create_task_id".
        Dim actionString As String = ""

        'start posting the search
        Console.WriteLine(Now & " " & uID & " Enter SubmitSearch")

        ' isDataFile stays True only when upload_content is empty and upload_path is missing or
        ' zero bytes long. Any inline content, or a non-empty file, sets it to False.
        Dim isDataFile As Boolean = True
        If upload_content = "" Then
            If IO.File.Exists(upload_path) = True Then
                Dim objFileInfo As System.IO.FileInfo = New System.IO.FileInfo(upload_path)
                If objFileInfo.Length > 0 Then isDataFile = False
            End If
        Else
            isDataFile = False
        End If

        ' With no header or no data, the job is marked as not searching and the task is paused
        ' before any network call.
        If strMime = "" Or isDataFile = True Then
            strT = "(MDS1158) No data to upload"
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strT)
            my_job_searching = False
            PleasePause = False
            PauseTask()

            Exit Sub
        End If

        ' The leading newline ends the data body, and the trailing "--" marks this as the closing
        ' delimiter.
        Dim strFooter As String = vbNewLine & "-----------------------------gc0p4Jq49782jU35Frq980--" & vbNewLine

        ' UTF8Encoding(False) writes no byte order mark, so these byte counts match exactly what
        ' Head2Post writes.
        Dim UTF8Enc As New System.Text.UTF8Encoding(False)
        Dim byMimeHead() As Byte = UTF8Enc.GetBytes(strMime)
        Dim byBuffer() As Byte
        Dim byMimeTail() As Byte = UTF8Enc.GetBytes(strFooter)

        ' cPostSize becomes the request's ContentLength and must equal the bytes written. For
        ' example, a 500-byte header, a 10,000-byte file and a 50-byte footer give 10,550. In the
        ' file case byBuffer stays Nothing, which tells Head2Post to stream from upload_path.
        Dim cPostSize As Decimal
        If upload_content = "" Then
            cPostSize = byMimeHead.Length + (New System.IO.FileInfo(upload_path)).Length + byMimeTail.Length
        Else
            byBuffer = UTF8Enc.GetBytes(upload_content)
            cPostSize = byMimeHead.Length + byBuffer.Length + byMimeTail.Length
        End If

        'Get the task id (first part of the request)
        If GetHttpDocWithLogin(task_mascot_url, "client.pl?create_task_id", rawResponse) = False Then
            Exit Sub
        End If

        'This information should now be in the response
        Dim delim As String
        ' The delimiter is CRLF if it appears anywhere in the response, otherwise LF.
        If InStr(rawResponse, vbCrLf) <> 0 Then
            delim = vbCrLf
        Else
            delim = vbLf
        End If

        Dim aResponse() As String
        aResponse = Split(rawResponse, delim)

        'Check if there are any errors
        If IsArray(aResponse) Then
            Dim parts() As String
            Dim key As String
            Dim value As String
            Dim indexT As Int16

            ' Each line is split at its first "=" only, so a value may itself contain "=". A line
            ' with no "=" becomes a key on its own.
            For indexT = 0 To UBound(aResponse)
                If InStr(aResponse(indexT), "=") > 0 Then
                    parts = Split(aResponse(indexT), "=", 2)
                    If IsArray(parts) Then
                        key = parts(0)
                        If UBound(parts) > 0 Then
                            value = parts(1)
                        End If
                    Else
                        key = aResponse(indexT)
                    End If
                Else
                    key = aResponse(indexT)
                End If

                ' Keys are compared in lower case. "problem" and "searchcontrol-error" log and
                ' abort, "taskid" and "actionstring" are captured, and other keys are ignored. A
                ' repeated key overwrites the earlier value.
                Select Case LCase(key)
                    Case "problem"
                        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1159) " & value)
                        Exit Sub
                    Case "taskid"
                        'Get the id from the response
                        mascot_task_id = value
                    Case "actionstring"
                        actionString = value
                    Case "searchcontrol-error"
                        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1160) Error return from ms-searchcontrol.exe: " & value)
                        Exit Sub
                End Select
            Next
        End If

        'Check the task ID is not empty and is a positive number - see Task3807
        If String.IsNullOrEmpty(mascot_task_id) OrElse mascot_task_id = "0" Then
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1161) Invalid task ID from client.pl: " & mascot_task_id)
            Exit Sub
        End If

        If actionString = "" Then
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1162) No action string from client.pl")
            Exit Sub
        End If

        'Second part of the request
        Dim strURL As String
        ' The final URL has the form url & actionString & helperArg & "+--taskID+42".
        ' "+--sessionID+…" is added only when security is enabled and a session exists.
        If sessionID <> "" And MascotSecurityEnabled Then
            strURL = task_mascot_url & actionString & helperArg & "+--taskID+" & mascot_task_id & "+--sessionID+" & sessionID
        Else
            strURL = task_mascot_url & actionString & helperArg & "+--taskID+" & mascot_task_id
        End If

        ' Any earlier request still held in the shared field is aborted before Head2Post replaces
        ' it.
        If Not request Is Nothing Then
            request.Abort()
            request = Nothing
        End If

        ' A failed upload pauses the task in the same way as missing data.
        If Not Head2Post(strURL, byMimeHead, upload_path, byBuffer, byMimeTail, cPostSize) Then
            my_job_searching = False
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        'the search has (hopefully) been posted,
        temp_search_priority = search_priority * -1
        my_job_searching = True
        my_job_submitted = Now
        m_CurrentFile.mascot_task_id = mascot_task_id
        ' The title is cut to 255 characters before it is stored on the record.
        m_CurrentFile.file_comment = Left(my_search_title, 255)
        ' If saving fails, the status update and the success log are skipped, though
        ' my_job_searching is already True.
        If Not TryToUpdate(m_Filelist) Then
            Exit Sub
        End If
        ' The status record is written only when the rover_path file exists and the filter
        ' matches. Its timestamp is converted to UTC before formatting.
        If File.Exists(rover_path) And (import_filter = "Mascot Distiller") Then
            StatusInfo.TaskId = mascot_task_id
            StatusInfo.Title = my_search_title
            StatusInfo.Server = task_mascot_url
            StatusInfo.StatusMsg = "Search submitted"
            StatusInfo.SubmittedAt = Now.ToUniversalTime.ToString("yyyy-MM-dd'T'HH:mm:ssZ")
            UpdateDistillerSearchStatus(StatusInfo)
        End If
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search submitted")
    End Sub


    ''' <summary>
    ''' Returns False and logs on any failure of either request. Both requests are held in the
    ''' shared request field, and each one gets proxy and credentials from setCredentials after its
    ''' settings are applied.
    ''' </summary>
    Protected Function Head2Post(ByVal sURI As String, ByRef byMimeHead() As Byte, ByVal filePath As String, ByRef byBuffer() As Byte, ByRef byMimeTail() As Byte, ByVal cPostSize As Decimal) As Boolean
        'The program sends a Head, then if the HEAD is OK it posts the full search as a multipart/form-data stream

        'Make a variable for the head URL
        Dim headURL As String
        headURL = task_mascot_url & "client.pl?version"

        '===================
        'first write the Head request
        'note we can't use GetHTMLDoc here as we need to get the response from the normal HTTP client request
        'Clear any previous request
        request = WebRequest.Create(headURL)
        ' InetTimeOut is in seconds and is converted to milliseconds for both timeouts.
        request.PreAuthenticate = True
        request.Method = "HEAD"
        request.Timeout = InetTimeOut * 1000
        request.ReadWriteTimeout = InetTimeOut * 1000
        request.AllowWriteStreamBuffering = True
        request.AllowAutoRedirect = False
        request.KeepAlive = False
        ' An InetProtocolMinor of 0 selects HTTP/1.0, and any other value selects 1.1.
        If InetProtocolMinor = 0 Then
            request.ProtocolVersion = HttpVersion.Version10
        Else
            'needs .NET 1.1, default in later versions
            request.ProtocolVersion = HttpVersion.Version11
        End If
        request.UserAgent = "Mascot Daemon"
        request.ServicePoint.ConnectionLimit = 32
        setCredentials()

        Dim response As WebResponse

        'Issue HEAD request
        Try
            ' GetResponse throws a WebException for error statuses, so an unreachable or refusing
            ' server ends here with MDS1100. The response is closed only to free the connection.
            response = request.GetResponse()
            Console.WriteLine("Status from HEAD " & CType(response, HttpWebResponse).StatusDescription)
            response.Close()
        Catch ex As Exception
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1100) " & ex.Message)
            Return False
        End Try

        '===================
        ' Create a request to the Mascot client page using sURI, will only return if OK
        request = WebRequest.Create(sURI)
        request.PreAuthenticate = True
        request.Method = "POST"
        ' -1 is an infinite timeout, so a slow upload of a large file is not cut off.
        request.Timeout = -1
        request.ReadWriteTimeout = -1
        ' With buffering off, ContentLength must be set before GetRequestStream and must match the
        ' bytes written exactly.
        request.AllowWriteStreamBuffering = False 'At some point we will have to do this for very large files, 
        'but then we would have to read pieces of the huuge file as we went along. it seems that then
        'because the server doesn't read it fast enough, the tcp connection stalls and we time out.
        'or maybe we timed out because server was too slow? anyway it seems to work
        request.ContentType = strHeader
        request.AllowAutoRedirect = False
        request.KeepAlive = False
        If InetProtocolMinor = 0 Then
            request.ProtocolVersion = HttpVersion.Version10
        Else
            'needs .NET 1.1, default in later versions
            request.ProtocolVersion = HttpVersion.Version11
        End If
        request.UserAgent = "Mascot Daemon"
        request.ServicePoint.ConnectionLimit = 32
        ' Turning off Expect100Continue makes the body go out without waiting for a 100 Continue
        ' reply.
        request.ServicePoint.Expect100Continue = False
        setCredentials()

        ' The Decimal size is converted to Int64 for ContentLength.
        request.ContentLength = CType(cPostSize, Int64)
        Try
            Using sw As Stream = request.GetRequestStream()
                sw.Write(byMimeHead, 0, byMimeHead.Length)

                ' A Nothing byBuffer selects streaming from filePath. New Byte(4096) gives 4097
                ' bytes because VB takes the upper bound, and each read writes only count bytes.
                If IsNothing(byBuffer) Then
                    Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read)
                        Dim chunk As Byte() = New Byte(4096) {}
                        Dim count As Integer = fs.Read(chunk, 0, chunk.Length)
                        While count > 0
                            sw.Write(chunk, 0, count)
                            count = fs.Read(chunk, 0, chunk.Length)
                        End While
                    End Using
                Else
                    sw.Write(byBuffer, 0, byBuffer.Length)
                End If

                ' The footer closes the multipart body. Only the write is checked here, and the
                ' POST response is not read.
                sw.Write(byMimeTail, 0, byMimeTail.Length)
                sw.Close()
            End Using

        Catch e1 As IO.IOException
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1186) " & e1.Message)
            Return False
        Catch e As WebException
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1101) " & e.Message)
            Return False
        Catch e As Exception
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1102) " & e.Message)
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "Is peak list size greater than web server upload limit?")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Starts from the current user's default credentials. InetAccessType 0 keeps the default
    ''' proxy, 1 removes the proxy, 2 uses InetProxy when it is longer than 7 characters, and any
    ''' other value leaves the proxy as it is.
    ''' </summary>
    Protected Sub setCredentials()
        'Set the credentials to those of current user
        request.Credentials = CredentialCache.DefaultCredentials

        'Set the proxy address, if any
        Select Case InetAccessType
            Case 0
            Case 1
                request.Proxy = Nothing
            Case 2
                If Not String.IsNullOrEmpty(InetProxy) AndAlso InetProxy.Length > 7 Then 'Minimum length valid manual proxy setting http://:80
                    Dim ProxyUri As New Uri(InetProxy)
                    request.Proxy = New WebProxy(ProxyUri)
                    ' Proxy credentials are set when either the user name or the password is
                    ' present, and the missing one becomes "".
                    If (Not String.IsNullOrEmpty(ProxyUserName) Or Not String.IsNullOrEmpty(ProxyPassword)) Then
                        If String.IsNullOrEmpty(ProxyUserName) Then ProxyUserName = ""
                        If String.IsNullOrEmpty(ProxyPassword) Then ProxyPassword = ""
                        request.Proxy.Credentials = New NetworkCredential(ProxyUserName, ProxyPassword)
                    End If
                End If
        End Select

        'Set the web access username and password, if any
        If Not String.IsNullOrEmpty(WebUserName) Or Not String.IsNullOrEmpty(WebPassword) Then
            If String.IsNullOrEmpty(WebUserName) Then WebUserName = ""
            If String.IsNullOrEmpty(WebPassword) Then WebPassword = ""
            Dim ServerUri As New Uri(task_mascot_url)
            Dim MascotCredentialCache As New CredentialCache
            Dim TaskCred As New NetworkCredential(WebUserName, WebPassword)
            MascotCredentialCache.Add(ServerUri, "Basic", TaskCred)
            MascotCredentialCache.Add(ServerUri, "NTLM", TaskCred)
            MascotCredentialCache.Add(ServerUri, "Digest", TaskCred)
            request.Credentials = MascotCredentialCache
        End If
    End Sub

End Class
