' Two database-backed lists, one of daemon parameter sets and one of search results, are held in
' memory and exposed through IDaemonDataSource. Each table builds its own methods object from the
' connection when it is constructed, and every database call goes through that object. Loading
' clears the list and then turns each DataRow of the first returned table into a row object. The
' row's Dirty flag is cleared last, so Update writes back only rows changed after loading.
' Single-record lookups return a row that is not added to the list: Nothing when no row matches,
' and an exception when more than one does.
Imports MascotDataAccess

''' <remarks>
''' The daemon parameter table is made up of user-defined
''' parameter sets of all available parameters the mascot daemon uses, 
'''from searching the databases to email notification of completed searches. 
''' </remarks>
Public Class DaemonParamsTable
    Inherits List(Of DaemonParamsRow)
    Implements IDaemonDataSource

#Region "Class constructor and destructor"

    ''' <summary>
    ''' Every other member relies on m_ParameterSet, so it is set here and nowhere else; the
    ''' connection is used only to build that object.
    ''' </summary>
    Public Sub New(ByRef conn As MascotDBConnection)
        m_ParameterSet = New DaemonParamsMethods(conn)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The row is built but not added to this list. Zero matches return Nothing, and two or more
    ''' raise ApplicationException rather than silently picking one.
    ''' </summary>
    Public Function GetParameterSetWithLabel(ByVal sLabel As String) As DaemonParamsRow
        Dim dsSearchParameters As DataSet
        Dim retParam As DaemonParamsRow = Nothing

        dsSearchParameters = m_ParameterSet.GetParameter(sLabel)

        ' Only the first table of the DataSet is examined; any further tables are ignored.
        Select Case dsSearchParameters.Tables(0).Rows.Count
            Case 0
                ' nothing to add
            Case 1
                retParam = CreateParameter(dsSearchParameters.Tables(0).Rows(0))
            Case Else
                Throw New ApplicationException("Too many rows returned from GetParameterSetWithlabel")
        End Select
        Return retParam
    End Function

#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Used by Reload to convert one DataRow and append it. The new row is returned too, though
    ''' Reload does not use it.
    ''' </summary>
    Private Function AddRow(ByVal dr As DataRow) As DaemonParamsRow
        AddRow = CreateParameter(dr)
        Me.Add(AddRow)
    End Function

    ''' <summary>
    ''' Each column is looked up by name, so a result set without one of these columns fails on that
    ''' indexer. Type conversion from the raw value is left to the DBHelper helpers.
    ''' </summary>
    Private Function CreateParameter(ByVal dr As DataRow) As DaemonParamsRow
        CreateParameter = New DaemonParamsRow
        With CreateParameter
            .parameter_set_label = DBHelper.GetFieldString(dr("parameter_set_label"))
            .COM = DBHelper.GetFieldString(dr("COM"))
            .SEG = DBHelper.GetFieldSingle(dr("SEG"))
            .TOL = DBHelper.GetFieldSingle(dr("TOL"))
            .TOLU = DBHelper.GetFieldString(dr("TOLU"))
            .ITOL = DBHelper.GetFieldSingle(dr("ITOL"))
            .ITOLU = DBHelper.GetFieldString(dr("ITOLU"))
            .PFA = DBHelper.GetFieldInteger(dr("PFA"))
            .DB = DBHelper.GetFieldString(dr("DB"))
            .MODS = DBHelper.GetFieldString(dr("MODS"))
            .MASS = DBHelper.GetFieldString(dr("MASS"))
            .CLE = DBHelper.GetFieldString(dr("CLE"))
            .SEARCH = DBHelper.GetFieldString(dr("SEARCH"))
            .USERNAME = DBHelper.GetFieldString(dr("USERNAME"))
            .USEREMAIL = DBHelper.GetFieldString(dr("USEREMAIL"))
            .CHARGE = DBHelper.GetFieldString(dr("CHARGE"))
            .REPORT = DBHelper.GetFieldInteger(dr("REPORT"))
            .OVERVIEW = DBHelper.GetFieldString(dr("OVERVIEW"))
            .FORMAT = DBHelper.GetFieldString(dr("FORMAT"))
            .IT_MODS = DBHelper.GetFieldString(dr("IT_MODS"))
            .PRECURSOR = DBHelper.GetFieldSingle(dr("PRECURSOR"))
            .TAXONOMY = DBHelper.GetFieldString(dr("TAXONOMY"))
            .REPTYPE = DBHelper.GetFieldString(dr("REPTYPE"))
            .ICAT = DBHelper.GetFieldString(dr("ICAT"))
            .INSTRUMENT = DBHelper.GetFieldString(dr("INSTRUMENT"))
            .QUANTITATION = DBHelper.GetFieldString(dr("QUANTITATION"))
            .PEP_ISOTOPE_ERROR = DBHelper.GetFieldInteger(dr("PEP_ISOTOPE_ERROR"))
            .DECOY = DBHelper.GetFieldString(dr("DECOY"))
            .ERRORTOLERANT = DBHelper.GetFieldString(dr("ERRORTOLERANT"))
            .last_modified = DBHelper.GetFieldDate(dr("last_modified"))
            ' Only msuser_name is tested, but the two lines after it read msgroup_name and
            ' mascot_server as well, so the three are expected to come together. When msuser_name
            ' is absent, the three properties keep their defaults.
            If dr.Table.Columns.Contains("msuser_name") Then
                ' this is an MS_User record returned by the proc p_get_daemon_parameter
                .msm_user_name = DBHelper.GetFieldString(dr("msuser_name"))
                .msm_group_name = DBHelper.GetFieldString(dr("msgroup_name"))
                .mascot_server = DBHelper.GetFieldString(dr("mascot_server"))
            End If
        End With
        ' Cleared after all the assignments so that a freshly loaded row counts as unchanged and
        ' is skipped by Update until it is edited.
        CreateParameter.Dirty = False

    End Function

#End Region

#Region " IDaemonDataSource "

    ''' <summary>
    ''' Returned by Source as the name of this data source.
    ''' </summary>
    Private Const m_ksSource As String = "Mascot_Daemon_Parameters"
    ''' <summary>
    ''' Holds no rows itself; the list holds the rows, and this object performs the queries and
    ''' writes.
    ''' </summary>
    Private m_ParameterSet As DaemonParamsMethods = Nothing

    Public ReadOnly Property Source() As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property


    ''' <summary>
    ''' Clear runs before the query, so a reload replaces the contents instead of appending to them.
    ''' If GetParameters throws, the list is left empty. The return value is the new row count.
    ''' </summary>
    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        Dim dsParameterSet As DataSet
        Dim row As DataRow

        Me.Clear()
        dsParameterSet = m_ParameterSet.GetParameters()

        For Each row In dsParameterSet.Tables(0).Rows
            AddRow(row)
        Next

        Reload = Me.Count

    End Function


    ''' <summary>
    ''' Rows go to the database one at a time in list order, and only those with Dirty set; clean
    ''' rows cause no call.
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update

        For Each row As DaemonParamsRow In Me
            If row.Dirty Then
                m_ParameterSet.Update(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the given record whatever its Dirty flag, and whether or not it is in this list.
    ''' </summary>
    Public Sub Update(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Update
        m_ParameterSet.Update(record)
    End Sub

    ''' <summary>
    ''' No key is assigned here, unlike in the results table, and the result of
    ''' m_ParameterSet.AddNew is discarded, so callers always get 0. The list is unchanged until the
    ''' next Reload.
    ''' </summary>
    Public Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        m_ParameterSet.AddNew(record)
        Return 0 'parameter row is changed from int to string
    End Function

    ''' <summary>
    ''' Removes the record from the database only; a matching entry in this list stays until Reload.
    ''' </summary>
    Public Sub Delete(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_ParameterSet.Delete(record)
    End Sub

    ''' <summary>
    ''' Stops at the first dirty row; an empty list reports False.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each row As DaemonParamsRow In Me
                If row.Dirty Then

                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No copy is kept on the table; reads and writes pass straight through to m_ParameterSet.
    ''' </summary>
    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_ParameterSet.SortString
        End Get
        Set(ByVal value As String)
            m_ParameterSet.SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Passed through to m_ParameterSet in the same way as SortString.
    ''' </summary>
    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_ParameterSet.ClauseString
        End Get
        Set(ByVal value As String)
            m_ParameterSet.ClauseString = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Each setter keeps its value in a backing field, registers a typed DaemonDataField under the
''' matching column name with set_Field, and then sets Dirty. Getters read only the backing field.
''' Nullable types let a column hold no value.
''' </summary>
Public Class DaemonResultRow
    Inherits DaemonDataRecord

    ''' <summary>
    ''' DaemonResultTable.AddNew overwrites this with the current maximum plus one before inserting.
    ''' </summary>
    Public Property result_number() As Integer? 'this Prop is nullable
        Get
            Return m_result_number
        End Get
        Set(ByVal value As Integer?)
            m_result_number = value
            ' The key passed to set_Field is the same column name that CreateDaemonResult reads,
            ' for example "result_number".
            set_Field("result_number", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Although nullable, this needs a value on any row held in a DaemonResultTable, because
    ''' DeleteForTaskID reads task_UID.Value on every row it checks.
    ''' </summary>
    Public Property task_UID() As Integer? 'this Prop is nullable
        Get
            Return m_task_UID
        End Get
        Set(ByVal value As Integer?)
            m_task_UID = value
            set_Field("task_UID", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    Public Property accession() As String
        Get
            Return m_accession
        End Get
        Set(ByVal value As String)
            m_accession = value
            set_Field("accession", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property hit_mass() As Integer? 'this Prop is nullable
        Get
            Return m_hit_mass
        End Get
        Set(ByVal value As Integer?)
            m_hit_mass = value
            set_Field("hit_mass", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Set from an integer column, so like hit_mass it carries no fractional part.
    ''' </summary>
    Public Property hit_score() As Integer? 'this Prop is nullable
        Get
            Return m_hit_score
        End Get
        Set(ByVal value As Integer?)
            m_hit_score = value
            set_Field("hit_score", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    Public Property title_text() As String
        Get
            Return m_title_text
        End Get
        Set(ByVal value As String)
            m_title_text = value
            set_Field("title_text", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property seq_database() As String
        Get
            Return m_seq_database
        End Get
        Set(ByVal value As String)
            m_seq_database = value
            set_Field("seq_database", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property input_data_file() As String
        Get
            Return m_input_data_file
        End Get
        Set(ByVal value As String)
            m_input_data_file = value
            set_Field("input_data_file", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property result_url() As String
        Get
            Return m_result_url
        End Get
        Set(ByVal value As String)
            m_result_url = value
            set_Field("result_url", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Typed DateTime when handed to set_Field; the same holds for returned.
    ''' </summary>
    Public Property submitted() As DateTime? 'this Prop is nullable
        Get
            Return m_submitted
        End Get
        Set(ByVal value As DateTime?)
            m_submitted = value
            set_Field("submitted", New DaemonDataField(value, eDaemonDataFieldType.DateTime))
            Dirty = True
        End Set
    End Property

    Public Property returned() As DateTime? 'this Prop is nullable
        Get
            Return m_returned
        End Get
        Set(ByVal value As DateTime?)
            m_returned = value
            set_Field("returned", New DaemonDataField(value, eDaemonDataFieldType.DateTime))
            Dirty = True
        End Set
    End Property

    Public Property result_comment() As String
        Get
            Return m_result_comment
        End Get
        Set(ByVal value As String)
            m_result_comment = value
            set_Field("result_comment", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' The only property registered with the Bool field type.
    ''' </summary>
    Public Property auto_print() As Boolean? 'this prop is nullable
        Get
            Return m_auto_print
        End Get
        Set(ByVal value As Boolean?) 'this Prop is nullable
            m_auto_print = value
            set_Field("auto_print", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property distiller_project() As String
        Get
            Return m_distiller_project
        End Get
        Set(ByVal value As String)
            m_distiller_project = value
            set_Field("distiller_project", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

#Region "Fields"
    ''' <summary>
    ''' Every backing field starts as Nothing, so a row made with New reports Nothing from every
    ''' getter until it is assigned.
    ''' </summary>
    Private m_result_number As Integer? = Nothing
    Private m_task_UID As Integer? = Nothing
    Private m_accession As String = Nothing
    Private m_hit_mass As Integer? = Nothing
    Private m_hit_score As Integer? = Nothing
    Private m_title_text As String = Nothing
    Private m_seq_database As String = Nothing
    Private m_input_data_file As String = Nothing
    Private m_result_url As String = Nothing
    Private m_submitted As DateTime? = Nothing
    Private m_returned As DateTime? = Nothing
    Private m_result_comment As String = Nothing
    Private m_auto_print As Boolean? = Nothing
    Private m_distiller_project As String = Nothing
#End Region
End Class

''' <summary>
''' Has the same structure as DaemonParamsTable, and adds loading and deleting by task plus lookup
''' by result number.
''' </summary>
Public Class DaemonResultTable
    Inherits List(Of DaemonResultRow)
    Implements IDaemonDataSource


#Region "Class constructor and destructor"

    ''' <summary>
    ''' All database access in this class goes through m_Results, which is created here.
    ''' </summary>
    Public Sub New(ByRef conn As MascotDBConnection)
        m_Results = New DaemonResultMethods(conn)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Like Reload, but restricted to one task; for example, a task with three results leaves three
    ''' rows in the list and returns 3.
    ''' </summary>
    Public Function LoadResultsForTask(ByVal iTaskID As Integer) As Integer
        Dim dsResults As DataSet
        Dim row As DataRow
        Me.Clear()

        dsResults = m_Results.GetResultsForTask(iTaskID)

        For Each row In dsResults.Tables(0).Rows
            AddRow(row)
        Next

        LoadResultsForTask = Me.Count
    End Function


#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Used by both loaders to convert one DataRow and append the result.
    ''' </summary>
    Private Function AddRow(ByVal dr As DataRow) As DaemonResultRow
        AddRow = CreateDaemonResult(dr)
        Me.Add(AddRow)
    End Function

    ''' <summary>
    ''' Each assignment runs a property setter, which calls set_Field and sets Dirty. This is why
    ''' Dirty has to be cleared at the end.
    ''' </summary>
    Private Function CreateDaemonResult(ByVal dr As DataRow) As DaemonResultRow
        CreateDaemonResult = New DaemonResultRow
        With CreateDaemonResult
            .result_number = DBHelper.GetFieldInteger(dr("result_number"))
            .task_UID = DBHelper.GetFieldInteger(dr("task_UID"))
            .accession = DBHelper.GetFieldString(dr("accession"))
            .hit_mass = DBHelper.GetFieldInteger(dr("hit_mass"))
            .hit_score = DBHelper.GetFieldInteger(dr("hit_score"))
            .title_text = DBHelper.GetFieldString(dr("title_text"))
            .seq_database = DBHelper.GetFieldString(dr("seq_database"))
            .input_data_file = DBHelper.GetFieldString(dr("input_data_file"))
            .result_url = DBHelper.GetFieldString(dr("result_url"))
            .submitted = DBHelper.GetFieldDate(dr("submitted"))
            .returned = DBHelper.GetFieldDate(dr("returned"))
            .result_comment = DBHelper.GetFieldString(dr("result_comment"))
            .auto_print = DBHelper.GetFieldBoolean(dr("auto_print"))
            .distiller_project = DBHelper.GetFieldString(dr("distiller_project"))
        End With
        ' Without this, a freshly loaded row would look edited, and Update would write every
        ' loaded row back.
        CreateDaemonResult.Dirty = False
    End Function


#End Region


#Region "Public Methods"

    ''' <summary>
    ''' The returned row is not added to the list. Zero matches give Nothing; two or more raise
    ''' ApplicationException.
    ''' </summary>
    Public Function GetResultNumber(ByVal iResultNumber As Integer) As DaemonResultRow
        Dim dsResults As DataSet
        Dim result As DaemonResultRow = Nothing
        dsResults = m_Results.GetResultNumber(iResultNumber)

        Select Case dsResults.Tables(0).Rows.Count
            Case 0
                ' nothing to add
            Case 1
                result = CreateDaemonResult(dsResults.Tables(0).Rows(0))
            Case Else
                Throw New ApplicationException("Too many rows returned from GetResult")
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Deletes from the database first, then removes the same task's rows from memory so the list
    ''' agrees without a reload.
    ''' </summary>
    Public Sub DeleteForTaskID(ByVal iTaskID As Integer)
        m_Results.DeleteForTaskID(iTaskID)
        'also delete the items in the collection for the specified task
        Dim i As Integer
        Dim row As DaemonResultRow = Nothing
        i = 0
        Do While i < Me.Count
            row = Me(i)
            ' Throws InvalidOperationException if a row's task_UID has no value.
            If row.task_UID.Value = iTaskID Then
                Me.RemoveAt(i)
                ' After RemoveAt the next row moves into index i, so i is stepped back so that the
                ' increment below lands on it again. For example, with task IDs [5,5,7] and
                ' iTaskID 5, both 5s are removed in turn and 7 remains.
                i = i - 1
            End If
            i = i + 1
        Loop
    End Sub

#End Region

#Region " IDaemonDataSource "
    ''' <summary>
    ''' True as soon as one row is dirty; an empty list gives False.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each row As DaemonResultRow In Me
                If row.Dirty Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returned by Source as the name of this data source.
    ''' </summary>
    Private Const m_ksSource As String = "Mascot_Daemon_Results"
    Private m_Results As DaemonResultMethods = Nothing

    Public ReadOnly Property Source() As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property

    ''' <summary>
    ''' Loads every result, not just one task's, after clearing the list; the row count is returned.
    ''' </summary>
    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        Dim dsResults As DataSet
        Dim row As DataRow

        Me.Clear()
        dsResults = m_Results.GetResults()
        For Each row In dsResults.Tables(0).Rows
            AddRow(row)
        Next
        Reload = Me.Count
    End Function

    ''' <summary>
    ''' Writes only rows with Dirty set, in list order.
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update
        For Each row As DaemonResultRow In Me
            If row.Dirty Then
                m_Results.Update(row)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the given record regardless of its Dirty flag or whether it is in the list.
    ''' </summary>
    Public Sub Update(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Update
        m_Results.Update(record)
    End Sub

    ''' <summary>
    ''' The new number is the stored maximum plus one, so a maximum of 41 gives 42. The record must
    ''' be a DaemonResultRow, or the CType raises InvalidCastException. Assigning result_number also
    ''' marks the record dirty.
    ''' </summary>
    Public Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        Dim result_number As Integer
        result_number = m_Results.GetMaxResultNumber + 1
        CType(record, DaemonResultRow).result_number = result_number
        Return m_Results.AddNew(record)
    End Function

    ''' <summary>
    ''' Database only; the in-memory list keeps the entry until it is reloaded.
    ''' </summary>
    Public Sub Delete(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_Results.Delete(record)
    End Sub

    ''' <summary>
    ''' Held by m_Results, not by the table; reads and writes go straight through.
    ''' </summary>
    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_Results.SortString
        End Get
        Set(ByVal value As String)
            m_Results.SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Passed through to m_Results in the same way as SortString.
    ''' </summary>
    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_Results.ClauseString
        End Get
        Set(ByVal value As String)
            m_Results.ClauseString = value
        End Set
    End Property
#End Region

End Class
