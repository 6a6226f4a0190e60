Option Strict Off
Option Explicit On

Namespace Data

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
     Global.System.ComponentModel.ToolboxItem(true),  _
     Global.System.ComponentModel.DataObjectAttribute(true),  _
     Global.System.ComponentModel.DesignerAttribute("Microsoft.VSDesigner.DataSource.Design.TableAdapterDesigner, Microsoft.VSDesigner"& _ 
        ", Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Class EventTableAdapter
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
        Protected Friend ReadOnly Property Adapter() As Global.VistaDB.Provider.VistaDBDataAdapter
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
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then
                    Me.Adapter.InsertCommand.Connection = value
                End If
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then
                    Me.Adapter.DeleteCommand.Connection = value
                End If
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then
                    Me.Adapter.UpdateCommand.Connection = value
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
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "AppointmentsResources"
            tableMapping.ColumnMappings.Add("firstValue", "firstValue")
            tableMapping.ColumnMappings.Add("secondValue", "secondValue")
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
            Me._commandCollection(0).CommandText = "SELECT firstValue, secondValue FROM AppointmentsResources"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1) = New Global.VistaDB.Provider.VistaDBCommand
            Me._commandCollection(1).Connection = Me.Connection
            Me._commandCollection(1).CommandText = "DELETE FROM AppointmentsResources WHERE (firstValue = @Original_firstValue) AND (secondValue = @Original_secondValue)"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_firstValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "firstValue"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_secondValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "secondValue"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(1).Parameters.Add(param)
            Me._commandCollection(2) = New Global.VistaDB.Provider.VistaDBCommand
            Me._commandCollection(2).Connection = Me.Connection
            Me._commandCollection(2).CommandText = "INSERT INTO AppointmentsResources (firstValue, secondValue) VALUES (@firstValue, @secondValue)"
            Me._commandCollection(2).CommandType = Global.System.Data.CommandType.Text
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@firstValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "firstValue"
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@secondValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "secondValue"
            Me._commandCollection(2).Parameters.Add(param)
            Me._commandCollection(3) = New Global.VistaDB.Provider.VistaDBCommand
            Me._commandCollection(3).Connection = Me.Connection
            Me._commandCollection(3).CommandText = "UPDATE AppointmentsResources SET firstValue = @firstValue, secondValue = @secondValue WHERE (firstValue = @Original_firstValue) AND (secondValue = @Original_secondValue)"
            Me._commandCollection(3).CommandType = Global.System.Data.CommandType.Text
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@firstValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "firstValue"
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@secondValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "secondValue"
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_firstValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "firstValue"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_secondValue"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "secondValue"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(3).Parameters.Add(param)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, true)>  _
        Public Overridable Function Fill(ByVal dataTable As Global.App.About.EventDataSet.EventTable) As Integer
            Me.Adapter.SelectCommand = Me.CommandCollection(0)
            If (Me.ClearBeforeFill = true) Then
                dataTable.Clear
            End If
            Return Me.Adapter.Fill(dataTable)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.[Select], true)>  _
        Public Overridable Function GetData() As Global.App.About.EventDataSet.EventTable
            Me.Adapter.SelectCommand = Me.CommandCollection(0)
            Dim dataTable As Global.App.About.EventDataSet.EventTable = New Global.App.About.EventDataSet.EventTable
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataTable As Global.App.About.EventDataSet.EventTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataSet As Global.App.About.EventDataSet) As Integer
            Return Me.Adapter.Update(dataSet, "AppointmentsResources")
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(dataRows)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Delete, true)>  _
        Public Overloads Overridable Function Delete(ByVal Original_firstValue As Integer, ByVal Original_secondValue As Integer) As Integer
            Me.Adapter.DeleteCommand = Me.CommandCollection(1)
            Me.Adapter.DeleteCommand.Parameters(0).Value = Original_firstValue
            Me.Adapter.DeleteCommand.Parameters(1).Value = Original_secondValue
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.DeleteCommand.Connection.State
            If ((Me.Adapter.DeleteCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.DeleteCommand.Connection.Open
            End If
            Try 
                Return Me.Adapter.DeleteCommand.ExecuteNonQuery
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.DeleteCommand.Connection.Close
                End If
            End Try
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Insert, true)>  _
        Public Overloads Overridable Function Insert(ByVal firstValue As Integer, ByVal secondValue As Integer) As Integer
            Me.Adapter.InsertCommand = Me.CommandCollection(2)
            Me.Adapter.InsertCommand.Parameters(0).Value = firstValue
            Me.Adapter.InsertCommand.Parameters(1).Value = secondValue
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.InsertCommand.Connection.State
            If ((Me.Adapter.InsertCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.InsertCommand.Connection.Open
            End If
            Try 
                Return Me.Adapter.InsertCommand.ExecuteNonQuery
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.InsertCommand.Connection.Close
                End If
            End Try
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Update, true)>  _
        Public Overloads Overridable Function Update(ByVal firstValue As Integer, ByVal secondValue As Integer, ByVal Original_firstValue As Integer, ByVal Original_secondValue As Integer) As Integer
            Me.Adapter.UpdateCommand = Me.CommandCollection(3)
            Me.Adapter.UpdateCommand.Parameters(0).Value = firstValue
            Me.Adapter.UpdateCommand.Parameters(1).Value = secondValue
            Me.Adapter.UpdateCommand.Parameters(2).Value = Original_firstValue
            Me.Adapter.UpdateCommand.Parameters(3).Value = Original_secondValue
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.UpdateCommand.Connection.State
            If ((Me.Adapter.UpdateCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.UpdateCommand.Connection.Open
            End If
            Try 
                Return Me.Adapter.UpdateCommand.ExecuteNonQuery
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.UpdateCommand.Connection.Close
                End If
            End Try
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Update, true)>  _
        Public Overloads Overridable Function Update(ByVal firstValue As Integer, ByVal secondValue As Integer) As Integer
            Return Me.Update(firstValue, secondValue, firstValue, secondValue)
        End Function
        
        Friend Shared Function IsSupported() As Boolean
            Return True
        End Function
        
        Friend Shared Function IsEnabled() As Boolean
            Return True
        End Function
    End Class
    
    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
     Global.System.ComponentModel.ToolboxItem(true),  _
     Global.System.ComponentModel.DataObjectAttribute(true),  _
     Global.System.ComponentModel.DesignerAttribute("Microsoft.VSDesigner.DataSource.Design.TableAdapterDesigner, Microsoft.VSDesigner"& _ 
        ", Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Class EventStatusTableAdapter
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
        Protected Friend ReadOnly Property Adapter() As Global.VistaDB.Provider.VistaDBDataAdapter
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
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then
                    Me.Adapter.InsertCommand.Connection = value
                End If
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then
                    Me.Adapter.DeleteCommand.Connection = value
                End If
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then
                    Me.Adapter.UpdateCommand.Connection = value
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
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "Appointments"
            tableMapping.ColumnMappings.Add("ID", "ID")
            tableMapping.ColumnMappings.Add("firstText", "firstText")
            tableMapping.ColumnMappings.Add("startDate", "startDate")
            tableMapping.ColumnMappings.Add("endDate", "endDate")
            tableMapping.ColumnMappings.Add("secondText", "secondText")
            tableMapping.ColumnMappings.Add("MasterEventID", "MasterEventID")
            tableMapping.ColumnMappings.Add("thirdText", "thirdText")
            tableMapping.ColumnMappings.Add("fourthText", "fourthText")
            tableMapping.ColumnMappings.Add("BackgroundID", "BackgroundID")
            tableMapping.ColumnMappings.Add("StatusID", "StatusID")
            tableMapping.ColumnMappings.Add("ParentID", "ParentID")
            tableMapping.ColumnMappings.Add("fifthText", "fifthText")
            tableMapping.ColumnMappings.Add("flag", "flag")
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
            Me._commandCollection(0).CommandText = "SELECT ID, firstText, startDate, endDate, secondText, MasterEventID, thirdText, fourthText, BackgroundID, StatusID, ParentID, fifthText, flag FROM Appointments"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1) = New Global.VistaDB.Provider.VistaDBCommand
            Me._commandCollection(1).Connection = Me.Connection
            Me._commandCollection(1).CommandText = "DELETE FROM Appointments WHERE (ID = @Original_ID) AND (firstText IS @Original_firstText) AND (startDate IS @Original_startDate) AND (endDate IS @Original_endDate) AND (secondText IS @Original_secondText) AND (MasterEventID IS @Original_MasterEventID) AND (thirdText IS @Original_thirdText) AND (fourthText IS @Original_fourthText) AND (BackgroundID IS @Original_BackgroundID) AND (StatusID IS @Original_StatusID) AND (ParentID IS @Original_ParentID) AND (fifthText IS @Original_fifthText) AND (flag IS @Original_flag)"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_ID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "ID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_firstText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "firstText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_startDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "startDate"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_endDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "endDate"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_secondText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "secondText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_MasterEventID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "MasterEventID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_thirdText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "thirdText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_fourthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fourthText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_BackgroundID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "BackgroundID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_StatusID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "StatusID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_ParentID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "ParentID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_fifthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fifthText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(1).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_flag"
            param.DbType = Global.System.Data.DbType.Boolean
            param.SourceColumn = "flag"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(1).Parameters.Add(param)
            Me._commandCollection(2) = New Global.VistaDB.Provider.VistaDBCommand
            Me._commandCollection(2).Connection = Me.Connection
            Me._commandCollection(2).CommandText = "INSERT INTO Appointments (firstText, startDate, endDate, secondText, MasterEventID, thirdText, fourthText, BackgroundID, StatusID, ParentID, fifthText, flag) VALUES (@firstText, @startDate, @endDate, @secondText, @MasterEventID, @thirdText, @fourthText, @BackgroundID, @StatusID, @ParentID, @fifthText, @flag); SELECT ID, firstText, startDate, endDate, secondText, MasterEventID, thirdText, fourthText, BackgroundID, StatusID, ParentID, fifthText, flag FROM Appointments WHERE (ID = last_insert_rowid())"
            Me._commandCollection(2).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(2).UpdatedRowSource = Global.System.Data.UpdateRowSource.FirstReturnedRecord
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@firstText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "firstText"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@startDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "startDate"
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@endDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "endDate"
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@secondText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "secondText"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@MasterEventID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "MasterEventID"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@thirdText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "thirdText"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@fourthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fourthText"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@BackgroundID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "BackgroundID"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@StatusID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "StatusID"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@ParentID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "ParentID"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@fifthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fifthText"
            param.IsNullable = true
            Me._commandCollection(2).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@flag"
            param.DbType = Global.System.Data.DbType.Boolean
            param.SourceColumn = "flag"
            Me._commandCollection(2).Parameters.Add(param)
            Me._commandCollection(3) = New Global.VistaDB.Provider.VistaDBCommand
            Me._commandCollection(3).Connection = Me.Connection
            Me._commandCollection(3).CommandText = "UPDATE Appointments SET firstText = @firstText, startDate = @startDate, endDate = @endDate, secondText = @secondText, MasterEventID = @MasterEventID, thirdText = @thirdText, fourthText = @fourthText, BackgroundID = @BackgroundID, StatusID = @StatusID, ParentID = @ParentID, fifthText = @fifthText, flag = @flag WHERE (ID = @Original_ID) AND (firstText IS @Original_firstText) AND (startDate IS @Original_startDate) AND (endDate IS @Original_endDate) AND (secondText IS @Original_secondText) AND (MasterEventID IS @Original_MasterEventID) AND (thirdText IS @Original_thirdText) AND (fourthText IS @Original_fourthText) AND (BackgroundID IS @Original_BackgroundID) AND (StatusID IS @Original_StatusID) AND (ParentID IS @Original_ParentID) AND (fifthText IS @Original_fifthText) AND (flag IS @Original_flag)"
            Me._commandCollection(3).CommandType = Global.System.Data.CommandType.Text
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@firstText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "firstText"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@startDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "startDate"
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@endDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "endDate"
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@secondText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "secondText"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@MasterEventID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "MasterEventID"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@thirdText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "thirdText"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@fourthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fourthText"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@BackgroundID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "BackgroundID"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@StatusID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "StatusID"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@ParentID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "ParentID"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@fifthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fifthText"
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@flag"
            param.DbType = Global.System.Data.DbType.Boolean
            param.SourceColumn = "flag"
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_ID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "ID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_firstText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "firstText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_startDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "startDate"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_endDate"
            param.DbType = Global.System.Data.DbType.DateTime
            param.SourceColumn = "endDate"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_secondText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "secondText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_MasterEventID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "MasterEventID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_thirdText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "thirdText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_fourthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fourthText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_BackgroundID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "BackgroundID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_StatusID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "StatusID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_ParentID"
            param.DbType = Global.System.Data.DbType.Int32
            param.SourceColumn = "ParentID"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_fifthText"
            param.DbType = Global.System.Data.DbType.String
            param.SourceColumn = "fifthText"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            param.IsNullable = true
            Me._commandCollection(3).Parameters.Add(param)
            param = New Global.VistaDB.Provider.VistaDBParameter
            param.ParameterName = "@Original_flag"
            param.DbType = Global.System.Data.DbType.Boolean
            param.SourceColumn = "flag"
            param.SourceVersion = Global.System.Data.DataRowVersion.Original
            Me._commandCollection(3).Parameters.Add(param)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, true)>  _
        Public Overridable Function Fill(ByVal dataTable As Global.App.About.EventDataSet.EventStatusTable) As Integer
            Me.Adapter.SelectCommand = Me.CommandCollection(0)
            If (Me.ClearBeforeFill = true) Then
                dataTable.Clear
            End If
            Return Me.Adapter.Fill(dataTable)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.[Select], true)>  _
        Public Overridable Function GetData() As Global.App.About.EventDataSet.EventStatusTable
            Me.Adapter.SelectCommand = Me.CommandCollection(0)
            Dim dataTable As Global.App.About.EventDataSet.EventStatusTable = New Global.App.About.EventDataSet.EventStatusTable
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataTable As Global.App.About.EventDataSet.EventStatusTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataSet As Global.App.About.EventDataSet) As Integer
            Return Me.Adapter.Update(dataSet, "Appointments")
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
        Public Overloads Overridable Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(dataRows)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Delete, true)>  _
        Public Overloads Overridable Function Delete(ByVal Original_ID As Integer, ByVal Original_firstText As String, ByVal Original_startDate As Date, ByVal Original_endDate As Date, ByVal Original_secondText As String, ByVal Original_MasterEventID As Global.System.Nullable(Of Integer), ByVal Original_thirdText As String, ByVal Original_fourthText As String, ByVal Original_BackgroundID As Global.System.Nullable(Of Integer), ByVal Original_StatusID As Global.System.Nullable(Of Integer), ByVal Original_ParentID As Global.System.Nullable(Of Integer), ByVal Original_fifthText As String, ByVal Original_flag As Boolean) As Integer
            Me.Adapter.DeleteCommand = Me.CommandCollection(1)
            Me.Adapter.DeleteCommand.Parameters(0).Value = Original_ID
            If (Original_firstText Is Nothing) Then
                Me.Adapter.DeleteCommand.Parameters(1).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(1).Value = Original_firstText
            End If
            Me.Adapter.DeleteCommand.Parameters(2).Value = Original_startDate
            Me.Adapter.DeleteCommand.Parameters(3).Value = Original_endDate
            If (Original_secondText Is Nothing) Then
                Me.Adapter.DeleteCommand.Parameters(4).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(4).Value = Original_secondText
            End If
            If (Original_MasterEventID.HasValue = true) Then
                Me.Adapter.DeleteCommand.Parameters(5).Value = Original_MasterEventID.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(5).Value = Global.System.DBNull.Value
            End If
            If (Original_thirdText Is Nothing) Then
                Me.Adapter.DeleteCommand.Parameters(6).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(6).Value = Original_thirdText
            End If
            If (Original_fourthText Is Nothing) Then
                Me.Adapter.DeleteCommand.Parameters(7).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(7).Value = Original_fourthText
            End If
            If (Original_BackgroundID.HasValue = true) Then
                Me.Adapter.DeleteCommand.Parameters(8).Value = Original_BackgroundID.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(8).Value = Global.System.DBNull.Value
            End If
            If (Original_StatusID.HasValue = true) Then
                Me.Adapter.DeleteCommand.Parameters(9).Value = Original_StatusID.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(9).Value = Global.System.DBNull.Value
            End If
            If (Original_ParentID.HasValue = true) Then
                Me.Adapter.DeleteCommand.Parameters(10).Value = Original_ParentID.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(10).Value = Global.System.DBNull.Value
            End If
            If (Original_fifthText Is Nothing) Then
                Me.Adapter.DeleteCommand.Parameters(11).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.DeleteCommand.Parameters(11).Value = Original_fifthText
            End If
            Me.Adapter.DeleteCommand.Parameters(12).Value = Original_flag
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.DeleteCommand.Connection.State
            If ((Me.Adapter.DeleteCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.DeleteCommand.Connection.Open
            End If
            Try 
                Return Me.Adapter.DeleteCommand.ExecuteNonQuery
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.DeleteCommand.Connection.Close
                End If
            End Try
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Insert, true)>  _
        Public Overloads Overridable Function Insert(ByVal firstText As String, ByVal startDate As Date, ByVal endDate As Date, ByVal secondText As String, ByVal MasterEventID As Global.System.Nullable(Of Integer), ByVal thirdText As String, ByVal fourthText As String, ByVal BackgroundID As Global.System.Nullable(Of Integer), ByVal StatusID As Global.System.Nullable(Of Integer), ByVal ParentID As Global.System.Nullable(Of Integer), ByVal fifthText As String, ByVal flag As Boolean) As Integer
            Me.Adapter.InsertCommand = Me.CommandCollection(2)
            If (firstText Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(0).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(0).Value = firstText
            End If
            Me.Adapter.InsertCommand.Parameters(1).Value = startDate
            Me.Adapter.InsertCommand.Parameters(2).Value = endDate
            If (secondText Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(3).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(3).Value = secondText
            End If
            If (MasterEventID.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(4).Value = MasterEventID.Value
            Else
                Me.Adapter.InsertCommand.Parameters(4).Value = Global.System.DBNull.Value
            End If
            If (thirdText Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(5).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(5).Value = thirdText
            End If
            If (fourthText Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(6).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(6).Value = fourthText
            End If
            If (BackgroundID.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(7).Value = BackgroundID.Value
            Else
                Me.Adapter.InsertCommand.Parameters(7).Value = Global.System.DBNull.Value
            End If
            If (StatusID.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(8).Value = StatusID.Value
            Else
                Me.Adapter.InsertCommand.Parameters(8).Value = Global.System.DBNull.Value
            End If
            If (ParentID.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(9).Value = ParentID.Value
            Else
                Me.Adapter.InsertCommand.Parameters(9).Value = Global.System.DBNull.Value
            End If
            If (fifthText Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(10).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(10).Value = fifthText
            End If
            Me.Adapter.InsertCommand.Parameters(11).Value = flag
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.InsertCommand.Connection.State
            If ((Me.Adapter.InsertCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.InsertCommand.Connection.Open
            End If
            Try 
                Return Me.Adapter.InsertCommand.ExecuteNonQuery
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.InsertCommand.Connection.Close
                End If
            End Try
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Update, true)>  _
        Public Overloads Overridable Function Update(ByVal firstText As String, ByVal startDate As Date, ByVal endDate As Date, ByVal secondText As String, ByVal MasterEventID As Global.System.Nullable(Of Integer), ByVal thirdText As String, ByVal fourthText As String, ByVal BackgroundID As Global.System.Nullable(Of Integer), ByVal StatusID As Global.System.Nullable(Of Integer), ByVal ParentID As Global.System.Nullable(Of Integer), ByVal fifthText As String, ByVal flag As Boolean, ByVal Original_ID As Integer, ByVal Original_firstText As String, ByVal Original_startDate As Date, ByVal Original_endDate As Date, ByVal Original_secondText As String, ByVal Original_MasterEventID As Global.System.Nullable(Of Integer), ByVal Original_thirdText As String, ByVal Original_fourthText As String, ByVal Original_BackgroundID As Global.System.Nullable(Of Integer), ByVal Original_StatusID As Global.System.Nullable(Of Integer), ByVal Original_ParentID As Global.System.Nullable(Of Integer), ByVal Original_fifthText As String, ByVal Original_flag As Boolean) As Integer
            Me.Adapter.UpdateCommand = Me.CommandCollection(3)
            If (firstText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(0).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(0).Value = firstText
            End If
            Me.Adapter.UpdateCommand.Parameters(1).Value = startDate
            Me.Adapter.UpdateCommand.Parameters(2).Value = endDate
            If (secondText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(3).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(3).Value = secondText
            End If
            If (MasterEventID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(4).Value = MasterEventID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(4).Value = Global.System.DBNull.Value
            End If
            If (thirdText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(5).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(5).Value = thirdText
            End If
            If (fourthText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(6).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(6).Value = fourthText
            End If
            If (BackgroundID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(7).Value = BackgroundID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(7).Value = Global.System.DBNull.Value
            End If
            If (StatusID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(8).Value = StatusID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(8).Value = Global.System.DBNull.Value
            End If
            If (ParentID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(9).Value = ParentID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(9).Value = Global.System.DBNull.Value
            End If
            If (fifthText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(10).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(10).Value = fifthText
            End If
            Me.Adapter.UpdateCommand.Parameters(11).Value = flag
            Me.Adapter.UpdateCommand.Parameters(12).Value = Original_ID
            If (Original_firstText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(13).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(13).Value = Original_firstText
            End If
            Me.Adapter.UpdateCommand.Parameters(14).Value = Original_startDate
            Me.Adapter.UpdateCommand.Parameters(15).Value = Original_endDate
            If (Original_secondText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(16).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(16).Value = Original_secondText
            End If
            If (Original_MasterEventID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(17).Value = Original_MasterEventID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(17).Value = Global.System.DBNull.Value
            End If
            If (Original_thirdText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(18).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(18).Value = Original_thirdText
            End If
            If (Original_fourthText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(19).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(19).Value = Original_fourthText
            End If
            If (Original_BackgroundID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(20).Value = Original_BackgroundID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(20).Value = Global.System.DBNull.Value
            End If
            If (Original_StatusID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(21).Value = Original_StatusID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(21).Value = Global.System.DBNull.Value
            End If
            If (Original_ParentID.HasValue = true) Then
                Me.Adapter.UpdateCommand.Parameters(22).Value = Original_ParentID.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(22).Value = Global.System.DBNull.Value
            End If
            If (Original_fifthText Is Nothing) Then
                Me.Adapter.UpdateCommand.Parameters(23).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.UpdateCommand.Parameters(23).Value = Original_fifthText
            End If
            Me.Adapter.UpdateCommand.Parameters(24).Value = Original_flag
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.UpdateCommand.Connection.State
            If ((Me.Adapter.UpdateCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.UpdateCommand.Connection.Open
            End If
            Try 
                Return Me.Adapter.UpdateCommand.ExecuteNonQuery
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.UpdateCommand.Connection.Close
                End If
            End Try
        End Function
        
        Friend Shared Function IsSupported() As Boolean
            Return True
        End Function
        
        Friend Shared Function IsEnabled() As Boolean
            Return True
        End Function
    End Class
    
End Namespace
