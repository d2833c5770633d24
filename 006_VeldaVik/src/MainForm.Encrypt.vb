' Encrypts the files on the Processing List for the current contact and sends or saves the result.
' The toolbar handler takes the global lock and checks login, licence, contact and directory
' state. It then chooses one of two paths. EncryptFiles writes one .ptp file, or bundles several
' encrypted files into a .ptpz archive. EncryptFilesSfx zips plain copies of the files and runs
' the external sfx.exe to build a password-protected self-decrypting .exe or .ptx. Both paths
' share TempPath as scratch space and clear it first, and both read the ProcessingListBox items,
' which hold the file name in Text and the folder in ToolTipText.
Option Compare Text
Imports System.Collections.Specialized
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports VeldaVik.RemotingProxy
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Zip
Imports VeldaVik.Util

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One handler serves every encrypt toolbar button, and the sender decides the path. Email
    ''' buttons write into TempPath and attach the result. The plain buttons write into WorkingPath.
    ''' A successful run deletes the sources, empties the list and uses up one operation.
    ''' </summary>
    Friend Sub ToolStripEncrypt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripEncrypt.Click, ToolStripEncryptMail.Click, ToolStripEncryptSfxMail.Click, ToolStripEncryptSfx.Click

        Dim Note As String
        Dim ResultFile As String = ""
        ' Stays a single space when the contact has no email address, so SendEmail always gets a
        ' non-empty recipient string.
        Dim Target As String = " "

        ' Carries FILEPATH and FILENAME into ReplaceParms, which fills them into the email note
        ' template.
        Dim p As NameValueCollection = New NameValueCollection
        MyTrace(TraceLevel.Info, CType(sender, Object).name)

        ' Waits only 1 ms for the shared mutex, so a click during another running operation is
        ' ignored rather than queued. The exit comes before the Try, so the Finally never releases
        ' a mutex this call did not take.
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If

        Try
            If PTPHandle = 0 Or PTPPassword.Length = 0 Then
                Throw New ProgramException("Not logged in. Encryption not available.", 1)
            End If
            ' In demonstration mode (FullLicense 0) every encryption costs one of
            ' RemainingOperations. At zero the purchase form is shown, except in command-line
            ' mode, and the operation stops.
            If FullLicense = 0 And RemainingOperations < 1 Then
                If Not CLIMode Then
                    Dim PurchaseScreen As Object = New PurchaseForm
                    PurchaseScreen.Show()
                End If
                Throw New ProgramException("No Encryptions remain in Demonstration.", 1)
            End If
            If ProcessingListBox.Items.Count = 0 Then
                Throw New ProgramException("No files on Processing List.", 1)
            End If
            If CurrentContact Is Nothing Then
                Throw New ProgramException("Contact not selected.", 1)
            End If
            ' Free Edition may encrypt only to the owner's own contact. Equals is used, so this is
            ' whatever equality Contact defines, not reference identity.
            If FullLicense = 1 And ProductOptionCode = ProductOptionCodes.FreeEdition And Not CurrentContact.Equals(OwnerContact) Then
                Throw New ProgramException("Encryption only allowed to yourself in Free Edition.", 1)
            End If
            If (sender Is ToolStripEncryptSfx) Or (sender Is ToolStripEncryptSfxOutlook) Or (sender Is ToolStripEncryptSfxMail) Then
                If FullLicense = 1 And ProductOptionCode = ProductOptionCodes.FreeEdition Then
                    Throw New ProgramException("AutoCrypt not included in Free Edition.", 1)
                End If
            End If
            If Not TestDirectoryAccess(WorkingPath) Then
                Throw New ProgramException("Target directory access denied.", 1)
            End If
            If (sender Is ToolStripEncryptMail) Or sender Is ToolStripEncryptSfxMail Then
                If sender Is ToolStripEncryptMail Then
                    ' A user-created contact whose IDType is still NotInitialized has no key for
                    ' normal encryption. Only the self-decrypting path, which relies on a password
                    ' instead, can serve it.
                    If CurrentContact.UserCreated And CurrentContact.IDType = Contact.ContactIDType.NotInitialized Then
                        Throw New ProgramException("Contact can only be used for Self-Decrypting file creation.", 1)
                    End If
                    ' Mail output goes to TempPath. TargetFile, when set, replaces the base name
                    ' of the attachment.
                    ResultFile = EncryptFiles(TempPath, TargetFile)
                    Note = Main.PTPSignature
                Else
                    ' Self-decrypting mail always asks for the ptx extension. The password
                    ' argument is left at its default, so EncryptFilesSfx resolves it itself.
                    ResultFile = EncryptFilesSfx(TempPath, "ptx", , TargetFile)
                    Note = Main.PTPSignatureSfxPlain
                End If
                If CurrentContact.EmailAddress.Length <> 0 Then
                    Target = CurrentContact.EmailAddress
                End If
                p.Add("FILEPATH", ResultFile)
                p.Add("FILENAME", Path.GetFileName(ResultFile))
                SendEmail(Target, AssemblyTitle(True) + " Encrypted data file", ReplaceParms(Note, CurrentContact, p), ResultFile)
            ElseIf sender Is ToolStripEncrypt Then
                If CurrentContact.UserCreated And CurrentContact.IDType = Contact.ContactIDType.NotInitialized Then
                    Throw New ProgramException("Contact can only be used for Self-Decrypting file creation.", 1)
                End If
                ResultFile = EncryptFiles(WorkingPath, TargetFile)
            ElseIf sender Is ToolStripEncryptSfx Then
                ResultFile = EncryptFilesSfx(WorkingPath, "exe", , TargetFile)
            ElseIf sender Is ToolStripEncryptSfxOutlook Then
                ResultFile = EncryptFilesSfx(WorkingPath, "ptx", RemoteAccessObject.SfxPassword, TargetFile)
            ElseIf sender Is ToolStripEncryptOutlook Then
                ' For this sender an uninitialised contact falls back to a self-decrypting .ptx
                ' instead of raising the error used by the other buttons.
                If CurrentContact.UserCreated And CurrentContact.IDType = Contact.ContactIDType.NotInitialized Then
                    ResultFile = EncryptFilesSfx(WorkingPath, "ptx", , TargetFile)
                Else
                    ResultFile = EncryptFiles(WorkingPath, TargetFile)
                End If
            End If
            ' Runs only after the chosen encrypt call returned without an exception, so sources
            ' are not deleted when encryption failed.
            DeleteFilesAfterEncrypt()
            ProcessingListBox.Items.Clear()
            If Not CLIMode Then
                ManageProcessingListButtons(False)
            End If
            ' Decremented for licensed users too, but only in demo mode does the caption show it
            ' and the check above enforce it.
            RemainingOperations -= 1
            If FullLicense = 0 Then
                ChangeCaption(OwnerContact.UserID)
            End If
            DisplayStatus("Encryption complete.", "")

        Catch ex As Exception
            ' Every failure, including the validation errors above and user cancellations, ends
            ' here as a status message. In Outlook mode the remote object also gets error code 1
            ' so the caller can detect the failure.
            DisplayStatus(ex, "")
            If OutLookMode Then
                RemoteAccessObject.LastErrorCode = 1
            End If
        Finally
            ' Runs on success and on failure, so the progress bar is stopped and the lock freed
            ' even when an exception occurs.
            StopProgressBar()
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' With one file, it encrypts straight into TargetPath and returns the path that
    ''' EncryptFileAndWait reports. With several files, each is encrypted into TempPath, which is
    ''' then zipped into TargetPath as a .ptpz. For example, "a.txt" and "b.txt" with no TargetFile
    ''' give TargetPath\a.ptpz, named after the first item.
    ''' </summary>
    Private Function EncryptFiles(ByVal TargetPath As String, Optional ByVal TargetFile As String = "") As String

        Dim ZipFile As ZipFile = Nothing
        Dim Result As String = ""
        ' Stays Nothing when EncryptionExpirationDays is 0, which passes no expiry to
        ' EncryptFileAndWait. Otherwise the expiry is that many days after now, for example 30
        ' days from the moment of encryption.
        Dim ExpirationDate As DateTime = Nothing
        Dim Item As ListViewItem
        Dim TotalSize As Long
        MyTrace(TraceLevel.Info, "count=" + ProcessingListBox.Items.Count.ToString)
        ' Emptied first because the multi-file branch zips the whole of TempPath. Leftovers from
        ' an earlier run would otherwise end up in the archive.
        ClearDirectory(TempPath, True)
        If My.Settings.EncryptionExpirationDays <> 0 Then
            ExpirationDate = Now().AddDays(My.Settings.EncryptionExpirationDays)
            MyTrace(TraceLevel.Verbose, "  expiration=" + ExpirationDate.ToString)
        End If
        If ProcessingListBox.Items.Count = 1 Then
            Item = ProcessingListBox.Items.Item(0)
            TotalSize = My.Computer.FileSystem.GetFileInfo(Item.ToolTipText + "\" + Item.Text).Length
            If CLIMode = True Then
                DisplayStatus("Encrypting " + Item.Text + " (" + FormatFileSize(TotalSize, True) + ")", "working")
            Else
                DisplayStatus("Encrypting file...", "working")
            End If
            If TargetFile.Length = 0 Then
                ' For example, "report.docx" in TargetPath "C:\out" gives "C:\out\report.ptp".
                ' This name is used only for the overwrite checks, because the return value of
                ' EncryptFileAndWait replaces it below.
                Result = TargetPath + "\" + Path.GetFileNameWithoutExtension(Item.Text) + ".ptp"
            Else
                Result = TargetPath + "\" + TargetFile + ".ptp"
            End If
            ' In command-line mode, a source whose full path equals the target is skipped with a
            ' warning. The empty return tells the caller no file was made.
            If CLIMode = True AndAlso Path.Combine(Item.ToolTipText, Item.Text).Equals(Result, StringComparison.InvariantCultureIgnoreCase) Then
                DisplayStatus("source file equals target file...skipped", "warning")
                Return ""
            End If
            ' Only the interactive UI asks before overwriting. Outlook mode overwrites silently,
            ' and command-line mode obeys CLIOverwrite in the next check.
            If CLIMode = False And OutLookMode = False AndAlso My.Computer.FileSystem.FileExists(Result) Then
                If MsgBox("Target file already exists. Overwrite?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, AssemblyTitle(True)) = MsgBoxResult.No Then
                    Throw New StatusException("Encryption cancelled.")
                End If
            End If
            If CLIMode = True And CLIOverwrite = False AndAlso My.Computer.FileSystem.FileExists(Result) Then
                Throw New ProgramException("Target file already exists, operation cancelled.")
            End If
            If CLIMode = False Then
                StartProgressBar("Encrypting:" + vbCrLf + Item.Text + " (" + FormatFileSize(TotalSize, False) + ")", "encrypt")
            End If
            Result = EncryptFileAndWait(Item.ToolTipText + "\" + Item.Text, TargetPath, Nothing, ExpirationDate)
        Else
            Try
                For Each Item In ProcessingListBox.Items
                    ' An empty Result marks the first pass of the loop. The archive name,
                    ' overwrite checks and update setup happen once, based on the first item.
                    If Result.Length = 0 Then
                        If TargetFile.Length = 0 Then
                            Result = TargetPath + "\" + Path.GetFileNameWithoutExtension(Item.Text) + ".ptpz"
                        Else
                            Result = TargetPath + "\" + TargetFile + ".ptpz"
                        End If
                        If CLIMode = False And OutLookMode = False AndAlso My.Computer.FileSystem.FileExists(Result) Then
                            If MsgBox("Target file already exists. Overwrite?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, AssemblyTitle(True)) = MsgBoxResult.No Then
                                Throw New StatusException("Encryption cancelled.")
                            End If
                        End If
                        ' CLIUpdate allows an existing archive, because it will be updated instead
                        ' of replaced.
                        If CLIMode = True And CLIUpdate = False And CLIOverwrite = False AndAlso My.Computer.FileSystem.FileExists(Result) Then
                            Throw New ProgramException("Target file already exists, operation cancelled.")
                        End If
                        ' Update mode needs the existing archive opened. If it is missing or
                        ' cannot be opened, CLIUpdate is switched off for the rest of this run,
                        ' because it is shared state, and a fresh archive is built instead.
                        If CLIMode = True And CLIUpdate = True AndAlso My.Computer.FileSystem.FileExists(Result) Then
                            Try
                                ZipFile = New ZipFile(Result)
                            Catch ex As Exception
                                MyTrace(TraceLevel.Info, ex.Message)
                                CLIUpdate = False
                            End Try
                        Else
                            CLIUpdate = False
                        End If
                        If CLIMode = False Then
                            StartProgressBar("", "")
                        End If
                    End If
                    If CLIMode = True AndAlso Path.Combine(Item.ToolTipText, Item.Text).Equals(Result, StringComparison.InvariantCultureIgnoreCase) Then
                        ' A source that is the archive itself is tagged "skip" and left out of the
                        ' encryption.
                        Item.Tag += "skip"
                    ElseIf CLIMode = True And CLIUpdate = True AndAlso SourceAndTargetSame(ZipFile, Item.ToolTipText, Item.Text) Then
                        Item.Tag += "skip"
                    Else
                        TotalSize = My.Computer.FileSystem.GetFileInfo(Item.ToolTipText + "\" + Item.Text).Length
                        DisplayStatus("Encrypting " + Item.Text + " (" + FormatFileSize(TotalSize, True) + ")", "working")
                        Try
                            EncryptFileAndWait(Item.ToolTipText + "\" + Item.Text, TempPath, Nothing, ExpirationDate)
                        Catch ex As ProgramException
                            ' In command-line mode, ProgramException code 18 only produces a
                            ' warning and the loop goes on to the next file. All other errors stop
                            ' the whole operation.
                            If CLIMode AndAlso ex.ExceptionCode = 18 Then
                                DisplayStatus(ex.Message, "warning")
                            Else
                                Throw ex
                            End If
                        End Try
                        ' Resets the item's highlight colour once it has been encrypted or passed
                        ' over after a code-18 warning. Items tagged "skip" keep theirs.
                        Item.BackColor = System.Drawing.SystemColors.ButtonFace
                    End If
                Next
                If CLIMode And CLIUpdate Then
                    ' Adds the newly encrypted files from TempPath into the opened archive.
                    ' Otherwise a new archive is built from everything in TempPath.
                    ZipDirUpdate(ZipFile, TempPath, True)
                Else
                    ZipDir(TempPath, Result, True)
                End If
            Finally
                ' Closes the archive handle on every exit, including exceptions, so the .ptpz is
                ' not left locked.
                If ZipFile IsNot Nothing Then
                    ZipFile.Close()
                End If
            End Try
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns True only when the archive has an entry for the source's .ptp name and that entry's
    ''' stored size and last-write ticks both equal the current file's. A missing entry or any
    ''' difference returns False, which causes a re-encrypt.
    ''' </summary>
    Private Function SourceAndTargetSame(ByVal ZipFile As ZipFile, ByVal FilePath As String, ByVal FileName As String) As Boolean
        Dim Result As Boolean = True
        Dim Entry As ZipEntry
        Dim EntryExtraData As ZipExtraData
        Dim LastWriteTime As Long
        Dim Size As Long
        MyTrace(TraceLevel.Verbose, "src=" + FilePath + ";" + FileName)
        MyTrace(TraceLevel.Verbose, "zip=" + ZipFile.NameTransform.TransformFile(FilePath + "\" + Path.GetFileNameWithoutExtension(FileName) + ".ptp"))
        ' The entry name is built by applying the archive's own NameTransform to the expected .ptp
        ' path. Lookup then matches how entries were named when they were added.
        Entry = ZipFile.GetEntry(ZipFile.NameTransform.TransformFile(FilePath + "\" + Path.GetFileNameWithoutExtension(FileName) + ".ptp"))
        If Entry Is Nothing Then
            MyTrace(TraceLevel.Verbose, "zip entry not found")
            Result = False
        Else
            EntryExtraData = New ZipExtraData(Entry.ExtraData)
            ' The original file size and write time are read from the entry's extra data, not from
            ' the entry header, because the entry holds the encrypted .ptp.
            Size = Long.Parse(CStr(GetZipExDataValue(EntryExtraData, ZipExDataID.FileSize, Nothing, Nothing)))
            MyTrace(TraceLevel.Verbose, "zipsize=" + Size.ToString + ";filesize=" + My.Computer.FileSystem.GetFileInfo(FilePath + "\" + FileName).Length.ToString)
            If Size <> My.Computer.FileSystem.GetFileInfo(FilePath + "\" + FileName).Length Then
                Result = False
            End If
            LastWriteTime = Long.Parse(CStr(GetZipExDataValue(EntryExtraData, ZipExDataID.FileLastWriteTime, Nothing, Nothing)))
            MyTrace(TraceLevel.Verbose, "zipdate=" + LastWriteTime.ToString + ";filedate=" + My.Computer.FileSystem.GetFileInfo(FilePath + "\" + FileName).LastWriteTime.Ticks.ToString)
            ' Compared in raw ticks, so any change to the timestamp, however small, counts as
            ' different.
            If LastWriteTime <> My.Computer.FileSystem.GetFileInfo(FilePath + "\" + FileName).LastWriteTime.Ticks Then
                Result = False
            End If
        End If
        MyTrace(TraceLevel.Verbose, Result.ToString)
        Return Result
    End Function

    ''' <summary>
    ''' Builds a self-decrypting file by zipping plain copies of the sources and passing the zip to
    ''' sfx.exe with a password. Extension, Password and TargetFile are ByRef, so a password or
    ''' extension chosen in the dialog is written back to the caller's variables.
    ''' </summary>
    Private Function EncryptFilesSfx(ByVal TargetPath As String, Optional ByRef Extension As String = "exe", Optional ByRef Password As String = "", Optional ByRef TargetFile As String = "") As String

        Dim Item As ListViewItem
        Dim Result As String = ""
        Dim ExeDir As String = ""
        Dim SfxPasswordScreen As New SfxPasswordForm
        Dim TotalSize As Long
        Dim RunOptions As String = ""
        MyTrace(TraceLevel.Info, "count=" & ProcessingListBox.Items.Count.ToString + ";ext=" + Extension + ";tf=" & TargetFile)
        Util.ClearDirectory(TempPath, True)
        ' The password comes from the first source that has one: the argument, then
        ' SelfDecryptPassword in command-line mode, then the contact's stored password. If none
        ' applies, it comes from the dialog in the UI, or an error in command-line mode.
        If CLIMode = True And Password.Length = 0 Then
            Password = SelfDecryptPassword
        End If
        If Password.Length = 0 Then
            ' A contact at Index 0, an empty stored password or the AlwaysPromptSDPassword setting
            ' forces a prompt instead of silent reuse of the contact's password.
            If CurrentContact.Index = 0 OrElse CurrentContact.SDPassword.Length = 0 OrElse My.Settings.AlwaysPromptSDPassword = True Then
                If CLIMode Then
                    Throw New ProgramException("Self-Decrypting password missing.")
                Else
                    ' Option Compare Text makes this test case-insensitive. For ptx output the
                    ' format choice is hidden so the user cannot switch to exe.
                    If Extension = "ptx" Then
                        SfxPasswordScreen.ExeButton.Enabled = False
                        SfxPasswordScreen.PtxButton.Enabled = False
                        SfxPasswordScreen.ExeButton.Visible = False
                        SfxPasswordScreen.PtxButton.Visible = False
                    End If
                    If CurrentContact.Index <> 0 And CurrentContact.SDPassword.Length <> 0 Then
                        SfxPasswordScreen.PasswordBox.Text = CurrentContact.SDPassword
                    End If
                    SfxPasswordScreen.ShowDialog()
                    If SfxPasswordScreen.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                        SfxPasswordScreen.Dispose()
                        Throw New StatusException("Encryption cancelled.")
                    End If
                    Password = SfxPasswordScreen.PasswordBox.Text
                    ' The extension is read from the dialog: a checked ExeButton gives "exe" and
                    ' anything else gives "ptx".
                    If SfxPasswordScreen.ExeButton.Checked Then
                        Extension = "exe"
                    Else
                        Extension = "ptx"
                    End If
                    SfxPasswordScreen.Dispose()
                    SfxPasswordScreen = Nothing
                End If
            Else
                Password = CurrentContact.SDPassword
            End If
        End If
        If ProcessingListBox.Items.Count = 1 Then
            Item = ProcessingListBox.Items.Item(0)
            TotalSize = My.Computer.FileSystem.GetFileInfo(Item.ToolTipText + "\" + Item.Text).Length
            If CLIMode = True Then
                DisplayStatus("Encrypting " + Path.GetFileNameWithoutExtension(Item.Text) + "." + Extension + " (" + FormatFileSize(TotalSize, True) + ")", "working")
            Else
                DisplayStatus("Encrypting file...", "working")
            End If
            If TargetFile.Length = 0 Then
                Result = TargetPath + "\" + Path.GetFileNameWithoutExtension(Item.Text) + "." + Extension
                ' The zip is staged inside TempPath with a doubled ".zip.zip" suffix, for example
                ' TempPath\report.zip.zip for "report.docx".
                ExeDir = TempPath + "\" + Path.GetFileNameWithoutExtension(Item.Text) + ".zip.zip"
            Else
                Result = TargetPath + "\" + TargetFile + "." + Extension
                ExeDir = TempPath + "\" + TargetFile + ".zip.zip"
            End If
            If CLIMode = False And OutLookMode = False AndAlso My.Computer.FileSystem.FileExists(Result) Then
                If MsgBox("Target file already exists. Overwrite?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, AssemblyTitle(True)) = MsgBoxResult.No Then
                    Throw New StatusException("Encryption cancelled.")
                End If
            End If
            TotalSize = My.Computer.FileSystem.GetFileInfo(Item.ToolTipText + "\" + Item.Text).Length
            If CLIMode = False Then
                StartProgressBar("Encrypting:" + vbCrLf + Item.Text + " (" + FormatFileSize(TotalSize, False) + ")", "encrypt")
            End If
            ' Only copies are zipped, so the sources stay untouched until the caller deletes them
            ' after success.
            My.Computer.FileSystem.CopyFile(Item.ToolTipText + "\" + Item.Text, TempPath + "\" + Item.Text, True)
            ' Approved file types get "-run" and "-AutoExit" options, which name the extracted
            ' file for the self-decrypting file to open.
            If ApprovedExtension(Path.GetFileName(Item.Text)) Then
                RunOptions = "-run """ + Path.GetFileName(Item.Text) + """ -AutoExit "
            End If
        Else
            For Each Item In ProcessingListBox.Items
                DisplayStatus("Copying " + Item.Text, "working")
                If Result.Length = 0 Then
                    If TargetFile.Length = 0 Then
                        Result = TargetPath + "\" + Path.GetFileNameWithoutExtension(Item.Text) + "." + Extension
                        ExeDir = TempPath + "\" + Path.GetFileNameWithoutExtension(Item.Text) + ".zip.zip"
                    Else
                        Result = TargetPath + "\" + TargetFile + "." + Extension
                        ExeDir = TempPath + "\" + TargetFile + ".zip.zip"
                    End If
                    If CLIMode = False And OutLookMode = False AndAlso My.Computer.FileSystem.FileExists(Result) Then
                        If MsgBox("Target file already exists. Overwrite?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, AssemblyTitle(True)) = MsgBoxResult.No Then
                            Throw New StatusException("Encryption cancelled.")
                        End If
                    End If
                    If CLIMode = False Then
                        StartProgressBar("", "")
                    End If
                End If
                Try
                    My.Computer.FileSystem.CopyFile(Item.ToolTipText + "\" + Item.Text, TempPath + "\" + Item.Text, True)
                Catch ex As Exception
                    If CLIMode = True Then
                        DisplayStatus("Cannot open source file " + Item.Text, "warning")
                        Item.Tag += "skip"
                    Else
                        Throw ex
                    End If
                End Try
                Item.BackColor = System.Drawing.SystemColors.ButtonFace
            Next
        End If
        ' Zips everything in TempPath into ExeDir, which sfx.exe then encrypts into Result.
        ZipDir(TempPath, ExeDir, False)
        TotalSize = My.Computer.FileSystem.GetFileInfo(ExeDir).Length
        DisplayStatus("Encrypting " + Path.GetFileName(Result) + " (" + FormatFileSize(TotalSize, True) + ")", "encrypt")
        ' The password goes through QuoteArgument so quotes and backslashes in it stay intact when
        ' sfx.exe splits its command line. The UI text, icon and optional run options are passed
        ' as further switches.
        StartProcess(Application.StartupPath + "\sfx.exe", "-cfg """ + System.Windows.Forms.Application.StartupPath + "\sfx.xml"" -password " + QuoteArgument(Password) + _
    " -encrypt 256 -u SFX_LICENSE_KEY -c ""This Encrypted file was sent to you by " + OwnerContact.UserID + "." + vbCrLf + "Click Decrypt to decrypt the contents.""" + _
    " -t ""Person To Person Self Decrypting File"" -pc ""Extracting and Decrypting File"" -pt ""Person To Person Self Decrypting File"" -fc ""Finished Decryption"" " + _
    "-ft ""Person To Person Self Decrypting File"" -pwc ""Enter Decryption Password"" -pwt ""Person To Person Self Decrypting File"" -i """ + System.Windows.Forms.Application.StartupPath + _
    "\VeldaVik.ico"" " + RunOptions + "-exe """ + Result + """ """ + ExeDir + """", False, True, Application.StartupPath)
        Return Result
    End Function

    ''' <summary>
    ''' Escapes a value as one Windows command-line argument. Backslashes before a quote are doubled
    ''' and the quote becomes \", so x\"y turns into "x\\\"y". Trailing backslashes are also
    ''' doubled, so C:\dir\ becomes "C:\dir\\" and the closing quote is not escaped.
    ''' </summary>
    Private Shared Function QuoteArgument(ByVal Value As String) As String
        Dim Escaped As String = Regex.Replace(Value, "(\\*)""", "$1$1\""")
        Escaped = Regex.Replace(Escaped, "(\\+)$", "$1$1")
        Return """" + Escaped + """"
    End Function

End Class
