Imports Microsoft.Win32

''' <summary>
''' The preferences of one area, read from the registry key
''' HKEY_LOCAL_MACHINE\SOFTWARE\Contoso Labs\Mascot Daemon\&lt;name&gt;. A missing key or value reads
''' as Nothing.
''' </summary>
Public Class PreferenceStore
    Implements IDisposable

    ''' <summary>
    ''' The machine-wide area; the files call it by all of these names.
    ''' </summary>
    Public Enum eArea
        Machine = 0
        eGlobal = Machine
        COMPUTER = Machine
        Preferences = Machine
    End Enum

    Public Const RegistryRoot As String = "SOFTWARE\Contoso Labs\Mascot Daemon"

    Private m_Key As RegistryKey

    Public Sub New(ByVal Area As eArea, ByVal sName As String, ByVal bWritable As Boolean)
        Dim sPath As String = RegistryRoot & "\" & sName
        If bWritable Then
            m_Key = Registry.LocalMachine.CreateSubKey(sPath)
        Else
            m_Key = Registry.LocalMachine.OpenSubKey(sPath, False)
        End If
    End Sub

    Public Function GetValue(ByVal sName As String) As Object
        If m_Key Is Nothing Then Return Nothing
        Return m_Key.GetValue(sName)
    End Function

    ''' <summary>
    ''' Every value of the area as text, by its name as stored.
    ''' </summary>
    Public Function GetAllSettings() As StringDictionary
        Dim all As New StringDictionary
        If m_Key IsNot Nothing Then
            For Each sName As String In m_Key.GetValueNames()
                all(sName) = CStr(m_Key.GetValue(sName))
            Next
        End If
        Return all
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Key IsNot Nothing Then m_Key.Close()
        m_Key = Nothing
    End Sub
End Class

''' <summary>
''' Text values by name, with names kept as given (the framework's StringDictionary lower-cases them).
''' </summary>
Public Class StringDictionary
    Inherits Dictionary(Of String, String)
End Class
