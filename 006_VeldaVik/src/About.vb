Option Compare Text
Option Explicit On
Option Strict On

''' <summary>
''' Help, About: the product's title, version and copyright, and the way to the library's own
''' information (DLLInfoForm).
''' </summary>
Public Class About

    Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MyTrace(TraceLevel.Info, "")
        Icon = Main.MainForm.Icon
        Text = "About " & AssemblyTitle(True)
        TitleLabel.Text = AssemblyTitle(False)
        VersionLabel.Text = "Version " & AssemblyInfoVersion()
        CopyRightLabel.Text = AssemblyCopyRight(False)
    End Sub

    Private Sub LibraryButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LibraryButton.Click
        MyTrace(TraceLevel.Info, "")
        Using Info As New DLLInfoForm
            Info.ShowDialog(Me)
        End Using
    End Sub

    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK.Click
        Close()
    End Sub

End Class
