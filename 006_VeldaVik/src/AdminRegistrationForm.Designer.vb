<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdminRegistrationForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Friend WithEvents PasswordBoxLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PasswordBoxLabel = New System.Windows.Forms.Label
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.OK = New System.Windows.Forms.Button
        Me.Cancel = New System.Windows.Forms.Button
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusArea = New System.Windows.Forms.ToolStripStatusLabel
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ProgressTimer = New System.Windows.Forms.Timer(Me.components)
        Me.UserIdentityBox = New System.Windows.Forms.TextBox
        Me.UserIdentityBoxLabel = New System.Windows.Forms.Label
        Me.RegistrationCodeBox = New System.Windows.Forms.TextBox
        Me.RegistrationCodeBoxLabel = New System.Windows.Forms.Label
        Me.SetupCodeBox = New System.Windows.Forms.TextBox
        Me.SetupCodeBoxLabel = New System.Windows.Forms.Label
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.VerifyPasswordBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.LineControl2 = New ControlLibrary.LineControl
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'PasswordBoxLabel
        '
        Me.PasswordBoxLabel.Location = New System.Drawing.Point(15, 92)
        Me.PasswordBoxLabel.Name = "PasswordBoxLabel"
        Me.PasswordBoxLabel.Size = New System.Drawing.Size(86, 23)
        Me.PasswordBoxLabel.TabIndex = 2
        Me.PasswordBoxLabel.Text = "Password"
        Me.PasswordBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PasswordBox
        '
        Me.PasswordBox.CausesValidation = False
        Me.PasswordBox.Location = New System.Drawing.Point(107, 94)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(248, 20)
        Me.PasswordBox.TabIndex = 4
        Me.PasswordBox.Tag = "Enter Administrator Password."
        Me.PasswordBox.WordWrap = False
        '
        'OK
        '
        Me.OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OK.CausesValidation = False
        Me.OK.Location = New System.Drawing.Point(83, 215)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(71, 23)
        Me.OK.TabIndex = 10
        Me.OK.Tag = "Register the license information."
        Me.OK.Text = "&OK"
        '
        'Cancel
        '
        Me.Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Cancel.CausesValidation = False
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(254, 215)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(68, 23)
        Me.Cancel.TabIndex = 11
        Me.Cancel.Tag = "Cancel license registration."
        Me.Cancel.Text = "&Cancel"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusArea, Me.ProgressBar})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 243)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(385, 22)
        Me.StatusStrip.SizingGrip = False
        Me.StatusStrip.TabIndex = 6
        '
        'StatusArea
        '
        Me.StatusArea.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusArea.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.StatusArea.Name = "StatusArea"
        Me.StatusArea.Size = New System.Drawing.Size(370, 17)
        Me.StatusArea.Spring = True
        Me.StatusArea.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressBar
        '
        Me.ProgressBar.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.ProgressBar.Maximum = 11
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(104, 16)
        Me.ProgressBar.Step = 1
        Me.ProgressBar.Visible = False
        '
        'ProgressTimer
        '
        Me.ProgressTimer.Interval = 1000
        '
        'UserIdentityBox
        '
        Me.UserIdentityBox.CausesValidation = False
        Me.UserIdentityBox.Location = New System.Drawing.Point(107, 68)
        Me.UserIdentityBox.Name = "UserIdentityBox"
        Me.UserIdentityBox.Size = New System.Drawing.Size(248, 20)
        Me.UserIdentityBox.TabIndex = 3
        Me.UserIdentityBox.Tag = "Enter Administrator identification string."
        Me.UserIdentityBox.WordWrap = False
        '
        'UserIdentityBoxLabel
        '
        Me.UserIdentityBoxLabel.Location = New System.Drawing.Point(12, 65)
        Me.UserIdentityBoxLabel.Name = "UserIdentityBoxLabel"
        Me.UserIdentityBoxLabel.Size = New System.Drawing.Size(89, 23)
        Me.UserIdentityBoxLabel.TabIndex = 7
        Me.UserIdentityBoxLabel.Text = "Admin Identity"
        Me.UserIdentityBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RegistrationCodeBox
        '
        Me.RegistrationCodeBox.CausesValidation = False
        Me.RegistrationCodeBox.Location = New System.Drawing.Point(107, 149)
        Me.RegistrationCodeBox.Name = "RegistrationCodeBox"
        Me.RegistrationCodeBox.Size = New System.Drawing.Size(248, 20)
        Me.RegistrationCodeBox.TabIndex = 6
        Me.RegistrationCodeBox.Tag = "Enter Administrator Registration Code."
        Me.RegistrationCodeBox.WordWrap = False
        '
        'RegistrationCodeBoxLabel
        '
        Me.RegistrationCodeBoxLabel.Location = New System.Drawing.Point(9, 147)
        Me.RegistrationCodeBoxLabel.Name = "RegistrationCodeBoxLabel"
        Me.RegistrationCodeBoxLabel.Size = New System.Drawing.Size(92, 23)
        Me.RegistrationCodeBoxLabel.TabIndex = 9
        Me.RegistrationCodeBoxLabel.Text = "Registration Code"
        Me.RegistrationCodeBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SetupCodeBox
        '
        Me.SetupCodeBox.CausesValidation = False
        Me.SetupCodeBox.Location = New System.Drawing.Point(107, 175)
        Me.SetupCodeBox.Name = "SetupCodeBox"
        Me.SetupCodeBox.Size = New System.Drawing.Size(248, 20)
        Me.SetupCodeBox.TabIndex = 7
        Me.SetupCodeBox.Tag = "Enter Administrator Setup Code."
        Me.SetupCodeBox.WordWrap = False
        '
        'SetupCodeBoxLabel
        '
        Me.SetupCodeBoxLabel.Location = New System.Drawing.Point(35, 172)
        Me.SetupCodeBoxLabel.Name = "SetupCodeBoxLabel"
        Me.SetupCodeBoxLabel.Size = New System.Drawing.Size(66, 23)
        Me.SetupCodeBoxLabel.TabIndex = 11
        Me.SetupCodeBoxLabel.Text = "Setup Code"
        Me.SetupCodeBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'HeaderLabel
        '
        Me.HeaderLabel.BackColor = System.Drawing.Color.White
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.HeaderLabel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Size = New System.Drawing.Size(385, 53)
        Me.HeaderLabel.TabIndex = 12
        Me.HeaderLabel.Text = "Registers an Administrator User Identity in this Contact Database."
        Me.HeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VerifyPasswordBox
        '
        Me.VerifyPasswordBox.CausesValidation = False
        Me.VerifyPasswordBox.Location = New System.Drawing.Point(107, 120)
        Me.VerifyPasswordBox.Name = "VerifyPasswordBox"
        Me.VerifyPasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.VerifyPasswordBox.Size = New System.Drawing.Size(248, 20)
        Me.VerifyPasswordBox.TabIndex = 5
        Me.VerifyPasswordBox.Tag = "Enter Administrator Password."
        Me.VerifyPasswordBox.WordWrap = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(15, 114)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 29)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Verify Password"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LineControl2
        '
        Me.LineControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineControl2.LineWidth = 2
        Me.LineControl2.Location = New System.Drawing.Point(4, 204)
        Me.LineControl2.Name = "LineControl2"
        Me.LineControl2.Size = New System.Drawing.Size(376, 2)
        Me.LineControl2.Style = ControlLibrary.LineControl.LineStyle.Etched
        '
        'AdminRegistrationForm
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(385, 265)
        Me.Controls.Add(Me.LineControl2)
        Me.Controls.Add(Me.VerifyPasswordBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.SetupCodeBox)
        Me.Controls.Add(Me.SetupCodeBoxLabel)
        Me.Controls.Add(Me.RegistrationCodeBox)
        Me.Controls.Add(Me.RegistrationCodeBoxLabel)
        Me.Controls.Add(Me.UserIdentityBox)
        Me.Controls.Add(Me.UserIdentityBoxLabel)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.PasswordBox)
        Me.Controls.Add(Me.PasswordBoxLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdminRegistrationForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Administrator Registration"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusArea As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ProgressTimer As System.Windows.Forms.Timer
    Friend WithEvents UserIdentityBox As System.Windows.Forms.TextBox
    Friend WithEvents UserIdentityBoxLabel As System.Windows.Forms.Label
    Friend WithEvents RegistrationCodeBox As System.Windows.Forms.TextBox
    Friend WithEvents RegistrationCodeBoxLabel As System.Windows.Forms.Label
    Friend WithEvents SetupCodeBox As System.Windows.Forms.TextBox
    Friend WithEvents SetupCodeBoxLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents VerifyPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LineControl2 As ControlLibrary.LineControl
End Class
