<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageForm2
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MessageForm2))
        Me.LargeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox = New System.Windows.Forms.PictureBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.MessageBox = New System.Windows.Forms.TextBox
        Me.LineControl2 = New ControlLibrary.LineControl
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LargeImageList
        '
        Me.LargeImageList.ImageStream = CType(resources.GetObject("LargeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.LargeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.LargeImageList.Images.SetKeyName(0, "error")
        Me.LargeImageList.Images.SetKeyName(1, "warning")
        Me.LargeImageList.Images.SetKeyName(2, "information")
        Me.LargeImageList.Images.SetKeyName(3, "question")
        '
        'PictureBox
        '
        Me.PictureBox.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox.TabIndex = 3
        Me.PictureBox.TabStop = False
        '
        'OkButton
        '
        Me.OkButton.Enabled = False
        Me.OkButton.Location = New System.Drawing.Point(105, 84)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        Me.OkButton.Visible = False
        '
        'CancelButton
        '
        Me.CancelButton.Enabled = False
        Me.CancelButton.Location = New System.Drawing.Point(201, 84)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 5
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseMnemonic = False
        Me.CancelButton.UseVisualStyleBackColor = True
        Me.CancelButton.Visible = False
        '
        'MessageBox
        '
        Me.MessageBox.BackColor = System.Drawing.SystemColors.Control
        Me.MessageBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MessageBox.CausesValidation = False
        Me.MessageBox.Location = New System.Drawing.Point(54, 9)
        Me.MessageBox.Margin = New System.Windows.Forms.Padding(0)
        Me.MessageBox.Multiline = True
        Me.MessageBox.Name = "MessageBox"
        Me.MessageBox.ReadOnly = True
        Me.MessageBox.ShortcutsEnabled = False
        Me.MessageBox.Size = New System.Drawing.Size(305, 65)
        Me.MessageBox.TabIndex = 6
        Me.MessageBox.TabStop = False
        Me.MessageBox.Text = "The message Recipient could nto be matched to any of your Person To Person Contac" & _
            "ts. The message cannot be encrypted." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Click OK to " & _
            "send the message WITHOUT encryption."
        '
        'LineControl2
        '
        Me.LineControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineControl2.LineWidth = 2
        Me.LineControl2.Location = New System.Drawing.Point(12, 77)
        Me.LineControl2.Name = "LineControl2"
        Me.LineControl2.Size = New System.Drawing.Size(352, 2)
        Me.LineControl2.Style = ControlLibrary.LineControl.LineStyle.Sunken
        '
        'MessageForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(376, 114)
        Me.Controls.Add(Me.LineControl2)
        Me.Controls.Add(Me.MessageBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.PictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MessageForm2"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LargeImageList As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents MessageBox As System.Windows.Forms.TextBox
    Friend WithEvents LineControl2 As ControlLibrary.LineControl
End Class
