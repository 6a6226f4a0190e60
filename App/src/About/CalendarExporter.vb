' Extends the scheduler's iCalendar exporter so that each appointment gets extra properties: its
' text under Name, its description under Subject, its begin and end dates as DTSTART and DTEND
' calendar date values, and its all-day flag as text. The property names are local strings. Each
' property is written only when its name is non-empty, and text and description are also skipped
' when they are null.
Imports Telerik.WinControls.UI.Scheduler.ICalendar
Imports Telerik.WinControls.UI.Scheduler
Imports Telerik.WinControls.Data

Imports Telerik.WinControls.UI
Namespace About
Public Class CalendarExporter
    Inherits SchedulerICalendarExporter
    Public Sub New(ByVal resources As SchedulerResourceCollection)
        MyBase.New(resources)
    End Sub

    ''' <summary>
    ''' Each property added to calObject is attached to the given appointment's calendar entry. The
    ''' names match those the importer looks for.
    ''' </summary>
    Protected Overrides Sub WriteAdditionalDataForAppointment(ByVal appointment As IEvent, ByVal calObject As CalObject)
        Dim appointmentName As String = "Name"
        Dim appointmentDescription As String = "Subject"
        Dim appointmentStartTime As String = "DTSTART"
        Dim appointmentEndTime As String = "DTEND"
        Dim appointmentIsAllDayEvent As String = "ISALLDAYEVENT"

        ' Clearing any of these name strings drops that property from the output.
        If Not (appointmentName.Length = 0) AndAlso appointment.Text IsNot Nothing Then
            calObject.CalProperties.Add(CreateCalProperty(appointmentName, appointment.Text))



        End If

        If Not (appointmentDescription.Length = 0) AndAlso appointment.Description IsNot Nothing Then
            calObject.CalProperties.Add(CreateCalProperty(appointmentDescription, appointment.Description))
        End If

        If Not (appointmentStartTime.Length = 0) Then
            calObject.CalProperties.Add(CreateCalProperty(appointmentStartTime, CalProperty.GetCalDateValue(appointment.BeginDate)))
        End If

        If Not (appointmentEndTime.Length = 0) Then
            calObject.CalProperties.Add(CreateCalProperty(appointmentEndTime, CalProperty.GetCalDateValue(appointment.EndDate)))
        End If

        If Not (appointmentIsAllDayEvent.Length = 0) Then
            ' Boolean.ToString writes "True" or "False", which the importer turns back into a
            ' Boolean with CBool.
            calObject.CalProperties.Add(CreateCalProperty(appointmentIsAllDayEvent, appointment.IsAllDayEvent.ToString()))
        End If
    End Sub

    Private Function ProcessResources(ByVal resourceIds As ObservableCollection(Of EventId)) As String
        Return Nothing
    End Function
End Class
End Namespace
