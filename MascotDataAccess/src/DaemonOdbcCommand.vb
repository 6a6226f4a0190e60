Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Text
Imports VistaDB.Provider

''' <summary>
''' Base of the per-table command classes. A derived class builds each command without a
''' connection (VistaDBCommand for the embedded engine, OdbcCommand otherwise); the Run methods
''' attach this object's connection and run it. AddNew and Update write a record's fields, with
''' @name markers for the embedded engine and ? markers for ODBC.
''' </summary>
Public MustInherit Class DaemonOdbcCommand
    Protected m_conn As MascotDBConnection
    Private m_SortString As String = ""
    Private m_ClauseString As String = ""

    Public Sub New(ByRef conn As MascotDBConnection)
        m_conn = conn
    End Sub

    ''' <summary>Text for ORDER BY, or empty.</summary>
    Public Property SortString() As String
        Get
            Return m_SortString
        End Get
        Set(ByVal value As String)
            m_SortString = value
        End Set
    End Property

    ''' <summary>Text for WHERE, or empty.</summary>
    Public Property ClauseString() As String
        Get
            Return m_ClauseString
        End Get
        Set(ByVal value As String)
            m_ClauseString = value
        End Set
    End Property

    Public MustOverride Sub Delete(ByVal record As DaemonDataRecord)

    Private Function Attach(ByVal cmd As Object) As DbCommand
        Dim dbCmd As DbCommand = CType(cmd, DbCommand)
        dbCmd.Connection = m_conn.Connection
        Return dbCmd
    End Function

    ''' <summary>
    ''' The rows in the DataSet's first table, which is there even when no row comes back.
    ''' </summary>
    Protected Function RunCommandDataSet(ByVal cmd As Object) As DataSet
        Dim ds As New DataSet
        Dim da As DbDataAdapter
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            da = New VistaDBDataAdapter(CType(Attach(cmd), VistaDBCommand))
        Else
            da = New OdbcDataAdapter(CType(Attach(cmd), OdbcCommand))
        End If
        Using da
            da.Fill(ds)
        End Using
        If ds.Tables.Count = 0 Then ds.Tables.Add()
        Return ds
    End Function

    Protected Function RunCommandNonQuery(ByVal cmd As Object) As Integer
        Using dbCmd As DbCommand = Attach(cmd)
            Return dbCmd.ExecuteNonQuery()
        End Using
    End Function

    Protected Function RunCommandScalar(ByVal cmd As Object) As Object
        Using dbCmd As DbCommand = Attach(cmd)
            Return dbCmd.ExecuteScalar()
        End Using
    End Function

    Private Function NewCommand(ByVal sCmd As String) As DbCommand
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then
            Return New VistaDBCommand(sCmd)
        Else
            Return New OdbcCommand(sCmd)
        End If
    End Function

    Private Function Marker(ByVal sName As String) As String
        If (m_conn.DbEngine = DBEngine.SQL_CE) Then Return "@" & sName
        Return "?"
    End Function

    Private Shared Sub AddParameter(ByVal cmd As DbCommand, ByVal sName As String, ByVal field As DaemonDataField)
        Dim p As DbParameter = cmd.CreateParameter()
        p.ParameterName = "@" & sName
        Select Case field.Type
            Case eDaemonDataFieldType.column_Integer
                p.DbType = DbType.Int32
            Case eDaemonDataFieldType.DaemonDataTypeSmallInt
                p.DbType = DbType.Int16
            Case eDaemonDataFieldType.column_LargeInt
                p.DbType = DbType.Int64
            Case eDaemonDataFieldType.column_Single
                p.DbType = DbType.Single
            Case eDaemonDataFieldType.column_DateTime
                p.DbType = DbType.DateTime
            Case eDaemonDataFieldType.Bool
                p.DbType = DbType.Boolean
            Case Else
                p.DbType = DbType.String
        End Select
        p.Value = If(field.Value Is Nothing, DBNull.Value, field.Value)
        cmd.Parameters.Add(p)
    End Sub

    ''' <summary>
    ''' Inserts the record's fields as a new row of sTable and returns the number of rows added.
    ''' </summary>
    Protected Function AddNew(ByVal record As DaemonDataRecord, ByVal sTable As String) As Integer
        Dim cmd As DbCommand = NewCommand("")
        Dim sbCols As New StringBuilder
        Dim sbValues As New StringBuilder
        For Each sName As String In record.FieldNames
            If sbCols.Length > 0 Then
                sbCols.Append(", ")
                sbValues.Append(", ")
            End If
            sbCols.Append(sName)
            sbValues.Append(Marker(sName))
            AddParameter(cmd, sName, record.Field(sName))
        Next
        cmd.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", sTable, sbCols, sbValues)
        Return RunCommandNonQuery(cmd)
    End Function

    ''' <summary>
    ''' Writes the record's fields to the row of sTable whose sKeyField equals the record's, and
    ''' returns the number of rows changed.
    ''' </summary>
    Protected Function Update(ByVal record As DaemonDataRecord, ByVal sTable As String, ByVal sKeyField As String) As Integer
        Dim cmd As DbCommand = NewCommand("")
        Dim sbSet As New StringBuilder
        For Each sName As String In record.FieldNames
            If String.Compare(sName, sKeyField, True) <> 0 Then
                If sbSet.Length > 0 Then sbSet.Append(", ")
                sbSet.AppendFormat("{0} = {1}", sName, Marker(sName))
                AddParameter(cmd, sName, record.Field(sName))
            End If
        Next
        AddParameter(cmd, sKeyField, record(sKeyField))
        cmd.CommandText = String.Format("UPDATE {0} SET {1} WHERE {2} = {3}", sTable, sbSet, sKeyField, Marker(sKeyField))
        Return RunCommandNonQuery(cmd)
    End Function

End Class
