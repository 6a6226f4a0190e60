' Turns a raw data file into peak lists with the Distiller library, then runs the Distiller
' executable to import or quantitate the result. InitialiseDistiller registers the shared session
' objAM and builds the data source collection. CreateNewDistillerEntries can split a multi-sample
' file into one file-list row per sample. ImportDistiller reads the comma-separated
' filter_options, sets the format options and starts peak picking, and ServiceDistiller is then
' called step by step, appending each sample's peaks to one output file and optionally writing a
' project file at rover_path. DistillerQuantitateInit and DistillerQuantitateService launch and
' poll the executable on that project, which can lead to XML export and upload, and
' UpdateDistillerSearchStatus merges a search status record into the same project.
Imports System.Collections.Generic
Imports MascotLib
Imports mdroapi
Imports System.Threading
Imports System
Imports System.ServiceProcess
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http
Imports System.IO
Imports System.Diagnostics
Imports System.Text
Imports System.Net
Imports Microsoft.VisualBasic
''' <summary>
''' Keeps the Distiller objects between calls, so what ImportDistiller sets up (sample range, format
''' options, Extension, the peak-list collection) is what ServiceDistiller and the quantitation
''' steps read later.
''' </summary>
Friend Class clsDistillerJob
    Inherits clsJob

    ''' <summary>
    ''' Starts as Nothing and is built on demand by InitialiseDistiller or ImportDistiller;
    ''' DestroyDistillerObjects closes it and sets it back to Nothing.
    ''' </summary>
    Private objDSC As DataSourceCollection = Nothing
    ''' <summary>
    ''' These objects are created here, but ImportDistiller rebuilds each one that
    ''' DestroyDistillerObjects has cleared, so a job can run again after an earlier run released
    ''' them.
    ''' </summary>
    Private objDistiller As New Distiller
    Private objDSParams As New DataSourceParams
    Private objPklFmtOpts As New PeakListFormatOptions
    Private objPklCol As New PeakListCollection
    ''' <summary>
    ''' The session shared by the data sources, the Distiller and every project manager; it is
    ''' registered once in InitialiseDistiller and DestroyDistillerObjects does not clear it.
    ''' </summary>
    Private objAM As New AgentMgr

    ''' <summary>
    ''' 1-based sample range of the current import. Both equal sample_number when one sample is
    ''' requested; otherwise they run from 1 to the sample count, and ServiceDistiller advances
    ''' CurrentDistillerSample up to LastDistillerSample.
    ''' </summary>
    Private FirstDistillerSample As Short
    Private LastDistillerSample As Short

    ''' <summary>
    ''' Set by DistillerQuantitateInit. True when the executable was started only to import the
    ''' project, which tells DistillerQuantitateService which .err file to read and whether to log
    ''' quantitation messages.
    ''' </summary>
    Private just_import As Boolean

    ''' <summary>
    ''' The executable started by DistillerQuantitateInit; CloseQuantHandles releases it.
    ''' </summary>
    Private m_QuantProc As Process = Nothing

    ''' <summary>
    ''' Registers objAM and creates objDSC only while objDSC is Nothing, so repeated calls reuse one
    ''' session; if registration or setup throws, it logs the error and returns False.
    ''' </summary>
    Protected Overrides Function InitialiseDistiller() As Boolean

        Try
            If IsNothing(objDSC) Then
                Dim strClientId As String
                ' The answer passed to Register depends on the Distiller version: from 2.3 on, a
                ' different challenge string goes to CIMClientResponse.
                If Val(sDistillerVersion) >= 2.3 Then
                    strClientId = CIMClientResponse("YOUR-CLIENT-ID-V23", objAM.Context)
                Else
                    strClientId = CIMClientResponse("YOUR-CLIENT-ID", objAM.Context)
                End If
                objAM.Register(strClientId)
                objDSC = New DataSourceCollection
                ' The collection shares objAM, the same session later handed to the Distiller and
                ' to each project manager.
                objDSC.Session = objAM
            End If
            Return True
        Catch ex As Exception
            g_Log.AddEvent(MascotLog.eEventLevel.ERRORLEVEL, uID, task_label, my_data_file, "(MDS1113) " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Splits a multi-sample data file into one file-list row per sample. Returns -1 when no split
    ''' is needed (aFilters(2) is true or the file has a single sample), 1 after rows for samples 2
    ''' to N are added, and 0 on bad options, a failed insert or an exception; the Catch falls
    ''' through with the default 0.
    ''' </summary>
    Protected Overrides Function CreateNewDistillerEntries() As Integer
        Dim Samples As Integer
        Dim iSample As Short
        Dim file_comment As String
        Dim file_name As String
        Dim file_size As Integer
        Dim size_checked As Date = dtYearZero
        Dim intermediate As String
        Dim objFile As DaemonFileRow

        Console.WriteLine(Now() & " " & uID & " Enter CreateNewDistillerEntries")

        Try
            ' filter_options is read by position: 0 processing options file, 1 data source type, 2
            ' flag that skips the split, 3 centroided flag, 4 and 5 range start and end, 6 range
            ' units, 7 and 8 mass types, 9 output format, 10 project file flag, 11 quantitation
            ' method, 12 intensity choice.
            Dim aFilters() As String = Split(filter_options, ",")
            If Not IsArray(aFilters) Then
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1087) Mascot Distiller import filter options missing")
                Return 0
            End If
            ' Thirteen entries (indices 0 to 12) are required; a shorter, older option string
            ' stops here with 0.
            If UBound(aFilters) < 12 Then
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "Mascot Distiller import filter options are out of date")
                Return 0
            End If
            Samples = objDSC.GetSampleCount(CInt(aFilters(1)), my_data_path)
            If CBool(aFilters(2)) Or Samples = 1 Then
                Return -1
            End If

            ' Values from the current row are copied onto each new row. Optional fields are copied
            ' only when set, so an empty comment, zero size, a dtYearZero check time or an empty
            ' intermediate leaves that field unset on the new row.
            file_name = m_CurrentFile.file_name
            file_comment = GetFieldOrDefault(m_CurrentFile.file_comment, "")
            file_size = GetFieldOrDefault(m_CurrentFile.file_size, 0)
            size_checked = GetFieldOrDefault(m_CurrentFile.size_checked, dtYearZero)
            intermediate = GetFieldOrDefault(m_CurrentFile.intermediate, "")
            ' Sample 1 already has its row. With Samples = 4, rows are added for samples 2, 3 and
            ' 4, each due now. The first failed insert returns 0 and leaves any rows already added
            ' in place.
            For iSample = 2 To Samples
                objFile = New DaemonFileRow
                With objFile
                    .task_UID = uID
                    .file_name = file_name
                    .next_action = Now()
                    If file_comment > "" Then
                        .file_comment = file_comment
                    End If
                    If file_size > 0 Then
                        .file_size = file_size
                    End If
                    If size_checked > dtYearZero Then
                        .size_checked = size_checked
                    End If
                    If intermediate > "" Then
                        .intermediate = intermediate
                    End If
                    .sample_number = iSample
                End With
                If TryToAddNew(m_Filelist, objFile) = 0 Then
                    Return 0
                End If
            Next

            'reselect sample 1 in the filelist in case the daemon file was held on a different sample
            m_CurrentFile = m_Filelist.GetFileNumber(file_number)
            Return 1

        Catch ex As Exception
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1088) " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets up one import run: checks the options, sets the sample range, loads processing options,
    ''' sets the peak-list format from the Distiller and server versions, records a file comment,
    ''' removes stale output and opens the first sample before starting CreatePeakLists. Returns
    ''' True only when peak picking has started; every GoTo DistillNotOK, early Exit Function or
    ''' exception leaves the False set at the top.
    ''' </summary>
    Protected Overrides Function ImportDistiller(ByRef sample_number As Integer) As Boolean
        Try
            ImportDistiller = False

            Console.WriteLine(Now() & " " & uID & " Enter ImportDistiller")

            Dim aFilters() As String = Split(filter_options, ",")

            If Not IsArray(aFilters) Then
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1115) Mascot Distiller import filter options missing")
                GoTo DistillNotOK
            End If
            If UBound(aFilters) < 12 Then
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "Mascot Distiller import filter options are out of date")
                GoTo DistillNotOK
            End If
            ' objDSC may have been cleared after an earlier run. It is rebuilt with the existing
            ' session, and a failure to attach the session is logged without stopping the import.
            If IsNothing(objDSC) Then
                objDSC = New DataSourceCollection
                Try
                    objDSC.Session = objAM
                Catch ex As Exception
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1089) " & ex.Message)
                End Try
            End If

            ' A sample_number above 0 limits the run to that one sample. A value of 0 or less
            ' means every sample: for a file with 3 samples the range is 1 to 3, and
            ' ServiceDistiller opens each one in turn.
            If sample_number > 0 Then
                FirstDistillerSample = sample_number
                LastDistillerSample = sample_number
            Else
                FirstDistillerSample = 1
                LastDistillerSample = objDSC.GetSampleCount(CInt(aFilters(1)), my_data_path)
            End If

            CurrentDistillerSample = FirstDistillerSample

            If IsNothing(objDistiller) Then
                objDistiller = New Distiller
            End If
            ' Only Distiller 2.3 and later take the session on the Distiller object itself.
            If Val(sDistillerVersion) >= 2.3 Then
                Try
                    objDistiller.Session = objAM
                Catch ex As Exception
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1090) " & ex.Message)
                End Try
            End If

            Dim oProcOptions As New ProcessingOptions
            ' aFilters(0) names the processing options file, which GetLocalName maps before it is
            ' loaded.
            oProcOptions.LoadFromFile(GetLocalName(aFilters(0)))
            objDistiller.ProcessingOptions = oProcOptions

            If IsNothing(objDSParams) Then
                objDSParams = New DataSourceParams
            End If
            objDSParams.ScanType = mdroScanType_e.mdroScanTypeMS

            ' The text in aFilters(3) is converted to Boolean by this assignment, so it is
            ' expected to hold True or False.
            objDSParams.IsCentroided = aFilters(3)

            If IsNothing(objPklFmtOpts) Then
                objPklFmtOpts = New PeakListFormatOptions
            End If
            ' The default is MGF with minutes in the titles. aFilters(6) and aFilters(9) below can
            ' change the units and the format, and Extension is always set with the format because
            ' the output path is built from it.
            objPklFmtOpts.Format = mdroPeakListFormat_e.mdroPeakListFormatMGF
            Extension = "mgf"
            objPklFmtOpts.ProcessingOptionsHeader = True
            objPklFmtOpts.TitleTimeUnits = mdroUnits_e.mdroUnitsMinutes
            objPklFmtOpts.TitleIncludeScanLabel = True
            objPklFmtOpts.TitleIncludeDataSourceName = True

            Dim sMascotVer As String
            Dim strMascotVer() As String

            If Val(sDistillerVersion) >= 2.0 Then
                objPklFmtOpts.TitlePrefixPeakListNumber = True

                'following objPklFmtOpts properties must have a value set. They may be overriden later if the underlying data warrants it.
                objPklFmtOpts.PeptideIonsMassType = mdroMassType_e.mdroMassTypeMZ
                objPklFmtOpts.FragmentIonsMassType = mdroMassType_e.mdroMassTypeMZ

                ' Decides how precursors with several charges are written. When the server
                ' qualifies, each query keeps its charges together and gets a SCANS parameter;
                ' otherwise each charge is written separately.
                Dim supports23format As Boolean = False

                ' The server's version reply is fetched only here, so sMascotVer and strMascotVer
                ' are filled only on Distiller 2.0 or later after a successful request. The later
                ' strMascotVer checks use IsArray to skip when it was never filled.
                If GetHttpDocWrapper(task_mascot_url & "client.pl?version", True, sMascotVer) Then
                    ' Keeps the text after "Version " (seven letters plus a space). For "Server
                    ' Version 2.3.01", InStr gives 8 and the length is 21, so Right keeps 21 - 8 -
                    ' 7 = 6 characters: "2.3.01".
                    sMascotVer = Microsoft.VisualBasic.Right(sMascotVer, Len(sMascotVer) - InStr(sMascotVer, "Version", CompareMethod.Binary) - 7)
                    'strip out version number
                    strMascotVer = Split(sMascotVer, ".")
                    If IsArray(strMascotVer) Then
                        If UBound(strMascotVer) > 1 Then
                            ' Matches 2.1 releases whose third part is above 1: "2.1.03" gives 2,
                            ' 1 and 3 and passes, while "2.1.01" fails here.
                            If Val(strMascotVer(0)) = 2 And Val(strMascotVer(1)) = 1 And Val(strMascotVer(2)) > 1 Then
                                supports23format = True
                            End If
                        End If
                    End If
                    ' Val stops at the second dot, so "2.3.01" reads as 2.3 and passes. "2.1.03"
                    ' reads as 2.1 and depends on the test above.
                    If Val(sMascotVer) > 2.1 Then
                        supports23format = True
                    End If
                End If

                If supports23format Then
                    objPklFmtOpts.SeparateMultiPrecursorCharges = False
                    objPklFmtOpts.AddMGFScansParameter = True
                Else
                    objPklFmtOpts.SeparateMultiPrecursorCharges = True
                    objPklFmtOpts.AddMGFScansParameter = False
                End If
            Else
                ' Before Distiller 2.0, only fragment decharging is set here, defaulting to off;
                ' aFilters(8) can turn it on below.
                objPklFmtOpts.DechargeFragmentIons = False
            End If

            If UBound(aFilters) > 3 Then
                ' aFilters(6) gives the unit of the range in aFilters(4) and aFilters(5): 0 means
                ' seconds, 2 means scan numbers, and any other value means minutes. Seconds also
                ' switches the titles to seconds.
                If Val(aFilters(6)) = 0 Then
                    objPklFmtOpts.TitleTimeUnits = mdroUnits_e.mdroUnitsSeconds
                End If
                ' aFilters(9) chooses the output: 1 is comprehensive text (.txt), 2 is mzData, and
                ' any other value keeps MGF.
                If Val(aFilters(9)) = 1 Then
                    objPklFmtOpts.Format = mdroPeakListFormat_e.mdroPeakListFormatComprehensive
                    Extension = "txt"
                ElseIf Val(aFilters(9)) = 2 Then
                    objPklFmtOpts.Format = mdroPeakListFormat_e.mdroPeakListFormatMZData
                    Extension = "mzData"
                End If

                If Val(sDistillerVersion) >= 2.0 Then
                    ' On 2.0 and later, aFilters(7) and aFilters(8) are numeric mass-type values
                    ' cast to the enum; they replace the m/z defaults set above.
                    objPklFmtOpts.PeptideIonsMassType = CInt(aFilters(7))
                    objPklFmtOpts.FragmentIonsMassType = CInt(aFilters(8))
                Else
                    If Val(aFilters(8)) = 1 Then objPklFmtOpts.DechargeFragmentIons = True
                End If
            End If

            If Val(sDistillerVersion) >= 2.2 Then

                ' The raw scans parameter is turned on only for server 2.3 or later.
                objPklFmtOpts.AddMGFRawScansParameter = False

                If Val(sMascotVer) >= 2.3 Then
                    objPklFmtOpts.AddMGFRawScansParameter = True
                End If

                objPklFmtOpts.MGFUserParams = True

                ' Separate raw file parameters need server 2.3 with a third part above 1, or any
                ' version above 2.3. Because And binds tighter than Or, "2.3.02" and "2.4.0" pass
                ' and "2.3.01" fails. With fewer than three version parts this property is not set
                ' here.
                If IsArray(strMascotVer) Then
                    If UBound(strMascotVer) > 1 Then
                        If Val(strMascotVer(0)) = 2 And Val(strMascotVer(1)) = 3 And Val(strMascotVer(2)) > 1 Or Val(sMascotVer) > 2.3 Then
                            objPklFmtOpts.MGFSeparateRawFileParams = True
                        Else
                            objPklFmtOpts.MGFSeparateRawFileParams = False
                        End If
                    End If
                End If
                objPklFmtOpts.UseSNRatioAsIntensity = False

                ' Signal-to-noise is used as intensity only when aFilters(12) is exactly the text
                ' False; any other value keeps the normal intensity.
                If UBound(aFilters) > 11 Then
                    If aFilters(12) = "False" Then
                        objPklFmtOpts.UseSNRatioAsIntensity = True
                    End If
                End If

                If Val(sDistillerVersion) >= 2.4 Then
                    ' Number of threads to use to process scans. 0 = use the default. 
                    ' Default and maximum is 1 for 32-bit process, number of processors for 64-bit process
                    ' use -1 to let distiller choose.
                    Dim df As DistillerFeatures = New DistillerFeatures()
                    ' A 64-bit process lets Distiller choose the thread count; a 32-bit process is
                    ' held to one thread.
                    If Environment.Is64BitProcess Then
                        df.MaxThreads = -1
                    Else
                        df.MaxThreads = 1
                    End If

                    objDistiller.Features = df
                End If

                ' A single precursor m/z is written unless both Distiller and the server are 2.5
                ' or later.
                If Val(sDistillerVersion) >= 2.5 And Val(sMascotVer) >= 2.5 Then
                    objPklFmtOpts.SinglePrecursorMZ = False
                Else
                    objPklFmtOpts.SinglePrecursorMZ = True
                End If
            End If

            Dim strComment As String
            ' Several samples share the comment "All samples in file". A single sample uses its
            ' name, or its comment when the name is empty, cut to 255 characters. The row is saved
            ' before processing, and a failed save ends the import with False.
            If LastDistillerSample > FirstDistillerSample Then
                strComment = "All samples in file"
            Else
                strComment = ""
            End If
            If strComment = "" Then
                ' GetSampleInfo returns a late-bound object, so SampleName and Comment are
                ' resolved at run time.
                Dim oSampleInfo As Object = objDSC.GetSampleInfo(CInt(aFilters(1)), my_data_path, FirstDistillerSample)
                strComment = Left(oSampleInfo.SampleName, 255)
                If strComment = "" Then
                    strComment = Left(oSampleInfo.Comment, 255)
                End If
            End If
            m_CurrentFile.file_comment = strComment
            If Not TryToUpdate(m_Filelist) Then
                Exit Function
            End If

            ' ServiceDistiller later opens the output in append mode, so a leftover file from an
            ' earlier run is deleted here; otherwise the new peak lists would follow the old ones.
            If File.Exists(MungFilePath(my_data_path, Extension)) Then
                Dim strMsg As String = "Output file already exists (" & MungFilePath(my_data_path, Extension) & ") and will be over-written"
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, strMsg)
                File.Delete(MungFilePath(my_data_path, Extension))
            End If

            ' Some data sources reject a parameter object. That exact message is matched and the
            ' open is retried without objDSParams; any other error ends the import.
            Try
                objDSC.Open(CInt(aFilters(1)), my_data_path, FirstDistillerSample, objDSParams)
            Catch ex As Exception
                If ex.Message = "This data source does not require any additional parameters." Then
                    objDSC.Open(CInt(aFilters(1)), my_data_path, FirstDistillerSample)
                Else
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1183) " & ex.Message)
                    GoTo DistillNotOK
                End If
            End Try

            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Begin Mascot Distiller processing")

            ' The default range is the whole file, from the Id of the first scan to the Id of the
            ' last; Item indexes start at 1.
            Dim iStartScan As Integer = objDSC.Scans.Item(1).Id
            Dim iEndScan As Integer = objDSC.Scans.Item(objDSC.Scans.Count).Id

            If UBound(aFilters) > 3 Then
                If aFilters(4) <> "" Or aFilters(5) <> "" Then
                    ' With units 2, the range values are used directly as scan Ids, and a blank
                    ' end keeps its default.
                    If Val(aFilters(6)) = 2 Then
                        'scan number
                        If aFilters(4) <> "" Then iStartScan = CInt(Val(aFilters(4)))
                        If aFilters(5) <> "" Then iEndScan = CInt(Val(aFilters(5)))
                    Else
                        'minutes
                        Dim Scans As ScanCollection
                        Dim ScanProperty As Short
                        Dim iScan As Integer
                        Scans = objDSC.Scans
                        ' The time-unit value is used as the scan property key, so scan times are
                        ' read in the title units, which are also the units of aFilters(4) and
                        ' aFilters(5).
                        ScanProperty = objPklFmtOpts.TitleTimeUnits
                        ' Walks the scans in order. iStartScan ends at the last scan whose time is
                        ' below the start, iEndScan at the last scan whose time is within the end,
                        ' and the walk stops at the first scan past the end. For times 0.5, 1.0,
                        ' 1.5, 2.0, 2.5 and range 1.2 to 2.2, start becomes 2, end becomes 4, and
                        ' the walk stops at 5.
                        For iScan = 1 To Scans.Count
                            If Scans.Item(iScan).Item(ScanProperty) < Val(aFilters(4)) Then
                                iStartScan = iScan
                            ElseIf Scans.Item(iScan).Item(ScanProperty) <= Val(aFilters(5)) Then
                                iEndScan = iScan
                            Else
                                Exit For
                            End If
                        Next
                        ' The loop found positions; these lines convert them to the scan Ids that
                        ' Subset expects.
                        iStartScan = Scans.Item(iStartScan).Id
                        iEndScan = Scans.Item(iEndScan).Id
                        Scans = Nothing
                    End If
                    ' Rejects a reversed range, such as scans 50 to 40, or one outside the first
                    ' and last scan Ids.
                    If iStartScan > iEndScan Or iStartScan < objDSC.Scans.Item(1).Id Or iEndScan > objDSC.Scans.Item(objDSC.Scans.Count).Id Then
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1117) Invalid scan range: " & iStartScan & " to " & iEndScan)
                        GoTo DistillNotOK
                    End If
                End If
            End If

            If IsNothing(objPklCol) Then
                objPklCol = New PeakListCollection
            End If
            ' Peak picking starts here on the chosen subset; ServiceDistiller reads
            ' objPklCol.Status until it leaves the in-progress state.
            objPklCol = objDistiller.CreatePeakLists(objDSC.Scans.Subset(iStartScan, iEndScan))

            ' Marks that ServiceDistiller has a run to service. It is cleared when the last sample
            ' ends, on a pause or on an error.
            my_job_processing = True
            Return True

