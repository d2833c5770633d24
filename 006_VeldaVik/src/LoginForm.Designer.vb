<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm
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
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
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
		Me.PasswordLabel = New System.Windows.Forms.Label
		Me.PasswordBox = New System.Windows.Forms.TextBox
		Me.OK = New System.Windows.Forms.Button
		Me.Cancel = New System.Windows.Forms.Button
		Me.StatusStrip = New System.Windows.Forms.StatusStrip
		Me.StatusArea = New System.Windows.Forms.ToolStripStatusLabel
		Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar
		Me.StatusTimer = New System.Windows.Forms.ToolStripStatusLabel
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.ProgressTimer = New System.Windows.Forms.Timer(Me.components)
		Me.LoginTimer = New System.Windows.Forms.Timer(Me.components)
		Me.StatusStrip.SuspendLayout()
		Me.SuspendLayout()
		'
		'PasswordLabel
		'
		Me.PasswordLabel.Location = New System.Drawing.Point(31, 12)
		Me.PasswordLabel.Name = "PasswordLabel"
		Me.PasswordLabel.Size = New System.Drawing.Size(220, 23)
		Me.PasswordLabel.TabIndex = 2
		Me.PasswordLabel.Text = "Password"
		Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'PasswordBox
		'
		Me.PasswordBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PasswordBox.CausesValidation = False
		Me.PasswordBox.Location = New System.Drawing.Point(31, 38)
		Me.PasswordBox.Name = "PasswordBox"
		Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.PasswordBox.Size = New System.Drawing.Size(236, 20)
		Me.PasswordBox.TabIndex = 3
		Me.PasswordBox.Tag = "Enter database Password."
		Me.PasswordBox.WordWrap = False
		'
		'OK
		'
		Me.OK.CausesValidation = False
		Me.OK.Location = New System.Drawing.Point(31, 74)
		Me.OK.Name = "OK"
		Me.OK.Size = New System.Drawing.Size(71, 23)
		Me.OK.TabIndex = 4
		Me.OK.Tag = "Verify the entered password."
		Me.OK.Text = "&OK"
		'
		'Cancel
		'
		Me.Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Cancel.CausesValidation = False
		Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Cancel.Location = New System.Drawing.Point(199, 74)
		Me.Cancel.Name = "Cancel"
		Me.Cancel.Size = New System.Drawing.Size(68, 23)
		Me.Cancel.TabIndex = 5
		Me.cancel.Tag = "Cancel password entry."
		Me.Cancel.Text = "&Cancel"
		'
		'StatusStrip
		'
		Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusArea, Me.ProgressBar, Me.StatusTimer})
		Me.StatusStrip.Location = New System.Drawing.Point(0, 125)
		Me.StatusStrip.Name = "StatusStrip"
		Me.StatusStrip.Size = New System.Drawing.Size(302, 22)
		Me.StatusStrip.SizingGrip = False
		Me.StatusStrip.TabIndex = 6
		'
		'StatusArea
		'
		Me.StatusArea.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.StatusArea.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.StatusArea.Name = "StatusArea"
		Me.StatusArea.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
		Me.StatusArea.Size = New System.Drawing.Size(287, 17)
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
		'StatusTimer
		'
		Me.StatusTimer.AutoSize = False
		Me.StatusTimer.BackColor = System.Drawing.SystemColors.Control
		Me.StatusTimer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.StatusTimer.Name = "StatusTimer"
		Me.StatusTimer.Size = New System.Drawing.Size(22, 17)
		Me.StatusTimer.Text = "30"
		Me.StatusTimer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.StatusTimer.Visible = False
		'
		'ProgressTimer
		'
		Me.ProgressTimer.Interval = 1000
		'
		'LoginTimer
		'
		Me.LoginTimer.Interval = 1000
		'
		'LoginForm
		'
		Me.AcceptButton = Me.OK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.Cancel
		Me.ClientSize = New System.Drawing.Size(302, 147)
		Me.Controls.Add(Me.StatusStrip)
		Me.Controls.Add(Me.Cancel)
		Me.Controls.Add(Me.OK)
		Me.Controls.Add(Me.PasswordBox)
		Me.Controls.Add(Me.PasswordLabel)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "LoginForm"
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Person To Person Login"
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
	Friend WithEvents LoginTimer As System.Windows.Forms.Timer
	Friend WithEvents StatusTimer As System.Windows.Forms.ToolStripStatusLabel
End Class
