Imports MascotLib
Imports System.IO
Partial Friend Class clsJob

#Region "Database Fields"

#End Region

#Region "Processing Variables"

    'My_Job_... variables are local job variables for some fields in the
    'associated file table which persist from 1 datafile to the next.
    'These variables can be over written by previous jobs. For other job and datafile 
    'variables, simply use the values in m_Current Rs.


#End Region

    'Method added to take care of external process execution. The argument stage can have a
    '   value of PreTask, PreSearch, PostSearch or PostTask and represents the stage of processing at which the
    '   external program should run.
    Protected Function ExternalProcess(ByRef stage As String, ByRef filename As String, ByRef resultsUrl As String)

        Dim exec_cmd As String
        Dim exec_args As String = String.Empty
        Dim ExitCode As Integer

        Dim wait As Boolean
        Dim haltIfFail As Boolean
        Dim pos, fname_pos As Integer

        On Error GoTo ExternalProcess_Err

        Dim start As Short
        Dim sResultFileName As String
        Dim sArray() As String
        Dim sExe, sParams As String 'Store modified command line.
        Dim sModExe, sModParams As String

        ' Any other stage leaves exec_cmd as Nothing; InStr then finds no tags and Trim yields "",
        ' so nothing runs and the function returns True.
        Select Case stage
            Case "PreTask"
                exec_cmd = pre_task_command
                wait = pre_task_wait
                haltIfFail = pre_task_halt
            Case "PreSearch"
                exec_cmd = pre_search_command
                wait = pre_search_wait
                haltIfFail = pre_search_halt
            Case "PostSearch"
                exec_cmd = post_search_command
                wait = post_search_wait
                haltIfFail = post_search_halt
            Case "PostTask"
                exec_cmd = post_task_command
                wait = post_task_wait
                haltIfFail = post_task_halt


        End Select


        Dim obj As Object
        ' Process tags
        If (InStr(1, exec_cmd, "<", CompareMethod.Text) > 0) And _
            (InStr(1, exec_cmd, ">", CompareMethod.Text) > 0) Then

            For Each obj In tag_list
                ' Each tag_list entry is the tag text and its value joined by Chr(0); element 0 is
                ' the tag and element 1 the replacement.
                sArray = Split(obj, Chr(0))
                fname_pos = InStr(1, exec_cmd, sArray(0), CompareMethod.Text)
                If fname_pos > 0 Then
                    ' Replaces only the first match of the tag, case-insensitively. For example,
                    ' with "run <x> y" (length 9) and "<x>" at position 5, Left keeps 4 characters
                    ' "run " and Right keeps 9 - 5 + 1 - 3 = 2 characters " y".
                    exec_cmd = Left(exec_cmd, fname_pos - 1) & sArray(1) & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len(sArray(0)))
                End If
            Next obj

            ' Data file placeholders are filled only for the two search stages, and each is left
            ' as literal text when its value is empty (or, for the sample number, not above zero).
            If (stage = "PreSearch") Or (stage = "PostSearch") Then
                If my_data_file > "" Then
                    fname_pos = InStr(1, exec_cmd, "<datafilename>", CompareMethod.Text)
                    If fname_pos > 0 Then
                        exec_cmd = Left(exec_cmd, fname_pos - 1) & _
                                       my_data_file & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len("<datafilename>"))
                    End If
                End If

                If my_data_path > "" Then
                    fname_pos = InStr(1, exec_cmd, "<datafilepath>", CompareMethod.Text)
                    If fname_pos > 0 Then
                        exec_cmd = Left(exec_cmd, fname_pos - 1) & _
                                       my_data_path & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len("<datafilepath>"))
                    End If
                End If

                If Utilities.GetFieldOrDefault(m_CurrentFile.peak_list, "") <> "" Then
                    fname_pos = InStr(1, exec_cmd, "<cachedpeaklist>", CompareMethod.Text)
                    If fname_pos > 0 Then
                        exec_cmd = Left(exec_cmd, fname_pos - 1) & _
                                       Utilities.GetFieldOrDefault(m_CurrentFile.peak_list, "") & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len("<cachedpeaklist>"))
                    End If
                End If

                If Utilities.GetFieldOrDefault(m_CurrentFile.sample_number, 0) > 0 Then
                    fname_pos = InStr(1, exec_cmd, "<samplenumber>", CompareMethod.Text)
                    If fname_pos > 0 Then
                        exec_cmd = Left(exec_cmd, fname_pos - 1) & _
                                       Utilities.GetFieldOrDefault(m_CurrentFile.sample_number, 0) & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len("<samplenumber>"))
                    End If
                End If


            End If


            If (stage = "PostSearch") Then
                ' Result placeholders are filled only when a result file name is given; resultsUrl
                ' is inserted as is, even if empty.
                If Len(filename) > 0 Then
                    fname_pos = InStr(1, exec_cmd, "<resulturl>", CompareMethod.Text)
                    If fname_pos > 0 Then
                        exec_cmd = Left(exec_cmd, fname_pos - 1) & _
                                       resultsUrl & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len("<resulturl>"))
                    End If

                    fname_pos = InStr(1, exec_cmd, "<resultfilepath>", CompareMethod.Text)
                    If fname_pos > 0 Then
                        exec_cmd = Left(exec_cmd, fname_pos - 1) & _
                                       filename & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len("<resultfilepath>"))
                    End If

                    'Find last occurrence of "/" in the result file name to strip the path from the file name.
                    start = InStrRev(filename, "/", -1, CompareMethod.Binary)

                    If start > 0 Then
                        'strip path and save file name and extension only.
                        sResultFileName = Right(filename, Len(filename) - start)
                    Else
                        sResultFileName = filename
                    End If

                    fname_pos = InStr(1, exec_cmd, "<resultfilename>", CompareMethod.Text)
                    If fname_pos > 0 Then
                        exec_cmd = Left(exec_cmd, fname_pos - 1) & _
                                       sResultFileName & _
                                       Right(exec_cmd, Len(exec_cmd) - fname_pos + 1 - Len("<resultfilename>"))
                    End If
                End If
            End If
        End If

        '(apply argument list to executible command)
        ExternalProcess = True

        exec_cmd = Trim(exec_cmd)
        If Len(exec_cmd) > 0 Then

            'Used this instr loop to find executible and separate executible from argument string
            start = 0

            'Locate executible path within executible command line
            'Executible path may contain spaces and therefore must be enclosed in
            '<"> or <'> characters. If these characters are present in the executible path
            'then all text between the first pair of these characters will be deemed to be
            'the executible path.
            If Left(exec_cmd, 1) = """" Then
                ' start is the closing quote's position plus one, so the quotes stay part of the
                ' executable. For example, in `"C:\p q\x.exe" -v` (length 17) the closing quote is
                ' at 14, start is 15, and the arguments are the last 2 characters, "-v".
                start = InStr(2, exec_cmd, """", CompareMethod.Text) + 1
                If (start > 1) And (start < Len(exec_cmd)) Then
                    sExe = Trim(Left(exec_cmd, start))
                    sParams = Trim(Right(exec_cmd, Len(exec_cmd) - start))
                    ' When nothing follows the closing quote, the whole trimmed command is passed
                    ' as the executable with no arguments.
                    If Len(sParams) > 0 Then
                        exec_cmd = sExe
                        exec_args = sParams
                    End If
                End If
            ElseIf Left(exec_cmd, 1) = "'" Then
                start = InStr(2, exec_cmd, "'", CompareMethod.Text) + 1
                If (start > 1) And (start < Len(exec_cmd)) Then
                    sModExe = Trim(Left(exec_cmd, start))
                    sModParams = Trim(Right(exec_cmd, Len(exec_cmd) - start))
                    If Len(sModParams) > 0 Then
                        exec_cmd = sModExe
                        exec_args = sModParams
                    End If
                End If
            Else
                'If no extra double quotes provided to enclose file path, then we will assume that the
                '   file path ends at the first occurrence of the space character.
                start = InStr(2, exec_cmd, " ", CompareMethod.Text)
                If (start > 0) And (start < Len(exec_cmd)) Then
                    ' Limit 2 splits only at the first space, so any further spaces stay inside
                    ' the argument string.
                    sArray = Split(exec_cmd, " ", 2, CompareMethod.Text)
                    If Len(Trim(sArray(0))) > 0 Then
                        exec_cmd = Trim(sArray(0))
                    End If
                    If Len(Trim(sArray(1))) > 0 Then
                        exec_args = Trim(sArray(1))
                    End If
                End If
            End If
            ' The enclosing quotes only mark where the executable ends: it is started by its bare path
            ' (Mono finds no program by a quoted name).
            ExitCode = ExecCmd(exec_cmd.Trim(""""c, "'"c), exec_args, wait, ProcessWindowStyle.Normal)
            ' If there is an external process and we were waiting for it and it has
            ' haltIfFail set to True and the exit code is non-zero then fail the task
            ' or search, etc
            If wait And haltIfFail AndAlso ExitCode <> 0 Then
                Return False
            End If
        End If
        Return ExternalProcess

ExternalProcess_Err:
        ' Errors are logged as fatal with code MDS1036, together with the runtime error number.
        Dim Description As String = "(MDS1036) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, Description, False)
        Return ExternalProcess


    End Function

    ''' <summary>
    ''' Builds one argument piece with a leading space so pieces can be appended directly to the
    ''' executable path. For example, arg "-o" with value "x.mgf" gives " -o x.mgf", or " -ox.mgf"
    ''' with no_space.
    ''' </summary>
    Public Function GenericArgString(ByVal node As System.Xml.XmlNode, ByVal sValue As String) As String
        Dim bln_no_print As Boolean = False
        Dim bln_print_if_empty As Boolean = False
        Dim bln_no_space As Boolean = False
        Dim sTemp As String

        'NEW: no_print attribute determines whether to print the argument
        If Not IsNothing(node.Attributes.GetNamedItem("no_print")) Then
            sTemp = node.Attributes.GetNamedItem("no_print").Value
            ' CBool accepts "True"/"False" or numbers; any other text throws to the caller.
            If sTemp > "" Then bln_no_print = CBool(sTemp)
        End If
        'If no_print is true or the argument (the switch without a value) is missing, just add the value without the argument
        If bln_no_print Or node.Attributes.GetNamedItem("arg").Value = "" Then
            If sValue <> "" Then
                Return " " & sValue
            Else
                Return ""
            End If
        End If

        'NEW: print_if_empty determines whether to print the arg with the empty value
        If Not IsNothing(node.Attributes.GetNamedItem("print_if_empty")) Then
            sTemp = node.Attributes.GetNamedItem("print_if_empty").Value
            If sTemp > "" Then bln_print_if_empty = CBool(sTemp)
        End If

        'If the value is empty and print_if_empty is false, then exit function returning a empty string
        If sValue = "" And Not bln_print_if_empty Then Return ""

        If Not IsNothing(node.Attributes.GetNamedItem("no_space")) Then
            sTemp = node.Attributes.GetNamedItem("no_space").Value
            If sTemp > "" Then bln_no_space = CBool(sTemp)
        End If

        'NEW: no_space indicates that no space should be placed between the arg and the value in the cmd_line
        If bln_no_space Or sValue = "" Then
            ' An empty value that reached here (print_if_empty true) emits the switch alone, with
            ' no trailing space.
            Return " " & node.Attributes.GetNamedItem("arg").Value & sValue
        Else
            'STANDARD HANDLING: arg, Space, value
            Return " " & node.Attributes.GetNamedItem("arg").Value & " " & sValue
        End If

    End Function

    Public Function ImportGeneric(ByRef sample_number As Integer) As Boolean
        Console.WriteLine(Now() & " " & uID & " Enter ImportGeneric")
        Dim bRet As Boolean = False

        'First get format of imported file
        Select Case oUtilXmlAccess.GetFormat(import_filter)
            Case "mzML"
                import_filter_output_extension = "mzml"
                sFormat = "FORMAT=mzML (.mzML)"
                ' UCase makes the comparison case-insensitive against the upper-case literal.
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MZML (.MZML)" Then
                    Dim sDescription = "Peak list format in search parameters appears to be incorrect"
                    g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sDescription, False)
                End If
            Case "mzData"
                import_filter_output_extension = "xml"
                sFormat = "FORMAT=mzData (.XML)"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MZDATA (.XML)" Then
                    Dim sDescription = "Peak list format in search parameters appears to be incorrect"
                    g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sDescription, False)
                End If
            Case "DTA"
                import_filter_output_extension = "dta"
                sFormat = "FORMAT=Sequest (.DTA)"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "SEQUEST (.DTA)" Then
                    Dim sDescription = "Peak list format in search parameters appears to be incorrect"
                    g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sDescription, False)
                End If
            Case "PKL"
                import_filter_output_extension = "pkl"
                sFormat = "FORMAT=Micromass (.PKL)"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MICROMASS (.PKL)" Then
                    Dim sDescription = "Peak list format in search parameters appears to be incorrect"
                    g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sDescription, False)
                End If
            Case Else
                import_filter_output_extension = "mgf"
                sFormat = "FORMAT=Mascot generic"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MASCOT GENERIC" Then
                    Dim sDescription = "Peak list format in search parameters appears to be incorrect"
                    g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sDescription, False)
                End If

        End Select

        'Build the argument list for the external import utility
        Dim xArgs As Object = oUtilXmlAccess.GetUtilityNode(import_filter)
        Dim nsmgr As Xml.XmlNamespaceManager = oUtilXmlAccess.GetNameSpace()
        Dim nodes As System.Text.StringBuilder = New System.Text.StringBuilder
        ' Arguments are appended in the order their nodes appear in the utility definition. This
        ' loop is outside the Try below, so a node missing ddiu:type or ddiu:value throws to the
        ' caller.
        For Each nodex As System.Xml.XmlNode In xArgs
            Select Case nodex.Name
                Case "ddiu:argument"

                    Select Case nodex.SelectSingleNode("ddiu:type", nsmgr).InnerText
                        Case "integer", "float", "string", "combo"
                            nodes.Append(GenericArgString(nodex, nodex.SelectSingleNode("ddiu:value", nsmgr).InnerText))

                        Case "file"
                            ' Quoting keeps values with spaces as a single argument.
                            nodes.Append(GenericArgString(nodex, """" & nodex.SelectSingleNode("ddiu:value", nsmgr).InnerText & """"))

                        ' A checkbox passes an empty value, so GenericArgString drops it unless
                        ' the node has print_if_empty set true (or no_print, or an empty arg,
                        ' which also drop it); only the exact lowercase text "true" gets that far.
                        Case "checkbox" 'No argument requirement for checkboxes
                            If nodex.SelectSingleNode("ddiu:value", nsmgr).InnerText = "true" Then
                                nodes.Append(GenericArgString(nodex, ""))
                            End If
                        Case "INPATH"
                            nodes.Append(GenericArgString(nodex, """" & my_data_path & """"))
                        Case "INFILE"
                            nodes.Append(GenericArgString(nodex, """" & System.IO.Path.GetFileName(my_data_path) & """"))
                        Case "INDIR"
                            nodes.Append(GenericArgString(nodex, """" & System.IO.Path.GetDirectoryName(my_data_path) & """"))
                        Case "OUTPATH"
                            ' The OUTPATH file name is derived from the input path and the
                            ' extension chosen above; the existence check and stdout capture use
                            ' the same derivation.
                            nodes.Append(GenericArgString(nodex, """" & MungFilePath(my_data_path, import_filter_output_extension) & """"))
                        Case "OUTFILE"
                            nodes.Append(GenericArgString(nodex, """" & System.IO.Path.GetFileName(MungFilePath(my_data_path, import_filter_output_extension)) & """"))
                        Case "OUTDIR"
                            'There is no specific Output DIR. MUST be Cache Dir
                            nodes.Append(GenericArgString(nodex, """" & my_peak_list_cache & """"))

                        Case "ERRPATH"
                            nodes.Append(GenericArgString(nodex, """" & MungFilePath(my_data_path, "err") & """"))
                        Case "ERRFILE"
                            nodes.Append(GenericArgString(nodex, """" & System.IO.Path.GetFileName(MungFilePath(my_data_path, "err")) & """"))
                        Case "ERRDIR"
                            'There is no specific Output DIR. MUST be Cache Dir
                            nodes.Append(GenericArgString(nodex, """" & my_peak_list_cache & """"))

                        Case "LOGPATH"
                            nodes.Append(GenericArgString(nodex, """" & MungFilePath(my_data_path, "log") & """"))
                        Case "LOGFILE"
                            nodes.Append(GenericArgString(nodex, """" & System.IO.Path.GetFileName(MungFilePath(my_data_path, "log")) & """"))
                        Case "LOGDIR"
                            'There is no specific Output DIR. MUST be Cache Dir
                            nodes.Append(GenericArgString(nodex, """" & my_peak_list_cache & """"))

                    End Select

                Case "ddiu:description"
                    'NEW: Get the import description for log file
                    import_filter_description = nodex.InnerText
                    If import_filter_description = "" Then import_filter_description = import_filter
                Case "ddiu:save_stdout"
                    ' CBool throws on text that is not a boolean or a number.
                    SaveStdOut = CBool(nodex.InnerText)
                Case "ddiu:special_processing"
                    SpecialProcessing = nodex.InnerText
            End Select
        Next

        'Last but not least, we should throw out a warning if the $OUTFILE exists we will over write it.
        If File.Exists(MungFilePath(my_data_path, import_filter_output_extension)) Then
            'If we get here then the file already exists... give the warning and continue
            Dim sDescription = "Output file already exists (" & MungFilePath(my_data_path, import_filter_output_extension) & ") and will be over-written"
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sDescription, False)
        End If

        Dim myMsg As String
        Try

            If SpecialProcessing = "MergeDTA" Then
                Try
                    ' Clears every .DTA file from the cache before the utility writes new ones;
                    ' any failure, such as no matching files, is ignored.
                    Kill(Path.Combine(my_peak_list_cache, "*.DTA"))
                Catch ex As Exception

                End Try
            End If

            Dim nodestring As String = nodes.ToString()
            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Begin " & import_filter_description & " processing", False)

            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Command line: " & import_filter_path & nodestring, False)
            m_GenericProc = New Process
            m_GenericProc.StartInfo.FileName = import_filter_path
            m_GenericProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            If Not String.IsNullOrEmpty(nodestring) Then
                m_GenericProc.StartInfo.Arguments = nodestring
            End If
            If SaveStdOut Then
                ' Redirect ouput to a stream (piped through this process) 
                m_GenericProc.StartInfo.UseShellExecute = False
                m_GenericProc.StartInfo.RedirectStandardOutput = True
                ' The handler is attached before Start so no output event is missed.
                AddHandler m_GenericProc.OutputDataReceived, AddressOf GenericProcOutputHandler

            End If

            Try
                m_GenericProc.Start()
            Catch exProc As Exception
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1103) Failed to execute " & import_filter_description & ": " & exProc.Message, False)
                Return bRet
            End Try

            Dim iProcId As Integer
            Try
                ' Reading Id throws if no process was actually associated by Start.
                iProcId = m_GenericProc.Id
            Catch exid As Exception
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1104) Failed to launch " & import_filter_description, False)
                Return bRet
            End Try

            If SaveStdOut Then
                ' Set up stream to write stdout
                m_StdOut = New StreamWriter(MungFilePath(my_data_path, import_filter_output_extension), False)
                ' Lines are only raised after BeginOutputReadLine, so creating the writer first
                ' guarantees GenericProcOutputHandler always has a target.
                m_GenericProc.BeginOutputReadLine()
            End If

            ' The function returns once the utility is launched; it does not wait for it to exit.
            my_job_import_generic = True
            bRet = True
        Catch ex As Exception
            myMsg = "(MDS1037) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, myMsg, False)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Runs once per line of utility output; at end of stream Data is Nothing, which writes an
    ''' empty line.
    ''' </summary>
    Protected Sub GenericProcOutputHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs)
        ' Writes the output of the ImportGeneric process to a file
        m_StdOut.WriteLine(outLine.Data)
    End Sub

End Class
