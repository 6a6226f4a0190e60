Imports MascotDataAccess
Imports System.Text
Imports System.IO

''' <summary>
''' MascotDaemon class to manage text log file.
''' </summary>
''' <remarks>
''' 	It writes event information to the Mascot_Daemon_Event_Log.csv text file
''' 	which is located in the data folder.  This file may be viewed and
''' 	filtered in Excel. If selected the event log will also track events
''' 	to the DAEMON_EVENT SQL table.
''' 	Requires:
''' 		MascotDataAccess.MascotDBConnection;
''' 		DaemonEventTable
''' </remarks>
Public Class MascotLog
    Implements IDisposable

    'private file pointers
    Private m_twLogFile As TextWriter = Nothing
    Private m_fsLogFile As FileStream = Nothing
    Private m_srEventLog As StreamReader = Nothing
    Private m_Log2Table As Boolean = False
    Private m_strADOConnect As String
    Private m_iOdbcDbEngine As Integer
    ''' <summary>
    ''' Defaults to ReadWrite, which neither AddEvent nor the read members accept, so Open must
    ''' be called with Read or Write before any logging or reading.
    ''' </summary>
    Private m_AccessType As FileAccess = FileAccess.ReadWrite

    Public Enum eEventLevel
        eInformation = 0
        eWarning = 1
        eError = 2
        ' The levels under the names the Distiller checks use.
        INF = eInformation
        NORM = eInformation
        ERR = eError
        ERRORLEVEL = eError
    End Enum

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Close()
    End Sub

    ''' <summary>
    ''' Gets a value that indicates whether the logfile is open and at the end of the stream.
    ''' </summary>
    ''' <value>true if the open file is at the end of the stream, otherwise false.</value>
    Public ReadOnly Property EndOfStream() As Boolean
        Get
            ' Reading requires Open(FileAccess.Read). A missing log file leaves the reader
            ' Nothing and this returns True, so read loops end at once.
            If Not m_AccessType = FileAccess.Read Then
                Throw New System.ApplicationException("MascotLog not opened in read mode")
            End If
            If m_srEventLog Is Nothing Then
                Me.OpenForReading()
            End If
            Return m_srEventLog Is Nothing OrElse m_srEventLog.EndOfStream
        End Get
    End Property

    'constructor
    ''' <summary>
    ''' Log MascotLog events to a text file (.csv) and create Windows event log entries 
    ''' as appropriate.
    ''' </summary>
    ''' <remarks>
    ''' The default constructor writes events to the text file only.
    ''' </remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Log MascotLog events to a text file( .csv ) and create Windows event log entries 
    ''' as appropriate. MascotLog events can be written to the database event log.
    ''' </summary>
    ''' <remarks>
    ''' When the constructor is called with Log2Table = True, the class writes events to 
    ''' the 
    ''' 	- text file( .csv ) 
    ''' 	- database Daemon_Event table
    ''' 	- Windows Event Viewer
    ''' </remarks>
    Public Sub New(ByVal Log2Table As Boolean)
        m_Log2Table = Log2Table
    End Sub

    ''' <summary>
    ''' Log MascotLog events to a text file( .csv ) and create Windows event log entries 
    ''' as appropriate. MascotLog events can be written to the database event log.
    ''' </summary>
    ''' <param name="strADOConnect">The connection string for the current user configuration.</param>
    ''' <remarks>
    '''     This constructor is used to determine in which database events will be logged.
    '''     When the constructor is called with Log2Table = True, the class writes events to 
    '''     the 
    '''     - text file( .csv ) 
    '''     - database Daemon_Event table
    '''     - Windows Event Viewer
    ''' </remarks>
    Public Sub New(ByVal Log2Table As Boolean, ByVal strADOConnect As String, ByVal iOdbcDbEngine As Integer)
        m_Log2Table = Log2Table
        m_strADOConnect = strADOConnect
        m_iOdbcDbEngine = iOdbcDbEngine
    End Sub


    Public Sub Open(ByVal AccessType As System.IO.FileAccess)
        ' m_AccessType is assigned before the type is checked, so after a rejected type both
        ' AddEvent and ReadLine throw until Open succeeds.
        m_AccessType = AccessType
        Select Case AccessType
            Case FileAccess.Read
                OpenForReading()
            Case FileAccess.Write
                OpenForWriting()
            Case Else
                Throw New System.ApplicationException("Invalid FileAccess type for MascotLog")
        End Select
    End Sub

    ''' <summary> 
    ''' Close the Mascot Daemon event log text file. 
    ''' </summary>
    ''' <remarks>
    ''' 	Close the open file, if it is open.
    ''' </remarks>
    Public Sub Close()
        ' Each field is cleared in Finally, so a Close that throws is not retried and a second
        ' Close does nothing. The reader wraps m_fsLogFile, so that stream is already closed
        ' when its own Close runs.
        If m_twLogFile IsNot Nothing Then
            Try
                m_twLogFile.Close()
            Finally
                m_twLogFile = Nothing
            End Try
        End If

        If m_srEventLog IsNot Nothing Then
            Try
                m_srEventLog.Close()
            Finally
                m_srEventLog = Nothing
            End Try
        End If

        If m_fsLogFile IsNot Nothing Then
            Try
                m_fsLogFile.Close()
            Finally
                m_fsLogFile = Nothing
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Add an event to the event Log Text file and to the database if 
    ''' requested.
    ''' </summary>
    ''' <param name="bWindowsEventLog">Optional parameter used to signal when an event 
    ''' will also be written to a Windows Event Viewer. By default no Windows event is 
    ''' created.</param>
    ''' <remarks>
    '''     Comma delimited text file is organized:
    '''     - Event:
    '''     - TimeOfDay:
    '''     - Today:
    '''     - TaskID:
    '''     - Task Label:
    '''     - Datafile:
    '''     - Event Log Message
    ''' </remarks>
    Public Sub AddEvent(ByRef Category As eEventLevel, _
                           ByRef iTask As Integer, _
                           ByRef sTaskLabel As String, _
                           ByRef sDataFile As String, _
                           ByRef sMessage As String, Optional ByVal bWindowsEventLog As Boolean = False)
        'create eventlog message entry and write out if appropriate
        If m_AccessType <> FileAccess.Write Then
            Throw New System.ApplicationException("MascotLog not opened in write mode")
        End If

        Dim sCategory As String = ""
        Dim _sTaskID As String

        ' Task 0 means no task: the CSV gets a single space and the database row leaves
        ' task_number unset.
        _sTaskID = IIf(iTask = 0, " ", iTask.ToString())

        Dim SBMessage As StringBuilder

        'check sMessage
        If Not IsNothing(sMessage) AndAlso sMessage.Length > 0 Then
            ' NUL, LF and CR become spaces so every event stays on one CSV line and the
            ' line-based tail read in OpenForReading still lines up with events.
            SBMessage = New StringBuilder(sMessage)
            SBMessage.Replace(vbNullChar, " ")
            SBMessage.Replace(vbLf, " ")
            SBMessage.Replace(vbCr, " ")
            ' These parameters are ByRef, so the caller's own variables receive the cleaned
            ' message and data file.
            sMessage = SBMessage.ToString()
        End If

        'need to check sDataFile - escape commas here
        If Not IsNothing(sDataFile) AndAlso sDataFile.Length > 0 Then
            ' Fields are not quoted, so a comma left in the data file would push the message
            ' into an extra column.
            sDataFile = sDataFile.Replace(",", " ")
        End If


        ' An unlisted value leaves sCategory empty and the Windows entry at Information.
        Select Case Category
            Case eEventLevel.eInformation
                sCategory = "Event"
            Case eEventLevel.eWarning
                sCategory = "Warning"
            Case eEventLevel.eError
                sCategory = "Error"
        End Select

        ' If OpenForWriting failed, the text file is skipped silently while the Windows and
        ' database targets still run.
        If m_twLogFile IsNot Nothing Then
            ' TimeOfDay and Today are formatted with the current culture, so the time and date
            ' columns follow the machine's regional settings.
            m_twLogFile.WriteLine(sCategory & "," & TimeOfDay & "," & Today & "," & _sTaskID & "," & _
                           sTaskLabel & "," & sDataFile & "," & sMessage)
            ' Flushing each line makes the entry visible to readers that opened the file with
            ' FileShare.ReadWrite and keeps it if the process ends later.
            m_twLogFile.Flush()
        End If

        'check to see if windows event entry is desired; add if so
        If bWindowsEventLog Then
            Dim diLevel As EventLogEntryType = EventLogEntryType.Information

            Select Case Category
                Case eEventLevel.eInformation
                    diLevel = EventLogEntryType.Information
                Case eEventLevel.eWarning
                    diLevel = EventLogEntryType.Warning
                Case eEventLevel.eError
                    diLevel = EventLogEntryType.Error
            End Select

            CreateWindowsEventLogEntry(sMessage, diLevel)
        End If

        'now write to db if requested
        If (Me.m_Log2Table) Then
            'Create connection object
            Using dbEvent As New MascotDBConnection(m_strADOConnect, m_iOdbcDbEngine)
                'Create the table object that handles data acces
                'this approach is included to be used with the Transaction
                Dim EventTB As New DaemonEventTable(dbEvent)
                ' The connection from the Using block lives for this one event only, so each
                ' logged event opens its own.
                Dim EventRow As DaemonEventRow = EventTB.NewDaemonEventRow()
                With EventRow
                    .user_name = Environment.UserName
                    .computer_name = Environment.MachineName
                    .event_type = sCategory
                    .date_time = DateTime.Now

                    If (iTask <> 0) Then
                        .task_number = iTask
                    End If

                    ' Comparing with " " skips Nothing, empty and single-space values, leaving
                    ' the column unset instead of storing blanks.
                    If sTaskLabel > " " Then
                        .task_label = sTaskLabel
                    End If

                    If sDataFile > " " Then
                        .data_file = sDataFile
                    End If

                    .message = sMessage
                End With

                Try
                    ' A database failure is reported to the Windows event log and swallowed,
                    ' so AddEvent does not throw because the table is unavailable.
                    Utilities._TryToAddNew(EventTB, EventRow)
                Catch ex As Exception
                    CreateWindowsEventLogEntry( _
                        String.Format("Failed to add event to event table. Message: {0}; {1}", sMessage, ex.Message), _
                        EventLogEntryType.Error)
                End Try
            End Using
        End If
    End Sub

    Public Sub AddEvent(ByRef Category As eEventLevel, _
                        ByRef iTask As Integer, _
                        ByRef sTaskLabel As String, _
                        ByRef sDataFile As String, _
                        ByRef sMessage As String, _
                        ByVal bWinLog As Boolean, _
                        ByVal ParamArray args() As Object)

        ' sMessage is a composite format string here, so literal braces must be doubled or
        ' String.Format throws.
        AddEvent(Category, iTask, sTaskLabel, sDataFile, String.Format(sMessage, args), bWinLog)
    End Sub

    Public Sub AddEvent(ByVal sMessage As String, Optional ByVal bWinLog As Boolean = False)
        AddEvent(eEventLevel.eInformation, 0, String.Empty, _
                 String.Empty, sMessage, bWinLog)
    End Sub
    Public Sub AddEvent(ByVal sMessage As String, bWinLog As Boolean, ByVal ParamArray args() As Object)
        AddEvent(String.Format(sMessage, args), bWinLog)
    End Sub


    ''' <summary>
    ''' Returns Nothing at end of file and also when the log file does not exist.
    ''' </summary>
    Public Function ReadLine() As String
        If m_AccessType <> FileAccess.Read Then
            Throw New System.ApplicationException("Mascot Daemon log file not opened in read mode")
        End If

        If m_srEventLog Is Nothing Then
            OpenForReading()
        End If

        If m_srEventLog IsNot Nothing Then
            Return m_srEventLog.ReadLine()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Write an entry to the Windows Event Log.
    ''' </summary>
    ''' <param name="sText">The text to be added to the event log Description field.</param>
    ''' <param name="type">Type of information to be entered into the event log for the 
    ''' written comment.</param>
    ''' <param name="sAppDomainName">Identify the application domain to 
    ''' the Windows logging service. The is the Source field in the Windows 
    ''' Event Viewer</param>
    ''' <remarks>
    '''     When creating a new Windows EventLog source under Windows Vista or 
    '''     higher or if the source does not exist, Administrator permissions are required. 
    '''     This routine catches exceptions when calling WriteEntry, but no notice is given
    '''     to the caller. Exceptions can occur when a source does not exist and the routine 
    '''     is executed without Administrator permissions.
    ''' </remarks>
    Public Shared Sub CreateWindowsEventLogEntry(ByVal sText As String, _
                        ByVal type As EventLogEntryType, _
                        Optional ByVal sAppDomainName As String = "QuasaNix Mascot Daemon")
        Try
            ' Creating a source needs administrator rights. Any failure is ignored so the
            ' write below is still attempted against an existing source.
            If Not System.Diagnostics.EventLog.SourceExists(sAppDomainName) Then
                System.Diagnostics.EventLog.CreateEventSource(sAppDomainName, "Application")
            End If
        Catch
        End Try

        ' Write failures are swallowed too, so callers get no signal that the entry was lost.
        Try
            Using winEventLog As New System.Diagnostics.EventLog
                With winEventLog
                    .Source = sAppDomainName
                    .WriteEntry(sText, type)
                End With
            End Using
        Catch
        End Try
    End Sub


    Private Sub OpenForReading()
        Dim sNameMascotDaemonEventlog As String
        Using Prefs As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
            ' OpenForWriting builds this same path from AppDataPath, so both must change
            ' together.
            sNameMascotDaemonEventlog = Path.Combine(CStr(Prefs.GetValue("AppDataPath")), "Mascot_Daemon_Event_Log.csv")
        End Using
        Try
            ' The file is opened with FileShare.ReadWrite so a writer can keep appending while
            ' the log is read.
            If File.Exists(sNameMascotDaemonEventlog) Then
                'open the eventlog
                m_fsLogFile = New System.IO.FileStream( _
                    sNameMascotDaemonEventlog, System.IO.FileMode.Open, _
                    System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                m_srEventLog = New System.IO.StreamReader(m_fsLogFile)
                m_srEventLog.ReadLine() 'skip the header

                'if the file is large, read only the final events
                Dim fiEventlog As New System.IO.FileInfo(sNameMascotDaemonEventlog)
                ' Files over 2048 bytes are read only from their last 1536 bytes. For a
                ' 10,000-byte file, reading starts at byte 8,464. DiscardBufferedData is
                ' needed after the seek, or the reader returns text buffered from the old
                ' position.
                If fiEventlog.Length > 2048L Then
                    m_srEventLog.BaseStream.Seek(-1536L, SeekOrigin.End)
                    m_srEventLog.DiscardBufferedData()
                    ' The seek usually lands mid-line, so the first line read from there is
                    ' dropped. The header was already consumed before the seek.
                    m_srEventLog.ReadLine() 'discard the first partial line from this seek point
                End If
            End If

        Catch ex As Exception
            ' AddEvent refuses a log opened for reading, so the failure goes to the Windows event log.
            CreateWindowsEventLogEntry( _
                     String.Format("(MDS1085) Failed to open Mascot Daemon log file for reading: {0}", ex.Message), EventLogEntryType.Error)
        End Try
    End Sub

    Private Sub OpenForWriting()
        Try
            Using Prefs As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
                ' Append is True, so existing events are kept and new ones are added at the
                ' end in UTF-16 (Encoding.Unicode). A new file starts with the header line that
                ' OpenForReading skips.
                Dim sLogFile As String = System.IO.Path.Combine(CStr(Prefs.GetValue("AppDataPath")), "Mascot_Daemon_Event_Log.csv")
                Dim bNewFile As Boolean = Not File.Exists(sLogFile)
                m_twLogFile = New System.IO.StreamWriter(sLogFile, True, System.Text.Encoding.Unicode)
                If bNewFile Then m_twLogFile.WriteLine("Event,Time,Date,Task,Task Label,Data File,Message")
            End Using
        Catch ex As Exception
            AddEvent(eEventLevel.eError, 0, "", "", _
                     String.Format("(MDS1086) Failed to open Mascot Daemon log file for writing: {0}", ex.Message), True)
        End Try
    End Sub
End Class
