Imports System.Security.AccessControl
Imports System.Security.Principal

''' <summary>
''' The security descriptor of an installed service, read and written by name through the
''' framework's native object security (SetServiceSecurity in modGlobal).
''' </summary>
Public Class ServiceProcessSecurity
    Inherits NativeObjectSecurity

    ''' <summary>
    ''' The name passed to the constructor is kept because save needs it to write back to the same
    ''' service.
    ''' </summary>
    Private m_Name As String

    Public Sub New(ByVal isContainer As Boolean, ByVal resourceType As ResourceType, ByVal name As String, ByVal includeSections As AccessControlSections)
        ' The base constructor reads the named object's descriptor for the sections in
        ' includeSections.
        MyBase.New(isContainer, resourceType, name, includeSections)
        m_Name = name
    End Sub

    Public Sub save()
        ' Only the access rules are written back, whatever sections were read.
        Persist(m_Name, AccessControlSections.Access)
    End Sub

    Public Overrides ReadOnly Property AccessRightType() As Type
        Get
            ' Access masks are handled as plain Integer values.
            Return GetType(Integer)
        End Get
    End Property

    Public Overrides ReadOnly Property AccessRuleType() As Type
        Get
            Return GetType(AccessRule)
        End Get
    End Property

    Public Overrides ReadOnly Property AuditRuleType() As Type
        Get
            Return GetType(AuditRule)
        End Get
    End Property

    Public Overrides Function AccessRuleFactory(ByVal identityReference As IdentityReference, ByVal accessMask As Integer, ByVal isInherited As Boolean, ByVal inheritanceFlags As InheritanceFlags, ByVal propagationFlags As PropagationFlags, ByVal type As AccessControlType) As AccessRule
        ' Both factories throw, so any base class path that has to construct a rule object from a
        ' mask fails with NotSupportedException.
        Throw New NotSupportedException("Service access rules are set through the SDDL form")
    End Function

    Public Overrides Function AuditRuleFactory(ByVal identityReference As IdentityReference, ByVal accessMask As Integer, ByVal isInherited As Boolean, ByVal inheritanceFlags As InheritanceFlags, ByVal propagationFlags As PropagationFlags, ByVal flags As AuditFlags) As AuditRule
        Throw New NotSupportedException("Service audit rules are set through the SDDL form")
    End Function
End Class
