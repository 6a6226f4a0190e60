Imports System.IO
Imports Microsoft.Win32
Imports MascotDataAccess
Imports MascotLib
Imports Xunit

Public Module Prefs
    ''' <summary>A new temporary folder, set as the AppDataPath preference (Mono's registry).</summary>
    Public Function NewAppDataPath() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        ' The value goes under the same Preferences key that PreferenceStore reads, and the tests
        ' then find the event CSV file in this folder.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(PreferenceStore.RegistryRoot & "\Preferences")
            key.SetValue("AppDataPath", sDir)
        End Using
        Return sDir
    End Function
End Module

Public Class LogTests

    ''' <summary>
    ''' The theory runs once per engine value, so the same events must reach both the SQL CE and the
    ''' ODBC event tables.
    ''' </summary>
    <Theory, InlineData(DBEngine.SQL_CE), InlineData(TestDb.ODBC)>
    Public Sub EventsGoToTheCsvFileAndTheEventTableAndReadBack(ByVal iEngine As Integer)
        Dim sDir As String = NewAppDataPath()
        Dim sFile As String = NewFile()
        ' The Using block ends before reading starts, so both events are written and the log
        ' closed first.
        Using log As New MascotLog(True, ConnectString(sFile, iEngine), iEngine)
            log.Open(FileAccess.Write)
            ' The comma in "a,b.raw" and the line feed in the message come back as spaces, which
            ' keeps each event on one CSV line with its fields in place.
            log.AddEvent(MascotLog.eEventLevel.eWarning, 3, "label", "a,b.raw", "first" & vbLf & "line")
            ' The one-argument overload gives an "Event" line and, in the table, no task number or
            ' task label.
            log.AddEvent("second")
        End Using

        Dim reader As New MascotLog()
        reader.Open(FileAccess.Read)
        Dim lines As New List(Of String)
        Do Until reader.EndOfStream
            lines.Add(reader.ReadLine())
        Loop
        reader.Close()
        Assert.Equal(2, lines.Count)
        Assert.StartsWith("Warning,", lines(0))
        Assert.EndsWith(",3,label,a b.raw,first line", lines(0))
        Assert.StartsWith("Event,", lines(1))

        ' a log file another stream holds exclusively: nothing to read, no exception
        Using locker As New FileStream(Path.Combine(sDir, "Mascot_Daemon_Event_Log.csv"), FileMode.Open, FileAccess.Read, FileShare.None)
            reader.Open(FileAccess.Read)
            Assert.True(reader.EndOfStream)
        End Using

        Using conn As MascotDBConnection = Connect(sFile, iEngine)
            Dim events As New DaemonEventTable(conn)
            ' Reload returns the number of rows it loaded, here the two events just added.
            Assert.Equal(2, events.Reload())
            Assert.Equal({"Warning", "3", "label", "first line"}, {events(0).event_type, CStr(events(0).task_number), events(0).task_label, events(0).message})
            Assert.Null(events(1).task_number)
            Assert.Null(events(1).task_label)
        End Using
    End Sub

    ' A database without the event table: the event still reaches the file and AddEvent goes on.
    <Fact>
    Public Sub AFailedEventTableAddIsNotFatal()
        Dim sDir As String = NewAppDataPath()
        Using log As New MascotLog(True, ConnectString(NewFile(False), DBEngine.SQL_CE), DBEngine.SQL_CE)
            log.Open(FileAccess.Write)
            ' Even with a blank task label and file name, the file's last line must still end with
            ' the message.
            log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", "kept")
        End Using
        Assert.EndsWith("kept", File.ReadAllLines(Path.Combine(sDir, "Mascot_Daemon_Event_Log.csv")).Last())
    End Sub
End Class
