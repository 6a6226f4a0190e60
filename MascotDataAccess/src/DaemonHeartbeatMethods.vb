Imports System.Data.Odbc
Imports VistaDB.Provider
Imports System.Text

''' <summary>
''' Reads, adds, updates and deletes rows of Mascot_Daemon_Heartbeat, keyed by row_number.
''' </summary>
Public Class DaemonHeartbeatMethods
    Inherits DaemonOdbcCommand

    ''' <summary>
    ''' The base class keeps the connection, and a command gets it attached only when a Run method
    ''' executes it.
    ''' </summary>
    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New(conn)
    End Sub

    ''' <summary>
    ''' With ClauseString "row_number &gt; 3" and SortString "row_number", the text becomes "select
    ''' * FROM Mascot_Daemon_Heartbeat where row_number &gt; 3 order by row_number".
    ''' </summary>
    Public Function GetHeartbeats() As DataSet
        Dim cmd As Object
        Dim sbCmd As New StringBuilder("select * FROM Mascot_Daemon_Heartbeat")

        If Not String.IsNullOrEmpty(Me.ClauseString) Then sbCmd.AppendFormat(" where {0}", Me.ClauseString)
        If Not String.IsNullOrEmpty(Me.SortString) Then sbCmd.AppendFormat(" order by {0}", Me.SortString)

        ' The command type must match the engine test in RunCommandDataSet, which casts the
        ' command to VistaDBCommand or OdbcCommand.
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sbCmd.ToString())
        Else
            cmd = New OdbcCommand(sbCmd.ToString())
        End If
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    Public Function AddNew(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Mascot_Daemon_Heartbeat")
    End Function

    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        ' row_number is left out of the SET list and used only in WHERE, so a record whose key
        ' matches no row returns 0.
        Return MyBase.Update(record, "Mascot_Daemon_Heartbeat", "row_number")
    End Function

    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Dim cmd As Object
        Dim oRowNumber As Object = record("row_number").Value

        ' Only Nothing is refused here; a DBNull key fails later, in Convert.ToInt32.
        If (oRowNumber Is Nothing) Then Throw New ApplicationException("Heartbeat record not found when deleting")

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand("DELETE FROM Mascot_Daemon_Heartbeat WHERE row_number = @number")
        Else
            cmd = New OdbcCommand("DELETE FROM Mascot_Daemon_Heartbeat WHERE row_number = ?")
        End If
        cmd.CommandType = CommandType.Text
        ' ODBC binds ? markers by position, so the parameter name matters only for the embedded
        ' engine's @number marker.
        cmd.Parameters.AddWithValue("@number", Convert.ToInt32(oRowNumber))

        RunCommandNonQuery(cmd)
    End Sub

End Class
