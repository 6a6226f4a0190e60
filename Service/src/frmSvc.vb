Imports System.Windows.Forms

''' <summary>
''' Status window of the engine in console mode (-debug). Service1.Main keeps it alive with
''' DoEvents from its message loop and OnStop closes it.
''' </summary>
Public Class frmSvc
    Inherits Form

    Private lblStatus As Label

    Public Sub New()
        lblStatus = New Label
        lblStatus.Dock = DockStyle.Fill
        lblStatus.TextAlign = Drawing.ContentAlignment.MiddleCenter
        lblStatus.Text = "Engine running in console mode (process " & Process.GetCurrentProcess.Id & ")"
        Controls.Add(lblStatus)
        Text = "MascotDaemonEngine"
        ClientSize = New Drawing.Size(360, 80)
        WindowState = FormWindowState.Minimized
    End Sub

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub
End Class
