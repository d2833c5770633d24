Option Compare Text

Imports System.Threading
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices.Marshal
Imports System.Collections.ObjectModel
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Upper Menu Event Handlers "

    Private Sub HelpMenuEmailTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuEmailTrace.Click
        Dim AttachmentList As New Collection(Of String)
        Dim TraceZipName As String = PTPFunctions.TempPath & "\PTPTrace"

        Util.MyTrace(TraceLevel.Info, "")
        ' WaitOne waits only 1 ms. If another operation holds GlobalLock, the click is dropped
        ' without a message. The lock is taken before Try, so the Finally releases it only when it
        ' was actually acquired.
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            DisplayStatus("Emailing PTP trace files...", "working")
            Util.ClearDirectory(PTPFunctions.TempPath, True)
            ' Closing the trace flushes and closes the current trace file before it is zipped.
            ' Tracing is reopened after the zip is written, and only when it was on.
            If Not TraceFlag.Level = TraceLevel.Off Then
                Trace.Close()
            End If

            ' Add all trace and exception files into the attachment list 

            AttachmentList.Add(MyAssembly.Location & ".tra")
            AttachmentList.Add(MyAssembly.Location & ".tra.save1")
            AttachmentList.Add(MyAssembly.Location & ".tra.save2")
            AttachmentList.Add(MyAssembly.Location & ".tra.save3")
            AttachmentList.Add(MyAssembly.Location & ".exc")
            AttachmentList.Add(MyAssembly.Location & ".exc.save1")
            AttachmentList.Add(MyAssembly.Location & ".exc.save2")
            AttachmentList.Add(MyAssembly.Location & ".exc.save3")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.tra")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.tra.save1")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.tra.save2")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.tra.save3")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.exc")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.exc.save1")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.exc.save2")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\DalveLix.dll.exc.save3")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.tra")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.tra.save1")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.tra.save2")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.tra.save3")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.exc")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.exc.save1")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.exc.save2")
            AttachmentList.Add(My.Application.Info.DirectoryPath & "\PTPOutLookExpressAddIn.dll.exc.save3")

            ' ZipFiles receives 24 paths. For the client assembly and each of the two add-in DLLs
            ' there is a current .tra and .exc file plus three saved copies of each.
            Util.ZipFiles(TraceZipName, AttachmentList)
            If Not TraceFlag.Level = TraceLevel.Off Then
                Util.OpenTrace()
            End If
            Util.SendEmail(DistribEmail, Util.AssemblyTitle(True) & " " & "Trace file", "OwnerID: " & PTPFunctions.OwnerContact.UserID, TraceZipName)
            DisplayStatus("Done.", "")
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

#End Region

#Region " Upper Menu Help Methods & Handlers "

#End Region

#Region " Upper Menu Settings Methods & Handlers "

    Private Sub SettingsMenuSharing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingsMenuSharing.Click

        ' Display sharing dialog and then do other initialization chores that depend on results of SharingForm dialog

        Dim SharingDialog As New SharingForm

        Util.MyTrace(TraceLevel.Info, "")
        ' This check runs before the lock is taken, so exiting here needs no release.
        If PTPFunctions.PTPHandle = 0 Or PTPFunctions.PTPPassword.Length = 0 Then
            DisplayStatus("Not logged in.", "warning")
            Exit Sub
        End If
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            SharingDialog.ShowDialog()
            ' The sync button is shown only for the Pro edition with contact sync turned on. Its
            ' Tag is "inactive" whenever it is hidden. The spacer is resized after the visibility
            ' changes.
            If PTPFunctions.ProductOptionCode = PTPFunctions.ProductOptionCodes.ProEdition And My.Settings.SyncContacts Then
                ToolStripSync.Enabled = True
                ToolStripSync.Visible = True
                ToolStripSync.Tag = ""
            Else
                ToolStripSync.Enabled = False
                ToolStripSync.Visible = False
                ToolStripSync.Tag = "inactive"
            End If
            ResizeToolStripSpacer()
            SetSharing()
            ChangeCaption(PTPFunctions.OwnerContact.UserID)
        Finally
            SharingDialog.Dispose()
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

