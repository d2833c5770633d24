' Handles the main form's menu, context-menu and drag-and-drop events for the processing (vault)
' list, the file list and the contact list, plus two Help menu actions. Nearly every handler first
' tries to take GlobalLock with a 1 ms wait and simply drops the click if another operation holds
' it, releasing the lock in a Finally block. Renaming is the exception:
' ProcessingListContextRename_Click takes the lock and keeps it while the label is edited, and
' ProcessingListBox_AfterLabelEdit runs RenameFileInVault and then releases it. Creating a new
' vault file chains into that same rename path, and opening a .ptpz container swaps the processing
' list into a contents view whose previous label, colour and font are saved in form fields.
Option Compare Text
Option Explicit On

Imports System.Threading

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Delegates"

    ''' <summary>
    ''' Delegate types shaped like the DisplayStatus, RefreshContactList, StartProgressBar and
    ''' StopProgressBar calls made in this file.
    ''' </summary>
    Public Delegate Sub _DisplayStatus(ByVal MsgObj As Object, ByVal ImageKey As String)
    Public Delegate Sub _RefreshContactList(ByRef Contacts As List(Of Contact))
    Public Delegate Sub _StartProgressBar(ByVal Message As String, ByVal ImageKey As String)
    Public Delegate Sub _StopProgressBar()

#End Region

#Region "Class Vars"

    ''' <summary>
    ''' Orders contact ListView rows by one column, with the row whose Tag is "0" always placed
    ''' first. Column 2 is the "createdate" subitem that ContactListMenuNew_Click adds third, which
    ''' is why that column alone is compared as dates.
    ''' </summary>
    Private Class ContactListSorter
        Implements System.Collections.IComparer

        ''' <summary>
        ''' Index of the column being compared; 0 compares the item's own Text.
        ''' </summary>
        Private Column As Integer

        Public Sub New()
            Column = 0
        End Sub

        Public Sub New(ByVal ColumnIndex As Integer)
            Column = ColumnIndex
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' Tag is read late-bound, and under Option Compare Text the test is case-insensitive.
            ' A Tag of Nothing compares as an empty string, so it never matches "0".
            If x.tag = "0" Then 'the user item
                Return -1
            End If
            If y.tag = "0" Then 'the user item
                Return 1
            End If
            If Column = 0 Then  'UserID
                Return String.Compare(CType(x, ListViewItem).Text, CType(y, ListViewItem).Text)
            ElseIf Column = 2 Then  'create date
                ' The subitem texts are converted implicitly to Date using the current culture, so
                ' text that cannot be parsed as a date throws here.
                Return Date.Compare(CType(x, ListViewItem).SubItems(Column).Text, CType(y, ListViewItem).SubItems(Column).Text)
            Else
                'For the remaining columns
                Return String.Compare(CType(x, ListViewItem).SubItems(Column).Text, CType(y, ListViewItem).SubItems(Column).Text)
            End If
        End Function 'Compare
    End Class

#End Region

