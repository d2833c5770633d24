Option Compare Text

Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' The client's own helpers (paths, strings, dialogs, list views, files, zip and mail); the ones
''' the add-in shares are in Util.vb.
''' </summary>
Partial Module Util

#Region " Trace levels "

    ' The names the files use for levels of the TraceLevel scale (see Main.TraceFlag).

    Public Enum TraceSeverity
        Detail = TraceLevel.Info
        Expanded = TraceLevel.Verbose
    End Enum

    Public Enum TraceLvl
        Call_Trace = TraceLevel.Info
        All = TraceLevel.Verbose
    End Enum

    Public Enum TraceLevels
        Debug = TraceLevel.Info
    End Enum

    Public Enum TraceVerbosity
        High = TraceLevel.Info
    End Enum

    Public Enum TraceFlags
        [ERROR] = TraceLevel.Error
        COMMAND = TraceLevel.Info
    End Enum

    ''' <summary>
    ''' Status kinds: the image keys that DisplayStatus takes.
    ''' </summary>
    Public NotInheritable Class MsgType
        Public Const [error] As String = "error"
        Public Const working As String = "working"
    End Class

    ''' <summary>
    ''' The tags of the extra data stored with each file in containers and the vault.
    ''' </summary>
    Public Enum ZipExDataID
        FileSourcePath = 0
        FileLastWriteTime = 2
        FileSize = 3
    End Enum

    Public Sub SaveSocketException(ByVal Ex As Net.Sockets.SocketException)
        SaveException(New Exception("Socket error " & Ex.ErrorCode.ToString & " (" & Ex.SocketErrorCode.ToString & ")", Ex))
    End Sub

#End Region

    Public Function AssemblyDescription() As String
        Return AssemblyAttribute(Of Reflection.AssemblyDescriptionAttribute)().Description
    End Function

#Region " Paths "

    ''' <summary>
    ''' The user's data folder: the database (Data.ptp), Temp, Decrypt, Backup and the vault.
    ''' </summary>
    Public ReadOnly Property DataPath() As String
        Get
            Dim Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & AssemblyCompany() & "\" & My.Application.Info.AssemblyName

            Directory.CreateDirectory(Folder)
            Return Folder
        End Get
    End Property

    ''' <summary>
    ''' The roaming user folder of the product, beside which each version keeps its own folder.
    ''' </summary>
    Public ReadOnly Property UserDataPath() As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & AssemblyCompany() & "\" & AssemblyProduct()
        End Get
    End Property

    Public ReadOnly Property HelpPath() As String
        Get
            Return Path.GetDirectoryName(MyAssembly.Location) & "\" & AssemblyProduct() & ".chm"
        End Get
    End Property

#End Region

