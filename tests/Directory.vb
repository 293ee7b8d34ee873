Imports System.IO
Imports System.Threading
Imports Novell.Directory.Ldap

' Starts the local directory (stubs/slapd.sh) for every test and stops it after them.
Public Class DirectoryFixture
    Implements IDisposable
    ''' <summary>
    ''' Found four folders above the test assembly's own folder, so the build output has to sit four
    ''' levels below the folder that holds stubs.
    ''' </summary>
    Private Shared ReadOnly Script As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/slapd.sh")

    Public Sub New()
        ' Set before the script runs and before any stub code connects, because the stub reads
        ' LDAP_SERVER only when it opens its shared connection; this puts it on port 10389, the
        ' port Ldap.Connect also uses.
        Environment.SetEnvironmentVariable("LDAP_SERVER", "127.0.0.1:10389")
        Process.Start("/bin/sh", Script).WaitForExit()
        ' Polls up to 50 times, 100 ms apart, so for about five seconds, until the server answers;
        ' if it never does, the constructor still returns and the tests fail on their own.
        For i As Integer = 1 To 50
            Try
                ' Entry gives Nothing rather than throwing when the server answers but lacks the
                ' base, so that also ends the wait.
                Ldap.Entry("DC=galdadex,DC=local")
                Exit For
            Catch e As Exception
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs once after the last test of the collection, passing the script its stop argument.
        Process.Start("/bin/sh", Script & " stop").WaitForExit()
    End Sub
End Class

''' <summary>
''' Test classes marked Collection("directory") share one DirectoryFixture, built before their first
''' test and disposed after the last, and xUnit runs them one at a time rather than in parallel.
''' </summary>
<CollectionDefinition("directory")>
Public Class DirectoryCollection
    Implements ICollectionFixture(Of DirectoryFixture)
End Class

' Reads the directory over LDAP, beside the code under test.
Public Module Ldap
    Public Const Users As String = "CN=Users,DC=galdadex,DC=local"

    Private connection As LdapConnection

    ' One connection for all: a disconnect aborts the client's reader thread, which Mono may not survive.
    Public Function Connect() As LdapConnection
        If connection Is Nothing Then
            Dim c As New LdapConnection()
            c.Connect("127.0.0.1", 10389)
            ' Cached only after Connect succeeds, so a failed try while the server is still
            ' starting leaves the next call free to try again.
            connection = c
        End If
        Return connection
    End Function

    ' The entry, or Nothing when there is none.
    Public Function Entry(dn As String) As LdapEntry
        Try
            Return Connect().Read(dn)
        Catch e As LdapException When e.ResultCode = LdapException.NO_SUCH_OBJECT
            Return Nothing
        End Try
    End Function

    Public Function Value(dn As String, name As String) As String
        ' The entry must exist, since for a missing one Entry gives Nothing and this call fails;
        ' an absent attribute gives Nothing.
        Dim a As LdapAttribute = Entry(dn).getAttribute(name)
        Return If(a Is Nothing, Nothing, a.StringValue)
    End Function

    Public Function Bytes(dn As String, name As String) As Byte()
        ' Takes the first value as bytes; both the entry and the attribute must exist.
        Dim value As SByte() = Entry(dn).getAttribute(name).ByteValue
        Dim result(value.Length - 1) As Byte
        Buffer.BlockCopy(value, 0, result, 0, value.Length)
        Return result
    End Function

    Public Function Values(dn As String, name As String) As String()
        Dim a As LdapAttribute = Entry(dn).getAttribute(name)
        ' An absent attribute gives an empty array, so tests can check for no values without
        ' testing for Nothing.
        Return If(a Is Nothing, New String() {}, a.StringValueArray)
    End Function

    Public Function UserDn(name As String) As String
        Return "CN=" & name & "," & Users
    End Function

    Public Sub AddUser(name As String, ParamArray attributes As String())
        Dim attrs As New LdapAttributeSet()
        attrs.Add(New LdapAttribute("objectClass", "user"))
        attrs.Add(New LdapAttribute("cn", name))
        attrs.Add(New LdapAttribute("sAMAccountName", name))
        ' The rest are name/value pairs, so the count must be even: AddUser("ana", "givenName",
        ' "Ana") also writes givenName=Ana.
        For i As Integer = 0 To attributes.Length - 1 Step 2
            attrs.Add(New LdapAttribute(attributes(i), attributes(i + 1)))
        Next
        Connect().Add(New LdapEntry(UserDn(name), attrs))
    End Sub

    ' A bind with the password succeeds; the connection is anonymous again after.
    Public Function CanBind(dn As String, password As String) As Boolean
        Try
            Connect().Bind(LdapConnection.Ldap_V3, dn, password)
            Return True
        Catch e As LdapException
            Return False
        Finally
            ' In Finally so that even a failed bind leaves the shared connection usable by Entry
            ' and the other helpers.
            Connect().Bind(LdapConnection.Ldap_V3, "", "")
        End Try
    End Function

    ' What the code writes to the console while action runs.
    Public Function Output(action As Action) As String
        Dim before As TextWriter = Console.Out
        Dim text As New StringWriter()
        Console.SetOut(text)
        Try
            action()
        Finally
            ' Restored in Finally so a throwing action does not leave the console captured; the
            ' exception then passes out and no text is returned.
            Console.SetOut(before)
        End Try
        Return text.ToString()
    End Function
End Module
