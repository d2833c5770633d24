<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class About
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
      Me.TitleLabel = New System.Windows.Forms.Label
      Me.VersionLabel = New System.Windows.Forms.Label
      Me.CopyRightLabel = New System.Windows.Forms.Label
      Me.LibraryButton = New System.Windows.Forms.Button
      Me.OK = New System.Windows.Forms.Button
      Me.SuspendLayout()
      '
      'TitleLabel
      '
      Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
      Me.TitleLabel.Location = New System.Drawing.Point(12, 12)
      Me.TitleLabel.Name = "TitleLabel"
      Me.TitleLabel.Size = New System.Drawing.Size(300, 24)
      Me.TitleLabel.TabIndex = 0
      '
      'VersionLabel
      '
      Me.VersionLabel.Location = New System.Drawing.Point(12, 44)
      Me.VersionLabel.Name = "VersionLabel"
      Me.VersionLabel.Size = New System.Drawing.Size(300, 18)
      Me.VersionLabel.TabIndex = 1
      '
      'CopyRightLabel
      '
      Me.CopyRightLabel.Location = New System.Drawing.Point(12, 66)
      Me.CopyRightLabel.Name = "CopyRightLabel"
      Me.CopyRightLabel.Size = New System.Drawing.Size(300, 18)
      Me.CopyRightLabel.TabIndex = 2
      '
      'LibraryButton
      '
      Me.LibraryButton.Location = New System.Drawing.Point(12, 100)
      Me.LibraryButton.Name = "LibraryButton"
      Me.LibraryButton.Size = New System.Drawing.Size(110, 23)
      Me.LibraryButton.TabIndex = 3
      Me.LibraryButton.Text = "Library Info..."
      '
      'OK
      '
      Me.OK.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.OK.Location = New System.Drawing.Point(237, 100)
      Me.OK.Name = "OK"
      Me.OK.Size = New System.Drawing.Size(75, 23)
      Me.OK.TabIndex = 4
      Me.OK.Text = "OK"
      '
      'About
      '
      Me.AcceptButton = Me.OK
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(324, 135)
      Me.Controls.Add(Me.TitleLabel)
      Me.Controls.Add(Me.VersionLabel)
      Me.Controls.Add(Me.CopyRightLabel)
      Me.Controls.Add(Me.LibraryButton)
      Me.Controls.Add(Me.OK)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "About"
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents TitleLabel As System.Windows.Forms.Label
   Friend WithEvents VersionLabel As System.Windows.Forms.Label
   Friend WithEvents CopyRightLabel As System.Windows.Forms.Label
   Friend WithEvents LibraryButton As System.Windows.Forms.Button
   Friend WithEvents OK As System.Windows.Forms.Button
End Class
