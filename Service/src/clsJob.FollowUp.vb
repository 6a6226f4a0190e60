' Handles what a job does once a search has ended, and how its lifecycle state changes. FollowUp
' is the main path: it takes the search's error code, retries on code 51 and gathers the result
' summary through ParseResult. From follow_up, fu_score and the per-query scores it decides
' whether the file needs another search, then reschedules it, adds it as a new file row of another
' task, or records and exports the results. RetrySearch, TaskComplete, PauseTask, ResumeTask and
' CancelTask set my_status and the task list entry together. FollowUp and RetrySearch end in
' PauseTask when PleasePause was set while the search ran.
Option Strict Off
Option Explicit On
Imports MascotLib
Imports MascotDataAccess

Partial Friend Class clsJob

  ''' <summary>
  ''' Asks the export script to write the results of resfile to the path MungFilePath builds from
  ''' my_data_path and "export". A failure is only logged and is never raised to the caller.
  ''' </summary>
  Protected Sub ExportResults(ByVal resfile As String)
    Dim response As HttpRequestResponse
    Dim ok As Boolean
    Dim errText As String
    Dim cgicmd As String

    cgicmd = "export_dat_2.pl?file=" & resfile & "&"
    ' The session fragment is added only when there is a session and security is on, so the script
    ' runs under that login.
    If (sessionID <> "") And MascotSecurityEnabled Then
      cgicmd = cgicmd & "sessionID=" & sessionID & "&"
    End If
    cgicmd = cgicmd & export_fields

    ' The logged command has the sessionID fragment removed, so the session id does not appear in
    ' the log.
    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Exporting search results using " & Replace(cgicmd, "sessionID=" & sessionID & "&", ""))
    response = New HttpRequestResponse("", task_mascot_url & cgicmd)
    Try
      ok = response.SendRequestMime(MungFilePath(my_data_path, "export"), errText)
      If Not ok Then Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1181) Export of search results failed: " & errText)
    Catch ex As Exception
      ' errText may already hold a message set by SendRequestMime before it threw, so the
      ' exception text is used only when errText is still empty.
      If errText = "" Then errText = ex.Message
      Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1181) Export of search results failed: " & errText)
    End Try
  End Sub

  ''' <summary>
  ''' Ends a finished task. The status is set to completed before PostTask runs. If PostTask fails,
  ''' the task is paused instead and the logout, timer and colJobs steps are skipped. Any error is
  ''' only logged, and the steps after it do not run.
  ''' </summary>
  Protected Sub TaskComplete()
    Dim ok As Boolean
    Dim errText As String

    Console.WriteLine(Now & " " & uID & " Enter TaskComplete")

    On Error GoTo ERR_HANDLER

    my_status = "completed"
    g_TaskList.SetTaskStatus(uID, "completed")

    If Not ExternalProcess("PostTask", "", "") Then
      PleasePause = False
      PauseTask()
      Exit Sub
    End If

    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Task completed")

    If (sessionID <> "") And MascotSecurityEnabled Then
      ok = Utilities.GetHttpDocWrapper(task_mascot_url & "login.pl?display=nothing&onerrdisplay=nothing&action=logout&sessionID=" & sessionID, True, errText)
    End If

    ' The timer is stopped before it is disposed, then the job is dropped from colJobs under the
    ' same "T" plus control index key used by CancelTask.
    Call StopTimer()
    Call m_Timer.Dispose()

    Call colJobs.Remove("T" & my_control_index)

    Exit Sub

ERR_HANDLER:
    errText = "(MDS1020) " & Err.Number & ": " & Err.Description
    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", errText)
  End Sub

  ''' <summary>
  ''' Sends the current file back for another search after the server turned it down. It clears the
  ''' searching flag and the file's mascot_task_id, then saves m_Filelist. If the save fails it
  ''' returns without checking for a pause.
  ''' </summary>
  Protected Sub RetrySearch()
    On Error GoTo ERR_HANDLER

    my_job_searching = False
    m_CurrentFile.mascot_task_id = Nothing

    If Not TryToUpdate(m_Filelist) Then
      Exit Sub
    End If

    If PleasePause Then
      PleasePause = False
      Call PauseTask()
      Exit Sub
    End If

    Exit Sub
