' Wraps a native library behind shared module state: PTPHandle holds the open database handle
' (zero means none), PTPPassword the login password, and PTPContacts and CurrentContact the
' contact selection. Most wrappers open the database on demand when the handle is zero, pass
' strings to the library as byte arrays from String2Byte, and turn any nonzero return code into a
' ProgramException whose text comes from DLLErrorMessage. Several operations have an AndWait twin
' that runs them through a delegate's BeginInvoke and pumps Application.DoEvents until done, so
' the window stays responsive. ParseArguments turns command-line switches into the CLI fields and
' auto-action settings. ExportDatabase and ImportDatabase close the database before zipping or
' unzipping its Data.ptp folder.
Option Compare Text

Partial Module PTPFunctions

    ''' <summary>
    ''' Written back by PTPDecrypt2 and PTPDecryptSigned through a ByRef argument; the members take
    ''' the implicit values 0, 1 and 2, so their order must match what the library writes.
    ''' </summary>
    Enum ContactChangeFlag
        NoChange
        NewContact
        UpdatedContact
    End Enum

    ''' <summary>
    ''' The numbering starts at 1, so the later members are 2 through 9; DecryptFile tests for
    ''' EncryptedASCII (2) and EncryptedBinary (3) when it applies the edition check.
    ''' </summary>
    Enum InputFileType
        MyPublicKey = 1
        EncryptedASCII
        EncryptedBinary
        SignedASCIINoPassword
        SignedBinaryNoPassword
        SignedASCIIPassword
        SignedBinaryPassword
        OurPublicKeyASCII
        OurPublicKeyBinary
    End Enum

    ''' <summary>
    ''' Only FreeEdition and Administrator have explicit values, so the others run from 0
    ''' (StandardEdition) to 4 (CommonIdAdministrator) and no member has value 5;
    ''' GetProductOptionCode folds the raw library value into this range.
    ''' </summary>
    Enum ProductOptionCodes
        FreeEdition = -1
        StandardEdition
        EmailEdition
        ProEdition
        VaultEdition
        CommonIdAdministrator
        Administrator = 6
    End Enum

    ''' <summary>
    ''' Received ByRef from PTPGetContact and PTPDecrypt2, so every explicit value here must equal
    ''' the number the library reports.
    ''' </summary>
    Enum ContactIDType
        NormalID = 0
        CommonID = 1
        Unknown135 = 135
        Unknown164 = 164
        NotInitialized = 238
    End Enum

    ''' <summary>
    ''' Folder handed to PTPOpen by OpenDataBase; ParseDBPath replaces it only after checking that
    ''' the folder holds a database.
    ''' </summary>
    Public DataBasePath As String = Util.DataPath
    Public VaultPath As String = Util.DataPath
    ''' <summary>
    ''' Default output folder for CreatePublicKey and CreateCommonKey when they get an empty path;
    ''' ParseWorkingPath sets it with a trailing backslash and raises WorkingPathParameter.
    ''' </summary>
    Public WorkingPath As String
    Public SaveWorkingPath As String
    Public SaveWorkingPathOutlook As String = ""
    Public LastWorkingPath As String
    Public TempPath As String = Util.DataPath & "\Temp"
    Public DecryptPath As String = Util.DataPath & "\Decrypt"
    Public BackUpPath As String = Util.DataPath & "\Backup"
    Public _SettingsPath As String
    Public _UserDataPath As String
    ''' <summary>
    ''' Declared without a type, so it is an Object that holds the string built here.
    ''' </summary>
    Public OutLookTempPath = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & Util.AssemblyProduct
    ''' <summary>
    ''' Zero means no database is open: CloseDataBase resets it to zero, and the wrappers test it to
    ''' decide whether to call OpenDataBase first.
    ''' </summary>
    Public PTPHandle As Integer
    ''' <summary>
    ''' Empty before a login; OpenDataBase stores its argument here only after the open succeeded,
    ''' and the lazy reopen calls in the wrappers pass this value back in.
    ''' </summary>
    Public PTPPassword As String = ""
    Public SelfDecryptPassword As String = ""
    ''' <summary>
    ''' Emptied by CloseDataBase together with CurrentContact and the main form's contact list.
    ''' </summary>
    Public PTPContacts As New List(Of Contact)
    Public OwnerContact As Contact
    ''' <summary>
    ''' Recipient used by EncryptFile when the caller passes no Contact.
    ''' </summary>
    Public CurrentContact As Contact
    Public AsyncResult As IAsyncResult
    ''' <summary>
    ''' DecryptFileAndWait stores the delegate it is running here, so code outside the call can
    ''' reach it.
    ''' </summary>
    Public WaitDelegate As Object
    Public WorkingPathParameter As Boolean
    ''' <summary>
    ''' AutoAction, AutoActionTargetList and AutoContactID are filled by SetAutoAction and
    ''' ParseContactID while the command line is parsed.
    ''' </summary>
    Public AutoActionFile As String = ""
    Public AutoAction As String = ""
    Public AutoActionTargetList As String = ""
    Public AutoContactID As String = ""
    Public CLIDecryptFilter As String = ""
    Public CLIExcludeFilter As String = ""
    Public CLIDeleteSource As Boolean        'if true, ptp source files will be deleted after decryption
    Public CLIUpdate As Boolean      'if true, newer versions of files will overwrite existing target files
    Public CLIRestore As Boolean     'if true, only create current directory, restore subdirectories files as package is unzipped
    Public CLIRecurse As Boolean     'if true will recurse subdirectories when encrypting files
    Public CLIOverwrite As Boolean   'if true will overwrite existing files when addtting a folder to vault
    Public CLIClose As Boolean       'if true will close database on exit
    ''' <summary>
    ''' SetListFormat only lets 0 or 1 through.
    ''' </summary>
    Public CLIFormat As Integer      'determines fromat of file list output
    Public TargetFile As String = ""        'name of a file to be sctualy decrypted or ebcrypted for comamnd line option
    ''' <summary>
    ''' Holds the value after GetProductOptionCode's folding, while OriginalProductOptionCode keeps
    ''' the raw value the library returned.
    ''' </summary>
    Public ProductOptionCode As ProductOptionCodes = ProductOptionCodes.FreeEdition    'product option code (free edition until reset by dll)
    Public OriginalProductOptionCode As ProductOptionCodes = ProductOptionCodes.FreeEdition     'product option code (free edition until reset by dll)
    ''' <summary>
    ''' DecryptFile treats the value 1 together with FreeEdition as the case in which files from
    ''' other users are refused.
    ''' </summary>
    Public FullLicense As Integer
    Public MaxOperations As Integer
    Public RemainingOperations As Integer

#Region " DLL Routines "

#Region " test stubs "

    Declare Auto Function GetNumber Lib "PTPtestDLL1.DLL" (ByRef Result As Integer) As Integer

#End Region

    Declare Auto Function GetNullTermString Lib "PTPTestDLL1.DLL" (ByVal Result() As Byte) As Integer

    ''' <summary>
    ''' Each function returns 0 on success and otherwise an error number that the wrappers pass to
    ''' DLLErrorMessage; output buffers are sent together with their length so the library knows how
    ''' much it may fill.
    ''' </summary>
    Declare Auto Function PTPClose Lib "PTPLib.DLL" (ByVal Handle As Integer) As Integer
    Declare Auto Function PTPOpen Lib "PTPLib.DLL" (ByVal Path() As Byte, ByRef Handle As Integer) As Integer
    Declare Auto Function PTPGetErrorMessage Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal ErrorMessage() As Byte, ByVal MessageSize As Integer, ByVal ErrorNumber As Integer) As Integer
    Declare Auto Function PTPAbout Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal Message() As Byte, ByVal MessageSize As Integer) As Integer
    Declare Auto Function PTPCheckPassword Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal Password() As Byte) As Integer
    Declare Auto Function PTPChangePassword Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal Password() As Byte) As Integer
    Declare Auto Function PTPGetNofContacts Lib "PTPLib.DLL" (ByVal Handle As Integer, ByRef NumberOfContacts As Integer) As Integer
    Declare Auto Function PTPRegistrationStatus Lib "PTPLib.DLL" (ByVal Handle As Integer, ByRef Status As Integer) As Integer
    Declare Auto Function PTPFreeOpsRemaining Lib "PTPLib.DLL" (ByVal Handle As Integer, ByRef FullLicense As Integer, ByRef MaxFreeOps As Integer, ByRef RemainingFreeOps As Integer) As Integer
    Declare Auto Function PTPFreeOpsOverride Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal PassCode As Integer) As Integer
    Declare Auto Function PTPRegisterFullLicense Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal RegistrationCode() As Byte, ByVal UserIdentity() As Byte, ByVal SetupCode() As Byte, ByVal Password() As Byte) As Integer
    Declare Auto Function PTPRegisterAdminLicense Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal RegistrationCode() As Byte, ByVal UserIdentity() As Byte, ByVal SetupCode() As Byte, ByVal Password() As Byte) As Integer
    Declare Auto Function PTPUpgradeLicense Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal RegistrationCode() As Byte, ByVal UserIdentity() As Byte, ByVal SetupCode() As Byte, ByVal Password() As Byte) As Integer
    Declare Auto Function PTPUpgradeRegistration Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal RegistrationCode() As Byte, ByVal SetupCode() As Byte) As Integer
    Declare Auto Function PTPCancelUpgrade Lib "PTPLib.DLL" (ByVal Handle As Integer) As Integer
    Declare Auto Function PTPRegisterFreeLicense Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal UserIdentity() As Byte, ByVal Password() As Byte) As Integer
    Declare Auto Function PTPChangeUserId Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal UserIdentity() As Byte, ByVal Password() As Byte) As Integer
    Declare Auto Function PTPCancelUserIdChange Lib "PTPLib.DLL" (ByVal Handle As Integer) As Integer
    ''' <summary>
    ''' The three byte buffers are filled by the library and IDType is written back; the size
    ''' arguments give the room available in each buffer.
    ''' </summary>
    Declare Auto Function PTPGetContact Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal Index As Integer, ByVal UserId() As Byte, ByVal UserIdSize As Integer, ByVal IdentityCode() As Byte, ByVal IdentityCodeSize As Integer, ByVal SetupDate() As Byte, ByVal SetupDateSize As Integer, ByRef IDType As ContactIDType) As Integer
    Declare Auto Function PTPDeleteContact Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal UserId() As Byte) As Integer
    Declare Auto Function PTPExportContact Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal Index As Integer, ByVal UserId() As Byte, ByVal UserIdSize As Integer, ByVal ContactRecord() As Byte, ByVal ContactRecordSize As Integer) As Integer
    ''' <summary>
    ''' The overwrite choice is passed in, and NewContactFlag is written back to tell the caller
    ''' about the contact that was stored.
    ''' </summary>
    Declare Auto Function PTPImportContact Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal UserId() As Byte, ByVal ContactRecord() As Byte, ByVal OverWriteFlag As Integer, ByRef NewContactFlag As Integer) As Integer

    Declare Auto Function PTPCreatePublicKey Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal Path() As Byte) As Integer
    Declare Auto Function PTPCreateOurPublicKey Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal Path() As Byte, ByVal UserId() As Byte) As Integer
    Declare Auto Function PTPSign Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal DestPath() As Byte, ByVal SrcFile() As Byte, ByVal PassPhrase() As Byte) As Integer
    Declare Auto Function PTPDecrypt Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal DestPath() As Byte, ByVal SrcFile() As Byte) As Integer
    ''' <summary>
    ''' Besides decrypting, this fills the ContactID buffer with the sender's user ID and the
    ''' CommonID buffer, and writes back the change flag, the input file type and the ID type.
    ''' </summary>
    Declare Auto Function PTPDecrypt2 Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal DestPath() As Byte, ByVal SrcFile() As Byte, ByVal ContactID() As Byte, ByVal ContactIDSize As Integer, ByRef ContactChangeFlag As ContactChangeFlag, ByRef InputFileType As InputFileType, ByRef ContactIDType As ContactIDType, ByVal CommonID() As Byte) As Integer
    Declare Auto Function PTPDecryptSigned Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal DestPath() As Byte, ByVal SrcFile() As Byte, ByVal ContactID() As Byte, ByVal ContactIDSize As Integer, ByRef ContactChangeFlag As ContactChangeFlag, ByVal PassPhrase() As Byte, ByRef InputFileType As InputFileType) As Integer
    ''' <summary>
    ''' EncryptFile calls this before each encryption with 0 for ASCII output and 1 for binary
    ''' output.
    ''' </summary>
    Declare Auto Function PTPEncryptToBinary Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal DoBinary As Integer) As Integer
    Declare Auto Function PTPEncrypt Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal DestPath() As Byte, ByVal SrcFile() As Byte, ByVal ContactID() As Byte) As Integer
    Declare Auto Function PTPEncrypt2 Lib "PTPLib.DLL" (ByVal Handle As Integer, ByVal DestPath() As Byte, ByVal SrcFile() As Byte, ByVal ContactID() As Byte, ByVal ExpirationDate() As Byte) As Integer

    ''' <summary>
    ''' GetProductOptionCode passes the ProductOptionCodes field here; that works because the enum's
    ''' underlying type is Integer.
    ''' </summary>
    Declare Auto Function PTPProductOptionCode Lib "PTPLib.DLL" (ByVal Handle As Integer, ByRef ProductOptionCode As Integer) As Integer
    Declare Auto Function PTPCp512SymmetricEncryption Lib "PTPLib.DLL" (ByVal Handle As Integer) As Integer
    Declare Auto Function PTPAesSymmetricEncryption Lib "PTPLib.DLL" (ByVal Handle As Integer) As Integer
    Declare Auto Function PTPTdeaSymmetricEncryption Lib "PTPLib.DLL" (ByVal Handle As Integer) As Integer

    'upgrades from an early version of Free and Pro Edition to
    'supporty mulitple common ids in DLLs 2.29 and higher
    Declare Auto Function PTPCommonIdFlagUpgrade Lib "PTPLib.DLL" (ByVal Handle As Integer) As Integer

    ''' <summary>
    ''' Builds a user-facing message for a library error number. Four numbers get fixed wording
    ''' without asking the library. Any other number is looked up with PTPGetErrorMessage, and for
    ''' 38 or any number above 99 a second lookup of number 99 adds detail text. The result is "(n)
    ''' summary.|detail." or "(DLL-n) summary.". The handle must still be open, which is why callers
    ''' fetch the message before they call CloseDataBase.
    ''' </summary>
    Function DLLErrorMessage(ByVal Handle As Integer, ByVal ErrorNumber As Integer) As String
        Dim MessageString As Integer
        ' A VB array declared with upper bound 512 has 513 elements, and MessageBuffer.Length
        ' passes that full size to the library.
        Dim MessageBuffer(512) As Byte
        Dim MessageBuffer2(512) As Byte

        Util.MyTrace(TraceLevel.Info, ErrorNumber.ToString)
        ' These return at once, so the library is not asked for their text.
        Select Case ErrorNumber
            Case 15
                Return "(15) Unrecognized Password, please try again."
            Case 18
                Return "(18) Cannot open the source file."
            Case 29
                Return "(29) Write access denied to target directory or file."
            Case 153
                Return "(153) Encrypted file has expired and can no longer be decrypted."
        End Select
        ' If the lookup itself fails, its own error number goes into the exception and the message
        ' names the original error.
        MessageString = PTPGetErrorMessage(Handle, MessageBuffer, MessageBuffer.Length, ErrorNumber)
        If MessageString <> 0 Then Throw New ProgramException("PTPGetErrorMessage failed (" & MessageString.ToString & ") on error " & ErrorNumber.ToString, MessageString)
        ' For example error 134 is above 99 and gets the detail text, while error 20 skips this
        ' block and falls through to the "(DLL-20) ..." form.
        If ErrorNumber = 38 Or ErrorNumber > 99 Then
            MessageString = PTPGetErrorMessage(Handle, MessageBuffer2, MessageBuffer2.Length, 99)
            ' When the detail lookup fails, control drops to the plain "(DLL-n)" form built from
            ' the first buffer alone.
            If MessageString = 0 Then
                MyTrace(TraceLevel.Error, "(" & ErrorNumber.ToString & ") " & Util.Byte2String(MessageBuffer) & ".|" & Util.Byte2String(MessageBuffer2).Replace(vbCrLf, " ") & ".")
                Select Case ErrorNumber
                    ' Error 127 puts the name GetNameFromError127 takes from the detail text into
                    ' the advice.
                    Case 127
                        Return "(127) Contact Verification error.|" & vbCrLf & vbCrLf _
                                & "Possible fraud or Contact has changed password. Delete Contact from Contacts list and decrypt again." & vbCrLf _
                                & "Then re-verify Contact's Identity Code. (" & GetNameFromError127(Util.Byte2String(MessageBuffer2).Replace(vbCrLf, " ")) & ")"

                    Case 134
                        'added more details to error message 7-14-09
                        Return "(134) Cannot Decrypt the file. The file was not encrypted with your correct public key.|" & vbCrLf & vbCrLf _
                                & "Possbile causes are:" & vbCrLf _
                                & "1) The file was not intended to be decrypted by you." & vbCrLf _
                                & "2) Your contact selected the wrong Contact (not you) for the file." & vbCrLf _
                                & "3) You re-registered but did not send new Public Key files to your Contacts." & vbCrLf _
                                & "4) You changed your password and did not sent new Public Key files to your Contacts." & vbCrLf _
                                & "5) Incorrect Pass Phrase supplied for signed file."

                    Case 141
                        Return "(141) Pass Phrase required for signed file. Enter Pass Phrase and decrypt again."
                End Select
                ' The "|" separates the summary from the detail text, and line breaks inside the
                ' detail are turned into spaces so it reads as one line.
                Return "(" & ErrorNumber.ToString & ") " & Util.Byte2String(MessageBuffer) & ".|" & Util.Byte2String(MessageBuffer2).Replace(vbCrLf, " ") & "."
            End If
        End If
        Return "(DLL-" & ErrorNumber.ToString & ") " & Util.Byte2String(MessageBuffer) & "."
    End Function

    ''' <summary>
    ''' Returns the trimmed text between the first "Details. " and the last "InBox.ptp" in the
    ''' message. For "... Details. UserA InBox.ptp" the start index points just after "Details. ",
    ''' the end index at "InBox.ptp", and the result is "UserA". If "Details. " is missing, IndexOf
    ''' gives -1 and the start becomes 8; if the end index then lies before the start, Substring
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetNameFromError127(ByVal MessageText As String) As String
        Dim StartIndex As Integer
        Dim EndIndex As Integer

        MyTrace(TraceLevel.Info, MessageText)
        StartIndex = MessageText.IndexOf("Details. ") + "Details. ".Length
        EndIndex = MessageText.LastIndexOf("InBox.ptp")
        MyTrace(TraceLevel.Info, "si=" & StartIndex.ToString & ",ei=" & EndIndex.ToString)
        Return (MessageText.Substring(StartIndex, EndIndex - StartIndex)).Trim
    End Function

