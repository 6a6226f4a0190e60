Imports System.Globalization
Imports System.IO
Imports Xunit

''' <summary>
''' One engine run with the branches of the other kinds of work that WorkRun leaves out: a monitor
''' without sub-folders and not only new files, a repeat search after one of each interval unit,
''' user commands that cannot start, whose failure is not to halt or whose executable is quoted,
''' a merge of Sequest files, a merge that cannot write its output, and peak lists in and out of the cache.
''' </summary>
Public Class WorkBranchRun
    Implements IDisposable

    Public ReadOnly R As New Rig()
    Public Shared ReadOnly Units() As String = {"minutes", "hours", "days", "weeks", "months"}

    Public Sub New()
        Try
            Prepare()
        Catch
            R.Dispose()   ' a fixture that fails is not disposed by the runner: stop its engine and server here
            Throw
        End Try
    End Sub

    Private Sub Prepare()
        With R
            .Prefs("LockedOutDelay", "1", "MonitorActionDelay", "1", "NoDataDelay", "1")
            Directory.CreateDirectory(Path.Combine(.Dir, "mon", "sub"))
            File.Copy(Path.Combine(.Dir, "a.mgf"), Path.Combine(.Dir, "mon", "old.mgf"))
            File.Copy(Path.Combine(.Dir, "a.mgf"), Path.Combine(.Dir, "mon", "sub", "skip.mgf"))
            .AddTask(1, "monitor", "new", "Run", "std", "monitor", "--- None ---")
            .Sql("UPDATE Mascot_Daemon_Tasks SET monitor_directory = '" & Path.Combine(.Dir, "mon") & "', monitor_filename = '*.mgf', sub_directories = 0, new_files_only = 0 WHERE task_UID = 1")
            ' b.mgf's queries score 55 and 65 over an identity threshold of 13; a probability of
            ' 2,000,000 raises the threshold by 50, so the first (lysozyme's) is to be searched again
            For i As Integer = 0 To 4
                .AddTask(2 + i, Units(i), "new", "Run", "std", "now", "--- None ---", "b.mgf")
                .Sql("UPDATE Mascot_Daemon_Tasks SET follow_up = 2, fu_score = 2000000, fu_repeat = 1, fu_number = 1, fu_interval = '" & Units(i) & "' WHERE task_UID = " & 2 + i)
            Next
            Dim cmd As String = "/bin/sh " & Path.Combine(.Dir, "cmd.sh") & " exit=2"
            .AddTask(7, "cannot start", "new", "Run", "std", "now", "--- None ---", "a.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET pre_task_command = '" & Path.Combine(.Dir, "missing") & "', pre_task_wait = 1, pre_task_halt = 1 WHERE task_UID = 7")
            .AddTask(8, "no halt", "new", "Run", "std", "now", "--- None ---", "a.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET pre_search_command = '" & cmd & "', pre_search_wait = 1, pre_search_halt = 0 WHERE task_UID = 8")
            .AddTask(9, "no wait", "new", "Run", "std", "now", "--- None ---", "a.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET pre_search_command = '" & cmd & "', pre_search_wait = 0, pre_search_halt = 1 WHERE task_UID = 9")
            .AddTask(11, "quoted", "new", "Run", "std", "now", "--- None ---", "b.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET pre_task_command = '""/bin/sh"" " & Path.Combine(.Dir, "cmd.sh") & " quoted <taskname>', pre_task_wait = 1, pre_task_halt = 1 WHERE task_UID = 11")
            ' a.mgf's first two queries as Sequest files (MH+ and charge, then the peaks)
            Dim blocks() As String = File.ReadAllText(Path.Combine(.Dir, "a.mgf")).Split({"END IONS"}, StringSplitOptions.None)
            For i As Integer = 0 To 1
                Dim q() As String = blocks(i).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim z As Integer = CInt(q(3).Substring(7, 1))
                Dim mh As Double = Val(q(2).Substring(8)) * z - (z - 1) * 1.007276
                File.WriteAllText(Path.Combine(.Dir, i & ".dta"), mh.ToString(CultureInfo.InvariantCulture) & " " & z & vbCrLf & String.Join(vbCrLf, q.Skip(4)) & vbCrLf)
            Next
            .Sql("INSERT INTO Mascot_Daemon_Parameters (parameter_set_label, DB, SEARCH, MASS, TOL, TOLU, ITOL, ITOLU, FORMAT) VALUES ('dta', 'SwissProt', 'MIS', 'Monoisotopic', 1.2, 'Da', 0.6, 'Da', 'Sequest (.DTA)')")
            .AddTask(10, "merge", "new", "Run", "dta", "now", "--- None ---", "0.dta", "1.dta")
            .Sql("UPDATE Mascot_Daemon_Tasks SET merge_data_files = 1 WHERE task_UID = 10")
            ' a merge whose output cannot be written: a folder stands at its name
            .AddTask(12, "merge blocked", "new", "Run", "std", "now", "--- None ---", "a.mgf", "b.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET merge_data_files = 1 WHERE task_UID = 12")
            Directory.CreateDirectory(Path.Combine(.Dir, "app", "MGF", "12 merge blocked", "mascot_daemon_merge.mgf"))
            ' a peak list in the cache with a Distiller project beside it, then one outside the cache
            Dim cache As String = Path.Combine(.Dir, "app", "MGF", "13 rover")
            Directory.CreateDirectory(cache)
            File.Copy(Path.Combine(.Dir, "a.mgf"), Path.Combine(cache, "p.mgf"))
            File.WriteAllText(Path.Combine(cache, "p.rov"), "project")
            .AddTask(13, "rover", "new", "Run", "std", "now", "--- None ---", "a.mgf", "b.mgf")
            .Sql("UPDATE Mascot_Daemon_Files SET peak_list = '" & Path.Combine(cache, "p.mgf") & "' WHERE task_UID = 13 AND file_name LIKE '%a.mgf'")
            .Sql("UPDATE Mascot_Daemon_Files SET peak_list = file_name, next_action = '2026-01-01 00:00:01' WHERE task_UID = 13 AND file_name LIKE '%b.mgf'")
            .Start()
            Rig.WaitFor(Function() CInt(.Sql("SELECT COUNT(*) FROM Mascot_Daemon_Files WHERE task_UID = 1")) = 1)
            File.Copy(Path.Combine(.Dir, "b.mgf"), Path.Combine(.Dir, "mon", "new.mgf"))
            ' the minutes task searches again a minute after its first search
            Rig.WaitFor(Function() CInt(.Sql("SELECT COUNT(*) FROM Mascot_Daemon_Tasks WHERE task_status = 'completed'")) = 6 AndAlso
                                   CInt(.Sql("SELECT COUNT(*) FROM Mascot_Daemon_Results WHERE task_UID IN (1, 2)")) = 4, 400)
            .StopEngine()   ' the checks read a state that no longer moves
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        R.Dispose()
    End Sub
