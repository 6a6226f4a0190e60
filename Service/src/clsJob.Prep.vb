Imports System.IO
Imports System.Object
Imports System.Diagnostics
Imports MascotLib.Utilities

Partial Friend Class clsJob
    '*** clsJob contains properties and methods
    '*** that implement the public job interface
    '*** and the internal interface used by
    '*** MDaemon's main loop.
    '***
    '*** The code of this class is split into several files (one per type of action code).

#Region "Private or Protected members used by all action codes"

    ' Variables used frequently by many of the methods in this class.

    ' Task parameters copied from the database.

    Protected Sub MakeTags()

        ' On failure the error is logged and tag_list keeps whatever tags were added before it, so
        ' a missing spoof_list(0) leaves only the first five.
        On Error GoTo L0

        tag_list = New Collection
        ' Each tag is name, NUL, value; the NUL separator lets the value hold any other character.
        tag_list.Add("<taskname>" & Chr(0) & task_label)
        tag_list.Add("<parameters>" & Chr(0) & parameter_set)
        tag_list.Add("<localhost>" & Chr(0) & myComputerName)
        tag_list.Add("<localuser>" & Chr(0) & myUserName)
        tag_list.Add("<msm_user_name>" & Chr(0) & msm_user_name)
        tag_list.Add("<mascot_user_id>" & Chr(0) & CStr(spoof_list(0).user_id))
        tag_list.Add("<mascot_user_name>" & Chr(0) & spoof_list(0).user_name)
        tag_list.Add("<mascot_user_full_name>" & Chr(0) & spoof_list(0).user_full_name)
        tag_list.Add("<mascot_user_email>" & Chr(0) & spoof_list(0).user_email)

        Exit Sub

