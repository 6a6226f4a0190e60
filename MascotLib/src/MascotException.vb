' Defines two exception types that carry task context along with the message. MascotException
' holds a MascotLog event level, task number, task label and data file, the same fields
' MascotLog.AddEvent takes; MascotTaskException holds only a task ID.
Imports System.Data.SqlTypes

Public Class MascotException
    Inherits Exception

    Private m_Category As MascotLog.eEventLevel
    Private m_iTask As Integer
    Private m_sTaskLabel As String
    Private m_sDataFile As String

    Public ReadOnly Property Category() As MascotLog.eEventLevel
        Get
            Return Me.m_Category
        End Get
    End Property

    Public ReadOnly Property Task() As Integer
        Get
            Return Me.m_iTask
        End Get
    End Property

    Public ReadOnly Property TaskLabel() As String
        Get
            Return Me.m_sTaskLabel
        End Get
    End Property

    Public ReadOnly Property DataFile() As String
        Get
            Return Me.m_sDataFile
        End Get
    End Property

    ''' <summary>
    ''' The fields are set only here and exposed read-only, so a caught exception keeps the values
    ''' it was raised with; the message goes to the base Exception.
    ''' </summary>
    Public Sub New(ByVal Category As MascotLog.eEventLevel, ByVal iTask As Integer, ByVal sTaskLabel As String, ByVal sDataFile As String, _
                   ByVal sMessage As String)
        MyBase.New(sMessage)
        m_Category = Category
        m_iTask = iTask
        m_sTaskLabel = sTaskLabel
        m_sDataFile = sDataFile

    End Sub
End Class

Public Class MascotTaskException
    Inherits Exception

    Private m_iTaskID As Integer

    Public ReadOnly Property TaskID() As Integer
        Get
            Return Me.m_iTaskID
        End Get
    End Property

    ''' <summary>
    ''' The task ID is fixed at construction and no other context is stored.
    ''' </summary>
    Public Sub New(ByVal iTaskID As Integer, ByVal sMessage As String)
        MyBase.New(sMessage)
        m_iTaskID = iTaskID

    End Sub
End Class
