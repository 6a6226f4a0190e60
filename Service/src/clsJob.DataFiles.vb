' Supports a job's data-file handling: polling an external import program until it exits, finding
' and checking input files and folders, filtering PMF stop masses out of peak data, and reading
' search parameters. ServiceGeneric is called repeatedly; once the program has exited it merges
' cached .DTA output where asked, checks the output file and records it as the job's peak list.
' Output paths come from MungFilePath, which places every generated file in my_peak_list_cache.
' Failures are logged with an MDS code, and the file list is saved through TryToUpdate whenever
' m_CurrentFile changes.
Imports System.IO
Imports MascotLib
Imports System.Text

Partial Friend Class clsJob

    '------------------------------------------------------------------------------------
    '	ServiceGeneric
    '
    '	Purpose		: Determine if the executable has finished yet
    '	Arguments	: None
    '	Returns		: FALSE if parent class is to do no more processing on this input
    '				TRUE to run through standard file monitor processing
    '
    '------------------------------------------------------------------------------------
    Public Function ServiceGeneric() As Boolean

        Console.WriteLine(Now() & " " & uID & " Enter ServiceGeneric")
        ' A pause request abandons the import before the exit state is checked, so the program's
        ' output is never collected.
        If PleasePause Then
            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Import abandoned", False)
            PleasePause = False
            PauseTask()
            my_job_import_generic = False
            Return False
        End If
        ' The caller polls this method; while the program still runs, False keeps the caller from
        ' further processing on this pass.
        If Me.m_GenericProc.HasExited = False Then
            Return False
        End If
        '
        ' Program has finished executing
        '
        Me.my_job_import_generic = False
        '
        ' Perform finishing work on .dta cache
        '
        Me.upload_path = ""
        ' The captured standard output is flushed and closed before the exit code is read, so the
        ' log file is complete and released.
        If Me.SaveStdOut Then
            Me.m_StdOut.Flush()
            Me.m_StdOut.Close()
            Me.m_StdOut = Nothing
        End If

        '
        ' Check if the process exited normally
        '
        If Me.m_GenericProc.ExitCode = 0 Then
            '
            ' Check that .dta file or files were written
            '
            If Me.SpecialProcessing = "MergeDTA" Then
                ' In MergeDTA mode each .DTA file in the cache is reformatted and written to one
                ' MGF file, which is the file the output check below looks for when the output
                ' extension is mgf.
                Dim index As Integer = FreeFile()
                FileOpen(index, MungFilePath(Me.my_data_path, "mgf"), OpenMode.Output)

                Dim strFile As String
                Dim strLine As String
                ' Dir keeps one enumeration for the whole program, so nothing else may call Dir
                ' until this loop ends.
                strFile = Dir(Path.Combine(Me.my_peak_list_cache, "*.DTA"), FileAttribute.ReadOnly)
                Do While strFile <> ""
                    strLine = Me.reformatDTA(Path.Combine(Me.my_peak_list_cache, strFile))
                    If strLine <> "" Then
                        PrintLine(index, strLine)
                    End If
                    strFile = Dir()
                Loop
                FileClose(index)
                index = 0
                ' The .DTA files are only intermediates once merged; a failed delete is ignored so
                ' that a locked file does not stop the import.
                Try
                    Kill(Path.Combine(Me.my_peak_list_cache, "*.DTA"))
                Catch ex As Exception
                End Try
            End If
            If File.Exists(Me.MungFilePath(my_data_path, import_filter_output_extension)) Then
                ' Output of three bytes or fewer is treated as empty.
                If New FileInfo(Me.MungFilePath(my_data_path, import_filter_output_extension)).Length > 3 Then
                    upload_path = Me.MungFilePath(Me.my_data_path, import_filter_output_extension)
                    m_CurrentFile.peak_list = upload_path
                    If Not TryToUpdate(Me.m_Filelist) Then
                        Return AbandonGeneric()
                    End If
                Else
                    g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1163) Zero length output from " & Me.import_filter_description, False)
                End If
            Else
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1164) No output from " & Me.import_filter_description, False)
            End If
        Else
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1165) " & Me.import_filter_description & " exited without error message, presume crashed", False)
        End If

        ' No usable output: next_action is reset to dtYearZero and saved, and the task waits
        ' no_data_delay seconds, converted to days for OADate arithmetic; for example 600 seconds
        ' is 600/3600/24 ≈ 0.00694 days, ten minutes from now.
        If Me.upload_path = "" Then
            m_CurrentFile.next_action = dtYearZero
            If Not TryToUpdate(Me.m_Filelist) Then
                Return AbandonGeneric()
            End If
            next_class_action = Date.FromOADate(Now.ToOADate + no_data_delay / 3600 / 24)
            Return False
        End If

        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "End processing with " & Me.import_filter_description, False)
        Return True

    End Function

    '------------------------------------------------------------------------------------
    '	FilterOutStopMasses
    '
    '	Purpose		: Modifies the data passed to it to remove stop masses 
    '	Arguments	: sData data
    '	Returns		: Nothing
    '	Side effects: Data is modified in place
    '
    '------------------------------------------------------------------------------------
    Protected Sub FilterOutStopMasses(ByRef sData As String)
        ' Any failure, including a missing stop-mass file, is logged as MDS1039 and leaves sData
        ' as it was at the moment of the error.
        On Error GoTo FilterOutStopMasses_Err

        Dim intIndex As Short
        ' Stop masses are removed only from PMF searches; intIndex first selects the stop-mass
        ' file column, 0 for monoisotopic and 1 for average masses.
        If UCase(Me.GetSearchParameterValue("SEARCH", sData)) = "PMF" Then
            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Filtering out stop masses", False)
            If UCase(Me.GetSearchParameterValue("MASS", sData)) = "MONOISOTOPIC" Then
                intIndex = 0
            Else
                intIndex = 1
            End If


            Dim sngStopMasses(100) As Single
            Dim intNumStopMasses As Short = 0
            Dim strFileLine As String
            Dim strStopMassLine() As String
            Using objReader As TextReader = New StreamReader(Path.Combine(myAppDataPath, "Mascot_Daemon_PMF_stop_masses.txt"))
                strFileLine = objReader.ReadLine()
                Do Until strFileLine Is Nothing
                    ' Lines starting with # are comments; Split with a limit of 2 gives UBound 1
                    ' for any line with a comma, and the selected column is read with Val.
                    If Left(strFileLine, 1) <> "#" Then
                        strStopMassLine = Split(strFileLine, ",", 2)
                        If IsArray(strStopMassLine) Then
                            If UBound(strStopMassLine) = 1 Then
                                sngStopMasses(intNumStopMasses) = Val(Trim(strStopMassLine(intIndex)))
                                intNumStopMasses += 1
                                ' The array grows by 100 slots whenever it fills, then is trimmed
                                ' to the exact count once the file is read.
                                If intNumStopMasses > UBound(sngStopMasses) Then
                                    ReDim Preserve sngStopMasses(intNumStopMasses + 100)
                                End If
                            End If
                        End If
                    End If
                    strFileLine = objReader.ReadLine()
                Loop
                objReader.Close()
                ' With no stop masses loaded, sData is returned unchanged.
                If intNumStopMasses = 0 Then
                    Exit Sub
                End If
                ReDim Preserve sngStopMasses(intNumStopMasses - 1)

                Dim sngTol As Single
                sngTol = GetSearchParameterValue("TOL", sData)
                Dim strTolU As String
                strTolU = GetSearchParameterValue("TOLU", sData).ToUpper()


                Dim lngIndex As Short
                Dim blnIsStopMass As Boolean
                Dim strLine() As String
                Dim strNewLine As String
                Dim sngValue As Single

                ' The data is split and rebuilt with its own line ending, and every kept line, the
                ' last included, gets that ending appended.
                If InStr(sData, vbCrLf) <> 0 Then
                    strNewLine = vbCrLf
                Else
                    strNewLine = vbLf
                End If
                strLine = Split(sData, strNewLine)
                sData = ""
                If IsArray(strLine) Then
                    For lngIndex = 0 To UBound(strLine)
                        blnIsStopMass = False
                        ' Val returns 0 for parameter lines such as SEARCH=PMF, so only lines
                        ' starting with a positive number are checked against stop masses.
                        sngValue = Val(strLine(lngIndex))
                        If sngValue > 0 Then
                            For intIndex = 0 To intNumStopMasses - 1
                                ' intIndex is reused here as the stop-mass counter, since the
                                ' column choice is no longer needed; a line is dropped when it
                                ' lies within tolVal of any stop mass.
                                If Math.Abs(sngValue - sngStopMasses(intIndex)) <= tolVal(sngTol, strTolU, sngValue) Then
                                    blnIsStopMass = True
                                    Exit For
                                End If
                            Next intIndex
                        End If
                        If blnIsStopMass = False Then
                            sData = sData & strLine(lngIndex) & strNewLine
                        End If
                    Next lngIndex
                End If
            End Using
        End If
        Exit Sub

