Option Compare Text
Imports System.ComponentModel

Public Class LoginForm

#Region " Data Members "
    Dim CancelFlag As Boolean
    ''' <summary>
    ''' Counted in one-second LoginTimer ticks.
    ''' </summary>
    Dim LoginTimeout As Integer
    Dim LoginCountDown As Integer
#End Region
    Private Sub OK_Click( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles OK.Click

        MyTrace(TraceLevel.Info)

        'Stop the idle login form timer.
        StopLoginTimer()

        'Validate the control values before proceeding.
        If ValidateControls() = False Then

            'If validation fails, restart the login timer.
            StartLoginTimer()
            Exit Sub

        End If

        'Report opening the database.
        DisplayStatus("Verifying...", "working")

        'This clears items that may be loaded from a previous login.
        Main.MainForm.ContactListBox.Items.Clear()

        'Let the user know something is happening...
        StartProgressBar()

        'Open the database to verify the password entered.
        Try
            PTPFunctions.OpenDatabaseAndWait( _
            PasswordBox.Text _
            )

            'Repopulate the contact list with all of the available contacts.
            Main.MainForm.RefreshContactList( _
            PTPFunctions.PTPContacts _
            )

            'Report the dialog status result to the calling parent.
            'This is available as LoginForm.DialogResult in the main form.
            DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception

            'Stop the progress bar and report the error to the user.
            StopProgressBar()
            DisplayStatus(ex)

            'Failed to open the database, so re-start login timer.
            StartLoginTimer()

            ' Leaves the dialog open for another try and skips the Close below.
            Exit Sub

        End Try

        'Close the dialog. Only arrives here if the database was opened.
        Me.Close()

    End Sub

    Private Sub Cancel_Click( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles Cancel.Click

        MyTrace(TraceLevel.Info)

        'Report the dialog status result to the calling parent.
        'This is available as LoginForm.DialogResult in the main form.
        DialogResult = System.Windows.Forms.DialogResult.Cancel

        'Close the dialog. User just wants to bail out.
        Me.Close()

    End Sub

    Private Sub LoginForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        MyTrace(TraceLevel.Info)
    End Sub

    Private Sub LoginForm_KeyUp( _
    ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyEventArgs _
    ) Handles Me.KeyUp

        'Reset the login timeout value.
        LoginCountDown = LoginTimeout

        'User asking for on-line help.
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp( _
            Me, _
            HelpPath, _
            HelpNavigator.Topic, _
            Me.Name & ".htm" _
            )
            e.Handled = True
        End If

        'User asking for screen print.
        If e.KeyData = Keys.F12 Then
            ' Finishes pending painting so the print shows the current screen.
            Application.DoEvents()
            PrintForm(Me)
            DisplayStatus("Printing completed...")
            e.Handled = True
        End If

    End Sub

    Private Sub LoginForm_load( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles MyBase.Load

        'This is the common subroutine that is called when any form is loaded.
        'The purpose is to setup all child control tooltips and setup
        'control event handlers for all focus events.

        MyTrace(TraceLevel.Info)

        'Initialize the title and icon.
        Text = AssemblyTitle(True) & " Login"
        ' Needs Main.MainForm to exist before this dialog loads.
        Icon = Main.MainForm.Icon

        'For each focus control, set the tooltip from the control's Tag property.
        Dim OneControl As Control
        ' Only direct children of the form are visited, not the items on the status strip.
        For Each OneControl In Me.Controls
            If IsFocusControl(OneControl) Then
                ToolTip.SetToolTip(OneControl, CStr(OneControl.Tag))
                AddHandler OneControl.GotFocus, AddressOf Control_GotFocus
                AddHandler OneControl.lostFocus, AddressOf Control_LostFocus
            End If
        Next

        'Default the login timeout from the application settings. When the timer
        'times out, the form is closed.
        LoginTimeout = My.Settings.LoginTimeout
        StartLoginTimer()

        'Let the user know what to do.
        DisplayStatus("Enter your password.")

    End Sub

    Private Function IsFocusControl( _
    ByVal Control As Control _
    ) As Boolean

        ' Labels and the StatusStrip fall through and return False, so they get no tooltip or
        ' focus handlers.
        If TypeOf Control Is TextBox Or _
        TypeOf Control Is RadioButton Or _
        TypeOf Control Is CheckBox Or _
        TypeOf Control Is NumericUpDown Or _
        TypeOf Control Is Button Then
            Return True
        Else
        End If

    End Function

    Private Sub StartLoginTimer()
        LoginCountDown = LoginTimeout
        StatusTimer.Text = LoginCountDown.ToString
        StatusTimer.Visible = True
        LoginTimer.Enabled = True
        Application.DoEvents()
    End Sub

    Private Sub StopLoginTimer()
        StatusTimer.Visible = False
        LoginTimer.Enabled = False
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

    Private Sub DisplayStatus( _
    ByVal MsgObj As Object, _
    Optional ByVal ImageKey As String = "" _
    )
        Dim Msg As String
        If TypeOf MsgObj Is System.Exception Then
            Msg = MsgObj.message
            ' An exception shows only its Message but traces its full text, and uses the "warning"
            ' image unless a key was given.
            If ImageKey.Length = 0 Then ImageKey = "warning"
            MyTrace(TraceLevel.Info, MsgObj.ToString)
        Else
            Msg = MsgObj
            MyTrace(TraceLevel.Info, Msg)
        End If
        StatusArea.Text = Msg

        ' An empty key clears the image. Any other key is looked up in the main form's
        ' SmallImageList.
        If ImageKey = "" Then
            StatusArea.Image = Nothing
        Else
            StatusArea.Image = Main.MainForm.SmallImageList.Images(ImageKey)
        End If

        ' Lets the status text repaint before a long call that follows.
        Application.DoEvents()

    End Sub

#Region " Control Focus/Validation Event Handlers "

    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        DisplayStatus(sender.tag)
        ' Buttons keep their colour. Other focus controls are highlighted while they have focus.
        If Not TypeOf sender Is Button Then
            CType(sender, Control).ForeColor = SystemColors.ActiveCaption
        End If
    End Sub

    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, Control).ForeColor = Color.Black
    End Sub

    Private Sub ProgressTimer_Tick( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles ProgressTimer.Tick

        'Progress the progress bar.
        ProgressBar.PerformStep()

        'If we get to the end, restart the progress bar.
        If ProgressBar.Value = ProgressBar.Maximum Then
            ProgressBar.Value = ProgressBar.Minimum
        End If

    End Sub

    Private Sub PasswordBox_Validating( _
    ByVal sender As Object, _
    ByVal e As CancelEventArgs _
    ) Handles PasswordBox.Validating

        'Verify password length.
        If CType(sender, System.Windows.Forms.TextBox).Text.Length < 6 _
        Or CType(sender, System.Windows.Forms.TextBox).Text.Length > 32 Then
            DisplayStatus("Password must be 6 to 32 characters long.", "warning")
            e.Cancel = True
        End If

    End Sub

    Private Function ValidateControls() As Boolean

        'This subroutine handles the validation and error processing of 
        'the user input values for the login form. The TextBox controls have
        'their CausesValidation property setting changed to true. This forces
        'the respective sender controls to validate when control focus changes.
        'The result is typically a Validating event when control focus changes.

        'When the Me.ValidateChildren method is called below, the individual Validating event
        'methods are executed for the control whose CausesValidation is on. If any of these
        'event methods fail, the Me.ValidateChildren will return false, indicating that a 
        'control values have failed validate. All cancelled Validating events
        'should output a message to the StatusArea to let the user know what
        'must be changed in order to avoid validate failure.

        MyTrace(TraceLevel.Info)

        'Handle textbox focus change events.
        Dim OneControl As Control
        ' CausesValidation is switched on only around this check, so ordinary focus moves never
        ' raise Validating. ValidateChildren checks only the box switched on (Mono's Validate checks none), and
        ' both exits set CausesValidation back to False.
        For Each OneControl In Me.Controls
            If TypeOf OneControl Is TextBox Then
                OneControl.CausesValidation = True
                OneControl.Focus()
                If Me.ValidateChildren() = False Then
                    OneControl.CausesValidation = False
                    Return False
                End If
                OneControl.CausesValidation = False
            End If
        Next

        Return True

    End Function

#End Region

    Private Sub LoginTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoginTimer.Tick
        StatusTimer.Text = LoginCountDown.ToString
        Application.DoEvents()
        LoginCountDown -= 1
        ' Shows the count before decrementing, so with LoginTimeout 30 the label reads 30 down to
        ' 1 and the form closes on the 30th one-second tick, about 30 seconds after the last
        ' reset.
        If LoginCountDown = 0 Then
            Close()
        End If
    End Sub

End Class
