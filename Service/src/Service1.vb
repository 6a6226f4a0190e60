Imports System.Configuration.Install
Imports System.Threading
Imports System.ServiceProcess
Imports System.Windows.Forms
Imports MascotDataAccess
Imports MascotLib

''' <summary>
''' Windows service that watches a task database: the timer tick reads the request queue and runs,
''' pauses, resumes or cancels local tasks, then reloads the task list. The same class also runs in
''' a windowed debug mode from Main, installs or uninstalls itself through command-line switches,
''' and exposes a remoting endpoint over an IPC channel.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    '''<summary> 
    ''' Required designer variable.
    '''</summary> 
    Private components As System.ComponentModel.IContainer = Nothing


    ''' <summary>
    ''' Fires Elapsed on a thread-pool thread, so ticks can overlap; tmrRefresh_Tick guards against
    ''' that. The designer sets 60000 ms, but OnStart replaces the interval and is also the only
    ''' place that enables the timer.
    ''' </summary>
    Friend WithEvents tmrRefresh As System.Timers.Timer

    ''' <summary>
    ''' Only builds components; all start-up work waits for OnStart, which the service controller
    ''' calls, or which Main calls directly in debug mode.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#Region " Component Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            ' Sits in Finally so the base class is disposed even when disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '''<summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method in the Code Editor.
    '''</summary> 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tmrRefresh = New System.Timers.Timer
        CType(Me.tmrRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'tmrRefresh
        '
        Me.tmrRefresh.Interval = 60000
        '
        'Service1
        '
        Me.ServiceName = "MascotDaemonEngine"
        CType(Me.tmrRefresh, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' Gate for tmrRefresh_Tick, changed only through Interlocked: 0 means no tick is running and 1
    ''' means one tick owns the body.
    ''' </summary>
    Private m_iServiceSyncPoint As Integer = 0
    ''' <summary>
    ''' Seconds between timer ticks. OnStart may replace it with the TaskCheckInterval preference
    ''' and multiplies it by 1000 for the timer.
    ''' </summary>
    Private task_check_interval As Short = 60
    ''' <summary>
    ''' Stays Nothing when the IPC set-up in OnStart fails before the channel is built; OnStop
    ''' unregisters only a non-Nothing channel.
    ''' </summary>
    Private m_ipcCh As System.Runtime.Remoting.Channels.IChannel = Nothing
    ''' <summary>
    ''' Keeps the debug-mode loop in Main running; StopService clears it when not running as a
    ''' service.
    ''' </summary>
    Private Shared g_bSleep As Boolean = True
    ''' <summary>
    ''' Set by OnStart and returned by the Service property.
    ''' </summary>
    Private Shared g_ServiceObj As Service1 = Nothing

    ''' <summary>
    ''' Shared stop path used by OnStart and DoInitialisation. As a service it ends the whole
    ''' process with exit code 0. Otherwise it only clears g_bSleep, so Main's loop ends and then
    ''' calls OnStop.
    ''' </summary>
    Public Shared Sub StopService()
        ' Reads the cached field directly, not the property. A Nothing value tests as False, so
        ' this relies on RunningAsService having been read once already, as Main and OnStart both
        ' do.
        If g_bRunningAsService Then
            System.Environment.Exit(0)
        Else
            g_bSleep = False
        End If
    End Sub

    ''' <summary>
    ''' The first argument picks the mode: "/install" or "/uninstall", in any letter case, does that
    ''' job and returns. Any other argument, or none, goes on to run the engine either under the
    ''' service controller or as a windowed debug process.
    ''' </summary>
    <STAThread()> Public Shared Sub Main(ByVal args As String())
        Dim sInstallerParm As String = Nothing

        If args.Length > 0 Then

            sInstallerParm = args(0)
            Dim sAction As String = ""
            Try
                ' Any other first argument matches neither branch and falls through to normal
                ' start-up below.
                If Not (sInstallerParm Is Nothing) Then
                    If sInstallerParm.ToLower = "/install" Then
                        Dim sParams(0) As String
                        Dim InstallContext As InstallContext
                        Dim MascotSvcInst As MascotSvsInstaller
                        Dim MascotTransInst As TransactedInstaller
                        Dim Params As String

                        sAction = "install"

                        MascotTransInst = New TransactedInstaller
                        MascotSvcInst = New MascotSvsInstaller
                        MascotTransInst.Installers.Add(MascotSvcInst)

                        ' The installer is told where this executable lives through the
                        ' /assemblypath context parameter; for example an exe at C:\App\Daemon.exe
                        ' produces "/assemblypath=C:\App\Daemon.exe".
                        Params = String.Format("/assemblypath={0}", System.Reflection.Assembly.GetExecutingAssembly.Location)
                        sParams(0) = Params
                        InstallContext = New InstallContext("", sParams)

                        MascotTransInst.Context = InstallContext
                        ' The empty Hashtable is the saved-state dictionary that
                        ' TransactedInstaller fills during install.
                        MascotTransInst.Install(New Hashtable)

                        ' Runs only after Install returns without throwing. A failure in either
                        ' call lands in the Catch below.
                        SetServiceSecurity()

                        MessageBox.Show("Mascot Daemon Engine successfully installed as Windows service", "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    ElseIf sInstallerParm.ToLower = "/uninstall" Then
                        Dim sParams(0) As String
                        Dim InstallContext As InstallContext
                        Dim MascotSvcInst As MascotSvsInstaller
                        Dim MascotTransInst As TransactedInstaller
                        Dim Params As String

                        sAction = "uninstall"
                        MascotTransInst = New TransactedInstaller
                        MascotSvcInst = New MascotSvsInstaller
                        MascotTransInst.Installers.Add(MascotSvcInst)

                        Params = String.Format("/assemblypath={0}", System.Reflection.Assembly.GetExecutingAssembly.Location)
                        sParams(0) = Params
                        InstallContext = New InstallContext("", sParams)

                        MascotTransInst.Context = InstallContext
                        ' Unlike Install, Uninstall is given Nothing as its saved state.
                        MascotTransInst.Uninstall(Nothing)

                        MessageBox.Show("Mascot Daemon Engine  Windows service successfully uninstalled", "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                ' Any exception from either branch ends the program here; sAction says which
                ' operation was being tried.
                MessageBox.Show(String.Format("The service failed to {0}. Are you logged in as an administrator?", sAction), "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        ' Must be set before RunningAsService is first read, because that property checks CmdArgs
        ' for "-debug" and caches its answer. GetCommandLineArgs also includes the executable path
        ' as its first entry, unlike args.
        CmdArgs = System.Environment.GetCommandLineArgs

        If RunningAsService Then
            Dim ServicesToRun() As System.ServiceProcess.ServiceBase

            ' More than one user Service may run within the same process. To add
            ' another service to this process, change the following line to
            ' create a second service object.
            ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

            ' Blocks while the service controller runs the service; OnStart and OnStop are then
            ' called by the controller.
            System.ServiceProcess.ServiceBase.Run(ServicesToRun)
        Else


            ' Debug or GUI path: the same start and stop methods are called by hand around a
            ' polling loop.
            Dim myServ As Service1

            myServ = New Service1

            Dim args2(0) As String

            ' OnStart is given a one-element array whose entry is Nothing. If another instance is
            ' detected there, StopService clears g_bSleep, the loop below never runs, and OnStop
            ' is called at once.
            myServ.OnStart(args2)

            Dim mutex = Nothing

            Try
                ' Both named mutexes grant full control to the World SID so processes under other
                ' accounts can open them. Each is created without taking ownership, and any
                ' failure is swallowed, leaving the variable Nothing.
                Dim securitySettings As New System.Security.AccessControl.MutexSecurity()
                Dim allowEveryoneRule As New System.Security.AccessControl.MutexAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing), System.Security.AccessControl.MutexRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
                securitySettings.AddAccessRule(allowEveryoneRule)
                Dim createdNew As Boolean
                ' The Global prefix puts this name in the machine-wide namespace shared by all
                ' sessions.
                mutex = New System.Threading.Mutex(False, "Global\33B948B2-3A72-43A5-BFC4-862A7CDF2C26", createdNew, securitySettings)
            Catch ex As Exception
            End Try

            Dim mutex2 = Nothing

            Try
                Dim securitySettings2 As New System.Security.AccessControl.MutexSecurity()
                Dim allowEveryoneRule2 As New System.Security.AccessControl.MutexAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing), System.Security.AccessControl.MutexRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
                securitySettings2.AddAccessRule(allowEveryoneRule2)
                Dim createdNew2 As Boolean
                ' The Local prefix puts this name in the namespace of the current session only.
                mutex2 = New System.Threading.Mutex(False, "Local\5BCECAC6-AC28-4BA2-825F-14B8504DD045", createdNew2, securitySettings2)
            Catch ex As Exception
            End Try

            ' A thread's Name can be set only once and a second assignment throws, hence the
            ' check.
            If System.Threading.Thread.CurrentThread.Name Is Nothing Then
                System.Threading.Thread.CurrentThread.Name = "Main"
            End If

            'Run the message pump
            While g_bSleep
                ' Polls every 100 ms and pumps window messages through the late-bound form, so the
                ' GUI stays responsive until StopService clears g_bSleep.
                System.Threading.Thread.Sleep(100)
                m_frm.DoEvents()
            End While

            ' Shuts down in the same order the service controller would, after the loop ends.
            myServ.OnStop()

        End If

    End Sub

    Public Shared ReadOnly Property Service() As Service1
        Get
            ' Nothing until OnStart has run.
            Return g_ServiceObj
        End Get
    End Property

    ''' <summary>
    ''' Tri-state cache: Nothing means not yet decided. Once set it never changes for the life of
    ''' the process.
    ''' </summary>
    Private Shared g_bRunningAsService As Boolean? = Nothing

    Public Shared ReadOnly Property RunningAsService() As Boolean
        Get
            If g_bRunningAsService Is Nothing Then
                Dim bEnableService As Boolean
                bEnableService = MascotServiceHelper.GetRunAsService
                ' Runs as a service only when the stored setting allows it and "-debug" is absent.
                ' For example, setting True with "-debug" on the command line gives False.
                g_bRunningAsService = bEnableService And Not (IsCmdArgSet(CmdArgs, "-debug"))
            End If
            Return g_bRunningAsService
        End Get
    End Property

    ''' <summary>
    ''' Declared as Object, so Show, Close and DoEvents on it are resolved at run time. It stays
    ''' Nothing when running as a service.
    ''' </summary>
    Private Shared m_frm As Object = Nothing

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Protected Overrides Sub OnStart(ByVal args() As String)

        Dim sMsg As String

        ' Set first, so the Service property works even if start-up stops early below.
        g_ServiceObj = Me

        ' When another instance is reported, the GUI mode explains why in a message box, and both
        ' modes stop through StopService before anything else is set up.
        If Utilities.NeedToExit("MascotDaemonEngine", Process.GetCurrentProcess.Id) Then

            If RunningAsService = False Then
                sMsg = "An instance of Mascot Daemon Engine is already running on this PC." & vbNewLine & vbNewLine & _
                "Multiple instances are not allowed." & vbNewLine & vbNewLine & _
                "If you are trying to install or uninstall the service, close the other instance."
                MessageBox.Show(sMsg, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            StopService()
            Exit Sub
        End If

        If RunningAsService = False Then
            m_frm = New frmSvc
            m_frm.Show()
        End If

        ' The log must be open before any AddEvent below; OnStop writes the shut-down line and
        ' closes it.
        Utilities.g_Log = New MascotLog(False)
        Utilities.g_Log.Open(IO.FileAccess.Write)

        Dim OS32or64 As String = "32-bit"

        If System.Environment.Is64BitProcess Then
            OS32or64 = "64-bit"
        End If

        Utilities.g_Log.AddEvent("----------------------------------------------------- Mascot Daemon engine Start Up -----------------------------------------------------", False)
        If My.Application.Info.Version.Revision > 0 Then
            Utilities.g_Log.AddEvent("Mascot Daemon engine version {0}.{1}.{2}.{3} ({4})", False, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision, OS32or64)
        Else
            Utilities.g_Log.AddEvent("Mascot Daemon engine version {0}.{1}.{2} ({3})", False, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, OS32or64)

        End If

        'Register the IPC channel
        Try
            ' Builds an IPC server with binary formatters and publishes ServiceInterCommunication
            ' as a singleton under the URI "MascotDaemonServiceRemote". A failure anywhere is only
            ' logged, and start-up continues without remote access.
            Dim clientSink As Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider = New Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
            Dim serverSink As Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider = New Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
            Dim stWorldSid As Security.Principal.SecurityIdentifier = New Security.Principal.SecurityIdentifier(Security.Principal.WellKnownSidType.WorldSid, Nothing)
            ' Translating the World SID gives the account name in the system's own language, so
            ' the authorized group resolves on localized Windows where the group is not spelled
            ' "Everyone".
            Dim ntAccount As Security.Principal.NTAccount = New Security.Principal.NTAccount(stWorldSid.Translate(GetType(Security.Principal.NTAccount)).ToString)

            Dim props As IDictionary = New Hashtable
            props("portName") = "MascotDaemonServer"
            props("authorizedGroup") = ntAccount.Value '  "Everyone"
            m_ipcCh = New Runtime.Remoting.Channels.Ipc.IpcChannel(props, clientSink, serverSink)

            ' If this or the next call throws, m_ipcCh is already set, so OnStop will still try to
            ' unregister it.
            Runtime.Remoting.Channels.ChannelServices.RegisterChannel(m_ipcCh, False)
            Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(ServiceInterCommunication), "MascotDaemonServiceRemote", Runtime.Remoting.WellKnownObjectMode.Singleton)
        Catch
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, "", "", "(MDS1106) Failed to register Mascot Daemon Service for IPC", False)
        End Try

        ' Stored in shared fields for use elsewhere in the program.
        myUserName = System.Environment.UserName
        myComputerName = System.Environment.MachineName

        GetLocalName(DirSepChar & DirSepChar & myComputerName)

        Dim clsDaemonPrefs As PreferenceStore
        ' Machine-wide preferences; the Finally below disposes the store even when reading or
        ' converting a value throws.
        clsDaemonPrefs = New PreferenceStore(PreferenceStore.eArea.Machine, "Preferences", False)
        Dim Value As Object

        Try
            Value = clsDaemonPrefs.GetValue("TaskCheckInterval")

            If Value IsNot Nothing Then
                ' task_check_interval is a Short, so a stored value above 32767 cannot be narrowed
                ' and throws. Only Finally follows, so that exception leaves OnStart.
                task_check_interval = CInt(Value)
            End If

            Value = clsDaemonPrefs.GetValue("EnginePriority")
            If Value IsNot Nothing Then
                Dim thisProc As Process = Process.GetCurrentProcess
                ' 0 gives Normal, 1 BelowNormal and 2 Idle. Any other number leaves the process
                ' priority unchanged.
                Select Case CInt(Value)
                    Case 0
                        thisProc.PriorityClass = ProcessPriorityClass.Normal
                    Case 1
                        thisProc.PriorityClass = ProcessPriorityClass.BelowNormal
                    Case 2
                        thisProc.PriorityClass = ProcessPriorityClass.Idle
                End Select
            End If
        Finally
            If clsDaemonPrefs IsNot Nothing Then
                clsDaemonPrefs.Dispose()
            End If
        End Try

        ' Seconds to milliseconds: the default 60 gives 60000, a stored 30 gives 30000. The first
        ' tick, which loads the tasks, therefore comes one full interval after start.
        tmrRefresh.Interval = task_check_interval * 1000
        tmrRefresh.Enabled = True

    End Sub

    ''' <summary>
    ''' Each step runs under On Error Resume Next, so a failing step is skipped and the rest of
    ''' shutdown, including closing the log, still runs.
    ''' </summary>
    Protected Overrides Sub OnStop()
        On Error Resume Next
        Dim bOK As Boolean
        Dim sBuffer As String = Nothing
        Dim oJob As clsJob

        ' Set first so any timer tick that starts from now on returns without work.
        ShuttingDown = True

        If m_frm IsNot Nothing Then  'Gui case
            m_frm.Close()
        End If

        tmrRefresh.Enabled = False

        'abort pipeline threads
        For Each oJob In colJobs
            ' Every job's timer is stopped. Jobs with a session and Mascot security enabled are
            ' also logged out through the server's login.pl URL; the result of that request is not
            ' checked.
            oJob.StopTimer()
            If oJob.sessionID <> "" And oJob.MascotSecurityEnabled Then
                bOK = GetHttpDocWrapper(oJob.task_mascot_url & "login.pl?display=nothing&onerrdisplay=nothing&action=logout&sessionID=" & oJob.sessionID, True, sBuffer)
            End If
        Next oJob

        If m_ipcCh IsNot Nothing Then
            Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(m_ipcCh)
        End If

        'Close the log
        sBuffer = "----------------------------------------------------- Mascot Daemon engine Shut Down -----------------------------------------------------"
        ' Last entry written before Utilities.g_Log, opened in OnStart, is closed.
        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, 0, " ", " ", sBuffer, False)
        Utilities.g_Log.Close()

    End Sub

    ''' <summary>
    ''' Called from the first timer tick while g_TaskList is Nothing. It loads preferences, opens
    ''' the task database, checks its version, loads the task list and rebuilds the job collection.
    ''' Any failure logs an error and stops the engine.
    ''' </summary>
    Private Sub DoInitialisation()
        Dim sDBVersion As String
        Dim sErr As String

        ' set up all the global, application level variables
        sErr = String.Empty

        ' Without preferences there is no connection string, so the engine stops before touching
        ' the database.
        If LoadPreferences() = False Then
            StopService()
            Exit Sub
        End If

        On Error GoTo datafault

        ' Closes any earlier connection before replacing it, so repeated initialisation never
        ' leaves two open.
        If IsNothing(TaskDBConn) = False Then
            TaskDBConn.Close()
            TaskDBConn = Nothing
        End If

        TaskDBConn = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
        sDBVersion = TaskDBConn.GetDBVersion()
        If sDBVersion <> "2.5.0.2" Then
            If sDBVersion = "0.0" Then
                sErr = "Cannot retrieve data from current task database. Modify the connection settings or create a new database."
            Else
                sErr = String.Format("Task database requires updating. Cannot continue. Database version reported is {0}", sDBVersion)
            End If
            g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1172) " & sErr, True)

            StopService()
            Exit Sub
        End If

        ' The list must be loaded before ReloadJobs, which iterates g_TaskList.
        g_TaskList = New DaemonTaskTable(TaskDBConn)
        g_TaskList.Reload()

        On Error GoTo caught_error

        ShuttingDown = False
        DistillerAvailable = TestForDistiller()

        ' Job keys are "T" plus this counter, for example "T1" and "T2". Collection keys must be
        ' unique, so the counter rises on every Add and restarts with a fresh collection.
        TaskIndex = 1
        colJobs = New Collection

        ReloadJobs()

        Exit Sub

' Err is copied before Resume, because Resume clears the error state. Resuming then leaves handler
' mode so On Error can be reset below.
datafault:
        Dim errnum As Integer = Err.Number
        Dim errdesc As String = Err.Description
        Resume masked_error

masked_error:
        ' throw away any secondary error number
        On Error Resume Next

        ' String comparison: a version that is never set compares as an empty string, which is not
        ' greater than "0.0", so a connection failure gets the connection message.
        If sDBVersion > "0.0" And sDBVersion <> "2.5.0.2" Then
            sErr = "Task database requires updating. Refer to the Daemon documentation for instructions."
        Else
            ' Hex of the error number precedes the description; for example, error 91 appears as
            ' "5B".
            sErr = "Cannot retrieve data from current task database. Modify the connection settings or create a new database. Error number " & Hex(errnum) & errdesc
        End If
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1173) " & sErr, True)

        StopService()

        Exit Sub

caught_error:
        ' Covers failures after the database checks, in TestForDistiller or ReloadJobs.
        sErr = "(MDS1000) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", sErr, True)

        StopService()
    End Sub

    ''' <summary>
    ''' Rebuilds in-memory jobs for local tasks that are running or paused, for example after a
    ''' restart. It creates their peak list folders when missing, copies each task's settings onto a
    ''' new job, and restores paused state.
    ''' </summary>
    Private Sub ReloadJobs()
        Dim oJob As clsJob
        Dim sUrl As String
        Dim sErr As String
        Dim sStatus As String

        On Error GoTo CaughtError

        For Each Task As DaemonTaskRow In g_TaskList
            ' A "Pending" response with no request left is reset to "". Pending is what the Pause
            ' branch in tmrRefresh_Tick writes while waiting for a busy job.
            If GetFieldOrDefault(Task.action_response, "") = "Pending" And GetFieldOrDefault(Task.action_request, "") = "" Then
                ' restore "pending" status back to simple "OK" is client not closed correctly
                Task.action_response = ""
            End If

            ' "new" passes this test, but the inner checks want running or paused, so new tasks
            ' get no job here; they start only through a "Run" request.
            If Task.task_status = "running" Or Task.task_status = "paused" Or Task.task_status = "new" Then

                If Task.IsLocalTask() Then

                    Dim iUID As Integer
                    Dim sLabel As String
                    Dim sParamSet As String
                    Dim bAutoprint As Boolean

                    iUID = Task.task_UID
                    sStatus = Task.task_status
                    sLabel = Task.task_label
                    sParamSet = Task.parameter_set
                    bAutoprint = Utilities.GetFieldOrDefault(Task.auto_print, False)

                    If Task.IsLocalTask() And (sStatus = "running" Or sStatus = "paused") Then
                        ' Each task's folder is named "<uid> <label>" under peak_list_root; task
                        ' 12 labelled "Batch" uses "12 Batch".
                        If Not System.IO.Directory.Exists(IO.Path.Combine(peak_list_root, iUID & " " & sLabel)) Then
                            ' try and create the directory for the user
                            On Error Resume Next
                            System.IO.Directory.CreateDirectory(IO.Path.Combine(peak_list_root, iUID & " " & sLabel))
                            On Error GoTo CaughtError

                            ' if we failed to create the directory, flag an error
                            If Not System.IO.Directory.Exists(IO.Path.Combine(peak_list_root, iUID & " " & sLabel)) Then
                                ' mark error condition
                                Task.task_status = "cancelled"
                                ' Copying the new status back into sStatus makes the next check
                                ' skip the cancelled task, so no job is created for it.
                                sStatus = Task.task_status
                                g_TaskList.Update(Task)
                                g_Log.AddEvent(MascotLog.eEventLevel.eError, iUID, sLabel, " ", "(MDS1174) Unable to create peak list cache folder " & IO.Path.Combine(peak_list_root, iUID & " " & sLabel), False)
                            End If
                        End If
                    End If

                    If Task.IsLocalTask() And (sStatus = "running" Or sStatus = "paused") Then

                        If DistillerAvailable Then
                            oJob = New clsDistillerJob
                        Else
                            oJob = New clsJob
                        End If
                        ' The job class depends on whether Distiller was found at initialisation,
                        ' the same rule RunNewTask uses.
                        colJobs.Add(Item:=oJob, Key:=("T" & TaskIndex))
                        TaskIndex += 1

                        ' A paused task, or one with a Pause still requested, is loaded with its
                        ' timer stopped.
                        If sStatus = "paused" Or GetFieldOrDefault(Task.action_request, "") = "Pause" Then
                            oJob.StopTimer()
                        End If


                        If sStatus = "running" Then
                            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, iUID, sLabel, " ", "Resuming running task", False)
                        End If

                        ' The same field-by-field copy appears in RunNewTask. GetFieldOrDefault
                        ' supplies the default shown whenever a column is empty.
                        oJob.follow_up = GetFieldOrDefault(Task.follow_up, CType(0, Short))
                        oJob.fu_discard = GetFieldOrDefault(Task.fu_discard, False)
                        oJob.fu_interval = GetFieldOrDefault(Task.fu_interval, "days")
                        oJob.fu_move = GetFieldOrDefault(Task.fu_move, False)
                        oJob.fu_number = GetFieldOrDefault(Task.fu_number, 1)
                        oJob.fu_repeat = GetFieldOrDefault(Task.fu_repeat, False)
                        oJob.fu_score = GetFieldOrDefault(Task.fu_score, 0)
                        oJob.fu_task = GetFieldOrDefault(Task.fu_task, "--- None ---")
                        oJob.import_filter = GetFieldOrDefault(Task.import_filter, "--- None ---")
                        oJob.filter_options = GetFieldOrDefault(Task.filter_options, "")
                        oJob.filter_fields = GetFieldOrDefault(Task.filter_fields, "")
                        oJob.export_fields = GetFieldOrDefault(Task.export_fields, "")
                        oJob.monitor_directory = GetLocalName(GetFieldOrDefault(Task.monitor_directory, ""))
                        oJob.monitor_filename = GetFieldOrDefault(Task.monitor_filename, "*.*")
                        oJob.new_files_only = GetFieldOrDefault(Task.new_files_only, False)
                        oJob.sub_directories = GetFieldOrDefault(Task.sub_directories, False)
                        oJob.merge_data_files = GetFieldOrDefault(Task.merge_data_files, False)
                        oJob.search_priority = GetFieldOrDefault(Task.search_priority, CType(0, Short))
                        If g_bparametersFromFile Then
                            oJob.parameter_set = GetLocalName(sParamSet)
                        Else
                            oJob.parameter_set = sParamSet
                        End If
                        oJob.schedule_type = Task.schedule_type
                        oJob.start_time = GetFieldOrDefault(Task.start_time, Date.MinValue)
                        oJob.Status = sStatus
                        oJob.task_label = sLabel
                        oJob.uID = iUID
                        oJob.Peak_list_cache = IO.Path.Combine(peak_list_root, iUID & " " & sLabel)
                        oJob.auto_print = bAutoprint
                        sUrl = getMascotUrl(sParamSet)
                        ' Any non-empty URL from the parameter set wins. Nothing or "" falls back
                        ' to default_mascot_url.
                        If sUrl > "" Then
                            oJob.task_mascot_url = sUrl
                        Else
                            oJob.task_mascot_url = default_mascot_url
                        End If

                        oJob.mascot_user_id = Task.mascot_user_id
                        oJob.sessionID = ""
                        oJob.pre_task_command = GetFieldOrDefault(Task.pre_task_command, "")
                        oJob.pre_task_wait = GetFieldOrDefault(Task.pre_task_wait, False)
                        oJob.pre_task_halt = GetFieldOrDefault(Task.pre_task_halt, False)
                        oJob.pre_search_command = GetFieldOrDefault(Task.pre_search_command, "")
                        oJob.pre_search_wait = GetFieldOrDefault(Task.pre_search_wait, False)
                        oJob.pre_search_halt = GetFieldOrDefault(Task.pre_search_halt, False)

                        oJob.post_search_command = GetFieldOrDefault(Task.post_search_command, "")
                        oJob.post_search_wait = GetFieldOrDefault(Task.post_search_wait, False)
                        oJob.post_search_halt = GetFieldOrDefault(Task.post_search_halt, False)
                        oJob.post_task_command = GetFieldOrDefault(Task.post_task_command, "")
                        oJob.post_task_wait = GetFieldOrDefault(Task.post_task_wait, False)
                        oJob.post_task_halt = GetFieldOrDefault(Task.post_task_halt, False)

                        ' A Pause request that was never answered is applied now rather than on
                        ' the next tick.
                        If GetFieldOrDefault(Task.action_request, "") = "Pause" Then
                            oJob.PauseTask()
                        End If

                    End If
                End If
            End If

        Next
        Exit Sub

