Namespace Data
<Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.DesignerAttribute("Microsoft.VSDesigner.DataSource.Design.TableAdapterDesigner, Microsoft.VSDesigner, Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.ComponentModel.DataObjectAttribute(true)>  _
Public Class RecordTableAdapter
    Inherits Global.System.ComponentModel.Component
    
    Private WithEvents _adapter As Global.VistaDB.Provider.VistaDBDataAdapter
    
    Private _connection As Global.VistaDB.Provider.VistaDBConnection
    
    Private _transaction As Global.VistaDB.Provider.VistaDBTransaction
    
    Private _commandCollection() As Global.VistaDB.Provider.VistaDBCommand
    
    Private _clearBeforeFill As Boolean
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.ClearBeforeFill = true
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Friend ReadOnly Property DataAdapter() As Global.VistaDB.Provider.VistaDBDataAdapter
        Get
            If (Me._adapter Is Nothing) Then
                Me.InitAdapter
            End If
            Return Me._adapter
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Friend Property Connection() As Global.VistaDB.Provider.VistaDBConnection
        Get
            If (Me._connection Is Nothing) Then
                Me.InitConnection
            End If
            Return Me._connection
        End Get
        Set
            Me._connection = value
            If (Not (Me.DataAdapter.SelectCommand) Is Nothing) Then
                Me.DataAdapter.SelectCommand.Connection = value
            End If
            Dim i As Integer = 0
            Do While (i < Me.CommandCollection.Length)
                If (Not (Me.CommandCollection(i)) Is Nothing) Then
                    Me.CommandCollection(i).Connection = value
                End If
                i = (i + 1)
            Loop
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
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
            If ((Not (Me.DataAdapter) Is Nothing)  _
                        AndAlso (Not (Me.DataAdapter.SelectCommand) Is Nothing)) Then
                Me.DataAdapter.SelectCommand.Transaction = Me._transaction
            End If
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected ReadOnly Property CommandCollection() As Global.VistaDB.Provider.VistaDBCommand()
        Get
            If (Me._commandCollection Is Nothing) Then
                Me.InitCommandCollection
            End If
            Return Me._commandCollection
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Property ClearBeforeFill() As Boolean
        Get
            Return Me._clearBeforeFill
        End Get
        Set
            Me._clearBeforeFill = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub InitAdapter()
        Me._adapter = New Global.VistaDB.Provider.VistaDBDataAdapter
        Dim tableMapping As Global.System.Data.Common.DataTableMapping = New Global.System.Data.Common.DataTableMapping
        tableMapping.SourceTable = "EmailAttachments"
        tableMapping.DataSetTable = "EmailAttachments"
        tableMapping.ColumnMappings.Add("ID", "ID")
        tableMapping.ColumnMappings.Add("EmailID", "EmailID")
        tableMapping.ColumnMappings.Add("FileName", "FileName")
        tableMapping.ColumnMappings.Add("AttachmentID", "AttachmentID")
        Me._adapter.TableMappings.Add(tableMapping)
        Me._adapter.DeleteCommand = Me.CommandCollection(1)
        Me._adapter.InsertCommand = Me.CommandCollection(2)
        Me._adapter.UpdateCommand = Me.CommandCollection(3)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub InitConnection()
        Me._connection = New Global.VistaDB.Provider.VistaDBConnection
        Me._connection.ConnectionString = Global.App.My.MySettings.Default.ConnectionString3
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub InitCommandCollection()
        Me._commandCollection = New Global.VistaDB.Provider.VistaDBCommand(3) {}
        Dim param As Global.VistaDB.Provider.VistaDBParameter
        
        Me._commandCollection(0) = New Global.VistaDB.Provider.VistaDBCommand
        Me._commandCollection(0).Connection = Me.Connection
        Me._commandCollection(0).CommandText = "SELECT ID, EmailID, FileName, AttachmentID FROM EmailAttachments"
        Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        
        Me._commandCollection(1) = New Global.VistaDB.Provider.VistaDBCommand
        Me._commandCollection(1).Connection = Me.Connection
        Me._commandCollection(1).CommandText = "DELETE FROM EmailAttachments WHERE (ID = @Original_ID) AND (EmailID = @Original_EmailID) AND (FileName = @Original_FileName)"
        Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@Original_ID"
        param.DbType = Global.System.Data.DbType.Int32
        param.SourceColumn = "ID"
        param.SourceVersion = Global.System.Data.DataRowVersion.Original
        Me._commandCollection(1).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@Original_EmailID"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "EmailID"
        param.SourceVersion = Global.System.Data.DataRowVersion.Original
        Me._commandCollection(1).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@Original_FileName"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "FileName"
        param.SourceVersion = Global.System.Data.DataRowVersion.Original
        Me._commandCollection(1).Parameters.Add(param)
        
        Me._commandCollection(2) = New Global.VistaDB.Provider.VistaDBCommand
        Me._commandCollection(2).Connection = Me.Connection
        Me._commandCollection(2).CommandText = "INSERT INTO EmailAttachments (EmailID, FileName, AttachmentID) VALUES (@EmailID, @FileName, @AttachmentID)"
        Me._commandCollection(2).CommandType = Global.System.Data.CommandType.Text
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@EmailID"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "EmailID"
        Me._commandCollection(2).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@FileName"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "FileName"
        Me._commandCollection(2).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@AttachmentID"
        param.SourceColumn = "AttachmentID"
        param.IsNullable = true
        Me._commandCollection(2).Parameters.Add(param)
        
        Me._commandCollection(3) = New Global.VistaDB.Provider.VistaDBCommand
        Me._commandCollection(3).Connection = Me.Connection
        Me._commandCollection(3).CommandText = "UPDATE EmailAttachments SET EmailID = @EmailID, FileName = @FileName, AttachmentID = @AttachmentID WHERE (ID = @Original_ID) AND (EmailID = @Original_EmailID) AND (FileName = @Original_FileName)"
        Me._commandCollection(3).CommandType = Global.System.Data.CommandType.Text
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@EmailID"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "EmailID"
        Me._commandCollection(3).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@FileName"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "FileName"
        Me._commandCollection(3).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@AttachmentID"
        param.SourceColumn = "AttachmentID"
        param.IsNullable = true
        Me._commandCollection(3).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@Original_ID"
        param.DbType = Global.System.Data.DbType.Int32
        param.SourceColumn = "ID"
        param.SourceVersion = Global.System.Data.DataRowVersion.Original
        Me._commandCollection(3).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@Original_EmailID"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "EmailID"
        param.SourceVersion = Global.System.Data.DataRowVersion.Original
        Me._commandCollection(3).Parameters.Add(param)
        param = New Global.VistaDB.Provider.VistaDBParameter
        param.ParameterName = "@Original_FileName"
        param.DbType = Global.System.Data.DbType.String
        param.SourceColumn = "FileName"
        param.SourceVersion = Global.System.Data.DataRowVersion.Original
        Me._commandCollection(3).Parameters.Add(param)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, true)>  _
    Public Overloads Overridable Function Fill(ByVal dataTable As Global.App.About.EventDataSet.RecordTable) As Integer
        Me.DataAdapter.SelectCommand = Me.CommandCollection(0)
        If (Me.ClearBeforeFill = true) Then
            dataTable.Clear
        End If
        Return Me.DataAdapter.Fill(dataTable)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.[Select], true)>  _
    Public Overloads Overridable Function GetData() As Global.App.About.EventDataSet.RecordTable
        Me.DataAdapter.SelectCommand = Me.CommandCollection(0)
        Dim dataTable As Global.App.About.EventDataSet.RecordTable = New Global.App.About.EventDataSet.RecordTable
        Me.DataAdapter.Fill(dataTable)
        Return dataTable
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Overloads Overridable Function Update(ByVal dataTable As Global.App.About.EventDataSet.RecordTable) As Integer
        Return Me.DataAdapter.Update(dataTable)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Overloads Overridable Function Update(ByVal dataSet As Global.App.About.EventDataSet) As Integer
        Return Me.DataAdapter.Update(dataSet, "EmailAttachments")
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Overloads Overridable Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
        Return Me.DataAdapter.Update(New Global.System.Data.DataRow() {dataRow})
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Overloads Overridable Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
        Return Me.DataAdapter.Update(dataRows)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Delete, true)>  _
    Public Overloads Overridable Function Delete(ByVal Original_ID As Integer, ByVal Original_EmailID As String, ByVal Original_FileName As String) As Integer
        Me.DataAdapter.DeleteCommand = Me.CommandCollection(1)
        Me.DataAdapter.DeleteCommand.Parameters(0).Value = Original_ID
        Me.DataAdapter.DeleteCommand.Parameters(1).Value = Original_EmailID
        Me.DataAdapter.DeleteCommand.Parameters(2).Value = Original_FileName
        Dim previousConnectionState As Global.System.Data.ConnectionState = Me.DataAdapter.DeleteCommand.Connection.State
        If ((Me.DataAdapter.DeleteCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                    <> Global.System.Data.ConnectionState.Open) Then
            Me.DataAdapter.DeleteCommand.Connection.Open
        End If
        Try 
            Return Me.DataAdapter.DeleteCommand.ExecuteNonQuery
        Finally
            If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                Me.DataAdapter.DeleteCommand.Connection.Close
            End If
        End Try
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Insert, true)>  _
    Public Overloads Overridable Function Insert(ByVal EmailID As String, ByVal FileName As String, ByVal AttachmentID As Object) As Integer
        Me.DataAdapter.InsertCommand = Me.CommandCollection(2)
        Me.DataAdapter.InsertCommand.Parameters(0).Value = EmailID
        Me.DataAdapter.InsertCommand.Parameters(1).Value = FileName
        If (AttachmentID Is Nothing) Then
            Me.DataAdapter.InsertCommand.Parameters(2).Value = Global.System.DBNull.Value
        Else
            Me.DataAdapter.InsertCommand.Parameters(2).Value = AttachmentID
        End If
        Dim previousConnectionState As Global.System.Data.ConnectionState = Me.DataAdapter.InsertCommand.Connection.State
        If ((Me.DataAdapter.InsertCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                    <> Global.System.Data.ConnectionState.Open) Then
            Me.DataAdapter.InsertCommand.Connection.Open
        End If
        Try 
            Return Me.DataAdapter.InsertCommand.ExecuteNonQuery
        Finally
            If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                Me.DataAdapter.InsertCommand.Connection.Close
            End If
        End Try
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
     Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Update, true)>  _
    Public Overloads Overridable Function Update(ByVal EmailID As String, ByVal FileName As String, ByVal AttachmentID As Object, ByVal Original_ID As Integer, ByVal Original_EmailID As String, ByVal Original_FileName As String) As Integer
        Me.DataAdapter.UpdateCommand = Me.CommandCollection(3)
        Me.DataAdapter.UpdateCommand.Parameters(0).Value = EmailID
        Me.DataAdapter.UpdateCommand.Parameters(1).Value = FileName
        If (AttachmentID Is Nothing) Then
            Me.DataAdapter.UpdateCommand.Parameters(2).Value = Global.System.DBNull.Value
        Else
            Me.DataAdapter.UpdateCommand.Parameters(2).Value = AttachmentID
        End If
        Me.DataAdapter.UpdateCommand.Parameters(3).Value = Original_ID
        Me.DataAdapter.UpdateCommand.Parameters(4).Value = Original_EmailID
        Me.DataAdapter.UpdateCommand.Parameters(5).Value = Original_FileName
        Dim previousConnectionState As Global.System.Data.ConnectionState = Me.DataAdapter.UpdateCommand.Connection.State
        If ((Me.DataAdapter.UpdateCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                    <> Global.System.Data.ConnectionState.Open) Then
            Me.DataAdapter.UpdateCommand.Connection.Open
        End If
        Try 
            Return Me.DataAdapter.UpdateCommand.ExecuteNonQuery
        Finally
            If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                Me.DataAdapter.UpdateCommand.Connection.Close
            End If
        End Try
    End Function
End Class
End Namespace
