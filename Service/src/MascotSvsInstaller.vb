Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess

''' <summary>
''' Installs the engine as the service Service1 names (ServiceName "MascotDaemonEngine"), started
''' automatically under the local system account. Service1.Main hands it to a TransactedInstaller
''' for /install and /uninstall.
''' </summary>
<RunInstaller(True)> _
Public Class MascotSvsInstaller
    Inherits Installer

    Private ProcessInstaller As ServiceProcessInstaller
    Private SvcInstaller As ServiceInstaller

    Public Sub New()
        ProcessInstaller = New ServiceProcessInstaller
        ProcessInstaller.Account = ServiceAccount.LocalSystem
        SvcInstaller = New ServiceInstaller
        SvcInstaller.ServiceName = "MascotDaemonEngine"
        SvcInstaller.DisplayName = "MascotDaemonEngine"
        SvcInstaller.StartType = ServiceStartMode.Automatic
        Installers.Add(ProcessInstaller)
        Installers.Add(SvcInstaller)
    End Sub
End Class
