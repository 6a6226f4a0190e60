Imports System.Data.Odbc
Imports VistaDB.Provider
Imports System.Text

''' <summary>
''' Reads, adds, updates and deletes rows of Mascot_Daemon_Files, keyed by file_number, for one
''' task (task id -1: every task).
''' </summary>
Public Class DaemonFileMethods
    Inherits DaemonOdbcCommand

    ''' <summary>
    ''' The task whose files GetFiles reads; -1 means no task filter.
    ''' </summary>
    Private m_iTaskID As Integer

    Public Sub New(ByRef conn As MascotDBConnection, ByVal iTaskID As Integer)
        MyBase.New(conn)
        m_iTaskID = iTaskID
    End Sub

    ''' <summary>
    ''' The files of this object's task (or of all tasks), filtered by ClauseString and sorted by
    ''' SortString when they are set.
    ''' </summary>
    Public Function GetFiles() As DataSet
        Dim cmd As Object
        Dim sbCmd As New StringBuilder("select * FROM Mascot_Daemon_Files")
        Dim sWhere As String = Me.ClauseString

        ' The caller's clause goes in parentheses after the task test, so an OR in it stays inside
        ' the task. For example, a clause of "a=1 OR b=2" with ODBC becomes "task_UID = ? AND (a=1
        ' OR b=2)".
        If m_iTaskID <> -1 Then
            If String.IsNullOrEmpty(sWhere) Then
                sWhere = "task_UID = " & Marker()
            Else
                sWhere = String.Format("task_UID = {0} AND ({1})", Marker(), sWhere)
            End If
        End If
        If Not String.IsNullOrEmpty(sWhere) Then sbCmd.AppendFormat(" where {0}", sWhere)
        If Not String.IsNullOrEmpty(Me.SortString) Then sbCmd.AppendFormat(" order by {0}", Me.SortString)

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sbCmd.ToString())
        Else
            cmd = New OdbcCommand(sbCmd.ToString())
        End If
        cmd.CommandType = CommandType.Text
        ' The parameter is added only when the task marker was written. For ODBC it is then the
        ' only ? in the text, since ClauseString is plain SQL.
        If m_iTaskID <> -1 Then cmd.Parameters.AddWithValue("@task", m_iTaskID)

        Return RunCommandDataSet(cmd)
    End Function

    Public Function GetFileNameWithTask(ByVal sFileName As String, ByVal iTaskID As Integer) As DataSet
        Dim cmd As Object
        ' The name marker comes before the task marker, and the parameters are added in that same
        ' order below, which ODBC's positional binding needs.
        Dim sCmd As String = String.Format("select * FROM Mascot_Daemon_Files where file_name = {0} AND task_UID = {1}", Marker("@name"), Marker())

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sCmd)
        Else
            cmd = New OdbcCommand(sCmd)
        End If
        cmd.CommandType = CommandType.Text
        ' A Nothing file name is sent as an empty string.
        cmd.Parameters.AddWithValue("@name", If(sFileName, String.Empty))
        cmd.Parameters.AddWithValue("@task", iTaskID)

        Return RunCommandDataSet(cmd)
    End Function

    ''' <summary>
    ''' The highest file_number over the whole table (0 when it is empty): file_number is the key
    ''' for every task.
    ''' </summary>
    Public Function GetMaxFileNumber() As Integer
        Dim cmd As Object
        Dim value As Object

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand("SELECT MAX(file_number) AS maxUID FROM Mascot_Daemon_Files")
        Else
            cmd = New OdbcCommand("SELECT MAX(file_number) AS maxUID FROM Mascot_Daemon_Files")
        End If
        cmd.CommandType = CommandType.Text

        ' MAX over an empty table returns a database null, which becomes 0 below.
        value = RunCommandScalar(cmd)
        If (IsDBNull(value)) Then Return 0
        Return Convert.ToInt32(value)
    End Function

    Public Sub DeleteForTaskID(ByVal iTaskID As Integer)
        Dim cmd As Object
        ' Deletes the files of the task passed in, not necessarily this object's task.
        Dim sCmd As String = "DELETE FROM Mascot_Daemon_Files WHERE task_UID = " & Marker()

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand(sCmd)
        Else
            cmd = New OdbcCommand(sCmd)
        End If
        cmd.CommandType = CommandType.Text
        cmd.Parameters.AddWithValue("@task", iTaskID)

        RunCommandNonQuery(cmd)
    End Sub

    Public Function AddNew(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Mascot_Daemon_Files")
    End Function

    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Mascot_Daemon_Files", "file_number")
    End Function

    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Dim cmd As Object
        ' An unset file_number reads as Nothing through the record's indexer, which stops the
        ' delete below.
        Dim oFileNumber As Object = record("file_number").Value

        If (oFileNumber Is Nothing) Then Throw New ApplicationException("File record not found when deleting")

        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            cmd = New VistaDBCommand("DELETE FROM Mascot_Daemon_Files WHERE file_number = @number")
        Else
            cmd = New OdbcCommand("DELETE FROM Mascot_Daemon_Files WHERE file_number = ?")
        End If
        cmd.CommandType = CommandType.Text
        cmd.Parameters.AddWithValue("@number", Convert.ToInt32(oFileNumber))

        RunCommandNonQuery(cmd)
    End Sub

    Private Function Marker(Optional ByVal sName As String = "@task") As String
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then Return sName
        Return "?"
    End Function

End Class
