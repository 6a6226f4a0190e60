Imports MascotLib

''' <summary>
''' Whether the engine runs under the service manager (Service1.RunningAsService): the machine
''' preference RunAsService, on unless it is "0". The -debug switch runs it in console mode anyway.
''' </summary>
Public Class MascotServiceHelper
    Public Shared Function GetRunAsService() As Boolean
        Using Prefs As New PreferenceStore(PreferenceStore.eArea.Machine, "Preferences", False)
            Dim Value As Object = Prefs.GetValue("RunAsService")
            Return Value Is Nothing OrElse CStr(Value) <> "0"
        End Using
    End Function
End Class