DistillNotOK:
        Catch ex As Exception
            Dim sErr As String = "(MDS1064) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, sErr)

        End Try

    End Function

    ''' <summary>
    ''' Advances the run started by ImportDistiller by one step per call. Returns False while peaks
    ''' are still being computed, after a pause or error, or after moving on to the next sample.
    ''' Returns True only once the last sample is finished, with sFormat set.
    ''' </summary>
    Protected Overrides Function ServiceDistiller() As Boolean
        'derived class for writing native file
        Dim lJobError As Integer
        Dim iIndex As Integer
        Dim iOutFile As Short
        Dim strErrMsg As String

        Dim objProject As MDROProject
        Dim objIOStream As MDROProjectIOStream
        Dim objProjectManager As New MDROProjectManager

        Console.WriteLine(Now() & " " & uID & " Enter ServiceDistiller")

        Try

            'check for task cancel
            If PleasePause = True Then
                'code to cancel tasks when the Distiller interface is supported
                objPklCol.CancelProcessing()
                ' A pause cancels peak picking, releases the Distiller objects and pauses the
                ' task; running again means going back through ImportDistiller, which rebuilds
                ' them.
                DestroyDistillerObjects()
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Mascot Distiller processing cancelled")
                PleasePause = False
                PauseTask()
                my_job_processing = False
                Return False
            End If

            ' Nothing to do yet while peaks are still being computed.
            If objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusInProgress Then
                Return False
            End If

            Dim aFilters() As String = Split(filter_options, ",")

            If objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusCompleted Then
                If Val(sDistillerVersion) >= 2.0 Then
                    ' Distiller 2.0 and later export through a late-bound file stream opened to
                    ' write, append and create, so each sample's peak lists follow the previous
                    ' sample's in the same output file. The stream is closed even if the export
                    ' throws.
                    Dim oStream As Object = CreateObject("MatrixSci.FileIOStream")
                    Dim iOpenType As Integer = stmobjFileModeFlagWrite Or stmobjFileModeFlagAppend Or stmobjFileModeFlagCreate
                    oStream.Open(MungFilePath(my_data_path, Extension), iOpenType)
                    Try
                        objPklCol.ExportPeakLists(oStream, objPklFmtOpts)
                    Finally
                        oStream.Close()
                    End Try
                    oStream = Nothing
                    ' aFilters(10) = 1 asks for a project file at rover_path, next to the data
                    ' file with the rov extension; an existing one is replaced. The project stores
                    ' the peak lists and the processing options. AcquireControl runs before Save,
                    ' and UpdateDistillerSearchStatus later refuses a project whose controller is
                    ' not the daemon.
                    If Val(aFilters(10)) = 1 Then
                        rover_path = MungFilePath(my_data_path, "rov")
                        If File.Exists(rover_path) Then
                            strErrMsg = "Distiller project file already exists (" & rover_path & ") and will be over-written"
                            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, strErrMsg)
                            File.Delete(rover_path)
                        End If
                        Try
                            objProjectManager.Session = objAM
                        Catch ex As Exception
                            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1091) " & ex.Message)
                        End Try
                        ' The project is created as an archive over objDSC, the data source that
                        ' is currently open.
                        objProject = objProjectManager.Create(rover_path, mdroProjectType_e.mdroProjectTypeArchive, objDSC)
                        If Err.Number = 0 Then
                            objIOStream = objProject.OpenStream(mdroProjectStreamAccess_e.mdroProjectStmWriteOnly, mdroProjectStm_e.mdroProjectStmPeakLists)
                            objPklCol.SaveToStream(objIOStream)
                            objIOStream.Close()
                            objIOStream = objProject.OpenStream(mdroProjectStreamAccess_e.mdroProjectStmWriteOnly, mdroProjectStm_e.mdroProjectStmProcOpts)
                            objPklCol.ProcessingOptions.SaveToStream(objIOStream)
                            objIOStream.Close()
                            objProject.AcquireControl()
                            objProject.Save()
                            objProject.Close()
                            objProject = Nothing
                            objProjectManager = Nothing
                            strErrMsg = "Created Mascot Distiller project file " & rover_path
                            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, strErrMsg)
                        Else
                            strErrMsg = Err.Number & " " & Err.Description & " when trying to create Mascot Distiller project file " & rover_path
                            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1119) " & strErrMsg)
                        End If
                    End If
                Else
                    ' Before Distiller 2.0, the formatted peak data come back as lines and are
                    ' appended through a VB file number. An empty collection writes nothing, and
                    ' the file number is closed in every case.
                    iOutFile = FreeFile()
                    FileOpen(iOutFile, MungFilePath(my_data_path, Extension), OpenMode.Append)
                    Try
                        If objPklCol.Count > 0 Then
                            Dim objMGF() As Object = objPklCol.MergeFormattedPeakData(objPklFmtOpts)
                            For iIndex = LBound(objMGF) To UBound(objMGF)
                                PrintLine(iOutFile, objMGF(iIndex))
                            Next
                            PrintLine(iOutFile) 'add a line break for prettyness
                        End If
                    Finally
                        FileClose(iOutFile)
                    End Try

                End If

            ElseIf objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusError Then
                ' Error and cancelled statuses are only logged; the code below still moves on to
                ' the next sample or finishes, so one failed sample does not stop the rest.
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1120) mdroProcessingStatusError " & objPklCol.GetLastError())

            ElseIf objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusCancelled Then
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1121) mdroProcessingStatusCancelled")

            ElseIf objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusUnknown Then
                ' An unknown status cancels processing before it is logged.
                objPklCol.CancelProcessing()
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1122) mdroProcessingStatusUnknown")

            End If

            'set properties that are no longer to be shared for multiple samples
            If Val(sDistillerVersion) >= 2.2 Then
                objPklFmtOpts.MGFUserParams = False
            End If

            ' More samples remain: the current one is closed and the next is opened, with the same
            ' parameter fallback as ImportDistiller. Peak picking restarts on all of that sample's
            ' scans, with no scan range applied to later samples, and returning False keeps the
            ' run going.
            If CurrentDistillerSample < LastDistillerSample Then
                objDSC.CloseAll()
                CurrentDistillerSample += 1
                Try
                    objDSC.Open(CInt(aFilters(1)), my_data_path, CurrentDistillerSample, objDSParams)
                Catch ex As Exception
                    If ex.Message = "This data source does not require any additional parameters." Then
                        objDSC.Open(CInt(aFilters(1)), my_data_path, CurrentDistillerSample)
                    Else
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1184) " & ex.Message)
                    End If
                End Try
                objPklCol = objDistiller.CreatePeakLists(objDSC.Scans)
                Return False
            Else
                ' Last sample: the run ends, the Distiller objects are released, and the output
                ' file is checked.
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "End Mascot Distiller processing")

                my_job_processing = False
                DestroyDistillerObjects()

                If File.Exists(MungFilePath(my_data_path, Extension)) Then

                    ' A file of 3 bytes or fewer counts as empty. A usable file becomes
                    ' upload_path and its UNC path is stored as the row's peak list; any failed
                    ' row update pauses the task through AbandonDistiller.
                    If New FileInfo(MungFilePath(my_data_path, Extension)).Length > 3 Then
                        upload_path = MungFilePath(my_data_path, Extension)
                        m_CurrentFile.peak_list = UNCPath.GetUNCPath(MungFilePath(my_data_path, Extension)).UNCName
                        If Not TryToUpdate(m_Filelist) Then
                            Return AbandonDistiller()
                        End If
                    Else
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1123) Empty MGF from Mascot Distiller (check parameters)")
                        ' With no data, next_action is cleared to dtYearZero and the class waits
                        ' no_data_delay seconds. Dividing by 3600 and then 24 turns seconds into
                        ' days for the OLE date: 600 gives about 0.00694 days, ten minutes later.
                        m_CurrentFile.next_action = dtYearZero
                        If Not TryToUpdate(m_Filelist) Then
                            Return AbandonDistiller()
                        End If
                        next_class_action = DateTime.FromOADate(Now.ToOADate + no_data_delay / 3600 / 24)
                    End If
                Else
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1124) No data from Mascot Distiller (check parameters)")
                    m_CurrentFile.next_action = dtYearZero
                    If Not TryToUpdate(m_Filelist) Then
                        Return AbandonDistiller()
                    End If
                    next_class_action = DateTime.FromOADate(Now.ToOADate + no_data_delay / 3600 / 24)
                End If


                'process next sample for this file if merge_data is not enabled
                If merge_data_files = True Then
                    m_CurrentFile.next_action = dtYearZero
                    If Not TryToUpdate(m_Filelist) Then
                        Return AbandonDistiller()
                    End If
                End If

            End If

            ' Reached only after the last sample, whether or not its output held data.
            sFormat = "FORMAT=Mascot generic"
            Return True

        Catch ex As Exception
            strErrMsg = "(MDS1067) " & ex.Message
            ' Err.Number holds the error number of the caught exception. Peak picking is cancelled
            ' and the objects released first; then only the timeout code schedules a retry after
            ' no_data_delay, and any other error pauses the task.
            lJobError = Err.Number
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
            If objPklCol IsNot Nothing Then objPklCol.CancelProcessing()
            DestroyDistillerObjects()
            my_job_processing = False
            If lJobError = vbObjectError + 2088 Then
                'timeout
                m_CurrentFile.next_action = dtYearZero
                If Not TryToUpdate(m_Filelist) Then
                    Return False
                End If
                next_class_action = DateTime.FromOADate(Now.ToOADate + no_data_delay / 3600 / 24)
            Else
                PleasePause = False
                PauseTask()
            End If
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Releases every Distiller object except the session objAM. On Error Resume Next lets each
    ''' line run even when objDSC is already Nothing, so calling it twice is harmless.
    ''' </summary>
    Protected Overrides Sub DestroyDistillerObjects()
        'derived class for writing native file
        On Error Resume Next
        objDSC.CloseAll()
        objDSC = Nothing
        objDistiller = Nothing
        objDSParams = Nothing
        objPklFmtOpts = Nothing
        objPklCol = Nothing
    End Sub

    ''' <summary>
    ''' Used when a file-list update fails: cancels peak picking and pauses the task. It always
    ''' returns False, which callers pass straight back. Errors such as objPklCol already being
    ''' Nothing are ignored.
    ''' </summary>
    Private Function AbandonDistiller() As Boolean
        'derived class for writing native file
        On Error Resume Next
        objPklCol.CancelProcessing()
        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing Mascot Distiller task because of a task database problem")
        PleasePause = False
        PauseTask()
        my_job_processing = False
        On Error GoTo 0
        Return False
    End Function

    ''' <summary>
    ''' Process.Close frees this program's handle to the executable but does not stop the
    ''' executable. m_QuantProc is set to Nothing even when Close throws.
    ''' </summary>
    Private Sub CloseQuantHandles()
        If m_QuantProc IsNot Nothing Then
            Try
                m_QuantProc.Close()
            Catch ex As Exception
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, String.Format("(MDS1092) Exception on Close Quant Handle: {0}", ex.Message))
            End Try
        End If
        m_QuantProc = Nothing
    End Sub
    ''' <summary>
    ''' Starts the executable in batch mode on the project at rover_path, either to import it or to
    ''' quantitate it, and returns without waiting. Returns True and sets my_job_quanting only when
    ''' the process has started.
    ''' </summary>
    Protected Overrides Function DistillerQuantitateInit() As Boolean
        'Return true if the Quantitation starts OK

        Dim bRet As Boolean = False

        Try
            'Make sure the rover file exists
            If Not File.Exists(rover_path) Then
                Dim strErrMsg As String = "(MDS1125) Mascot Distiller project file not found: " & rover_path
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                Return bRet
            End If

            Dim aFilters() As String = Split(filter_options, ",")
            ' aFilters(11) is the quantitation method. An older filter_options with fewer than 12
            ' entries throws here, and the outer Catch logs it.
            Dim strQuantMethod As String = aFilters(11)

            'Create the authorisation string to be added to the command line...

            Dim authstring As String
            ' Credentials go on the command line only when DistillerQuantSecurityOK is set and a
            ' user name exists; the password is added only when it is also non-empty.
            If DistillerQuantSecurityOK And MascotUserName > "" And MascotPassword > "" Then
                authstring = " " & "-username " & MascotUserName & " " & "-password " & MascotPassword
            ElseIf DistillerQuantSecurityOK And MascotUserName > "" Then
                authstring = " " & "-username " & MascotUserName
            Else
                authstring = ""
            End If

            ' build the command line
            ' Need to do an an Import with no quantitation method selected ...
            Dim cmdargs As String
            Dim procexec As String
            ' Import only when the method is "0", quant_method is empty or "none" in any letter
            ' case, or DistillerQuantOK is False. Errors and the log go to rover_path with
            ' .import.err and .import.log appended, and DistillerQuantitateService reads the .err
            ' file back.
            If strQuantMethod = "0" Or quant_method = "" Or LCase(quant_method) = "none" Or DistillerQuantOK = False Then
                procexec = """" & Path.Combine(myDistillerPath, "MascotDistiller.exe") & """"
                cmdargs = """" & rover_path & """" & " -batch -task_id " & mascot_task_id & " -e """ & rover_path & ".import.err"" -logfile """ & rover_path & ".import.log"" -loglevel 7" & authstring
                just_import = True
            Else
                '2.6 started to enforce the rule that you cannot export quant
                'results to xml for external quantification, hence relaxing the rule
                'that you cannot export external quant results to quant methods
                ' ie. use of "-1" is just pure laziness
                If strQuantMethod = "-1" Then strQuantMethod = ""
                ' With a method, the executable gets -quantitate followed by the method text,
                ' which is empty for "-1". Errors and the log go to .quant.err and .quant.log.
                procexec = """" & Path.Combine(myDistillerPath, "MascotDistiller.exe") & """"
                cmdargs = """" & rover_path & """" & " -batch -quantitate " & strQuantMethod & " -task_id " & mascot_task_id & " -e """ & rover_path & ".quant.err"" -logfile """ & rover_path & ".quant.log"" -loglevel 7" & authstring
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Begin Mascot Distiller quantitation")
                just_import = False
            End If

            ' The executable path is quoted so that a path containing spaces stays one argument;
            ' the window is hidden.
            Dim Quantprocinfo As New System.Diagnostics.ProcessStartInfo(procexec)
            Quantprocinfo.WindowStyle = ProcessWindowStyle.Hidden
            If Not (String.IsNullOrEmpty(cmdargs)) Then Quantprocinfo.Arguments = cmdargs

            Try
                m_QuantProc = Process.Start(Quantprocinfo)
            Catch ex As Exception
                Dim strErrMsg As String = "(MDS1093) " + "Exception executing Distiller for quantitation : " + ex.Message
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                Return bRet
            End Try
            ' Process.Start can return Nothing without throwing, which counts as a failure here.
            If m_QuantProc Is Nothing Then
                Dim strErrMsg As String = "(MDS1094) " + "Failed to execute Distiller using command line: " + procexec
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                Return bRet
            End If

            my_job_quanting = True
            bRet = True

        Catch ex As Exception
            Dim strErrMsg As String = "(MDS1082) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
        End Try

        Return bRet

    End Function

    ''' <summary>
    ''' Polls the executable started by DistillerQuantitateInit. Every path returns False; the end
    ''' of quantitation is signalled by clearing my_job_quanting. A pause clears the flag and drops
    ''' the handle without stopping the process.
    ''' </summary>
    Protected Overrides Function DistillerQuantitateService() As Boolean

        Dim sErrorMsg As String = String.Empty

        Console.WriteLine(Now() & " " & uID & " Enter DistillerQuantitateService")

        ' Any run-time error jumps to bad, which logs it and also ends the quantitation state.
        On Error GoTo bad

        If PleasePause = True Then
            my_job_quanting = False
            CloseQuantHandles()
            If Not just_import Then
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "Mascot Distiller quantitation still in progress")
            End If
            PleasePause = False
            PauseTask()
            Exit Function
        End If

        ' HasExited is checked without waiting, so the call returns at once while the executable
        ' is still running.
        If m_QuantProc.HasExited Then

            ' Mascot Distiller Quantitiation Service has stopped
            ' get log/err file

            If m_QuantProc.ExitCode = 0 Then
                ' After a clean quantitation exit, results are exported and uploaded only when
                ' insight_integration is positive and isInsightEnabled confirms it for
                ' task_mascot_url. An import-only run logs nothing here.
                If Not just_import Then
                    g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "End Mascot Distiller quantitation")
                    If insight_integration > 0 And isInsightEnabled(task_mascot_url, False) Then
                        DistillerQuantitateExport()
                    End If
                End If
            Else
                sErrorMsg = ""
                ' On a non-zero exit code, the first line of the matching .err file is logged as
                ' the reason. A missing file or an empty first line leads to the generic exit-code
                ' message below.
                If just_import Then
                    If File.Exists(rover_path & ".import.err") Then
                        Using objReader As TextReader = New StreamReader(String.Format("{0}.import.err", rover_path))
                            sErrorMsg = objReader.ReadLine()
                        End Using
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1127) Mascot Distiller search import error: " & sErrorMsg)
                    End If
                Else
                    If File.Exists(rover_path & ".quant.err") Then
                        Using objReader As TextReader = New StreamReader(String.Format("{0}.quant.err", rover_path))
                            sErrorMsg = objReader.ReadLine()
                        End Using
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1128) Mascot Distiller quantitation error: " & sErrorMsg)
                    End If
                End If
                If sErrorMsg = "" Then
                    ' This is unlikely but log file just in case.
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1129) Mascot Distiller exited with code " & m_QuantProc.ExitCode & " but no error message.")
                End If
            End If

            'Quantitation complete so remove the flag from the job
            my_job_quanting = False
            ' Ending here, after success or failure, clears my_job_quanting so the job leaves the
            ' quantitation state.
            CloseQuantHandles()
            Exit Function

        Else
            ' Mascot Distiller Quantitiation Service is still running
            ' return false to force Task to call again
            Exit Function

        End If

