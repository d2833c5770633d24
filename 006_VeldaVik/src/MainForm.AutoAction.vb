' Implements the main form's file-list context menu actions, the startup auto-actions, key-file
' email sending, registration, tray minimize and restore, inline editing of contact cells and live
' refresh of the working directory. Most handlers try GlobalLock for 1 ms and return silently if
' another handler holds it, releasing it in Finally only after a successful acquire. A pending
' AutoAction string is polled by AutoActionTimer and dispatched by CheckAutoAction, which clears
' it once handled. ContactLI and ContactSI pass the edited contact cell from the double-click
' handler to the key handler, and the SingleDecrypt flag is consumed by the directory watcher.
' Option Compare Text makes the string =, <> and Select Case comparisons below case-insensitive.
Option Compare Text

Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Net.Mail
Imports System.Runtime.InteropServices

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' handles the contact listview context 'delete' menu item
    ''' </summary>
    Private Sub FileListContextDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListContextDelete.Click

        ' Each failure overwrites this, so the status bar shows only the last error when several
        ' items fail.
        Dim ErrMsg As String = ""
        Dim Item As ListViewItem
        Dim ex As Exception
        Dim ex1 As Exception
        Dim fi As System.IO.FileInfo

        ' Logs the modifier keys captured when the context menu opened; Shift changes how files
        ' are deleted below.
        MyTrace(TraceLevel.Info, "alt=" & FileListContextMenuAlt.ToString & ";shift=" & FileListContextMenuShift.ToString & ";control=" & FileListContextMenuControl.ToString)

        ' A 1 ms wait means a click made while another locked operation runs is dropped without a
        ' message.
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            DisplayStatus("Deleting files && folders...", "working")

            Dim recyclestatus As FileIO.RecycleOption
            Dim wipe As Boolean
            ' Shift, or working inside DecryptPath, deletes permanently and wipes files first;
            ' otherwise wipe keeps its default False and items go to the recycle bin.
            If FileListContextMenuShift Or WorkingPath = DecryptPath Then
                recyclestatus = FileIO.RecycleOption.DeletePermanently
                wipe = True
            Else
                recyclestatus = FileIO.RecycleOption.SendToRecycleBin
            End If

            For Each Item In FileListBox.SelectedItems
                ' Items whose image key starts with ".folder" are deleted as directories, the rest
                ' as files.
                If Item.ImageKey.StartsWith(".folder") Then
                    Try
                        ' OnlyErrorDialogs lets the shell report its own errors but shows no
                        ' progress or confirmation.
                        My.Computer.FileSystem.DeleteDirectory(WorkingPath & "\" & Item.Text, FileIO.UIOption.OnlyErrorDialogs, recyclestatus)
                        ' The item leaves the list only after the delete succeeds, so failed items
                        ' stay visible.
                        Item.Remove()
                    Catch ex
                        ' Strips the working path from the message so the status shows names
                        ' relative to the current folder.
                        ErrMsg = ex.Message.Replace(WorkingPath & "\", "")
                    End Try
                Else
                    Try
                        If wipe Then
                            ' Only files are wiped before deletion; folders removed above are not
                            ' wiped.
                            fi = My.Computer.FileSystem.GetFileInfo(WorkingPath & "\" & Item.Text)
                            WipeFile(fi)
                        End If
                        ' Mono's My.Computer.FileSystem.DeleteFile with these options deletes a folder.
                        FileIO.FileSystem.DeleteFile(WorkingPath & "\" & Item.Text, FileIO.UIOption.OnlyErrorDialogs, recyclestatus)
                        Item.Remove()

                    Catch ex1
                        ErrMsg = ex1.Message.Replace(WorkingPath & "\", "")
                    End Try
                End If
            Next

            ' Resets the captured modifier keys so the next menu use starts without
            ' Shift/Alt/Control.
            FileListContextMenuAlt = False
            FileListContextMenuShift = False
            FileListContextMenuControl = False

            FileListBox.Refresh()
            ' An empty ErrMsg means every selected item was deleted.
            If ErrMsg.Length = 0 Then
                DisplayStatus("Done.", "")
            Else
                DisplayStatus(ErrMsg, "warning")
            End If
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Checks/performs automatic actions at startup
    ''' </summary>
    Public Sub CheckAutoAction()

        ' Receives the contact chosen in ContactSelectBox for the "encrypt" and "encrypt-mail"
        ' cases, which then select it in the list.
        Dim ContactID As String = ""

        MyTrace(TraceLevel.Info, AutoAction)
        ' Nothing pending; this early return leaves SkipConsentPrompt unchanged, unlike the reset
        ' at the end.
        If AutoAction.Length = 0 Then
            Return
        End If

        'special case - no login/password prompt
        If AutoAction <> "addpl" Then

            'if not outlook mode and not logged in...
            If Not OutLookMode AndAlso (PTPHandle = 0 Or PTPPassword.Length = 0) Then

                'disable menu until login (if not a command like -addpl xxxx)
                If Not DoLogin(False) Then
                    'clear action 
                    AutoAction = ""
                    'if not -upload or -add-vault mode
                    If Not VaultMode Then
                        'clear the processing list 
                        ProcessingListBox.Items.Clear()
                        'disable login and password
                        ManageProcessingListButtons(False)
                    End If
                    ' AutoAction is already cleared, so the timer will not retry after a failed
                    ' login; this exit also skips the SkipConsentPrompt reset at the end.
                    Exit Sub

                End If

            End If

            'display consent prompt unless suppressed at the command line or in outlook mode
            If SkipConsentPrompt OrElse OutLookMode OrElse Not My.Settings.OperationConsentPrompt OrElse _
               xMsgBox("Proceed with \b " & AutoAction.ToUpperInvariant.Replace("-", " & ") & "\b0  operation?", _
                       MessageBoxIcon.Question, MessageBoxButtons.OKCancel, _
                       AssemblyTitle(True), _
                       10) = MsgBoxResult.Ok Then

                'select target contact
                If AutoContactID.Length > 0 Then
                    ' Preselects a contact given with the action before the operation runs.
                    AutoSelectContact(AutoContactID)
                End If

                ' Unknown action names match no case and simply get cleared at the end. Because of
                ' Option Compare Text, "ENCRYPT" matches "encrypt".
                Select Case AutoAction

                    ' The sign and encrypt handlers are shared; the menu item passed as sender
                    ' selects the variant, for example plain signing versus signing for mail.
                    Case "sign"

                        'executes operation.
                        Me.ToolStripSign_Click(ToolStripSign, Nothing)

                    ' Same handler as "sign", with the mail variant's menu item as sender.
                    Case "sign-mail"

                        'executes operation.
                        Me.ToolStripSign_Click(ToolStripSignMail, Nothing)

                    ' Plain encryption needs a target, so the user picks one interactively; Cancel
                    ' clears the processing list and disables its buttons instead of running.
                    Case "encrypt"

                        'select target contact
                        If ContactSelectBox("\b Select Target Contact \b0 then click Ok.", _
                                                    ContactListBox, ContactID, _
                                                    MessageBoxIcon.Question, MessageBoxButtons.OKCancel, _
                                                    AssemblyTitle(True), _
                                                    0) = MsgBoxResult.Ok Then

                            'mark target contact in listview with caret
                            AutoSelectContact(ContactID)

                            'executes operation.
                            Me.ToolStripEncrypt_Click(ToolStripEncrypt, Nothing)

                        Else
                            'clear the processing list and disable login and password
                            ProcessingListBox.Items.Clear()
                            ' Same cancel handling as the Else branches of "encrypt-mail" and of
                            ' the rejected consent prompt.
                            ManageProcessingListButtons(False)
                        End If

                    ' Same as "encrypt" but with the mail menu item as sender.
                    Case "encrypt-mail"

                        'select target contact
                        If ContactSelectBox("\b Select Target Contact \b0 then click Ok.", _
                                                    ContactListBox, ContactID, _
                                                    MessageBoxIcon.Question, MessageBoxButtons.OKCancel, _
                                                    AssemblyTitle(True), _
                                                    0) = MsgBoxResult.Ok Then

                            'mark target contact in listview with caret
                            AutoSelectContact(ContactID)

                            'executes operation.
                            Me.ToolStripEncrypt_Click(ToolStripEncryptMail, Nothing)

                        Else
                            'clear the processing list and disable login and password
                            ProcessingListBox.Items.Clear()
                            ' Cancelling the contact pick leaves nothing to process.
                            ManageProcessingListButtons(False)
                        End If

                    ' The self-extracting variants run without a contact prompt.
                    Case "encryptsfx"

                        'executes operation.
                        Me.ToolStripEncrypt_Click(ToolStripEncryptSfx, Nothing)

                    ' Mail variant of the self-extracting encryption, also without a contact
                    ' prompt.
                    Case "encryptsfx-mail"

                        'executes operation.
                        Me.ToolStripEncrypt_Click(ToolStripEncryptSfxMail, Nothing)

                    ' Runs while OutLookMode is still True, then leaves Outlook mode, signals
                    ' Outlook and restores the working path saved in SaveWorkingPathOutlook.
                    Case "encrypt-outlook"

                        'executes operation.
                        Me.ToolStripEncrypt_Click(ToolStripEncryptOutlook, Nothing)

                        'transition back to main mode
                        OutLookMode = False

                        'signal outlook and save openpgp stuff to status
                        Util.SignalOutlook()

                        'restore working directory to data directory type to text to the associated textbox
                        WorkingPath = SaveWorkingPathOutlook
                        ' Redisplays the restored folder so the file list matches WorkingPath
                        ' again.
                        DisplayWorkingDirectory(WorkingPath, False)

                    ' The self-extracting Outlook variant encrypts to the owner's own contact, so
                    ' CurrentContact is set before the handler runs.
                    Case "encrypt-outlook-sfx"
                        'encrypt exe to self
                        CurrentContact = OwnerContact

                        'executes operation.
                        Me.ToolStripEncrypt_Click(ToolStripEncryptSfxOutlook, Nothing)

                        'transition back to main mode
                        OutLookMode = False

                        'signal outlook and save openpgp stuff to status
                        Util.SignalOutlook()

                        'restore working directory to data directory type to text to the associated textbox
                        WorkingPath = SaveWorkingPathOutlook
                        ' Same restore sequence as "encrypt-outlook".
                        DisplayWorkingDirectory(WorkingPath, False)

                    ' Decryption takes no sender; both arguments are Nothing.
                    Case "decrypt"

                        'executes operation.
                        Me.ToolStripDecrypt_Click(Nothing, Nothing)

                    ' Decrypts, then leaves Outlook mode and restores the saved working path like
                    ' the encrypt variants.
                    Case "decrypt-outlook"

                        'executes operation.
                        Me.ToolStripDecrypt_Click(Nothing, Nothing)

                        'transition back to main mode
                        OutLookMode = False

                        'signal outlook and save openpgp stuff to status
                        Util.SignalOutlook()

                        'restore working directory and display to data directory type to text to the associated textbox
                        WorkingPath = SaveWorkingPathOutlook
                        ' Shows the restored working directory in the main form.
                        DisplayWorkingDirectory(WorkingPath, False)

                    ' Unlike the other Outlook cases this one returns its result through
                    ' RemoteAccessObject and releases WaitHandle instead of calling
                    ' Util.SignalOutlook.
                    Case "keyfile-outlook"

                        'executes operation.
                        Me.ToolStripKeyFile_Click(Nothing, Nothing)

                        'transition back to main mode
                        OutLookMode = False

                        'set return error message
                        If RemoteAccessObject.LastErrorCode = 0 Then
                            ' On success the owner's user id is passed back in LastErrorMessage;
                            ' it is set before WaitHandle.Set so the waiting side sees it when
                            ' released.
                            RemoteAccessObject.LastErrorMessage = OwnerContact.UserID
                        End If

                        'release semaphore
                        WaitHandle.Set()

                        'restore working directory and display to data directory type to text to the associated textbox
                        WorkingPath = SaveWorkingPathOutlook
                        DisplayWorkingDirectory(WorkingPath, False)

                    ' AutoActionTargetList holds paths separated by "|"; for example
                    ' "C:\a.txt|C:\docs" adds the file a.txt and recurses into docs. Paths that
                    ' exist as neither file nor folder are skipped silently.
                    Case "addvault"

                        'add files to vault
                        SwitchVault(True, "", True)
                        ' The split yields at least one element, empty if the list is empty, which
                        ' exists as neither file nor folder and is skipped.
                        Dim files() As String = AutoActionTargetList.Split("|"c)
                        Dim i As Integer
                        For i = 0 To files.Length - 1
                            ' Files and folders take separate branches; a folder is handed to
                            ' VaultRecurseFolder along with RemoteShiftKey.
                            If My.Computer.FileSystem.FileExists(files(i)) Then
                                'add file, and optionally delete original
                                If AddFileToVault(Path.GetFileName(files(i)), Path.GetDirectoryName(files(i)), "", True, True) AndAlso RemoteShiftKey Then
                                    ' With RemoteShiftKey set, the original file is wiped and
                                    ' deleted once it has been added to the vault.
                                    WipeFile(My.Computer.FileSystem.GetFileInfo(files(i)))
                                    ' The path rebuilt from directory and name is the original
                                    ' file path; the file is removed only when AddFileToVault
                                    ' reported success.
                                    My.Computer.FileSystem.DeleteFile(Path.GetDirectoryName(files(i)) & "\" & Path.GetFileName(files(i)))
                                End If
                            ElseIf My.Computer.FileSystem.DirectoryExists(files(i)) Then
                                'optionally delete original, once all of its files have been added
                                If VaultRecurseFolder(My.Computer.FileSystem.GetDirectoryInfo(files(i)), RemoteShiftKey) AndAlso RemoteShiftKey Then
                                    ' The whole folder tree is deleted only when
                                    ' VaultRecurseFolder returned True and RemoteShiftKey is set.
                                    My.Computer.FileSystem.DeleteDirectory(My.Computer.FileSystem.GetDirectoryInfo(files(i)).FullName, FileIO.DeleteDirectoryOption.DeleteAllContents)
                                End If
                            End If
                        Next
                        ' Refreshes the vault view once after all targets are processed.
                        DisplayVault(False)

                    ' Switches the vault off and then on again with the first listed path as its
                    ' target.
                    Case "vault"
                        'display vault
                        SwitchVault(False, "", True)
                        ' Split always returns at least one element, so files(0) exists even for
                        ' an empty target list.
                        Dim files() As String = AutoActionTargetList.Split("|"c)
                        SwitchVault(True, files(0), True)

                    ' Hands the whole target list to DecryptPTX unsplit.
                    Case "decryptptx"
                        'decrypt ptx to hidden temp directory & launch in shred after window
                        DecryptPTX(AutoActionTargetList)

                End Select

            Else
                'desired operation rejected - clear the processing list and disable login and password
                ProcessingListBox.Items.Clear()
                ' Reached when the consent prompt was declined.
                ManageProcessingListButtons(False)
            End If

        End If

        ' Every path that reaches here clears AutoAction so the timer stops calling this; "addpl"
        ' skips the block above and arrives here directly.
        AutoAction = ""
        Main.SkipConsentPrompt = False

    End Sub

    ''' <summary>
    ''' mark target contact in listview with caret
    ''' </summary>
    Friend Sub AutoSelectContact(ByVal ContactID As String)

        ' Used both for the contact given with the action and for the one picked in the encrypt
        ' prompt.
        MyTrace(TraceLevel.Info, ContactID)
        ' Clearing first leaves only the match selected, or nothing if none is found.
        ContactListBox.SelectedItems.Clear()
        ' FindItemWithText returns the first item whose text begins with ContactID, so a prefix of
        ' a longer id can match that contact.
        Dim lvi As ListViewItem = ContactListBox.FindItemWithText(ContactID)
        If lvi IsNot Nothing Then
            lvi.Selected = True
            ' Scrolls the list so the selected contact is on screen.
            lvi.EnsureVisible()
        End If

    End Sub

    ''' <summary>
    ''' keep retrying to execute auto operations after login completed.
    ''' </summary>
    Private Sub AutoActionTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoActionTimer.Tick

        ' Disabled during the call because the modal prompts in CheckAutoAction run a message loop
        ' that could otherwise raise another tick and re-enter it.
        AutoActionTimer.Enabled = False
        If AutoAction.Length > 0 Then
            CheckAutoAction()
        End If
        ' Restarted even after the action is cleared; later ticks do nothing until AutoAction is
        ' set again.
        AutoActionTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' handles the file menu key file send option
    ''' </summary>
    Friend Sub FileMenuKeyFileSend_Click(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) Handles FileMenuKeyFileSend.Click, _
                                                                              ToolStripKeyFileMail.Click


        ' Logs the menu use; the key file is built and mailed only after the lock is acquired.
        MyTrace(TraceLevel.Info, "")

        ' Same 1 ms lock attempt as the other handlers; a busy lock drops the click.
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            ' Both conditions are evaluated (Or); either missing handle or empty password raises a
            ' ProgramException that the Catch below shows in the status bar.
            If PTPHandle = 0 Or PTPPassword.Length = 0 Then
                Throw New ProgramException("Not logged in. Key File Send not available.")
            End If

            DisplayStatus("Creating Public Key file...", "working")
            ' The public key file is rebuilt under DataBasePath before it is mailed, so the
            ' attachment is current.
            PTPFunctions.CreatePublicKey(DataBasePath)
            DisplayStatus("Emailing Public Key file...", "working")
            ' A single space is the same recipient value the optional parameter defaults to.
            SendKeyFileEmail(" ")


            DisplayStatus("Done.", "")

        Catch ex As ProgramException

            ' Only ProgramException is handled here; other exceptions propagate after Finally
            ' releases the lock.
            DisplayStatus(ex, "")

        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' used by both file menu send public keyfile option and contact list menu option
    ''' </summary>
    Friend Sub SendKeyFileEmail(Optional ByVal Recipient As String = " ")

        ' Passed empty to ReplaceParms, so only CurrentContact supplies replacement values.
        Dim nvc As New Specialized.NameValueCollection
        MyTrace(TraceLevel.Info, Recipient)
        ' An empty recipient is replaced with the single-space default, so SendEmail never
        ' receives an empty string.
        If Recipient.Length = 0 Then
            Recipient = " "
        End If

        ' The body comes from PTPSignatureKey with parameters filled from CurrentContact; the
        ' attachment is the public key file under DataBasePath.
        SendEmail(Recipient, AssemblyTitle(True) & " Public Key file", ReplaceParms(PTPSignatureKey, CurrentContact, nvc), PublicKeyFilePath(DataBasePath))

    End Sub

    ''' <summary>
    ''' Counterpart of SendKeyFileEmail that mails the common key file, with PTPSignatureCommonKey
    ''' as the body template.
    ''' </summary>
    Friend Sub SendCommonKeyFileEmail(Optional ByVal Recipient As String = " ")

        Dim nvc As New Specialized.NameValueCollection
        MyTrace(TraceLevel.Info, Recipient)
        If Recipient.Length = 0 Then
            Recipient = " "
        End If

        ' Same subject and recipient handling as SendKeyFileEmail, but with the common key file as
        ' attachment.
        SendEmail(Recipient, AssemblyTitle(True) & " Common Key file", ReplaceParms(PTPSignatureCommonKey, CurrentContact, nvc), CommonKeyFilePath(DataBasePath))

    End Sub

    ''' <summary>
    ''' register key 
    ''' </summary>
    Friend Sub HelpMenuRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuRegister.Click

        ' The form is created before the lock check, so a busy lock leaves it unshown.
        Dim RegForm As New RegistrationForm

        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            ' The lock stays held while the modal dialog is open, so other locked handlers are
            ' ignored meanwhile.
            RegForm.ShowDialog()
            DisplayStatus("Done.", "")
            RegForm.Dispose()
            ' On OK the contacts are reloaded, the caption shows the owner's user id and the
            ' contact list is redrawn.
            If RegForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                PTPFunctions.LoadContacts(PTPHandle)
                If OwnerContact IsNot Nothing Then
                    ChangeCaption(OwnerContact.UserID)
                End If
                RefreshContactList(PTPContacts)
            End If

        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' handles window resize. prohibits hiding when systray icon not visible
    ''' </summary>
    Private Sub MainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        ' Logs state, size and location to trace minimize and restore behaviour.
        MyTrace(TraceLevel.Info, "state=" & Me.WindowState.ToString & ",size=" & Me.Size.ToString & ",locn=" & Me.Location.ToString)

        'if minimizing and taskbar hiding enabled, cause form to "disappear".
        'a click on the icon will restore it by raising the NotifyIcon_Click() 'event.
        If My.Settings.MinimizeToTaskBar And Me.WindowState = FormWindowState.Minimized Then
            ' The hidden form is made visible again by NotifyIcon_Click.
            Me.Visible = False
        End If

        'if minimizing and taskbar hiding disabled, change icon to the notify icon
        If Not My.Settings.MinimizeToTaskBar And Me.WindowState = FormWindowState.Minimized Then
            ' When the form stays on the taskbar, its icon switches to the notify icon while
            ' minimized.
            Me.Icon = Me.NotifyIcon.Icon
        End If

        'if restoring, restore ProductIcon
        If Me.WindowState <> FormWindowState.Minimized Then
            ' Remembers the last Normal or Maximized state so a tray click restores the window to
            ' it.
            SavedWindowState = Me.WindowState
            Me.Icon = Main.ProductIcon
        End If

    End Sub

    ''' <summary>
    ''' handles left click of notify system tray indicator
    ''' </summary>
    Public Sub NotifyIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon.Click

        MyTrace(TraceLevel.Info, SavedWindowState.ToString)

        'make form 'reappear'
        Me.Visible = True
        ' Restores the state saved by MainForm_SizeChanged rather than always Normal.
        Me.WindowState = SavedWindowState
        ' Logs the restored state, size and position.
        MyTrace(TraceLevel.Info, WindowState.ToString & "," & FileListSize.ToString & "," & Location.ToString)

    End Sub

    ''' <summary>
    ''' Shared by the four inline edit boxes: losing focus hides the box without saving, so an edit
    ''' is kept only when Enter was pressed.
    ''' </summary>
    Private Sub InputBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailInputBox.LostFocus, _
                                                                                                TagInputBox.LostFocus, _
                                                                                                SDPasswordInputBox.LostFocus, _
                                                                                                UserIdInputBox.LostFocus
        ' The members are reached late-bound through the Object sender.
        sender.enabled = False
        sender.visible = False
    End Sub

    ''' <summary>
    ''' opens the input box of the double-clicked contact cell over it: the user id of a user-created
    ''' contact, the email address, the self-decrypt password or the user tag
    ''' </summary>
    Private Sub ContactListBox_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ContactListBox.MouseDoubleClick
        ' Finds the row and cell under the pointer; a double-click outside any cell exits below.
        Dim Hit As ListViewHitTestInfo = ContactListBox.HitTest(e.Location)
        Dim InputBox As TextBox = Nothing
        Dim Column As Integer

        If Hit.Item Is Nothing OrElse Hit.SubItem Is Nothing Then Exit Sub
        ' Stored in fields so InputBox_KeyUp knows which contact and cell to update.
        ContactLI = Hit.Item
        ContactSI = Hit.SubItem
        ' The cell's position among the item's subitems gives the column, used for the box width.
        Column = ContactLI.SubItems.IndexOf(ContactSI)
        MyTrace(TraceLevel.Info, ContactLI.Text & "," & Column.ToString)
        ' The first cell is the item itself, named by the item.
        Select Case If(Column = 0, ContactLI.Name, ContactSI.Name)
            Case "userid"
                ' User ids are editable only for contacts created by the user; others get no box.
                If GetContact(ContactLI.Text).UserCreated Then InputBox = UserIdInputBox
            Case "email"
                InputBox = EmailInputBox
            Case "sdpassword"
                InputBox = SDPasswordInputBox
            Case "usertag"
                InputBox = TagInputBox
        End Select
        ' Columns without an editor, or non-user-created ids, open nothing.
        If InputBox Is Nothing Then Exit Sub
        ' Coordinates are offset by the list's own position because the box sits in the list's
        ' parent; the width comes from the column header because the bounds of subitem 0 span the
        ' whole row.
        InputBox.SetBounds(ContactListBox.Left + ContactSI.Bounds.Left, ContactListBox.Top + ContactSI.Bounds.Top, ContactListBox.Columns(Column).Width, ContactSI.Bounds.Height)
        If InputBox Is SDPasswordInputBox Then
            ' The cell shows asterisks, so the real password is loaded from the contact.
            InputBox.Text = GetContact(ContactLI.Text).SDPassword
        Else
            ' Other columns start from the cell's displayed text.
            InputBox.Text = ContactSI.Text
        End If
        ' The box stays enabled and visible until Enter or Escape in InputBox_KeyUp, or a focus
        ' loss, hides it.
        InputBox.Enabled = True
        InputBox.Visible = True
        InputBox.BringToFront()
        InputBox.Focus()
        ' Selecting all the text lets typing replace the old value.
        InputBox.SelectAll()
    End Sub

    ''' <summary>
    ''' commits an inline input box to its contact on Enter, cancels it on Escape
    ''' </summary>
    Private Sub InputBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EmailInputBox.KeyUp, _
                                                                                                     TagInputBox.KeyUp, _
                                                                                                     SDPasswordInputBox.KeyUp, _
                                                                                                     UserIdInputBox.KeyUp
        ' The contact is looked up by the row's item text, which holds the user id.
        Dim EditContact As Contact

        If e.KeyCode = Keys.Enter Then
            MyTrace(TraceLevel.Info, ContactLI.Text & "," & sender.Name)
            ' Looked up before the UserID is changed, so the lookup still uses the id the row
            ' currently shows.
            EditContact = GetContact(ContactLI.Text)
            If sender Is UserIdInputBox Then
                EditContact.UserID = sender.Text
                ' Keeps the row's tooltip in step with the new user id.
                ContactLI.ToolTipText = sender.Text
            ElseIf sender Is EmailInputBox Then
                EditContact.EmailAddress = sender.Text
            ElseIf sender Is SDPasswordInputBox Then
                EditContact.SDPassword = sender.Text
            Else
                ' Any sender not matched above is treated as the tag box.
                EditContact.UserTag = sender.Text
            End If
            If sender Is SDPasswordInputBox Then
                ' The cell gets one asterisk per character; for example "abc" is shown as "***".
                ContactSI.Text = New String("*", EditContact.SDPassword.Length)
            Else
                ContactSI.Text = sender.Text
            End If
            ' Stamps the edit time on the contact before saving.
            EditContact.ModifyDate = Now
            ' The settings keep the change, since a reload of the contacts reads them.
            SaveContacts()
        End If
        ' Enter and Escape both close the box, but only Enter saved above; Handled stops the key
        ' from reaching other handlers.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Escape Then
            sender.enabled = False
            sender.visible = False
            ' Returns focus to the contact list after the box is hidden.
            ContactListBox.Focus()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' handles the contact list context 'send key file option
    ''' </summary>
    Private Sub ContactListContextMenuSendKeyFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContactListMenuSendKeyFile.Click

        ' Logs the menu use before trying the lock.
        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            DisplayStatus("Creating Public Key file...", "working")
            ' The public key file is built once and attached to every email in the loop.
            PTPFunctions.CreatePublicKey(DataBasePath)
            DisplayStatus("Emailing Public Key file...", "working")
            For Each item As ListViewItem In ContactListBox.SelectedItems
                ' Empty rows and the owner's own contact are skipped; each other selected contact
                ' gets a separate email at its stored address.
                If item.Text.Length > 0 AndAlso item.Text <> OwnerContact.UserID Then
                    SendKeyFileEmail(GetContact(item.Text).EmailAddress)
                End If
            Next

            ' Redraws the contact list after the emails are sent.
            ContactListBox.Refresh()
            DisplayStatus("Done.", "")

        Catch ex As ProgramException

            ' Only ProgramException is reported in the status bar; other exceptions propagate
            ' after the lock is released.
            DisplayStatus(ex, "")

        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Opens each selected file in its own Notepad process; folders are skipped.
    ''' </summary>
    Private Sub FileListContextMenuNotepad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListContextNotepad.Click

        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            DisplayStatus("Opening file in Notepad...", "working")
            For Each item As ListViewItem In FileListBox.SelectedItems
                If Not item.ImageKey.StartsWith(".folder") Then
                    ' The path is quoted so names with spaces reach Notepad as one argument.
                    Dim Notepad As New ProcessStartInfo("Notepad.exe", """" & WorkingPath & "\" & item.Text & """")
                    Notepad.ErrorDialog = True
                    Notepad.UseShellExecute = False
                    MyTrace(TraceLevel.Verbose, Notepad.Arguments)
                    ' The process is started without waiting for it.
                    Dim NotepadProcess As Process = Process.Start(Notepad)
                End If
            Next
            ' Reports completion once all Notepad processes are started.
            DisplayStatus("Done.", "")

        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Copies the full path of the first selected item as text; it assumes at least one item is
    ''' selected.
    ''' </summary>
    Private Sub FileListContextMenuCopyPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListContextCopyPath.Click

        Dim Item As ListViewItem

        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            ' With no selection this indexing throws, and the lock is still released in Finally.
            Item = FileListBox.SelectedItems(0)
            System.Windows.Forms.Clipboard.Clear()
            ' Avoids a doubled backslash when WorkingPath is a root; for example "C:\" and "a.txt"
            ' give "C:\a.txt".
            If WorkingPath.EndsWith("\") Then
                System.Windows.Forms.Clipboard.SetText(WorkingPath & Item.Text)
            Else
                System.Windows.Forms.Clipboard.SetText(WorkingPath & "\" & Item.Text)
            End If
            DisplayStatus("Done.", "")

        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Puts the selected items on the clipboard as files to be copied.
    ''' </summary>
    Private Sub FileListContextMenuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListContextCopy.Click

        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            DisplayStatus("Copying file(s) to Clipboard...", "working")
            ' Sized to the selection; with nothing selected the array is empty.
            Dim data(FileListBox.SelectedItems.Count - 1) As String
            Dim i As Integer
            For Each item As ListViewItem In FileListBox.SelectedItems
                ' Paths are joined with "\" without the root check used in
                ' FileListContextMenuCopyPath_Click.
                data.SetValue(WorkingPath & "\" & item.Text, i)
                i += 1
            Next
            ' DragDropEffects.Copy marks the clipboard data as a copy; the cut handler passes Move
            ' instead.
            PutFilesOnClipboard(data, DragDropEffects.Copy)
            DisplayStatus("Done.", "")

        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Same as FileListContextMenuCopy_Click but marks the data for a move.
    ''' </summary>
    Private Sub FileListContextMenuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListContextCut.Click

        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try

            DisplayStatus("Cutting file(s) to Clipboard...", "working")
            ' One slot per selected item, filled in selection order.
            Dim data(FileListBox.SelectedItems.Count - 1) As String
            Dim i As Integer
            For Each item As ListViewItem In FileListBox.SelectedItems
                data.SetValue(WorkingPath & "\" & item.Text, i)
                i += 1
            Next
            ' The Move effect is the only difference from the copy handler.
            PutFilesOnClipboard(data, DragDropEffects.Move)
            DisplayStatus("Done.", "")

        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the size and date columns of a changed file current and can open a freshly decrypted
    ''' file.
    ''' </summary>
    Private Sub WorkingDirectoryWatcher_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles WorkingDirectoryWatcher.Changed

        Dim fi As System.IO.FileInfo
        Dim Item As ListViewItem
        Dim AutoOpenProcess As Process
        Dim AutoOpenFile As ProcessStartInfo

        MyTrace(TraceLevel.Info, e.FullPath)

        ' Events for ptptest.txt are ignored.
        If e.Name.Equals("ptptest.txt", StringComparison.InvariantCultureIgnoreCase) Then
            Exit Sub
        End If

        ' Looks the item up by its key, the file name; files not shown in the list are skipped.
        Item = FileListBox.Items.Item(e.Name)
        If Item IsNot Nothing AndAlso Not Item.ImageKey.StartsWith(".folder") Then
            Try

                fi = My.Computer.FileSystem.GetFileInfo(e.FullPath)
                ' Subitem 1 holds the formatted size and subitem 2 the last write time; any
                ' failure reading the file leaves the old values.
                Item.SubItems.Item(1).Text = FormatFileSize(fi.Length, False)
                Item.SubItems.Item(2).Text = fi.LastWriteTime
            Catch
                ' ignore failure
            End Try
            ' Scrolls the changed file into view.
            Item.EnsureVisible()

            ' Auto-open needs a pending single decrypt, a created or changed event, the
            ' AutoOpenDecryptedFile setting, an extension other than .exe, .ptp or .ptpz, and a
            ' name other than MyPublickey.
            If SingleDecrypt AndAlso _
                (e.ChangeType = IO.WatcherChangeTypes.Created Or e.ChangeType = IO.WatcherChangeTypes.Changed) AndAlso _
                My.Settings.AutoOpenDecryptedFile AndAlso _
                Not (Path.GetExtension(e.FullPath).Equals(".exe", StringComparison.InvariantCultureIgnoreCase) OrElse _
                     Path.GetExtension(e.FullPath).Equals(".ptp", StringComparison.InvariantCultureIgnoreCase) OrElse _
                     Path.GetExtension(e.FullPath).Equals(".ptpz", StringComparison.InvariantCultureIgnoreCase)) AndAlso _
                   Not Path.GetFileNameWithoutExtension(e.Name).Equals("MyPublickey", StringComparison.InvariantCultureIgnoreCase) Then

                AutoOpenFile = New ProcessStartInfo(e.FullPath)
                MyTrace(TraceLevel.Verbose, "starting process: " & e.FullPath)
                AutoOpenFile.ErrorDialog = True
                AutoOpenFile.UseShellExecute = True
                ' Cleared before starting so a further event for the same file cannot open it a
                ' second time.
                SingleDecrypt = False
                ' The shell opens the file with its associated program.
                AutoOpenProcess = Process.Start(AutoOpenFile)
            End If
        End If
        ' Cleared on every non-ignored event, so only the first event after a single decrypt can
        ' trigger auto-open.
        SingleDecrypt = False
    End Sub

    Private Sub FileListBox_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles FileListBox.ItemDrag

        ' Sized to the whole selection; ".folderup" items are left out, so trailing slots can stay
        ' Nothing.
        Dim ItemArray(sender.SelectedItems.Count - 1) As ListViewItem
        Dim i As Integer

        ' Items in the drive list cannot be dragged.
        If DriveListDisplayed Then Exit Sub

        ' create an array of all selected items
        For Each Item As ListViewItem In sender.SelectedItems
            ' The parent-folder entry is never part of a drag.
            If Item.ImageKey <> ".folderup" Then
                ItemArray(i) = Item
                i += 1
            End If
        Next

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Records a right-button drag in FileListShift.
            FileListShift = True
        End If

        ' A drag starts only if at least one item other than ".folderup" was selected.
        If i > 0 Then
            ' The items travel under the format name "System.Windows.Forms.ListViewItem()" and
            ' allow both move and copy.
            sender.DoDragDrop(New System.Windows.Forms.DataObject("System.Windows.Forms.ListViewItem()", ItemArray), DragDropEffects.Move Or DragDropEffects.Copy)
        End If

    End Sub

    ''' <summary>
    ''' Shows the full extended status message when the status label is displayed as a link.
    ''' </summary>
    Private Sub StatusArea_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusArea.Click

        ' The label is a link only when an extended message is available to show.
        If CType(sender, ToolStripLabel).IsLink Then
            ' Pipe separators in the message are shown as spaces; for example "a|b" becomes "a b".
            MsgBox(ExtendedStatusMsg.Replace("|", " "), MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, AssemblyTitle(True) & " Extended error message")
        End If

    End Sub

End Class