L0:
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1028) " & Err.Number & ": " & Err.Description, False)

    End Sub

    ''' <summary>
    ''' Almost all actions use MonitorPrep to read the contents of Monitor_Directory and match
    ''' the files or folders against those known to the task or those with pending actions.
    ''' </summary>
    Protected Function MonitorPrep() As Boolean
        Dim mon_dir As String
        Dim data_file As String
        Dim file_path As String
        Dim known_file As MascotLib.DaemonFileRow
        Dim arrStatus As String = Nothing
        ' Used to keep track of things which have been seen before so that
        ' EXISTING files can remove themselves from the new_file_list.
        Dim not_new As New MascotLib.StringDictionary
        Dim still_waiting_for_file_size_check As New Dictionary(Of String, Integer)
        Dim result As Integer


        Console.WriteLine(Now() & " " & uID & " Enter MonitorPrep")
        MonitorPrep = True
        ' Look for files/folders which have changed.
        If Not FirstTime And hWatched <> 0 Then
            ' A 1 ms wait only polls the change handle; any result other than signalled means
            ' nothing changed, so the directory scan is skipped.
            result = WaitForSingleObject(hWatched, 1)
            If result <> 0 Then
                ' no change
                GoTo cleanup
            End If
            ' Reset the event object.
            result = FindNextChangeNotification(hWatched)
            ' If re-arming fails the handle is dropped, and every later pass falls through to a
            ' full directory scan.
            If result = 0 Then
                hWatched = 0
            End If
        End If
        If FirstTime Then
            ' Add all known files in the directory to monitor_list queue.
            If m_Filelist.Count > 0 Then
                For Each known_file In m_Filelist
                    data_file = GetLocalName(known_file.file_name)
                    If Not monitor_list.ContainsKey(data_file) Then
                        monitor_list.Add(data_file, data_file)
                    End If
                Next
            End If
        End If
        If FirstTime Then
            ' Set up the file change monitor.
            mon_dir = monitor_directory
            ' The watched folder is cut back to the part before any wildcard. For example,
            ' "C:\data\run*" becomes "C:\data\run*\", then "C:\data\run", then "C:\data\".
            If Right(mon_dir, 1) <> DirSepChar Then
                mon_dir = mon_dir & DirSepChar
            End If
            If InStr(mon_dir, "*") > 0 Then
                mon_dir = Left(mon_dir, InStr(mon_dir, "*") - 1)
            End If
            If InStr(mon_dir, "?") > 0 Then
                mon_dir = Left(mon_dir, InStr(mon_dir, "?") - 1)
            End If
            mon_dir = Left(mon_dir, InStrRev(mon_dir, DirSepChar))

            ' 3 is FILE_NOTIFY_CHANGE_FILE_NAME or FILE_NOTIFY_CHANGE_DIR_NAME, so only creates,
            ' deletes and renames signal, not writes.
            Dim wfcn_sent As Integer = FILE_NOTIFY_CHANGE_FILE_NAME Or FILE_NOTIFY_CHANGE_DIR_NAME
            hWatched = 0 ' Set global SPY
            ' Watching just the directory is more reliable than watching the subtree in NT4
            ' See Q214352
            hWatched = FindFirstChangeNotification(mon_dir, sub_directories, wfcn_sent)
            If hWatched = 1 Then
                hWatched = 0
            End If
            If hWatched = INVALID_HANDLE_VALUE Then
                ' INVALID_HANDLE_VALUE
                hWatched = 0
            End If
        End If
        ' Search for new files in the directory.
        If InStr(monitor_directory, "*") > 0 Or InStr(monitor_directory, "?") > 0 Then
            Dim folder As String
            folder = monitor_directory & DirSepChar & "*"
            arrStatus = ExpandFolder(folder, not_new)
        Else
            not_new.Add(monitor_directory, monitor_directory)
        End If
        ' FindFile adds any new files to the queue.
        For Each file_path In not_new.Values
            result = FindFile(file_path, monitor_filename, monitor_list, new_file_list, _
            sub_directories, (DataFileIsFolder))
        Next
        ' Cull any new files seen before (i.e. existing or already on the waiting list).
        If m_Filelist.Count > new_file_list.Count Then
            ' Here each candidate is looked up by its UNC name first, and a row is inserted only
            ' when none exists.
            For Each data_file In new_file_list.Keys
                Dim u_name As String
                u_name = MascotLib.UNCPath.GetUNCPath(data_file).UNCName
                m_CurrentFile = m_Filelist.GetFileName(u_name)
                If m_CurrentFile Is Nothing Then
                    m_CurrentFile = New MascotLib.DaemonFileRow
                    With m_CurrentFile
                        .task_UID = uID
                        .file_name = u_name
                        If FirstTime And new_files_only Then
                            ' This fixed date marks a row as parked. Every loop below tests
                            ' next_action greater than it, so parked rows are never picked.
                            .next_action = dtYearZero 'Never
                        Else
                            .next_action = Now
                            If Directory.Exists(data_file) Then
                                Try
                                    .file_size = TruncateLong(GetFolderSize(data_file, False))
                                Catch ex As Exception
                                    g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eWarning, uID, task_label, " ", ex.Message, False)
                                    ' -1 can never equal a positive size from Verify4Monitor, so
                                    ' this row is not ready until a later pass records a real
                                    ' size.
                                    .file_size = -1
                                End Try
                            Else
                                If File.Exists(data_file) Then
                                    .file_size = TruncateLong(New FileInfo(data_file).Length)
                                Else
                                    .file_size = -1
                                End If
                            End If
                            .size_checked = Now()
                        End If
                    End With
                    If TryToAddNew(m_Filelist, m_CurrentFile) = 0 Then
                        MonitorPrep = False
                        GoTo finished
                    End If

                End If
                ' Paths are collected here and removed below, because removing keys from
                ' new_file_list while enumerating its Keys would throw.
                still_waiting_for_file_size_check.Add(data_file, 0)
            Next
            For Each data_file In still_waiting_for_file_size_check.Keys
                new_file_list.Remove(data_file)
                ' Dictionary.Add throws on a key already present, and MonitorPrep has no error
                ' handler, so a path must not already be in monitor_list.
                monitor_list.Add(data_file, data_file)
            Next
        Else
            ' In this branch every candidate is inserted with no lookup in m_Filelist.
            For Each data_file In new_file_list.Keys
                Dim u_name As String
                u_name = MascotLib.UNCPath.GetUNCPath(data_file).UNCName
                m_CurrentFile = New MascotLib.DaemonFileRow
                With m_CurrentFile
                    .task_UID = uID
                    .file_name = u_name
                    If FirstTime And new_files_only Then
                        .next_action = dtYearZero 'Never
                    Else
                        .next_action = Now
                        If Directory.Exists(data_file) Then
                            Try
                                .file_size = TruncateLong(GetFolderSize(data_file, False))
                            Catch ex As Exception
                                g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eWarning, uID, task_label, " ", ex.Message, False)
                                .file_size = -1
                            End Try
                        Else
                            If File.Exists(data_file) Then
                                .file_size = TruncateLong(New FileInfo(data_file).Length)
                            Else
                                .file_size = -1
                            End If
                        End If
                        .size_checked = Now()
                    End If
                End With
                If TryToAddNew(m_Filelist, m_CurrentFile) = 0 Then
                    MonitorPrep = False
                    GoTo finished
                End If
                still_waiting_for_file_size_check.Add(data_file, 0)
            Next
            For Each data_file In still_waiting_for_file_size_check.Keys
                new_file_list.Remove(data_file)
                monitor_list.Add(data_file, data_file)
            Next
        End If

