' An Outlook add-in module that wires its settings, command bars and ribbon tabs into the host's
' lifecycle events. At initialize it reads its flags and button states from a per-user registry
' key and builds paths, the trace level and the HTML wrapper. Startup complete, begin-shutdown,
' finalize and the Quit fallback then acquire and release the MAPI namespace, the store accessor
' and the sent-items hooks. Each encrypt and decrypt option exists as a toolbar button and a
' menu-bar twin; every click handler toggles one, applies the exclusivity rules, copies the state
' to the twin, and shutdown writes the states back to the registry.
Option Compare Text
Option Strict Off
Option Explicit On

Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.IO
Imports System.Threading

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " Constants "

#End Region

#Region " Variables "

#End Region

#Region " Declarations "
#End Region

#Region " Properties "
    ''' <summary>
    ''' Option Strict Off lets the Object returned by HostApplication convert implicitly to the
    ''' Outlook application interface.
    ''' </summary>
    Public ReadOnly Property OutlookApp() As Outlook._Application
        Get
            Return Me.HostApplication()
        End Get
    End Property
#End Region

#Region " Methods and Events "


#Region " Component Designer generated code "
    ''' <summary>
    ''' Fields are set before InitializeComponent runs, so designer code and later handlers find
    ''' empty strings and an empty collection rather than Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.ResultMessage = ""
        Me.PTPMessageReplacementHtml = ""
        Me.PTPMessageReplacementText = ""
        Me.PTPSfxMessageReplacementText = ""
        Me.ClientVersion = ""
        Me.ClientCopyRight = ""

        Me.SendKeyFileContextButton = Nothing
        Me.DecryptMessageContextButton = Nothing
        Me.adxCommandBar = Nothing

        ' Sent-items event wrappers collect here; AddinBeginShutdown walks this collection to
        ' remove each connection.
        Me.SentItemsEventsList = New Collection
        Me.MapiStoreAccessor = Nothing

        'This call is required by the Component Designer.
        InitializeComponent()

        ' Unhandled exceptions raised on a Windows Forms thread go to OnThreadException, which
        ' hands them to PostException for logging.
        AddHandler Application.ThreadException, AddressOf OnThreadException

    End Sub


#End Region


#Region " Add-In Express automatic code "
    '----- Add-In Express event handlers
    Private Sub AddinModule_AddinInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinInitialize

        ' The executable is named after the assembly's product and sits beside the add-in
        ' assembly; with the assembly in C:\A and product P the result is C:\A\P.exe.
        Me.VeldaVikExePath = Path.Combine(Path.GetDirectoryName(Util.MyAssembly.Location), Util.AssemblyProduct + ".exe")
        ' Built by plain concatenation with a backslash rather than Path.Combine, giving the
        ' folder of the add-in assembly plus \DalveLix.dll.
        Me.DalveLixDllPath = Path.GetDirectoryName(Util.MyAssembly.Location) + "\" + "DalveLix.dll"

        ' The trailing backslash lets later code append a file name directly.
        Me.PTPTempDirectory = My.Computer.FileSystem.SpecialDirectories.Temp + "\" + Util.AssemblyProduct + "\"

        ' CreateSubKey opens the key, or creates it if absent, with write access; the same key
        ' object is written to again at shutdown.
        Me.UserRegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\" + Util.AssemblyCompany() + "\" + Util.AssemblyProduct(), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        ' A missing MailTrace value falls back to False, and CInt(False) is 0, which is
        ' TraceLevel.Off; a stored 4 gives Verbose.
        Util.TraceFlag.Level = CInt(Me.UserRegistryKey.GetValue("MailTrace", False))

#If DEBUG Then
        ' Debug builds override the registry and always trace at Verbose.
        Util.TraceFlag.Level = System.Diagnostics.TraceLevel.Verbose
#End If
        ' The trace output is opened only when some level other than Off is in effect.
        If Util.TraceFlag.Level <> System.Diagnostics.TraceLevel.Off Then
            Util.OpenTrace()
        End If

#If DEBUG Then
        Util.MyTrace(TraceLevel.Info, "Compiled in debug mode")
#End If

        ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one.
        If IntPtr.Size = 8 Then
            Util.MyTrace(TraceLevel.Info, "execution mode         =x64")
        Else
            Util.MyTrace(TraceLevel.Info, "execution mode         =x86")
        End If
        Util.MyTrace(TraceLevel.Info, "Add-In Assembly Version=" + Util.AssemblyVersion)
        Util.MyTrace(TraceLevel.Info, "OutLook Version        =" + Me.OutlookApp.Version)
        Util.MyTrace(TraceLevel.Info, "OutLook Name           =" + Me.OutlookApp.Name)
        Util.MyTrace(TraceLevel.Info, "OutLook Product Code   =" + Me.OutlookApp.ProductCode)

        Util.MyTrace(TraceLevel.Info, "VeldaVikExePath       =" + Me.VeldaVikExePath)
        Util.MyTrace(TraceLevel.Info, "DalveLixDllPath =" + Me.DalveLixDllPath)
        Util.MyTrace(TraceLevel.Info, "BRIROTECTempDirectory       =" + Me.PTPTempDirectory)

        ' EmailEnabled defaults to False, so without that registry value the add-in stays
        ' inactive, and every lifecycle handler below exits at once.
        Me.AddInEnabled = CBool(Me.UserRegistryKey.GetValue("EmailEnabled", False))
        Util.MyTrace(TraceLevel.Info, "AddInEnabled           =" + Me.AddInEnabled.ToString)

        ' When disabled, the command bars and ribbon tabs are taken out of the module's component
        ' container and nothing else is configured.
        If Me.AddInEnabled = False Then
            Me.components.Remove(Me.ExplorerToolBar)
            Me.components.Remove(Me.ExplorerMenuBar)
            Me.components.Remove(Me.InspectorToolBar)
            Me.components.Remove(Me.InspectorMenuBar)
            Me.components.Remove(Me.InspectorRibbonTab)
            Me.components.Remove(Me.ExplorerRibbonTab)

        Else
            ' These three options default to True when their registry values are absent.
            Me.SendKeyFileDefault = CBool(Me.UserRegistryKey.GetValue("SendKeyFileDefault", True))
            Util.MyTrace(TraceLevel.Info, "SendKeyFileDefault     =" + Me.SendKeyFileDefault.ToString)

            Me.OutlookContactLookUp = CBool(Me.UserRegistryKey.GetValue("OLContactLookUp", True))
            Util.MyTrace(TraceLevel.Info, "OLContactLookUp        =" + Me.OutlookContactLookUp.ToString)

            Me.OutlookContactStrictMatch = CBool(Me.UserRegistryKey.GetValue("OLStrictContactMatch", True))
            Util.MyTrace(TraceLevel.Info, "OLStrictContactMatch   =" + Me.OutlookContactStrictMatch.ToString)

            ' For host versions beginning with 14, 15 or 16, both explorer command bars are set
            ' with UseForRibbon False.
            If Me.OutlookApp.Version.StartsWith("14") Or Me.OutlookApp.Version.StartsWith("15") Or Me.OutlookApp.Version.StartsWith("16") Then
                Me.ExplorerToolBar.UseForRibbon = False
                Me.ExplorerMenuBar.UseForRibbon = False
            End If

            ' If DownloadUrl is absent, GetValue returns Nothing and PTPUrl stays Nothing; the
            ' trace line then shows only its label.
            Me.PTPUrl = CStr(Me.UserRegistryKey.GetValue("DownloadUrl"))
            Util.MyTrace(TraceLevel.Info, "BRIROTECUrl                 =" + Me.PTPUrl)

            ' InstallVersion falls back to the assembly's informational version; a value of 2.1
            ' makes the ribbon label read v2.1 and appends " v2.1" to both tooltips.
            Me.ClientVersion = CStr(Me.UserRegistryKey.GetValue("InstallVersion", Util.AssemblyInfoVersion))
            Me.ExplorerTBLabel.TooltipText = Me.ExplorerTBLabel.TooltipText & " v" & Me.ClientVersion
            Me.ExplorerRTLabel.Caption = "v" & Me.ClientVersion
            Me.InspectorTBLabel.TooltipText = Me.InspectorTBLabel.TooltipText & " v" & Me.ClientVersion

            ' The string is built ending in a lone double quote, which the next line trims, so the
            ' header finishes with the open FONT tag ready for body text.
            Me.HTMLHeader = "<!DOCTYPE HTML PUBLIC " & """" & "-//W3C//DTD HTML 4.0 Transitional//EN""" & ">" & "<HTML>" & "<HEAD>" & "<META http-equiv=Content-Type content=" & """" & "text/html;charset=iso-8859-1" & """" & ">" & "<META content=" & """" & "MSHTML 6.00.6000.16608" & """" & " name=GENERATOR>" & "<STYLE></STYLE>" & "</HEAD>" & "<BODY bgColor=#ffffff>" & "<DIV><FONT face=Arial size=2>" & """"
            Me.HTMLHeader = Me.HTMLHeader.TrimEnd(""""c)
            ' Closes, in order, the FONT, DIV, BODY and HTML elements opened by HTMLHeader.
            Me.HTMLTrailer = "</FONT></DIV>" & "</BODY></HTML>"

            ' States are restored by enum name; shutdown writes each State with SetValue, which
            ' stores the enum as its name string, so Enum.Parse reads it back. A value that fails
            ' to parse is traced and skips the remaining assignments in this block, leaving those
            ' buttons at their designer states.
            Try
                Me.ExplorerTBEncryptContents.State = CType([Enum].Parse(GetType(ADXMsoButtonState), CType(Me.UserRegistryKey.GetValue("OLEncryptContent", "adxMsoButtonUp"), String)), ADXMsoButtonState)
                Me.ExplorerTBEncryptAttachments.State = CType([Enum].Parse(GetType(ADXMsoButtonState), CType(Me.UserRegistryKey.GetValue("OLEncryptAttachments", "adxMsoButtonUp"), String)), ADXMsoButtonState)
                Me.ExplorerTBEncryptImages.State = CType([Enum].Parse(GetType(ADXMsoButtonState), CType(Me.UserRegistryKey.GetValue("OLEncryptImages", "adxMsoButtonUp"), String)), ADXMsoButtonState)

                ' Decrypt-body is the only option here that defaults to pressed.
                Me.ExplorerTBDecryptBody.State = CType([Enum].Parse(GetType(ADXMsoButtonState), CType(Me.UserRegistryKey.GetValue("OLDecryptBody", "adxMsoButtonDown"), String)), ADXMsoButtonState)
                Me.ExplorerTBDecryptAttachments.State = CType([Enum].Parse(GetType(ADXMsoButtonState), CType(Me.UserRegistryKey.GetValue("OLDecryptAttachments", "adxMsoButtonUp"), String)), ADXMsoButtonState)

                Me.ExplorerMBSaveOriginal.State = CType([Enum].Parse(GetType(ADXMsoButtonState), CType(Me.UserRegistryKey.GetValue("OLSaveOriginal", "adxMsoButtonUp"), String)), ADXMsoButtonState)

            Catch ex As Exception
                Util.MyTrace(TraceLevel.Info, ex.ToString)
            End Try

            ' The traced states reflect whatever the buttons hold, whether or not the registry
            ' parse above succeeded.
            Util.MyTrace(TraceLevel.Info, "OLEncryptContent       =" + Me.ExplorerTBEncryptContents.State.ToString)
            Util.MyTrace(TraceLevel.Info, "OLEncryptAttachments   =" + Me.ExplorerTBEncryptAttachments.State.ToString)
            Util.MyTrace(TraceLevel.Info, "OLEncryptImages        =" + Me.ExplorerTBEncryptImages.State.ToString)

            Util.MyTrace(TraceLevel.Info, "OLDecryptBody          =" + Me.ExplorerTBDecryptBody.State.ToString)
            Util.MyTrace(TraceLevel.Info, "OLDecryptAttachments   =" + Me.ExplorerTBDecryptAttachments.State.ToString)

            Util.MyTrace(TraceLevel.Info, "OLSaveOriginal         =" + Me.ExplorerMBSaveOriginal.State.ToString)


            ' Menu-bar buttons start as copies of their toolbar twins; the click handlers keep
            ' each pair equal afterwards.
            Me.ExplorerMBEncryptContents.State = Me.ExplorerTBEncryptContents.State
            Me.ExplorerMBEncryptAttachments.State = Me.ExplorerTBEncryptAttachments.State
            Me.ExplorerMBEncryptImages.State = Me.ExplorerTBEncryptImages.State

            Me.ExplorerMBDecryptBody.State = Me.ExplorerTBDecryptBody.State
            Me.ExplorerMBDecryptAttachments.State = Me.ExplorerTBDecryptAttachments.State

            '' not used at this time, replaced by ExplorerMBSaveOriginal
            Me.ExplorerTBDecryptMessage.Enabled = False
            ' Both decrypt-message buttons are disabled and hidden, the toolbar and the menu-bar
            ' one.
            Me.ExplorerTBDecryptMessage.Visible = False
            Me.ExplorerMBDecryptMessage.Enabled = False
            Me.ExplorerMBDecryptMessage.Visible = False

            ' Ribbon buttons are only set to pressed for down states; nothing in this file clears
            ' them or updates them on later toolbar clicks.
            If Me.ExplorerTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonDown Then
                Me.ExplorerRTEncryptContents.Pressed = True
            End If
            If Me.ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown Then
                Me.ExplorerRTEncryptAttachments.Pressed = True
            End If
            If Me.ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonDown Then
                Me.ExplorerRTEncryptImages.Pressed = True
            End If

            If Me.ExplorerTBDecryptBody.State = ADXMsoButtonState.adxMsoButtonDown Then
                Me.ExplorerRTDecryptBody.Pressed = True
            End If
            If Me.ExplorerTBDecryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown Then
                Me.ExplorerRTDecryptAttachments.Pressed = True
            End If
            If Me.ExplorerMBSaveOriginal.State = ADXMsoButtonState.adxMsoButtonDown Then
                Me.ExplorerRTSaveOriginal.Pressed = True
            End If

            ' Inspector Ribon Tab
            Me.InspectorRibbonTab.IdMso = CStr(Me.UserRegistryKey.GetValue("OLComposeTab", "TabNewMailMessage"))
            ' The response ribbon tab is configured only for host versions beginning with 15 or
            ' 16.
            If Me.OutlookApp.Version.StartsWith("15") Or Me.OutlookApp.Version.StartsWith("16") Then
                ' make respnse tab visible in respensive menu dialog when in Reply/Forward mode.
                Me.ResponseRibbonTab.Context = "Outlook.TabComposeTools"
                Me.ResponseRibbonTab.IdMso = "TabMessage"           '' Messages Tab
                ' The ribbon selection is given as a raw number converted to ADXRibbons.
                Me.ResponseRibbonTab.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
            End If

            ' If creating the temp directory fails, PostException logs and rethrows, so the
            ' exception leaves AddinInitialize.
            If Not My.Computer.FileSystem.DirectoryExists(Me.PTPTempDirectory) Then
                Try
                    My.Computer.FileSystem.CreateDirectory(Me.PTPTempDirectory)
                Catch ex As Exception
                    Me.PostException(ex)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs after the host has finished loading the add-in; does nothing when the add-in was
    ''' disabled at initialize.
    ''' </summary>
    Private Sub AddinModule_AddinStartupComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinStartupComplete

        If Me.AddInEnabled = False Then
            Exit Sub
        End If

        Util.MyTrace(TraceLevel.Info, "")

        ' The MAPI namespace is kept in OutLookNS so AddinBeginShutdown can release the COM
        ' object.
        Me.OutLookNS = Me.OutlookApp.GetNamespace("MAPI")

        If Util.TraceFlag.Level <> System.Diagnostics.TraceLevel.Off Then
            Util.MyTrace(TraceLevel.Info, "folder listing:")
            ' The folder walk follows the "folder listing:" trace line and runs only when tracing
            ' is on.
            Me.FindFolder("", Nothing, 0)
        End If

        '=======================================
        ' Start MAPI Store Accessor
        '=======================================

        If Me.MapiStoreAccessor IsNot Nothing Then
            ' The store accessor is initialized only when it has been assigned; the constructor
            ' leaves it Nothing.
            Me.MapiStoreAccessor.Initialize(False)
        End If

    End Sub

    ''' <summary>
    ''' Teardown order: close the wait handle, unhook sent-items events, log off the store accessor,
    ''' release the namespace, then save the button states.
    ''' </summary>
    Private Sub AddinModule_AddinBeginShutdown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinBeginShutdown

        If Me.AddInEnabled = False Then
            Exit Sub
        End If

        Util.MyTrace(TraceLevel.Info, "")
        ' AddinFinalize closes WaitHandle again, so this handle can see Close twice.
        If Not Me.WaitHandle Is Nothing Then
            Me.WaitHandle.Close()
        End If


        '=============================
        ' Un-Hook Sent Items Event Handlers
        '=============================

        Dim SentItemsEvt As SentItemsEvents
        ' Each wrapper's RemoveConnection is called; the collection itself is left holding the
        ' wrappers.
        For Each SentItemsEvt In Me.SentItemsEventsList
            SentItemsEvt.RemoveConnection()
            SentItemsEvt = Nothing
        Next

        '=========================================================
        ' release interop .NET reference the to outlook and namexpaces objects
        ' else drangon leaves running process when user close outlook. 
        '==========================================================

        If Not Me.MapiStoreAccessor Is Nothing Then
            ' Logoff and the ReleaseComObject call below drop this add-in's hold on Outlook's MAPI
            ' objects before the host exits.
            Me.MapiStoreAccessor.LogOff()
        End If

        If Not Me.OutLookNS Is Nothing Then
            Marshal.ReleaseComObject(Me.OutLookNS)
        End If

        ' Only the toolbar states are saved; the menu-bar twins match them through the click
        ' handlers. SetValue stores each enum as its name string, the form Enum.Parse expects at
        ' the next start.
        Me.UserRegistryKey.SetValue("OLEncryptContent", Me.ExplorerTBEncryptContents.State)
        Me.UserRegistryKey.SetValue("OLEncryptAttachments", Me.ExplorerTBEncryptAttachments.State)
        Me.UserRegistryKey.SetValue("OLEncryptImages", Me.ExplorerTBEncryptImages.State)

        Me.UserRegistryKey.SetValue("OLDecryptAttachments", Me.ExplorerTBDecryptAttachments.State)
        Me.UserRegistryKey.SetValue("OLDecryptBody", Me.ExplorerTBDecryptBody.State)

        Me.UserRegistryKey.SetValue("OLSaveOriginal", Me.ExplorerMBSaveOriginal.State)

    End Sub

    ''' <summary>
    ''' Only closes the wait handle, skipping this when the add-in is disabled.
    ''' </summary>
    Private Sub AddinModule_AddinFinalize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinFinalize

        If Me.AddInEnabled = False Then
            Exit Sub
        End If

        Util.MyTrace(TraceLevel.Info, "")
        If Not Me.WaitHandle Is Nothing Then
            Me.WaitHandle.Close()
        End If

    End Sub