FilterOutStopMasses_Err:
        Dim strErrMessage As String
        strErrMessage = "(MDS1039) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, strErrMessage, False)
    End Sub

    '------------------------------------------------------------------------------------
    '	GetSearchParameterValue
    '
    '	Purpose		: Retrieves a search parameter value from the passed data (or from Mime header)
    '	Arguments	: parameterName - the exact string to match at the start of a line
    '				sData - search string
    '	Returns		: String containing the Mascot-style parameter value
    '
    '------------------------------------------------------------------------------------
    Protected Function GetSearchParameterValue(ByRef parameterName As String, ByRef sData As String) As String
        On Error GoTo GetSearchParameterValue_Err

        GetSearchParameterValue = ""
        Dim lngEnd As Integer
        Dim lngStart As Integer

        Dim sLineEnd As String
        If InStr(sData, vbCrLf) <> 0 Then
            sLineEnd = vbCrLf
        ElseIf InStr(sData, vbLf) <> 0 Then
            sLineEnd = vbLf
        Else
            sLineEnd = ""
        End If

        ' The name must start a line: it is searched case-insensitively after a line ending, or
        ' else accepted only at position 1 of sData.
        lngStart = InStr(1, sData, sLineEnd & parameterName & "=", CompareMethod.Text)
        If lngStart = 0 Then
            lngStart = InStr(1, sData, parameterName & "=", CompareMethod.Text)
            If lngStart <> 1 Then
                lngStart = 0
            End If
        End If

        If lngStart > 0 Then
            ' lngStart becomes the 1-based position of '=', which as a 0-based Substring index is
            ' the first value character; for "COM=x\r\nTOL=0.2\r\n" and TOL, '=' is at 11 and the
            ' line end at 15, so Substring(11, 3) gives "0.2".
            lngStart = InStr(lngStart, sData, "=", CompareMethod.Text)
            lngEnd = InStr(lngStart, sData, sLineEnd, CompareMethod.Text)
            If lngEnd = 0 Then
                lngEnd = Len(sData) + 1
            End If
            Return sData.Substring(lngStart, lngEnd - lngStart - 1)
        End If

        'Search in strMimeProto
        lngStart = InStr(1, strMimeProto, "Content-Disposition: form-data; name=""" & parameterName & """", CompareMethod.Text)
        If lngStart = 0 Then
            Exit Function
        End If

        lngStart = InStr(lngStart, strMimeProto, vbCrLf, CompareMethod.Text) + 4
        If lngStart = 0 Then
            Exit Function
        End If

        lngEnd = InStr(lngStart, strMimeProto, vbCrLf, CompareMethod.Text)
        If lngEnd = 0 Then
            Exit Function
        End If
        Return strMimeProto.Substring(lngStart - 1, lngEnd - lngStart)

' On error the warning is logged and the result stays the empty string set at the start.
GetSearchParameterValue_Err:
        Dim strErrMessage As String
        strErrMessage = "(MDS1040) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, " ", strErrMessage, False)
        Exit Function
    End Function

    ''' <summary>
    ''' Matches of sFile directly in sFol are counted, and matches not already keys of monitor_list
    ''' are added to new_file_list, keyed and valued by full path. With sub_directories set, each
    ''' subfolder is then searched the same way, and the counts of all levels are summed.
    ''' </summary>
    Protected Function FindFile(ByVal sFol As String, ByRef sFile As String, ByRef monitor_list As Dictionary(Of String, String),
                                ByRef new_file_list As Dictionary(Of String, String), ByRef sub_directories As Boolean,
                                ByRef FindFolders As Boolean) As Integer
        'Returns number of files found
        On Error GoTo FindFileError

        Dim i As Integer = 0
        Dim sTemp As String
        Dim tmpFileName As String
        Dim sFolders As String()
        Dim S As String

        ' A trailing separator is added so the path has the same form as the paths
        ' Directory.GetDirectories returns.
        If Right(sFol, 1) <> DirSepChar Then
            sFol = sFol & DirSepChar
        End If

        If System.IO.Directory.Exists(sFol) = True Then
            If FindFolders = True Then
                sTemp = Dir(System.IO.Path.Combine(sFol, sFile), FileAttribute.Directory)
            Else
                sTemp = Dir(System.IO.Path.Combine(sFol, sFile), FileAttribute.Normal)
            End If
            Do While sTemp <> ""
                tmpFileName = System.IO.Path.Combine(sFol, sTemp)
                ' And binds tighter than Or, so every match counts when FindFolders is False; when
                ' it is True, only real directories other than . and .. count.
                If FindFolders = True And sTemp <> "." And sTemp <> ".." And (GetAttr(tmpFileName) And FileAttribute.Directory) = FileAttribute.Directory _
                    Or FindFolders = False Then
                    i = (i + 1)
                    If monitor_list.ContainsKey(tmpFileName) = False Then
                        ' Matches already in new_file_list make Add throw; the handler logs
                        ' MDS1058 and returns the count so far.
                        new_file_list.Add(tmpFileName, tmpFileName)
                    End If
                End If
                sTemp = Dir()
            Loop

            'Recurse through sub directories
            If System.IO.Directory.GetDirectories(sFol).Length > 0 And sub_directories = True Then
                sFolders = (System.IO.Directory.GetDirectories(sFol))
                For Each S In sFolders
                    ' Folders already listed as found items are not searched again; DoEvents keeps
                    ' the UI responsive and a shutdown ends the search with the partial count.
                    If new_file_list.ContainsKey(S) = False Then
                        System.Windows.Forms.Application.DoEvents()
                        If ShuttingDown = True Then
                            Return i
                        End If
                        i += FindFile(S, sFile, monitor_list, new_file_list, sub_directories, FindFolders)
                    End If
                Next
            End If
        End If
        FindFile = i
        Exit Function

FindFileError:
        Dim strErrMessage As String
        strErrMessage = "(MDS1058) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, " ", strErrMessage, False)
        FindFile = i
        Exit Function

    End Function

    ''' <summary>
    ''' The part after the root is split at separators, and each level matches the next part as a
    ''' GetDirectories pattern. For "C:\data\run*\*" the sectors are "data" and "run*", folder_list
    ''' receives folders such as C:\data\run1, and the returned text after the last separator is
    ''' "*".
    ''' </summary>
    Protected Function ExpandFolder(sFol As String, ByRef folder_list As Dictionary(Of String, String)) As String
        'Expands a wildcarded folder path
        Dim current_folder_list As New List(Of String)
        Dim next_folder_list As New List(Of String)
        Dim folder_sectors() As String
        Dim folder_index As Integer = 0
        Dim path_root As String
        Dim sub_path As String

        If folder_list Is Nothing Then
            Throw New ArgumentException("ExpandFolder called with null folder list")
        End If

        path_root = Path.GetPathRoot(sFol)
        ' Trailing asterisks and then separators are trimmed, so a final wildcard segment is
        ' returned as the file pattern rather than expanded as a folder level.
        sub_path = (sFol.Remove(0, path_root.Length)).TrimEnd("*")
        sub_path = sub_path.TrimEnd(DirSepChar)
        'Break into sectors
        folder_sectors = sub_path.Split(DirSepChar)
        current_folder_list.Add(path_root)
        Do While current_folder_list IsNot Nothing
            For Each ThisFolder In current_folder_list
                next_folder_list.AddRange(Directory.GetDirectories(ThisFolder, folder_sectors(folder_index), SearchOption.TopDirectoryOnly))
            Next
            If folder_index < folder_sectors.Length - 1 Then
                folder_index += 1
                current_folder_list = next_folder_list
                next_folder_list = New List(Of String)
            Else
                For Each ThisFolder In next_folder_list
                    ' Folder paths already in folder_list make Dictionary.Add throw, and the
                    ' exception leaves this method.
                    folder_list.Add(ThisFolder, ThisFolder)
                Next
                current_folder_list = Nothing
            End If
        Loop

        Return sFol.Substring(sFol.LastIndexOf(DirSepChar.ToCharArray) + 1)
    End Function

    ''' <summary>
    ''' Only Mascot Distiller imports can be folders: the second comma-separated field of
    ''' filter_options must be one of the listed data source formats; any error, such as a missing
    ''' or non-numeric field, returns False.
    ''' </summary>
    Protected Function DataFileIsFolder() As Boolean
        On Error GoTo DataFileIsFolderExit

        Dim sList() As String

        DataFileIsFolder = False
        If import_filter = "Mascot Distiller" Then
            sList = Split(filter_options, ",")
            If IsArray(sList) Then
                'Have to flag Distiller options for safety, since data file may be in folder, so OK to import
                If CInt(sList(1)) = mdroDataSourceFormatMasslynx Or CInt(sList(1)) = mdroDataSourceFormatBrukerTof Or CInt(sList(1)) = mdroDataSourceFormatBrukerTrap Or CInt(sList(1)) = mdroDataSourceFormatAgilentTrap Or CInt(sList(1)) = mdroDataSourceFormatBrukerBAF Or CInt(sList(1)) = mdroDataSourceFormatAgilentQTof Then
                    DataFileIsFolder = True
                End If
            End If
        End If

DataFileIsFolderExit:
    End Function

    Protected Sub AbandonSearch()

        On Error GoTo AbandonSearchError

        Dim sMsg As String

        my_job_searching = False
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1166) Abandoning search", False)
        ' Resetting next_action to dtYearZero and saving the file list makes the abandoned file's
        ' state persistent before any pause.
        m_CurrentFile.next_action = dtYearZero
        If Not TryToUpdate(Me.m_Filelist) Then
            Exit Sub
        End If

        If PleasePause = True Then
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        Exit Sub

' After an error the searching and pause flags are cleared and the task is paused regardless of
' the original request.
AbandonSearchError:
        sMsg = "(MDS1065) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sMsg, False)
        Resume AbandonSearchCleanup

AbandonSearchCleanup:
        On Error Resume Next
        my_job_searching = False
        PleasePause = False
        PauseTask()
    End Sub

    '------------------------------------------------------------------------------------
    '	Verify4Monitor
    '
    '	Purpose		:	Find files and test that they can be opened for reading
    '	Arguments	 :	filename - folder, file or pattern to test
    '	Returns		 :	File/folder size, negated if a file cannot be opened
    '
    '------------------------------------------------------------------------------------
    Protected Function Verify4Monitor(ByVal filename As String) As Integer

        '------------ Search folder ------------
        Dim found_files As New StringDictionary
        ' known_files stays empty, so FindFile reports every file it finds.
        Dim known_files As New StringDictionary

        Dim iFile As Short
        Dim i As Integer
        Dim iTest As Short
        Dim size_test As Integer = 0
        Dim f As String
        Dim sMessage As String
        '
        ' Main code
        '
        iTest = 1

        ' A folder is searched recursively and sized with GetFolderSize; a single file is sized
        ' directly; a path that is neither returns 0.
        If Directory.Exists(filename) = True Then
            Try
                ' The found files are collected in found_files. known_files starts empty,
                ' so every file found is added.
                i = Me.FindFile(filename, "*", known_files, found_files, True, False)
                size_test = TruncateLong(GetFolderSize(filename, True))
            Catch ex As Exception
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, filename, "(MDS1178) " & ex.Message, False)
                Exit Function
            End Try
        ElseIf File.Exists(filename) = True Then
            found_files.Add(filename, filename)
            size_test = TruncateLong((New FileInfo(filename)).Length)
        Else
            Exit Function
        End If

        Try
            For Each f In found_files.Keys
                ' Each file is opened for shared reading and closed at once, only to prove it can
                ' be read.
                iFile = FreeFile()
                FileOpen(iFile, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                FileClose(iFile)
                If Err.Number <> 0 Then
                    iTest = -1
                    GoTo LoopExit
                End If
            Next
            GoTo LoopExit
        Catch ex As Exception
            sMessage = "(MDS1066) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, filename, sMessage, False)
            Return -size_test
        End Try
LoopExit:
        size_test *= iTest

        Return size_test
    End Function

    ''' <summary>
    ''' Values from -2147483648 to 2147483647 are returned unchanged; larger ones, such as a
    ''' 3000000000-byte folder, map to the absolute value of the Long's hash code, which still
    ''' changes when the size changes.
    ''' </summary>
    Protected Function TruncateLong(value As Long) As Integer
        'If value fits in integer, then return that value.
        'Otherwise take the absolute hashcode generated for this long number
        If value > -2147483649 And value < 2147483648 Then
            Return CType(value, Integer)
        Else
            Return Math.Abs(value.GetHashCode)
        End If
    End Function

    ''' <summary>
    ''' The cache file name is the first 8 bytes of the MD5 of the source directory as 16 hex
    ''' digits, then "___", the file name, the sample number if set, and ext. Same-named files in
    ''' different folders therefore get different names in the one cache folder.
    ''' </summary>
    Protected Function MungFilePath(Path As String, ByRef ext As String) As String
        Dim strFile As String = System.IO.Path.GetFileName(Path)
        Dim strDir As String = System.IO.Path.GetDirectoryName(Path)
        If m_CurrentFile.sample_number IsNot Nothing Then
            strFile = strFile & "." & m_CurrentFile.sample_number.ToString
        End If
        strFile = strFile & "." & ext
        Dim md5Hasher As System.Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
        Dim hash As Byte()
        hash = md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(strDir))

        Dim sb As New StringBuilder()
        For i As Integer = 0 To 7
            sb.Append(hash(i).ToString("x2"))
        Next
        Return System.IO.Path.Combine(my_peak_list_cache, sb.ToString & "___" & strFile)

    End Function

    ''' <summary>
    ''' Returns the file length without trailing byte-26 end-of-file markers: a 10-byte file ending
    ''' in two such bytes gives 8. Empty names and files under 2 bytes return 0.
    ''' </summary>
    Protected Function bytes2get(ByRef infile As String) As Integer

        On Error GoTo bytes2getError

        Dim CurFile As Short
        Dim b As Byte

        'Get count of bytes in file
        bytes2get = 0
        If infile = "" Then
            Exit Function
        End If
        CurFile = FreeFile()
        FileOpen(CurFile, infile, OpenMode.Binary, OpenAccess.Read)
        If LOF(CurFile) < 2 Then
            FileClose(CurFile)
            CurFile = 0
            Exit Function
        End If
        bytes2get = LOF(CurFile)
        Do While bytes2get > 0
            ' In binary mode the position is 1-based, so the first read is the last byte; the loop
            ' walks back while it finds marker bytes.
            FileGet(CurFile, b, bytes2get)
            If b = 26 Then
                bytes2get = bytes2get - 1
            Else
                Exit Do
            End If
        Loop

        FileClose(CurFile)
        CurFile = 0
        Exit Function

' Errors are logged as MDS1073 and the file is closed if it was opened; the result is whatever
' count was reached.
bytes2getError:
        Dim strMsg As String
        strMsg = "(MDS1073) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, strMsg, False)
        Resume bytes2getCleanup

bytes2getCleanup:
        On Error Resume Next

        If CurFile <> 0 Then
            FileClose(CurFile)
        End If

        Exit Function

    End Function

End Class