' Resume leaves the error state, and On Error Resume Next below makes sure the flag reset and
' PauseTask both run even if one of them fails.
ERR_HANDLER:
    Dim errText As String

    errText = "(MDS1021) " & Err.Number & ": " & Err.Description
    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, errText)
    Resume ERR_HANDLER2

ERR_HANDLER2:
    ' Need to be sure we get these executed
    On Error Resume Next

    my_job_searching = False

    PleasePause = False
    Call PauseTask()
  End Sub

  ''' <summary>
  ''' Stops the timer before changing the status, so no further timer work runs on a paused task.
  ''' Errors are logged, not raised.
  ''' </summary>
  Public Sub PauseTask()
    Dim errText As String

    Try
      Call StopTimer()

      my_status = "paused"
      g_TaskList.SetTaskStatus(uID, "paused", , "OK")

      Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Task paused")
    Catch ex As Exception
      errText = "(MDS1022) : " & ex.Message
      Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", errText)
    End Try
  End Sub

  ''' <summary>
  ''' Sets the status before restarting the timer. If SetTaskStatus throws, the timer is not
  ''' started.
  ''' </summary>
  Public Sub ResumeTask()
    On Error GoTo ERR_HANDLER

    my_status = "running"
    g_TaskList.SetTaskStatus(uID, "running", , "OK")

    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Task resumed by user")

    Call StartTimer()

    Exit Sub

ERR_HANDLER:
    Dim errText As String

    errText = "(MDS1023) " & Err.Number & ": " & Err.Description
    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", errText)
  End Sub

  ''' <summary>
  ''' Tears the job down after a user cancel. It drops the file references, closes the task's DB
  ''' connection, logs out any session, disposes the timer and removes the job from colJobs. It
  ''' closes the change notification handle only when one was opened, since hWatched is nonzero only
  ''' then. An error stops the remaining steps.
  ''' </summary>
  Public Sub CancelTask()
    Dim ok As Boolean
    Dim errText As String

    On Error GoTo ERR_HANDLER

    my_status = "cancelled"
    g_TaskList.SetTaskStatus(uID, "cancelled", , "OK")

    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Task cancelled by user")

    m_CurrentFile = Nothing
    m_Filelist = Nothing
    TaskDBConn.Close()
    TaskDBConn = Nothing

    If (sessionID <> "") And MascotSecurityEnabled Then
      ok = Utilities.GetHttpDocWrapper(task_mascot_url & "login.pl?display=nothing&onerrdisplay=nothing&action=logout&sessionID=" & sessionID, True, errText)
    End If

    Call StopTimer()
    Call m_Timer.Dispose()

    Call colJobs.Remove("T" & my_control_index)
    If hWatched <> 0 Then
      Call FindCloseChangeNotification(hWatched)
    End If
    Exit Sub