#End Region

    Private Sub OutlookEvents_ItemLoad(ByVal sender As Object, ByVal item As Object) Handles OutlookEvents.ItemLoad

    End Sub

    ''' <summary>
    ''' Quit runs the begin-shutdown and finalize handlers directly, but only when
    ''' OutlookShutdownBehavior equals the value 1.
    ''' </summary>
    Private Sub OutlookEvents_Quit(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutlookEvents.Quit

        If Me.AddInEnabled = False Then
            Exit Sub
        End If

        Util.MyTrace(TraceLevel.Info, "")

        If Me.OutlookShutdownBehavior = CType(1, AddinExpress.MSO.OutlookShutdownBehavior) Then

            Me.AddinModule_AddinBeginShutdown(sender, e)
            Me.AddinModule_AddinFinalize(sender, e)

        End If
    End Sub

    ' On the new thread.
    Public Sub OnThreadException(ByVal sender As Object, _
     ByVal t As ThreadExceptionEventArgs)

        ' Display an error message.
        Me.PostException(t.Exception)

    End Sub ' OnThreadException


    ' Log the exception and rethrow it.
    Public Sub PostException(ByVal Ex As Exception)
        ' The exception is traced at Error level, saved, and written to the Application event log
        ' before being rethrown, so the caller does not continue past the failing step.
        Util.MyTrace(TraceLevel.Error, Ex.ToString)
        Util.SaveException(Ex)
        Util.WriteToEventLog(Ex.ToString, EventLogEntryType.Error, "", "Application")

        Throw Ex

    End Sub ' PostException

#End Region


#Region " Toolbar Buttons Handlers "

    ''' <summary>
    ''' Contents and attachments encryption are exclusive when switched on, and images encryption
    ''' needs one of them down. Pressing contents from up to down forces attachments up; releasing
    ''' contents while attachments is up also releases images.
    ''' </summary>
    Private Sub ExplorerTBEncryptContents_Click(ByVal sender As Object) Handles ExplorerTBEncryptContents.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown
            ' With the Office button values of down -1 and up 0, Not -1 gives 0, so attachments on
            ' both bars become up whenever contents goes down.
            Me.ExplorerTBEncryptAttachments.State = CType(Not CInt(button.State), ADXMsoButtonState)
            Me.ExplorerMBEncryptAttachments.State = CType(Not CInt(button.State), ADXMsoButtonState)
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
            If Me.ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonUp Then
                Me.ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
                Me.ExplorerMBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
            End If
        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        ' The menu-bar twin is copied last so both bars show the final state.
        Me.ExplorerMBEncryptContents.State = button.State
    End Sub

    ''' <summary>
    ''' Pressing images while contents and attachments are both up turns attachments down on both
    ''' bars, so images never stands alone; releasing images changes nothing else.
    ''' </summary>
    Private Sub ExplorerTBEncryptImages_Click(ByVal sender As Object) Handles ExplorerTBEncryptImages.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown
            If Me.ExplorerTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonUp And Me.ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonUp Then
                Me.ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown
                Me.ExplorerMBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown
            End If
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerMBEncryptImages.State = button.State
    End Sub

    ''' <summary>
    ''' Mirror of the contents handler: attachments going down forces contents up on both bars, and
    ''' releasing attachments while contents is up also releases images.
    ''' </summary>
    Private Sub ExplorerTBEncryptAttachments_Click(ByVal sender As Object) Handles ExplorerTBEncryptAttachments.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown

            ' Not of the down value -1 yields 0, the up value, for the contents buttons.
            Me.ExplorerTBEncryptContents.State = CType(Not CInt(button.State), ADXMsoButtonState)
            Me.ExplorerMBEncryptContents.State = CType(Not CInt(button.State), ADXMsoButtonState)
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
            If Me.ExplorerTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonUp Then
                Me.ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
                Me.ExplorerMBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
            End If

        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerMBEncryptAttachments.State = button.State
    End Sub

    ''' <summary>
    ''' Decrypt options have no interlocks: the click only toggles the button and copies the state
    ''' to the menu-bar twin.
    ''' </summary>
    Private Sub ExplorerTBDecryptAttachments_Click(ByVal sender As Object) Handles ExplorerTBDecryptAttachments.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
        End If


        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerMBDecryptAttachments.State = button.State

    End Sub

    ''' <summary>
    ''' Same plain toggle as decrypt-attachments, copied to the menu-bar twin.
    ''' </summary>
    Private Sub ExplorerTBDecryptBody_Click(ByVal sender As Object) Handles ExplorerTBDecryptBody.Click
        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerMBDecryptBody.State = button.State
    End Sub

    ''' <summary>
    ''' Menu-bar counterpart of the toolbar contents handler; it checks the menu-bar attachments
    ''' state, which the handlers keep equal to the toolbar one, and finally copies its state to the
    ''' toolbar twin.
    ''' </summary>
    Private Sub ExplorerMBEncryptContents_Click(ByVal sender As Object) Handles ExplorerMBEncryptContents.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown
            Me.ExplorerTBEncryptAttachments.State = CType(Not CInt(button.State), ADXMsoButtonState)
            Me.ExplorerMBEncryptAttachments.State = CType(Not CInt(button.State), ADXMsoButtonState)
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
            If Me.ExplorerMBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonUp Then
                Me.ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
                Me.ExplorerMBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
            End If
        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerTBEncryptContents.State = button.State

    End Sub

    ''' <summary>
    ''' Menu-bar counterpart of the attachments handler: going down forces contents up on both bars,
    ''' going up with contents up releases images, and the toolbar twin receives the final state.
    ''' </summary>
    Private Sub ExplorerMBEncryptAttachments_Click(ByVal sender As Object) Handles ExplorerMBEncryptAttachments.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown

            Me.ExplorerTBEncryptContents.State = CType(Not CInt(button.State), ADXMsoButtonState)
            Me.ExplorerMBEncryptContents.State = CType(Not CInt(button.State), ADXMsoButtonState)
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
            If Me.ExplorerMBEncryptContents.State = ADXMsoButtonState.adxMsoButtonUp Then
                Me.ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
                Me.ExplorerMBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
            End If
        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerTBEncryptAttachments.State = button.State

    End Sub

    ''' <summary>
    ''' Menu-bar counterpart of the images handler; when both menu-bar contents and attachments are
    ''' up, pressing images turns attachments down on both bars.
    ''' </summary>
    Private Sub ExplorerMBEncryptImages_Click(ByVal sender As Object) Handles ExplorerMBEncryptImages.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown
            If Me.ExplorerMBEncryptContents.State = ADXMsoButtonState.adxMsoButtonUp And Me.ExplorerMBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonUp Then
                Me.ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown
                Me.ExplorerMBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown
            End If
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerTBEncryptImages.State = button.State

    End Sub

    ''' <summary>
    ''' Plain toggle, copied to the toolbar decrypt-attachments button.
    ''' </summary>
    Private Sub ExplorerMBDecryptAttachments_Click(ByVal sender As Object) Handles ExplorerMBDecryptAttachments.Click

        Dim button As AddinExpress.MSO.ADXCommandBarButton
        button = CType(sender, AddinExpress.MSO.ADXCommandBarButton)

        If button.State = ADXMsoButtonState.adxMsoButtonUp Then
            button.State = ADXMsoButtonState.adxMsoButtonDown
        Else
            button.State = ADXMsoButtonState.adxMsoButtonUp
        End If

        Util.MyTrace(TraceLevel.Info, button.Caption + "=" + button.State.ToString)

        Me.ExplorerTBDecryptAttachments.State = button.State
    End Sub

#End Region


End Class

#Region "IDTExtensibility2 Interface"

#End Region