#Region " Strings "

    ''' <summary>
    ''' A string for the library: its bytes and a closing NUL.
    ''' </summary>
    Public Function String2Byte(ByVal Text As String) As Byte()
        Return Global.System.Text.Encoding.UTF8.GetBytes(Text & Chr(0))
    End Function

    ''' <summary>
    ''' The text in a library buffer, up to its first NUL.
    ''' </summary>
    Public Function Byte2String(ByVal Buffer() As Byte) As String
        Dim Length As Integer = Array.IndexOf(Buffer, CByte(0))

        If Length < 0 Then Length = Buffer.Length
        Return Text.Encoding.UTF8.GetString(Buffer, 0, Length)
    End Function

    Public Function StringArray2String(ByVal Items() As String) As String
        Return String.Join(",", Items)
    End Function

    ''' <summary>
    ''' The installer's encryption (DES, Base64) of a value kept in the registry or settings.
    ''' </summary>
    Public Function EncryptString(ByVal Value As String) As String
        Using Des As New Security.Cryptography.DESCryptoServiceProvider(), Stream As New MemoryStream
            Des.Key = Text.Encoding.ASCII.GetBytes("CHANGEME")
            Des.IV = Text.Encoding.ASCII.GetBytes("CHANGEME")
            Using Crypto As New Security.Cryptography.CryptoStream(Stream, Des.CreateEncryptor, Security.Cryptography.CryptoStreamMode.Write)
                Dim Bytes() As Byte = Text.Encoding.UTF8.GetBytes(Value)

                Crypto.Write(Bytes, 0, Bytes.Length)
                Crypto.FlushFinalBlock()
                Return Convert.ToBase64String(Stream.ToArray)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The inverse of EncryptString; "" stays "".
    ''' </summary>
    Public Function DecryptString(ByVal Value As String) As String
        If Value.Length = 0 Then Return ""
        Using Des As New Security.Cryptography.DESCryptoServiceProvider(), Stream As New MemoryStream
            Des.Key = Text.Encoding.ASCII.GetBytes("CHANGEME")
            Des.IV = Text.Encoding.ASCII.GetBytes("CHANGEME")
            Using Crypto As New Security.Cryptography.CryptoStream(Stream, Des.CreateDecryptor, Security.Cryptography.CryptoStreamMode.Write)
                Dim Bytes() As Byte = Convert.FromBase64String(Value)

                Crypto.Write(Bytes, 0, Bytes.Length)
                Crypto.FlushFinalBlock()
                Return Text.Encoding.UTF8.GetString(Stream.ToArray)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Fills a message template: [PRODUCTTITLE], [OWNERID], [DOWNLOADURL], [VERSION], [COPYRIGHT],
    ''' [CONTACTID] from Contact and [KEY] for each key in Parms (FILEPATH, FILENAME).
    ''' </summary>
    Public Function ReplaceParms(ByVal Template As String, ByVal Contact As Contact, ByVal Parms As Specialized.NameValueCollection) As String
        Dim Result As New Text.StringBuilder(Template)

        Result.Replace("[PRODUCTTITLE]", AssemblyTitle(True)).Replace("[PRODUCTITLE]", AssemblyTitle(True))
        If PTPFunctions.OwnerContact IsNot Nothing Then Result.Replace("[OWNERID]", PTPFunctions.OwnerContact.UserID)
        Result.Replace("[DOWNLOADURL]", Main.DownloadUrl).Replace("[VERSION]", AssemblyInfoVersion()).Replace("[COPYRIGHT]", AssemblyCopyRight())
        If Contact IsNot Nothing Then Result.Replace("[CONTACTID]", Contact.UserID)
        If Parms IsNot Nothing Then
            For Each Key As String In Parms.AllKeys
                Result.Replace("[" & Key & "]", Parms(Key))
            Next
        End If
        Return Result.ToString
    End Function

    ''' <summary>
    ''' A size as a list column shows it ("12 KB"), or with Scaled in the largest fitting unit.
    ''' </summary>
    Public Function FormatFileSize(ByVal Size As Long, Optional ByVal Scaled As Boolean = False) As String
        If Not Scaled Then Return Format(Math.Ceiling(Size / 1024), "#,##0") & " KB"
        If Size < 1024 Then Return Size.ToString & " bytes"
        If Size < 1024 * 1024 Then Return Format(Size / 1024, "0.0") & " KB"
        If Size < 1024 * 1024 * 1024 Then Return Format(Size / 1024 / 1024, "0.0") & " MB"
        Return Format(Size / 1024 / 1024 / 1024, "0.0") & " GB"
    End Function

    Public Function FormatYN(ByVal Value As Boolean) As String
        Return If(Value, "Yes", "No")
    End Function

    Public Function FormatShortDateTime(ByVal Value As Date) As String
        Return Value.ToShortDateString & " " & Value.ToShortTimeString
    End Function

    Public Function FormatElapsedTime(ByVal StartTime As Date, ByVal EndTime As Date) As String
        Return ": " & (EndTime - StartTime).ToString("hh\:mm\:ss\.fff")
    End Function

#End Region

#Region " Dialogs "

    ''' <summary>
    ''' A message box whose Message may hold RTF marks such as \b ... \b0.
    ''' </summary>
    Public Function xMsgBox(ByVal Message As String, ByVal Icon As MessageBoxIcon, ByVal Buttons As MessageBoxButtons, ByVal Title As String, ByVal WidthBoost As Integer) As MsgBoxResult
        Using Box As New MessageForm(Message, Icon, Buttons, Title, WidthBoost)
            Return CType(Box.ShowDialog(), MsgBoxResult)
        End Using
    End Function

    ''' <summary>
    ''' Asks for a contact from ContactList; the chosen UserID comes back in ContactID.
    ''' </summary>
    Public Function ContactSelectBox(ByVal Prompt As String, ByVal ContactList As ListView, ByRef ContactID As String, ByVal Icon As MessageBoxIcon, ByVal Buttons As MessageBoxButtons, ByVal Title As String, ByVal WidthBoost As Integer) As MsgBoxResult
        Using Box As New ContactSelectForm(Prompt, ContactList, Icon, Buttons, Title, WidthBoost)
            ContactSelectBox = CType(Box.ShowDialog(), MsgBoxResult)
            ContactID = Box.ContactBox.Text
        End Using
    End Function

    ''' <summary>
    ''' Asks whether to overwrite a file that already exists at the target.
    ''' </summary>
    Public Function AlreadyExistsMsgBox(ByVal Existing As FileInfo, ByVal NewDate As Date) As MsgBoxResult
        Return xMsgBox("\b " & RtfText(Existing.Name) & " \b0 already exists in " & RtfText(Existing.DirectoryName) & "." & vbCrLf & vbCrLf &
                       "Existing file: " & FormatShortDateTime(Existing.LastWriteTime) & ", " & FormatFileSize(Existing.Length, True) & vbCrLf &
                       "File to extract: " & FormatShortDateTime(NewDate) & vbCrLf & vbCrLf & "Replace the existing file?",
                       MessageBoxIcon.Question, MessageBoxButtons.YesNo, "", 0)
    End Function

    Public PrintScreenDocument As New Drawing.Printing.PrintDocument
    Private PrintImage As Bitmap

    ''' <summary>
    ''' Prints a picture of the form on the printer chosen in Printer Setup.
    ''' </summary>
    Public Sub PrintForm(ByVal Form As Form)
        MyTrace(TraceLevel.Info, Form.Name)
        PrintImage = New Bitmap(Form.Width, Form.Height)
        Form.DrawToBitmap(PrintImage, New Rectangle(0, 0, Form.Width, Form.Height))
        PrintScreenDocument.DocumentName = Form.Text
        RemoveHandler PrintScreenDocument.PrintPage, AddressOf PrintScreenDocument_PrintPage
        AddHandler PrintScreenDocument.PrintPage, AddressOf PrintScreenDocument_PrintPage
        Try
            PrintScreenDocument.Print()
        Finally
            PrintImage.Dispose()
        End Try
    End Sub

    Private Sub PrintScreenDocument_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim Scale As Double = Math.Min(1, Math.Min(e.MarginBounds.Width / PrintImage.Width, e.MarginBounds.Height / PrintImage.Height))

        e.Graphics.DrawImage(PrintImage, e.MarginBounds.Left, e.MarginBounds.Top, CInt(PrintImage.Width * Scale), CInt(PrintImage.Height * Scale))
    End Sub

#End Region

#Region " List views "

    ''' <summary>
    ''' Adds "list;column;width" to My.Settings.SavedColumns for each column of List.
    ''' </summary>
    Public Sub SaveColumns(ByVal List As ListView)
        For Each Column As ColumnHeader In List.Columns
            My.Settings.SavedColumns.Add(List.Name & ";" & Column.Index.ToString & ";" & Column.Width.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Gives the columns of List the widths that SaveColumns kept.
    ''' </summary>
    Public Sub SetColumns(ByVal List As ListView)
        For Each Saved As String In My.Settings.SavedColumns
            Dim Parts() As String = Saved.Split(";"c)

            If Parts.Length = 3 AndAlso Parts(0) = List.Name AndAlso CInt(Parts(1)) < List.Columns.Count Then
                List.Columns(CInt(Parts(1))).Width = CInt(Parts(2))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sizes a column that has shrunk out of sight to its header.
    ''' </summary>
    Public Sub FixColumns(ByVal List As ListView)
        For Each Column As ColumnHeader In List.Columns
            If Column.Width < 8 Then Column.Width = -2
        Next
    End Sub

    ''' <summary>
    ''' The image key for a file in List: ".folder" for folders, else the extension (links add
    ''' ".link", hidden files ".hidden", shown greyed). A new key gets the list's folder or document
    ''' picture.
    ''' </summary>
    Public Function GetFileIcon(ByVal FileName As String, ByVal List As ListView, ByVal IsFolder As Boolean, ByVal IsLink As Boolean, ByVal IsHidden As Boolean) As String
        Dim Key As String

        If IsFolder Then
            Key = ".folder"
        Else
            Key = Path.GetExtension(FileName).ToLower
            If Key.Length = 0 Then Key = ".file"
            If IsLink Then Key &= ".link"
            If IsHidden Then Key &= ".hidden"
        End If
        For Each Images As ImageList In New ImageList() {List.SmallImageList, List.LargeImageList}
            If Images IsNot Nothing AndAlso Not Images.Images.ContainsKey(Key) Then
                Dim Picture As Image = Images.Images(If(IsFolder, "folder", "document"))

                If Picture Is Nothing Then Picture = New Bitmap(Images.ImageSize.Width, Images.ImageSize.Height)
                If IsHidden Then Picture = ToolStripRenderer.CreateDisabledImage(Picture)
                Images.Images.Add(Key, Picture)
            End If
        Next
        Return Key
    End Function

    ''' <summary>
    ''' The document kinds a new vault file can be made of: (0, i) the extension, (1, i) the name.
    ''' A plain text document, and each file in the user's Templates folder.
    ''' </summary>
    Public Function GetWindowsNewMenuItems() As String(,)
        Dim Templates As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Templates")
        Dim Items As New List(Of String()) From {New String() {".txt", "Text Document"}}

        If Directory.Exists(Templates) Then
            For Each Template As String In Directory.GetFiles(Templates)
                If Path.GetExtension(Template).Length Then Items.Add(New String() {Path.GetExtension(Template), Path.GetFileNameWithoutExtension(Template)})
            Next
        End If
        Dim Result(1, Items.Count - 1) As String
        For Index As Integer = 0 To Items.Count - 1
            Result(0, Index) = Items(Index)(0)
            Result(1, Index) = Items(Index)(1)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Puts files on the clipboard as a file drop with its "Preferred DropEffect" (copy or cut).
    ''' </summary>
    Public Sub PutFilesOnClipboard(ByVal Files() As String, ByVal Effect As DragDropEffects)
        Dim Data As New DataObject
        Dim FileList As New Specialized.StringCollection

        ' Set as a list, the form in which Clipboard.GetFileDropList reads it back.
        FileList.AddRange(Files)
        Data.SetFileDropList(FileList)
        Data.SetData("Preferred DropEffect", New MemoryStream(BitConverter.GetBytes(CInt(Effect))))
        Clipboard.SetDataObject(Data, True)
    End Sub

#End Region

#Region " Files "

    ''' <summary>
    ''' Clears a working folder. Files are wiped, not just deleted; with Recurse the files of its
    ''' subfolders too, with RemoveFolders the subfolders themselves; with Create a missing folder
    ''' is made.
    ''' </summary>
    Public Sub ClearDirectory2(ByVal DirectoryPath As String, ByVal Recurse As Boolean, ByVal RemoveFolders As Boolean, ByVal Create As Boolean)
        MyTrace(TraceLevel.Info, DirectoryPath)
        If Not Directory.Exists(DirectoryPath) Then
            If Create Then Directory.CreateDirectory(DirectoryPath)
            Exit Sub
        End If
        For Each FileName As String In Directory.GetFiles(DirectoryPath, "*", If(Recurse, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
            Try
                WipeFile(New FileInfo(FileName))
                File.Delete(FileName)
            Catch ex As Exception
                MyTrace(TraceLevel.Warning, ex.Message)
            End Try
        Next
        If RemoveFolders Then ClearDirectory(DirectoryPath, True)
    End Sub

    Public Sub DeleteFilesInDirectory(ByVal DirectoryPath As String, ByVal Recurse As Boolean)
        MyTrace(TraceLevel.Info, DirectoryPath)
        If Not Directory.Exists(DirectoryPath) Then Exit Sub
        For Each FileName As String In Directory.GetFiles(DirectoryPath, "*", If(Recurse, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
            File.Delete(FileName)
        Next
    End Sub

    Public Function DirectoriesEqual(ByVal First As String, ByVal Second As String) As Boolean
        If First Is Nothing OrElse Second Is Nothing Then Return False
        Return Path.GetFullPath(First).TrimEnd("\"c, "/"c).Equals(Path.GetFullPath(Second).TrimEnd("\"c, "/"c), StringComparison.InvariantCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' Whether a file may be opened with the program its type is associated with: not a program
    ''' or script.
    ''' </summary>
    Public Function ApprovedExtension(ByVal FileName As String) As Boolean
        Select Case Path.GetExtension(FileName).ToLower
            Case ".exe", ".com", ".bat", ".cmd", ".pif", ".scr", ".vbs", ".vbe", ".js", ".jse", ".wsf", ".wsh", ".msi", ".msp", ".cpl", ".hta", ".reg", ".lnk", ".sh"
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' False when a file name holds characters the library cannot take: control or non-ASCII
    ''' characters.
    ''' </summary>
    Public Function ByteCheckFileName(ByVal FileName As String) As Boolean
        For Each Character As Char In FileName
            If AscW(Character) < 32 OrElse AscW(Character) > 126 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Overwrites a file with zeros; the caller deletes it.
    ''' </summary>
    Public Sub WipeFile(ByVal Target As FileInfo)
        MyTrace(TraceLevel.Verbose, Target.FullName)
        If Not Target.Exists Then Exit Sub
        Target.Attributes = FileAttributes.Normal
        Using Stream As New FileStream(Target.FullName, FileMode.Open, FileAccess.Write)
            Dim Zeros(65535) As Byte
            Dim Left As Long = Stream.Length

            Do While Left > 0
                Stream.Write(Zeros, 0, CInt(Math.Min(Left, Zeros.Length)))
                Left -= Zeros.Length
            Loop
            Stream.Flush()
        End Using
    End Sub

    Public Function IsFileInUse(ByVal FileName As String) As Boolean
        Try
            Using Stream As New FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Return False
        Catch ex As IOException
            Return File.Exists(FileName)
        End Try
    End Function

    ''' <summary>
    ''' The target path kept in a shortcut (.lnk) file: the local base path of its link info.
    ''' </summary>
    Public Function GetShortCutTarget(ByVal LinkFile As String) As String
        Dim Link() As Byte = File.ReadAllBytes(LinkFile)
        Dim Position As Integer = &H4C

        If (BitConverter.ToInt32(Link, &H14) And 1) <> 0 Then Position += 2 + BitConverter.ToUInt16(Link, Position)
        Dim BasePath As Integer = Position + BitConverter.ToInt32(Link, Position + 16)
        Dim EndOfPath As Integer = Array.IndexOf(Link, CByte(0), BasePath)

        Return Text.Encoding.Default.GetString(Link, BasePath, EndOfPath - BasePath)
    End Function

    Public Function TestDirectoryAccess(ByVal DirectoryPath As String) As Boolean
        Dim Probe As String = DirectoryPath.TrimEnd("\"c) & "\" & Guid.NewGuid.ToString("N") & ".tmp"

        Try
            File.WriteAllText(Probe, "")
            File.Delete(Probe)
            Return True
        Catch ex As Exception
            MyTrace(TraceLevel.Warning, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remembers where a vault file was extracted to ("name;path" under its name).
    ''' </summary>
    Public Sub RecordExtractedFile(ByVal FileName As String, ByVal FilePath As String)
        MyTrace(TraceLevel.Info, FileName & ";" & FilePath)
        If Main.ExtractedFiles.Contains(FileName) Then Main.ExtractedFiles.Remove(FileName)
        Main.ExtractedFiles.Add(FileName & ";" & FilePath, FileName)
    End Sub

    ''' <summary>
    ''' Whether a vault file extracted earlier still lies where it went; FoundPath is its folder.
    ''' </summary>
    Public Function CheckFileOnDisk(ByVal FileName As String, ByRef FoundPath As String) As Boolean
        If Not Main.ExtractedFiles.Contains(FileName) Then Return False
        Dim FilePath As String = CStr(Main.ExtractedFiles(FileName)).Split(";"c)(1)

        If Not File.Exists(FilePath) Then Return False
        FoundPath = Path.GetDirectoryName(FilePath)
        Return True
    End Function

    Public Sub AddSettingsContact(ByVal Contact As Contact)
        Using Writer As New StringWriter
            Dim Serializer As New Xml.Serialization.XmlSerializer(GetType(Contact))

            Serializer.Serialize(Writer, Contact)
            If My.Settings.ContactXML Is Nothing Then My.Settings.ContactXML = New Specialized.StringCollection
            My.Settings.ContactXML.Add(Writer.ToString)
        End Using
    End Sub

#End Region

#Region " Zip "

    ''' <summary>
    ''' Zips those of Files that exist into ZipFileName, each under its own name.
    ''' </summary>
    Public Sub ZipFiles(ByVal ZipFileName As String, ByVal Files As ObjectModel.Collection(Of String))
        MyTrace(TraceLevel.Info, ZipFileName)
        Using Zip As New ZipOutputStream(File.Create(ZipFileName))
            Zip.SetLevel(9)
            For Each FileName As String In Files
                If File.Exists(FileName) Then
                    Zip.PutNextEntry(New ZipEntry(Path.GetFileName(FileName)) With {.DateTime = File.GetLastWriteTime(FileName)})
                    Using Source As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Source.CopyTo(Zip)
                    End Using
                    Zip.CloseEntry()
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The value kept under Id in an entry's extra data, as ValueType (text when Nothing), or
    ''' DefaultValue when there is none. Dates are kept as ticks or as date text.
    ''' </summary>
    Public Function GetZipExDataValue(ByVal ExtraData As ZipExtraData, ByVal Id As ZipExDataID, ByVal ValueType As Type, ByVal DefaultValue As Object) As Object
        If Not ExtraData.Find(Id) Then Return DefaultValue
        Dim Value(ExtraData.ValueLength - 1) As Byte

        Array.Copy(ExtraData.GetEntryData, ExtraData.CurrentReadIndex, Value, 0, Value.Length)
        Dim Text As String = Byte2String(Value)

        If ValueType Is Nothing Then Return Text
        If ValueType Is GetType(Date) Then
            Dim Ticks As Long
            If Long.TryParse(Text, Ticks) Then Return New Date(Ticks)
            Return CDate(Text)
        End If
        Return Convert.ChangeType(Text, ValueType)
    End Function

#End Region

#Region " Mail, Outlook and system "

    ''' <summary>
    ''' Mails Body with Attachments (a file path, or a Collection of them) through the mail
    ''' settings of the exe's config: an SMTP host, or by default a pickup folder (relative to
    ''' DataPath when not rooted, "Mail" when empty) where each mail is left as an .eml file. A
    ''' blank Recipient leaves the address for the user to fill in: the mail is kept as an unsent
    ''' draft (.eml) in the pickup folder.
    ''' </summary>
    Public Sub SendEmail(ByVal Recipient As String, ByVal Subject As String, ByVal Body As String, ByVal Attachments As Object)
        Dim Settings As Net.Configuration.SmtpSection = CType(Configuration.ConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
        Dim Sender As String = NullString(Settings.From)

        MyTrace(TraceLevel.Info, Recipient & ": " & Subject)
        If Sender.Length = 0 AndAlso PTPFunctions.OwnerContact IsNot Nothing Then Sender = PTPFunctions.OwnerContact.EmailAddress
        If Sender.Length = 0 Then Sender = Environment.UserName & "@" & Environment.MachineName
        Using Message As New Net.Mail.MailMessage(), Client As New Net.Mail.SmtpClient()
            Message.From = New Net.Mail.MailAddress(Sender)
            Message.Subject = Subject
            Message.Body = Body
            If TypeOf Attachments Is String Then
                Message.Attachments.Add(New Net.Mail.Attachment(CStr(Attachments)))
            ElseIf Attachments IsNot Nothing Then
                For Each Attachment As String In CType(Attachments, IEnumerable)
                    Message.Attachments.Add(New Net.Mail.Attachment(Attachment))
                Next
            End If
            If Settings.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory OrElse Recipient.Trim.Length = 0 Then
                Dim Folder As String = NullString(Settings.SpecifiedPickupDirectory.PickupDirectoryLocation)

                If Folder.Length = 0 Then Folder = "Mail"
                If Not Path.IsPathRooted(Folder) Then Folder = DataPath & "\" & Folder
                Directory.CreateDirectory(Folder)
                Client.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                Client.PickupDirectoryLocation = Path.GetFullPath(Folder.Replace("\", Path.DirectorySeparatorChar))
            End If
            If Recipient.Trim.Length = 0 Then
                ' A mail program opens an .eml marked unsent as a draft to complete; the sender
                ' stands in as the recipient the transport needs.
                Message.Headers.Add("X-Unsent", "1")
                Message.To.Add(Message.From)
            Else
                Message.To.Add(Recipient)
            End If
            Try
                Client.Send(Message)
            Finally
                ' Mono's Attachment keeps the file it opened open, so that it couldn't be written again.
                For Each Attached As Net.Mail.Attachment In Message.Attachments
                    Attached.ContentStream.Dispose()
                Next
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Tells the Outlook add-in that its request is done: it waits on "PTPOutLook" for every
    ''' request, whether or not the operation opened the event; with no add-in waiting there is none.
    ''' </summary>
    Public Sub SignalOutlook()
        MyTrace(TraceLevel.Info, "")
        Try
            If Main.WaitHandle Is Nothing Then Main.WaitHandle = Threading.EventWaitHandle.OpenExisting("PTPOutLook")
            Main.WaitHandle.Set()
        Catch ex As Threading.WaitHandleCannotBeOpenedException
        End Try
    End Sub

    ''' <summary>
    ''' Console output for CLI mode. Here the process's own standard output and input already are
    ''' the console it was started from, so attaching (to the parent's, -1) always succeeds.
    ''' </summary>
    Public Function AttachConsole(ByVal ProcessId As Integer) As Boolean
        Console.Out.Flush()
        Return True
    End Function

    ''' <summary>
    ''' See AttachConsole: the console is the process's standard output and input.
    ''' </summary>
    Public Function AllocConsole() As Boolean
        Return AttachConsole(-1)
    End Function

    ''' <summary>
    ''' Whether the user may change machine-wide settings (the product's machine registry key).
    ''' </summary>
    Public Function CanElevateToAdmin() As Boolean
        Try
            Main.SystemRegistryKey.SetValue("DecryptToWD", Main.SystemRegistryKey.GetValue("DecryptToWD", True))
            Return True
        Catch ex As Exception
            MyTrace(TraceLevel.Info, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts the client with the desktop session when StartWithWindows is set: an autostart
    ''' entry (~/.config/autostart) that runs the exe as started now.
    ''' </summary>
    Public Sub ManageStartLink()
        Dim StartLink As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\autostart\" & AssemblyProduct() & ".desktop"
        Dim Runtime As String = Process.GetCurrentProcess.MainModule.FileName

        MyTrace(TraceLevel.Info, My.Settings.StartWithWindows.ToString)
        If My.Settings.StartWithWindows Then
            Directory.CreateDirectory(Path.GetDirectoryName(StartLink))
            File.WriteAllText(StartLink, "[Desktop Entry]" & vbLf & "Type=Application" & vbLf & "Name=" & AssemblyTitle(True) & vbLf &
                              "Exec=env MONO_IOMAP=all """ & Runtime & """ """ & MyAssembly.Location & """" & vbLf)
        ElseIf File.Exists(StartLink) Then
            File.Delete(StartLink)
        End If
    End Sub

#End Region

End Module