ERR_HANDLER:
    errText = "(MDS1024) " & Err.Number & ": " & Err.Description
    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", errText)
  End Sub

  ''' <summary>
  ''' ErrorCode below zero means the search was killed (-2) or crashed. 51 leads to a delayed retry.
  ''' Zero or above means a result summary should be fetched.
  ''' </summary>
  Protected Sub FollowUp(ByRef ErrorCode As Short)
    Dim result As RESULT_INFO
    Dim errText As String
    Dim hit_mass As Integer
    Dim score As Integer
    Dim i As Integer
    Dim req As Boolean
    Dim execute As Boolean
    Dim required As Boolean
    Dim next_action_date As Date
    Dim template_dat As String
    Dim query_title As String
    Dim intermediate_file As String
    Dim results_file As String
    Dim f As Short
    Dim height As Single
    Dim Th As Single
    Dim threshold As Single
    Dim v() As String
    Dim parts() As String
    Dim incr_score As Single
    Dim FileTable As DaemonFileTable
    Dim filerow As DaemonFileRow
    Dim accession As String
    Dim seq_database As String

    On Error GoTo ERR_HANDLER

    If ErrorCode = 51 Then
      Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "Server reports too many searches running, trying once more")
      ' The status monitor is updated only when the rover_path file exists and the import filter
      ' matches.
      If (System.IO.File.Exists(rover_path) And import_filter = "Mascot Distiller") Then
        StatusInfo.StatusMsg = "Too many searches running"
        StatusInfo.ErrorCode = 51
        UpdateDistillerSearchStatus(StatusInfo)
      End If
      ' Wait for a while before retrying it
      DelayTime(monitor_action_delay)
      Call RetrySearch()
      Exit Sub
    End If

    ' Get the report
    If ErrorCode < 0 Then
      ' Search had an error code less than 0 (e.g. it was killed by the operator)
      results_file = " "
      seq_database = " "
      accession = "<error>"
      score = 0
      hit_mass = 0
      If ErrorCode = -2 Then
        errText = "Search killed"
      Else
        errText = "Search Crashed"
      End If
    Else
      ' Search had an error code of 0 or more (e.g. 0, 51, 54, 55)
      For i = 1 To 5
        ' ParseResult is tried up to five times, with a one-hour sleep (3,600,000 ms) after each
        ' failed attempt. result is reset after each failure, so a failed parse leaves no partial
        ' data behind.
        If ParseResult(accession, hit_mass, score, errText, seq_database, results_file, result) Then
          Exit For
        Else
          result = Nothing
          System.Threading.Thread.Sleep(3600000)
        End If
      Next
    End If

    If results_file = "" Then
      ' No results file
      results_file = " "
      seq_database = " "
      accession = "<error>"
      score = 0
      hit_mass = 0
      ' A positive code gets the server's own error text, cut to 250 characters. Zero or below
      ' gets a generic message.
      If ErrorCode > 0 Then
        errText = Left(GetMascotErrorText(task_mascot_url, ErrorCode, mascot_task_id), 250)
      Else
        errText = "Unable to retrieve result summary"
      End If
    End If

    ' Update the Mascot Distiller monitor
    If (System.IO.File.Exists(rover_path) And import_filter = "Mascot Distiller") Then
      If ErrorCode <> 0 Then
        StatusInfo.StatusMsg = errText
      Else
        StatusInfo.StatusMsg = "Search complete"
      End If
      StatusInfo.ErrorCode = ErrorCode
      StatusInfo.ResultsFile = results_file
      UpdateDistillerSearchStatus(StatusInfo)

      ' Quantitation starts only for a successful search when DistillerSearchOK is set.
      If (StatusInfo.StatusMsg = "Search complete" And DistillerSearchOK) Then
        DistillerQuantitateInit()
      End If

    End If

    ' Initialise follow-up actions
    next_action_date = dtYearZero
    req = True
    execute = True
    required = False
    incr_score = 0
    ' The intermediate file is built as multipart form-data: a boundary line, a header, then the
    ' value. It holds the results file, the original search parameters when they can be fetched,
    ' and then one QUE part per query kept below.
    If (follow_up > 0) And (result.queries > 0) And (result.selectpeptides = 1) Then
      f = FreeFile()
      intermediate_file = IO.Path.Combine(my_peak_list_cache, file_number & ".intermediate")
      FileOpen(f, intermediate_file, OpenMode.Output)
      PrintLine(f, "-----------------------------gc0p4Jq49782jU35Frq980")
      PrintLine(f, "Content-Disposition: form-data; name=""INTERMEDIATE""" & vbCrLf)
      PrintLine(f, results_file)
      If GetHttpDocWithLogin(task_mascot_url, "client.pl?user_params&task_id=" & mascot_task_id, template_dat) Then
        If template_dat <> "" Then
          ' Store the template_dat file
          PrintLine(f, "-----------------------------gc0p4Jq49782jU35Frq980")
          PrintLine(f, "Content-Disposition: form-data; name=""QUE""" & vbCrLf)
          PrintLine(f, template_dat)
        End If
      End If
    End If
    If follow_up = 2 Then
      If fu_score >= 1 Then
        ' incr_score is ten times the log10 of fu_score divided by 20. For example, fu_score 200
        ' gives 10, 20 gives 0 and 2 gives -10. Values below 1 are rejected because the log would
        ' be zero or negative.
        incr_score = 10 * (Math.Log(fu_score) - Math.Log(20)) / Math.Log(10)
      Else
        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1153) Invalid probability criterion for follow-up")
      End If
    End If
    ' Loop through results queries looking for queries for re-run
    If (follow_up > 0) And (result.queries > 0) And (result.selectpeptides = 1) Then
      ' Incremental search is only looking at highest scoring protein
      threshold = fu_score
      ' find start of quantitation results
      i = 0
      ' The query block starts at the first line beginning "ionquery". If there is no such line, i
      ' ends past the array and the loop below never runs.
      Do Until (i > UBound(result.lines)) OrElse (Left(result.lines(i), 8) = "ionquery")
        i = i + 1
      Loop
      ' Each query uses three consecutive lines: title, peak height, then peptide threshold.
      ' Parsing stops when fewer than three lines remain.
      While i + 2 <= UBound(result.lines)
        query_title = ""
        If InStr(result.lines(i), "=") > 0 Then
          v = Split(result.lines(i), "=", 2)
          If UBound(v) > 0 Then
            query_title = v(1)
          End If
        End If
        ' peak height
        height = 0
        If InStr(result.lines(i + 1), "=") > 0 Then
          v = Split(result.lines(i + 1), "=", 2)
          If UBound(v) > 0 Then
            height = Single.Parse(v(1), System.Globalization.CultureInfo.InvariantCulture)
          End If
        End If
        ' peptide score
        Th = 0
        If InStr(result.lines(i + 2), "=") > 0 Then
          v = Split(result.lines(i + 2), "=", 2)
          If UBound(v) > 0 Then
            Th = Single.Parse(v(1), System.Globalization.CultureInfo.InvariantCulture)
          End If
        End If
        ' In mode 2 each query's threshold is its own Th plus incr_score. In mode 1 it stays
        ' fu_score for every query.
        If follow_up = 2 Then threshold = Th + incr_score
        ' A query is kept for re-run if it has no height, if Th is -1, or if its height is below
        ' the threshold. For example, height 35 with Th 30 and incr_score 10 gives threshold 40,
        ' so the query is kept.
        If (height = 0) Or (Th = -1) Or (height < threshold) Then
          ' don't toss this one
          req = False
          ' save query TITLE
          PrintLine(f, "-----------------------------gc0p4Jq49782jU35Frq980")
          PrintLine(f, "Content-Disposition: form-data; name=""QUE""" & vbCrLf)
          PrintLine(f, query_title)
        Else
          ' do this one!
          execute = False
        End If
        i = i + 3
      End While
      If req = False Then
        required = True
      End If
    End If
    ' This uses the same condition that opened f, so f is closed exactly when it was opened.
    If (follow_up > 0) And (result.queries > 0) And (result.selectpeptides = 1) Then
      FileClose(f)
    End If
    ' qualify results for follow-up
    If result.selectpeptides = 0 Then
      ' protein match
      If follow_up = 1 Then
        If score < fu_score Then
          required = True
        End If
      ElseIf follow_up = 2 Then
        ' For protein matches, follow-up is needed when the top score is below fu_score in mode 1,
        ' or below sigscoreprot plus incr_score in mode 2.
        If score < (result.sigscoreprot + incr_score) Then
          required = True
        End If
      End If
    End If
    If required Then
      ' repeat or follow up
      If fu_repeat Then
        ' repeat the search in the next fixed interval
        Select Case fu_interval
          Case "minutes"
            next_action_date = Date.Now.AddMinutes(fu_number)
          Case "hours"
            next_action_date = Date.Now.AddHours(fu_number)
          Case "days"
            next_action_date = Date.Now.AddDays(fu_number)
          Case "weeks"
            next_action_date = Date.Now.AddDays(fu_number * 7)
          Case "months"
            next_action_date = Date.Now.AddMonths(fu_number)
        End Select
        ' change intermediate
        If (result.selectpeptides = 1) And (Not req) Then
          m_CurrentFile = m_Filelist.GetFileNumber(file_number)
          If IO.File.Exists(intermediate_file) Then
            If New System.IO.FileInfo(intermediate_file).Length > 0 Then
              m_CurrentFile.intermediate = UNCPath.GetUNCPath(intermediate_file).UNCName
            End If
          End If
          If Not TryToUpdate(m_Filelist) Then
            Exit Sub
          End If

        End If
      ElseIf fu_move Then
        ' fu_task must start with a digit and contain a space. Its first word is taken as the
        ' target task's UID.
        If (fu_task = "--- None ---") Or (Not fu_task Like "#* *") Then
          Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1154) Follow-up task not specified")
        Else
          parts = Split(fu_task, " ")
          If CInt(parts(0)) < 1 Then
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1155) Follow-up task (" & fu_task & ") does not exist")
          Else
            ' This Using block opens its own connection, which is disposed when the block ends,
            ' including the GoTo exit.
            Using TaskDBConn As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
              FileTable = New DaemonFileTable(TaskDBConn)
              filerow = New DaemonFileRow

              With filerow
                .task_UID = Convert.ToInt32(parts(0))
                .file_name = UNCPath.GetUNCPath(my_data_path).UNCName
                .next_action = System.DateTime.Now
                ' create new task with "Search title" = old task "Secondary title"
                If secondary_search_title > "" Then
                  .file_comment = Left(secondary_search_title, 255)
                End If
                ' change intermediate
                If (result.selectpeptides = 1) And (Not req) Then
                  If IO.File.Exists(intermediate_file) Then
                    If New System.IO.FileInfo(intermediate_file).Length > 0 Then
                      .intermediate = UNCPath.GetUNCPath(intermediate_file).UNCName
                    End If
                  End If
                End If
                If peak_list_save > "" Then
                  .peak_list = peak_list_save
                ElseIf upload_path > "" Then
                  .peak_list = UNCPath.GetUNCPath(upload_path).UNCName
                End If
              End With
              ' If adding the row fails, the job skips recording results and updating next_action,
              ' and goes straight to the searching flag and pause check.
              If TryToAddNew(FileTable, filerow) = 0 Then
                GoTo L_SKIP
              End If
            End Using
          End If
        End If
      End If
    Else
      ' delete unwanted intermediate file
      On Error Resume Next
      If intermediate_file <> "" Then
        Kill(intermediate_file)
      End If
      On Error GoTo ERR_HANDLER
    End If

    ' Results are discarded only when follow-up is needed and no query passed its threshold. In
    ' protein mode execute stays True, so a low score alone is enough.
    If (fu_discard) And required And execute Then
      Call Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search results discarded (score of " & score & " less than specified threshold)")
    Else
      ' fill in result info in DB
      Call HangOnStatus(accession, hit_mass, score, errText, seq_database, result.resultsUrl)

      ' export search results
      If export_fields > "" Then
        ExportResults(result.file)
      End If
    End If

    ' Set NextAction, ready for next search
    ' File reference for this task must be updated to next_action field
    m_CurrentFile = m_Filelist.GetFileNumber(file_number)
    m_CurrentFile.next_action = next_action_date
    m_CurrentFile.mascot_task_id = Nothing

    If Not TryToUpdate(m_Filelist) Then
      Exit Sub
    End If

