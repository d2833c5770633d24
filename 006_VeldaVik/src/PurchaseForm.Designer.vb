<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PurchaseForm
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
        Me.CancelButton = New System.Windows.Forms.Button
        Me.BuyButton = New System.Windows.Forms.Button
        Me.WebBrowser = New System.Windows.Forms.WebBrowser
        Me.LineControl2 = New ControlLibrary.LineControl
        Me.ContinueTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.CausesValidation = False
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(295, 333)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(68, 23)
        Me.CancelButton.TabIndex = 14
        Me.CancelButton.Tag = "Cancel License Purchase."
        Me.CancelButton.Text = "&Cancel"
        '
        'BuyButton
        '
        Me.BuyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BuyButton.CausesValidation = False
        Me.BuyButton.Location = New System.Drawing.Point(124, 333)
        Me.BuyButton.Name = "BuyButton"
        Me.BuyButton.Size = New System.Drawing.Size(71, 23)
        Me.BuyButton.TabIndex = 13
        Me.BuyButton.Tag = "Purchase a License."
        Me.BuyButton.Text = "&BUY"
        '
        'WebBrowser
        '
        Me.WebBrowser.AllowWebBrowserDrop = False
        Me.WebBrowser.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser.Location = New System.Drawing.Point(12, 12)
        Me.WebBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser.Name = "WebBrowser"
        Me.WebBrowser.Size = New System.Drawing.Size(456, 306)
        Me.WebBrowser.TabIndex = 1
        Me.WebBrowser.WebBrowserShortcutsEnabled = False
        '
        'LineControl2
        '
        Me.LineControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineControl2.LineWidth = 2
        Me.LineControl2.Location = New System.Drawing.Point(12, 325)
        Me.LineControl2.Name = "LineControl2"
        Me.LineControl2.Size = New System.Drawing.Size(456, 2)
        Me.LineControl2.Style = ControlLibrary.LineControl.LineStyle.Etched
        '
        'ContinueTimer
        '
        Me.ContinueTimer.Interval = 5000
        '
        'PurchaseForm
        '
        Me.AcceptButton = Me.BuyButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 368)
        Me.Controls.Add(Me.WebBrowser)
        Me.Controls.Add(Me.LineControl2)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.BuyButton)
        Me.MinimizeBox = False
        Me.Name = "PurchaseForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Purchase License"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LineControl2 As ControlLibrary.LineControl
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents BuyButton As System.Windows.Forms.Button
    Friend WithEvents WebBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents ContinueTimer As System.Windows.Forms.Timer
End Class