' Any error ends the loop, so tasks after the failing one get no job until the next reload.
CaughtError:
        sErr = "(MDS1007) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", sErr, False)
    End Sub

    ''' <summary>
    ''' Runs on a pool thread each interval. The first tick initialises. Later ticks act on queued
    ''' requests for local tasks, then replace the task connection and reload g_TaskList from the
    ''' database.
    ''' </summary>
    Private Sub tmrRefresh_Tick(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrRefresh.Elapsed

        ' Only one tick can own the body. A tick that finds the gate at 1 returns without touching
        ' it, and the owner resets it in the outer Finally.
        If Interlocked.CompareExchange(m_iServiceSyncPoint, 1, 0) <> 0 Then
            Exit Sub
        End If

        ' This return is outside the Try, so the gate stays at 1 and every later tick also returns
        ' at the first check.
        If ShuttingDown Then
            Exit Sub
        End If

        Try


            Dim myError As String
            Dim oJob As clsJob
            Dim req As DaemonTaskTable
            Dim reqUpdate As DaemonTaskTable
            Dim task As DaemonTaskRow
            Dim requestStr As String

            Try
                If g_TaskList Is Nothing Then
                    ' The gate is still released by the outer Finally after this early return.
                    DoInitialisation()
                    Exit Sub
                End If

                If ShuttingDown Then
                    Exit Sub
                End If

                ' A separate short-lived connection serves the request queue. It is read twice:
                ' req is enumerated, and every write goes through reqUpdate.
                Using RequestConn As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)

                    req = New DaemonTaskTable(RequestConn)
                    req.GetRequestQueueTasks()

                    reqUpdate = New DaemonTaskTable(RequestConn)
                    reqUpdate.GetRequestQueueTasks()

                    For Each task In req
                        'check for requests concerning the local client only
                        If task.IsLocalTask() Then

                            requestStr = GetFieldOrDefault(task.action_request, "")

                            Select Case requestStr
                                Case Is = "Run"
                                    'tell the local client to run a task
                                    RunNewTask(task)

                                Case Is = "Pause"
                                    If task.task_status = "running" Then

                                        For Each oJob In colJobs
                                            ' Jobs are matched by both UID and label. A task whose
                                            ' UID is empty makes Value throw, and the Catch below
                                            ' handles it.
                                            If oJob.uID = task.task_UID.Value And oJob.task_label = task.task_label Then
                                                ' found the right job
                                                If oJob.Job_searching Or oJob.Job_processing Or oJob.Job_quanting Or oJob.Job_import_generic Then
                                                    'pause on completion of searching (if in progress) or immediately if not searching anything
                                                    g_Log.AddEvent(MascotLog.eEventLevel.eInformation, oJob.uID, oJob.task_label, " ", "Pause pending", False)
                                                    ' A busy job is flagged to pause later and the
                                                    ' request is answered "Pending". An idle job is
                                                    ' paused at once.
                                                    oJob.PleasePause = True
                                                    task.action_request = Nothing
                                                    task.action_response = "Pending"
                                                    reqUpdate.Update(task)
                                                Else
                                                    'pause is fast operation, no need for thread
                                                    oJob.PauseTask()
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        task.action_request = Nothing
                                        task.action_response = "Error 9009: Attempt to pause a task which is not running"
                                        reqUpdate.Update(task)
                                    End If
                                ' Resume acts only on paused tasks; any other status gets error
                                ' 9010 written back to the queue.
                                Case Is = "Resume"
                                    'tell the local client to resume a task
                                    If task.task_status = "paused" Then

                                        For Each oJob In colJobs
                                            If oJob.uID = task.task_UID.Value And oJob.task_label = task.task_label Then
                                                ' found the right job
                                                oJob.ResumeTask()
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        task.action_request = Nothing
                                        task.action_response = "Error 9010: Attempt to resume a task which is not paused"
                                        reqUpdate.Update(task)
                                    End If
                                ' Cancel is honoured only for paused tasks; a running task must be
                                ' paused first.
                                Case Is = "Cancel"
                                    'tell the local client to Cancel a task
                                    If task.task_status = "paused" Then

                                        For Each oJob In colJobs
                                            If oJob.uID = task.task_UID.Value And oJob.task_label = task.task_label Then
                                                ' found the right job
                                                oJob.CancelTask()
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        task.action_request = Nothing
                                        task.action_response = "Error 9011: Attempt to cancel a task which is not paused"
                                        reqUpdate.Update(task)
                                    End If

                            End Select
                        End If
                    Next task

                End Using

                'force reload of tasks after interpreting requests
                'there may have been significant state changes from this point and the database is the correct state
                g_TaskList = Nothing

                ' Rebuilding the connection and list every tick makes the database the source of
                ' state after requests have changed it.
                TaskDBConn.Close()
                TaskDBConn = Nothing

                TaskDBConn = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                g_TaskList = New DaemonTaskTable(TaskDBConn)
                g_TaskList.Reload()

                Exit Sub
            Catch exp As Exception
                ' InStr returns the match position, and any non-zero position counts as True.
                ' These two lock messages make the tick sleep a minute while still holding the
                ' gate, so other ticks skip meanwhile.
                If InStr(exp.Message, "Cannot open any more tables", CompareMethod.Text) Then
                    ' hard wait if we cannot open a table
                    Thread.Sleep(60000)
                ElseIf InStr(exp.Message, "another process has locked a portion of the file", CompareMethod.Text) Then
                    ' hard wait if file locked by another process
                    Thread.Sleep(60000)
                Else
                    ' Every other failure is logged. The next tick tries again, with g_TaskList
                    ' either still loaded or Nothing, which re-runs DoInitialisation.
                    myError = "(MDS1003) " & exp.Message
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", myError, True)

                End If
            End Try
        Finally
            ' Always reopens the gate, including after the early returns and errors inside the
            ' Try.
            Interlocked.Exchange(m_iServiceSyncPoint, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Checks a new task's prerequisites in order: status, follow-up task, data files, parameter
    ''' set, import filter and peak list folder. The first failure writes an error response and
    ''' returns False. On success it marks the task running, adds a job, and returns True.
    ''' </summary>
    Private Function RunNewTask(ByVal task As DaemonTaskRow) As Boolean
        Dim sMascotURL As String
        Dim TaskStartTime As Date
        Dim filecount As Integer
        Dim oJob As clsJob
        Dim bDidStart As Boolean = False
        Dim tasksplit() As String
        Dim followup As DaemonTaskRow
        Dim sError As String = ""
        Dim sImportFilter As String
        Dim sImportFilterPath As String

        On Error GoTo caught_error

        ' A missing row is raised as an error and goes to caught_error like any other.
        If task Is Nothing Then Throw New ArgumentException("RunNewTask: null task")

        With task

            ' Only a task whose status is "new" may be started.
            If .task_status <> "new" Then
                .action_request = Nothing
                .action_response = "Error 9000: Cannot run a task unless status is new"
                g_TaskList.Update(task)
                Return bDidStart
            End If

            ' Checked only when follow_up is 1 and fu_move is set. fu_task must look like
            ' "<number> <label>", for example "17 Nightly", and task 17 must exist and be running.
            If GetFieldOrDefault(.follow_up, CType(0, Short)) = 1 And GetFieldOrDefault(.fu_move, False) = True Then
                If .fu_task Is Nothing Then
                    sError = "Error 9003: Follow-up task not defined"
                ' Like "#* *" needs a leading digit, then any text containing a space. A value
                ' such as "3a b" matches, but converting "3a" throws and lands in caught_error.
                ElseIf .fu_task Like "#* *" Then
                    tasksplit = Split(.fu_task, " ", 2)
                    followup = g_TaskList.GetTask(Convert.ToInt32(tasksplit(0)))
                    If followup Is Nothing Then
                        sError = "Error 9001: Follow-up task does not exist"
                    ElseIf followup.task_status <> "running" Then
                        sError = "Error 9002: Follow-up task is not running"
                    End If
                Else
                    sError = "Error 9003: Follow-up task not defined"
                End If
            End If

            If sError > "" Then
                .action_request = Nothing
                .action_response = sError
                g_TaskList.Update(task)
                Return bDidStart
            End If

            ' Batch schedules need at least one data file; other schedule types skip this check.
            If .schedule_type = "now" Or .schedule_type = "timed" Then
                filecount = g_TaskList.GetFileCountForTask(task)
                If filecount = 0 Then
                    .action_request = Nothing
                    .action_response = "Error 9004: No data files specified for batch task"
                    g_TaskList.Update(task)
                    Return bDidStart
                End If
            End If

            ' Parameters come either from a file on disk or from a labelled row in the parameters
            ' table, on its own connection.
            If g_bparametersFromFile Then
                If System.IO.File.Exists(GetLocalName(.parameter_set)) = False Then
                    sError = "Error 9005: Cannot find parameter file on disk"
                End If
            Else
                Using NewConn = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    With New DaemonParamsTable(NewConn)
                        If .GetParameterSetWithLabel(task.parameter_set) Is Nothing Then
                            sError = "Error 9006: Cannot find parameter set in table"
                        End If
                    End With
                End Using
            End If

            If sError > "" Then
                .action_request = Nothing
                .action_response = sError
                g_TaskList.Update(task)
                Return bDidStart
            End If

            sImportFilter = GetFieldOrDefault(.import_filter, "--- None ---")
            sImportFilterPath = ""

            ' "--- None ---" needs nothing, and Distiller must have been detected. Any other
            ' filter name is looked up as a machine preference holding a path, which must be
            ' non-empty and point to an existing file.
            Select Case sImportFilter
                Case Is = "--- None ---"
                Case Is = "Mascot Distiller"
                    If Not DistillerAvailable Then
                        sError = "Error 9014: Mascot Distiller not found or not operational"
                    End If
                Case Else
                    Using clsDaemonPrefs As PreferenceStore = New PreferenceStore(PreferenceStore.eArea.Machine, "Preferences", False)
                        sImportFilterPath = CType(clsDaemonPrefs.GetValue(sImportFilter), String)

                        If IsNothing(sImportFilterPath) Then
                            sError = "Error 9016: Path for import filter " & sImportFilter & " not defined in registry"
                        ElseIf sImportFilterPath > "" Then
                            If System.IO.File.Exists(sImportFilterPath) = False Then
                                sError = "Error 9017: Import filter " & sImportFilter & " not found"
                            End If
                        Else
                            sError = "Error 9016: Path for import filter " & sImportFilter & " not defined in registry"
                        End If
                    End Using
            End Select

            If sError > "" Then
                .action_request = Nothing
                .action_response = sError
                g_TaskList.Update(task)
                Return bDidStart
            End If

            ' Same "<uid> <label>" naming as ReloadJobs, so a restart finds the folder this
            ' creates.
            Dim sPeakListCache As String = IO.Path.Combine(peak_list_root, String.Format("{0} {1}", .task_UID.Value, .task_label))

            If Not IO.Directory.Exists(sPeakListCache) Then

                ' create the path if possible
                On Error Resume Next
                IO.Directory.CreateDirectory(sPeakListCache)

                On Error GoTo caught_error
                If Not IO.Directory.Exists(sPeakListCache) Then
                    sError = "Error 9015: Cannot create peak list cache folder"
                    .action_request = Nothing
                    .action_response = sError
                    g_TaskList.Update(task)
                    Return bDidStart
                End If
            End If

            ' "now" uses the current time and "timed" uses the stored start time. Other schedule
            ' types keep the Date default of 1 January 0001.
            If .schedule_type = "now" Then
                TaskStartTime = Now
            ElseIf .schedule_type = "timed" Then
                TaskStartTime = .start_time.Value
            End If

            ' start the task
            .task_status = "running"
            .action_request = Nothing
            .action_response = "OK"
            g_TaskList.Update(task)

            If DistillerAvailable Then
                oJob = New clsDistillerJob
            Else
                oJob = New clsJob
            End If
            ' Keyed from the shared TaskIndex, the same sequence ReloadJobs uses, so keys stay
            ' unique within colJobs.
            colJobs.Add(Item:=oJob, Key:=("T" & TaskIndex))
            TaskIndex += 1


            oJob.follow_up = GetFieldOrDefault(.follow_up, CType(0, Short))
            oJob.fu_discard = GetFieldOrDefault(.fu_discard, False)
            oJob.fu_interval = GetFieldOrDefault(.fu_interval, "days")
            oJob.fu_move = GetFieldOrDefault(.fu_move, False)
            oJob.fu_number = GetFieldOrDefault(.fu_number, 1)
            oJob.fu_repeat = GetFieldOrDefault(.fu_repeat, False)
            oJob.fu_score = GetFieldOrDefault(.fu_score, 0)
            oJob.fu_task = GetFieldOrDefault(.fu_task, "--- None ---")
            oJob.import_filter = GetFieldOrDefault(.import_filter, "--- None ---")
            oJob.filter_options = GetFieldOrDefault(.filter_options, "")
            oJob.filter_fields = GetFieldOrDefault(.filter_fields, "")
            oJob.export_fields = GetFieldOrDefault(.export_fields, "")
            oJob.monitor_directory = GetLocalName(GetFieldOrDefault(.monitor_directory, ""))
            oJob.monitor_filename = GetFieldOrDefault(.monitor_filename, "*.*")
            oJob.new_files_only = GetFieldOrDefault(.new_files_only, False)
            oJob.sub_directories = GetFieldOrDefault(.sub_directories, False)
            oJob.merge_data_files = GetFieldOrDefault(.merge_data_files, False)
            oJob.search_priority = GetFieldOrDefault(.search_priority, CType(0, Short))

            If g_bparametersFromFile Then
                oJob.parameter_set = GetLocalName(.parameter_set)
            Else
                oJob.parameter_set = .parameter_set
            End If

            oJob.schedule_type = .schedule_type
            oJob.start_time = TaskStartTime

            oJob.Status = .task_status
            oJob.task_label = .task_label
            oJob.uID = .task_UID
            oJob.Peak_list_cache = IO.Path.Combine(peak_list_root, .task_UID.ToString & " " & .task_label)
            oJob.auto_print = GetFieldOrDefault(.auto_print, False)

            sMascotURL = getMascotUrl(.parameter_set)
            If sMascotURL > "" Then
                oJob.task_mascot_url = sMascotURL
            Else
                oJob.task_mascot_url = default_mascot_url
            End If

            oJob.mascot_user_id = .mascot_user_id

            oJob.sessionID = ""
            oJob.pre_task_command = GetFieldOrDefault(.pre_task_command, "")
            oJob.pre_task_wait = GetFieldOrDefault(.pre_task_wait, False)
            oJob.pre_task_halt = GetFieldOrDefault(.pre_task_halt, False)
            oJob.pre_search_command = GetFieldOrDefault(.pre_search_command, "")
            oJob.pre_search_wait = GetFieldOrDefault(.pre_search_wait, False)
            oJob.pre_search_halt = GetFieldOrDefault(.pre_search_halt, False)
            oJob.post_search_command = GetFieldOrDefault(.post_search_command, "")
            oJob.post_search_wait = GetFieldOrDefault(.post_search_wait, False)
            oJob.post_search_halt = GetFieldOrDefault(.post_search_halt, False)
            oJob.post_task_command = GetFieldOrDefault(.post_task_command, "")
            oJob.post_task_wait = GetFieldOrDefault(.post_task_wait, False)
            oJob.post_task_halt = GetFieldOrDefault(.post_task_halt, False)

            ' bDidStart becomes True only after the job is fully configured and logged.
            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, .task_UID.Value, .task_label, " ", "Starting new task", False)

            bDidStart = True

        End With

        Return bDidStart

' Logs the error, stores it as the task's response, and returns False.
caught_error:
        sError = "(MDS1004) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", sError, False)
        task.action_request = Nothing
        task.action_response = sError
        g_TaskList.Update(task)

        Return bDidStart
    End Function

End Class
