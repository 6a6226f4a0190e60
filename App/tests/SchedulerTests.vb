Imports System.IO
Imports System.Reflection
Imports App.About
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Scheduler.ICalendar
Imports Xunit

'' <summary>Gives each test its own copy of the calendar and contacts databases (|DataDirectory|).</summary>
Public MustInherit Class DatabaseTest
    Protected Sub New()
        ' The GUID in "N" format (32 hex digits, no dashes) gives each test instance its own
        ' folder. xUnit constructs the class anew for every test.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "app-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each name As String In New String() {"calendar.vdb5", "contacts.vdb5"}
            ' Copies the database files shipped next to the test binaries; File.Copy throws if one
            ' is missing.
            IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(folder, name))
        Next
        ' Connection strings that use |DataDirectory| now resolve to the copied files, so tests
        ' never touch the shipped databases.
        AppDomain.CurrentDomain.SetData("DataDirectory", folder)
    End Sub
End Class

' The windows open under xvfb-run (.ci/test). Tests run one after the other.
Public Class SchedulerTests
    Inherits DatabaseTest

    Private Shared Function NewForm() As SchedulerForm
        Dim form As New SchedulerForm()
        form.Show()
        ' DoEvents processes the messages queued by Show, so the form has loaded before a test
        ' inspects it.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Appointment(ByVal text As String, ByVal description As String, ByVal start As Date, ByVal finish As Date, ByVal allDay As Boolean) As EventBase
        Dim result As New EventBase()
        result.Text = text
        result.Description = description
        result.BeginDate = start
        result.EndDate = finish
        result.IsAllDayEvent = allDay
        Return result
    End Function

    <Fact>
    Public Sub MainWindowShowsRibbonAndScheduler()
        Using form As SchedulerForm = NewForm()
            Assert.True(form.RadRibbonBar1.Visible)
            Assert.Same(form.RibbonTab1, form.RadRibbonBar1.CommandTabs(0))
            Assert.True(form.RibbonTab1.Items.Contains(form.RadRibbonBarGroup1))
            ' The ribbon group is expected to hold exactly four items.
            Assert.Equal(4, form.RadRibbonBarGroup1.Items.Count)
            Assert.True(form.RadScheduler1.Visible)
            Assert.Same(form.RadScheduler1, form.RadSchedulerNavigator1.AssociatedScheduler)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTitleVersionAndCopyright()
        Using about As New AboutDialog()
            about.Show()
            ' Title comes from the assembly attributes, the same source the dialog's texts are
            ' compared with.
            Dim info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(AboutDialog).Assembly)
            Assert.Equal("About " & info.Title, about.Text)
            Assert.Equal(info.Title, about.ApplicationTitle.Text)
            ' The expected version is the full four-part assembly version.
            Assert.Equal("Version " & GetType(AboutDialog).Assembly.GetName().Version.ToString(), about.Version.Text)
            Assert.Contains("Copyright", about.Copyright.Text)
        End Using
    End Sub

    ' Drives the appointment dialog the New Appointment button opens, once it is shown.
    Private Shared Sub OnceEditorShown(ByVal action As Action(Of AppointmentEditForm))
        ' handler is declared first, set to Nothing, so the lambda can refer to itself when it
        ' unhooks.
        Dim handler As EventHandler = Nothing
        handler = Sub(sender, e)
                      Dim editor As AppointmentEditForm = Application.OpenForms.OfType(Of AppointmentEditForm)().FirstOrDefault()
                      ' Idle fires repeatedly; it waits until the editor exists and is visible
                      ' before acting.
                      If editor Is Nothing OrElse Not editor.Visible Then Return
                      ' Unhooks before calling action, so the action runs once, for this editor
                      ' only.
                      RemoveHandler Application.Idle, handler
                      action(editor)
                  End Sub
        ' Must be hooked before the button is clicked; the assertions right after each click
        ' expect the editor to be gone by then.
        AddHandler Application.Idle, handler
    End Sub

    <Fact>
    Public Sub NewAppointmentIsAddedOnlyOnOk()
        Using form As SchedulerForm = NewForm()
            ' Closing without OK must leave the scheduler empty.
            OnceEditorShown(Sub(editor) editor.Close())
            form.NewAppointmentButton.PerformClick()
            Assert.Empty(form.RadScheduler1.Appointments)

            OnceEditorShown(Sub(editor)
                                editor.radTextBoxTitle.Text = "Review"
                                editor.Controls("radTextBoxDescription").Text = "Quarterly review"
                                ' The start is entered as text; 10:30 on 2030-05-06 is expected in
                                ' BeginDate.
                                editor.radTextBoxStart.Text = "2030-05-06 10:30"
                                editor.radTextBoxNotes.Text = "Room 4"
                                ' The OK button is found by its control name among the editor's
                                ' direct controls.
                                CType(editor.Controls("okRadButton"), Button).PerformClick()
                            End Sub)
            form.NewAppointmentButton.PerformClick()
            Dim added As EventBase = CType(form.RadScheduler1.Appointments.Single(), EventBase)
            Assert.Equal("Review", added.Text)
            Assert.Equal("Quarterly review", added.Description)
            ' The notes box fills Location.
            Assert.Equal("Room 4", added.Location)
            Assert.Equal(New Date(2030, 5, 6, 10, 30, 0), added.BeginDate)
        End Using
    End Sub

    <Fact>
    Public Sub ExportWritesEachAppointmentAndImportReadsThemBack()
        Dim file As String = Path.GetTempFileName()
        ' The three events cover a description with a comma and a line break, an all-day event
        ' with no description, and a title long enough for a property line over 75 characters. The
        ' long title must come back whole on import.
        Dim written() As EventBase = { _
            Appointment("Review", "Agenda: budget, staff" & Environment.NewLine & "Room 4", New Date(2030, 5, 6, 10, 30, 0), New Date(2030, 5, 6, 11, 30, 0), False), _
            Appointment("Holiday", Nothing, New Date(2030, 5, 7), New Date(2030, 5, 8), True), _
            Appointment("A long title that makes the property line longer than seventy-five characters", "x", New Date(2030, 1, 1, 8, 0, 0), New Date(2030, 1, 1, 9, 0, 0), False)}
        Try
            Using form As SchedulerForm = NewForm()
                For Each a As EventBase In written
                    form.RadScheduler1.Appointments.Add(a)
                Next
                form.ExportCalendar(file)
            End Using
            Dim text As String = IO.File.ReadAllText(file)
            ' Splitting on BEGIN:VEVENT gives one more piece than there are events, so 3 events
            ' yield 4 pieces.
            Assert.Equal(3, text.Split(New String() {"BEGIN:VEVENT"}, StringSplitOptions.None).Length - 1)
            ' Text is written under Name and Description under Subject.
            Assert.Contains("Name:Review" & vbCrLf, text)
            ' The comma is escaped as \, and the line break as \n in the written text.
            Assert.Contains("Subject:Agenda: budget\, staff\nRoom 4" & vbCrLf, text)
            ' Dates use the same format as CalProperty.GetCalDateValue.
            Assert.Contains("DTSTART:" & CalProperty.GetCalDateValue(New Date(2030, 5, 6, 10, 30, 0)) & vbCrLf, text)
            Assert.Contains("DTEND:" & CalProperty.GetCalDateValue(New Date(2030, 5, 6, 11, 30, 0)) & vbCrLf, text)
            Assert.Contains("ISALLDAYEVENT:False" & vbCrLf, text)
            Assert.Contains("ISALLDAYEVENT:True" & vbCrLf, text)

            Using form As SchedulerForm = NewForm()
                ' Clears whatever the new form loaded from the database, so only imported
                ' appointments are counted.
                form.RadScheduler1.Appointments.Clear()
                form.ImportCalendar(file)
                Dim read As List(Of IEvent) = form.RadScheduler1.Appointments.ToList()
                Assert.Equal(written.Length, read.Count)
                ' Import must keep the export order, since events are compared by index.
                For i As Integer = 0 To written.Length - 1
                    Assert.Equal(written(i).Text, read(i).Text)
                    ' The Holiday event's Nothing description must read back as Nothing.
                    Assert.Equal(written(i).Description, read(i).Description)
                    Assert.Equal(written(i).BeginDate, read(i).BeginDate)
                    Assert.Equal(written(i).EndDate, read(i).EndDate)
                    Assert.Equal(written(i).IsAllDayEvent, read(i).IsAllDayEvent)
                Next
            End Using
        Finally
            ' Runs even when an assertion fails, so the temporary file is always removed.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ImportSkipsEmptyEventsAndStopsOnANonBooleanAllDayFlag()
        Dim file As String = Path.GetTempFileName()
        ' A minimal event with only a name and UTC start and end times.
        Dim good As String = "BEGIN:VEVENT" & vbCrLf & "Name:Call" & vbCrLf & "DTSTART:20300506T080000Z" & vbCrLf & "DTEND:20300506T090000Z" & vbCrLf & "END:VEVENT" & vbCrLf
        Try
            Using form As SchedulerForm = NewForm()
                ' The first event of this file has no properties; the import is expected to skip
                ' it and add only Call.
                IO.File.WriteAllText(file, "BEGIN:VCALENDAR" & vbCrLf & "BEGIN:VEVENT" & vbCrLf & "END:VEVENT" & vbCrLf & good & "END:VCALENDAR" & vbCrLf)
                form.ImportCalendar(file)
                Assert.Equal("Call", form.RadScheduler1.Appointments.Single().Text)

                IO.File.WriteAllText(file, "BEGIN:VCALENDAR" & vbCrLf & good & good.Replace("END:VEVENT", "ISALLDAYEVENT:yes" & vbCrLf & "END:VEVENT") & "END:VCALENDAR" & vbCrLf)
                ' "yes" is not a Boolean value, so reading the all-day flag throws
                ' InvalidCastException.
                Assert.Throws(Of InvalidCastException)(Sub() form.ImportCalendar(file))
                Assert.Equal(1, form.RadScheduler1.Appointments.Count)
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