#End Region

#Region " ToolStrip Sync Handlers "

    Private Sub ToolStripSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSync.Click
        Util.MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            If PTPFunctions.PTPHandle = 0 Or PTPFunctions.PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
            SyncAccessObject = New SyncAccess(Me)

            ' Ensure an unambiguous state for Sync if the user is re-trying the option after previous failure during Preview

            If My.Settings.SyncSelect Then
                ' After a successful preview the SyncAccess object is kept, because
                ' DownloadButton_Click uses it to finish the sync. The direct path syncs at once
                ' and drops the object.
                If SyncAccessObject.SyncContactsPreview Then
                    RefreshContactList(SyncAccessObject.DownLoadContactList)
                    SetDownloadMode()
                End If
            Else
                SyncAccessObject.SyncContacts()
                RefreshContactList(PTPContacts)
                SyncAccessObject = Nothing
            End If
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Locks the form down to the contact list and the Download and Cancel buttons until one of
    ''' them is clicked. ResetDownloadMode undoes each setting here except CurrentContact, so keep
    ''' the two methods matching.
    ''' </summary>
    Private Sub SetDownloadMode()
        Util.MyTrace(TraceLevel.Info, "")
        FileListBox.Enabled = False
        ProcessingListBox.Enabled = False
        ToolStrip.Enabled = False
        MenuStrip.Enabled = False
        SearchBox.Enabled = False
        SearchBox.Visible = False
        SearchPictureBox.Visible = False
        DownloadButton.Enabled = True
        DownloadButton.Visible = True
        DownloadCancelButton.Enabled = True
        DownloadCancelButton.Visible = True
        ContactListBox.CheckBoxes = True
        CurrentContact = Nothing
    End Sub

    Private Sub ResetDownloadMode()
        Util.MyTrace(TraceLevel.Info, "")
        FileListBox.Enabled = True
        ProcessingListBox.Enabled = True
        ToolStrip.Enabled = True
        MenuStrip.Enabled = True
        SearchBox.Enabled = True
        SearchBox.Visible = True
        SearchPictureBox.Visible = True
        DownloadButton.Enabled = False
        DownloadButton.Visible = False
        DownloadCancelButton.Enabled = False
        DownloadCancelButton.Visible = False
        ContactListBox.CheckBoxes = False
    End Sub

    Private Sub DownloadCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadCancelButton.Click
        Util.MyTrace(TraceLevel.Info, "")
        SyncAccessObject = Nothing
        ResetDownloadMode()
        RefreshContactList(PTPContacts)
        DisplayStatus("Synchronization cancelled.", "warning")
    End Sub

    ''' <summary>
    ''' SetDownloadMode enables this button only after a successful preview has set
    ''' SyncAccessObject. On an exception, download mode is left but the object is kept; the next
    ''' sync click replaces it.
    ''' </summary>
    Private Sub DownloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadButton.Click
        Util.MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            If PTPFunctions.PTPHandle = 0 Or PTPFunctions.PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
            SyncAccessObject.SyncPreview()
            ResetDownloadMode()
            RefreshContactList(PTPContacts)
            SyncAccessObject = Nothing
        Catch ex As Exception
            DisplayStatus(ex, "")
            ResetDownloadMode()
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' In download mode each previewed contact has a check box; a checked one is downloaded.
    ''' </summary>
    Private Sub ContactListBox_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles ContactListBox.ItemChecked
        If DownloadButton.Enabled Then SyncAccessObject.DownLoadContactList.Find(Function(Contact) Contact.UserID.Equals(e.Item.Text, StringComparison.CurrentCulture)).IsSelected = e.Item.Checked
    End Sub

#End Region

#Region "Search Handlers"

    Private Sub SearchBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchBox.KeyDown
        ' Commit Search entry

        If e.KeyCode = Keys.Enter Then
            For Each ThisContact As ListViewItem In ContactListBox.Items
                ' This is a case-insensitive substring match, and only the first matching contact
                ' in list order is selected. An empty search box matches the first contact,
                ' because every string contains the empty string.
                If (ThisContact.Text.ToLower.Contains(SearchBox.Text.ToLower)) Then
                    ContactListBox.SelectedItems.Clear()
                    ThisContact.Selected = True
                    ThisContact.EnsureVisible()
                    Exit For
                End If
            Next
        End If
    End Sub

#End Region

#Region " Help UI Event Handlers "

    Private Sub HelpMenuPurchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuPurchase.Click
        Util.MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            DisplayStatus("Opening " & DistribWebLicense & "...", "working")
            Dim ProcessInfo As ProcessStartInfo
            If OwnerContact Is Nothing Then
                ProcessInfo = New ProcessStartInfo(DistribWebLicense)
            Else
                ProcessInfo = New ProcessStartInfo(DistribWebLicense & "?id=" & OwnerContact.UserID)
            End If
            ' UseShellExecute lets Windows open the URL in the default browser. ErrorDialog
            ' applies only with shell execution and shows a system error dialog if the URL cannot
            ' be opened. There is no Catch, so exceptions reach the caller after the lock is
            ' released.
            ProcessInfo.ErrorDialog = True
            ProcessInfo.UseShellExecute = True
            ' Only the length of the target is traced, so the user ID in the query is not written
            ' to the trace.
            Util.MyTrace(TraceLevel.Verbose, ProcessInfo.FileName.Length.ToString)
            Process.Start(ProcessInfo)
            DisplayStatus("Done.", "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

#End Region

#Region " FileListBox Working Directory History and 'Move Back & Forward in Working Directory List' Support "


    Private Sub AddPathToWorkingDirHistory(ByVal Path As String)
        Dim MenuItems As ToolStripItemCollection
        Dim MenuItem As ToolStripItem

        ' Outlook's temp folder is never recorded, either in the history or in the
        ' recent-directories menu.
        If Util.DirectoriesEqual(Path, CStr(OutLookTempPath)) Then Exit Sub
        Util.MyTrace(TraceLevel.Info, CStr(OutLookTempPath))
        Util.MyTrace(TraceLevel.Info, Path)

        ' Theory of operation: User can click backwards and forewards through the working directory history
        ' list by clicking on the toolstrip left and right arrows.  He can also load directories into the
        ' working directory history list.  If the user has clicked backwards into his history and then 
        ' decides to initiate a new directory operation, we will preserve his history up to but not including
        ' the last item he clicked on (the current item) and remove everything after that. Finalize the operation 
        ' by adding his new selection to the history following his back-click.

        If Not (WorkingDirHistoryIndex = 0) And WorkingDirHistoryIndex < WorkingDirHistory.Count Then
            Do
                WorkingDirHistory.Remove(WorkingDirHistory.Count)
            Loop Until WorkingDirHistory.Count = WorkingDirHistoryIndex
        End If

        WorkingDirHistory.Add(Path)
        WorkingDirHistoryIndex = WorkingDirHistory.Count

        ' If the decrypt directory is not selected manually (it is selected automatically during decrypt operations,
        ' its pre-existing tag in the recent directories list is maintained and it is not promoted upwards in date-order
        ' even though it is selected in front of the user's very eyes.

        If Not Path.Equals(DecryptPath, StringComparison.InvariantCultureIgnoreCase) Then

            ' Do not add the existing current working directory to the recent working directory list a second time (if the directory
            ' is set as the workingdirectory by default during start-up, or the current item when clicked forward while in a looping
            ' history). 

            MenuItems = FileMenuRecentDirectories.DropDownItems
            ' Only the newest entry, at the bottom of the menu, is checked, so a path can still
            ' appear further up. Option Compare Text makes this comparison ignore case. Once the
            ' menu holds 10 items, the oldest one at the top is dropped before the new one is
            ' appended, so there are never more than 10.
            If (MenuItems.Count = 0) OrElse (Not Path = MenuItems.Item(MenuItems.Count - 1).Text) Then
                If MenuItems.Count > 9 Then MenuItems.RemoveAt(0)
                MenuItem = MenuItems.Add(Path)
                AddHandler MenuItem.Click, AddressOf FileMenuRecentDirectoriesDirectory_Click
            End If
        End If
    End Sub

    Private Sub ManageWorkingDirHistoryButtons()
        ' Disable Next or Prev directory toolstrip button when we are at the beginning or end of the list of recent 
        ' directories in this session

        Util.MyTrace(TraceLevel.Verbose, "")
        ' The Prev and Next handlers do no bounds checks. They stay within 1 to Count only because
        ' these buttons are disabled at index 1 and at Count.
        If WorkingDirHistoryIndex = 1 Then
            ToolStripWorkingDirPrev.Enabled = False
        Else
            ToolStripWorkingDirPrev.Enabled = True
        End If
        If WorkingDirHistoryIndex = WorkingDirHistory.Count Then
            ToolStripWorkingDirNext.Enabled = False
        Else
            ToolStripWorkingDirNext.Enabled = True
        End If
    End Sub

    Private Sub ToolStripWorkingDirPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripWorkingDirPrev.Click
        Util.MyTrace(TraceLevel.Verbose, "")
        WorkingDirHistoryIndex -= 1
        WorkingPath = DisplayWorkingDirectory(CStr(WorkingDirHistory.Item(WorkingDirHistoryIndex)), True)
    End Sub

    Private Sub ToolStripWorkingDirNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripWorkingDirNext.Click
        Util.MyTrace(TraceLevel.Verbose, "")
        WorkingDirHistoryIndex += 1
        WorkingPath = DisplayWorkingDirectory(CStr(WorkingDirHistory.Item(WorkingDirHistoryIndex)), True)
    End Sub
    Private Sub FileListContextMenuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileListContextPaste.Click
        Dim Format As String
        Dim Formats() As String
        Dim DropEffect As DragDropEffects
        Dim DropInfoStream As MemoryStream
        Dim FileList As New StringCollection

        Util.MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try

            ' Peek and trace clipboard contents

            Formats = Clipboard.GetDataObject().GetFormats()
            For Each Format In Formats
                Dim FormatData As Object = Clipboard.GetData(Format)
                If FormatData IsNot Nothing Then Util.MyTrace(TraceLevel.Verbose, Format & ": " & FormatData.GetType.FullName)
            Next

            ' Capture and set the drop effect being passed in via the clipboard (cut or copy)

            DropInfoStream = CType(Clipboard.GetData("Preferred DropEffect"), MemoryStream)
            If DropInfoStream Is Nothing Then
                DropEffect = DragDropEffects.Copy
            Else
                ' The first byte of the "Preferred DropEffect" stream carries the effect flags.
                ' Only an exact Move (2) is treated as a cut. Any other value, including combined
                ' flags such as Copy Or Link (5), takes the copy path, as does a missing entry.
                DropEffect = CType(DropInfoStream.ReadByte, DragDropEffects)
            End If

            ' Capture the filelist from the clipboard

            FileList = Clipboard.GetFileDropList
            If DropEffect = DragDropEffects.Move Then
                DisplayStatus("Moving " & FileList.Count.ToString & " file(s)...", "working")
            Else
                DisplayStatus("Copying " & FileList.Count.ToString & " file(s)...", "working")
            End If

            ' Do the file copy or move

            Try
                ' Each file goes into WorkingPath under its own name. With AllDialogs the shell
                ' shows progress and asks before overwriting. A cancel or failure on any file ends
                ' the loop through the Catch below. Later files are then skipped, the clipboard is
                ' kept, and "Done." is still shown.
                For Each ThisItem As String In FileList
                    If DropEffect = DragDropEffects.Move Then
                        Util.MyTrace(TraceLevel.Verbose, "Move " & ThisItem & " to " & WorkingPath & "\" & Path.GetFileName(ThisItem))
                        My.Computer.FileSystem.MoveFile(ThisItem, WorkingPath & "\" & Path.GetFileName(ThisItem), Microsoft.VisualBasic.FileIO.UIOption.AllDialogs)
                    Else
                        Util.MyTrace(TraceLevel.Verbose, "Copy " & ThisItem & " to " & WorkingPath & "\" & Path.GetFileName(ThisItem))
                        ' Mono's My.Computer.FileSystem.CopyFile with a UIOption copies a folder.
                        FileIO.FileSystem.CopyFile(ThisItem, WorkingPath & "\" & Path.GetFileName(ThisItem), Microsoft.VisualBasic.FileIO.UIOption.AllDialogs)
                    End If
                Next

                ' If move, clear the clipboard

                If DropEffect = DragDropEffects.Move Then
                    ' After a move the source paths no longer exist, so the list is removed from
                    ' the clipboard to stop a second paste from trying them again.
                    Clipboard.Clear()
                End If
            Catch
            End Try
            DisplayStatus("Done.", "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Private Sub FileMenuRecentDirectoriesDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Util.MyTrace(TraceLevel.Info, CType(sender, ToolStripItem).Text)
        WorkingPath = DisplayWorkingDirectory(CType(sender, ToolStripItem).Text, False)
    End Sub

#End Region

#Region " ToolStrip Event Handlers "

    Private Sub ToolStripHome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripHome.Click
        Util.MyTrace(TraceLevel.Verbose, "")
        WorkingPath = DisplayWorkingDirectory(My.Settings.HomePath, False)
    End Sub

#End Region

#Region " Inactivity Timer Support "

    Private Sub MainForm_Activity(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Deactivate
        InactivityCounter = 0
    End Sub

    Private Sub Control_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FileListBox.MouseDown, ProcessingListBox.MouseDown, ContactListBox.MouseDown, FileMenu.MouseDown, SearchBox.MouseDown, SettingsMenu.MouseDown, ToolStrip.MouseClick, HelpMenu.MouseDown
        InactivityCounter = 0
    End Sub
#End Region

#Region " Data Vault Support "

    Friend Sub ToolStripVault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripVault.Click
        SwitchVault(ToolStripVault.Checked, "", True)
    End Sub

    Delegate Sub _SwitchVault(ByVal VaultOpen As Boolean, ByVal VaultFileName As String, ByVal Lock As Boolean)

    Friend Sub SwitchVault(ByVal VaultOpen As Boolean, Optional ByVal VaultFileName As String = "", Optional ByVal Lock As Boolean = True)

        Dim VaultDelegate As _SwitchVault

        ' Switch the data vault on or off based on value of VaultOpen

        ' This routine has to handle re-entrancy because the VaultFile Add function calls back into it.  The reason
        ' for the callback is that OpenVault has to run during DecryptFile processing because the vault pw is 
        ' derived during decryption of the .ptpx file.  However, during initial decrypt, it is opened once as part
        ' of the decrypt process, then a second (identical) time as essentially a call-back to this routine.  When
        ' we re-enter this routine via this callback, by the time we exit the re-entrant instantiation, the 
        ' VaultMode variable has already been set appropriately to the desired state. It has to be set prior to
        ' calling OpenVault, and since the call to this routine to set it comes from the outside world and sets it
        ' to the desired value, I setup this routine to check whether the VaultMode variable has already been set
        ' correctly at the end of OpenVault, and then we just exit this re-entrant instance of SwitchVault.

        If Not VaultEnabled Or VaultOpen = VaultMode Then Exit Sub       ' If member_level does not specify access to vaults or no change then exit

        If Lock AndAlso Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        If ProcessingListBox.InvokeRequired Then

            ' If we are not on the main thread, then re-assign this routine to the UI thread during a complete exit for the re-entry

            VaultDelegate = New _SwitchVault(AddressOf SwitchVault)
            ' Invoke blocks until the UI-thread call has finished, so the ReleaseMutex below runs
            ' only after the switch is complete. The re-entered call is passed Lock False, so its
            ' Finally does not release the mutex as well.
            Try
                Invoke(VaultDelegate, New Object() {VaultOpen, VaultFileName, False})
            Finally
                If Lock Then GlobalLock.ReleaseMutex()
            End Try

        Else
            ' Execute only when running on the UI thread

            If VaultFileName.Length = 0 Then VaultFileName = VaultPath & "\Vault.ptpv" ' If the filename is not passed in, default to the user's vault file
            Util.MyTrace(TraceLevel.Verbose, "vaultmode=" & VaultMode.ToString & ",vaultopen=" & VaultOpen.ToString & ",file=" & VaultFileName)
            ' A PTPz listing replaces the panel's label, font and colour. They are restored before
            ' either branch runs, so the open branch saves the normal values and not the
            ' listing's.
            If PTPzListMode Then
                ProcessingListBox.Items.Clear()
                ProcessingLabel.Text = SaveLabel
                ProcessingLabel.Font = SaveFont
                ProcessingListBox.BackColor = SaveBGColor
                PTPzListMode = False
            End If
            Try

                ' If we do not have an active session, turn off the vault button immediately (in case this
                ' routine was called directly by a user because the button is highlighted)

                If PTPHandle = 0 Or PTPPassword.Length = 0 Then
                    ToolStripVault.Checked = False
                    Throw New ProgramException("Not logged in. Vault not available.", 1)
                End If

                If VaultOpen Then
                    SaveLabel = ProcessingLabel.Text
                    SaveBGColor = ProcessingListBox.BackColor
                    SaveFont = ProcessingLabel.Font
                    ProcessingListBox.BackColor = System.Drawing.Color.LightYellow
                    ProcessingLabel.Text = "Data Vault Contents"
                    ProcessingLabel.Font = New Font(ProcessingLabel.Font, FontStyle.Bold)
                    ' VaultMode changes only after OpenVault returns. If OpenVault throws,
                    ' VaultMode keeps its old value and the Catch below shows the error. The
                    ' label, font and colour were saved above so that the close branch can restore
                    ' them.
                    Try
                        OpenVault(VaultFileName)
                    Catch
                        ProcessingLabel.Text = SaveLabel
                        ProcessingLabel.Font = SaveFont
                        ProcessingListBox.BackColor = SaveBGColor
                        Throw
                    End Try
                    VaultMode = VaultOpen
                    ' VaultEnabled is always True at this point, because the method exits early
                    ' when it is not.
                    ToolStripVault.Checked = VaultEnabled
                    ' The lower panel stays hidden while the vault is open and is shown again on
                    ' close.
                    SplitContainer1.Panel2Collapsed = True
                    DisplayVault(False)
                Else
                    ' VaultMode and the button are cleared before CloseVault runs, so a throw from
                    ' CloseVault still leaves VaultMode False.
                    VaultMode = VaultOpen
                    ToolStripVault.Checked = VaultOpen
                    CloseVault()
                    SplitContainer1.Panel2Collapsed = False
                    ProcessingListBox.Items.Clear()
                    ProcessingLabel.Text = SaveLabel
                    ProcessingLabel.Font = SaveFont
                    ProcessingListBox.BackColor = SaveBGColor
                    ManageProcessingListButtons(False)
                End If
            Catch ex As Exception
                DisplayStatus(ex, "error")
            Finally
                If Lock Then GlobalLock.ReleaseMutex()
            End Try
        End If
    End Sub

    Delegate Sub _DisplayVault(ByVal SuppressFileCount As Boolean)

    Friend Sub DisplayVault(Optional ByVal SuppressFileCount As Boolean = False)
        ' The enumerator is taken from VaultFile before the thread check. Reset restarts it so
        ' that every entry is listed, in the archive's order.
        Dim ZipEnum As IEnumerator = VaultFile.GetEnumerator
        Dim VaultEntry As ZipEntry
        Dim DisplayVaultDelegate As _DisplayVault

        ' Load the processing listbox with the current data vault contents

        Util.MyTrace(TraceLevel.Info, "")
        If ProcessingListBox.InvokeRequired Then
            DisplayVaultDelegate = New _DisplayVault(AddressOf DisplayVault)
            Invoke(DisplayVaultDelegate, New Object() {SuppressFileCount})
        Else
            ProcessingListBox.Items.Clear()
            ZipEnum.Reset()
            Do While ZipEnum.MoveNext
                VaultEntry = CType(ZipEnum.Current, ZipEntry)
                AddVaultFileToProcessingList(VaultEntry)
            Loop
            ManageProcessingListButtons(SuppressFileCount)
        End If
    End Sub

    Friend Function AddVaultFileToProcessingList(ByVal VaultEntry As ZipEntry) As Boolean

        Dim ExtraData As ZipExtraData
        Dim VaultSourcePath As String
        Dim ListItem As System.Windows.Forms.ListViewItem
        Dim FileSize As Long
        Dim WriteTime As Date
        Dim TempPath As String = Nothing

        ' Add a file stored in the User Vault to the processing list

        Util.MyTrace(TraceLevel.Info, VaultEntry.Name)
        ListItem = ProcessingListBox.Items.Add(VaultEntry.Name)
        ListItem.ImageKey = GetFileIcon(VaultEntry.Name, ProcessingListBox, False, False, False)

        ' If VaultSourcePath is populated, put it in the ToolTipText.  If the file still
        ' exists in its original source path (other than the temp path), or if it is
        ' found elsewhere on disk, set the ForeColor of the file red.

        ExtraData = New ZipExtraData(VaultEntry.ExtraData)
        ' The source folder comes from the entry's extra data. Entries added by hand have none, so
        ' they get no tooltip and keep the default colour.
        VaultSourcePath = CStr(Util.GetZipExDataValue(ExtraData, ZipExDataID.FileSourcePath, Nothing, Nothing))
        If VaultSourcePath IsNot Nothing AndAlso VaultSourcePath.Length > 0 Then
            ListItem.ToolTipText = VaultSourcePath
            ' ToolTipText keeps only the folder; only the local variable becomes the full file
            ' path.
            VaultSourcePath &= "\" & ListItem.Text
            ' Red marks a file that still exists outside the vault. That is either at its recorded
            ' source path, unless that path is TempPath, or wherever CheckFileOnDisk finds it. A
            ' location found that way is added as a second tooltip line when it differs from the
            ' source folder.
            If Not ListItem.ToolTipText.Equals(PTPFunctions.TempPath, StringComparison.InvariantCultureIgnoreCase) AndAlso My.Computer.FileSystem.FileExists(VaultSourcePath) Then
                ListItem.ForeColor = System.Drawing.Color.Red
            Else
                If CheckFileOnDisk(ListItem.Text, TempPath) Then
                    ListItem.ForeColor = System.Drawing.Color.Red
                    If TempPath IsNot Nothing AndAlso Not TempPath.Equals(ListItem.ToolTipText, StringComparison.InvariantCultureIgnoreCase) Then
                        ListItem.ToolTipText &= vbCrLf & TempPath
                    End If
                End If
            End If
        Else

            ' FileSourcePath does not exist because this file was manually added to the Vault.

        End If

        ' Set file length

        FileSize = CLng(Util.GetZipExDataValue(ExtraData, ZipExDataID.FileSize, FileSize.GetType, VaultEntry.Size))
        ListItem.SubItems.Add(FormatFileSize(FileSize, False))

        ' Set file write time

        WriteTime = CDate(Util.GetZipExDataValue(ExtraData, ZipExDataID.FileLastWriteTime, Nothing, Format(VaultEntry.DateTime, "")))
        ListItem.SubItems.Add(CStr(WriteTime))

        Return True
    End Function

    Private Sub FileListContextVaultAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileListContextVaultAdd.Click
        Dim DirInfo As System.IO.DirectoryInfo
        Dim FileAdded As Boolean
        Dim AddedOnlyNewFiles As Boolean
        Dim DeleteSourceFiles As Boolean
        Dim LV As ListViewItem

        ' Add the selected file(s) and/or folders to the data vault; return the file or folder to the vault if
        ' it was previously decrypted in this session and exists in the processing listbox.  If nothing is
        ' already in the vault (i.e., OpenVault) then OpenVault processing will occur in addition to the file
        ' add

        Util.MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        DisplayStatus("Processing files && folders...", "working")
        ' This thread already holds GlobalLock here. A Mutex can be taken again by the thread that
        ' owns it, so the WaitOne inside SwitchVault succeeds and its ReleaseMutex only undoes
        ' that second hold. The vault is opened first so every add below goes into an open vault;
        ' if it is already open, SwitchVault returns at once.
        SwitchVault(True, "", True)
        Try

            ' Check for the delete source files option and set flag appropriately

            If FileListContextMenuShift Or FileListContextMenuControl Or (ModifierKeys And Keys.Control) = Keys.Control Then DeleteSourceFiles = True

            ' Process each item in the selected items list using its ImageKey

            For Each LV In FileListBox.SelectedItems
                Dim FileInfo As System.IO.FileInfo
                ' Folders are recognised by an ImageKey starting with ".folder". Tag holds the
                ' parent directory, so Tag\Text is the full path.
                If LV.ImageKey.StartsWith(".folder") Then

                    ' Handle folders because their contents are not already expanded and are not already in the vault

                    DirInfo = My.Computer.FileSystem.GetDirectoryInfo(CStr(LV.Tag + "\" + LV.Text))
                    ' If the delete source files option has been specified, delete the folder
                    ' once all of its files have been added

                    If VaultRecurseFolder(DirInfo, DeleteSourceFiles) AndAlso DeleteSourceFiles Then
                        Try
                            ' A delete failure is only traced, and the next item is processed.
                            My.Computer.FileSystem.DeleteDirectory(DirInfo.FullName, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
                        Catch ex As Exception
                            Util.MyTrace(TraceLevel.Error, ex.ToString)
                        End Try
                    End If
                Else
                    ' A True result leads to wiping and deleting the source when that was
                    ' requested. A False result keeps the source and makes DisplayVault run with
                    ' SuppressFileCount True.
                    FileAdded = AddFileToVault(LV.Text, CStr(LV.Tag), "", True, True)
                    If FileAdded Then
                        If DeleteSourceFiles Then

                            ' If the delete source files option has been specified, delete the file

                            FileInfo = My.Computer.FileSystem.GetFileInfo(CStr(LV.Tag + "\" + LV.Text))
                            ' The file is wiped first and then deleted. A delete failure is only
                            ' traced.
                            WipeFile(FileInfo)
                            Try
                                My.Computer.FileSystem.DeleteFile(CStr(LV.Tag + "\" + LV.Text))
                            Catch ex As Exception
                                Util.MyTrace(TraceLevel.Error, ex.ToString)
                            End Try
                        End If
                    Else

                        ' The file already existed in the vault.  It would be unexpected to delete a source file that already
                        ' existed in the vault, so don't bother wiping and deleting it as it has already been copied to the PTP.
                        ' Set this to True here to refresh the entire vaultfile listbox when all of the desired files have 
                        ' been added to the vault.

                        AddedOnlyNewFiles = True
                    End If
                End If
                ' Each item is deselected once it is handled. If an exception ends the loop, only
                ' the unhandled items stay selected.
                LV.Selected = False
            Next
            DisplayVault(AddedOnlyNewFiles)
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Works depth-first: every subfolder is handled before the files of this folder. With
    ''' DeleteSource, each added file is wiped and deleted; the result is True when every file was
    ''' added, and an empty folder adds nothing.
    ''' </summary>
    Friend Function VaultRecurseFolder(ByVal Folder As System.IO.DirectoryInfo, Optional ByVal DeleteSource As Boolean = False) As Boolean

        ' Add the folder contents to the data vault recursively

        Util.MyTrace(TraceLevel.Info, Folder.FullName)
        VaultRecurseFolder = True
        Dim SubFolderList() As System.IO.DirectoryInfo = Folder.GetDirectories
        For Each SubFolder As System.IO.DirectoryInfo In SubFolderList
            If Not VaultRecurseFolder(SubFolder, DeleteSource) Then VaultRecurseFolder = False
        Next
        Dim FileList() As System.IO.FileInfo = Folder.GetFiles()
        For Each ThisFile As System.IO.FileInfo In FileList
            If Not AddFileToVault(ThisFile.Name, ThisFile.DirectoryName, "", True, True) Then
                VaultRecurseFolder = False
            ElseIf DeleteSource Then
                WipeFile(ThisFile)
                ThisFile.Delete()
            End If
        Next
    End Function

#End Region

End Class
