' Merges a task's peak-list files into one Mascot generic (MGF) file and logs the job onto a
' Mascot Server over HTTP. MergeDataFiles walks the file table and copies MGF input from its first
' BEGIN IONS line. It sends DTA, PKL and ASC input through reformatDTA, reformatPKL and
' reformatASC, then stores the merged file as a new row and reloads the table. MascotLogin calls
' Try2GetSessionID with a series of login actions, which leave their result in the shared
' sessionID field. GetHttpDocWithLogin reuses or renews that session and appends it to each
' request, and GetSpoofList uses it to fill spoof_list.
Imports System.IO
Imports System.Text
Imports System.Data.Common
Imports System.Threading

Imports MascotLib


Partial Class clsJob

    ''' <summary>
    ''' Returns True only after every input has been written and the merged file has been stored as
    ''' a new file row. A write error, an unmergeable format, shutdown, pause or a failed insert all
    ''' return False. The loop assigns each row to the class field m_CurrentFile, which is replaced
    ''' by the merged row afterwards.
    ''' </summary>
    Protected Function MergeDataFiles() As Boolean
        Dim iFilelen As Decimal
        Dim sMgfQuery As String
        Dim result As Boolean
        Dim InputFormat As String
        Dim InputFilename As String
        Dim OutputFilename As String
        Dim read_buffer() As Char
        Dim read_buffer_size As Integer
        Dim sConvertedBuffer As String = String.Empty

        System.Console.WriteLine(Now() & " " & uID & " Enter MergeDataFiles")
        'Assume this failed
        On Error GoTo MergeDataFiles_Err
        result = False
        ' The output always has the same name in the peak-list cache and is opened with append set
        ' to False, so each call overwrites the previous merge.
        OutputFilename = Path.Combine(my_peak_list_cache, "mascot_daemon_merge.mgf")
        Using StreamWriterHandle As TextWriter = New StreamWriter(OutputFilename, False, System.Text.Encoding.UTF8)
            With StreamWriterHandle
                For Each m_CurrentFile In m_Filelist
                    ' The stored peak list is used first. The raw data file and the task's FORMAT
                    ' search parameter are used only when there is no peak list and no import
                    ' filter is set.
                    InputFilename = GetLocalName(Utilities.GetFieldOrDefault(m_CurrentFile.peak_list, ""))
                    InputFormat = "Mascot generic"
                    If InputFilename = "" And import_filter = "--- None ---" Then
                        InputFilename = GetLocalName(m_CurrentFile.file_name)
                        InputFormat = GetSearchParameterValue("FORMAT", "")
                    End If
                    ' The last 23 characters are exactly the merged file's name. An earlier merge
                    ' output listed in the table is therefore blanked here and then skipped by
                    ' File.Exists, so it is never merged into itself.
                    If LCase(Right(InputFilename, 23)) = "mascot_daemon_merge.mgf" Then
                        InputFilename = ""
                        InputFormat = ""
                    End If
                    If File.Exists(InputFilename) Then
                        iFilelen = New FileInfo(InputFilename).Length
                        ' Zero-length files are skipped and add nothing to the output.
                        If iFilelen > 0 Then
                            Select Case InputFormat
                                Case "Mascot generic"
                                    Using StreamReaderHandle As TextReader = New StreamReader(InputFilename)
                                        sConvertedBuffer = StreamReaderHandle.ReadLine()
                                        ' Header text before the first BEGIN IONS line is dropped;
                                        ' only the first 10 characters are compared, ignoring
                                        ' case. If that line is the last one in the file, Peek is
                                        ' negative and the file adds nothing.
                                        Do While StreamReaderHandle.Peek >= 0 AndAlso LCase(Left(sConvertedBuffer, 10)) <> "begin ions"
                                            sConvertedBuffer = StreamReaderHandle.ReadLine()
                                        Loop
                                        If StreamReaderHandle.Peek >= 0 Then
                                            .WriteLine(sConvertedBuffer)
                                            ReDim read_buffer(65529)
                                            'copy to output file in chunks of 65530 characters
                                            read_buffer_size = StreamReaderHandle.Read(read_buffer, 0, 65530)
                                            ' A short read marks the final chunk, and the array is
                                            ' shrunk to the count read so New String carries no
                                            ' stale characters. For 100000 remaining characters,
                                            ' the first read fills 65530 and the loop writes them.
                                            ' The second read returns 34470, which ends the loop
                                            ' with a 34470-character string.
                                            If read_buffer_size < 65530 Then
                                                ReDim Preserve read_buffer(read_buffer_size - 1)
                                            End If
                                            sConvertedBuffer = New String(read_buffer)
                                            ' Every full chunk is written inside the loop. The
                                            ' last partial chunk is held back so its trailing
                                            ' characters can be trimmed before it is written.
                                            Do While read_buffer_size = 65530
                                                .Write(sConvertedBuffer)
                                                read_buffer_size = StreamReaderHandle.Read(read_buffer, 0, 65530)
                                                If read_buffer_size < 65530 Then
                                                    ReDim Preserve read_buffer(read_buffer_size - 1)
                                                End If
                                                sConvertedBuffer = New String(read_buffer)
                                            Loop
                                            'Trim any stray x1A at end of file
                                            Do While Len(sConvertedBuffer) > 0
                                                If AscW(Right(sConvertedBuffer, 1)) = 26 Then
                                                    sConvertedBuffer = Left(sConvertedBuffer, Len(sConvertedBuffer) - 1)
                                                Else
                                                    Exit Do
                                                End If
                                            Loop
                                            .Write(sConvertedBuffer)
                                            ' The final WriteLine ends the copied text, so the
                                            ' next file's BEGIN IONS starts on a line of its own.
                                            .WriteLine()
                                        End If
                                    End Using
                                Case "Sequest (.DTA)"
                                    ' reformatDTA returns one complete BEGIN IONS block as a
                                    ' string. It returns an empty string when the file gives no
                                    ' usable query, and then nothing is written.
                                    sMgfQuery = reformatDTA(InputFilename)
                                    If sMgfQuery <> "" Then
                                        .Write(sMgfQuery)
                                        .WriteLine()
                                    End If
                                Case "Finnigan (.ASC)"
                                    ' The ASC and PKL converters write straight into the shared
                                    ' output writer and can add several queries for one input
                                    ' file.
                                    reformatASC(InputFilename, StreamWriterHandle)
                                Case "Micromass (.PKL)"
                                    reformatPKL(InputFilename, StreamWriterHandle)
                                Case Else
                                    ' A file in any other format stops the whole merge, which
                                    ' returns False.
                                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, "",
                                        "(MDS1182) File format cannot be merged in Daemon: " & InputFormat, False)
                                    Return result
                            End Select
                        End If
                    End If
                    ' Window messages are processed after each file so the shutdown and pause
                    ' flags can change between files. A pause request is cleared here, passed to
                    ' PauseTask, and ends the merge with False.
                    System.Windows.Forms.Application.DoEvents()
                    If ShuttingDown Then Return result
                    If PleasePause Then
                        PleasePause = False
                        PauseTask()
                        Return result
                    End If
                Next
            End With
            ' The merged file gets its own row: file_name and peak_list both point to it, the
            ' sample number is -1 and next_action is set to now.
            m_CurrentFile = New DaemonFileRow
            With m_CurrentFile
                .task_UID = uID
                .file_name = OutputFilename
                .next_action = Now()
                .peak_list = OutputFilename
                .sample_number = -1
            End With
            ' A return value of 0 from TryToAddNew counts as failure.
            If TryToAddNew(m_Filelist, m_CurrentFile) = 0 Then Return result

            'need to re-open file table
            m_Filelist = Nothing
            ' The connection and the file table are rebuilt after the insert, and the table is
            ' reloaded in next_action order. m_CurrentFile is then looked up again by its
            ' file_number, so it refers to the row in the reloaded table rather than the object
            ' built above.
            TaskDBConn.Close()
            TaskDBConn = Nothing
            TaskDBConn = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            m_Filelist = New DaemonFileTable(TaskDBConn, uID)
            m_Filelist.SortString = "next_action asc"
            m_Filelist.Reload()
            If m_CurrentFile IsNot Nothing Then m_CurrentFile = m_Filelist.GetFileNumber(m_CurrentFile.file_number)
        End Using

        result = True
        Return result

