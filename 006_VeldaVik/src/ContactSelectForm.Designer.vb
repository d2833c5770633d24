<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContactSelectForm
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
      Me.PictureBox = New System.Windows.Forms.PictureBox
      Me.MessageBox = New System.Windows.Forms.RichTextBox
      Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel
      Me.Panel = New System.Windows.Forms.Panel
      Me.ContactBox = New System.Windows.Forms.ListBox
      Me.LineControl2 = New ControlLibrary.LineControl
      CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.Panel.SuspendLayout()
      Me.SuspendLayout()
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
      'MessageBox
      '
      Me.MessageBox.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.MessageBox.CausesValidation = False
      Me.MessageBox.Location = New System.Drawing.Point(60, 12)
      Me.MessageBox.Name = "MessageBox"
      Me.MessageBox.ReadOnly = True
      Me.MessageBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
      Me.MessageBox.ShortcutsEnabled = False
      Me.MessageBox.Size = New System.Drawing.Size(296, 21)
      Me.MessageBox.TabIndex = 8
      Me.MessageBox.TabStop = False
      Me.MessageBox.Text = "The message Recipient could nto be matched to any of your Person To Person Contac" & _
          "ts. The message cannot be encrypted."
      Me.MessageBox.WordWrap = False
      '
      'ButtonLayoutPanel
      '
      Me.ButtonLayoutPanel.AutoSize = True
      Me.ButtonLayoutPanel.ColumnCount = 1
      Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
      Me.ButtonLayoutPanel.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.AddColumns
      Me.ButtonLayoutPanel.Location = New System.Drawing.Point(134, 177)
      Me.ButtonLayoutPanel.Name = "ButtonLayoutPanel"
      Me.ButtonLayoutPanel.RowCount = 1
      Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.ButtonLayoutPanel.Size = New System.Drawing.Size(95, 31)
      Me.ButtonLayoutPanel.TabIndex = 9
      '
      'Panel
      '
      Me.Panel.Controls.Add(Me.ContactBox)
      Me.Panel.Location = New System.Drawing.Point(60, 33)
      Me.Panel.Name = "Panel"
      Me.Panel.Size = New System.Drawing.Size(300, 130)
      Me.Panel.TabIndex = 10
      '
      'ContactBox
      '
      Me.ContactBox.Anchor = System.Windows.Forms.AnchorStyles.None
      Me.ContactBox.FormattingEnabled = True
      Me.ContactBox.HorizontalScrollbar = True
      Me.ContactBox.Location = New System.Drawing.Point(3, 8)
      Me.ContactBox.Name = "ContactBox"
      Me.ContactBox.Size = New System.Drawing.Size(293, 121)
      Me.ContactBox.TabIndex = 0
      '
      'LineControl2
      '
      Me.LineControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.LineControl2.LineWidth = 2
      Me.LineControl2.Location = New System.Drawing.Point(12, 169)
      Me.LineControl2.Name = "LineControl2"
      Me.LineControl2.Size = New System.Drawing.Size(348, 2)
      Me.LineControl2.Style = ControlLibrary.LineControl.LineStyle.Horizontal
      '
      'ContactSelectForm
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(369, 206)
      Me.Controls.Add(Me.Panel)
      Me.Controls.Add(Me.LineControl2)
      Me.Controls.Add(Me.ButtonLayoutPanel)
      Me.Controls.Add(Me.MessageBox)
      Me.Controls.Add(Me.PictureBox)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.KeyPreview = True
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "ContactSelectForm"
      Me.ShowIcon = False
      Me.ShowInTaskbar = False
      Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.TopMost = True
      CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
      Me.Panel.ResumeLayout(False)
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
   Friend WithEvents MessageBox As System.Windows.Forms.RichTextBox
   Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
   Friend WithEvents LineControl2 As ControlLibrary.LineControl
   Friend WithEvents Panel As System.Windows.Forms.Panel
   Friend WithEvents ContactBox As System.Windows.Forms.ListBox

End Class
