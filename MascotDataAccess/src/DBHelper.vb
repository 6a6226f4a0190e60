' Converts raw values read from database rows into .NET types, mapping a database NULL (DBNull) to
' Nothing so callers get Nothing or an empty nullable instead of DBNull. Each method makes the
' same null check and then a single Convert call.
Imports System

Public Class DBHelper

	Public Shared Function GetFieldString(ByVal o As Object) As String

        If (IsDBNull(o)) Then
            Return Nothing
        End If
		Return o.ToString()

	End Function


    Public Shared Function GetFieldShort(ByVal o As Object) As Short?

        If (IsDBNull(o)) Then
            Return Nothing
        End If
        ' Convert.ToInt16 parses strings such as "12" and throws OverflowException for values
        ' outside -32768..32767, e.g. 40000.
        Return Convert.ToInt16(o)

    End Function


    Public Shared Function GetFieldBoolean(ByVal o As Object) As Boolean?

        If (IsDBNull(o)) Then
            Return Nothing
        End If
        Return Convert.ToBoolean(o)

    End Function


    Public Shared Function GetFieldInteger(ByVal o As Object) As Int32?

        If (IsDBNull(o)) Then
            Return Nothing
        End If
        Return Convert.ToInt32(o)

    End Function


    Public Shared Function GetFieldDate(ByVal o As Object) As System.DateTime?

        If (IsDBNull(o)) Then
            Return Nothing
        End If
        Return Convert.ToDateTime(o)

    End Function

    Public Shared Function GetFieldSingle(ByVal o As Object) As Single?

        If (IsDBNull(o)) Then
            Return Nothing
        End If
        Return Convert.ToSingle(o)

    End Function


End Class
