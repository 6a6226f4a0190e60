' Drives one search job against a remote search server over HTTP. MakeUpload assembles the
' multipart form body of search parameters into strMimeProto. SearchRunning polls the job's status
' and routes it to pause, abandon, retry or follow-up. ParseResult fetches and parses the result
' summary into a RESULT_INFO and its output parameters, and HangOnStatus writes those outputs as a
' row in the results table. The methods share class fields such as mascot_task_id,
' task_mascot_url, my_job_submitted, PleasePause and temp_search_priority, and every method logs
' failures with a numbered code instead of throwing.
Imports System.IO
Imports System.Net
Imports System.Text
Imports MascotLib
Imports MascotLib.Utilities
Imports System.Threading
Imports System.Runtime.InteropServices
Imports MascotDataAccess

Partial Class clsJob

    'Create post method
    Protected Sub MakeUpload()
        ' Builds the multipart body in memory and assigns it to strMimeProto only at the end, so
        ' if any step throws, strMimeProto keeps its previous value and the error is only logged.
        ' Each part has the same layout, with CRLF between its pieces: "--" plus strBoundary, then
        ' strContent followed by the quoted field name, then an empty line, then the value.
        Dim formBody As Text.StringBuilder = New Text.StringBuilder()
        Dim strLine As String, fields() As String, strMsg As String
        Dim strTag As String, values() As String, objTag As Object
        Try

            ' The FORMVER part is always written first, with the fixed value 1.01.
            formBody.Append("--")
            formBody.Append(strBoundary)
            formBody.Append(vbCrLf)
            formBody.Append(strContent)
            formBody.Append("""FORMVER""")
            formBody.Append(vbCrLf)
            formBody.Append(vbCrLf)
            formBody.Append("1.01")
            formBody.Append(vbCrLf)

            ' The USERID value comes from spoof_list(0), not from mascot_user_id, so spoof_list must
            ' hold at least one element here.
            If mascot_user_id IsNot Nothing Then
                formBody.Append("--")
                formBody.Append(strBoundary)
                formBody.Append(vbCrLf)
                formBody.Append(strContent)
                formBody.Append(Chr(34))
                formBody.Append("USERID")
                formBody.Append(Chr(34))
                formBody.Append(vbCrLf)
                formBody.Append(vbCrLf)
                formBody.Append(CStr(spoof_list(0).user_id))
                formBody.Append(vbCrLf)
            End If

            ' The multi-site modifications part, with value 1, is added only when the flag is set
            ' and the job came through this particular import filter.
            If MultiSiteMods And import_filter = "Mascot Distiller" Then
                formBody.Append("--")
                formBody.Append(strBoundary)
                formBody.Append(vbCrLf)
                formBody.Append(strContent)
                formBody.Append(Chr(34))
                formBody.Append("MULTI_SITE_MODS")
                formBody.Append(Chr(34))
                formBody.Append(vbCrLf)
                formBody.Append(vbCrLf)
                formBody.Append("1")
                formBody.Append(vbCrLf)
            End If

            ' Two parameter sources feed the same part layout: a text file of NAME=value lines at
            ' the path in parameter_set, or a database parameter set whose label is parameter_set.
            If g_bparametersFromFile Then
                'source is an application/params file
                Using sinput As Object = New StreamReader(parameter_set)
                    While Not sinput.EndOfStream
                        strLine = sinput.ReadLine()
                        ' Splits at the first "=" only, so a value may itself contain "=" (for
                        ' example "A=b=c" gives name A and value "b=c"); a line with no "=" gives
                        ' one field and is skipped.
                        fields = strLine.Split("=".ToCharArray(), 2)
                        If UBound(fields) = 1 Then
                            ' QUANTITATION is remembered in quant_method and is still sent as a
                            ' form part, because it falls outside the Else below.
                            If fields.Length = 2 And fields(0) = "QUANTITATION" Then
                                quant_method = fields(1)
                            End If
                            ' COM is kept as tagged_search_title and is not written into the form;
                            ' every other name is sent.
                            If fields.Length = 2 And fields(0) = "COM" Then
                                tagged_search_title = fields(1)
                            Else
                                ' Each tag_list entry holds a tag and its replacement separated by
                                ' Chr(0), and a USERNAME or USEREMAIL value equal to a tag is
                                ' swapped for its replacement. The loop walks all entries, so a
                                ' replacement that equals a later tag is replaced again.
                                If fields.Length = 2 And (fields(0) = "USERNAME" Or fields(0) = "USEREMAIL") Then
                                    For Each objTag In tag_list
                                        strTag = objTag.ToString
                                        values = strTag.Split(Chr(0))
                                        If fields(1) = values(0) Then fields(1) = values(1)
                                    Next
                                End If
                                formBody.Append("--")
                                formBody.Append(strBoundary)
                                formBody.Append(vbCrLf)
                                formBody.Append(strContent)
                                formBody.Append(Chr(34))
                                formBody.Append(fields(0))
                                formBody.Append(Chr(34))
                                formBody.Append(vbCrLf)
                                formBody.Append(vbCrLf)
                                formBody.Append(fields(1))
                                formBody.Append(vbCrLf)
                            End If
                        End If
                    End While
                End Using
            Else 'parameters from database
                Using db_connect As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    Dim rowsParams As DaemonParamsTable
                    Dim recParamsRow As DaemonParamsRow
                    Dim rowParamsValue As Object
                    Dim strField As String

                    rowsParams = New DaemonParamsTable(db_connect)
                    ' If no parameter set has this label, nothing beyond the fixed parts is added.
                    recParamsRow = rowsParams.GetParameterSetWithLabel(parameter_set)
                    If recParamsRow IsNot Nothing Then
                        With recParamsRow
                            For Each strField In .FieldNames
                                rowParamsValue = .Field(strField).Value
                                ' Fields with no value are skipped entirely, so they produce no
                                ' form part.
                                If rowParamsValue IsNot Nothing Then
                                    If strField = "QUANTITATION" Then
                                        quant_method = CStr(rowParamsValue)
                                    End If
                                    If strField = "COM" Then
                                        tagged_search_title = CStr(rowParamsValue)
                                    Else
                                        If strField = "USERNAME" Or strField = "USEREMAIL" Then
                                            For Each objTag In tag_list
                                                strTag = objTag.ToString
                                                values = strTag.Split(Chr(0))
                                                If rowParamsValue = values(0) Then rowParamsValue = values(1)
                                            Next
                                        End If
                                        formBody.Append("--")
                                        formBody.Append(strBoundary)
                                        formBody.Append(vbCrLf)
                                        formBody.Append(strContent)
                                        formBody.Append(Chr(34))
                                        formBody.Append(strField)
                                        formBody.Append(Chr(34))
                                        formBody.Append(vbCrLf)
                                        formBody.Append(vbCrLf)
                                        ' Integer and single-precision fields are formatted with
                                        ' the invariant culture, so numbers always use a period as
                                        ' the decimal separator whatever the machine's regional
                                        ' settings; other types are appended as they stand.
                                        Select Case .Field(strField).Type
                                            Case eDaemonDataFieldType.DaemonDataTypeLongInt, eDaemonDataFieldType.DaemonDataTypeSmallInt
                                                formBody.Append(CInt(rowParamsValue).ToString(System.Globalization.CultureInfo.InvariantCulture))
                                            Case eDaemonDataFieldType.DaemonDataTypeSingle
                                                formBody.Append(CSng(rowParamsValue).ToString(System.Globalization.CultureInfo.InvariantCulture))
                                            Case Else
                                                formBody.Append(rowParamsValue)
                                        End Select
                                        formBody.Append(vbCrLf)
                                    End If
                                End If
                            Next
                        End With
                    End If
                End Using
            End If
            strMimeProto = formBody.ToString()
        Catch ex As Exception
            strMsg = "(MDS1015) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", strMsg)
        End Try

    End Sub

    Protected Sub SearchRunning()
        Dim strXML As String
        Dim ar() As String, delim As String, strStatus As String, rest As String
        Dim strMsg As String

        ' Polls the remote task once per call and acts on its status line. State changes happen
        ' through PauseTask, AbandonSearch, RetrySearch or FollowUp, and any other outcome just
        ' returns so the next call polls again.
        Console.WriteLine(Now() & " " & uID & " Enter SearchRunning")
        On Error GoTo Err_SearchRunning

        ' A pending pause request takes priority over polling: the searching flag and the request
        ' are both cleared before PauseTask runs.
        If PleasePause Then
            my_job_searching = False
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        ' Subtracting OLE Automation dates gives days, so 10/86400 of a day is 10 seconds; status
        ' is not checked until the job has been submitted for at least that long.
        If Date.FromOADate(Now.ToOADate - my_job_submitted.ToOADate) < Date.FromOADate(10 / 86400) Then Exit Sub
        If Not GetHttpDocWithLogin(task_mascot_url, "client.pl?status&task_id=" & mascot_task_id, strXML) Then Exit Sub

        ' The response may use CRLF or bare LF line ends. Only the first line is used, read as
        ' status=rest, or as a bare status when it has no "=". Example: "problem=disk full" gives
        ' status "problem" and rest "disk full".
        If InStr(strXML, vbCrLf) Then
            delim = vbCrLf
        Else
            delim = vbLf
        End If
        ar = Split(strXML, delim)
        If IsArray(ar) Then
            If UBound(ar) > -1 Then strXML = ar(0)
        End If
        If InStr(strXML, "=") > 0 Then
            ar = Split(strXML, "=", 2)
            If IsArray(ar) Then
                strStatus = ar(0)
                If UBound(ar) > 0 Then rest = ar(1)
            End If
        Else
            strStatus = strXML
        End If

        Select Case LCase(strStatus)
            Case "problem"
                ' A problem is only logged; the job keeps its current state and is polled again on
                ' a later call.
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1148) " & rest)
                Exit Sub
            Case "unknown_id"
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1149) Invalid task ID")
                If System.IO.File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
                    StatusInfo.StatusMsg = "Invalid task ID"
                    UpdateDistillerSearchStatus(StatusInfo)
                End If
                AbandonSearch()
                Exit Sub
            Case "id_assigned"
                ' 4/24 of a day is 4 hours; a task that has only been assigned an ID for longer
                ' than that is retried, otherwise nothing happens and polling continues.
                If Date.FromOADate(Now.ToOADate - my_job_submitted.ToOADate) > Date.FromOADate(4 / 24) Then
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1150) Failed to reach queued or running status after 4 hours")
                    If System.IO.File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
                        StatusInfo.StatusMsg = "Failed to reach queued or running status after 4 hours"
                        UpdateDistillerSearchStatus(StatusInfo)
                    End If
                    RetrySearch()
                    Exit Sub
                End If
            Case "queued"
            Case "running"
                ' A pending priority change is sent once while the task runs and then reset to -1
                ' so it is not sent again; the response is not checked.
                If temp_search_priority > -1 Then
                    GetHttpDocWithLogin(task_mascot_url, "client.pl?nice_job&task_id=" & mascot_task_id & "&nice_value=" & CStr(temp_search_priority), strXML)
                    temp_search_priority = -1
                End If
            Case "complete"
                'in case results_continue.pl has failed, we ask client.pl to regenerate the results cache
                If GetHttpDocWithLogin(task_mascot_url, "client.pl?create_results_cache&task_id=" & mascot_task_id, strXML) Then
                    If InStr(strXML, "request-accepted") Then
                        System.Threading.Thread.Sleep(5000)
                        If GetHttpDocWithLogin(task_mascot_url, "client.pl?results_cache_status&task_id=" & mascot_task_id, strXML) Then
                            If InStr(strXML, "creating") Then Exit Sub
                        End If
                    End If
                End If

                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search completed")
                FollowUp(0)
                Exit Sub
            Case "error"
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "Search completed (with error)")
                ' For an error status the rest of the line is converted to a Short code for
                ' FollowUp; a non-numeric rest raises an error that lands in the handler below.
                FollowUp(CShort(rest))
                Exit Sub
            Case "searchcontrol-error"
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1151) Error return from ms-searchcontrol.exe: " & rest)
                Exit Sub
            Case Else
        End Select
        Exit Sub

