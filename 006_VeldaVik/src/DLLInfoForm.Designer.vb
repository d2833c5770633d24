<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DLLInfoForm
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
      Me.TextBox = New System.Windows.Forms.TextBox
      Me.SuspendLayout()
      '
      'TextBox
      '
      Me.TextBox.BackColor = System.Drawing.Color.White
      Me.TextBox.Location = New System.Drawing.Point(9, 12)
      Me.TextBox.Multiline = True
      Me.TextBox.Name = "TextBox"
      Me.TextBox.ReadOnly = True
      Me.TextBox.Size = New System.Drawing.Size(364, 248)
      Me.TextBox.TabIndex = 0
      Me.TextBox.TabStop = False
      '
      'DLLInfoForm
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(383, 273)
      Me.Controls.Add(Me.TextBox)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
      Me.Name = "DLLInfoForm"
      Me.ShowInTaskbar = False
      Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "PTP DLL Information"
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents TextBox As System.Windows.Forms.TextBox
End Class
