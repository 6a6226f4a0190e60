Imports System.Data.Common
Imports System.Data.Odbc
Imports VistaDB.Provider

''' <summary>
''' The database engines a connection can use. SQL_CE (5, the value the service stores for the
''' embedded engine) takes the VistaDB branch of the command classes; any other value is an ODBC
''' data source.
''' </summary>
Public Enum DBEngine
    SQL_CE = 5
End Enum

''' <summary>
''' One connection to the task database, through the embedded engine or ODBC. It is opened on
''' first use and stays open until Close or Dispose.
''' </summary>
Public Class MascotDBConnection
    Implements IDisposable

    Private m_Engine As DBEngine
    Private m_Connection As DbConnection

    Public Sub New(ByVal sConnect As String, ByVal iEngine As Integer)
        m_Engine = CType(iEngine, DBEngine)
        If (m_Engine = DBEngine.SQL_CE) Then
            m_Connection = New VistaDBConnection(sConnect)
        Else
            m_Connection = New OdbcConnection(sConnect)
        End If
    End Sub

    Public ReadOnly Property DbEngine() As DBEngine
        Get
            Return m_Engine
        End Get
    End Property

    ''' <summary>
    ''' The open connection that the command classes attach to their commands.
    ''' </summary>
    Friend ReadOnly Property Connection() As DbConnection
        Get
            If m_Connection.State <> ConnectionState.Open Then m_Connection.Open()
            Return m_Connection
        End Get
    End Property

    ''' <summary>
    ''' The schema version stored in Mascot_Daemon_Version, or "0.0" when it cannot be read.
    ''' </summary>
    Public Function GetDBVersion() As String
        Try
            Using cmd As DbCommand = Connection.CreateCommand()
                cmd.CommandText = "SELECT db_version FROM Mascot_Daemon_Version"
                Dim value As Object = cmd.ExecuteScalar()
                If value Is Nothing OrElse IsDBNull(value) Then Return "0.0"
                Return value.ToString()
            End Using
        Catch ex As Exception
            Return "0.0"
        End Try
    End Function

    Public Sub Close()
        m_Connection.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Connection.Dispose()
    End Sub

End Class