#End Region

    ''' <summary>
    ''' Returns the registration status the library reports, opening the database if needed. When
    ''' the status is 1 and the DLL229Upgrade setting is still true, it runs PTPCommonIdFlagUpgrade
    ''' once and then clears the setting.
    ''' </summary>
    Public Function RegistrationStatus() As Integer
        Dim Status As Integer
        Dim ReturnValue As Integer
        Dim ErrorMessage As String

        Util.MyTrace(TraceLevel.Info, "")
        ' Before a login the password is empty, and OpenDataBase skips both the password check
        ' and the contact load.
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPRegistrationStatus(PTPHandle, Status)
        ' The return code goes into the exception as well as the text built from it.
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        Util.MyTrace(TraceLevel.Info, "=" & Status.ToString)
        If Status = 1 AndAlso My.Settings.DLL229Upgrade Then
            'upgrade to version of dll that supports Version 7.3 Common ID management
            'Email Edition 2.29.15.325
            'Pro and Free Edition 2.29.16.325
            ReturnValue = PTPCommonIdFlagUpgrade(PTPHandle)
            ' The message is fetched while the handle is still open, because DLLErrorMessage needs
            ' it and CloseDataBase sets it to zero.
            If ReturnValue <> 0 Then
                ErrorMessage = DLLErrorMessage(PTPHandle, ReturnValue)
                CloseDataBase()
                Throw New ProgramException(ErrorMessage)
            End If
            ' Cleared only after the upgrade succeeded, so a failed upgrade is tried again on the
            ' next status check.
            My.Settings.DLL229Upgrade = False
        End If
        Return Status
    End Function

    'this is to be used for testing only
    Public Sub FreeOpsOverride()
        Dim ReturnValue As Integer
        Dim ErrorMessage As String

        ReturnValue = PTPFreeOpsOverride(PTPHandle, 1732959871)
        Util.MyTrace(TraceLevel.Info, "")
        ' The error text is taken before closing, and Logout is disabled because no database
        ' remains open.
        If ReturnValue <> 0 Then
            ErrorMessage = DLLErrorMessage(PTPHandle, ReturnValue)
            CloseDataBase()
            Main.MainForm.ToolStripLogout.Enabled = False
            Throw New ProgramException(ErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Closes the database (which saves the contacts first), then writes every file found under the
    ''' Data.ptp folder and its subfolders into a new zip at compression level 9. The zip comment
    ''' names the owner's user ID and the current UTC time, so OwnerContact must be set.
    ''' </summary>
    Public Sub ExportDatabase(ByVal FileName As String)
        Const MAXBUFFER As Integer = 4096
        Dim Filenames As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim Index As Integer
        Dim Count As Integer
        Dim ThisFile As System.IO.FileStream
        Dim Buffer(MAXBUFFER) As Byte

        MyTrace(TraceLevel.Info, FileName)
        CloseDataBase()
        Main.MainForm.ToolStripLogout.Enabled = False
        ' GetFiles returns full paths, and each is used unchanged as the entry name;
        ' ImportDatabase later finds "Data.ptp" inside that name to rebuild the target path.
        Filenames = My.Computer.FileSystem.GetFiles(Util.DataPath() & "\Data.ptp", FileIO.SearchOption.SearchAllSubDirectories)
        ' File.Create replaces any existing file with the same name.
        Dim ThisZipFile As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(System.IO.File.Create(FileName))
        ThisZipFile.SetLevel(9)
        With ThisZipFile
            .SetComment(Util.AssemblyTitle(False) &
                        " v" & Util.AssemblyInfoVersion() & vbCrLf &
                         Util.AssemblyCopyRight(False) & vbCrLf &
                         "Encrypted by " & OwnerContact.UserID &
                         " on " & Now.ToUniversalTime.ToLongDateString() &
                         " " & Now.ToUniversalTime.ToLongTimeString() &
                         " UTC")
        End With
        ' An empty Data.ptp folder gives a zip with a comment and no entries.
        For Index = 0 To Filenames.Count - 1
            MyTrace(TraceLevel.Verbose, "zipping: " & Filenames(Index))
            ThisFile = System.IO.File.OpenRead(Filenames(Index))
            ' Size is set before PutNextEntry so the entry header carries the real length.
            Dim ThisEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(Filenames(Index))
            ThisEntry.Size = ThisFile.Length
            ThisZipFile.PutNextEntry(ThisEntry)
            ' Copies in chunks until Read returns 0; the last Write is for 0 bytes and adds
            ' nothing. DoEvents keeps the window responsive during large files.
            Do
                Count = ThisFile.Read(Buffer, 0, Buffer.Length)
                ThisZipFile.Write(Buffer, 0, Count)
                System.Windows.Forms.Application.DoEvents()
            Loop Until Count = 0
            ThisZipFile.CloseEntry()
            ThisFile.Close()
        Next
        ' Finish writes the zip's central directory and comment; without it the archive cannot be
        ' read.
        ThisZipFile.Finish()
        ThisZipFile.Close()
    End Sub

    ''' <summary>
    ''' Closes the database, empties Data.ptp through DeleteFilesInDirectory, then writes each zip
    ''' entry back under DataPath. Entries whose rebuilt path falls outside the Data.ptp folder are
    ''' logged and skipped.
    ''' </summary>
    Public Sub ImportDatabase(ByVal FileName As String)
        Const MAXBUFFER As Integer = 4096
        Dim ThisUnzipFile As ICSharpCode.SharpZipLib.Zip.ZipInputStream
        Dim OutStream As System.IO.FileStream
        Dim ZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
        Dim Buffer(MAXBUFFER) As Byte
        Dim Count As Integer
        Dim DataFolder As String

        MyTrace(TraceLevel.Info, FileName)

        CloseDataBase()
        Main.MainForm.ToolStripLogout.Enabled = False
        DeleteFilesInDirectory(DataPath() & "\Data.ptp", True)
        ' The trailing backslash makes the later prefix test reject a sibling such as "Data.ptpX",
        ' which a bare "Data.ptp" prefix would accept.
        DataFolder = System.IO.Path.GetFullPath(DataPath() & "\Data.ptp\")
        ThisUnzipFile = New ICSharpCode.SharpZipLib.Zip.ZipInputStream(System.IO.File.OpenRead(FileName))
        ZipEntry = ThisUnzipFile.GetNextEntry
        Do While Not ZipEntry Is Nothing
            Dim EntryFileName As String = System.IO.Path.GetFileName(ZipEntry.Name)
            ' Keeps the part of the entry name from "Data.ptp" on: an entry
            ' "C:\Old\App\Data.ptp\interlock.ptp\a.bin" becomes DataPath &
            ' "\Data.ptp\interlock.ptp\a.bin". An entry name without "Data.ptp" makes IndexOf
            ' return -1, and Substring(-1) throws.
            EntryFileName = DataPath() & "\" & ZipEntry.Name.Substring(ZipEntry.Name.IndexOf("Data.ptp"))
            EntryFileName = System.IO.Path.GetFullPath(EntryFileName)
            ' GetFullPath has already resolved any ".." parts, so an entry that climbs out of the
            ' data folder no longer starts with DataFolder and is skipped with a log line.
            If Not EntryFileName.StartsWith(DataFolder, StringComparison.OrdinalIgnoreCase) Then
                MyTrace(TraceLevel.Error, "skipping: " & ZipEntry.Name)
                ZipEntry = ThisUnzipFile.GetNextEntry
                Continue Do
            End If

            MyTrace(TraceLevel.Verbose, "unzipping: " & EntryFileName)
            ' FileMode.Create overwrites an existing file; FileStream does not create folders, so
            ' the entry's folder must already exist.
            OutStream = New System.IO.FileStream(EntryFileName, IO.FileMode.Create)
            ' ZipInputStream.Read returns 0 at the end of the current entry, which ends this loop
            ' before GetNextEntry moves on.
            Do
                Count = ThisUnzipFile.Read(Buffer, 0, Buffer.Length)
                OutStream.Write(Buffer, 0, Count)
                System.Windows.Forms.Application.DoEvents()
            Loop Until Count = 0
            OutStream.Flush()
            OutStream.Close()
            ZipEntry = ThisUnzipFile.GetNextEntry
        Loop
        ThisUnzipFile.Close()
    End Sub

#Region " CLI "

    ''' <summary>
    ''' Dispatches each argument on its key, after trimming it and splitting it at the first "=".
    ''' The key is lowercased and stripped of "+control" and "+shift", so "/encrypt+shift=C:\a.txt"
    ''' matches the encrypt case with "C:\a.txt" as its value. Some keys only set a field or are
    ''' skipped because another part of the program reads them. Any key not listed throws with the
    ''' argument as typed.
    ''' </summary>
    Public Sub ParseArguments(ByVal Arguments As String())
        Dim ArgumentKey As String = ""
        Dim ParsedArgument() As String
        Dim Index As Integer
        Dim ArgumentCount As Integer
        ' Split with a limit of 2 keeps later "=" signs in the value: "/sel=a=b" gives the key
        ' "/sel" and the value "a=b".
        Dim Delimeter() As Char = {"="}

        MyTrace(TraceLevel.Info, "")
        For Index = 0 To UBound(Arguments)
            'NOTE:
            'using the "/" for command line keywords means that commands cannot use file paths as arguments
            'for instance ptp /cli /d c:\mydir\myfile.txt will NOT work because the second "/" in the file 
            'path is seen as the start of the "mydir\myfile.txt" argument.
            '
            'we may want to restircti the delimeter to ":" so that it is used in place of the "=" as the parameter delimeter
            'ie.ptp /cli /d:c:\mydir\myfile.txt
            ParsedArgument = Arguments(Index).Trim.Split(Delimeter, 2)
            ' The first matching Case wins. "/s" is taken by the silent case above, so only
            ' "/sign" and "/sm" reach the signing case. Option Compare Text already makes these
            ' comparisons case-insensitive.
            ' The Explorer extension marks a verb with the keys held: "/encrypt+shift=...".
            Select Case ParsedArgument(0).ToLower.Replace("+control", "").Replace("+shift", "")
                Case "/trace", "/t"
                    'already processed, just eat it here
                Case "/silent", "/s"
                    'handles in Main.vb
                Case "/ss"
                    'for seed readings 
                Case "/lo"
                    'for setting up PTP logout of PC or account option on automated encrypt
                Case "/sn"
                    'keep task bar icon available or not
                Case "/cli"
                    'already handled in LoginForm open, just eat it here
                Case "/help", "/h", "/?"
                    ' Passing False tells SetAutoAction not to read a value, so "/help" needs no
                    ' "=".
                    SetAutoAction(ParsedArgument, False)
                ' The handlers receive the whole split array, whose first item still has its
                ' original case and modifier suffix.
                Case "/dbpath", "/db"
                    ParseDBPath(ParsedArgument)
                Case "/workingpath", "/wp", "/workingdir", "/wd"
                    ParseWorkingPath(ParsedArgument)
                Case "/contact", "/con"
                    ParseContactID(ParsedArgument)
                Case "/password", "/pw"
                    SetPassword(ParsedArgument)
                Case "/securepassword", "/spw"
                    SetSecurePassword(ParsedArgument)
                Case "/selfdecryptpassword", "/sdpw"
                    SetSelfDecryptPassword(ParsedArgument)
                Case "/signingpassphrase", "/snpw"
                    SetSigningPassword(ParsedArgument)
                Case "/encryptmethod", "/emeth"
                    SetEncryptionMethod(ParsedArgument)
                Case "/targetfile", "/tf"
                    'this is an argument that sets the target file portion of a decryption path to be auto decrypted
                    SetTargetFile(ParsedArgument)
                Case "/select", "/sel"
                    SetDecryptFilter(ParsedArgument)
                Case "/exclude", "/ex"
                    SetExcludeFilter(ParsedArgument)
                Case "/deletesource", "/ds"
                    ' These switches only set their flag to True; a value after "=" is ignored.
                    CLIDeleteSource = True
                Case "/update", "/u"
                    CLIUpdate = True
                Case "/recurse", "/rec"
                    CLIRecurse = True
                Case "/restore", "/res"
                    CLIRestore = True
                Case "/overwrite", "/ow"
                    CLIOverwrite = True
                Case "/close", "/c"
                    CLIClose = True
                Case "/format", "/f"
                    SetListFormat(ParsedArgument)
                ' Decrypt, list, encrypt, sign and the vault keys all record the action and its
                ' target list through SetAutoAction.
                Case "/decrypt", "/d", "/list", "/l"
                    SetAutoAction(ParsedArgument)
                Case "/encrypt", "/e", "/encrypt-mail", "/em", "/encryptsfx", "/encryptsfx-mail", "/encryptsfd", "/esfd", _
                        "/encryptsfd-mail", "/esfdm"
                    SetAutoAction(ParsedArgument)
                Case "/sign", "/s", "/sign-mail", "/sm"
                    SetAutoAction(ParsedArgument)
                Case "/addpl", "/addvault", "/addvault+control", "/addvault+shift", "/vault"
                    SetAutoAction(ParsedArgument)
                    ' Only the vault keys set this.
                    Main.SkipConsentPrompt = True
                Case "/keyfile", "/kf", "/keyfile-mail", "/kfm"
                    SetAutoAction(ParsedArgument, False)
                Case "/decryptptx"
                    SetAutoAction(ParsedArgument)
                Case Else
                    ' The message quotes the original argument, not the lowercased key.
                    Throw New ProgramException("Invalid argument: " & Arguments(Index) & ".")
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Strips surrounding double quotes, adds a trailing backslash, and accepts the folder only if
    ''' it exists and holds data.ptp\interlock.ptp\identitycertificate.bin; DataBasePath is left
    ''' unchanged if either check fails. For example "/db="C:\PTP"" sets "C:\PTP\". An argument with
    ''' no "=" throws IndexOutOfRangeException at the first line.
    ''' </summary>
    Public Sub ParseDBPath(ByVal ParsedCommand() As String)
        Dim Path As String
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        Path = ParsedCommand(1).Trim(Chr(34))
        If Not Path.EndsWith("\") Then Path &= "\"
        If Not My.Computer.FileSystem.DirectoryExists(Path) Then
            Throw New ProgramException("DataBase path does not exist: " & Path)
        End If
        If Not My.Computer.FileSystem.FileExists(Path & "data.ptp\interlock.ptp\identitycertificate.bin") Then
            Throw New ProgramException("DataBase path does not contain PTP database")
        End If
        DataBasePath = Path
    End Sub

    ''' <summary>
    ''' Same quote and backslash handling as ParseDBPath, but it only requires the folder to exist;
    ''' WorkingPathParameter records that the path came from the command line.
    ''' </summary>
    Public Sub ParseWorkingPath(ByVal ParsedCommand() As String)
        Dim Path As String
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        Path = ParsedCommand(1).Trim(Chr(34))
        If Not Path.EndsWith("\") Then Path &= "\"
        If Not My.Computer.FileSystem.DirectoryExists(Path) Then
            Throw New ProgramException("Working directory path does not exist: " & Path)
        End If
        WorkingPath = Path
        WorkingPathParameter = True
    End Sub

    ''' <summary>
    ''' Records the action name and, when HasParameter is True, the target list. A missing value is
    ''' reported as a badly formed command. Outside CLI mode it also hands the operation to
    ''' RemoteAccessObject.
    ''' </summary>
    Public Sub SetAutoAction(ByVal ParsedCommand() As String, Optional ByVal HasParameter As Boolean = True)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        Try
            ' Trim(Chr(47)) removes "/" from both ends, so "/decrypt+shift" yields "decrypt". This
            ' is assigned before the value is read, so the error message below can name the
            ' command.
            AutoAction = ParsedCommand(0).Trim(Chr(47)).Replace("+control", "").Replace("+shift", "")         'trim beginning "/"
            If HasParameter Then
                ' Only a trailing "/" is trimmed: a leading one starts an absolute path here.
                AutoActionTargetList = ParsedCommand(1).TrimEnd(Chr(47))
            End If
        Catch ex As IndexOutOfRangeException
            Throw New ProgramException("command " & AutoAction & " is incorrectly formed.")
        End Try
        ' Passes the operation name, the target list without quotes, and the folder of the first
        ' "|"-separated target: "C:\a\x.txt|C:\a\y.txt" gives "C:\a". Unlike AutoAction, the name
        ' passed here keeps any +control or +shift suffix.
        If Not Main.CLIMode Then
            'if in CLI mode, handling will be picked up from RecieveFile command
            Main.RemoteAccessObject.SetContextMenuOperation(ParsedCommand(0).Trim(Chr(47)), _
                                                            ParsedCommand(1).Trim(Chr(34)), _
                                                            IO.Path.GetDirectoryName(ParsedCommand(1).Trim(Chr(34)).Split(Chr(124))(0)), _
                                                            False)
        End If
    End Sub

#End Region

#Region " Open Close DataBase "

    'delegate for making asyncronous calls
    Delegate Sub AsyncOpenDataBase(ByVal Password As String)

    ''' <summary>
    ''' Closes any open database, opens the one at DataBasePath, and checks the password only when
    ''' one is given. With no error it reads the product code and logs the about text; contacts are
    ''' loaded only when a password was given. On any error it builds the message, closes and
    ''' throws. It then applies the saved encryption method and stores the password, so PTPPassword
    ''' changes only after a successful open.
    ''' </summary>
    Public Sub OpenDataBase(ByVal Password As String)
        Dim ReturnValue As Integer
        Dim ErrorMessage As String

        MyTrace(TraceLevel.Info, DataBasePath)

        'close the current database
        CloseDataBase()

        'convert path to ascii and open database
        ReturnValue = PTPOpen(String2Byte(DataBasePath), PTPHandle)
        'check password only if a password was supplied
        If ReturnValue = 0 And Password.Length <> 0 Then
            ' Each step runs only while ReturnValue is still 0, so the first failing call's number
            ' is the one reported.
            ReturnValue = PTPCheckPassword(PTPHandle, String2Byte(Password))
        End If
        'if no error, then get the about information
        If ReturnValue = 0 Then
            ' AboutMessage is reached with PTPHandle already set, so its own lazy open does not
            ' run; its return value is not used here.
            ReturnValue = GetProductOptionCode()
            AboutMessage()
        End If
        'load contacts if no error and the password is not null (ptp opened without password)
        If ReturnValue = 0 And Password.Length <> 0 Then
            ReturnValue = LoadContacts(PTPHandle)
        End If
        'report and errors
        If ReturnValue <> 0 Then
            ErrorMessage = DLLErrorMessage(PTPHandle, ReturnValue)
            CloseDataBase()
            Throw New ProgramException(ErrorMessage)
        End If
        ' Every open applies the saved method through the string overload; a name other than the
        ' three it handles makes no call.
        SetEncryptionMethod(My.Settings.EncryptionMethod)
        PTPPassword = Password
    End Sub

    'NOTE: handles situaton where starting PTP with setup code,
    'versions < 2.29, loading free or pro edtion, then upgraing
    'with admin, starting email edtions or starting email editon
    'on another computer.
    Public Function GetProductOptionCode() As Integer
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        ' The library writes the raw code into the shared field; the return code is handed back
        ' without throwing, and OpenDataBase checks it while the Register routines ignore it.
        ReturnValue = PTPProductOptionCode(PTPHandle, ProductOptionCode)
        MyTrace(TraceLevel.Info, "ProductCodeRaw=" & ProductOptionCode.ToString)
        OriginalProductOptionCode = ProductOptionCode
        ' Folding: Administrator (6) becomes StandardEdition (0), CommonIdAdministrator (4)
        ' becomes ProEdition (2), VaultEdition (3) becomes FreeEdition, and anything below -1 or
        ' above 3 (such as 5) also becomes FreeEdition; -1 to 2 stay as they are.
        If ProductOptionCode = ProductOptionCodes.Administrator Then
            ProductOptionCode = ProductOptionCodes.StandardEdition
        ElseIf ProductOptionCode = ProductOptionCodes.CommonIdAdministrator Then
            ProductOptionCode = ProductOptionCodes.ProEdition
        ElseIf ProductOptionCode = ProductOptionCodes.VaultEdition Then
            ProductOptionCode = ProductOptionCodes.FreeEdition
        ElseIf ProductOptionCode < -1 Or ProductOptionCode > ProductOptionCodes.VaultEdition Then
            ProductOptionCode = ProductOptionCodes.FreeEdition
        End If
        MyTrace(TraceLevel.Info, "ProductCodeAdjusted=" & ProductOptionCode.ToString)
        Main.VaultEnabled = True        'always make vault available
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Runs OpenDataBase on a thread-pool thread via BeginInvoke and keeps handling window messages
    ''' until it finishes. EndInvoke rethrows on this thread any exception OpenDataBase raised.
    ''' Because DoEvents runs while the call is under way, user actions can be handled in the middle
    ''' of it.
    ''' </summary>
    Public Sub OpenDatabaseAndWait(ByVal Password As String)
        Dim AsyncOpen As AsyncOpenDataBase
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncOpen = AddressOf OpenDataBase
        AsyncResult = AsyncOpen.BeginInvoke(Password, Nothing, Nothing)
        ' The local AsyncResult hides the module field of the same name, so that field is not
        ' touched.
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        AsyncOpen.EndInvoke(AsyncResult)
    End Sub

    ''' <summary>
    ''' Saves the contacts, closes the handle, and clears the contact state and list. With no open
    ''' database it does nothing, so it can be called before any open.
    ''' </summary>
    Public Sub CloseDataBase()

        MyTrace(TraceLevel.Info, "")
        'if there is no currently open data base, or clear contact records and proceed
        If PTPHandle = 0 Then Exit Sub
        ' Called while the handle is still open, before PTPClose.
        Main.SaveContacts()
        PTPClose(PTPHandle)
        ' Resetting to zero is what makes the later wrappers reopen through OpenDataBase.
        PTPHandle = 0
        PTPContacts.Clear()
        CurrentContact = Nothing
        ' OpenDatabaseAndWait runs this on a worker thread: the list is cleared on its window's thread.
        If Main.MainForm.InvokeRequired Then Main.MainForm.Invoke(New MethodInvoker(AddressOf Main.MainForm.ContactListBox.Items.Clear)) Else Main.MainForm.ContactListBox.Items.Clear()
    End Sub

    ''' <summary>
    ''' Returns the library's about text, or the error message if PTPAbout fails, rather than
    ''' throwing.
    ''' </summary>
    Public Function AboutMessage() As String
        ' Upper bound 501 gives a 502-byte buffer, and its full Length is passed to the library.
        Dim AboutBuffer(501) As Byte
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPAbout(PTPHandle, AboutBuffer, AboutBuffer.Length)
        If ReturnValue <> 0 Then
            Return DLLErrorMessage(PTPHandle, ReturnValue)
        Else
            MyTrace(TraceLevel.Info, Util.Byte2String(AboutBuffer))
            Return Util.Byte2String(AboutBuffer)
        End If
    End Function

#End Region

#Region " password routines "

    ''' <summary>
    ''' Requires exactly two parts, so "/pw" without "=" throws "Password missing."; only the key is
    ''' traced, not the password.
    ''' </summary>
    Public Sub SetPassword(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, ParsedCommand(0))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("Password missing.")
        PTPPassword = ParsedCommand(1)
        Debug.WriteLine("spw=" & EncryptString(PTPPassword))
    End Sub

    Public Sub SetSelfDecryptPassword(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, ParsedCommand(0))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("Password missing.")
        SelfDecryptPassword = ParsedCommand(1)
        Debug.WriteLine("sdpw=" & EncryptString(SelfDecryptPassword))
    End Sub

    ''' <summary>
    ''' Keeps just the file name without folder or last extension: "C:\d\report.txt.ptp" gives
    ''' "report.txt".
    ''' </summary>
    Public Sub SetTargetFile(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("Target file missing.")
        TargetFile = IO.Path.GetFileNameWithoutExtension(ParsedCommand(1))
        Debug.WriteLine("tf=" & TargetFile)
    End Sub

    ''' <summary>
    ''' "/f=x" fails the parse and reports a non-numeric value, and "/f=2" parses but fails the
    ''' range check.
    ''' </summary>
    Public Sub SetListFormat(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("Format value missing.")
        Try
            CLIFormat = Integer.Parse(ParsedCommand(1))
        Catch ex As Exception
            Throw New ProgramException("Format value not numeric.")
        End Try
        If CLIFormat < 0 Or CLIFormat > 1 Then Throw New ProgramException("Invalid format value.")
        Debug.WriteLine("f=" & CLIFormat.ToString)
    End Sub

    Public Sub SetDecryptFilter(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("File selection missing.")
        CLIDecryptFilter = ParsedCommand(1)
        Debug.WriteLine("sel=" & CLIDecryptFilter)
    End Sub

    Public Sub SetExcludeFilter(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("File exclude selection missing.")
        CLIExcludeFilter = ParsedCommand(1)
        Debug.WriteLine("exc=" & CLIExcludeFilter)
    End Sub

    ''' <summary>
    ''' SignFile reads this setting as the pass phrase for PTPSign.
    ''' </summary>
    Public Sub SetSigningPassword(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, ParsedCommand(0))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("Password missing.")
        My.Settings.SigningPassPhrase = ParsedCommand(1)
        Debug.WriteLine("snpw=" & EncryptString(My.Settings.SigningPassPhrase))
    End Sub

    ''' <summary>
    ''' Under Option Compare Text the checks ignore case, so "aes" is accepted and stored as typed;
    ''' the string overload's Select Case matches it the same way later.
    ''' </summary>
    Public Sub SetEncryptionMethod(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("Encryption method missing.")
        If ParsedCommand(1) <> "CypherMax" And ParsedCommand(1) <> "AES" And ParsedCommand(1) <> "TDEA" Then Throw New ProgramException("Invalid encryption method.")
        My.Settings.EncryptionMethod = ParsedCommand(1)
        Debug.WriteLine("emeth=" & My.Settings.EncryptionMethod)
    End Sub

    ''' <summary>
    ''' The value is run through DecryptString before being stored as the login password.
    ''' </summary>
    Public Sub SetSecurePassword(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        If ParsedCommand.Length <> 2 Then Throw New ProgramException("Password missing.")
        PTPPassword = DecryptString(ParsedCommand(1))
        ManageStartLink()
    End Sub

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncChangePassword(ByVal Password As String)

    ''' <summary>
    ''' Opens the database if needed and changes the password in the library. PTPPassword is updated
    ''' only after success, so later lazy reopens use the new password, and a warning naming
    ''' OwnerContact's user ID is written to the Application event log.
    ''' </summary>
    Public Sub ChangePassword(ByVal Password As String)
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPChangePassword(PTPHandle, String2Byte(Password))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        PTPPassword = Password
        WriteToEventLog("Password for " & OwnerContact.UserID & " has been changed.", _
                        Diagnostics.EventLogEntryType.Warning, "", "Application")
    End Sub

    ''' <summary>
    ''' Same BeginInvoke and DoEvents pattern as OpenDatabaseAndWait; exceptions from ChangePassword
    ''' come back through EndInvoke.
    ''' </summary>
    Public Sub ChangePasswordAndWait(ByVal Password As String)
        Dim AsyncJob As AsyncChangePassword
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf ChangePassword
        AsyncResult = AsyncJob.BeginInvoke(Password, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        AsyncJob.EndInvoke(AsyncResult)
    End Sub

#End Region

#Region " registration routines "

    'NOTE: If UserID is set to Nothing user ID will be erased
    Public Sub DeleteContact(Optional ByVal UserID As String = "")
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, UserID)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ' Opens the database if needed; a nonzero return is thrown with its code.
        ReturnValue = PTPDeleteContact(PTPHandle, String2Byte(UserID))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
    End Sub

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncRegisterFull(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)

    ''' <summary>
    ''' After a successful full-license registration it stores the new password, then refreshes the
    ''' product code before reloading contacts; the return values of both refresh calls are ignored.
    ''' </summary>
    Public Sub RegisterFull(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, UserID & "," & RegCode & "," & SetupCode)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPRegisterFullLicense(PTPHandle, String2Byte(RegCode), String2Byte(UserID), String2Byte(SetupCode), String2Byte(Password))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        PTPPassword = Password
        GetProductOptionCode()
        LoadContacts(PTPHandle)
    End Sub

    ''' <summary>
    ''' Runs RegisterFull on a worker thread while pumping messages; EndInvoke rethrows its
    ''' exception here.
    ''' </summary>
    Public Sub RegisterFullAndWait(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)
        Dim AsyncJob As AsyncRegisterFull
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf RegisterFull
        AsyncResult = AsyncJob.BeginInvoke(UserID, Password, RegCode, SetupCode, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        AsyncJob.EndInvoke(AsyncResult)
    End Sub

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncRegisterAdmin(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)

    ''' <summary>
    ''' Unlike RegisterFull it neither stores the password nor refreshes the product code or
    ''' contacts after success.
    ''' </summary>
    Public Sub RegisterAdmin(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, UserID & "," & RegCode & "," & SetupCode)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPRegisterAdminLicense(PTPHandle, String2Byte(RegCode), String2Byte(UserID), String2Byte(SetupCode), String2Byte(Password))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
    End Sub

    ''' <summary>
    ''' Same wait pattern, wrapping RegisterAdmin.
    ''' </summary>
    Public Sub RegisterAdminAndWait(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)
        Dim AsyncJob As AsyncRegisterAdmin
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf RegisterAdmin
        AsyncResult = AsyncJob.BeginInvoke(UserID, Password, RegCode, SetupCode, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        AsyncJob.EndInvoke(AsyncResult)
    End Sub

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncRegisterFree(ByVal UserID As String, ByVal Password As String)

    ''' <summary>
    ''' Registers a free license from the user ID and password alone, then stores the password and
    ''' refreshes the product code and contacts in that order.
    ''' </summary>
    Public Sub RegisterFree(ByVal UserID As String, ByVal Password As String)
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, UserID)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPRegisterFreeLicense(PTPHandle, String2Byte(UserID), String2Byte(Password))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        PTPPassword = Password
        GetProductOptionCode()
        LoadContacts(PTPHandle)
    End Sub

    ''' <summary>
    ''' Same wait pattern, wrapping RegisterFree.
    ''' </summary>
    Public Sub RegisterFreeAndWait(ByVal UserID As String, ByVal Password As String)
        Dim AsyncJob As AsyncRegisterFree
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf RegisterFree
        AsyncResult = AsyncJob.BeginInvoke(UserID, Password, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        AsyncJob.EndInvoke(AsyncResult)
    End Sub

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncRegisterUpgrade(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)

    ''' <summary>
    ''' Upgrades the license with the registration and setup codes, then updates PTPPassword, the
    ''' product code and the contacts just as RegisterFull does.
    ''' </summary>
    Public Sub RegisterUpgrade(ByVal UserID As String, ByVal Password As String, ByVal RegCode As String, ByVal SetupCode As String)
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, UserID & "," & RegCode & "," & SetupCode)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPUpgradeLicense(PTPHandle, String2Byte(RegCode), String2Byte(UserID), String2Byte(SetupCode), String2Byte(Password))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        PTPPassword = Password
        GetProductOptionCode()
        LoadContacts(PTPHandle)
    End Sub

    ''' <summary>
    ''' Same wait pattern, wrapping RegisterUpgrade.
    ''' </summary>
    Public Sub RegisterUpgradeAndWait(ByVal UserID As String, ByVal Password As String, _
                                      ByVal RegCode As String, ByVal SetupCode As String)
        Dim AsyncJob As AsyncRegisterUpgrade
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf RegisterUpgrade
        AsyncResult = AsyncJob.BeginInvoke(UserID, Password, RegCode, SetupCode, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        AsyncJob.EndInvoke(AsyncResult)
    End Sub

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncRegisterUpdate(ByVal RegCode As String, ByVal SetupCode As String)

    ''' <summary>
    ''' Takes no user ID or password, so PTPPassword is unchanged; the product code and contacts are
    ''' still refreshed.
    ''' </summary>
    Public Sub RegisterUpdate(ByVal RegCode As String, ByVal SetupCode As String)
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, RegCode & "," & SetupCode)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPUpgradeRegistration(PTPHandle, String2Byte(RegCode), String2Byte(SetupCode))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        GetProductOptionCode()
        LoadContacts(PTPHandle)
    End Sub

    ''' <summary>
    ''' Same wait pattern, wrapping RegisterUpdate.
    ''' </summary>
    Public Sub RegisterUpdateAndWait(ByVal RegCode As String, ByVal SetupCode As String)
        Dim AsyncJob As AsyncRegisterUpdate
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf RegisterUpdate
        AsyncResult = AsyncJob.BeginInvoke(RegCode, SetupCode, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        AsyncJob.EndInvoke(AsyncResult)
    End Sub

    ''' <summary>
    ''' Unlike most wrappers it does not open the database first, so it expects an open handle.
    ''' </summary>
    Public Sub CancelUpgrade()
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        ReturnValue = PTPCancelUpgrade(PTPHandle)
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
    End Sub

#End Region

#Region " Encryption Methods "

    ''' <summary>
    ''' Chooses the symmetric cipher for the open handle. Option Compare Text makes the case labels
    ''' ignore case. A name that matches none leaves ReturnValue at 0, so no call is made and no
    ''' error is raised.
    ''' </summary>
    Public Sub SetEncryptionMethod(ByVal Method As String)
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        Select Case Method
            Case "CypherMax"
                ReturnValue = PTPCp512SymmetricEncryption(PTPHandle)
            Case "AES"
                ReturnValue = PTPAesSymmetricEncryption(PTPHandle)
            Case "TDEA"
                ReturnValue = PTPTdeaSymmetricEncryption(PTPHandle)
        End Select
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
    End Sub

#End Region

#Region " Create Key "

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncCreatePublicKey(ByVal Path As String)

    Public Sub CreatePublicKey(Optional ByVal Path As String = "")
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        'create the file in the current working directory
        If Path.Length = 0 Then Path = WorkingPath
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ' The key file is named MyPublicKey.ptp inside the chosen folder: "C:\Keys" gives
        ' "C:\Keys\MyPublicKey.ptp".
        ReturnValue = PTPCreatePublicKey(PTPHandle, String2Byte(PublicKeyFilePath(Path)))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
    End Sub

    'deligate to enable asyncronous call
    Public Delegate Sub AsyncCreateCommonKey(ByVal ContactID As String, ByVal Path As String)

    ''' <summary>
    ''' Like CreatePublicKey, but writes OurPublicKey.ptp and passes ContactID so the library builds
    ''' the key for that ID.
    ''' </summary>
    Public Sub CreateCommonKey(ByVal ContactID As String, Optional ByVal Path As String = "")
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        'create the file in the current working directory
        If Path.Length = 0 Then Path = WorkingPath
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ReturnValue = PTPCreateOurPublicKey(PTPHandle, String2Byte(CommonKeyFilePath(Path)), String2Byte(ContactID))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
    End Sub

    ''' <summary>
    ''' Only joins strings; the folder is not checked.
    ''' </summary>
    Public Function PublicKeyFilePath(ByVal Path As String) As String
        Return Path & "\MyPublicKey.ptp"
    End Function

    Public Function CommonKeyFilePath(ByVal Path As String) As String
        Return Path & "\OurPublicKey.ptp"
    End Function

#End Region

#Region " Sign "

    ''' <summary>
    ''' The delegate type lets SignFileAndWait run SignFile on a worker thread.
    ''' </summary>
    Public Delegate Function AsyncSignFile(ByVal FileName As String, ByVal TargetPath As String) As String

    ''' <summary>
    ''' Signs FileName into TargetPath with the signing pass phrase from settings and returns the
    ''' output path.
    ''' </summary>
    Public Function SignFile(ByVal FileName As String, ByVal TargetPath As String) As String
        Dim ReturnValue As Integer = 0
        Dim EncryptFilePath As String = ""

        MyTrace(TraceLevel.Info, FileName & "=>" & TargetPath)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        ' The source's last extension is replaced by ".ptp": "C:\in\a.doc" with target "C:\out"
        ' gives "C:\out\a.ptp", so "a.doc" and "a.txt" map to the same output.
        EncryptFilePath = TargetPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileName) & ".ptp"
        ReturnValue = PTPSign(PTPHandle, String2Byte(EncryptFilePath) _
                              , String2Byte(FileName) _
                              , String2Byte(My.Settings.SigningPassPhrase))
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        Return EncryptFilePath
    End Function

    ''' <summary>
    ''' EndInvoke returns the path SignFile produced, or rethrows its exception.
    ''' </summary>
    Public Function SignFileAndWait(ByVal FileName As String, _
                                    ByVal TargetPath As String) As String
        Dim AsyncJob As AsyncSignFile
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf SignFile
        AsyncResult = AsyncJob.BeginInvoke(FileName, TargetPath, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        Return AsyncJob.EndInvoke(AsyncResult)
    End Function

#End Region

#Region " Decrypt "

    ''' <summary>
    ''' Because ContactChangeFlag is ByRef, EndInvoke for this delegate takes it as an extra first
    ''' argument and writes the final value back.
    ''' </summary>
    Public Delegate Function AsyncDecryptFile(ByVal FileName As String, ByVal TargetPath As String, ByRef ContactChangeFlag As ContactChangeFlag, ByVal PassPhrase As String) As String

    ''' <summary>
    ''' Decrypts FileName into TargetPath and returns the sender's user ID. A non-empty pass phrase
    ''' selects PTPDecryptSigned; otherwise PTPDecrypt2 is used, which also reports the ID type and
    ''' common ID. After success the edition check may delete the output and throw.
    ''' </summary>
    Public Function DecryptFile(ByVal FileName As String, ByVal TargetPath As String, ByRef ContactChangeFlag As ContactChangeFlag, ByVal PassPhrase As String) As String
        Dim ReturnValue As Integer
        Dim InputFileType As InputFileType
        ' Upper bound 256 gives 257-byte buffers; the sender buffer's full Length is passed so the
        ' library knows its room.
        Dim FromUserID(256) As Byte
        Dim CommonID(256) As Byte
        Dim IDType As ContactIDType

        MyTrace(TraceLevel.Info, FileName & "=>" & TargetPath)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        If PassPhrase.Length <> 0 Then
            ReturnValue = PTPDecryptSigned(PTPHandle, _
                                           String2Byte(TargetPath), _
                                           String2Byte(FileName), _
                                           FromUserID, _
                                           FromUserID.Length, _
                                           ContactChangeFlag, _
                                           String2Byte(PassPhrase), _
                                           InputFileType)
        Else
            ReturnValue = PTPDecrypt2(PTPHandle, _
                                      String2Byte(TargetPath), _
                                      String2Byte(FileName), _
                                      FromUserID, _
                                      FromUserID.Length, _
                                      ContactChangeFlag, _
                                      InputFileType, _
                                      IDType, _
                                      CommonID)
        End If
        If ReturnValue <> 0 Then
            MyTrace(TraceLevel.Info, "returnvalue=" & ReturnValue.ToString)
            Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        End If
        MyTrace(TraceLevel.Info, "userid=" & Util.Byte2String(FromUserID) & ";idtype=" _
                   & IDType.ToString & ";changeflag=" _
                   & ContactChangeFlag.ToString & ";filetype=" _
                   & InputFileType.ToString & ";commonid=" _
                   & Util.Byte2String(CommonID))
        ' Refuses decryption only when FullLicense is 1, the folded product code is FreeEdition,
        ' the input is a plain encrypted file (not signed or a key), and the sender's ID differs
        ' from the owner's, ignoring case.
        If (FullLicense = 1) And (ProductOptionCode = ProductOptionCodes.FreeEdition) Then
            If (InputFileType = InputFileType.EncryptedASCII) Or (InputFileType = InputFileType.EncryptedBinary) Then
                If Not OwnerContact.UserID.Equals(Util.Byte2String(FromUserID), StringComparison.InvariantCultureIgnoreCase) Then
                    Try
                        ' The decrypted file named by the source's manifest is deleted; any
                        ' deletion error is swallowed so the edition message below is still thrown
                        ' with code 1.
                        My.Computer.FileSystem.DeleteFile((New PTPManifest(FileName).FileName1))
                    Catch
                    End Try
                    Throw New ProgramException("Decryption of files from other users not included in this edition of PTP", 1)
                End If
            End If
        End If
        Return Util.Byte2String(FromUserID)
    End Function

    ''' <summary>
    ''' Runs DecryptFile on a worker thread and passes the change flag in and back out.
    ''' EndInvoke(ContactChangeFlag, AsyncResult) writes the flag the worker set into the caller's
    ''' ByRef variable and returns the sender ID.
    ''' </summary>
    Public Function DecryptFileAndWait(ByVal FileName As String, ByVal TargetPath As String, ByRef ContactChangeFlag As ContactChangeFlag, Optional ByVal PassPhrase As String = "") As String
        Dim AsyncJob As AsyncDecryptFile
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf DecryptFile
        WaitDelegate = AsyncJob
        AsyncResult = AsyncJob.BeginInvoke(FileName, TargetPath, ContactChangeFlag, PassPhrase, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 

        Return AsyncJob.EndInvoke(ContactChangeFlag, AsyncResult)
    End Function

#End Region

#Region " Encrypt "

    Public Delegate Function AsyncEncryptFile(ByVal FileName As String, ByVal TargetPath As String, ByVal Contact As Contact, ByVal ExpirationDate As DateTime) As String

    ''' <summary>
    ''' Encrypts FileName for a contact into TargetPath and returns the output path. The contact
    ''' defaults to CurrentContact, and an ExpirationDate left at its default selects the call
    ''' without an expiry.
    ''' </summary>
    Public Function EncryptFile(ByVal FileName As String, ByVal TargetPath As String, Optional ByVal Contact As Contact = Nothing, Optional ByVal ExpirationDate As DateTime = Nothing) As String
        Dim ReturnValue As Integer
        Dim EncryptFilePath As String = ""
        Dim PTPExpirationDate As String = ""

        MyTrace(TraceLevel.Info, "sourcefile=" & FileName & ";targetpath=" & TargetPath & ";contact=" & CurrentContact.UserID)
        If PTPHandle = 0 Then OpenDataBase(PTPPassword)
        If Contact Is Nothing Then Contact = CurrentContact
        ' The output form is set on the handle before every encryption, so a change to the
        ' EncryptAscii setting takes effect on the next file.
        If My.Settings.EncryptAscii Then
            PTPEncryptToBinary(PTPHandle, 0)
            MyTrace(TraceLevel.Info, "Ascii")
        Else
            PTPEncryptToBinary(PTPHandle, 1)
            MyTrace(TraceLevel.Info, "Binary")
        End If
        EncryptFilePath = TargetPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileName) & ".ptp"
        ' Comparing a DateTime with Nothing compares it with DateTime.MinValue, which is the
        ' parameter's default.
        If ExpirationDate = Nothing Then
            'NOTE: encryption string returned may exceed 255 character length.
            ReturnValue = PTPEncrypt(PTPHandle, String2Byte(EncryptFilePath), String2Byte(FileName), String2Byte(Contact.UserID))
        Else
            ' The date goes to the library as text with a four-digit year, a two-digit month and a
            ' two-digit day, joined by hyphens.
            PTPExpirationDate = ExpirationDate.ToString("yyyy-MM-dd")
            ReturnValue = PTPEncrypt2(PTPHandle, String2Byte(EncryptFilePath), String2Byte(FileName), String2Byte(Contact.UserID), String2Byte(PTPExpirationDate))
        End If
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        Return EncryptFilePath
    End Function

    ''' <summary>
    ''' Same wait pattern; EndInvoke returns EncryptFile's output path or rethrows its exception.
    ''' </summary>
    Public Function EncryptFileAndWait(ByVal FileName As String, ByVal TargetPath As String, _
                       Optional ByVal Contact As Contact = Nothing, _
                       Optional ByVal ExpirationDate As DateTime = Nothing) As String
        Dim AsyncJob As AsyncEncryptFile
        Dim AsyncResult As IAsyncResult

        MyTrace(TraceLevel.Info, "")
        AsyncJob = AddressOf EncryptFile
        AsyncResult = AsyncJob.BeginInvoke(FileName, TargetPath, Contact, ExpirationDate, Nothing, Nothing)
        Do Until AsyncResult.IsCompleted
            Application.DoEvents()
        Loop
        'Call EndInvoke to pick up return value.  This cannot
        'be done until the asynchronous call is complete. 
        'EndInvoke will block until the call completes. 
        Return AsyncJob.EndInvoke(AsyncResult)
    End Function

#End Region

#Region " specific command line commands and functions "

    Public Sub ParseContactID(ByVal ParsedCommand() As String)
        MyTrace(TraceLevel.Info, StringArray2String(ParsedCommand))
        ' There is no length check here, so "/con" without "=" throws IndexOutOfRangeException
        ' instead of a ProgramException.
        AutoContactID = ParsedCommand(1)
    End Sub

#End Region

#Region " certificate handling routines "

    ''' <summary>
    ''' Copies the contact at ContactIndex out of the library as its user ID and record text. It
    ''' uses the current handle without opening the database first.
    ''' </summary>
    Public Sub GetContactExportRecord(ByVal ContactIndex As Integer, ByRef UserID As String, ByRef ContactRecord As String)
        Dim ContactIDBuffer(256) As Byte
        ' Upper bound 1537 gives a 1538-byte buffer, the most record text this call can return.
        Dim ContactRecordBuffer(1537) As Byte
        Dim ReturnValue As Integer

        MyTrace(TraceLevel.Info, "")
        ReturnValue = PTPExportContact(PTPHandle, ContactIndex, ContactIDBuffer, ContactIDBuffer.Length, ContactRecordBuffer, ContactRecordBuffer.Length)
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        UserID = Util.Byte2String(ContactIDBuffer)
        ContactRecord = Util.Byte2String(ContactRecordBuffer)
    End Sub

    Public Function ImportContactRecord(ByVal UserID As String, ByVal ContactRecord As String) As Integer
        Dim ReturnValue As Integer
        Dim NewContact As Integer

        MyTrace(TraceLevel.Info, UserID)
        ' Passes 1 as the overwrite flag, and returns the NewContact value the library writes
        ' back.
        ReturnValue = PTPImportContact(PTPHandle, String2Byte(UserID), String2Byte(ContactRecord), 1, NewContact)
        If ReturnValue <> 0 Then Throw New ProgramException(DLLErrorMessage(PTPHandle, ReturnValue), ReturnValue)
        Return NewContact
    End Function

#End Region

End Module
