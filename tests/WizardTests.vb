Imports System.Security.AccessControl
Imports WindowsApplication1

' The ADSI and ADODB jobs, and the whole create-user wizard.
<Collection("directory")>
Public Class WizardTests
    ''' <summary>
    ''' This is the full path FindAnyMDB must return when it searches under the configuration
    ''' container, and the value CreateUserMail must store in homeMDB.
    ''' </summary>
    Private Const Store As String = "LDAP://CN=Mailbox Store (DOGUBEXA-TXS3KU),CN=First Storage Group,CN=InformationStore,CN=DOGUBEXA-TXS3KU,CN=Servers,CN=First Administrative Group,CN=Administrative Groups,CN=GaldadexOrganization,CN=Microsoft Exchange,CN=Services,CN=Configuration,DC=galdadex,DC=local"

    <Fact>
    Public Sub CreateAdAccount2MakesTheUserWithItsPassword()
        UserClass.CreateAdAccount2("anaM", "Secreto1", "Ana")
        Dim dn = UserDn("anaM")
        Assert.Equal("anaM", Value(dn, "sAMAccountName"))
        Assert.Equal("Ana", Value(dn, "givenName"))
        Assert.Equal("anaM@galdadex.local", Value(dn, "userPrincipalName"))
        Assert.True(CanBind(dn, "Secreto1"))
        Assert.Equal("1", Value(dn, "userAccountControl"))
    End Sub

    <Fact>
    Public Sub FindAnyMDBGivesTheFirstStoreOrNothing()
        Assert.Equal(Store, New UserClass().FindAnyMDB("CN=Configuration,DC=galdadex,DC=local"), ignoreCase:=True)
        ' Searching under the domain root finds no store, so FindAnyMDB returns an empty string
        ' rather than Nothing.
        Assert.Equal("", New UserClass().FindAnyMDB("DC=galdadex,DC=local"))
    End Sub

    <Fact>
    Public Sub CreateUserMailGivesTheUserTheFoundStore()
        AddUser("anaN")
        ' Call lets the method run on a new instance without assigning it to a variable.
        Call New UserClass().CreateUserMail("anaN")
        Dim dn = UserDn("anaN")
        Assert.Equal(Store, Value(dn, "homeMDB"), ignoreCase:=True)
        Assert.Equal("anaN", Value(dn, "mailNickname"))
        ' mDBUseDefaults is stored as the string "FALSE", not as a Boolean.
        Assert.Equal("FALSE", Value(dn, "mDBUseDefaults"))
    End Sub

    ' Name page filled with a new logon name, then on to the password page.
    Private Shared Function PasswordPage(logon As String) As NuevoUsuario
        Dim form = ShowWizard()
        Type(form, "FirstNameTextBox", "Ana")
        Type(form, "LastNameTextBox", "Ruiz")
        Type(form, "LogonNameTextBox", logon)
        ' Next moves from the name page to the password page; the caller fills in the password
        ' boxes.
        Click(form, "NextButton")
        Return form
    End Function

    <Fact>
    Public Sub WizardRefusesPasswordsThatDiffer()
        ' The form is driven entirely inside OnUi; the directory checks run only after it returns.
        OnUi(Sub()
                 Dim form = PasswordPage("anaO")
                 Type(form, "PasswordTextBox", "uno")
                 Type(form, "ConfirmPasswordTextBox", "dos")
                 ' Click returns the messages shown; a mismatch shows one message and clears both
                 ' password boxes.
                 Assert.Equal({"Las contraseñas no coinciden."}, Click(form, "NextButton"))
                 Assert.Equal("", Field(Of TextBox)(form, "PasswordTextBox").Text)
                 Assert.Equal("", Field(Of TextBox)(form, "ConfirmPasswordTextBox").Text)
                 form.Close()
             End Sub)
        ' The refused page must not create the account.
        Assert.Null(Ldap.Entry(UserDn("anaO")))
    End Sub

    <Fact>
    Public Sub WizardCreatesTheUserWithTheTickedOptions()
        OnUi(Sub()
                 Dim form = PasswordPage("anaP")
                 Type(form, "PasswordTextBox", "Secreto1")
                 Type(form, "ConfirmPasswordTextBox", "Secreto1")
                 Field(Of CheckBox)(form, "CannotPassCheckBox").Checked = True
                 Field(Of CheckBox)(form, "DisabledAccountCheckBox").Checked = True
                 ' One success message must come back; the two ticked boxes are then checked in
                 ' the directory below.
                 Assert.Equal({"Usuario creado correctamente."}, Click(form, "NextButton"))
                 form.Close()
             End Sub)
        Dim dn = UserDn("anaP")
        Assert.True(CanBind(dn, "Secreto1"))
        Assert.Equal(16, Bytes(dn, "msExchMailboxGuid").Length)
        ' The value 3 is the 1 that a newly created account gets, plus bit value 2 from the
        ' disabled-account box.
        Assert.Equal(3, CInt(Value(dn, "userAccountControl")))
        ' No pwdLastSet is written, because the must-change option was not ticked.
        Assert.Null(Value(dn, "pwdLastSet"))
        Dim sd As New CommonSecurityDescriptor(True, True, Bytes(dn, "nTSecurityDescriptor"), 0)
        ' The cannot-change box must add exactly two deny ACEs.
        Assert.Equal(2, sd.DiscretionaryAcl.OfType(Of ObjectAce)().Count(Function(a) a.AceQualifier = AceQualifier.AccessDenied))
    End Sub

    <Fact>
    Public Sub WizardReportsAFailedCreation()
        OnUi(Sub()
                 ' The password boxes are left empty and so match; the comma in the logon name is
                 ' what makes creation fail and produce the error message.
                 Dim form = PasswordPage("a,b")
                 Assert.Equal({"Error al crear al usuario."}, Click(form, "NextButton"))
                 form.Close()
             End Sub)
    End Sub
End Class
