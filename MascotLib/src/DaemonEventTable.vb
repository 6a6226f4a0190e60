Imports MascotDataAccess

''' <summary>
''' One row of the event table Daemon_Event, as MascotLog writes it, with the setter pattern of
''' DaemonResultRow. event_number is given by the database when the row is added.
''' </summary>
Public Class DaemonEventRow
    Inherits DaemonDataRecord

    ''' <summary>
    ''' Each setter keeps its backing field and the record's named field in step and marks the row
    ''' changed. DaemonOdbcCommand's AddNew and Update read fields by name through FieldNames and
    ''' Field.
    ''' </summary>
    Public Property event_number() As Integer?
        Get
            Return m_event_number
        End Get
        Set(ByVal value As Integer?)
            m_event_number = value
            set_Field("event_number", New DaemonDataField(value, eDaemonDataFieldType.Integer))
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

    Public Property event_type() As String
        Get
            Return m_event_type
        End Get
        Set(ByVal value As String)
            m_event_type = value
            set_Field("event_type", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Nothing is allowed here, as in the other nullable setters, and a field value of Nothing is
    ''' sent as DBNull by AddParameter.
    ''' </summary>
    Public Property date_time() As DateTime?
        Get
            Return m_date_time
        End Get
        Set(ByVal value As DateTime?)
            m_date_time = value
            set_Field("date_time", New DaemonDataField(value, eDaemonDataFieldType.DateTime))
            Dirty = True
        End Set
    End Property

    Public Property task_number() As Integer?
        Get
            Return m_task_number
        End Get
        Set(ByVal value As Integer?)
            m_task_number = value
            set_Field("task_number", New DaemonDataField(value, eDaemonDataFieldType.Integer))
            Dirty = True
        End Set
    End Property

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

    Public Property data_file() As String
        Get
            Return m_data_file
        End Get
        Set(ByVal value As String)
            m_data_file = value
            set_Field("data_file", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

    Public Property message() As String
        Get
            Return m_message
        End Get
        Set(ByVal value As String)
            m_message = value
            set_Field("message", New DaemonDataField(value, eDaemonDataFieldType.String))
            Dirty = True
        End Set
    End Property

#Region "Fields"
    ''' <summary>
    ''' All backing fields start as Nothing and change only through the setters, which also write
    ''' the record field. Setting a record field directly by name leaves the property getter
    ''' unchanged.
    ''' </summary>
    Private m_event_number As Integer? = Nothing
    Private m_user_name As String = Nothing
    Private m_computer_name As String = Nothing
    Private m_event_type As String = Nothing
    Private m_date_time As DateTime? = Nothing
    Private m_task_number As Integer? = Nothing
    Private m_task_label As String = Nothing
    Private m_data_file As String = Nothing
    Private m_message As String = Nothing
#End Region
End Class

''' <summary>
''' The event table as a list of DaemonEventRow, following the load, find and write pattern of
''' DaemonHeartbeatTable.
''' </summary>
Public Class DaemonEventTable
    Inherits List(Of DaemonEventRow)
    Implements IDaemonDataSource

    ''' <summary>
    ''' Created once in the constructor. Every load and write, and the SortString and ClauseString
    ''' settings, go through this one object.
    ''' </summary>
    Private m_Events As DaemonEventMethods = Nothing

    Private Const m_ksSource As String = "Daemon_Event"

    Public Sub New(ByRef conn As MascotDBConnection)
        m_Events = New DaemonEventMethods(conn)
    End Sub

    ''' <summary>
    ''' A new row, not yet in this list or the database; AddNew stores it.
    ''' </summary>
    Public Function NewDaemonEventRow() As DaemonEventRow
        Return New DaemonEventRow()
    End Function

    ''' <summary>
    ''' Looking up a DataRow column by name throws ArgumentException when the column is missing, so
    ''' the query must return all nine columns.
    ''' </summary>
    Private Function CreateDaemonEvent(ByVal dr As DataRow) As DaemonEventRow
        Dim row As New DaemonEventRow()
        With row
            .event_number = DBHelper.GetFieldInteger(dr("event_number"))
            .user_name = DBHelper.GetFieldString(dr("user_name"))
            .computer_name = DBHelper.GetFieldString(dr("computer_name"))
            .event_type = DBHelper.GetFieldString(dr("event_type"))
            .date_time = DBHelper.GetFieldDate(dr("date_time"))
            .task_number = DBHelper.GetFieldInteger(dr("task_number"))
            .task_label = DBHelper.GetFieldString(dr("task_label"))
            .data_file = DBHelper.GetFieldString(dr("data_file"))
            .message = DBHelper.GetFieldString(dr("message"))
        End With
        ' The setters above all set Dirty, so it is cleared last; otherwise every loaded row would
        ' count as changed and Update would rewrite it.
        row.Dirty = False
        Return row
    End Function

    ''' <summary>
    ''' Returns True as soon as one row is dirty, and an empty list gives False.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each e As DaemonEventRow In Me
                If e.Dirty Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property Source() As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property

    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        ' The list is cleared before the query, so rows are never doubled, and a query that throws
        ' leaves the list empty.
        Me.Clear()
        Dim ds As DataSet = m_Events.GetEvents()
        ' Tables(0) must exist even when no row comes back; in that case the loop adds nothing and
        ' Reload returns 0.
        For Each dr As DataRow In ds.Tables(0).Rows
            Me.Add(CreateDaemonEvent(dr))
        Next
        Return Me.Count
    End Function

    ''' <summary>
    ''' Writes one statement per dirty row, in list order, and skips clean rows. For example, three
    ''' loaded rows with one message changed give one update.
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update
        For Each e As DaemonEventRow In Me
            If e.Dirty Then
                m_Events.Update(e)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the given record whether or not it is dirty and whether or not it is in this list.
    ''' </summary>
    Public Sub Update(ByVal record As DaemonDataRecord) Implements IDaemonDataSource.Update
        m_Events.Update(record)
    End Sub

    ''' <summary>
    ''' The record is not added to this list, so Count, Dirty and Update ignore it until Reload.
    ''' </summary>
    Public Function AddNew(ByVal record As DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        Return m_Events.AddNew(record)
    End Function

    ''' <summary>
    ''' Only the database row is removed; the object stays in this list until Reload.
    ''' </summary>
    Public Sub Delete(ByVal record As DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_Events.Delete(record)
    End Sub

    ''' <summary>
    ''' No copy is kept here; the value lives in m_Events, the object that Reload queries.
    ''' </summary>
    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_Events.SortString
        End Get
        Set(ByVal value As String)
            m_Events.SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Like SortString, this is delegated to m_Events and no copy is kept here.
    ''' </summary>
    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_Events.ClauseString
        End Get
        Set(ByVal value As String)
            m_Events.ClauseString = value
        End Set
    End Property

End Class
