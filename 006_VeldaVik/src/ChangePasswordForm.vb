' Lets the user set a new database password. The OK path first runs each text box's Validating
' handler, which requires 6 to 32 characters. It then shows a working status with a cycling
' progress bar and blocks in PTPFunctions.ChangePasswordAndWait, closing the form if no exception
' comes back. A failure stops the bar and shows the exception message with a warning icon, leaving
' the form open for another try. Each top-level control's Tag serves as both its tooltip and the
' status text shown while it has focus.
Option Compare Text
Option Explicit On
Imports System.ComponentModel
Public Class ChangePasswordForm
    ''' <summary>
    ''' Set True only when the form is closed through the Cancel button; the OK path leaves it
    ''' False.
    ''' </summary>
    Private CancelFlag As Boolean

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Util.MyTrace(Util.TraceSeverity.Detail, "")
        If Not ValidateControls() Then Return
        '------------------------------------------------------------------------
        '----Make sure all operations are allowed to allow the password change---
        '------------------------------------------------------------------------
        DisplayStatus("Verifying...", "working")
        StartProgressBar()
        Try
            ' Blocks until the change finishes. Any exception leaves the form open with the
            ' message in the status area, so the Close below runs only on success.
            PTPFunctions.ChangePasswordAndWait(PasswordBox.Text)
        Catch ex As Exception
            StopProgressBar()
            DisplayStatus(ex)
            Return
        End Try
        '------------------------------------------------------------------------
        'If the above function failed, the user will be notified, so don't tell
        'them it was changed
        '------------------------------------------------------------------------
        '--High-level code closes everything on PasswordChanged event
        Close()
    End Sub
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Util.MyTrace(Util.TraceSeverity.Detail, "")
        CancelFlag = True
        Close()
    End Sub
    Private Sub ChangePasswordForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp(Me, Util.HelpPath, HelpNavigator.Topic, "Changing_Your_Password.htm")
            e.Handled = True
        End If
        If e.KeyData = Keys.F12 Then
            ' Pending window messages are processed first so the form is fully drawn when
            ' Util.PrintForm runs.
            Application.DoEvents()
            Util.PrintForm(Me)
            DisplayStatus("Printing completed...", "ok")
            e.Handled = True
        End If
    End Sub
    Private Sub ChangePasswordForm_load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Util.MyTrace(Util.TraceSeverity.Detail, "")
        Icon = Main.MainForm.Icon
        ' The header text stores line breaks as the two characters backslash and n, which are
        ' turned into real CRLF pairs here.
        HeaderLabel.Text = HeaderLabel.Text.Replace("\n", vbCrLf)
        ' Only the form's direct children get tooltips and focus handlers; controls nested inside
        ' containers are not visited.
        For Each c As Control In Controls
            ToolTip.SetToolTip(c, CStr(c.Tag))
            AddHandler c.GotFocus, AddressOf Control_GotFocus
            AddHandler c.LostFocus, AddressOf Control_LostFocus
        Next
        DisplayStatus("Enter your new database password.")
    End Sub
    Private Sub StartProgressBar()
        ProgressBar.Value = 0
        ProgressBar.Visible = True
        ProgressTimer.Enabled = True
    End Sub
    Private Sub StopProgressBar()
        ProgressBar.Visible = False
        ProgressTimer.Enabled = False
    End Sub
    ''' <summary>
    ''' Exceptions show their Message and default to the warning icon, while the trace gets the full
    ''' ToString. Any other object is shown via CStr, and an empty ImageKey clears the icon.
    ''' </summary>
    Private Sub DisplayStatus(ByVal MsgObj As Object, Optional ByVal ImageKey As String = "")
        Dim msg As String
        If TypeOf (MsgObj) Is Exception Then
            msg = CType(MsgObj.message, String)
            If ImageKey.Length = 0 Then ImageKey = "warning"
            Util.MyTrace(Util.TraceSeverity.Detail, MsgObj.ToString)
        Else
            msg = CStr(MsgObj)
            Util.MyTrace(Util.TraceSeverity.Detail, msg)
        End If
        StatusArea.Text = msg
        If ImageKey = "" Then
            StatusArea.Image = Nothing
        Else
            StatusArea.Image = Main.MainForm.SmallImageList.Images(ImageKey)
        End If
        ' Repaints the status right away, which matters when a blocking call such as
        ' ChangePasswordAndWait follows.
        Application.DoEvents()
    End Sub
    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The focused control's Tag becomes the status text. Buttons keep their colour, while
        ' other controls are highlighted until Control_LostFocus resets them to black.
        DisplayStatus(sender.tag)
        If Not TypeOf sender Is Button Then
            CType(sender, Control).ForeColor = SystemColors.ActiveCaption
        End If
    End Sub
    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, Control).ForeColor = Color.Black
    End Sub
    '-------------------------
    'Progress bar routines
    '-------------------------
    Private Sub ProgressTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgressTimer.Tick
        ProgressBar.PerformStep()
        ' Wrapping back to Minimum makes the bar loop for as long as the timer runs, acting as a
        ' busy indicator rather than a measure of progress.
        If ProgressBar.Value = ProgressBar.Maximum Then ProgressBar.Value = ProgressBar.Minimum
    End Sub
    Private Sub PasswordBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PasswordBox.Validating
        ' Length limits are inclusive: 5 characters fails, 6 and 32 pass, and 33 fails. Cancelling
        ' keeps focus in the box and shows the warning.
        If CType(sender, TextBox).Text.Length < 6 Or CType(sender, TextBox).Text.Length > 32 Then
            DisplayStatus("Password must be 6 to 32 characters long.", "warning")
            e.Cancel = True
        End If
    End Sub
    Private Function ValidateControls() As Boolean
        Util.MyTrace(Util.TraceSeverity.Detail, "")
        ' Each text box in turn gets CausesValidation switched on and is focused before
        ' ValidateChildren runs. The flag is switched off again whether validation passes or
        ' fails, and the first failure returns False at once.
        For Each c As Control In Controls
            If TypeOf c Is TextBox Then
                c.CausesValidation = True
                c.Focus()
                If Not ValidateChildren() Then
                    c.CausesValidation = False
                    Return False
                End If
                c.CausesValidation = False
            End If
        Next
        Return True
    End Function
End Class
