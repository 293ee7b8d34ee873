' Stand-in for System.DirectoryServices' searches (see DirectoryEntry.vb): an LDAP search on the
' directory server named by LDAP_SERVER.
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports Novell.Directory.Ldap

Namespace System.DirectoryServices
    Public Enum SearchScope
        Base
        OneLevel
        Subtree
    End Enum

    Public Class DirectorySearcher
        Public Property SearchRoot As DirectoryEntry
        Public Property Filter As String = "(objectClass=*)"
        Public Property SearchScope As SearchScope = SearchScope.Subtree

        Public Sub New()
        End Sub

        Public Sub New(searchRoot As DirectoryEntry)
            Me.SearchRoot = searchRoot
        End Sub

        Public Function FindAll() As SearchResultCollection
            ' ADSI takes blanks between the parts of a filter, "(&(objectClass=user) (cn=x))"; Novell's parser does not.
            Dim results = Server().Search(SearchRoot.Dn, SearchScope, Regex.Replace(Filter, "\)\s+", ")"), {LdapConnection.NO_ATTRS}, False)
            Dim found As New List(Of SearchResult)
            While results.hasMore()
                found.Add(New SearchResult("LDAP://" & AdDn(results.next().DN)))
            End While
            Return New SearchResultCollection(found)
        End Function

        Public Function FindOne() As SearchResult
            Dim found As SearchResultCollection = FindAll()
            Return If(found.Count > 0, found(0), Nothing)
        End Function

        ' FindAll reads every result at once, so nothing is left open to release.
        Public Sub Dispose()
        End Sub
    End Class

    Public Class SearchResult
        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        Public ReadOnly Property Path As String
    End Class

    Public Class SearchResultCollection
        Inherits ReadOnlyCollection(Of SearchResult)
        Implements IDisposable

        Friend Sub New(results As IList(Of SearchResult))
            MyBase.New(results)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
