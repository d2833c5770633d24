' Handles the main form's processing-list drag and drop, its toolbar sizing, signing and key-file
' actions, and the context menus of the processing, file and contact lists. Every handler that
' does work first tries to take GlobalLock for 1 ms and gives up quietly (or cancels the menu) if
' another action holds it, so user actions never run at the same time. Behaviour branches on
' shared form state: VaultMode and PTPzListMode pick what the processing list holds, PTPHandle and
' PTPPassword tell whether a user is logged in, and FileListShift carries a move request from the
' file list into DragEnter and is cleared after a drop. Option Compare Text makes the = and <>
' string tests below case-insensitive, so ".TXT" matches ".txt"; StartsWith calls are not
' affected.
Option Compare Text

Imports VeldaVik.Util
Imports VeldaVik.PTPFunctions
Imports RemotingProxy
Imports VeldaVik.Main
Imports System.Security.Cryptography
Imports System.IO
Imports System.Collections.Specialized

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Form Elements "

#End Region

#Region " Processing List "

    '  Processing List Event Handlers and Methods

    Private Sub ProcessingListBox_DragDrop _
        (ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ProcessingListBox.DragDrop

        ' Dropped items come from another ListView: Text holds the file or folder name and Tag
        ' holds its parent folder, so each full path is Tag + "\" + Text.
        Dim Dir As DirectoryInfo
        Dim DroppedItems() As ListViewItem = CType(e.Data.GetData("System.Windows.Forms.ListViewItem()"), ListViewItem())
        Dim PLItem As ListViewItem
        Dim Cut As Boolean
        Dim File As FileInfo
        Dim FileError As Boolean

        MyTrace(TraceLevel.Info, "")
        ' A 1 ms wait means a drop made while another action holds the lock is ignored, not
        ' queued.
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If
        Try
            DisplayStatus("Processing files && folders...", "working")
            ' In vault mode the items are added to the vault and then shown with DisplayVault;
            ' otherwise they go onto the processing list, and a move is only recorded through the
            ' Cut flag.
            If VaultMode Then
                For Each PLItem In DroppedItems
                    ' Folder rows are recognised by an image key starting with ".folder"; this
                    ' test is case-sensitive, unlike the extension tests.
                    If PLItem.ImageKey.StartsWith(".folder") Then
                        Dir = My.Computer.FileSystem.GetDirectoryInfo(PLItem.Tag + "\" + PLItem.Text)
                        ' On a move, each added file is wiped and deleted, and the source folder
                        ' is deleted once all of its files have been added.
                        If VaultRecurseFolder(Dir, e.Effect = DragDropEffects.Move) AndAlso e.Effect = DragDropEffects.Move Then
                            My.Computer.FileSystem.DeleteDirectory _
                                (Dir.FullName, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        End If
                    Else
                        ' Each file is added to the vault first; it is wiped and deleted from disk
                        ' only when the add succeeded and the drop was a move.
                        If AddFileToVault _
                                (PLItem.Text,
                                 CStr(PLItem.Tag),
                                 "", True, True) Then
                            If e.Effect = DragDropEffects.Move Then
                                File = My.Computer.FileSystem.GetFileInfo(PLItem.Tag + "\" + PLItem.Text)
                                Util.WipeFile(File)
                                My.Computer.FileSystem.DeleteFile(PLItem.Tag + "\" + PLItem.Text)
                            End If
                        Else
                            ' A failed add only sets FileError, so the remaining items are still
                            ' processed and the error is reported once at the end.
                            FileError = True
                        End If
                    End If
                    ' Each source row is deselected whether or not its add succeeded.
                    PLItem.Selected = False
                Next
                DisplayVault(FileError)
            Else
                ' Here a move does not delete anything; Cut is handed to RecurseFolder and
                ' AddFileToProcessingList for every dropped item.
                If e.Effect = DragDropEffects.Move Then
                    Cut = True
                End If
                For Each PLItem In DroppedItems
                    If PLItem.ImageKey.StartsWith(".folder") Then
                        Dir = My.Computer.FileSystem.GetDirectoryInfo(PLItem.Tag + "\" + PLItem.Text)
                        RecurseFolder(Dir, Cut)
                    Else
                        If Not AddFileToProcessingList _
                                (PLItem.Text,
                                CStr(PLItem.Tag),
                                Cut) _
                            Then
                            FileError = True
                        End If
                    End If
                    PLItem.Selected = False
                Next
                ManageProcessingListButtons(FileError)
            End If
            ' The pending move request is consumed by this drop, so the next drag falls back to
            ' Copy unless Ctrl is held. The line is skipped if an exception escapes, because it is
            ' not in the Finally block.
            FileListShift = False
        Finally
            ' Exit Sub inside a Try still runs Finally, so the mutex is released only on paths
            ' where WaitOne succeeded.
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Private Sub ProcessingListBox_DragEnter _
        (ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ProcessingListBox.DragEnter

        ' Only ListViewItem arrays from the application's own lists are accepted; any other data,
        ' such as Explorer file drops, gets None.
        If e.Data.GetDataPresent("System.Windows.Forms.ListViewItem()") Then
            ' KeyState bit 8 is the Ctrl key (Mono passes 0; its ModifierKeys tell), so Ctrl or a
            ' pending FileListShift asks for Move. Move is granted only if the source allows it;
            ' otherwise Copy, otherwise nothing.
            If ((e.KeyState And 8) = 8 Or (ModifierKeys And Keys.Control) = Keys.Control Or FileListShift) _
                And ((e.AllowedEffect And DragDropEffects.Move) = DragDropEffects.Move) Then
                e.Effect = DragDropEffects.Move
            ElseIf (e.AllowedEffect And DragDropEffects.Copy) = DragDropEffects.Copy Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub ProcessingListBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ProcessingListBox.SizeChanged

        ResizeToolStripSpacer()

    End Sub

    ''' <summary>
    ''' Sizes the spacer so the right-aligned toolbar items line up with the right edge of the
    ''' processing list, and shrinks it when the strip would overflow.
    ''' </summary>
    Private Sub ResizeToolStripSpacer()

        Dim llength As Integer
        Dim rLength As Integer
        Dim TotalLength As Integer
        Dim StripItem As ToolStripItem

        ' Left items count whether or not they are visible, unless tagged "inactive"; right items
        ' count only when visible, and the spacer itself is left out.
        For Each StripItem In ToolStrip.Items
            If StripItem.Alignment = ToolStripItemAlignment.Left _
            AndAlso StripItem.Tag <> "inactive" Then
                llength += StripItem.Width
            End If
            If StripItem.Visible _
            AndAlso StripItem.Alignment = ToolStripItemAlignment.Right _
            AndAlso StripItem.Name <> "ToolStripSpacer" Then
                rLength += StripItem.Width
            End If
        Next
        ' Example: strip 600, list 500, left 200, right 100 gives spacer 400 and total 700 > 600,
        ' so the spacer becomes 600-200-100-5 = 295 and the final separator shows. With a list of
        ' 300 the spacer is 200, the total is 500, and the separator is hidden.
        ToolStripSpacer.Width = ProcessingListBox.Width - rLength
        TotalLength = llength + rLength + ToolStripSpacer.Width
        If TotalLength > ToolStrip.Width Then
            ToolStripSpacer.Width = ToolStrip.Width - llength - rLength - 5
            ToolStripFinalSeparator.Visible = True
        Else
            ToolStripFinalSeparator.Visible = False
        End If

    End Sub

    Friend Sub ToolStripKeyFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ToolStripKeyFile.Click, FileMenuKeyFile.Click

        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If
        Try
            ' Or does not short-circuit, so PTPPassword.Length is read even when PTPHandle is 0.
            ' PTPPassword must therefore never be Nothing here.
            If PTPHandle = 0 Or (PTPPassword.Length = 0) Then
                Throw New ProgramException("Not logged in. Key File not available.")
            End If
            DisplayStatus("Creating Public Key file...", "working")
            If Not CLIMode Then
                StartProgressBar("Creating Public Key File", "keyfile")
            End If
            ' The progress bar is opened only when a window exists (not CLIMode), and the
            ' working-directory listing is refreshed afterwards so the new key file shows up.
            CreatePublicKey("")
            If Not CLIMode Then
                DisplayWorkingDirectory(WorkingPath, False)
            End If
            StopProgressBar()
            DisplayStatus("Done.", "")
        Catch ex As ProgramException
            StopProgressBar()
            DisplayStatus(ex, "")
            If OutLookMode Then
                ' In Outlook mode the failure is also recorded on the remote access object, so the
                ' remote caller can see that the key file was not created.
                RemoteAccessObject.LastErrorCode = 1
            End If
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Private Sub ProcessingListContextMenu_KeyDown _
        (ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ProcessingListContextMenu.KeyDown

        'Context Menu Opened by Menu Key (Shift+F10) goes directly to KeyDown event
        ProcessingListContextMenuAlt = e.Alt
        ProcessingListContextMenuShift = e.Shift
        ProcessingListContextMenuControl = e.Control

    End Sub

    Private Sub ProcessingListContextMenu_KeyUp _
        (ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ProcessingListContextMenu.KeyUp

        ' KeyUp stores the new modifier state, so releasing Alt, Shift or Ctrl clears its flag
        ' while the menu stays open.
        ProcessingListContextMenuAlt = e.Alt
        ProcessingListContextMenuShift = e.Shift
        ProcessingListContextMenuControl = e.Control

    End Sub

    Private Sub ProcessingListContextMenu_Opening _
        (ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles ProcessingListContextMenu.Opening

        Dim ContextItem As ToolStripItem
        Dim PLItem As ListViewItem

        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then
            e.Cancel = True
            Exit Sub
        End If
        Try
            ' Every entry is hidden and disabled first; the code below turns on only the entries
            ' that fit the current mode and selection, so none carry over from an earlier opening.
            For Each ContextItem In ProcessingListContextMenu.Items
                ContextItem.Enabled = False
                ContextItem.Visible = False
            Next

            If ProcessingListBox.SelectedItems.Count = 0 Then
                If VaultMode Then
                    ProcessingListContextNew.Enabled = True
                    ProcessingListContextNew.Visible = True
                    ' The "New" submenu is built the first time it is needed and reused after
                    ' that.
                    If Not ProcessingListContextNew.HasDropDownItems Then
                        LoadProcessingListNewMenu()
                    End If
                Else
                    ' Outside vault mode an empty selection offers nothing, so the menu is not
                    ' shown.
                    e.Cancel = True
                End If
                ' Exit Sub runs the Finally block, so the lock is still released.
                Exit Sub
            End If

            If VaultMode Then
                ProcessingListContextRemove.Enabled = True
                ProcessingListContextRemove.Visible = True
                ProcessingListContextDecrypt.Enabled = True
                ProcessingListContextDecrypt.Visible = True
                ToolStripSeparatorPLRemove.Visible = True
                ' Notepad and Rename are offered only for a single selected file, not a folder.
                ' Open and Open Tracked are added only when it is not a .txt file; the separator
                ' shows either way.
                If ProcessingListBox.SelectedItems.Count = 1 Then
                    PLItem = ProcessingListBox.SelectedItems(0)
                    If Not PLItem.ImageKey.StartsWith(".folder") Then
                        ProcessingListContextNotepad.Enabled = True
                        ProcessingListContextNotepad.Visible = True
                        ProcessingListContextRename.Enabled = True
                        ProcessingListContextRename.Visible = True
                        If Path.GetExtension(PLItem.Text) <> ".txt" Then
                            ProcessingListContextOpen.Enabled = True
                            ProcessingListContextOpen.Visible = True
                            ProcessingListContextOpenTracked.Enabled = True
                            ProcessingListContextOpenTracked.Visible = True
                            ' The value GetFileIcon returns picks an image from the list's
                            ' SmallImageList, so each Open entry shows the icon of the file type
                            ' it will open.
                            ProcessingListContextOpen.Image = _
                                ProcessingListBox.SmallImageList.Images(GetFileIcon _
                                    (PLItem.Text,
                                     ProcessingListBox, False, False, False))
                            ProcessingListContextOpenTracked.Image = _
                                ProcessingListBox.SmallImageList.Images(GetFileIcon _
                                    (PLItem.Text, ProcessingListBox, False, False, False))
                        End If
                        ToolStripSeparatorPLOpen.Visible = True
                    End If
                End If
            Else
                If ProcessingListBox.SelectedItems.Count = 1 Then
                    PLItem = ProcessingListBox.SelectedItems(0)
                    ' Open Container is offered only for a single selected .ptpz file (any letter
                    ' case, because of Option Compare Text).
                    If Path.GetExtension(PLItem.Text) = ".ptpz" Then
                        ProcessingListContextOpenContainer.Enabled = True
                        ProcessingListContextOpenContainer.Visible = True
                        ProcessingListContextOpenContainer.Image = _
                            ProcessingListBox.SmallImageList.Images(GetFileIcon _
                                (PLItem.Text,
                                 ProcessingListBox, False, False, False))
                    End If
                End If
                ' Decrypt applies only when the list is showing the contents of a container
                ' (PTPzListMode).
                If PTPzListMode AndAlso ProcessingListBox.SelectedItems.Count <> 0 Then
                    ProcessingListContextDecrypt.Enabled = True
                    ProcessingListContextDecrypt.Visible = True
                End If
            End If
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Private Sub ToolStripClearProcessing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ToolStripClearProcessing.Click

        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If
        Try
            ProcessingListBox.Items.Clear()
            ' Leaving container-list mode restores the label text, font and background colour
            ' saved in SaveLabel, SaveFont and SaveBGColor.
            If PTPzListMode Then
                ProcessingLabel.Text = SaveLabel
                ProcessingLabel.Font = SaveFont
                ProcessingListBox.BackColor = SaveBGColor
                PTPzListMode = False
            End If
            ManageProcessingListButtons(False)
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Private Sub SettingsMenuChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles SettingsMenuChangePassword.Click

        Dim ChangePasswordF As New ChangePasswordForm

        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If
        Try
            ' The dialog is modal, and a form shown with ShowDialog is not disposed on close,
            ' hence the explicit Dispose.
            ChangePasswordF.ShowDialog()
            ChangePasswordF.Dispose()
            ' Contacts are reloaded and the list redrawn whatever the dialog result.
            PTPFunctions.LoadContacts(PTPHandle)
            RefreshContactList(PTPContacts)
            DisplayStatus("Done!", "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Friend Sub ToolStripSign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ToolStripSign.Click, ToolStripSignMail.Click

        Dim EncryptedFile As String = ""
        Dim File As String = ""
        ' The mail branch passes this single-space Receiver to SendEmail unchanged.
        Dim Receiver As String = " "
        Dim FileList As New Collection
        Dim Parms As New NameValueCollection

        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If
        Try
            If PTPHandle = 0 Or (PTPPassword.Length = 0) Then
                Throw New ProgramException("Not logged in. Signing not available.")
            End If
            If ProcessingListBox.Items.Count = 0 Then
                Throw New ProgramException("No files on Processging List...")
            End If
            ' With FullLicense 0 the RemainingOperations counter limits use. At zero the purchase
            ' form opens without blocking (windowed mode only), and the exception, created with
            ' code 1, stops signing.
            If FullLicense = 0 And RemainingOperations < 1 Then
                If Not CLIMode Then
                    Dim PurchaseF As Object = New PurchaseForm
                    PurchaseF.Show()
                End If
                Throw New ProgramException("No Signings remain in Demonstration.", 1)
            End If
            If (Not TestDirectoryAccess(WorkingPath)) Then
                Throw New ProgramException("Target directory access denied...")
            End If
            StartProgressBar("", "")
            ' Which control raised the click picks the branch: the mail button signs into
            ' DataBasePath and emails the results, while the other writes each signed file into
            ' WorkingPath.
            If ReferenceEquals(sender, ToolStripSignMail) Then
                For Each Item As ListViewItem In ProcessingListBox.Items
                    ' Processing-list rows keep their source folder in ToolTipText, not Tag.
                    File = Item.ToolTipText & "\" & Item.Text
                    DisplayStatus("Signing " & Item.Text & "...", "encrypt")
                    EncryptedFile = SignFileAndWait(File, CStr(DataBasePath))
                    ' Collection is 1-based, so FileList.Item(1) below is the first signed file.
                    ' Only that file fills the FILEPATH and FILENAME parameters of the signature
                    ' text, although all of them are passed to SendEmail.
                    FileList.Add _
                        (EncryptedFile, Nothing, Nothing, Nothing)
                    ' The ButtonFace background marks rows already signed, so after a failure
                    ' part-way through the user can see which files were done.
                    Item.BackColor = SystemColors.ButtonFace
                Next
                DisplayStatus("Emailing Signed file(s)...", "working")
                Parms.Add("FILEPATH", CStr(FileList.Item(1)))
                Parms.Add("FILENAME", IO.Path.GetFileName(CStr(FileList.Item(1))))
                SendEmail _
                    (Receiver, AssemblyTitle(True) & " Encrypted data file",
                     ReplaceParms(PTPSignature, CurrentContact, Parms), FileList)
            Else
                For Each Item As ListViewItem In ProcessingListBox.Items
                    File = Item.ToolTipText & "\" & Item.Text
                    DisplayStatus("Signing " & Item.Text & "...", "encrypt")

                    ' Output name example: "report.docx" becomes WorkingPath\report.ptp, so two
                    ' sources that share a base name map to the same target.
                    EncryptedFile = WorkingPath & "\" & IO.Path.GetFileNameWithoutExtension(Item.Text) & ".ptp"
                    ' The overwrite prompt appears only in interactive use; in CLI or Outlook mode
                    ' an existing target is passed to SignFileAndWait without asking.
                    If (Not CLIMode And Not OutLookMode) AndAlso _
                        My.Computer.FileSystem.FileExists(EncryptedFile) Then
                        If MsgBox("Target file already exists. Overwrite?", _
                               MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, _
                               AssemblyTitle(True)) = MsgBoxResult.No Then
                            ' Answering No aborts the whole batch. Files signed earlier stay
                            ' signed, and the list is not cleared, because the jump goes straight
                            ' to the Catch.
                            Throw New StatusException("Signing cancelled.")
                        End If
                    End If
                    SignFileAndWait(File, CStr(WorkingPath))
                    Item.BackColor = SystemColors.ButtonFace
                Next
            End If
            ' One operation is charged per click, not per file: signing three files with
            ' RemainingOperations 1 leaves it at 0.
            RemainingOperations -= 1
            If FullLicense = 0 Then
                ChangeCaption(OwnerContact.UserID)
            End If
            ' Source cleanup and clearing the list happen only after every file was signed without
            ' an exception.
            DeleteFilesAfterEncrypt()
            ProcessingListBox.Items.Clear()
            If Not CLIMode Then
                ManageProcessingListButtons(False)
            End If
            DisplayStatus("Signing complete.", "")
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            StopProgressBar()
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

#End Region

#Region " File List "

    '  File Menu Event Handlers and Methods

    Private Sub FileListContextMenu_KeyDown _
        (ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FileListContextMenu.KeyDown

        ' Same modifier tracking as on the processing-list menu, stored in the FileList flags.
        FileListContextMenuAlt = e.Alt
        FileListContextMenuShift = e.Shift
        FileListContextMenuControl = e.Control

    End Sub

    Private Sub FileListContextMenu_KeyUp _
        (ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FileListContextMenu.KeyUp

        FileListContextMenuAlt = e.Alt
        FileListContextMenuShift = e.Shift
        FileListContextMenuControl = e.Control

    End Sub

    Private Sub FileListContextMenu_Opening _
        (ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles FileListContextMenu.Opening

        Dim ContextItem As ToolStripItem
        Dim FileItem As ListViewItem

        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then
            e.Cancel = True
            Exit Sub
        End If
        Try
            ' No menu while the drive list is showing, and none when nothing is selected and the
            ' clipboard holds no file list.
            If DriveListDisplayed Then
                e.Cancel = True
                Exit Sub
            End If

            ' And does not short-circuit, so the clipboard is queried even when items are
            ' selected.
            If FileListBox.SelectedItems.Count = 0 And Not Clipboard.ContainsFileDropList Then
                e.Cancel = True
                Exit Sub
            End If
            For Each ContextItem In FileListContextMenu.Items
                ContextItem.Enabled = False
                ContextItem.Visible = False
            Next
            ' With no selection only Paste is offered; Exit Sub still releases the lock in
            ' Finally.
            If FileListBox.SelectedItems.Count = 0 And Clipboard.ContainsFileDropList Then
                FileListContextPaste.Visible = True
                FileListContextPaste.Enabled = True
                Exit Sub
            End If

            ' Add to vault (only if the vault is enabled) and Add to processing list (outside
            ' vault mode only) need a logged-in user.
            If Not (PTPHandle = 0 Or PTPPassword.Length = 0) Then
                If VaultEnabled Then
                    FileListContextVaultAdd.Enabled = True
                    FileListContextVaultAdd.Visible = True
                End If
                If Not VaultMode Then
                    FileListContextAdd.Enabled = True
                    FileListContextAdd.Visible = True
                End If
                ToolStripSeparatorAdd.Visible = True
            End If

            ' Copy, Cut and Delete start enabled for any selection; a single selected folder later
            ' loses Copy and Cut but keeps Delete.
            FileListContextCopy.Enabled = True
            FileListContextCopy.Visible = True
            FileListContextCut.Enabled = True
            FileListContextCut.Visible = True
            FileListContextDelete.Enabled = True
            FileListContextDelete.Visible = True

            ' The single-file entries (Notepad, Open for non-.txt files, Copy Path) mirror the
            ' processing-list rules.
            If FileListBox.SelectedItems.Count = 1 Then
                FileItem = FileListBox.SelectedItems(0)
                If Not FileItem.ImageKey.StartsWith(".folder") Then
                    FileListContextNotepad.Enabled = True
                    FileListContextNotepad.Visible = True
                    If Path.GetExtension(FileItem.Text) <> ".txt" Then
                        FileListContextOpen.Enabled = True
                        FileListContextOpen.Visible = True
                        FileListContextOpen.Image = _
                            FileListBox.SmallImageList.Images(GetFileIcon(FileItem.Text, FileListBox, False, False, False))
                    End If
                    FileListContextCopyPath.Enabled = True
                    FileListContextCopyPath.Visible = True
                    ToolStripSeparatorNotepad.Visible = True
                Else    'Is folder
                    FileListContextCopy.Enabled = False
                    FileListContextCopy.Visible = False
                    FileListContextCut.Enabled = False
                    FileListContextCut.Visible = False
                End If
            End If
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

#End Region

#Region " Contact List "

    '  Contact List Event Handlers and Methods

    Private Sub ContactListContextMenu_Opening _
        (ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles ContactListContextMenu.Opening

        MyTrace(TraceLevel.Info, "")

        ' An empty selection cancels before the lock is requested, so no lock is taken only to be
        ' released straight away.
        If ContactListBox.SelectedItems.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If
        If Not GlobalLock.WaitOne(1, False) Then
            e.Cancel = True
            Exit Sub
        End If
        Try
            ContactListMenuDelete.Enabled = True
            ' The caption is made singular and then pluralised when needed. For example, "Delete
            ' Contacts" becomes "Delete Contact", and gains its "s" back when two or more rows are
            ' selected. TrimEnd removes every trailing "s", not just one.
            ContactListMenuDelete.Text = ContactListMenuDelete.Text.TrimEnd("s"c)
            ContactListMenuSendKeyFile.Enabled = True
            If ContactListBox.SelectedItems.Count = 1 Then
                ' When the only selected row is the logged-in user's own entry, Delete and Send
                ' Key File are disabled; this comparison is case-sensitive.
                If OwnerContact.UserID.Equals(ContactListBox.SelectedItems(0).Text, StringComparison.CurrentCulture) Then
                    ContactListMenuDelete.Enabled = False
                    ContactListMenuSendKeyFile.Enabled = False
                End If
            Else
                ContactListMenuDelete.Text += "s"
            End If
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

#End Region

End Class
