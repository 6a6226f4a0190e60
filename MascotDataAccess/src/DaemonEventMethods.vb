Imports System.Data.Odbc
Imports VistaDB.Provider
Imports System.Text

''' <summary>
''' Reads, adds, updates and deletes rows of the event table Daemon_Event, keyed by event_number
''' (numbered by the database when a row is added).
''' </summary>
Public Class DaemonEventMethods
    Inherits DaemonOdbcCommand

    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New(conn)
    End Sub

    ''' <summary>
    ''' ClauseString and SortString are inserted into the SQL text as they are, not as parameters.
    ''' </summary>
    Public Function GetEvents() As DataSet
        Dim cmd As Object
        Dim sbCmd As New StringBuilder("select * FROM Daemon_Event")

        If Not String.IsNullOrEmpty(Me.ClauseString) Then sbCmd.AppendFormat(" where {0}", Me.ClauseString)
        If Not String.IsNullOrEmpty(Me.SortString) Then sbCmd.AppendFormat(" order by {0}", Me.SortString)

        ' The SQL_CE engine gets a VistaDB command and every other engine an ODBC one. cmd is an
        ' Object, so the calls below are late-bound to whichever it is.
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sbCmd.ToString())
        Else
            cmd = New OdbcCommand(sbCmd.ToString())
        End If
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    Public Function AddNew(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Daemon_Event")
    End Function

    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Daemon_Event", "event_number")
    End Function

    ''' <summary>
    ''' The record's indexer returns an empty field for an unset column, so a record without
    ''' event_number fails here before any SQL runs.
    ''' </summary>
    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Dim cmd As Object
        Dim oNumber As Object = record("event_number").Value

        If (oNumber Is Nothing) Then Throw New ApplicationException("Event record not found when deleting")

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand("DELETE FROM Daemon_Event WHERE event_number = @number")
        Else
            ' ODBC binds ? markers by position, so the single parameter below fills it whatever
            ' its name.
            cmd = New OdbcCommand("DELETE FROM Daemon_Event WHERE event_number = ?")
        End If
        cmd.CommandType = CommandType.Text
        ' Convert.ToInt32 throws on a value that isn't numeric.
        cmd.Parameters.AddWithValue("@number", Convert.ToInt32(oNumber))

        RunCommandNonQuery(cmd)
    End Sub

End Class
