' Keeps the form's file list in step with a watched working folder, moves up a folder or to the
' drive list, opens selected files, and moves contacts and the whole database in and out of export
' files. Most handlers first take GlobalLock with a 1 ms wait; if another handler holds it, they
' return without doing anything, and they release it in Finally. Contact and database work needs a
' non-zero PTPHandle and a non-empty PTPPassword, and first calls SwitchVault(False, "", True).
' Database export and import stage Vault.ptpv and Contacts.ptpc in DataPath()\Data.ptp alongside
' the export or import call. Option Compare Text makes the = and <> string operators in this file
' case-insensitive, but it does not affect String.Equals or StartsWith.
Option Compare Text
Imports System.Security
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports System.Windows.Forms

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds one row of FileListBox for a new entry. Rows are keyed by file name, so an existing
    ''' row with the same key is removed first to avoid a duplicate. Folder rows carry their full
    ''' path in Tag. File rows carry their parent folder in Tag, plus size and last-write-time
    ''' subitems.
    ''' </summary>
    Private Sub WorkingDirectoryWatcher_Created(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles WorkingDirectoryWatcher.Created
        MyTrace(TraceLevel.Info, e.FullPath)
        ' The ptptest.txt file never gets a row, whatever its case, because the comparison ignores
        ' case.
        If e.Name.Equals("ptptest.txt", StringComparison.InvariantCultureIgnoreCase) Then Exit Sub
        Dim FileListItem As ListViewItem = FileListBox.Items(e.Name)
        If FileListItem IsNot Nothing Then
            ' The existing Temp folder row is left as it is, and the event is dropped without
            ' adding a new row.
            If FileListItem.ImageKey.StartsWith(".folder") And FileListItem.Text.Equals("Temp") Then Exit Sub
            FileListItem.Remove()
        End If
        If My.Computer.FileSystem.DirectoryExists(e.FullPath) Then
            FileListItem = FileListBox.Items.Add(e.Name, e.Name, GetFileIcon(e.FullPath, FileListBox, True, False, False))
            FileListItem.Tag = e.FullPath
        Else
            Try
                Dim FileInfo As FileInfo = My.Computer.FileSystem.GetFileInfo(e.FullPath)
                FileListItem = FileListBox.Items.Add(FileInfo.Name, FileInfo.Name, GetFileIcon(FileInfo.FullName, FileListBox, False, False, False))
                FileListItem.SubItems.Add(Util.FormatFileSize(FileInfo.Length, False))
                FileListItem.SubItems.Add(FileInfo.LastWriteTime)
                FileListItem.Tag = FileInfo.DirectoryName
            Catch
                ' The row is added before the size is read, which fails for a file already gone.
                If FileListItem IsNot Nothing Then FileListItem.Remove()
                FileListItem = Nothing
            End Try
        End If
        If FileListItem IsNot Nothing Then FileListItem.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Removes the row keyed by the deleted name. In vault mode the vault view is also redrawn.
    ''' </summary>
    Private Sub WorkingDirectoryWatcher_Deleted(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles WorkingDirectoryWatcher.Deleted
        MyTrace(TraceLevel.Info, e.FullPath)
        If e.Name.Equals("ptptest.txt", StringComparison.InvariantCultureIgnoreCase) Then Exit Sub
        Dim FileListItem As ListViewItem = FileListBox.Items(e.Name)
        If FileListItem IsNot Nothing Then
            ' This exits before the vault refresh, so deleting the Temp folder changes neither the
            ' list nor the vault view.
            If FileListItem.ImageKey.StartsWith(".folder") And FileListItem.Text.Equals("Temp") Then Exit Sub
            FileListItem.Remove()
        End If
        If VaultMode Then DisplayVault(False)
    End Sub

    ''' <summary>
    ''' Unlike the created and deleted handlers, this has no ptptest.txt or Temp filter. The old row
    ''' is dropped, and a row is built for the new name exactly as a new entry would be.
    ''' </summary>
    Private Sub WorkingDirectoryWatcher_Renamed(ByVal sender As Object, ByVal e As RenamedEventArgs) Handles WorkingDirectoryWatcher.Renamed
        MyTrace(TraceLevel.Info, e.OldFullPath & "->" & e.FullPath)
        Dim FileListItem As ListViewItem = FileListBox.Items(e.OldName)
        If FileListItem IsNot Nothing Then
            FileListItem.Remove()
            ' Clearing the variable means the Catch below can only remove a row added in this
            ' call, never the old row again.
            FileListItem = Nothing
        End If
        Try
            If My.Computer.FileSystem.DirectoryExists(e.FullPath) Then
                FileListItem = FileListBox.Items.Add(e.Name, e.Name, GetFileIcon(e.FullPath, FileListBox, True, False, False))
                FileListItem.Tag = e.FullPath
            Else
                Dim FileInfo As FileInfo = My.Computer.FileSystem.GetFileInfo(e.FullPath)
                FileListItem = FileListBox.Items.Add(FileInfo.Name, FileInfo.Name, GetFileIcon(FileInfo.FullName, FileListBox, False, False, False))
                FileListItem.SubItems.Add(Util.FormatFileSize(FileInfo.Length, False))
                FileListItem.SubItems.Add(FileInfo.LastWriteTime)
                FileListItem.Tag = FileInfo.DirectoryName
            End If
            ' If the renamed file vanished before its length was read, the Catch removes the
            ' half-built row.
            FileListItem.EnsureVisible()
        Catch
            If FileListItem IsNot Nothing Then FileListItem.Remove()
        End Try
    End Sub

	''' <summary>
	''' Moves the working path to its parent and redisplays it. For example, C:\Users becomes C:\. A
	''' root such as C:\ has no parent, so the drive list is shown instead and WorkingPath stays
	''' unchanged.
	''' </summary>
	Private Sub UpDirectory()
		MyTrace(TraceLevel.Info, "")
		If Not GlobalLock.WaitOne(1, False) Then Exit Sub
		Try
			Dim DirInfo As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(PTPFunctions.WorkingPath)
			If DirInfo.Parent Is Nothing Then
				Dim LogicalDrives() As String = Environment.GetLogicalDrives()
				DisplayDrives(LogicalDrives)
			Else
				PTPFunctions.WorkingPath = DirInfo.Parent.FullName
				DisplayWorkingDirectory(PTPFunctions.WorkingPath, False)
			End If
		Finally
			GlobalLock.ReleaseMutex()
		End Try
	End Sub

    ''' <summary>
    ''' Shell-opens each selected file with its associated program. Folders and names rejected by
    ''' ApprovedExtension are skipped.
    ''' </summary>
    Private Sub FileListContextMenuOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FileListContextOpen.Click
        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            DisplayStatus("Opening file...", "working")
            For Each LVI As ListViewItem In FileListBox.SelectedItems
                If Not LVI.ImageKey.StartsWith(".folder") AndAlso ApprovedExtension(LVI.Text) Then
                    ' The path is built from WorkingPath and the row text, not from the row's Tag.
                    Dim pInfo As New ProcessStartInfo(PTPFunctions.WorkingPath & "\" & LVI.Text)
                    pInfo.UseShellExecute = True
                    MyTrace(TraceLevel.Verbose, pInfo.FileName)
                    Process.Start(pInfo)
                End If
            Next
            DisplayStatus("Done.", "")
        Catch e1 As Exception
            DisplayStatus(e1, "error")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a .ptpc file name, defaulting to the owner's UserID, and writes it with
    ''' ExportContacts. A cancelled dialog raises StatusException, which reaches the user through
    ''' DisplayStatus like any other error.
    ''' </summary>
    Private Sub FileMenuExportContacts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileMenuExportContacts.Click
		MyTrace(TraceLevel.Info, "")
		If Not GlobalLock.WaitOne(1, False) Then Exit Sub
		Try
			If PTPHandle = 0 Or PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
			SwitchVault(False, "", True)
			DisplayStatus("Exporting Contacts to file...", "working")
			SaveFileDialog.Title = "File name for Exported Contacts"
			SaveFileDialog.DefaultExt = "ptpc"
			SaveFileDialog.Filter = "Contact Export files (*.ptpc)|*.ptpc"
			SaveFileDialog.InitialDirectory = PTPFunctions.WorkingPath
			SaveFileDialog.FileName = OwnerContact.UserID
			If SaveFileDialog.ShowDialog(Me) = DialogResult.Cancel Then Throw New StatusException("Export cancelled.")
			ExportContacts(SaveFileDialog.FileName)
			DisplayStatus("Done.", "")
		Catch ex As Exception
			DisplayStatus(ex, "")
		Finally
			GlobalLock.ReleaseMutex()
		End Try
	End Sub

    ''' <summary>
    ''' Writes a ContactList document whose root carries the owner's UserID and IdentityCode, each
    ''' passed through EncryptString. The import handler later decrypts and compares these two
    ''' values to reject files made by someone else. Only contacts with an Index greater than 0 are
    ''' written, one Contact.ToXml element each.
    ''' </summary>
    Private Sub ExportContacts(ByVal FileName As String)
        Dim XML As New XmlDocument
        MyTrace(TraceLevel.Info, FileName)
        Dim ContactsDocElement As XmlElement = XML.CreateElement("ContactList")
        Dim ContactsDocAttribute As XmlAttribute
        ContactsDocAttribute = XML.CreateAttribute("userid")
        ContactsDocAttribute.Value = EncryptString(OwnerContact.UserID)
        ContactsDocElement.Attributes.Append(ContactsDocAttribute)
        ContactsDocAttribute = XML.CreateAttribute("idcode")
        ContactsDocAttribute.Value = EncryptString(OwnerContact.IdentityCode)
        ContactsDocElement.Attributes.Append(ContactsDocAttribute)
        ContactsDocAttribute = XML.CreateAttribute("version")
        ContactsDocAttribute.Value = AssemblyInfoVersion()
        ContactsDocElement.Attributes.Append(ContactsDocAttribute)
        ContactsDocAttribute = XML.CreateAttribute("system")
        ContactsDocAttribute.Value = My.Computer.Name
        ContactsDocElement.Attributes.Append(ContactsDocAttribute)
        ContactsDocAttribute = XML.CreateAttribute("created")
        ' The DateTime is converted implicitly to the attribute's string, so its text format
        ' follows the current culture.
        ContactsDocAttribute.Value = Now.ToUniversalTime
        ContactsDocElement.Attributes.Append(ContactsDocAttribute)
        ' XmlDocument requires the declaration to come before the root element, so it is appended
        ' first.
        XML.AppendChild(XML.CreateXmlDeclaration("1.0", "", ""))
        XML.AppendChild(ContactsDocElement)
        For Each Contact As Contact In PTPFunctions.PTPContacts
            If Contact.Index > 0 Then ContactsDocElement.AppendChild(Contact.ToXml(XML))
            ' DoEvents keeps the window responsive while a long contact list is serialized.
            Application.DoEvents()
        Next
        XML.Save(FileName)
    End Sub

    ''' <summary>
    ''' Imports a .ptpc file made by the logged-in owner. For each contact, the user chooses on a
    ''' name clash. i counts only imported contacts: 5 entries with one skipped gives "4 Contacts
    ''' updated".
    ''' </summary>
    Private Sub FileMenuImportContacts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileMenuImportContacts.Click
        Dim i As Integer
        Dim ContactsDocument As New XmlDocument
        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            If PTPHandle = 0 Or PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
            SwitchVault(False, "", True)
            DisplayStatus("Importing Contacts from file...", "working")
            OpenFileDialog.Filter = "Contact Export files (*.ptpc)|*.ptpc"
            OpenFileDialog.Title = "Open Contact Export file"
            OpenFileDialog.InitialDirectory = PTPFunctions.WorkingPath
            OpenFileDialog.DefaultExt = "ptpc"
            OpenFileDialog.FileName = OwnerContact.UserID
            If OpenFileDialog.ShowDialog(Me) = DialogResult.Cancel Then Throw New StatusException("Import cancelled.")
            Try
                MyTrace(TraceLevel.Info, OpenFileDialog.FileName)
                ' Any load failure, such as a missing file or bad XML, is rethrown as a
                ' ProgramException carrying the parser's message.
                ContactsDocument.Load(OpenFileDialog.FileName)
            Catch e1 As Exception
                Throw New ProgramException("Open of Contact Export file failed: " & e1.Message)
            End Try
            Dim ContactsDocElement As XmlElement = ContactsDocument.DocumentElement
            Dim UserIDAttribute As XmlAttribute
            Dim IdentityCodeAttribute As XmlAttribute
            Dim VersionAttribute As XmlAttribute
            VersionAttribute = ContactsDocElement.Attributes.GetNamedItem("version")
            UserIDAttribute = ContactsDocElement.Attributes.GetNamedItem("userid")
            IdentityCodeAttribute = ContactsDocElement.Attributes.GetNamedItem("idcode")
			' If the userid or idcode attribute is missing, GetNamedItem returns Nothing and the
			' .Value access throws, which the outer Catch reports. Because of Option Compare Text,
			' the decrypted values match the owner's values regardless of case.
			If DecryptString(UserIDAttribute.Value) <> OwnerContact.UserID Or DecryptString(IdentityCodeAttribute.Value) <> OwnerContact.IdentityCode Then
				Throw New ProgramException("Export file not generated by you. Cannot Import.")
			End If
			Dim ContactElement As XmlElement
			' Each child node is cast to XmlElement, so the root is expected to hold only contact
			' elements.
			For Each ContactElement In ContactsDocElement.ChildNodes
				Dim UserIDElement As XmlElement
				UserIDElement = ContactElement("UserID")
				MyTrace(TraceLevel.Verbose, "importing: " & UserIDElement.InnerText)
				If GetContact(UserIDElement.InnerText) IsNot Nothing Then
					Dim Result As MsgBoxResult
					Result = Util.xMsgBox("A contact with the name \b " & UserIDElement.InnerText & " \b0 already exists in your Contacts List." & vbCrLf & vbCrLf & "Click Yes to \b Overwrite \b0 the old Conact." & vbCrLf & vbCrLf & "Click No to \b Skip \b0 this Contact." & vbCrLf & vbCrLf & "Click Cancel to \b Stop \b0 the Import operation.", MessageBoxIcon.Exclamation, MessageBoxButtons.YesNoCancel, Util.AssemblyTitle(True), UserIDElement.InnerText.Length)
					Select Case Result
						Case MsgBoxResult.Yes
							ImportContact(ContactElement)
						Case MsgBoxResult.No
							' Skipped contacts bypass both the counter and DoEvents.
							Continue For
						Case MsgBoxResult.Cancel
							' Cancel stops the whole loop. Contacts already imported stay
							' imported, but the final RefreshContactList and count message are
							' skipped.
							Throw New StatusException("Contact Import cancelled.")
					End Select
				Else
					ImportContact(ContactElement)
				End If
				i += 1
                Application.DoEvents()
			Next
			RefreshContactList(PTPFunctions.PTPContacts)
			DisplayStatus("Done. " & i.ToString & " Contacts updated.", "")
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Brings one exported contact element into the contact list, then overlays the element's
    ''' remaining fields with FromXml and marks the contact Imported. An empty Record creates a
    ''' local, user-created contact. Otherwise PTPFunctions.ImportContactRecord handles the record
    ''' text.
    ''' </summary>
    Public Sub ImportContact(ByVal ContactElement As XmlElement)
		Dim UserIDElement As XmlElement = ContactElement("UserID")
		MyTrace(TraceLevel.Info, UserIDElement.InnerText)
		' Contacts are saved before the import and before the LoadContacts reload at the end of
		' this method.
		SaveContacts()
		Dim RecordElement As XmlElement = ContactElement("Record")
		Dim Contact As Contact
		' If the element has no Record child, RecordElement is Nothing and this line throws to the
		' caller.
		If RecordElement.InnerText = "" Then
			Contact = New Contact
			Contact.UserID = UserIDElement.InnerText
			Contact.UserCreated = True
			AddSettingsContact(Contact)
		Else
            Try
                PTPFunctions.ImportContactRecord(UserIDElement.InnerText, RecordElement.InnerText)
            Catch ex As ProgramException
                ' A clash reported as Contactalreadyexists only shows a notice and returns,
                ' leaving the existing contact untouched. Any other ProgramException goes back to
                ' the caller.
                If ex.ExceptionCode = AppExceptionCode.Contactalreadyexists Then
                    Util.xMsgBox("Imported Contact \b " & UserIDElement.InnerText & "\b0  matches a Contact in your Contact List." & vbCrLf & vbCrLf & "However, these two Contacts do not appear to represent the same person and" & vbCrLf & "cannot be synchronized. If you wish to use the shared Contact, you will need" & vbCrLf & "to delete your existing Contact and import again.", MessageBoxIcon.Exclamation, MessageBoxButtons.OK, "", 0)
                    Exit Sub
                End If
                Throw ex
            End Try
        End If
		' The contact list is reloaded so GetContact can find the imported contact before FromXml
		' is applied to it.
		LoadContacts(PTPHandle)
		Contact = GetContact(UserIDElement.InnerText)
		Contact.FromXml(ContactElement)
		Contact.Imported = True
	End Sub

	''' <summary>
	''' Builds a .ptpdb export. The vault file and a contacts export are first staged into
	''' DataPath()\Data.ptp, ExportDatabase writes the chosen file, and the staged copies are then
	''' deleted. Afterward the handler calls DoLogin(True).
	''' </summary>
	Private Sub FileMenuExportDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileMenuExportDatabase.Click
		MyTrace(TraceLevel.Info, "")
		If Not GlobalLock.WaitOne(1, False) Then Exit Sub
		Try
			If PTPHandle = 0 Or PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
			SwitchVault(False, "", True)
			DisplayStatus("Exporting Database and Data Vault to file...", "working")
			SaveFileDialog.Title = "File name for Exported Database"
			SaveFileDialog.DefaultExt = "ptpdb"
			SaveFileDialog.Filter = "Database Export file (*.ptpdb)|*.ptpdb"
			SaveFileDialog.InitialDirectory = PTPFunctions.WorkingPath
			SaveFileDialog.FileName = OwnerContact.UserID
			If SaveFileDialog.ShowDialog(Me) = DialogResult.Cancel Then Throw New StatusException("Export cancelled.")
			Try
				' If there is no vault file, nothing is staged and the export continues without
				' it.
				My.Computer.FileSystem.CopyFile(VaultPath & "\Vault.ptpv", DataPath() & "\Data.ptp\Vault.ptpv", True)
			Catch ex As System.IO.FileNotFoundException
			End Try
			Application.DoEvents()
			ExportContacts(DataPath() & "\Data.ptp\Contacts.ptpc")
			PTPFunctions.ExportDatabase(SaveFileDialog.FileName)
			Try
				' Both deletes share one Try, so if Contacts.ptpc is missing, Vault.ptpv is also
				' left behind.
				My.Computer.FileSystem.DeleteFile(DataPath() & "\Data.ptp\Contacts.ptpc")
				My.Computer.FileSystem.DeleteFile(DataPath() & "\Data.ptp\Vault.ptpv")
			Catch ex As System.IO.FileNotFoundException
			End Try
			DoLogin(True)
		Catch ex As Exception
			DisplayStatus(ex, "")
		Finally
			GlobalLock.ReleaseMutex()
		End Try
	End Sub

	''' <summary>
	''' Replaces the database from a .ptpdb file after two prompts: the file dialog, then an
	''' overwrite warning. The vault file is copied from the staging folder back to VaultPath. The
	''' session is then logged in again, and the staged contact fields are applied.
	''' </summary>
	Private Sub FileMenuImportDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileMenuImportDatabase.Click
		MyTrace(TraceLevel.Info, "")
		If Not GlobalLock.WaitOne(1, False) Then Exit Sub
		Try
			If PTPHandle = 0 Or PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
			SwitchVault(False, "", True)
			DisplayStatus("Importing Database and Data Vault from file...", "working")
			OpenFileDialog.Filter = "Database Export file (*.ptpdb)|*.ptpdb"
			OpenFileDialog.Title = "Open Database Export file"
			OpenFileDialog.InitialDirectory = PTPFunctions.WorkingPath
			OpenFileDialog.DefaultExt = "ptpdb"
			OpenFileDialog.FileName = OwnerContact.UserID
			If OpenFileDialog.ShowDialog(Me) = DialogResult.Cancel Then Throw New StatusException("Import cancelled.")
            ' The flags combine into one Yes/No prompt, and answering No raises StatusException
            ' like a cancelled dialog.
            If MsgBox("Importing a Database will OVERWRITE your existing Database and Data Vault." & vbCrLf & vbCrLf & "Are you SURE you wish to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Util.AssemblyTitle(True)) = MsgBoxResult.No Then Throw New StatusException("Import cancelled.")
            PTPFunctions.ImportDatabase(OpenFileDialog.FileName)
			Try
				My.Computer.FileSystem.CopyFile(DataPath() & "\Data.ptp\Vault.ptpv", VaultPath & "\Vault.ptpv", True)
			Catch ex As System.IO.FileNotFoundException
			End Try
			' DoLogin(True) is called here, before UpdateContacts. UpdateContacts needs a non-zero
			' PTPHandle and a non-empty PTPPassword, and it looks each contact up with GetContact.
			DoLogin(True)
			UpdateContacts(DataPath() & "\Data.ptp\Contacts.ptpc")
			Try
				My.Computer.FileSystem.DeleteFile(DataPath() & "\Data.ptp\Contacts.ptpc")
				My.Computer.FileSystem.DeleteFile(DataPath() & "\Data.ptp\Vault.ptpv")
			Catch ex As System.IO.FileNotFoundException
			End Try
		Catch ex As Exception
			DisplayStatus(ex, "")
		Finally
			GlobalLock.ReleaseMutex()
		End Try
	End Sub

	''' <summary>
	''' Each UserID is read as ExportContacts writes it (Contact.ToXml, plain). Every contact must already exist; for an
	''' unknown ID, GetContact returns Nothing and FromXml throws. Unlike the contact import, the
	''' file's owner is not checked.
	''' </summary>
	Public Sub UpdateContacts(ByVal FileName As String)
		Dim ContactsDocument As New XmlDocument
		MyTrace(TraceLevel.Info, FileName)
		If PTPHandle = 0 Or PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
		Try
			ContactsDocument.Load(FileName)
		Catch e1 As Exception
			Throw New ProgramException("Open of Contact Export file failed: " & e1.Message)
		End Try
		Dim ContactsDocElement As XmlElement = ContactsDocument.DocumentElement
		Dim ContactElement As XmlElement
		For Each ContactElement In ContactsDocElement.ChildNodes
			Dim UserIDElement As XmlElement = ContactElement("UserID")
			MyTrace(TraceLevel.Verbose, "updating: " & UserIDElement.InnerText)
			Dim Contact As Contact = GetContact(UserIDElement.InnerText)
			Contact.FromXml(ContactElement)
		Next
		' Contacts are saved and the list is redrawn once, after every element has been applied.
		SaveContacts()
		RefreshContactList(PTPFunctions.PTPContacts)
	End Sub

    ''' <summary>
    ''' Has no Catch, so an exception from DoLogin propagates to the caller after Finally releases
    ''' the lock.
    ''' </summary>
    Private Sub ToolStripLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripLogin.Click
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            DoLogin(True)
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Private Sub ToolStripLogout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripLogout.Click
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            DoLogout()
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the toolbar logout button: it takes the lock, calls DoLogout and releases
    ''' the lock.
    ''' </summary>
    Private Sub FileMenuLogout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileMenuLogout.Click
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            DoLogout()
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Zips the installer named by the InstallSource registry value, together with ptxLauncher.msi
    ''' from the application folder. SendEmail is then called with the zip file, and the message
    ''' body names the owner's UserID and DownloadUrl.
    ''' </summary>
    Private Sub ToolStripSendInstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripSendInstall.Click
        Dim DirList As New Collections.ObjectModel.Collection(Of String)
        Dim InstallSource As String = SystemRegistryKey.GetValue("InstallSource", "")
        ' The zip file's path is TempPath plus the installer name without its extension. An empty
        ' InstallSource gives a path ending in a backslash.
        Dim TempFile As String = PTPFunctions.TempPath & "\" & Path.GetFileNameWithoutExtension(InstallSource)
        MyTrace(TraceLevel.Info, "")
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            If PTPHandle = 0 Or PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in. Installation Files Send not available.")
            DisplayStatus("Emailing PTP installation files...", "working")
            DirList.Add(My.Application.Info.DirectoryPath & "\" & InstallSource)
            DirList.Add(My.Application.Info.DirectoryPath & "\ptxLauncher.msi")
            ' The path list and zip name are computed before the lock is taken, but no file work
            ' happens until the login check passes.
            ZipFiles(TempFile, DirList)
            SendEmail(" ", AssemblyTitle(True) & " Installation file", "The attached file is a " & AssemblyTitle(True) & " Encryption Tool Installation File." & vbCrLf & vbCrLf & "This file was sent to you by " & OwnerContact.UserID & "." & vbCrLf & vbCrLf & "Install " & AssemblyTitle(True) & " to enable encrypted communications with " & OwnerContact.UserID & "." & vbCrLf & vbCrLf & "You can also download " & AssemblyTitle(True) & " at " & DownloadUrl & ".", TempFile)
            DisplayStatus("Done.", "")
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub
End Class