End Class

Public Class WorkBranchTests
    Implements IClassFixture(Of WorkBranchRun)

    Private ReadOnly R As Rig

    Public Sub New(ByVal run As WorkBranchRun)
        R = run.R
    End Sub

    Private Function Results(ByVal iTask As Integer) As String
        Return Convert.ToString(R.Sql("SELECT group_concat(accession || ' ' || hit_score || ' ' || substr(input_data_file, " & R.Dir.Length + 2 & "), ', ') FROM (SELECT * FROM Mascot_Daemon_Results WHERE task_UID = " & iTask & " ORDER BY result_number)"))
    End Function

    <Fact>
    Public Sub MonitorWithoutSubFoldersSearchesFilesThereAndNewOnes()
        Assert.Equal("SI_ALBU 115 mon/old.mgf, SI_MYG 65 mon/new.mgf", Results(1))
    End Sub

    <Fact>
    Public Sub RepeatSearchIsDueOneOfEachUnitLater()
        For i As Integer = 0 To 4
            Dim returned As Date = CDate(R.Sql("SELECT returned FROM Mascot_Daemon_Results WHERE task_UID = " & 2 + i & " ORDER BY result_number DESC LIMIT 1"))
            Dim due As Date = {returned.AddMinutes(1), returned.AddHours(1), returned.AddDays(1), returned.AddDays(7), returned.AddMonths(1)}(i)
            Assert.InRange(CDate(R.Sql("SELECT next_action FROM Mascot_Daemon_Files WHERE task_UID = " & 2 + i)), due.AddSeconds(-30), due.AddSeconds(30))
            Assert.Equal("running", R.Task(2 + i, "task_status"))
        Next
        Assert.Equal("SI_MYG 65 b.mgf, SI_LYSC 55 b.mgf", Results(2))
    End Sub

    <Fact>
    Public Sub CommandThatCannotStartHaltsAndFailuresNotToHaltGoOn()
        Assert.Equal("paused", R.Task(7, "task_status"))
        Assert.Equal("", Results(7))
        Assert.Contains("(MDS1026) : Cannot find the specified file", R.Log())
        Assert.Equal("SI_ALBU 115 a.mgf", Results(8))
        Assert.Equal("SI_ALBU 115 a.mgf", Results(9))
        ' an executable in quotes (as a path with spaces must be) is started by its path
        Assert.Contains("quoted quoted", File.ReadAllText(Path.Combine(R.Dir, "commands.log")))
        Assert.Equal("SI_MYG 65 b.mgf", Results(11))
    End Sub

    <Fact>
    Public Sub SequestFilesAreMergedIntoOnePeakListAndAFailedMergeIsReported()
        Assert.Equal("SI_ALBU 115 app/MGF/10 merge/mascot_daemon_merge.mgf", Results(10))
        Assert.Contains("merge blocked,,(MDS1189)", R.Log())
    End Sub

    <Fact>
    Public Sub DistillerProjectIsRecordedOnlyForThePeakListBesideIt()
        Assert.Equal("a.mgf app/MGF/13 rover/p.rov, b.mgf", Convert.ToString(R.Sql("SELECT group_concat(substr(input_data_file, " & R.Dir.Length + 2 & ") || ifnull(' ' || substr(distiller_project, " & R.Dir.Length + 2 & "), ''), ', ') FROM (SELECT * FROM Mascot_Daemon_Results WHERE task_UID = 13 ORDER BY result_number)")))
    End Sub
End Class
