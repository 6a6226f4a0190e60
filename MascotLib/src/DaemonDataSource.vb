' Keeps in-memory lists of daemon database rows and persists them through IDaemonDataSource,
' handing every database call to a methods object built from the connection. The record classes
' here share one setter pattern: store the value in a private field, register a typed
' DaemonDataField under a column name in the base record, and set Dirty. Reload clears a table and
' rebuilds it from the first table of the returned DataSet, then clears each new row's Dirty flag
' so freshly loaded rows count as unchanged. The lookups by file number, file name and computer
' name search only what Reload has loaded, so a table must be reloaded before they can find
' anything. Update(record), AddNew and Delete write straight to the database without touching the
' in-memory list, so another Reload is needed before those changes show up in it.
Option Strict On

Imports MascotDataAccess

''' <summary>
''' A list of file rows that also acts as a data source: list operations act on loaded rows only,
''' while persistence goes through m_FileSet.
''' </summary>
Public Class DaemonFileTable
    Inherits List(Of DaemonFileRow)
    Implements IDaemonDataSource
    ''' <summary>
    ''' Created once in the constructor and used for every database read and write in this class. It
    ''' also holds the sort and clause strings exposed below.
    ''' </summary>
    Private m_FileSet As DaemonFileMethods = Nothing
    ''' <summary>
    ''' Only handed to the DaemonFileMethods constructor. The task-specific methods below take their
    ''' own task ID argument instead of reading this field.
    ''' </summary>
    Private m_iTaskID As Integer = 0

    ''' <summary>
    ''' Returned by Source, so callers can tell which table this data source represents.
    ''' </summary>
    Private Const m_ksSource As String = "Mascot_Daemon_Files"

    ''' <summary>
    ''' The connection is only passed on to DaemonFileMethods. This class keeps no reference of its
    ''' own to it.
    ''' </summary>
    Public Sub New(ByRef conn As MascotDBConnection, ByVal iTaskID As Integer)
        m_iTaskID = iTaskID
        m_FileSet = New DaemonFileMethods(conn, m_iTaskID)
    End Sub

    ''' <summary>
    ''' Chains to the main constructor with -1 as the task ID. What -1 means is decided by
    ''' DaemonFileMethods.
    ''' </summary>
    Public Sub New(ByRef conn As MascotDBConnection)
        Me.New(conn, -1)
    End Sub

    ''' <summary>
    ''' Linear search of the loaded rows; returns the first row whose file number matches, or
    ''' Nothing. No database query is made, so a row that exists only in the database is not found
    ''' until Reload brings it in.
    ''' </summary>
    Public Function GetFileNumber(ByVal iFileNumber As Integer) As DaemonFileRow
        Dim frow As DaemonFileRow = Nothing
        For Each f As DaemonFileRow In Me
            If f.file_number.Value = iFileNumber Then
                frow = f
                Exit For
            End If
        Next
        Return frow
    End Function

    ''' <summary>
    ''' Linear search of the loaded rows for the first exact name match, or Nothing. VB's = on
    ''' strings treats Nothing and "" as equal, so passing either one matches a row whose name is
    ''' Nothing or empty.
    ''' </summary>
    Public Function GetFileName(ByVal sFileName As String) As DaemonFileRow
        Dim frow As DaemonFileRow = Nothing
        For Each f As DaemonFileRow In Me
            If f.file_name = sFileName Then
                frow = f
                Exit For
            End If
        Next
        Return frow
    End Function

    ''' <summary>
    ''' Unlike GetFileName, this asks the database directly, so it also sees rows that were never
    ''' loaded. The row it builds is returned but not added to this list.
    ''' </summary>
    Public Function GetFileNameWithTask(ByVal sFileName As String, ByVal iTaskID As Integer) As DaemonFileRow
        Dim frow As DaemonFileRow = Nothing
        Dim dsFound As DataSet
        dsFound = m_FileSet.GetFileNameWithTask(sFileName, iTaskID)
        ' The query is expected to match at most one row for a name within a task. Zero rows gives
        ' Nothing and one row is converted; the else branch handles two or more.
        Select Case dsFound.Tables(0).Rows.Count
            Case 0
                ' OK. frow is Nothing: no such file name in specified task
            Case 1
                frow = CreateDaemonFile(dsFound.Tables(0).Rows(0))
            Case Else
                ' Reports the duplicate to the caller instead of picking one row at random, so a
                ' broken uniqueness rule in the data surfaces immediately.
                Throw New ApplicationException("Too many rows returned from GetFileNameWithTask")
        End Select
        Return frow
    End Function

    ''' <summary>
    ''' Used only by Reload. It both converts the row and appends it, and returns the new row in
    ''' case a caller needs it.
    ''' </summary>
    Private Function AddRow(ByVal dr As DataRow) As DaemonFileRow
        Dim row As DaemonFileRow = Me.CreateDaemonFile(dr)
        MyBase.Add(row)
        Return row
    End Function

    ''' <summary>
    ''' Maps each named column through the DBHelper getters into a detached row. A missing column
    ''' name makes dr.Item throw, so the query behind GetFiles and GetFileNameWithTask must return
    ''' all these columns.
    ''' </summary>
    Private Function CreateDaemonFile(ByVal dr As DataRow) As DaemonFileRow
        Dim row As New DaemonFileRow()
        With row
            .next_action = DBHelper.GetFieldDate(dr.Item("next_action"))
            .mascot_task_id = DBHelper.GetFieldString(dr.Item("mascot_task_id"))
            .file_number = DBHelper.GetFieldInteger(dr.Item("file_number"))
            .intermediate = DBHelper.GetFieldString(dr.Item("intermediate"))
            .task_UID = DBHelper.GetFieldInteger(dr.Item("task_UID"))
            .file_name = DBHelper.GetFieldString(dr.Item("file_name"))
            .file_size = DBHelper.GetFieldInteger(dr.Item("file_size"))
            .size_checked = DBHelper.GetFieldDate(dr.Item("size_checked"))
            .file_comment = DBHelper.GetFieldString(dr.Item("file_comment"))
            .peak_list = DBHelper.GetFieldString(dr.Item("peak_list"))
            .sample_number = DBHelper.GetFieldInteger(dr.Item("sample_number"))
        End With
        ' Assigning the properties above may mark the row dirty, as the setters of the row classes
        ' in this file do. Clearing it makes a just-loaded row count as unchanged, so Update()
        ' does not write it straight back.
        row.Dirty = False
        Return row
    End Function

    ''' <summary>
    ''' Deletes from the database first, then drops the matching rows from the in-memory list. The
    ''' list stays in step without a full Reload.
    ''' </summary>
    Public Sub DeleteForTaskID(ByVal iTaskID As Integer)
        Dim i As Integer

        m_FileSet.DeleteForTaskID(iTaskID)

        Dim dr As DaemonFileRow = Nothing
        i = 0
        ' An index loop is used because removing items inside For Each would end the enumeration
        ' with an exception. After RemoveAt, i is stepped back so the item that slid into slot i
        ' gets checked. Example: task_UIDs [5,7,7,3] with ID 7 removes index 1, rechecks index 1
        ' (the second 7), removes it, and leaves [5,3].
        While i < Me.Count
            dr = Me.Item(i)
            If dr.task_UID.Value = iTaskID Then
                Me.RemoveAt(i)
                i = i - 1
            End If
            i = i + 1
        End While

    End Sub

    ''' <summary>
    ''' True as soon as any loaded row is dirty; an empty list returns False. Unsaved changes from
    ''' Update(record) or AddNew are not counted, because those records are not in the list.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each f As DaemonFileRow In Me
                If f.Dirty Then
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

    ''' <summary>
    ''' Clear runs first, so any unsaved edits to loaded rows are discarded. Only the first table of
    ''' the DataSet is read. The return value is the new row count, 0 when nothing came back.
    ''' </summary>
    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        Me.Clear()
        Dim ds As DataSet = m_FileSet.GetFiles()
        For Each dr As DataRow In ds.Tables(0).Rows
            Me.AddRow(dr)
        Next
        Return MyBase.Count
    End Function
    ''' <summary>
    ''' Sends each dirty row to the database one at a time, in list order. This method itself does
    ''' not clear the rows' Dirty flags.
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update
        For Each dr As DaemonFileRow In Me
            If dr.Dirty Then
                m_FileSet.Update(dr)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the given record whatever its Dirty state and whether or not it is in this list.
    ''' </summary>
    Public Sub Update(ByVal record As DaemonDataRecord) Implements IDaemonDataSource.Update
        m_FileSet.Update(record)
    End Sub
    ''' <summary>
    ''' The new file number is the database's current maximum plus one: a maximum of 41 gives 42. It
    ''' is written into the record before the insert, so the caller can read it from the record as
    ''' well as from the return value. The cast means the record must be a DaemonFileRow; any other
    ''' DaemonDataRecord throws InvalidCastException. The record is not added to this list.
    ''' </summary>
    Public Overloads Function AddNew(ByVal record As DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        Dim iFileNumber As Integer
        iFileNumber = m_FileSet.GetMaxFileNumber() + 1
        CType(record, DaemonFileRow).file_number = iFileNumber ' in case caller needs to know
        m_FileSet.AddNew(record)
        Return iFileNumber
    End Function
    ''' <summary>
    ''' Removes the record from the database only. A loaded copy stays in this list until the next
    ''' Reload or DeleteForTaskID.
    ''' </summary>
    Public Overloads Sub Delete(ByVal record As DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_FileSet.Delete(record)
    End Sub

    ''' <summary>
    ''' Pass-through to the methods object, so the value lives there and not in this class.
    ''' </summary>
    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_FileSet.SortString
        End Get
        Set(ByVal value As String)
            m_FileSet.SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through like SortString; setting it here changes the state held by m_FileSet.
    ''' </summary>
    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_FileSet.ClauseString
        End Get
        Set(ByVal value As String)
            m_FileSet.ClauseString = value
        End Set
    End Property

End Class

''' <summary>
''' A record for one heartbeat entry. Each setter keeps a local copy for the getter and registers
''' the same value as a typed field in the base record, which is what makes the row dirty.
''' </summary>
Public Class DaemonHeartbeatRow
    Inherits DaemonDataRecord

    ''' <summary>
    ''' Nothing until set; the Nullable types let a database null be held without a sentinel value.
    ''' </summary>
    Private m_row_number As Nullable(Of Integer) = Nothing
    Private m_computer_name As String = Nothing
    Private m_last_modified As Nullable(Of DateTime) = Nothing

    Public Property row_number() As Nullable(Of Integer)
        Get
            Return Me.m_row_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            Me.m_row_number = Value
            ' Registered as column_LargeInt even though the property type is Integer, so the
            ' declared column type and the property's range differ.
            MyBase.Field("row_number") = New DaemonDataField(Value, eDaemonDataFieldType.column_LargeInt)
            MyBase.Dirty = True
        End Set
    End Property

    Public Property computer_name() As String
        Get
            Return Me.m_computer_name
        End Get
        Set(ByVal Value As String)
            Me.m_computer_name = Value
            ' The column key is the literal "computer_name", so it must match the column name used
            ' by DaemonHeartbeatMethods.
            MyBase.Field("computer_name") = _
                New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property

    Public Property last_modified() As Nullable(Of DateTime)
        Get
            Return Me.m_last_modified
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            Me.m_last_modified = Value
            MyBase.Field("last_modified") = _
                New DaemonDataField(Value, eDaemonDataFieldType.column_DateTime)
            MyBase.Dirty = True
        End Set
    End Property