MergeDataFiles_Err:
        ' Any runtime error after On Error GoTo comes here. It is logged with its number and text,
        ' and the False set at the start is returned.
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, "", "(MDS1189) " & Err.Number & ": " & Err.Description, False)
        Return result
    End Function

    ''' <summary>
    ''' Converts a Sequest DTA file into one MGF query. The first line holds the MH+ mass and the
    ''' charge, separated by a tab or a space. The text after that line is copied unchanged as the
    ''' peak list.
    ''' </summary>
    Protected Function reformatDTA(ByRef strFileName As String) As String
        Dim SB As New StringBuilder
        '   Convert a Sequest file .dta into a Mascot format file .mgf
        Dim dta As String
        Dim iLineEnd As Integer
        Dim strLine As String, sMass As Double, iCharge As Short
        Dim fields() As String
        'Assume this failed
        On Error Resume Next
        reformatDTA = ""
        ' A file that is empty or cannot be read gives an empty result.
        dta = SlurpCompleteFile(strFileName)
        If dta = "" Then Exit Function
        ' InStr returns 0 when there is no CRLF, and 0 equals Nothing for an Integer, so a file
        ' without a CRLF line break gives an empty result.
        iLineEnd = InStr(dta, vbCrLf)
        If IsDBNull(iLineEnd) Then Exit Function
        If iLineEnd = Nothing Then Exit Function
        strLine = Left(dta, iLineEnd - 1)
        ' The first line and its two-character CRLF are removed, which leaves only the peak lines
        ' in dta.
        dta = Right(dta, Len(dta) - iLineEnd - 1)
        ' Split with a limit of 2 keeps everything after the first separator in fields(1), which
        ' is then read as the charge.
        If InStr(strLine, vbTab) > 0 Then
            fields = Split(strLine, vbTab, 2)
        Else
            fields = Split(strLine, " ", 2)
        End If
        If Not IsArray(fields) Then Exit Function
        If UBound(fields) < 0 Then Exit Function
        sMass = Val(fields(0))
        If UBound(fields) = 1 Then
            iCharge = CShort(fields(1))
        Else
            iCharge = 0
        End If
        If iCharge > 0 Then
            ' MH+ is converted to m/z by adding one proton mass, 1.007276, for each extra charge
            ' and dividing by the charge. For MH+ 1000.5 at charge 2: (1000.5 + 1.007276) / 2 =
            ' 500.753638. A charge of 0 leaves the mass as MH+ and writes no CHARGE line.
            sMass = (sMass + ((iCharge - 1) * 1.007276R)) / iCharge
            fields(1) = "CHARGE=" & iCharge & "+"
        Else
            fields(1) = ""
        End If

        ' The block is built only when the text after the first line starts with a positive
        ' number, so a file without peak lines returns an empty string.
        If Val(dta) > 0 Then
            SB.Append("BEGIN IONS")
            'create the new file name and contents which are separated
            'by carraige returns and line fees, CRLF.
            SB.Append(vbCrLf)
            SB.Append("TITLE=")
            ' The title is the local path that was passed in.
            SB.Append(strFileName)
            SB.Append(vbCrLf)
            If fields(1) > "" Then
                SB.Append(fields(1))
                SB.Append(vbCrLf)
            End If
            SB.Append("PEPMASS=")
            ' Str puts a leading space before a positive number, and that space is cut off here.
            SB.Append(Right(Str(sMass), Len(Str(sMass)) - 1))
            SB.Append(vbCrLf)
            SB.Append(dta)
            SB.Append(vbCrLf)
            SB.Append("END IONS")
            SB.Append(vbCrLf)
            reformatDTA = SB.ToString()
        End If
    End Function 'Convert the DTA file

    ''' <summary>
    ''' Converts a Micromass PKL file, writing one MGF query for each peak list. A header line has
    ''' at least three fields: precursor m/z, intensity and charge. The lines after it are copied as
    ''' peaks until a line that does not start with a positive number, such as a blank line.
    ''' </summary>
    Protected Sub reformatPKL(ByRef strFileName As String, ByRef objOutTS As System.IO.TextWriter)
        Dim bInPeakList As Boolean
        Dim iPeakListNum As Integer
        Dim strLine As String, fields() As String
        On Error Resume Next
        bInPeakList = False
        iPeakListNum = 1
        Using StreamReaderHandle As TextReader = New StreamReader(strFileName)
            strLine = StreamReaderHandle.ReadLine()
            Do While strLine IsNot Nothing
                ' bInPeakList is the state switch. It is True while peak lines are being copied
                ' and False while the next header is being searched for.
                If bInPeakList Then
                    ' Any line that starts with a positive number counts as a peak. A following
                    ' header is therefore recognised only after a blank or non-numeric line has
                    ' closed the current list.
                    If Val(strLine) > 0 Then
                        objOutTS.WriteLine(strLine)
                    Else
                        bInPeakList = False
                        objOutTS.WriteLine()
                        objOutTS.WriteLine("END IONS")
                        objOutTS.WriteLine()
                    End If
                Else
                    If Val(strLine) > 0 Then
                        If InStr(strLine, vbTab) > 0 Then
                            ' The limit of 3 puts the charge, plus any text after it, in
                            ' fields(2).
                            fields = Split(strLine, vbTab, 3)
                        Else
                            fields = Split(strLine, " ", 3)
                        End If
                        If UBound(fields) > 1 Then
                            ' For the header 500.25 1234 2, this writes TITLE with query 1,
                            ' CHARGE=2+ and PEPMASS=500.25; the intensity is not written.
                            ' iPeakListNum counts queries so that each title in the output is
                            ' different.
                            If Val(fields(0)) > 0 And Val(fields(2)) > 0 Then
                                objOutTS.WriteLine("BEGIN IONS")
                                objOutTS.WriteLine("TITLE=" & strFileName & " (query " & iPeakListNum & ")")
                                objOutTS.WriteLine("CHARGE=" & CStr(CInt(fields(2))) & "+")
                                objOutTS.WriteLine("PEPMASS=" & fields(0))
                                iPeakListNum = iPeakListNum + 1
                                bInPeakList = True
                            End If
                        End If
                    End If
                End If
                strLine = StreamReaderHandle.ReadLine()
            Loop
            ' A list still open at end of file is closed here, so every BEGIN IONS gets a matching
            ' END IONS.
            If bInPeakList Then
                bInPeakList = False
                objOutTS.WriteLine()
                objOutTS.WriteLine("END IONS")
                objOutTS.WriteLine()
            End If
        End Using
    End Sub 'Convert the PKL file

    ''' <summary>
    ''' Converts a Finnigan ASC file. Each section starts at a line beginning with list:. It takes
    ''' its precursor mass from the next mode: line and its peaks from the numeric lines before the
    ''' next list: line.
    ''' </summary>
    Protected Sub reformatASC(ByRef strFileName As String, ByRef objOutTS As System.IO.TextWriter)
        Dim strLine As String, fields() As String, strFirstValue As String, strSecondValue As String
        Dim i As Short
        Dim bInPeakList As Boolean
        On Error Resume Next
        Using StreamReaderHandle As TextReader = New StreamReader(strFileName)
            bInPeakList = False
            strLine = StreamReaderHandle.ReadLine()
            Do While strLine IsNot Nothing
                If LCase(Left(strLine, 5)) = "list:" Then
                    'We have found the beginning of a peak list.
                    Exit Do
                End If
                strLine = StreamReaderHandle.ReadLine()
            Loop
            ' Each pass of this loop starts with strLine on a list: line. That is either the first
            ' one found above or the one that ended the previous section.
            Do While strLine IsNot Nothing
                objOutTS.WriteLine("BEGIN IONS")
                bInPeakList = True
                'Create a mgf title from the text following list:
                Dim Title As String = "TITLE=" & Right(strLine, Len(strLine) - 6)
                objOutTS.WriteLine(Title)
                strLine = StreamReaderHandle.ReadLine()
                'Look for the mode line, which holds the precursor mass
                Do While strLine IsNot Nothing
                    If LCase(Left(strLine, 5)) = "mode:" Then Exit Do
                    strLine = StreamReaderHandle.ReadLine()
                Loop
                If InStr(strLine, vbTab) > 0 Then
                    fields = Split(strLine, vbTab)
                Else
                    fields = Split(strLine, " ")
                End If
                ' The first field on the mode: line with a positive value becomes PEPMASS; zeros
                ' and words are skipped.
                For i = 0 To UBound(fields)
                    If Val(fields(i)) > 0 Then
                        objOutTS.WriteLine("PEPMASS=" & fields(i))
                        Exit For
                    End If
                Next
                strLine = StreamReaderHandle.ReadLine()
                'Read the peak list until the next list: line
                Do While strLine IsNot Nothing
                    If Val(strLine) > 0 Then
                        If InStr(strLine, vbTab) > 0 Then
                            fields = Split(strLine, vbTab)
                        Else
                            fields = Split(strLine, " ")
                        End If
                        strFirstValue = ""
                        strSecondValue = ""
                        For i = 0 To UBound(fields)
                            If Val(fields(i)) > 0 Then
                                If strFirstValue = "" Then
                                    strFirstValue = fields(i)
                                ElseIf strSecondValue = "" Then
                                    strSecondValue = fields(i)
                                Else
                                    objOutTS.WriteLine(strSecondValue & " " & fields(i))
                                    Exit For
                                End If
                            End If
                        Next
                    ElseIf LCase(Left(strLine, 5)) = "list:" Then
                        objOutTS.WriteLine()
                        objOutTS.WriteLine("END IONS")
                        objOutTS.WriteLine()
                        bInPeakList = False
                        Exit Do
                    End If
                    strLine = StreamReaderHandle.ReadLine()
                Loop
            Loop
            ' The last section has no list: line after it, so it is closed here at end of file.
            If bInPeakList = True Then
                objOutTS.WriteLine()
                objOutTS.WriteLine("END IONS")
                objOutTS.WriteLine()
            End If
        End Using
    End Sub 'Convert the ASC File

    ''' <summary>
    ''' Requests login.pl with the given action and parses the key=value lines of the reply into
    ''' sessionID, an error number and an error string. It returns False only when a reply was
    ''' parsed and its error value is not 0. An unknown action, a failed request, a reply missing
    ''' any of the three keys, and a runtime error all return True, so callers also check sessionID.
    ''' </summary>
    Public Function Try2GetSessionID(ByRef sURL As String, ByRef sUsername As String, ByRef sPassword As String, ByRef action As String) As Boolean
        Dim RetStr As String = "", sPostCommand As String, iError As Short
        Dim ErrorString As String
        Dim ResArr(), LineArr() As String
        Dim LineKey As String, LineValue As String, Separator As String
        Dim EventString As String
        ' iError starts at -9999, so a reply that contains error= text but no exact error line
        ' still counts as an error.
        iError = -9999
        On Error GoTo FunctionFail

        '   -----------  Log onto the Mascot Server  ------------

        Select Case action
            Case "login"
                ' Only the login action sends credentials, and they are escaped for use in a query
                ' string.
                sPostCommand = sURL & "login.pl?" & "display=nothing&onerrdisplay=nothing&action=login&" &
                "username=" & Uri.EscapeDataString(sUsername) &
                "&password=" & Uri.EscapeDataString(sPassword)
            Case "issecuritydisabled"
                sPostCommand = sURL & "login.pl?" & "display=nothing&onerrdisplay=nothing&action=issecuritydisabled"
            Case "webauthentication"
                sPostCommand = sURL & "login.pl?" & "display=nothing&onerrdisplay=nothing&action=webauthentication"
            Case "guestlogin"
                sPostCommand = sURL & "login.pl?" & "display=nothing&onerrdisplay=nothing&action=guestlogin"
            Case Else
                Return True
        End Select

        If Not Utilities.GetHttpDocWrapper(sPostCommand, True, RetStr) Then Return True

        '   ------------- Get the session id from the response -----------

        If RetStr = "" Then
            ' An empty reply sets sessionID to a fixed non-empty value, so MascotLogin treats the
            ' server as having security turned off.
            sessionID = "Mascot Server 2.0"
            Return True
        ElseIf InStr(RetStr, "error=") = 0 Or InStr(RetStr, "errorstring=") = 0 Or InStr(RetStr, "sessionID=") = 0 Then
            Return True
        ElseIf InStr(RetStr, vbCrLf) <> 0 Then
            Separator = vbCrLf
        Else
            Separator = vbLf
        End If

        ' Splitting on the separator's characters breaks on CR and LF separately. The empty
        ' strings between them contain no = and are skipped.
        ResArr = RetStr.Split(Separator.ToCharArray)

        'parse the response
        For Each Line As String In ResArr
            If Line.Contains("=") Then
                LineArr = Line.Split("=".ToCharArray)

                ' Lines with more than one = are ignored, so a value containing = is never stored.
                ' For the reply lines error=0, errorstring= and sessionID=abc, iError becomes 0,
                ' sessionID becomes abc and True is returned.
                If LineArr.Length = 2 Then

                    LineKey = LineArr(0)
                    LineValue = LineArr(1)

                    Select Case LineKey
                        Case "error"
                            iError = Val(LineValue)
                        Case "errorstring"
                            ErrorString = LineValue
                        Case "sessionID"
                            sessionID = LineValue
                    End Select

                End If

            End If

        Next

        If iError <> 0 Then
            ' Only login and guestlogin failures are logged; the other actions return False
            ' without a log entry. Error values -4 and -5 produce a message asking for
            ' credentials, and 4381 has its own message. Any other value reports the server URL
            ' and the error string.
            If action = "login" Or action = "guestlogin" Then
                If iError = -4 Or iError = -5 Then
                    'Error = 4 means not logged in
                    'option missing means: No user name supplied
                    EventString = "A user name and password are required to login to this Mascot Server"
                ElseIf iError = 4381 Then
                    EventString = "Unable to login to Mascot Server: Cannot use a Mascot Integra login for Mascot Daemon"
                Else
                    EventString = "Unable to login to Mascot Server (" & sURL & "): " & ErrorString
                End If
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1169) " & EventString, False)
            End If
            Return False
        End If
        Return True

' A runtime error is logged, but the function still returns True.
FunctionFail: EventString = "(MDS1078) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", EventString, False)
        Return True

    End Function

    ''' <summary>
    ''' Fills spoof_list from MS_USERS rows and returns True only when at least one row was read. It
    ''' returns False when security is off, there is no session, or the request fails.
    ''' </summary>
    Public Function GetSpoofList(ByRef sURL As String) As Boolean
        Dim RetStr As String
        Dim si As Short, sRows() As String, sFields() As String
        Dim Separator As String
        Dim EventString As String


        GetSpoofList = False

        On Error GoTo FunctionFail

        '  If mascot security is disabled, abort
        If Not MascotSecurityEnabled Then Exit Function
        ' If there is no sessionID, abort
        If sessionID = "" Then Exit Function

        '   -----------  Use the Mascot Server session to get the spoof list from the server  ------------
        'this session should be already loged into the server if the security is enabled
        'This routine only gets the spoof list if the session has the admin bit sey to true

        If Not GetHttpDocWithLogin(sURL, "get_params.pl?Show=MS_USERS", RetStr) Then Exit Function

        ' Rows are split on CRLF when the reply contains one, and on LF otherwise.
        If InStr(RetStr, vbCrLf) <> 0 Then Separator = vbCrLf _
        Else Separator = vbLf

        sRows = Split(RetStr, Separator)

        ' spoof_list always keeps one unused slot at the end. Each accepted row fills that slot
        ' and then grows the array by one.
        ReDim spoof_list(0)
        '   If the user is not an administrator the SPOOF_USER_NAME field will be vbNullString.
        If IsArray(sRows) Then
            For si = 0 To UBound(sRows)
                ' Only rows made of quoted, comma-separated fields are read. The outer quotes are
                ' removed before splitting on the quote-comma-quote sequence, so a plain comma
                ' inside a field is kept.
                If InStr(sRows(si), """,""") > 0 Then
                    sRows(si) = Right(sRows(si), Len(sRows(si)) - 1)
                    sRows(si) = Left(sRows(si), Len(sRows(si)) - 1)
                    sFields = Split(sRows(si), """,""")
                    If IsArray(sFields) Then
                        ' At least five fields are needed: user name, numeric id, numeric type,
                        ' full name and email. A row whose second and third fields are 3 and 1
                        ' gets user_id 3 and user_type 1.
                        If UBound(sFields) > 3 Then
                            spoof_list(UBound(spoof_list)).user_name = sFields(0)
                            spoof_list(UBound(spoof_list)).user_id = Val(sFields(1))
                            spoof_list(UBound(spoof_list)).user_type = Val(sFields(2))
                            spoof_list(UBound(spoof_list)).user_full_name = sFields(3)
                            spoof_list(UBound(spoof_list)).user_email = sFields(4)
                            ReDim Preserve spoof_list(UBound(spoof_list) + 1)
                        End If
                    End If
                End If
            Next
        End If
        ' When no row was read, spoof_list keeps one empty entry and False is returned.
        If UBound(spoof_list) > 0 Then
            ' The unused trailing slot is dropped before True is returned.
            ReDim Preserve spoof_list(UBound(spoof_list) - 1)
            Return True
        End If
        Exit Function

FunctionFail:
        ' A runtime error is logged and the function returns False.
        EventString = "(MDS1079) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", EventString, False)
        Exit Function

    End Function

    ''' <summary>
    ''' Sets sessionID for this job and reports through myMascotSecurityEnabled whether the server
    ''' is secured. The issecuritydisabled action is tried first, and if it gives a session,
    ''' security is off. Otherwise a named user logs in with the password; without a user name, web
    ''' authentication and then the guest account are tried. True means a non-empty sessionID was
    ''' obtained.
    ''' </summary>
    Public Function MascotLogin(myMascotServerUrl As String, myMascotUserName As String, myMascotPassword As String,
                              ByRef myMascotSecurityEnabled As Boolean) As Boolean

        Dim EventString As String

        ' sessionID is cleared first so that a session from an earlier call cannot make this call
        ' succeed.
        sessionID = ""

        '   -----------  Log onto the Mascot Server  ------------

        On Error GoTo loginFail

        '    no need to login if the mascot server is not using Mascot Security
        myMascotSecurityEnabled = False

        If Try2GetSessionID(myMascotServerUrl, "", "", "issecuritydisabled") AndAlso sessionID <> "" Then Return True

        'MascotServer is secured
        myMascotSecurityEnabled = True

        ' need to login with the supplised mascot username and password for this thread
        If myMascotUserName <> "" Then

            ' With a user name, the result depends on that login alone; web authentication and
            ' guest login are not tried. A login that returns True but sets no session falls
            ' through to False.
            If Try2GetSessionID(myMascotServerUrl, myMascotUserName, myMascotPassword, "login") Then
                If sessionID <> "" Then Return True
            Else
                Return False
            End If

        Else

            'username is nothing, so try webauth
            'username is nothing, so try Mascot Guest account
            If Try2GetSessionID(myMascotServerUrl, "", "", "webauthentication") Then
                If sessionID <> "" Then Return True
            End If

            If Try2GetSessionID(myMascotServerUrl, "", "", "guestlogin") Then
                If sessionID <> "" Then Return True
            End If

        End If

        Return False

