' Stand-in for System.DirectoryServices (ADSI on Windows), whose Mono build throws for Invoke,
' InvokeSet, ObjectSecurity and DirectoryEntry(Object). It works through Novell.Directory.Ldap on the
' one directory server named by the environment variable LDAP_SERVER (host:port), whatever server a
' path names. Sign-in is not rebuilt: Username and Password stay on the entry, and it binds
' anonymously.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Novell.Directory.Ldap

Namespace System.DirectoryServices
    Friend Module Directory
        Private connection As LdapConnection
        Private schema As LdapSchema

        Function Server() As LdapConnection
            If connection Is Nothing OrElse Not connection.Connected Then
                Dim hostPort() As String = If(Environment.GetEnvironmentVariable("LDAP_SERVER"), "127.0.0.1:389").Split(":"c)
                connection = New LdapConnection()
                connection.Connect(hostPort(0), CInt(hostPort(1)))
                schema = connection.FetchSchema(connection.GetSchemaDN())
            End If
            Return connection
        End Function

        ' The DN of a path LDAP://[server/]DN, with the separators that it was written with.
        Function DnOf(path As String) As String
            Dim dn As String = path.Substring("LDAP://".Length)
            Dim slash As Integer = dn.IndexOf("/"c)
            If slash >= 0 AndAlso Not dn.Substring(0, slash).Contains("=") Then dn = dn.Substring(slash + 1)
            Return dn
        End Function

        ' A DN as AD writes it, "CN=ana,CN=Users,DC=galdadex,DC=local"; slapd gives "cn=".
        Function AdDn(dn As String) As String
            Return Regex.Replace(dn, "(^|[,;])\s*([A-Za-z][\w-]*)=", Function(m) m.Groups(1).Value & m.Groups(2).Value.ToUpperInvariant() & "=")
        End Function

        ' A value as ADSI types it by its attribute's syntax: Integer, Boolean, Byte() or String.
        Function Typed(name As String, value As SByte()) As Object
            Dim bytes(value.Length - 1) As Byte
            Buffer.BlockCopy(value, 0, bytes, 0, value.Length)
            Dim text As String = Encoding.UTF8.GetString(bytes)
            Dim attribute As LdapAttributeSchema = schema.getAttributeSchema(name)
            Select Case If(attribute Is Nothing, "", attribute.SyntaxString)
                Case "1.3.6.1.4.1.1466.115.121.1.27"
                    Dim number As Integer
                    If Integer.TryParse(text, number) Then Return number
                    ' An INTEGER value beyond Integer's range comes back as a Long, where
                    ' System.DirectoryServices gives a large-integer COM object.
                    Return Long.Parse(text, CultureInfo.InvariantCulture)
                Case "1.3.6.1.4.1.1466.115.121.1.7" : Return text = "TRUE"
                Case "1.3.6.1.4.1.1466.115.121.1.40" : Return bytes
                Case Else : Return text
            End Select
        End Function

        ' Booleans go as TRUE/FALSE, numbers as decimals, Byte() as binary.
        Function Attribute(name As String, values As IEnumerable(Of Object)) As LdapAttribute
            Dim result As New LdapAttribute(name)
            For Each value As Object In values
                If TypeOf value Is Byte() Then
                    Dim bytes() As Byte = DirectCast(value, Byte())
                    Dim signed(bytes.Length - 1) As SByte
                    Buffer.BlockCopy(bytes, 0, signed, 0, bytes.Length)
                    result.addValue(signed)
                ElseIf TypeOf value Is Boolean Then
                    result.addValue(If(CBool(value), "TRUE", "FALSE"))
                Else
                    result.addValue(Convert.ToString(value, CultureInfo.InvariantCulture))
                End If
            Next
            Return result
        End Function
    End Module

    Public Class DirectoryEntry
        Private loaded As PropertyCollection
        Private security As ActiveDirectorySecurity
        ' The class of a child made by Children.Add, until CommitChanges adds it.
        Friend NewClass As String

        Public Sub New()
        End Sub

        Public Sub New(path As String)
            Me.Path = path
        End Sub

        ' The native object here is an entry, as Invoke("Members") gives them.
        Public Sub New(adsObject As Object)
            Me.Path = DirectCast(adsObject, DirectoryEntry).Path
        End Sub

        Public Property Path As String
        Public Property Username As String
        Public Property Password As String

        Friend ReadOnly Property Dn As String
            Get
                Return DnOf(Path)
            End Get
        End Property

        ' The first RDN, "CN=ana".
        Public ReadOnly Property Name As String
            Get
                Return AdDn(Regex.Split(Dn, "(?<!\\)[,;]")(0))
            End Get
        End Property

        Public ReadOnly Property Properties As PropertyCollection
            Get
                If loaded Is Nothing Then
                    loaded = New PropertyCollection()
                    If NewClass Is Nothing Then
                        Dim entry As LdapEntry = Server().Read(Dn)
                        For Each attr As LdapAttribute In entry.getAttributeSet()
                            For Each value As SByte() In attr.ByteValueArray
                                loaded(attr.Name).Values.Add(Typed(attr.Name, value))
                            Next
                        Next
                        loaded("distinguishedName").Values.Add(AdDn(entry.DN))
                    End If
                End If
                Return loaded
            End Get
        End Property

        Public ReadOnly Property Children As DirectoryEntries
            Get
                Return New DirectoryEntries(Me)
            End Get
        End Property

        Public ReadOnly Property ObjectSecurity As ActiveDirectorySecurity
            Get
                If security Is Nothing Then security = New ActiveDirectorySecurity(CType(Properties("nTSecurityDescriptor").Value, Byte()))
                Return security
            End Get
        End Property

        ' Adds a child made by Children.Add, or writes the staged values and the security descriptor.
        Public Sub CommitChanges()
            Dim changed As New List(Of LdapAttribute)
            If loaded IsNot Nothing Then
                For Each item As KeyValuePair(Of String, PropertyValueCollection) In loaded.Items
                    If item.Value.Changed Then changed.Add(Attribute(item.Key, item.Value.Values))
                Next
            End If
            If security IsNot Nothing Then changed.Add(Attribute("nTSecurityDescriptor", {security.GetSecurityDescriptorBinaryForm()}))
            If NewClass IsNot Nothing Then
                Dim attributes As New LdapAttributeSet()
                Dim rdn() As String = Name.Split({"="c}, 2)
                attributes.Add(New LdapAttribute("objectClass", NewClass))
                attributes.Add(New LdapAttribute(rdn(0), rdn(1)))
                For Each attr As LdapAttribute In changed
                    If attr.size() > 0 Then attributes.Add(attr)
                Next
                Server().Add(New LdapEntry(Dn, attributes))
                NewClass = Nothing
            ElseIf changed.Count > 0 Then
                Server().Modify(Dn, changed.Select(Function(a) New LdapModification(LdapModification.REPLACE, a)).ToArray())
            End If
            loaded = Nothing
            security = Nothing
        End Sub

        Public Sub Close()
            loaded = Nothing
        End Sub

        Public Sub MoveTo(newParent As DirectoryEntry)
            Server().Rename(Dn, Name, newParent.Dn, True)
            Path = "LDAP://" & Name & "," & newParent.Dn
        End Sub

        ' The ADSI methods that the program calls: SetPassword, and a group's Members, Add and Remove.
        Public Function Invoke(methodName As String, ParamArray args As Object()) As Object
            Select Case methodName.ToLowerInvariant()
                Case "setpassword"
                    ' Writes the text to userPassword at once, where ADSI's SetPassword sets the
                    ' account's Active Directory password.
                    Modify(LdapModification.REPLACE, "userPassword", CStr(args(0)))
                Case "members"
                    Return Properties("member").Values.Select(Function(m) New DirectoryEntry("LDAP://" & AdDn(CStr(m)))).ToList()
                Case "add"
                    Modify(LdapModification.ADD, "member", DnOf(CStr(args(0))))
                Case "remove"
                    Modify(LdapModification.DELETE, "member", DnOf(CStr(args(0))))
                Case Else
                    Throw New NotSupportedException(methodName)
            End Select
            Return Nothing
        End Function

        ' IsAccountLocked False clears lockoutTime at CommitChanges, as ADSI does.
        Public Sub InvokeSet(propertyName As String, ParamArray args As Object())
            ' Any other property, or True, throws here, where ADSI's InvokeSet sets any property
            ' of the native object.
            If Not propertyName.Equals("IsAccountLocked", StringComparison.OrdinalIgnoreCase) OrElse CBool(args(0)) Then Throw New NotSupportedException(propertyName)
            Properties("lockoutTime").Value = 0
        End Sub

        Private Sub Modify(op As Integer, name As String, value As String)
            Server().Modify(Dn, New LdapModification(op, New LdapAttribute(name, value)))
            loaded = Nothing
        End Sub
    End Class

    Public Class DirectoryEntries
        Private ReadOnly parent As DirectoryEntry

        Friend Sub New(parent As DirectoryEntry)
            Me.parent = parent
        End Sub

        Public Function Add(name As String, schemaClassName As String) As DirectoryEntry
            Dim prefix As String = parent.Path.Substring(0, parent.Path.Length - parent.Dn.Length)
            Return New DirectoryEntry(prefix & name & "," & parent.Dn) With {.NewClass = schemaClassName}
        End Function

        Public Sub Remove(entry As DirectoryEntry)
            Server().Delete(entry.Dn)
        End Sub
    End Class

    ' Values by attribute name, any case; loaded from the server on first use.
    Public Class PropertyCollection
        Friend ReadOnly Items As New Dictionary(Of String, PropertyValueCollection)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(propertyName As String) As PropertyValueCollection
            Get
                If Not Items.ContainsKey(propertyName) Then Items(propertyName) = New PropertyValueCollection()
                Return Items(propertyName)
            End Get
        End Property

        Public Function Contains(propertyName As String) As Boolean
            Return Items.ContainsKey(propertyName) AndAlso Items(propertyName).Values.Count > 0
        End Function
    End Class

    ' The values of one attribute; a change is staged until CommitChanges.
    Public Class PropertyValueCollection
        Friend ReadOnly Values As New List(Of Object)
        Friend Changed As Boolean

        ' Nothing for no value, the value for one, an array for several.
        Public Property Value As Object
            Get
                If Values.Count = 0 Then Return Nothing
                If Values.Count = 1 Then Return Values(0)
                Return Values.ToArray()
            End Get
            Set(value As Object)
                Values.Clear()
                If value IsNot Nothing Then Values.Add(value)
                Changed = True
            End Set
        End Property

        Default Public Property Item(index As Integer) As Object
            Get
                Return Values(index)
            End Get
            Set(value As Object)
                Values(index) = value
                Changed = True
            End Set
        End Property

        Public Function Add(value As Object) As Integer
            Values.Add(value)
            Changed = True
            Return Values.Count - 1
        End Function
    End Class
End Namespace
