Option Strict Off
Option Explicit On

Namespace Global.DataAccess

''' <summary>
''' Reads and writes the Sheet1 table (the contacts) of the contacts database for RecordSet.
''' </summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.ComponentModel.DataObjectAttribute(true),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
Public Class VistaDbTableAdapter
    Inherits Global.System.ComponentModel.Component

    Private WithEvents _adapter As Global.VistaDB.Provider.VistaDBDataAdapter

    Private _connection As Global.VistaDB.Provider.VistaDBConnection

    Private _transaction As Global.VistaDB.Provider.VistaDBTransaction

    Private _commandCollection() As Global.VistaDB.Provider.VistaDBCommand

    Private _clearBeforeFill As Boolean

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        Me.ClearBeforeFill = true
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Friend ReadOnly Property Adapter() As Global.VistaDB.Provider.VistaDBDataAdapter
        Get
            If (Me._adapter Is Nothing) Then
                Me.InitAdapter
            End If
            Return Me._adapter
        End Get
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Property Connection() As Global.VistaDB.Provider.VistaDBConnection
        Get
            If (Me._connection Is Nothing) Then
                Me.InitConnection
            End If
            Return Me._connection
        End Get
        Set
            Me._connection = value
            Dim i As Integer = 0
            Do While (i < Me.CommandCollection.Length)
                Me.CommandCollection(i).Connection = value
                i = (i + 1)
            Loop
        End Set
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Property Transaction() As Global.VistaDB.Provider.VistaDBTransaction
        Get
            Return Me._transaction
        End Get
        Set
            Me._transaction = value
            Dim i As Integer = 0
            Do While (i < Me.CommandCollection.Length)
                Me.CommandCollection(i).Transaction = Me._transaction
                i = (i + 1)
            Loop
        End Set
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected ReadOnly Property CommandCollection() As Global.VistaDB.Provider.VistaDBCommand()
        Get
            If (Me._commandCollection Is Nothing) Then
                Me.InitCommandCollection
            End If
            Return Me._commandCollection
        End Get
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Property ClearBeforeFill() As Boolean
        Get
            Return Me._clearBeforeFill
        End Get
        Set
            Me._clearBeforeFill = value
        End Set
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitAdapter()
        Me._adapter = New Global.VistaDB.Provider.VistaDBDataAdapter
        Dim tableMapping As Global.System.Data.Common.DataTableMapping = New Global.System.Data.Common.DataTableMapping
        tableMapping.SourceTable = "Table"
        tableMapping.DataSetTable = "Sheet1"
        tableMapping.ColumnMappings.Add("RecordNumber", "RecordNumber")
        tableMapping.ColumnMappings.Add("FirstName", "FirstName")
        tableMapping.ColumnMappings.Add("LastName", "LastName")
        tableMapping.ColumnMappings.Add("Title", "Title")
        tableMapping.ColumnMappings.Add("DateOfBirth", "DateOfBirth")
        Me._adapter.TableMappings.Add(tableMapping)
        Me._adapter.SelectCommand = Me.CommandCollection(0)
        Me._adapter.DeleteCommand = Me.CommandCollection(1)
        Me._adapter.InsertCommand = Me.CommandCollection(2)
        Me._adapter.UpdateCommand = Me.CommandCollection(3)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitConnection()
        Me._connection = New Global.VistaDB.Provider.VistaDBConnection
        Me._connection.ConnectionString = Global.App.My.MySettings.Default.ConnectionString
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function NewParameter(ByVal name As String, ByVal type As Global.System.Data.DbType, ByVal version As Global.System.Data.DataRowVersion) As Global.VistaDB.Provider.VistaDBParameter
        Dim param As Global.VistaDB.Provider.VistaDBParameter = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@" & If(version = Global.System.Data.DataRowVersion.Original, "Original_", "") & name
        param.DbType = type
        param.SourceColumn = name
        param.SourceVersion = version
        param.IsNullable = (name <> "RecordNumber")
        Return param
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitCommandCollection()
        Me._commandCollection = New Global.VistaDB.Provider.VistaDBCommand(3) {}
        Dim current As Global.System.Data.DataRowVersion = Global.System.Data.DataRowVersion.Current
        Dim texts() As String = New String() { _
            "SELECT RecordNumber, FirstName, LastName, Title, DateOfBirth FROM Sheet1", _
            "DELETE FROM Sheet1 WHERE (RecordNumber = @Original_RecordNumber)", _
            "INSERT INTO Sheet1 (FirstName, LastName, Title, DateOfBirth) VALUES (@FirstName, @LastName, @Title, @DateOfBirth); SELECT RecordNumber, FirstName, LastName, Title, DateOfBirth FROM Sheet1 WHERE (RecordNumber = last_insert_rowid())", _
            "UPDATE Sheet1 SET FirstName = @FirstName, LastName = @LastName, Title = @Title, DateOfBirth = @DateOfBirth WHERE (RecordNumber = @Original_RecordNumber)"}
        Dim i As Integer
        For i = 0 To 3
            Me._commandCollection(i) = New Global.VistaDB.Provider.VistaDBCommand
            Me._commandCollection(i).Connection = Me.Connection
            Me._commandCollection(i).CommandText = texts(i)
            Me._commandCollection(i).CommandType = Global.System.Data.CommandType.Text
        Next
        ' a new row takes the record number the database gives it
        Me._commandCollection(2).UpdatedRowSource = Global.System.Data.UpdateRowSource.FirstReturnedRecord
        For i = 2 To 3
            Me._commandCollection(i).Parameters.Add(Me.NewParameter("FirstName", Global.System.Data.DbType.String, current))
            Me._commandCollection(i).Parameters.Add(Me.NewParameter("LastName", Global.System.Data.DbType.String, current))
            Me._commandCollection(i).Parameters.Add(Me.NewParameter("Title", Global.System.Data.DbType.String, current))
            Me._commandCollection(i).Parameters.Add(Me.NewParameter("DateOfBirth", Global.System.Data.DbType.DateTime, current))
        Next
        Me._commandCollection(1).Parameters.Add(Me.NewParameter("RecordNumber", Global.System.Data.DbType.Int32, Global.System.Data.DataRowVersion.Original))
        Me._commandCollection(3).Parameters.Add(Me.NewParameter("RecordNumber", Global.System.Data.DbType.Int32, Global.System.Data.DataRowVersion.Original))
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, true)>  _
    Public Overloads Overridable Function Fill(ByVal dataTable As Global.App.About.RecordSet.Sheet1DataTable) As Integer
        Me.Adapter.SelectCommand = Me.CommandCollection(0)
        If (Me.ClearBeforeFill = true) Then
            dataTable.Clear
        End If
        Return Me.Adapter.Fill(dataTable)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.[Select], true)>  _
    Public Overloads Overridable Function GetData() As Global.App.About.RecordSet.Sheet1DataTable
        Me.Adapter.SelectCommand = Me.CommandCollection(0)
        Dim dataTable As Global.App.About.RecordSet.Sheet1DataTable = New Global.App.About.RecordSet.Sheet1DataTable
        Me.Adapter.Fill(dataTable)
        Return dataTable
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overloads Overridable Function Update(ByVal dataTable As Global.App.About.RecordSet.Sheet1DataTable) As Integer
        Return Me.Adapter.Update(dataTable)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overloads Overridable Function Update(ByVal dataSet As Global.App.About.RecordSet) As Integer
        Return Me.Adapter.Update(dataSet, "Sheet1")
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overloads Overridable Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
        Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overloads Overridable Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
        Return Me.Adapter.Update(dataRows)
    End Function

    ' Runs one of the commands with the given values, opening the connection for it when it is closed.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function Execute(ByVal command As Global.VistaDB.Provider.VistaDBCommand, ByVal ParamArray values() As Object) As Integer
        Dim i As Integer
        For i = 0 To values.Length - 1
            command.Parameters(i).Value = If(values(i) Is Nothing, Global.System.DBNull.Value, values(i))
        Next
        Dim previousConnectionState As Global.System.Data.ConnectionState = command.Connection.State
        If ((command.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then
            command.Connection.Open
        End If
        Try
            Return command.ExecuteNonQuery
        Finally
            If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                command.Connection.Close
            End If
        End Try
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Delete, true)>  _
    Public Overloads Overridable Function Delete(ByVal Original_RecordNumber As Integer) As Integer
        Return Me.Execute(Me.CommandCollection(1), Original_RecordNumber)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Insert, true)>  _
    Public Overloads Overridable Function Insert(ByVal FirstName As String, ByVal LastName As String, ByVal Title As String, ByVal DateOfBirth As Global.System.Nullable(Of Date)) As Integer
        Return Me.Execute(Me.CommandCollection(2), FirstName, LastName, Title, If(DateOfBirth.HasValue, CObj(DateOfBirth.Value), Nothing))
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Update, true)>  _
    Public Overloads Overridable Function Update(ByVal FirstName As String, ByVal LastName As String, ByVal Title As String, ByVal DateOfBirth As Global.System.Nullable(Of Date), ByVal Original_RecordNumber As Integer) As Integer
        Return Me.Execute(Me.CommandCollection(3), FirstName, LastName, Title, If(DateOfBirth.HasValue, CObj(DateOfBirth.Value), Nothing), Original_RecordNumber)
    End Function
End Class

''' <summary>
''' Saves all changes of a RecordSet in one transaction: updated rows, then new rows, then deleted rows.
''' </summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class TableAdapterManager
    Inherits Global.System.ComponentModel.Component

    Private _vistaDbTableAdapter As VistaDbTableAdapter

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Property VistaDbTableAdapter() As VistaDbTableAdapter
        Get
            Return Me._vistaDbTableAdapter
        End Get
        Set
            Me._vistaDbTableAdapter = value
        End Set
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overridable Function UpdateAll(ByVal dataSet As Global.App.About.RecordSet) As Integer
        If (dataSet Is Nothing) Then
            Throw New Global.System.ArgumentNullException("dataSet")
        End If
        If (Me._vistaDbTableAdapter Is Nothing) Then
            Throw New Global.System.ArgumentException("TableAdapterManager contains no VistaDbTableAdapter.")
        End If
        If (dataSet.HasChanges = false) Then
            Return 0
        End If
        Dim workConnection As Global.VistaDB.Provider.VistaDBConnection = Me._vistaDbTableAdapter.Connection
        Dim workConnOpened As Boolean = false
        If ((workConnection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then
            workConnection.Open
            workConnOpened = true
        End If
        Dim workTransaction As Global.VistaDB.Provider.VistaDBTransaction = CType(workConnection.BeginTransaction, Global.VistaDB.Provider.VistaDBTransaction)
        Dim result As Integer = 0
        Try
            Me._vistaDbTableAdapter.Transaction = workTransaction
            Dim table As Global.App.About.RecordSet.Sheet1DataTable = dataSet.Sheet1
            Dim state As Global.System.Data.DataRowState
            For Each state In New Global.System.Data.DataRowState() {Global.System.Data.DataRowState.Modified, Global.System.Data.DataRowState.Added, Global.System.Data.DataRowState.Deleted}
                Dim rows() As Global.System.Data.DataRow = table.Select(Nothing, Nothing, If(state = Global.System.Data.DataRowState.Deleted, Global.System.Data.DataViewRowState.Deleted, If(state = Global.System.Data.DataRowState.Added, Global.System.Data.DataViewRowState.Added, Global.System.Data.DataViewRowState.ModifiedCurrent)))
                If (rows.Length > 0) Then
                    result = (result + Me._vistaDbTableAdapter.Update(rows))
                End If
            Next
            workTransaction.Commit
        Catch
            workTransaction.Rollback
            Throw
        Finally
            Me._vistaDbTableAdapter.Transaction = Nothing
            If workConnOpened Then
                workConnection.Close
            End If
        End Try
        Return result
    End Function
End Class
End Namespace
