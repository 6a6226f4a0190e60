Imports MascotDataAccess
Imports MascotLib
Imports Xunit

' The task database jobs through the tables the service uses, on both database paths.
Public Class TableTests

    ''' <summary>
    ''' Each case runs once for each of the two InlineData engine values and opens its own
    ''' connection, which the Using block disposes when the case ends.
    ''' </summary>
    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub Tasks(ByVal iEngine As Integer)
        Using conn As MascotDBConnection = Connect(NewFile(), iEngine)
            Dim tasks As New DaemonTaskTable(conn)
            ' The assertions expect AddNew to return 1 and then 2 here, one number per row in the
            ' order the rows are added.
            Assert.Equal(1, tasks.AddNew(New DaemonTaskRow With {.task_label = "one", .computer_name = Environment.MachineName,
                .action_request = "Run", .task_status = "new", .pre_task_command = "a", .post_task_command = "b",
                .pre_search_command = "c", .post_search_command = "d"}))
            Assert.Equal(2, tasks.AddNew(New DaemonTaskRow With {.task_label = "two", .computer_name = "elsewhere",
                .action_request = "Run", .pre_task_command = "a"}))
            ' Reload returns the row count, and index 1 holds the second row added, so rows come
            ' back in insertion order with Dirty cleared.
            Assert.Equal(2, tasks.Reload())
            Assert.Equal("two", tasks(1).task_label)
            Assert.False(tasks.Dirty)

            ' the request queue holds this computer's tasks only
            Dim queue As New DaemonTaskTable(conn)
            ' Only row "one" carries Environment.MachineName as its computer_name, so the queue
            ' loads exactly one row, and IsLocalTask is true for it and false for "elsewhere".
            Assert.Equal(1, queue.GetRequestQueueTasks())
            Assert.True(queue(0).IsLocalTask())
            Assert.False(tasks(1).IsLocalTask())

            ' distinct, non-null commands
            Assert.Equal(1, tasks.GetAllPreTaskCommands().Count)
            ' The post task command is looked up by a key made of the field name plus an index,
            ' "post_task_command0" for the first.
            Assert.Equal("b", tasks.GetAllPostTaskCommands()("post_task_command0").Value)
            Assert.Equal(1, tasks.GetAllPreSearchCommands().Count)
            Assert.Equal(1, tasks.GetAllPostSearchCommands().Count)

            ' SetTaskStatus writes the row with task 1 straight to the database, which GetTask
            ' then reads back.
            tasks.SetTaskStatus(1, "running")
            Assert.Equal("running", tasks.GetTask(1).task_status)
            ' The third argument is left out, and afterwards action_request reads Nothing where it
            ' was "Run", while the fourth argument lands in action_response.
            tasks.SetTaskStatus(1, "paused", , "OK")
            Dim t As DaemonTaskRow = tasks.GetTask(1)
            Assert.Equal({"paused", Nothing, "OK"}, {t.task_status, t.action_request, t.action_response})

            ' Changing a property on a loaded row sets Dirty, and Update writes the change so that
            ' a fresh GetTask(2) sees "deux".
            tasks(1).task_label = "deux"
            Assert.True(tasks.Dirty)
            tasks.Update()
            Assert.Equal("deux", tasks.GetTask(2).task_label)

            ' Delete removes the row from the database, so GetTask(2) finds nothing and Reload
            ' counts the single remaining task.
            tasks.Delete(tasks(1))
            Assert.Null(tasks.GetTask(2))
            Assert.Equal(1, tasks.Reload())
        End Using
    End Sub

    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub Files(ByVal iEngine As Integer)
        Using conn As MascotDBConnection = Connect(NewFile(), iEngine)
            ' The second argument limits this table to task_UID 1, so it reloads 2 rows while the
            ' unfiltered table reloads 3.
            Dim files As New DaemonFileTable(conn, 1)
            Dim all As New DaemonFileTable(conn)
            ' With this sort "/d/a.raw" (1 January) comes before "/d/b.raw" (1 February), which is
            ' why files(0) is a.raw below.
            files.SortString = "next_action asc"
            Assert.Equal(1, files.AddNew(New DaemonFileRow With {.task_UID = 1, .file_name = "/d/b.raw", .next_action = #2/1/2001#}))
            Assert.Equal(2, files.AddNew(New DaemonFileRow With {.task_UID = 1, .file_name = "/d/a.raw", .next_action = #1/1/2001 1:01:01 AM#}))
            ' The two tables share one database, so the numbering runs on to 3 across them.
            Assert.Equal(3, all.AddNew(New DaemonFileRow With {.task_UID = 2, .file_name = "/d/a.raw"}))

            Assert.Equal(2, files.Reload())
            Assert.Equal("/d/a.raw", files(0).file_name)
            Assert.Equal(3, all.Reload())
            ' GetFileNumber(1) finds b.raw because it was added first, whatever the sort order.
            Assert.Equal("/d/b.raw", files.GetFileNumber(1).file_name)
            ' Assert.Same requires GetFileName to hand back the loaded row object itself.
            Assert.Same(files(0), files.GetFileName("/d/a.raw"))
            ' "/d/a.raw" exists under tasks 1 and 2, so the name alone is not enough; the task 2
            ' match is row 3, and b.raw has no task 2 row.
            Assert.Equal(3, all.GetFileNameWithTask("/d/a.raw", 2).file_number)
            Assert.Null(all.GetFileNameWithTask("/d/b.raw", 2))
            ' Only task_UID is set on the row passed, and the count of task 1's files is 2.
            Assert.Equal(2, New DaemonTaskTable(conn).GetFileCountForTask(New DaemonTaskRow With {.task_UID = 1}))

            files(0).file_size = 100
            files.Update()
            files.Reload()
            Assert.Equal(100, files(0).file_size.Value)

            ' DeleteForTaskID also drops the matching rows from memory, so Count falls to 1
            ' without a Reload.
            all.DeleteForTaskID(1)
            Assert.Equal(1, all.Count)
            Assert.Equal(0, files.Reload())
            Assert.Equal(1, all.Reload())
            Assert.Equal("Mascot_Daemon_Files", all.Source)
        End Using
    End Sub

    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub Results(ByVal iEngine As Integer)
        Using conn As MascotDBConnection = Connect(NewFile(), iEngine)
            Dim results As New DaemonResultTable(conn)
            ' Here AddNew is expected to return 1 for every row.
            Assert.Equal(1, results.AddNew(New DaemonResultRow With {.task_UID = 1, .hit_score = 50, .submitted = #3/4/2024 5:06:07 PM#}))
            Assert.Equal(1, results.AddNew(New DaemonResultRow With {.task_UID = 1, .hit_score = 60, .auto_print = True}))
            Assert.Equal(1, results.AddNew(New DaemonResultRow With {.task_UID = 2}))
            ' LoadResultsForTask loads only task 1's two rows, and GetResultNumber(1) is the first
            ' added, keeping its submitted time.
            Assert.Equal(2, results.LoadResultsForTask(1))
            Dim r As DaemonResultRow = results.GetResultNumber(1)
            Assert.Equal(50, r.hit_score)
            Assert.Equal(#3/4/2024 5:06:07 PM#, r.submitted.Value)
            Assert.True(results.GetResultNumber(2).auto_print)
            ' A number with no loaded row gives Nothing.
            Assert.Null(results.GetResultNumber(9))

            ' Every loaded row belonged to task 1, so the table is left empty in memory, while
            ' Reload still finds task 2's row.
            results.DeleteForTaskID(1)
            Assert.Empty(results)
            Assert.Equal(0, results.LoadResultsForTask(1))
            Assert.Equal(1, results.Reload())
        End Using
    End Sub

    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub ParameterSets(ByVal iEngine As Integer)
        Using conn As MascotDBConnection = Connect(NewFile(), iEngine)
            Dim params As New DaemonParamsTable(conn)
            ' TOL is stored as a Single and PFA as a long integer, as the field types checked
            ' below show.
            params.AddNew(New DaemonParamsRow With {.parameter_set_label = "set", .TOL = 0.5, .PFA = 1, .DB = "SwissProt"})
            Dim p As DaemonParamsRow = params.GetParameterSetWithLabel("set")
            Assert.Equal(0.5F, p.TOL)
            Assert.Equal(eDaemonDataFieldType.DaemonDataTypeSingle, p.Field("TOL").Type)
            Assert.Equal(eDaemonDataFieldType.DaemonDataTypeLongInt, p.Field("PFA").Type)
            Assert.Null(params.GetParameterSetWithLabel("missing"))

            p.DB = "NCBI"
            ' Update takes the row to write, and a later lookup by label sees the new DB value.
            params.Update(p)
            Assert.Equal("NCBI", params.GetParameterSetWithLabel("set").DB)
            params.Delete(p)
            Assert.Null(params.GetParameterSetWithLabel("set"))
        End Using
    End Sub

    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub Heartbeat(ByVal iEngine As Integer)
        Using conn As MascotDBConnection = Connect(NewFile(), iEngine)
            Dim beats As New DaemonHeartbeatTable(conn)
            Assert.Equal(1, beats.AddNew(New DaemonHeartbeatRow With {.computer_name = "pc1", .last_modified = #1/2/2024#}))
            Assert.Equal(1, beats.Reload())
            Dim h As DaemonHeartbeatRow = beats.GetComputerName("pc1")
            ' row_number is filled in once the row has been reloaded.
            Assert.NotNull(h.row_number)
            Assert.Null(beats.GetComputerName("pc2"))
            h.last_modified = #1/3/2024#
            beats.Update()
            beats.Reload()
            ' Update followed by Reload returns the changed last_modified.
            Assert.Equal(#1/3/2024#, beats.GetComputerName("pc1").last_modified.Value)
        End Using
    End Sub
End Class
