<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrationForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegistrationForm))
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
        Me.LicenseGroupBox = New System.Windows.Forms.GroupBox
        Me.UpgradeButton = New System.Windows.Forms.RadioButton
        Me.FullButton = New System.Windows.Forms.RadioButton
        Me.FreeButton = New System.Windows.Forms.RadioButton
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.VerifyPasswordBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.LineControl2 = New ControlLibrary.LineControl
        Me.StatusStrip.SuspendLayout()
        Me.LicenseGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'PasswordBoxLabel
        '
        Me.PasswordBoxLabel.Location = New System.Drawing.Point(17, 132)
        Me.PasswordBoxLabel.Name = "PasswordBoxLabel"
        Me.PasswordBoxLabel.Size = New System.Drawing.Size(86, 23)
        Me.PasswordBoxLabel.TabIndex = 2
        Me.PasswordBoxLabel.Text = "Password"
        Me.PasswordBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PasswordBox
        '
        Me.PasswordBox.CausesValidation = False
        Me.PasswordBox.Enabled = False
        Me.PasswordBox.Location = New System.Drawing.Point(109, 134)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(248, 20)
        Me.PasswordBox.TabIndex = 4
        Me.PasswordBox.Tag = "Enter your PTP database Password."
        Me.PasswordBox.WordWrap = False
        '
        'OK
        '
        Me.OK.CausesValidation = False
        Me.OK.Enabled = False
        Me.OK.Location = New System.Drawing.Point(83, 252)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(71, 23)
        Me.OK.TabIndex = 10
        Me.OK.Tag = "Register the license information."
        Me.OK.Text = "&OK"
        '
        'Cancel
        '
        Me.Cancel.CausesValidation = False
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(254, 252)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(68, 23)
        Me.Cancel.TabIndex = 11
        Me.Cancel.Tag = "Cancel license registration."
        Me.Cancel.Text = "&Cancel"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusArea, Me.ProgressBar})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 282)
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
        Me.UserIdentityBox.Enabled = False
        Me.UserIdentityBox.Location = New System.Drawing.Point(109, 108)
        Me.UserIdentityBox.Name = "UserIdentityBox"
        Me.UserIdentityBox.Size = New System.Drawing.Size(248, 20)
        Me.UserIdentityBox.TabIndex = 3
        Me.UserIdentityBox.Tag = "Enter your personal identification string."
        Me.UserIdentityBox.WordWrap = False
        '
        'UserIdentityBoxLabel
        '
        Me.UserIdentityBoxLabel.Location = New System.Drawing.Point(14, 105)
        Me.UserIdentityBoxLabel.Name = "UserIdentityBoxLabel"
        Me.UserIdentityBoxLabel.Size = New System.Drawing.Size(89, 23)
        Me.UserIdentityBoxLabel.TabIndex = 7
        Me.UserIdentityBoxLabel.Text = "User Identity"
        Me.UserIdentityBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RegistrationCodeBox
        '
        Me.RegistrationCodeBox.CausesValidation = False
        Me.RegistrationCodeBox.Enabled = False
        Me.RegistrationCodeBox.Location = New System.Drawing.Point(109, 189)
        Me.RegistrationCodeBox.Name = "RegistrationCodeBox"
        Me.RegistrationCodeBox.Size = New System.Drawing.Size(248, 20)
        Me.RegistrationCodeBox.TabIndex = 6
        Me.RegistrationCodeBox.Tag = "Enter PTP Registration Code."
        Me.RegistrationCodeBox.WordWrap = False
        '
        'RegistrationCodeBoxLabel
        '
        Me.RegistrationCodeBoxLabel.Location = New System.Drawing.Point(11, 187)
        Me.RegistrationCodeBoxLabel.Name = "RegistrationCodeBoxLabel"
        Me.RegistrationCodeBoxLabel.Size = New System.Drawing.Size(92, 23)
        Me.RegistrationCodeBoxLabel.TabIndex = 9
        Me.RegistrationCodeBoxLabel.Text = "Registration Code"
        Me.RegistrationCodeBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SetupCodeBox
        '
        Me.SetupCodeBox.CausesValidation = False
        Me.SetupCodeBox.Enabled = False
        Me.SetupCodeBox.Location = New System.Drawing.Point(109, 215)
        Me.SetupCodeBox.Name = "SetupCodeBox"
        Me.SetupCodeBox.Size = New System.Drawing.Size(248, 20)
        Me.SetupCodeBox.TabIndex = 7
        Me.SetupCodeBox.Tag = "Enter PTP Setup Code."
        Me.SetupCodeBox.WordWrap = False
        '
        'SetupCodeBoxLabel
        '
        Me.SetupCodeBoxLabel.Location = New System.Drawing.Point(37, 212)
        Me.SetupCodeBoxLabel.Name = "SetupCodeBoxLabel"
        Me.SetupCodeBoxLabel.Size = New System.Drawing.Size(66, 23)
        Me.SetupCodeBoxLabel.TabIndex = 11
        Me.SetupCodeBoxLabel.Text = "Setup Code"
        Me.SetupCodeBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LicenseGroupBox
        '
        Me.LicenseGroupBox.Controls.Add(Me.UpgradeButton)
        Me.LicenseGroupBox.Controls.Add(Me.FullButton)
        Me.LicenseGroupBox.Controls.Add(Me.FreeButton)
        Me.LicenseGroupBox.Location = New System.Drawing.Point(40, 62)
        Me.LicenseGroupBox.Name = "LicenseGroupBox"
        Me.LicenseGroupBox.Size = New System.Drawing.Size(317, 40)
        Me.LicenseGroupBox.TabIndex = 0
        Me.LicenseGroupBox.TabStop = False
        Me.LicenseGroupBox.Text = "License Type"
        '
        'UpgradeButton
        '
        Me.UpgradeButton.AutoSize = True
        Me.UpgradeButton.Enabled = False
        Me.UpgradeButton.Location = New System.Drawing.Point(124, 17)
        Me.UpgradeButton.Name = "UpgradeButton"
        Me.UpgradeButton.Size = New System.Drawing.Size(121, 17)
        Me.UpgradeButton.TabIndex = 1
        Me.UpgradeButton.TabStop = True
        Me.UpgradeButton.Tag = "Upgrade Free license to a Full license"
        Me.UpgradeButton.Text = "Upgrade Free to Full"
        Me.UpgradeButton.UseVisualStyleBackColor = True
        '
        'FullButton
        '
        Me.FullButton.AutoSize = True
        Me.FullButton.Enabled = False
        Me.FullButton.Location = New System.Drawing.Point(261, 17)
        Me.FullButton.Name = "FullButton"
        Me.FullButton.Size = New System.Drawing.Size(41, 17)
        Me.FullButton.TabIndex = 2
        Me.FullButton.TabStop = True
        Me.FullButton.Tag = "Set Full license."
        Me.FullButton.Text = "Full"
        Me.FullButton.UseVisualStyleBackColor = True
        '
        'FreeButton
        '
        Me.FreeButton.AutoSize = True
        Me.FreeButton.Enabled = False
        Me.FreeButton.Location = New System.Drawing.Point(25, 16)
        Me.FreeButton.Name = "FreeButton"
        Me.FreeButton.Size = New System.Drawing.Size(79, 17)
        Me.FreeButton.TabIndex = 0
        Me.FreeButton.TabStop = True
        Me.FreeButton.Tag = "Set Free/Demo license."
        Me.FreeButton.Text = "Free/Demo"
        Me.FreeButton.UseVisualStyleBackColor = True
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
        Me.HeaderLabel.Text = resources.GetString("HeaderLabel.Text")
        Me.HeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VerifyPasswordBox
        '
        Me.VerifyPasswordBox.CausesValidation = False
        Me.VerifyPasswordBox.Enabled = False
        Me.VerifyPasswordBox.Location = New System.Drawing.Point(109, 160)
        Me.VerifyPasswordBox.Name = "VerifyPasswordBox"
        Me.VerifyPasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.VerifyPasswordBox.Size = New System.Drawing.Size(248, 20)
        Me.VerifyPasswordBox.TabIndex = 5
        Me.VerifyPasswordBox.Tag = "Enter your PTP database Password."
        Me.VerifyPasswordBox.WordWrap = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(17, 154)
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
        Me.LineControl2.Location = New System.Drawing.Point(4, 243)
        Me.LineControl2.Name = "LineControl2"
        Me.LineControl2.Size = New System.Drawing.Size(376, 2)
        Me.LineControl2.Style = ControlLibrary.LineControl.LineStyle.Pressed
        '
        'RegistrationForm
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(385, 304)
        Me.Controls.Add(Me.LineControl2)
        Me.Controls.Add(Me.VerifyPasswordBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.LicenseGroupBox)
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
        Me.Name = "RegistrationForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Registration"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.LicenseGroupBox.ResumeLayout(False)
        Me.LicenseGroupBox.PerformLayout()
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
    Friend WithEvents LicenseGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents UpgradeButton As System.Windows.Forms.RadioButton
    Friend WithEvents FullButton As System.Windows.Forms.RadioButton
    Friend WithEvents FreeButton As System.Windows.Forms.RadioButton
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents VerifyPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LineControl2 As ControlLibrary.LineControl
End Class
