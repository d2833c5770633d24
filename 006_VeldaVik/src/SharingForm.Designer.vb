<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class SharingForm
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
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusArea = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ShareContactsBox = New System.Windows.Forms.CheckBox()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SyncContactsBox = New System.Windows.Forms.CheckBox()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LoginTimeoutBox = New System.Windows.Forms.NumericUpDown()
        Me.SharingPasswordBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AcceptContactsBox = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SyncSystemBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SyncPasswordBox = New System.Windows.Forms.TextBox()
        Me.SendContactsBox = New System.Windows.Forms.CheckBox()
        Me.SyncOnStartBox = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PortBox = New System.Windows.Forms.TextBox()
        Me.SelectSyncBox = New System.Windows.Forms.CheckBox()
        Me.LineControl2 = New ControlLibrary.LineControl()
        Me.StatusStrip.SuspendLayout()
        CType(Me.LoginTimeoutBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusArea})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 323)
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
        Me.ButtonOK.Location = New System.Drawing.Point(106, 290)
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
        Me.ButtonCancel.Location = New System.Drawing.Point(282, 290)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 101
        Me.ButtonCancel.Tag = "Cancel changes and close this form."
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ShareContactsBox
        '
        Me.ShareContactsBox.AutoSize = True
        Me.ShareContactsBox.CausesValidation = False
        Me.ShareContactsBox.Location = New System.Drawing.Point(33, 65)
        Me.ShareContactsBox.Name = "ShareContactsBox"
        Me.ShareContactsBox.Size = New System.Drawing.Size(199, 17)
        Me.ShareContactsBox.TabIndex = 1
        Me.ShareContactsBox.Tag = "Share your Contacts Database with other users on your network."
        Me.ShareContactsBox.Text = "Share your Contacts with other users"
        Me.ShareContactsBox.UseVisualStyleBackColor = True
        '
        'SyncContactsBox
        '
        Me.SyncContactsBox.AutoSize = True
        Me.SyncContactsBox.CausesValidation = False
        Me.SyncContactsBox.Location = New System.Drawing.Point(33, 146)
        Me.SyncContactsBox.Name = "SyncContactsBox"
        Me.SyncContactsBox.Size = New System.Drawing.Size(236, 17)
        Me.SyncContactsBox.TabIndex = 4
        Me.SyncContactsBox.Tag = "Synchronize your Contacts Database with the Database of another user on your netw" &
    "ork."
        Me.SyncContactsBox.Text = "Synchronize your Contacts with another user"
        Me.SyncContactsBox.UseVisualStyleBackColor = True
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
        Me.HeaderLabel.Size = New System.Drawing.Size(455, 53)
        Me.HeaderLabel.TabIndex = 102
        Me.HeaderLabel.Text = "Control sharing or synchronizing your Contacts Database with other [title] users " &
    "on your network."
        Me.HeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Enabled = False
        Me.Label2.Location = New System.Drawing.Point(377, 241)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Login Timeout"
        Me.Label2.Visible = False
        '
        'LoginTimeoutBox
        '
        Me.LoginTimeoutBox.Enabled = False
        Me.LoginTimeoutBox.Location = New System.Drawing.Point(408, 218)
        Me.LoginTimeoutBox.Maximum = New Decimal(New Integer() {900, 0, 0, 0})
        Me.LoginTimeoutBox.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.LoginTimeoutBox.Name = "LoginTimeoutBox"
        Me.LoginTimeoutBox.Size = New System.Drawing.Size(43, 20)
        Me.LoginTimeoutBox.TabIndex = 10
        Me.LoginTimeoutBox.Tag = "Time in seconds for Email client to wait for You to Login."
        Me.LoginTimeoutBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.LoginTimeoutBox.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.LoginTimeoutBox.Visible = False
        '
        'SharingPasswordBox
        '
        Me.SharingPasswordBox.CausesValidation = False
        Me.SharingPasswordBox.Enabled = False
        Me.SharingPasswordBox.Location = New System.Drawing.Point(113, 85)
        Me.SharingPasswordBox.Name = "SharingPasswordBox"
        Me.SharingPasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SharingPasswordBox.Size = New System.Drawing.Size(115, 20)
        Me.SharingPasswordBox.TabIndex = 2
        Me.SharingPasswordBox.Tag = "Password other users must supply to read your Contact Database."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(54, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 104
        Me.Label1.Text = "Password"
        '
        'AcceptContactsBox
        '
        Me.AcceptContactsBox.AutoSize = True
        Me.AcceptContactsBox.CausesValidation = False
        Me.AcceptContactsBox.Enabled = False
        Me.AcceptContactsBox.Location = New System.Drawing.Point(57, 113)
        Me.AcceptContactsBox.Name = "AcceptContactsBox"
        Me.AcceptContactsBox.Size = New System.Drawing.Size(193, 17)
        Me.AcceptContactsBox.TabIndex = 3
        Me.AcceptContactsBox.Tag = "Include the Contacts of sharing users in your Database."
        Me.AcceptContactsBox.Text = "Accept Contacts from sharing users"
        Me.AcceptContactsBox.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(66, 172)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 107
        Me.Label3.Text = "System"
        '
        'SyncSystemBox
        '
        Me.SyncSystemBox.CausesValidation = False
        Me.SyncSystemBox.Enabled = False
        Me.SyncSystemBox.Location = New System.Drawing.Point(113, 169)
        Me.SyncSystemBox.Name = "SyncSystemBox"
        Me.SyncSystemBox.Size = New System.Drawing.Size(115, 20)
        Me.SyncSystemBox.TabIndex = 5
        Me.SyncSystemBox.Tag = "System name or IP address of the sharing user's computer."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(239, 172)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 109
        Me.Label4.Text = "Password"
        '
        'SyncPasswordBox
        '
        Me.SyncPasswordBox.CausesValidation = False
        Me.SyncPasswordBox.Enabled = False
        Me.SyncPasswordBox.Location = New System.Drawing.Point(298, 169)
        Me.SyncPasswordBox.Name = "SyncPasswordBox"
        Me.SyncPasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SyncPasswordBox.Size = New System.Drawing.Size(115, 20)
        Me.SyncPasswordBox.TabIndex = 6
        Me.SyncPasswordBox.Tag = "Password for sharing user's Database."
        '
        'SendContactsBox
        '
        Me.SendContactsBox.AutoSize = True
        Me.SendContactsBox.CausesValidation = False
        Me.SendContactsBox.Enabled = False
        Me.SendContactsBox.Location = New System.Drawing.Point(57, 195)
        Me.SendContactsBox.Name = "SendContactsBox"
        Me.SendContactsBox.Size = New System.Drawing.Size(209, 17)
        Me.SendContactsBox.TabIndex = 7
        Me.SendContactsBox.Tag = "Send your Contacts to the Sharing User."
        Me.SendContactsBox.Text = "Send your Contacts to the sharing user"
        Me.SendContactsBox.UseVisualStyleBackColor = True
        '
        'SyncOnStartBox
        '
        Me.SyncOnStartBox.AutoSize = True
        Me.SyncOnStartBox.CausesValidation = False
        Me.SyncOnStartBox.Enabled = False
        Me.SyncOnStartBox.Location = New System.Drawing.Point(282, 195)
        Me.SyncOnStartBox.Name = "SyncOnStartBox"
        Me.SyncOnStartBox.Size = New System.Drawing.Size(169, 17)
        Me.SyncOnStartBox.TabIndex = 8
        Me.SyncOnStartBox.Tag = "Synchronize the Contacts Database when database login is completed."
        Me.SyncOnStartBox.Text = "Synchronize Contacts on login"
        Me.SyncOnStartBox.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(33, 249)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 111
        Me.Label5.Text = "Network Port"
        '
        'PortBox
        '
        Me.PortBox.CausesValidation = False
        Me.PortBox.Enabled = False
        Me.PortBox.Location = New System.Drawing.Point(108, 246)
        Me.PortBox.Name = "PortBox"
        Me.PortBox.Size = New System.Drawing.Size(73, 20)
        Me.PortBox.TabIndex = 9
        Me.PortBox.Tag = "Network port number used by the sharing user's computer."
        '
        'SelectSyncBox
        '
        Me.SelectSyncBox.AutoSize = True
        Me.SelectSyncBox.CausesValidation = False
        Me.SelectSyncBox.Enabled = False
        Me.SelectSyncBox.Location = New System.Drawing.Point(57, 218)
        Me.SelectSyncBox.Name = "SelectSyncBox"
        Me.SelectSyncBox.Size = New System.Drawing.Size(174, 17)
        Me.SelectSyncBox.TabIndex = 112
        Me.SelectSyncBox.Tag = "Manually review and select Contacts to Synchronize."
        Me.SelectSyncBox.Text = "Select Contacts to Synchronize"
        Me.SelectSyncBox.UseVisualStyleBackColor = True
        '
        'LineControl2
        '
        Me.LineControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineControl2.LineWidth = 2
        Me.LineControl2.Location = New System.Drawing.Point(4, 280)
        Me.LineControl2.Name = "LineControl2"
        Me.LineControl2.Size = New System.Drawing.Size(448, 2)
        Me.LineControl2.Style = ControlLibrary.LineControl.LineStyle.Static
        '
        'SharingForm
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(455, 345)
        Me.Controls.Add(Me.LineControl2)
        Me.Controls.Add(Me.SelectSyncBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PortBox)
        Me.Controls.Add(Me.SyncOnStartBox)
        Me.Controls.Add(Me.SendContactsBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.SyncPasswordBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.SyncSystemBox)
        Me.Controls.Add(Me.AcceptContactsBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SharingPasswordBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LoginTimeoutBox)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.SyncContactsBox)
        Me.Controls.Add(Me.ShareContactsBox)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.StatusStrip)
        Me.KeyPreview = True
        Me.Name = "SharingForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Contacts Database Sharing"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        CType(Me.LoginTimeoutBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusArea As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ShareContactsBox As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SyncContactsBox As System.Windows.Forms.CheckBox
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LoginTimeoutBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents SharingPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AcceptContactsBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SyncSystemBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SyncPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents SendContactsBox As System.Windows.Forms.CheckBox
    Friend WithEvents SyncOnStartBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PortBox As System.Windows.Forms.TextBox
    Friend WithEvents SelectSyncBox As System.Windows.Forms.CheckBox
    Friend WithEvents LineControl2 As ControlLibrary.LineControl
End Class
