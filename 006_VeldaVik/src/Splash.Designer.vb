Option Explicit On 
Option Strict On

Partial Class Splash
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
    Friend WithEvents Timer As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents LoadStatus As System.Windows.Forms.Label
    Friend WithEvents MyDescription As System.Windows.Forms.Label
    Friend WithEvents MyProductName As System.Windows.Forms.Label
    Friend WithEvents MyProductVersion As System.Windows.Forms.Label
    Friend WithEvents MyCopyRight As System.Windows.Forms.Label
    Friend WithEvents MyCompanyName As System.Windows.Forms.Label
    Friend WithEvents Panel As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PictureBox = New System.Windows.Forms.PictureBox
        Me.LoadStatus = New System.Windows.Forms.Label
        Me.MyDescription = New System.Windows.Forms.Label
        Me.MyProductName = New System.Windows.Forms.Label
        Me.MyProductVersion = New System.Windows.Forms.Label
        Me.MyCopyRight = New System.Windows.Forms.Label
        Me.MyCompanyName = New System.Windows.Forms.Label
        Me.Panel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer
        '
        Me.Timer.Interval = 1000
        '
        'Panel
        '
        Me.Panel.BackColor = System.Drawing.SystemColors.Control
        Me.Panel.Controls.Add(Me.Panel1)
        Me.Panel.Location = New System.Drawing.Point(3, 3)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(488, 240)
        Me.Panel.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.PictureBox)
        Me.Panel1.Controls.Add(Me.LoadStatus)
        Me.Panel1.Controls.Add(Me.MyDescription)
        Me.Panel1.Controls.Add(Me.MyProductName)
        Me.Panel1.Controls.Add(Me.MyProductVersion)
        Me.Panel1.Controls.Add(Me.MyCopyRight)
        Me.Panel1.Controls.Add(Me.MyCompanyName)
        Me.Panel1.Location = New System.Drawing.Point(9, 9)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(470, 222)
        Me.Panel1.TabIndex = 0
        '
        'PictureBox
        '
        Me.PictureBox.Location = New System.Drawing.Point(8, 20)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(194, 144)
        Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox.TabIndex = 17
        Me.PictureBox.TabStop = False
        '
        'LoadStatus
        '
        Me.LoadStatus.BackColor = System.Drawing.Color.White
        Me.LoadStatus.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadStatus.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LoadStatus.Location = New System.Drawing.Point(6, 184)
        Me.LoadStatus.Name = "LoadStatus"
        Me.LoadStatus.Size = New System.Drawing.Size(458, 22)
        Me.LoadStatus.TabIndex = 16
        Me.LoadStatus.Text = "Initializing..."
        Me.LoadStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MyDescription
        '
        Me.MyDescription.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyDescription.Location = New System.Drawing.Point(209, 48)
        Me.MyDescription.Name = "MyDescription"
        Me.MyDescription.Size = New System.Drawing.Size(255, 29)
        Me.MyDescription.TabIndex = 15
        Me.MyDescription.Text = "Descrption"
        Me.MyDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MyProductName
        '
        Me.MyProductName.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyProductName.ForeColor = System.Drawing.Color.Blue
        Me.MyProductName.Location = New System.Drawing.Point(208, 16)
        Me.MyProductName.Name = "MyProductName"
        Me.MyProductName.Size = New System.Drawing.Size(256, 32)
        Me.MyProductName.TabIndex = 11
        Me.MyProductName.Text = "Person To Person"
        Me.MyProductName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MyProductVersion
        '
        Me.MyProductVersion.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyProductVersion.Location = New System.Drawing.Point(209, 84)
        Me.MyProductVersion.Name = "MyProductVersion"
        Me.MyProductVersion.Size = New System.Drawing.Size(255, 25)
        Me.MyProductVersion.TabIndex = 12
        Me.MyProductVersion.Text = "Version 1.0.0"
        Me.MyProductVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MyCopyRight
        '
        Me.MyCopyRight.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyCopyRight.Location = New System.Drawing.Point(210, 109)
        Me.MyCopyRight.Name = "MyCopyRight"
        Me.MyCopyRight.Size = New System.Drawing.Size(254, 35)
        Me.MyCopyRight.TabIndex = 13
        Me.MyCopyRight.Text = "© 2005 Northwind Traders Ltd. All Rights Reserved."
        Me.MyCopyRight.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MyCompanyName
        '
        Me.MyCompanyName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyCompanyName.Location = New System.Drawing.Point(208, 144)
        Me.MyCompanyName.Name = "MyCompanyName"
        Me.MyCompanyName.Size = New System.Drawing.Size(256, 20)
        Me.MyCompanyName.TabIndex = 14
        Me.MyCompanyName.Text = "My Company, Inc."
        Me.MyCompanyName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Splash
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(494, 246)
        Me.Controls.Add(Me.Panel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Splash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Splash"
        Me.TopMost = True
        Me.Panel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
