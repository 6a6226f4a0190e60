' Rebuilds appointments from a parsed iCalendar object using the same custom property names the
' exporter writes. For each component it creates an EventBase and fills it from the Name, Subject,
' DTSTART, DTEND and ISALLDAYEVENT properties. Only appointments that IsAppointmentValid accepts
' are kept. Each kept appointment is added to the caller's collection, and then every property of
' its component is passed to ApplyAdditionalProperty.
Imports System.Collections


Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Scheduler.ICalendar

Namespace About
Public Class CalendarImporter
    Inherits SchedulerICalendarImporter
    Protected Overrides Sub GetAppointments(ByVal calendar As CalObject, ByVal collection As ICollection(Of IEvent))
        If calendar.CalComponents.Count > 0 Then
            For Each calComponent As CalComponent In calendar.CalComponents
                Dim appointmentName As String = "Name"
                Dim appointmentDescription As String = "Subject"
                Dim appointmentStartTime As String = "DTSTART"
                Dim appointmentEndTime As String = "DTEND"
                Dim appointmentIsAllDayEvent As String = "ISALLDAYEVENT"

                Dim appointment As EventBase = Nothing

                ' A component with no properties leaves appointment as Nothing, so
                ' IsAppointmentValid rejects it and nothing is added.
                If calComponent.CalProperties.Count > 0 Then
                    appointment = New EventBase()
                    Dim i As Integer
                    For i = 0 To calComponent.CalProperties.Count - 1
                        ' Names must match exactly, and names that match no case are ignored. If a
                        ' name repeats, the last value overwrites the earlier ones.
                        Select Case calComponent.CalProperties(i).Name
                            Case appointmentName
                                appointment.Text = calComponent.CalProperties(i).Value
                                Exit Select
                            Case appointmentDescription
                                appointment.Description = calComponent.CalProperties(i).Value
                                Exit Select
                            Case appointmentStartTime
                                ' The DTSTART and DTEND strings are read as GMT and turned into
                                ' dates.
                                appointment.BeginDate = AbstractICalImporter.GetDateFromIcalDateStringGMT(calComponent.CalProperties(i).Value)
                                Exit Select
                            Case appointmentEndTime
                                appointment.EndDate = AbstractICalImporter.GetDateFromIcalDateStringGMT(calComponent.CalProperties(i).Value)
                                Exit Select
                            Case appointmentIsAllDayEvent
                                ' CBool accepts the "True" or "False" text the exporter writes.
                                ' Text it cannot convert throws an InvalidCastException.
                                appointment.IsAllDayEvent = CBool(calComponent.CalProperties(i).Value)
                                Exit Select
                        End Select
                    Next
                End If

                ' The appointment is added before ApplyAdditionalData runs, so the additional
                ' properties are applied to the object already in the collection.
                If IsAppointmentValid(appointment) Then
                    collection.Add(appointment)
                    ApplyAdditionalData(appointment, calComponent)
                End If
            Next
        End If
    End Sub

    Private Function IsAppointmentValid(ByVal appointment As IEvent) As Boolean
        ' AndAlso stops at a null appointment before its dates are read.
        Return appointment IsNot Nothing AndAlso Not appointment.BeginDate.Equals(Nothing) AndAlso Not appointment.EndDate.Equals(Nothing)
    End Function

    ''' <summary>
    ''' Skips null arguments and empty property lists. Otherwise it hands every property to
    ''' ApplyAdditionalProperty in order.
    ''' </summary>
    Protected Overrides Sub ApplyAdditionalData(ByVal appointment As IEvent, ByVal calComponent As CalObject)
        If appointment IsNot Nothing AndAlso calComponent IsNot Nothing Then
            If calComponent.CalProperties.Count > 0 Then
                For Each calProperty As CalProperty In calComponent.CalProperties
                    ApplyAdditionalProperty(calProperty, appointment)
                Next
            End If
        End If
    End Sub

    Private Sub ApplyAdditionalProperty(ByVal calProperty As CalProperty, ByVal appointment As IEvent)
        ' MYPROPERTY is matched but no action is taken for it, and other names pass through
        ' unchanged.
        Select Case calProperty.Name
            Case "MYPROPERTY"

                Exit Select
        End Select
    End Sub
End Class

End Namespace
