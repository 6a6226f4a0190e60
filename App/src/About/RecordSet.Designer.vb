Option Strict Off
Option Explicit On

Namespace About

    <Global.System.Serializable(),  _
     Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
     Global.System.ComponentModel.ToolboxItem(true),  _
     Global.System.Xml.Serialization.XmlRootAttribute("RecordSet")>  _
    Partial Public Class RecordSet
        Inherits Global.System.Data.DataSet

        Private tableSheet1DataTable As Sheet1DataTable

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Sheet1() As Sheet1DataTable
            Get
                Return Me.tableSheet1DataTable
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataSet
            Dim cln As RecordSet = CType(MyBase.Clone,RecordSet)
            cln.InitVars
            Return cln
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.tableSheet1DataTable = CType(MyBase.Tables("Sheet1"),Sheet1DataTable)
            If (Not (Me.tableSheet1DataTable) Is Nothing) Then
                Me.tableSheet1DataTable.InitVars
            End If
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.DataSetName = "RecordSet"
            Me.EnforceConstraints = true
            Me.tableSheet1DataTable = New Sheet1DataTable()
            MyBase.Tables.Add(Me.tableSheet1DataTable)
        End Sub

    ''' <summary>The Sheet1 table.</summary>
    <Global.System.Serializable()>  _
    Partial Public Class Sheet1DataTable
        Inherits Global.System.Data.TypedTableBase(Of Sheet1Row)
        Private columnRecordNumber As Global.System.Data.DataColumn
        Private columnFirstName As Global.System.Data.DataColumn
        Private columnLastName As Global.System.Data.DataColumn
        Private columnTitle As Global.System.Data.DataColumn
        Private columnDateOfBirth As Global.System.Data.DataColumn

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "Sheet1"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property RecordNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRecordNumber
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FirstNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFirstName
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LastNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLastName
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTitle
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property DateOfBirthColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDateOfBirth
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As Sheet1Row
            Get
                Return CType(Me.Rows(index),Sheet1Row)
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddSheet1Row(ByVal row As Sheet1Row)
            Me.Rows.Add(row)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddSheet1Row(ByVal FirstName As String, ByVal LastName As String, ByVal Title As String, ByVal DateOfBirth As Date) As Sheet1Row
            Dim rowSheet1Row As Sheet1Row = CType(Me.NewRow,Sheet1Row)
            Dim columnValuesArray() As Object = New Object() {Nothing, FirstName, LastName, Title, DateOfBirth}
            rowSheet1Row.ItemArray = columnValuesArray
            Me.Rows.Add(rowSheet1Row)
            Return rowSheet1Row
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByRecordNumber(ByVal RecordNumber As Integer) As Sheet1Row
            Return CType(Me.Rows.Find(New Object() {RecordNumber}),Sheet1Row)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As Sheet1DataTable = CType(MyBase.Clone,Sheet1DataTable)
            cln.InitVars
            Return cln
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New Sheet1DataTable()
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnRecordNumber = MyBase.Columns("RecordNumber")
            Me.columnFirstName = MyBase.Columns("FirstName")
            Me.columnLastName = MyBase.Columns("LastName")
            Me.columnTitle = MyBase.Columns("Title")
            Me.columnDateOfBirth = MyBase.Columns("DateOfBirth")
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnRecordNumber = New Global.System.Data.DataColumn("RecordNumber", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRecordNumber)
            Me.columnFirstName = New Global.System.Data.DataColumn("FirstName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFirstName)
            Me.columnLastName = New Global.System.Data.DataColumn("LastName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLastName)
            Me.columnTitle = New Global.System.Data.DataColumn("Title", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTitle)
            Me.columnDateOfBirth = New Global.System.Data.DataColumn("DateOfBirth", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateOfBirth)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnRecordNumber}, true))
            Me.columnRecordNumber.AutoIncrement = true
            Me.columnRecordNumber.AutoIncrementSeed = -1
            Me.columnRecordNumber.AutoIncrementStep = -1
            Me.columnRecordNumber.AllowDBNull = false
            Me.columnRecordNumber.Unique = true
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewSheet1Row() As Sheet1Row
            Return CType(Me.NewRow,Sheet1Row)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New Sheet1Row(builder)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(Sheet1Row)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveSheet1Row(ByVal row As Sheet1Row)
            Me.Rows.Remove(row)
        End Sub
    End Class

    ''' <summary>A row of the Sheet1 table.</summary>
    Partial Public Class Sheet1Row
        Inherits Global.System.Data.DataRow

        Private tableSheet1DataTable As Sheet1DataTable

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableSheet1DataTable = CType(Me.Table,Sheet1DataTable)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property RecordNumber() As Integer
            Get
                Return CType(Me(Me.tableSheet1DataTable.RecordNumberColumn),Integer)
            End Get
            Set
                Me(Me.tableSheet1DataTable.RecordNumberColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FirstName() As String
            Get
                Try 
                    Return CType(Me(Me.tableSheet1DataTable.FirstNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FirstName' in table 'Sheet1' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSheet1DataTable.FirstNameColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LastName() As String
            Get
                Try 
                    Return CType(Me(Me.tableSheet1DataTable.LastNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LastName' in table 'Sheet1' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSheet1DataTable.LastNameColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Title() As String
            Get
                Try 
                    Return CType(Me(Me.tableSheet1DataTable.TitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Title' in table 'Sheet1' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSheet1DataTable.TitleColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DateOfBirth() As Date
            Get
                Try 
                    Return CType(Me(Me.tableSheet1DataTable.DateOfBirthColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DateOfBirth' in table 'Sheet1' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSheet1DataTable.DateOfBirthColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFirstNameNull() As Boolean
            Return Me.IsNull(Me.tableSheet1DataTable.FirstNameColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFirstNameNull()
            Me(Me.tableSheet1DataTable.FirstNameColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLastNameNull() As Boolean
            Return Me.IsNull(Me.tableSheet1DataTable.LastNameColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLastNameNull()
            Me(Me.tableSheet1DataTable.LastNameColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTitleNull() As Boolean
            Return Me.IsNull(Me.tableSheet1DataTable.TitleColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTitleNull()
            Me(Me.tableSheet1DataTable.TitleColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsDateOfBirthNull() As Boolean
            Return Me.IsNull(Me.tableSheet1DataTable.DateOfBirthColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetDateOfBirthNull()
            Me(Me.tableSheet1DataTable.DateOfBirthColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    End Class

End Namespace
