Partial Class ExceptionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ButtonContinue As System.Windows.Forms.Button
    Friend WithEvents ButtonQuit As System.Windows.Forms.Button
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents ExceptionLabel As System.Windows.Forms.Label
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ExceptionDetailBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonDetails As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExceptionForm))
        Me.ButtonContinue = New System.Windows.Forms.Button
        Me.ButtonQuit = New System.Windows.Forms.Button
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.ExceptionLabel = New System.Windows.Forms.Label
        Me.PictureBox = New System.Windows.Forms.PictureBox
        Me.ButtonDetails = New System.Windows.Forms.Button
        Me.ExceptionDetailBox = New System.Windows.Forms.TextBox
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonContinue
        '
        Me.ButtonContinue.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.ButtonContinue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonContinue.Location = New System.Drawing.Point(216, 160)
        Me.ButtonContinue.Name = "ButtonContinue"
        Me.ButtonContinue.Size = New System.Drawing.Size(75, 23)
        Me.ButtonContinue.TabIndex = 1
        Me.ButtonContinue.Text = "Continue"
        '
        'ButtonQuit
        '
        Me.ButtonQuit.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.ButtonQuit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonQuit.Location = New System.Drawing.Point(312, 160)
        Me.ButtonQuit.Name = "ButtonQuit"
        Me.ButtonQuit.Size = New System.Drawing.Size(75, 23)
        Me.ButtonQuit.TabIndex = 2
        Me.ButtonQuit.Text = "Quit"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Location = New System.Drawing.Point(88, 8)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Size = New System.Drawing.Size(296, 88)
        Me.HeaderLabel.TabIndex = 2
        Me.HeaderLabel.Text = "An unexpected error has occurred in VeldaVik."
        '
        'ExceptionLabel
        '
        Me.ExceptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExceptionLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.ExceptionLabel.Location = New System.Drawing.Point(88, 104)
        Me.ExceptionLabel.Name = "ExceptionLabel"
        Me.ExceptionLabel.Size = New System.Drawing.Size(296, 48)
        Me.ExceptionLabel.TabIndex = 3
        '
        'PictureBox
        '
        Me.PictureBox.Image = CType(resources.GetObject("PictureBox.Image"), System.Drawing.Image)
        Me.PictureBox.Location = New System.Drawing.Point(24, 32)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox.TabIndex = 4
        Me.PictureBox.TabStop = False
        '
        'ButtonDetails
        '
        Me.ButtonDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDetails.Location = New System.Drawing.Point(8, 160)
        Me.ButtonDetails.Name = "ButtonDetails"
        Me.ButtonDetails.Size = New System.Drawing.Size(75, 23)
        Me.ButtonDetails.TabIndex = 0
        Me.ButtonDetails.Text = "Details"
        '
        'ExceptionDetailBox
        '
        Me.ExceptionDetailBox.Location = New System.Drawing.Point(8, 205)
        Me.ExceptionDetailBox.Multiline = True
        Me.ExceptionDetailBox.Name = "ExceptionDetailBox"
        Me.ExceptionDetailBox.ReadOnly = True
        Me.ExceptionDetailBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ExceptionDetailBox.Size = New System.Drawing.Size(384, 158)
        Me.ExceptionDetailBox.TabIndex = 5
        Me.ExceptionDetailBox.Text = "TextBox1"
        Me.ExceptionDetailBox.Visible = False
        Me.ExceptionDetailBox.WordWrap = False
        '
        'ExceptionForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(400, 375)
        Me.Controls.Add(Me.ExceptionDetailBox)
        Me.Controls.Add(Me.ButtonDetails)
        Me.Controls.Add(Me.PictureBox)
        Me.Controls.Add(Me.ExceptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.ButtonQuit)
        Me.Controls.Add(Me.ButtonContinue)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExceptionForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ExceptionForm"
        Me.TopMost = True
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
