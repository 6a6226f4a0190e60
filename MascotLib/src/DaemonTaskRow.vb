Imports MascotDataAccess

''' <summary>
''' One row of Mascot_Daemon_Tasks. Each setter stores the value, records it as a typed field under
''' its column name and marks the row dirty, as in DaemonResultRow.
''' </summary>
Public Class DaemonTaskRow
    Inherits DaemonDataRecord

    ''' <summary>
    ''' task_UID is an Integer?, so a row can hold no value at all; until this setter runs the
    ''' getter returns Nothing. fu_score and fu_number are the other Integer? columns recorded with
    ''' eDaemonDataFieldType.Integer.
    ''' </summary>
    Public Property task_UID() As Integer?
        Get
            ' The getter reads only the backing field, never the recorded DaemonDataField, so it
            ' reports the last value assigned through the setter, or the Nothing the field starts
            ' with.
            Return m_task_UID
        End Get
        Set(ByVal value As Integer?)
            ' The backing field is written before set_Field and Dirty. If set_Field throws, the
            ' getter already returns the new value while Dirty keeps its previous state.
            m_task_UID = value
            ' The column name is a string literal separate from the property name, so renaming the
            ' property leaves the column as it was, and the literal must match the table's column
            ' spelling. A Nullable with no value is passed on as is, so clearing a column goes
            ' through this same call.
            set_Field("task_UID", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            ' Dirty is set without comparing old and new values. Assigning the value a row already
            ' holds, or assigning Nothing to a column that is already Nothing, still marks the row
            ' dirty.
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' String columns such as task_label take the value unchanged. Nothing and "" stay different
    ''' values, and the setter does no trimming, length check or validation.
    ''' </summary>
    Public Property task_label() As String
        Get
            Return m_task_label
        End Get
        Set(ByVal value As String)
            m_task_label = value
            set_Field("task_label", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property parameter_set() As String
        Get
            Return m_parameter_set
        End Get
        Set(ByVal value As String)
            m_parameter_set = value
            set_Field("parameter_set", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property import_filter() As String
        Get
            Return m_import_filter
        End Get
        Set(ByVal value As String)
            m_import_filter = value
            set_Field("import_filter", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property filter_options() As String
        Get
            Return m_filter_options
        End Get
        Set(ByVal value As String)
            m_filter_options = value
            set_Field("filter_options", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' schedule_type is free text here; the setter accepts any string, so no set of schedule values
    ''' is enforced in this class.
    ''' </summary>
    Public Property schedule_type() As String
        Get
            Return m_schedule_type
        End Get
        Set(ByVal value As String)
            m_schedule_type = value
            set_Field("schedule_type", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Boolean? keeps three states, so Nothing (never set or cleared) stays distinct from False.
    ''' Every Boolean? property in this class is recorded with eDaemonDataFieldType.Bool.
    ''' </summary>
    Public Property new_files_only() As Boolean?
        Get
            Return m_new_files_only
        End Get
        Set(ByVal value As Boolean?)
            m_new_files_only = value
            set_Field("new_files_only", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' start_time is the only Date? column and the only one recorded as
    ''' eDaemonDataFieldType.DateTime. The setter keeps the Date as given, including its Kind and
    ''' any fraction of a second.
    ''' </summary>
    Public Property start_time() As Date?
        Get
            Return m_start_time
        End Get
        Set(ByVal value As Date?)
            m_start_time = value
            set_Field("start_time", New DaemonDataField(value, eDaemonDataFieldType.DateTime))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' monitor_directory and monitor_filename are stored independently; the setters neither join
    ''' them nor check that either exists on disk.
    ''' </summary>
    Public Property monitor_directory() As String
        Get
            Return m_monitor_directory
        End Get
        Set(ByVal value As String)
            m_monitor_directory = value
            set_Field("monitor_directory", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property monitor_filename() As String
        Get
            Return m_monitor_filename
        End Get
        Set(ByVal value As String)
            m_monitor_filename = value
            set_Field("monitor_filename", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' follow_up is a Short? recorded as DaemonDataTypeSmallInt, one of only two such columns along
    ''' with search_priority. A value outside -32768 to 32767, such as 40000, cannot reach the
    ''' setter, because converting it to Short throws OverflowException first.
    ''' </summary>
    Public Property follow_up() As Short?
        Get
            Return m_follow_up
        End Get
        Set(ByVal value As Short?)
            m_follow_up = value
            set_Field("follow_up", New DaemonDataField(value, eDaemonDataFieldType.DaemonDataTypeSmallInt))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' fu_score and fu_number below are Integer? columns like task_UID. Nothing here ties them to
    ''' follow_up or checks a range.
    ''' </summary>
    Public Property fu_score() As Integer?
        Get
            Return m_fu_score
        End Get
        Set(ByVal value As Integer?)
            m_fu_score = value
            set_Field("fu_score", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    Public Property fu_repeat() As Boolean?
        Get
            Return m_fu_repeat
        End Get
        Set(ByVal value As Boolean?)
            m_fu_repeat = value
            set_Field("fu_repeat", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property fu_number() As Integer?
        Get
            Return m_fu_number
        End Get
        Set(ByVal value As Integer?)
            m_fu_number = value
            set_Field("fu_number", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' fu_interval is held as text, not as a number or TimeSpan, so this setter does no format
    ''' check on it.
    ''' </summary>
    Public Property fu_interval() As String
        Get
            Return m_fu_interval
        End Get
        Set(ByVal value As String)
            m_fu_interval = value
            set_Field("fu_interval", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property fu_move() As Boolean?
        Get
            Return m_fu_move
        End Get
        Set(ByVal value As Boolean?)
            m_fu_move = value
            set_Field("fu_move", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property fu_discard() As Boolean?
        Get
            Return m_fu_discard
        End Get
        Set(ByVal value As Boolean?)
            m_fu_discard = value
            set_Field("fu_discard", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' fu_task is plain text; nothing here checks that it matches a task_label or task_UID of
    ''' another row.
    ''' </summary>
    Public Property fu_task() As String
        Get
            Return m_fu_task
        End Get
        Set(ByVal value As String)
            m_fu_task = value
            set_Field("fu_task", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' task_status accepts any string in this class, so its allowed values are not enforced by the
    ''' setter.
    ''' </summary>
    Public Property task_status() As String
        Get
            Return m_task_status
        End Get
        Set(ByVal value As String)
            m_task_status = value
            set_Field("task_status", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property sub_directories() As Boolean?
        Get
            Return m_sub_directories
        End Get
        Set(ByVal value As Boolean?)
            m_sub_directories = value
            set_Field("sub_directories", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property user_name() As String
        Get
            Return m_user_name
        End Get
        Set(ByVal value As String)
            m_user_name = value
            set_Field("user_name", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' computer_name is also the value IsLocalTask compares with this machine's name.
    ''' </summary>
    Public Property computer_name() As String
        Get
            Return m_computer_name
        End Get
        Set(ByVal value As String)
            m_computer_name = value
            set_Field("computer_name", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property auto_print() As Boolean?
        Get
            Return m_auto_print
        End Get
        Set(ByVal value As Boolean?)
            m_auto_print = value
            set_Field("auto_print", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Each of the four command groups (pre_task, pre_search, post_search, post_task) is one String
    ''' and two Boolean? columns with separate setters. Assigning one does not set or clear the
    ''' other two.
    ''' </summary>
    Public Property pre_task_command() As String
        Get
            Return m_pre_task_command
        End Get
        Set(ByVal value As String)
            m_pre_task_command = value
            set_Field("pre_task_command", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property pre_task_wait() As Boolean?
        Get
            Return m_pre_task_wait
        End Get
        Set(ByVal value As Boolean?)
            m_pre_task_wait = value
            set_Field("pre_task_wait", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property pre_task_halt() As Boolean?
        Get
            Return m_pre_task_halt
        End Get
        Set(ByVal value As Boolean?)
            m_pre_task_halt = value
            set_Field("pre_task_halt", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property pre_search_command() As String
        Get
            Return m_pre_search_command
        End Get
        Set(ByVal value As String)
            m_pre_search_command = value
            set_Field("pre_search_command", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property pre_search_wait() As Boolean?
        Get
            Return m_pre_search_wait
        End Get
        Set(ByVal value As Boolean?)
            m_pre_search_wait = value
            set_Field("pre_search_wait", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property pre_search_halt() As Boolean?
        Get
            Return m_pre_search_halt
        End Get
        Set(ByVal value As Boolean?)
            m_pre_search_halt = value
            set_Field("pre_search_halt", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property post_search_command() As String
        Get
            Return m_post_search_command
        End Get
        Set(ByVal value As String)
            m_post_search_command = value
            set_Field("post_search_command", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property post_search_wait() As Boolean?
        Get
            Return m_post_search_wait
        End Get
        Set(ByVal value As Boolean?)
            m_post_search_wait = value
            set_Field("post_search_wait", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property post_search_halt() As Boolean?
        Get
            Return m_post_search_halt
        End Get
        Set(ByVal value As Boolean?)
            m_post_search_halt = value
            set_Field("post_search_halt", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property post_task_command() As String
        Get
            Return m_post_task_command
        End Get
        Set(ByVal value As String)
            m_post_task_command = value
            set_Field("post_task_command", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property post_task_wait() As Boolean?
        Get
            Return m_post_task_wait
        End Get
        Set(ByVal value As Boolean?)
            m_post_task_wait = value
            set_Field("post_task_wait", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    Public Property post_task_halt() As Boolean?
        Get
            Return m_post_task_halt
        End Get
        Set(ByVal value As Boolean?)
            m_post_task_halt = value
            set_Field("post_task_halt", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' action_request and action_response are separate columns. Setting the request does not reset
    ''' the response, so a caller that needs both changed must assign both.
    ''' </summary>
    Public Property action_request() As String
        Get
            Return m_action_request
        End Get
        Set(ByVal value As String)
            m_action_request = value
            set_Field("action_request", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property action_response() As String
        Get
            Return m_action_response
        End Get
        Set(ByVal value As String)
            m_action_response = value
            set_Field("action_response", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property merge_data_files() As Boolean?
        Get
            Return m_merge_data_files
        End Get
        Set(ByVal value As Boolean?)
            m_merge_data_files = value
            set_Field("merge_data_files", New DaemonDataField(value, eDaemonDataFieldType.Bool))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' search_priority, like follow_up, is a Short? recorded as DaemonDataTypeSmallInt, and its
    ''' type limits it to -32768 to 32767.
    ''' </summary>
    Public Property search_priority() As Short?
        Get
            Return m_search_priority
        End Get
        Set(ByVal value As Short?)
            m_search_priority = value
            set_Field("search_priority", New DaemonDataField(value, eDaemonDataFieldType.DaemonDataTypeSmallInt))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' mascot_user_id is set separately from user_name; neither is derived from the other.
    ''' </summary>
    Public Property mascot_user_id() As String
        Get
            Return m_mascot_user_id
        End Get
        Set(ByVal value As String)
            m_mascot_user_id = value
            set_Field("mascot_user_id", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' filter_fields and export_fields are each stored as one string; no splitting or parsing of a
    ''' list happens in this class.
    ''' </summary>
    Public Property filter_fields() As String
        Get
            Return m_filter_fields
        End Get
        Set(ByVal value As String)
            m_filter_fields = value
            set_Field("filter_fields", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property export_fields() As String
        Get
            Return m_export_fields
        End Get
        Set(ByVal value As String)
            m_export_fields = value
            set_Field("export_fields", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' True when the task belongs to this computer (names compared without regard to case).
    ''' </summary>
    Public Function IsLocalTask() As Boolean
        ' String.Compare with ignoreCase True compares by the current culture without regard to
        ' case: "LAB-PC" against a machine name of "lab-pc" gives 0 and so True. A computer_name
        ' of Nothing sorts before any string, gives a non-zero result and returns False, and ""
        ' also returns False because the machine name is not empty.
        Return String.Compare(computer_name, Environment.MachineName, True) = 0
    End Function

#Region "Fields"
    ''' <summary>
    ''' Every backing field starts as Nothing, so a new row reads Nothing from every property and
    ''' this class records no field until a setter runs.
    ''' </summary>
    Private m_task_UID As Integer? = Nothing
    Private m_task_label As String = Nothing
    Private m_parameter_set As String = Nothing
    Private m_import_filter As String = Nothing
    Private m_filter_options As String = Nothing
    Private m_schedule_type As String = Nothing
    Private m_new_files_only As Boolean? = Nothing
    Private m_start_time As Date? = Nothing
    Private m_monitor_directory As String = Nothing
    Private m_monitor_filename As String = Nothing
    Private m_follow_up As Short? = Nothing
    Private m_fu_score As Integer? = Nothing
    Private m_fu_repeat As Boolean? = Nothing
    Private m_fu_number As Integer? = Nothing
    Private m_fu_interval As String = Nothing
    Private m_fu_move As Boolean? = Nothing
    Private m_fu_discard As Boolean? = Nothing
    Private m_fu_task As String = Nothing
    Private m_task_status As String = Nothing
    Private m_sub_directories As Boolean? = Nothing
    Private m_user_name As String = Nothing
    Private m_computer_name As String = Nothing
    Private m_auto_print As Boolean? = Nothing
    Private m_pre_task_command As String = Nothing
    Private m_pre_task_wait As Boolean? = Nothing
    Private m_pre_task_halt As Boolean? = Nothing
    Private m_pre_search_command As String = Nothing
    Private m_pre_search_wait As Boolean? = Nothing
    Private m_pre_search_halt As Boolean? = Nothing
    Private m_post_search_command As String = Nothing
    Private m_post_search_wait As Boolean? = Nothing
    Private m_post_search_halt As Boolean? = Nothing
    Private m_post_task_command As String = Nothing
    Private m_post_task_wait As Boolean? = Nothing
    Private m_post_task_halt As Boolean? = Nothing
    Private m_action_request As String = Nothing
    Private m_action_response As String = Nothing
    Private m_merge_data_files As Boolean? = Nothing
    Private m_search_priority As Short? = Nothing
    Private m_mascot_user_id As String = Nothing
    Private m_filter_fields As String = Nothing
    Private m_export_fields As String = Nothing
#End Region
End Class
