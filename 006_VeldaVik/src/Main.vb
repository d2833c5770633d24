Option Compare Text

Imports System.IO
Imports System.IO.Path
Imports System.Runtime.Remoting
Imports System.Security.Permissions
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Startup, shutdown and request dispatch for the program, shared through public module fields that
''' the main form and PTPFunctions read and write. Main parses the arguments, forwards the request
''' to an already running instance when started with /ss, loads icons and registry options,
''' publishes a remoting object for other processes, then either runs one command-line request or
''' the main form until it closes. Registry keys and the working paths must be set before
''' LoadSettings, GetOps or any request handler runs, since they read them without null checks.
''' Requests from other processes arrive through RemoteAccessObject_OnContextMenuOperation, which
''' queues AutoAction for the form under GlobalLock. ShutDown and SaveSettings persist state on
''' exit.
''' </summary>
Module Main

    ' Global variables.

    Public MainForm                     As MainForm
    ''' <summary>
    ''' Embedded product image, opened in Main from the assembly resources and kept open for later
    ''' readers.
    ''' </summary>
    Public JPGStream                    As Stream
    Public ProductIcon                  As System.Drawing.Icon
    Public WarnIcon                     As System.Drawing.Icon
    Public XIcon                        As System.Drawing.Icon
    Public SettingsChanged              As Boolean
    ''' <summary>
    ''' Declared WithEvents so RemoteAccessObject_OnContextMenuOperation receives its requests; it
    ''' is only created outside CLI mode, so code that touches it must check CLIMode first, as
    ''' LoadSettings does.
    ''' </summary>
    Public WithEvents RemoteAccessObject   As RemotingProxy.RemoteAccess
    Public SyncAccessObject             As SyncAccess
    ''' <summary>
    ''' Reference returned when the object is published in Main; ShutDown uses it to stop serving
    ''' remote calls.
    ''' </summary>
    Public RemoteObjectReference  As Runtime.Remoting.ObjRef
    ''' <summary>
    ''' Opened writable under SOFTWARE\company\product in the machine hive by Main; LoadSettings,
    ''' GetOps, SaveOps and SaveSettings all assume it is already set.
    ''' </summary>
    Public SystemRegistryKey            As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Same path in the current user's hive, written with values the add-in reads.
    ''' </summary>
    Public UserRegistryKey              As Microsoft.Win32.RegistryKey

    ' Define distributor information.

    Public Distributor                  As String = "Contoso"
    ''' <summary>
    ''' Also copied to the user registry key at startup.
    ''' </summary>
    Public DownloadUrl                  As String = "www.contoso.example"
    Public DistribCompany               As String = "Contoso Software Inc."
    ''' <summary>
    ''' Stored on one line with "|" separators and turned into CRLF line breaks when the module
    ''' initialises, so it displays as a multi-line block.
    ''' </summary>
    Public DistribAddress               As String = "100 Example Street|Example Park|Sampletown AB1 2CD|Exampleland".Replace("|", vbCrLf)
    Public DistribWeb                   As String = "www.contoso.example"
    Public DistribWebLicense            As String = "www.contoso.example"
    Public DistribEmail                 As String = "support@contoso.example"
    Public DistribContact               As String = "tel:    00 000 000 0000|fax:   00 000 000 0001".Replace("|", vbCrLf)

    ' Define command line arguments flags.

    Public SecondStart                  As Boolean
    Public LoginOnly                    As Boolean
    Public OutLookMode                  As Boolean
    Public StartNormal                  As Boolean
    Public SkipConsentPrompt            As Boolean
    ''' <summary>
    ''' Named event opened on the first add-in request; ShutDown sets and closes it so the add-in
    ''' stops waiting.
    ''' </summary>
    Public WaitHandle                   As System.Threading.EventWaitHandle

    ' Define other global variables.

    Public ApplicationExit              As Boolean
    ''' <summary>
    ''' Both set by the "setsender" request from the first and second "|" fields of its target list.
    ''' </summary>
    Public SenderAddress                As String
    Public SenderName                   As String
    ''' <summary>
    ''' Loaded from the machine key with a default of True; SaveDecryptToWD holds the value last
    ''' loaded or saved.
    ''' </summary>
    Public DecryptToWD                  As Boolean
    Public SaveDecryptToWD              As Boolean
    ''' <summary>
    ''' Message templates loaded by LoadSettings; each keeps its bracketed placeholders such as
    ''' [OWNERID] for later substitution.
    ''' </summary>
    Public PTPSignature                 As String
    Public PTPSignatureSfx              As String
    Public PTPSignatureSfxPlain         As String
    Public PTPSignatureKey              As String
    Public PTPSignatureCommonKey        As String
    ''' <summary>
    ''' Replacement text, then an optional "|plain" part, then "|" and the SFX signature, as built
    ''' in LoadSettings.
    ''' </summary>
    Public PTPReplacement               As String
    ''' <summary>
    ''' Reset to zero on every remote request.
    ''' </summary>
    Public InactivityCounter            As Integer
    Public VaultMode                    As Boolean
    Public VaultEnabled                 As Boolean
    ''' <summary>
    ''' Archive opened by OpenVault and committed and released by CloseVault.
    ''' </summary>
    Public VaultFile                    As ZipFile
    ''' <summary>
    ''' Set from a "+control" or "+shift" suffix on a remote operation name and cleared when the
    ''' suffix is absent.
    ''' </summary>
    Public RemoteControlKey As Boolean
    Public RemoteShiftKey               As Boolean
    Public EditingProcess               As Process
    Public NewVersionNotice             As String
    Public NewVersionNoticePosted       As Boolean
    ''' <summary>
    ''' Raw registry strings; Main parses them into the settings only when non-empty.
    ''' </summary>
    Public DateInstalled                As String
    Public DateUpdated                  As String

    ' Define CLI fields.

    Public CLIMode                      As Boolean

    ' Trace level options are: 

    ' 0 = Off
    ' 1 = Error
    ' 2 = Warning
    ' 3 = Info
    ' 4 = Verbose

    Public MyAssembly                   As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
    ''' <summary>
    ''' Starts at level 0 (Off); ParseArguments replaces it before any tracing is opened.
    ''' </summary>
    Public TraceFlag                    As New TraceSwitch("TraceLevel", "", 0)
    ''' <summary>
    ''' Serialises remote requests; the handler waits only 1 ms for it, so a request that arrives
    ''' while it is held is refused instead of queued.
    ''' </summary>
    Public GlobalLock As New Threading.Mutex
    ''' <summary>
    ''' Items are whole "key;..." strings keyed by their first field; VB Collection keys must be
    ''' unique and are compared without regard to case.
    ''' </summary>
    Public ExtractedFiles As New Collection

    ''' <summary>
    ''' Windows Forms and the clipboard and dialogs it uses need a single-threaded apartment on the
    ''' UI thread.
    ''' </summary>
    <STAThread()> _
    Public Sub Main(ByVal Arguments() As String)
        Dim AllocConsoleFlag As Boolean
        ' Registered first so that exceptions from the form's message loop go to OnThreadException
        ' rather than the default dialog.
        AddHandler Application.ThreadException, AddressOf OnThreadException

        Try
            ' Runs before the instance check because that check depends on CLIMode and
            ' SecondStart.
            ParseArguments(Arguments)

            ' The list includes this process, so a length above 1 means another copy with the same
            ' product name is running.
            With System.Diagnostics.Process.GetProcessesByName(Util.AssemblyProduct)

                If CLIMode = False And .Length > 1 Then
                    If SecondStart = True Then
                        ' StartExistingProcess ends the process with End, so nothing after this
                        ' point runs for a second start.
                        StartExistingProcess(Arguments)
                    Else
                        ' Caught below and shown as a plain message box.
                        Throw New ProgramException("An instance of " & Util.AssemblyTitle(True) & " is already running.")
                    End If
                End If

            End With

            ' Created in CLI mode too, because the command-line path drives the form's handlers
            ' directly.
            MainForm = New MainForm

            If CLIMode = True Then

                Try
                    ' Attaching to the parent's console (-1) keeps output in the shell that
                    ' launched the program; if the call throws, a new console is allocated and
                    ' remembered so the Finally block can wait before it closes.
                    If Util.AttachConsole(-1) Then
                        Util.MyTrace(TraceLevel.Info, "attach console")
                    End If
                Catch
                    Util.AllocConsole()
                    AllocConsoleFlag = True
                    Util.MyTrace(TraceLevel.Info, "allocate console")
                End Try

                Console.WriteLine(vbCrLf & Util.AssemblyTitle(True) & " v" & Util.AssemblyInfoVersion() & "  " & Util.AssemblyCopyRight(True) & vbCrLf)
            Else
                Application.EnableVisualStyles()
            End If

            ' Resources are looked up by the product name plus a suffix, scoped to MainForm's
            ' namespace through the Type overload; a missing resource returns Nothing and the Icon
            ' constructor then throws, which ends startup in the generic handler.
            ProductIcon = New System.Drawing.Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, Util.AssemblyProduct & ".ico"))
            WarnIcon = New System.Drawing.Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, Util.AssemblyProduct & "Warn.ico"))
            XIcon = New System.Drawing.Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, Util.AssemblyProduct & "X.ico"))
            JPGStream = MyAssembly.GetManifestResourceStream(MainForm.GetType, Util.AssemblyProduct & ".jpg")

            ' Clearing the flag after Upgrade makes the migration run only once; DateUpgraded and
            ' the event log entry record that it happened.
            If My.Settings.UpgradeSettings = True Then
                ' Upgrade settings from previous version.
                My.Settings.Upgrade()
                My.Settings.UpgradeSettings = False
                My.Settings.DateUpgraded = Now
                Util.MyTrace(TraceLevel.Info, "Settings Upgraded...")
                Util.WriteToEventLog("Settings Upgraded...", EventLogEntryType.Warning, "", "Application")
            End If

            ' Read installation options from registry.

            SystemRegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyProduct, True)

            If SystemRegistryKey Is Nothing Then
                SystemRegistryKey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyProduct, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

            ' An empty string means the value is absent; invariant-culture parsing makes the
            ' stored text independent of the user's locale, and a parse failure only traces and
            ' leaves the setting as it was.
            DateInstalled = SystemRegistryKey.GetValue("DateInstalled", "")
            Util.MyTrace(TraceLevel.Verbose, "DateInstalled=" & DateInstalled)

            If DateInstalled.Length <> 0 Then
                Try
                    My.Settings.DateInstalled = Date.Parse(DateInstalled, System.Globalization.DateTimeFormatInfo.InvariantInfo)
                Catch e As Exception
                    Util.MyTrace(TraceLevel.Verbose, e.Message)
                End Try
            End If

            DateUpdated = SystemRegistryKey.GetValue("DateUpdated", "")
            Util.MyTrace(TraceLevel.Verbose, "DateUpdated=" & DateUpdated)

            If DateUpdated.Length <> 0 Then
                Try
                    My.Settings.DateUpdated = Date.Parse(DateUpdated, System.Globalization.DateTimeFormatInfo.InvariantInfo)
                Catch e As Exception
                    Util.MyTrace(TraceLevel.Verbose, e.Message)
                End Try
            End If

            ' GetValue returns the default when the value is missing, so an empty result means no
            ' directory was ever recorded.
            Dim InstallDirectory As String = SystemRegistryKey.GetValue("InstallDirectory", "")

            ' If not found in registry default to executable directory.

            If InstallDirectory.Length = 0 Then
                SystemRegistryKey.SetValue("InstallDirectory", My.Application.Info.DirectoryPath)
            End If

            ' Load the remaining operations count.

            PTPFunctions.RemainingOperations = GetOps()

            ' Records the running version in the machine key on every start.
            SystemRegistryKey.SetValue("Version", My.Application.Info.Version.ToString)

            ' Set installation options in registry.

            UserRegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyProduct, True)

            If UserRegistryKey Is Nothing Then
                UserRegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyProduct, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

            UserRegistryKey.SetValue("EmailEnabled", My.Settings.EmailEnabled)
            UserRegistryKey.SetValue("SendKeyFileDefault", My.Settings.SendKeyFileDefault)
            ' Stored as a DWORD so readers of the key get a number rather than a string.
            UserRegistryKey.SetValue("MailTrace", TraceFlag.Level, Microsoft.Win32.RegistryValueKind.DWord)
            UserRegistryKey.SetValue("DownloadUrl", DownloadUrl)
            UserRegistryKey.SetValue("ClientStartTimeout", My.Settings.ClientStartTimeout)

            ' Add install version number for use by outlook add-in.

            Dim InstallVersion As String

            ' Copied from the machine key into the user key for the add-in; an absent value is
            ' stored as an empty string.
            InstallVersion = SystemRegistryKey.GetValue("InstallVersion", "")
            UserRegistryKey.SetValue("InstallVersion", InstallVersion)

            ' Register remoting listener for settings change notifications from Outlook add-in.

            If CLIMode = False Then
                ' The executable's .config file holds the remoting channel setup; Marshal then
                ' publishes this instance's object under the URI "RemoteAccess.rem" so other
                ' processes can call it. CLI runs skip this and never receive requests.
                Runtime.Remoting.RemotingConfiguration.Configure(Application.ExecutablePath & ".config", False)

                RemoteAccessObject = New RemotingProxy.RemoteAccess()
                RemoteObjectReference = Runtime.Remoting.RemotingServices.Marshal(RemoteAccessObject, "RemoteAccess.rem")
            End If

            ' Load default home directory.

            If My.Settings.HomePath.Length = 0 Then
                My.Settings.HomePath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If

            ' All three working-path fields start at the home path; later code may change
            ' WorkingPath alone.
            PTPFunctions.WorkingPath = My.Settings.HomePath
            PTPFunctions.SaveWorkingPath = My.Settings.HomePath
            PTPFunctions.LastWorkingPath = My.Settings.HomePath

            ' Setup CLI options from arguments.

            If CLIMode = True Then
                LoadSettings()
            End If

            ' Runs after the defaults above so that values it sets, such as the working path, are
            ' not overwritten by them.
            PTPFunctions.ParseArguments(Arguments)

            If CLIMode = True Then
                ExecuteCLIRequest()
            Else
                ' Blocks until the main form closes.
                Application.Run(MainForm)
            End If

            ' A nonzero handle means the database is still open after the request or window has
            ' finished.
            If PTPFunctions.PTPHandle <> 0 Then
                PTPFunctions.PTPClose(PTPFunctions.PTPHandle)
            End If

            Util.MyTrace(TraceLevel.Info, "End")

        Catch ex As ProgramException
            Util.MyTrace(TraceLevel.Error, ex.ToString)
            Util.xMsgBox(ex.Message, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, Util.AssemblyTitle(True), 0)

        Catch ex As Exception
            Dim ExceptionDisplay As Object = New ExceptionForm

            ExceptionDisplay.DisplayException(ex)

        Finally
            ' When the console was allocated for this run, the prompt waits for Enter so the
            ' window does not vanish before its output is read, unless PTPFunctions.CLIClose is
            ' set; otherwise it only prints the prompt.
            If CLIMode = True Then
                If AllocConsoleFlag = True And PTPFunctions.CLIClose = False Then
                    Console.WriteLine(vbCrLf & "Press enter to close console window.")
                    Console.ReadLine()
                Else
                    Console.WriteLine(vbCrLf & "Press enter to continue.")
                End If
            End If
        End Try

        ' Flushes and closes the trace listeners opened by Util.OpenTrace.
        Trace.Close()
    End Sub

    ' Define function to load settings from registry.

    Public Function LoadSettings() As Boolean
        Dim CurrentSettingsValue As Configuration.SettingsPropertyValue
        Dim UserDataDirectoryCollection As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim DirectoryIndex As Integer

        Util.MyTrace(TraceLevel.Info, "")

        ' List all the application settings.

        For Each CurrentSettingsValue In My.Settings.PropertyValues

            If CurrentSettingsValue.PropertyValue Is Nothing Then
                Util.MyTrace(TraceLevel.Info, CurrentSettingsValue.Name & "=nothing")
            Else
                Util.MyTrace(TraceLevel.Info, CurrentSettingsValue.Name & "(" & CurrentSettingsValue.PropertyValue.GetType.Name & ")" & "=" & CurrentSettingsValue.PropertyValue.ToString)
            End If

        Next

        ' Set working directory if valid

        If My.Settings.SaveWorkingDirectory AndAlso My.Computer.FileSystem.DirectoryExists(My.Settings.WorkingDirectory) Then
            WorkingPath = My.Settings.WorkingDirectory
        End If

        ' Load other settings.

        SystemRegistryKey.SetValue("ClientStartTimeout", My.Settings.ClientStartTimeout, Microsoft.Win32.RegistryValueKind.DWord)
        ' SaveSettings stores this as the string "True" or "False", which converts back to Boolean
        ' here; the default True applies when the value is missing.
        DecryptToWD = SystemRegistryKey.GetValue("DecryptToWD", True)
        SaveDecryptToWD = DecryptToWD

        ' Load default or customer signature file.

        PTPSignature = LoadSignatureFile()
        PTPSignatureSfx = LoadSignatureFileSfx()
        PTPSignatureSfxPlain = LoadSignatureFileSfxPlain()
        PTPSignatureKey = LoadSignatureKeyFile()
        PTPSignatureCommonKey = LoadSignatureCommonKeyFile()
        ' With no template files present this gives the built-in replacement text, "|", then the
        ' built-in SFX text: two "|"-separated parts, or three when a plain replacement file adds
        ' its part.
        PTPReplacement = LoadReplacementFile() & "|" & PTPSignatureSfx

        ' RemoteAccessObject exists only outside CLI mode.
        If CLIMode = False Then
            RemoteAccessObject.ClientVersion = Util.AssemblyInfoVersion()
            RemoteAccessObject.ClientCopyRight = Util.AssemblyCopyRight(False)
        End If

        ' Clean up other versions.

        Try
            UserDataDirectoryCollection = My.Computer.FileSystem.GetDirectories(Util.DataPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)

            For DirectoryIndex = 0 To UserDataDirectoryCollection.Count - 1

                If UserDataDirectoryCollection(DirectoryIndex) Like "*#.*#.*#" Then
                    Util.MyTrace(TraceLevel.Verbose, "delete directory: " & UserDataDirectoryCollection(DirectoryIndex))
                    My.Computer.FileSystem.DeleteDirectory(UserDataDirectoryCollection(DirectoryIndex), DeleteDirectoryOption.DeleteAllContents)
                End If

            Next

            ' Searches the parent data folder recursively, after replacing "PTP S" with "PTP_S"
            ' and dropping "\" plus the assembly name, and spares any folder whose path ends with
            ' the current assembly version.
            UserDataDirectoryCollection = My.Computer.FileSystem.GetDirectories(Util.DataPath.Replace("PTP S", "PTP_S").Replace("\" & My.Application.Info.AssemblyName, ""), Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories)

            For DirectoryIndex = 0 To UserDataDirectoryCollection.Count - 1

                If UserDataDirectoryCollection(DirectoryIndex) Like "*#.*#.*#" And UserDataDirectoryCollection(DirectoryIndex).EndsWith(Util.AssemblyVersion) = False Then
                    Util.MyTrace(TraceLevel.Verbose, "delete directory: " & UserDataDirectoryCollection(DirectoryIndex))
                    My.Computer.FileSystem.DeleteDirectory(UserDataDirectoryCollection(DirectoryIndex), DeleteDirectoryOption.DeleteAllContents)
                End If

            Next

            ' Same top-level deletion in the per-user data folder. Any exception, such as a locked
            ' file or a missing folder, ends the remaining cleanup and is only traced.
            UserDataDirectoryCollection = My.Computer.FileSystem.GetDirectories(Util.UserDataPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)

            For DirectoryIndex = 0 To UserDataDirectoryCollection.Count - 1

                If UserDataDirectoryCollection(DirectoryIndex) Like "*#.*#.*#" Then
                    Util.MyTrace(TraceLevel.Verbose, "delete directory: " & UserDataDirectoryCollection(DirectoryIndex))
                    My.Computer.FileSystem.DeleteDirectory(UserDataDirectoryCollection(DirectoryIndex), DeleteDirectoryOption.DeleteAllContents)
                End If

            Next

        Catch e As Exception
            Util.MyTrace(TraceLevel.Info, e.Message)
        End Try

        ' Restores the list before the temporary folders are emptied below.
        LoadExtractedFileLocations()

        ' ShutDown calls the same helper on these folders with the last two flags False.
        Util.ClearDirectory2(TempPath, True, True, True)
        Util.ClearDirectory2(DecryptPath, True, True, True)

        ' CreateDirectory does nothing when the folder already exists, so this is safe to repeat
        ' on each load.
        My.Computer.FileSystem.CreateDirectory(BackupPath)

        ' Sharing belongs to the window's life, so CLI runs never start it.
        If CLIMode = False Then
            SetSharing()
        End If

        Return True

    End Function

    ' Define shutdown procedure.

    Public Sub ShutDown()

        Util.MyTrace(TraceLevel.Info, "")

        ' Setting the event releases whichever add-in thread waits on it; the handle is then
        ' closed.
        If WaitHandle Is Nothing = False Then
            Util.MyTrace(TraceLevel.Verbose, "signal outlook")
            WaitHandle.Set()
            WaitHandle.Close()
        End If

        If EditingProcess Is Nothing = False Then

            Try
                ' After the kill, the loop pumps messages until other code sets EditingProcess to
                ' Nothing; an exception, such as the process having already exited, skips the
                ' wait.
                EditingProcess.Kill()

                Do While Not EditingProcess Is Nothing
                    Application.DoEvents()
                Loop

            Catch
            End Try

        End If

        ' Unmarshall remoting object.

        If RemoteObjectReference Is Nothing = False Then

            ' The local variable hides the module field; Unmarshal turns the stored ObjRef back
            ' into the object so Disconnect can stop it answering remote calls from other
            ' processes.
            Try
                Dim RemoteAccessObject As MarshalByRefObject

                RemoteAccessObject = Runtime.Remoting.RemotingServices.Unmarshal(RemoteObjectReference)
                Runtime.Remoting.RemotingServices.Disconnect(RemoteAccessObject)

            Catch ex As Exception
                Util.MyTrace(TraceLevel.Warning, ex.ToString)
            End Try

        End If

        ' Emptied before settings are saved, so a working path inside DecryptPath is replaced by
        ' LastWorkingPath in SaveSettings.
        Util.ClearDirectory2(TempPath, True, False, False)
        Util.ClearDirectory2(DecryptPath, True, False, False)
        Util.ClearDirectory2(OutLookTempPath, True, False, False)

        If ApplicationExit = False Then
            SaveSettings()

            ' A backup and close happen only when logged in, meaning a nonzero handle and a
            ' non-empty password.
            If PTPFunctions.PTPHandle <> 0 And PTPFunctions.PTPPassword.Length <> 0 Then
                If My.Settings.AutoBackup Then MainForm.BackupDBV()
                PTPFunctions.PTPClose(PTPFunctions.PTPHandle)
            End If

        End If

    End Sub

    ' Define function to save settings to registry.

    Public Sub SaveSettings()
        Dim MenuItem As ToolStripItem

        Util.MyTrace(TraceLevel.Info, "")

        ' Save plain contact details.

        SaveContacts()

        ' Save file locations of extracted files.

        SaveExtractedFileLocations()

        ' Save vault data.

        If VaultMode Then
            MainForm.SwitchVault(False, "", True)
        End If

        ' Save form location.

        If MainForm.WindowState <> FormWindowState.Minimized AndAlso My.Settings.SaveLocation Then
            My.Settings.SavedLocation = MainForm.Location
        End If

        ' Save form size.

        If MainForm.WindowState <> FormWindowState.Minimized AndAlso My.Settings.SaveSize Then
            My.Settings.SavedSize = MainForm.Size
        End If

        ' Save working directory if required.

        If My.Settings.SaveWorkingDirectory Then

            ' DecryptPath is emptied at shutdown and startup, so the folder used before it is
            ' saved instead.
            If WorkingPath = DecryptPath Then
                My.Settings.WorkingDirectory = LastWorkingPath
            Else
                My.Settings.WorkingDirectory = WorkingPath
            End If

        End If

        ' Save default contact if required.

        If My.Settings.SaveContact And CurrentContact Is Nothing = False Then
            My.Settings.SavedContact = CurrentContact.UserID
        End If

        ' Save list box column data.

        If MainForm.WindowState <> FormWindowState.Minimized AndAlso My.Settings.SaveSize Then
            My.Settings.ProcessingListHeight = MainForm.SplitContainer1.SplitterDistance
            My.Settings.NavigationWidth = MainForm.SplitContainer.SplitterDistance
            ' Replaced with an empty collection before the three list views' column layouts are
            ' saved.
            My.Settings.SavedColumns = New Collections.Specialized.StringCollection
            Util.SaveColumns(MainForm.FileListBox)
            Util.SaveColumns(MainForm.ProcessingListBox)
            Util.SaveColumns(MainForm.ContactListBox)
        End If

        My.Settings.Version = My.Application.Info.Version.ToString

        ' Save most recently used directory entries.

        My.Settings.WorkingDirectories = New Collections.Specialized.StringCollection()

        For Each MenuItem In MainForm.FileMenuRecentDirectories.DropDownItems
            My.Settings.WorkingDirectories.Add(MenuItem.Text)
        Next

        ' Settings are written to disk before the registry values that mirror some of them.
        My.Settings.Save()

        SaveDecryptToWD = DecryptToWD
        ' Stored as a string, which LoadSettings converts back to Boolean.
        SystemRegistryKey.SetValue("DecryptToWD", DecryptToWD.ToString, Microsoft.Win32.RegistryValueKind.String)
        UserRegistryKey.SetValue("EmailEnabled", My.Settings.EmailEnabled)
        UserRegistryKey.SetValue("SendKeyFileDefault", My.Settings.SendKeyFileDefault)
        UserRegistryKey.SetValue("OLContactLookUp", My.Settings.OutlookContactLookupEnabled)
        UserRegistryKey.SetValue("ClientStartTimeout", My.Settings.ClientStartTimeout)

        ' Save the remaining count for destar products.

        If PTPFunctions.FullLicense = 1 Then

            If PTPFunctions.ProductOptionCode <> PTPFunctions.ProductOptionCodes.EmailEdition And _
                        PTPFunctions.ProductOptionCode <> PTPFunctions.ProductOptionCodes.ProEdition Then

                SystemRegistryKey.SetValue("OLAddInInstalled", False)
            End If

        Else
            SaveOps(PTPFunctions.RemainingOperations)
        End If

    End Sub

    ' Define procedure to save plain contact details.

    Public Sub SaveContacts()
        Dim Contact As Contact
        Dim ContactSerializer As Xml.Serialization.XmlSerializer
        Dim StringWriter As IO.StringWriter

        Util.MyTrace(TraceLevel.Info, "")

        If PTPContacts Is Nothing OrElse PTPContacts.Count = 0 Then Exit Sub

        ' One serializer serves every contact, since they share the same type.
        ContactSerializer = New Xml.Serialization.XmlSerializer(GetType(Contact))

        My.Settings.UserEmailAddresses = Nothing
        My.Settings.ContactVerified = Nothing
        My.Settings.ContactXML = New Collections.Specialized.StringCollection

        For Each Contact In PTPContacts
            StringWriter = New StringWriter
            ContactSerializer.Serialize(StringWriter, Contact)
            My.Settings.ContactXML.Add(StringWriter.ToString)
            StringWriter.Close()
        Next

    End Sub

    ' Define procedure to load file locations of extracted files.

    Public Sub LoadExtractedFileLocations()
        Dim Result As String
        Dim Parts() As String

        Util.MyTrace(TraceLevel.Info, "")

        If My.Settings.ExtractedFileLocations Is Nothing Then Exit Sub

        With My.Settings.ExtractedFileLocations.GetEnumerator

            Do While .MoveNext

                Result = CType(.Current, String)
                Parts = Result.Split(";"c)

                Try
                    ' A duplicate key makes Add throw; the catch keeps the first entry, so entries
                    ' read from settings never replace ones already present.
                    ExtractedFiles.Add(Result, Parts(0))

                Catch
                    ' If the add fails it is already in the collection.
                End Try

            Loop

        End With

    End Sub

    ' Define procedure to save file locations of extracted files.

    Public Sub SaveExtractedFileLocations()
        Dim Result As String

        Util.MyTrace(TraceLevel.Info, "")

        My.Settings.ExtractedFileLocations = New Collections.Specialized.StringCollection

        For Each Result In ExtractedFiles

            Try
                My.Settings.ExtractedFileLocations.Add(Result)

            Catch
            End Try

        Next

    End Sub

    ' Display an exception message in a message box.

    Public Sub OnThreadException(ByVal sender As Object, ByVal t As Threading.ThreadExceptionEventArgs)

        If GetType(ProgramException).Equals(t.Exception.GetType) Then
            Util.MyTrace(TraceLevel.Error, t.Exception.ToString)

            If t.Exception.InnerException Is Nothing Then
                MsgBox(t.Exception.Message, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), Util.AssemblyTitle(True))
            Else
                MsgBox(t.Exception.Message & vbCrLf & "(" & t.Exception.InnerException.Message & ")", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), Util.AssemblyTitle(True))
            End If

            ApplicationExit = True
            Application.Exit()
        Else
            Dim f As Object = New ExceptionForm

            f.OnThreadException(sender, t)
        End If

    End Sub

    ' Parse command line arguments.

    Public Sub ParseArguments(ByVal Arguments() As String)
        Dim Debug As String = ""
        Dim Index As Integer

        For Index = 0 To UBound(Arguments)

            ' A non-zero length counts as True, so a comma precedes every argument after the
            ' first.
            If Debug.Length Then
                Debug &= ","
            End If

            ' Keep passwords out of the trace.

            Dim ArgumentParts() As String = Arguments(Index).Split("="c)

            ' Only the text before "=" is compared, so any casing of a password switch is masked.
            Select Case ArgumentParts(0).ToLower
                Case "/password", "/pw", "/selfdecryptpassword", "/sdpw", "/signingpassphrase", "/snpw"
                    Debug &= ArgumentParts(0) & "=*****"
                Case Else
                    Debug &= Arguments(Index)
            End Select

            If Arguments(Index).ToLower = "/trace" Or Arguments(Index).ToLower = "/t" Then
                TraceFlag = New TraceSwitch("TraceFlag", "", 4)

            ElseIf Arguments(Index).ToLower = "/ss" Then
                SecondStart = True

            ElseIf Arguments(Index).ToLower = "/lo" Then
                LoginOnly = True

            ElseIf Arguments(Index).ToLower = "/sn" Then
                StartNormal = True

            ElseIf Arguments(Index).ToLower = "/cli" Then
                CLIMode = True

            ElseIf Arguments(Index).ToLower = "/h" Then
                CLIMode = True

            ElseIf Arguments(Index).ToLower = "/help" Then
                CLIMode = True

            ElseIf Arguments(Index).ToLower = "/?" Then
                CLIMode = True
            End If

        Next

        ' The switch named TraceFlag takes its level from the application config when one is set
        ' there, otherwise from the default given here.
        TraceFlag = New TraceSwitch("TraceFlag", "", 4)

        ' Trace output is opened only for a nonzero level, and before the argument line is
        ' written.
        If TraceFlag.Level <> 0 Then
            Util.OpenTrace()
        End If

        Util.MyTrace(TraceLevel.Info, Debug)

    End Sub

    ' Start an existing copy of the client or the context menu handler.

    Private Sub StartExistingProcess(ByVal Arguments() As String)
        Dim Parts() As String
        Dim i As Integer
        Dim Operation As String = ""

        Dim TargetFile As String = ""
        Dim TargetDirectory As String = ""

        ' The remoting client setup comes from the context-menu extension's .config file beside
        ' the executable, not from this program's own.
        Dim ConfigFile As String = IO.Path.GetDirectoryName(MyAssembly.Location) & "\PTPContextMenuExtension.dll"

        Util.MyTrace(TraceLevel.Info, "")

        ' Parse and accumulate operation arguments.

        For i = 0 To UBound(Arguments)
            ' Splits on every "=", so only the text between the first and second "=" becomes the
            ' target.
            Parts = Arguments(i).Trim.Split("="c)

            Select Case Parts(0).ToLower

                Case "/decrypt", "/d", "/decryptptx"
                    Operation = Parts(0).Trim("/"c)
                    TargetFile = Parts(1).Trim(""""c)
                    TargetDirectory = IO.Path.GetDirectoryName(Parts(1).Trim(""""c))

                Case "/encrypt", "/e", "/encrypt-mail", "/em"
                    Operation = Parts(0).Trim("/"c)
                    TargetFile = Parts(1).Trim(""""c)
                    TargetDirectory = IO.Path.GetDirectoryName(Parts(1).Trim(""""c))

                Case "/addpl", "/addvault", "/addvault+control", "/addvault+shift", "/vault"
                    Operation = Parts(0).Trim("/"c)
                    TargetFile = Parts(1).Trim(""""c)
                    TargetDirectory = IO.Path.GetDirectoryName(Parts(1).Trim(""""c))

            End Select

        Next

        ' Start request in the existing process.

        Try
            ' Once the configuration registers the type as remote, New returns a proxy to the
            ' published object in the running instance rather than a local object.
            Runtime.Remoting.RemotingConfiguration.Configure(ConfigFile & ".config", False)
            Dim RemoteAccessObject As New RemotingProxy.RemoteAccess

            RemoteAccessObject.SetContextMenuOperation(Operation, TargetFile, TargetDirectory, True)

        Catch ex As Exception

            ' Configuration already applied in this process raises an error with "already
            ' redirected" in its message; the call is then retried with the existing setup, and
            ' any other failure is rethrown.
            If ex.Message.Contains("already redirected") Then
                ' RemotingConfiguration error.
                ' The changing of the remoting configuration failed.  Continue.

                Dim RemoteAccessObject As New RemotingProxy.RemoteAccess

                RemoteAccessObject.SetContextMenuOperation(Operation, TargetFile, TargetDirectory, True)
            Else
                Throw ex
            End If

        End Try

        End

    End Sub

    ' Define function to load signature file.

    Private Function LoadSignatureFile() As String
        Dim UserSignatureFile As String
        Dim DefaultSignatureFile As String
        Dim Signature As String = "" & _
            "The attached file is a [PRODUCTTITLE] Encryption Tool Encrypted data " & _
            "file." & vbCrLf & vbCrLf & _
            "This file was sent to you by [OWNERID]." & vbCrLf & vbCrLf & _
            "Decrypt this file with your [PRODUCTTITLE] client to confirm the " & _
            "identity ofthe sender and obtain the contents of the file." & vbCrLf & vbCrLf & _
            "You can download [PRODUCTTITLE] at [DOWNLOADURL]." & vbCrLf & vbCrLf & _
            "[PRODUCTITLE] v[VERSION]" & vbCrLf & "[COPYRIGHT]"

        UserSignatureFile = My.Settings.HomePath & IO.Path.DirectorySeparatorChar & "PTPSignature.txt"
        DefaultSignatureFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "PTPSignature.txt"

        Try

            If IO.File.Exists(UserSignatureFile) Then
                Util.MyTrace(TraceLevel.Info, UserSignatureFile)
                Signature = IO.File.ReadAllText(UserSignatureFile)

            ElseIf IO.File.Exists(DefaultSignatureFile) Then
                Util.MyTrace(TraceLevel.Info, DefaultSignatureFile)
                Signature = IO.File.ReadAllText(DefaultSignatureFile)
            End If

        Catch
        End Try

        Return Signature
    End Function

    ' Define function to load SFX signature file.

    Private Function LoadSignatureFileSfx() As String
        Dim SfxUserSignatureFile As String
        Dim SfxDefaultSignatureFile As String
        Dim Signature As String = "" & _
            "The attached file is a [PRODUCTTITLE] Encryption Tool Encrypted data " & _
            "file." & vbCrLf & vbCrLf & _
            "This file was sent to you by [OWNERID]." & vbCrLf & vbCrLf & _
            "The file is self-extracting. change the file extension to .exe then execute the" & _
            "file. The contents will be decrypted and placed in the directory you choose." & _
            vbCrLf & vbCrLf & _
            "You will need a password to decrypt the file. [OWNERID] assigned that password" & _
            "and will supply it to you." & vbCrLf & vbCrLf & _
            "[PRODUCTTITLE] is available at [DOWNLOADURL]." & vbCrLf & vbCrLf & _
            "[PRODUCTITLE] v[VERSION]" & vbCrLf & "[COPYRIGHT]"

        SfxUserSignatureFile = My.Settings.HomePath & IO.Path.DirectorySeparatorChar & "PTPSignatureSfx.txt"
        SfxDefaultSignatureFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "PTPSignatureSfx.txt"

        Try

            If IO.File.Exists(SfxUserSignatureFile) Then
                Util.MyTrace(TraceLevel.Info, SfxUserSignatureFile)
                Signature = IO.File.ReadAllText(SfxUserSignatureFile)

            ElseIf IO.File.Exists(SfxDefaultSignatureFile) Then
                Util.MyTrace(TraceLevel.Info, SfxDefaultSignatureFile)
                Signature = IO.File.ReadAllText(SfxDefaultSignatureFile)
            End If

        Catch
        End Try

        Return Signature
    End Function

    ' Define function to load plain SFX signature file.

    Private Function LoadSignatureFileSfxPlain() As String
        Dim SfxUserSignatureFile As String
        Dim SfxDefaultSignatureFile As String
        Dim Signature As String = "" & _
            "The attached file is a [PRODUCTTITLE] Encryption Tool Encrypted data " & _
            "file." & vbCrLf & vbCrLf & _
            "This file was sent to you by [OWNERID]." & vbCrLf & vbCrLf & _
            "The file is self-extracting. change the file extension to .exe then execute the" & _
            "file. The contents will be decrypted and placed in the directory you choose." & _
            vbCrLf & vbCrLf & _
            "You will need a password to decrypt the file. [OWNERID] assigned that password" & _
            "and will supply it to you." & vbCrLf & vbCrLf & _
            "[PRODUCTTITLE] is available at [DOWNLOADURL]." & vbCrLf & vbCrLf & _
            "[PRODUCTITLE] v[VERSION]" & vbCrLf & "[COPYRIGHT]"

        SfxUserSignatureFile = My.Settings.HomePath & IO.Path.DirectorySeparatorChar & "PTPSignatureSfxPlain.txt"
        SfxDefaultSignatureFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "PTPSignatureSfxPlain.txt"

        Try

            If IO.File.Exists(SfxUserSignatureFile) Then
                Util.MyTrace(TraceLevel.Info, SfxUserSignatureFile)
                Signature = IO.File.ReadAllText(SfxUserSignatureFile)

            ElseIf IO.File.Exists(SfxDefaultSignatureFile) Then
                Util.MyTrace(TraceLevel.Info, SfxDefaultSignatureFile)
                Signature = IO.File.ReadAllText(SfxDefaultSignatureFile)
            End If

        Catch
        End Try

        Return Signature
    End Function

    ' Define function to load signature key file.

    Private Function LoadSignatureKeyFile() As String
        Dim UserKeyFile As String
        Dim DefaultKeyFile As String
        Dim Signature As String = "" & _
            "The attached file is a [PRODUCTTITLE] Encryption Tool Public Key File." & vbCrLf & _
            vbCrLf & _
            "This file was sent to you by [OWNERID]." & vbCrLf & vbCrLf & _
            "Import this key file into your [PRODUCTTITLE] client to enable encrypted " & _
            "communications with [OWNERID]." & vbCrLf & vbCrLf & _
            "You can download [PRODUCTTITLE] at [DOWNLOADURL]." & vbCrLf & vbCrLf & _
            "[PRODUCTTITLE] v[VERSION]" & vbCrLf & _
            "[COPYRIGHT]"

        UserKeyFile = My.Settings.HomePath & IO.Path.DirectorySeparatorChar & "PTPSignatureKey.txt"
        DefaultKeyFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "PTPSignatureKey.txt"

        Try

            If IO.File.Exists(UserKeyFile) Then
                Util.MyTrace(TraceLevel.Info, UserKeyFile)
                Signature = IO.File.ReadAllText(UserKeyFile)

            ElseIf IO.File.Exists(DefaultKeyFile) Then
                Util.MyTrace(TraceLevel.Info, DefaultKeyFile)
                Signature = IO.File.ReadAllText(DefaultKeyFile)
            End If

        Catch
        End Try

        Return Signature
    End Function

    ' Define function to load signature Common Key file.

    Private Function LoadSignatureCommonKeyFile() As String
        Dim UserKeyFile As String
        Dim DefaultKeyFile As String
        Dim Signature As String = "" & _
            "The attached file is a [PRODUCTTITLE] Encryption Tool Common Key File." & vbCrLf & _
            vbCrLf & _
            "This file was sent to you by [OWNERID]." & vbCrLf & vbCrLf & _
            "Import this key file into your [PRODUCTTITLE] client to enable encrypted " & _
            "communications with members of the Common key group." & vbCrLf & vbCrLf & _
            "You can download [PRODUCTTITLE] at [DOWNLOADURL]." & vbCrLf & vbCrLf & _
            "[PRODUCTTITLE] v[VERSION]" & vbCrLf & _
            "[COPYRIGHT]"

        UserKeyFile = My.Settings.HomePath & IO.Path.DirectorySeparatorChar & "PTPSignatureCommonKey.txt"
        DefaultKeyFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "PTPSignatureCommonKey.txt"

        Try

            If IO.File.Exists(UserKeyFile) Then
                Util.MyTrace(TraceLevel.Info, UserKeyFile)
                Signature = IO.File.ReadAllText(UserKeyFile)

            ElseIf IO.File.Exists(DefaultKeyFile) Then
                Util.MyTrace(TraceLevel.Info, DefaultKeyFile)
                Signature = IO.File.ReadAllText(DefaultKeyFile)
            End If

        Catch
        End Try

        Return Signature
    End Function

    ' Define function to load replacement file.

    Private Function LoadReplacementFile() As String
        Dim UserPlainReplacementFile As String
        Dim DefaultPlainReplacementFile As String
        Dim UserReplacementFile As String
        Dim DefaultReplacementFile As String
        Dim Replacement As String = "" & _
            "The contents of this message have been encrypted by the [PRODUCTTITLE] " & _
            "Encryption Tool and placed in attachments." & vbCrLf & vbCrLf & _
            "[PRODUCTTITLE] may be downloaded at [DOWNLOADURL]." & vbCrLf & vbCrLf & _
            "[PRODUCTITLE] v[VERSION]" & vbCrLf & _
            "[COPYRIGHT]"

        UserReplacementFile = My.Settings.HomePath & IO.Path.DirectorySeparatorChar & "PTPReplacement.txt"
        DefaultReplacementFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "PTPReplacement.txt"

        Try

            If IO.File.Exists(UserReplacementFile) Then
                Util.MyTrace(TraceLevel.Info, UserReplacementFile)
                Replacement = IO.File.ReadAllText(UserReplacementFile)

            ElseIf IO.File.Exists(DefaultReplacementFile) Then
                Util.MyTrace(TraceLevel.Info, DefaultReplacementFile)
                Replacement = IO.File.ReadAllText(DefaultReplacementFile)
            End If

        Catch
        End Try

        UserPlainReplacementFile = My.Settings.HomePath & IO.Path.DirectorySeparatorChar & "PTPReplacementPlain.txt"
        DefaultPlainReplacementFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "PTPReplacementPlain.txt"

        Try

            If IO.File.Exists(UserPlainReplacementFile) Then
                Util.MyTrace(TraceLevel.Info, UserPlainReplacementFile)
                Replacement &= "|" & IO.File.ReadAllText(UserPlainReplacementFile)

            ElseIf IO.File.Exists(DefaultPlainReplacementFile) Then
                Util.MyTrace(TraceLevel.Info, DefaultPlainReplacementFile)
                Replacement &= "|" & IO.File.ReadAllText(DefaultPlainReplacementFile)
            End If

        Catch
        End Try

        Return Replacement
    End Function

    ' Define function to handle general context menu operations.

    Private Sub RemoteAccessObject_OnContextMenuOperation(ByVal Operation As String, ByVal TargetList As String, ByVal TargetDirectory As String, ByVal Execute As Boolean) Handles RemoteAccessObject.OnContextMenuOperation
        Dim EnableDecryptPTX As Boolean
        Dim EnableCheckLicense As Boolean

        Util.MyTrace(TraceLevel.Info, Operation & "=" & TargetList)
        Util.MyTrace(TraceLevel.Info, "dir=" & TargetDirectory)
        Util.MyTrace(TraceLevel.Info, "execute=" & Execute.ToString)

        RemoteAccessObject.LastErrorCode = 0
        InactivityCounter = 0

        Try

            ' The client may not be ready to process a request yet.
            ' If not open the signal and return an error.

            If GlobalLock.WaitOne(1, False) = False Then Exit Sub

            ' Records the working path before the target directory replaces it.
            SaveWorkingPathOutlook = WorkingPath

            If TargetDirectory.Length Then
                WorkingPath = TargetDirectory
                ' A call that comes on a remoting thread fills the file list on the window's own.
                If MainForm.InvokeRequired Then
                    MainForm.Invoke(New MethodInvoker(Sub() MainForm.DisplayWorkingDirectory(WorkingPath, False)))
                Else
                    MainForm.DisplayWorkingDirectory(WorkingPath, False)
                End If
            End If

            ' Check for remote control key operation.

            If Operation.Contains("+control") Then
                RemoteControlKey = True
                Operation = Operation.Replace("+control", "")
            Else
                RemoteControlKey = False
            End If

            ' Check for remote shift key operation.

            If Operation.Contains("+shift") Then
                RemoteShiftKey = True
                Operation = Operation.Replace("+shift", "")
            Else
                RemoteShiftKey = False
            End If

            Select Case Operation.ToLower

                ' Leaves vault view, clears the list and queues one file split into name and
                ' folder.
                Case "decrypt", "d"

                    MainForm.SwitchVault(False, "", True)
                    MainForm.ProcessingListBox.Items.Clear()
                    MainForm.AddFileToProcessingList(IO.Path.GetFileName(TargetList), IO.Path.GetDirectoryName(TargetList), False)
                    MainForm.ManageProcessingListButtons(False)

                Case "decrypt-outlook"

                    ' OutLookMode marks add-in requests; later steps minimise the window rather
                    ' than show it.
                    OutLookMode = True
                    MainForm.SwitchVault(False, "", True)
                    MainForm.ProcessingListBox.Items.Clear()
                    MainForm.AddFileToProcessingList(IO.Path.GetFileName(TargetList), IO.Path.GetDirectoryName(TargetList), False)
                    MainForm.ManageProcessingListButtons(False)

                    If WaitHandle Is Nothing Then
                        ' The add-in creates the named event; OpenExisting throws when it is
                        ' absent, and the exception reaches the remote caller.
                        WaitHandle = Threading.EventWaitHandle.OpenExisting("PTPOutLook")
                    End If

                Case "encrypt", "e", "encrypt-mail", "em", "encryptsfx", "encryptsfx-mail"

                    MainForm.SwitchVault(False, "", True)
                    MainForm.ProcessingListBox.Items.Clear()
                    ' The target list holds "|"-separated paths; files are queued, folders
                    ' recursed and paths that exist as neither are skipped. For example
                    ' "C:\a.txt|C:\docs" queues a.txt plus every file under docs.
                    Dim t() As String = TargetList.Split("|")

                    For i As Integer = 0 To t.Length - 1

                        If My.Computer.FileSystem.FileExists(t(i)) Then
                            MainForm.AddFileToProcessingList(IO.Path.GetFileName(t(i)), IO.Path.GetDirectoryName(t(i)), RemoteShiftKey)

                        ElseIf My.Computer.FileSystem.DirectoryExists(t(i)) Then
                            MainForm.RecurseFolder(My.Computer.FileSystem.GetDirectoryInfo(t(i)), RemoteShiftKey)
                        End If

                    Next

                    MainForm.ManageProcessingListButtons(False)

                Case "encrypt-outlook", "encrypt-outlook-sfx"

                    ' Same as the encrypt case, but the shift modifier is ignored and False is
                    ' always passed.
                    OutLookMode = True
                    MainForm.SwitchVault(False, "", True)
                    MainForm.ProcessingListBox.Items.Clear()
                    Dim t() As String = TargetList.Split("|")

                    For i As Integer = 0 To t.Length - 1

                        If My.Computer.FileSystem.FileExists(t(i)) Then
                            MainForm.AddFileToProcessingList(IO.Path.GetFileName(t(i)), IO.Path.GetDirectoryName(t(i)), False)

                        ElseIf My.Computer.FileSystem.DirectoryExists(t(i)) Then
                            MainForm.RecurseFolder(My.Computer.FileSystem.GetDirectoryInfo(t(i)), False)
                        End If

                    Next

                    MainForm.ManageProcessingListButtons(False)

                    If WaitHandle Is Nothing Then
                        WaitHandle = Threading.EventWaitHandle.OpenExisting("PTPOutLook")
                    End If

                Case "sign", "s", "sign-mail", "sm"

                    MainForm.SwitchVault(False, "", True)
                    MainForm.ProcessingListBox.Items.Clear()
                    Dim t() As String = TargetList.Split("|")

                    For i As Integer = 0 To t.Length - 1

                        If My.Computer.FileSystem.FileExists(t(i)) Then
                            MainForm.AddFileToProcessingList(IO.Path.GetFileName(t(i)), IO.Path.GetDirectoryName(t(i)), RemoteShiftKey)

                        ElseIf My.Computer.FileSystem.DirectoryExists(t(i)) Then
                            MainForm.RecurseFolder(My.Computer.FileSystem.GetDirectoryInfo(t(i)), RemoteShiftKey)
                        End If

                    Next

                    MainForm.ManageProcessingListButtons(False)

                Case "addpl"

                    ' Unlike the cases above, the processing list is not cleared, so these items
                    ' are added to what is already queued.
                    MainForm.SwitchVault(False, "", True)

                    Dim t() As String = TargetList.Split("|")

                    For i As Integer = 0 To t.Length - 1

                        If My.Computer.FileSystem.FileExists(t(i)) Then
                            MainForm.AddFileToProcessingList(IO.Path.GetFileName(t(i)), IO.Path.GetDirectoryName(t(i)), RemoteShiftKey)

                        ElseIf My.Computer.FileSystem.DirectoryExists(t(i)) Then
                            MainForm.RecurseFolder(My.Computer.FileSystem.GetDirectoryInfo(t(i)), RemoteShiftKey)
                        End If

                    Next

                    MainForm.ManageProcessingListButtons(False)

                ' Does nothing here beyond queueing the operation when Execute is set.
                Case "addvault"

                Case "vault"

                    ' The vault request also skips the consent prompt.
                    SkipConsentPrompt = True

                Case "setcontact"
                    Dim TargetParts() As String
                    Dim t As Contact

                    ' Expects "first|second" identifiers; the contact is looked up by the first
                    ' and then the second, and AutoContactID is cleared first so a failed match
                    ' leaves none selected.
                    TargetParts = TargetList.Split("|")

                    PTPFunctions.AutoContactID = ""
                    t = PTPFunctions.GetContact(TargetParts(0))
                    If t Is Nothing Then

                        If TargetParts.Length > 1 Then
                            t = PTPFunctions.GetContact(TargetParts(1))
                        End If

                        If t Is Nothing Then

                            ' Being logged in requires both a nonzero handle and a password;
                            ' otherwise the failure is reported as not logged in rather than as an
                            ' unmatched recipient.
                            If PTPFunctions.PTPHandle = 0 Or PTPFunctions.PTPPassword.Length = 0 Then
                                RemoteAccessObject.LastErrorMessage = "Not logged in."
                                RemoteAccessObject.LastErrorCode = 1
                            Else
                                RemoteAccessObject.LastErrorMessage = "The message Recipient could not be matched to any of your Person To Person Contacts. The message cannot be encrypted." & vbCrLf & vbCrLf & TargetParts(0) & " or " & TargetParts(1)
                                RemoteAccessObject.LastErrorCode = 1
                            End If
                        Else
                            PTPFunctions.AutoContactID = t.UserID
                        End If
                    Else
                        PTPFunctions.AutoContactID = t.UserID
                    End If

                    ' Filled in even when no contact matched, in which case Nothing is passed to
                    ' ReplaceParms.
                    RemoteAccessObject.MessageReplacment = Util.ReplaceParms(PTPReplacement, t, Nothing)

                    ' Execute here only signals the add-in; the early Return skips the window
                    ' steps below, while Finally still releases the lock.
                    If Execute Then
                        Util.SignalOutlook()
                        Return
                    End If

                Case "setsender"
                    Dim TargetParts() As String

                    TargetParts = TargetList.Split("|")

                    ' Expects "address|name".
                    SenderAddress = TargetParts(0)
                    SenderName = TargetParts(1)

                Case "keyfile-outlook"

                    MainForm.SwitchVault(False, "", True)
                    OutLookMode = True
                    PTPFunctions.AutoContactID = ""

                    If WaitHandle Is Nothing Then
                        WaitHandle = Threading.EventWaitHandle.OpenExisting("PTPOutLook")
                    End If

                Case "checklicense"

                    ' Licence checks need an open database; with a full licence only Email and Pro
                    ' editions pass, and any other licence state passes.
                    If PTPFunctions.PTPHandle = 0 Or PTPFunctions.PTPPassword.Length = 0 Then
                        RemoteAccessObject.LastErrorMessage = "Not logged in."
                        RemoteAccessObject.LastErrorCode = 1
                    Else

                        If PTPFunctions.FullLicense = 1 Then

                            If PTPFunctions.ProductOptionCode = PTPFunctions.ProductOptionCodes.EmailEdition Or PTPFunctions.ProductOptionCode = PTPFunctions.ProductOptionCodes.ProEdition Then
                                EnableCheckLicense = True
                            Else
                                RemoteAccessObject.LastErrorMessage = "Email Integration only available with Email Edition."
                                RemoteAccessObject.LastErrorCode = 1
                            End If

                        Else
                            EnableCheckLicense = True
                        End If

                    End If

                    If Execute Then
                        Util.SignalOutlook()
                        Return
                    End If

                Case "messagebox"
                    ' The target list is "icon~buttons~text"; for example "0~0~Hello" shows Hello
                    ' with no icon and an OK button, and the dialog's result is returned as an
                    ' integer in LastErrorCode.
                    Dim Parts() As String = Split(TargetList, "~")
                    Dim TypeIndex As Integer = Integer.Parse(Parts(0))
                    Dim ButtonIndex As Integer = Integer.Parse(Parts(1))

                    RemoteAccessObject.LastErrorCode = Integer.Parse(CStr(Util.xMsgBox(Parts(2), CType(TypeIndex, MessageBoxIcon), CType(ButtonIndex, MessageBoxButtons), Util.AssemblyTitle(True), 0)))

                    If Execute Then
                        Util.SignalOutlook()
                        Return
                    End If

                Case "displaymessage"
                    ' Hands the text back as an error message with code 1 so the caller displays
                    ' it.
                    RemoteAccessObject.LastErrorMessage = TargetList
                    RemoteAccessObject.LastErrorCode = 1

                    If Execute Then
                        Util.SignalOutlook()
                        Return
                    End If

                Case "decryptptx"
                    EnableDecryptPTX = True

            End Select

            ' The add-in path minimises the window; other callers get it shown through the tray
            ' icon handler. DoEvents lets that take effect before the action is queued.
            If Execute Then

                If OutLookMode = True Then
                    MainForm.WindowState = FormWindowState.Minimized
                Else
                    MainForm.NotifyIcon_Click(Nothing, Nothing)
                End If

                Application.DoEvents()

                ' The operation name, now without modifier suffixes and in lower case, plus the
                ' raw target list are left for the form to run.
                AutoAction = Operation.ToLower
                AutoActionTargetList = TargetList
                Util.MyTrace(TraceLevel.Info, "AutoAction queued")

            End If

            Util.MyTrace(TraceLevel.Info, "End " & MainForm.SavedWindowState.ToString)

        Finally
            ' In Finally so that the early Returns above also release the lock.
            GlobalLock.ReleaseMutex()
        End Try

    End Sub

    ' Define function to load the remaining number of operations.

    Private Function GetOps() As Integer
        Dim OptionCodes() As String
        Dim StartTime As Date = Now

        Try
            ' Splitting on "|" always yields at least one part; a second part is required below,
            ' and its absence throws into the catch.
            OptionCodes = Util.DecryptString(SystemRegistryKey.GetValue("ProductOptionCode", " |").ToString).Split("|"c)

            Util.MyTrace(TraceLevel.Verbose, OptionCodes(0) & "|" & OptionCodes(1))

            If Date.Compare(My.Settings.DateInstalled, Date.Parse(OptionCodes(0), System.Globalization.DateTimeFormatInfo.InvariantInfo)) = 0 Then
                Util.MyTrace(TraceLevel.Verbose, "date matched")
                Return Integer.Parse(OptionCodes(1))
            Else
                Util.MyTrace(TraceLevel.Verbose, "date not matched")
                Return 0
            End If

        Catch ex As Exception
            Util.MyTrace(TraceLevel.Verbose, ex.Message)
        End Try

        Return 0
    End Function

    ' Define function to save the remaining number of operations.

    Private Sub SaveOps(ByVal Operations As Integer)
        ' Invariant formatting matches the invariant parse in GetOps, so the stored date compares
        ' equal on the next start.
        Dim DateString As String = My.Settings.DateInstalled.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)

        Util.MyTrace(TraceLevel.Verbose, DateString & "|" & Operations.ToString)
        SystemRegistryKey.SetValue("ProductOptionCode", Util.EncryptString(DateString & "|" & Operations.ToString))
    End Sub

    ' Define function to publish or unpublish the database.

    Public Sub SetSharing()
        Util.MyTrace(TraceLevel.Info, "")

        If My.Settings.ShareContacts And SyncAccessObject Is Nothing Then
            SyncAccessObject = New SyncAccess(MainForm)
            SyncAccessObject.StartSharing()
        End If

        If My.Settings.ShareContacts = False And SyncAccessObject Is Nothing = False Then
            SyncAccessObject.StopSharing()
            SyncAccessObject = Nothing
        End If

    End Sub

    ' Define function to open vault file.

    Public Sub OpenVault(ByVal FileName As String)
        Util.MyTrace(TraceLevel.Info, FileName)

        Try
            VaultFile = New ZipFile(FileName)

        Catch ex As IO.IOException

            Try
                VaultFile = ZipFile.Create(FileName)
                MainForm.AddFileToVault("Data Vault ReadMe.txt", My.Application.Info.DirectoryPath, "", False, True)
            Catch ex1 As Exception
                Throw New ProgramException("Vault file open failed", ex1)
            End Try

        Catch ex As Exception
            Throw New ProgramException("Vault file open failed", ex)
        End Try

    End Sub

    ' Define function to close vault file.

    Public Sub CloseVault()
        ' Starts with one empty element so index 0 always exists even without a comment; Split
        ' also never returns an empty array.
        Dim VaultParameters() As String = New String() {""}

        Util.MyTrace(TraceLevel.Info, "")

        If VaultFile Is Nothing Then
            Exit Sub
        End If

        If VaultFile.IsNewArchive = False Then

            If VaultFile.ZipFileComment Is Nothing = False Then
                VaultParameters = VaultFile.ZipFileComment.Split(";"c)
            End If

            ' Verify the contents of the vault comment.

            If VaultParameters.Length <> 4 _
                    OrElse VaultParameters(0).Length = 0 _
                    OrElse VaultParameters(1) <> Util.AssemblyInfoVersion() _
                    OrElse VaultParameters(2) <> My.Computer.Name _
                    OrElse VaultParameters(3) <> PTPFunctions.OwnerContact.UserID Then

                ' SetComment needs an open update, which may already be in progress from files
                ' added to the vault.
                If VaultFile.IsUpdating = False Then
                    VaultFile.BeginUpdate()
                End If

                If VaultParameters(0).Length = 0 Then
                    VaultParameters(0) = Util.AssemblyInfoVersion()
                End If

                VaultFile.SetComment(VaultParameters(0) & ";" & Util.AssemblyInfoVersion() & ";" & My.Computer.Name & ";" & PTPFunctions.OwnerContact.UserID)
            End If

        End If

        ' Commits the comment and any added or removed entries in one write.
        If VaultFile.IsUpdating Then
            MainForm.DisplayStatus("Updating Vault...", "working")
            VaultFile.CommitUpdate()
        End If

        VaultFile.Close()
        VaultFile = Nothing

    End Sub

    ' Define function to execute commmand line interface requests.

    Public Sub ExecuteCLIRequest()
        Dim SourceFileName As String = ""
        Dim SourceFilePath As String = ""
        Dim StartTime As Date = Now
        Dim FileList() As String
        Dim Options As IO.SearchOption = IO.SearchOption.TopDirectoryOnly

        Util.MyTrace(TraceLevel.Info, AutoAction & "," & AutoActionTargetList)

        ' CLI runs never prompt for consent and always decrypt to the working directory.
        SkipConsentPrompt = True
        DecryptToWD = True

        Select Case AutoAction.ToLower

            Case "keyfile", "kf", "keyfile-mail", "kfm"

            Case "encryptsfd", "encryptsfd-mail", "esfdm", "esfd"

                If PTPFunctions.SelfDecryptPassword.Length = 0 Then
                    Throw New ProgramException("Self-Decrypt Password missing.")
                End If

                SourceFileName = IO.Path.GetFileName(PTPFunctions.AutoActionTargetList)
                SourceFilePath = IO.Path.GetDirectoryName(PTPFunctions.AutoActionTargetList)

            ' An empty action, meaning no command was given, also prints help.
            Case "help", "h", "?", ""
                DisplayCLIHelp()
                Exit Sub

            Case Else

                SourceFileName = IO.Path.GetFileName(PTPFunctions.AutoActionTargetList)
                SourceFilePath = IO.Path.GetDirectoryName(PTPFunctions.AutoActionTargetList)
        End Select

        ' No folder in the target means the current directory; no file name means all files.
        If SourceFilePath.Length = 0 Then
            SourceFilePath = IO.Directory.GetCurrentDirectory()
        End If

        SourceFilePath = IO.Path.GetFullPath(SourceFilePath)

        ' Output goes to the source folder unless a working directory was given explicitly.
        If PTPFunctions.WorkingPathParameter = False Then
            PTPFunctions.WorkingPath = SourceFilePath
        End If

        If SourceFileName.Length = 0 Then
            SourceFileName = "*.*"
        End If

        If PTPFunctions.PTPPassword.Length = 0 Then
            Throw New ProgramException("Password missing.")
        End If

        ' Recursion applies to every GetFiles call below.
        If PTPFunctions.CLIRecurse Then Options = IO.SearchOption.AllDirectories

        Console.WriteLine("Opening database..." & vbCrLf)

        ' Open the database.

        Select Case AutoAction.ToLower

            Case "keyfile", "kf", "keyfile-mail", "kfm"
                PTPFunctions.OpenDataBase(PTPFunctions.PTPPassword)
                MainForm.ChangeCaption("xxx")

                ' The key file is made for the named contact, or for the owner when none was
                ' given.
                If PTPFunctions.AutoContactID.Length Then
                    PTPFunctions.CurrentContact = PTPFunctions.GetContact(PTPFunctions.AutoContactID)
                Else
                    PTPFunctions.CurrentContact = PTPFunctions.OwnerContact
                End If

                If PTPFunctions.AutoAction.ToLower = "keyfile-mail" Or PTPFunctions.AutoAction.ToLower = "kfm" Then
                    MainForm.FileMenuKeyFileSend_Click(MainForm.ToolStripKeyFileMail, Nothing)
                Else
                    MainForm.ToolStripKeyFile_Click(MainForm.ToolStripKeyFile, Nothing)
                End If

            Case "sign", "sign-mail", "s", "sm"
                PTPFunctions.OpenDataBase(PTPFunctions.PTPPassword)
                MainForm.ChangeCaption("xxx")

                FileList = System.IO.Directory.GetFiles(SourceFilePath, SourceFileName, Options)

                For Each SourceFileName In FileList
                    MainForm.AddFileToProcessingList(IO.Path.GetFileName(SourceFileName), IO.Path.GetDirectoryName(SourceFileName), False)
                Next

                MainForm.ManageProcessingListButtons(False)

                If MainForm.ProcessingListBox.Items.Count = 0 Then Exit Sub

                ' Perform the signature operation.

                If PTPFunctions.AutoContactID.Length Then
                    PTPFunctions.CurrentContact = PTPFunctions.GetContact(PTPFunctions.AutoContactID)
                Else
                    PTPFunctions.CurrentContact = PTPFunctions.OwnerContact
                End If

                If PTPFunctions.AutoAction.ToLower = "sign-mail" Or PTPFunctions.AutoAction.ToLower = "sm" Then
                    MainForm.ToolStripSign_Click(MainForm.ToolStripSignMail, Nothing)
                Else
                    MainForm.ToolStripSign_Click(MainForm.ToolStripSign, Nothing)
                End If

            Case "encrypt", "encrypt-mail", "e", "em", "encryptsfd", "encryptsfd-mail", "esfdm", "esfd"
                PTPFunctions.OpenDataBase(PTPFunctions.PTPPassword)
                MainForm.ChangeCaption("xxx")

                FileList = System.IO.Directory.GetFiles(SourceFilePath, SourceFileName, Options)

                For Each SourceFileName In FileList

                    ' Excluded files are dropped before queueing; source deletion applies to the
                    ' rest when requested.
                    If FileExcluded(SourceFileName) = False Then
                        MainForm.AddFileToProcessingList(IO.Path.GetFileName(SourceFileName), IO.Path.GetDirectoryName(SourceFileName), PTPFunctions.CLIDeleteSource)
                    End If

                Next

                MainForm.ManageProcessingListButtons(False)

                If MainForm.ProcessingListBox.Items.Count = 0 Then Exit Sub

                If PTPFunctions.AutoContactID.Length Then
                    PTPFunctions.CurrentContact = PTPFunctions.GetContact(PTPFunctions.AutoContactID)
                Else
                    PTPFunctions.CurrentContact = PTPFunctions.OwnerContact
                End If

                ' Perform the encrypt operations.

                If PTPFunctions.AutoAction.ToLower = "encryptsfd" Or PTPFunctions.AutoAction.ToLower = "esfd" Then
                    MainForm.ToolStripEncrypt_Click(MainForm.ToolStripEncryptSfx, Nothing)
                ElseIf PTPFunctions.AutoAction.ToLower = "encryptsfd-mail" Or PTPFunctions.AutoAction.ToLower = "esfdm" Then
                    MainForm.ToolStripEncrypt_Click(MainForm.ToolStripEncryptSfxMail, Nothing)
                ElseIf PTPFunctions.AutoAction.ToLower = "encrypt-mail" Or PTPFunctions.AutoAction.ToLower = "em" Then
                    MainForm.ToolStripEncrypt_Click(MainForm.ToolStripEncryptMail, Nothing)
                Else
                    MainForm.ToolStripEncrypt_Click(MainForm.ToolStripEncrypt, Nothing)
                End If

            Case "decrypt", "d"
                PTPFunctions.OpenDataBase(PTPFunctions.PTPPassword)
                MainForm.ChangeCaption("xxx")
                ' Decrypt queues exactly one file, taken as given rather than expanded as a
                ' pattern.
                MainForm.AddFileToProcessingList(SourceFileName, SourceFilePath, False)
                MainForm.ManageProcessingListButtons(False)

                If MainForm.ProcessingListBox.Items.Count = 0 Then Exit Sub

                MainForm.ToolStripDecrypt_Click(Nothing, Nothing)

            Case "list", "l"
                PTPFunctions.OpenDataBase(PTPFunctions.PTPPassword)
                MainForm.ListPTPZ(SourceFilePath, SourceFileName)

            Case Else
                Throw New ProgramException("Invalid CLI command: " & PTPFunctions.AutoAction & ".")
        End Select

        MainForm.DisplayStatus("Elapsed time" & Util.FormatElapsedTime(StartTime, Now), "")
        PTPFunctions.CloseDataBase()

    End Sub

    ''' <summary>
    ''' Matches the full path against the exclude pattern with Like, which Option Compare Text makes
    ''' case-insensitive; for example "*.tmp" excludes "C:\a\b.TMP". An empty filter excludes
    ''' nothing.
    ''' </summary>
    Private Function FileExcluded(ByVal FileName As String) As Boolean

        If PTPFunctions.CLIExcludeFilter.Length Then

            If FileName Like PTPFunctions.CLIExcludeFilter Then
                Return True
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Prints the command and option summary to the console.
    ''' </summary>
    Private Sub DisplayCLIHelp()
        Util.MyTrace(TraceLevel.Info, "")
        Console.WriteLine("Command Line Inteface help:")
        Console.WriteLine(vbCrLf & "veldavik.exe /cli command {options}")
        Console.WriteLine(vbCrLf & "Commands:")
        Console.WriteLine("/keyfile (/kf)")
        Console.WriteLine("      Generate your Public Key File in the working directory.")

        Console.WriteLine(vbCrLf & "/keyfile-mail (/kfm)")
        Console.WriteLine("      Generate your Public Key File and attach to an email.")

        Console.WriteLine(vbCrLf & "/sign=sourcepath (/s=sourcepath)")
        Console.WriteLine("      Sign the selected file(s).")

        Console.WriteLine(vbCrLf & "/sign-mail=sourcepath (/sm=sourcepath)")
        Console.WriteLine("      Sign the selected file(s) and attach to an email.")

        Console.WriteLine(vbCrLf & "/decrypt=path (/d=path)")
        Console.WriteLine("      Decrypt the selected container file to the working directory.")

        Console.WriteLine(vbCrLf & "/encrypt=sourcepath (/e=sourcepath)")
        Console.WriteLine("      Encrypt the selected file(s) into a container file in working directory.")

        Console.WriteLine(vbCrLf & "/encrypt-mail=sourcepath (/em=sourcepath)")
        Console.WriteLine("      Encrypt the selected file(s) into a container file and attach to an email.")

        Console.WriteLine(vbCrLf & "/encryptsfd=path (/esfd=path)")
        Console.WriteLine("      Encrypt the selected file(s) into a self-decrypting file in the working directory.")

        Console.WriteLine(vbCrLf & "/encryptsfd-mail=path (/esfdm=path)")
        Console.WriteLine("      Encrypt the selected file(s) into a self-decrypting file and attach to an email.")

        Console.WriteLine(vbCrLf & "/list=path (/l=path)")
        Console.WriteLine("      List the contents of a .ptpz container file.")

        Console.WriteLine(vbCrLf & "/help (/h, /?)")
        Console.WriteLine("      Display this help text.")

        Console.WriteLine(vbCrLf & "Options:")
        Console.WriteLine("/password=value (/pw=value)")
        Console.WriteLine("      Specify database password (required).")

        Console.WriteLine("/workingdir=path (/wd=path)")
        Console.WriteLine("      Specify target directory for output. Defaults to source directory.")

        Console.WriteLine("/contact=name (/con=name)")
        Console.WriteLine("      Specify target contact for encryption. Defaults to you.")

        Console.WriteLine("/selfdecryptpassword=value (/sdpw=value)")
        Console.WriteLine("      Specify required password for self-decrypting files.")

        Console.WriteLine("/signingpassphrase=value (/snpw=value)")
        Console.WriteLine("      Specify optional passphrase for signed files.")

        Console.WriteLine("/encryptmethod=CypherMax|AES|TDEA (/emeth=CypherMax|AES|TDEA)")
        Console.WriteLine("      Specify encryption algorithm. Defaults to CypherMax.")

        Console.WriteLine("/targetfile=name (/tf=name)")
        Console.WriteLine("      Specify target container file name (no path or extension) for encryption.")

        Console.WriteLine("/deletesource (/ds)")
        Console.WriteLine("      Delete source file(s) after encryption.")

        Console.WriteLine("/update (/u)")
        Console.WriteLine("      Update files in existing .ptpz container file during encryption.")

        Console.WriteLine("/recurse (/rec)")
        Console.WriteLine("      Recurse subdirectories in the source path.")

        Console.WriteLine("/restore (/res)")
        Console.WriteLine("      Decrypt files to their original location on disk.")

        Console.WriteLine("/overwrite (/ow)")
        Console.WriteLine("      Overwrite target file when encrypting.")

        Console.WriteLine("/select=pattern (/sel=pattern)")
        Console.WriteLine("      When decrypting from container (.ptpz), select file(s) to decrypt with pattern.")

        Console.WriteLine("/exclude=pattern (/ex=pattern)")
        Console.WriteLine("      When encrypting or signing, select file(s) to exclude with pattern.")

        Console.WriteLine("/format=n (/f=n)")
        Console.WriteLine("      When listing container file, sets listing format.")
        Console.WriteLine("      0 = file path then file name (default)")
        Console.WriteLine("      1 = file name then file path")

        Console.WriteLine("/close (/c)")
        Console.WriteLine("      Automatically close console window when done (Windows 2000).")

        Console.WriteLine()
        Console.WriteLine("Value right of equal sign must be enclosed in double quotes if it contains embedded spaces.")
        Console.WriteLine("Source paths may contain wild cards for multiple file operations.")

    End Sub

End Module
