Imports System.IO
Imports MascotDataAccess
Imports VistaDB.Provider

''' <summary>
''' Task databases for the tests: an SQLite file made from the shipped schema, opened through the
''' embedded engine (5) or ODBC (the SQLite3 driver of unixODBC).
''' </summary>
Public Module TestDb
    ''' <summary>
    ''' Any engine value other than 5 takes the ODBC branch of MascotDBConnection, so 0 selects
    ''' ODBC.
    ''' </summary>
    Public Const ODBC As Integer = 0

    Public Function NewFile(Optional ByVal bSchema As Boolean = True) As String
        ' A GUID in "N" form, 32 hex digits without hyphens, gives each test its own file in the
        ' temp folder.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vdb5")
        ' An empty file is written first, and when bSchema is False it stays without any tables.
        File.WriteAllBytes(sFile, New Byte() {})
        If bSchema Then
            ' Only lines that start with "--" are dropped, and statements are split on every
            ' semicolon, so the script may use semicolons only to end statements.
            Dim sSql As String = String.Join(vbLf, File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MascotDaemon.sql")).Where(Function(l) Not l.StartsWith("--")))
            Using conn As New VistaDBConnection("Data Source=" & sFile)
                conn.Open()
                For Each sStmt As String In sSql.Split(";"c).Where(Function(t) t.Trim() <> "")
                    Call New VistaDBCommand(sStmt, conn).ExecuteNonQuery()
                Next
            End Using
        End If
        Return sFile
    End Function

    Public Function ConnectString(ByVal sFile As String, ByVal iEngine As Integer) As String
        If iEngine = DBEngine.SQL_CE Then Return "data source='" & sFile & "'"
        Return "Driver=SQLite3;Database=" & sFile & ";"
    End Function

    Public Function Connect(ByVal sFile As String, ByVal iEngine As Integer) As MascotDBConnection
        ' The same engine value picks both the connection string and the provider, and no
        ' connection opens until its Connection property is first read.
        Return New MascotDBConnection(ConnectString(sFile, iEngine), iEngine)
    End Function
End Module
