' The wizard's name page and its duplicate check, driven through its controls.
<Collection("directory")>
Public Class NamePageTests
    <Fact>
    Public Sub NamePageFillsTheFullNameAndGuardsNext()
        ' OnUi runs the whole body on the shared UI thread; a failed assertion comes back wrapped
        ' as "UI step failed".
        OnUi(Sub()
                 Dim form = ShowWizard()
                 Assert.Equal("DC=galdadex,DC=local", Field(Of Label)(form, "OULabel").Text)
                 Dim nextButton = Field(Of Button)(form, "NextButton")
                 Assert.False(Field(Of Button)(form, "BackButton").Enabled)
                 Type(form, "FirstNameTextBox", "Ana")
                 ' With only a first name the full name is that name; once the last name is typed
                 ' it becomes "Last, First".
                 Assert.Equal("Ana", Field(Of TextBox)(form, "FullNameTextBox").Text)
                 Type(form, "LastNameTextBox", "Ruiz")
                 Assert.Equal("Ruiz, Ana", Field(Of TextBox)(form, "FullNameTextBox").Text)
                 ' Next needs the logon name as well, and clearing the full name disables it
                 ' again.
                 Assert.False(nextButton.Enabled)
                 Type(form, "LogonNameTextBox", "ana")
                 Assert.True(nextButton.Enabled)
                 Type(form, "FullNameTextBox", "")
                 Assert.False(nextButton.Enabled)
                 Click(form, "CancelButton")
                 Assert.False(form.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub NextChecksTheLogonNameAgainstTheDirectory()
        OnUi(Sub()
                 Dim form = ShowWizard()
                 Type(form, "FirstNameTextBox", "Otro")
                 Type(form, "LogonNameTextBox", "Usuario2")
                 ' Click gives the texts of the message boxes it showed; exactly one is expected,
                 ' and the wizard stays on the name page.
                 Dim shown = Click(form, "NextButton")
                 Assert.StartsWith("El nombre de usuario ya existe en el dominio", Assert.Single(shown))
                 Assert.True(Field(Of Panel)(form, "NamePanel").Visible)

                 ' With a logon name not in the directory, Next shows no box and moves on to the
                 ' password page.
                 Type(form, "LogonNameTextBox", "otro")
                 Assert.Empty(Click(form, "NextButton"))
                 Assert.True(Field(Of Panel)(form, "PasswordPanel").Visible)
                 Assert.False(Field(Of Panel)(form, "NamePanel").Visible)
                 Click(form, "BackButton")
                 Assert.True(Field(Of Panel)(form, "NamePanel").Visible)
                 Assert.False(Field(Of Button)(form, "BackButton").Enabled)
                 ' After going back, the name panel must not overlap the Next button.
                 Assert.False(Field(Of Panel)(form, "NamePanel").Bounds.IntersectsWith(Field(Of Button)(form, "NextButton").Bounds))
                 form.Close()
             End Sub)
    End Sub
End Class