cleanup:
        m_Filelist = Nothing

        ' When a new file is seen on the dir, but not the filelist, it must be added
        ' to the filelist. However, the primary key index for the Filelist object
        ' caches the highest existing primary key. To work around the issue, I blow away
        ' the existing object and replace with a new one. This is a less than efficient way
        ' to add a single range of new files to the database, but it seems to work.
        TaskDBConn.Close()
        ' Every path, including the early exit on no change, passes here, so the table is always
        ' rebuilt from the database before picking a file.
        TaskDBConn = Nothing
        TaskDBConn = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
        m_Filelist = New MascotLib.DaemonFileTable(TaskDBConn, uID)
        ' Ascending next_action makes the loop reach the earliest due row first, so the first
        ' ready row found wins.
        m_Filelist.SortString = "next_action asc"
        m_Filelist.Reload()

        ' Find the first due file in the filelist.
        next_class_action = DateTime.FromOADate(Now.ToOADate + 1)

        For Each m_CurrentFile In m_Filelist
            Dim file_status2 As Integer
            If m_CurrentFile.next_action.Value > dtYearZero Then
                Dim now_ As Date
                Dim last_check As Date
                now_ = Now()
                last_check = now_
                If m_CurrentFile.size_checked.HasValue Then
                    last_check = m_CurrentFile.size_checked.Value
                End If
                ' A file is ready only after at least locked_out_delay seconds since its last size
                ' check, with a positive size equal to the recorded one; otherwise the new size
                ' and time are stored and compared on a later pass.
                If (now_ - last_check).TotalSeconds > locked_out_delay Then
                    ' A row with no size_checked counts as checked just now, so it is not tested
                    ' on this pass.
                    file_status2 = Verify4Monitor(GetLocalName(m_CurrentFile.file_name))
                    If file_status2 > 0 And file_status2 = GetFieldOrDefault(m_CurrentFile.file_size, 0) Then
                        ' This file is ready to be seen.
                        ' break out of this sub and return control to the main thread.
                        next_class_action = m_CurrentFile.next_action.Value
                        ' Leaving the loop here keeps the ready row in m_CurrentFile for the
                        ' action code.
                        GoTo done_with_checks
                    Else
                        m_CurrentFile.size_checked = Now()
                        ' If Verify4Monitor returned a negative number it is because Verify4Monitor
                        ' returned a positive one sometime in the past. This may happen with some
                        ' software (SecondX?) or weird disks like LeCroy oscilloscopes. The best
                        ' way to detect such hardware is to transfer a file and record the size
                        ' recorded in the dirent before the file is fully transfered.
                        m_CurrentFile.file_size = Math.Abs(file_status2)
                        If Not TryToUpdate(m_Filelist) Then
                            MonitorPrep = False
                            GoTo finished
                        End If
                    End If
                End If
            End If
        Next

done_with_checks:
        ' Delays are in seconds and OADate counts days, hence the division by 3600 and 24; for
        ' example 60 s adds about 0.000694. The wake-up time is capped at now plus
        ' monitor_action_delay, and the default is one day.
        If next_class_action > DateTime.FromOADate(Now.ToOADate + (monitor_action_delay / 3600 / 24)) Then
            next_class_action = DateTime.FromOADate(Now.ToOADate + (monitor_action_delay / 3600 / 24))
        End If

