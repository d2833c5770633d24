' Shows a message with an optional image and a progress bar that a timer keeps cycling, to signal
' ongoing work without a measured amount. The timer starts when the form loads.
Imports DalveLix.Util
Imports System.Windows.Forms

Public Class ProgressForm

    Public Sub New(ByVal Message As String, Optional ByVal ImageKey As String = "")

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MessageBox.Text = Message

        'Set the Image
        If ImageKey.Length Then
            PictureBox.Image = LargeImageList.Images(ImageKey)
        End If

    End Sub

    Private Sub ProgressTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressTimer.Tick
        ' Wraps the bar back to its minimum once it is full, so it loops for as long as the form
        ' stays open.
        If ProgressBar.Value = ProgressBar.Maximum Then
            ProgressBar.Value = ProgressBar.Minimum
        Else
            ProgressBar.PerformStep()
        End If
    End Sub

    Private Sub ProgressForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub ProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = Util.AssemblyTitle(True)
        BringToFront()
        ProgressTimer.Enabled = True
    End Sub

End Class
