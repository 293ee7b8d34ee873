<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NuevoUsuario
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FondoPanel = New System.Windows.Forms.Panel()
        Me.PasswordPanel = New System.Windows.Forms.Panel()
        Me.DisabledAccountCheckBox = New System.Windows.Forms.CheckBox()
        Me.NeverExpiresPassCheckBox = New System.Windows.Forms.CheckBox()
        Me.CannotPassCheckBox = New System.Windows.Forms.CheckBox()
        Me.PassChangeCheckBox = New System.Windows.Forms.CheckBox()
        Me.ConfirmPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.ConfirmPasswordLabel = New System.Windows.Forms.Label()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.NamePanel = New System.Windows.Forms.Panel()
        Me.LogonDomain2000TextBox = New System.Windows.Forms.TextBox()
        Me.LogonName2000TextBox = New System.Windows.Forms.TextBox()
        Me.Logon2000Label = New System.Windows.Forms.Label()
        Me.LogonDomainTextBox = New System.Windows.Forms.TextBox()
        Me.LogonNameTextBox = New System.Windows.Forms.TextBox()
        Me.UserLogonNameLabel = New System.Windows.Forms.Label()
        Me.FullNameTextBox = New System.Windows.Forms.TextBox()
        Me.FullNameLabel = New System.Windows.Forms.Label()
        Me.LastNameTextBox = New System.Windows.Forms.TextBox()
        Me.LastNameLabel = New System.Windows.Forms.Label()
        Me.InitialsTextBox = New System.Windows.Forms.TextBox()
        Me.InitialsLabel = New System.Windows.Forms.Label()
        Me.FirstNameTextBox = New System.Windows.Forms.TextBox()
        Me.FirstNameLabel = New System.Windows.Forms.Label()
        Me.OULabel = New System.Windows.Forms.Label()
        Me.CreateInLabel = New System.Windows.Forms.Label()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.FondoPanel.SuspendLayout()
        Me.PasswordPanel.SuspendLayout()
        Me.NamePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'FondoPanel
        '
        Me.FondoPanel.BackColor = System.Drawing.Color.Gainsboro
        Me.FondoPanel.Controls.Add(Me.PasswordPanel)
        Me.FondoPanel.Controls.Add(Me.NamePanel)
        Me.FondoPanel.Controls.Add(Me.OULabel)
        Me.FondoPanel.Controls.Add(Me.CreateInLabel)
        Me.FondoPanel.Controls.Add(Me.BackButton)
        Me.FondoPanel.Controls.Add(Me.NextButton)
        Me.FondoPanel.Controls.Add(Me.CancelButton)
        Me.FondoPanel.Controls.Add(Me.ShapeContainer1)
        Me.FondoPanel.Location = New System.Drawing.Point(0, 0)
        Me.FondoPanel.Name = "FondoPanel"
        Me.FondoPanel.Size = New System.Drawing.Size(485, 451)
        Me.FondoPanel.TabIndex = 0
        '
        'PasswordPanel
        '
        Me.PasswordPanel.Controls.Add(Me.DisabledAccountCheckBox)
        Me.PasswordPanel.Controls.Add(Me.NeverExpiresPassCheckBox)
        Me.PasswordPanel.Controls.Add(Me.CannotPassCheckBox)
        Me.PasswordPanel.Controls.Add(Me.PassChangeCheckBox)
        Me.PasswordPanel.Controls.Add(Me.ConfirmPasswordTextBox)
        Me.PasswordPanel.Controls.Add(Me.ConfirmPasswordLabel)
        Me.PasswordPanel.Controls.Add(Me.PasswordTextBox)
        Me.PasswordPanel.Controls.Add(Me.PasswordLabel)
        Me.PasswordPanel.Location = New System.Drawing.Point(27, 100)
        Me.PasswordPanel.Name = "PasswordPanel"
        Me.PasswordPanel.Size = New System.Drawing.Size(428, 256)
        Me.PasswordPanel.TabIndex = 7
        '
        'DisabledAccountCheckBox
        '
        Me.DisabledAccountCheckBox.AutoSize = True
        Me.DisabledAccountCheckBox.Location = New System.Drawing.Point(32, 194)
        Me.DisabledAccountCheckBox.Name = "DisabledAccountCheckBox"
        Me.DisabledAccountCheckBox.Size = New System.Drawing.Size(125, 17)
        Me.DisabledAccountCheckBox.TabIndex = 7
        Me.DisabledAccountCheckBox.Text = "Cuenta deshabilitada"
        Me.DisabledAccountCheckBox.UseVisualStyleBackColor = True
        '
        'NeverExpiresPassCheckBox
        '
        Me.NeverExpiresPassCheckBox.AutoSize = True
        Me.NeverExpiresPassCheckBox.Location = New System.Drawing.Point(32, 165)
        Me.NeverExpiresPassCheckBox.Name = "NeverExpiresPassCheckBox"
        Me.NeverExpiresPassCheckBox.Size = New System.Drawing.Size(147, 17)
        Me.NeverExpiresPassCheckBox.TabIndex = 6
        Me.NeverExpiresPassCheckBox.Text = "El password nunca expira"
        Me.NeverExpiresPassCheckBox.UseVisualStyleBackColor = True
        '
        'CannotPassCheckBox
        '
        Me.CannotPassCheckBox.AutoSize = True
        Me.CannotPassCheckBox.Location = New System.Drawing.Point(32, 139)
        Me.CannotPassCheckBox.Name = "CannotPassCheckBox"
        Me.CannotPassCheckBox.Size = New System.Drawing.Size(219, 17)
        Me.CannotPassCheckBox.TabIndex = 5
        Me.CannotPassCheckBox.Text = "El usuario no puede cambiar el password"
        Me.CannotPassCheckBox.UseVisualStyleBackColor = True
        '
        'PassChangeCheckBox
        '
        Me.PassChangeCheckBox.AutoSize = True
        Me.PassChangeCheckBox.Location = New System.Drawing.Point(32, 111)
        Me.PassChangeCheckBox.Name = "PassChangeCheckBox"
        Me.PassChangeCheckBox.Size = New System.Drawing.Size(301, 17)
        Me.PassChangeCheckBox.TabIndex = 4
        Me.PassChangeCheckBox.Text = "El usuario ha de cambiar el password en el siguiente Login"
        Me.PassChangeCheckBox.UseVisualStyleBackColor = True
        '
        'ConfirmPasswordTextBox
        '
        Me.ConfirmPasswordTextBox.Location = New System.Drawing.Point(166, 68)
        Me.ConfirmPasswordTextBox.Name = "ConfirmPasswordTextBox"
        Me.ConfirmPasswordTextBox.Size = New System.Drawing.Size(242, 20)
        Me.ConfirmPasswordTextBox.TabIndex = 3
        Me.ConfirmPasswordTextBox.UseSystemPasswordChar = True
        '
        'ConfirmPasswordLabel
        '
        Me.ConfirmPasswordLabel.AutoSize = True
        Me.ConfirmPasswordLabel.Location = New System.Drawing.Point(29, 71)
        Me.ConfirmPasswordLabel.Name = "ConfirmPasswordLabel"
        Me.ConfirmPasswordLabel.Size = New System.Drawing.Size(94, 13)
        Me.ConfirmPasswordLabel.TabIndex = 2
        Me.ConfirmPasswordLabel.Text = "Confirm Password:"
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(166, 24)
        Me.PasswordTextBox.Name = "PasswordTextBox"
        Me.PasswordTextBox.Size = New System.Drawing.Size(242, 20)
        Me.PasswordTextBox.TabIndex = 1
        Me.PasswordTextBox.UseSystemPasswordChar = True
        Me.PasswordTextBox.UseWaitCursor = True
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(29, 27)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 0
        Me.PasswordLabel.Text = "Password:"
        '
        'NamePanel
        '
        Me.NamePanel.Controls.Add(Me.LogonDomain2000TextBox)
        Me.NamePanel.Controls.Add(Me.LogonName2000TextBox)
        Me.NamePanel.Controls.Add(Me.Logon2000Label)
        Me.NamePanel.Controls.Add(Me.LogonDomainTextBox)
        Me.NamePanel.Controls.Add(Me.LogonNameTextBox)
        Me.NamePanel.Controls.Add(Me.UserLogonNameLabel)
        Me.NamePanel.Controls.Add(Me.FullNameTextBox)
        Me.NamePanel.Controls.Add(Me.FullNameLabel)
        Me.NamePanel.Controls.Add(Me.LastNameTextBox)
        Me.NamePanel.Controls.Add(Me.LastNameLabel)
        Me.NamePanel.Controls.Add(Me.InitialsTextBox)
        Me.NamePanel.Controls.Add(Me.InitialsLabel)
        Me.NamePanel.Controls.Add(Me.FirstNameTextBox)
        Me.NamePanel.Controls.Add(Me.FirstNameLabel)
        Me.NamePanel.Location = New System.Drawing.Point(28, 101)
        Me.NamePanel.Name = "NamePanel"
        Me.NamePanel.Size = New System.Drawing.Size(427, 255)
        Me.NamePanel.TabIndex = 6
        '
        'LogonDomain2000TextBox
        '
        Me.LogonDomain2000TextBox.Location = New System.Drawing.Point(213, 210)
        Me.LogonDomain2000TextBox.Name = "LogonDomain2000TextBox"
        Me.LogonDomain2000TextBox.Size = New System.Drawing.Size(177, 20)
        Me.LogonDomain2000TextBox.TabIndex = 13
        '
        'LogonName2000TextBox
        '
        Me.LogonName2000TextBox.Location = New System.Drawing.Point(24, 210)
        Me.LogonName2000TextBox.Name = "LogonName2000TextBox"
        Me.LogonName2000TextBox.Size = New System.Drawing.Size(183, 20)
        Me.LogonName2000TextBox.TabIndex = 12
        '
        'Logon2000Label
        '
        Me.Logon2000Label.AutoSize = True
        Me.Logon2000Label.Location = New System.Drawing.Point(21, 194)
        Me.Logon2000Label.Name = "Logon2000Label"
        Me.Logon2000Label.Size = New System.Drawing.Size(208, 13)
        Me.Logon2000Label.TabIndex = 11
        Me.Logon2000Label.Text = "Nombre Usuario Login(Pre-Windows2000):"
        '
        'LogonDomainTextBox
        '
        Me.LogonDomainTextBox.Location = New System.Drawing.Point(213, 162)
        Me.LogonDomainTextBox.Name = "LogonDomainTextBox"
        Me.LogonDomainTextBox.Size = New System.Drawing.Size(177, 20)
        Me.LogonDomainTextBox.TabIndex = 10
        '
        'LogonNameTextBox
        '
        Me.LogonNameTextBox.Location = New System.Drawing.Point(24, 162)
        Me.LogonNameTextBox.Name = "LogonNameTextBox"
        Me.LogonNameTextBox.Size = New System.Drawing.Size(183, 20)
        Me.LogonNameTextBox.TabIndex = 9
        '
        'UserLogonNameLabel
        '
        Me.UserLogonNameLabel.AutoSize = True
        Me.UserLogonNameLabel.Location = New System.Drawing.Point(21, 146)
        Me.UserLogonNameLabel.Name = "UserLogonNameLabel"
        Me.UserLogonNameLabel.Size = New System.Drawing.Size(115, 13)
        Me.UserLogonNameLabel.TabIndex = 8
        Me.UserLogonNameLabel.Text = "Nombre Usuario Login:"
        '
        'FullNameTextBox
        '
        Me.FullNameTextBox.Location = New System.Drawing.Point(126, 108)
        Me.FullNameTextBox.Name = "FullNameTextBox"
        Me.FullNameTextBox.Size = New System.Drawing.Size(264, 20)
        Me.FullNameTextBox.TabIndex = 7
        '
        'FullNameLabel
        '
        Me.FullNameLabel.AutoSize = True
        Me.FullNameLabel.Location = New System.Drawing.Point(21, 111)
        Me.FullNameLabel.Name = "FullNameLabel"
        Me.FullNameLabel.Size = New System.Drawing.Size(94, 13)
        Me.FullNameLabel.TabIndex = 6
        Me.FullNameLabel.Text = "Nombre Completo:"
        '
        'LastNameTextBox
        '
        Me.LastNameTextBox.Location = New System.Drawing.Point(126, 68)
        Me.LastNameTextBox.Name = "LastNameTextBox"
        Me.LastNameTextBox.Size = New System.Drawing.Size(264, 20)
        Me.LastNameTextBox.TabIndex = 5
        '
        'LastNameLabel
        '
        Me.LastNameLabel.AutoSize = True
        Me.LastNameLabel.Location = New System.Drawing.Point(21, 71)
        Me.LastNameLabel.Name = "LastNameLabel"
        Me.LastNameLabel.Size = New System.Drawing.Size(52, 13)
        Me.LastNameLabel.TabIndex = 4
        Me.LastNameLabel.Text = "Apellidos:"
        '
        'InitialsTextBox
        '
        Me.InitialsTextBox.Location = New System.Drawing.Point(300, 27)
        Me.InitialsTextBox.Name = "InitialsTextBox"
        Me.InitialsTextBox.Size = New System.Drawing.Size(90, 20)
        Me.InitialsTextBox.TabIndex = 3
        '
        'InitialsLabel
        '
        Me.InitialsLabel.AutoSize = True
        Me.InitialsLabel.Location = New System.Drawing.Point(246, 30)
        Me.InitialsLabel.Name = "InitialsLabel"
        Me.InitialsLabel.Size = New System.Drawing.Size(48, 13)
        Me.InitialsLabel.TabIndex = 2
        Me.InitialsLabel.Text = "Iniciales:"
        '
        'FirstNameTextBox
        '
        Me.FirstNameTextBox.Location = New System.Drawing.Point(126, 27)
        Me.FirstNameTextBox.Name = "FirstNameTextBox"
        Me.FirstNameTextBox.Size = New System.Drawing.Size(101, 20)
        Me.FirstNameTextBox.TabIndex = 1
        '
        'FirstNameLabel
        '
        Me.FirstNameLabel.AutoSize = True
        Me.FirstNameLabel.Location = New System.Drawing.Point(21, 30)
        Me.FirstNameLabel.Name = "FirstNameLabel"
        Me.FirstNameLabel.Size = New System.Drawing.Size(47, 13)
        Me.FirstNameLabel.TabIndex = 0
        Me.FirstNameLabel.Text = "Nombre:"
        '
        'OULabel
        '
        Me.OULabel.AutoSize = True
        Me.OULabel.Location = New System.Drawing.Point(167, 38)
        Me.OULabel.Name = "OULabel"
        Me.OULabel.Size = New System.Drawing.Size(0, 13)
        Me.OULabel.TabIndex = 5
        '
        'CreateInLabel
        '
        Me.CreateInLabel.AutoSize = True
        Me.CreateInLabel.Location = New System.Drawing.Point(85, 38)
        Me.CreateInLabel.Name = "CreateInLabel"
        Me.CreateInLabel.Size = New System.Drawing.Size(59, 13)
        Me.CreateInLabel.TabIndex = 4
        Me.CreateInLabel.Text = "Creado en:"
        '
        'BackButton
        '
        Me.BackButton.Location = New System.Drawing.Point(154, 392)
        Me.BackButton.Name = "BackButton"
        Me.BackButton.Size = New System.Drawing.Size(81, 34)
        Me.BackButton.TabIndex = 3
        Me.BackButton.Text = "<Atrás"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Location = New System.Drawing.Point(241, 392)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(83, 34)
        Me.NextButton.TabIndex = 2
        Me.NextButton.Text = "Siguiente>"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(370, 392)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(86, 34)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancelar"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(485, 451)
        Me.ShapeContainer1.TabIndex = 0
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape2
        '
        Me.LineShape2.Name = "LineShape2"
        Me.LineShape2.X1 = 28
        Me.LineShape2.X2 = 455
        Me.LineShape2.Y1 = 356
        Me.LineShape2.Y2 = 356
        '
        'LineShape1
        '
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 28
        Me.LineShape1.X2 = 455
        Me.LineShape1.Y1 = 98
        Me.LineShape1.Y2 = 98
        '
        'NuevoUsuario
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(485, 451)
        Me.Controls.Add(Me.FondoPanel)
        Me.Name = "NuevoUsuario"
        Me.Text = "Nuevo Usuario"
        Me.FondoPanel.ResumeLayout(False)
        Me.FondoPanel.PerformLayout()
        Me.PasswordPanel.ResumeLayout(False)
        Me.PasswordPanel.PerformLayout()
        Me.NamePanel.ResumeLayout(False)
        Me.NamePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FondoPanel As System.Windows.Forms.Panel
    Friend WithEvents NamePanel As System.Windows.Forms.Panel
    Friend WithEvents LogonDomain2000TextBox As System.Windows.Forms.TextBox
    Friend WithEvents LogonName2000TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Logon2000Label As System.Windows.Forms.Label
    Friend WithEvents LogonDomainTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LogonNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UserLogonNameLabel As System.Windows.Forms.Label
    Friend WithEvents FullNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FullNameLabel As System.Windows.Forms.Label
    Friend WithEvents LastNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LastNameLabel As System.Windows.Forms.Label
    Friend WithEvents InitialsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents InitialsLabel As System.Windows.Forms.Label
    Friend WithEvents FirstNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstNameLabel As System.Windows.Forms.Label
    Friend WithEvents OULabel As System.Windows.Forms.Label
    Friend WithEvents CreateInLabel As System.Windows.Forms.Label
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents PasswordPanel As System.Windows.Forms.Panel
    Friend WithEvents DisabledAccountCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NeverExpiresPassCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CannotPassCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PassChangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ConfirmPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ConfirmPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
End Class
