Option Compare Text

Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Security.Principal
Imports System.Threading
Imports System.Windows.Forms

<RunInstaller(True)> Partial Public Class CustomInstaller
    Inherits Installer

    ''' <summary>
    ''' This assembly's custom attributes supply the company, product and title used for registry
    ''' paths, the event source name and dialog captions, and its name prefixes each trace line.
    ''' </summary>
    Public MyAssembly As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

    ''' <summary>
    ''' Tracing starts on, but MyTrace sets this to False for the rest of the run when the context
    ''' gives no MsiLogFile path, so later "If Trace" checks skip tracing.
    ''' </summary>
    Dim Trace As Boolean = True
    Dim TraceMsgBox As Boolean = False
    ''' <summary>
    ''' The trace log stream is opened in append mode on the first MyTrace call and kept open for
    ''' all later messages.
    ''' </summary>
    Dim TraceFile As IO.FileStream
    Dim TraceFilePath As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent
        Dim rkey As RegistryKey

        ' The key is opened read-only and is absent before the first install, so TraceMsgBox then
        ' keeps its False default. AssemblyCompany and AssemblyProduct already work here because
        ' the MyAssembly field is initialized before this constructor body runs.
        rkey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct(), False)
        If Not rkey Is Nothing Then
            ' A missing value reads as 0, which gives False. Any nonzero stored value makes every
            ' traced message also pop up in a message box.
            TraceMsgBox = CBool(rkey.GetValue("InstallTraceMsgBox", 0))
            rkey.Close()
        End If

    End Sub

    ''' <summary>
    ''' Saves the setup parameters into stateSaver for Commit, the Committed handler and Uninstall,
    ''' makes sure the event source exists, and records whether this run is an install, update or
    ''' repair. Failures inside the Try are written to the event log and rethrown as
    ''' InstallException, which aborts setup.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        'store registry info that is needed by Custom Actions or by Commit
        Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim c As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim evlCreateData As EventSourceCreationData = Nothing
        Dim CurrentVersion As String = Nothing
        Dim ParmName As String
        Dim evlExists As Boolean
        Dim rkey As RegistryKey

        If Trace Then MyTrace("Install: " & MyAssembly.FullName & vbNewLine & MyAssembly.Location)
        MyBase.Install(stateSaver)

        ' Context.Parameters!User is shorthand for Context.Parameters("User"), and ToString is
        ' called on the result. The User and Admin parameters must therefore be passed, because
        ' this line runs outside the Try.
        If Trace Then MyTrace("Windows Identity=" & identity.Name & vbNewLine & _
                "LogonUser=" & Context.Parameters!User.ToString & " (adminflag=" & Context.Parameters!Admin.ToString & ")" & vbNewLine & _
                "CurrentCulture=" & c.Name & " UserOverride=" & c.UseUserOverride.ToString)

        ' Only the exact text "1" passes. Any other value, including an empty one, stops the
        ' install before any registry or state work is done.
        If Context.Parameters!Admin.ToString <> "1" Then
            Throw New InstallException("You are not an Administrator, Installation cannot continue.")
        End If

        Try

            'ensure eventsource created
            evlExists = EventLog.SourceExists(AssemblyProduct)
            If Not evlExists Then
                'Create a new event source in the Application log.
                evlCreateData = New EventSourceCreationData(AssemblyProduct, "Application")
                evlCreateData.MessageResourceFile = Context.Parameters!TargetDir.ToString & "EventLogMsgs.dll"
                evlCreateData.CategoryCount = 5
                evlCreateData.CategoryResourceFile = Context.Parameters!TargetDir.ToString & "EventLogMsgs.dll"
                EventLog.CreateEventSource(evlCreateData)
            End If

            If Trace Then
                For Each ParmName In Context.Parameters.Keys
                    MyTrace("Install-parm: " & ParmName & "=" & NullString(Context.Parameters.Item(ParmName).ToString))
                Next
            End If

            'store registry info that will be needed by Committing
            stateSaver.Add("Source", Context.Parameters!Source.ToString)
            ' Each value is taken with ToString, so every one of these parameters must be
            ' supplied. IDictionary.Add rejects a duplicate key, so each key is added only once
            ' per run.
            stateSaver.Add("Database", Context.Parameters!Database.ToString)
            stateSaver.Add("TargetDir", Context.Parameters!TargetDir.ToString)
            stateSaver.Add("RestartExplorer", Context.Parameters!RestartExplorer.ToString)
            stateSaver.Add("Launch", Context.Parameters!Launch.ToString)
            stateSaver.Add("ReadMe", Context.Parameters!ReadMe.ToString)
            stateSaver.Add("Tutorial", Context.Parameters!Tutorial.ToString)
            stateSaver.Add("OutlookExpress", Context.Parameters!OutlookExpress.ToString)
            stateSaver.Add("Outlook2007", Context.Parameters!Outlook2007.ToString)
            stateSaver.Add("AllUsers", Context.Parameters!AllUsers.ToString)
            stateSaver.Add("ProductCode", Context.Parameters!ProductCode.ToString)
            stateSaver.Add("ProductVersion", Context.Parameters!ProductVersion.ToString)
            stateSaver.Add("User", Context.Parameters!User.ToString)
            stateSaver.Add("Admin", Context.Parameters!Admin.ToString)

            If Trace Then MyTrace("after state save")

            'Get Install Data
            rkey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct(), False)
            ' The mode is chosen from the product key. No key means install. A key whose
            ' ProductCode equals the incoming one means repair. A different or missing ProductCode
            ' means update. Example: stored "A" and incoming "A" gives repair, while stored "A"
            ' and incoming "B" gives update.
            If Not rkey Is Nothing Then
                If Trace Then MyTrace("regkey found")
                'determine if mode is a Install, Update or Repair
                Dim OEAddin As Boolean = rkey.GetValue("OEAddInInstalled", False)
                If Trace Then MyTrace("OEAddInInstalled=" & OEAddin.ToString)
                If OEAddin Then
                    ' A Cancel answer throws inside the Try, so the catch below logs it and wraps
                    ' it in the generic Install failure.
                    Dim response As MsgBoxResult = MsgBox("The Outlook Express Add-in is not longer supported. This udpate will remove it. Please confirm.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel + MsgBoxStyle.SystemModal, AssemblyTitle(True))
                    If response = MsgBoxResult.Cancel Then
                        rkey.Close()
                        Throw New InstallException(vbNewLine + vbNewLine + "Install cancelled by user." + vbNewLine + vbNewLine + "Uninstall will be stopped and " + AssemblyTitle(True) + " will remain installed.")
                    End If
                End If
                CurrentVersion = rkey.GetValue("ProductCode")
                If Not CurrentVersion Is Nothing Then
                    'this is an upgrade so registry/file/shortcuts/etc will be blasted in the uninstall phase of the installer
                    If CurrentVersion <> Context.Parameters!ProductCode.ToString Then
                        stateSaver.Add("InstallerMode", "update")
                    Else
                        stateSaver.Add("InstallerMode", "repair")
                    End If
                Else
                    stateSaver.Add("InstallerMode", "update")
                End If
                rkey.Close()
            Else
                If Trace Then MyTrace("regkey not found")
                'this is an initial install
                stateSaver.Add("InstallerMode", "install")
            End If

            If Trace Then MyTrace("InstallerMode=" & stateSaver.Item("InstallerMode").ToString)

        Catch ex As Exception
            ' The original exception text goes to the event log and stays attached as the inner
            ' exception of the InstallException.
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)
            Throw New InstallException("Custom Installer(Install). Installation cannot continue.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only traces the call; undoing the installation is left entirely to the base class.
    ''' </summary>
    Public Overrides Sub Rollback(ByVal savedState As System.Collections.IDictionary)
        If Trace Then MyTrace("Rollback")
        MyBase.Rollback(savedState)
    End Sub


    ''' <summary>
    ''' Waits until no process named after the product is running, may ask whether to keep the
    ''' database, then runs the base uninstall. After that it can delete user folders, registry keys
    ''' and installed files. Errors after the base call are logged and not rethrown, so the
    ''' uninstall still completes.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
        Dim removedata As MsgBoxResult
        'This method is executed during the UnInstall phase of the installer
        If Trace Then MyTrace("Uninstall: " & MyAssembly.FullName)

        If Trace Then
            Dim ParmName As String
            For Each ParmName In Context.Parameters.Keys
                MyTrace("Uninstall-parm: " & ParmName & "=" & NullString(Context.Parameters.Item(ParmName).ToString))
            Next


            If savedState Is Nothing Then
                MyTrace("savedState is nothing")
            Else
                For Each ParmName In savedState.Keys
                    MyTrace("Uninstall-state: " & ParmName & "=" & NullString(savedState.Item(ParmName).ToString))
                Next
            End If
        End If

        Dim rkey As RegistryKey
        Dim TargetDir As String
        Dim diRemoveDir As DirectoryInfo
        Dim fiRemoveFile As FileInfo

        ' When UpgradeCode is non-empty, the keep-database prompt below is skipped and removedata
        ' keeps whatever the running-process prompt left in it.
        Dim UpgradeCode As String = NullString(Context.Parameters!UpgradeCode.ToString)
        If Trace Then MyTrace("UpgradeCode=" & UpgradeCode)

        ' Each pass shows a prompt and then checks the process list again. Only a Cancel answer
        ' leaves the loop, by throwing, which keeps the product installed.
        While Diagnostics.Process.GetProcessesByName(AssemblyProduct).Length > 0
            removedata = MsgBox(AssemblyTitle(True) & " is running. You must close " & AssemblyTitle(True) & " before Uninstall can continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel + MsgBoxStyle.SystemModal + MsgBoxStyle.YesNo, AssemblyTitle(True))
            If removedata = MsgBoxResult.Cancel Then
                Throw New InstallException(vbNewLine + vbNewLine + "Uninstall cancelled by user." + vbNewLine + vbNewLine + "Uninstall will be stopped and " + AssemblyTitle(True) + " will remain installed.")
            End If
        End While

        If UpgradeCode.Length = 0 Then
            removedata = MsgBox("Keep your Database?" & vbNewLine & vbNewLine & _
                                "Click YES if you are updating and wish to keep your Database." & vbNewLine + vbNewLine & _
                                "Click NO to completely remove " & AssemblyTitle(True) & " from your system." + vbNewLine + vbNewLine & _
                                "Click Cancel to stop this Uninstall.", MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel + MsgBoxStyle.SystemModal, AssemblyTitle(True))
            If removedata = MsgBoxResult.Cancel Then
                Throw New InstallException(vbNewLine + vbNewLine + "Uninstall cancelled by user." + vbNewLine + vbNewLine + "Uninstall will be stopped and " + AssemblyTitle(True) + " will remain installed.")
            End If
        End If

        ' The base uninstall runs only after every prompt has been answered, so cancelling at any
        ' prompt above leaves the installation untouched.
        MyBase.Uninstall(savedState)

        ' TargetDir comes from the state saved by Install, so savedState must hold that key here,
        ' even though the trace above allows savedState to be Nothing.
        TargetDir = savedState.Item("TargetDir")

        Try
            ' Full removal needs No at the keep-database prompt and then Yes at this confirmation.
            ' Any other combination removes only the event source and its message DLL.
            If removedata = MsgBoxResult.No Then
                If MsgBox("Click YES to confirm complete removal of " & AssemblyTitle(True) & " from your system." + vbNewLine + vbNewLine + _
                   "Click NO to keep your Database.", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.SystemModal, AssemblyTitle(True)) = MsgBoxResult.Yes Then

                    'remove user data folders
                    diRemoveDir = My.Computer.FileSystem.GetDirectoryInfo(PathSplitter(Application.LocalUserAppDataPath, 2))
                    ' The first pass deletes folders starting with the product name, with their
                    ' contents, when their parent is a company or Temp folder. The next two passes
                    ' use the non-recursive Delete, which removes a folder starting with the
                    ' company name, written with spaces or with underscores, only if it is empty.
                    SearchAndDeleteDirectories(diRemoveDir, AssemblyProduct, True)
                    SearchAndDeleteDirectories(diRemoveDir, AssemblyCompany, False)
                    SearchAndDeleteDirectories(diRemoveDir, AssemblyCompany.Replace(" ", "_"), False)

                    'remove registry entries
                    rkey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
                    If Not rkey Is Nothing Then
                        rkey.Close()
                        My.Computer.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
                    End If
                    rkey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany())
                    If Not rkey Is Nothing AndAlso rkey.SubKeyCount = 0 Then
                        rkey.Close()
                        My.Computer.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany())
                    ElseIf Not rkey Is Nothing Then
                        rkey.Close()
                    End If

                    ' The same product-then-company cleanup is repeated in the current user's
                    ' hive.
                    rkey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
                    If Not rkey Is Nothing Then
                        rkey.Close()
                        My.Computer.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
                    End If

                    rkey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & AssemblyCompany())
                    If Not rkey Is Nothing AndAlso rkey.SubKeyCount = 0 Then
                        rkey.Close()
                        My.Computer.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\" & AssemblyCompany())
                    ElseIf Not rkey Is Nothing Then
                        rkey.Close()
                    End If

                    'cleanup targetdir and EventLogs
                    diRemoveDir = My.Computer.FileSystem.GetDirectoryInfo(TargetDir)

                    Try
                        ' Every file in TargetDir is deleted except custominstaller.dll. A failure
                        ' on one file is logged and the loop moves on to the next file.
                        For Each fiRemoveFile In diRemoveDir.GetFiles("*.*")
                            Try
                                If fiRemoveFile.Name.Equals("custominstaller.dll", StringComparison.OrdinalIgnoreCase) = False Then
                                    fiRemoveFile.Delete()
                                End If
                            Catch ex As Exception
                                WriteToEventLog(ex.ToString, EventLogEntryType.Error)
                            End Try
                        Next fiRemoveFile
                    Catch ex As Exception
                        WriteToEventLog(ex.ToString, EventLogEntryType.Error)
                    End Try

                End If
            End If
            'every answer removes the event source and its message DLL
            EventLog.DeleteEventSource(AssemblyProduct)
            ' The event source is removed first, then any EventLogMsgs.dll left in TargetDir,
            ' which the source used as its message and category resource.
            diRemoveDir = My.Computer.FileSystem.GetDirectoryInfo(TargetDir)
            For Each fiRemoveFile In diRemoveDir.GetFiles("EventLogMsgs.dll")
                fiRemoveFile.Delete()
            Next

        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Walks Directory's subfolders depth-first. A subfolder whose name starts with DeleteName is
    ''' deleted and not entered. With Recurse set, it is deleted only when its parent is named after
    ''' the company, as is or with underscores, or "Temp", and it is deleted with its contents. Any
    ''' other subfolder is searched. The parent-name tests use "=" and so are case-insensitive under
    ''' Option Compare Text, while StartsWith is case-sensitive. An empty DeleteName matches every
    ''' folder. Access, path-length and missing-folder errors end the scan of that level silently;
    ''' other errors are logged as warnings.
    ''' </summary>
    Private Sub SearchAndDeleteDirectories(ByVal Directory As DirectoryInfo, Optional ByVal DeleteName As String = "", Optional ByVal Recurse As Boolean = False)
        'Deletes the subdirectories whose names start with DeleteName, with their contents only inside the company's or the temp folder
        Try
            For Each di As DirectoryInfo In Directory.GetDirectories
                If di.Name.StartsWith(DeleteName) AndAlso (Not Recurse OrElse Directory.Name = AssemblyCompany OrElse Directory.Name = AssemblyCompany.Replace(" ", "_") OrElse Directory.Name = "Temp") Then
                    If Recurse Then
                        di.Delete(True)
                    Else
                        di.Delete()
                    End If
                Else
                    SearchAndDeleteDirectories(di, DeleteName, Recurse)
                End If
            Next
        Catch ex As UnauthorizedAccessException
        Catch ex As PathTooLongException
        Catch ex As DirectoryNotFoundException
        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Warning)
        End Try
    End Sub

    Private Sub CustomInstaller_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall
    End Sub

    Private Sub CustomInstaller_BeforeInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeInstall
    End Sub

    ''' <summary>
    ''' Runs the base commit, then grants the built-in Users group read-and-execute on TargetDir,
    ''' inherited by its subfolders and files, and read on the .InstallState file. An
    ''' UnauthorizedAccessException is swallowed so the commit still succeeds; any other failure
    ''' aborts it.
    ''' </summary>
    Public Overrides Sub Commit(ByVal savedState As System.Collections.IDictionary)
        Dim UsersRule As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

        'executes all installs after success.
        If Trace Then
            MyTrace("Commit")
            If TraceMsgBox Then
                Dim response As MsgBoxResult = MsgBox("Commit(" + MyAssembly.GetName().Name + ")", MsgBoxStyle.OkCancel, AssemblyTitle(True))
                If response = MsgBoxResult.Cancel Then
                    Throw New InstallException("Install Cancelled.")
                End If
            End If
        End If

        MyBase.Commit(savedState)

        Try
            Dim TargetDirectorySecurity As DirectorySecurity = Directory.GetAccessControl(savedState.Item("TargetDir").ToString)
            ' The state file path is TargetDir plus the assembly name plus ".InstallState", so an
            ' assembly named CustomInstaller gives TargetDir & "CustomInstaller.InstallState".
            Dim TargetFileSecurity As FileSecurity = File.GetAccessControl(savedState.Item("TargetDir").ToString & MyAssembly.GetName().Name & ".InstallState")
            Dim TargetDirectoryRule As New FileSystemAccessRule(UsersRule, FileSystemRights.ReadAndExecute, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
            TargetDirectorySecurity.AddAccessRule(TargetDirectoryRule)
            Directory.SetAccessControl(savedState.Item("TargetDir").ToString, TargetDirectorySecurity)

            Dim TargetFileRule As New FileSystemAccessRule(UsersRule, FileSystemRights.Read, InheritanceFlags.None, PropagationFlags.None, AccessControlType.Allow)
            TargetFileSecurity.AddAccessRule(TargetFileRule)
            File.SetAccessControl(savedState.Item("TargetDir").ToString & MyAssembly.GetName().Name & ".InstallState", TargetFileSecurity)

        Catch ex As UnauthorizedAccessException
        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)
            Throw New InstallException("Custom Installer(Commit). Installation cannot continue.", ex)
        End Try

    End Sub

    Private Sub CustomInstaller_BeforeUninstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeUninstall
    End Sub

    ''' <summary>
    ''' Creates or opens the machine-wide product key and lets Users set values and create subkeys
    ''' under it. It then writes the saved install details, keeps the install date and option code,
    ''' and, unless this is a repair, copies the source database into TargetDir.
    ''' </summary>
    Private Sub CustomInstaller_Committed(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.Committed

        Dim key, installerMode, PublishDate, OptionCode As String
        Dim Outlook2007 As Boolean
        Dim rkey As RegistryKey = Nothing
        Dim UsersRule As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

        'This method is executed after the install is committed
        If Trace Then MyTrace("Committed")

        If Trace Then
            For Each key In Context.Parameters.Keys
                MyTrace("Commited-parm: " & key & "=" & Context.Parameters.Item(key).ToString)
            Next
            For Each key In e.SavedState.Keys
                MyTrace("Commited-state: " & key & "=" & e.SavedState.Item(key).ToString)
            Next
        End If

        Try
            'configure registry
            rkey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct())
            ' InstallerMode is read before any value is written, so a state without that key fails
            ' here before the registry is changed.
            installerMode = e.SavedState.Item("InstallerMode").ToString

            'adjust regkey permissions
            If Trace Then MyTrace("Adjust registry security")
            Dim rule As RegistryAccessRule = New RegistryAccessRule(UsersRule, RegistryRights.SetValue Or RegistryRights.CreateSubKey, AccessControlType.Allow)
            Dim rsec As RegistrySecurity = rkey.GetAccessControl()
            rsec.AddAccessRule(rule)
            rkey.SetAccessControl(rsec)

            'write install information to registry
            If Trace Then MyTrace("Update registry")
            rkey.SetValue("InstallDirectory", e.SavedState.Item("TargetDir"))
            rkey.SetValue("AllUsers", e.SavedState.Item("AllUsers"))
            rkey.SetValue("ProductCode", e.SavedState.Item("ProductCode"))
            rkey.SetValue("InstallVersion", e.SavedState.Item("ProductVersion"))
            rkey.SetValue("InstallerMode", e.SavedState.Item("InstallerMode"))
            rkey.SetValue("InstallingUser", e.SavedState.Item("User"))

            'write ProductOptionCode -- information used to validate the current installed licence
            PublishDate = rkey.GetValue("DateInstalled", "")
            OptionCode = rkey.GetValue("ProductOptionCode", "")
            Try
                ' DeleteValue throws when the value does not exist, and the empty Catch turns that
                ' case into a no-op.
                rkey.DeleteValue("OEAddInInstalled")
            Catch
            End Try
            ' Any value other than "1" leaves Outlook2007 False. The flag is stored as the text
            ' "True" or "False".
            If e.SavedState.Item("Outlook2007").ToString = "1" Then
                Outlook2007 = True
            End If
            rkey.SetValue("OLAddInInstalled", Outlook2007.ToString)

            ' With no DateInstalled, the current time in invariant format becomes DateInstalled. A
            ' new option code is made only if none exists, as EncryptString of that date text
            ' followed by "|10". With a DateInstalled present, only DateUpdated is written and the
            ' option code stays unchanged.
            If PublishDate.Length = 0 Then
                PublishDate = Now.ToString(DateTimeFormatInfo.InvariantInfo)
                rkey.SetValue("DateInstalled", PublishDate)
                'set a brand new ProductOptionCode
                If OptionCode.Length = 0 Then
                    rkey.SetValue("ProductOptionCode", EncryptString(PublishDate + "|10"))
                End If
            Else
                'this is an Upgrade so the ProductOptionCode will not be changed, just mark as an update
                rkey.SetValue("DateUpdated", Now.ToString(DateTimeFormatInfo.InvariantInfo))
            End If
            If Trace Then MyTrace("Update registry completed")

            ' A repair keeps the earlier copy. An install or update copies the Database file into
            ' TargetDir under the file name of Source, overwriting any existing copy. For example,
            ' Source "D:\Pkg\Src.dat\" is trimmed and gives the file name "Src.dat".
            If installerMode.Equals("repair") = False Then
                'make a copy of the installation source Database
                'to preserve content in the event of a Repair Operation
                If Trace Then MyTrace("Save install source file name")
                Dim fname As String = My.Computer.FileSystem.GetName(e.SavedState.Item("Source").ToString.TrimEnd("\"))
                Dim SourceDatabase = e.SavedState.Item("Database").ToString.TrimEnd("\")
                If Trace Then MyTrace("Copying " & SourceDatabase & vbNewLine & "To " & e.SavedState.Item("TargetDir") + fname)
                My.Computer.FileSystem.CopyFile(SourceDatabase, e.SavedState.Item("TargetDir") + fname, True)
                'write install source file to registry
                rkey.SetValue("InstallSource", fname)
            End If

            rkey.Close()

        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Error)
            ' The key is closed before rethrowing so the handle is not left open when setup
            ' aborts.
            If Not rkey Is Nothing Then rkey.Close()
            Throw New InstallException("Custom Installer(Committed). Installation cannot continue.", ex)
        End Try
    End Sub

    Private Sub CustomInstaller_Committing(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.Committing
    End Sub

    ''' <summary>
    ''' Reads the first AssemblyTitleAttribute, so the assembly must carry one or the index fails.
    ''' With RemoveTradeMark set, every "™" is removed for use in dialog text and captions.
    ''' </summary>
    Private Function AssemblyTitle(Optional ByVal RemoveTradeMark As Boolean = False) As String
        Dim attributes() As Object
        attributes = MyAssembly.GetCustomAttributes(GetType(AssemblyTitleAttribute), True)
        If RemoveTradeMark Then
            AssemblyTitle = CType(attributes(0), AssemblyTitleAttribute).Title.Replace("™", "")
            Exit Function
        End If
        AssemblyTitle = CType(attributes(0), AssemblyTitleAttribute).Title
    End Function

    ''' <summary>
    ''' Traces the message, then writes it under AppName, which defaults to the product source, with
    ''' event ID 100 and category 5. Any failure, such as a missing source, is swallowed so logging
    ''' never replaces the error being reported.
    ''' </summary>
    Private Sub WriteToEventLog(ByVal Message As String, Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal AppName As String = "", Optional ByVal LogName As String = "Application")

        If AppName.Length = 0 Then AppName = AssemblyProduct()

        Try
            If Trace Then MyTrace(Message)
            EventLog.WriteEntry(AppName, Message, EventType, 100, CType(5, Short))
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first AssemblyProductAttribute. The value names the event source, the registry
    ''' key and the process name, so the attribute must be present.
    ''' </summary>
    Public Function AssemblyProduct() As String
        Dim attributes() As Object = MyAssembly.GetCustomAttributes(GetType(AssemblyProductAttribute), True)
        AssemblyProduct = CType(attributes(0), AssemblyProductAttribute).Product
    End Function

    ''' <summary>
    ''' Returns the first AssemblyCompanyAttribute, which forms the registry key parent and is
    ''' matched against folder names during uninstall.
    ''' </summary>
    Public Function AssemblyCompany() As String
        Dim attributes() As Object = MyAssembly.GetCustomAttributes(GetType(AssemblyCompanyAttribute), True)
        AssemblyCompany = CType(attributes(0), AssemblyCompanyAttribute).Company
    End Function

    ''' <summary>
    ''' Replaces Nothing with the text "nothing" so trace lines can always be concatenated.
    ''' </summary>
    Private Function NullString(ByVal InString As String) As String
        If InString Is Nothing Then
            Return "nothing"
        End If
        Return InString
    End Function

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of Value with DES through a CryptoStream into memory and returns
    ''' them as Base64. FlushFinalBlock pads the input to a whole 8-byte block. For example, a
    ''' 20-byte input becomes 24 bytes, which is 32 Base64 characters.
    ''' </summary>
    Function EncryptString(ByVal Value As String) As String
        Dim des As New DESCryptoServiceProvider
        '64-bit key and IV required. These should be random
        '8-byte (64bit) values not letters or numbers
        des.Key = Encoding.ASCII.GetBytes("CHANGEME")
        des.IV = Encoding.ASCII.GetBytes("CHANGEME")
        Dim desEncryptor As ICryptoTransform = des.CreateEncryptor
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(Value)
        Dim ms As New MemoryStream
        Dim cs As New CryptoStream(ms, desEncryptor, CryptoStreamMode.Write)
        cs.Write(bytes, 0, bytes.Length)
        cs.FlushFinalBlock()
        cs.Close()
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    ''' <summary>
    ''' Joins the first PartCount backslash-separated segments, each followed by a backslash. For
    ''' example, "C:\A\B" with 2 gives "C:\A\". A PartCount of 0 gives "", and a PartCount larger
    ''' than the number of segments throws.
    ''' </summary>
    Public Function PathSplitter(ByVal Path As String, ByVal PartCount As Integer) As String
        Dim part As Integer
        Dim OutPath As String = ""
        Dim pparts() As String = Path.Split("\")
        For part = 0 To PartCount - 1
            OutPath += pparts(part) + "\"
        Next
        Return OutPath
    End Function

    ''' <summary>
    ''' On the first call, opens the file named by the MsiLogFile parameter and writes a separator
    ''' line. If no path is given, tracing is switched off and the message is dropped. All text is
    ''' written as UTF-16 bytes, each message prefixed with the assembly name and flushed at once so
    ''' it survives a later failure.
    ''' </summary>
    Sub MyTrace(ByVal Message As String, Optional ByVal SuppressMsgBox As Boolean = False)
        Dim msgline As String = "================================================================"

        If TraceFile Is Nothing Then
            TraceFilePath = Context.Parameters!MsiLogFile.ToString()
            If TraceFilePath Is Nothing OrElse TraceFilePath.Length = 0 Then
                Trace = False
                Exit Sub
            End If
            If TraceMsgBox Then
                MsgBox("logfilepath=" & TraceFilePath, MsgBoxStyle.OkOnly, AssemblyTitle(True))
            End If
            ' The Integer length converts to True when it is nonzero. An empty path has already
            ' returned above, so the file is always opened at this point.
            If TraceFilePath.Length Then
                ' FileShare.Write allows other writers to keep the same log file open while this
                ' stream appends to it.
                TraceFile = File.Open(TraceFilePath, FileMode.Append, FileAccess.Write, FileShare.Write)
                TraceFile.Write(System.Text.Encoding.Unicode.GetBytes(msgline), 0, System.Text.Encoding.Unicode.GetByteCount(msgline))
                TraceFile.Write(System.Text.Encoding.Unicode.GetBytes(vbNewLine), 0, System.Text.Encoding.Unicode.GetByteCount(vbNewLine))
                TraceFile.Flush()
            End If
        End If

        If Not TraceFile Is Nothing Then

            ' SuppressMsgBox skips the popup for one message while still writing that message to
            ' the file.
            If TraceMsgBox And SuppressMsgBox = False Then
                MsgBox(Message, MsgBoxStyle.OkOnly, AssemblyTitle(True))
            End If

            Message = MyAssembly.GetName().Name & ": " & Message & vbNewLine
            TraceFile.Write(System.Text.Encoding.Unicode.GetBytes(Message), 0, System.Text.Encoding.Unicode.GetByteCount(Message))
            TraceFile.Flush()

        End If

    End Sub

End Class
