Imports MascotLib

''' <summary>
''' The remoting object Service1.OnStart publishes on the IPC channel "MascotDaemonServer" as
''' "MascotDaemonServiceRemote", through which other programs ask whether the engine is alive and
''' stop it.
''' </summary>
Public Class ServiceInterCommunication
    Inherits MarshalByRefObject
    Implements IInterCommunication

    Public ReadOnly Property RunningAsService() As Boolean Implements IInterCommunication.RunningAsService
        Get
            Return Service1.RunningAsService
        End Get
    End Property

    Public Sub StopService() Implements IInterCommunication.StopService
        Service1.StopService()
    End Sub

    Public Function IsAlive() As Boolean Implements IInterCommunication.IsAlive
        Return True
    End Function
End Class
