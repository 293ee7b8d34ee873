' Runs a two-step form for creating a directory user account: a name step, then a
' password-and-options step, with the visible panel deciding which step the Next button handles.
' The Next button stays disabled until both full name and logon name are filled in. Before the
' form leaves the name step, it checks that the logon name is not already taken. On the password
' step, matching passwords lead to account creation through UserClass, followed by the chosen
' account options.
Imports System.DirectoryServices

Public Class NuevoUsuario
    ''' <summary>
    ''' Set on load and shown in OULabel; nothing else in this class reads it.
    ''' </summary>
    Public Property DN_OU As String
    Private Sub LoadNuevoUsuario(sender As Object, e As EventArgs) Handles MyBase.Load
        'Carga el formulario para crear un nuevo usuario
        'Configuracion inicial:
        'Se ve el panel de nombre y los botones
        'Se deshabilita los botones de siguienete y atrás
        NamePanel.Visible = True
        PasswordPanel.Visible = False
        NextButton.Enabled = False
        BackButton.Enabled = False
        'La OU actual
        DN_OU = "DC=galdadex,DC=local"
        OULabel.Text = DN_OU
    End Sub
    ''' <summary>
    ''' The step is inferred from which panel is visible, so the same button moves forward from the
    ''' name step and creates the user from the password step.
    ''' </summary>
    Private Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click
        'Boton siguiente
        'Pasa al panel de pasword
        If NamePanel.Visible = True Then
            ' If the logon name already exists, the form stays on the name step, so a duplicate
            ' never reaches the password step.
            If UserClass.UserExists(LogonNameTextBox.Text) Then
                MsgBox("El nombre de usuario ya existe en el dominio." + vbNewLine + "Elija otro e intentelo de nuevo.", MsgBoxStyle.Exclamation, "Nuevo usuario")
            Else
                NamePanel.Dock = DockStyle.None
                PasswordPanel.Visible = True
                NamePanel.Visible = False
                BackButton.Enabled = True
            End If
        ElseIf PasswordPanel.Visible = True Then
            'Confirmar password con confirm Password y Comprobar password
            If ComprobarPasswords() Then
                'Crear usuario
                CrearUsuario()
            Else
                ' Both boxes are cleared on a mismatch, so the user must retype both instead of
                ' correcting one.
                MsgBox("Las contraseñas no coinciden.", MsgBoxStyle.OkOnly, "Active Directory")
                'Poner los textboxes a vacio
                PasswordTextBox.Text = ""
                ConfirmPasswordTextBox.Text = ""
            End If

        End If
    End Sub
    ''' <summary>
    ''' Two empty boxes count as matching, so an empty password passes this check.
    ''' </summary>
    Private Function ComprobarPasswords() As Boolean
        If PasswordTextBox.Text = ConfirmPasswordTextBox.Text Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' After creating the account, success is judged by looking the logon name up again rather than
    ''' by any result from CreateAdAccount2. Only if that lookup finds the user are mail enabling
    ''' and the checked options applied. Returns True or False to match the message shown.
    ''' </summary>
    Private Function CrearUsuario()
        Dim Atributos As New Hashtable
        Atributos.Add("givenName", FirstNameTextBox.Text)
        Atributos.Add("sn", LastNameTextBox.Text)
        Atributos.Add("displayName", FullNameTextBox.Text)
        Atributos.Add("samAccountName", LogonNameTextBox.Text)
        Atributos.Add("password", PasswordTextBox.Text)
        UserClass.CreateAdAccount2(LogonNameTextBox.Text, PasswordTextBox.Text, FirstNameTextBox.Text) 'Crea el usuario con el nombre y password pasado
        Dim userEntry As DirectoryEntry
        If UserClass.UserExists(LogonNameTextBox.Text) Then

            UserClass.User_MailEnable(LogonNameTextBox.Text)
            ' A single entry is fetched and shared by the three password-option calls, while
            ' disabling the account goes by logon name instead.
            userEntry = UserClass.getUserDirectoryEntry(LogonNameTextBox.Text)
            If PassChangeCheckBox.Checked Then
                'Cambiar password
                UserClass.MustChangePasswordNextLogon(userEntry)
            End If
            If CannotPassCheckBox.Checked Then
                UserClass.DenyChangePassword(userEntry)
            End If
            If NeverExpiresPassCheckBox.Checked Then
                UserClass.DontExpirePassword(userEntry)
            End If
            If DisabledAccountCheckBox.Checked Then
                UserClass.DisableAccount(LogonNameTextBox.Text)
            End If

            MsgBox("Usuario creado correctamente.", MsgBoxStyle.Exclamation, "AdminTool")
            Return True
        Else
            MsgBox("Error al crear al usuario.")
            Return False
        End If
    End Function
    Private Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click
        ' Back only acts from the password step and is disabled again here because the name step
        ' is the first one.
        If PasswordPanel.Visible = True Then 'Pasar al panel de Nombre, Lastname...
            PasswordPanel.Dock = DockStyle.None
            NamePanel.Dock = DockStyle.None
            PasswordPanel.Visible = False
            NamePanel.Visible = True
            BackButton.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Closes without creating anything, even from the password step.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub
    Private Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles FirstNameTextBox.TextChanged
        ActualizarFullNameTextBox()
    End Sub
    Private Sub InitialsTextBox_TextChanged(sender As Object, e As EventArgs)
        ActualizarFullNameTextBox()
    End Sub
    Private Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles LastNameTextBox.TextChanged
        ActualizarFullNameTextBox()
    End Sub
    ''' <summary>
    ''' For example, first name "Ana" and last name "Ruiz" give "Ruiz, Ana", and an empty last name
    ''' gives just "Ana". Setting FullNameTextBox raises its TextChanged event, which re-evaluates
    ''' the Next button.
    ''' </summary>
    Private Sub ActualizarFullNameTextBox()
        If (LastNameTextBox.Text <> "") Then
            FullNameTextBox.Text = LastNameTextBox.Text + ", " + FirstNameTextBox.Text
        Else
            FullNameTextBox.Text = FirstNameTextBox.Text
        End If
    End Sub

    ''' <summary>
    ''' Both required fields call the same check, so clearing either one disables Next again.
    ''' </summary>
    Private Sub LogonNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles LogonNameTextBox.TextChanged
        ComprobarHabilitarBotonSiguiente()
    End Sub
    Private Sub FullNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles FullNameTextBox.TextChanged
        ComprobarHabilitarBotonSiguiente()
    End Sub
    Private Sub ComprobarHabilitarBotonSiguiente()
        'Comprueba si el nombre completo y el nombre de login están no vacios
        'y si no, deshabilita el boton de siguiente
        If (FullNameTextBox.Text <> "" And LogonNameTextBox.Text <> "") Then
            NextButton.Enabled = True
        Else
            NextButton.Enabled = False
        End If
    End Sub

End Class
