''' <summary>
''' The column types of a record's fields. The files name them in several ways; each group of
''' names below is one type.
''' </summary>
Public Enum eDaemonDataFieldType
    column_String = 0
    column_Integer = 1
    DaemonDataTypeSmallInt = 2
    column_LargeInt = 3
    column_Single = 4
    column_DateTime = 5
    Bool = 6
    [String] = column_String
    [Integer] = column_Integer
    DaemonDataTypeLongInt = column_Integer
    [Single] = column_Single
    DaemonDataTypeSingle = column_Single
    [DateTime] = column_DateTime
End Enum

''' <summary>
''' One column value of a record with its type.
''' </summary>
Public Class DaemonDataField
    Public Name As String
    Public Value As Object
    Public Type As eDaemonDataFieldType

    Public Sub New(ByVal oValue As Object, ByVal eType As eDaemonDataFieldType)
        Value = oValue
        Type = eType
    End Sub

    Public Sub New(ByVal sName As String, ByVal oValue As Object, ByVal eType As eDaemonDataFieldType)
        Me.New(oValue, eType)
        Name = sName
    End Sub
End Class

''' <summary>
''' Fields by column name (any case), kept in the order they were first set.
''' </summary>
Public Class DaemonDataFieldCollection
    Inherits Dictionary(Of String, DaemonDataField)

    Public Sub New()
        MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub
End Class

''' <summary>
''' Base of every row: the fields set so far, by column name, and whether the row has unsaved
''' changes. AddNew and Update write exactly these fields.
''' </summary>
Public Class DaemonDataRecord
    Private m_Fields As New DaemonDataFieldCollection
    Private m_Dirty As Boolean = False

    ''' <summary>
    ''' The field of a column; a column never set gives an empty field (Value Nothing).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sName As String) As DaemonDataField
        Get
            Dim f As DaemonDataField = Nothing
            If m_Fields.TryGetValue(sName, f) Then Return f
            Return New DaemonDataField(sName, Nothing, eDaemonDataFieldType.column_String)
        End Get
    End Property

    Public ReadOnly Property Field() As DaemonDataFieldCollection
        Get
            Return m_Fields
        End Get
    End Property

    Public Sub set_Field(ByVal sName As String, ByVal oField As DaemonDataField)
        m_Fields(sName) = oField
    End Sub

    Public ReadOnly Property FieldNames() As IEnumerable(Of String)
        Get
            Return m_Fields.Keys
        End Get
    End Property

    Public Property Dirty() As Boolean
        Get
            Return m_Dirty
        End Get
        Set(ByVal value As Boolean)
            m_Dirty = value
        End Set
    End Property
End Class
