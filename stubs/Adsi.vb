' Stand-in for ADSI's late-bound objects, which GetObject("LDAP://...") gives on Windows through COM,
' and for the mailbox interface that Exchange's CDOEXM adds to a user. The Visual Basic runtime's
' GetObject needs COM; this module in System.DirectoryServices is found first by files that import
' that namespace. It works over the DirectoryEntry stand-in.
Namespace System.DirectoryServices
    Public Module Adsi
        Public Function GetObject(path As String) As Object
            Return New AdsObject(New DirectoryEntry(path))
        End Function
    End Module

    Public Class AdsObject
        Private ReadOnly entry As DirectoryEntry

        Friend Sub New(entry As DirectoryEntry)
            Me.entry = entry
        End Sub

        Public Function Create(className As String, relativeName As String) As Object
            Return New AdsObject(entry.Children.Add(relativeName, className))
        End Function

        Public WriteOnly Property sAMAccountName As Object
            Set(value As Object)
                entry.Properties("sAMAccountName").Value = value
            End Set
        End Property

        Public WriteOnly Property GivenName As Object
            Set(value As Object)
                entry.Properties("givenName").Value = value
            End Set
        End Property

        Public WriteOnly Property userPrincipalName As Object
            Set(value As Object)
                entry.Properties("userPrincipalName").Value = value
            End Set
        End Property

        Public Sub SetInfo()
            entry.CommitChanges()
        End Sub

        ' CDOEXM: the user's mailbox goes to the given store, recorded as homeMDB at SetInfo.
        Public Sub CreateMailbox(homeMDBURL As String)
            entry.Properties("homeMDB").Value = homeMDBURL
        End Sub
    End Class
End Namespace
