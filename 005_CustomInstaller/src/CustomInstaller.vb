' Runs as an installer class that Windows Installer custom actions drive through
' System.Configuration.Install, carrying data between phases in the saved-state dictionary.
' Install requires the Admin parameter, registers the event source, copies the custom action
' parameters into the saved state and uses the product's HKLM key to decide between install,
' update and repair. Commit and the Committed event then let Users read the saved-state file,
' write the product's registry values, link a Click-To-Run registry tree when one is found and
' keep a copy of the package. Uninstall asks whether to keep data; only on a confirmed complete
' removal does it delete per-user folders, registry keys and installed files, and every path also
' unregisters the event source. Tracing goes to the log file named by the MsiLogFile parameter,
' which MyTrace opens on first use. Option Compare Text makes the = and <> string comparisons here
' ignore case.
Option Compare Text

Imports System.IO
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Reflection
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Threading

''' <summary>
''' RunInstaller(True) marks the class so that installer hosts create it and call its Install,
''' Commit, Rollback and Uninstall overrides, passing parameters through Context.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class CustomInstaller
    Inherits System.Configuration.Install.Installer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

#Region "Windows Function Decalarations"

    ''' <summary>
    ''' Returns the current-process pseudo-handle, which is passed to IsWow64Process.
    ''' </summary>
    Private Declare Function GetCurrentProcess Lib "kernel32.dll" () As Integer

    ''' <summary>
    ''' Bound to the ANSI entry point by its alias and used only by DoesWin32MethodExist.
    ''' </summary>
    Private Declare Function GetModuleHandle Lib "kernel32" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As Integer

    Private Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As Integer, ByVal lpProcName As String) As Integer

    ''' <summary>
    ''' Writes a nonzero flag into lpWow64Process when a 32-bit process runs on 64-bit Windows, and
    ''' returns nonzero on success.
    ''' </summary>
    Private Declare Function IsWow64Process Lib "kernel32" (ByVal dwProcessId As Integer, ByRef lpWow64Process As Integer) As Integer

    ''' <summary>
    ''' Auto selects the Unicode entry point on NT Windows. It returns 0 on success or a Win32 error
    ''' code, and writes the opened handle into phkResult.
    ''' </summary>
    Private Declare Auto Function RegOpenKeyEx Lib "advapi32.dll" (ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer

#End Region

#Region "Enums"

    ''' <summary>
    ''' These are the Windows KEY_READ and KEY_WRITE access masks, which OpenSubKey combines with a
    ''' RegWow64Options flag.
    ''' </summary>
    Private Enum RegRights
        ReadKey = &H20019
        WriteKey = &H20006
    End Enum

#End Region

    ''' <summary>
    ''' The executing assembly is this installer DLL. Its title, product and company attributes name
    ''' the registry key, event source, process and folders used throughout.
    ''' </summary>
    Public MyAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
    ''' <summary>
    ''' Starts on. MyTrace turns it off for the rest of the instance when no MsiLogFile path is
    ''' given, which silences every call gated on it.
    ''' </summary>
    Private Trace As Boolean = True
    ''' <summary>
    ''' Set from the InstallTraceMsgBox value of an earlier installation. When it is on, MyTrace
    ''' also shows each message in a message box.
    ''' </summary>
    Private TraceMsgBox As Boolean = False
    ''' <summary>
    ''' Opened by the first MyTrace call and closed in Dispose.
    ''' </summary>
    Private TraceFile As FileStream
    Private TraceFilePath As String = ""

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Closing the trace file here releases the log file that MyTrace opened for append. The
        ' Finally makes sure the base Installer is disposed even if a close throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing AndAlso TraceFile IsNot Nothing Then
                TraceFile.Close()
                TraceFile = Nothing
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Reads settings left by an earlier installation under
    ''' HKLM\SOFTWARE\&lt;company&gt;\&lt;product&gt;. On a first install the key is missing and
    ''' TraceMsgBox stays False.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim RegKey As RegistryKey

        RegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct(), False)
        If RegKey IsNot Nothing Then
            ' When the value is absent, the default 0 converts to False.
            TraceMsgBox = CBool(RegKey.GetValue("InstallTraceMsgBox", 0))
            RegKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs first of the phases. Everything it adds to stateSaver is persisted by the base class
    ''' and comes back as savedState in Commit, Committed and Uninstall.
    ''' </summary>
    Public Overrides Sub Install(stateSaver As System.Collections.IDictionary)
        'this is not the right event to do uninstall of OpenDoor since it occurs after install is complete
        Dim MyIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim ProductCode As String = Nothing
        Dim PreviousInstallation As Boolean = False
        Dim RegKey As RegistryKey
        Dim ECSData As EventSourceCreationData = Nothing
        Dim OEAddInInstalled As Boolean
        Dim parmname As String
        ' Captured only so that the culture name and user-override flag can be traced.
        Dim SavedCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

        If Trace Then
            MyTrace("Install: " & MyAssembly.FullName & vbCrLf & MyAssembly.Location)
        End If

        ' The base Install runs first, so child installers run before the custom checks below.
        MyBase.Install(stateSaver)

        If Trace Then
            ' Context.Parameters holds the custom action data passed by the package. Each ToString
            ' here expects the named parameter to be present.
            MyTrace("Windows Identity=" & MyIdentity.Name & vbCrLf & _
                "LogonUser=" & _
                Context.Parameters("User").ToString & " (adminflag=" & _
                Context.Parameters("Admin").ToString & ")" & vbCrLf & _
                "CurrentCulture=" & SavedCulture.Name & " UserOverride=" & _
                SavedCulture.UseUserOverride.ToString)
        End If

        ' Admin is compared as text, so only the exact string "1" passes. Any other value,
        ' including an empty one, stops the install before the event source or saved state is
        ' touched.
        If Context.Parameters("Admin").ToString <> "1" Then
            Throw New InstallException("You are not an Administrator, Installation cannot continue.")
        End If

        Try
            ' If the source already exists from an earlier installation, its message file is not
            ' registered again.
            PreviousInstallation = EventLog.SourceExists(AssemblyProduct())
            If Not PreviousInstallation Then
                ECSData = New EventSourceCreationData(AssemblyProduct(), "Application")
                ' TargetDir is concatenated directly, so it must end in a backslash. The same DLL
                ' serves as both message and category file, and WriteToEventLog logs under
                ' category 5, which is within CategoryCount.
                ECSData.MessageResourceFile = Context.Parameters("TargetDir").ToString & "EventLogMsgs.dll"
                ECSData.CategoryCount = 5
                ECSData.CategoryResourceFile = Context.Parameters("TargetDir").ToString & "EventLogMsgs.dll"
                EventLog.CreateEventSource(ECSData)
            End If

            If Trace Then
                For Each parmname In Context.Parameters.Keys
                    MyTrace("Install-parm: " & parmname & "=" & NullString(Context.Parameters(parmname).ToString))
                Next
            End If

            ' Later phases read these keys back: Commit, Committed and Uninstall read TargetDir,
            ' and Committed also reads Source, Database, AllUsers, ProductCode, ProductVersion,
            ' User and Outlook2007. Dictionary Add throws if a key is already present.
            stateSaver.Add("Source", Context.Parameters("Source").ToString)
            stateSaver.Add("Database", Context.Parameters("Database").ToString)
            stateSaver.Add("TargetDir", Context.Parameters("TargetDir").ToString)
            stateSaver.Add("RestartExplorer", Context.Parameters("RestartExplorer").ToString)
            stateSaver.Add("Launch", Context.Parameters("Launch").ToString)
            stateSaver.Add("ReadMe", Context.Parameters("ReadMe").ToString)
            stateSaver.Add("Tutorial", Context.Parameters("Tutorial").ToString)
            stateSaver.Add("OutlookExpress", Context.Parameters("OutlookExpress").ToString)
            stateSaver.Add("Outlook2007", Context.Parameters("Outlook2007").ToString)
            stateSaver.Add("AllUsers", Context.Parameters("AllUsers").ToString)
            stateSaver.Add("ProductCode", Context.Parameters("ProductCode").ToString)
            stateSaver.Add("ProductVersion", Context.Parameters("ProductVersion").ToString)
            stateSaver.Add("User", Context.Parameters("User").ToString)
            stateSaver.Add("Admin", Context.Parameters("Admin").ToString)

            If Trace Then
                MyTrace("after state save")
            End If

            ' The product key exists only after an earlier Committed handler has created it, so
            ' its presence separates a first install from an update or repair.
            RegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct(), False)
            If RegKey IsNot Nothing Then
                If Trace Then
                    MyTrace("regkey found")
                End If
                ' The flag is removed later in Committed. A user who cancels at this prompt stops
                ' the install before InstallerMode is saved.
                OEAddInInstalled = CBool(RegKey.GetValue("OEAddInInstalled", False))
                If Trace Then
                    MyTrace("OEAddInInstalled=" & OEAddInInstalled.ToString)
                End If
                If OEAddInInstalled Then
                    Dim result As MsgBoxResult = MsgBox("The Outlook Express Add-in is not longer supported. This udpate will remove it. " & _
                        "Please confirm.", _
                        MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, AssemblyTitle(True))
                    ' The Catch below wraps this exception, so the host sees the Install failure
                    ' with this message as the inner exception.
                    If result = MsgBoxResult.Cancel Then
                        RegKey.Close()
                        Throw New InstallException(vbCrLf & vbCrLf & _
                            "Install cancelled by user." & vbCrLf & vbCrLf & _
                            "Uninstall will be stopped and " & AssemblyTitle(True) & " will remain installed.")
                    End If
                End If

                ' Under Option Compare Text the <> below ignores case, so a stored code ABC and a
                ' passed code abc count as the same and give repair. A different code gives
                ' update, and so does a key without a ProductCode value.
                ProductCode = CStr(RegKey.GetValue("ProductCode"))
                If ProductCode IsNot Nothing Then
                    'if the new and old product codes do not match then assume its an update
                    'new to old same then its a repair
                    If ProductCode <> Context.Parameters("ProductCode").ToString Then
                        stateSaver.Add("InstallerMode", "update")
                    Else
                        stateSaver.Add("InstallerMode", "repair")
                    End If
                Else
                    stateSaver.Add("InstallerMode", "update")
                End If
                RegKey.Close()
            Else
                'no product found in registry, so it is an install
                If Trace Then
                    MyTrace("regkey not found")
                End If
                stateSaver.Add("InstallerMode", "install")
            End If

            If Trace Then
                MyTrace("InstallerMode=" & stateSaver("InstallerMode").ToString)
            End If
        Catch ex As Exception
            ' The exception is logged before being rethrown, so the full stack trace reaches the
            ' Application log while the host shows only the wrapped message.
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)

            Throw New InstallException("Custom Installer(Install). Installation cannot continue.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds nothing to the base behaviour, so the event source registered by Install is not removed
    ''' here.
    ''' </summary>
    Public Overrides Sub Rollback(savedState As IDictionary)
        If Trace Then
            MyTrace("Rollback")
        End If

        MyBase.Rollback(savedState)
    End Sub

    ''' <summary>
    ''' The UpgradeCode parameter controls the prompts. When it is empty, the keep-database question
    ''' is asked, and a No there leads to a second confirmation after the base uninstall.
    ''' </summary>
    Public Overrides Sub Uninstall(savedState As IDictionary)
        ' If neither prompt runs, it keeps its default 0, which matches none of the MsgBoxResult
        ' answers checked below.
        Dim MyResult As MsgBoxResult
        Dim ParmName As String
        Dim RootTargetDir As DirectoryInfo
        Dim File As FileInfo

        If Trace Then
            MyTrace("Uninstall: " & MyAssembly.FullName)
        End If

        If Trace Then
            For Each ParmName In Context.Parameters.Keys
                MyTrace("Uninstall-parm: " & ParmName & "=" & NullString(Context.Parameters(ParmName).ToString))
            Next
            If savedState Is Nothing Then
                MyTrace("savedState is nothing")
            Else
                For Each ParmName In savedState.Keys
                    MyTrace("Uninstall-state: " & ParmName & "=" & NullString(savedState(ParmName).ToString))
                Next
            End If
        End If

        ' ToString expects the parameter to be present. An empty value is the case that asks the
        ' user about the database.
        Dim justUpgrading As String = NullString(Context.Parameters("UpgradeCode").ToString)
        If Trace Then
            MyTrace("UpgradeCode=" & justUpgrading)
        End If

        'do not allow uninstall to run when application is active
        'this prevents access violation
        While Process.GetProcessesByName(AssemblyProduct).Length() > 0
            ' OkCancel (1) plus YesNo (4) gives style 5, which shows Retry and Cancel buttons. Any
            ' answer but Cancel loops and checks the process list again, using the product
            ' attribute as the process name.
            MyResult = MsgBox(AssemblyTitle(True) & " is running. You must close " & AssemblyTitle(True) & " before Uninstall can continue.", _
                              MsgBoxStyle.OkCancel + MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, AssemblyTitle(True))
            If MyResult = MsgBoxResult.Cancel Then
                Throw New InstallException(vbCrLf & vbCrLf & _
                    "Uninstall cancelled by user." & vbCrLf & vbCrLf & _
                    "Uninstall will be stopped and " & AssemblyTitle(True) & " will remain installed.")
            End If
        End While

        ' A Yes here only adds a trace line. A No leads to the second confirmation after the base
        ' uninstall, and Cancel aborts before anything is removed.
        If justUpgrading.Length = 0 Then
            MyResult = MsgBox("Keep your Database?" & vbCrLf & vbCrLf & _
                              "Click YES if you are updating and wish to keep your Database." & vbCrLf & vbCrLf & _
                              "Click NO to completely remove " & AssemblyTitle(True) & " from your system." & vbCrLf & vbCrLf & _
                              "Click Cancel to stop this Uninstall.", _
                              MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, AssemblyTitle(True))
            If MyResult = MsgBoxResult.Yes Then
                If Trace Then
                    MyTrace("Keep database requested")
                End If
            End If
            If MyResult = MsgBoxResult.Cancel Then
                Throw New InstallException(vbCrLf & vbCrLf & _
                    "Uninstall cancelled by user." & vbCrLf & vbCrLf & _
                    "Uninstall will be stopped and " & AssemblyTitle(True) & " will remain installed.")
            End If
        End If

        ' The base uninstall runs before the cleanup below, so an exception from it leaves files,
        ' keys and the event source in place.
        MyBase.Uninstall(savedState)

        ' The Object value is converted to String implicitly, and TargetDir keeps the trailing
        ' backslash it had when Install saved it.
        Dim targetdir As String = savedState("TargetDir")
        Try
            ' Only No and then Yes at the confirmation take the complete uninstall, which returns.
            ' Every other answer (Yes, an upgrade, a value left by the running-process prompt, or
            ' No at the confirmation) goes on below the If, which removes only the event source and
            ' its message DLL, so files and registry keys remain.
            If MyResult = MsgBoxResult.No Then
                If MsgBox("Click YES to confirm complete removal of " & AssemblyTitle(True) & " from your system." & vbCrLf & vbCrLf & _
                    "Click NO to keep your Database.", _
                    MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, AssemblyTitle(True)) = MsgBoxResult.Yes Then
                    'to implement a complete uninstall
                    If Trace Then
                        MyTrace("Complete uninstall requested")
                    End If

                    Dim rootLocalAppDataDir As DirectoryInfo
                    ' A path such as C:\Users\name\AppData\Local\Company\Product\1.0 gives
                    ' C:\Users\, so the three searches walk the profile folders below it. The
                    ' product search runs first so that the non-recursive company searches can
                    ' then remove company folders that are now empty.
                    rootLocalAppDataDir = My.Computer.FileSystem.GetDirectoryInfo(PathSplitter(Application.LocalUserAppDataPath, 2))
                    SearchAndDeleteDirectories(rootLocalAppDataDir, AssemblyProduct, True)
                    ' The delete here is not recursive, so a company folder that still has content
                    ' throws. The error ends the scan at that level and is logged as a warning.
                    SearchAndDeleteDirectories(rootLocalAppDataDir, AssemblyCompany, False)
                    ' The same search repeated for the company name with spaces replaced by
                    ' underscores, the second folder spelling that SearchAndDeleteDirectories also
                    ' accepts.
                    SearchAndDeleteDirectories(rootLocalAppDataDir, AssemblyCompany.Replace(" ", "_"), False)

                    Dim RegKey As RegistryKey

                    ' The key is opened only to test that it exists, because DeleteSubKeyTree
                    ' throws when the subtree is missing. Only the product's own subtree is
                    ' removed.
                    RegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct(), False)
                    If RegKey IsNot Nothing Then
                        RegKey.Close()
                        My.Computer.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
                    End If

                    RegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany(), False)
                    'only remove the company key if it has no subkeys, in a publisher situation there may be other applications in the compnay's registry
                    If RegKey IsNot Nothing AndAlso RegKey.SubKeyCount = 0 Then
                        RegKey.Close()
                        My.Computer.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany())
                    ElseIf RegKey IsNot Nothing Then
                        RegKey.Close()
                    End If

                    ' The same two-step removal repeated in the uninstalling user's HKCU hive.
                    ' Other users' hives are not opened.
                    RegKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct(), False)
                    If RegKey IsNot Nothing Then
                        RegKey.Close()
                        My.Computer.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
                    End If

                    RegKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & AssemblyCompany(), False)
                    'only remove the company key if it has no subkeys, in a publisher situation there may be other applications in the compnay's registry
                    If RegKey IsNot Nothing AndAlso RegKey.SubKeyCount = 0 Then
                        RegKey.Close()
                        My.Computer.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany())
                    ElseIf RegKey IsNot Nothing Then
                        RegKey.Close()
                    End If

                    ' This call must come before the file loop, because RegistrySymLink.exe is in
                    ' TargetDir and the loop deletes it. Its exit code is only traced, but if it
                    ' fails to start, the outer Catch skips the rest of the removal.
                    DeleteClickToRunKey(savedState)

                    RootTargetDir = My.Computer.FileSystem.GetDirectoryInfo(targetdir)
                    Try
                        ' Only top-level files are deleted, so subfolders of TargetDir stay. Each
                        ' file has its own Try, so one locked file does not stop the rest.
                        For Each File In RootTargetDir.GetFiles("*.*")
                            'The assembly custominstaller.dll is locked within this instance of MSI for the duration of the install
                            'so we will skip it to avoid an access exception
                            'if the install is doing an upgrade, this assembly will be replaced via the Commit of a repair
                            Try
                                If Not File.Name.Equals("custominstaller.dll", StringComparison.OrdinalIgnoreCase) Then
                                    File.Delete()
                                End If
                            Catch ex As Exception
                                WriteToEventLog(ex.ToString, EventLogEntryType.Error)
                            End Try
                        Next
                    Catch ex As Exception
                        WriteToEventLog(ex.ToString, EventLogEntryType.Error)
                    End Try
                    ' The file loop above usually has already removed EventLogMsgs.dll, so the
                    ' next loop often finds nothing. The source is unregistered here because the
                    ' Return skips the shared tail.
                    EventLog.DeleteEventSource(AssemblyProduct)
                    RootTargetDir = My.Computer.FileSystem.GetDirectoryInfo(targetdir)
                    For Each File In RootTargetDir.GetFiles("EventLogMsgs.dll")
                        File.Delete()
                    Next
                    Return
                End If
            End If
            ' Shared tail for every other answer: it unregisters the event source that Install
            ' created and deletes its message DLL.
            EventLog.DeleteEventSource(AssemblyProduct)
            RootTargetDir = My.Computer.FileSystem.GetDirectoryInfo(targetdir)
            For Each File In RootTargetDir.GetFiles("EventLogMsgs.dll")
                File.Delete()
            Next
        Catch ex As Exception
            ' Cleanup failures are logged and not rethrown, so Uninstall returns normally.
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    'to delete company or product directory with minimum number of attempts
    'wildcards can be thrown off by other characters in the name that are still "acceptible" to the OS
    '(e.g. trailing space of an apparently empty name)
    'this recursive function calls itself to follow the directory tree down to the deepest directory first
    Private Sub SearchAndDeleteDirectories(Directory As DirectoryInfo, Optional DeleteName As String = "", Optional Recurse As Boolean = False)
        Dim SubDirectory As DirectoryInfo

        'need to recursively delete files before deleting a directory
        Try
            ' The Catch blocks sit outside the loop, so an error at one level skips the remaining
            ' siblings there. Errors in a nested call are handled inside that call, and the parent
            ' loop goes on. Access, long-path and missing-folder errors are ignored silently; any
            ' other error is logged as a warning.
            For Each SubDirectory In Directory.GetDirectories()
                ' This is a prefix match with String.StartsWith, which is case-sensitive whatever
                ' Option Compare says. An empty DeleteName matches every subdirectory. A folder
                ' deleted with its contents matches only inside the company's or the temp folder,
                ' where the application keeps its data, settings and temporary files.
                If SubDirectory.Name.StartsWith(DeleteName) AndAlso (Not Recurse OrElse Directory.Name = AssemblyCompany OrElse Directory.Name = AssemblyCompany.Replace(" ", "_") OrElse Directory.Name = "Temp") Then
                    ' A True Recurse deletes the folder with its contents. The plain Delete
                    ' removes only an empty folder and throws otherwise.
                    If Recurse Then
                        SubDirectory.Delete(True)
                    Else
                        SubDirectory.Delete()
                    End If
                Else
                    SearchAndDeleteDirectories(SubDirectory, DeleteName, Recurse)
                End If
            Next
        Catch ex As UnauthorizedAccessException

        Catch ex As PathTooLongException

        Catch ex As DirectoryNotFoundException

        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Warning)
        End Try
    End Sub

    Private Sub CustomInstaller_AfterInstall(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall

    End Sub

    Private Sub CustomInstaller_BeforeInstall(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeInstall

    End Sub

    ''' <summary>
    ''' Runs after Install has succeeded, with the state that Install saved. When message-box
    ''' tracing is on, the user can cancel before the base commit, which throws out of Commit.
    ''' </summary>
    Public Overrides Sub Commit(savedState As IDictionary)
        ' The Builtin Users group is resolved by its well-known SID, so the rule does not depend
        ' on the group's localized name.
        Dim BuiltinUsersSid As New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

        If Trace Then
            MyTrace("Commit")
            If TraceMsgBox Then
                If MsgBox("Commit(" & MyAssembly.GetName.Name & ")", MsgBoxStyle.OkCancel, AssemblyTitle(True)) = MsgBoxResult.Cancel Then
                    Throw New InstallException("Install Cancelled.")
                End If
            End If
        End If

        MyBase.Commit(savedState)
        Try
            'adjust file security on install state file
            'the custominstaller runs in-process but with administrator security context since the installer is run elevated
            'Users may read the InstallState file but not change it, since the elevated uninstall acts on the
            'target folder that it records
            Dim FileSecurity As FileSecurity = File.GetAccessControl(savedState("TargetDir").ToString & MyAssembly.GetName.Name & ".InstallState")
            ' This grants Users read access on "<TargetDir><assembly name>.InstallState".
            ' TargetDir must end in a backslash.
            Dim FileSystemAccessRule As FileSystemAccessRule = New FileSystemAccessRule(BuiltinUsersSid, FileSystemRights.Read, InheritanceFlags.None, PropagationFlags.None, AccessControlType.Allow)
            ' AddAccessRule merges the allow rule with the existing ones, and SetAccessControl
            ' writes the combined ACL back to the same file.
            FileSecurity.AddAccessRule(FileSystemAccessRule)
            File.SetAccessControl(savedState("TargetDir").ToString & MyAssembly.GetName.Name & ".InstallState", FileSecurity)
        Catch ex As UnauthorizedAccessException
            'nothing to do with this - user is not admin
        Catch ex As PlatformNotSupportedException
            'nothing to do with this - the file system has no access control lists (Mono on Unix)
        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)

            ' Other failures abort the install. The two exception types caught above are ignored,
            ' and Commit then succeeds.
            Throw New InstallException("Custom Installer(Commit). Installation cannot continue.", ex)
        End Try
    End Sub

    Private Sub CustomInstaller_BeforeUninstall(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeUninstall

    End Sub

    ''' <summary>
    ''' Raised after Commit with the same saved state in its event arguments. This handler turns the
    ''' values collected in Install into registry values under the product key.
    ''' </summary>
    Private Sub CustomInstaller_Committed(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.Committed
        Dim ParmName As String
        Dim OutlookInstalled As Boolean
        Dim RegKey As RegistryKey = Nothing
        Dim OutlookRegKey As RegistryKey = Nothing
        Dim InstallerMode As String
        Dim MsiFileName As String
        Dim TargetMsi As String
        Dim RegAccessRule As RegistryAccessRule
        Dim RegSec As RegistrySecurity
        Dim BuiltinUsersSid As New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

        If Trace Then
            MyTrace("Committed")
        End If

        If Trace Then
            For Each ParmName In Context.Parameters.Keys
                MyTrace("Commited-parm: " & ParmName & "=" & Context.Parameters(ParmName).ToString)
            Next
            For Each ParmName In e.SavedState.Keys
                MyTrace("Commited-state: " & ParmName & "=" & e.SavedState(ParmName).ToString)
            Next
        End If

        Try
            ' CreateSubKey opens the key for writing or creates it, so this handler works the same
            ' for install, update and repair.
            RegKey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
            InstallerMode = e.SavedState("InstallerMode").ToString
            If Trace Then
                MyTrace("Adjust registry security")
            End If
            ' Grants Builtin Users CreateSubKey and SetValue on the product key, in addition to
            ' the rules the key already has.
            RegAccessRule = New RegistryAccessRule(BuiltinUsersSid, _
                                                    RegistryRights.CreateSubKey Or RegistryRights.SetValue, AccessControlType.Allow)
            Try
                RegSec = RegKey.GetAccessControl()
                RegSec.AddAccessRule(RegAccessRule)
                RegKey.SetAccessControl(RegSec)
            Catch ex As Exception When TypeOf ex Is PlatformNotSupportedException OrElse TypeOf ex Is NotImplementedException
                'nothing to do with this - the registry has no access control lists (Mono on Unix)
            End Try
            If Trace Then
                MyTrace("Update registry")
            End If
            RegKey.SetValue("InstallDirectory", e.SavedState("TargetDir"))
            RegKey.SetValue("AllUsers", e.SavedState("AllUsers"))
            ' The next Install compares the ProductCode written here to choose between update and
            ' repair.
            RegKey.SetValue("ProductCode", e.SavedState("ProductCode"))
            RegKey.SetValue("InstallVersion", e.SavedState("ProductVersion"))
            RegKey.SetValue("InstallerMode", e.SavedState("InstallerMode"))
            RegKey.SetValue("InstallingUser", e.SavedState("User"))
            ' These are read before any write, so an empty DateInstalled means the key had no
            ' install date, which marks a first installation.
            Dim DateInstalled As String = CStr(RegKey.GetValue("DateInstalled", ""))
            Dim ProductOptionCode As String = CStr(RegKey.GetValue("ProductOptionCode", ""))

            'remove any obsolete outlook express add-in registration information
            Try
                ' DeleteValue throws when the value is absent, and the empty Catch absorbs that.
                ' This clears the flag that Install checked.
                RegKey.DeleteValue("OEAddInInstalled")
            Catch
            End Try

            'store the addin installation state in the registry so that the Open Door application can handle any adjustments in run context
            'this is required because we cannot tell if the add-in is installed from running (portable) only by file presence or absence
            If e.SavedState("Outlook2007").ToString = "1" Then
                OutlookInstalled = True
            End If
            ' Stored as the text True or False rather than as a number. Only the parameter text
            ' "1" makes it True.
            RegKey.SetValue("OLAddInInstalled", OutlookInstalled.ToString)

            'set install date and first day if this is not an update
            If DateInstalled.Length = 0 Then
                ' The invariant culture keeps the stored date format independent of the installing
                ' user's regional settings.
                DateInstalled = Now.ToString(DateTimeFormatInfo.InvariantInfo)
                RegKey.SetValue("DateInstalled", DateInstalled)
                If ProductOptionCode.Length = 0 Then
                    ' Written only when both values were missing. The plain text is the invariant
                    ' install date, a bar and 10, passed through EncryptString, and an existing
                    ' ProductOptionCode is kept even when DateInstalled was empty.
                    RegKey.SetValue("ProductOptionCode", EncryptString(DateInstalled & "|" & 10))
                End If
            Else
                ' Updates and repairs keep the original DateInstalled and only refresh
                ' DateUpdated.
                RegKey.SetValue("DateUpdated", Now.ToString(DateTimeFormatInfo.InvariantInfo))
            End If

            MyTrace("OutlookAddInInstalled=" & OutlookInstalled.ToString)

            If OutlookInstalled Then
                ' A 32-bit process that reads HKLM\SOFTWARE is redirected to Wow6432Node. So on
                ' 64-bit Windows the 64-bit view is tried first through the native OpenSubKey
                ' helper, and the fallback reads the process's default view.
                If Is64BitOperatingSystem() Then
                    MyTrace("check CTR in normal x64 location")
                    OutlookRegKey = OpenSubKey(Registry.LocalMachine, "SOFTWARE\Microsoft\Office\15.0\Common\InstallRoot\Virtual", False, RegWow64Options.KEY_WOW64_64KEY)
                End If
                If OutlookRegKey Is Nothing Then
                    MyTrace("check CTR in normal x86 or x64-wow6432node location")
                    OutlookRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\15.0\Common\InstallRoot\Virtual")
                End If

                If OutlookRegKey IsNot Nothing Then
                    ' A non-empty VirtualOutlook value is taken as a Click-To-Run installation.
                    ' CreateClickToRunKey throws on failure, which makes Committed fail.
                    Dim VirtualOutlook As String = CStr(OutlookRegKey.GetValue("VirtualOutlook", ""))
                    If VirtualOutlook.Length <> 0 Then
                        If Trace Then
                            MyTrace("Outlook 2013 Click-To-Run installation detected")
                        End If
                        CreateClickToRunKey(e.SavedState)
                    Else
                        MyTrace("VirtualOutlook not found")
                    End If
                    OutlookRegKey.Close()
                End If
            End If

            If Trace Then
                MyTrace("Update registry completed")
            End If

            ' Repairs skip the copy, so the cached package and InstallSource keep their values
            ' from the last install or update. String.Equals is ordinal and is not affected by
            ' Option Compare Text.
            If Not InstallerMode.Equals("repair") Then
                If Trace Then
                    MyTrace("Save install source file name")
                End If

                ' TrimEnd removes trailing backslashes (character 92) before GetName takes the
                ' last path segment. For example, Source D:\Setup\App.msi gives App.msi, and the
                ' Database file is then copied to TargetDir & App.msi, overwriting any older copy.
                MsiFileName = My.Computer.FileSystem.GetName(e.SavedState("Source").ToString.TrimEnd(Chr(92)))
                TargetMsi = e.SavedState("Database").ToString.TrimEnd(Chr(92))
                If Trace Then
                    MyTrace("Copying " + TargetMsi + vbCrLf +
                        "To " + e.SavedState("TargetDir") + MsiFileName)
                End If
                My.Computer.FileSystem.CopyFile(TargetMsi, e.SavedState("TargetDir") + MsiFileName, True)
                ' Only the file name is stored; its folder is the InstallDirectory value.
                RegKey.SetValue("InstallSource", MsiFileName)
            End If

            RegKey.Close()
        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)
            ' The key is closed here too, because the failure skipped the normal Close above.
            If RegKey IsNot Nothing Then RegKey.Close()

            Throw New InstallException("Custom Installer(Committed). Installation cannot continue.", ex)
        End Try
    End Sub

    Private Sub CustomInstaller_Committing(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.Committing

    End Sub

    ''' <summary>
    ''' Needs an AssemblyTitle attribute on the assembly, or attributes(0) throws
    ''' IndexOutOfRangeException. RemoveTradeMark strips the trademark sign (U+2122) for dialog
    ''' captions and messages.
    ''' </summary>
    Private Function AssemblyTitle(Optional RemoveTradeMark As Boolean = False) As String
        Dim attributes As System.Reflection.AssemblyTitleAttribute() = DirectCast(MyAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), True), System.Reflection.AssemblyTitleAttribute())
        If RemoveTradeMark Then
            Return attributes(0).Title.Replace(ChrW(8482), "")
        Else
            Return attributes(0).Title
        End If
    End Function

    ''' <summary>
    ''' Traces the message, then writes it under the product's event source by default, with event
    ''' ID 100 and category 5. Any failure is swallowed, so logging never replaces the exception the
    ''' caller is about to throw.
    ''' </summary>
    Private Sub WriteToEventLog(Message As String, Optional EventType As EventLogEntryType = EventLogEntryType.Information, Optional AppName As String = "", Optional LogName As String = "Application")
        If AppName.Length = 0 Then
            AppName = AssemblyProduct()
        End If
        Try
            If Trace Then
                MyTrace(Message)
            End If
            EventLog.WriteEntry(AppName, Message, EventType, 100, CType(5, Short))
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same attribute lookup as AssemblyTitle. The product name serves as the event
    ''' source, the process name and the last registry key level.
    ''' </summary>
    Public Function AssemblyProduct() As String
        Dim attributes As System.Reflection.AssemblyProductAttribute() = DirectCast(MyAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyProductAttribute), True), System.Reflection.AssemblyProductAttribute())
        Return attributes(0).Product
    End Function

    ''' <summary>
    ''' The company name forms the first level of every registry path here and is matched against
    ''' folder names during uninstall.
    ''' </summary>
    Public Function AssemblyCompany() As String
        Dim attributes As System.Reflection.AssemblyCompanyAttribute() = DirectCast(MyAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), True), System.Reflection.AssemblyCompanyAttribute())
        Return attributes(0).Company
    End Function

    ''' <summary>
    ''' Lets trace lines show the word nothing in place of a Nothing value.
    ''' </summary>
    Private Function NullString(InString As String) As String
        If InString Is Nothing Then
            Return "nothing"
        End If
        Return InString
    End Function

    ''' <summary>
    ''' Encrypts with DES in the provider's default CBC mode and PKCS7 padding, taking the key and
    ''' the IV from the same eight ASCII bytes, and returns Base64. For example, a 22-byte UTF-8
    ''' input pads to 24 bytes and gives 32 Base64 characters.
    ''' </summary>
    Public Function EncryptString(Value As String) As String
        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
        des.Key = System.Text.ASCIIEncoding.ASCII.GetBytes("CHANGEME")
        des.IV = System.Text.ASCIIEncoding.ASCII.GetBytes("CHANGEME")

        Dim ict As System.Security.Cryptography.ICryptoTransform
        ict = des.CreateEncryptor

        Dim byt As Byte()
        byt = System.Text.UTF8Encoding.UTF8.GetBytes(Value)

        Dim ms As System.IO.MemoryStream
        ms = New MemoryStream

        Dim cs As System.Security.Cryptography.CryptoStream
        cs = New System.Security.Cryptography.CryptoStream(ms, ict, System.Security.Cryptography.CryptoStreamMode.Write)
        cs.Write(byt, 0, byt.Length)
        ' FlushFinalBlock writes the padded last block. MemoryStream.ToArray still works after the
        ' CryptoStream closes the memory stream.
        cs.FlushFinalBlock()
        cs.Close()

        Return Convert.ToBase64String(ms.ToArray())

    End Function

    ''' <summary>
    ''' This rebuilds the first PartCount parts separated by the system's separator, each followed
    ''' by it. For example, ("C:\a\b", 2) gives "C:\a\", and ("/home/name/x", 2) "/home/". A
    ''' PartCount larger than the number of parts throws IndexOutOfRangeException.
    ''' </summary>
    Public Function PathSplitter(Path As String, PartCount As Integer) As String
        Dim I As Integer
        Dim PathParts() As String = Path.Split(IO.Path.DirectorySeparatorChar)
        Dim NewPath As String = ""

        For I = 0 To PartCount - 1
            NewPath = NewPath & PathParts(I) & IO.Path.DirectorySeparatorChar
        Next
        Return NewPath
    End Function

    ''' <summary>
    ''' Does not check Trace itself, so callers do the gating. On first use it opens the MsiLogFile
    ''' path for append with FileShare.Write, writes a divider line, and then appends each message
    ''' as UTF-16 text without a byte order mark, flushing after every write.
    ''' </summary>
    Public Sub MyTrace(Message As String, Optional SuppressMsgBox As Boolean = False)
        Dim Divider As String = "================================================================"
        If TraceFile Is Nothing Then
            TraceFilePath = Context.Parameters("MsiLogFile").ToString
            If TraceFilePath Is Nothing OrElse TraceFilePath.Length = 0 Then
                ' With no log path, tracing is switched off for the rest of this instance and
                ' nothing is written.
                Trace = False
                Return
            End If
            If TraceMsgBox Then
                MsgBox("logfilepath=" & TraceFilePath, MsgBoxStyle.OkOnly, AssemblyTitle(True))
            End If
            If TraceFilePath.Length <> 0 Then
                TraceFile = File.Open(TraceFilePath, FileMode.Append, _
                                 FileAccess.Write, FileShare.Write)
                Dim ByteArray As Byte() = System.Text.UnicodeEncoding.Unicode.GetBytes(Divider)
                TraceFile.Write(ByteArray, 0, System.Text.UnicodeEncoding.Unicode.GetByteCount(Divider))
                ByteArray = System.Text.UnicodeEncoding.Unicode.GetBytes(vbCrLf)
                TraceFile.Write(ByteArray, 0, System.Text.UnicodeEncoding.Unicode.GetByteCount(vbCrLf))
                TraceFile.Flush()
            End If
        End If
        If TraceFile IsNot Nothing Then
            If TraceMsgBox And Not SuppressMsgBox Then
                MsgBox(Message, MsgBoxStyle.OkOnly, AssemblyTitle(True))
            End If
            ' Each line is prefixed with the assembly's simple name, which marks it among the
            ' other lines in the same log file.
            Message = MyAssembly.GetName.Name & ": " & Message & vbCrLf
            Dim ByteArray As Byte() = System.Text.UnicodeEncoding.Unicode.GetBytes(Message)
            TraceFile.Write(ByteArray, 0, System.Text.UnicodeEncoding.Unicode.GetByteCount(Message))
            TraceFile.Flush()
        End If
    End Sub


    ''' <summary>
    ''' Runs RegistrySymLink.exe from TargetDir twice, using the Wow6432Node path form on 64-bit
    ''' Windows, and waits at most 20 seconds each time. The -d run uses the virtual path and falls
    ''' back to deleting that tree directly. The -c run passes the virtual path and the real key
    ''' path, and a nonzero exit code throws.
    ''' </summary>
    Private Sub CreateClickToRunKey(savedState As IDictionary)
        Dim MyProcess As Process
        Dim ProcessInfo As ProcessStartInfo

        ProcessInfo = New ProcessStartInfo(savedState("TargetDir").ToString & "RegistrySymLink.exe")
        MyProcess = Nothing
        MyTrace("CreateClickToRunKey")

        ' Starts the tool directly, without the shell and without a console window.
        ProcessInfo.CreateNoWindow = True
        ProcessInfo.ErrorDialog = True
        ProcessInfo.UseShellExecute = False

        If Is64BitOperatingSystem() Then
            ProcessInfo.Arguments = "-d ""SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\BRIROTEC Security"""
        Else
            ProcessInfo.Arguments = "-d ""SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\BRIROTEC Security"""
        End If
        MyTrace(ProcessInfo.Arguments)

        MyProcess = Process.Start(ProcessInfo)
        MyProcess.WaitForExit(20000)
        MyTrace("status=" & MyProcess.ExitCode.ToString)
        If MyProcess.ExitCode <> 0 Then
            'no need to throw an exception, the key may not exist
            Try
                If Is64BitOperatingSystem() Then
                    Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\BRIROTEC Security")
                Else
                    Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\BRIROTEC Security")
                End If
            Catch ex As Exception
                MyTrace("delete of click-to-run key failed: " & ex.Message)
            End Try
        End If

        If Is64BitOperatingSystem() Then
            ProcessInfo.Arguments = "-c ""SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\BRIROTEC Security"" ""Software\Wow6432Node\BRIROTEC Security"""
        Else
            ProcessInfo.Arguments = "-c ""SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\BRIROTEC Security"" ""Software\BRIROTEC Security"""
        End If
        MyTrace(ProcessInfo.Arguments)
        MyProcess = Process.Start(ProcessInfo)
        MyProcess.WaitForExit(20000)
        MyTrace("status=" & MyProcess.ExitCode.ToString)
        If MyProcess.ExitCode <> 0 Then
            Throw New Exception("Outlook 2013 Click-To-Run Registry Fix failed (" & MyProcess.ExitCode.ToString & ")")
        End If
    End Sub

    ''' <summary>
    ''' Runs only the -d step of CreateClickToRunKey. Its exit code is traced and otherwise ignored.
    ''' </summary>
    Private Sub DeleteClickToRunKey(savedState As IDictionary)
        Dim MyProcess As Process
        Dim ProcessInfo As ProcessStartInfo

        ProcessInfo = New ProcessStartInfo(savedState("TargetDir").ToString & "RegistrySymLink.exe")
        MyProcess = Nothing
        MyTrace("DeleteClickToRunKey")

        ProcessInfo.CreateNoWindow = True
        ProcessInfo.ErrorDialog = True
        ProcessInfo.UseShellExecute = False

        If Is64BitOperatingSystem() Then
            ProcessInfo.Arguments = "-d ""SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\BRIROTEC Security"""
        Else
            ProcessInfo.Arguments = "-d ""SOFTWARE\Microsoft\Office\15.0\ClickToRun\REGISTRY\MACHINE\Software\BRIROTEC Security"""
        End If
        MyTrace(ProcessInfo.Arguments)

        MyProcess = Process.Start(ProcessInfo)
        MyProcess.WaitForExit(20000)
        MyTrace("status=" & MyProcess.ExitCode.ToString)
    End Sub

    ''' <summary>
    ''' A 64-bit process, with an 8-byte IntPtr, implies 64-bit Windows. A 32-bit process asks
    ''' IsWow64Process, but only if kernel32 exports it, so systems without that function count as
    ''' 32-bit.
    ''' </summary>
    Private Function Is64BitOperatingSystem() As Boolean
        'check architure limited to 64 bit windows - x86 and x64
        If IntPtr.Size = 8 Then
            Return True
        End If
        If DoesWin32MethodExist("kernel32.dll", "IsWow64Process") Then
            Dim Wow64Status As Boolean
            Dim MyProcess As Integer = GetCurrentProcess()
            ' CInt(False) is 0, so the flag starts cleared before the call writes it.
            Dim MyWow64Status As Integer = CInt(Wow64Status)
            Dim Worked As Integer = IsWow64Process(MyProcess, MyWow64Status)
            Wow64Status = CBool(MyWow64Status)
            ' Worked is nonzero on success, and a failed call leaves the result False.
            If Worked Then
                If Wow64Status Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' GetModuleHandle only looks up modules that are already loaded and does not load one, so a
    ''' module absent from the process reports False. kernel32 is always loaded in a Windows
    ''' process.
    ''' </summary>
    Private Function DoesWin32MethodExist(moduleName As String, methodName As String) As Boolean
        Dim moduleHandle As IntPtr = GetModuleHandle(moduleName)
        If moduleHandle = IntPtr.Zero Then
            Return False
        End If
        Return (GetProcAddress(moduleHandle, methodName) <> IntPtr.Zero)
    End Function

    ''' <summary>
    ''' Reads RegistryKey's non-public hkey field by reflection to get the native handle. If the
    ''' runtime's RegistryKey has no such field, GetField returns Nothing and the next line throws.
    ''' The RegistryKey keeps ownership of the handle.
    ''' </summary>
    Private Function GetRegistryKeyHandle(RegisteryKey As RegistryKey) As IntPtr
        Dim thisType As Type = Type.GetType("Microsoft.Win32.RegistryKey")
        Dim fieldInfo As System.Reflection.FieldInfo
        fieldInfo = thisType.GetField("hkey", _
                    System.Reflection.BindingFlags.NonPublic Or _
                    System.Reflection.BindingFlags.Instance)
        Dim rh As IntPtr = CType(fieldInfo.GetValue(RegisteryKey), SafeHandle).DangerousGetHandle()
        Return rh
    End Function

    ''' <summary>
    ''' Opens a subkey in a chosen registry view through RegOpenKeyEx. For example, ReadKey with
    ''' KEY_WOW64_64KEY gives samDesired &amp;H20019 Or &amp;H100 = &amp;H20119. Error 2 (not found)
    ''' returns Nothing, any other nonzero result throws, and the returned key owns its handle.
    ''' </summary>
    Private Function OpenSubKey(ParentKey As RegistryKey, _
        SubKeyName As String, _
        Writeable As Boolean, _
        Options As RegWow64Options) As RegistryKey
        MyTrace("OpenSubKey: " & SubKeyName)
        If ParentKey Is Nothing OrElse GetRegistryKeyHandle(ParentKey) _
            .Equals(IntPtr.Zero) = True Then
            Throw New Exception("OpenSubKey: Parent key is not open")
        End If

        'RegOpenKey is a function that needs to be done at a lower level and is not available to custom actions
        Dim result As Int32
        Dim securityMask As Integer = CInt(RegRights.ReadKey)
        If Writeable Then
            securityMask = CInt(RegRights.WriteKey)
        End If
        Dim subKeyHandle As Integer
        result = RegOpenKeyEx(GetRegistryKeyHandle(ParentKey), SubKeyName, _
            0, _
            securityMask Or CInt(Options), _
            subKeyHandle)
        MyTrace("result=" & result.ToString)

        If result <> 0 Then
            If result = 2 Then    'ERROR_FILE_NOT_FOUND
                Return Nothing
            End If
            Throw New Exception("OpenSubKey: Exception encountered opening key: " & result.ToString)
        End If

        Return PointerToRegistryKey(New IntPtr(subKeyHandle), Writeable, True)
    End Function

    ''' <summary>
    ''' Builds a managed RegistryKey from a raw handle through two non-public constructors:
    ''' SafeRegistryHandle(IntPtr, Boolean) and then RegistryKey(SafeRegistryHandle, Boolean). When
    ''' ownsHandle is True, closing the key closes the native handle. If either constructor is
    ''' absent, GetConstructor returns Nothing and Invoke throws.
    ''' </summary>
    Private Function PointerToRegistryKey(hKey As IntPtr, writable As Boolean, ownsHandle As Boolean) As RegistryKey
        ' Create a new Registry key using the private constructor using a handle

        Dim privateConstructors As System.Reflection.BindingFlags = System.Reflection.BindingFlags.NonPublic Or _
            System.Reflection.BindingFlags.Instance
        Dim safeRegistryHandleType As Type = GetType(Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid).Assembly.GetType("Microsoft.Win32.SafeHandles.SafeRegistryHandle")
        Dim safeRegistryHandleConstructor As System.Reflection.ConstructorInfo = safeRegistryHandleType _
            .GetConstructor(privateConstructors, Nothing, New Type() {GetType(System.IntPtr), GetType(Boolean)}, Nothing)
        Dim safeHandle As Object = safeRegistryHandleConstructor.Invoke(New Object() {hKey, ownsHandle})

        ' Create a new Registry key using the private constructor using the handle only
        Dim registryKeyConstructor As System.Reflection.ConstructorInfo = GetType(RegistryKey) _
            .GetConstructor(privateConstructors, Nothing, New Type() {safeRegistryHandleType, GetType(Boolean)}, Nothing)
        Dim fromHandleKey As RegistryKey = CType(registryKeyConstructor.Invoke(New Object() {safeHandle, writable}), RegistryKey)

        ' Success
        Return fromHandleKey
    End Function

#Region "Enums"

    ''' <summary>
    ''' These are Windows registry view flags that are OR-ed into samDesired: &amp;H100 selects the
    ''' 64-bit view, &amp;H200 the 32-bit view, and 0 keeps the process's default view.
    ''' </summary>
    Public Enum RegWow64Options
        None = 0
        KEY_WOW64_64KEY = &H100
        KEY_WOW64_32KEY = &H200
    End Enum

#End Region

End Class
