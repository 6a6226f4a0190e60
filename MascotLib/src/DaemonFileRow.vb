Imports MascotDataAccess

''' <summary>
''' One row of Mascot_Daemon_Files, with the setter pattern of DaemonResultRow.
''' </summary>
Public Class DaemonFileRow
    Inherits DaemonDataRecord

    ''' <summary>
    ''' The setter stores the backing field, then the record field with its type tag, then sets
    ''' Dirty. Assigning the same value again still marks the row changed.
    ''' </summary>
    Public Property file_number() As Integer?
        Get
            Return m_file_number
        End Get
        Set(ByVal value As Integer?)
            m_file_number = value
            set_Field("file_number", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    Public Property task_UID() As Integer?
        Get
            Return m_task_UID
        End Get
        Set(ByVal value As Integer?)
            m_task_UID = value
            set_Field("task_UID", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    Public Property file_name() As String
        Get
            Return m_file_name
        End Get
        Set(ByVal value As String)
            m_file_name = value
            ' file_name, like every String property here, is passed on as given, so a Nothing name
            ' stays Nothing rather than becoming an empty string.
            set_Field("file_name", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Integer? holds at most 2,147,483,647, so a size of 3,000,000,000 bytes does not fit in
    ''' file_size.
    ''' </summary>
    Public Property file_size() As Integer?
        Get
            Return m_file_size
        End Get
        Set(ByVal value As Integer?)
            m_file_size = value
            set_Field("file_size", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' size_checked and next_action take Date?, so either can be cleared to Nothing, and a field
    ''' value of Nothing is sent as DBNull by AddParameter.
    ''' </summary>
    Public Property size_checked() As Date?
        Get
            Return m_size_checked
        End Get
        Set(ByVal value As Date?)
            m_size_checked = value
            set_Field("size_checked", New DaemonDataField(value, eDaemonDataFieldType.DateTime))
            Dirty = True
        End Set
    End Property

    Public Property next_action() As Date?
        Get
            Return m_next_action
        End Get
        Set(ByVal value As Date?)
            m_next_action = value
            set_Field("next_action", New DaemonDataField(value, eDaemonDataFieldType.DateTime))
            Dirty = True
        End Set
    End Property

    Public Property mascot_task_id() As String
        Get
            Return m_mascot_task_id
        End Get
        Set(ByVal value As String)
            m_mascot_task_id = value
            set_Field("mascot_task_id", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property intermediate() As String
        Get
            Return m_intermediate
        End Get
        Set(ByVal value As String)
            m_intermediate = value
            set_Field("intermediate", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property file_comment() As String
        Get
            Return m_file_comment
        End Get
        Set(ByVal value As String)
            m_file_comment = value
            set_Field("file_comment", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property peak_list() As String
        Get
            Return m_peak_list
        End Get
        Set(ByVal value As String)
            m_peak_list = value
            set_Field("peak_list", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' sample_number is nullable like file_number, task_UID and file_size, so an unset or cleared
    ''' value is Nothing rather than 0.
    ''' </summary>
    Public Property sample_number() As Integer?
        Get
            Return m_sample_number
        End Get
        Set(ByVal value As Integer?)
            m_sample_number = value
            set_Field("sample_number", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

#Region "Fields"
    ''' <summary>
    ''' Backing fields start as Nothing. Only the setters update both a backing field and its record
    ''' field, so writing a record field directly by name leaves the getter returning the old value.
    ''' </summary>
    Private m_file_number As Integer? = Nothing
    Private m_task_UID As Integer? = Nothing
    Private m_file_name As String = Nothing
    Private m_file_size As Integer? = Nothing
    Private m_size_checked As Date? = Nothing
    Private m_next_action As Date? = Nothing
    Private m_mascot_task_id As String = Nothing
    Private m_intermediate As String = Nothing
    Private m_file_comment As String = Nothing
    Private m_peak_list As String = Nothing
    Private m_sample_number As Integer? = Nothing
#End Region
End Class
