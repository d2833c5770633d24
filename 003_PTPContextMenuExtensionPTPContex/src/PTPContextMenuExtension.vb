' Adds a "Person To Person" cascading context menu to the shell for files and folders, and hands
' the chosen command to the VeldaVik client. OnInitialize records the client and DLL paths.
' OnGetMenuItems builds owner-drawn sub-items whose verbs OnMeasureMenuItem and OnDrawMenuItem
' size and paint, and OnExecuteMenuItem turns the clicked verb, modifier flags and selected paths
' into a request for RunProcess. RunProcess either starts the client with a command-line switch
' or, when a process with this assembly's product name is already running, passes the request over
' .NET remoting. Option Compare Text makes the = string comparisons here, such as verbs and file
' extensions, case-insensitive.
Option Compare Text
Imports LogicNP.EZShellExtensions
Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports System.Drawing
Imports System.Windows.Forms
''' <summary>
''' The target attributes apply the menu to any file extension and to folders. The Guid is the COM
''' class id written at registration, so it must stay fixed for an installed copy to keep working.
''' </summary>
<TargetExtensionAttribute("*", False), _
 TargetExtensionAttribute("Folder", False), _
 ComVisible(True), _
 Guid("95ACC88F-5120-4858-8AF7-C192F291CB9D")> Public Class PTPContextMenuExtension
    Inherits ContextMenuExtension

    ''' <summary>
    ''' Filled in by OnInitialize and passed to RunProcess as the program to start.
    ''' </summary>
    Dim VeldaVikExePath As String = ""
    Dim PTPContextMenuDllPath As String = ""
    ''' <summary>
    ''' OnGetMenuItems adds the Vault item only while this is True, and that item shifts the index
    ''' of every later item by one.
    ''' </summary>
    Dim VaultEnabled As Boolean
    Protected Overrides Function OnInitialize() As Boolean

        ' The client exe is expected in the same folder as this DLL. The path is joined with the
        ' system's separator: Mono finds the client's libraries beside a path so written only.
        VeldaVikExePath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "VeldaVik.exe")
        ' For a DLL in C:\Tools this gives C:\Tools\PTPContextMenuExtension.dll, so RunProcess
        ' loads C:\Tools\PTPContextMenuExtension.dll.config.
        PTPContextMenuDllPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\PTPContextMenuExtension.dll"
        VaultEnabled = True
        Return True   ' The class will not get used if this returns False
    End Function

    ''' <summary>
    ''' Builds one parent item with a submenu whose entries depend on the selection, and logs any
    ''' exception instead of letting it reach the shell.
    ''' </summary>
    Protected Overrides Sub OnGetMenuItems(ByVal e As GetMenuitemsEventArgs)
        Dim MenuCounter As Integer
        Try
            'Write only one menu item with the filename after it
            Dim Filename As String
            ' Three files give "3 items", and C:\docs\a.txt gives "'a.txt'". An empty selection,
            ' or a single path with no file-name part such as a drive root, adds no menu at all.
            If TargetFiles.Length > 1 Then
                Filename = TargetFiles.Length.ToString & " items"
            ElseIf TargetFiles.Length = 1 AndAlso System.IO.Path.GetFileName(TargetFiles(0)).Length > 0 Then
                Filename = "'" & Path.GetFileName(TargetFiles(0)) & "'"
            Else
                Exit Sub
            End If
            'Create the parent menu item
            'e.Menu.AddItem is used to add the parent item
            'SubMenu is a built in object of ContextMenuExtension so no need to create it
            'Use the same routine to create SubMenuItems
            Dim WorkingMenu As ShellMenuItem
            Dim SubMenu As ShellMenuItem
            ' OwnerDraw routes sizing and painting to OnMeasureMenuItem and OnDrawMenuItem, which
            ' pick the icon by the verb given here.
            WorkingMenu = e.Menu.AddItem("Person To Person", "parentitem", "Person To Person Encryption")
            WorkingMenu.HasSubMenu = True
            WorkingMenu.OwnerDraw = True
            ' MenuCounter starts at 0. With the vault on and a non-PTP file, the indexes run addpl
            ' 0, addvault 1, separator 2, sign 3, sign-mail 4, separator 5, encrypt 6,
            ' encrypt-mail 7, separator 8, encryptsfx 9, encryptsfx-mail 10.
            SubMenu = WorkingMenu.SubMenu.InsertItem("Add " & Filename & " to Processing List", "addpl", "Add the selected items to the PTP Processing List", MenuCounter)
            SubMenu.OwnerDraw = True
            If VaultEnabled Then
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("Add " & Filename & " to Vault", "addvault", "Add the selected items to the PTP Vault", MenuCounter)
                SubMenu.OwnerDraw = True
            End If
            'Create the menu separator
            MenuCounter = MenuCounter + 1
            SubMenu = WorkingMenu.SubMenu.InsertItem("", MenuCounter)
            SubMenu.Separator = True
            'If the file selected is a PTP file, create the Decrypt Menu item
            If TargetFiles.Length = 1 And (Path.GetExtension(TargetFiles(0)) = ".ptp" Or Path.GetExtension(TargetFiles(0)) = ".ptpz") Then
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("Decrypt " & Filename, "decrypt", "Decrypt the selected PTP file", MenuCounter)
                SubMenu.OwnerDraw = True
            Else
                'Create the Sign menu items
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("Sign " & Filename, "sign", "Sign the selected items", MenuCounter)
                SubMenu.OwnerDraw = True
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("Sign & Email " & Filename, "sign-mail", "Sign the selected items and email the .ptp file(s)", MenuCounter)
                SubMenu.OwnerDraw = True

                'Create the menu separator
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("", MenuCounter)
                SubMenu.Separator = True

                'Create the Encrypt menu items
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("Encrypt " & Filename, "encrypt", "Encrypt the selected items", MenuCounter)
                SubMenu.OwnerDraw = True
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("Encrypt & Email " & Filename, "encrypt-mail", "Encrypt the selected items and email the .ptp file", MenuCounter)
                SubMenu.OwnerDraw = True

                'Create the menu separator
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("", MenuCounter)
                SubMenu.Separator = True

                'Create the EncryptSfx menu items
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("AutoCrypt " & Filename, "encryptsfx", "Encrypt the selected items into an AutoCrypt Self-Decrypting file", MenuCounter)
                SubMenu.OwnerDraw = True
                MenuCounter = MenuCounter + 1
                SubMenu = WorkingMenu.SubMenu.InsertItem("AutoCrypt & Email " & Filename, "encryptsfx-mail", "Encrypt the selected items into an AutoCrypt Self-Decrypting file and email that file", MenuCounter)
                SubMenu.OwnerDraw = True
            End If
        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Error, , "Application")
        End Try
    End Sub

    ''' <summary>
    ''' Sends the clicked verb plus modifier suffixes and all selected paths to RunProcess, using
    ''' the first target's folder as the working folder.
    ''' </summary>
    Protected Overrides Function OnExecuteMenuItem(ByVal e As ExecuteItemEventArgs) As Boolean
        Dim FirstTargetName As String = ""
        Dim TargetList As String = ""
        Dim Counter As Integer
        'Use OS clues to see if we should alter the normal operation
        'A Shift key should give extra options
        If (e.Flags And &H40000000) <> 0 Then
            TargetList = TargetList + "+control"
        End If
        If (e.Flags And &H10000000) <> 0 Then
            TargetList = TargetList + "+shift"
        End If
        ' An empty TargetFiles makes TargetFiles(0) throw, and the catch logs it with the exe
        ' path.
        Try
            'Create the Targetfiles list and start a new process
            For Counter = 0 To TargetFiles.Length - 1
                If Counter = 0 Then
                    'First file is different than subsequent files
                    FirstTargetName = TargetFiles(Counter)
                Else
                    FirstTargetName = FirstTargetName + "|" + TargetFiles(Counter)
                End If
            Next Counter
            'e.MenuItem.Verb is the verb from the selected menu item
            RunProcess(VeldaVikExePath, e.MenuItem.Verb + TargetList, FirstTargetName, Path.GetDirectoryName(TargetFiles(0)))
        Catch ex As Exception
            WriteToEventLog(ex.ToString & vbCrLf & "1:" & VeldaVikExePath, EventLogEntryType.Error, , "Application")
        End Try
        ' Returns True even when the request failed and was only logged.
        Return True
    End Function

    Protected Overrides Sub OnMeasureMenuItem(ByVal e As EZSMeasureItemEventArgs)
        ' notice that e is also MeasureItemEventArgs
        e.ItemHeight = SystemInformation.MenuHeight
        ' The 18 pixels leave room for the 16-pixel image drawn at x = 1 before the caption at x =
        ' 17. A caption 100 pixels wide gives an item 118 wide.
        e.ItemWidth = 18 + CInt(e.Graphics.MeasureString(e.MenuItem.Caption, SystemInformation.MenuFont).Width)
    End Sub
    ''' <summary>
    ''' Paints the background, an optional 16x16 embedded image, the caption and the focus
    ''' rectangle, all from the top edge of e.Bounds. ImageName must be the exact manifest resource
    ''' name.
    ''' </summary>
    Public Sub DrawMenuItem(ByVal e As EZSDrawItemEventArgs, Optional ByVal ImageName As String = "")
        Try
            ' notice that e is also DrawItemEventArgs
            'By default, use the standard background
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Menu, e.Bounds)
            End If

            'Start drawing things
            Dim CurrentTop As Integer = e.Bounds.Top

            'Draw the Picture (if there is one)
            If ImageName.Length <> 0 Then
                ' If no resource has this name, the stream is Nothing and the Icon or Bitmap
                ' constructor throws. The catch then logs it, and the caption is not drawn.
                Dim PNG As System.IO.Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(ImageName)
                If ImageName.EndsWith("ico", StringComparison.InvariantCultureIgnoreCase) Then
                    ' Names ending in "ico" load as an Icon at the 16x16 size. Everything else
                    ' loads as a Bitmap and is scaled to 16x16 when drawn.
                    Dim IconImage = New Icon(PNG, New Size(16, 16))
                    e.Graphics.DrawIcon(IconImage, 1, CurrentTop + 2)
                    IconImage.Dispose()
                Else
                    Dim MenuIcon As New Bitmap(PNG)
                    ' The parameterless call makes the bitmap's default transparent colour
                    ' see-through, so its background does not cover the menu colour.
                    MenuIcon.MakeTransparent()
                    e.Graphics.DrawImage(MenuIcon, 1, CurrentTop + 2, 16, 16)
                    MenuIcon.Dispose()
                End If
                PNG.Close()
            End If

            'Display the caption
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' The caption colour follows the selected state so it stays readable on the
                ' highlight background filled above.
                e.Graphics.DrawString(e.MenuItem.Caption, SystemInformation.MenuFont, SystemBrushes.HighlightText, 17, CurrentTop + 2)
            Else
                e.Graphics.DrawString(e.MenuItem.Caption, SystemInformation.MenuFont, SystemBrushes.MenuText, 17, CurrentTop + 2)
            End If
            'Show the entire box when selected
            e.DrawFocusRectangle()
        Catch ex As Exception
            WriteToEventLog(ex.ToString, EventLogEntryType.Error, , "Application")
        End Try
    End Sub
    Protected Overrides Sub OnDrawMenuItem(ByVal e As EZSDrawItemEventArgs)
        ' Maps each verb set in OnGetMenuItems to its embedded image. The three mail verbs share
        ' Email.png, and any other verb gets a caption with no image.
        If e.MenuItem.Verb = "parentitem" Then
            DrawMenuItem(e, "PTPContextMenuExtension.VeldaVik.ico")
        ElseIf e.MenuItem.Verb = "sign" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Sign.png")
        ElseIf e.MenuItem.Verb = "sign-mail" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Email.png")
        ElseIf e.MenuItem.Verb = "encrypt" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Encrypt.png")
        ElseIf e.MenuItem.Verb = "encrypt-mail" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Email.png")
        ElseIf e.MenuItem.Verb = "encryptsfx" Then
            DrawMenuItem(e, "PTPContextMenuExtension.EncryptSfx.png")
        ElseIf e.MenuItem.Verb = "encryptsfx-mail" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Email.png")
        ElseIf e.MenuItem.Verb = "decrypt" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Decrypt.bmp")
        ElseIf e.MenuItem.Verb = "addpl" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Process.bmp")
        ElseIf e.MenuItem.Verb = "addvault" Then
            DrawMenuItem(e, "PTPContextMenuExtension.Vault.png")
        Else
            DrawMenuItem(e)
        End If
    End Sub
    ''' <summary>
    ''' Always returns an empty string. Failures are logged with the exe path and not raised.
    ''' </summary>
    Public Function RunProcess(ByVal ExeFile As String, ByVal Operation As String, ByVal TargetList As String, ByVal TargetFolder As String) As String
        Dim Arguments As String = ""
        Try
            ' The lookup uses this DLL's product name. A running process with that name gets the
            ' request over remoting instead of a second copy being started.
            Dim ProcessList = Process.GetProcessesByName(AssemblyProduct)
            If ProcessList.Length = 0 Then
                ' Operation "encrypt+shift" with targets "C:\a.txt|C:\b.txt" gives the argument
                ' /encrypt+shift="C:\a.txt|C:\b.txt". TargetFolder is used only on the remoting
                ' path.
                Arguments = "/" & Operation & "=""" & TargetList & """"
                Dim sta As New System.Diagnostics.ProcessStartInfo(ExeFile, Arguments)
                sta.ErrorDialog = True
                sta.UseShellExecute = False
                System.Diagnostics.Process.Start(sta)
            Else
                Try
                    ' Reads the remoting settings from the .config file beside this DLL, then
                    ' calls the already running client through the proxy.
                    RemotingConfiguration.Configure(PTPContextMenuDllPath & ".config", False)
                    Dim PTPLibrary As RemotingProxy.RemoteAccess = New RemotingProxy.RemoteAccess
                    PTPLibrary.SetContextMenuOperation(Operation, TargetList, TargetFolder, True)
                Catch ex As Exception
                    ' The retry skips configuration, so settings already loaded earlier in this
                    ' process are reused. A second failure is rethrown to the outer catch and
                    ' logged.
                    Try
                        Dim PTPLibrary As RemotingProxy.RemoteAccess = New RemotingProxy.RemoteAccess
                        PTPLibrary.SetContextMenuOperation(Operation, TargetList, TargetFolder, True)
                    Catch ex2 As Exception
                        Throw ex2
                    End Try
                End Try
            End If
        Catch ex As Exception
            WriteToEventLog(ex.ToString & vbCrLf & "2:" & ExeFile, EventLogEntryType.Error, , "Application")
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Run during COM registration and unregistration. Both register the fixed
    ''' PTPContextMenuExtension type with the shell-extension library whatever t is.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub Register(ByVal t As Type)
        ContextMenuExtension.RegisterExtension(GetType(PTPContextMenuExtension))
    End Sub

    <ComUnregisterFunction()> _
   Public Shared Sub UnRegister(ByVal t As Type)
        ContextMenuExtension.UnRegisterExtension(GetType(PTPContextMenuExtension))
    End Sub

    ''' <summary>
    ''' An empty AppName falls back to the assembly's product name. Every entry is written with
    ''' event id 100 and category 2.
    ''' </summary>
    Private Sub WriteToEventLog(ByVal Message As String, Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal AppName As String = "", Optional ByVal LogName As String = "Application")
        If AppName.Length = 0 Then
            AppName = AssemblyProduct()
        End If
        System.Diagnostics.EventLog.WriteEntry(AppName, Message, EventType, 100, 2)
    End Sub
    Public Function AssemblyProduct() As String
        ' Uses the first AssemblyProductAttribute on this assembly, and throws if none is present.
        Dim objApp() As AssemblyProductAttribute = CType(System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(AssemblyProductAttribute), True), AssemblyProductAttribute())
        Return objApp(0).Product
    End Function
    ''' <summary>
    ''' Works like AssemblyProduct, but reads the first AssemblyCompanyAttribute.
    ''' </summary>
    Public Function AssemblyCompany() As String
        Dim objApp() As AssemblyCompanyAttribute = CType(System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(AssemblyCompanyAttribute), True), AssemblyCompanyAttribute())
        Return objApp(0).Company
    End Function
End Class
