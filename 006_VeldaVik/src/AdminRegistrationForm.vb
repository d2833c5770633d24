' Collects an administrator identity, password, registration code and setup code, and submits them
' for licence registration once every enabled text box passes its Validating handler. While the
' registration call runs, a looping progress bar animates. The form closes when the call returns,
' or shows the exception message and stays open if it throws. A single status area shows either
' the latest status message or the Tag text of the focused or hovered control. FocusTag and
' FocusImageKey remember what to restore when the mouse leaves a control. Option Compare Text
' makes "=" string comparisons case-insensitive.
Option Compare Text

Imports System.ComponentModel

Public Class AdminRegistrationForm
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Text and icon key that Control_MouseLeave restores to the status area after a tooltip has
    ''' replaced it.
    ''' </summary>
    Private FocusTag As String
    Private FocusImageKey As String
    ''' <summary>
    ''' True until the first GotFocus, so the automatic focus on load does not overwrite the
    ''' instruction message set in Form_load.
    ''' </summary>
    Private NoFocus As Boolean = True

#Region " Event handlers "

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        MyTrace(TraceLevels.Debug, "")

        ' ValidateControls has already posted a warning and focused the failing box, so nothing is
        ' submitted.
        If Not ValidateControls() Then Exit Sub

        DisplayStatus("Registering License...", "working")
        ' An enabled ProgressTimer also stops tooltip and mouse-leave handlers from replacing the
        ' "Registering" status.
        StartProgressBar()
        Try
            PTPFunctions.RegisterAdminAndWait(UserIdentityBox.Text, PasswordBox.Text, _
                                              RegistrationCodeBox.Text, SetupCodeBox.Text)

        Catch ex As Exception
            ' On failure the exception text is shown with the default warning icon, and the form
            ' stays open so the user can correct the fields.
            StopProgressBar()
            DisplayStatus(ex)
            Exit Sub
        End Try
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        MyTrace(TraceLevels.Debug, "")
        Me.Close()
    End Sub

    Private Sub RegistrationForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        MyTrace(TraceLevels.Debug, "")
    End Sub

    Private Sub Form_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyData = Keys.F1 Then
            ' Opens the help topic named after the form's Name with ".htm" appended.
            Help.ShowHelp(Me, HelpPath(), HelpNavigator.Topic, Me.Name & ".htm")
            e.Handled = True
        End If
        If e.KeyData = Keys.F12 Then
            ' Lets pending repaints finish before the form is printed.
            Application.DoEvents()
            PrintForm(Me)
            DisplayStatus("Printing completed...", "ok")
            e.Handled = True
        End If
    End Sub

    Private Sub Form_load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Control As Control, ChildControl As Control

        MyTrace(TraceLevels.Debug, "")
        Text = AssemblyTitle(True) & " " & Text
        Me.Icon = Main.MainForm.Icon

        ' Only direct children of a qualifying control are examined, so inputs inside a container
        ' that is not itself a focus control get no tooltip or status handlers.
        For Each Control In Controls
            If IsFocusControl(Control) Then
                ToolTip.SetToolTip(Control, Control.Tag)
                AddHandler Control.MouseLeave, AddressOf Control_MouseLeave
                AddHandler Control.GotFocus, AddressOf Control_GotFocus
                AddHandler Control.LostFocus, AddressOf Control_LostFocus
                For Each ChildControl In Control.Controls
                    If IsFocusControl(ChildControl) Then
                        ToolTip.SetToolTip(ChildControl, ChildControl.Tag)
                        AddHandler ChildControl.MouseLeave, AddressOf Control_MouseLeave
                        AddHandler ChildControl.GotFocus, AddressOf Control_GotFocus
                        AddHandler ChildControl.LostFocus, AddressOf Control_LostFocus
                    End If
                Next
            End If
        Next
        DisplayStatus("Complete the data fields to register Administrator License.")
    End Sub

#End Region

    ''' <summary>
    ''' Qualifying types are TextBox, RadioButton, CheckBox, NumericUpDown and Button; their Tag
    ''' text serves as tooltip and status help.
    ''' </summary>
    Private Function IsFocusControl(ByVal Control As Control) As Boolean
        If TypeOf Control Is TextBox Or _
           TypeOf Control Is RadioButton Or _
           TypeOf Control Is CheckBox Or _
           TypeOf Control Is NumericUpDown Or _
           TypeOf Control Is Button Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Status Utilities"
    Private Sub StartProgressBar()
        ' Restarting at zero gives a fresh animation each submit; ProgressTimer_Tick then advances
        ' it.
        ProgressBar.Value = 0
        ProgressBar.Visible = True
        ProgressTimer.Enabled = True
    End Sub

    Private Sub StopProgressBar()
        ProgressBar.Visible = False
        ProgressTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' An Exception shows its Message, defaults to the "warning" image and traces its full
    ''' ToString. Any other object is used as the string directly. An empty key clears the image.
    ''' </summary>
    Private Sub DisplayStatus(ByVal MsgObj As Object, _
                                      Optional ByVal ImageKey As String = "")
        Dim Msg As String

        If TypeOf MsgObj Is System.Exception Then
            Msg = MsgObj.message
            If ImageKey.Length = 0 Then ImageKey = "warning"
            MyTrace(TraceLevels.Debug, MsgObj.ToString())
        Else
            Msg = MsgObj
            MyTrace(TraceLevels.Debug, Msg)
        End If

        StatusArea.Text = Msg
        If ImageKey = "" Then
            StatusArea.Image = Nothing
        Else
            StatusArea.Image = Main.MainForm.SmallImageList.Images.Item(ImageKey)
        End If

        'Forces an immediate repaint, even if we are in a loop!
        Application.DoEvents()

        'keep track of this message so it doesn't get overwritten...
        FocusTag = Msg
        FocusImageKey = ImageKey
    End Sub
