Imports System.Management

''' <summary>
''' The network (UNC) name of a local path: a path inside a folder this machine shares becomes
''' \\machine\share\rest (the reverse of Utilities.GetLocalName). Without a matching share, or
''' where the share list (WMI) cannot be read, the name is the path as given.
''' </summary>
Public Class UNCPath
    Private m_UNCName As String

    Private Sub New(ByVal sUNCName As String)
        m_UNCName = sUNCName
    End Sub

    Public ReadOnly Property UNCName() As String
        Get
            Return m_UNCName
        End Get
    End Property

    Public Shared Function GetUNCPath(ByVal sPath As String) As UNCPath
        Dim sep As String = System.IO.Path.DirectorySeparatorChar.ToString
        Try
            Using searcher As New ManagementObjectSearcher("select Name, Path, Type from win32_share WHERE Type='0'")
                For Each item As ManagementObject In searcher.Get()
                    Dim sShare As String = CStr(item("Path")).TrimEnd(sep(0))
                    If sShare <> "" AndAlso sPath.StartsWith(sShare & sep, StringComparison.OrdinalIgnoreCase) Then
                        Return New UNCPath(sep & sep & Environment.MachineName & sep & CStr(item("Name")) & sPath.Substring(sShare.Length))
                    End If
                Next
            End Using
        Catch ex As Exception
        End Try
        Return New UNCPath(sPath)
    End Function
End Class
