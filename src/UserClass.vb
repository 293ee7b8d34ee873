' Manages Active Directory accounts through System.DirectoryServices and late-bound ADSI objects:
' it finds, creates, enables, disables, unlocks, moves and deletes users and groups, edits group
' membership, and writes mailbox and password-policy attributes. Most routines bind to the Users
' container, either through GetDirectoryEntry or through a new DirectoryEntry on the same
' container. They then search it with a filter whose caller value passes through EscapeLdapFilter,
' and open a fresh entry on the first hit's path. Property writes stay in the entry's local cache
' until CommitChanges or SetInfo runs, so a value read back between writes depends on commit
' order. Lookup failures are printed to the console rather than thrown, except where noted.
Imports System.DirectoryServices

Public Class UserClass
    ''' <summary>
    ''' Returns the credential user name stored on the entry, not an attribute read from the
    ''' directory.
    ''' </summary>
    Public Shared Function GetUName(ByVal de As DirectoryEntry) As String
        Return de.Username
    End Function
    ''' <summary>
    ''' Each call returns a new entry bound to the Users container with fixed credentials, and the
    ''' caller must Close it. No network traffic happens until the entry or a searcher rooted on it
    ''' is first used.
    ''' </summary>
    Public Shared Function GetDirectoryEntry() As DirectoryEntry

        Dim dirEntry As New DirectoryEntry()

        dirEntry.Path = "LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local"
        dirEntry.Username = "galdadex.local\Usuario2"
        dirEntry.Password = "<PASSWORD>"


        Return dirEntry

    End Function
    ''' <summary>
    ''' Rewrites each filter metacharacter as a backslash and two hex digits, so the value matches
    ''' literally instead of acting as a wildcard or a clause boundary. For example, a*(b becomes
    ''' a\2a\28b. Nothing passes through unchanged, and an empty string returns empty.
    ''' </summary>
    Private Shared Function EscapeLdapFilter(ByVal value As String) As String
        If value Is Nothing Then Return value
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In value
            Select Case ch
                ' The backslash itself is escaped too; otherwise an input already shaped like \2a
                ' would pass through as an escape sequence.
                Case "\"c : sb.Append("\5c")
                Case "*"c : sb.Append("\2a")
                Case "("c : sb.Append("\28")
                Case ")"c : sb.Append("\29")
                Case ChrW(0) : sb.Append("\00")
                Case Else : sb.Append(ch)
            End Select
        Next
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Matches on cn, not sAMAccountName, anywhere under the Users container. It returns True for
    ''' one or more matches.
    ''' </summary>
    Public Shared Function UserExists(ByVal UserName As String) As Boolean
        Dim entry As DirectoryEntry = GetDirectoryEntry()
        Dim dsearch As New DirectorySearcher()
        dsearch.SearchRoot = entry
        dsearch.Filter = "(&(objectClass=user) (cn=" & EscapeLdapFilter(UserName) & "))"
        Dim results As SearchResultCollection = dsearch.FindAll
        ' Count is read before Dispose because the collection cannot be used once disposed.
        Dim count As Integer = results.Count
        results.Dispose()
        dsearch.Dispose()
        entry.Close()

        If count = 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Returns the text after the last backslash, so DOMAIN\name gives name. Input without a
    ''' backslash comes back whole, a trailing backslash yields an empty string, and Nothing throws.
    ''' </summary>
    Public Shared Function ExtractUserName(ByVal path As String) As String
        Dim ss() As String = path.Split("\"c)
        Return ss(ss.Length - 1)
    End Function

#Region "Crear usuario y añadirlo a un grupo"
    ''' <summary>
    ''' Steps run in a fixed order: create and commit the object, set its password, add it to the
    ''' group, then enable it. This entry is opened without the credentials set in
    ''' GetDirectoryEntry, so it binds as the process identity.
    ''' </summary>
    Public Sub CreateAdAccount(ByVal sUserName As String, ByVal sPassword As String, ByVal sFirstName As String, ByVal sGroupName As String)

        Dim deUsers As DirectoryEntry
        deUsers = New DirectoryEntry("LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local")


        ' Children.Add builds the object only in memory; nothing exists on the server until the
        ' CommitChanges below.
        Dim deNewUser As DirectoryEntry = deUsers.Children.Add("CN=" & sUserName, "User")


        deNewUser.Properties("givenname").Value = sFirstName

        SetProperty(deNewUser, "SAMAccountName", sUserName)

        ' The commit must come before SetPassword, since the password call acts on the stored
        ' object.
        deNewUser.CommitChanges()

        SetPassword(deNewUser, sPassword)

        ' The Users container is the search root, so the group is only found if it lies beneath
        ' it.
        AddUserToGroup(deUsers, deNewUser, sGroupName)

        EnableAccount(deNewUser)

        deNewUser.Close()
        deUsers.Close()
    End Sub
    ''' <summary>
    ''' Calls the ADSI SetPassword method with the password as its single argument, then commits the
    ''' entry.
    ''' </summary>
    Private Sub SetPassword(ByVal dEntry As DirectoryEntry, ByVal sPassword As String)
        Dim arrParams(0) As Object
        arrParams(0) = sPassword
        dEntry.Invoke("SetPassword", arrParams)
        dEntry.CommitChanges()
    End Sub
    ''' <summary>
    ''' Makes two committed writes, re-reading userAccountControl in between. For example, 0x202
    ''' becomes 0x203 after the first write and 0x201 after the second.
    ''' </summary>
    Private Shared Sub EnableAccount(ByVal de As DirectoryEntry)

        Dim val As Integer = de.Properties("userAccountControl").Value
        de.Properties("userAccountControl").Value = val Or &H1
        de.CommitChanges()

        Dim val2 As Integer = de.Properties("userAccountControl").Value
        de.Properties("userAccountControl").Value = val2 And Not &H2
        'ADS_UF_ACCOUNTDISABLE Property Flag
        de.CommitChanges()

    End Sub
    ''' <summary>
    ''' Finds the group by cn under de and uses the first hit. It then walks the group's Members
    ''' enumeration and adds the user's ADsPath only if no member's Name equals the user's.
    ''' </summary>
    Public Sub AddUserToGroup(ByVal de As DirectoryEntry, ByVal deUser As DirectoryEntry, ByVal GroupName As String)


        Dim dsearch As New DirectorySearcher()
        dsearch.SearchRoot = de
        dsearch.Filter = "(&(objectClass=group) (cn=" & EscapeLdapFilter(GroupName) & "))"
        Dim results As SearchResultCollection
        Dim groupFound As Boolean
        results = dsearch.FindAll()
        groupFound = False
        If results.Count > 0 Then
            Dim group As DirectoryEntry
            group = New DirectoryEntry(results(0).Path)
            Dim members As Object
            members = group.Invoke("Members", Nothing)


            For Each member As Object In CType(members, IEnumerable)
                Dim x As DirectoryEntry = New DirectoryEntry(member)
                Dim name As String = x.Name
                ' Name is the relative name of the form CN=value, so only common names are
                ' compared, not full paths.
                If name <> deUser.Name Then
                    groupFound = False
                Else
                    groupFound = True
                    Console.WriteLine("El usuario ya forma parte del grupo")
                    Exit For
                End If
            Next

            If groupFound = False Then
                ' The group's Add method receives the user's ADsPath; no CommitChanges follows on
                ' the group here.
                group.Invoke("Add", New Object() {deUser.Path})
            End If

            group.Close()
        Else
            Console.WriteLine("El usuario no existe")
        End If

    End Sub


    ''' <summary>
    ''' Replaces the first value when the cached property already has one, and otherwise adds it.
    ''' Nothing is skipped with a message; an empty string is still written. The write is cached
    ''' until the caller commits.
    ''' </summary>
    Public Sub SetProperty(ByVal de As DirectoryEntry, ByVal PropertyName As String, ByVal PropertyValue As String)

        If PropertyValue IsNot Nothing Then

            If de.Properties.Contains(PropertyName) Then

                de.Properties(PropertyName)(0) = PropertyValue
            Else
                de.Properties(PropertyName).Add(PropertyValue)
            End If

        Else
            Console.WriteLine("Propiedad vacia")

        End If


    End Sub
#End Region

#Region "Primero crear usuario, después crea grupo, después crea usuario y lo añade al grupo"
    ''' <summary>
    ''' Creates the user through late-bound ADSI calls. Its sAMAccountName is the name, and its
    ''' userPrincipalName is the name plus a fixed suffix. Every exception is caught and printed, so
    ''' the caller cannot tell whether creation succeeded.
    ''' </summary>
    Public Shared Sub CreateAdAccount2(ByVal sUserName As String, ByVal sPassword As String, ByVal sFirstName As String)
        'http://www.codeproject.com/Articles/18102/Howto-Almost-Everything-In-Active-Directory-via-C

        Try

            Dim oRoot As Object
            Dim oNewUser As Object

            Dim strDomain As String = "LDAP://CN=Users;DC=galdadex;DC=local"

            oRoot = GetObject(strDomain)
            oNewUser = oRoot.Create("User", "cn=" & sUserName)

            'Puede que el campo Login Name (samaccountname) sea distinto al nombre de usuario, por ejemplo, si tiene más de 20 chars
            oNewUser.sAMAccountName = sUserName
            oNewUser.GivenName = sFirstName
            oNewUser.userPrincipalName = sUserName & "@galdadex.local"
            ' This first SetInfo creates the object, so the DirectoryEntry bind and the
            ' SetPassword call below can find it.
            oNewUser.SetInfo()

            Dim user As New DirectoryEntry("LDAP://CN=" & sUserName & ";CN=Users;DC=galdadex;DC=local")


            Dim arrParams(0) As Object
            arrParams(0) = sPassword
            user.Invoke("SetPassword", arrParams)
            ' EnableAccount2 finds the user again by sAMAccountName, which equals sUserName as set
            ' above.
            EnableAccount2(sUserName)
            oNewUser.SetInfo()


        Catch ex As Exception
            Console.WriteLine(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Creates a group whose cn and sAMAccountName are both the given name; groupType is not set
    ''' here. Exceptions are printed, not rethrown.
    ''' </summary>
    Public Shared Sub CreateAdGroup(ByVal sGroupName As String)

        Try
            Dim directoryEntry As New DirectoryEntry("LDAP://CN=Users,DC=galdadex,DC=local")
            Dim newGroup As DirectoryEntry
            newGroup = directoryEntry.Children.Add("CN=" & sGroupName, "group")

            newGroup.Properties("sAMAccountName").Value = sGroupName

            newGroup.CommitChanges()
        Catch ex As Exception
            Console.WriteLine(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Performs the same membership check and add as AddUserToGroup. The difference is that the
    ''' user entry is built directly from its name rather than passed in.
    ''' </summary>
    Public Shared Sub AddUserToGroup2(ByVal UserName As String, ByVal GroupName As String)
        Dim de As New DirectoryEntry("LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local")
        Dim deUser As New DirectoryEntry("LDAP://CN=" & UserName & ";CN=Users;DC=galdadex;DC=local")

        Dim dsearch As New DirectorySearcher()
        dsearch.SearchRoot = de
        dsearch.Filter = "(&(objectClass=group) (cn=" & EscapeLdapFilter(GroupName) & "))"
        Dim results As SearchResultCollection
        Dim groupFound As Boolean
        results = dsearch.FindAll()
        groupFound = False
        If results.Count > 0 Then
            Dim group As DirectoryEntry
            group = New DirectoryEntry(results(0).Path)
            Dim members As Object
            members = group.Invoke("Members", Nothing)


            For Each member As Object In CType(members, IEnumerable)
                Dim x As DirectoryEntry = New DirectoryEntry(member)
                Dim name As String = x.Name
                If name <> deUser.Name Then
                    groupFound = False
                Else
                    groupFound = True
                    Exit For
                End If
            Next

            If groupFound = False Then
                group.Invoke("Add", New Object() {deUser.Path})
            End If

            group.Close()
        Else
            Console.WriteLine("No existe ese grupo")
        End If
    End Sub
#End Region

#Region "Eliminar usuario de un grupo"
    ''' <summary>
    ''' Uses one searcher twice with different filters. A missing user is only reported and does not
    ''' stop the group step. The membership test compares each member's sAMAccountName with
    ''' UserName.
    ''' </summary>
    Public Sub RemoveUserFromGroup(ByVal UserName As String, ByVal GroupName As String)
        Dim de As New DirectoryEntry("LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local")

        Dim deUser As String = "LDAP://CN=" & UserName & ";CN=Users;DC=galdadex;DC=local"

        Dim deGroup As New DirectoryEntry("LDAP://CN=" & UserName & ";CN=" & GroupName & ";DC=galdadex;DC=local")


        Dim groupfound As Boolean = False

        Dim dsearch As New DirectorySearcher()

        dsearch.SearchRoot = de


        dsearch.Filter = "(&(objectClass=user) (cn=" & EscapeLdapFilter(UserName) & "))"

        Dim results As SearchResultCollection = dsearch.FindAll()


        If results.Count = 0 Then
            Console.WriteLine("usuario no existe")

        End If

        ' Reassigning Filter keeps the searcher's root and scope, so the group is found in the
        ' same container.
        dsearch.Filter = "(&(objectClass=group) (cn=" & EscapeLdapFilter(GroupName) & "))"

        results = dsearch.FindAll()

        If results.Count = 0 Then
            Console.WriteLine("grupo no existe")
        Else

            Dim group As New DirectoryEntry(results(0).Path)

            Dim members As Object

            members = group.Invoke("Members", Nothing)

            Dim x As DirectoryEntry


            Dim member As Object

            Dim name As String

            For Each member In CType(members, IEnumerable)
                x = New DirectoryEntry(member)
                ' The user search above matched on cn while this test uses sAMAccountName. The two
                ' agree when both attributes hold the same value, as the creation routines set
                ' them.
                name = CStr(x.Properties("sAMAccountName").Value)

                If name <> UserName Then
                    groupfound = False
                Else
                    groupfound = True

                    ' Removes the member by the ADsPath taken from the Members enumeration and
                    ' stops at the first match.
                    group.Invoke("Remove", New Object() {x.Path})

                    Exit For
                End If
            Next

            If groupfound = False Then
                Console.WriteLine("usuario no es miembro del grupo")

            End If
        End If

        deGroup.Close()


    End Sub

#End Region

#Region "Desabilitar cuenta"
    ''' <summary>
    ''' Finds the user by sAMAccountName in the subtree and sets bit 0x2 while keeping all other
    ''' flags, so 0x200 becomes 0x202.
    ''' </summary>
    Public Shared Sub DisableAccount(ByVal sUserName As String)

        Dim user As DirectoryEntry = GetDirectoryEntry()
        Dim search As New DirectorySearcher(user)
        search.Filter = "(&(objectClass=user)(SAMAccountName=" + EscapeLdapFilter(sUserName) + "))"
        search.SearchScope = SearchScope.Subtree
        Dim userSearchResult As SearchResult = search.FindOne
        If userSearchResult IsNot Nothing Then
            Dim userEntry As New DirectoryEntry(userSearchResult.Path)
            Dim val As Integer = userEntry.Properties("userAccountControl").Value
            userEntry.Properties("userAccountControl").Value = val Or &H2
            userEntry.CommitChanges()
            userEntry.Close()
        Else
            Console.WriteLine("Usuario no existe")
        End If

        user.Close()

    End Sub
#End Region

#Region "Eliminar usuario del AD"

    ''' <summary>
    ''' Deletes the first cn match through the container's Children.Remove, which acts on the
    ''' directory immediately without CommitChanges.
    ''' </summary>
    Public Sub RemoveUser(ByVal UserName As String)


        Dim de As New DirectoryEntry("LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local")


        Dim dsearch As New DirectorySearcher()

        dsearch.SearchRoot = de

        dsearch.Filter = "(&(objectClass=user) (cn=" & EscapeLdapFilter(UserName) & "))"

        Dim results As SearchResultCollection = dsearch.FindAll()


        If results.Count = 0 Then
            Console.WriteLine("usuario no existe")
            Return
        End If

        Dim deUser As New DirectoryEntry(results(0).Path)

        de.Children.Remove(deUser)

    End Sub

#End Region

#Region "Eliminar grupo del AD"

    ''' <summary>
    ''' Works like RemoveUser but matches objectClass=group.
    ''' </summary>
    Public Sub RemoveGroup(ByVal GroupName As String)


        Dim de As New DirectoryEntry("LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local")


        Dim dsearch As New DirectorySearcher()

        dsearch.SearchRoot = de

        dsearch.Filter = "(&(objectClass=group) (cn=" & EscapeLdapFilter(GroupName) & "))"

        Dim results As SearchResultCollection = dsearch.FindAll()


        If results.Count = 0 Then
            Console.WriteLine("el grupo no existe")
            Return
        End If

        Dim deGroup As New DirectoryEntry(results(0).Path)

        de.Children.Remove(deGroup)


    End Sub

#End Region

#Region "Desbloqueo de cuenta"
    ''' <summary>
    ''' Sets the ADSI IsAccountLocked property to False through InvokeSet, and the CommitChanges
    ''' call writes it.
    ''' </summary>
    Public Sub UnlockUser(ByVal UserName As String)


        Dim de As New DirectoryEntry("LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local")


        Dim dsearch As New DirectorySearcher()

        dsearch.SearchRoot = de

        dsearch.Filter = "(&(objectClass=user) (cn=" & EscapeLdapFilter(UserName) & "))"

        Dim results As SearchResultCollection = dsearch.FindAll()


        If results.Count = 0 Then
            Console.WriteLine("usuario no existe")
            Return
        End If

        Dim deUser As New DirectoryEntry(results(0).Path)

        deUser.InvokeSet("IsAccountLocked", New Object() {False})

        deUser.CommitChanges()


    End Sub
#End Region

#Region "Mover usuario a otra ou"
    ''' <summary>
    ''' UserName only selects which account moves; the target container is fixed. MoveTo takes
    ''' effect on the directory at once.
    ''' </summary>
    Public Sub MoveUser(ByVal UserName As String)


        Dim de As New DirectoryEntry("LDAP://192.168.1.1/CN=Users;DC=galdadex;DC=local")


        Dim dsearch As New DirectorySearcher()

        dsearch.SearchRoot = de

        dsearch.Filter = "(&(objectClass=user) (cn=" & EscapeLdapFilter(UserName) & "))"

        Dim results As SearchResultCollection = dsearch.FindAll()


        If results.Count = 0 Then
            Console.WriteLine("usuario no existe")
            Return
        End If

        Dim deUser As New DirectoryEntry(results(0).Path)

        deUser.MoveTo(New DirectoryEntry("LDAP://OU=Domain Controllers,DC=galdadex,DC=local"))


    End Sub
#End Region


    ''' <summary>
    ''' Reads userAccountControl once and computes both writes from that value. 0x202 is written as
    ''' 0x203, then as 0x201, the same end state as EnableAccount without re-reading.
    ''' </summary>
    Private Shared Sub EnableAccount2(ByVal sUserName As String)

        Dim user As DirectoryEntry = GetDirectoryEntry()
        Dim search As New DirectorySearcher(user)
        search.Filter = "(&(objectClass=user)(SAMAccountName=" + EscapeLdapFilter(sUserName) + "))"
        search.SearchScope = SearchScope.Subtree
        Dim userSearchResult As SearchResult = search.FindOne
        If userSearchResult IsNot Nothing Then
            Dim userEntry As New DirectoryEntry(userSearchResult.Path)

            Dim val As Integer = userEntry.Properties("userAccountControl").Value
            userEntry.Properties("userAccountControl").Value = val Or &H1
            userEntry.CommitChanges()
            userEntry.Properties("userAccountControl").Value = (val Or &H1) And Not &H2
            'ADS_UF_ACCOUNTDISABLE Property Flag
            userEntry.CommitChanges()

            userEntry.Close()
        Else
            Console.WriteLine("El usuario no existe")
        End If
        user.Close()

    End Sub

#Region "Eliminar un usuario de una OU"
    ''' <summary>
    ''' The search root is the named OU, and its value is concatenated into the path without
    ''' escaping. The first cn match is then removed from that OU entry.
    ''' </summary>
    Public Sub RemoveUserOU(ByVal UserName As String, ByVal OU As String)
        Dim de As New DirectoryEntry("LDAP://192.168.1.1/OU=" & OU & ";DC=galdadex;DC=local")
        Dim dsearch As New DirectorySearcher()

        dsearch.SearchRoot = de

        dsearch.Filter = "(&(objectClass=user) (cn=" & EscapeLdapFilter(UserName) & "))"

        Dim results As SearchResultCollection = dsearch.FindAll()


        If results.Count = 0 Then
            Console.WriteLine("usuario no existe")
            Return
        End If

        Dim deUser As New DirectoryEntry(results(0).Path)

        de.Children.Remove(deUser)
    End Sub
#End Region

#Region "Crear una cuenta de mail a un usuario el AD"

    ''' <summary>
    ''' Creates the mailbox through a late-bound call on the ADSI user object. It then sets the home
    ''' store, nickname and mDBUseDefaults through a separate entry and commits them together.
    ''' </summary>
    Public Sub CreateUserMail(ByVal UserName As String)

        'CreateMailbox and MoveMailbox methods

        Dim user As Object

        Dim domainServer As String = ";DC=galdadex;DC=local"

        Dim sUserPath As String = "LDAP://CN=" & UserName & ";CN=Users" & domainServer
        user = GetObject(sUserPath)

        ' CreateMailbox is resolved only at run time. If the bound object does not provide it, the
        ' call throws and the later steps do not run.
        user.CreateMailbox("CN=GaldadexOrganization (EXCHANGE),CN=Servers,CN=DOGUBEXA-TXS3KU,CN=First Storage Group,CN=MailBox Store(DOGUBEXA-TXS3KU),CN=Mailboxes,DC=galdadex,DC=local")
        user.SetInfo()


        Dim im As New DirectoryEntry("LDAP://CN=" & UserName & ";CN=Users;DC=galdadex;DC=local")

        ' The mailbox stores live in the configuration naming context. An empty string comes back
        ' when no mailbox store is found, and it is then written to HomeMDB as it is.
        Dim mdb As String = FindAnyMDB("CN=Configuration" & domainServer)

        im.Properties("HomeMDB").Value = mdb
        im.Properties("mailNickname").Value = UserName
        im.Properties("mDBUseDefaults").Value = False ' Este es el campo que asigna el check
        im.CommitChanges()

    End Sub
    ''' <summary>
    ''' Queries through ADO's ADsDSOObject provider with the base;filter;attributes;scope command
    ''' syntax. It returns the ADsPath of the first mailbox store found under the given base, or an
    ''' empty string when none exists.
    ''' </summary>
    Public Function FindAnyMDB(ByVal strConfigurationNC As Object) As Object


        Dim objConnection As Object = CreateObject("ADODB.Connection")
        Dim objCommand As Object
        objCommand = CreateObject("ADODB.Command")
        Dim objRecordSet As Object = CreateObject("ADODB.Recordset")

        objConnection.Provider = "ADsDSOObject"
        objConnection.Open("ADs Provider")

        Dim strObjectPath As String = "<LDAP://" & strConfigurationNC & ">;(objectCategory=msExchPrivateMDB);name,adspath;subtree"

        objCommand.ActiveConnection = objConnection
        objCommand.CommandText = strObjectPath




        Try
            ' If Execute fails, the connection is closed before rethrowing, because the close
            ' further down would otherwise be skipped.
            objRecordSet = objCommand.Execute
        Catch
            objConnection.Close()
            Throw
        End Try
        ' EOF is True right away when the query returned no rows, which selects the empty-string
        ' result.
        If Not objRecordSet.EOF Then
            objRecordSet.MoveFirst()
            FindAnyMDB = CStr(objRecordSet.Fields("ADsPath").Value)
        Else
            FindAnyMDB = ""
        End If


        objRecordSet.Close()
        objConnection.Close()


        objRecordSet = Nothing
        objCommand = Nothing
        objConnection = Nothing

    End Function
    ''' <summary>
    ''' Stages every mailbox attribute on one entry and writes them with a single CommitChanges. A
    ''' user who already has msExchMailboxGuid is left unchanged, so repeat calls only print a
    ''' message.
    ''' </summary>
    Public Shared Sub User_MailEnable(ByVal UName As String)

        ' Habilita el correo de un usuario de AD
        Try
            Dim orig As String = "LDAP://CN=" & UName & ";CN=Users;DC=galdadex;DC=local"
            Dim homeMdb As String = "LDAP://CN=Mailbox Store (DOGUBEXA-TXS3KU),CN=First Storage Group,CN=InformationStore,CN=DOGUBEXA-TXS3KU,CN=Servers,CN=First Administrative Group,CN=Administrative Groups,CN=GaldadexOrganization,CN=Microsoft Exchange,CN=Services,CN=Configuration,DC=galdadex,DC=local"
            Dim usr As New DirectoryEntry(orig)
            Dim [Alias] As String = CStr(usr.Properties("samaccountname").Value)

            If usr.Properties("msExchMailboxGuid").Value Is Nothing Then

                If usr.Properties("displayName").Value Is Nothing Then
                    usr.Properties("displayName").Add([Alias])
                End If

                Dim eMDB As New DirectoryEntry(homeMdb)

                Dim mdbDN As String = CStr(eMDB.Properties("distinguishedName").Value)

                ' Coger Exchange Home Server
                Dim homeServerPath As String = "LDAP://" & eMDB.Properties("msExchOwningServer").Value
                Dim homeServer As New DirectoryEntry(homeServerPath)
                Dim serverLegacyDN As String
                serverLegacyDN = CStr(homeServer.Properties("legacyExchangeDN").Value)

                ' Keeps the server's legacy DN up to its first lowercase cn= and appends the
                ' recipient part. /o=Org/ou=Grp/cn=Configuration/cn=Servers/cn=S becomes
                ' /o=Org/ou=Grp/cn=Recipients/cn=alias. If cn= is absent, IndexOf returns -1,
                ' Substring throws, and the Catch prints the error.
                Dim userLegacyDN As String = serverLegacyDN.Substring(0, serverLegacyDN.IndexOf("cn=")) & "cn=Recipients/cn=" & [Alias]

                usr.Properties("homemdb").Value = mdbDN
                usr.Properties("msExchHomeServerName").Value = serverLegacyDN
                usr.Properties("mailNickName").Value = UName
                usr.Properties("legacyExchangeDN").Value = userLegacyDN

                If homeServer.Properties.Contains("msExchVersion") Then

                    Console.WriteLine("entra")

                    usr.Properties("msExchVersion").Value = homeServer.Properties("msExchVersion").Value
                    usr.Properties("msExchRecipientDisplayType").Value = 1073741824
                    usr.Properties("msExchRecipientTypeDetails").Value = 1

                End If

                Dim mailboxGuid As Guid = Guid.NewGuid()

                ' Stores the new GUID as its 16 raw bytes. This is the value tested on entry,
                ' which makes later calls skip the setup.
                usr.Properties("msExchMailboxGuid").Add(mailboxGuid.ToByteArray)
            Else
                Console.WriteLine("El usuario ya tiene mail asignado")
            End If

            ' Any exception before this line means nothing staged above is written, because this
            ' is the only commit.
            usr.CommitChanges()

        Catch e As Exception
            Console.WriteLine(e)
        End Try

    End Sub

#End Region

#Region "Modificar NickName de usuario"

    ''' <summary>
    ''' Finds the user by sAMAccountName and changes mailNickName only when homemdb is set.
    ''' </summary>
    Public Shared Sub ModifyNickName(ByVal User As String, ByVal NickName As String)

        Dim user1 As DirectoryEntry = GetDirectoryEntry()

        Dim search As New DirectorySearcher(user1)
        search.Filter = "(&(objectClass=user)(SAMAccountName=" + EscapeLdapFilter(User) + "))"
        search.SearchScope = SearchScope.Subtree
        Dim userSearchResult As SearchResult = search.FindOne

        If userSearchResult IsNot Nothing Then
            Dim userEntry As New DirectoryEntry(userSearchResult.Path)
            If userEntry.Properties("homemdb").Value IsNot Nothing Then
                userEntry.Properties("mailNickName").Value = NickName
                userEntry.CommitChanges()

            Else
                Console.WriteLine("El usuario introducido no dispone de cuenta de correo")
            End If
            userEntry.Close()
        Else
            Console.WriteLine("El usuario introducido no existe")

        End If
        user1.Close()



    End Sub
#End Region

#Region "Recuperar userDirectoryEntry de un usuario mediante su username"
    ''' <summary>
    ''' Needs at least one cn match, since results(0) throws on an empty collection. The returned
    ''' entry is opened by path alone, without the credentials of GetDirectoryEntry, and the caller
    ''' owns it.
    ''' </summary>
    Public Shared Function getUserDirectoryEntry(ByVal UserName As String) As DirectoryEntry

        Dim entry As DirectoryEntry = GetDirectoryEntry()
        Dim dsearch As New DirectorySearcher()
        dsearch.SearchRoot = entry
        dsearch.Filter = "(&(objectClass=user) (cn=" & EscapeLdapFilter(UserName) & "))"
        Dim results As SearchResultCollection = dsearch.FindAll
        Dim user As New DirectoryEntry(results(0).Path)
        results.Dispose()
        entry.Close()
        Return user

    End Function
#End Region

#Region "Deny change password"
    ''' <summary>
    ''' Builds allow and deny rules for the Everyone and Self identities on the extended right
    ''' identified by cpGuid. It removes only the exactly matching allow rules, adds the deny rules,
    ''' and writes the security descriptor on CommitChanges.
    ''' </summary>
    Public Shared Sub DenyChangePassword(ByVal user As DirectoryEntry)

        Dim changePasswordAllowEveryoneACE As ActiveDirectoryAccessRule
        Dim changePasswordAllowSelfACE As ActiveDirectoryAccessRule
        ' All four rules below target this single extended-right GUID.
        Dim cpGuid As Guid = New Guid("{AB721A53-1E2F-11D0-9819-00AA0040529B}")
        Dim changePasswordDenyEveryoneACE As ActiveDirectoryAccessRule
        Dim changePasswordDenySelfACE As ActiveDirectoryAccessRule
        Dim adsec As ActiveDirectorySecurity = user.ObjectSecurity()
        Dim everyone As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing)
        Dim self As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.SelfSid, Nothing)
        changePasswordAllowEveryoneACE = New ActiveDirectoryAccessRule(everyone, ActiveDirectoryRights.ExtendedRight, System.Security.AccessControl.AccessControlType.Allow, cpGuid)
        changePasswordDenyEveryoneACE = New ActiveDirectoryAccessRule(everyone, ActiveDirectoryRights.ExtendedRight, System.Security.AccessControl.AccessControlType.Deny, cpGuid)
        changePasswordAllowSelfACE = New ActiveDirectoryAccessRule(self, ActiveDirectoryRights.ExtendedRight, System.Security.AccessControl.AccessControlType.Allow, cpGuid)
        changePasswordDenySelfACE = New ActiveDirectoryAccessRule(self, ActiveDirectoryRights.ExtendedRight, System.Security.AccessControl.AccessControlType.Deny, cpGuid)


        adsec.RemoveAccessRuleSpecific(changePasswordAllowEveryoneACE)
        adsec.AddAccessRule(changePasswordDenyEveryoneACE)
        adsec.RemoveAccessRuleSpecific(changePasswordAllowSelfACE)
        adsec.AddAccessRule(changePasswordDenySelfACE)
        user.CommitChanges()


    End Sub
#End Region

#Region "User must change password at next logon"
    ''' <summary>
    ''' CommitChanges here also writes any other pending changes cached on de.
    ''' </summary>
    Public Shared Sub MustChangePasswordNextLogon(ByVal de As DirectoryEntry)

        de.Properties("pwdLastSet").Value = 0
        de.CommitChanges()

    End Sub
#End Region

#Region "Password never expires"
    ''' <summary>
    ''' Sets bit 0x10000 while keeping the rest, so 0x200 becomes 0x10200. The commit also flushes
    ''' other pending changes on de.
    ''' </summary>
    Public Shared Sub DontExpirePassword(ByVal de As DirectoryEntry)
        Dim val As Integer = de.Properties("userAccountControl").Value
        de.Properties("userAccountControl").Value = val Or &H10000
        de.CommitChanges()


    End Sub
#End Region

End Class
