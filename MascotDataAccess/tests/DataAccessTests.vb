Imports MascotDataAccess
Imports Xunit

Public Class DataAccessTests

    ''' <summary>
    ''' Each case runs once per engine, 5 for the embedded engine and 0 for ODBC, and Connect builds
    ''' the matching connection string.
    ''' </summary>
    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub GetDBVersionReadsTheSchemaVersionOrGivesZero(ByVal iEngine As Integer)
        Using conn As MascotDBConnection = Connect(NewFile(), iEngine)
            ' A database built from the schema script holds a version row, and its text comes back
            ' unchanged.
            Assert.Equal("2.5.0.2", conn.GetDBVersion())
        End Using
        ' a database without the version table, and one that cannot be opened
        Using conn As MascotDBConnection = Connect(NewFile(False), iEngine)
            ' An empty file has no Mascot_Daemon_Version table, so the query throws and the catch
            ' in GetDBVersion returns "0.0".
            Assert.Equal("0.0", conn.GetDBVersion())
        End Using
        ' Here opening fails inside the Connection property, which GetDBVersion reads within its
        ' Try, so the result is also "0.0".
        Using conn As MascotDBConnection = Connect("/nonexistent/dir/x.vdb5", iEngine)
            Assert.Equal("0.0", conn.GetDBVersion())
        End Using
    End Sub

    ' AddNew and Update write each field type and nulls; a query with no row still gives a table.
    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub AddNewUpdateAndDeleteWriteEveryFieldType(ByVal iEngine As Integer)
        Using conn As MascotDBConnection = Connect(NewFile(), iEngine)
            Dim tasks As New DaemonTaskMethods(conn)
            Dim rec As New DaemonDataRecord
            rec.set_Field("task_UID", New DaemonDataField(7, eDaemonDataFieldType.Integer))
            ' The comma in the label checks that values travel as parameters and do not split the
            ' column list.
            rec.set_Field("task_label", New DaemonDataField("a, b", eDaemonDataFieldType.String))
            rec.set_Field("follow_up", New DaemonDataField(CShort(2), eDaemonDataFieldType.DaemonDataTypeSmallInt))
            rec.set_Field("fu_repeat", New DaemonDataField(True, eDaemonDataFieldType.Bool))
            rec.set_Field("start_time", New DaemonDataField(#5/6/2024 7:08:09 AM#, eDaemonDataFieldType.DateTime))
            ' A Nothing value is sent as DBNull by AddParameter and reads back as Nothing.
            rec.set_Field("action_request", New DaemonDataField(Nothing, eDaemonDataFieldType.String))
            ' The returned count is the number of rows the INSERT affected, so one new row gives
            ' 1.
            Assert.Equal(1, tasks.AddNew(rec))
            Assert.Equal(7, tasks.GetMaxTaskNumber())

            Dim row As DataRow = tasks.GetTask(7).Tables(0).Rows(0)
            Assert.Equal("a, b", DBHelper.GetFieldString(row("task_label")))
            Assert.Equal(CShort(2), DBHelper.GetFieldShort(row("follow_up")).Value)
            Assert.True(DBHelper.GetFieldBoolean(row("fu_repeat")))
            Assert.Equal(#5/6/2024 7:08:09 AM#, DBHelper.GetFieldDate(row("start_time")).Value)
            Assert.Null(DBHelper.GetFieldString(row("action_request")))

            rec.Field("task_label") = New DaemonDataField("c", eDaemonDataFieldType.String)
            rec.set_Field("fu_repeat", New DaemonDataField(False, eDaemonDataFieldType.Bool))
            ' Update is expected to change exactly one row, the one added above.
            Assert.Equal(1, tasks.Update(rec))
            row = tasks.GetTask(7).Tables(0).Rows(0)
            Assert.Equal("c", row("task_label"))
            Assert.False(DBHelper.GetFieldBoolean(row("fu_repeat")))

            tasks.Delete(rec)
            ' Even with no matching row the DataSet has a first table, so Tables(0) can be read
            ' and its row count is 0.
            Assert.Equal(0, tasks.GetTask(7).Tables(0).Rows.Count)
            Assert.Equal(0, tasks.GetMaxTaskNumber())
        End Using
    End Sub

    <Fact>
    Public Sub DeleteOfARecordWithoutItsKeyIsRefused()
        Using conn As MascotDBConnection = Connect(NewFile(), DBEngine.SQL_CE)
            ' An empty record carries no task key, and Delete is expected to throw
            ' ApplicationException with exactly this message.
            Dim ex = Assert.Throws(Of ApplicationException)(Sub() Call New DaemonTaskMethods(conn).Delete(New DaemonDataRecord))
            Assert.Equal("Task not found when deleting", ex.Message)
        End Using
    End Sub
End Class