finished:
        Exit Function

    End Function

    ''' <summary>
    ''' Pick the next file in the file list which matches the last action which was completed.
    ''' Used by all actions with more than one step.
    ''' </summary>
    Protected Function FollowerPrep() As Boolean

        ' An error goes to L0, which logs it and returns False with the next try
        ' follower_action_delay seconds away.
        On Error GoTo L0

        Console.WriteLine(Now() & " " & uID & " Enter FollowerPrep")

        ' Assume we are done with this set of actions. The following loop will discover
        ' files awaiting this action.
        next_class_action = DateTime.FromOADate(Now.ToOADate + 1)

        For Each m_CurrentFile In m_Filelist
            ' Rows with a peak list or intermediate are taken first, whatever their file state.
            If m_CurrentFile.next_action > dtYearZero Then
                ' Since the action is past due, see if the file is ready to execute.
                ' Jump in front of any files which require unpacking.
                If GetFieldOrDefault(m_CurrentFile.intermediate, "") > "" Or _
                GetFieldOrDefault(m_CurrentFile.peak_list, "") > "" Then
                    next_class_action = m_CurrentFile.next_action
                    Exit For
                ElseIf import_filter = "ABSciexMSDC" And Right(UCase(m_CurrentFile.file_name), 5) <> ".WIFF" Then
                    ' Filter ABSciexMSDC requires that the follower be the .wiff file.
                    ' Keep waiting for the .wiff file to be unpacked.
                    next_class_action = m_CurrentFile.next_action
                    Exit For
                ElseIf Verify4Monitor(GetLocalName(m_CurrentFile.file_name)) > 0 Then
                    ' A file may have disappeared - this can happen if the file(s) were
                    ' moved away while the task was in a pause state. Therefore, don't
                    ' expect it to actually exist anymore when executing an action code other than 9.
                    ' Therefore, don't check for file existence here either.
                    ' VB.Kill() will ditch us if the file is locked or doesn't exist.
                    next_class_action = m_CurrentFile.next_action
                    Exit For
                Else
                    g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1156) " & m_CurrentFile.file_name & " does not exist", False)
                    ' The old file_status=0 case from MonitorPrep, just bump it to the back of the queue.
                    m_CurrentFile.next_action = dtYearZero
                    If Not TryToUpdate(m_Filelist) Then
                        FollowerPrep = False
                        GoTo L1
                    End If
                End If
            End If
        Next

        If next_class_action > DateTime.FromOADate(Now.ToOADate + (follower_action_delay / 3600 / 24)) Then
            next_class_action = DateTime.FromOADate(Now.ToOADate + (follower_action_delay / 3600 / 24))
        End If

        FollowerPrep = True

L1:
        Exit Function

L0:
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1030) " & Err.Number & ": " & Err.Description, False)
        next_class_action = DateTime.FromOADate(Now.ToOADate + (follower_action_delay / 3600 / 24))

    End Function

    ''' <summary>
    ''' Pick a file in the file list which can be batched. Used by actions which can
    ''' process multiple files at one time.
    ''' </summary>
    Protected Function BatchPrep() As Boolean

        Console.WriteLine(Now() & " " & uID & " Enter BatchPrep")

        Dim do_batch As Boolean = False

        On Error GoTo L0

        ' Look for files with their next action set to some time in the past.
        For Each m_CurrentFile In m_Filelist
            ' do_batch becomes True only when a row is chosen; parking rows or failing leaves it
            ' False.
            If m_CurrentFile.next_action > dtYearZero Then
                If import_filter = "ABSciexMSDC" And Right(UCase(m_CurrentFile.file_name), 5) <> ".WIFF" Then
                    ' Filter ABSciexMSDC requires that the follower be the .wiff file.
                    ' Keep waiting for the .wiff file to be unpacked.
                    do_batch = True
                    next_class_action = m_CurrentFile.next_action
                    Exit For
                ElseIf Verify4Monitor(GetLocalName(m_CurrentFile.file_name)) > 0 Then
                    ' A file may have disappeared - this can happen if the file(s) were
                    ' moved away while the task was in a pause state. Therefore, don't
                    ' expect it to actually exist anymore when executing an action code other than 9.
                    ' Furthermore, don't look for zero length files because action 9 may have generated
                    ' them intentionally. The separate IO error trapping decides whether the action
                    ' succeeded or not.
                    ' VB.Kill() will ditch us if the file is locked or doesn't exist.
                    do_batch = True
                    next_class_action = m_CurrentFile.next_action
                    Exit For
                Else
                    g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1157) " & m_CurrentFile.file_name & " does not exist or is empty", False)
                    ' The old file_status=0 case from MonitorPrep, just bump it to the back of the queue.
                    m_CurrentFile.next_action = dtYearZero
                    If Not TryToUpdate(m_Filelist) Then
                        ' Returns False because any chosen row would already have left the loop.
                        BatchPrep = do_batch
                        GoTo L1
                    End If
                End If
            End If
        Next