#Region "Processing List Pane Events"

    ''' <summary>
    ''' Builds the processing list's "New" submenu from a two-row array. Row 0 holds a file
    ''' extension and row 1 holds its display name. Each menu item gets an icon looked up by that
    ''' extension, has the extension stored in its Tag, and shares one click handler.
    ''' </summary>
    Private Sub LoadProcessingListNewMenu()

        Util.MyTrace(TraceLevel.Info, "")

        'sets up the submenu for creating new Vault Files
        Dim NewMenuItems As String(,), I As Integer
        Dim MenuItem As ToolStripItem

        NewMenuItems = Util.GetWindowsNewMenuItems

        ' GetUpperBound(1) is the last column index, so three entries give I = 0 to 2. An array
        ' with no columns gives -1 and adds nothing.
        For I = 0 To NewMenuItems.GetUpperBound(1)
            MenuItem = ProcessingListContextNew.DropDownItems.Add(NewMenuItems(1, I), ProcessingListBox.SmallImageList.Images(Util.GetFileIcon(NewMenuItems(0, I), ProcessingListBox, False, False, False)))
            MenuItem.Tag = NewMenuItems(0, I)   'the filename extension
            AddHandler MenuItem.Click, AddressOf Me.ProcessingListContextNewItem_Click
        Next I

    End Sub

    Private Sub ProcessingListContextNewItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim FP As String
        Util.MyTrace(TraceLevel.Verbose, CType(sender, ToolStripItem).Text)
        ' WaitOne waits at most 1 ms, so while another operation holds the lock this click is
        ' silently ignored.
        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        Try
            ' The name is built from the menu text plus the extension Tag. For example, "Text
            ' Document" with ".txt" gives "New Text Document.txt" in the temp folder.
            FP = PTPFunctions.TempPath & "\" & "New " & CType(sender, ToolStripItem).Text + CType(sender, ToolStripItem).Tag 'create disk file
            ' File.Create returns an open stream, which is closed at once so that only an empty,
            ' unlocked file remains for AddFileToVault to read.
            IO.File.Create(FP).Close()
            Try
                ' On success the vault is redisplayed so the new file appears as a row. That row
                ' is then selected, because the rename handler edits SelectedItems(0).
                If AddFileToVault(IO.Path.GetFileName(FP), IO.Path.GetDirectoryName(FP), "", False, True) Then
                    'if successful
                    DisplayVault(False)
                    ' FindItemWithText returns the first item whose text begins with the given
                    ' name, or Nothing if none matches.
                    ProcessingListBox.FindItemWithText(IO.Path.GetFileName(FP)).Selected = True 'get item object for file name
                    ' The rename handler calls WaitOne again. GlobalLock is released with
                    ' ReleaseMutex, so it is a Mutex, which the owning thread can re-acquire. The
                    ' extra hold is released later by AfterLabelEdit, and the outer Finally
                    ' releases this one.
                    ProcessingListContextRename_Click(Nothing, Nothing)
                End If
            Finally
                ' The temp file is removed whether the add succeeds, fails or throws.
                IO.File.Delete(FP)    'holds no data, remove from temp
            End Try
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Starts in-place editing of the selected row's name. The lock is held across the whole edit
    ''' and is released by AfterLabelEdit, or here only if BeginEdit throws.
    ''' </summary>
    Private Sub ProcessingListContextRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProcessingListContextRename.Click
        Dim ListItem As System.Windows.Forms.ListViewItem

        Util.MyTrace(TraceLevel.Verbose, "")

        ' Read before the lock is taken; with nothing selected this throws.
        ListItem = ProcessingListBox.SelectedItems(0)
        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        ' BeginEdit only works while LabelEdit is True, and AfterLabelEdit turns it back off.
        ProcessingListBox.LabelEdit = True  ' Start label editing.
        Try
            ListItem.BeginEdit()
        Catch
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Private Sub ProcessingListBox_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ProcessingListBox.AfterLabelEdit

        Util.MyTrace(TraceLevel.Verbose, "")

        ' e.Label is Nothing when the edit is cancelled, and then nothing is renamed. The row's
        ' ToolTipText holds the vault path the file is stored under.
        If e.Label IsNot Nothing Then RenameFileInVault(ProcessingListBox.Items(e.Item).Text, ProcessingListBox.Items(e.Item).ToolTipText, e.Label)
        ProcessingListBox.LabelEdit = False 'once the edit is done, turn off editing option
        ' Balances the WaitOne taken in ProcessingListContextRename_Click.
        GlobalLock.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' Renames a vault entry by extracting it to the temp folder, renaming the disk copy, adding it
    ''' back under the new name, and removing the old entry only if that add succeeded. Any failure
    ''' is reported through DisplayStatus rather than thrown.
    ''' </summary>
    Private Sub RenameFileInVault(ByVal FileName As String, ByVal Path As String, ByVal NewFileName As String)
        Dim TempFileName As String = Nothing

        Util.MyTrace(TraceLevel.Verbose, Path & "\" & FileName & "->" & NewFileName)
        StartProgressBar("Renaming:" & ControlChars.CrLf & FileName & " to " & NewFileName, "working")
        Try
            'Start Vault Update
            TempFileName = ExtractFileFromVault(FileName, Path, PTPFunctions.TempPath, False, Nothing)    'extract file from Vault
            My.Computer.FileSystem.RenameFile(TempFileName, NewFileName) 'rename disk file
            ' TempFileName is pointed at the renamed copy so the Finally deletes the file that
            ' actually exists now. If the rename throws first, the old extracted path is still
            ' deleted.
            TempFileName = PTPFunctions.TempPath & "\" & NewFileName
            ' The add and remove are grouped between BeginUpdate and CommitUpdate. An exception
            ' between them skips CommitUpdate and goes straight to the Catch.
            VaultFile.BeginUpdate()
            If AddFileToVault(NewFileName, PTPFunctions.TempPath, Path, False, False) Then RemoveFileFromVault(FileName, Path)
            VaultFile.CommitUpdate()
            DisplayStatus("Done.", "")
        Catch ex As Exception
            DisplayStatus(New ProgramException("Error Renaming file in Vault.", ex), "error")
        Finally
            StopProgressBar()
            ' Cleanup errors are swallowed so they cannot replace the status already shown.
            Try
                If TempFileName IsNot Nothing Then IO.File.Delete(TempFileName)
            Catch
            End Try
        End Try
    End Sub
#End Region

#Region "Help Menu Events"

    Private Sub HelpMenuRegisterAdmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuRegisterAdmin.Click
        Dim frm As New AdminRegistrationForm
        Util.MyTrace(TraceLevel.Info, "")

        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        Try
            ' The registration dialog is shown modally while the lock is held, so no other locked
            ' handler runs until it closes.
            frm.ShowDialog()
            DisplayStatus("Done.", "")
            frm.Dispose()
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Private Sub HelpMenuDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuDownload.Click

        Util.MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            DisplayStatus("Opening " & DownloadUrl & "...", "working")
            Dim SI As New ProcessStartInfo(DownloadUrl)
            SI.ErrorDialog = True
            ' UseShellExecute hands the URL to its default handler. ErrorDialog makes the shell
            ' show its own error dialog if it cannot be opened.
            SI.UseShellExecute = True
            ' Only the length of the URL is traced.
            Util.MyTrace(TraceLevel.Verbose, SI.FileName.Length.ToString)
            System.Diagnostics.Process.Start(SI)
            DisplayStatus("Done.", "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

#End Region

#Region "FileList Pane Events"

    Private Sub FileListBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileListBox.DragEnter

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' KeyState bit 8 is the Ctrl key. Ctrl with Copy allowed gives Copy; otherwise Move is
            ' used if allowed. For example, no Ctrl with only Copy allowed gives None.
            If (e.KeyState And 8) = 8 And (e.AllowedEffect And DragDropEffects.Copy) = DragDropEffects.Copy Then
                e.Effect = DragDropEffects.Copy
            ElseIf (e.AllowedEffect And DragDropEffects.Move) = DragDropEffects.Move Then
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            ' Anything that is not a file drop is refused.
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub FileListBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileListBox.DragDrop
        Dim FileList(), FormatStr As String, I As Integer

        Util.MyTrace(TraceLevel.Info, "")

        If GlobalLock.WaitOne(1, False) = False Then Exit Sub

        Try
            ' Traces every format on offer with the type of its data.
            For Each FormatStr In e.Data.GetFormats()
                Util.MyTrace(TraceLevel.Verbose, FormatStr & ": " & e.Data.GetData(FormatStr).GetType.FullName)
            Next

            ' FileDrop data is an array of full paths, and FormatStr is reused below as the path
            ' loop variable.
            FileList = CType(e.Data.GetData(DataFormats.FileDrop), String())
            If e.Effect = DragDropEffects.Move Then
                DisplayStatus("Moving " & FileList.Length.ToString & " file(s)...", "working")
            Else
                DisplayStatus("Copying " & FileList.Length.ToString & " file(s)...", "working")
            End If
            Try
                For Each FormatStr In FileList
                    If e.Effect = DragDropEffects.Move Then
                        Util.MyTrace(TraceLevel.Verbose, ("Move " & FormatStr & " to " & WorkingPath & "\" & IO.Path.GetFileName(FormatStr)))
                        ' Each file lands in WorkingPath under its own name. AllDialogs shows the
                        ' shell's progress and conflict dialogs, and cancelling one throws.
                        My.Computer.FileSystem.MoveFile(FormatStr, WorkingPath & "\" & IO.Path.GetFileName(FormatStr), FileIO.UIOption.AllDialogs)
                    Else
                        Util.MyTrace(TraceLevel.Verbose, ("Copy " & FormatStr & " to " & WorkingPath & "\" & IO.Path.GetFileName(FormatStr)))
                        ' Mono's My.Computer.FileSystem.CopyFile with a UIOption copies a folder.
                        FileIO.FileSystem.CopyFile(FormatStr, WorkingPath & "\" & IO.Path.GetFileName(FormatStr), FileIO.UIOption.AllDialogs)
                    End If
                Next
                ' The clipboard is cleared only after every file has moved without an exception.
                ' Any exception in the loop is swallowed, skips the remaining files, and still
                ' ends with "Done.".
                If e.Effect = DragDropEffects.Move Then Clipboard.Clear()
            Catch
            End Try
            DisplayStatus("Done.", "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Private Sub FileListBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListBox.LostFocus

    End Sub

    Private Sub FileListBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListBox.Leave

    End Sub

#End Region

#Region "Contact List Pane Events"

    ''' <summary>
    ''' Adds a placeholder contact named "New Contact". Its row gets subitems in the order userid,
    ''' idcode, createdate, email, sdpassword, and for the Pro edition also private and usertag. The
    ''' contact is then added to CurrentContacts and to the settings.
    ''' </summary>
    Private Sub ContactListMenuNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContactListMenuNew.Click

        'adds a new contact to the contact list
        Dim ListItem As ListViewItem, ListItemSub As ListViewItem.ListViewSubItem
        Dim NewContact As Contact
        Dim NewUser, CurrentUser As ListViewItem    'for adding a new user to list

        Util.MyTrace(TraceLevel.Info, "")
        CurrentUser = Nothing

        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        Try
            NewContact = New Contact()
            NewContact.UserCreated = True
            NewContact.UserID = "New Contact"
            NewContact.SetSetUpDate(Now)
            NewUser = ContactListBox.Items.Add(NewContact.UserID, "user")  'adds user's info to list
            NewUser.ToolTipText = NewContact.UserID
            NewUser.Name = "userid"
            ' Needed so that the idcode subitem's OrangeRed ForeColor is drawn instead of the
            ' row's style.
            NewUser.UseItemStyleForSubItems = False

            ListItemSub = NewUser.SubItems.Add("")     'create a listview subitem for this contact item
            ListItemSub.Name = "idcode"
            ListItemSub.ForeColor = Color.OrangeRed
            ListItemSub = NewUser.SubItems.Add(NewContact.SetUpDateFormatted("d"))     'create a listview subitem for this contact item
            ListItemSub.Name = "createdate"

            ListItemSub = NewUser.SubItems.Add("")     'create a listview subitem for this contact item
            ListItemSub.Name = "email"
            ListItemSub = NewUser.SubItems.Add("")     'create a listview subitem for this contact item
            ListItemSub.Name = "sdpassword"
            If ProductOptionCode = ProductOptionCodes.ProEdition Then
                ListItemSub = NewUser.SubItems.Add(Util.FormatYN(NewContact.IsPrivate))     'create a listview subitem for this contact item
                ListItemSub.Name = "private"
                ListItemSub = NewUser.SubItems.Add(NewContact.UserTag)     'create a listview subitem for this contact item
                ListItemSub.Name = "usertag"
            End If
            ' Clears the old selection so that only the new row ends up selected and scrolled into
            ' view.
            ContactListBox.SelectedItems.Clear()
            NewUser.EnsureVisible()
            NewUser.Selected = True
            CurrentContacts.Add(NewContact)
            Util.AddSettingsContact(NewContact)
            DisplayStatus("Done.", "")
        Catch ex As ProgramException
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes each selected contact after confirmation, skipping empty names and the owner, then
    ''' saves, reloads and redisplays the contact list.
    ''' </summary>
    Private Sub ContactListMenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContactListMenuDelete.Click

        'deletes the selected contacts: from the database, or from the settings if user-created
        Dim ListItem As ListViewItem
        Dim OldContact As Contact

        Util.MyTrace(TraceLevel.Info, "")

        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        Try
            If Util.xMsgBox("Delete \b " & ContactListBox.SelectedItems.Count.ToString & " \b0 selected Contact(s) from your Contacts List?", MessageBoxIcon.Question, MessageBoxButtons.YesNo, "", 0) <> MsgBoxResult.Yes Then
                ' A "No" answer is raised as a StatusException so the general Catch shows "Delete
                ' cancelled." and the Finally releases the lock.
                Throw New StatusException("Delete cancelled.")
            End If
            For Each ListItem In ContactListBox.SelectedItems
                ' Length is converted to Boolean, so an empty name (0) is skipped. Under Option
                ' Compare Text, the owner check ignores case.
                If ListItem.Text.Length AndAlso Not ListItem.Text = OwnerContact.UserID Then
                    DisplayStatus("Deleting " & ListItem.Text & "...", "working")
                    OldContact = PTPFunctions.GetContact(ListItem.Text)
                    ' Only contacts that are user-created and whose IDType is still NotInitialized
                    ' skip the database delete; every other contact is deleted from the database
                    ' as well.
                    If Not (OldContact.UserCreated And OldContact.IDType = Contact.ContactIDType.NotInitialized) Then
                        PTPFunctions.DeleteContact(ListItem.Text)
                    End If
                    PTPContacts.Remove(OldContact)
                End If
            Next
            ' The settings are written from the remaining contacts before the list is reloaded.
            SaveContacts()
            ' The reloaded PTPContacts is what the ListView is then rebuilt from.
            PTPFunctions.LoadContacts(PTPHandle)
            RefreshContactList(PTPContacts)
            DisplayStatus("Done.", "")
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' For each selected contact other than the owner and empty names, creates a common key file in
    ''' the database path and emails it to that contact's address.
    ''' </summary>
    Private Sub ContactListMenuSendCommonKeyFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContactListMenuSendCommonKeyFile.Click
        Dim ListItem As ListViewItem

        Util.MyTrace(TraceLevel.Info, "")

        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        Try
            For Each ListItem In ContactListBox.SelectedItems
                If ListItem.Text.Length AndAlso Not ListItem.Text = OwnerContact.UserID Then  'OK if Contact UserId, if not empty, not OwnerContact (should be already checked)
                    DisplayStatus("Creating Common Key file...", "working")
                    CreateCommonKey(ListItem.Text, PTPFunctions.DataBasePath)
                    DisplayStatus("Emailing Common Key file...", "working")
                    SendCommonKeyFileEmail(PTPFunctions.GetContact(ListItem.Text).EmailAddress)
                End If
            Next
            ContactListBox.Refresh()
            DisplayStatus("Done.", "")
        Catch ex As ProgramException
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub
#End Region

#Region "Processing List Context Menu Events"

    Private Sub ProcessingListContextOpenTracked_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessingListContextOpenTracked.Click
        Dim ListItem As ListViewItem, FileName As String

        ' Read before the lock is taken, so a click with no selection throws here.
        ListItem = ProcessingListBox.SelectedItems(0)
        Util.MyTrace(TraceLevel.Info, "")

        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        DisplayStatus("Opening file(s)...", "working")
        Try
            ' Only one viewing or editing process may run at a time, and a running one is tracked
            ' in EditingProcess.
            If EditingProcess IsNot Nothing Then Throw New ProgramException("A file viewing/editing process already running...cannot start another.")
            ' Folders and files whose extension is not approved are skipped silently, and the
            ' status still ends with "Done.".
            If Not ListItem.ImageKey.StartsWith(".folder") AndAlso Util.ApprovedExtension(ListItem.Text) Then  'if not a folder
                ' ToolTipText may hold several lines separated by carriage returns, and the first
                ' line is the vault path. For example, "Docs" & Cr & "notes" gives "Docs".
                ' OriginalPath is a form field shared with other code.
                OriginalPath = ListItem.ToolTipText.Split(ControlChars.Cr).GetValue(0)
                FileName = ExtractFileFromVault(ListItem.Text, OriginalPath, PTPFunctions.TempPath, False, Nothing)    'extract file from Vault
                StartEditProcess(FileName, "", True, True)
            End If
            DisplayStatus("Done.", "")
        Catch ex As Exception
            DisplayStatus(ex, "error")
        Finally
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Lists the entries of the selected .ptpz archive without extracting them. Each entry's name,
    ''' size, date and original path come from the entry's extra data fields. The label, colour and
    ''' font are saved first so that PTPzListMode can restore the normal view later.
    ''' </summary>
    Private Sub ProcessingListContextOpenContainer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessingListContextOpenContainer.Click
        'open a processing list .ptpz vault file and displays its contents in the processing list.
        'CURRENTLY DOES NOT handle FOLDERS WITHIN PTPZ OBJECT.
        Dim ZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry, ProcessingListItem As ListViewItem, ExtraData As ICSharpCode.SharpZipLib.Zip.ZipExtraData
        Dim ZipStream As ICSharpCode.SharpZipLib.Zip.ZipInputStream = Nothing
        Dim FileSize As Long, FileDate As Date, SourcePath, Path, FN As String

        Util.MyTrace(TraceLevel.Info, "")

        If GlobalLock.WaitOne(1, False) = False Then Exit Sub
        Try
            ' Exactly one selected row is required.
            If ProcessingListBox.SelectedItems.Count <> 1 Then
                Throw New ProgramException("No .ptpz file selected...", 1)
            End If
            ProcessingListItem = ProcessingListBox.SelectedItems(0)
            ' Here ToolTipText holds the folder of the .ptpz file, so the full path is that folder
            ' plus the row text.
            PTPzFileName = ProcessingListItem.ToolTipText & "\" & ProcessingListItem.Text   'get the full file path and name for the .ptpz file
            Util.MyTrace(TraceLevel.Info, PTPzFileName)
            StartProgressBar("Opening file:" & ControlChars.CrLf & PTPzFileName, "working")
            ' The file stream opened here is closed through ZipStream in the Finally.
            ZipStream = New ICSharpCode.SharpZipLib.Zip.ZipInputStream(System.IO.File.OpenRead(PTPzFileName))
            ProcessingListBox.Items.Clear() 'start with a clear processing list
            PTPzListMode = True  'so the file list will be saved and restored when done
            SaveLabel = ProcessingLabel.Text
            SaveBGColor = ProcessingListBox.BackColor
            SaveFont = ProcessingLabel.Font
            ProcessingListBox.BackColor = Color.LightSalmon
            ProcessingLabel.Text = ProcessingListItem.Text & " Contents"
            ProcessingLabel.Font = New Font(ProcessingLabel.Font, FontStyle.Bold)
            ZipEntry = ZipStream.GetNextEntry
            DisplayStatus("Listing file:" & ControlChars.CrLf & PTPzFileName, "working")
            ' The form is disabled while DoEvents pumps messages, so clicks cannot start other
            ' handlers mid-listing; the Finally always re-enables it.
            Me.Enabled = False
            While Not ZipEntry Is Nothing   'now loop thru all the entries in the folder file and add the info to the processing list view
                ExtraData = New ICSharpCode.SharpZipLib.Zip.ZipExtraData(ZipEntry.ExtraData)
                SourcePath = Util.GetZipExDataValue(ExtraData, Util.ZipExDataID.FileSourcePath, Nothing, Nothing)
                ' The stored source path is split into name and folder. For example, "Docs\a.txt"
                ' gives FN "a.txt" and Path "Docs".
                FN = IO.Path.GetFileName(SourcePath)
                Path = IO.Path.GetDirectoryName(SourcePath)
                ' The type argument tells GetZipExDataValue what type of value to return, here
                ' Date and then Long.
                FileDate = Util.GetZipExDataValue(ExtraData, Util.ZipExDataID.FileLastWriteTime, FileDate.GetType, Nothing)
                FileSize = Util.GetZipExDataValue(ExtraData, Util.ZipExDataID.FileSize, FileSize.GetType, Nothing)
                ProcessingListItem = ProcessingListBox.Items.Add(FN)
                ProcessingListItem.SubItems.Add(Util.FormatFileSize(FileSize, False))
                ProcessingListItem.SubItems.Add(Util.FormatShortDateTime(FileDate))
                ProcessingListItem.ToolTipText = Path
                ProcessingListItem.ImageKey = Util.GetFileIcon(SourcePath, FileListBox, False, False, False)
                ' Tag keeps the archive's entry name so the entry can be located later.
                ProcessingListItem.Tag = ZipEntry.Name
                Application.DoEvents()
                ZipEntry = ZipStream.GetNextEntry
            End While
            ManageProcessingListButtons(False)
            DisplayStatus("Done.", "")
        Catch ex As Exception
            DisplayStatus(ex, "error")
        Finally
            StopProgressBar()
            If ZipStream IsNot Nothing Then ZipStream.Close()
            Me.Enabled = True
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

#End Region

End Class
