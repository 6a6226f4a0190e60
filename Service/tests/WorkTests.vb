Imports System.IO
Imports System.Net
Imports System.Xml
Imports Xunit

''' <summary>
''' One engine run, made by the first of the tests below and stopped before they look at it, holding
''' a task of each other kind of work: monitor, follow-up (repeat, move to a follower, discard),
''' generic import, merge, PMF stop masses, user commands, result export.
''' </summary>
Public Class WorkRun
    ''' <summary>
    ''' The Lazy wrapper runs the WorkRun constructor once, on the first read of Value, so every
    ''' WorkTests instance shares one engine run that has already stopped.
    ''' </summary>
    Public Shared ReadOnly Run As New Lazy(Of Rig)(Function() New WorkRun().R)
    Public ReadOnly R As New Rig()

    Public Sub New()
        With R
            ' The monitor task watches folders matching run* under mon. old.mgf is placed in run1
            ' before the engine starts, so it exists before the task and the monitor fact expects
            ' it to be parked rather than searched.
            Dim mon As String = Path.Combine(.Dir, "mon", "run1")
            Directory.CreateDirectory(mon)
            File.Copy(Path.Combine(.Dir, "b.mgf"), Path.Combine(mon, "old.mgf"))
            ' The pmf parameter set added below is monoisotopic, and the stop-masses fact expects
            ' 1163.63 to be filtered out of pmf.txt.
            File.WriteAllText(Path.Combine(.Dir, "app", "Mascot_Daemon_PMF_stop_masses.txt"), "1163.63,1164.39" & vbLf)   ' mono,avg
            ' The utility definition and its schema are copied next to the stop-masses file in the
            ' app folder.
            For Each f As String In {"daemon_di_utils.xml", "daemon_di_utils_1.xsd"}
                File.Copy(Path.Combine(Rig.Bin, f), Path.Combine(.Dir, "app", f))
            Next
            ' The converter script must be executable before task 6 runs it, and WaitForExit keeps
            ' the permission change from racing the engine start.
            Process.Start("chmod", "+x """ & Path.Combine(.Dir, "peakconvert.sh") & """").WaitForExit()
            Dim util As New XmlDocument
            util.Load(Path.Combine(Rig.Bin, "daemon_di_utils.xml"))
            ' Only this in-memory copy is edited, so both XML files on disk keep the value 1. The
            ' replacement shows up as "-f 2" in the command line that the generic-import fact
            ' expects.
            Dim node As XmlNode = util.DocumentElement.FirstChild
            node.InnerXml = node.InnerXml.Replace(">1</ddiu:value>", ">2</ddiu:value>")   ' output MGF
            .Prefs("LockedOutDelay", "1", "MonitorActionDelay", "2", "FollowerActionDelay", "2", "Peak list converter", Path.Combine(.Dir, "peakconvert.sh"))
            .Sql("INSERT INTO Mascot_Daemon_Parameters (parameter_set_label, COM, DB, SEARCH, MASS, TOL, TOLU, FORMAT) VALUES ('pmf', '<taskname>', 'SwissProt', 'PMF', 'Monoisotopic', 0.5, 'Da', 'Mascot generic')")
            ' This statement has no WHERE clause, so it changes every parameter set, including
            ' std, not only the pmf row inserted above.
            .Sql("UPDATE Mascot_Daemon_Parameters SET FORMAT = 'Mascot generic'")
            .AddTask(1, "monitor", "new", "Run", "std", "monitor", "--- None ---")
            ' sub_directories lets deep/new.mgf under run1 be found, and new_files_only leaves
            ' old.mgf unsearched.
            .Sql("UPDATE Mascot_Daemon_Tasks SET monitor_directory = '" & Path.Combine(.Dir, "mon", "run*") & "', monitor_filename = '*.mgf', sub_directories = 1, new_files_only = 1 WHERE task_UID = 1")
            .AddTask(2, "repeat", "new", "Run", "std", "now", "--- None ---", "a.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET follow_up = 2, fu_score = 20, fu_repeat = 1, fu_interval = 'hours', fu_number = 2 WHERE task_UID = 2")
            .AddTask(3, "move", "new", "Run", "std", "now", "--- None ---", "a.mgf")
            ' fu_task is task 4's UID followed by its label. Task 4 is added below already running
            ' and has no data file, so it only gets queries moved to it.
            .Sql("UPDATE Mascot_Daemon_Tasks SET follow_up = 1, fu_score = 60, fu_move = 1, fu_task = '4 follower' WHERE task_UID = 3")
            .AddTask(4, "follower", "running", "", "std", "follower", "--- None ---")
            .AddTask(5, "discard", "new", "Run", "std", "now", "--- None ---", "b.mgf")
            ' The threshold of 500 is above the score of 65 that the discard log line reports, so
            ' task 5 keeps no result row.
            .Sql("UPDATE Mascot_Daemon_Tasks SET follow_up = 1, fu_score = 500, fu_discard = 1 WHERE task_UID = 5")
            .AddTask(6, "generic", "new", "Run", "std", "now", "Peak list converter", "a.mgf", "fail.mgf")
            ' fail.mgf is created only after task 6 lists it. The generic fact expects a.mgf to be
            ' searched and fail.mgf to log MDS1165.
            File.Copy(Path.Combine(.Dir, "b.mgf"), Path.Combine(.Dir, "fail.mgf"))
            ' HtmlEncode escapes angle brackets, ampersands and quotes, so the node's XML fits
            ' inside the single-quoted SQL literal.
            .Sql("UPDATE Mascot_Daemon_Tasks SET filter_fields = '" & WebUtility.HtmlEncode(node.OuterXml) & "' WHERE task_UID = 6")
            .AddTask(7, "merge", "new", "Run", "std", "now", "--- None ---", "a.mgf", "b.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET merge_data_files = 1 WHERE task_UID = 7")
            .AddTask(8, "pmf", "new", "Run", "pmf", "now", "--- None ---", "pmf.txt")
            .AddTask(9, "commands", "new", "Run", "std", "now", "--- None ---", "b.mgf")
            Dim cmd As String = "/bin/sh " & Path.Combine(.Dir, "cmd.sh")
            ' Each command is waited for. The commands fact expects the placeholders to come back
            ' as commands, b.mgf, a name containing F0000 and the machine name.
            .Sql("UPDATE Mascot_Daemon_Tasks SET pre_task_command = '" & cmd & " pretask <taskname>', pre_task_wait = 1, pre_search_command = '" & cmd & " presearch <datafilename>', pre_search_wait = 1, post_search_command = '" & cmd & " postsearch <resultfilename>', post_search_wait = 1, post_task_command = '" & cmd & " posttask <localhost>', post_task_wait = 1 WHERE task_UID = 9")
            .AddTask(10, "halt", "new", "Run", "std", "now", "--- None ---", "b.mgf")
            ' The exit=2 argument, together with wait and halt, leaves task 10 paused instead of
            ' completed.
            .Sql("UPDATE Mascot_Daemon_Tasks SET pre_task_command = '" & cmd & " exit=2', pre_task_wait = 1, pre_task_halt = 1 WHERE task_UID = 10")
            .AddTask(11, "export", "new", "Run", "std", "now", "--- None ---", "b.mgf")
            .Sql("UPDATE Mascot_Daemon_Tasks SET export_fields = 'export_format=CSV&show_header=1' WHERE task_UID = 11")
            .Start()
            ' The monitor must be connected, and a further 3 seconds must pass, before new.mgf is
            ' written. That way new.mgf arrives after the monitor started, unlike old.mgf.
            Rig.WaitFor(Function() .Log().Contains("monitor, ,Connected"))
            Threading.Thread.Sleep(3000)
            Directory.CreateDirectory(Path.Combine(mon, "deep"))
            File.Copy(Path.Combine(.Dir, "a.mgf"), Path.Combine(mon, "deep", "new.mgf"))
            ' The run is done when seven tasks are completed and the monitor (1) and the follower
            ' (4) have two result rows between them.
            Rig.WaitFor(Function() CInt(.Sql("SELECT COUNT(*) FROM Mascot_Daemon_Tasks WHERE task_status = 'completed'")) = 7 AndAlso
                                   CInt(.Sql("SELECT COUNT(*) FROM Mascot_Daemon_Results WHERE task_UID IN (1, 4)")) = 2, 400)
            ' The engine is stopped before any fact reads, so the database and the log no longer
            ' change under the assertions.
            .StopEngine()
            ' No test owns the shared rig, so it is disposed on process exit or domain unload.
            ' Both handlers are registered.
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() R.Dispose()
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() R.Dispose()
        End With
    End Sub
End Class

Public Class WorkTests
    Private ReadOnly R As Rig = WorkRun.Run.Value

    Private Function Result(ByVal iTask As Integer) As String
        ' Each row reads as accession, score and input file joined by spaces, e.g. "SI_ALBU 115
        ' /…/new.mgf".
        Return CStr(R.Sql("SELECT accession || ' ' || hit_score || ' ' || input_data_file FROM Mascot_Daemon_Results WHERE task_UID = " & iTask))
    End Function

    <Fact>
    Public Sub MonitorSearchesNewFilesInMatchingFolders()
        ' A hit on deep/new.mgf shows that the wildcard folder and subdirectory search both
        ' worked.
        Assert.Equal("SI_ALBU 115 " & Path.Combine(R.Dir, "mon", "run1", "deep", "new.mgf"), Result(1))
        ' the file there before the task started is parked (new files only)
        Assert.Equal(#1/1/2001 1:01:01 AM#, CDate(R.Sql("SELECT next_action FROM Mascot_Daemon_Files WHERE file_name LIKE '%old.mgf'")))
    End Sub

    <Fact>
    Public Sub FollowUpRepeatsMovesAndDiscards()
        ' probability 20 gives an offset of 0: queries under their identity threshold are repeated in 2 hours
        Dim inter As String = R.Sql("SELECT intermediate FROM Mascot_Daemon_Files WHERE task_UID = 2").ToString()
        ' The intermediate file holds only the repeated queries: scan 3 is kept and scan 1 is
        ' dropped.
        Assert.Contains("scan 3", File.ReadAllText(inter))
        Assert.DoesNotContain("scan 1", File.ReadAllText(inter))
        Assert.InRange(CDate(R.Sql("SELECT next_action FROM Mascot_Daemon_Files WHERE task_UID = 2")), Now.AddHours(1.9), Now.AddHours(2))
        ' moved to the follower, which searches the queries below 60 again
        Assert.Equal("SI_ALBU 45 " & Path.Combine(R.Dir, "a.mgf"), Result(4))
        ' Log lines read as task label, data file name and message, separated by commas.
        Assert.Contains("discard,b.mgf,Search results discarded (score of 65 less than specified threshold)", R.Log())
        Assert.Null(R.Sql("SELECT accession FROM Mascot_Daemon_Results WHERE task_UID = 5"))
    End Sub

    <Fact>
    Public Sub GenericImportRunsTheUtilityAndSearchesItsOutput()
        Assert.Equal("SI_ALBU 115 " & Path.Combine(R.Dir, "a.mgf"), Result(6))
        Assert.Contains("Command line: " & Path.Combine(R.Dir, "peakconvert.sh") & " -f 2 -i """ & Path.Combine(R.Dir, "a.mgf") & """ -o", R.Log())
        Assert.Contains("generic,fail.mgf,(MDS1165)", R.Log())
    End Sub

    <Fact>
    Public Sub MergeSearchesTheMergedPeakList()
        ' Only the merged file's name is fixed, so the score is matched as any number.
        Assert.Matches("^SI_ALBU [0-9]+ .*mascot_daemon_merge.mgf$", Result(7))
    End Sub

    <Fact>
    Public Sub StopMassesAreRemovedBeforeAPmfSearch()
        Assert.Contains("pmf,pmf.txt,Filtering out stop masses", R.Log())
        ' 1163.63 is taken out of pmf.txt: one matched mass (10) is left of the two
        Assert.Equal("SI_ALBU 10 " & Path.Combine(R.Dir, "pmf.txt"), Result(8))
    End Sub

    <Fact>
    Public Sub UserCommandsRunWithTheirTagsAndHalt()
        Dim log As String = File.ReadAllText(Path.Combine(R.Dir, "commands.log"))
        ' Each expected line is a tag followed by the value its placeholder became.
        For Each sLine As String In {"pretask commands", "presearch b.mgf", "postsearch F0000", "posttask " & Environment.MachineName}
            Assert.Contains(sLine, log)
        Next
        ' a pre-task command waited for, with halt on, that exits non-zero pauses its task
        Assert.Contains("exit=2", log)
        Assert.Equal("paused", R.Task(10, "task_status"))
    End Sub

    <Fact>
    Public Sub ExportSavesTheExportedResult()
        ' Single throws unless exactly one export file matches, so a missing or doubled export
        ' fails the fact.
        Dim saved As String = Directory.GetFiles(Path.Combine(R.Dir, "app", "MGF", "11 export"), "*b.mgf.export.*.csv").Single()
        Assert.Contains("protein,SI_MYG,65", File.ReadAllText(saved))
    End Sub
End Class
