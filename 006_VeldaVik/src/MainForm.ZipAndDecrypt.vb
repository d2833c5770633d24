Option Compare Text

Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Zip File"

    ''' <summary>
    ''' Builds a fresh archive at FileName from every Processing List item not tagged "skip", and
    ''' returns FileName unchanged. When Encrypted is set, the encrypted copies are read from
    ''' DirectoryPath. Otherwise the plain files themselves are read from DirectoryPath.
    ''' </summary>
    Private Function ZipDir(ByVal DirectoryPath As String, ByVal FileName As String, Optional ByVal Encrypted As Boolean = True) As String
        MyTrace(TraceLevel.Info, DirectoryPath & "," & FileName)
        ' The bound &H1000 is an upper index, so the buffer holds 4097 bytes. Each Read call fills
        ' at most that many bytes.
        Dim Buffer(&H1000) As Byte
        Dim ZipEx As ZipExtraData
        Dim Entry As ZipEntry
        Dim TransName As New ZipNameTransform()
        'list of zip files to be added

        Using ZipStream As New ZipOutputStream(File.Create(FileName))
            ZipStream.SetLevel(9)
            ZipStream.SetComment(AssemblyTitle(False) & " v" & AssemblyInfoVersion() & ControlChars.CrLf & _
              AssemblyCopyRight(False) & ControlChars.CrLf & _
              "Encrypted by " & OwnerContact.UserID & " on " & _
              Now.ToUniversalTime.ToLongDateString & " " & _
              Now.ToUniversalTime.ToLongTimeString & " UTC")

            For Each Item As ListViewItem In ProcessingListBox.Items
                'Do Not Zip Not Converting files
                If Not Item.Tag Is Nothing AndAlso CStr(Item.Tag).Contains("skip") Then
                    Continue For
                End If
                DisplayStatus("Zipping " & Item.Text, "working")
                Dim SourcePath As String
                Dim Stream As FileStream
                ' Example with Encrypted set: for item "report.docx" listed under "C:\Docs", the
                ' bytes come from DirectoryPath\report.ptp. The entry is named from
                ' "C:\Docs\report.ptp" after the name transform. SourcePath still points at the
                ' original "C:\Docs\report.docx".
                If Encrypted Then
                    SourcePath = Item.ToolTipText & "\" & Item.Text
                    Stream = File.OpenRead(DirectoryPath & "\" & Path.GetFileNameWithoutExtension(Item.Text) & ".ptp")
                    Entry = New ZipEntry(TransName.TransformFile(Item.ToolTipText & "\" & Path.GetFileNameWithoutExtension(Item.Text) & ".ptp"))
                Else
                    SourcePath = DirectoryPath & "\" & Item.Text
                    Stream = File.OpenRead(SourcePath)
                    Entry = New ZipEntry(TransName.TransformFile(Item.Text))
                End If

                Try
                    ' The declared size is the length of the stream being stored. In encrypted
                    ' mode that is the .ptp length, not the original file's length.
                    Entry.Size = Stream.Length
                    ZipEx = New ZipExtraData()
                    'Path Name
                    ZipEx.StartNewEntry()
                    ' The extra data always describes SourcePath: its UTF-8 path, its last-write
                    ' ticks and its length. The ticks and length are stored as decimal text.
                    ' UnZip2Dir and ListPTPZ read these back through GetZipExDataValue.
                    ZipEx.AddData(System.Text.Encoding.UTF8.GetBytes(SourcePath))
                    ZipEx.AddNewEntry(ZipExDataID.FileSourcePath)
                    'ModifiedDateTime
                    ZipEx.StartNewEntry()
                    ZipEx.AddData(String2Byte(My.Computer.FileSystem.GetFileInfo(SourcePath).LastWriteTime.Ticks.ToString))
                    ZipEx.AddNewEntry(ZipExDataID.FileLastWriteTime)
                    'Size
                    ZipEx.AddEntry(ZipExDataID.FileSize, String2Byte(My.Computer.FileSystem.GetFileInfo(SourcePath).Length.ToString))
                    ' The extra data must be attached before PutNextEntry, because that call
                    ' writes the entry's local header.
                    Entry.ExtraData = ZipEx.GetEntryData()
                    ZipStream.PutNextEntry(Entry)
                    Dim count As Integer
                    Do
                        ' The loop ends on the Read that returns 0. The Write that follows it
                        ' copies nothing.
                        count = Stream.Read(Buffer, 0, Buffer.Length)
                        ZipStream.Write(Buffer, 0, count)
                    Loop While count <> 0
                    ZipStream.CloseEntry()
                Finally
                    ' The source stream is closed even if writing the entry throws. The exception
                    ' still propagates and the archive stays incomplete.
                    Stream.Close()
                End Try
            Next
            ' Finish writes the archive's central directory. Leaving the Using block then closes
            ' the underlying file.
            ZipStream.Finish()
        End Using

        Return FileName
    End Function

    ''' <summary>
    ''' Adds the same entries as ZipDir to an archive that is already open, choosing sources and
    ''' names the same way. Each entry here is Deflated, and its comment carries the program
    ''' version.
    ''' </summary>
    Private Sub ZipDirUpdate(ByVal ZipFile As ZipFile, ByVal DirectoryPath As String, Optional ByVal Encrypted As Boolean = True)
        MyTrace(TraceLevel.Info, DirectoryPath)
        Dim ZipEx As ZipExtraData

        For Each Item As ListViewItem In ProcessingListBox.Items
            'Do Not Zip Not Converting files
            If Not Item.Tag Is Nothing AndAlso CStr(Item.Tag).Contains("skip") Then
                Continue For
            End If
            DisplayStatus("Updating " & Item.Text, "working")
            Dim SourcePath As String
            Dim TargetPath As String
            Dim ZipSource As ZipFileSource
            If Encrypted Then
                SourcePath = Item.ToolTipText & "\" & Item.Text
                ZipSource = New ZipFileSource(DirectoryPath & "\" & Path.GetFileNameWithoutExtension(Item.Text) & ".ptp")
                TargetPath = ZipFile.NameTransform.TransformFile(Item.ToolTipText & "\" & Path.GetFileNameWithoutExtension(Item.Text) & ".ptp")
            Else
                SourcePath = DirectoryPath & "\" & Item.Text
                ZipSource = New ZipFileSource(SourcePath)
                TargetPath = ZipFile.NameTransform.TransformFile(Item.Text)
            End If
            ' Every item gets its own BeginUpdate/CommitUpdate pair. If a later item fails, the
            ' items already committed stay in the archive.
            ZipFile.BeginUpdate()
            ZipEx = New ZipExtraData()
            'Path Name
            ZipEx.StartNewEntry()
            ZipEx.AddData(System.Text.Encoding.UTF8.GetBytes(SourcePath))
            ZipEx.AddNewEntry(ZipExDataID.FileSourcePath)
            'ModifiedDateTime
            ZipEx.StartNewEntry()
            ZipEx.AddData(String2Byte(My.Computer.FileSystem.GetFileInfo(SourcePath).LastWriteTime.Ticks.ToString))
            ZipEx.AddNewEntry(ZipExDataID.FileLastWriteTime)
            'Size
            ZipEx.AddEntry(ZipExDataID.FileSize, String2Byte(My.Computer.FileSystem.GetFileInfo(SourcePath).Length.ToString))

            ZipFile.Add(ZipSource, New ZipEntry(TargetPath) With {.CompressionMethod = CompressionMethod.Deflated, .Comment = AssemblyInfoVersion(), .ExtraData = ZipEx.GetEntryData()})
            ZipFile.CommitUpdate()
        Next
    End Sub

#End Region

#Region "Unzip File"

    ''' <summary>
    ''' Extracts the container FileName into DirectoryPath, flattening every entry to its bare file
    ''' name. Two entries with the same name therefore overwrite each other. TempPath is cleared
    ''' first, which matters because ToolStripDecrypt_Click decrypts every file it then finds there.
    ''' </summary>
    Private Sub UnZip2Dir(ByVal DirectoryPath As String, ByVal FileName As String)
        MyTrace(TraceLevel.Info, FileName & "," & DirectoryPath)
        Dim buffer(&H1000) As Byte
        Dim size As Integer
        Dim ZipEx As ZipExtraData
        Dim Name As String = ""
        Dim DirName As String

        Dim include As Boolean
        'Clear temp directory
        ClearDirectory(TempPath, True)

        Dim FileCount As Integer
        Using ZipInputStream As New ZipInputStream(File.OpenRead(FileName))
            Dim Entry As ZipEntry
            Entry = ZipInputStream.GetNextEntry()
            Do Until Entry Is Nothing
                ' Filtering applies only in command-line mode, and only when CLIDecryptFilter is
                ' non-empty. The stored original path is matched with Like, which is
                ' case-insensitive under Option Compare Text. Outside command-line mode every
                ' entry is extracted.
                If CLIMode Then
                    ZipEx = New ZipExtraData(Entry.ExtraData)
                    Name = CStr(GetZipExDataValue(ZipEx, ZipExDataID.FileSourcePath, Nothing, Nothing))
                    If CLIDecryptFilter.Length <> 0 Then
                        MyTrace(TraceLevel.Info, "name=" & Name & ";filter=" & CLIDecryptFilter)
                        If Name Like CLIDecryptFilter Then
                            include = True
                        Else
                            include = False
                        End If
                    Else
                        include = True
                    End If
                Else
                    include = True
                End If
                If include Then
                    FileCount += 1
                    Dim FileName2 As String = Path.GetFileName(Entry.Name)
                    DirName = Path.GetDirectoryName(Entry.Name)
                    DisplayStatus("Unzipping " & FileName2, "working")
                    Using streamWriter As New FileStream(DirectoryPath & "\" & FileName2, FileMode.Create)
                        Do
                            size = ZipInputStream.Read(buffer, 0, buffer.Length)
                            streamWriter.Write(buffer, 0, size)
                        Loop While size > 0
                        streamWriter.Flush()
                    End Using
                    If CLIMode Then
                        ' The original source path is saved in an alternate data stream named
                        ' "PTPSourcePath" on the extracted file. ToolStripDecrypt_Click reads it
                        ' back to restore files to their old folders.
                        CSharpUtility.ADSFile.Write(Name, DirectoryPath & "\" & FileName2, "PTPSourcePath")
                    End If
                End If
                Entry = ZipInputStream.GetNextEntry()
            Loop
        End Using
        If CLIMode Then
            DisplayStatus(FileCount.ToString & " file(s) selected from container.", "")
        End If
    End Sub

    ''' <summary>
    ''' Prints a container's entries as status lines, optionally filtered by the stored source path.
    ''' Unlike UnZip2Dir, the filter applies whether or not command-line mode is on.
    ''' </summary>
    Public Sub ListPTPZ(ByVal DirectoryPath As String, ByVal FileName As String)
        MyTrace(TraceLevel.Info, FileName & "," & DirectoryPath)
        Dim ZipEx As ZipExtraData
        Dim Length As Integer
        Dim Tally As Integer
        Dim EntryList As New SortedList(Of String, ZipEntry)
        Dim Entry As ZipEntry
        Dim FileName2 As String
        Dim Name As String
        ' A name with no extension, such as "backup", is opened as "backup.ptpz".
        If Path.GetExtension(FileName) = "" Then
            FileName = FileName & ".ptpz"
        End If
        If CLIMode Then
            DisplayStatus("Contents of " & DirectoryPath & "\" & FileName & ":", "")
        End If
        Try
            Using Zip As New ZipInputStream(File.OpenRead(DirectoryPath & "\" & FileName))
                Entry = Zip.GetNextEntry()
                Dim include As Boolean
                Do Until Entry Is Nothing
                    FileName2 = Path.GetFileName(Entry.Name)
                    If CLIDecryptFilter.Length <> 0 Then
                        ZipEx = New ZipExtraData(Entry.ExtraData)
                        Name = CStr(GetZipExDataValue(ZipEx, ZipExDataID.FileSourcePath, Nothing, Nothing))
                        If Name Like CLIDecryptFilter Then
                            include = True
                        Else
                            include = False
                        End If
                    Else
                        include = True
                    End If
                    If include Then
                        Tally += 1
                        ' The running count is appended so duplicate names get distinct keys, for
                        ' example "a.ptp1" and "a.ptp2". The list is sorted by that string, so
                        ' "a.ptp10" comes before "a.ptp2".
                        EntryList.Add(FileName2 & Tally.ToString, Entry)
                        If FileName2.Length > Length Then
                            Length = FileName2.Length
                        End If
                    End If
                    Entry = Zip.GetNextEntry()
                Loop
            End Using
            ' Two spaces of padding are added to the longest entry name. Example: if the longest
            ' name is 10 characters, Length becomes 12. A 6-character name in the Long format is
            ' then followed by 6 spaces before its folder.
            Length += 2
            For Each Item As KeyValuePair(Of String, ZipEntry) In EntryList
                ZipEx = New ZipExtraData(Item.Value.ExtraData)
                Name = CStr(GetZipExDataValue(ZipEx, ZipExDataID.FileSourcePath, Nothing, Nothing))
                Dim Size As Long = CLng(GetZipExDataValue(ZipEx, ZipExDataID.FileSize, Nothing, Nothing))
                ' Short prints the full stored path and size. Long prints the file name, padding,
                ' then the folder and size. Any other CLIFormat value prints no line per entry,
                ' but the count line still appears.
                Select Case CLIFormat
                    Case CLIFormats.Short
                        DisplayStatus(Name & " (" & FormatFileSize(Size, True) & ")", "")
                    Case CLIFormats.Long
                        Dim Diff As Integer = Length - Path.GetFileName(Name).Length
                        DisplayStatus(Path.GetFileName(Name) & Space(Diff) & Path.GetDirectoryName(Name) & " (" & FormatFileSize(Size, True) & ")", "")
                End Select

            Next
            DisplayStatus(EntryList.Count.ToString & " file(s) listed from container.", "")
        Catch ex As Exception
            ' Every failure, including a missing file or a bad archive, is rethrown as a
            ' ProgramException. The original exception message is kept.
            Throw New ProgramException("Error listing file: " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Deletes the original of each Processing List item whose Tag contains "delete". A failed
    ''' deletion is traced and makes the result False, but the remaining items are still tried.
    ''' </summary>
    Private Function DeleteFilesAfterEncrypt() As Boolean
        DeleteFilesAfterEncrypt = True
        MyTrace(TraceLevel.Info, "")
        For Each Item As ListViewItem In ProcessingListBox.Items
            If Item.Tag Is Nothing OrElse Not CStr(Item.Tag).Contains("delete") Then
                Continue For
            End If

            Try
                DisplayStatus("Deleteing " & Item.Text, "working")
                My.Computer.FileSystem.DeleteFile(Item.ToolTipText & "\" & Item.Text)
            Catch ex As Exception
                MyTrace(TraceLevel.Info, ex.ToString)
                DeleteFilesAfterEncrypt = False
            End Try
        Next
    End Function

    Friend Sub ToolStripDecrypt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripDecrypt.Click
        Dim ContactChanged As ContactChangeFlag
        Dim EncryptPath As String
        Dim FileExt As String
        Dim FileSize As Long
        Dim TargetPath As String
        Dim ContactID As String = ""
        MyTrace(TraceLevel.Info, "")
        ' If another operation holds GlobalLock, the click is dropped without any message. The
        ' wait happens before the Try, so the Finally only releases a mutex this call actually
        ' owns.
        If Not GlobalLock.WaitOne(1, False) Then Return
        Try
            If PTPHandle = 0 Or PTPPassword.Length = 0 Then
                Throw New ProgramException("Not logged in. Decryption not available.", 1)
            End If
            If ProcessingListBox.Items.Count = 0 Then
                Throw New ProgramException("No files on Processing List.", 1)
            End If
            ' Only unlicensed copies are limited. When no operations remain, the purchase form
            ' opens unless in command-line mode, and the exception stops the decrypt.
            If FullLicense = 0 And RemainingOperations < 1 Then
                If Not CLIMode Then
                    Dim MyPurchaseForm As Object = New PurchaseForm
                    MyPurchaseForm.Show()
                End If
                Throw New ProgramException("No Decryptions remain in Demonstration.", 1)
            End If
            ' Unless Outlook mode or decrypt-to-working-directory is on, output goes to
            ' DecryptPath, and the file list switches to show it.
            If Not OutLookMode And Not DecryptToWD Then
                WorkingPath = DisplayWorkingDirectory(DecryptPath, False)
            End If
            If Not TestDirectoryAccess(WorkingPath) Then
                Throw New ProgramException("Target directory access denied.", 1)
            End If
            ' Only the first Processing List item is decrypted. Its extension decides the path
            ' taken: .ptp or .ptpz.
            EncryptPath = ProcessingListBox.Items(0).ToolTipText & "\" & ProcessingListBox.Items(0).Text
            FileExt = Path.GetExtension(EncryptPath)
            FileSize = My.Computer.FileSystem.GetFileInfo(EncryptPath).Length
            If Not CLIMode Then
                StartProgressBar("Decrypting:" & ControlChars.CrLf & ProcessingListBox.Items(0).Text & " (" & FormatFileSize(FileSize, False) & ")", "decrypt")
            End If


            ' A single .ptp file is decrypted with the text in the passphrase box. Each file
            ' extracted from a .ptpz is decrypted with an empty passphrase.
            If FileExt.ToLower.Equals(".ptp") Then
                If CLIMode Then
                    DisplayStatus("Decrypting " & Path.GetFileName(EncryptPath) & " (" & FormatFileSize(FileSize, True) & ")", "working")
                Else
                    DisplayStatus("Decrypting " & Path.GetFileName(EncryptPath) & "...", "working")
                End If
                ' SingleDecrypt is set only on the single-file path. Both catch blocks clear it
                ' again.
                SingleDecrypt = True
                ContactID = DecryptFileAndWait(EncryptPath, WorkingPath, ContactChanged, PassPhraseBox.Text)
            End If

            If FileExt.ToLower.Equals(".ptpz") Then
                UnZip2Dir(TempPath, EncryptPath)
                ' GetFiles returns only the top-level files in TempPath. After UnZip2Dir these are
                ' exactly the extracted entries.
                Dim DirectoryInfo As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(TempPath)
                Dim FileInfos As FileInfo() = DirectoryInfo.GetFiles
                For Each PTPFile As FileInfo In FileInfos
                    If CLIMode Then
                        DisplayStatus("Decrypting " & PTPFile.Name & " (" & FormatFileSize(PTPFile.Length, True) & ")", "working")
                    Else
                        DisplayStatus("Decrypting " & PTPFile.Name & "...", "working")
                    End If
                    ' In restore mode, each file goes back to the folder of the path recorded in
                    ' its alternate data stream. It falls back to WorkingPath when no folder comes
                    ' back.
                    If CLIMode AndAlso CLIRestore Then
                        TargetPath = Path.GetDirectoryName(CSharpUtility.ADSFile.Read(PTPFile.FullName, "PTPSourcePath"))
                        If TargetPath.Length = 0 Then
                            TargetPath = WorkingPath
                        End If
                    Else
                        TargetPath = WorkingPath
                    End If
                    ' ContactID keeps the value from the last file decrypted. The Outlook step
                    ' below uses that value.
                    ContactID = DecryptFileAndWait(PTPFile.FullName, TargetPath, ContactChanged, "")
                Next
            End If
            DeleteFilesAfterEncrypt()
            StopProgressBar()
            ProcessingListBox.Items.Clear()
            If Not CLIMode Then
                ManageProcessingListButtons(False)
            End If
            ' Contacts are reloaded only if ContactChanged differs from NoChange after all the
            ' decrypts.
            If Not ContactChanged = ContactChangeFlag.NoChange Then
                LoadContacts(PTPHandle)
            End If
            If OutLookMode Then
                MyTrace(TraceLevel.Info, "update email for " & ContactID & " to " & SenderAddress)
                Dim MyContact As Contact = GetContact(ContactID)
                ' In Outlook mode, the sender's address replaces the contact's e-mail address when
                ' it differs, ignoring case. The contact's modify date is updated at the same
                ' time.
                If Not MyContact Is Nothing AndAlso Not MyContact.EmailAddress.Equals(SenderAddress, StringComparison.CurrentCultureIgnoreCase) Then
                    MyContact.ModifyDate = Now
                    MyContact.EmailAddress = SenderAddress
                End If
            End If
            ' One click uses one demonstration operation, however many files a .ptpz held.
            RemainingOperations -= 1
            If FullLicense = 0 Then
                ChangeCaption(OwnerContact.UserID)
            End If
            RefreshContactList(PTPContacts)
            DisplayStatus("Decryption complete.", "")
        Catch ex As ProgramException
            StopProgressBar()
            ' Exception code 141 is answered by showing the passphrase label and box, so the user
            ' can type a passphrase and click again.
            If ex.ExceptionCode = 141 Then
                PassPhraseLabel.Visible = True
                PassPhraseBox.Enabled = True
                PassPhraseBox.Visible = True
                DisplayStatus(ex, "warning")
            Else
                DisplayStatus(ex, "")
            End If
            If OutLookMode Then
                ' In Outlook mode, every failure sets the remote object's LastErrorCode to 1 for
                ' the caller.
                RemoteAccessObject.LastErrorCode = 1
            End If
            SingleDecrypt = False
        Catch ex As Exception
            StopProgressBar()
            DisplayStatus(ex, "")
            If OutLookMode Then
                RemoteAccessObject.LastErrorCode = 1
            End If
            SingleDecrypt = False
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Private Sub ContactListBox_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ContactListBox.ColumnClick
        SetSortColumn(e.Column)
    End Sub

    ''' <summary>
    ''' Installs a sorter for the clicked column and moves the sort indicator to it.
    ''' CurrentSortColumn is updated last, because it names the column whose old indicator must be
    ''' cleared.
    ''' </summary>
    Private Sub SetSortColumn(ByVal ColumnIndex As Integer)
        MyTrace(TraceLevel.Info, ColumnIndex.ToString)
        ContactListBox.ListViewItemSorter = New ContactListSorter(ColumnIndex)
        'reset old icon
        If OSVersionInfo.MajorVersion < 5 Or OSVersionInfo.MajorVersion = 5 And OSVersionInfo.MinorVersion = 0 Then
            ContactListBox.Columns(CurrentSortColumn).ImageKey = Nothing
            ContactListBox.Columns(ColumnIndex).ImageKey = "sort"
        Else
            CSharpUtility.SortIcon.SetSortIcon(ContactListBox, CurrentSortColumn, ColumnIndex)
        End If
        CurrentSortColumn = ColumnIndex
    End Sub

    Private Sub ContactListBox_DrawColumnHeader(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles ContactListBox.DrawColumnHeader
        ' Owner drawing is enabled for the list, so headers are handed back to default painting
        ' here.
        e.DrawDefault = True
    End Sub

    ''' <summary>
    ''' A sub-item's colour is set only when it changes: setting it repaints the item, and under
    ''' Mono even an unchanged value does, which would draw the list again without end.
    ''' </summary>
    Private Sub ContactListBox_DrawSubItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles ContactListBox.DrawSubItem
        Dim SourcePoint As New Point
        e.DrawDefault = True
        Dim MyImage As Image
        If e.SubItem.Name = "private" Then
            If Not e.Item.Selected Then
                If e.SubItem.BackColor <> ContactListBox.BackColor Then e.SubItem.BackColor = ContactListBox.BackColor
            ElseIf ContactListBox.Focused Then
                If e.SubItem.BackColor <> SystemColors.Highlight Then e.SubItem.BackColor = SystemColors.Highlight
            Else
                If e.SubItem.BackColor <> SystemColors.ButtonFace Then e.SubItem.BackColor = SystemColors.ButtonFace
            End If
            e.DrawBackground()
            If e.SubItem.Text = "Yes" Then
                e.DrawDefault = False
                SourcePoint = e.SubItem.Bounds.Location
                ' The "encrypt" icon starts one third of the way across the cell. Example: for a
                ' cell at X=100 and 90 wide, the icon is drawn at X=130. Cells not marked "Yes"
                ' show only the background.
                SourcePoint.X = CInt(SourcePoint.X + e.SubItem.Bounds.Width / 3)
                e.Graphics.DrawImage(SmallImageList.Images.Item("encrypt"), SourcePoint)
            Else
                e.DrawDefault = False
            End If
        End If
        If e.SubItem.Name = "idcode" And e.SubItem.Text.Length <> 0 Then
            If Not e.Item.Selected Then
                If e.SubItem.BackColor <> ContactListBox.BackColor Then e.SubItem.BackColor = ContactListBox.BackColor
            ElseIf ContactListBox.Focused Then
                If e.SubItem.BackColor <> SystemColors.Highlight Then e.SubItem.BackColor = SystemColors.Highlight
            Else
                If e.SubItem.BackColor <> SystemColors.ButtonFace Then e.SubItem.BackColor = SystemColors.ButtonFace
            End If
            e.DrawBackground()
            e.DrawDefault = False
            ' A green foreground marks a good ID code and gets the "ok" icon. Any other colour
            ' gets the "warning" icon.
            If e.SubItem.ForeColor = Color.Green Then
                MyImage = SmallImageList.Images.Item("ok")
            Else
                MyImage = SmallImageList.Images.Item("warning")
            End If
            ' The icon is drawn at 12 by 12 pixels, 3 pixels below the cell top, with the text
            ' just to its right. Example: a cell at (100, 20) gets the icon at (100, 23) and the
            ' text at (112, 23).
            SourcePoint = e.SubItem.Bounds.Location
            SourcePoint.Y = SourcePoint.Y + 3
            Dim DestinationRectangle As New Rectangle(SourcePoint, New Size(12, 12))
            e.Graphics.DrawImage(MyImage, DestinationRectangle)
            Using TextBrush As New SolidBrush(e.SubItem.ForeColor)
                e.Graphics.DrawString(e.SubItem.Text, e.SubItem.Font, TextBrush, CSng(SourcePoint.X + DestinationRectangle.Width), CSng(SourcePoint.Y))
            End Using
        End If
    End Sub

    Private Sub ContactListBox_ItemSelectionChanged(ByVal sender As Object, ByVal e As ListViewItemSelectionChangedEventArgs) Handles ContactListBox.ItemSelectionChanged
        MyTrace(TraceLevel.Info, e.Item.Text & "<selected=" & e.IsSelected.ToString & ">")
        ' While the download button is enabled, selection changes leave CurrentContact unchanged.
        If DownloadButton.Enabled Then Return
        If e.IsSelected Then
            CurrentContact = GetContact(e.Item.Text)
        Else
            CurrentContact = Nothing
        End If
    End Sub

    Private Sub ToolStripRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripRefresh.Click
        MyTrace(TraceLevel.Info, "")
        DisplayWorkingDirectory(WorkingPath, True)
    End Sub

    Public Sub StartProgressBar(Optional ByVal Message As String = "", Optional ByVal ImageKey As String = "")
        MyTrace(TraceLevel.Info, Message)
        ' A call from a worker thread is re-sent to the UI thread through Invoke, with the same
        ' arguments.
        If ContactListBox.InvokeRequired Then
            Dim MyDelegate As New _StartProgressBar(AddressOf StartProgressBar)
            Me.Invoke(MyDelegate, Message, ImageKey)
        Else
            ' Outlook mode shows a separate progress window. Otherwise the status bar shows the
            ' message with line breaks turned into spaces, plus the timer-driven bar.
            If OutLookMode Then
                ProgressForm = New ProgressForm(Message, ImageKey)
                ProgressForm.Show()
            Else
                Me.Cursor = Cursors.WaitCursor
                If Not Message.Length = 0 Then
                    DisplayStatus(Message.Replace(ControlChars.CrLf, " "), ImageKey)
                End If
                StatusProgressBar.Value = 0
                StatusProgressBar.Visible = True
                ProgressTimer.Enabled = True
            End If
        End If
    End Sub

    Private Sub StopProgressBar()
        MyTrace(TraceLevel.Info, "")
        If ContactListBox.InvokeRequired Then
            Dim MyDelegate As New _StopProgressBar(AddressOf StopProgressBar)
            Try
                ' Any exception from Invoke is discarded.
                Me.Invoke(MyDelegate)
            Catch ex As Exception
            End Try
        Else
            ' Without a progress window, even in Outlook mode, the status bar is hidden and the
            ' cursor is restored instead.
            If OutLookMode AndAlso Not ProgressForm Is Nothing Then
                ProgressForm.Close()
                ProgressForm = Nothing
            Else
                StatusProgressBar.Visible = False
                ProgressTimer.Enabled = False
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub

    Private Sub ProgressTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressTimer.Tick
        StatusProgressBar.PerformStep()
        ' The bar wraps to its minimum at its maximum, so it cycles while work runs. It does not
        ' track real progress.
        If StatusProgressBar.Value = StatusProgressBar.Maximum Then StatusProgressBar.Value = StatusProgressBar.Minimum
    End Sub

End Class
