Option Compare Text

Imports System.ComponentModel
Imports Microsoft.Win32

Public Class RegistrationForm

    Private FocusTag As String
    Private FocusImageKey As String
    Private UpgradeInProgress As Boolean
    Private NoFocus As Boolean = True

    ''' <summary>
    ''' The values of PTPFunctions.RegistrationStatus(); nested here, since a namespace-level name
    ''' would hide that function from its bare callers.
    ''' </summary>
    Private Enum RegistrationStatus
        NotRegistered = 0
        Registered = 1
    End Enum

    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK.Click
        MyTrace(TraceLevel.Info, "")
        If Not ValidateControls() Then Exit Sub

        DisplayStatus("Registering License...", "working")
        StartProgressBar()

        Try
            If FreeButton.Checked Then
                PTPFunctions.RegisterFreeAndWait(UserIdentityBox.Text, PasswordBox.Text)
            ElseIf FullButton.Checked Then
                PTPFunctions.RegisterFullAndWait(UserIdentityBox.Text, PasswordBox.Text, RegistrationCodeBox.Text, SetupCodeBox.Text)
            ElseIf UpgradeButton.Checked Then
                ' The flag spans the blocking call so FormClosing knows to call CancelUpgrade.
                UpgradeInProgress = True
                PTPFunctions.RegisterUpgradeAndWait(UserIdentityBox.Text, PasswordBox.Text, RegistrationCodeBox.Text, SetupCodeBox.Text)
                UpgradeInProgress = False
            Else
                ' This situation occurrs when PTP imports registration data from PTP Player
                UpgradeInProgress = True
                ' This branch runs when no radio button is checked. Form_load leaves all of them
                ' disabled and unchecked when ActiveFreeOps is nonzero.
                PTPFunctions.RegisterUpdateAndWait(RegistrationCodeBox.Text, SetupCodeBox.Text)
                UpgradeInProgress = False
            End If
            ' The codes are written only after the registration call returns without throwing. For
            ' a free license the boxes are disabled, so their current text, possibly empty, is
            ' stored.
            UserRegistryKey.SetValue("RegCode", RegistrationCodeBox.Text, RegistryValueKind.String)
            UserRegistryKey.SetValue("SetupCode", SetupCodeBox.Text, RegistryValueKind.String)
        Catch ex As Exception
            ' On failure the dialog stays open with the exception message shown, so the user can
            ' correct fields and retry.
            StopProgressBar()
            DisplayStatus(ex)
            Exit Sub
        End Try

        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel.Click
        MyTrace(TraceLevel.Info, "")
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub RegistrationForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyTrace(TraceLevel.Info, "")
        ' If we're closing and processing is in progress, cancel it
        If UpgradeInProgress Then
            PTPFunctions.CancelUpgrade()
        End If
    End Sub

    Private Sub Form_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Help
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp(Me, HelpPath(), HelpNavigator.Topic, Me.Name & ".htm")
            e.Handled = True
        End If

        ' Print
        If e.KeyData = Keys.F12 Then
            ' Pending repaints are processed before the form is printed.
            Application.DoEvents()
            PrintForm(Me)
            DisplayStatus("Printing completed...", "ok")
            e.Handled = True
        End If
    End Sub

    Private Sub Form_load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FrmControl As Control
        Dim GBControl As Control
        Dim ActiveFreeOps As Integer
        Dim SpecificFreeOps As Integer
        Dim MaxFreeOps As Integer

        MyTrace(TraceLevel.Info, "")
        Text = AssemblyTitle(True) & " " & Text
        Icon = Main.MainForm.Icon

        ' Set tooltips for controls
        For Each FrmControl In Controls
            If IsFocusControl(FrmControl) Then
                ToolTip.SetToolTip(FrmControl, FrmControl.Tag)
                AddHandler FrmControl.MouseLeave, AddressOf Control_MouseLeave
                AddHandler FrmControl.GotFocus, AddressOf Control_GotFocus
                AddHandler FrmControl.LostFocus, AddressOf Control_LostFocus
            End If

            ' Only one level of nesting is scanned, which reaches the radio buttons inside
            ' LicenseGroupBox.
            For Each GBControl In FrmControl.Controls
                If IsFocusControl(GBControl) Then
                    ToolTip.SetToolTip(GBControl, GBControl.Tag)
                    AddHandler GBControl.MouseLeave, AddressOf Control_MouseLeave
                    AddHandler GBControl.GotFocus, AddressOf Control_GotFocus
                    AddHandler GBControl.LostFocus, AddressOf Control_LostFocus
                End If
            Next
        Next

        ' Set Form Status
        If PTPFunctions.RegistrationStatus() = RegistrationStatus.NotRegistered Then
            FreeButton.Enabled = True
            FullButton.Enabled = True
            UserIdentityBox.Enabled = True
            PasswordBox.Enabled = True
            VerifyPasswordBox.Enabled = True
            OK.Enabled = True

            UserIdentityBox.Text = Environment.UserName
            DisplayStatus("Select License Type and complete the data fields.")

        Else

            PTPFunctions.PTPFreeOpsRemaining(PTPFunctions.PTPHandle, ActiveFreeOps, SpecificFreeOps, MaxFreeOps)
            ' Zero active free operations selects the upgrade path, and only then is the Upgrade
            ' button enabled.
            If ActiveFreeOps = 0 Then
                UpgradeButton.Enabled = True
                UpgradeButton.Checked = True
                UserIdentityBox.Enabled = True
                PasswordBox.Enabled = True
                VerifyPasswordBox.Enabled = True
                OK.Enabled = True

                If Not PTPFunctions.OwnerContact Is Nothing Then UserIdentityBox.Text = PTPFunctions.OwnerContact.UserID
                DisplayStatus("Complete the data fields to upgrade your License.")
            Else
                If Not PTPFunctions.OwnerContact Is Nothing Then UserIdentityBox.Text = PTPFunctions.OwnerContact.UserID
                RegistrationCodeBox.Enabled = True
                SetupCodeBox.Enabled = True
                OK.Enabled = True

                DisplayStatus("You already have a Full License.", "warning")
            End If
        End If
    End Sub

    Private Function IsFocusControl(ByVal Control As Control) As Boolean
        ' Are the controls common inputs.  TextBox and Labels are different control types.
        If TypeOf Control Is TextBox _
        Or TypeOf Control Is RadioButton _
        Or TypeOf Control Is CheckBox _
        Or TypeOf Control Is NumericUpDown _
        Or TypeOf Control Is Button Then
            Return True

        Else
            ' No.
            Return False

        End If
    End Function

    Private Sub StartProgressBar()
        ProgressBar.Value = 0
        ProgressBar.Visible = True
        ProgressTimer.Enabled = True
    End Sub

    Private Sub StopProgressBar()
        ProgressBar.Visible = False
        ProgressTimer.Enabled = False
    End Sub

    Private Sub DisplayStatus(ByVal MsgObj As Object, Optional ByVal ImageKey As String = "")
        Dim Msg As String

        ' Are the messages being sent to the status area the same for all forms
        If TypeOf MsgObj Is Exception Then
            Msg = MsgObj.message
            ' Exceptions always get an icon, defaulting to "warning".
            If ImageKey.Length = 0 Then ImageKey = "warning"
            MyTrace(TraceLevel.Info, MsgObj.ToString)
        Else
            Msg = MsgObj
            MyTrace(TraceLevel.Info, Msg)
        End If

        StatusArea.Text = Msg
        If ImageKey = "" Then
            StatusArea.Image = Nothing
        Else
            StatusArea.Image = Main.MainForm.SmallImageList.Images(ImageKey)
        End If

        ' DoEvents lets the status text and icon repaint before a blocking *AndWait call starts.
        Application.DoEvents()
        ' The message is kept so Control_MouseLeave can restore it after a tooltip overwrites the
        ' status area.
        FocusTag = Msg
        FocusImageKey = ImageKey
    End Sub

    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Display the tooltip of the object which has the focus.
        MyTrace(TraceLevel.Info, sender.tag)
        ' NoFocus starts True, so the first focus event does not replace the status message set in
        ' Form_load.
        If Not NoFocus Then DisplayStatus(sender.tag)
        NoFocus = False
        FocusTag = sender.tag
        FocusImageKey = ""

        ' Don't change the control's ForeColor if it's a Button
        If Not TypeOf sender Is Button Then DirectCast(sender, Control).ForeColor = SystemColors.ActiveCaption
    End Sub

    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Reset the Foreground and Background colors of the object
        DirectCast(sender, Control).ForeColor = Color.Black

    End Sub

    Private Sub ToolTip_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip.Popup
        ' A ToolTip is displayed when the cursor pauses over a control.  This is how it works.  The control gets
        ' a Mouse_Leave() event when the cursor moves off of it, but if the cursor has paused in mouse then the
        ' ToolTip Popup event takes place on top of the control.

        ' The data from the tooltip is saved in .Tag, assessible equally by both events, which is displayed
        'if the other is not in progress.

        ' Finally, the ToolTip pops up on the control with the focus as a Mouse_Enter(). Save the ToolTip Text until
        ' Mouse_Leave() remove the popup.

        '   Only display ToolTip if the ProgressBar is not active

        MyTrace(TraceLevel.Info, e.AssociatedControl.Tag)
        ToolTip.Tag = StatusArea.Text
        ' While the progress timer runs, tooltips leave the status area alone so the "Registering
        ' License..." message stays visible.
        If Not ProgressTimer.Enabled Then DisplayStatus(e.AssociatedControl.Tag)
    End Sub

    Private Sub Control_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        MyTrace(TraceLevel.Info, FocusTag)
        If Not ProgressTimer.Enabled Then DisplayStatus(FocusTag, FocusImageKey)
    End Sub

    Private Sub ProgressTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgressTimer.Tick
        ProgressBar.PerformStep()
        ' With Maximum 11, Step 1 and a 1000 ms interval, the bar climbs 0 to 11 over about 11
        ' seconds. It then snaps back to 0 and loops until StopProgressBar.
        If ProgressBar.Value = ProgressBar.Maximum Then ProgressBar.Value = ProgressBar.Minimum
    End Sub

    Private Sub PasswordBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PasswordBox.Validating
        ' The password must be 6 to 32 characters inclusive, so empty text fails.
        If DirectCast(sender, TextBox).Text.Length < 6 Or DirectCast(sender, TextBox).Text.Length > 32 Then
            DisplayStatus("Password must be 6 to 32 characters long.", "warning")
            e.Cancel = True
        End If
    End Sub

    Private Sub Required_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SetupCodeBox.Validating, RegistrationCodeBox.Validating
        If DirectCast(sender, TextBox).Text.Length = 0 Then
            ' Find the textbox's label.
            Dim Label As Label
            Dim LabelName As String = DirectCast(sender, TextBox).Name & "Label"
            ' The label is found by appending "Label" to the box name, for example "SetupCodeBox"
            ' becomes "SetupCodeBoxLabel". It must be a direct child of the form, so renaming
            ' either control or moving the label into a container breaks this lookup.
            Label = DirectCast(Me.Controls(LabelName), Label)

            DisplayStatus(Label.Text & " is required.", "warning")
            e.Cancel = True
        End If
    End Sub

    Private Function ValidateControls() As Boolean
        Dim Ctrl As Control

        MyTrace(TraceLevel.Info, "")
        ' Each enabled TextBox gets CausesValidation True only while it is being checked, and it
        ' is reset to False on both paths. This keeps tabbing or clicking between fields from
        ' firing the Validating handlers. Checking stops at the first failure, in the order of the
        ' Controls collection, so that failure's message is the one shown.
        For Each Ctrl In Me.Controls
            If TypeOf Ctrl Is TextBox And Ctrl.Enabled Then
                ' Turn validate on only on the control with the focus.  Otherwise, when the user is
                ' moving away from the form, all enabled controls are validated.
                Ctrl.CausesValidation = True
                Ctrl.Focus()
                If Not Me.ValidateChildren() Then
                    Ctrl.CausesValidation = False
                    Return False
                Else
                    Ctrl.CausesValidation = False
                End If
            End If
        Next

        ' Can appear to the user that the form is frozen if the last control with the focus is the
        ' ToolTip of a disabled control.  This forces the focus off of a TextBox.
        OK.Focus()
        Return True
    End Function

    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FreeButton.Click, FullButton.Click, UpgradeButton.Click
        MyTrace(TraceLevel.Info, sender.name)

        If sender Is FreeButton Then
            ' Disabled boxes are skipped by ValidateControls, so free registration needs no codes.
            RegistrationCodeBox.Enabled = False
            SetupCodeBox.Enabled = False
        Else
            RegistrationCodeBox.Enabled = True
            SetupCodeBox.Enabled = True
        End If
    End Sub

    Private Sub UserIdentityBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UserIdentityBox.Validating
        ' The identity must be 8 to 100 characters inclusive. A prefilled Environment.UserName
        ' shorter than 8 fails here.
        If DirectCast(sender, TextBox).Text.Length < 8 Or DirectCast(sender, TextBox).Text.Length > 100 Then
            DisplayStatus("User Identity must be 8 to 100 characters long.", "warning")
            e.Cancel = True
        End If
    End Sub

    Private Sub RegistrationForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim MyPen As New Pen(SystemColors.ButtonShadow, 2)
        Dim G As Graphics = Me.CreateGraphics()

        ' This draws a 2-pixel separator just below the header label, at y equal to its height
        ' (53).
        G.DrawLine(MyPen, 0, HeaderLabel.Height, HeaderLabel.Width, HeaderLabel.Height)
        MyPen.Dispose()
        G.Dispose()
    End Sub

    Private Sub VerifyPasswordBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles VerifyPasswordBox.Validating
        ' Validate a duplicate entry of the PTP User Password.
        If Not String.Equals(DirectCast(sender, TextBox).Text, PasswordBox.Text, StringComparison.Ordinal) Then
            DisplayStatus("Password verification does not match", "warning")
            e.Cancel = True
        End If
    End Sub
End Class