End Class

''' <summary>
''' The same data-source pattern as DaemonFileTable, without a task ID. Every database operation
''' goes through m_Heartbeats.
''' </summary>
Public Class DaemonHeartbeatTable
    Inherits List(Of DaemonHeartbeatRow)
    Implements IDaemonDataSource

    ''' <summary>
    ''' Created once in the constructor and shared by every database call and by the sort and clause
    ''' strings.
    ''' </summary>
    Private m_Heartbeats As DaemonHeartbeatMethods = Nothing

    ''' <summary>
    ''' Returned by Source to identify this data source's table.
    ''' </summary>
    Private Const m_ksSource As String = "Mascot_Daemon_Heartbeat"

    Public Sub New(ByRef conn As MascotDBConnection)
        m_Heartbeats = New DaemonHeartbeatMethods(conn)
    End Sub

    ''' <summary>
    ''' Linear search of the loaded rows for the first exact match, or Nothing. With VB string
    ''' equality, Nothing and "" match each other.
    ''' </summary>
    Public Function GetComputerName(ByVal sComputerName As String) As DaemonHeartbeatRow
        Dim hrow As DaemonHeartbeatRow = Nothing
        For Each h As DaemonHeartbeatRow In Me
            If h.computer_name = sComputerName Then
                hrow = h
                Exit For
            End If
        Next
        Return hrow
    End Function

    Private Function AddRow(ByVal dr As DataRow) As DaemonHeartbeatRow
        Dim row As DaemonHeartbeatRow = Me.CreateDaemonHeartbeat(dr)
        MyBase.Add(row)
        Return row
    End Function

    ''' <summary>
    ''' Sets the three columns through the property setters, each of which sets Dirty to True.
    ''' </summary>
    Private Function CreateDaemonHeartbeat(ByVal dr As DataRow) As DaemonHeartbeatRow
        Dim row As New DaemonHeartbeatRow()
        With row
            .row_number = DBHelper.GetFieldInteger(dr.Item("row_number"))
            .computer_name = DBHelper.GetFieldString(dr.Item("computer_name"))
            .last_modified = DBHelper.GetFieldDate(dr.Item("last_modified"))
        End With
        ' Undoes the Dirty flag the setters just raised. Without this, the first Update() after
        ' Reload would write every loaded heartbeat back unchanged.
        row.Dirty = False
        Return row
    End Function

    Public ReadOnly Property Dirty() As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each h As DaemonHeartbeatRow In Me
                If h.Dirty Then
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

    ''' <summary>
    ''' Discards the current list, including unsaved edits, and rebuilds it from the first table
    ''' returned. Returns the number of rows loaded.
    ''' </summary>
    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        Me.Clear()
        Dim ds As DataSet = Me.m_Heartbeats.GetHeartbeats
        For Each dr As DataRow In ds.Tables(0).Rows
            Me.AddRow(dr)
        Next
        Return MyBase.Count
    End Function
    ''' <summary>
    ''' Writes only rows flagged dirty, one call each. Rows changed only through Update(record) or
    ''' AddNew are not in the list, so they are not seen here.
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update
        For Each dr As DaemonHeartbeatRow In Me
            If dr.Dirty Then
                m_Heartbeats.Update(dr)
            End If
        Next
    End Sub

    Public Sub Update(ByVal record As DaemonDataRecord) Implements IDaemonDataSource.Update
        Me.m_Heartbeats.Update(record)
    End Sub
    ''' <summary>
    ''' Unlike the file table, no number is computed here. The return value is whatever
    ''' DaemonHeartbeatMethods.AddNew returns, and the record is not added to this list.
    ''' </summary>
    Public Overloads Function AddNew(ByVal record As DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        Return Me.m_Heartbeats.AddNew(record)
    End Function
    ''' <summary>
    ''' Database-only delete; any loaded copy remains in the list until Reload.
    ''' </summary>
    Public Overloads Sub Delete(ByVal record As DaemonDataRecord) Implements IDaemonDataSource.Delete
        Me.m_Heartbeats.Delete(record)
    End Sub

    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return Me.m_Heartbeats.SortString
        End Get
        Set(ByVal value As String)
            Me.m_Heartbeats.SortString = value
        End Set
    End Property

    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return Me.m_Heartbeats.ClauseString
        End Get
        Set(ByVal value As String)
            Me.m_Heartbeats.ClauseString = value
        End Set
    End Property

