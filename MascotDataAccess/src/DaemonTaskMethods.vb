' Manages Mascot_Daemon_Tasks rows keyed by task_UID: listing and fetching tasks, counting a
' task's files in Mascot_Daemon_Files, finding the highest task number, selecting tasks with
' pending control requests for this computer, and gathering the distinct pre- and post- commands.
' Each query and delete method builds SQL text, chooses VistaDBCommand for the SQL_CE engine and
' OdbcCommand otherwise, and runs it through the inherited dataset, scalar or non-query runner.
' Inserts and updates are delegated to the base class with this table and key column.
Imports System
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports VistaDB.Provider
Imports System.Linq
Imports System.Diagnostics

Public Class DaemonTaskMethods
	Inherits DaemonOdbcCommand

	Public Sub New(ByRef conn As MascotDBConnection)
		MyBase.new(conn)
	End Sub

	''' <summary>
	''' Writes each row to the trace output as one "column = value" line per column, followed by a
	''' separator line, so a table's contents can be inspected through the trace listeners.
	''' </summary>
	Private Sub DisplayData(ByVal table As DataTable)

		Dim row As DataRow
		Dim col As DataColumn

		For Each row In table.Rows

			For Each col In table.Columns
				Trace.WriteLine(String.Format("{0} = {1}", col.ColumnName, _
				row(col)))
			Next col
			Trace.WriteLine("============================")

		Next row
	End Sub


    ''' <summary>
    ''' Rows come back in ascending task_UID order, so the first row holds the lowest task number.
    ''' </summary>
    Public Function GetTasks() As DataSet
        Dim cmd As Object
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand("select * from Mascot_Daemon_Tasks order by task_UID ASC")
        Else
            cmd = New OdbcCommand("select * from Mascot_Daemon_Tasks order by task_UID ASC")
        End If
        cmd.CommandType = CommandType.Text
        Return RunCommandDataSet(cmd)
    End Function


	Public Function GetTask(ByVal iTaskID As Int32) As DataSet
		Dim cmd As Object
		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand(String.Format("select * from Mascot_Daemon_Tasks where task_uid = {0}", iTaskID))
		Else
			cmd = New OdbcCommand(String.Format("select * from Mascot_Daemon_Tasks where task_uid = {0}", iTaskID))
		End If
		cmd.CommandType = CommandType.Text
		Return RunCommandDataSet(cmd)
	End Function


	Public Function GetFileCountForTask(ByVal iTaskID As Int32) As Integer

		Dim cmd As Object

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand(String.Format("SELECT COUNT(*) AS fileCount FROM Mascot_Daemon_Files WHERE task_UID = {0}", iTaskID))
		Else
			cmd = New OdbcCommand(String.Format("SELECT COUNT(*) AS fileCount FROM Mascot_Daemon_Files WHERE task_UID = {0}", iTaskID))
		End If

		cmd.CommandType = CommandType.Text

		' COUNT(*) always returns a number, so no DBNull check is needed here; a task with no
		' files gives 0.
		Return Convert.ToInt32(RunCommandScalar(cmd))
	End Function

    Public Function GetMaxTaskNumber() As Int32

        Dim cmd As Object

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand("SELECT MAX(task_uid) AS maxUID FROM Mascot_Daemon_Tasks")
        Else
            cmd = New OdbcCommand("SELECT MAX(task_uid) AS maxUID FROM Mascot_Daemon_Tasks")
        End If

        cmd.CommandType = CommandType.Text

        Dim value As Object = RunCommandScalar(cmd)
        ' MAX over an empty table yields NULL, read back as DBNull and reported as 0.
        If (IsDBNull(value)) Then Return 0

        Return Convert.ToInt32(value)

    End Function


    Public Function GetRequestQueueTasks() As DataSet
        Dim cmd As Object
        ' Only tasks whose action_request is Run, Pause, Cancel or Resume and whose computer_name
        ' equals this machine's name are returned; on a machine named LAB1 the text ends with
        ' computer_name = 'LAB1'.
        Dim sCmd As String = "SELECT * FROM Mascot_Daemon_Tasks WHERE (action_request = 'Run' OR action_request = 'Pause' OR action_request = 'Cancel' OR action_request = 'Resume') AND computer_name = '" & Environment.MachineName & "'"
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sCmd)
        Else
            cmd = New OdbcCommand(sCmd)
        End If
        cmd.CommandType = CommandType.Text
        Return RunCommandDataSet(cmd)
    End Function


    Public Function GetAllPreTaskCommands() As DataSet

        Dim cmd As Object
        ' DISTINCT with IS NOT NULL yields each non-null command once, so two tasks sharing a
        ' command produce one row; the three methods that follow repeat this pattern for the other
        ' command columns.
        Dim sCmd As String = "SELECT DISTINCT pre_task_command FROM Mascot_Daemon_Tasks WHERE pre_task_command IS NOT NULL"

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sCmd)
        Else
            cmd = New OdbcCommand(sCmd)
        End If
        cmd.CommandType = CommandType.Text
        Return RunCommandDataSet(cmd)

    End Function


    Public Function GetAllPostTaskCommands() As DataSet

        Dim cmd As Object
        Dim sCmd As String = "SELECT DISTINCT post_task_command FROM Mascot_Daemon_Tasks WHERE post_task_command IS NOT NULL"

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sCmd)
        Else
            cmd = New OdbcCommand(sCmd)
        End If
        cmd.CommandType = CommandType.Text
        Return RunCommandDataSet(cmd)

    End Function


    Public Function GetAllPreSearchCommands() As DataSet

        Dim cmd As Object
        Dim sCmd As String = "SELECT DISTINCT pre_search_command FROM Mascot_Daemon_Tasks WHERE pre_search_command IS NOT NULL"

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sCmd)
        Else
            cmd = New OdbcCommand(sCmd)
        End If
        cmd.CommandType = CommandType.Text
        Return RunCommandDataSet(cmd)

    End Function


    Public Function GetAllPostSearchCommands() As DataSet

        Dim cmd As Object
        Dim sCmd As String = "SELECT DISTINCT post_search_command FROM Mascot_Daemon_Tasks WHERE post_search_command IS NOT NULL"

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sCmd)
        Else
            cmd = New OdbcCommand(sCmd)
        End If
        cmd.CommandType = CommandType.Text
        Return RunCommandDataSet(cmd)

    End Function


    Public Function AddNew(ByVal record As DaemonDataRecord) As Int32
        Return MyBase.AddNew(record, "Mascot_Daemon_Tasks")
    End Function


    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Mascot_Daemon_Tasks", "task_UID")
    End Function


    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Dim cmd As Object
        Dim intTaskId As Integer
        ' The task_UID value must be present in the record; Nothing raises an exception before any
        ' SQL is built.
        Dim oTaskID As Object = record("task_UID").Value

        If (oTaskID Is Nothing) Then Throw New ApplicationException("Task not found when deleting")
        intTaskId = Convert.ToInt32(oTaskID)

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(String.Format("delete from Mascot_Daemon_Tasks where task_uid = {0}", intTaskId))
        Else
            cmd = New OdbcCommand(String.Format("delete from Mascot_Daemon_Tasks where task_uid = {0}", intTaskId))
        End If

        cmd.CommandType = CommandType.Text

        ' Only the task row is removed here; result rows for the task can be deleted separately
        ' through DaemonResultMethods.DeleteForTaskID.
        RunCommandNonQuery(cmd)
    End Sub

End Class