#End Region

#Region "Event Handlers supporting Status"
    ''' <summary>
    ''' After the first focus, this shows the control's Tag. FocusTag then becomes that Tag with no
    ''' image, even when the display was skipped.
    ''' </summary>
    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        MyTrace(TraceLevels.Debug, sender.tag)
        If Not NoFocus Then
            DisplayStatus(sender.tag)
        End If
        NoFocus = False

        FocusTag = sender.tag
        FocusImageKey = ""

        ' Highlights input controls while focused; Control_LostFocus resets them to black.
        If Not TypeOf sender Is Button Then CType(sender, Control).ForeColor = SystemColors.ActiveCaption

    End Sub

    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, Control).ForeColor = Color.Black
    End Sub

    Private Sub ToolTip_Popup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip.Popup
        MyTrace(TraceLevels.Debug, e.AssociatedControl.Tag)
        ToolTip.Tag = StatusArea.Text
        ' The tooltip text also goes to the status area, unless a registration is in progress.
        If Not ProgressTimer.Enabled Then
            DisplayStatus(e.AssociatedControl.Tag)
        End If
    End Sub

    Private Sub Control_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        MyTrace(TraceLevels.Debug, FocusTag)

        If Not ProgressTimer.Enabled Then
            DisplayStatus(FocusTag, FocusImageKey)
        End If

    End Sub

    Private Sub ProgressTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressTimer.Tick
        ProgressBar.PerformStep()
        ' Wraps to the minimum so the bar cycles for as long as the call runs rather than stopping
        ' at full.
        If ProgressBar.Value = ProgressBar.Maximum Then ProgressBar.Value = ProgressBar.Minimum
    End Sub

#End Region

#Region "Validating Controls"
    Private Sub PasswordBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PasswordBox.Validating
        ' Length must be from 6 to 32 inclusive; setting Cancel keeps focus in the box.
        If CType(sender, TextBox).Text.Length < 6 Or CType(sender, TextBox).Text.Length > 32 Then
            DisplayStatus("Password must be 6 to 32 characters long.", "warning")
            e.Cancel = True
        End If
    End Sub

    Private Sub Required_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RegistrationCodeBox.Validating, _
                                                                                                                     SetupCodeBox.Validating
        If CType(sender, TextBox).Text.Length = 0 Then
            Dim Msg As String, Label As Label
            ' Finds the caption by naming convention, e.g. SetupCodeBox uses SetupCodeBoxLabel,
            ' which must be a direct child of the form.
            Msg = CType(sender, TextBox).Name & "Label"
            Label = Me.Controls.Item(Msg)
            DisplayStatus(Label.Text & " is required.", "warning")
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Turns on CausesValidation for one enabled top-level TextBox at a time, in Controls
    ''' collection order, then focuses it and validates. It stops at the first failure, so only that
    ''' box's message shows and focus stays there. Each box's flag is turned off again afterwards.
    ''' </summary>
    Private Function ValidateControls() As Boolean
        Dim Control As Control

        MyTrace(TraceLevels.Debug, "")
        'This method is better suited to applications, but for now will do!

        For Each Control In Me.Controls
            If TypeOf Control Is TextBox And Control.Enabled Then
                Control.CausesValidation = True
                Control.Focus()
                If Not Me.ValidateChildren() Then
                    Control.CausesValidation = False
                    Return False
                End If
                Control.CausesValidation = False
            End If
        Next
        ' All boxes passed, so focus leaves the last validated box for OK.
        OK.Focus()
        Return True
    End Function

    Private Sub UserIdentityBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UserIdentityBox.Validating
        ' Length must be from 6 to 100 inclusive.
        If CType(sender, TextBox).Text.Length < 6 Or CType(sender, TextBox).Text.Length > 100 Then
            DisplayStatus("User Identity must be 6 to 100 characters long.", "warning")
            e.Cancel = True
        End If
    End Sub
#End Region

    Private Sub RegistrationForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim pen As New Pen(SystemColors.ButtonShadow, 2)
        Dim g As System.Drawing.Graphics = Me.CreateGraphics
        ' Draws a 2-pixel shadow-coloured line along the bottom edge of HeaderLabel, from x = 0 to
        ' the label's width.
        g.DrawLine(pen, 0, Me.HeaderLabel.Height, Me.HeaderLabel.Width, Me.HeaderLabel.Height)
        pen.Dispose()
        g.Dispose()
    End Sub

    Private Sub VerifyPasswordBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles VerifyPasswordBox.Validating
        ' Ordinal comparison keeps the match case-sensitive despite Option Compare Text.
        If Not String.Equals(CType(sender, TextBox).Text, PasswordBox.Text, StringComparison.Ordinal) Then
            DisplayStatus("Password verification does not match", "warning")
            e.Cancel = True
        End If
    End Sub
End Class
