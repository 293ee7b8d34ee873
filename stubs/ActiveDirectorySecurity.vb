' Stand-in for System.DirectoryServices' security descriptor types (see DirectoryEntry.vb), built on
' .NET's DirectoryObjectSecurity; an entry's nTSecurityDescriptor is read into it and written back
' by CommitChanges.
Imports System.Security.AccessControl
Imports System.Security.Principal

Namespace System.DirectoryServices
    ''' <summary>
    ''' Only ExtendedRight is defined here; the real enum has many more rights, such as ReadProperty
    ''' and WriteProperty.
    ''' </summary>
    Public Enum ActiveDirectoryRights
        ExtendedRight = &H100
    End Enum

    Public Class ActiveDirectoryAccessRule
        Inherits ObjectAccessRule

        Public Sub New(identity As IdentityReference, adRights As ActiveDirectoryRights, type As AccessControlType, objectType As Guid)
            MyBase.New(identity, adRights, False, InheritanceFlags.None, PropagationFlags.None, objectType, Guid.Empty, type)
        End Sub
    End Class

    Public Class ActiveDirectorySecurity
        Inherits DirectoryObjectSecurity

        ' An entry with no descriptor gets an empty one.
        Friend Sub New(descriptor As Byte())
            MyBase.New(If(descriptor Is Nothing,
                New CommonSecurityDescriptor(True, True, ControlFlags.None, Nothing, Nothing, Nothing, New DiscretionaryAcl(True, True, 0)),
                New CommonSecurityDescriptor(True, True, descriptor, 0)))
        End Sub

        Public Overloads Sub AddAccessRule(rule As ActiveDirectoryAccessRule)
            MyBase.AddAccessRule(rule)
        End Sub

        Public Overloads Sub RemoveAccessRuleSpecific(rule As ActiveDirectoryAccessRule)
            MyBase.RemoveAccessRuleSpecific(rule)
        End Sub

        Public Overrides ReadOnly Property AccessRightType As Type = GetType(ActiveDirectoryRights)
        Public Overrides ReadOnly Property AccessRuleType As Type = GetType(ActiveDirectoryAccessRule)
        Public Overrides ReadOnly Property AuditRuleType As Type = GetType(ObjectAuditRule)

        Public Overrides Function AccessRuleFactory(identityReference As IdentityReference, accessMask As Integer, isInherited As Boolean, inheritanceFlags As InheritanceFlags, propagationFlags As PropagationFlags, type As AccessControlType) As AccessRule
            ' Throws here, where the real ActiveDirectorySecurity builds an
            ' ActiveDirectoryAccessRule from these arguments.
            Throw New NotSupportedException()
        End Function

        Public Overrides Function AuditRuleFactory(identityReference As IdentityReference, accessMask As Integer, isInherited As Boolean, inheritanceFlags As InheritanceFlags, propagationFlags As PropagationFlags, flags As AuditFlags) As AuditRule
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