L1:
        BatchPrep = do_batch
        Exit Function

L0:
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1031) " & Err.Number & ": " & Err.Description, False)
        BatchPrep = do_batch

    End Function

    Protected Sub PrepDataPathParams()

        On Error GoTo L0

        With m_CurrentFile
            ' THIS SPECIAL DDE styLe HELPER ARGUMENT "?4" MEANS:
            ' 1) CHECK FOR CORRESPONDING .ROV FILE
            ' 2) THE FILE NAME RETURNED HAS THE .DAT FILE EXTENSION
            ' 3) THE WHOLE CONTENT OF THE INPUT FILE IS RETURNED TO THE CALLING PROGRAM
            my_data_path = GetLocalName(.file_name)
            peak_list_save = GetFieldOrDefault(.peak_list, "")
            ' Check whether a peak list was generated by an action 5 instruction.
            upload_path = GetLocalName(GetFieldOrDefault(.peak_list, ""))
            ' A peak list name whose file is missing is treated as no upload.
            If upload_path > "" Then
                If File.Exists(upload_path) = False Then
                    upload_path = ""
                End If
            End If
            upload_content = ""
            If upload_path > "" Then
                ' Do this initialization to avoid stale rover_path names.
                If Left(upload_path, Len(Peak_list_cache)) = Peak_list_cache Then
                    ' Swaps the last three characters for "rov", so "C:\cache\a.dat" becomes
                    ' "C:\cache\a.rov"; this assumes a three-letter extension.
                    rover_path = Left(upload_path, Len(upload_path) - 3) & "rov"
                    If File.Exists(rover_path) = False Then
                        rover_path = ""
                    End If
                Else
                    rover_path = ""
                End If
            Else
                rover_path = ""
            End If

            ' Errors in the existence checks are ignored and leave my_data_file empty.
            On Error Resume Next

            my_data_file = ""
            ' Do the .dta name directly because the weird file name handling in the .ini file
            ' would mangle the name without reason.
            If File.Exists(my_data_path) Then
                my_data_file = (System.IO.Path.GetFileName(my_data_path))
            ElseIf Directory.Exists(my_data_path) Then
                ' For a folder this holds the folder's own name.
                my_data_file = (System.IO.Path.GetFileName(my_data_path.TrimEnd(DirSepChar)))
            End If
            On Error GoTo L0

            file_number = .file_number

            ' Rows with no intermediate get "?1", and all others get "?4".
            If .intermediate Is Nothing Then
                ' ?1 means get only the base name of the file without any added extensions.
                helperArg = "?1"
            Else
                helperArg = "?4"
            End If
        End With

        Exit Sub

L0:
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1033) " & Err.Number & ": " & Err.Description, False)
    End Sub

    Protected Function SlurpCompleteFile(ByRef infile As String) As String

        On Error GoTo L0

        Dim free As Short
        Dim length As Integer
        Dim str As String = ""

        length = bytes2get(infile)
        ' An empty or unreadable length returns an empty string without opening the file.
        If length = 0 Then Return str

        free = FreeFile()
        FileOpen(free, infile, OpenMode.Binary, OpenAccess.Read)
        ' In binary mode InputString reads exactly length characters from the start of the file.
        str = InputString(free, length) ' Get the entire contents of the file.
        FileClose(free)
        ' Clearing the file number keeps the error path from closing it a second time.
        free = 0
        Return str

L0:
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1068) " & Err.Number & ": " & Err.Description, False)
        ' Resume clears the error state before the cleanup, which closes the file only if it was
        ' opened.
        Resume L1
L1:
        On Error Resume Next
        If free <> 0 Then FileClose(free)
        Return str
    End Function

#End Region 'Private or Protected members used by all action codes

End Class
