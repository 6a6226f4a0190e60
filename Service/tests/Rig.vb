Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports Microsoft.Win32
Imports MascotLib
Imports VistaDB.Provider

''' <summary>
''' One run of the engine from its start command (mono MascotDaemonEngine.exe -debug) against a
''' fresh task database, the search-server stand-in on 127.0.0.1 and the preferences in Mono's
''' registry (MONO_REGISTRY_PATH, set by .ci/test).
''' </summary>
Public Class Rig
    Implements IDisposable

    ''' <summary>
    ''' Each Rig gets its own temp directory, named from a new GUID in "N" form (32 hex digits, no
    ''' dashes). Repeated or overlapping runs therefore never share a database, data files, outputs
    ''' or app folder.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "svc" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Db As String = Path.Combine(Dir, "tasks.vdb5")
    Public ReadOnly Port As Integer
    Public Engine As Process
    Private Server As Process
    Private Shared bChannel As Boolean

    Public Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory

    Public Sub New(Optional ByVal sUser As String = Nothing, Optional ByVal sPassword As String = Nothing)
        Directory.CreateDirectory(Path.Combine(Dir, "app"))
        ' A zero-length file is written at the database path first. Sql opens a new connection to
        ' this path for every statement, including the schema script below.
        File.WriteAllBytes(Db, New Byte() {})
        ' The data files are copied beside the database, so the file names given to AddTask
        ' (a.mgf, b.mgf, params.txt) resolve under Dir.
        For Each f As String In Directory.GetFiles(Path.Combine(Bin, "data"))
            File.Copy(f, Path.Combine(Dir, Path.GetFileName(f)))
        Next
        ' Script lines that begin with "--" are dropped whole before the rest is joined with line
        ' feeds.
        Dim sSql As String = String.Join(vbLf, File.ReadAllLines(Path.Combine(Bin, "MascotDaemon.sql")).Where(Function(l) Not l.StartsWith("--")))
        ' Statements are cut at every semicolon and blank pieces are skipped, so the script must
        ' not hold a semicolon inside a literal.
        For Each sStmt As String In sSql.Split(";"c).Where(Function(t) t.Trim() <> "")
            Sql(sStmt)
        Next
        ' This is the 'std' parameter set that most tasks name. Its COM template is expected to
        ' come back as "<label> by <user name>", for example "batch by " plus the user name in
        ' BatchTaskSearchesEachFileWithTheParameterTable.
        Sql("INSERT INTO Mascot_Daemon_Parameters (parameter_set_label, COM, DB, SEARCH, MASS, TOL, TOLU, ITOL, ITOLU, CHARGE, USERNAME) VALUES ('std', '<taskname> by <localuser>', 'SwissProt', 'MIS', 'Monoisotopic', 1.2, 'Da', 0.6, 'Da', '2+', '<localuser>')")
        ' Port 0 lets the system pick a free loopback port. The listener is stopped at once so
        ' that the server process can bind that port.
        Dim tcp As New TcpListener(IPAddress.Loopback, 0)
        tcp.Start()
        Port = CType(tcp.LocalEndpoint, IPEndPoint).Port
        tcp.Stop()
        ' The server's arguments are the port, then the user and password only when a user is
        ' given. For example, Rig("alice", "secret") on port 5000 passes "5000 alice secret".
        Server = Mono(Path.Combine(Bin, "SearchServer.exe"), Port & If(sUser Is Nothing, "", " " & sUser & " " & sPassword))
        ' A fixed one-second pause gives the server time to listen before the engine or a test
        ' contacts it.
        Threading.Thread.Sleep(1000)
        Prefs()
    End Sub

    Private Function Mono(ByVal sExe As String, ByVal sArgs As String) As Process
        ' Because of exec, the shell is replaced by mono, so Kill on the returned process reaches
        ' the program itself. Both output streams are appended to "<exe name>.out" in Dir.
        Dim psi As New ProcessStartInfo("sh", "-c 'exec mono """ & sExe & """ " & sArgs & " >> """ & Path.Combine(Dir, Path.GetFileName(sExe)) & ".out"" 2>&1'")
        psi.UseShellExecute = False
        psi.WorkingDirectory = Bin
        ' MONO_IOMAP=all makes Mono match file paths case-insensitively and accept backslashes.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>Writes the machine preferences: the defaults of a run, then name, value pairs (Nothing removes).</summary>
    Public Sub Prefs(ByVal ParamArray kv() As String)
        Dim all As New Dictionary(Of String, String) From {
            {"BaseUrl", "http://127.0.0.1:" & Port & "/cgi/"}, {"AppDataPath", Path.Combine(Dir, "app")}, {"PeakListRoot", Path.Combine(Dir, "app", "MGF")},
            {"OdbcDbEngine", "5"}, {"OdbcDbDatabase", Db}, {"TaskCheckInterval", "1"}, {"TimerTick", "1"}, {"ParametersFromFile", "0"}}
        ' Arguments are read in name, value pairs, and an odd count fails with an index error. A
        ' pair overrides a default or adds a name. Prefs("BaseUrl", Nothing) leaves BaseUrl
        ' absent.
        For i As Integer = 0 To kv.Length - 1 Step 2
            all(kv(i)) = kv(i + 1)
        Next
        ' Every existing value is deleted first, so an earlier call's settings never linger.
        ' Calling Prefs() with no pairs restores the plain defaults.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(PreferenceStore.RegistryRoot & "\Preferences")
            For Each n As String In key.GetValueNames()
                key.DeleteValue(n)
            Next
            For Each p In all.Where(Function(x) x.Value IsNot Nothing)
                ' Names ending in "Password", such as MascotPassword, are stored encrypted by
                ' Utilities.Encrypt.
                key.SetValue(p.Key, If(p.Key.EndsWith("Password"), Utilities.Encrypt(p.Value), p.Value))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row. Inserts and updates use the same path and ignore
    ''' the result.
    ''' </summary>
    Public Function Sql(ByVal s As String) As Object
        Using conn As New VistaDBConnection("Data Source=" & Db)
            conn.Open()
            Return New VistaDBCommand(s, conn).ExecuteScalar()
        End Using
    End Function

    Public Sub AddTask(ByVal iUID As Integer, ByVal sLabel As String, ByVal sStatus As String, ByVal sRequest As String, ByVal sParams As String, ByVal sSchedule As String, ByVal sFilter As String, ByVal ParamArray files() As String)
        ' A '%' in sParams is replaced by Dir, so "%/params.txt" names the copied file. Values go
        ' in between single quotes, so labels and names must not contain one.
        Sql(String.Format("INSERT INTO Mascot_Daemon_Tasks (task_UID, task_label, parameter_set, import_filter, schedule_type, start_time, task_status, computer_name, action_request, follow_up, search_priority) VALUES ({0}, '{1}', '{2}', '{3}', '{4}', '2026-01-01 00:00:00', '{5}', '{6}', '{7}', 0, 0)", iUID, sLabel, sParams.Replace("%", Dir), sFilter, sSchedule, sStatus, Environment.MachineName, sRequest))
        For Each f As String In files
            ' file_number is one more than the count of all file rows across every task. Numbers
            ' therefore run 1, 2, 3 in insertion order.
            Sql(String.Format("INSERT INTO Mascot_Daemon_Files (file_number, task_UID, file_name, next_action) VALUES ((SELECT COUNT(*) + 1 FROM Mascot_Daemon_Files), {0}, '{1}', '2026-01-01 00:00:00')", iUID, Path.Combine(Dir, f)))
        Next
    End Sub

    Public Function Task(ByVal iUID As Integer, ByVal sColumn As String) As String
        Dim v As Object = Sql("SELECT " & sColumn & " FROM Mascot_Daemon_Tasks WHERE task_UID = " & iUID)
        ' A NULL column reads as an empty string.
        Return If(IsDBNull(v), "", CStr(v))
    End Function

    Public Sub Start(Optional ByVal sArgs As String = "-debug")
        Engine = Mono(Path.Combine(Bin, "MascotDaemonEngine.exe"), sArgs)
    End Sub

    ''' <summary>
    ''' Polls every 250 ms until the deadline. It evaluates the condition once more afterwards, so a
    ''' state reached just at timeout still counts.
    ''' </summary>
    Public Shared Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal iSeconds As Integer = 120) As Boolean
        Dim until As Date = Now.AddSeconds(iSeconds)
        While Now < until
            If cond() Then Return True
            Threading.Thread.Sleep(250)
        End While
        Return cond()
    End Function

    ''' <summary>The engine's CSV event log.</summary>
    Public Function Log() As String
        Dim f As String = Path.Combine(Dir, "app", "Mascot_Daemon_Event_Log.csv")
        If Not File.Exists(f) Then Return ""
        ' Sharing ReadWrite lets the log be read while the engine holds it open for writing. The
        ' encoding is taken from a byte order mark if one is present.
        Using r As New StreamReader(New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), True)
            Return r.ReadToEnd()
        End Using
    End Function

    ''' <summary>The engine's remoting object, as another program reaches it.</summary>
    Public Shared Function Remote() As IInterCommunication
        ' The client channel is registered once per test process. The Shared flag guards against
        ' registering it twice.
        If Not bChannel Then ChannelServices.RegisterChannel(New IpcClientChannel(), False)
        bChannel = True
        ' GetObject only builds a proxy. The engine is first contacted by the first call made on
        ' it, which is why Answers catches every failure.
        Return CType(Activator.GetObject(GetType(IInterCommunication), "ipc://MascotDaemonServer/MascotDaemonServiceRemote"), IInterCommunication)
    End Function

    Public Sub StopEngine()
        If Engine IsNot Nothing AndAlso Not Engine.HasExited Then
            Engine.Kill()
            ' Waits up to 10 s for the process to go after the kill.
            Engine.WaitForExit(10000)
        End If
    End Sub

    ''' <summary>Whether an engine answers on the IPC channel (one name for every engine on the machine).</summary>
    Public Shared Function Answers() As Boolean
        Try
            Return Remote().IsAlive()
        Catch
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        StopEngine()
        ' The server is killed only if it is still running.
        If Not Server.HasExited Then Server.Kill()
        Try
            ' Setting KEEP to any value keeps the directory for inspection. Deletion errors are
            ' ignored.
            If Environment.GetEnvironmentVariable("KEEP") Is Nothing Then Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class
