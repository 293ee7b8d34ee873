''' <summary>
''' Holds changeable public fields for an administrator logon and password, an LDAP server name, and
''' domain names.
''' </summary>
Module Settings
    Public adminLogon As String = "corp\administrator"
    Public adminPassword As String = "<admin-password>"
    Public ldapServerName As String = "dc01.corp.example"
    Public userDNSDomain As String = "corp.example"
    Public userDomain As String = "corp"
End Module
