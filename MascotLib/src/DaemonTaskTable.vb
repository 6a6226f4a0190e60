' Keeps daemon task records from the database in an in-memory list. Each DataRow returned by a
' DaemonTaskMethods query becomes a DaemonTaskRow whose Dirty flag starts cleared. Reads go
' through m_TaskSet, and writes either send one record straight to m_TaskSet.Update or, through
' the parameterless Update, send every listed row that is marked dirty. Reload clears the list
' before refilling it, but GetRequestQueueTasks appends without clearing, so calling it twice
' lists the same tasks twice. The status and action setters re-read the task by ID and write that
' single row back, without touching the list.
Imports MascotDataAccess

Public Class DaemonTaskTable
    Inherits List(Of DaemonTaskRow)
    Implements IDaemonDataSource

    ''' <summary>
    ''' Every query and write in this class goes through this object, which is created once in the
    ''' constructor from the supplied connection.
    ''' </summary>
    Private m_TaskSet As DaemonTaskMethods = Nothing
    ''' <summary>
    ''' Identifier reported through the Source property.
    ''' </summary>
    Private Const m_ksSource As String = "Mascot_Daemon_Tasks"

    Public Sub New(ByRef conn As MascotDBConnection)
        ' The connection is only passed on to the data-access object; this class keeps no
        ' reference of its own.
        m_TaskSet = New DaemonTaskMethods(conn)
    End Sub

    ''' <summary>
    ''' Get a task object from the database from its ID.
    ''' </summary>
    ''' <param name="iTaskID">Internal database ID</param>
    ''' <returns>A task object corresponding to the database ID</returns>
    ''' <remarks>This function returns a fully built task object, as the calling program may often
    ''' want to examine all the fields - for instance, the search engine needs the schedule details.
    ''' When a daemon task is being executed, it fetches the task details using this function.</remarks>
    Public Function GetTask(ByVal iTaskID As Integer) As DaemonTaskRow
        Dim dsT As DataSet
        GetTask = Nothing
        ' The fetched row is returned to the caller and is not added to this list.
        dsT = m_TaskSet.GetTask(iTaskID)
        ' An ID should match at most one row, so zero rows return Nothing and more than one raises
        ' an exception instead of picking one.
        Select Case dsT.Tables(0).Rows.Count
            Case 0
                'no task
            Case 1
                GetTask = CreateDaemonTask(dsT.Tables(0).Rows(0))
            Case Else
                Throw New System.ApplicationException("Too many rows returned from GetTask")
        End Select
    End Function
    ''' <summary>
    ''' Appends to whatever is already listed and returns the total Count, not the number added:
    ''' with 3 rows listed and 2 returned by the query, the result is 5.
    ''' </summary>
    Public Function GetRequestQueueTasks() As Integer
        Dim ds As DataSet = m_TaskSet.GetRequestQueueTasks()
        For Each dr As DataRow In ds.Tables(0).Rows
            Add(CreateDaemonTask(dr))
        Next dr
        Return Count
    End Function
    Public Function GetFileCountForTask(ByVal dt As DaemonTaskRow) As Integer
        ' Looks up files by the row's task_UID, so dt must not be Nothing.
        Return m_TaskSet.GetFileCountForTask(dt.task_UID)
    End Function

    ''' <summary>
    ''' Changes only task_status, leaving action_request and action_response as stored. A call with
    ''' just an ID and a status resolves to this overload rather than the one with optional
    ''' arguments.
    ''' </summary>
    Public Sub SetTaskStatus(ByVal iTaskID As Integer, ByVal sStatus As String)
        Dim dt As DaemonTaskRow = GetTask(iTaskID)
        If dt Is Nothing Then
            Throw New System.ApplicationException(String.Format("DaemonTaskTable: Can't find task for ID {0} when setting status to {1}", iTaskID, sStatus))
        Else
            dt.task_status = sStatus
            Me.Update(dt)
        End If
    End Sub

    ''' <summary>
    ''' Set the status, request and reponse on a task
    ''' </summary>
    ''' <param name="iTaskID">ID of the task to be updated</param>
    ''' <param name="sStatus">Status to set</param>
    ''' <param name="sActionRequest">Request to set</param>
    ''' <param name="sActionResponse">Response to set</param>
    ''' <remarks>Windows service updates status during execution - the action_response tells any
    ''' SInglePurpose progs (searcher, quantitator, filter, etc) what to do. Daemon progs (window
    ''' service, and scheduler ) update the task's action_request to tell the windows service what to do.
    ''' So, it's only certain combinations of request/response which can be handled.
    ''' </remarks>
    Public Sub SetTaskStatus(ByVal iTaskID As Integer, ByVal sStatus As String, Optional ByVal sActionRequest As String = Nothing, Optional ByVal sActionResponse As String = Nothing)
        ' Writes both action fields on every call, so any argument left out is stored as Nothing.
        ' For example, passing a request but no response clears action_response.
        Dim dt As DaemonTaskRow = GetTask(iTaskID)
        If dt Is Nothing Then
            Throw New System.ApplicationException(String.Format("DaemonTaskTable: Can't find task for ID {0} when setting status to {1}", iTaskID, sStatus))
        Else
            dt.task_status = sStatus
            dt.action_request = sActionRequest
            dt.action_response = sActionResponse
            Me.Update(dt)
        End If
    End Sub
    ''' <summary>
    ''' Give the windows service some directions to follow
    ''' </summary>
    ''' <param name="iTaskID"></param>
    ''' <param name="sActionRequest"></param>
    ''' <remarks>Daemon progs (SVC, SCH) can set the action_request,
    ''' Single purpose progs (SEA, QUA,..) can set the action_response. So,
    ''' if the action_response is not null, this must be rejected. We can only mess with
    ''' the action_request field when that's null</remarks>
    Public Sub SetTaskActionRequest(ByVal iTaskID As Integer, ByVal sActionRequest As String)
        Dim dt As DaemonTaskRow = GetTask(iTaskID)
        If dt Is Nothing Then
            Throw New MascotTaskException(iTaskID, "Could not find task")
        End If
        ' GetFieldOrDefault treats Nothing as "", so the new request is accepted only when both
        ' fields are empty. A task with an empty request but the response "X" is rejected.
        If Utilities.GetFieldOrDefault(dt.action_request, "") <> "" Or Utilities.GetFieldOrDefault(dt.action_response, "") <> "" Then
            Throw New MascotTaskException(iTaskID, "This command is not valid at the moment")
        End If
        dt.action_request = sActionRequest
        ' The response is cleared with the new request so the pair starts a fresh exchange.
        dt.action_response = Nothing
        ' Any failure in the write is rethrown as MascotTaskException with the original message,
        ' so callers of this method can handle a single exception type.
        Try
            Me.Update(dt)
        Catch ex As Exception
            Throw New MascotTaskException(iTaskID, String.Format("Failed to update task: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Builds the row, appends it to the list and returns the same instance, so the caller and the
    ''' list share one object.
    ''' </summary>
    Private Function AddTaskRow(ByVal dr As DataRow) As DaemonTaskRow
        AddTaskRow = CreateDaemonTask(dr)
        Me.Add(AddTaskRow)
    End Function

    ''' <summary>
    ''' Reads each named column through the DBHelper converter for its type. The DataRow must
    ''' contain every column listed here, or the indexer will fail.
    ''' </summary>
    Private Function CreateDaemonTask(ByVal dr As DataRow) As DaemonTaskRow
        Dim dt As New DaemonTaskRow
        With dt
            .task_UID = DBHelper.GetFieldInteger(dr("task_UID"))
            .task_label = DBHelper.GetFieldString(dr("task_label"))
            .parameter_set = DBHelper.GetFieldString(dr("parameter_set"))
            .import_filter = DBHelper.GetFieldString(dr("import_filter"))
            .filter_options = DBHelper.GetFieldString(dr("filter_options"))
            .schedule_type = DBHelper.GetFieldString(dr("schedule_type"))
            .new_files_only = DBHelper.GetFieldBoolean(dr("new_files_only"))
            .start_time = DBHelper.GetFieldDate(dr("start_time"))
            .monitor_directory = DBHelper.GetFieldString(dr("monitor_directory"))
            .monitor_filename = DBHelper.GetFieldString(dr("monitor_filename"))
            .follow_up = DBHelper.GetFieldShort(dr("follow_up"))
            .fu_score = DBHelper.GetFieldInteger(dr("fu_score"))
            .fu_repeat = DBHelper.GetFieldBoolean(dr("fu_repeat"))
            .fu_number = DBHelper.GetFieldInteger(dr("fu_number"))
            .fu_interval = DBHelper.GetFieldString(dr("fu_interval"))
            .fu_move = DBHelper.GetFieldBoolean(dr("fu_move"))
            .fu_discard = DBHelper.GetFieldBoolean(dr("fu_discard"))
            .fu_task = DBHelper.GetFieldString(dr("fu_task"))
            .task_status = DBHelper.GetFieldString(dr("task_status"))
            .sub_directories = DBHelper.GetFieldBoolean(dr("sub_directories"))
            .user_name = DBHelper.GetFieldString(dr("user_name"))
            .computer_name = DBHelper.GetFieldString(dr("computer_name"))
            .auto_print = DBHelper.GetFieldBoolean(dr("auto_print"))
            .pre_task_command = DBHelper.GetFieldString(dr("pre_task_command"))
            .pre_task_wait = DBHelper.GetFieldBoolean(dr("pre_task_wait"))
            .pre_task_halt = DBHelper.GetFieldBoolean(dr("pre_task_halt"))
            .pre_search_command = DBHelper.GetFieldString(dr("pre_search_command"))
            .pre_search_wait = DBHelper.GetFieldBoolean(dr("pre_search_wait"))
            .pre_search_halt = DBHelper.GetFieldBoolean(dr("pre_search_halt"))
            .post_search_command = DBHelper.GetFieldString(dr("post_search_command"))
            .post_search_wait = DBHelper.GetFieldBoolean(dr("post_search_wait"))
            .post_search_halt = DBHelper.GetFieldBoolean(dr("post_search_halt"))
            .post_task_command = DBHelper.GetFieldString(dr("post_task_command"))
            .post_task_wait = DBHelper.GetFieldBoolean(dr("post_task_wait"))
            .post_task_halt = DBHelper.GetFieldBoolean(dr("post_task_halt"))
            .action_request = DBHelper.GetFieldString(dr("action_request"))
            .action_response = DBHelper.GetFieldString(dr("action_response"))
            .merge_data_files = DBHelper.GetFieldBoolean(dr("merge_data_files"))
            .search_priority = DBHelper.GetFieldShort(dr("search_priority"))
            .mascot_user_id = DBHelper.GetFieldString(dr("mascot_user_id"))
            .filter_fields = DBHelper.GetFieldString(dr("filter_fields"))
            .export_fields = DBHelper.GetFieldString(dr("export_fields"))
        End With 'dt
        ' Clears the flag after all the assignments, so a freshly loaded row reads as unchanged to
        ' Dirty and Update, whatever those assignments did to it.
        dt.Dirty = False
        CreateDaemonTask = dt
    End Function

#Region "IDaemonDataSource Interface Implementation"
    Public ReadOnly Property Source() As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property
    ''' <summary>
    ''' True as soon as any listed row is dirty. An empty list gives False.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each dt As DaemonTaskRow In Me
                If dt.Dirty Then
                    Return True
                End If
            Next dt
            Return False
        End Get
    End Property
    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        Dim ds As DataSet
        Dim dr As DataRow
        ' Clearing first makes the list hold exactly the rows from GetTasks, with no leftovers
        ' from earlier loads or appends.
        Clear()
        ds = m_TaskSet.GetTasks()
        For Each dr In ds.Tables(0).Rows
            AddTaskRow(dr)
        Next dr
        Return Count
    End Function

    ''' <summary>
    ''' Writes only rows marked dirty and skips unchanged ones. Tasks fetched through GetTask are
    ''' not in this list, so they are never written here.
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update
        For Each dt As DaemonTaskRow In Me
            If dt.Dirty Then
                m_TaskSet.Update(dt)
            End If
        Next dt
    End Sub
    ''' <summary>
    ''' Writes the given record directly, whatever its Dirty flag and whether or not it is in this
    ''' list. The status and action setters rely on this overload.
    ''' </summary>
    Public Sub Update(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Update
        m_TaskSet.Update(record)
    End Sub

    ''' <summary>
    ''' Each row becomes an entry keyed by the field name plus a running index, so the third row is
    ''' keyed "pre_task_command2" and keys stay unique within one call. An empty result gives an
    ''' empty collection.
    ''' </summary>
    Public Function GetAllPreTaskCommands() As DaemonDataFieldCollection
        Dim ds As DataSet
        Dim dr As DataRow
        Dim coll As New DaemonDataFieldCollection
        Dim sField As String
        Dim i As Integer
        ds = m_TaskSet.GetAllPreTaskCommands()
        sField = "pre_task_command"
        i = 0
        For Each dr In ds.Tables(0).Rows
            ' Stores the column value as returned by the query, typed as STRING.
            coll.Add(sField & i.ToString, New DaemonDataField(sField, dr.Item(sField), eDaemonDataFieldType.STRING))
            i += 1
        Next dr
        Return coll
    End Function
    ''' <summary>
    ''' Same keying and typing as GetAllPreTaskCommands, using the post_task_command column.
    ''' </summary>
    Public Function GetAllPostTaskCommands() As DaemonDataFieldCollection
        Dim ds As DataSet
        Dim dr As DataRow
        Dim coll As New DaemonDataFieldCollection
        Dim sField As String
        Dim i As Integer
        ds = m_TaskSet.GetAllPostTaskCommands()
        sField = "post_task_command"
        i = 0
        For Each dr In ds.Tables(0).Rows
            coll.Add(sField & i.ToString, New DaemonDataField(sField, dr.Item(sField), eDaemonDataFieldType.STRING))
            i += 1
        Next dr
        Return coll
    End Function
    ''' <summary>
    ''' Same keying and typing as GetAllPreTaskCommands, using the pre_search_command column.
    ''' </summary>
    Public Function GetAllPreSearchCommands() As DaemonDataFieldCollection
        Dim ds As DataSet
        Dim dr As DataRow
        Dim coll As New DaemonDataFieldCollection
        Dim sField As String
        Dim i As Integer
        ds = m_TaskSet.GetAllPreSearchCommands()
        sField = "pre_search_command"
        i = 0
        For Each dr In ds.Tables(0).Rows
            coll.Add(sField & i.ToString, New DaemonDataField(sField, dr.Item(sField), eDaemonDataFieldType.STRING))
            i += 1
        Next dr
        Return coll
    End Function
    ''' <summary>
    ''' Same keying and typing as GetAllPreTaskCommands, using the post_search_command column.
    ''' </summary>
    Public Function GetAllPostSearchCommands() As DaemonDataFieldCollection
        Dim ds As DataSet
        Dim dr As DataRow
        Dim coll As New DaemonDataFieldCollection
        Dim sField As String
        Dim i As Integer
        ds = m_TaskSet.GetAllPostSearchCommands()
        sField = "post_search_command"
        i = 0
        For Each dr In ds.Tables(0).Rows
            coll.Add(sField & i.ToString, New DaemonDataField(sField, dr.Item(sField), eDaemonDataFieldType.STRING))
            i += 1
        Next dr
        Return coll
    End Function
    Public Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        Dim iTaskID As Integer
        ' The new ID is one more than the current highest, so a highest task number of 41 gives
        ' 42.
        iTaskID = m_TaskSet.GetMaxTaskNumber() + 1
        ' The record must be a DaemonTaskRow, or the cast throws. It gets its ID here but is not
        ' added to this list.
        CType(record, DaemonTaskRow).task_UID = iTaskID
        m_TaskSet.AddNew(record)
        Return iTaskID
    End Function

    Public Sub Delete(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Delete
        ' The database delete runs first, so if it throws, the list is unchanged. Removing a
        ' record that was never listed does nothing.
        m_TaskSet.Delete(record)
        Remove(CType(record, DaemonTaskRow))
    End Sub

    ''' <summary>
    ''' Passes straight through to the data-access object; this class stores no sort state of its
    ''' own.
    ''' </summary>
    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_TaskSet.SortString
        End Get
        Set(ByVal value As String)
            m_TaskSet.SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the data-access object in the same way as SortString.
    ''' </summary>
    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_TaskSet.ClauseString
        End Get
        Set(ByVal value As String)
            m_TaskSet.ClauseString = value
        End Set
    End Property
#End Region

End Class
