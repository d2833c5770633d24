' Shows a message-box-style dialog that asks the user to pick one contact from a list. The
' constructor sets the title, fills a rich text box with the prompt, grows the form to fit that
' text, picks a system icon, builds buttons for the requested MessageBoxButtons, and copies the
' item texts of a given ListView into ContactBox. Most buttons close the dialog through their
' DialogResult. The Ok button instead runs a handler that closes only when a contact is chosen.
' F12 prints the form.
Option Compare Text
Option Explicit On
Option Strict On
Option Infer On

Public Class ContactSelectForm

   Public Sub New(ByVal Prompt As String, ByVal ContactList As ListView, Optional ByVal Icon As System.Windows.Forms.MessageBoxIcon = MessageBoxIcon.Information, Optional ByVal Buttons As System.Windows.Forms.MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.OK, Optional ByVal Title As String = "", Optional ByVal WidthBoost As Integer = 0)
      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      MyTrace(TraceLevel.Info, Prompt & "(" & Icon.ToString _
                  & "," & Buttons.ToString & ")")

      If Title.Length = 0 Then
         Me.Text = AssemblyTitle(True)
      Else
         Me.Text = Title
      End If
      ' Each CRLF in the prompt becomes an RTF \par break, so a multi-line prompt renders as
      ' separate lines.
      MessageBox.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\deflang1033{" & Prompt.Replace(vbCrLf, " \par ") & "}"
      ' Adjust form height for number of lines displayed.
      Dim preferredSize As System.Drawing.Size = MessageBox.GetPreferredSize(System.Drawing.Size.Empty)
      If preferredSize.Height > MessageBox.Height Then
         ' The form grows by heightDelta, and the button panel and Panel move down by the same
         ' amount so they stay below the taller text; e.g. preferred 80 against a box of 50 adds
         ' 30 to each.
         Dim heightDelta As Integer = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height - MessageBox.Height
         Me.Height = Me.Height + heightDelta

         ButtonLayoutPanel.Top = ButtonLayoutPanel.Top + heightDelta
         Panel.Top = Panel.Top + heightDelta

         MessageBox.Height = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height
      End If
      ' Adjust form width to longest line.
      If MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width > MessageBox.Width Then
         ' WidthBoost is added only when the text overflows; e.g. preferred 400, box 300 and boost
         ' 20 widen the form by 120 and set the box to 420.
         Dim delta As Integer = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width - MessageBox.Width
         Me.Width = Me.Width + (delta + WidthBoost)

         MessageBox.Width = MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width + WidthBoost
      End If

      ' Lay-out, calculate and add buttons.
      Select Case Icon
         ' Any other value, such as None, leaves the PictureBox image unchanged.
         Case MessageBoxIcon.Information
            PictureBox.Image = SystemIcons.Information.ToBitmap()
         Case MessageBoxIcon.Error
            PictureBox.Image = SystemIcons.Error.ToBitmap()
         Case MessageBoxIcon.Warning
            PictureBox.Image = SystemIcons.Warning.ToBitmap()
         Case MessageBoxIcon.Question
            PictureBox.Image = SystemIcons.Question.ToBitmap()
         Case MessageBoxIcon.Error
            PictureBox.Image = SystemIcons.Error.ToBitmap()
         Case MessageBoxIcon.Warning
            PictureBox.Image = SystemIcons.Warning.ToBitmap()
      End Select

      Dim totalButtonWidth As Integer

      ' Buttons are added in the fixed order Abort, Ok, Yes, No, Retry, Ignore, Cancel, so
      ' AbortRetryIgnore yields Abort, Retry, Ignore and YesNoCancel yields Yes, No, Cancel.
      If Buttons = System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore Then
         Dim Button As New System.Windows.Forms.Button
         Button.Height = 23
         Button.Width = 70
         Button.Text = "Abort"
         Button.DialogResult = DialogResult.Abort
         ButtonLayoutPanel.Controls.Add(Button)

         totalButtonWidth = totalButtonWidth + Button.Width
      End If

      If Buttons = System.Windows.Forms.MessageBoxButtons.OK _
            Or Buttons = System.Windows.Forms.MessageBoxButtons.OKCancel Then
         Dim Button As New System.Windows.Forms.Button
         Button.Height = 23
         Button.Width = 70
         Button.Text = "Ok"
         ' The Ok button has no DialogResult, so this handler decides whether the dialog closes.
         AddHandler Button.Click, AddressOf Ok_Button_Click
         ButtonLayoutPanel.Controls.Add(Button)

         totalButtonWidth = totalButtonWidth + Button.Width
      End If

      If Buttons = System.Windows.Forms.MessageBoxButtons.YesNo _
            Or Buttons = System.Windows.Forms.MessageBoxButtons.YesNoCancel Then
         Dim Button As New System.Windows.Forms.Button
         Button.Height = 23
         Button.Width = 70
         Button.Text = "Yes"
         Button.DialogResult = DialogResult.Yes
         ButtonLayoutPanel.Controls.Add(Button)

         totalButtonWidth = totalButtonWidth + Button.Width
      End If

      If Buttons = System.Windows.Forms.MessageBoxButtons.YesNo _
            Or Buttons = System.Windows.Forms.MessageBoxButtons.YesNoCancel Then
         Dim Button As New System.Windows.Forms.Button
         Button.Height = 23
         Button.Width = 70
         Button.Text = "No"
         Button.DialogResult = DialogResult.No
         ButtonLayoutPanel.Controls.Add(Button)

         totalButtonWidth = totalButtonWidth + Button.Width
      End If

      If Buttons = System.Windows.Forms.MessageBoxButtons.RetryCancel _
            Or Buttons = System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore Then
         Dim Button As New System.Windows.Forms.Button
         Button.Height = 23
         Button.Width = 70
         Button.Text = "Retry"
         Button.DialogResult = DialogResult.Retry
         ButtonLayoutPanel.Controls.Add(Button)

         totalButtonWidth = totalButtonWidth + Button.Width
      End If

      If Buttons = System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore Then
         Dim Button As New System.Windows.Forms.Button
         Button.Height = 23
         Button.Width = 70
         Button.Text = "Ignore"
         Button.DialogResult = DialogResult.Ignore
         ButtonLayoutPanel.Controls.Add(Button)

         totalButtonWidth = totalButtonWidth + Button.Width
      End If

      If Buttons = System.Windows.Forms.MessageBoxButtons.OKCancel _
            Or Buttons = System.Windows.Forms.MessageBoxButtons.RetryCancel _
            Or Buttons = System.Windows.Forms.MessageBoxButtons.YesNoCancel Then
         Dim Button As New System.Windows.Forms.Button
         Button.Height = 23
         Button.Width = 70
         Button.Text = "Cancel"
         Button.DialogResult = DialogResult.Cancel
         ButtonLayoutPanel.Controls.Add(Button)

         totalButtonWidth = totalButtonWidth + Button.Width
      End If

      ' Centers the button panel using its current width; e.g. a form width of 400 and a panel
      ' width of 160 give Left 120.
      ButtonLayoutPanel.Left = CInt((Me.Width - ButtonLayoutPanel.Width) / 2)

      ' Add items to contact box
      For Each LItem As ListViewItem In ContactList.Items
         If LItem.Selected Then
            ContactBox.SelectedIndex = ContactBox.Items.Add(LItem.Text)
         Else
            ContactBox.Items.Add(LItem.Text)
         End If
      Next

   End Sub

   Private Sub Ok_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
      MyTrace(TraceLevel.Info, ContactBox.SelectedIndex.ToString)

      ' With no contact chosen (-1) nothing happens and the dialog stays open; otherwise setting
      ' DialogResult to OK closes a modal form.
      If ContactBox.SelectedIndex = -1 Then
      Else
         Me.DialogResult = DialogResult.OK
      End If
   End Sub
   Private Sub MessageForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
      If e.KeyData = Keys.F12 Then
         ' Pending messages such as repaints are processed first, so the form is fully drawn
         ' before PrintForm captures it.
         Application.DoEvents()
         PrintForm(Me)
         e.Handled = True
      End If
   End Sub

End Class
