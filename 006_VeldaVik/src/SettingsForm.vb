' A settings dialog that copies stored application settings into its check boxes, text boxes and
' numeric fields on load, and writes the edited values back when OK passes a timeout check. On
' load it also limits the email options by license and edition. It hooks focus handlers so that
' each input control's Tag text shows as its tooltip and in the status strip. DisplayStatus is the
' common status path for focus changes, F12 printing and validation messages. The form shares
' state with the rest of the program through SettingsChanged, DecryptToWD and the main form's
' icon, image list and notify icon, and Cancel closes without saving.
Option Compare Text
Option Explicit On
Imports VeldaVik.Util
Public Class SettingsForm

    Private Sub Settings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MyTrace(TraceVerbosity.High, "")
        Me.Icon = Main.MainForm.Icon
        SaveLocationBox.Checked = My.Settings.SaveLocation
        SaveSizeBox.Checked = My.Settings.SaveSize
        SaveWorkingDirectoryBox.Checked = My.Settings.SaveWorkingDirectory
        SaveLastContactBox.Checked = My.Settings.SaveContact
        MinimizeToBarBox.Checked = My.Settings.MinimizeToTaskBar
        EncryptToAsciiBox.Checked = My.Settings.EncryptAscii
        AutoBackupBox.Checked = My.Settings.AutoBackup
        SendKeyDefaultBox.Checked = My.Settings.SendKeyFileDefault
        PassPhraseBox.Text = My.Settings.SigningPassPhrase
        HomeDirectoryBox.Text = My.Settings.HomePath
        ' Putting the caret at the end keeps the tail of a long path visible in the box.
        HomeDirectoryBox.SelectionStart = HomeDirectoryBox.Text.Length
        ' When FullLicense is 1, only the Email and Pro editions load the stored email options.
        ' Other editions get those boxes disabled and unchecked. Any other FullLicense value shows
        ' the stored values unchanged.
        If FullLicense = 1 Then
            If ProductOptionCode = ProductOptionCodes.EmailEdition Or ProductOptionCode = ProductOptionCodes.ProEdition Then
                EmailEnabledBox.Checked = My.Settings.EmailEnabled
                EnableContactLookUpBox.Checked = My.Settings.OutlookContactLookupEnabled
            Else
                EmailEnabledBox.Checked = False
                EmailEnabledBox.Enabled = False
                SendKeyDefaultBox.Enabled = False
                EnableContactLookUpBox.Enabled = False
                ' The stored flag is forced off on load, not on OK. SettingsChanged is raised so
                ' the change counts even if the user then cancels.
                If My.Settings.EmailEnabled Then
                    My.Settings.EmailEnabled = False
                    SettingsChanged = True
                End If
            End If
        Else
            EmailEnabledBox.Checked = My.Settings.EmailEnabled
            EnableContactLookUpBox.Checked = My.Settings.OutlookContactLookupEnabled
        End If
        StartTimeoutBox.Value = My.Settings.ClientStartTimeout
        LoginTimeoutBox.Value = My.Settings.LoginTimeout
        InactivityTimeOutBox.Value = My.Settings.InactivityTimeOut
        AutoOpenBox.Checked = My.Settings.AutoOpenDecryptedFile
        OperationConsentBox.Checked = My.Settings.OperationConsentPrompt
        ShowErrorDialogBox.Checked = My.Settings.ShowErrorDialog
        StartMinimizedBox.Checked = My.Settings.StartMinimized
        StartWithWindowsBox.Checked = My.Settings.StartWithWindows
        DisplayVaultBox.Checked = My.Settings.DisplayVaultOnLogin
        EncryptionMethodBox.Text = My.Settings.EncryptionMethod
        EncryptionExpirationDaysBox.Value = My.Settings.EncryptionExpirationDays
        AlwaysPromptSDPassword.Checked = My.Settings.AlwaysPromptSDPassword
        DecryptToWDBox.Checked = DecryptToWD
        My.User.InitializeWithWindowsUser()
        ' The box still shows the current DecryptToWD value, but it cannot be changed without
        ' admin elevation.
        If Not CanElevateToAdmin() Then
            DecryptToWDBox.Enabled = False
        End If
        ' This walks only the form's direct child controls, so inputs nested inside containers get
        ' no tooltip or focus highlighting.
        For Each Control As Control In Controls
            If IsFocusControl(Control) Then
                ToolTip.SetToolTip(Control, CStr(Control.Tag))
                AddHandler Control.GotFocus, AddressOf Control_GotFocus
                AddHandler Control.LostFocus, AddressOf Control_LostFocus
            End If
        Next
        HeaderLabel.Text = HeaderLabel.Text.Replace("[title]", AssemblyTitle(False))
        SaveLocationBox.Focus()
    End Sub
    ''' <summary>
    ''' Returns True for the listed input types. Any other control falls through to the end of the
    ''' function and gets the default False.
    ''' </summary>
    Private Function IsFocusControl(ByVal Control As Control) As Boolean
        If TypeOf Control Is TextBox Or TypeOf Control Is RadioButton Or TypeOf Control Is CheckBox _
            Or TypeOf Control Is ComboBox Or TypeOf Control Is NumericUpDown _
            Or TypeOf Control Is Button Then
            Return True
        Else
        End If
    End Function
    Private Sub Settings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyTrace(TraceVerbosity.High, "")
    End Sub

    Public Sub DisplayStatus(ByVal Msg As String, Optional ByVal ImageKey As String = "")
        MyTrace(TraceVerbosity.High, Msg)
        StatusArea.Text = Msg
        ' An empty key clears the icon; any other key is looked up in the main form's small image
        ' list.
        If ImageKey = "" Then
            StatusArea.Image = Nothing
        Else
            StatusArea.Image = Main.MainForm.SmallImageList.Images.Item(ImageKey)
        End If
        ' Pumping messages lets the status text repaint before a long step, such as printing,
        ' blocks the UI.
        Application.DoEvents()
    End Sub
    Private Sub Settings_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp(Me, HelpPath(), HelpNavigator.Topic, "Settings.htm")
            e.Handled = True
        End If
        If e.KeyData = Keys.F12 Then
            Application.DoEvents()
            PrintForm(Me)
            DisplayStatus("Printing completed...")
            e.Handled = True
        End If
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        MyTrace(TraceVerbosity.High, "")
        ' Equal values pass. For example, start 30 and login 60 fails, so nothing is saved and the
        ' form stays open with a warning.
        If StartTimeoutBox.Value < LoginTimeoutBox.Value Then
            DisplayStatus("Email Start Timeout must be greater than Login Timeout.", "warning")
            Return
        End If
        My.Settings.SaveLocation = SaveLocationBox.Checked
        My.Settings.SaveSize = SaveSizeBox.Checked
        My.Settings.SaveWorkingDirectory = SaveWorkingDirectoryBox.Checked
        My.Settings.SaveContact = SaveLastContactBox.Checked
        My.Settings.MinimizeToTaskBar = MinimizeToBarBox.Checked
        My.Settings.EncryptAscii = EncryptToAsciiBox.Checked
        My.Settings.EmailEnabled = EmailEnabledBox.Checked
        My.Settings.LoginTimeout = CInt(LoginTimeoutBox.Value)
        My.Settings.ClientStartTimeout = CInt(StartTimeoutBox.Value)
        My.Settings.SendKeyFileDefault = SendKeyDefaultBox.Checked
        My.Settings.OperationConsentPrompt = OperationConsentBox.Checked
        My.Settings.AutoOpenDecryptedFile = AutoOpenBox.Checked
        My.Settings.ShowErrorDialog = ShowErrorDialogBox.Checked
        My.Settings.StartWithWindows = StartWithWindowsBox.Checked
        My.Settings.StartMinimized = StartMinimizedBox.Checked
        My.Settings.HomePath = HomeDirectoryBox.Text
        My.Settings.InactivityTimeOut = CInt(InactivityTimeOutBox.Value)
        My.Settings.DisplayVaultOnLogin = DisplayVaultBox.Checked
        My.Settings.SigningPassPhrase = PassPhraseBox.Text
        My.Settings.AutoBackup = AutoBackupBox.Checked
        My.Settings.EncryptionMethod = EncryptionMethodBox.Text
        My.Settings.OutlookContactLookupEnabled = EnableContactLookUpBox.Checked
        My.Settings.EncryptionExpirationDays = CInt(EncryptionExpirationDaysBox.Value)
        My.Settings.AlwaysPromptSDPassword = AlwaysPromptSDPassword.Checked
        ' DecryptToWD is a shared variable rather than a My.Settings entry, so it takes effect
        ' immediately.
        DecryptToWD = DecryptToWDBox.Checked
        ' The tray icon is shown or hidden at once instead of waiting for a restart.
        Main.MainForm.NotifyIcon.Visible = MinimizeToBarBox.Checked
        ' Other code reads this flag; the form itself never calls My.Settings.Save.
        SettingsChanged = True
        Me.Close()
    End Sub
    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag is read late-bound and shown as help text. Buttons keep their colour, while other
        ' controls get the active caption colour.
        DisplayStatus(sender.tag, "")
        If Not TypeOf sender Is Button Then
            CType(sender, Control).ForeColor = Drawing.SystemColors.ActiveCaption
        End If
    End Sub

    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Every hooked control, buttons included, is reset to black when it loses focus.
        CType(sender, Control).ForeColor = Drawing.Color.Black
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        MyTrace(TraceVerbosity.High, "")
        Me.Close()
    End Sub

    ''' <summary>
    ''' Draws a 2-pixel line in the button shadow colour along the bottom edge of the header label,
    ''' from x 0 to the label's width. The pen and graphics are disposed after each paint.
    ''' </summary>
    Private Sub SettingsForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim MyPen As New Pen(SystemColors.ButtonShadow, 2)
        Dim myGraphics As Graphics = Me.CreateGraphics()
        myGraphics.DrawLine(MyPen, 0, HeaderLabel.Height, HeaderLabel.Width, HeaderLabel.Height)
        MyPen.Dispose()
        myGraphics.Dispose()
    End Sub

    Private Sub HomeDirectoryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HomeDirectoryButton.Click
        MyTrace(TraceVerbosity.High, "")
        ' The browser opens at the current path; only an OK result replaces the text.
        FolderBrowserDialog.SelectedPath = HomeDirectoryBox.Text
        If FolderBrowserDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            HomeDirectoryBox.Text = FolderBrowserDialog.SelectedPath
            HomeDirectoryBox.SelectionStart = HomeDirectoryBox.Text.Length
        End If
    End Sub
End Class