bad:
        sErrorMsg = "(MDS1083) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, sErrorMsg)

        ' Quantitation complete so remove the flag from the job
        my_job_quanting = False
        CloseQuantHandles()

    End Function
    ''' <summary>
    ''' Runs the executable synchronously to write the project's quantitation to rover_path plus
    ''' .quant.xml, then uploads it. It waits for the exit and goes on to the upload whatever the
    ''' exit code, so DistillerQuantitateUpload checks that the XML exists and is not empty.
    ''' </summary>
    Private Sub DistillerQuantitateExport()
        ' Export quant results to XML
        Dim procexec As String
        Dim cmdargs As String
        Dim authstring As String

        If Not File.Exists(rover_path) Then
            Dim strErrMsg As String = "(MDS1130) Mascot Distiller project file not found: " & rover_path
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
            Exit Sub
        End If

        'Create the authorisation string to be added to the command line...

        If DistillerQuantSecurityOK And MascotUserName > "" And MascotPassword > "" Then
            authstring = " " & "-username " & MascotUserName & " " & "-password " & MascotPassword
        ElseIf DistillerQuantSecurityOK And MascotUserName > "" Then
            authstring = " " & "-username " & MascotUserName
        Else
            authstring = ""
        End If

        ' Uses the same quoting and credential rules as DistillerQuantitateInit; errors and the
        ' log go to .export.err and .export.log.
        procexec = """" & Path.Combine(myDistillerPath, "MascotDistiller.exe") & """"
        cmdargs = """" & rover_path & """" & " -batch -quantout """ & rover_path & ".quant.xml"" -task_id " & mascot_task_id & " -e """ & rover_path & ".export.err"" -logfile """ & rover_path & ".export.log"" -loglevel 7" & authstring

        Dim Exportprocinfo As New System.Diagnostics.ProcessStartInfo(procexec)
        Exportprocinfo.WindowStyle = ProcessWindowStyle.Hidden
        If Not (String.IsNullOrEmpty(cmdargs)) Then Exportprocinfo.Arguments = cmdargs

        Dim ExportProc As Process = Nothing
        Try
            ExportProc = Process.Start(Exportprocinfo)
            ExportProc.WaitForExit()
            ExportProc.Close()
        Catch ex As Exception
            Dim strErrMsg As String = "(MDS1095) " + "Exception trying to export Distiller quantitation results: " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
            Exit Sub
        End Try
        If ExportProc Is Nothing Then
            Dim strErrMsg As String = "(MDS1096) " + "Failed to export Distiller quantitation results. See " & rover_path & ".export.err for details."
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
            Exit Sub
        End If
        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Mascot Distiller quantitation results exported to XML")

        DistillerQuantitateUpload()
    End Sub
    ''' <summary>
    ''' Posts the XML to client.pl as a multipart form with the fields task_id, sessionID and a file
    ''' part named distiller_xml, then logs whether the server's reply began with "success".
    ''' </summary>
    Private Sub DistillerQuantitateUpload()

        Dim byBuffer As Byte()

        Dim separator As String
        Dim strErrMsg As String

        ' The XML must exist and be non-empty before any network call is made.
        If File.Exists(rover_path & ".quant.xml") Then
            If New FileInfo(rover_path & ".quant.xml").Length = 0 Then
                strErrMsg = "(MDS1131) Mascot Distiller quantitation XML file is empty: " & rover_path & ".quant.xml"
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                Exit Sub
            End If
        Else
            strErrMsg = "(MDS1132) Mascot Distiller quantitation XML file not found: " & rover_path & ".quant.xml"
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
            Exit Sub
        End If

        ' The version request through GetHttpDocWithLogin is made before the form is built, and
        ' sessionID is read into the form afterwards.
        GetHttpDocWithLogin(task_mascot_url, "client.pl?version", strErrMsg)

        ' Each part is "--", strBoundary and CRLF, then strContent with the field name, a blank
        ' line and the value. The last part leaves only its headers, so the file bytes follow them
        ' directly.
        Dim ms As New System.Text.StringBuilder
        ms.Append("--")
        ms.Append(strBoundary)
        ms.Append(vbCrLf)
        ms.Append(strContent)
        ms.Append("""task_id""")
        ms.Append(vbCrLf)
        ms.Append(vbCrLf)
        ms.Append(mascot_task_id)
        ms.Append(vbCrLf)
        ms.Append("--")
        ms.Append(strBoundary)
        ms.Append(vbCrLf)
        ms.Append(strContent)
        ms.Append("""sessionID""")
        ms.Append(vbCrLf)
        ms.Append(vbCrLf)
        ms.Append(sessionID)
        ms.Append(vbCrLf)
        ms.Append("--")
        ms.Append(strBoundary)
        ms.Append(vbCrLf)
        ms.Append(strContent)
        ms.Append("""distiller_xml""; filename=")
        ms.Append("""")
        ms.Append("fred")
        ms.Append("""")
        ms.Append(vbCrLf)
        ms.Append("Content-Type: text/xml")
        ms.Append(vbCrLf)
        ms.Append(vbCrLf)
        separator = ms.ToString
        ' The trailer is a CRLF, a closing boundary that ends in two dashes, and a CRLF, so the
        ' file bytes sit between separator and trailer.
        Dim trailer As String = vbCrLf & "-----------------------------gc0p4Jq49782jU35Frq980--" & vbCrLf


        ' UTF8Encoding(False) writes no byte-order mark, so the encoded header is exactly its
        ' UTF-8 text and the lengths below add up.
        Dim UTF8Enc As New System.Text.UTF8Encoding(False)
        Dim sepenc() As Byte = UTF8Enc.GetBytes(separator)
        Dim trailenc() As Byte = UTF8Enc.GetBytes(trailer)

        ' clen is the exact body size: header bytes plus file length plus trailer bytes, for
        ' example 300 + 10000 + 50 = 10350.
        Dim clen As Decimal = sepenc.Length + New FileInfo(rover_path & ".quant.xml").Length + trailenc.Length

        Dim mascot_cgi As String = task_mascot_url & "client.pl"
        ' Any earlier request is aborted and cleared before Head2Post gets the header bytes, file
        ' path and trailer; the response is then read from request.
        If Not request Is Nothing Then
            request.Abort()
            request = Nothing
        End If

        If Head2Post(mascot_cgi, sepenc, rover_path & ".quant.xml", byBuffer, trailenc, clen) Then

            Dim response As WebResponse
            Try
                response = request.GetResponse

                ' Success needs both the status description OK and a body that starts with
                ' "success". Any exception while reading is logged as a failed upload.
                If CType(response, HttpWebResponse).StatusDescription = "OK" Then

                    Dim raw_page As String
                    Using os = response.GetResponseStream
                        Using sr As New StreamReader(os)
                            raw_page = sr.ReadToEnd
                        End Using
                    End Using

                    If raw_page.StartsWith("success") Then
                        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Mascot Distiller quantitation results uploaded to Mascot Insight server")
                    Else
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1134) Failed to upload Mascot Distiller quantitation results to Mascot Insight server")
                    End If

                Else
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1135) Failed to upload Mascot Distiller quantitation results to Mascot Insight server")
                End If

                response.Close()
            Catch ex As Exception
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1097) Failed to upload Mascot Distiller quantitation results to Mascot Insight server")
            End Try

        Else
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1098) Failed to upload Mascot Distiller quantitation results to Mascot Insight server")
        End If

    End Sub

    ''' <summary>
    ''' Writes the status of one search into the project's search status stream. It loads the stored
    ''' collection, removes the record for Status.TaskId if one exists, copies the non-empty fields
    ''' of Status onto that record and adds it back, so fields left empty in Status keep their
    ''' stored values. Returns True after Save, even if Save logged an error, and False on any
    ''' earlier failure.
    ''' </summary>
    Protected Overrides Function UpdateDistillerSearchStatus(ByRef Status As DISTILLER_STATUS_INFO) As Boolean
        'update, not replace, status record.
        'add status record if it's not already in the collection.
        Dim objProject As MDROProject
        Dim objIOStream As MDROProjectIOStream
        Dim objProjectManager As New MDROProjectManager
        Dim objMascotSearchStatus As New MascotSearchStatus
        Dim objMascotSearchStatusCol As New MascotSearchStatusCollection

        UpdateDistillerSearchStatus = False

        Try
            If Not File.Exists(rover_path) Then
                Dim strErrMsg As String = "(MDS1136) Mascot Distiller project file not found: " & rover_path
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                Exit Function
            End If

            Try
                objProjectManager.Session = objAM
            Catch ex As Exception
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1099) " & ex.Message)
            End Try
            ' The file is known to exist from the check above; the auto-try mode opens it for
            ' update.
            objProject = objProjectManager.Open(rover_path, mdroProjectOpenMode_e.mdroProjectAutoTryOpen)
            If Not Err.Number = 0 Then
                Dim strErrMsg As String = "(MDS1137) " & Err.Number & " " & Err.Description & " when trying to open Mascot Distiller project file " & rover_path
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                Err.Clear()
                Exit Function
            End If

            ' check project type.
            If Not objProject.ControllerId = mdroProjectCtlrId_e.mdroProjectCtlrIdDaemon Then
                Dim strErrMsg As String = "(MDS1138) Mascot Daemon is not the owner of Mascot Distiller project file " & rover_path
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                objProject.Close()
                Exit Function
            End If

            ' A failure to load or find is swallowed. objMascotSearchStatus then stays the new
            ' empty record, or the collection stays empty, and a new record is added below. For
            ' example, with no stored record for task 42, the project gets a fresh record holding
            ' only the fields from Status.
            Try
                objIOStream = objProject.OpenStream(mdroProjectStreamAccess_e.mdroProjectStmReadOnly, mdroProjectStm_e.mdroProjectStmSearchStatus)
                objMascotSearchStatusCol.LoadFromStream(objIOStream)
                objIOStream.Close()
                If Err.Number = 0 Then
                    objMascotSearchStatus = objMascotSearchStatusCol.ItemByTaskId(Status.TaskId)
                    If Err.Number = 0 Then
                        objMascotSearchStatusCol.Remove(objMascotSearchStatus)
                    End If
                End If
            Catch ex As Exception
            End Try

            With Status
                ' Empty strings and a zero ErrorCode mean no change, so a zero ErrorCode never
                ' replaces a stored non-zero one.
                If Not .TaskId = "" Then objMascotSearchStatus.TaskId = .TaskId
                If Not .Title = "" Then objMascotSearchStatus.Title = .Title
                If Not .Server = "" Then objMascotSearchStatus.Server = .Server
                If Not .ResultsFile = "" Then objMascotSearchStatus.ResultsFile = .ResultsFile
                If Not .ErrorCode = 0 Then objMascotSearchStatus.ErrorCode = .ErrorCode
                If Not .StatusMsg = "" Then objMascotSearchStatus.StatusMsg = .StatusMsg
                If Not .SubmittedAt = "" Then objMascotSearchStatus.SubmittedAt = .SubmittedAt
            End With
            objMascotSearchStatusCol.Add(objMascotSearchStatus)

            ' The whole collection is written back to the stream, and the project is then saved
            ' and closed.
            objIOStream = objProject.OpenStream(mdroProjectStreamAccess_e.mdroProjectStmWriteOnly, mdroProjectStm_e.mdroProjectStmSearchStatus)
            objMascotSearchStatusCol.SaveToStream(objIOStream)
            objIOStream.Close()
            If Not Err.Number = 0 Then
                Dim strErrMsg As String = "(MDS1139) " & Err.Number & " " & Err.Description & " when trying to add status to Mascot Distiller project file " & rover_path
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                objProject.Close()
                Exit Function
            End If

            Try
                objProject.Save()
                If Not Err.Number = 0 Then
                    Dim strErrMsg As String = "(MDS1140) " & Err.Number & " " & Err.Description & " when trying to save Mascot Distiller project file " & rover_path
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
                End If
            Catch ex As Exception
                Dim strErrMsg As String = "(MDS1180) " & ex.Message & " when trying to save Mascot Distiller project file " & rover_path
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strErrMsg)
            End Try
            objProject.Close()

            objProject = Nothing
            objProjectManager = Nothing

            Return True

        Catch ex As Exception
            Dim sErr As String = "(MDS1077) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, sErr)
        End Try
    End Function

End Class
