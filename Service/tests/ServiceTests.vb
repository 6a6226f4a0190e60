Imports System.Collections
Imports System.Configuration.Install
Imports System.IO
Imports MascotLib
Imports Xunit

''' <summary>The engine's jobs, each run from its start command against the search-server stand-in.</summary>
Public Class ServiceTests

    <Fact>
    Public Sub StartChecksPreferencesDatabaseAndSingleInstance()
        Using r As New Rig()
            ' Without BaseUrl, the engine is expected to exit on its own and log MDS1176.
            r.Prefs("BaseUrl", Nothing)
            r.Start()
            Assert.True(r.Engine.WaitForExit(90000))
            Assert.Contains("(MDS1176) No default Mascot URL in registry", r.Log())
            ' The defaults are restored, then the version row is set back so that the second start
            ' must stop and quote that version.
            r.Prefs()
            r.Sql("UPDATE Mascot_Daemon_Version SET db_version = '2.4.0.0'")
            r.Start()
            Assert.True(r.Engine.WaitForExit(90000))
            Assert.Contains("(MDS1172) Task database requires updating. Cannot continue. Database version reported is 2.4.0.0", r.Log())
            ' With the version the engine accepts, the third start keeps running. It gets as far
            ' as the licence check, and its lock is still held for the next check.
            r.Sql("UPDATE Mascot_Daemon_Version SET db_version = '2.5.0.2'")
            r.Start()
            Assert.True(Rig.WaitFor(Function() r.Log().Contains("Unable to locate a valid product licence")))
            ' a second instance finds the engine's lock taken
            Assert.True(Utilities.NeedToExit("MascotDaemonEngine", Process.GetCurrentProcess.Id))
        End Using
    End Sub

    <Fact>
    Public Sub RunsUnderMonoService()
        Using r As New Rig()
            ' mono-service writes its host process id into the lock file given by -l, and that id
            ' is read back below.
            Dim lck As String = Path.Combine(r.Dir, "svc.lock")
            ' The IPC name is the same for every engine on the machine. Waiting until nothing
            ' answers ensures Remote reaches this run's engine.
            Assert.True(Rig.WaitFor(Function() Not Rig.Answers()), "another engine holds the IPC channel")
            ' mono-service runs the service in the background, so WaitForExit returns when the
            ' launcher exits. -d sets the working directory.
            Process.Start("mono-service", "-l:" & lck & " -d:" & Rig.Bin & " MascotDaemonEngine.exe").WaitForExit()
            Assert.True(Rig.WaitFor(Function() r.Log().Contains("Using embedded VistaDB database")))
            Assert.True(Rig.Remote().RunningAsService)
            Dim host As String = File.ReadAllText(lck).Trim()
            ' SIGTERM to the host stops the service. /proc/<pid> disappears once the process has
            ' ended.
            Process.Start("kill", "-TERM " & host).WaitForExit()
            Assert.True(Rig.WaitFor(Function() Not Directory.Exists("/proc/" & host)))
            Assert.Contains("engine Shut Down", r.Log())
        End Using
    End Sub

    <Fact>
    Public Sub RequestQueueIsAnswered()
        Using r As New Rig()
            ' Task 1 is searched and later paused. Tasks 2 to 4 are new tasks whose Pause, Resume
            ' and Cancel must be refused. Task 5 names a parameter set that does not exist. Tasks
            ' 6 and 7 are paused tasks to resume and cancel.
            r.AddTask(1, "pause me", "new", "Run", "std", "now", "--- None ---", "a.mgf")
            r.AddTask(2, "not running", "new", "Pause", "std", "now", "--- None ---")
            r.AddTask(3, "not paused", "new", "Resume", "std", "now", "--- None ---")
            r.AddTask(4, "not paused either", "new", "Cancel", "std", "now", "--- None ---")
            r.AddTask(5, "no parameters", "new", "Run", "missing", "now", "--- None ---", "a.mgf")
            r.AddTask(6, "resume me", "paused", "Resume", "std", "now", "--- None ---", "b.mgf")
            r.AddTask(7, "cancel me", "paused", "Cancel", "std", "now", "--- None ---", "b.mgf")
            r.Start()
            ' Task 7's cancellation is awaited as the sign that the queue was processed. The other
            ' responses are then read without waiting.
            Assert.True(Rig.WaitFor(Function() r.Task(7, "task_status") = "cancelled"))
            Assert.Equal("Error 9009: Attempt to pause a task which is not running", r.Task(2, "action_response"))
            Assert.Equal("Error 9010: Attempt to resume a task which is not paused", r.Task(3, "action_response"))
            Assert.Equal("Error 9011: Attempt to cancel a task which is not paused", r.Task(4, "action_response"))
            Assert.Equal("Error 9006: Cannot find parameter set in table", r.Task(5, "action_response"))
            Assert.Equal("running", r.Task(6, "task_status"))
            ' The pause is written only once the log shows a.mgf submitted. Log lines read as
            ' label, file, message.
            Assert.True(Rig.WaitFor(Function() r.Log().Contains("pause me,a.mgf,Search submitted")))
            r.Sql("UPDATE Mascot_Daemon_Tasks SET action_request = 'Pause' WHERE task_UID = 1")
            ' the job is searching: the pause is answered Pending, then carried out on its next tick
            Assert.True(Rig.WaitFor(Function() r.Task(1, "task_status") = "paused"))
            ' The Pending entry has a blank file field.
            Assert.Contains("pause me, ,Pause pending", r.Log())
            Assert.Equal("OK", r.Task(1, "action_response"))
        End Using
    End Sub

    <Fact>
    Public Sub BatchTaskSearchesEachFileWithTheParameterTable()
        ' The server requires user alice with password secret, and the preferences carry the same
        ' credentials.
        Using r As New Rig("alice", "secret")
            r.Prefs("MascotUserName", "alice", "MascotPassword", "secret")
            ' Two files: bad.mgf must fail on its own while a.mgf still gets a hit.
            r.AddTask(1, "batch", "new", "Run", "std", "now", "--- None ---", "a.mgf", "bad.mgf")
            r.Start()
            Assert.True(Rig.WaitFor(Function() r.Task(1, "task_status") = "completed", 300))
            ' Fields are joined with "||". The comment is the 'std' template filled with the label
            ' and the local user.
            Assert.Equal("SI_ALBU 115 Serum albumin stand-in batch by " & Environment.UserName, r.Sql("SELECT accession || ' ' || hit_score || ' ' || title_text || ' ' || result_comment FROM Mascot_Daemon_Results WHERE input_data_file LIKE '%a.mgf'"))
            ' A file that cannot be read still gets a result row, with "<error>" as its accession
            ' and the reason as its title.
            Assert.Equal("<error> The peak list could not be read: a line is neither a keyword, a peak nor a mass", r.Sql("SELECT accession || ' ' || title_text FROM Mascot_Daemon_Results WHERE input_data_file LIKE '%bad.mgf'"))
        End Using
    End Sub

    <Fact>
    Public Sub TasksWithoutStartTimeRunAndResume()
        Using r As New Rig()
            r.AddTask(1, "new", "new", "Run", "std", "now", "--- None ---", "a.mgf")
            r.AddTask(2, "resumed", "running", "", "std", "now", "--- None ---", "b.mgf")
            r.Sql("UPDATE Mascot_Daemon_Tasks SET start_time = NULL")
            r.Start()
            Assert.True(Rig.WaitFor(Function() r.Task(1, "action_response") <> ""))
            Assert.Equal("OK", r.Task(1, "action_response"))
            ' Both tasks are given up to 200 s.
            Assert.True(Rig.WaitFor(Function() r.Task(1, "task_status") = "completed" AndAlso r.Task(2, "task_status") = "completed", 200))
        End Using
    End Sub

    <Fact>
    Public Sub RunningTaskWithoutPeakListFolderIsCancelled()
        Using r As New Rig()
            Directory.CreateDirectory(Path.Combine(r.Dir, "app", "MGF"))
            File.WriteAllText(Path.Combine(r.Dir, "app", "MGF", "1 blocked"), "")   ' a file where the folder goes
            ' The engine's peak list folder for task 1 would be "1 blocked" under MGF, where a
            ' file now sits.
            r.AddTask(1, "blocked", "running", "", "std", "now", "--- None ---", "a.mgf")
            r.Start()
            Assert.True(Rig.WaitFor(Function() r.Task(1, "task_status") <> "running"))
            Assert.Equal("cancelled", r.Task(1, "task_status"))
            ' The task is cancelled instead of being resumed.
            Assert.DoesNotContain("Resuming running task", r.Log())
        End Using
    End Sub

    <Fact>
    Public Sub TimedTaskUsesItsParameterFile()
        Using r As New Rig()
            ' With ParametersFromFile set to 1, parameter_set is read as a path. Here it expands
            ' to params.txt in Dir.
            r.Prefs("ParametersFromFile", "1")
            r.AddTask(1, "timed", "new", "Run", "%/params.txt", "timed", "--- None ---", "b.mgf")
            r.Start()
            Assert.True(Rig.WaitFor(Function() r.Task(1, "task_status") = "completed", 200))
            ' Only one result row exists, and its comment comes from the parameter file.
            Assert.Equal("SI_MYG timed from a parameter file", r.Sql("SELECT accession || ' ' || result_comment FROM Mascot_Daemon_Results"))
        End Using
    End Sub

    <Fact>
    Public Sub RemoteControlReachesTheEngine()
        Using r As New Rig()
            Assert.True(Rig.WaitFor(Function() Not Rig.Answers()), "another engine holds the IPC channel")
            r.Start()
            ' The start-up log line is awaited before polling the channel.
            Assert.True(Rig.WaitFor(Function() r.Log().Contains("engine Start Up")))
            Assert.True(Rig.WaitFor(Function() Rig.Answers()))
            ' A -debug run does not report itself as a service.
            Assert.False(Rig.Remote().RunningAsService)
            ' StopService over remoting must end the process within 60 s and leave a shut-down
            ' entry.
            Rig.Remote().StopService()
            Assert.True(r.Engine.WaitForExit(60000))
            Assert.Contains("engine Shut Down", r.Log())
        End Using
    End Sub

    <Fact>
    Public Sub InstallerRegistersTheServiceAndStopsAtItsSecurity()
        ' The installer runs in-process without the engine. assemblypath gives its context the
        ' service executable.
        Dim inst As New MascotSvsInstaller
        Dim t As New TransactedInstaller
        t.Installers.Add(inst)
        t.Context = New InstallContext("", {"/assemblypath=" & Path.Combine(Rig.Bin, "MascotDaemonEngine.exe")})
        t.Install(New Hashtable)
        ' The installed name must match the one Service1 declares.
        Assert.Equal(New Service1().ServiceName, inst.Installers.OfType(Of ServiceProcess.ServiceInstaller).Single().ServiceName)
        ' there is no service manager here: the service's access list cannot be read
        Assert.Throws(Of PlatformNotSupportedException)(Sub() SetServiceSecurity())
        ' The installation is undone so that it does not carry into later tests.
        t.Uninstall(Nothing)
    End Sub

    <Fact>
    Public Sub DistillerTaskIsRefusedWithoutLicenceAndEventsGoToTheTable()
        Using r As New Rig()
            ' CopyEventLogToTable copies events into the Daemon_Event table as well as the CSV
            ' log.
            r.Prefs("CopyEventLogToTable", "1")
            ' This task's import filter needs a product licence that this setup does not provide.
            r.AddTask(1, "distiller", "new", "Run", "std", "now", "Mascot Distiller", "a.mgf")
            r.Start()
            Assert.True(Rig.WaitFor(Function() r.Task(1, "action_response") <> ""))
            Assert.Equal("Error 9014: Mascot Distiller not found or not operational", r.Task(1, "action_response"))
            ' The event row is found by its exact message text.
            Assert.Equal("Event", r.Sql("SELECT event_type FROM Daemon_Event WHERE message = 'Unable to locate a valid product licence for using Mascot Distiller as data import filter'"))
        End Using
    End Sub
End Class
