Imports System.Threading
Imports MascotLib
Imports MascotLib.Utilities

Partial Friend Class clsJob


#Region "  Member variables "

    Protected m_Timer As Timers.Timer = Nothing
    ''' <summary>
    ''' m_iSyncPoint guards one job, while the Shared m_iSharedSyncPoint is common to every clsJob
    ''' instance. Both are 0 when free and 1 when held.
    ''' </summary>
    Protected m_iSyncPoint As Integer = 0
    Protected Shared m_iSharedSyncPoint As Integer = 0
    Protected TaskDBConn As MascotDataAccess.MascotDBConnection = Nothing
    Protected m_Filelist As MascotLib.DaemonFileTable = Nothing
    Protected m_CurrentFile As MascotLib.DaemonFileRow = Nothing
    'database fields
    Public uID As Integer
    Public task_label As String
    Public parameter_set As String
    Public import_filter As String
    Public import_filter_path As String
    Public import_filter_description As String
    Public import_filter_output_extension As String
    Public filter_options As String
    Public filter_fields As String
    Public export_fields As String 'Only needed for V1 to V2 migration.
    Protected my_schedule_type As String
    Public new_files_only As Boolean
    Public sub_directories As Boolean
    Public start_time As Date 'Syntax differences cause date problem in MDB
    Public monitor_directory As String
    Public monitor_filename As String
    Public follow_up As Short
    Public fu_score As Int32
    Public fu_repeat As Boolean
    Public fu_number As Int32
    Protected my_fu_interval As String
    Public fu_move As Boolean
    Public fu_discard As Boolean
    Public fu_task As String
    Protected my_status As String
    Public auto_print As Boolean 'User wishes to print result after automated search
    Public pre_task_command As String
    Public pre_task_wait As Boolean 'Wait for termination of pre-task process
    Public pre_task_halt As Boolean 'Halt if no exit code or non-zero exit code
    Public pre_search_command As String
    Public pre_search_wait As Boolean
    Public pre_search_halt As Boolean
    Public post_search_command As String
    Public post_search_wait As Boolean
    Public post_search_halt As Boolean
    Public post_task_command As String
    Public post_task_wait As Boolean
    Public post_task_halt As Boolean
    Public msm_user_name As String
    Public merge_data_files As Boolean 'Intention is to set this depending on search type of the task
    Public search_priority As Short 'Intention is to force this to 1 forever
    Public mascot_user_id As String
    'state variables
    Protected my_created As Date
    Protected my_control_index As Short
    Protected my_job_searching As Boolean
    Protected my_job_processing As Boolean
    Protected my_job_quanting As Boolean
    Protected my_job_import_generic As Boolean
    Protected my_job_submitted As Date
    Protected my_data_file As String
    Protected my_data_path As String
    Protected my_search_title As String
    Protected my_peak_list_cache As String
    Public PleasePause As Boolean
    'Mascot search submission and monitoring
    Public mascot_task_id As String
    Public task_mascot_url As String 'May be use to select between sever
    Protected Const strBoundary As String = "---------------------------gc0p4Jq49782jU35Frq980"
    ''' <summary>
    ''' The header repeats the strBoundary text, so change both together.
    ''' </summary>
    Protected Const strHeader As String = _
        "multipart/form-data; boundary=---------------------------gc0p4Jq49782jU35Frq980" + vbCrLf
    Protected Const strContent As String = _
        "Content-Disposition: form-data; name="
    Protected FirstTime As Boolean
    Protected strMimeProto As String
    Protected strMime As String
    Protected file_number As Integer
    Protected next_class_action As Date
    'Following moved up from sub to remember if movement happened
    Protected monitor_list As Dictionary(Of String, String)
    Protected new_file_list As Dictionary(Of String, String)
    Protected tagged_search_title As String
    Protected secondary_search_title As String
    Protected tag_list As Collection
    Protected helperArg As String
    Protected upload_content As String
    Protected upload_path As String
    Protected temp_search_priority As Short
    Protected peak_list_save As String
    Protected oUtilXmlAccess As Object 'Declared as object to allow late binding
    'Import section
    Protected sFormat As String 'Mascot Parser / Masower data file format
    Protected SpecialProcessing As String = ""
    Protected SaveStdOut As Boolean = False
    Protected m_GenericProc As Process = Nothing
    Protected m_StdOut As IO.StreamWriter = Nothing
    Protected spoof_list As MascotLib.Utilities.MASCOT_USERS()
    Public sessionID As String 'Mascot login session - copied from Web GUI
    Public MascotSecurityEnabled As Boolean
    'Distiller stuff (Now used frivolously in Generic Import - hence name)
    Protected request As Net.HttpWebRequest 'Distiller request object (do once)
    Protected hWatched As Integer
    Protected StatusInfo As DISTILLER_STATUS_INFO
    Protected rover_path As String
    Protected quant_method As String 'Parameter token for current version
    Protected Extension As String 'Intended to be extension from current version
    Protected CurrentDistillerSample As Short 'Distiller Sample number for Monitor and Follower

#End Region

#Region "  Class control "

    Public Sub New()

        'Creates the timer object and sets the interval to the required
        'time - specified as a constant in the module.
        'Procedure begins when the timer raises an ElapsedEvent event.

        On Error GoTo InitFail
        monitor_list = New Dictionary(Of String, String)
        new_file_list = New Dictionary(Of String, String)
        my_created = Now
        next_class_action = Now
        FirstTime = True
        my_job_searching = False
        my_job_processing = False
        my_job_quanting = False
        my_control_index = TaskIndex 'For the benefit of DaemonStatus command
        ' timer_tick_delay is in seconds and the timer takes milliseconds; for example, 5 becomes
        ' 5000.
        StartTimer(timer_tick_delay * 1000) 'Instantiate with default interval
        Exit Sub
InitFail:
        ' Errors are only logged. The object is still created, possibly without a running timer.
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1012) " & Err.Number & ": " & Err.Description, False)
    End Sub

    Public Sub StartTimer(ByVal dInterval As Double)
        If m_Timer Is Nothing Then
            m_Timer = New Timers.Timer(dInterval)
            m_Timer.Enabled = True
            AddHandler m_Timer.Elapsed, AddressOf TimerElapsed
        Else
            ' The timer is stopped before its interval changes. An unchanged interval leaves the
            ' timer alone apart from the Start call.
            If m_Timer.Interval <> dInterval Then
                StopTimer()
                m_Timer.Interval = dInterval
            End If
        End If
        StartTimer()
    End Sub

    Public Sub StartTimer()
        If m_Timer Is Nothing Then
            Throw New MascotLib.MascotException(MascotLog.eEventLevel.eError, uID, task_label, " ", "Timer started without being initialised")
        Else
            m_Timer.Start()
        End If
    End Sub

    Public Sub StopTimer()
        ' Requires StartTimer(Double) to have created m_Timer first.
        m_Timer.Stop()
    End Sub

    Protected Sub TimerElapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)

        If FirstTime Then
            ' m_iSharedSyncPoint is Shared, so only one job's first pass (login, housekeeping,
            ' pre-task command) runs at a time across all jobs; the other jobs skip this tick and
            ' try again on the next.
            If Interlocked.CompareExchange(m_iSharedSyncPoint, 1, 0) <> 0 Then
                Console.WriteLine(Now & " " & uID & " FirstTime: Attempt to Take_Action blocked by m_iSharedSyncPoint")
                Exit Sub
            Else
                Console.WriteLine(Now & " " & uID & " FirstTime: Attempt to Take_Action allowed by m_iSharedSyncPoint")
            End If
            If Interlocked.CompareExchange(m_iSyncPoint, 1, 0) <> 0 Then
                Console.WriteLine(Now & " " & uID & " FirstTime: Attempt to Take_Action blocked by m_iSyncPoint")
                Interlocked.Exchange(m_iSharedSyncPoint, 0)
                Exit Sub
            End If
            Try
                Take_Action()
            Catch ex As Exception
                Dim ErrMessage As String = "(MDS1001) " & ex.Message
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", ErrMessage, False)
            Finally
                ' Both flags are released even when Take_Action throws. Otherwise this job, and
                ' every other job's first pass, would stay blocked.
                Interlocked.Exchange(m_iSharedSyncPoint, 0)
                Interlocked.Exchange(m_iSyncPoint, 0)
            End Try
            Exit Sub
        End If

        ' Timers.Timer raises Elapsed on pool threads, so a tick can arrive while the previous
        ' Take_Action is still running. The per-job flag drops such overlapping ticks instead of
        ' queuing them.
        If Interlocked.CompareExchange(m_iSyncPoint, 1, 0) <> 0 Then
            Console.WriteLine(Now & " " & uID & " Attempt to Take_Action blocked by m_iSyncPoint")
            Exit Sub
        End If

        Try
            Take_Action()
        Catch ex As Exception
            Dim ErrMessage As String = "(MDS1002) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", ErrMessage, False)
        Finally
            ' Stopping and restarting resets the countdown, so the next tick comes a full interval
            ' after this pass ends. A timer stopped during Take_Action stays stopped.
            If m_Timer.Enabled Then
                StopTimer()
                StartTimer()
            End If
            Interlocked.Exchange(m_iSyncPoint, 0)
        End Try

    End Sub

    Public Sub Take_Action()

        'Uses the data in the task database to decide what action to take, or
        'call a another child procedure to handle the next activity

        Dim intermediate As String 'intermediate data of the current file

        On Error GoTo ErrorHandler
        ' An empty sessionID means no login yet; everything below needs a session.
        If sessionID = "" Then
            If IsServerAlive(task_mascot_url) Then
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Connected to Mascot server at " & task_mascot_url, False)
            Else
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1141) Mascot server at " & task_mascot_url & " is not functioning correctly.", False)
                PauseTask()
                Exit Sub
            End If
            ' Steps run in order: server liveness, login, daemon permission, then spoof setup. Any
            ' failure pauses the task, and while sessionID stays empty the next attempt starts
            ' again from the liveness check.
            If Not MascotLogin(task_mascot_url, MascotLib.Utilities.MascotUserName, MascotLib.Utilities.MascotPassword, MascotSecurityEnabled) Then
                PauseTask()
                Exit Sub
            End If
            If Not isDaemonPermitted(task_mascot_url, False) Then
                PauseTask()
                Exit Sub
            End If
            SetMySpoof(task_mascot_url)
        End If
        'If search is in progress, check on its progress
        If my_job_searching Then
            SearchRunning()
            Exit Sub
        End If
        If my_job_processing Then
            ' True means the import finished. The jump skips file selection and reuses the upload
            ' prepared by the import.
            If ServiceDistiller() Then GoTo start_search Else Exit Sub
        End If
        If my_job_quanting Then
            DistillerQuantitateService()
            Exit Sub
        End If
        If my_job_import_generic Then
            If ServiceGeneric() Then GoTo start_search Else Exit Sub
        End If
        'Not currently searching - wait for time to check for next search
        If Date.Compare(next_class_action, Now) > 0 Then Exit Sub

        If FirstTime Then
            If Not Housekeeping() Then Exit Sub 'Sort out all the parameters
            If Not ExternalProcess("PreTask", "", "") Then 'pre-task processing...
                'Aborting early PreTask processing...
                PleasePause = False
                PauseTask() 'Pause with failure rather than exit to minimise Logout/Login attempts
                Exit Sub 'Failed to start - do try again soon
            End If
        Else
            'Release of resource for this operation as per Microsoft recommendations 2009-01-22
            m_Filelist = Nothing
            ' Requires Housekeeping on the first pass to have created TaskDBConn. Each later pass
            ' replaces the connection and reloads the file table, so database edits made elsewhere
            ' are seen.
            TaskDBConn.Close()
            TaskDBConn = Nothing

            TaskDBConn = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            m_Filelist = New MascotLib.DaemonFileTable(TaskDBConn, uID)
            m_Filelist.SortString = "next_action asc"
            m_Filelist.Reload() 'update


            'This is done to change the value of next_action, while maintaining the correct value for the entry in the monitor list - to prevent repeated requeuing
            If m_CurrentFile IsNot Nothing Then
                ' The row is looked up again by file_number in the freshly loaded table. Later
                ' updates then go through m_Filelist rather than a row of the discarded table.
                m_CurrentFile = m_Filelist.GetFileNumber(m_CurrentFile.file_number)
            End If
        End If

        Select Case my_schedule_type
            Case "monitor"
                If Not MonitorPrep() Then Exit Sub
            Case "follower"
                If Not FollowerPrep() Then Exit Sub
            Case Else
                'Prepare for contiguous batch searches
                If BatchPrep() Then GoTo launch_search
                If merge_data_files Then
                    If MergeDataFiles() Then
                        'Sucessfully merged files to merged task database record
                        'Move all the search data filenames into the comment so that the user can see the component parts of the overall search
                        merge_data_files = False 'Don't come this way again
                        FirstTime = False
                        Exit Sub
                        'Next pass should find the next search file
                        'and launch a process if it has not been done already.
                    End If
                End If
                'All done, start again
                TaskComplete()
                Exit Sub
        End Select
launch_search:
        ' On the first pass, preparation ends here; the search itself is only submitted on a later
        ' tick.
        If FirstTime Then
            '... and then call it once more at very next clock tick, to start bedding down
            FirstTime = False
            Exit Sub
        End If

        ' This is checked again because the prep routines above may have moved next_class_action
        ' forward.
        If Date.Compare(next_class_action, Now) > 0 Then Exit Sub

        'Concatenate all the various options together first.
        'Switches must not propagate from run to run
        'parameter log entry duplicated by change in lastrun date
        'A check is done in MonitorPrep for a change of status - so no need to do this here
        PrepDataPathParams()

        '27.11.02 following lines detect if the current record already had a search underway
        '12.06.03 but the overridden function, GetFieldOrDefault proofs against null value nonsense (can happen for follower jobs)
        If GetFieldOrDefault(m_CurrentFile.mascot_task_id, "") <> "" Then
            merge_data_files = False
            my_job_searching = True 'No need to spoof since search already submitted
            my_job_submitted = Now
            mascot_task_id = m_CurrentFile.mascot_task_id
            'Search too can be pre-processed by Generic Import
            'so data file handling must defer to the preceding code
            'unless this function was previously successful.
            my_search_title = GetFieldOrDefault(m_CurrentFile.file_comment, "")  'This is sometimes Null (vbNullString gives just ""
            If System.IO.File.Exists(rover_path) Then
                StatusInfo.TaskId = mascot_task_id
            End If
            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search has already been submitted", False)
            Exit Sub
        End If

        ' sFormat is cleared per file so a format set for one file does not carry over to the
        ' next.
        sFormat = ""
        'New code to handle intermediate file data
        intermediate = GetFieldOrDefault(m_CurrentFile.intermediate, "")
        If intermediate <> "" Then
            ' A leading "--" marks multipart content held in the database itself; anything else is
            ' taken as a file name.
            If Left(intermediate, 2) = "--" Then
                'Content begins -- so intermediate data is within the database
                upload_path = ""
                upload_content = intermediate
            Else
                upload_path = GetLocalName(intermediate)
                upload_content = ""
            End If
            'Continue to MakeMime to post the Temporary file to the Mascot server
        Else
            Select Case import_filter
                Case "--- None ---"
                    'If upload_path is not "" then the user has discarded the DI search result
                    If upload_path > "" Then
                        ' The comparison is true for any non-empty path. Files under
                        ' peak_list_root are sent as Mascot generic format.
                        If Left(upload_path, Len(peak_list_root)) = peak_list_root Then sFormat = "FORMAT=Mascot generic"
                    Else
                        upload_path = my_data_path
                    End If
                Case "Mascot Distiller"
                    If Not InitialiseDistiller() Then
                        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of Distiller problem", False)
                        PleasePause = False 'paranoia~15.12.03
                        PauseTask()
                        Exit Sub
                    End If

                    If Not m_CurrentFile.sample_number.HasValue Then
                        ' The sample number is assigned once and saved, so a retry reuses the same
                        ' Distiller entries.
                        m_CurrentFile.sample_number = CreateNewDistillerEntries()
                        If Not TryToUpdate(m_Filelist) Then
                            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of a task database problem", False)
                            PleasePause = False 'paranoia~15.12.03
                            PauseTask()
                            Exit Sub
                        End If
                    End If
                    ' Sample number 0 skips the Distiller import and goes on with whatever
                    ' upload_path already holds.
                    If m_CurrentFile.sample_number.Value = 0 Then Exit Select

                    If upload_path = "" Then
                        If ImportDistiller(m_CurrentFile.sample_number.Value) Then
                            'Destruction of distiller objects will be handled in the Batch part of this class when this calss is removed from service
                            Exit Sub 'Return asynchronously to this stage when Distiller completed the current sample.
                        Else
                            DestroyDistillerObjects()
                            'Proceed to server submission (Batch load has errors).
                            'if upload_path > "" ... then we are re-processing a distiller import
                        End If
                    End If

                Case Else 'Generic import filter
                    If upload_path = "" Then
                        If ImportGeneric(-1) Then
                            Exit Sub
                        End If
                    End If
            End Select
        End If
        'If files were just merged (no search to run), then the file table record is already updated.
start_search:
        'Update record in database, except for merged files which is robustly updated before calling TaskComplete().
        If merge_data_files Then
            ' The record is written now, before Exit, so the next merge pass sees this file as
            ' handled.
            m_CurrentFile.next_action = dtYearZero
            If Not TryToUpdate(m_Filelist) Then
                merge_data_files = False 'Just in case
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of a task database problem", False)
                PleasePause = False 'paranoia~15.12.03
                PauseTask()
            End If
            'Fall through to do a repeated merge on the next call (which should collect the next search)
            Exit Sub
        End If

        '...to launch a search for that match
        'In certain cases, we will have failed to extract data, or we might not intend to run the search.
        Dim bHaveData As Boolean = False 'For expedition
        If upload_content > "" Then
            bHaveData = True
        ElseIf upload_path > "" Then
            If System.IO.File.Exists(upload_path) Then
                ' Files of 3 bytes or fewer count as empty, so a file holding only a UTF-8 byte
                ' order mark (3 bytes) is not submitted.
                If (New System.IO.FileInfo(upload_path)).Length > 3 Then
                    bHaveData = True
                End If
            End If
        End If
        If Not bHaveData Then
            If GetFieldOrDefault(m_CurrentFile.intermediate, "") <> "" Then
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1142) No queries selected for repeat search?", False)
            Else
                Select Case import_filter
                    Case "--- None ---"
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1143) Could not read data file, is it a text file?", False)
                    Case "Mascot Distiller"
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1144) No data from Mascot Distiller (check parameters)", False)
                    Case Else
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1145) No output from " & import_filter_description & " (check parameters)", False)
                End Select
            End If
            'deal with a previously undecodeable file
            'clean_up stuff all performed by submit_search, so
            m_CurrentFile.next_action = dtYearZero 'Don't repeat all this stuff again - to minimise server traffic
            ' If this write fails, the task pauses before next_class_action is pushed back.
            If Not TryToUpdate(m_Filelist) Then
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of a task database problem", False)
                PleasePause = False 'paranoia~15.12.03
                PauseTask()
                Exit Sub
            End If

            ' no_data_delay is in seconds and OLE dates are in days. For example, 600 / 3600 / 24
            ' ≈ 0.00694 day, which is ten minutes later.
            next_class_action = Date.FromOADate(Now.ToOADate + no_data_delay / 3600 / 24)
            Exit Sub 'Repeat poll after the no-data delay - to act as a safe default
        End If

        If GetFieldOrDefault(m_CurrentFile.intermediate, "") = "" Then
            'Not a Repeat search for this file
            'Filter out all but first spectrum if PMF search requested by search parameters
            If System.IO.File.Exists(IO.Path.Combine(myAppDataPath, "Mascot_Daemon_PMF_stop_masses.txt")) And UCase(GetSearchParameterValue("SEARCH", "")) = "PMF" Then
                ' Only files under 64 KiB (65536 bytes) are read into memory. Larger files stay as
                ' a path and are not filtered.
                If (New System.IO.FileInfo(upload_path)).Length < 65536 Then
                    upload_content = SlurpCompleteFile(upload_path)
                    upload_path = ""
                End If
                'Carefully treat files with the peak list embedded
                If upload_content > "" AndAlso Not upload_content.Contains("BEGIN IONS") Then FilterOutStopMasses(upload_content)
            End If
        End If

        'If Mascot Parser is active, do its job here
        MakeMime()
        If Not ExternalProcess("PreSearch", "", "") Then 'pre-search processing...
            'Pre-search process may include knocking out some file data with StopMaster~14.12.01
            PleasePause = False 'paranoia~15.12.03
            PauseTask()
            Exit Sub
        End If
        'Post V2.4c startup and login are handle by the HttpLogin class
        SubmitSearch()
        Exit Sub

ErrorHandler:
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1013) " & Err.Number & ": " & Err.Description, False)

    End Sub

    Protected Function Housekeeping()

        'Sort out all the parameters

        Try
        Console.WriteLine(Now & " " & uID & " Enter Housekeeping")

        MakeTags() 'Prepare output filename tag infomation
        'retrieve records from search "file list" and "parameter set" tables
        If TaskDBConn IsNot Nothing Then TaskDBConn.Close()
        TaskDBConn = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
        m_Filelist = New MascotLib.DaemonFileTable(TaskDBConn, uID)
        m_Filelist.SortString = "next_action asc"
        m_Filelist.Reload()

        Dim bParamsFound As Boolean = False
        Dim ParamsTable As MascotLib.DaemonParamsTable
        Dim myDB As MascotDataAccess.MascotDBConnection

        ' The parameter set comes either from a file at the path parameter_set or from the
        ' database by label. Either way, a missing set pauses the task.
        If MascotLib.Utilities.g_bparametersFromFile Then
            If System.IO.File.Exists(parameter_set) Then bParamsFound = True
        Else
            myDB = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Try
                ParamsTable = New MascotLib.DaemonParamsTable(myDB)
                bParamsFound = ParamsTable.GetParameterSetWithLabel(parameter_set) IsNot Nothing
            Finally
                If myDB IsNot Nothing Then myDB.Dispose()
            End Try
        End If
        If bParamsFound Then
            MakeUpload()
        Else
            'Does not abort subsequent processing...
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1146) Parameter set (" & parameter_set & ") not found", False)
            PauseTask()
            Return False
        End If

        'Switches must not propagate from run to run
        'Make sure merge is only done for suitable job in particular if MIS is also wanted.
        If (my_schedule_type = "monitor") Or (my_schedule_type = "follower") Or m_Filelist.Count() < 2 Then merge_data_files = False

        'It is illogical to do MIS of merged files
        If merge_data_files And UCase(GetSearchParameterValue("SEARCH", "")) <> "MIS" Then
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1147) Data files can only be merged for MS/MS search", False)
            PauseTask()
            Return False 'Pause the task so as not to destroy neet file structure.
        End If

        'Only when not given (What use is this anyway? - first not backwards compatible with the Windows GUI - second is trivil...provide a nice dialogue)
        If import_filter <> "" And import_filter <> "--- None ---" And import_filter <> "Mascot Distiller" Then
            Dim prefStore As New MascotLib.PreferenceStore(MascotLib.PreferenceStore.eArea.Preferences, "Preferences", False)
            Try
                import_filter_path = prefStore.GetValue(import_filter)
                oUtilXmlAccess = New MascotLib.UtilXmlAccess(IO.Path.Combine(prefStore.GetValue("AppDataPath"), "daemon_di_utils.xml"), IO.Path.Combine(prefStore.GetValue("AppDataPath"), "daemon_di_utils_1.xsd"))
            Finally
                If prefStore IsNot Nothing Then prefStore.Dispose()
            End Try

            ' filter_fields is stored HTML-encoded and is decoded before it becomes the utility's
            ' outer XML.
            If filter_fields <> "" Then filter_fields = System.Net.WebUtility.HtmlDecode(filter_fields)
            oUtilXmlAccess.SetUtilityOuterXML(import_filter, filter_fields)
        End If

        Return True 'Housekeeping succeeded
        Catch
        ' Any failure is logged with MDS1014 here instead of being passed up to Take_Action.
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1014) " & Err.Number & ": " & Err.Description, False)
        End Try

    End Function

#End Region

#Region "  Server permissions and import hooks "

    ''' <summary>
    ''' Asks the server (login.pl action ispermitted) whether this session may run the daemon client
    ''' task. With security off every session may. A refusal is logged unless bSilent.
    ''' </summary>
    Protected Function isDaemonPermitted(ByVal sURL As String, ByVal bSilent As Boolean) As Boolean
        Return isPermitted(sURL, SECTASK_DAEMONCLIENT, bSilent, "(MDS1187) The login used on the server is not permitted to run daemon tasks")
    End Function

    ''' <summary>
    ''' Whether this session may upload quantitation results (SECTASK_UPLOAD_DISTILLER_XML).
    ''' </summary>
    Protected Function isInsightEnabled(ByVal sURL As String, ByVal bSilent As Boolean) As Boolean
        Return isPermitted(sURL, SECTASK_UPLOAD_DISTILLER_XML, bSilent, "(MDS1188) The login used on the server is not permitted to upload quantitation results")
    End Function

    Private Function isPermitted(ByVal sURL As String, ByVal iSecTask As Integer, ByVal bSilent As Boolean, ByVal sRefusal As String) As Boolean
        Dim RetStr As String = ""
        If Not MascotSecurityEnabled Then Return True
        If GetHttpDocWrapper(sURL & "login.pl?display=nothing&onerrdisplay=nothing&action=ispermitted&sessionID=" & sessionID & "&sectask=" & iSecTask, True, RetStr) Then
            For Each Line As String In RetStr.Split(vbCrLf.ToCharArray)
                If Line.StartsWith("error=") Then
                    If Val(Line.Substring(6)) = 0 Then Return True
                    Exit For
                End If
            Next
        End If
        If Not bSilent Then g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sRefusal, False)
        Return False
    End Function

    ''' <summary>
    ''' Puts the user the task searches as at spoof_list(0), the entry MakeTags and MakeUpload read:
    ''' the server's user whose id is mascot_user_id (or, without one, whose name is the login
    ''' name), else an entry holding only mascot_user_id.
    ''' </summary>
    Protected Sub SetMySpoof(ByVal sURL As String)
        Dim mySpoof As MASCOT_USERS = Nothing
        If mascot_user_id > "" Then mySpoof.user_id = CShort(Val(mascot_user_id))
        If GetSpoofList(sURL) Then
            For Each user As MASCOT_USERS In spoof_list
                If (mascot_user_id > "" And CStr(user.user_id) = mascot_user_id) Or (mascot_user_id = "" And user.user_name = MascotUserName) Then
                    mySpoof = user
                    Exit For
                End If
            Next
        End If
        ReDim spoof_list(0)
        spoof_list(0) = mySpoof
    End Sub

    ''' <summary>
    ''' The generic import cannot record its output: pause the task, as AbandonDistiller does.
    ''' </summary>
    Protected Function AbandonGeneric() As Boolean
        On Error Resume Next
        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of a task database problem", False)
        PleasePause = False
        PauseTask()
        my_job_import_generic = False
        On Error GoTo 0
        Return False
    End Function

    ' Distiller import and quantitation are done by clsDistillerJob, which overrides these. A plain
    ' clsJob has no Distiller: they report failure and the task pauses.
    Protected Overridable Function InitialiseDistiller() As Boolean
        Return False
    End Function

    Protected Overridable Function CreateNewDistillerEntries() As Integer
        Return 0
    End Function

    Protected Overridable Function ImportDistiller(ByRef sample_number As Integer) As Boolean
        Return False
    End Function

    Protected Overridable Function ServiceDistiller() As Boolean
        Return False
    End Function

    Protected Overridable Sub DestroyDistillerObjects()
    End Sub

    Protected Overridable Function DistillerQuantitateInit() As Boolean
        Return False
    End Function

    Protected Overridable Function DistillerQuantitateService() As Boolean
        Return False
    End Function

    Protected Overridable Function UpdateDistillerSearchStatus(ByRef Status As DISTILLER_STATUS_INFO) As Boolean
        Return False
    End Function

#End Region

End Class
