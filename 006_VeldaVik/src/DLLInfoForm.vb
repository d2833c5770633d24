Option Compare Text
Option Explicit On
Option Strict On

Public Class DLLInfoForm

   Public Sub New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

   End Sub

   Private Sub DLLInfoForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      MyTrace(TraceLevel.Info, "")

      ' Borrows the main window's icon.
      Icon = Main.MainForm.Icon

      ' Text is filled on Load, not in New.
      TextBox.Text = AboutMessage()
      TextBox.Refresh()

   End Sub


End Class