Err_SearchRunning:
        ' Resume clears the error state before the routine leaves through the label.
        strMsg = "(MDS1016) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strMsg)
        Resume Exit_SearchRunning
Exit_SearchRunning:
        On Error Resume Next
    End Sub

    Protected Function ParseResult(ByRef strAccession As String, ByRef lngMass As Integer, ByRef lngScore As Integer, ByRef strDescription As String, ByRef strDatabase As String, ByRef strFileName As String, ByRef results As RESULT_INFO) As Boolean
        Dim strResults As String, i As Integer
        ' Outputs are preset to a no-result state so callers get readable values on every early
        ' exit. Returns False when the summary could not be fetched or lacked a completion marker,
        ' and True when it was parsed, reported a problem, or ended in one of the handlers below.
        ParseResult = False
        strAccession = "<no result>"
        lngScore = 0
        lngMass = 0
        strDescription = "Unable to retrieve result summary"
        On Error GoTo Err_ParseResult
        Dim strLine As String
        Dim version As String = ""
        If GetHttpDocWithLogin(task_mascot_url, "client.pl?version", version) Then
            ' Keeps the text after "Version" and the following space, then strips trailing
            ' characters with codes below 33. Example: "Server Version 2.5.0" plus LF (21
            ' characters) has "Version" at position 8, so Right keeps 21-8-7 = 6 characters,
            ' "2.5.0" plus LF, and the loop drops the LF.
            version = Right(version, Len(version) - InStr(version, "Version") - 7)
            While AscW(Right(version, 1)) < 33
                version = Left(version, Len(version) - 1)
            End While
        End If
        'ion_cutoff results >= 2.4.103
        strLine = "client.pl?results_header&task_id=" & mascot_task_id
        ' The compact header request is used only for servers at 2.4.103 or later when follow_up
        ' is zero; older servers, or a follow_up above zero, get the full results listing.
        If Not AtLeastVersion(version, "2.4.103") Or (follow_up > 0) Then
            strLine = "client.pl?results&task_id=" & mascot_task_id
        End If
        If Not GetHttpDocWithLogin(task_mascot_url, strLine, strResults) Then
            strLine = "(MDS1185) Possible timeout waiting for result summary. Will try again in 1 hour."
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, strLine)
            Exit Function
        End If
        Dim delim As String
        'calculate delim
        If InStr(strResults, vbCrLf) Then
            delim = vbCrLf
        Else
            delim = vbLf
        End If
        Dim ar() As String = Split(strResults, delim)
        ' results.lines keeps every raw line of the response.
        results.lines = ar
        ' From here a run-time error goes to Failed_ParseResult, which reports the tail of the
        ' response rather than the generic error.
        On Error GoTo Failed_ParseResult
        If IsArray(ar) Then
            For i = 0 To UBound(ar)
                If InStr(ar(i), "=") > 0 Then
                    Dim temp() As String = Split(ar(i), "=", 2)
                    If UBound(temp) > 0 Then
                        ' Lines are read as key=value, split at the first "=". Scanning stops at
                        ' ionquery1 or selectpeptides, the markers that the summary is complete,
                        ' so keys after them are not read.
                        Select Case temp(0)
                            Case "file"
                                results.file = temp(1)
                            Case "release"
                                results.release = temp(1)
                            Case "queries"
                                results.queries = CInt(temp(1))
                            Case "num_hits"
                                results.num_hits = CInt(temp(1))
                            Case "h1"
                                results.h1 = temp(1)
                            Case "h1_text"
                                results.h1_text = temp(1)
                            Case "sigscoreprot"
                                results.sigscoreprot = Double.Parse(temp(1), System.Globalization.CultureInfo.InvariantCulture)
                            Case "resultsperlscript"
                                results.resultsperlscript = temp(1)
                            Case "ionquery1"
                                ParseResult = True
                                Exit For
                            Case "selectpeptides"
                                results.selectpeptides = CShort(temp(1))
                                ParseResult = True
                                Exit For
                            Case "problem"
                                ' A problem line returns True at once, leaving the preset
                                ' no-result outputs and any fields already stored in results.
                                Return True
                            Case Else
                        End Select
                    End If
                End If
            Next
            ' Without a marker the response is treated as incomplete, and False is returned after
            ' logging.
            If Not ParseResult Then
                strLine = "(MDS1179) Possible timeout waiting for result summary. Will try again in 1 hour."
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, strLine)
                Exit Function
            End If
            If Not AtLeastVersion(version, "2.4.103") Or (follow_up > 0) Then
                ' For the full listing, selectpeptides is re-read from the last line that holds
                ' "=". The scan stops at that line whatever its key, so the value changes only
                ' when the last key is selectpeptides.
                For i = UBound(ar) To 0 Step -1
                    If InStr(ar(i), "=") > 0 Then
                        Dim temp() As String = Split(ar(i), "=", 2)
                        If UBound(temp) > 0 Then
                            If temp(0) = "selectpeptides" Then results.selectpeptides = CShort(temp(1))
                        End If
                        Exit For
                    End If
                Next
            End If
            strFileName = results.file
            strDatabase = results.release
            ' h1 is comma-separated; accession, score and mass come from positions 0, 1 and 3 and
            ' are taken only when at least four fields exist. Val reads the leading number, so
            ' "45.6abc" gives 45.6 and CInt rounds it to 46. The description is capped at 250
            ' characters.
            If results.num_hits > 0 Then
                ar = Split(results.h1, ",")
                If IsArray(ar) Then
                    If UBound(ar) > 2 Then
                        strAccession = ar(0)
                        lngScore = CInt(Val(ar(1)))
                        lngMass = CInt(Val(ar(3)))
                    End If
                End If
                strDescription = Left(results.h1_text, 250)
            Else
                strDescription = "Search did not return any significant hits"
            End If

            'results file at back end?
            results.resultsUrl = ""
            ' A results URL is built only when a file was reported, using the server's named
            ' results script or master_results.pl when none is named.
            If results.file > "" Then
                If results.resultsperlscript > "" Then
                    strLine = task_mascot_url & results.resultsperlscript & "?file="
                Else
                    strLine = task_mascot_url & "master_results.pl?file="
                End If
                ' Collapses the first "/cgi/../cgi/" into "/cgi/": Left keeps text up to and
                ' including the first "/cgi/", and Right keeps what follows the 12-character
                ' sequence. Example: ".../cgi/../cgi/x.pl?file=" becomes ".../cgi/x.pl?file=".
                If InStr(strLine, "/cgi/../cgi/") > 0 Then
                    strLine = Left(strLine, InStr(strLine, "/cgi/../cgi/") + 4) & Right(strLine, Len(strLine) - InStr(strLine, "/cgi/../cgi/") - 11)
                End If
                results.resultsUrl = strLine & results.file
            End If
            ' The PostSearch external step receives the results file and URL; if it reports
            ' failure, the pause request flag is cleared and the task is paused.
            If Not ExternalProcess("PostSearch", results.file, results.resultsUrl) Then
                PleasePause = False
                PauseTask()
            End If
        End If
        Exit Function

