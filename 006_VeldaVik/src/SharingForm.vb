Option Compare Text
Public Class SharingForm
    Private Sub Settings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Util.MyTrace(TraceLevel.Info, "")

        ' Set the form icon 
        Me.Icon = Main.MainForm.Icon

        ' Set values from My.Settings
        ShareContactsBox.Checked = My.Settings.ShareContacts
        ' Setting Checked raises CheckedChanged, which enables the related fields. Because Sync is
        ' set after Share, if both settings were saved as true, Sync wins and Share is cleared.
        SyncContactsBox.Checked = My.Settings.SyncContacts
        AcceptContactsBox.Checked = My.Settings.AcceptContacts
        SendContactsBox.Checked = My.Settings.SendContacts
        ' Passwords are kept encrypted in the settings. They are decrypted for display here and
        ' encrypted again on Accept.
        SharingPasswordBox.Text = Util.DecryptString(My.Settings.SharingPassword)
        SyncPasswordBox.Text = Util.DecryptString(My.Settings.SyncPassword)
        SyncSystemBox.Text = My.Settings.SyncSystem
        SyncOnStartBox.Checked = My.Settings.SyncOnStart
        PortBox.Text = Format(My.Settings.SyncPort)
        SelectSyncBox.Checked = My.Settings.SyncSelect

        ' Add control event handlers and set tooltips
        Dim Ctrl As Control
        ' Only direct children of the form are visited, so controls placed inside containers would
        ' get no tooltip or focus handling.
        For Each Ctrl In Me.Controls
            If IsFocusControl(Ctrl) Then
                ' Add a tooltip and GotFocus / LostFocus Event Handlers
                Me.ToolTip.SetToolTip(Ctrl, CType(Ctrl.Tag, String))
                AddHandler Ctrl.GotFocus, AddressOf Control_GotFocus
                AddHandler Ctrl.LostFocus, AddressOf Control_LostFocus
            End If
        Next

        ' Set header label with installation title
        HeaderLabel.Text = HeaderLabel.Text.Replace("[title]", Util.AssemblyTitle(False))

        ' Set the focus on the first text control
        ShareContactsBox.Focus()

    End Sub
    Private Function IsFocusControl(ByVal Control As Control) As Boolean
        ' Return true for controls that we want to show tooltips and provide status
        If TypeOf Control Is TextBox Or _
            TypeOf Control Is RadioButton Or _
            TypeOf Control Is CheckBox Or _
            TypeOf Control Is NumericUpDown Or _
            TypeOf Control Is Button Then Return True

        Return False
    End Function

    Private Sub Settings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Util.MyTrace(TraceLevel.Info, "")

    End Sub

    Public Sub DisplayStatus(ByVal Msg As String, Optional ByVal ImageKey As String = "")

        Util.MyTrace(TraceLevel.Info, Msg)

        ' Display status message
        StatusArea.Text = Msg
        ' An empty key clears any earlier status image.
        If ImageKey = "" Then
            StatusArea.Image = Nothing
        Else
            ' Images indexed by integer or by string. The string is the Key property 
            ' of the imagelist item and is assigned by the designer to the file name. 
            ' An Item without a key is added from the runtime code. We use the key.
            StatusArea.Image = Main.MainForm.SmallImageList.Images(ImageKey)
        End If
        ' Repaint the status bar right away, even when called from inside a longer handler.
        Application.DoEvents()

    End Sub

    Private Sub Settings_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        ' Handle Help requests
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp(Me, Util.HelpPath(), HelpNavigator.Topic, "sharing_settings.htm")
            e.Handled = True
        End If

        ' Handle print screen request
        If e.KeyData = Keys.F12 Then
            ' Let pending repaints finish before the form is printed.
            Application.DoEvents()
            Util.PrintForm(Me)
            DisplayStatus("Printing completed...")
            e.Handled = True
        End If

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        Util.MyTrace(TraceLevel.Info, "")

        ' Validate controls with causing validation property set to true and focus method called
        If Not ValidateControls() Then Exit Sub

        ' Set My.Settings from the form
        My.Settings.ShareContacts = ShareContactsBox.Checked
        My.Settings.SyncContacts = SyncContactsBox.Checked
        My.Settings.AcceptContacts = AcceptContactsBox.Checked
        My.Settings.SendContacts = SendContactsBox.Checked
        My.Settings.SharingPassword = Util.EncryptString(SharingPasswordBox.Text)
        My.Settings.SyncPassword = Util.EncryptString(SyncPasswordBox.Text)
        My.Settings.SyncSystem = SyncSystemBox.Text
        My.Settings.SyncOnStart = SyncOnStartBox.Checked
        ' Validation has already limited the text to 1 to 32767, so the conversion fits in an
        ' Integer.
        My.Settings.SyncPort = CInt(Val(PortBox.Text))
        My.Settings.SyncSelect = SelectSyncBox.Checked

        ' Indicate that settings have been changed
        Main.SettingsChanged = True

        ' Close this form
        Me.Close()

    End Sub

    Private Function ValidateControls() As Boolean

        Util.MyTrace(TraceLevel.Info, "")

        ' For each text box on this form, set the CausesValidation property to true and call the Focus() 
        ' method to trigger the Control.Validating() event. If the control is invalid, exit immediately 
        ' with a false result.
        Dim Ctrl As Control
        ' All text boxes are created with CausesValidation off, so typing and clicking never
        ' trigger validation. It is turned on only here, one box at a time, so each Validating
        ' handler runs only on Accept.
        For Each Ctrl In Me.Controls
            If TypeOf Ctrl Is TextBox Then
                Ctrl.CausesValidation = True
                Ctrl.Focus()
                If Not Me.ValidateChildren Then
                    Ctrl.CausesValidation = False
                    ' Turn validation off again before leaving, so the invalid box does not fire
                    ' Validating on later focus changes.
                    Return False
                End If
                Ctrl.CausesValidation = False
            End If
        Next

        ' Controls are valid
        Return True

    End Function

    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Display the tag property as the status message
        DisplayStatus(sender.tag)

        ' Manage the forecolor
        If TypeOf sender Is Button Then
            ' Nothing to do
        Else
            CType(sender, Control).ForeColor = SystemColors.ActiveCaption
        End If

    End Sub

    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Manage the forecolor
        CType(sender, Control).ForeColor = Color.Black

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click

        Util.MyTrace(TraceLevel.Info, "")

        ' Close this form
        Me.Close()

    End Sub

    Private Sub SettingsForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' Draw a line to separate the header from the body of the form
        Dim Pen As New Pen(SystemColors.ButtonShadow, 2)
        Dim Graphics As Graphics
        Graphics = Me.CreateGraphics
        Graphics.DrawLine(Pen, 0, HeaderLabel.Height, HeaderLabel.Width, HeaderLabel.Height)
        Pen.Dispose()
        Graphics.Dispose()

    End Sub

    Private Sub ShareContactsBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShareContactsBox.CheckedChanged
        If sender.checked Then
            SharingPasswordBox.Enabled = True
            AcceptContactsBox.Enabled = True
            PortBox.Enabled = True
            ' Sharing and sync cannot both be on. Clearing the other box runs its handler, which
            ' disables its fields. The port box stays enabled because this box is checked.
            SyncContactsBox.Checked = False
        Else
            SharingPasswordBox.Enabled = False
            AcceptContactsBox.Enabled = False
            ' Both modes use the port box, so it is disabled only when neither is checked.
            If Not SyncContactsBox.Checked Then PortBox.Enabled = False
        End If
    End Sub
    Private Sub SyncContactsBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyncContactsBox.CheckedChanged
        If sender.checked Then
            SyncPasswordBox.Enabled = True
            SyncSystemBox.Enabled = True
            SendContactsBox.Enabled = True
            SyncOnStartBox.Enabled = True
            SelectSyncBox.Enabled = True
            PortBox.Enabled = True
            ShareContactsBox.Checked = False
        Else
            SyncPasswordBox.Enabled = False
            SyncSystemBox.Enabled = False
            SyncOnStartBox.Enabled = False
            SelectSyncBox.Enabled = False
            If Not ShareContactsBox.Checked Then PortBox.Enabled = False
            SendContactsBox.Enabled = False
        End If
    End Sub
    Private Sub SyncSystemBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SyncSystemBox.Validating
        Util.MyTrace(TraceLevel.Info, "")
        ' A system name is required only when sync is on.
        If SyncContactsBox.Checked And sender.Text.Length = 0 Then
            DisplayStatus("System name or IP address required.", "warning")
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' This runs whenever Accept is pressed, even if both sharing and sync are off, so an empty or
    ''' bad port still blocks saving.
    ''' </summary>
    Private Sub PortBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PortBox.Validating
        Util.MyTrace(TraceLevel.Info, "")
        If Not IsNumeric(sender.text) Then
            DisplayStatus("Must be numeric", "warning")
            e.Cancel = True
        End If
        ' Val returns 0 for text with no leading number, so this check also runs on non-numeric
        ' text, and its message replaces the one above. The accepted range is 1 to 32767.
        If Val(sender.text) < 1 Or Val(sender.text) > 32767 Then
            DisplayStatus("Port value out of range", "warning")
            e.Cancel = True
        End If
    End Sub

End Class
