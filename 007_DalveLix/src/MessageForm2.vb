' Shows a message dialog with an optional icon image and OK or OK/Cancel buttons, and writes the
' message to the trace log. The constructor grows the form to fit the text, moves the buttons to
' match, then picks the image and buttons. A button click stores its result in MessageResult and
' closes the form, so the caller reads that field after the form closes.
Imports DalveLix.Util
Imports System.Windows.Forms

Public Class MessageForm2

    ''' <summary>
    ''' Stays DialogResult.None unless OK or Cancel is clicked, for example when the window is
    ''' closed another way.
    ''' </summary>
    Public MessageResult As DialogResult

    Public Sub New(ByVal Message As String, Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.Information, Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK)

        ' This call is required by the designer.
        InitializeComponent()

        Util.MyTrace(TraceLevel.Info, Message & "(" & Icon.ToString() & "," & Buttons.ToString() & ")")


        ' Add any initialization after the InitializeComponent() call.

        MessageBox.Text = Message
        Dim lHeightDiff As Integer
        Dim lWidthDiff As Integer

        'Resize the messagebox to fit
        If MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height > MessageBox.Height Then
            ' Both buttons move down by the same amount the form grows, so they stay below the
            ' text: a preferred height of 80 against a label height of 50 adds 30 to each.
            lHeightDiff = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height - MessageBox.Height
            Me.Height = Me.Height + lHeightDiff
            OkButton.Top = OkButton.Top + lHeightDiff
            CancelButton.Top = CancelButton.Top + lHeightDiff
            MessageBox.Height = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height
        End If
        ' Only the form widens here; the buttons are shifted by half this difference further down,
        ' which keeps them centred.
        If MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width > MessageBox.Width Then
            lWidthDiff = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width - MessageBox.Width
            Me.Width = Me.Width + lWidthDiff
            MessageBox.Width = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width
        End If

        'Set the Image
        Select Case Icon
            Case MessageBoxIcon.Asterisk
                PictureBox.Image = LargeImageList.Images("information")
            Case MessageBoxIcon.Error
                PictureBox.Image = LargeImageList.Images("error")
            Case MessageBoxIcon.Exclamation
                PictureBox.Image = LargeImageList.Images("warning")
            Case MessageBoxIcon.Question
                PictureBox.Image = LargeImageList.Images("question")
            Case MessageBoxIcon.Error
                PictureBox.Image = LargeImageList.Images("error")
            Case MessageBoxIcon.Warning
                PictureBox.Image = LargeImageList.Images("warning")
        End Select

        Select Case Buttons
            Case MessageBoxButtons.OK
                OkButton.Enabled = True
                OkButton.Visible = True
                ' The division gives a Double that is rounded on assignment, so a width growth of
                ' 41 gives 20.5 and then 20. Button choices other than these two leave the
                ' designer's buttons as they are.
                OkButton.Left = 160 + lWidthDiff / 2

            Case MessageBoxButtons.OKCancel
                OkButton.Enabled = True
                OkButton.Visible = True
                OkButton.Left = OkButton.Left + lWidthDiff / 2
                CancelButton.Enabled = True
                CancelButton.Visible = True
                CancelButton.Left = CancelButton.Left + lWidthDiff / 2

        End Select

    End Sub

    Private Sub MessageForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = Util.AssemblyTitle(True)
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        MessageResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        MessageResult = DialogResult.Cancel
        Me.Close()
    End Sub


End Class
