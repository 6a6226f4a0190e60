Option Strict Off
Option Explicit On

Namespace About

    <Global.System.Serializable(),  _
     Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
     Global.System.ComponentModel.ToolboxItem(true),  _
     Global.System.Xml.Serialization.XmlRootAttribute("EventDataSet")>  _
    Partial Public Class EventDataSet
        Inherits Global.System.Data.DataSet

        Private tableEventTable As EventTable

        Private tableEventStatusTable As EventStatusTable

        Private tableRecordTable As RecordTable

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property AppointmentsResources() As EventTable
            Get
                Return Me.tableEventTable
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Appointments() As EventStatusTable
            Get
                Return Me.tableEventStatusTable
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property EmailAttachments() As RecordTable
            Get
                Return Me.tableRecordTable
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataSet
            Dim cln As EventDataSet = CType(MyBase.Clone,EventDataSet)
            cln.InitVars
            Return cln
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.tableEventTable = CType(MyBase.Tables("AppointmentsResources"),EventTable)
            If (Not (Me.tableEventTable) Is Nothing) Then
                Me.tableEventTable.InitVars
            End If
            Me.tableEventStatusTable = CType(MyBase.Tables("Appointments"),EventStatusTable)
            If (Not (Me.tableEventStatusTable) Is Nothing) Then
                Me.tableEventStatusTable.InitVars
            End If
            Me.tableRecordTable = CType(MyBase.Tables("EmailAttachments"),RecordTable)
            If (Not (Me.tableRecordTable) Is Nothing) Then
                Me.tableRecordTable.InitVars
            End If
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.DataSetName = "EventDataSet"
            Me.EnforceConstraints = true
            Me.tableEventTable = New EventTable()
            MyBase.Tables.Add(Me.tableEventTable)
            Me.tableEventStatusTable = New EventStatusTable()
            MyBase.Tables.Add(Me.tableEventStatusTable)
            Me.tableRecordTable = New RecordTable()
            MyBase.Tables.Add(Me.tableRecordTable)
        End Sub

    ''' <summary>The AppointmentsResources table.</summary>
    <Global.System.Serializable()>  _
    Partial Public Class EventTable
        Inherits Global.System.Data.TypedTableBase(Of EventRow)
        Private columnfirstValue As Global.System.Data.DataColumn
        Private columnsecondValue As Global.System.Data.DataColumn

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "AppointmentsResources"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property firstValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfirstValue
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property secondValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnsecondValue
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As EventRow
            Get
                Return CType(Me.Rows(index),EventRow)
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddEventRow(ByVal row As EventRow)
            Me.Rows.Add(row)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddEventRow(ByVal firstValue As Integer, ByVal secondValue As Integer) As EventRow
            Dim rowEventRow As EventRow = CType(Me.NewRow,EventRow)
            Dim columnValuesArray() As Object = New Object() {firstValue, secondValue}
            rowEventRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowEventRow)
            Return rowEventRow
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByfirstValuesecondValue(ByVal firstValue As Integer, ByVal secondValue As Integer) As EventRow
            Return CType(Me.Rows.Find(New Object() {firstValue, secondValue}),EventRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As EventTable = CType(MyBase.Clone,EventTable)
            cln.InitVars
            Return cln
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New EventTable()
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnfirstValue = MyBase.Columns("firstValue")
            Me.columnsecondValue = MyBase.Columns("secondValue")
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnfirstValue = New Global.System.Data.DataColumn("firstValue", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfirstValue)
            Me.columnsecondValue = New Global.System.Data.DataColumn("secondValue", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsecondValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnfirstValue, Me.columnsecondValue}, true))
            Me.columnfirstValue.AllowDBNull = false
            Me.columnsecondValue.AllowDBNull = false
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewEventRow() As EventRow
            Return CType(Me.NewRow,EventRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New EventRow(builder)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(EventRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveEventRow(ByVal row As EventRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    ''' <summary>A row of the AppointmentsResources table.</summary>
    Partial Public Class EventRow
        Inherits Global.System.Data.DataRow

        Private tableEventTable As EventTable

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableEventTable = CType(Me.Table,EventTable)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property firstValue() As Integer
            Get
                Return CType(Me(Me.tableEventTable.firstValueColumn),Integer)
            End Get
            Set
                Me(Me.tableEventTable.firstValueColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property secondValue() As Integer
            Get
                Return CType(Me(Me.tableEventTable.secondValueColumn),Integer)
            End Get
            Set
                Me(Me.tableEventTable.secondValueColumn) = value
            End Set
        End Property
    End Class

    ''' <summary>The Appointments table.</summary>
    <Global.System.Serializable()>  _
    Partial Public Class EventStatusTable
        Inherits Global.System.Data.TypedTableBase(Of EventStatusRow)
        Private columnID As Global.System.Data.DataColumn
        Private columnfirstText As Global.System.Data.DataColumn
        Private columnstartDate As Global.System.Data.DataColumn
        Private columnendDate As Global.System.Data.DataColumn
        Private columnsecondText As Global.System.Data.DataColumn
        Private columnMasterEventID As Global.System.Data.DataColumn
        Private columnthirdText As Global.System.Data.DataColumn
        Private columnfourthText As Global.System.Data.DataColumn
        Private columnBackgroundID As Global.System.Data.DataColumn
        Private columnStatusID As Global.System.Data.DataColumn
        Private columnParentID As Global.System.Data.DataColumn
        Private columnfifthText As Global.System.Data.DataColumn
        Private columnflag As Global.System.Data.DataColumn

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "Appointments"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property firstTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfirstText
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property startDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnstartDate
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property endDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnendDate
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property secondTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnsecondText
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property MasterEventIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMasterEventID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property thirdTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnthirdText
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property fourthTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfourthText
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property BackgroundIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBackgroundID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property StatusIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStatusID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ParentIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnParentID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property fifthTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfifthText
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property flagColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnflag
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As EventStatusRow
            Get
                Return CType(Me.Rows(index),EventStatusRow)
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddEventStatusRow(ByVal row As EventStatusRow)
            Me.Rows.Add(row)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddEventStatusRow(ByVal firstText As String, ByVal startDate As Date, ByVal endDate As Date, ByVal secondText As String, ByVal MasterEventID As Integer, ByVal thirdText As String, ByVal fourthText As String, ByVal BackgroundID As Integer, ByVal StatusID As Integer, ByVal ParentID As Integer, ByVal fifthText As String, ByVal flag As Boolean) As EventStatusRow
            Dim rowEventStatusRow As EventStatusRow = CType(Me.NewRow,EventStatusRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, firstText, startDate, endDate, secondText, MasterEventID, thirdText, fourthText, BackgroundID, StatusID, ParentID, fifthText, flag}
            rowEventStatusRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowEventStatusRow)
            Return rowEventStatusRow
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByID(ByVal ID As Integer) As EventStatusRow
            Return CType(Me.Rows.Find(New Object() {ID}),EventStatusRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As EventStatusTable = CType(MyBase.Clone,EventStatusTable)
            cln.InitVars
            Return cln
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New EventStatusTable()
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnfirstText = MyBase.Columns("firstText")
            Me.columnstartDate = MyBase.Columns("startDate")
            Me.columnendDate = MyBase.Columns("endDate")
            Me.columnsecondText = MyBase.Columns("secondText")
            Me.columnMasterEventID = MyBase.Columns("MasterEventID")
            Me.columnthirdText = MyBase.Columns("thirdText")
            Me.columnfourthText = MyBase.Columns("fourthText")
            Me.columnBackgroundID = MyBase.Columns("BackgroundID")
            Me.columnStatusID = MyBase.Columns("StatusID")
            Me.columnParentID = MyBase.Columns("ParentID")
            Me.columnfifthText = MyBase.Columns("fifthText")
            Me.columnflag = MyBase.Columns("flag")
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnfirstText = New Global.System.Data.DataColumn("firstText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfirstText)
            Me.columnstartDate = New Global.System.Data.DataColumn("startDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnstartDate)
            Me.columnendDate = New Global.System.Data.DataColumn("endDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnendDate)
            Me.columnsecondText = New Global.System.Data.DataColumn("secondText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsecondText)
            Me.columnMasterEventID = New Global.System.Data.DataColumn("MasterEventID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMasterEventID)
            Me.columnthirdText = New Global.System.Data.DataColumn("thirdText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnthirdText)
            Me.columnfourthText = New Global.System.Data.DataColumn("fourthText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfourthText)
            Me.columnBackgroundID = New Global.System.Data.DataColumn("BackgroundID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBackgroundID)
            Me.columnStatusID = New Global.System.Data.DataColumn("StatusID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStatusID)
            Me.columnParentID = New Global.System.Data.DataColumn("ParentID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnParentID)
            Me.columnfifthText = New Global.System.Data.DataColumn("fifthText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfifthText)
            Me.columnflag = New Global.System.Data.DataColumn("flag", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnflag)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
            Me.columnstartDate.AllowDBNull = false
            Me.columnendDate.AllowDBNull = false
            Me.columnflag.AllowDBNull = false
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewEventStatusRow() As EventStatusRow
            Return CType(Me.NewRow,EventStatusRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New EventStatusRow(builder)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(EventStatusRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveEventStatusRow(ByVal row As EventStatusRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    ''' <summary>A row of the Appointments table.</summary>
    Partial Public Class EventStatusRow
        Inherits Global.System.Data.DataRow

        Private tableEventStatusTable As EventStatusTable

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableEventStatusTable = CType(Me.Table,EventStatusTable)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableEventStatusTable.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableEventStatusTable.IDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property firstText() As String
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.firstTextColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'firstText' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.firstTextColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property startDate() As Date
            Get
                Return CType(Me(Me.tableEventStatusTable.startDateColumn),Date)
            End Get
            Set
                Me(Me.tableEventStatusTable.startDateColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property endDate() As Date
            Get
                Return CType(Me(Me.tableEventStatusTable.endDateColumn),Date)
            End Get
            Set
                Me(Me.tableEventStatusTable.endDateColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property secondText() As String
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.secondTextColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'secondText' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.secondTextColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property MasterEventID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.MasterEventIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'MasterEventID' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.MasterEventIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property thirdText() As String
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.thirdTextColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'thirdText' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.thirdTextColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property fourthText() As String
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.fourthTextColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'fourthText' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.fourthTextColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BackgroundID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.BackgroundIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BackgroundID' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.BackgroundIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property StatusID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.StatusIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'StatusID' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.StatusIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ParentID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.ParentIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ParentID' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.ParentIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property fifthText() As String
            Get
                Try 
                    Return CType(Me(Me.tableEventStatusTable.fifthTextColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'fifthText' in table 'Appointments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableEventStatusTable.fifthTextColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property flag() As Boolean
            Get
                Return CType(Me(Me.tableEventStatusTable.flagColumn),Boolean)
            End Get
            Set
                Me(Me.tableEventStatusTable.flagColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsfirstTextNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.firstTextColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetfirstTextNull()
            Me(Me.tableEventStatusTable.firstTextColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IssecondTextNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.secondTextColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetsecondTextNull()
            Me(Me.tableEventStatusTable.secondTextColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsMasterEventIDNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.MasterEventIDColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetMasterEventIDNull()
            Me(Me.tableEventStatusTable.MasterEventIDColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsthirdTextNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.thirdTextColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetthirdTextNull()
            Me(Me.tableEventStatusTable.thirdTextColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsfourthTextNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.fourthTextColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetfourthTextNull()
            Me(Me.tableEventStatusTable.fourthTextColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsBackgroundIDNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.BackgroundIDColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetBackgroundIDNull()
            Me(Me.tableEventStatusTable.BackgroundIDColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsStatusIDNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.StatusIDColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetStatusIDNull()
            Me(Me.tableEventStatusTable.StatusIDColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsParentIDNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.ParentIDColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetParentIDNull()
            Me(Me.tableEventStatusTable.ParentIDColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsfifthTextNull() As Boolean
            Return Me.IsNull(Me.tableEventStatusTable.fifthTextColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetfifthTextNull()
            Me(Me.tableEventStatusTable.fifthTextColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    ''' <summary>The EmailAttachments table.</summary>
    <Global.System.Serializable()>  _
    Partial Public Class RecordTable
        Inherits Global.System.Data.TypedTableBase(Of RecordRow)
        Private columnID As Global.System.Data.DataColumn
        Private columnEmailID As Global.System.Data.DataColumn
        Private columnFileName As Global.System.Data.DataColumn
        Private columnAttachmentID As Global.System.Data.DataColumn

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "EmailAttachments"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property EmailIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEmailID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileName
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property AttachmentIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAttachmentID
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As RecordRow
            Get
                Return CType(Me.Rows(index),RecordRow)
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddRecordRow(ByVal row As RecordRow)
            Me.Rows.Add(row)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddRecordRow(ByVal EmailID As String, ByVal FileName As String, ByVal AttachmentID As Integer) As RecordRow
            Dim rowRecordRow As RecordRow = CType(Me.NewRow,RecordRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, EmailID, FileName, AttachmentID}
            rowRecordRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowRecordRow)
            Return rowRecordRow
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByID(ByVal ID As Integer) As RecordRow
            Return CType(Me.Rows.Find(New Object() {ID}),RecordRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As RecordTable = CType(MyBase.Clone,RecordTable)
            cln.InitVars
            Return cln
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New RecordTable()
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnEmailID = MyBase.Columns("EmailID")
            Me.columnFileName = MyBase.Columns("FileName")
            Me.columnAttachmentID = MyBase.Columns("AttachmentID")
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnEmailID = New Global.System.Data.DataColumn("EmailID", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEmailID)
            Me.columnFileName = New Global.System.Data.DataColumn("FileName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileName)
            Me.columnAttachmentID = New Global.System.Data.DataColumn("AttachmentID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAttachmentID)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
            Me.columnEmailID.AllowDBNull = false
            Me.columnFileName.AllowDBNull = false
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewRecordRow() As RecordRow
            Return CType(Me.NewRow,RecordRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New RecordRow(builder)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(RecordRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveRecordRow(ByVal row As RecordRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    ''' <summary>A row of the EmailAttachments table.</summary>
    Partial Public Class RecordRow
        Inherits Global.System.Data.DataRow

        Private tableRecordTable As RecordTable

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableRecordTable = CType(Me.Table,RecordTable)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableRecordTable.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableRecordTable.IDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property EmailID() As String
            Get
                Return CType(Me(Me.tableRecordTable.EmailIDColumn),String)
            End Get
            Set
                Me(Me.tableRecordTable.EmailIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FileName() As String
            Get
                Return CType(Me(Me.tableRecordTable.FileNameColumn),String)
            End Get
            Set
                Me(Me.tableRecordTable.FileNameColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property AttachmentID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableRecordTable.AttachmentIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AttachmentID' in table 'EmailAttachments' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRecordTable.AttachmentIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsAttachmentIDNull() As Boolean
            Return Me.IsNull(Me.tableRecordTable.AttachmentIDColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetAttachmentIDNull()
            Me(Me.tableRecordTable.AttachmentIDColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    End Class

End Namespace
