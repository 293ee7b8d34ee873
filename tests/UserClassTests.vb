Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports WindowsApplication1

' The directory jobs of UserClass, each checked by reading the directory afterwards.
<Collection("directory")>
Public Class UserClassTests
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own
    ''' UserClass and no state carries over between tests.
    ''' </summary>
    Private ReadOnly code As New UserClass()

    Private Shared Function Entry(name As String) As DirectoryEntry
        ' Only the DN is used for the path, with no credentials, so the entry is opened with
        ' whatever identity the test process runs under.
        Return New DirectoryEntry("LDAP://" & UserDn(name))
    End Function

    Private Shared Function Control(name As String) As Integer
        ' userAccountControl is read as a flag word, and later tests compare it with OR-ed values.
        Return CInt(Value(UserDn(name), "userAccountControl"))
    End Function

    <Fact>
    Public Sub CreateAdAccountMakesAnEnabledMemberWithItsPassword()
        ' The group must exist first, because CreateAdAccount also puts the new user into the
        ' group it is given.
        UserClass.CreateAdGroup("grupoA")
        code.CreateAdAccount("anaA", "Secreto1", "Ana", "grupoA")
        Assert.Equal("Ana", Value(UserDn("anaA"), "givenName"))
        Assert.Equal("anaA", Value(UserDn("anaA"), "sAMAccountName"))
        Assert.True(CanBind(UserDn("anaA"), "Secreto1"))
        ' The group's member list must hold exactly one value, and it must be the new user's DN;
        ' case is ignored because the directory may return the DN in different casing.
        Assert.Equal(UserDn("anaA"), Assert.Single(Values("CN=grupoA," & Users, "member")), ignoreCase:=True)
        ' The value must be exactly 1, which means bit value 2 (the bit DisableAccount sets) is
        ' clear.
        Assert.Equal(1, Control("anaA"))
    End Sub

    <Fact>
    Public Sub SetPropertyReplacesTheFirstValueAndSkipsNothing()
        AddUser("setP", "givenName", "Eva")
        Dim de = Entry("setP")
        ' SetProperty only stages the change on the entry; nothing reaches the directory until
        ' CommitChanges is called below.
        code.SetProperty(de, "givenName", "Luz")
        ' A Nothing value is reported on the console and not written, so sn is still absent after
        ' the commit.
        Assert.Equal("Propiedad vacia", Output(Sub() code.SetProperty(de, "sn", Nothing)).Trim())
        de.CommitChanges()
        Assert.Equal("Luz", Value(UserDn("setP"), "givenName"))
        Assert.Null(Value(UserDn("setP"), "sn"))
    End Sub

    <Fact>
    Public Sub CreateAdGroupNamesTheAccountAfterTheGroupAndOnlyLogsADuplicate()
        UserClass.CreateAdGroup("grupoB")
        Assert.Equal("grupoB", Value("CN=grupoB," & Users, "sAMAccountName"))
        ' A second create with the same name must only write a message; if it threw an exception,
        ' this test would fail.
        Assert.NotEmpty(Output(Sub() UserClass.CreateAdGroup("grupoB")))
    End Sub

    <Fact>
    Public Sub AddUserToGroupAddsAMemberOnce()
        UserClass.CreateAdGroup("grupoC")
        AddUser("anaC")
        AddUser("luisC")
        code.AddUserToGroup(New DirectoryEntry("LDAP://" & Users), Entry("anaC"), "grupoC")
        ' The entry-based method sees the existing membership and prints a message instead of
        ' adding the user again.
        Assert.Equal("El usuario ya forma parte del grupo", Output(Sub() code.AddUserToGroup(New DirectoryEntry("LDAP://" & Users), Entry("anaC"), "grupoC")).Trim())
        UserClass.AddUserToGroup2("luisC", "grupoC")
        UserClass.AddUserToGroup2("luisC", "grupoC")
        ' Calling AddUserToGroup2 twice for luisC leaves two members, anaC and luisC, so the
        ' repeat call adds nothing and raises nothing.
        Assert.Equal(2, Values("CN=grupoC," & Users, "member").Length)
        Assert.Equal("El usuario no existe", Output(Sub() code.AddUserToGroup(New DirectoryEntry("LDAP://" & Users), Entry("anaC"), "nogrupo")).Trim())
        Assert.Equal("No existe ese grupo", Output(Sub() UserClass.AddUserToGroup2("anaC", "nogrupo")).Trim())
    End Sub

    <Fact>
    Public Sub RemoveUserFromGroupRemovesTheMembership()
        UserClass.CreateAdGroup("grupoD")
        AddUser("anaD")
        AddUser("luisD")
        UserClass.AddUserToGroup2("anaD", "grupoD")
        UserClass.AddUserToGroup2("luisD", "grupoD")
        code.RemoveUserFromGroup("anaD", "grupoD")
        ' Removing anaD must leave luisD as the only member.
        Assert.Equal(UserDn("luisD"), Assert.Single(Values("CN=grupoD," & Users, "member")), ignoreCase:=True)
        Assert.Equal("usuario no es miembro del grupo", Output(Sub() code.RemoveUserFromGroup("anaD", "grupoD")).Trim())
        Assert.Equal("grupo no existe", Output(Sub() code.RemoveUserFromGroup("anaD", "nogrupo")).Trim())
        ' A missing user prints two lines; removing the carriage returns lets the check pass
        ' whether lines end in CRLF or LF.
        Assert.Equal("usuario no existe" & vbLf & "usuario no es miembro del grupo", Output(Sub() code.RemoveUserFromGroup("nadie", "grupoD")).Trim().Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub DisableAccountSetsBitTwoAndKeepsTheOthers()
        ' The starting value is 65537; after DisableAccount ORs in 2 it should be 65539, so the
        ' bits that were already set stay as they were.
        AddUser("anaE", "userAccountControl", "65537")
        UserClass.DisableAccount("anaE")
        Assert.Equal(65539, Control("anaE"))
        Assert.Equal("Usuario no existe", Output(Sub() UserClass.DisableAccount("nadie")).Trim())
    End Sub

    <Fact>
    Public Sub RemoveUserAndRemoveGroupDeleteTheEntries()
        AddUser("anaF")
        UserClass.CreateAdGroup("grupoF")
        code.RemoveUser("anaF")
        code.RemoveGroup("grupoF")
        Assert.Null(Ldap.Entry(UserDn("anaF")))
        Assert.Null(Ldap.Entry("CN=grupoF," & Users))
        ' Each removal is run a second time to check the not-found message for an entry that is
        ' now gone.
        Assert.Equal("usuario no existe", Output(Sub() code.RemoveUser("anaF")).Trim())
        Assert.Equal("el grupo no existe", Output(Sub() code.RemoveGroup("grupoF")).Trim())
    End Sub

    <Fact>
    Public Sub UnlockUserClearsTheLockoutTime()
        AddUser("anaG", "lockoutTime", "133000000000000000")
        code.UnlockUser("anaG")
        ' Any nonzero lockoutTime must come back as the string "0".
        Assert.Equal("0", Value(UserDn("anaG"), "lockoutTime"))
    End Sub

    <Fact>
    Public Sub MoveUserAndRemoveUserOU()
        AddUser("anaH")
        ' MoveUser takes no target, so the test checks the fixed location it expects the user to
        ' land in, and checks that the old DN is gone.
        code.MoveUser("anaH")
        Dim moved = "CN=anaH,OU=Domain Controllers,DC=galdadex,DC=local"
        Assert.NotNull(Ldap.Entry(moved))
        Assert.Null(Ldap.Entry(UserDn("anaH")))
        code.RemoveUserOU("anaH", "Domain Controllers")
        Assert.Null(Ldap.Entry(moved))
    End Sub

    <Fact>
    Public Sub ModifyNickNameOnlyForMailUsers()
        ' A homeMDB value is what makes anaI count as a mail user; luisI has none.
        AddUser("anaI", "homeMDB", "CN=store")
        AddUser("luisI")
        UserClass.ModifyNickName("anaI", "ani")
        Assert.Equal("ani", Value(UserDn("anaI"), "mailNickname"))
        Assert.Equal("El usuario introducido no dispone de cuenta de correo", Output(Sub() UserClass.ModifyNickName("luisI", "lu")).Trim())
        ' The refused call must not write a nickname at all.
        Assert.Null(Value(UserDn("luisI"), "mailNickname"))
        Assert.Equal("El usuario introducido no existe", Output(Sub() UserClass.ModifyNickName("nadie", "x")).Trim())
    End Sub

    <Fact>
    Public Sub PasswordOptions()
        ' The account starts with userAccountControl 514 and a nonzero pwdLastSet, so both changes
        ' can be seen afterwards.
        AddUser("anaJ", "userAccountControl", "514", "pwdLastSet", "133000000000000000")
        UserClass.MustChangePasswordNextLogon(Entry("anaJ"))
        Assert.Equal("0", Value(UserDn("anaJ"), "pwdLastSet"))
        UserClass.DontExpirePassword(Entry("anaJ"))
        ' 514 Or &H10000 gives 66050; the new flag is added and the existing bits are kept.
        Assert.Equal(514 Or &H10000, Control("anaJ"))
    End Sub

    <Fact>
    Public Sub DenyChangePasswordDeniesEveryoneAndSelf()
        AddUser("anaK")
        UserClass.DenyChangePassword(Entry("anaK"))
        ' The raw descriptor bytes are parsed as a directory-object container descriptor so its
        ' DACL can be inspected.
        Dim sd As New CommonSecurityDescriptor(True, True, Bytes(UserDn("anaK"), "nTSecurityDescriptor"), 0)
        Dim denied = sd.DiscretionaryAcl.OfType(Of ObjectAce)().
            Where(Function(a) a.AceQualifier = AceQualifier.AccessDenied AndAlso a.ObjectAceType = New Guid("AB721A53-1E2F-11D0-9819-00AA0040529B")).
            Select(Function(a) a.SecurityIdentifier.Value)
        ' Sorting makes ACE order irrelevant; the deny entries must be exactly the well-known
        ' Everyone and Self SIDs, with no duplicates.
        Assert.Equal({"S-1-1-0", "S-1-5-10"}, denied.OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub UserMailEnableWritesTheExchangeAttributesOnce()
        AddUser("anaL")
        UserClass.User_MailEnable("anaL")
        Dim dn = UserDn("anaL")
        ' Only the start of the store DN is compared, and the rest of the path is left unchecked.
        Assert.StartsWith("CN=Mailbox Store (DOGUBEXA-TXS3KU),CN=First Storage Group", Value(dn, "homeMDB"))
        Assert.Equal("/o=GaldadexOrganization/ou=First Administrative Group/cn=Configuration/cn=Servers/cn=DOGUBEXA-TXS3KU", Value(dn, "msExchHomeServerName"))
        Assert.Equal("anaL", Value(dn, "mailNickname"))
        Assert.Equal("/o=GaldadexOrganization/ou=First Administrative Group/cn=Recipients/cn=anaL", Value(dn, "legacyExchangeDN"))
        Assert.Equal("4535486012416", Value(dn, "msExchVersion"))
        Assert.Equal("1073741824", Value(dn, "msExchRecipientDisplayType"))
        Assert.Equal("1", Value(dn, "msExchRecipientTypeDetails"))
        Assert.Equal("anaL", Value(dn, "displayName"))
        Dim guid = Bytes(dn, "msExchMailboxGuid")
        Assert.Equal(16, guid.Length)
        Assert.Equal("El usuario ya tiene mail asignado", Output(Sub() UserClass.User_MailEnable("anaL")).Trim())
        ' The second call is refused and the mailbox GUID stays byte-for-byte the same, so it is
        ' not generated again.
        Assert.Equal(guid, Bytes(dn, "msExchMailboxGuid"))
    End Sub
End Class
