' Dialog that returns the title, notes, start and description text boxes' contents through getter
' functions. Clicking OK closes it with an OK result, so a caller can check that result before it
' reads the values.
Imports System
Imports System.Windows.Forms
Imports Telerik.WinControls.UI

Namespace About
Public Class AppointmentEditForm
    Inherits RadForm

    Public Function GetEventSubject() As String
        Return radTextBoxTitle.Text
    End Function

    Public Function GetEventLocation() As String
        Return radTextBoxNotes.Text
    End Function

    Public Function GetEventStart() As String
        Return radTextBoxStart.Text
    End Function

    Public Function GetEventEnd() As String
        Return Nothing
    End Function

    Public Function GetEventDescription() As String
        Return radTextBoxDescription.Text
    End Function

    Public Function GetEventRecurrence() As String
        Return Nothing
    End Function

    ''' <summary>
    ''' DialogResult is set before Close so that a caller using ShowDialog can tell a confirmed
    ''' close from any other way of closing.
    ''' </summary>
    Private Sub OkRadButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okRadButton.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
