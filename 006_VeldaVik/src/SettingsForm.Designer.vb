<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsForm))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusArea = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SaveLocationBox = New System.Windows.Forms.CheckBox()
        Me.SaveSizeBox = New System.Windows.Forms.CheckBox()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.EncryptionMethodBox = New System.Windows.Forms.ComboBox()
        Me.SaveWorkingDirectoryBox = New System.Windows.Forms.CheckBox()
        Me.SaveLastContactBox = New System.Windows.Forms.CheckBox()
        Me.MinimizeToBarBox = New System.Windows.Forms.CheckBox()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.EncryptToAsciiBox = New System.Windows.Forms.CheckBox()
        Me.EmailEnabledBox = New System.Windows.Forms.CheckBox()
        Me.StartTimeoutBox = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LoginTimeoutBox = New System.Windows.Forms.NumericUpDown()
        Me.SendKeyDefaultBox = New System.Windows.Forms.CheckBox()
        Me.OperationConsentBox = New System.Windows.Forms.CheckBox()
        Me.AutoOpenBox = New System.Windows.Forms.CheckBox()
        Me.ShowErrorDialogBox = New System.Windows.Forms.CheckBox()
        Me.StartMinimizedBox = New System.Windows.Forms.CheckBox()
        Me.StartWithWindowsBox = New System.Windows.Forms.CheckBox()
        Me.DecryptToWDBox = New System.Windows.Forms.CheckBox()
        Me.HomeDirectoryBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.HomeDirectoryButton = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.InactivityTimeOutBox = New System.Windows.Forms.NumericUpDown()
        Me.DisplayVaultBox = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PassPhraseBox = New System.Windows.Forms.TextBox()
        Me.AutoBackupBox = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.EnableContactLookUpBox = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.EncryptionExpirationDaysBox = New System.Windows.Forms.NumericUpDown()
        Me.LineControl2 = New ControlLibrary.LineControl()
        Me.AlwaysPromptSDPassword = New System.Windows.Forms.CheckBox()
        Me.StatusStrip.SuspendLayout()
        CType(Me.StartTimeoutBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LoginTimeoutBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InactivityTimeOutBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionExpirationDaysBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusArea})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 414)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(455, 22)
        Me.StatusStrip.TabIndex = 0
        '
        'StatusArea
        '
        Me.StatusArea.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusArea.Name = "StatusArea"
        Me.StatusArea.Size = New System.Drawing.Size(440, 17)
        Me.StatusArea.Spring = True
        Me.StatusArea.Text = "Status Message"
        Me.StatusArea.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonOK.Location = New System.Drawing.Point(106, 382)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 100
        Me.ButtonOK.Tag = "Accept changes and close this form."
        Me.ButtonOK.Text = "&Accept"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCancel.Location = New System.Drawing.Point(282, 382)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 101
        Me.ButtonCancel.Tag = "Cancel changes and close this form."
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'SaveLocationBox
        '
        Me.SaveLocationBox.AutoSize = True
        Me.SaveLocationBox.Location = New System.Drawing.Point(22, 48)
        Me.SaveLocationBox.Name = "SaveLocationBox"
        Me.SaveLocationBox.Size = New System.Drawing.Size(147, 17)
        Me.SaveLocationBox.TabIndex = 1
        Me.SaveLocationBox.Tag = "Save the Main form's screen position for next startup."
        Me.SaveLocationBox.Text = "Save Main Form Location"
        Me.SaveLocationBox.UseVisualStyleBackColor = True
        '
        'SaveSizeBox
        '
        Me.SaveSizeBox.AutoSize = True
        Me.SaveSizeBox.Location = New System.Drawing.Point(245, 48)
        Me.SaveSizeBox.Name = "SaveSizeBox"
        Me.SaveSizeBox.Size = New System.Drawing.Size(126, 17)
        Me.SaveSizeBox.TabIndex = 2
        Me.SaveSizeBox.Tag = "Save the Main form's screen size for next startup."
        Me.SaveSizeBox.Text = "Save Main Form Size"
        Me.SaveSizeBox.UseVisualStyleBackColor = True
        '
        'EncryptionMethodBox
        '
        Me.EncryptionMethodBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EncryptionMethodBox.FormattingEnabled = True
        Me.EncryptionMethodBox.Items.AddRange(New Object() {"CypherMax", "AES", "TDEA"})
        Me.EncryptionMethodBox.Location = New System.Drawing.Point(245, 254)
        Me.EncryptionMethodBox.Name = "EncryptionMethodBox"
        Me.EncryptionMethodBox.Size = New System.Drawing.Size(78, 21)
        Me.EncryptionMethodBox.TabIndex = 20
        Me.EncryptionMethodBox.Tag = "Select desired encryption method."
        '
        'SaveWorkingDirectoryBox
        '
        Me.SaveWorkingDirectoryBox.AutoSize = True
        Me.SaveWorkingDirectoryBox.Location = New System.Drawing.Point(22, 71)
        Me.SaveWorkingDirectoryBox.Name = "SaveWorkingDirectoryBox"
        Me.SaveWorkingDirectoryBox.Size = New System.Drawing.Size(139, 17)
        Me.SaveWorkingDirectoryBox.TabIndex = 3
        Me.SaveWorkingDirectoryBox.Tag = "Save the working directory for next startup."
        Me.SaveWorkingDirectoryBox.Text = "Save Working Directory"
        Me.SaveWorkingDirectoryBox.UseVisualStyleBackColor = True
        '
        'SaveLastContactBox
        '
        Me.SaveLastContactBox.AutoSize = True
        Me.SaveLastContactBox.Location = New System.Drawing.Point(245, 71)
        Me.SaveLastContactBox.Name = "SaveLastContactBox"
        Me.SaveLastContactBox.Size = New System.Drawing.Size(114, 17)
        Me.SaveLastContactBox.TabIndex = 4
        Me.SaveLastContactBox.Tag = "Save the current Contact for next startup."
        Me.SaveLastContactBox.Text = "Save Last Contact"
        Me.SaveLastContactBox.UseVisualStyleBackColor = True
        '
        'MinimizeToBarBox
        '
        Me.MinimizeToBarBox.AutoSize = True
        Me.MinimizeToBarBox.Location = New System.Drawing.Point(22, 94)
        Me.MinimizeToBarBox.Name = "MinimizeToBarBox"
        Me.MinimizeToBarBox.Size = New System.Drawing.Size(129, 17)
        Me.MinimizeToBarBox.TabIndex = 5
        Me.MinimizeToBarBox.Tag = "When minimized, hide the applcation window and display an icon in the Task Tray."
        Me.MinimizeToBarBox.Text = "Minimize to Task Tray"
        Me.MinimizeToBarBox.UseVisualStyleBackColor = True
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
        Me.HeaderLabel.Size = New System.Drawing.Size(455, 43)
        Me.HeaderLabel.TabIndex = 102
        Me.HeaderLabel.Text = "Customize the behavior of [title] with the settings shown here."
        Me.HeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EncryptToAsciiBox
        '
        Me.EncryptToAsciiBox.AutoSize = True
        Me.EncryptToAsciiBox.Location = New System.Drawing.Point(245, 94)
        Me.EncryptToAsciiBox.Name = "EncryptToAsciiBox"
        Me.EncryptToAsciiBox.Size = New System.Drawing.Size(104, 17)
        Me.EncryptToAsciiBox.TabIndex = 6
        Me.EncryptToAsciiBox.Tag = "Create ASCII format encrypted files instead of binary format."
        Me.EncryptToAsciiBox.Text = "Encrypt to ASCII"
        Me.EncryptToAsciiBox.UseVisualStyleBackColor = True
        '
        'EmailEnabledBox
        '
        Me.EmailEnabledBox.AutoSize = True
        Me.EmailEnabledBox.Location = New System.Drawing.Point(22, 117)
        Me.EmailEnabledBox.Name = "EmailEnabledBox"
        Me.EmailEnabledBox.Size = New System.Drawing.Size(152, 17)
        Me.EmailEnabledBox.TabIndex = 7
        Me.EmailEnabledBox.Tag = "Enable Encryption/Decryption inside Outlook email client."
        Me.EmailEnabledBox.Text = "Enable Outlook Integration"
        Me.EmailEnabledBox.UseVisualStyleBackColor = True
        '
        'StartTimeoutBox
        '
        Me.StartTimeoutBox.Location = New System.Drawing.Point(245, 115)
        Me.StartTimeoutBox.Maximum = New Decimal(New Integer() {900, 0, 0, 0})
        Me.StartTimeoutBox.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.StartTimeoutBox.Name = "StartTimeoutBox"
        Me.StartTimeoutBox.Size = New System.Drawing.Size(53, 20)
        Me.StartTimeoutBox.TabIndex = 8
        Me.StartTimeoutBox.Tag = "Time in seconds for Email client to wait for PTP to start."
        Me.StartTimeoutBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.StartTimeoutBox.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(297, 118)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Email Start Timeout (sec)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(297, 141)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Login Timeout (sec)"
        '
        'LoginTimeoutBox
        '
        Me.LoginTimeoutBox.Location = New System.Drawing.Point(245, 139)
        Me.LoginTimeoutBox.Maximum = New Decimal(New Integer() {900, 0, 0, 0})
        Me.LoginTimeoutBox.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.LoginTimeoutBox.Name = "LoginTimeoutBox"
        Me.LoginTimeoutBox.Size = New System.Drawing.Size(53, 20)
        Me.LoginTimeoutBox.TabIndex = 10
        Me.LoginTimeoutBox.Tag = "Time in seconds for Email client to wait for you to Login."
        Me.LoginTimeoutBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.LoginTimeoutBox.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'SendKeyDefaultBox
        '
        Me.SendKeyDefaultBox.AutoSize = True
        Me.SendKeyDefaultBox.Location = New System.Drawing.Point(22, 140)
        Me.SendKeyDefaultBox.Name = "SendKeyDefaultBox"
        Me.SendKeyDefaultBox.Size = New System.Drawing.Size(193, 17)
        Me.SendKeyDefaultBox.TabIndex = 9
        Me.SendKeyDefaultBox.Tag = "Send Public Key files from Outlook with the default mail account otherwise prompt" & _
            "."
        Me.SendKeyDefaultBox.Text = "Send Key File with Default Account"
        Me.SendKeyDefaultBox.UseVisualStyleBackColor = True
        '
        'OperationConsentBox
        '
        Me.OperationConsentBox.AutoSize = True
        Me.OperationConsentBox.Location = New System.Drawing.Point(22, 165)
        Me.OperationConsentBox.Name = "OperationConsentBox"
        Me.OperationConsentBox.Size = New System.Drawing.Size(161, 17)
        Me.OperationConsentBox.TabIndex = 11
        Me.OperationConsentBox.Tag = "Prompt for consent to execute encrypt/decrypt requested by other applications."
        Me.OperationConsentBox.Text = "Approve External Operations"
        Me.OperationConsentBox.UseVisualStyleBackColor = True
        '
        'AutoOpenBox
        '
        Me.AutoOpenBox.AutoSize = True
        Me.AutoOpenBox.Location = New System.Drawing.Point(22, 188)
        Me.AutoOpenBox.Name = "AutoOpenBox"
        Me.AutoOpenBox.Size = New System.Drawing.Size(188, 17)
        Me.AutoOpenBox.TabIndex = 13
        Me.AutoOpenBox.Tag = "When a single file is decrypted, automatically open it."
        Me.AutoOpenBox.Text = "Automatically Open Decrypted File"
        Me.AutoOpenBox.UseVisualStyleBackColor = True
        '
        'ShowErrorDialogBox
        '
        Me.ShowErrorDialogBox.AutoSize = True
        Me.ShowErrorDialogBox.Location = New System.Drawing.Point(245, 188)
        Me.ShowErrorDialogBox.Name = "ShowErrorDialogBox"
        Me.ShowErrorDialogBox.Size = New System.Drawing.Size(144, 17)
        Me.ShowErrorDialogBox.TabIndex = 14
        Me.ShowErrorDialogBox.Tag = "Show error messages in a dialog box as well as status bar."
        Me.ShowErrorDialogBox.Text = "Use Dialog Box for Errors"
        Me.ShowErrorDialogBox.UseVisualStyleBackColor = True
        '
        'StartMinimizedBox
        '
        Me.StartMinimizedBox.AutoSize = True
        Me.StartMinimizedBox.Location = New System.Drawing.Point(22, 211)
        Me.StartMinimizedBox.Name = "StartMinimizedBox"
        Me.StartMinimizedBox.Size = New System.Drawing.Size(97, 17)
        Me.StartMinimizedBox.TabIndex = 15
        Me.StartMinimizedBox.Tag = "After login, automatically minimize to task bar/tray."
        Me.StartMinimizedBox.Text = "Start Minimized"
        Me.StartMinimizedBox.UseVisualStyleBackColor = True
        '
        'StartWithWindowsBox
        '
        Me.StartWithWindowsBox.AutoSize = True
        Me.StartWithWindowsBox.Location = New System.Drawing.Point(245, 211)
        Me.StartWithWindowsBox.Name = "StartWithWindowsBox"
        Me.StartWithWindowsBox.Size = New System.Drawing.Size(157, 17)
        Me.StartWithWindowsBox.TabIndex = 16
        Me.StartWithWindowsBox.Tag = "Automatically start this application when Windows starts."
        Me.StartWithWindowsBox.Text = "Start When Windows Starts"
        Me.StartWithWindowsBox.UseVisualStyleBackColor = True
        '
        'DecryptToWDBox
        '
        Me.DecryptToWDBox.AutoSize = True
        Me.DecryptToWDBox.Location = New System.Drawing.Point(22, 233)
        Me.DecryptToWDBox.Name = "DecryptToWDBox"
        Me.DecryptToWDBox.Size = New System.Drawing.Size(163, 17)
        Me.DecryptToWDBox.TabIndex = 17
        Me.DecryptToWDBox.Tag = "Decrypt files to the Working Directory instead of Decrypt directory."
        Me.DecryptToWDBox.Text = "Decrypt to Working Directory"
        Me.DecryptToWDBox.UseVisualStyleBackColor = True
        '
        'HomeDirectoryBox
        '
        Me.HomeDirectoryBox.Location = New System.Drawing.Point(120, 346)
        Me.HomeDirectoryBox.Name = "HomeDirectoryBox"
        Me.HomeDirectoryBox.Size = New System.Drawing.Size(280, 20)
        Me.HomeDirectoryBox.TabIndex = 25
        Me.HomeDirectoryBox.Tag = "Your Home Directory."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(36, 349)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 104
        Me.Label3.Text = "Home Directory"
        '
        'HomeDirectoryButton
        '
        Me.HomeDirectoryButton.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HomeDirectoryButton.Image = CType(resources.GetObject("HomeDirectoryButton.Image"), System.Drawing.Image)
        Me.HomeDirectoryButton.Location = New System.Drawing.Point(406, 346)
        Me.HomeDirectoryButton.Name = "HomeDirectoryButton"
        Me.HomeDirectoryButton.Size = New System.Drawing.Size(28, 22)
        Me.HomeDirectoryButton.TabIndex = 26
        Me.HomeDirectoryButton.Tag = "Browse for Home Directory selection."
        Me.HomeDirectoryButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(297, 165)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(116, 13)
        Me.Label4.TabIndex = 107
        Me.Label4.Text = "Inactivity Timeout (Min)"
        '
        'InactivityTimeOutBox
        '
        Me.InactivityTimeOutBox.Location = New System.Drawing.Point(245, 163)
        Me.InactivityTimeOutBox.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.InactivityTimeOutBox.Name = "InactivityTimeOutBox"
        Me.InactivityTimeOutBox.Size = New System.Drawing.Size(53, 20)
        Me.InactivityTimeOutBox.TabIndex = 12
        Me.InactivityTimeOutBox.Tag = "Automatically Log out after this many minutes of inactivity."
        Me.InactivityTimeOutBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DisplayVaultBox
        '
        Me.DisplayVaultBox.AutoSize = True
        Me.DisplayVaultBox.Location = New System.Drawing.Point(245, 233)
        Me.DisplayVaultBox.Name = "DisplayVaultBox"
        Me.DisplayVaultBox.Size = New System.Drawing.Size(157, 17)
        Me.DisplayVaultBox.TabIndex = 18
        Me.DisplayVaultBox.Tag = "Display Data Vault on Login."
        Me.DisplayVaultBox.Text = "Display Data Vault on Login"
        Me.DisplayVaultBox.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(36, 323)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(130, 13)
        Me.Label5.TabIndex = 110
        Me.Label5.Text = "Signing/Default Password"
        '
        'PassPhraseBox
        '
        Me.PassPhraseBox.Location = New System.Drawing.Point(172, 320)
        Me.PassPhraseBox.Name = "PassPhraseBox"
        Me.PassPhraseBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PassPhraseBox.Size = New System.Drawing.Size(228, 20)
        Me.PassPhraseBox.TabIndex = 24
        Me.PassPhraseBox.Tag = "Optional password to secure signed files or default Self-Decrypting file password." & _
            ""
        '
        'AutoBackupBox
        '
        Me.AutoBackupBox.AutoSize = True
        Me.AutoBackupBox.Location = New System.Drawing.Point(22, 255)
        Me.AutoBackupBox.Name = "AutoBackupBox"
        Me.AutoBackupBox.Size = New System.Drawing.Size(183, 17)
        Me.AutoBackupBox.TabIndex = 19
        Me.AutoBackupBox.Tag = "Automatically backup the Database and Data Vault when PTP exits."
        Me.AutoBackupBox.Text = "Backup Database && Vault on Exit"
        Me.AutoBackupBox.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(323, 256)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(96, 13)
        Me.Label6.TabIndex = 112
        Me.Label6.Text = "Encryption Method"
        '
        'EnableContactLookUpBox
        '
        Me.EnableContactLookUpBox.AutoSize = True
        Me.EnableContactLookUpBox.Location = New System.Drawing.Point(22, 276)
        Me.EnableContactLookUpBox.Name = "EnableContactLookUpBox"
        Me.EnableContactLookUpBox.Size = New System.Drawing.Size(181, 17)
        Me.EnableContactLookUpBox.TabIndex = 21
        Me.EnableContactLookUpBox.Tag = "Enable Contact Lookup in Outlook email client."
        Me.EnableContactLookUpBox.Text = "Enable Outlook Contact Lookup "
        Me.EnableContactLookUpBox.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(297, 280)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(139, 13)
        Me.Label7.TabIndex = 115
        Me.Label7.Text = "Encryption Expiration (Days)"
        '
        'EncryptionExpirationDaysBox
        '
        Me.EncryptionExpirationDaysBox.Location = New System.Drawing.Point(245, 278)
        Me.EncryptionExpirationDaysBox.Maximum = New Decimal(New Integer() {3650, 0, 0, 0})
        Me.EncryptionExpirationDaysBox.Name = "EncryptionExpirationDaysBox"
        Me.EncryptionExpirationDaysBox.Size = New System.Drawing.Size(53, 20)
        Me.EncryptionExpirationDaysBox.TabIndex = 22
        Me.EncryptionExpirationDaysBox.Tag = "Set all encrypted files to expire when this many days old. (0 = no expiration)"
        Me.EncryptionExpirationDaysBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LineControl2
        '
        Me.LineControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineControl2.LineWidth = 2
        Me.LineControl2.Location = New System.Drawing.Point(4, 372)
        Me.LineControl2.Name = "LineControl2"
        Me.LineControl2.Size = New System.Drawing.Size(448, 2)
        Me.LineControl2.Style = ControlLibrary.LineControl.LineStyle.etchedHorizontalLine
        '
        'AlwaysPromptSDPassword
        '
        Me.AlwaysPromptSDPassword.AutoSize = True
        Me.AlwaysPromptSDPassword.Location = New System.Drawing.Point(22, 297)
        Me.AlwaysPromptSDPassword.Name = "AlwaysPromptSDPassword"
        Me.AlwaysPromptSDPassword.Size = New System.Drawing.Size(196, 17)
        Me.AlwaysPromptSDPassword.TabIndex = 23
        Me.AlwaysPromptSDPassword.Tag = "Always Prompt for AutoCrypt Password."
        Me.AlwaysPromptSDPassword.Text = "Always Prompt AutoCrypt Password "
        Me.AlwaysPromptSDPassword.UseVisualStyleBackColor = True
        '
        'SettingsForm
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(455, 436)
        Me.Controls.Add(Me.AlwaysPromptSDPassword)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.EncryptionExpirationDaysBox)
        Me.Controls.Add(Me.EnableContactLookUpBox)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.EncryptionMethodBox)
        Me.Controls.Add(Me.AutoBackupBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PassPhraseBox)
        Me.Controls.Add(Me.DisplayVaultBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.InactivityTimeOutBox)
        Me.Controls.Add(Me.HomeDirectoryButton)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.HomeDirectoryBox)
        Me.Controls.Add(Me.DecryptToWDBox)
        Me.Controls.Add(Me.LineControl2)
        Me.Controls.Add(Me.StartWithWindowsBox)
        Me.Controls.Add(Me.StartMinimizedBox)
        Me.Controls.Add(Me.ShowErrorDialogBox)
        Me.Controls.Add(Me.AutoOpenBox)
        Me.Controls.Add(Me.OperationConsentBox)
        Me.Controls.Add(Me.SendKeyDefaultBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LoginTimeoutBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.StartTimeoutBox)
        Me.Controls.Add(Me.EmailEnabledBox)
        Me.Controls.Add(Me.EncryptToAsciiBox)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.MinimizeToBarBox)
        Me.Controls.Add(Me.SaveLastContactBox)
        Me.Controls.Add(Me.SaveWorkingDirectoryBox)
        Me.Controls.Add(Me.SaveSizeBox)
        Me.Controls.Add(Me.SaveLocationBox)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.StatusStrip)
        Me.KeyPreview = True
        Me.Name = "SettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        CType(Me.StartTimeoutBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LoginTimeoutBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InactivityTimeOutBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionExpirationDaysBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusArea As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents SaveLocationBox As System.Windows.Forms.CheckBox
    Friend WithEvents SaveSizeBox As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SaveWorkingDirectoryBox As System.Windows.Forms.CheckBox
    Friend WithEvents SaveLastContactBox As System.Windows.Forms.CheckBox
    Friend WithEvents MinimizeToBarBox As System.Windows.Forms.CheckBox
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents EncryptToAsciiBox As System.Windows.Forms.CheckBox
    Friend WithEvents EmailEnabledBox As System.Windows.Forms.CheckBox
    Friend WithEvents StartTimeoutBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LoginTimeoutBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents SendKeyDefaultBox As System.Windows.Forms.CheckBox
    Friend WithEvents OperationConsentBox As System.Windows.Forms.CheckBox
    Friend WithEvents AutoOpenBox As System.Windows.Forms.CheckBox
    Friend WithEvents ShowErrorDialogBox As System.Windows.Forms.CheckBox
    Friend WithEvents StartMinimizedBox As System.Windows.Forms.CheckBox
    Friend WithEvents StartWithWindowsBox As System.Windows.Forms.CheckBox
    Friend WithEvents LineControl2 As ControlLibrary.LineControl
    Friend WithEvents DecryptToWDBox As System.Windows.Forms.CheckBox
    Friend WithEvents HomeDirectoryBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents HomeDirectoryButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents InactivityTimeOutBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents DisplayVaultBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PassPhraseBox As System.Windows.Forms.TextBox
    Friend WithEvents AutoBackupBox As System.Windows.Forms.CheckBox
    Friend WithEvents EncryptionMethodBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents EnableContactLookUpBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents EncryptionExpirationDaysBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents AlwaysPromptSDPassword As System.Windows.Forms.CheckBox
End Class
