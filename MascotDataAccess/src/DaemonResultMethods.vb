' Queries and maintains Mascot_Daemon_Results rows, keyed by result_number and linked to tasks
' through task_UID. Each query and delete method builds its SQL text, wraps it in a VistaDBCommand
' for the SQL_CE engine or an OdbcCommand otherwise, and passes it to the inherited dataset,
' scalar or non-query runner. GetResults and GetResultsForTask apply the inherited ClauseString
' and SortString text, and GetMaxResultNumber reports the highest number in use.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports VistaDB.Provider
Imports System.Text


Public Class DaemonResultMethods
	Inherits DaemonOdbcCommand


	Public Sub New(ByRef conn As MascotDBConnection)
		MyBase.new(conn)
	End Sub


	Public Function GetResults() As DataSet
		Dim cmd As Object
		Dim sbCmd As StringBuilder = New StringBuilder("select * FROM Mascot_Daemon_Results")

		' The clause is appended before the sort so the text reads "where ... order by ...", the
		' order SQL requires; either part is skipped when empty.
		If Not String.IsNullOrEmpty(Me.ClauseString) Then sbCmd.AppendFormat(" where {0}", Me.ClauseString)
		If Not String.IsNullOrEmpty(Me.SortString) Then sbCmd.AppendFormat(" order by {0}", Me.SortString)

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand(sbCmd.ToString())
		Else
			cmd = New OdbcCommand(sbCmd.ToString())
		End If

		cmd.CommandType = CommandType.Text

		Return RunCommandDataSet(cmd)
	End Function


	Public Function GetResultNumber(ByVal iResultNumber As Integer) As DataSet
		Dim cmd As Object

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			' The integer is formatted straight into the SQL text rather than bound as a
			' parameter; result 42 gives "where result_number = 42".
			cmd = New VistaDBCommand(String.Format("select * from Mascot_Daemon_Results where result_number = {0}", iResultNumber))
		Else
			cmd = New OdbcCommand(String.Format("select * from Mascot_Daemon_Results where result_number = {0}", iResultNumber))
		End If

		cmd.CommandType = CommandType.Text

		Return RunCommandDataSet(cmd)
	End Function


	Public Function GetMaxResultNumber() As Int32
		Dim cmd As Object
		Dim value As Object

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand("SELECT MAX(result_number) AS maxUID FROM Mascot_Daemon_Results")
		Else
			cmd = New OdbcCommand("SELECT MAX(result_number) AS maxUID FROM Mascot_Daemon_Results")
		End If

		cmd.CommandType = CommandType.Text

		value = RunCommandScalar(cmd)
		' MAX over an empty table yields NULL, which arrives as DBNull and is reported as 0; with
		' rows numbered 3 and 7 the result is 7.
		If (IsDBNull(value)) Then Return 0

		Return Convert.ToInt32(value)
	End Function


	Public Function GetResultsForTask(ByVal iTaskID As Int32) As DataSet
		Dim cmd As Object
		Dim sbCmd As StringBuilder = New StringBuilder(String.Format("select * FROM Mascot_Daemon_Results WHERE task_UID = {0}", iTaskID))

		If Not String.IsNullOrEmpty(Me.SortString) Then sbCmd.AppendFormat(" order by {0}", Me.SortString)

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand(sbCmd.ToString())
		Else
			cmd = New OdbcCommand(sbCmd.ToString())
		End If

		cmd.CommandType = CommandType.Text

		Return RunCommandDataSet(cmd)
	End Function


	Public Function AddNew(ByVal record As DaemonDataRecord) As Int32
		Return MyBase.AddNew(record, "Mascot_Daemon_Results")
	End Function


    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Mascot_Daemon_Results", "result_number")
    End Function


	Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
		Dim cmd As Object
		Dim resultNumber As Integer
		Dim oResultNumber As Object = record("result_number").Value

		' A record without a result_number value cannot identify a row, so the delete is refused
		' with an exception before any SQL is built.
		If (oResultNumber Is Nothing) Then Throw New ApplicationException("Result record not found when deleting")
		resultNumber = Convert.ToInt32(oResultNumber)

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE result_number = {0}", resultNumber))
		Else
			cmd = New OdbcCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE result_number = {0}", resultNumber))
		End If

		cmd.CommandType = CommandType.Text

		RunCommandNonQuery(cmd)
	End Sub


	''' <summary>
	''' Removes every result row belonging to one task in a single statement; a task with no results
	''' deletes nothing.
	''' </summary>
	Public Sub DeleteForTaskID(ByVal iTaskID As Int32)
		Dim cmd As Object

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE Mascot_Daemon_Results.task_UID = {0}", iTaskID))
		Else
			cmd = New OdbcCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE Mascot_Daemon_Results.task_UID = {0}", iTaskID))
		End If
		
		cmd.CommandType = CommandType.Text

		RunCommandNonQuery(cmd)
	End Sub


End Class