L_SKIP:
    my_job_searching = False

    ' A pause requested during the search is carried out only now that the search has finished.
    If PleasePause Then
      ' paused while waiting for search to finish
      PleasePause = False
      Call PauseTask()
      Exit Sub
    End If
    Exit Sub

ERR_HANDLER:
    Dim err_str As String

    err_str = "(MDS1025) " & Err.Number & ": " & Err.Description
    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, err_str)
    ' This leaves the error state so the cleanup below runs. On Error Resume Next then makes sure
    ' the flag reset and PauseTask both run.
    Resume ERR_HANDLER2

ERR_HANDLER2:
    ' Need to be sure we get these executed
    On Error Resume Next

    my_job_searching = False

    PleasePause = False
    Call PauseTask()

  End Sub

  Public ReadOnly Property Created() As Date
    Get
      Created = my_created
    End Get
  End Property

  Public ReadOnly Property Control_index() As Short
    Get
      Control_index = my_control_index
    End Get
  End Property

  Public ReadOnly Property Job_searching() As Boolean
    Get
      Job_searching = my_job_searching
    End Get
  End Property

  Public ReadOnly Property Job_processing() As Boolean
    Get
      Job_processing = my_job_processing
    End Get
  End Property

  Public ReadOnly Property Job_quanting() As Boolean
    Get
      Job_quanting = my_job_quanting
    End Get
  End Property

  Public ReadOnly Property Job_import_generic() As Boolean
    Get
      Job_import_generic = my_job_import_generic
    End Get
  End Property

  Public ReadOnly Property Job_submitted() As Date
    Get
      Job_submitted = my_job_submitted
    End Get
  End Property

  Public ReadOnly Property Data_file() As String
    Get
      Data_file = my_data_file
    End Get
  End Property

  Public ReadOnly Property Data_path() As String
    Get
      Data_path = my_data_path
    End Get
  End Property

  Public ReadOnly Property Search_title() As String
    Get
      Search_title = my_search_title
    End Get
  End Property

  ''' <summary>
  ''' Only "now", "timed", "monitor" and "follower" are stored. Any other value is ignored and the
  ''' previous value is kept.
  ''' </summary>
  Public Property schedule_type() As String
    Get
      schedule_type = my_schedule_type
    End Get
    Set(ByVal Value As String)
      Select Case Value
        Case "now"
          my_schedule_type = "now"
        Case "timed"
          my_schedule_type = "timed"
        Case "monitor"
          my_schedule_type = "monitor"
        Case "follower"
          my_schedule_type = "follower"
      End Select
    End Set
  End Property

  ''' <summary>
  ''' The accepted values are the same ones FollowUp uses to compute the repeat date. Any other
  ''' value leaves the field unchanged.
  ''' </summary>
  Public Property fu_interval() As String
    Get
      fu_interval = my_fu_interval
    End Get
    Set(ByVal Value As String)
      Select Case Value
        Case "minutes"
          my_fu_interval = "minutes"
        Case "hours"
          my_fu_interval = "hours"
        Case "days"
          my_fu_interval = "days"
        Case "weeks"
          my_fu_interval = "weeks"
        Case "months"
          my_fu_interval = "months"
      End Select
    End Set
  End Property


  ''' <summary>
  ''' Only the five listed states are stored, and unknown values are ignored. The task methods above
  ''' write my_status directly and do not use this setter.
  ''' </summary>
  Public Property Status() As String
    Get
      Status = my_status
    End Get
    Set(ByVal Value As String)
      Select Case Value
        Case "running"
          my_status = "running"
        Case "paused"
          my_status = "paused"
        Case "completed"
          my_status = "completed"
        Case "cancelled"
          my_status = "cancelled"
        Case "new"
          my_status = "new"
      End Select
    End Set
  End Property

  ''' <summary>
  ''' FollowUp writes each file's intermediate file into this folder, named after the file number.
  ''' </summary>
  Public Property Peak_list_cache() As String
    Get
      Peak_list_cache = my_peak_list_cache
    End Get
    Set(ByVal Value As String)
      my_peak_list_cache = Value
    End Set
  End Property

End Class
