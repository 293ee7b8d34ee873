' Stand-in for ADODB with the ADSI provider (ADsDSOObject), which needs COM: CreateObject finds
' these classes by their full names. A query "<LDAP://base>;filter;attributes;scope" runs as a
' search through the DirectoryServices stand-in; "ADsPath" is a result's path.
Imports System.DirectoryServices
Imports System.Text.RegularExpressions

Namespace ADODB
    Public Class Connection
        Public Property Provider As String

        ''' <summary>
        ''' Ignores the connection string and opens nothing, where ADODB connects through the
        ''' provider; Command.Execute reaches the directory whatever ActiveConnection holds.
        ''' </summary>
        Public Sub Open(Optional connectionString As String = Nothing)
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String

        Public Function Execute() As Recordset
            Dim query As Match = Regex.Match(CommandText, "^<(.*)>;(.*);(.*);(.*)$")
            Dim searcher As New DirectorySearcher(New DirectoryEntry(query.Groups(1).Value))
            searcher.Filter = query.Groups(2).Value
            searcher.SearchScope = CType([Enum].Parse(GetType(SearchScope), query.Groups(4).Value, True), SearchScope)
            Dim rows As New Recordset()
            For Each result As SearchResult In searcher.FindAll()
                Dim entry As New DirectoryEntry(result.Path)
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each name As String In query.Groups(3).Value.Split(","c)
                    row(name) = If(name.Equals("ADsPath", StringComparison.OrdinalIgnoreCase), result.Path, entry.Properties(name).Value)
                Next
                rows.Rows.Add(row)
            Next
            Return rows
        End Function
    End Class

    Public Class Recordset
        Friend ReadOnly Rows As New List(Of Dictionary(Of String, Object))
        Private position As Integer

        Public ReadOnly Property EOF As Boolean
            Get
                Return position >= Rows.Count
            End Get
        End Property

        Public Sub MoveFirst()
            position = 0
        End Sub

        Public Function Fields(name As String) As Field
            Return New Field With {.Value = Rows(position)(name)}
        End Function

        Public Sub Close()
        End Sub
    End Class

    Public Class Field
        Public Property Value As Object
    End Class
End Namespace