Failed_ParseResult:
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1152) Failed to parse response from ms-searchcontrol.exe: last 250 characters are in result description field")
        ' On a parse failure the outputs mark the result as an error, and the last 250 characters
        ' of the response become the description so the cause stays visible.
        strFileName = " "
        strDatabase = " "
        strAccession = "<error>"
        lngScore = 0
        lngMass = 0
        strDescription = Right(strResults, 250)
        Return True

Err_ParseResult:
        ' A failure before the response was split, such as in the version lookup, is logged and
        ' still returns True with the preset no-result outputs.
        strLine = "(MDS1018) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strLine)
        Return True
    End Function

    Protected Sub HangOnStatus(ByRef strAccession As String, ByRef lngMass As Integer, ByRef lngScore As Integer, ByRef strDescription As String, ByRef strDatabase As String, ByRef strResultsurl As String)
        On Error GoTo Err_HangOnStatus
        ' Builds a results row from ParseResult's outputs and job fields and stores it with
        ' TryToAddNew; a failure is logged and not retried here.
        Dim rowResults As New DaemonResultRow
        Dim strMsg As String

        With rowResults
            .task_UID = uID
            ' Empty strings are skipped so those columns keep the row's defaults.
            If strAccession > "" Then .accession = strAccession
            .hit_mass = lngMass
            .hit_score = lngScore
            If strDescription > "" Then .title_text = strDescription
            If strDatabase > "" Then .seq_database = strDatabase
            ' The data file path is stored in UNC form.
            .input_data_file = UNCPath.GetUNCPath(my_data_path).UNCName
            ' The search title is stored as the result comment, cut to 255 characters.
            If my_search_title > "" Then .result_comment = Left(my_search_title, 255)
            ' "<error>" is the accession ParseResult sets on a parse failure; in that case no
            ' results URL is stored.
            If strAccession <> "<error>" Then
                If strResultsurl > "" Then .result_url = strResultsurl
            End If
            .submitted = my_job_submitted
            .returned = Now()
            .auto_print = auto_print
            ' The project path, in UNC form, is recorded only when a file exists at rover_path.
            If System.IO.File.Exists(rover_path) Then .distiller_project = UNCPath.GetUNCPath(rover_path).UNCName
        End With

        Using db_connect As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim rowsResults As New DaemonResultTable(db_connect)
            TryToAddNew(rowsResults, rowResults)
        End Using
        Exit Sub

Err_HangOnStatus:
        strMsg = "(MDS1019) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strMsg)

    End Sub
End Class
