' Runs the main form's file browser, its contact list and its list of files to process, and ends a
' session on logout. DisplayWorkingDirectory and DisplayDrives both fill FileListBox and set
' DriveListDisplayed, which the click handlers read to tell whether an item is a drive or a
' folder. Chosen files go into ProcessingListBox through AddFileToProcessingList, either directly
' or through RecurseFolder, and ManageProcessingListButtons then enables the toolbar actions that
' fit the list. The UI handlers try GlobalLock for 1 ms, do nothing if it is busy, and release it
' in Finally. Option Compare Text makes the = comparisons on strings here case-insensitive, such
' as the ImageKey and ".txt" checks.
Option Compare Text

Imports System.IO
Imports System.Net.Mail
Imports PTP.lib
Imports PTP.cls.PTPFunctions
Imports PTP.UnzipSFX
Imports PTPProxy
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Globals"

#End Region

    ''' <summary>
    ''' Ends the session in a fixed order: the vault is switched off and the database closed, then
    ''' the temp, decryption and Outlook temp folders are cleared and the password emptied, and only
    ''' then are the session-only menu entries disabled.
    ''' </summary>
    Private Sub DoLogout()
        MyTrace(TraceLevel.Info, "")

        SwitchVault(False, "", True)
        CloseDataBase()
        ClearDirectory2(TempPath, True, False, False)
        ClearDirectory2(DecryptPath, True, False, False)
        ClearDirectory2(CType(OutLookTempPath, String), True, False, False)
        PTPPassword = ""

        DisplayStatus("Not logged in.", "warning")
        ChangeCaption("")

        ToolStripLogout.Enabled = False
        ToolStripVault.Enabled = False
        HelpMenuRegisterAdmin.Enabled = False
        HelpMenuRegisterAdmin.Visible = False

        NotifyIcon.Icon = XIcon
        ' With minimize-to-taskbar off and the window minimized, the form's own icon also takes
        ' the logged-out tray icon.
        If My.Settings.MinimizeToTaskBar = False And Me.WindowState = FormWindowState.Minimized Then Me.Icon = NotifyIcon.Icon

    End Sub


#Region "Change Display"

#Region "WorkingDirectory/FileListBox"

    ''' <summary>
    ''' Outputs the directory structure for the given path into the display.
    ''' </summary>
    ''' <param name="Path">Path</param>
    ''' <param name="NoHistory">When working through the directory history, save mods.</param>
    ''' <returns>Path</returns>
    Friend Function DisplayWorkingDirectory(ByRef Path As String, Optional ByVal NoHistory As Boolean = False) As String

        MyTrace(TraceLevel.Info, Path)

        Dim dc, fc As Integer

        ' String.Contains is a .NET method, so it stays case-sensitive despite Option Compare
        ' Text. A matching path is not shown and the last saved working path is shown instead.
        ' Because Path is ByRef, the caller's variable is replaced too, and the history is left
        ' untouched.
        If Path.Contains("Temporary Internet Files") Then

            Path = SaveWorkingPath

        Else
            ' Callers walking the history pass NoHistory so that a revisited path is not pushed
            ' again. The history buttons are refreshed either way.
            If Not NoHistory Then AddPathToWorkingDirHistory(Path)
            ManageWorkingDirHistoryButtons()
        End If

        'set the past path as we reset the working path
        LastWorkingPath = SaveWorkingPath
        'save the current working path
        SaveWorkingPath = Path

        'no longer displaying the drive list
        DriveListDisplayed = False
        'allow multi-selects
        FileListBox.MultiSelect = True

        ' The decryption folder gets a fixed caption and no way up. Together with the skipped ".."
        ' row below, this keeps navigation from leaving it through the list.
        If Path.Equals(DecryptPath, StringComparison.InvariantCultureIgnoreCase) Then

            FilesCaptionBox.Text = "Temporary Decryption Folder"
            ToolStripUpDirectory.Enabled = False

        Else

            FilesCaptionBox.Text = Path
            ' Moving the caret to the end keeps the tail of a long path visible in the caption
            ' box.
            FilesCaptionBox.SelectionStart = FilesCaptionBox.Text.Length
            ToolStripUpDirectory.Enabled = True

        End If

        FileListBox.Items.Clear()
        Me.Cursor = Cursors.WaitCursor
        DisplayStatus("Loading Working Directory...", "working")
        Try

            If Not Path.Equals(DecryptPath, StringComparison.InvariantCultureIgnoreCase) Then

                ' The ".." row is recognised later only by its ".folderup" image key, which the
                ' click handlers route to UpDirectory.
                Dim FS As ListViewItem = FileListBox.Items.Add("up", "..", ".folderup")
                FS.Font = New Font(System.Drawing.FontFamily.GenericMonospace, 10, FontStyle.Bold)
                MyTrace(TraceLevel.Info, FS.Text)
            End If

            For Each MyDir In My.Computer.FileSystem.GetDirectories(Path)

                Dim bHidden As Boolean = False

                Dim DI As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(MyDir)
                ' A non-zero masked value converts to True. Example: attributes Directory|Hidden =
                ' 16+2 = 18; 18 And 1 = 0 but 18 And 2 = 2, so bHidden is True and GetFileIcon is
                ' told to draw the folder as hidden.
                If (CInt(DI.Attributes) And IO.FileAttributes.ReadOnly) Or (CInt(DI.Attributes) And IO.FileAttributes.Hidden) Then bHidden = True

                ' The click handlers treat an item as a folder only when its image key is
                ' ".folder" or ".folder.sel", so the key returned here decides whether clicking
                ' the row navigates.
                Dim FS As ListViewItem = FileListBox.Items.Add(DI.Name, DI.Name, GetFileIcon(DI.FullName, FileListBox, True, False, bHidden))

                ' Tag holds the parent folder. The click and Add handlers join Tag, "\" and Text
                ' to rebuild the full path.
                FS.Tag = DI.Parent.FullName
                FS.ToolTipText = DI.Name
                dc += 1

                MyTrace(TraceLevel.Info, FS.Text)

            Next

            For Each MyFile In My.Computer.FileSystem.GetFiles(Path)

                Dim bIsDirectory As Boolean = False
                Dim bIsLink As Boolean = False
                Dim bHidden As Boolean = False

                Dim FI As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(MyFile)

                If FI.IsReadOnly Or ((CInt(FI.Attributes) And IO.FileAttributes.Hidden)) Then bHidden = True

                ' A shortcut is replaced by its target's FileInfo, so the row shows the target's
                ' name, size and date. A shortcut whose target is itself a .lnk is skipped and not
                ' counted.
                If FI.Extension.ToLower.Equals(".lnk") Then

                    bIsLink = True

                    FI = My.Computer.FileSystem.GetFileInfo(GetShortCutTarget(MyFile))

                    If FI.Extension.ToLower.Equals(".lnk") Then

                        Continue For

                    Else

                        If My.Computer.FileSystem.DirectoryExists(FI.FullName) Then bIsDirectory = True

                    End If

                End If

                Dim FS As ListViewItem 'nothing initialisation doesn't clear out when reiterated in an If/Then construct. 

                'add the shortcut target directory to the directory list
                If bIsDirectory Then

                    ' A shortcut to a folder is listed like a real folder, with a folder icon and
                    ' no size or date columns, so clicking it navigates into the target.
                    FS = FileListBox.Items.Add(FI.Name, FI.Name, GetFileIcon(FI.FullName, FileListBox, True, False, bHidden))

                Else

                    ' bIsLink lets GetFileIcon mark shortcut rows. Only file rows get the size and
                    ' last-write subitems.
                    FS = FileListBox.Items.Add(FI.Name, FI.Name, GetFileIcon(FI.FullName, FileListBox, False, bIsLink, bHidden))

                    'format and put the file length into the size column
                    FS.SubItems.Add(FormatFileSize(FI.Length, False))

                    'put the last edited date into the date column
                    FS.SubItems.Add(FI.LastWriteTime)
                End If

                FS.ToolTipText = FI.Name
                ' For a shortcut this is the target's folder, not the folder being listed.
                ' Example: C:\Desk\Report.lnk pointing at D:\Docs\Report.pdf gives Text
                ' "Report.pdf" and Tag "D:\Docs", so adding the row queues the target file.
                FS.Tag = FI.DirectoryName
                fc += 1

            Next

            ' Shortcuts to folders were counted in the file loop, so they add to the file count,
            ' not the directory count.
            DisplayStatus(dc.ToString & " directory(s) and " & fc.ToString & " file(s).", "")

            MyTrace(TraceLevel.Info, CType(OutLookTempPath, String))
            MyTrace(TraceLevel.Info, Path)

            ' The watcher is switched off while the Outlook temp folder is shown. For any other
            ' folder it is re-pointed at the new path.
            If DirectoriesEqual(Path, CType(OutLookTempPath, String)) Then

                WorkingDirectoryWatcher.EnableRaisingEvents = False

            Else

                WorkingDirectoryWatcher.Path = Path.Replace("\", IO.Path.DirectorySeparatorChar)
                WorkingDirectoryWatcher.Filter = "*.*"
                WorkingDirectoryWatcher.IncludeSubdirectories = False
                ' Only the listed folder is watched, without subfolders. Because LastAccess is in
                ' the filter, merely reading a file there can also raise events.
                WorkingDirectoryWatcher.NotifyFilter = (IO.NotifyFilters.FileName Or _
                                                        IO.NotifyFilters.DirectoryName Or _
                                                        IO.NotifyFilters.LastWrite Or _
                                                        IO.NotifyFilters.LastAccess)

                WorkingDirectoryWatcher.EnableRaisingEvents = True

            End If

        Catch ex As Exception

            ' Any failure, such as a missing or denied folder, goes to the status bar. Rows added
            ' before the failure stay in the list and the watcher keeps its earlier settings.
            DisplayStatus(ex, "")

        Finally

            Me.Cursor = Cursors.Default

        End Try

        FileListBox.Focus()

        ' Returns the path actually shown, which differs from the argument only in the "Temporary
        ' Internet Files" case.
        Return Path

    End Function
    
    ''' <summary>
    ''' Displays a list of the computer's drives.
    ''' </summary>
    ''' <param name="Drives">String Array</param>
    Friend Sub DisplayDrives(ByVal Drives As String())

        Dim DriveInfo As IO.DriveInfo
        Dim sIcon As String = "", sScratch As String = ""
        Dim ci As Integer

        MyTrace(TraceLevel.Info, "")

        'drive list is displayed
        DriveListDisplayed = True
        'only single selects allowed
        FileListBox.MultiSelect = False

        FilesCaptionBox.Text = My.Computer.Name
        FilesCaptionBox.SelectionStart = FilesCaptionBox.Text.Length

        FileListBox.Items.Clear()

        'format drive descriptions
        For Each sDrive In Drives

            DriveInfo = My.Computer.FileSystem.GetDriveInfo(sDrive)

            ' Unknown drive types fall back to the plain drive icon. A network drive that is not
            ' ready gets its own icon.
            Select Case DriveInfo.DriveType

                Case IO.DriveType.CDRom
                    sIcon = "drivecd"
                Case IO.DriveType.Fixed
                    sIcon = "drive"
                Case IO.DriveType.Network
                    If DriveInfo.IsReady Then
                        sIcon = "drivenet"
                    Else
                        sIcon = "drivedsc"
                    End If
                Case IO.DriveType.Removable
                    sIcon = "driverem"
                Case Else
                    sIcon = "drive"

            End Select

            ' VolumeLabel is read only for ready drives. Example: ready drive "D:\" labelled
            ' "Data" shows " Data (D:)"; without a label, or when not ready, it shows " (D:)".
            If DriveInfo.IsReady Then

                sScratch = " "

                If DriveInfo.VolumeLabel.Length Then
                    sScratch &= DriveInfo.VolumeLabel & " "
                End If

                ' The item key is the root name, such as "D:\", which the click handlers pass to
                ' GetDriveInfo and use as the new working path.
                Dim FS As ListViewItem = FileListBox.Items.Add(DriveInfo.Name, sScratch & "(" & DriveInfo.Name.Replace("\", "") & ")", sIcon)

                MyTrace(TraceLevel.Info, sScratch & "(" & DriveInfo.Name.Replace("\", "") & ") " & DriveInfo.DriveType.ToString)

            Else

                Dim FS As ListViewItem = FileListBox.Items.Add(DriveInfo.Name, " (" & DriveInfo.Name.Replace("\", "") & ")", sIcon)

                MyTrace(TraceLevel.Info, " (" & DriveInfo.Name.Replace("\", "") & ") " & DriveInfo.DriveType.ToString)

            End If

            ci += 1

        Next

        'can't process drives
        ManageProcessingListButtons()

        ' ci counts every drive, ready or not.
        DisplayStatus(ci.ToString & " drives", "")

    End Sub

#End Region

#Region "ContactListBox"

    ''' <summary>
    ''' Refresh the Main Form's Contact list box with a list of contacts.
    ''' </summary>
    ''' <param name="Contacts">List (of Contacts)</param>
    Friend Sub RefreshContactList(ByRef Contacts As List(Of Contact))

        Dim Lvi As ListViewItem
        Dim FoundItem As ListViewItem = Nothing

        MyTrace(TraceLevel.Verbose, Contacts.GetType.ToString & ";" & Contacts.GetType.Name)

        ' When called off the UI thread, the method re-enters itself through the
        ' _RefreshContactList delegate with the blocking Invoke, so the ListView is only changed
        ' on the form's thread.
        If ContactListBox.InvokeRequired Then

            Dim d As New _RefreshContactList(AddressOf RefreshContactList)

            Me.Invoke(d, New Object() {Contacts})

        Else

            ContactListBox.Items.Clear()
            ' Clearing the search box keeps the rebuilt list from looking filtered.
            SearchBox.Text = ""

            For Each Con As Contact In Contacts

                MyTrace(TraceLevel.Verbose, Con.ToString)

                ' The comparison is culture-aware and case-sensitive. The owner gets the "owner"
                ' icon; other contacts get "users" for a CommonID and "user" otherwise.
                If OwnerContact.UserID.Equals(Con.UserID, StringComparison.CurrentCulture) Then

                    Lvi = ContactListBox.Items.Add(Con.UserID, "owner")

                Else

                    If Con.IDType = Contact.ContactIDType.CommonID Then

                        Lvi = ContactListBox.Items.Add(Con.UserID, "users")

                    Else

                        Lvi = ContactListBox.Items.Add(Con.UserID, "user")

                    End If

                End If

                ' Tag carries the contact's Index as a string, while UserID is the visible text.
                Lvi.Tag = Con.Index.ToString
                Lvi.ToolTipText = Con.UserID
                Lvi.Name = "userid"
                ' Without this the sub-items would take the row's style, and the green or
                ' orange-red identity code colour would not show.
                Lvi.UseItemStyleForSubItems = False

                Dim Lvsi As ListViewItem.ListViewSubItem

                Lvsi = Lvi.SubItems.Add(Con.IdentityCode)
                Lvsi.Name = "idcode"
                If Con.IdentityVerified Then
                    Lvsi.ForeColor = Drawing.Color.Green
                Else
                    Lvsi.ForeColor = Drawing.Color.OrangeRed
                End If

                Lvsi = Lvi.SubItems.Add(Con.SetUpDateFormatted("d"))
                Lvsi.Name = "createdate"
                Lvsi = Lvi.SubItems.Add(Con.EmailAddress)
                Lvsi.Name = "email"
                ' Shows one asterisk per password character, so the cell reveals only the length
                ' and stays empty for an empty password.
                Lvsi = Lvi.SubItems.Add(New String("*", Con.SDPassword.Length))
                Lvsi.Name = "sdpassword"

                ' Only the Pro edition adds the private and user tag columns, giving 7 cells per
                ' row instead of 5.
                If ProductOptionCode = ProductOptionCodes.ProEdition Then

                    Lvsi = Lvi.SubItems.Add(FormatYN(Con.IsPrivate))
                    Lvsi.Name = "private"
                    Lvsi = Lvi.SubItems.Add(Con.UserTag)
                    Lvsi.Name = "usertag"

                End If

                ' The contact that was current before the refresh is reselected by matching
                ' UserID.
                If Not CurrentContact Is Nothing AndAlso CurrentContact.UserID.Equals(Con.UserID, StringComparison.CurrentCulture) Then

                    Lvi.Selected = True
                    FoundItem = Lvi

                End If

            Next

            SetSortColumn(CurrentSortColumn)

            ' If the current contact is gone, the first row is selected when the list is not
            ' empty; a non-zero Count converts to True.
            If FoundItem Is Nothing Then

                If ContactListBox.Items.Count Then ContactListBox.Items(0).Selected = True

            Else

                FoundItem.EnsureVisible()

            End If

            ' CurrentContacts is replaced only after the ListView has been rebuilt from the new
            ' list.
            CurrentContacts = Contacts

        End If


    End Sub
    ''' <summary>
    ''' Traces the new width of the changed column.
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">ColumnWidthChangedEventArgs</param>
    Private Sub ContactListBox_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs)

        MyTrace(TraceLevel.Info, CType(sender, ListView).Columns(e.ColumnIndex).Width.ToString)

    End Sub

#End Region
#End Region

    Private Sub FileListBox_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles FileListBox.ColumnWidthChanged
        MyTrace(TraceLevel.Info, CType(sender, ListView).Columns(e.ColumnIndex).Width.ToString)

    End Sub

    Private Sub FileMenuChangeWorkingDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuChangeWorkingDirectory.Click
        ChangeWorkingDirectory()
    End Sub

    Private Sub ToolStripChangeWorkingDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripChangeWorkingDirectory.Click
        ChangeWorkingDirectory()
    End Sub

    Friend Sub ChangeWorkingDirectory()

        Dim dFolderBrowse As New FolderBrowserDialog
        MyTrace(TraceLevel.Info, "")

        ' The wait is only 1 ms, and the Exit comes before Try, so a busy lock drops the request
        ' silently and never reaches ReleaseMutex.
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub

        Try

            dFolderBrowse.SelectedPath = WorkingPath

            ' Cancelling leaves WorkingPath unchanged. Exit inside Try still runs Finally, so the
            ' lock is released.
            If Not dFolderBrowse.ShowDialog = DialogResult.OK Then Exit Sub

            WorkingPath = dFolderBrowse.SelectedPath

            DisplayWorkingDirectory(WorkingPath)

        Finally

            GlobalLock.ReleaseMutex()

        End Try

    End Sub

#Region "Mouse Click"

    Private Sub FileListBox_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FileListBox.MouseClick

        ' Right clicks are left to the context menu.
        If e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub

        MyTrace(TraceLevel.Info, "shift=" & FileListShift.ToString & ";ctrl=" & FileListControl.ToString & ";alt=" & FileListAlt.ToString)

        ' Clicks with Shift, Ctrl or Alt only change the selection and never navigate.
        If FileListShift = True Or FileListControl = True Or FileListAlt = True Then Exit Sub 'just in case

        If Not GlobalLock.WaitOne(1, False) Then Exit Sub

        Try

            Dim FS As ListViewItem = CType(sender, ListView).SelectedItems(0)

            If DriveListDisplayed Then

                If Not My.Computer.FileSystem.GetDriveInfo(FS.Name).IsReady Then

                    DisplayStatus("Drive not ready...", "warning")
                    Exit Sub

                Else

                    WorkingPath = FS.Name
                    ' Drive roots and folders get a trailing backslash. Example: Tag "C:\Data"
                    ' with Text "Reports" gives "C:\Data\Reports", while a root Tag "C:\" is not
                    ' doubled (nor the root "/" of a Unix file system).
                    If Not WorkingPath.EndsWith(IO.Path.DirectorySeparatorChar) Then WorkingPath &= "\"

                    DisplayWorkingDirectory(WorkingPath)

                End If

            ElseIf FS.ImageKey = ".folder" Or FS.ImageKey = ".folder.sel" Then

                ' The folder path is rebuilt from Tag and Text. Example: a shortcut row for
                ' D:\Docs\Reports has Tag "D:\Docs" and Text "Reports", giving "D:\Docs\Reports".
                WorkingPath = CType(FS.Tag, String)
                If Not WorkingPath.EndsWith("\") Then WorkingPath &= "\"
                WorkingPath &= FS.Text

                DisplayWorkingDirectory(WorkingPath)

            ElseIf FS.ImageKey = ".folderup" Then

                UpDirectory()

            End If

            ' Suppressing the file count keeps the directory and file totals that
            ' DisplayWorkingDirectory just wrote to the status bar.
            ManageProcessingListButtons(True)

        Finally

            GlobalLock.ReleaseMutex()

        End Try

    End Sub

#End Region

#Region "Double Click"

    Private Sub FileListBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListBox.DoubleClick

        Dim Suppress As Boolean

        MyTrace(TraceLevel.Info, "shift=" & FileListShift.ToString & ";ctrl=" & FileListControl.ToString & ";alt=" & FileListAlt.ToString)

        If FileListShift = True Or FileListControl = True Or FileListAlt = True Then Exit Sub 'just in case

        ' Double clicks mirror the single-click navigation, but open files as well.
        If FileListBox.SelectedItems.Count = 0 Then Exit Sub

        If Not GlobalLock.WaitOne(1, False) Then Exit Sub

        Try

            Dim FS As ListViewItem = FileListBox.SelectedItems(0)

            If DriveListDisplayed Then

                If Not My.Computer.FileSystem.GetDriveInfo(FS.Name).IsReady Then

                    DisplayStatus("Drive not ready...", "warning")
                    Exit Sub

                Else

                    WorkingPath = FS.Name
                    If Not WorkingPath.EndsWith(IO.Path.DirectorySeparatorChar) Then WorkingPath &= "\"

                    DisplayWorkingDirectory(WorkingPath)

                End If

            ElseIf FS.ImageKey = ".folder" Or FS.ImageKey = ".folder.sel" Then

                WorkingPath = CType(FS.Tag, String)
                If Not WorkingPath.EndsWith("\") Then WorkingPath &= "\"
                WorkingPath &= FS.Text

                DisplayWorkingDirectory(WorkingPath)

            ElseIf FS.ImageKey = ".folderup" Then

                UpDirectory()

            Else

                ' For files, Suppress keeps the open action's status message from being replaced
                ' by the file count.
                Suppress = True

                ' Option Compare Text makes this = case-insensitive, so "README.TXT" also opens in
                ' Notepad.
                If System.IO.Path.GetExtension(FS.Text) = ".txt" Then

                    FileListContextMenuNotepad_Click(sender, e)

                Else

                    FileListContextMenuOpen_Click(sender, e)


                End If


            End If

            ManageProcessingListButtons(Suppress)

        Finally

            GlobalLock.ReleaseMutex()

        End Try

    End Sub

#End Region

    Private Sub ToolStripUpDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripUpDirectory.Click
        MyTrace(TraceLevel.Info, "")
        UpDirectory()
    End Sub

#Region "Processing List"

    ''' <summary>
    ''' Add a file to the processing list given its name and path.
    ''' </summary>
    ''' <param name="FileName">String</param>
    ''' <param name="Path">String</param>
    ''' <param name="Delete">Boolean(optional, false)</param>
    ''' <returns>Boolean (False denotes a duplicate file)</returns>
    Friend Function AddFileToProcessingList(ByVal FileName As String, ByVal Path As String, Optional ByVal Delete As Boolean = False) As Boolean

        Dim FI As IO.FileInfo

        MyTrace(TraceLevel.Info, "file=" & FileName & ";path=" & Path)

        ' A .ptpz content listing is cleared and the saved label, font and background are restored
        ' before a real file is added.
        If PTPzListMode Then

            ProcessingListBox.Items.Clear()
            ProcessingLabel.Text = SaveLabel
            ProcessingLabel.Font = SaveFont
            ProcessingListBox.BackColor = SaveBGColor
            PTPzListMode = False

        End If

        ' False is returned here, for duplicates and for missing files alike, so a False result
        ' alone does not tell which case occurred. Only this case writes a status message.
        If Not ByteCheckFileName(FileName) Then
            DisplayStatus("File name contains unsupported characters, cannot process.", "error")
            Return False
        End If

        'zaps the previous ptp if it's the only one in the processing list
        If Not CLIMode AndAlso ProcessingListBox.Items.Count = 1 Then

            If ProcessingListBox.Items(0).Text.ToLower.EndsWith(".ptp") Or ProcessingListBox.Items(0).Text.ToLower.EndsWith(".ptpz") Then

                ProcessingListBox.Items.Clear()

            End If

        End If

        'search for a duplicate file
        For Each Lvi As ListViewItem In ProcessingListBox.Items

            ' A duplicate means the same name in the same folder, ignoring case. ToolTipText holds
            ' each entry's folder.
            If (Lvi.Text.Equals(FileName, StringComparison.InvariantCultureIgnoreCase) And _
                Lvi.ToolTipText.Equals(Path, StringComparison.InvariantCultureIgnoreCase)) Then

                Return False

            End If

        Next

        FI = My.Computer.FileSystem.GetFileInfo(Path & "\" & FileName)

        ' A file that no longer exists is refused without a message.
        If Not FI.Exists Then Return False

        Dim FS As ListViewItem = ProcessingListBox.Items.Add(FI.Name)
        FS.SubItems.Add(FormatFileSize(FI.Length, False))
        FS.SubItems.Add(FI.LastWriteTime)
        FS.ToolTipText = Path
        FS.ImageKey = GetFileIcon(FI.FullName, FileListBox, False, False, False)
        ' Only entries added with Delete carry the "delete" tag; all others keep Nothing.
        If Delete Then FS.Tag = "delete"

        Return True

    End Function

#End Region

    Private Sub ProcessListBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessingListBox.DoubleClick

        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then Exit Sub

        Try

            ' In vault mode a double click opens the tracked file. Otherwise it takes the item off
            ' the list and refreshes the buttons.
            If VaultMode = True Then

                ProcessingListContextOpenTracked_Click(sender, e)

            Else
                ProcessingListBox.SelectedItems(0).Remove()
                ManageProcessingListButtons()

            End If

        Finally

            GlobalLock.ReleaseMutex()

        End Try

    End Sub

#Region "File List Context Menu"

    Private Sub FileListContextAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListContextAdd.Click

        Dim bSuppressListManage As Boolean
        Dim bDelete As Boolean
        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then Exit Sub

        Try

            DisplayStatus("Processing files && folders...", "working")

            ' Holding Shift or Ctrl when the menu was opened marks every file added by this
            ' command, including files found by recursion, with the delete flag.
            If FileListContextMenuShift Or FileListContextMenuControl Then bDelete = True

            For Each FS As ListViewItem In FileListBox.SelectedItems

                If FS.ImageKey = ".folderup" Then Continue For

                ' Any folder key other than ".folderup", including ".folder.sel", is treated as a
                ' folder and expanded recursively.
                If FS.ImageKey.StartsWith(".folder") Then

                    Dim DI As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(CType(FS.Tag, String) + "\" + FS.Text)

                    RecurseFolder(DI, bDelete)

                Else

                    If Not AddFileToProcessingList(FS.Text, CType(FS.Tag, String), bDelete) Then

                        ' When a file is refused, the final button refresh keeps the status
                        ' message instead of showing the count. Refusals inside RecurseFolder do
                        ' not set this.
                        bSuppressListManage = True

                    End If

                End If

                ' Deselecting each handled row leaves only unhandled rows selected.
                FS.Selected = False

            Next

            ManageProcessingListButtons(bSuppressListManage)

        Finally

            GlobalLock.ReleaseMutex()

        End Try

    End Sub

    Friend Sub RecurseFolder(ByVal Folder As IO.DirectoryInfo, Optional ByVal Delete As Boolean = False)

        MyTrace(TraceLevel.Info, Folder.FullName)

        Try

            ' Depth first: subfolders are queued before the folder's own files. Example: A holding
            ' a.txt and subfolder B holding b.txt adds b.txt first. Refused files are ignored
            ' here.
            For Each DI As IO.DirectoryInfo In Folder.GetDirectories

                RecurseFolder(DI, Delete)

            Next

            For Each FI As IO.FileInfo In Folder.GetFiles

                AddFileToProcessingList(FI.Name, FI.DirectoryName, Delete)

            Next

        Catch ex As UnauthorizedAccessException

            MyTrace(TraceLevel.Warning, ex.Message)

        End Try

    End Sub

#End Region

#Region "Processing List Context Menu"

    Private Sub ProcessingListContextMenuRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessingListContextRemove.Click

        MyTrace(TraceLevel.Info, "")

        If Not GlobalLock.WaitOne(1, False) Then Exit Sub

        Try

            If VaultMode = True Then

                ' The vault removals are grouped between BeginUpdate and CommitUpdate, and the
                ' list is then redrawn from the vault instead of removing the rows one by one.
                VaultFile.BeginUpdate()

                For Each Lvi As ListViewItem In ProcessingListBox.SelectedItems

                    RemoveFileFromVault(Lvi.Text, Lvi.ToolTipText)

                Next

                VaultFile.CommitUpdate()
                DisplayVault(False)

            Else

                For Each Lvi As ListViewItem In ProcessingListBox.SelectedItems

                    Lvi.Remove()

                Next

            End If

            ManageProcessingListButtons()

        Finally

            GlobalLock.ReleaseMutex()

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Enables the processing buttons that apply to the current processing list.
    ''' </summary>
    ''' <param name="SuppressFileCount">Boolean(optional, false)</param>
    Friend Sub ManageProcessingListButtons(Optional ByVal SuppressFileCount As Boolean = False)

        MyTrace(TraceLevel.Info, "")

        ' Every action is first disabled and the passphrase box hidden and emptied, so a typed
        ' passphrase is lost whenever the list changes. The branches below only re-enable actions.
        ToolStripSign.Enabled = False
        ToolStripEncrypt.Enabled = False
        ToolStripDecrypt.Enabled = False
        ToolStripClearProcessing.Enabled = False
        ToolStripSignMail.Enabled = False
        ToolStripEncryptMail.Enabled = False
        ToolStripEncryptSfx.Enabled = False
        ToolStripEncryptSfxMail.Enabled = False
        PassPhraseLabel.Visible = False
        PassPhraseBox.Visible = False
        PassPhraseBox.Enabled = False
        PassPhraseBox.Text = ""

        ' While a .ptpz listing is shown, only Clear is offered.
        If PTPzListMode Then

            ToolStripClearProcessing.Enabled = True

        Else

            'can't process drives
            If DriveListDisplayed Then Exit Sub

            If VaultMode Then

                If Not SuppressFileCount Then DisplayStatus(ProcessingListBox.Items.Count.ToString & " file(s) in Vault.", "")

            Else

                If ProcessingListBox.Items.Count <> 0 Then

                    ToolStripClearProcessing.Enabled = True

                    ' A single .ptp or .ptpz enables only Decrypt. Any other single file, or any
                    ' list of two or more, enables the sign and encrypt actions. Example:
                    ' ["x.PTPZ"] gives Decrypt after ToLower, while ["a.ptp", "b.txt"] gives sign
                    ' and encrypt.
                    If ProcessingListBox.Items.Count = 1 Then

                        If ProcessingListBox.Items(0).Text.ToLower.EndsWith(".ptp") Or ProcessingListBox.Items(0).Text.ToLower.EndsWith(".ptpz") Then

                            ToolStripDecrypt.Enabled = True

                        Else

                            ToolStripSign.Enabled = True
                            ToolStripSignMail.Enabled = True
                            ToolStripEncrypt.Enabled = True
                            ToolStripEncryptMail.Enabled = True
                            ToolStripEncryptSfx.Enabled = True
                            ToolStripEncryptSfxMail.Enabled = True

                        End If

                    Else

                        ToolStripSign.Enabled = True
                        ToolStripSignMail.Enabled = True
                        ToolStripEncrypt.Enabled = True
                        ToolStripEncryptMail.Enabled = True
                        ToolStripEncryptSfx.Enabled = True
                        ToolStripEncryptSfxMail.Enabled = True

                    End If

                End If

                If Not SuppressFileCount Then DisplayStatus(ProcessingListBox.Items.Count.ToString & " file(s) to be processed.", "")

            End If

        End If

    End Sub

End Class
