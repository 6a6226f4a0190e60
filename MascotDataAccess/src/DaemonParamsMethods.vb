' Reads, inserts, updates and deletes rows of Mascot_Daemon_Parameters, keyed by
' parameter_set_label. Each query picks VistaDBCommand when the connection's engine is SQL_CE and
' OdbcCommand otherwise, then hands the command to the inherited runner. Inserts and updates are
' delegated to the base class with this table name.
Imports System
Imports System.Data.Odbc
Imports VistaDB.Provider
Imports System.Text

Public Class DaemonParamsMethods
	Inherits DaemonOdbcCommand


	Public Sub New(ByRef conn As MascotDBConnection)
		MyBase.new(conn)
	End Sub


	Public Function GetParameters() As DataSet
		Dim cmd As Object

		Dim sbCmd As StringBuilder = New StringBuilder("select * FROM Mascot_Daemon_Parameters")

		If Not String.IsNullOrEmpty(Me.SortString) Then sbCmd.AppendFormat(" order by {0}", Me.SortString)

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand(sbCmd.ToString())
		Else
			cmd = New OdbcCommand(sbCmd.ToString())
		End If

		' cmd is declared as Object, so CommandType and Parameters resolve by late binding on
		' whichever provider command was built.
		cmd.CommandType = CommandType.Text

		Return RunCommandDataSet(cmd)
	End Function


    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)

        Dim cmd As Object

        Dim sParamSetLabel As Object = record("parameter_set_label").Value
        If (sParamSetLabel Is Nothing) Then Throw New ApplicationException("Parameter set not found")

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand("delete from Mascot_Daemon_Parameters where parameter_set_label = @label")
        Else
            cmd = New OdbcCommand("delete from Mascot_Daemon_Parameters where parameter_set_label = ?")
        End If

        cmd.CommandType = CommandType.Text
        ' VistaDB binds this value by the @label name, while ODBC ignores the name and fills the
        ' single ? placeholder by position.
        cmd.Parameters.AddWithValue("@label", sParamSetLabel.ToString())

        RunCommandNonQuery(cmd)

    End Sub

	Public Function AddNew(ByVal record As DaemonDataRecord) As Int32
		Return MyBase.AddNew(record, "Mascot_Daemon_Parameters")
	End Function


	Public Function GetParameter(ByVal sLabel As String) As DataSet
		Dim cmd As Object

		If (m_conn.DbEngine = DBEngine.SQL_CE) Then
			cmd = New VistaDBCommand("select * from Mascot_Daemon_Parameters where parameter_set_label = @label")
		Else
			cmd = New OdbcCommand("select * from Mascot_Daemon_Parameters where parameter_set_label = ?")
		End If

		cmd.CommandType = CommandType.Text
		' A Nothing label is replaced by an empty string, so the query looks for a label equal to
		' "" instead of binding a null.
		cmd.Parameters.AddWithValue("@label", If(sLabel, String.Empty))

		Return RunCommandDataSet(cmd)
	End Function


	Public Function Update(ByVal record As DaemonDataRecord) As Integer
		Return MyBase.Update(record, "Mascot_Daemon_Parameters", "parameter_set_label")
	End Function


End Class