loginFail: EventString = "(MDS1080) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", EventString, False)
        Return False
    End Function

    ''' <summary>
    ''' Fetches DocumentPath from ServerUrl. It first makes sure sessionID is set and, when security
    ''' is on, that the server still accepts it. Returns False with an empty sResponse when no
    ''' session can be obtained; otherwise returns the result of the final request.
    ''' </summary>
    Public Function GetHttpDocWithLogin(ByVal ServerUrl As String, ByVal DocumentPath As String,
                                        ByRef sResponse As String) As Boolean
        Dim sPostCommand As String

        GetHttpDocWithLogin = False

        On Error Resume Next
        'Test to check that a sessionID exists
        If sessionID = "" Then MascotLogin(ServerUrl, Utilities.MascotUserName, Utilities.MascotPassword, MascotSecurityEnabled)

        'Check that security is enabled, and that we have a sessionId
        If sessionID <> "" And MascotSecurityEnabled Then
            Dim RetStr As String = String.Empty
            ' The ispermitted request asks whether the session may run the daemon-client task. A
            ' reply that lacks any of the three keys, or does not contain the current sessionID,
            ' starts a new login with the stored user name and password.
            sPostCommand = ServerUrl & "login.pl?" & "display=nothing&onerrdisplay=nothing&" &
                                                "action=ispermitted&sessionID=" & sessionID & "&sectask=" & SECTASK_DAEMONCLIENT
            'check that we can read the connection and session from this thread
            If Utilities.GetHttpDocWrapper(sPostCommand, True, RetStr) Then
                'check that nothing is wrong with the session (connection is working and the session is not expired
                If (InStr(RetStr, "error=") = 0 Or InStr(RetStr, "errorstring=") = 0 Or InStr(RetStr, "sessionID=") = 0) Or InStr(RetStr, sessionID) = 0 Then
                    'if not, just try to login again and get a new session
                    MascotLogin(ServerUrl, Utilities.MascotUserName, Utilities.MascotPassword, MascotSecurityEnabled)
                End If
            End If
        End If

        'if we have no session by now, something is wrong
        If sessionID = "" Then

            ' With no session, no request is sent.
            sResponse = ""

            Exit Function

        End If


        'if we are using mascot security, then we need to add the sessionID to the request by the user
        If MascotSecurityEnabled Then
            ' Only the bare get_params.pl path gets a new query string; any other path gets
            ' &sessionID appended. For example, get_params.pl?Show=MS_USERS becomes
            ' get_params.pl?Show=MS_USERS&sessionID= followed by the session. With security off,
            ' the path is sent unchanged.
            If LCase(DocumentPath) = "get_params.pl" Then
                DocumentPath = DocumentPath & "?sessionID=" & sessionID
            Else
                DocumentPath = DocumentPath & "&sessionID=" & sessionID
            End If
        End If

        sPostCommand = ServerUrl & DocumentPath
        GetHttpDocWithLogin = Utilities.GetHttpDocWrapper(sPostCommand, False, sResponse)

    End Function


End Class
