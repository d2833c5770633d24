<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SfxPasswordForm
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
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ExeButton = New System.Windows.Forms.RadioButton
        Me.PtxButton = New System.Windows.Forms.RadioButton
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'PasswordLabel
        '
        Me.PasswordLabel.Location = New System.Drawing.Point(31, 12)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(220, 23)
        Me.PasswordLabel.TabIndex = 2
        Me.PasswordLabel.Text = "File Password"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PasswordBox
        '
        Me.PasswordBox.CausesValidation = False
        Me.PasswordBox.Location = New System.Drawing.Point(31, 38)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(220, 20)
        Me.PasswordBox.TabIndex = 3
        Me.PasswordBox.Tag = "Enter Self-Decrypting File Password. (6+ chars)"
        Me.PasswordBox.WordWrap = False
        '
        'OK
        '
        Me.OK.CausesValidation = False
        Me.OK.Location = New System.Drawing.Point(31, 103)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(71, 23)
        Me.OK.TabIndex = 10
        Me.OK.Tag = "Accept the entered password."
        Me.OK.Text = "&OK"
        '
        'Cancel
        '
        Me.Cancel.CausesValidation = False
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(183, 103)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(68, 23)
        Me.Cancel.TabIndex = 11
        Me.Cancel.Tag = "Cancel password entry."
        Me.Cancel.Text = "&Cancel"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusArea})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 143)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(286, 22)
        Me.StatusStrip.SizingGrip = False
        Me.StatusStrip.TabIndex = 6
        '
        'StatusArea
        '
        Me.StatusArea.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusArea.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.StatusArea.Name = "StatusArea"
        Me.StatusArea.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.StatusArea.Size = New System.Drawing.Size(271, 17)
        Me.StatusArea.Spring = True
        Me.StatusArea.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ExeButton
        '
        Me.ExeButton.AutoSize = True
        Me.ExeButton.Location = New System.Drawing.Point(158, 70)
        Me.ExeButton.Name = "ExeButton"
        Me.ExeButton.Size = New System.Drawing.Size(93, 17)
        Me.ExeButton.TabIndex = 5
        Me.ExeButton.Tag = "Create the Self-Decrypting file with .exe extension"
        Me.ExeButton.Text = "Create as .exe"
        Me.ExeButton.UseVisualStyleBackColor = True
        '
        'PtxButton
        '
        Me.PtxButton.AutoSize = True
        Me.PtxButton.Checked = True
        Me.PtxButton.Location = New System.Drawing.Point(31, 70)
        Me.PtxButton.Name = "PtxButton"
        Me.PtxButton.Size = New System.Drawing.Size(90, 17)
        Me.PtxButton.TabIndex = 4
        Me.PtxButton.TabStop = True
        Me.PtxButton.Tag = "Create the Self-Decrypting file with .ptx extension"
        Me.PtxButton.Text = "Create as .ptx"
        Me.PtxButton.UseVisualStyleBackColor = True
        '
        'SfxPasswordForm
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(286, 165)
        Me.Controls.Add(Me.PtxButton)
        Me.Controls.Add(Me.ExeButton)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.PasswordBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SfxPasswordForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Person To Person Self-Decrypting File"
        Me.TopMost = True
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusArea As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ExeButton As System.Windows.Forms.RadioButton
    Friend WithEvents PtxButton As System.Windows.Forms.RadioButton
End Class
