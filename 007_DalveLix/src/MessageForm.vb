Public Class MessageForm

    ''' <summary>
    ''' Builds a MessageBox-like dialog with the text, a system icon and the buttons for the chosen
    ''' MessageBoxButtons, each carrying its DialogResult. An empty Title falls back to the assembly
    ''' title.
    ''' </summary>
    Public Sub New(
        ByVal [Message] As String,
        Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.Asterisk,
        Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK,
        Optional ByVal Title As String = "",
        Optional WidthBoost As Integer = 0)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Util.MyTrace(TraceLevel.Info, [Message] & "(" & Icon.ToString & "," & Buttons.ToString & ")")

        ' Add any initialization after the InitializeComponent() call.

        If Title.Length = 0 Then
            Me.Text = Util.AssemblyTitle(True)
        Else
            Me.Text = Title
        End If
        ' Message is inserted into the RTF as is, so only CRLF becomes a paragraph break. A lone
        ' LF is not converted, and backslashes or braces are read as RTF. fs17 is in half-points,
        ' 8.5 pt.
        Me.MessageBox.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\deflang1033{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}}\viewkind4\uc1\pard\f0\fs17 " + [Message].Replace(vbCrLf, " \par ") + "}"
        Dim preferred As Integer = Me.MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height
        ' The box only grows, never shrinks. Example: height 65 and preferred 95 add 30 to the
        ' form and move the button panel down 30. The line control follows through its bottom
        ' anchor, but the panel has no anchor and is moved here.
        If preferred > Me.MessageBox.Height Then
            Dim heightDifference = Me.MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height - Me.MessageBox.Height
            Me.Height += heightDifference
            Me.ButtonLayoutPanel.Top += heightDifference
            Me.MessageBox.Height = Me.MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Height
        End If
        Dim widePrefererd As Integer = Me.MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width
        ' WordWrap is off, so the preferred width is the longest line. WidthBoost applies only
        ' when this branch runs. Example: width 200, preferred 260 and boost 10 grow the form by
        ' 70 and make the box 270.
        If widePrefererd > Me.MessageBox.Width Then
            Dim widthDifference = Me.MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width - Me.MessageBox.Width
            Me.Width += widthDifference + WidthBoost
            Me.MessageBox.Width = Me.MessageBox.GetPreferredSize(System.Drawing.Size.Empty).Width + WidthBoost
        End If
        ' Asterisk shares its value with Information, Stop with Error and Exclamation with
        ' Warning, so the default shows the information icon and the Stop and Exclamation cases
        ' are matched earlier. None leaves the picture empty.
        Select Case Icon
            Case MessageBoxIcon.Information
                Me.PictureBox.Image = System.Drawing.SystemIcons.Information.ToBitmap
            Case MessageBoxIcon.Error
                Me.PictureBox.Image = System.Drawing.SystemIcons.Error.ToBitmap
            Case MessageBoxIcon.Warning
                Me.PictureBox.Image = System.Drawing.SystemIcons.Warning.ToBitmap
            Case MessageBoxIcon.Question
                Me.PictureBox.Image = System.Drawing.SystemIcons.Question.ToBitmap
            Case MessageBoxIcon.Stop
                Me.PictureBox.Image = System.Drawing.SystemIcons.Error.ToBitmap
            Case MessageBoxIcon.Exclamation
                Me.PictureBox.Image = System.Drawing.SystemIcons.Warning.ToBitmap
        End Select


        ' The order of these blocks is the left-to-right button order, since the panel adds a
        ' column per button. AbortRetryIgnore gives Abort, Retry, Ignore, and YesNoCancel gives
        ' Yes, No, Cancel.
        If Buttons = MessageBoxButtons.AbortRetryIgnore Then
            Dim Button As New System.Windows.Forms.Button
            Dim marginLeft As Integer
            ' Set up any properties you want on the button
            Button.Height = 23
            Button.Width = 70
            Button.Text = "Abort"      ' Reset this value as appropriate
            Button.DialogResult = DialogResult.Abort   ' Or other DialogResult

            ' Set up any EventHandlers you need
            AddHandler Button.Click, AddressOf Button_Click

            Me.ButtonLayoutPanel.Controls.Add(Button)

            marginLeft += Button.Width
        End If

        If Buttons = MessageBoxButtons.OK Or Buttons = MessageBoxButtons.OKCancel Then
            Dim Button As New System.Windows.Forms.Button
            Dim marginLeft As Integer

            ' Set up any properties you want on the button
            Button.Height = 23
            Button.Width = 70
            Button.Text = "Ok"      ' Reset this value as appropriate
            Button.DialogResult = DialogResult.OK   ' Or other DialogResult

            ' Set up any EventHandlers you need
            AddHandler Button.Click, AddressOf Button_Click
            Me.ButtonLayoutPanel.Controls.Add(Button)
            marginLeft += Button.Width
        End If
        If Buttons = MessageBoxButtons.YesNo Or Buttons = MessageBoxButtons.YesNoCancel Then
            Dim Button As New System.Windows.Forms.Button
            Dim marginLeft As Integer
            ' Set up any properties you want on the button
            Button.Height = 23
            Button.Width = 70
            Button.Text = "Yes"      ' Reset this value as appropriate
            Button.DialogResult = DialogResult.Yes   ' Or other DialogResult

            ' Set up any EventHandlers you need
            AddHandler Button.Click, AddressOf Button_Click
            Me.ButtonLayoutPanel.Controls.Add(Button)
            marginLeft += Button.Width
        End If
        If Buttons = MessageBoxButtons.YesNo Or Buttons = MessageBoxButtons.YesNoCancel Then
            Dim Button As New System.Windows.Forms.Button
            Dim marginLeft As Integer
            ' Set up any properties you want on the button
            Button.Height = 23
            Button.Width = 70
            Button.Text = "No"      ' Reset this value as appropriate
            Button.DialogResult = DialogResult.No  ' Or other DialogResult

            ' Set up any EventHandlers you need
            AddHandler Button.Click, AddressOf Button_Click
            Me.ButtonLayoutPanel.Controls.Add(Button)
            marginLeft += Button.Width
        End If
        If Buttons = MessageBoxButtons.RetryCancel Or Buttons = MessageBoxButtons.AbortRetryIgnore Then
            Dim Button As New System.Windows.Forms.Button
            Dim marginLeft As Integer
            ' Set up any properties you want on the button
            Button.Height = 23
            Button.Width = 70
            Button.Text = "Retry"      ' Reset this value as appropriate
            Button.DialogResult = DialogResult.Retry   ' Or other DialogResult

            ' Set up any EventHandlers you need
            AddHandler Button.Click, AddressOf Button_Click
            Me.ButtonLayoutPanel.Controls.Add(Button)
            marginLeft += Button.Width
        End If

        If Buttons = MessageBoxButtons.AbortRetryIgnore Then
            Dim Button As New System.Windows.Forms.Button
            Dim marginLeft As Integer

            ' Set up any properties you want on the button
            Button.Height = 23
            Button.Width = 70
            Button.Text = "Ignore"      ' Reset this value as appropriate
            Button.DialogResult = DialogResult.Ignore  ' Or other DialogResult

            ' Set up any EventHandlers you need
            AddHandler Button.Click, AddressOf Button_Click
            Me.ButtonLayoutPanel.Controls.Add(Button)
            marginLeft += Button.Width
        End If
        If Buttons = MessageBoxButtons.OKCancel Or Buttons = MessageBoxButtons.RetryCancel Or Buttons = MessageBoxButtons.YesNoCancel Then
            Dim Button As New System.Windows.Forms.Button
            Dim marginLeft As Integer
            ' Set up any properties you want on the button
            Button.Height = 23
            Button.Width = 70
            Button.Text = "Cancel"      ' Reset this value as appropriate
            Button.DialogResult = DialogResult.Cancel  ' Or other DialogResult

            ' Set up any EventHandlers you need
            AddHandler Button.Click, AddressOf Button_Click
            Me.ButtonLayoutPanel.Controls.Add(Button)
            marginLeft += Button.Width
        End If
        ' This runs after all buttons are added, because the auto-sized panel widens with each
        ' one. It centres on the outer form width.
        Me.ButtonLayoutPanel.Left = CInt((Me.Width - Me.ButtonLayoutPanel.Width) / 2)
    End Sub

    ''' <summary>
    ''' Every generated button closes the form through this handler.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Private Sub MessageForm_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp

    End Sub

    Private Sub MessageForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.BringToFront()

    End Sub
End Class
