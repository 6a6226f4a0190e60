' Holds the daemon's process-wide settings and the startup routines that fill them.
' LoadPreferences reads the computer-level preference store into these public fields (URL, paths,
' delays, credentials), builds strADOConnect, and may replace g_Log with a table-backed log.
' TestForDistiller probes the AgentMgr and Distiller COM objects, registers with a token from
' CIMClientResponse, and sets the capability flags from version and feature output. The remaining
' helpers wrap table writes and tolerance conversion with logging, pause while pumping messages,
' fetch error text over HTTP, match command-line switches, extend service access rights and
' compare dotted versions. Defaults are assigned only inside LoadPreferences, so readers of the
' delays, paths or connection string see zero or Nothing until it has run.
Option Explicit On
Imports MascotDataAccess
Imports MascotLib
Imports mdroapi
Module modGlobal
    Public DirSepChar As String = System.IO.Path.DirectorySeparatorChar.ToString

    Public myAppDataPath As String
    Public myComputerName As String
    Public myUserName As String
    ''' <summary>
    ''' Declared as Object because IsCmdArgSet indexes it with UBound, so it is expected to hold an
    ''' array of argument strings.
    ''' </summary>
    Public CmdArgs As Object

    Public peak_list_root As String

    ''' <summary>
    ''' Filled with CInt from the InsightIntegration key; it stays 0 unless that key is present.
    ''' </summary>
    Public insight_integration As Integer

    Public default_mascot_url As String

    '
    ' Database connection for main daemon task table
    '
    Public TaskDBConn As MascotDBConnection = Nothing
    Public g_TaskList As DaemonTaskTable = Nothing
    ''' <summary>
    ''' Built by LoadPreferences in one of two shapes: data source='path' for the embedded engine,
    ''' or the plain concatenation of the ODBC fields for every other engine.
    ''' </summary>
    Public strADOConnect As String
    ''' <summary>
    ''' Copy of the OdbcDbEngine preference, compared against DBEngine.SQL_CE to choose how
    ''' strADOConnect is built.
    ''' </summary>
    Public iOdbcDbEngine As Integer

    '
    ' Timing variables
    '
    Public timer_tick_delay As Short
    Public no_data_delay As Short
    Public locked_out_delay As Short
    Public monitor_action_delay As Short
    Public follower_action_delay As Short

    Public Const dtYearZero As Date = #1/1/2001 1:01:01 AM#

    Public ShuttingDown As Boolean

    '
    ' Collection of clsJob objects for currently active daemon tasks
    '
    Public colJobs As Collection
    Public TaskIndex As Short
    '
    ' Used to label task types
    '
    Public Const TaskLabelNone As String = "--- None ---"
    Public Const TaskLabelDistiller As String = "Mascot Distiller"
    '
    ' The daemon can only manage Mascot tasks if Distiller is installed
    '
    Public DistillerAvailable As Boolean
    ''' <summary>
    ''' Built by TestForDistiller by joining the Version array with dots, e.g. elements 2, 5 and 0
    ''' give "2.5.0". Callers compare it through Val, which stops at the second dot and reads 2.5.
    ''' </summary>
    Public sDistillerVersion As String
    Public myDistillerPath As String

    '
    ' Some of the capabilities of the daemon depend upon the version of
    ' the Distiller OCXs installed on the server, since Distiller is
    ' already being used to generate the result files for a Mascot results
    ' set.
    Public DistillerQuantOK As Boolean
    Public DistillerSearchOK As Boolean
    Public DistillerQuantSecurityOK As Boolean

    Public MultiSiteMods As Boolean

    Public Structure DISTILLER_STATUS_INFO
        Dim TaskId As String
        Dim Title As String
        Dim Server As String
        Dim ResultsFile As String
        Dim SubmittedAt As String
        Dim StatusMsg As String
        Dim ErrorCode As Long
    End Structure

    '
    ' We send a consistent set of parameters for loading a data file based
    ' on the filter chosen for interpreting it.
    '
    Public Structure ODBC_CONNECTION_PARAMS
        Dim engine As Integer
        Dim driver As String
        Dim user As String
        Dim password As String
        Dim database As String
        Dim server As String
        Dim port As String
        Dim additional As String
    End Structure


    Public Structure RESULT_INFO
        Dim file As String
        Dim release As String
        Dim queries As Integer
        Dim num_hits As Integer
        Dim h1 As String
        Dim h1_text As String
        Dim reptype As String
        Dim sigscoreprot As Double
        Dim selectpeptides As Short
        Dim resultsperlscript As String
        Dim resultsUrl As String
        Dim lines() As String
    End Structure
    '
    ' Enumerations from Distiller (common to MCOsA_enumerations.idl and mo.idl)
    '
    Public Const mdroDataSourceFormatText As Short = 0
    Public Const mdroDataSourceFormatAnalyst As Short = 1
    Public Const mdroDataSourceFormatMasslynx As Short = 2
    Public Const mdroDataSourceFormatVoyager As Short = 3
    Public Const mdroDataSourceFormatXcalibur As Short = 4
    Public Const mdroDataSourceFormatBrukerTof As Short = 5
    Public Const mdroDataSourceFormatBrukerTrap As Short = 6
    Public Const mdroDataSourceFormatKratos As Short = 7
    Public Const mdroDataSourceFormatLCMSSolution As Short = 8
    Public Const mdroDataSourceFormatAgilentTrap As Short = 9
    Public Const mdroDataSourceFormatMzXML As Short = 10
    Public Const mdroDataSourceFormatAgilentTof As Short = 11
    Public Const mdroDataSourceFormatBrukerBAF As Short = 12
    Public Const mdroDataSourceFormatAgilentQTof As Short = 13

    Public Const mdroPeakListFormatMGF As Short = 0
    Public Const mdroPeakListFormatComprehensive As Short = 1
    Public Const mdroPeakListFormatDTA As Short = 2
    Public Const mdroPeakListFormatMZData As Short = 3

    Public Const mdroUnitsScanNumber As Short = 0
    Public Const mdroUnitsSeconds As Short = 3
    Public Const mdroUnitsMinutes As Short = 4

    Public Const mdroProcessingStatusUnknown As Short = -1
    Public Const mdroProcessingStatusInProgress As Short = 0
    Public Const mdroProcessingStatusCompleted As Short = 1
    Public Const mdroProcessingStatusCancelled As Short = 2
    Public Const mdroProcessingStatusError As Short = 3

    Public Const mdroMassTypeMZ As Short = 0
    Public Const mdroMassTypeMHPlusNeg As Short = 1
    Public Const mdroMassTypeMr As Short = 2

    Public Const mdroStmOpFlagRead As Short = 1
    Public Const mdroStmOpFlagWrite As Short = 2

    ''' <summary>
    ''' Powers of two, so several modes are combined with Or into one flags value, e.g. Write Or
    ''' Create Or Truncate gives 26.
    ''' </summary>
    Public Const stmobjFileModeFlagRead As Short = 1
    Public Const stmobjFileModeFlagWrite As Short = 2
    Public Const stmobjFileModeFlagAppend As Short = 4
    Public Const stmobjFileModeFlagTruncate As Short = 8
    Public Const stmobjFileModeFlagCreate As Short = 16
    Public Const stmobjFileModeFlagNewOnly As Short = 32
    Public Const stmobjFileModeFlagAddBOM As Short = 64
    Public Const stmobjFileModeFlagBinary As Short = 128

    Public Const mdroProjectFlagReadOnly As Short = 1
    Public Const mdroProjectFlagOverwrite As Short = 4

    Public Const mdroProjectStmFlagRead As Short = 1
    Public Const mdroProjectStmFlagWrite As Short = 2

    Public Const mdroProjectStmProcOpts As Short = 0
    Public Const mdroProjectStmPeakLists As Short = 1
    Public Const mdroProjectStmSearchStatus As Short = 2
    Public Const mdroProjectStmRover As Short = 4

    Public Const mdroProjectCtlrIdNone As Short = 0
    Public Const mdroProjectCtlrIdDaemon As Short = 1
    Public Const mdroProjectCtlrIdRover As Short = 2

    Public Const SECTASK_DAEMONCLIENT As Short = &H13

    Public Const SECTASK_UPLOAD_DISTILLER_XML As Integer = &H1B

    '
    ' From WinBase.h
    '
    Public Const FILE_NOTIFY_CHANGE_FILE_NAME As Integer = &H1
    Public Const FILE_NOTIFY_CHANGE_DIR_NAME As Integer = &H2
    Public Const FILE_NOTIFY_CHANGE_ATTRIBUTES As Integer = &H4
    Public Const FILE_NOTIFY_CHANGE_SIZE As Integer = &H8
    Public Const FILE_NOTIFY_CHANGE_LAST_WRITE As Integer = &H10
    Public Const FILE_NOTIFY_CHANGE_LAST_ACCESS As Integer = &H20
    Public Const FILE_NOTIFY_CHANGE_CREATION As Integer = &H40
    Public Const FILE_NOTIFY_CHANGE_SECURITY As Integer = &H100
    ''' <summary>
    ''' The hex literal typed as Integer is -1, the value FindFirstChangeNotification returns when
    ''' it cannot create a handle.
    ''' </summary>
    Public Const INVALID_HANDLE_VALUE As Integer = &HFFFFFFFF
    Public Const ERROR_INVALID_FUNCTION As Integer = 1

    ' Declares for usage 
    Public Declare Function FindFirstChangeNotification Lib "kernel32" _
        Alias "FindFirstChangeNotificationA" (ByVal lpPathName As String, _
        ByVal bWatchSubtree As Integer, ByVal dwNotifyFilter As Integer) As Integer

    Public Declare Function FindCloseChangeNotification Lib "kernel32" _
        (ByVal hChangeHandle As Integer) As Integer

    Public Declare Function FindNextChangeNotification Lib "kernel32" _
        (ByVal hChangeHandle As Integer) As Integer

    Public Declare Function WaitForSingleObject Lib "kernel32" _
        (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer

    ''' <summary>
    ''' Imported by ordinal rather than by name. The Object parameters are marshalled as VARIANTs,
    ''' and CIMClientResponse is the only caller in this module.
    ''' </summary>
    Private Declare Function GenerateCIMResponse Lib "cimhlpr.dll" Alias "#1" _
      (ByVal clientId As Object, ByVal primer As Object, _
      ByRef response As Object, ByRef returnCode As Integer) As Integer


    Private Declare Function NodeLockValues Lib "cimhlpr.dll" Alias "#2" _
      (ByRef lockValue1 As Object, ByRef lockValue2 As Object, _
      ByRef lockValue3 As Object) As Integer

    ''' <summary>
    ''' ANSI entry point. lpResult must be a buffer allocated beforehand, which is why
    ''' TestForDistiller passes Space(255) and later trims at the first NUL.
    ''' </summary>
    Public Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" _
    (ByVal lpFile As String, ByVal lpDirectory As String, _
    ByVal lpResult As String) As Integer

    ''' <summary>
    ''' Returns True only when the store is non-empty, BaseUrl passes its check and nothing throws.
    ''' A non-numeric or out-of-range value for any CInt or CShort key ends in the Catch and returns
    ''' False, and every field assigned before that point keeps its new value.
    ''' </summary>
    Public Function LoadPreferences() As Boolean
        Dim OdbcParams As ODBC_CONNECTION_PARAMS
        Dim sMsg As String = String.Empty

        Try
            Dim Prefs As New PreferenceStore(PreferenceStore.eArea.COMPUTER, "Preferences", False)
            Dim allprefs As StringDictionary = Prefs.GetAllSettings
            ' Has to exist
            Dim strKey As String, strValue As String

            ' An empty store is fatal before the defaults below are assigned, so on this path the
            ' module fields keep whatever they held before.
            If allprefs.Count = 0 Then
                g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1185) Unable to load preferences from registry.", True)
                Return False
            End If

            ' Defaults
            InetTimeOut = 300
            ' Defaults are set before the loop, so any key absent from the store keeps these
            ' values.
            InetAccessType = 0
            InetProxy = ""
            InetProtocolMinor = 0
            myAppDataPath = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Contoso Labs", "Mascot Daemon")
            ' Derived from the default application path only. If AppDataPath overrides
            ' myAppDataPath, peak_list_root is not recomputed and stays under the default folder
            ' unless PeakListRoot is set as well.
            peak_list_root = System.IO.Path.Combine(myAppDataPath, "MGF")
            insight_integration = 0
            timer_tick_delay = 10
            no_data_delay = 10
            locked_out_delay = 60
            monitor_action_delay = 60
            follower_action_delay = 60

            MascotUserName = ""
            MascotPassword = ""

            ProxyUserName = ""
            ProxyPassword = ""

            WebUserName = ""
            WebPassword = ""

            ' Keys that no Case matches are ignored. Each key writes its own field, so the order
            ' of enumeration does not affect the result.
            For Each strKey In allprefs.Keys
                strValue = allprefs(strKey)
                Select Case strKey
                    Case "BaseUrl" ' Where Mascot is installed
                        If strValue.Length < 15 Or Not (strValue.StartsWith("http://") Or strValue.StartsWith("https://")) Then
                            sMsg = "(MDS1175) Mascot URL must start with http:// or https://"
                            g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", sMsg, False)
                            Return False
                        End If
                        ' Callers build request URLs by appending a script name directly to this
                        ' value (client.pl?version below), so it has to end with a path separator
                        ' to form a valid path.
                        default_mascot_url = strValue
                    Case "PeakListRoot" ' Where peak lists are stored
                        peak_list_root = GetLocalName(strValue)
                    Case "AppDataPath"
                        myAppDataPath = GetLocalName(strValue)
                    Case "InsightIntegration"
                        insight_integration = CInt(strValue)
                    Case "TimeOut" ' In seconds
                        InetTimeOut = CInt(strValue)
                    Case "AccessType" ' Connection type
                        InetAccessType = CShort(strValue)
                    Case "Proxy" ' Proxy info (used in HTTP requests)
                        InetProxy = strValue
                    Case "Protocol" ' Version of HTTP protocol (1.0, 1.1, etc)
                        InetProtocolMinor = CInt(strValue)
                    Case "OdbcDbEngine" ' Database engine
                        OdbcParams.engine = CInt(strValue)
                    Case "OdbcDbDriver" ' ODBC driver
                        OdbcParams.driver = strValue
                    Case "OdbcDbUser" ' Username for connecting to the database server
                        OdbcParams.user = strValue
                    Case "OdbcDbPassword" ' Password for connection
                        ' Every password key goes through Decrypt, so the module fields hold
                        ' Decrypt's result rather than the stored text.
                        OdbcParams.password = Decrypt(strValue)
                    Case "OdbcDbDatabase" ' Database name
                        OdbcParams.database = strValue
                    Case "OdbcDbServer" ' ODBC server (e.g. IP address for Oracle)
                        OdbcParams.server = strValue
                    Case "OdbcDbPort" ' ODBC port (not generally used)
                        OdbcParams.port = strValue
                    Case "OdbcDbAdditional"
                        OdbcParams.additional = strValue
                    Case "TimerTick" ' How often the daemon will do something (default 10 seconds)
                        timer_tick_delay = CShort(strValue)
                    Case "NoDataDelay" ' How long the client will wait before tring for a task if previous try was unsuccessful (default 10)
                        no_data_delay = CShort(strValue)
                    Case "LockedOutDelay" ' How long the daemon client (or monitor) will wait after obtaining a lock (default 60)
                        locked_out_delay = CShort(strValue)
                    Case "MonitorActionDelay" ' Time between successive monitor actions (if nothing else happens in between) - default 60
                        monitor_action_delay = CShort(strValue)
                    Case "FollowerActionDelay" ' Time between successive follower actions (if nothing else happens in between) - default 60
                        follower_action_delay = CShort(strValue)
                    Case "MascotUserName" ' Login name on Mascot server
                        MascotUserName = strValue
                    Case "MascotPassword" ' Login password on Mascot server
                        MascotPassword = Decrypt(strValue)
                    Case "ProxyUserName"
                        ProxyUserName = strValue
                    Case "ProxyPassword"
                        ProxyPassword = Decrypt(strValue)
                    Case "WebUserName" ' MIME user name
                        WebUserName = strValue
                    Case "WebPassword" ' MIME password
                        WebPassword = Decrypt(strValue)
                    Case "ParametersFromFile"
                        ' Only the exact text "0" gives False; any other value, including an empty
                        ' one, gives True.
                        g_bparametersFromFile = IIf(strValue = "0", False, True)
                    Case "CopyEventLogToTable"
                        g_bEventsToTable = IIf(strValue = "0", False, True)
                End Select
            Next
            ' default_mascot_url is not reset among the defaults, so a repeated call with no
            ' BaseUrl key keeps the value left by an earlier call and passes this check.
            If default_mascot_url = "" Then
                sMsg = "(MDS1176) No default Mascot URL in registry"
                g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", sMsg, False)
                Return False
            End If

            Dim mydaemonrequest As New HttpRequestResponse("", default_mascot_url & "client.pl?version")

            '
            ' Construct database access strings
            '
            iOdbcDbEngine = OdbcParams.engine

            ' For the embedded engine only the database field is used, quoted in single quotes.
            ' Driver, user, password, server, port and additional settings are ignored.
            If iOdbcDbEngine = DBEngine.SQL_CE Then ' VistaDB
                Dim connect_str As New System.Text.StringBuilder
                connect_str.Append("data source='")
                connect_str.Append(OdbcParams.database)
                connect_str.Append("'")
                strADOConnect = connect_str.ToString
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, 0, " ", " ", "Using embedded VistaDB database: " & OdbcParams.database, False)
            Else
                ' The parts are joined with no separators or key names added, so each stored value
                ' has to carry its own keyword and delimiter for the result to be a usable
                ' connection string.
                Dim connect_str As New System.Text.StringBuilder
                connect_str.Append(OdbcParams.driver)
                connect_str.Append(OdbcParams.user)
                connect_str.Append(OdbcParams.password)
                connect_str.Append(OdbcParams.database)
                connect_str.Append(OdbcParams.server)
                connect_str.Append(OdbcParams.port)
                connect_str.Append(OdbcParams.additional)
                strADOConnect = connect_str.ToString
                ' strADOConnect was captured before this block, so the masking changes only the
                ' text written to the log. For example, password "PWD=secret;" gives idx 3, the
                ' substring (4, 6) is "secret", and the logged string shows "PWD=******;".
                If OdbcParams.password > "" Then
                    Dim password As String
                    Dim passwordx As String
                    Dim idx As Integer
                    idx = OdbcParams.password.IndexOf("="c)
                    password = OdbcParams.password.Substring(idx + 1, OdbcParams.password.Length - (idx + 2))
                    passwordx = OdbcParams.password.Replace(password, "******")
                    connect_str.Replace(OdbcParams.password, passwordx)
                End If
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, 0, " ", " ", "Database connection string: " & connect_str.ToString, False)
            End If

            ' The event table is looked for once the connection string is built.
            ' The log is switched only for exactly "1", and only when the event table
            ' can be reloaded. Otherwise file logging continues.
            If allprefs.ContainsKey("CopyEventLogToTable") AndAlso allprefs("CopyEventLogToTable") = "1" Then
                '
                ' The database definition may not allow copying the event log to the database
                '
                Using olddb As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    ' Reload serves as an existence probe. Any exception is read as "no event
                    ' table", and olddb is disposed by the Using block in either case.
                    Dim oldEventTable As DaemonEventTable = Nothing
                    Try
                        oldEventTable = New DaemonEventTable(olddb)
                        ' Check for the event table
                        oldEventTable.Reload()
                    Catch
                        ' Does not exist
                        oldEventTable = Nothing
                    End Try
                    If oldEventTable IsNot Nothing Then
                        ' The current log is closed before being replaced, and the new log uses
                        ' the same connection string and engine that were just built.
                        g_Log.Close()
                        g_Log = New MascotLog(True, strADOConnect, iOdbcDbEngine)
                        g_Log.Open(System.IO.FileAccess.Write)
                    End If
                End Using
            End If

            Return True
        Catch ex As Exception ' Shouldn't happen
            ' Inside a Catch, the VB Err object is filled from ex, so Err.Number and
            ' Err.Description describe the same exception.
            sMsg = "(MDS1042) " & Err.Number & ": " & Err.Description
            g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", sMsg, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The checks run in order: create AgentMgr, read the library version, require at least 2.5,
    ''' register the CIM token and probe the licence, find the executable, then read the workstation
    ''' version and features to set the capability flags. It returns True only when the licence
    ''' probe succeeds and the executable file exists. It also leaves myDistillerPath holding a
    ''' directory rather than a file.
    ''' </summary>
    Public Function TestForDistiller() As Boolean

        Dim lInstLen As Integer
        Dim strDistill As String
        Dim strFile As String
        Dim strExeName As String

        Dim myDistillerAgent As AgentMgr
        Dim myDistillerDocument As Distiller

        Dim myCIMtoken As String
        Dim vVersion As Object
        Dim vBound As Short
        Dim vCounter As Short
        Dim bFoundDistiller As Boolean = False
        Dim errHelp As String

        Try
            myDistillerAgent = New AgentMgr
        Catch ex As System.Runtime.InteropServices.COMException
            ' This single HRESULT is treated as "library absent" and is not logged; every other
            ' COM failure is logged. Both cases return False.
            If ex.ErrorCode = &H80040154 Then
                ' The AgentMgr object was not installed when this daemon client was built
            Else
                ' Some other error
                g_Log.AddEvent(MascotLog.eEventLevel.ERR, 0, " ", " ", "(MDS1107) " & ex.Message, False)
            End If
            Return False
        End Try

        myDistillerAgent = New AgentMgr
        myDistillerDocument = New Distiller

        '
        ' Start with the latest version (the agent manager doesn't tell us the version
        ' of the library that has been loaded)
        '
        Try
            sDistillerVersion = ""
            ' Version is late-bound and returns an array inside an Object, so LBound and UBound
            ' are taken from the runtime value.
            vVersion = myDistillerDocument.Version  ' this is an object

            vBound = LBound(vVersion)
            For vCounter = vBound To UBound(vVersion)
                sDistillerVersion = sDistillerVersion & vVersion(vCounter)
                If vCounter < UBound(vVersion) Then
                    sDistillerVersion = sDistillerVersion & "."
                End If
            Next

        Catch ex As Exception
            g_Log.AddEvent(MascotLog.eEventLevel.ERR, 0, " ", " ", "(MDS1108) " & ex.Message, False)
            Return False
        End Try

        ' Val reads only the leading numeric part, e.g. "2.4.1" gives 2.4, which is below 2.5 and
        ' is reported as unsupported.
        If Val(sDistillerVersion) < 2.5 Then
            g_Log.AddEvent(MascotLog.eEventLevel.INF, 0, " ", " ", "Found unsupported version of Mascot Distiller library (MDRO) version " & sDistillerVersion, False)

            Return False
        End If
        g_Log.AddEvent(MascotLog.eEventLevel.NORM, 0, " ", " ", "Found Mascot Distiller library (MDRO) version " & sDistillerVersion, False)


        '
        ' For now it's safe to assume that more than one agent manager will not be
        ' required on any given system
        '
        If Val(sDistillerVersion) >= 2.3 Then
            ' Using Distiller 2.3 DLls
            myCIMtoken = CIMClientResponse("<CIM_PRODUCT_ID_2_3>", myDistillerAgent.Context)
        Else
            ' Using Distiller 2.2 DLLs
            myCIMtoken = CIMClientResponse("<CIM_PRODUCT_ID_2_2>", myDistillerAgent.Context)
        End If

        Try
            ' A failure in either Register or Probe is reported as a missing licence and returns
            ' False before bFoundDistiller is set. From the next line on, the flag is always True.
            myDistillerAgent.Register(myCIMtoken)
            myDistillerAgent.Probe(0)
        Catch ex As Exception
            g_Log.AddEvent(MascotLog.eEventLevel.INF, 0, " ", " ", "Unable to locate a valid product licence for using Mascot Distiller as data import filter", False)
            Return False
        End Try
        bFoundDistiller = True

        ' Fallback location, kept when the file association lookup below yields nothing usable.
        myDistillerPath = System.IO.Path.Combine(New String() {"C:\", "Program Files", "Contoso Labs", "Mascot Distiller", "MascotDistiller.exe"})

        ' Get path to Distiller EXE
        strFile = Space(255)

        ' Only the association of the .rov extension matters here; FindExecutable is asked which
        ' program opens this file name in the application directory.
        errHelp = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "dummy.rov")

        lInstLen = FindExecutable(errHelp, strDistill, strFile)

        ' It's already been installed at this point

        If lInstLen <= 22 Or IsNothing(strFile) Or strFile = Space(255) Then
            ' Logged only; execution continues with the fallback path, which the File.Exists check
            ' below then has to find.
            g_Log.AddEvent(MascotLog.eEventLevel.INF, 0, " ", " ", "No file association found for Distiller project files (*.rov). Suggest re-installing Distiller.", False)
        Else
            ' Remove NULL padding
            lInstLen = InStr(strFile, vbNullChar)
            ' Position of the first NUL that ends the returned text. For example, a NUL at 45
            ' keeps the first 44 characters. A position of 20 or less leaves the fallback path in
            ' place.
            If lInstLen > 20 Then
                myDistillerPath = Left(strFile, lInstLen - 1)
            End If
        End If
        ' A missing executable returns False even though the licence was found. The capability
        ' flags are not cleared on this path.
        If Not System.IO.File.Exists(myDistillerPath) Then
            Return False
        End If

        ' Get CmdLine name (for spawning sub process)
        strExeName = System.IO.Path.GetFileName(myDistillerPath)
        ' Get CmdLine path (for running subprocess)
        myDistillerPath = System.IO.Path.GetDirectoryName(myDistillerPath)

        ' Cleared first so that a repeated call cannot keep a True value from an earlier run.
        DistillerQuantOK = False
        DistillerSearchOK = False
        DistillerQuantSecurityOK = False
        MultiSiteMods = False

        If Val(sDistillerVersion) >= 2.3 Then
            strFile = GetCommandOutput(System.IO.Path.Combine(myDistillerPath, strExeName), "/version", True, False, True)
            g_Log.AddEvent(MascotLog.eEventLevel.NORM, 0, " ", " ", "Found Mascot Distiller Workstation version " & strFile, False)

            ' Val of non-numeric output is 0, which skips the version parsing entirely.
            If Val(strFile) > 0 Then
                Dim sVersion As String()
                Dim fVersion As Decimal
                Dim fLimit As Decimal
                sVersion = Split(strFile & ".0.0.0", ".")
                If IsArray(sVersion) Then
                    fVersion = CDec(((Val(sVersion(0)) * 1000 + Val(sVersion(1))) * 1000 + Val(sVersion(2))) * 1000 + Val(sVersion(3)))
                    fLimit = 2003001101

                    ' Version 2.3.1.101 fixed a bug which meant that quant verification for protected mods
                    ' would not necessarily pass.

                    If fVersion >= fLimit Then
                        DistillerQuantSecurityOK = True
                    End If

                    fLimit = 2004003000
                    If fVersion >= fLimit Then
                        MultiSiteMods = True
                    End If

                End If

            End If

            strFile = GetCommandOutput(System.IO.Path.Combine(myDistillerPath, strExeName), "/features", True, False, True)
            If strFile > "" Then
                ' The features text is searched for substrings. The quant check is nested inside
                ' the search check, so DistillerQuantOK can only be True when DistillerSearchOK is
                ' also True.
                If InStr(strFile, "2.2.1") > 0 Then
                    DistillerSearchOK = True
                    If InStr(strFile, "2.2.3") > 0 Then
                        ' Can do whole file creation as well as search
                        DistillerQuantOK = True
                    End If
                End If
            End If
        End If

        Return bFoundDistiller
    End Function

    '
    ' From the "The COM Preserver" article at http://www.acm.org/ubiquity/book/a_texter_1.html
    '
    Function CIMClientResponse(ByVal uuid As String, ByVal primer As String) As String
        ' Returns the helper's response as a string, or "" on any failure. The uuid and primer are
        ' boxed into Objects so they cross to the helper as VARIANTs.
        CIMClientResponse = ""
        Dim uuidValue As Object = uuid
        Dim primerValue As Object = primer
        Dim errorCode As Integer
        errorCode = 0
        Dim response As Object
        Dim rc As Integer
        Try
            rc = GenerateCIMResponse(uuidValue, primerValue, response, errorCode)
        Catch ex As Exception
            ' The helper cannot be called here (its VARIANT arguments cannot be marshalled, or the
            ' library is missing): that is a failure like any other, so no response is returned.
            rc = System.Runtime.InteropServices.Marshal.GetHRForException(ex)
        End Try
        ' Only rc 0 counts as success. Otherwise the hex code is logged, with errorCode appended
        ' when it is non-zero; for example, rc &H1F with errorCode 3 logs "1F:3".
        If rc = 0 Then
            CIMClientResponse = CStr(response)
            ' return results
        Else
            Dim errhex As String
            errhex = Hex(rc)
            If 0 <> errorCode Then
                errhex = errhex & ":" & CStr(errorCode)
            End If
            g_Log.AddEvent(MascotLog.eEventLevel.ERR, 0, " ", " ", "(MDS1075) " & CStr(-2147220991) & ": CIMClientResponse " & errhex, False)

        End If
    End Function
    '
    ' Utilities to deal with trap errors and database errors
    '
    Public Function TryToUpdate(ByVal Table As IDaemonDataSource)
        ' There is no declared return type, so the Boolean result comes back as an Object. The
        ' update is tried once with no retry, and a failure is logged using Table.ToString.
        Dim Result As Boolean = True
        Dim ErrorMessage As String = ""
        Try
            _TryToUpdate(Table)
        Catch ex As Exception
            ErrorMessage = "(MDS1110) Error updating " & Table.ToString & " " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", ErrorMessage, False)
            Result = False
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' The insert is tried up to 11 times; the loop ends when _TryToAddNew returns or the retries
    ''' run out. When the message contains "Cannot open any more tables" (compared without regard to
    ''' case), the thread sleeps 60 seconds, and this happens on the final failure too, so the worst
    ''' case waits 660 seconds. Any other error retries at once. After the 11th failure it logs
    ''' Table.Source and returns 0.
    ''' </summary>
    Public Function TryToAddNew(ByVal Table As IDaemonDataSource, ByVal record As DaemonDataRecord)
        Dim retry As Integer
        Dim ErrorMessage As String = ""
        retry = 0
        Do
            Try
                Return _TryToAddNew(Table, record)
            Catch ex As Exception
                retry = retry + 1
                If InStr(ex.Message, "Cannot open any more tables", CompareMethod.Text) <> 0 Then
                    ' Pause if the problem is the Jet database engine
                    System.Threading.Thread.Sleep(60000)
                End If
                If retry > 10 Then
                    ErrorMessage = "(MDS1111) Error adding record to " & Table.Source & " " & ex.Message
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", ErrorMessage, False)
                    Return 0
                End If
            End Try
        Loop
    End Function

    Public Function getMascotUrl(ByRef parameter_set As String) As String

        Return ""

    End Function
    ' Return an appropriate Mascot parameter value for a tolerance value & units
    Public Function tolVal(ByRef tolerance As Single, ByRef unit As String, ByRef mass As Single) As Object
        ' Only MascotException is caught, and it is logged at its own Category level before
        ' Nothing is returned. Any other exception passes up to the caller.
        Try
            Return _tolVal(tolerance, unit, mass)
        Catch ex As MascotException
            g_Log.AddEvent(ex.Category, 0, " ", " ", "(MDS1112) " & ex.Message, False)
        End Try
        Return Nothing
    End Function
    ' Add delay time to the next timing cycle
    Public Sub DelayTime(ByRef Seconds As Integer)
        ' Loops calling DoEvents until TickCount reaches the target, so window messages are still
        ' processed during the wait. For example, Seconds 5 with a start of 1000 waits until 6000.
        ' Zero or negative Seconds gives a target no later than the start and returns at once.
        On Error Resume Next
        Dim timecount As Integer

        Dim starttime As Integer = Environment.TickCount
        timecount = starttime + (Seconds * 1000)
        If timecount <= starttime Then
            Exit Sub
        End If
        While Environment.TickCount < timecount
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub
    ' Retrieve message text corresponding to mascot error number
    Public Function GetMascotErrorText(ByRef URL As String, ByRef errNum As Short, ByVal taskID As String) As String
        ' The error number is appended to URL after "ms-geterror.exe?", so URL must end with a
        ' path separator; errNum 42 requests "...ms-geterror.exe?42". When the fetch fails or
        ' raises an error, the number itself ("42") is returned instead of text.
        On Error GoTo ErrorHandler
        Dim errstr As String
        Dim sNum As String
        Dim myUrl As String
        sNum = CStr(errNum)
        errstr = sNum
        myUrl = URL & "ms-geterror.exe?" & sNum
        Dim sResponse As String
        If GetHttpDocWrapper(myUrl, False, sResponse) Then
            errstr = sResponse
        End If
        GetMascotErrorText = errstr
        Exit Function

ErrorHandler:
        Dim sMsg As String
        sMsg = "(MDS1043) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", sMsg, False)
        GetMascotErrorText = sNum

    End Function

    ''' <summary>
    ''' The CmdArgs parameter hides the module field of the same name. Each argument must match
    ''' strTest in full, ignoring case. A Nothing or non-array argument throws inside the Try and
    ''' gives False.
    ''' </summary>
    Public Function IsCmdArgSet(ByRef CmdArgs As Object, ByRef strTest As String) As Boolean
        Dim nIdx As Short

        IsCmdArgSet = False
        Try
            For nIdx = 0 To UBound(CmdArgs) ' Convert to upper case for ease of comparison
                If UCase(CmdArgs(nIdx)) = UCase(strTest) Then
                    IsCmdArgSet = True
                    Exit For
                End If
            Next

        Catch eX As Exception
            ' Do nothing
        End Try
    End Function
    '
    ' Limit access to valid users only (local administrators)
    '
    Public Sub SetServiceSecurity()
        ' Reads the access section of the named service's descriptor in SDDL, appends one more
        ' allow entry for the built-in administrators group, writes the string back, then saves.
        ' Each call appends the entry again, so repeated calls leave duplicate entries.
        Dim ServiceSecurity As New ServiceProcessSecurity(True, System.Security.AccessControl.ResourceType.Service, "MascotDaemonEngine", System.Security.AccessControl.AccessControlSections.Access)
        Dim SDSDDL As String
        SDSDDL = ServiceSecurity.GetSecurityDescriptorSddlForm(System.Security.AccessControl.AccessControlSections.Access)
        SDSDDL = SDSDDL & "(A;;RPWPDT;;;BA)"
        ServiceSecurity.SetSecurityDescriptorSddlForm(SDSDDL, System.Security.AccessControl.AccessControlSections.Access)
        ServiceSecurity.save()
    End Sub

    Public Function AtLeastVersion(ByRef got As String, ByRef want As String) As Boolean

        ' By default, it doesn't match

        AtLeastVersion = False

        ' Then it's probably the minimum version we're prepared to support
        If got = "" Then Exit Function

        ' Then there is something wrong with it
        If Val(got) = 0 Then Exit Function

        Dim fGot As Double
        Dim fWant As Double
        Dim sVersion() As String
        sVersion = Split(got & ".0.0", ".")
        If Not IsArray(sVersion) Then Exit Function

        fGot = (CDbl(Val(sVersion(0))) * 1000 + CDbl(Val(sVersion(1)))) * 1000 + CDbl(Val(sVersion(2)))

        ' Then something is wrong with the list of supported versions
        If want = "" Then Exit Function
        If Val(want) = 0 Then Exit Function

        sVersion = Split(want & ".0.0", ".")
        If Not IsArray(sVersion) Then Exit Function

        fWant = (CDbl(Val(sVersion(0))) * 1000 + CDbl(Val(sVersion(1)))) * 1000 + CDbl(Val(sVersion(2)))

        If fGot >= fWant Then AtLeastVersion = True

    End Function
End Module
