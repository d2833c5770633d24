Option Compare Text

Imports System.Windows.Forms
Imports SharpZip = ICSharpCode.SharpZipLib
Imports System.IO
Imports System.Security.AccessControl
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private WorkingDirHistory As New Collection

    Private ToolStripEncryptSfxOutlook As New ToolBarButton
    Private ToolStripEncryptOutlook As New ToolBarButton

    ''' <summary>
    ''' Returns True once the file is in the vault. Any failure is shown through DisplayStatus, and
    ''' the function then ends with no Return, so it yields Boolean's default False. When
    ''' DoZipUpdate is False the caller must already have called BeginUpdate on Main.VaultFile and
    ''' must commit it later. That lets several adds share one update.
    ''' </summary>
    Friend Function AddFileToVault(ByVal FileName As String, ByVal Path As String, Optional ByVal OriginalPath As String = "", _
     Optional ByVal CountEncryption As Boolean = True, Optional ByVal DoZipUpdate As Boolean = True) As Boolean
        Dim EncPath As String
        Dim SourceHandle As ZipFileSource
        Dim ZipEx As SharpZip.Zip.ZipExtraData
        Dim PurchaseHandle As Object
        Dim FilePath As String
        Dim fsize As Long
        ' TrimEnd strips every trailing backslash, so "C:\Docs\" and "C:\Docs\\" both become
        ' "C:\Docs" and FilePath becomes "C:\Docs\a.txt".
        If Path.EndsWith("\") Then Path = Path.TrimEnd("\")
        FilePath = Path & "\" & FileName
        MyTrace(TraceLevel.Verbose, FileName)
        If Not Util.ByteCheckFileName(FileName) Then
            DisplayStatus("File name contains unsupported characters, cannot process.", MsgType.error)
            Return False
        ElseIf CountEncryption And PTPFunctions.FullLicense = 0 And PTPFunctions.RemainingOperations < 1 Then
            PurchaseHandle = New PurchaseForm
            PurchaseHandle.Show()
            DisplayStatus("No Encryptions remain in Demonstration.", MsgType.error)
            Return False
        End If
        Try
            ' Names starting with .ptp are stored as they are. Any other file is encrypted into
            ' the temp folder first, and that encrypted copy is what goes into the vault.
            If IO.Path.GetExtension(FileName).StartsWith(".ptp", StringComparison.InvariantCultureIgnoreCase) Then
                SourceHandle = New ZipFileSource(FilePath)
            Else
                fsize = My.Computer.FileSystem.GetFileInfo(FilePath).Length
                StartProgressBar("Encrypting:" & vbNewLine & FileName & " (" & FormatFileSize(fsize, False) & ")", "encrypt")
                ' An empty file is stored raw because there is nothing to encrypt.
                ' ExtractFileFromVault relies on this: it copies zero-length entries instead of
                ' decrypting them.
                If fsize <> 0 Then
                    EncPath = PTPFunctions.EncryptFileAndWait(FilePath, PTPFunctions.TempPath, PTPFunctions.OwnerContact, Date.MinValue)
                    SourceHandle = New ZipFileSource(EncPath)
                Else
                    SourceHandle = New ZipFileSource(FilePath)
                End If
            End If
            ZipEx = New SharpZip.Zip.ZipExtraData()
            StartProgressBar("Updating Vault...", "working")

            If DoZipUpdate Then Main.VaultFile.BeginUpdate()

            ZipEx.StartNewEntry()

            ' The recorded source folder is the caller's OriginalPath when one is given, otherwise
            ' the folder the file is being read from. This is the value ExtractFileFromVault later
            ' hands back through its OriginalPath argument.
            If OriginalPath.Length = 0 Then
                ZipEx.AddData(Encoding.UTF8.GetBytes(Path))
            Else
                ZipEx.AddData(Encoding.UTF8.GetBytes(OriginalPath))
            End If
            ZipEx.AddNewEntry(Util.ZipExDataID.FileSourcePath)
            ZipEx.StartNewEntry()
            ' The last write time is read from the file at FilePath, which is the original file
            ' and not the encrypted temp copy. It is stored as a string and parsed back with CDate
            ' when the file is extracted.
            ZipEx.AddData(Util.String2Byte(My.Computer.FileSystem.GetFileInfo(FilePath).LastWriteTime.ToString))
            ZipEx.AddNewEntry(Util.ZipExDataID.FileLastWriteTime)
            ZipEx.AddEntry(Util.ZipExDataID.FileSize, Util.String2Byte(fsize.ToString))


            ' The entry is stored without compression, its comment is set to the assembly version,
            ' and the extra-data block built above is attached to it.
            Main.VaultFile.Add(SourceHandle, New SharpZip.Zip.ZipEntry(FileName) With {.CompressionMethod = SharpZip.Zip.CompressionMethod.Stored, .Comment = AssemblyInfoVersion(), .ExtraData = ZipEx.GetEntryData()})

            If DoZipUpdate Then Main.VaultFile.CommitUpdate()

            RecordExtractedFile(FileName, FilePath)
            ' The count is decremented only after a successful add. The editor write-back passes
            ' CountEncryption False, so saving an edited file costs no demo operation.
            If CountEncryption Then PTPFunctions.RemainingOperations -= 1
            If PTPFunctions.FullLicense = 0 Then ChangeCaption(PTPFunctions.OwnerContact.UserID)
            Return True

        Catch ex As Exception
            DisplayStatus(New ProgramException("Error adding file to Vault.", ex), MsgType.error)
        Finally
            StopProgressBar()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the entry by name only; Path is used just for tracing. If another operation holds
    ''' the lock, the call returns without doing anything or showing a message.
    ''' </summary>
    Private Sub RemoveFileFromVault(ByVal FileName As String, ByVal Path As String)
        MyTrace(TraceLevel.Verbose, Path & "\" & FileName)
        If Not Main.GlobalLock.WaitOne(1, False) Then Exit Sub
        StartProgressBar("Removing:" & vbNewLine & FileName, "working")
        Try
            Main.VaultFile.Delete(FileName)
        Catch ex As Exception
            DisplayStatus(New ProgramException("Error deleting file from Vault.", ex), MsgType.error)
        Finally
            StopProgressBar()
            Main.GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the full path of the extracted file, or Nothing when the user declines to overwrite
    ''' an existing file. OriginalPath is filled from the entry's extra data only if the caller
    ''' passes a non-Nothing string. Errors come back as ProgramException, and StatusException
    ''' passes through unchanged.
    ''' </summary>
    Private Function ExtractFileFromVault(ByVal FileName As String, ByVal Path As String, ByVal TargetPath As String, _
      Optional ByVal PromptExistingFile As Boolean = True, Optional ByRef OriginalPath As String = Nothing) As String
        Dim FileEntry As SharpZip.Zip.ZipEntry
        Dim ZipEx As SharpZip.Zip.ZipExtraData
        Dim readStream As Stream = Nothing
        Dim WriteStream As Stream = Nothing
        Dim chr As Integer
        Dim entLastModifiedDTs As String = ""    ' last write time of file in Vault
        Dim CtcID As Integer


        MyTrace(TraceLevel.Verbose, Path & "," & FileName)
        Try
            FileEntry = Main.VaultFile.GetEntry(FileName)
            If FileEntry Is Nothing Then Throw New ProgramException("File not found")
            ZipEx = New SharpZip.Zip.ZipExtraData(FileEntry.ExtraData)
            ' A caller that wants the stored source folder must pass "" rather than Nothing. The
            ' Decrypt handler does this by initialising its local to "".
            If Not OriginalPath Is Nothing Then OriginalPath = GetZipExDataValue(ZipEx, Util.ZipExDataID.FileSourcePath, Nothing, Nothing)

            readStream = Main.VaultFile.GetInputStream(FileEntry)

            If PromptExistingFile AndAlso _
                My.Computer.FileSystem.FileExists(TargetPath & "\" & FileName) Then

                Dim FI As FileInfo = My.Computer.FileSystem.GetFileInfo(TargetPath & "\" & FileName)
                ' The stored last write time is what the overwrite prompt shows. The zip entry's
                ' own DateTime, formatted, is passed as the last argument to the lookup.
                entLastModifiedDTs = GetZipExDataValue(ZipEx, Util.ZipExDataID.FileLastWriteTime, Nothing, Format(FileEntry.DateTime, ""))
                If AlreadyExistsMsgBox(FI, CDate(entLastModifiedDTs)) = MsgBoxResult.No Then Return Nothing
            End If

            ' files in vault that are not encrpyted (ptp* extenstions) should be left encrypted.
            If IO.Path.GetExtension(FileName).StartsWith(".ptp", StringComparison.InvariantCultureIgnoreCase) Then
                ' For .ptp entries the bytes go straight to the target folder with no decryption
                ' step.
                WriteStream = New FileStream(TargetPath & "\" & FileName, FileMode.Create)
                StartProgressBar("Extracting " & FileName & "...", "working")
                ' Bytes are copied one at a time, with a DoEvents call after each, so the window
                ' keeps repainting during a large copy.
                chr = readStream.ReadByte()
                While chr <> -1
                    WriteStream.WriteByte(CType(chr, Byte))
                    Application.DoEvents()
                    chr = readStream.ReadByte()
                End While
                WriteStream.Close() : readStream.Close()

            Else
                ' decrypt PTP file to PTP temp path and and then decrypt it
                WriteStream = New FileStream(PTPFunctions.TempPath & "\" & FileName, FileMode.Create)
                StartProgressBar("Decrypting " & FileName & "...", "decrypt")
                chr = readStream.ReadByte()
                While chr <> -1
                    WriteStream.WriteByte(CType(chr, Byte))
                    Application.DoEvents()
                    chr = readStream.ReadByte()
                End While
                WriteStream.Close() : readStream.Close()

                ' A zero-length entry was stored unencrypted by AddFileToVault, so it is copied
                ' rather than decrypted. The copy is skipped when the temp folder is itself the
                ' target, because the file is already there.
                If My.Computer.FileSystem.GetFileInfo(PTPFunctions.TempPath & "\" & FileName).Length = 0 Then
                    If Not PTPFunctions.TempPath.Equals(TargetPath, StringComparison.InvariantCultureIgnoreCase) Then _
                        My.Computer.FileSystem.CopyFile(PTPFunctions.TempPath & "\" & FileName, TargetPath & "\" & FileName, True)
                Else
                    PTPFunctions.DecryptFileAndWait(PTPFunctions.TempPath & "\" & FileName, TargetPath, CtcID, "")
                End If
            End If
            Return TargetPath & "\" & FileName

        Catch ex As StatusException
            Throw ex
        Catch ex As Exception
            Throw New ProgramException("Error extracting file from Vault.", ex)
        Finally
            ' Both streams may already be closed by the normal path. These calls cover an
            ' exception thrown partway through the copy.
            If Not WriteStream Is Nothing Then WriteStream.Close()
            If Not readStream Is Nothing Then readStream.Close()
            StopProgressBar()
        End Try
    End Function

    ''' <summary>
    ''' Extracts one entry of a .ptpz zip, looked up by FileName and written under TargetFileName.
    ''' When OriginalPath is True, the target folder is replaced by the source folder recorded in
    ''' the entry.
    ''' </summary>
    Private Function ExtractFileFromZip(ByVal ZipFileName As String, ByVal FileName As String, ByVal TargetFileName As String, ByVal TargetPath As String, _
      Optional ByVal PromptExistingFile As Boolean = True, Optional ByVal OriginalPath As Boolean = False) As String
        Dim FileEntry As SharpZip.Zip.ZipEntry
        Dim ZipEx As SharpZip.Zip.ZipExtraData
        Dim readStream As Stream = Nothing
        Dim WriteStream As Stream = Nothing
        Dim chr As Integer
        Dim entLastModifiedDTs As Date    ' last write time of file in Vault
        Dim CtcID As Integer
        Dim ptpzFile As SharpZip.Zip.ZipFile = Nothing

        MyTrace(TraceLvl.All, ZipFileName & ";" & FileName & "->" & TargetPath & "\" & TargetFileName)
        Try
            ptpzFile = New SharpZip.Zip.ZipFile(ZipFileName)
            FileEntry = ptpzFile.GetEntry(FileName)
            If FileEntry Is Nothing Then Throw New ProgramException("File not found")
            ZipEx = New SharpZip.Zip.ZipExtraData(FileEntry.ExtraData)
            If OriginalPath Then TargetPath = GetZipExDataValue(ZipEx, Util.ZipExDataID.FileSourcePath, Nothing, Nothing)
            ' The name is checked against both folders because the entry is first written to the
            ' temp folder and then decrypted into the target folder. A name such as "..\x.txt"
            ' fails both checks and nothing is written.
            If Not IsPathInside(TargetPath, TargetFileName) OrElse Not IsPathInside(PTPFunctions.TempPath, TargetFileName) Then _
                Throw New ProgramException("Invalid file name in archive: " & TargetFileName)

            readStream = ptpzFile.GetInputStream(FileEntry)

            If PromptExistingFile AndAlso _
                My.Computer.FileSystem.FileExists(TargetPath & "\" & TargetFileName) Then

                Dim FI As FileInfo = My.Computer.FileSystem.GetFileInfo(TargetPath & "\" & TargetFileName)
                ' The stored time string is converted to a Date before the overwrite prompt, and
                ' the type of entLastModifiedDTs is passed to the lookup.
                entLastModifiedDTs = CDate(GetZipExDataValue(ZipEx, Util.ZipExDataID.FileLastWriteTime, entLastModifiedDTs.GetType, Format(FileEntry.DateTime, "")))
                If AlreadyExistsMsgBox(FI, entLastModifiedDTs) = MsgBoxResult.No Then Return Nothing
            End If

            ' decrypt file extracted from PTPZ to the PTP temp path (ptp zip files cannot contain unencrypted files)
            WriteStream = New FileStream(PTPFunctions.TempPath & "\" & TargetFileName, FileMode.Create)
            StartProgressBar("Decrypting " & TargetFileName & "...", "decrypt")
            chr = readStream.ReadByte()
            While chr <> -1
                WriteStream.WriteByte(CType(chr, Byte))
                Application.DoEvents()
                chr = readStream.ReadByte()
            End While
            WriteStream.Close() : readStream.Close()

            If My.Computer.FileSystem.GetFileInfo(PTPFunctions.TempPath & "\" & TargetFileName).Length = 0 Then
                If Not PTPFunctions.TempPath.Equals(TargetPath, StringComparison.InvariantCultureIgnoreCase) Then _
                    My.Computer.FileSystem.CopyFile(PTPFunctions.TempPath & "\" & TargetFileName, TargetPath & "\" & TargetFileName, True)
            Else
                PTPFunctions.DecryptFileAndWait(PTPFunctions.TempPath & "\" & TargetFileName, TargetPath, CtcID, "")
            End If

            Return TargetPath & "\" & TargetFileName

        Catch ex As StatusException
            Throw ex
        Catch ex As Exception
            Throw New ProgramException("Error extracting file from Zip.", ex)
        Finally
            ' Closing the ZipFile also ends the entry's input stream, so only the archive is
            ' closed here.
            If Not ptpzFile Is Nothing Then ptpzFile.Close()
            StopProgressBar()
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when FileName, joined to BasePath, resolves to a path strictly below
    ''' BasePath. For example, base "C:\Out\" with "a.txt" gives "C:\Out\a.txt", which is True.
    ''' "..\a.txt" gives "C:\a.txt", which is False. "." resolves to "C:\Out\" itself and fails the
    ''' length test. An empty or Nothing name is always rejected.
    ''' </summary>
    Private Shared Function IsPathInside(ByVal BasePath As String, ByVal FileName As String) As Boolean
        If FileName Is Nothing OrElse FileName.Length = 0 Then Return False
        If BasePath Is Nothing Then BasePath = ""
        If BasePath.EndsWith("\") Then BasePath = BasePath.TrimEnd("\")
        ' The trailing separator makes the prefix test match whole folder names, so "C:\Out" does
        ' not accept "C:\Outside\x".
        Dim baseFull As String = IO.Path.GetFullPath(BasePath & "\")
        ' GetFullPath normally keeps the trailing separator. This line guarantees it is there
        ' before the prefix comparison.
        If Not baseFull.EndsWith(IO.Path.DirectorySeparatorChar) Then baseFull &= IO.Path.DirectorySeparatorChar
        Dim fileFull As String = IO.Path.GetFullPath(BasePath & "\" & FileName)
        Return fileFull.Length > baseFull.Length AndAlso fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub ProcessingListContextOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProcessingListContextOpen.Click
        Dim litem As ListViewItem
        Dim FileName As String
        MyTrace(TraceLvl.Call_Trace, "")
        ' A one-millisecond wait means a click made while another operation holds the lock is
        ' silently ignored.
        If Not Main.GlobalLock.WaitOne(1, False) Then Exit Sub

        Try
            If ProcessingListBox.Items.Count = 0 Or ProcessingListBox.SelectedItems.Count = 0 Then _
                Throw New ProgramException("No files selected...", ProgramException.ErrorType.UserErrorNoTrace)
            DisplayStatus("Opening file(s)...", MsgType.working)
            ' Unless the app is in Outlook mode or set to decrypt to the working directory, the
            ' user picks the target folder here and WorkingPath is updated.
            If Not Main.OutLookMode And Not Main.DecryptToWD Then _
                WorkingPath = DisplayWorkingDirectory(PTPFunctions.DecryptPath, False)
            If Not TestDirectoryAccess(WorkingPath) Then Throw New ProgramException("Target directory access denied...", ProgramException.ErrorType.UserErrorNoTrace)

            For Each litem In ProcessingListBox.SelectedItems
                ' Folder rows are skipped, but every selected row, folder or not, is deselected as
                ' the loop passes it.
                If Not litem.ImageKey.StartsWith(".folder") Then
                    FileName = ExtractFileFromVault(litem.Text, litem.ToolTipText, WorkingPath, True, OriginalPath)
                    If Not FileName Is Nothing Then
                        ' RecordExtractedFile runs only when the form's OriginalPath is
                        ' non-Nothing, because only then does ExtractFileFromVault fill it in.
                        If Not OriginalPath Is Nothing Then RecordExtractedFile(litem.Text, FileName)
                        ' The file is opened through the shell with WaitForExit left False, so
                        ' this editor is not tracked and its changes are not written back to the
                        ' vault.
                        StartEditProcess(FileName, "", True)
                    End If
                End If
                litem.Selected = False
            Next litem
            DisplayVault(True)
            DisplayStatus("Done.", "")

        Catch ex As Exception
            DisplayStatus(ex, MsgType.error)
        Finally
            Main.GlobalLock.ReleaseMutex()
        End Try

    End Sub

    Private Sub ProcessingListContextNotepad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProcessingListContextNotepad.Click
        Dim FileName As String
        Dim litem As ListViewItem
        MyTrace(TraceLvl.Call_Trace, "")
        If Not Main.GlobalLock.WaitOne(1, False) Then Exit Sub
        DisplayStatus("Opening file in Notepad...", MsgType.working)
        Try
            litem = ProcessingListBox.SelectedItems(0)
            ' there can only be one viewer/editor process for each work session
            If Not Main.EditingProcess Is Nothing Then Throw New ProgramException("A file viewing/editing process already running...cannot start another.")

            If Not litem.ImageKey.StartsWith(".folder") Then
                ' Takes the tooltip text before the first line break as the path.
                OriginalPath = litem.ToolTipText.Split(ControlChars.CrLf).GetValue(0)
                ' The file goes to the temp folder with no overwrite prompt, and Notepad is
                ' started as a tracked process, so any edits are written back by RunEditProcess.
                FileName = ExtractFileFromVault(litem.Text, OriginalPath, PTPFunctions.TempPath, False)
                StartEditProcess("Notepad.exe", FileName, False, True)
            End If
            DisplayStatus("Done.", "")

        Catch ex As Exception
            DisplayStatus(ex, MsgType.error)
        Finally
            Main.GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' With WaitForExit True, the process is started and watched on a new thread by RunEditProcess,
    ''' and the click handler returns at once. Otherwise it is started and forgotten.
    ''' </summary>
    Private Sub StartEditProcess(ByVal ProgramFile As String, Optional ByVal Arguments As String = "", Optional ByVal ShellExecute As Boolean = False, _
      Optional ByVal WaitForExit As Boolean = False)
        Dim psi As ProcessStartInfo
        Dim EditThread As Threading.Thread

        MyTrace(TraceLvl.Call_Trace, ProgramFile & " " & Arguments)

        If Arguments.Length = 0 Then
            psi = New ProcessStartInfo(ProgramFile)
        Else
            psi = New ProcessStartInfo(ProgramFile, Arguments)
        End If

        psi.UseShellExecute = ShellExecute
        psi.ErrorDialog = True

        If WaitForExit Then
            EditThread = New Threading.Thread(AddressOf RunEditProcess)
            EditThread.Start(psi)
        Else
            MyTrace(TraceLvl.All, psi.FileName)
            Process.Start(psi)
        End If

    End Sub

    ''' <summary>
    ''' Runs on the thread created by StartEditProcess. ProcessToStart is a ProcessStartInfo passed
    ''' as Object, so its members are bound late. The file being edited is the argument when one is
    ''' given, otherwise the program file itself, as in the shell-execute case.
    ''' </summary>
    Private Sub RunEditProcess(ByVal ProcessToStart As Object)
        MyTrace(TraceLvl.Call_Trace, ProcessToStart.FileName + " (" + ProcessToStart.Arguments + ")")
        Dim FileName As String
        Dim FileInfo As FileInfo
        Dim processstarted As Boolean
        Dim filemodified As Boolean
        Dim stamp As Long


        If ProcessToStart.arguments.length <> 0 Then
            FileName = ProcessToStart.Arguments
        Else
            FileName = ProcessToStart.FileName
        End If
        ' Any start failure from here on is reported through the exception handler below instead
        ' of a system dialog.
        ProcessToStart.errordialog = False

        Try
            FileInfo = My.Computer.FileSystem.GetFileInfo(FileName)
            ' The last write time is captured before the editor starts. Comparing it after exit is
            ' the only test for whether the file changed.
            stamp = FileInfo.LastWriteTime.Ticks
            Main.EditingProcess = New Process()
            Main.EditingProcess.StartInfo = ProcessToStart

            processstarted = Main.EditingProcess.Start()
            If processstarted Then
                MyTrace(TraceLvl.Call_Trace, "id=" & Main.EditingProcess.Id.ToString)

            Else
                MyTrace(TraceLvl.Call_Trace, "newprocess=" & processstarted.ToString)
                Throw New ApplicationException("This file's associated application cannot be tracked. Changes to this file be will LOST." & vbNewLine & vbNewLine & _
                  "You should close the application immediately.")
            End If
            Main.EditingProcess.WaitForExit()
            ' Some editors keep the file open after the started process exits, so the loop waits
            ' until the file is released before its timestamp is read.
            While Util.IsFileInUse(FileName)
                Application.DoEvents()
            End While

            FileInfo.Refresh()
            If stamp <> FileInfo.LastWriteTime.Ticks Then filemodified = True

            MyTrace(TraceLvl.Call_Trace, "id=" & Main.EditingProcess.Id.ToString & " finshed, filemodified=" & filemodified.ToString)
            If filemodified Then
                ' Waits for the lock without a time limit, unlike the menu handlers, so the
                ' write-back is never skipped because of a busy lock.
                Main.GlobalLock.WaitOne(-1, False)
                Try
                    SwitchVault(True, "", True)
                    ' The modified file is re-added under its current name and folder, with the
                    ' form's OriginalPath as its recorded source and CountEncryption False. If the
                    ' add fails, the plaintext file stays on disk.
                    If AddFileToVault(FileInfo.Name, FileInfo.DirectoryName, OriginalPath, False) Then
                        ' The plaintext copy is wiped and deleted when it was modified and is back
                        ' in the vault, or when it was not modified.
                        WipeFile(FileInfo)
                        FileInfo.Delete()
                    End If
                    DisplayVault(False)
                Finally
                    Main.GlobalLock.ReleaseMutex()
                End Try
            Else
                WipeFile(FileInfo)
                FileInfo.Delete()
            End If

        Catch ex As Exception
            DisplayStatus(ex, MsgType.error)
        End Try

        ' Cleared on success and on error alike, which lets another tracked editor start.
        Main.EditingProcess = Nothing

    End Sub

    ''' <summary>
    ''' Unlike StartEditProcess, this blocks the calling thread when WaitForExit is True and logs
    ''' the exit code. Nothing is written back to the vault.
    ''' </summary>
    Private Sub StartProcess(ByVal ProgramFile As String, Optional ByVal Arguments As String = "", Optional ByVal ShellExecute As Boolean = False, _
      Optional ByVal WaitForExit As Boolean = False, Optional ByVal WorkingDirectory As String = "")
        Dim psi As ProcessStartInfo
        Dim proc As Process

        MyTrace(TraceLvl.Call_Trace, ProgramFile & " " & Arguments)

        If Arguments.Length = 0 Then
            psi = New ProcessStartInfo(ProgramFile)
        Else
            psi = New ProcessStartInfo(ProgramFile, Arguments)
        End If
        psi.UseShellExecute = ShellExecute
        psi.ErrorDialog = True
        psi.WorkingDirectory = WorkingDirectory
        If WaitForExit Then
            proc = Process.Start(psi)
            MyTrace(TraceLvl.Call_Trace, "id=" & proc.Id.ToString & " started, waiting...")
            proc.WaitForExit()
            MyTrace(TraceLvl.Call_Trace, "id=" & proc.Id.ToString & " exited, status=" & proc.ExitCode.ToString)
        Else
            proc = Process.Start(psi)
            MyTrace(TraceLvl.Call_Trace, "id=" & proc.Id.ToString)
        End If

    End Sub

    Private Sub ProcessingListContextDecrypt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProcessingListContextDecrypt.Click
        Dim FileName As String
        Dim litem As ListViewItem
        Dim OriginalPath As String = ""
        MyTrace(TraceLvl.Call_Trace, "")
        If Not Main.GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            If ProcessingListBox.Items.Count = 0 Or ProcessingListBox.SelectedItems.Count = 0 Then _
                Throw New ProgramException("No files selected...", ProgramException.ErrorType.UserErrorNoTrace)
            If Not Main.OutLookMode And Not Main.DecryptToWD Then _
                WorkingPath = DisplayWorkingDirectory(PTPFunctions.DecryptPath, False)
            If Not TestDirectoryAccess(WorkingPath) Then Throw New ProgramException("Target directory access denied...", ProgramException.ErrorType.UserErrorNoTrace)

            ' In .ptpz list mode the zip entry name is kept in the row's Tag and the output name
            ' in its Text. Each item goes through ExtractFileFromZip, and the vault view is not
            ' refreshed.
            If PTPzListMode Then
                For Each litem In ProcessingListBox.SelectedItems
                    FileName = ExtractFileFromZip(PTPzFileName, litem.Tag, litem.Text, WorkingPath, True)
                    litem.Selected = False
                Next litem

            Else
                For Each litem In ProcessingListBox.SelectedItems
                    If Not litem.ImageKey.StartsWith(".folder") Then
                        FileName = ExtractFileFromVault(litem.Text, litem.ToolTipText, WorkingPath, True, OriginalPath)
                        ' Both conditions are evaluated because And does not short-circuit. A file
                        ' is recorded only when it was actually written and a source folder was
                        ' stored for it.
                        If Not FileName Is Nothing And OriginalPath.Length <> 0 Then _
                            RecordExtractedFile(litem.Text, FileName)
                    End If
                    litem.Selected = False
                Next litem
                DisplayVault(True)
            End If
            DisplayStatus("Done.", "")

        Catch ex As Exception
            DisplayStatus(ex, MsgType.error)
        Finally
            Main.GlobalLock.ReleaseMutex()
        End Try
    End Sub


    ''' <summary>
    ''' Both KeyDown and KeyUp store the modifier state, so the flags always match the keys
    ''' currently held.
    ''' </summary>
    Private Sub FileListBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FileListBox.KeyDown
        FileListShift = e.Shift
        FileListAlt = e.Alt
        FileListControl = e.Control
    End Sub

    Private Sub FileListBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FileListBox.KeyUp
        FileListShift = e.Shift
        FileListAlt = e.Alt
        FileListControl = e.Control
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "backup"

    Private Sub FileMenuBackupVault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuBackup.Click
        MyTrace(TraceLvl.Call_Trace, "")
        If Not Main.GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            ' Backup needs an open session, meaning both a handle and a password. The vault is
            ' switched out before the backup and the login runs again after it.
            If PTPFunctions.PTPHandle = 0 Or PTPFunctions.PTPPassword.Length = 0 Then Throw New ProgramException("Not logged in.")
            SwitchVault(False, "", True)
            BackupDBV()
            DoLogin(True)
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            Main.GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Friend Sub BackupDBV()
        MyTrace(TraceLvl.Call_Trace, "")
        DisplayStatus("Backing up Database and Data Vault...", MsgType.working)
        Try
            ' The vault is staged inside Data.ptp. A missing vault file is ignored, so the backup
            ' still goes ahead.
            My.Computer.FileSystem.CopyFile(PTPFunctions.VaultPath & "\Vault.ptpv", Util.DataPath & "\Data.ptp\Vault.ptpv", True)
        Catch ex As FileNotFoundException

        End Try
        Application.DoEvents()
        ExportContacts(Util.DataPath & "\Data.ptp\Contacts.ptpc")
        ' The staged vault and contacts copies exist in Data.ptp only for the duration of this
        ' export and are deleted straight after it.
        PTPFunctions.ExportDatabase(PTPFunctions.BackUpPath & "\Backup.ptpdb")
        Try
            My.Computer.FileSystem.DeleteFile(Util.DataPath & "\Data.ptp\Contacts.ptpc")
            My.Computer.FileSystem.DeleteFile(Util.DataPath & "\Data.ptp\Vault.ptpv")
        Catch ex As FileNotFoundException
        End Try
    End Sub

#End Region

End Class