End Class

''' <summary>
''' A parameter-set record. Every property setter stores the value locally, registers a
''' DaemonDataField under a literal column key, and sets Dirty. Single properties are tagged
''' column_Single, Integer ones column_Integer, strings column_String and the timestamp
''' column_DateTime.
''' </summary>
Public Class DaemonParamsRow
    Inherits DaemonDataRecord

    ''' <summary>
    ''' Each backing field starts as Nothing. Numeric ones are Nullable so an unset or null column
    ''' is distinct from zero.
    ''' </summary>
    Private m_parameter_set_label As String = Nothing
    Private m_COM As String = Nothing
    Private m_SEG As Nullable(Of Single) = Nothing
    Private m_TOL As Nullable(Of Single) = Nothing
    Private m_TOLU As String = Nothing
    Private m_ITOL As Nullable(Of Single) = Nothing
    Private m_ITOLU As String = Nothing
    Private m_PFA As Nullable(Of Integer) = Nothing
    Private m_DB As String = Nothing
    Private m_MODS As String = Nothing
    Private m_MASS As String = Nothing
    Private m_CLE As String = Nothing
    Private m_SEARCH As String = Nothing
    Private m_USERNAME As String = Nothing
    Private m_USEREMAIL As String = Nothing
    Private m_CHARGE As String = Nothing
    Private m_REPORT As Nullable(Of Integer) = Nothing
    Private m_OVERVIEW As String = Nothing
    Private m_FORMAT As String = Nothing
    Private m_IT_MODS As String = Nothing
    Private m_PRECURSOR As Nullable(Of Single) = Nothing
    Private m_TAXONOMY As String = Nothing
    Private m_REPTYPE As String = Nothing
    Private m_ICAT As String = Nothing
    Private m_INSTRUMENT As String = Nothing
    Private m_QUANTITATION As String = Nothing
    Private m_PEP_ISOTOPE_ERROR As Nullable(Of Integer) = Nothing
    Private m_DECOY As String = Nothing
    Private m_ERRORTOLERANT As String = Nothing
    Private m_msm_user_name As String = Nothing
    Private m_msm_group_name As String = Nothing
    Private m_mascot_server As String = Nothing
    Private m_last_modified As Nullable(Of DateTime) = Nothing

    ''' <summary>
    ''' The getter returns only the local copy. The copy in the base record's field is what the
    ''' persistence layer receives, and both are set together here.
    ''' </summary>
    Public Property parameter_set_label() As String
        Get
            Return Me.m_parameter_set_label
        End Get
        Set(ByVal Value As String)
            Me.m_parameter_set_label = Value
            'Never set the value directly except in the set_field
            MyBase.Field("parameter_set_label") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property COM() As String
        Get
            Return Me.m_COM
        End Get
        Set(ByVal Value As String)
            Me.m_COM = Value
            'Never set the value directly except in the set_field
            MyBase.Field("COM") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    ''' <summary>
    ''' A Nullable(Of Single) is passed to DaemonDataField as is, so assigning Nothing registers a
    ''' field with no value rather than 0.
    ''' </summary>
    Public Property SEG() As Nullable(Of Single)
        Get
            Return Me.m_SEG
        End Get
        Set(ByVal Value As Nullable(Of Single))
            Me.m_SEG = Value
            'Never set the value directly except in the set_field
            MyBase.Field("SEG") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_Single)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property TOL() As Nullable(Of Single)
        Get
            Return Me.m_TOL
        End Get
        Set(ByVal Value As Nullable(Of Single))
            Me.m_TOL = Value
            'Never set the value directly except in the set_field
            MyBase.Field("TOL") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_Single)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property TOLU() As String
        Get
            Return Me.m_TOLU
        End Get
        Set(ByVal Value As String)
            Me.m_TOLU = Value
            'Never set the value directly except in the set_field
            MyBase.Field("TOLU") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property ITOL() As Nullable(Of Single)
        Get
            Return Me.m_ITOL
        End Get
        Set(ByVal Value As Nullable(Of Single))
            Me.m_ITOL = Value
            'Never set the value directly except in the set_field
            MyBase.Field("ITOL") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_Single)
            MyBase.Dirty = True
        End Set
    End Property

    Public Property ITOLU() As String
        Get
            Return Me.m_ITOLU
        End Get
        Set(ByVal Value As String)
            Me.m_ITOLU = Value
            'Never set the value directly except in the set_field
            MyBase.Field("ITOLU") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    ''' <summary>
    ''' Integer-valued parameters such as this one use column_Integer, unlike row_number in the
    ''' heartbeat row, which uses column_LargeInt.
    ''' </summary>
    Public Property PFA() As Nullable(Of Integer)
        Get
            Return Me.m_PFA
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            Me.m_PFA = Value
            'Never set the value directly except in the set_field
            MyBase.Field("PFA") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_Integer)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property DB() As String
        Get
            Return Me.m_DB
        End Get
        Set(ByVal Value As String)
            Me.m_DB = Value
            'Never set the value directly except in the set_field
            MyBase.Field("DB") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property MODS() As String
        Get
            Return Me.m_MODS
        End Get
        Set(ByVal Value As String)
            Me.m_MODS = Value
            'Never set the value directly except in the set_field
            MyBase.Field("MODS") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property MASS() As String
        Get
            Return Me.m_MASS
        End Get
        Set(ByVal Value As String)
            Me.m_MASS = Value
            'Never set the value directly except in the set_field
            MyBase.Field("MASS") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property CLE() As String
        Get
            Return Me.m_CLE
        End Get
        Set(ByVal Value As String)
            Me.m_CLE = Value
            'Never set the value directly except in the set_field
            MyBase.Field("CLE") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property SEARCH() As String
        Get
            Return Me.m_SEARCH
        End Get
        Set(ByVal Value As String)
            Me.m_SEARCH = Value
            'Never set the value directly except in the set_field
            MyBase.Field("SEARCH") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property USERNAME() As String
        Get
            Return Me.m_USERNAME
        End Get
        Set(ByVal Value As String)
            Me.m_USERNAME = Value
            'Never set the value directly except in the set_field
            MyBase.Field("USERNAME") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property USEREMAIL() As String
        Get
            Return Me.m_USEREMAIL
        End Get
        Set(ByVal Value As String)
            Me.m_USEREMAIL = Value
            'Never set the value directly except in the set_field
            MyBase.Field("USEREMAIL") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property CHARGE() As String
        Get
            Return Me.m_CHARGE
        End Get
        Set(ByVal Value As String)
            Me.m_CHARGE = Value
            'Never set the value directly except in the set_field
            MyBase.Field("CHARGE") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property REPORT() As Nullable(Of Integer)
        Get
            Return Me.m_REPORT
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            Me.m_REPORT = Value
            'Never set the value directly except in the set_field
            MyBase.Field("REPORT") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_Integer)
            MyBase.Dirty = True
        End Set
    End Property

    Public Property OVERVIEW() As String
        Get
            Return Me.m_OVERVIEW
        End Get
        Set(ByVal Value As String)
            Me.m_OVERVIEW = Value
            'Never set the value directly except in the set_field
            MyBase.Field("OVERVIEW") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property FORMAT() As String
        Get
            Return Me.m_FORMAT
        End Get
        Set(ByVal Value As String)
            Me.m_FORMAT = Value
            'Never set the value directly except in the set_field
            MyBase.Field("FORMAT") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property IT_MODS() As String
        Get
            Return Me.m_IT_MODS
        End Get
        Set(ByVal Value As String)
            Me.m_IT_MODS = Value
            'Never set the value directly except in the set_field
            MyBase.Field("IT_MODS") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property PRECURSOR() As Nullable(Of Single)
        Get
            Return Me.m_PRECURSOR
        End Get
        Set(ByVal Value As Nullable(Of Single))
            Me.m_PRECURSOR = Value
            'Never set the value directly except in the set_field
            MyBase.Field("PRECURSOR") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_Single)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property TAXONOMY() As String
        Get
            Return Me.m_TAXONOMY
        End Get
        Set(ByVal Value As String)
            Me.m_TAXONOMY = Value
            'Never set the value directly except in the set_field
            MyBase.Field("TAXONOMY") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property

    Public Property REPTYPE() As String
        Get
            Return Me.m_REPTYPE
        End Get
        Set(ByVal Value As String)
            Me.m_REPTYPE = Value
            'Never set the value directly except in the set_field
            MyBase.Field("REPTYPE") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property ICAT() As String
        Get
            Return Me.m_ICAT
        End Get
        Set(ByVal Value As String)
            Me.m_ICAT = Value
            'Never set the value directly except in the set_field
            MyBase.Field("ICAT") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property INSTRUMENT() As String
        Get
            Return Me.m_INSTRUMENT
        End Get
        Set(ByVal Value As String)
            Me.m_INSTRUMENT = Value
            'Never set the value directly except in the set_field
            MyBase.Field("INSTRUMENT") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property QUANTITATION() As String
        Get
            Return Me.m_QUANTITATION
        End Get
        Set(ByVal Value As String)
            Me.m_QUANTITATION = Value
            'Never set the value directly except in the set_field
            MyBase.Field("QUANTITATION") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property PEP_ISOTOPE_ERROR() As Nullable(Of Integer)
        Get
            Return Me.m_PEP_ISOTOPE_ERROR
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            Me.m_PEP_ISOTOPE_ERROR = Value
            'Never set the value directly except in the set_field
            MyBase.Field("PEP_ISOTOPE_ERROR") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_Integer)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property DECOY() As String
        Get
            Return Me.m_DECOY
        End Get
        Set(ByVal Value As String)
            Me.m_DECOY = Value
            'Never set the value directly except in the set_field
            MyBase.Field("DECOY") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    Public Property ERRORTOLERANT() As String
        Get
            Return Me.m_ERRORTOLERANT
        End Get
        Set(ByVal Value As String)
            Me.m_ERRORTOLERANT = Value
            'Never set the value directly except in the set_field
            MyBase.Field("ERRORTOLERANT") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    ''' <summary>
    ''' The field key is "msuser_name", not the property name. Anything that reads this value from
    ''' the base record must use that key.
    ''' </summary>
    Public Property msm_user_name() As String
        Get
            Return Me.m_msm_user_name
        End Get
        Set(ByVal Value As String)
            Me.m_msm_user_name = Value
            'Never set the value directly except in the set_field
            MyBase.Field("msuser_name") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property


    ''' <summary>
    ''' As with msm_user_name, the key registered here is "msgroup_name", which differs from the
    ''' property name.
    ''' </summary>
    Public Property msm_group_name() As String
        Get
            Return Me.m_msm_group_name
        End Get
        Set(ByVal Value As String)
            Me.m_msm_group_name = Value
            'Never set the value directly except in the set_field
            MyBase.Field("msgroup_name") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property

    Public Property mascot_server() As String
        Get
            Return Me.m_mascot_server
        End Get
        Set(ByVal Value As String)
            Me.m_mascot_server = Value
            'Never set the value directly except in the set_field
            MyBase.Field("mascot_server") = _
             New DaemonDataField(Value, eDaemonDataFieldType.column_String)
            MyBase.Dirty = True
        End Set
    End Property
    ''' <summary>
    ''' Like the other setters, assigning this timestamp also marks the whole row dirty, so setting
    ''' it alone is enough to make the row count as changed.
    ''' </summary>
    Public Property last_modified() As Nullable(Of DateTime)
        Get
            Return Me.m_last_modified
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            Me.m_last_modified = Value
            MyBase.Field("last_modified") = _
                New DaemonDataField( _
                Value, eDaemonDataFieldType.column_DateTime)
            MyBase.Dirty = True
        End Set
    End Property


End Class
