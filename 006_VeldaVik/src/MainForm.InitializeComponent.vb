#Region " Imports "

Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Deployment.Application
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Threading
Imports ControlLibrary
Imports System.Runtime.Remoting
Imports System.Diagnostics
Imports System.Diagnostics.FileVersionInfo
Imports System.Windows.Forms.AxHost
Imports HtmlAgilityPack

#End Region

#Region " Main Form "
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuLogin = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuLogout = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuChangeWorkingDirectory = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuRecentDirectories = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuKeyFile = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuKeyFileSend = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuExportContacts = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuImportContacts = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuExportDatabase = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuImportDatabase = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuBackup = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuPrinterSetup = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingsMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingsMenuSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingsMenuSharing = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingsMenuSave = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.SettingsMenuChangePassword = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuContents = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuEmailTrace = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator
        Me.HelpMenuRegister = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuRegisterAdmin = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuPurchase = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuDownload = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator
        Me.HelpMenuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusArea = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusProgressBar = New System.Windows.Forms.ToolStripProgressBar
        Me.StatusDate = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PageSetupDialog = New System.Windows.Forms.PageSetupDialog
        Me.SplitContainer = New System.Windows.Forms.SplitContainer
        Me.WorkingDirLabel = New System.Windows.Forms.Label
        Me.FilesCaptionBox = New System.Windows.Forms.TextBox
        Me.FileListBox = New System.Windows.Forms.ListView
        Me.FileListName = New System.Windows.Forms.ColumnHeader
        Me.FileListSize = New System.Windows.Forms.ColumnHeader
        Me.FileListModify = New System.Windows.Forms.ColumnHeader
        Me.FileListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FileListContextAdd = New System.Windows.Forms.ToolStripMenuItem
        Me.FileListContextVaultAdd = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparatorAdd = New System.Windows.Forms.ToolStripSeparator
        Me.FileListContextCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.FileListContextCopyPath = New System.Windows.Forms.ToolStripMenuItem
        Me.FileListContextCut = New System.Windows.Forms.ToolStripMenuItem
        Me.FileListContextPaste = New System.Windows.Forms.ToolStripMenuItem
        Me.FileListContextDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparatorNotepad = New System.Windows.Forms.ToolStripSeparator
        Me.FileListContextOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.FileListContextNotepad = New System.Windows.Forms.ToolStripMenuItem
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.PassPhraseLabel = New System.Windows.Forms.Label
        Me.PassPhraseBox = New System.Windows.Forms.TextBox
        Me.ProcessingListBox = New System.Windows.Forms.ListView
        Me.ProcessingListName = New System.Windows.Forms.ColumnHeader
        Me.ProcessingListSize = New System.Windows.Forms.ColumnHeader
        Me.ProcessingListModified = New System.Windows.Forms.ColumnHeader
        Me.ProcessingListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ProcessingListContextDecrypt = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparatorPLRemove = New System.Windows.Forms.ToolStripSeparator
        Me.ProcessingListContextRemove = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparatorPLOpen = New System.Windows.Forms.ToolStripSeparator
        Me.ProcessingListContextOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.ProcessingListContextOpenTracked = New System.Windows.Forms.ToolStripMenuItem
        Me.ProcessingListContextNotepad = New System.Windows.Forms.ToolStripMenuItem
        Me.ProcessingListContextOpenContainer = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparatorPLNew = New System.Windows.Forms.ToolStripSeparator
        Me.ProcessingListContextNew = New System.Windows.Forms.ToolStripMenuItem
        Me.ProcessingListContextRename = New System.Windows.Forms.ToolStripMenuItem
        Me.ProcessingLabel = New System.Windows.Forms.Label
        Me.UserIdInputBox = New System.Windows.Forms.TextBox
        Me.SDPasswordInputBox = New System.Windows.Forms.TextBox
        Me.SearchPictureBox = New System.Windows.Forms.PictureBox
        Me.SearchBox = New System.Windows.Forms.TextBox
        Me.DownloadCancelButton = New System.Windows.Forms.Button
        Me.DownloadButton = New System.Windows.Forms.Button
        Me.TagInputBox = New System.Windows.Forms.TextBox
        Me.EmailInputBox = New System.Windows.Forms.TextBox
        Me.ContactsLabel = New System.Windows.Forms.Label
        Me.ContactListBox = New System.Windows.Forms.ListView
        Me.UserID = New System.Windows.Forms.ColumnHeader
        Me.IDCode = New System.Windows.Forms.ColumnHeader
        Me.CreateDate = New System.Windows.Forms.ColumnHeader
        Me.Email = New System.Windows.Forms.ColumnHeader
        Me.SDPassword = New System.Windows.Forms.ColumnHeader
        Me.ContactListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ContactListMenuSendCommonKeyFile = New System.Windows.Forms.ToolStripMenuItem
        Me.ContactListMenuSendKeyFile = New System.Windows.Forms.ToolStripMenuItem
        Me.ContactListMenuNew = New System.Windows.Forms.ToolStripMenuItem
        Me.ContactListMenuDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolStripExit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLogin = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLogout = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripChangeWorkingDirectory = New System.Windows.Forms.ToolStripButton
        Me.ToolStripUpDirectory = New System.Windows.Forms.ToolStripButton
        Me.ToolStripRefresh = New System.Windows.Forms.ToolStripButton
        Me.ToolStripHome = New System.Windows.Forms.ToolStripButton
        Me.ToolStripWorkingDirPrev = New System.Windows.Forms.ToolStripButton
        Me.ToolStripWorkingDirNext = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripKeyFile = New System.Windows.Forms.ToolStripButton
        Me.ToolStripKeyFileMail = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSendInstall = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSettings = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSync = New System.Windows.Forms.ToolStripButton
        Me.ToolStripPrintScreen = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripHelp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSpacer = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripFinalSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripVault = New System.Windows.Forms.ToolStripButton
        Me.ToolStripClearProcessing = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripDecrypt = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripEncryptSfxMail = New System.Windows.Forms.ToolStripButton
        Me.ToolStripEncryptSfx = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripEncryptMail = New System.Windows.Forms.ToolStripButton
        Me.ToolStripEncrypt = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSignMail = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSign = New System.Windows.Forms.ToolStripButton
        Me.ProgressTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoActionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.WorkingDirectoryWatcher = New System.IO.FileSystemWatcher
        Me.LargeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.FileListContextMenu.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ProcessingListContextMenu.SuspendLayout()
        CType(Me.SearchPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContactListContextMenu.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        CType(Me.WorkingDirectoryWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.SettingsMenu, Me.HelpMenu})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(732, 24)
        Me.MenuStrip.TabIndex = 1
        Me.MenuStrip.Text = "MenuStrip1"
        '
        'FileMenu
        '
        Me.FileMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuLogin, Me.FileMenuLogout, Me.ToolStripSeparator2, Me.FileMenuChangeWorkingDirectory, Me.FileMenuRecentDirectories, Me.ToolStripSeparator5, Me.FileMenuKeyFile, Me.FileMenuKeyFileSend, Me.ToolStripSeparator8, Me.FileMenuExportContacts, Me.FileMenuImportContacts, Me.ToolStripSeparator13, Me.FileMenuExportDatabase, Me.FileMenuImportDatabase, Me.ToolStripSeparator14, Me.FileMenuBackup, Me.ToolStripSeparator15, Me.FileMenuPrinterSetup, Me.FileMenuPrint, Me.ToolStripSeparator1, Me.FileMenuExit})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.ShortcutKeyDisplayString = ""
        Me.FileMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.FileMenu.Size = New System.Drawing.Size(35, 20)
        Me.FileMenu.Text = "File"
        '
        'FileMenuLogin
        '
        Me.FileMenuLogin.Image = CType(resources.GetObject("FileMenuLogin.Image"), System.Drawing.Image)
        Me.FileMenuLogin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FileMenuLogin.Name = "FileMenuLogin"
        Me.FileMenuLogin.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.FileMenuLogin.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuLogin.Text = "Login"
        '
        'FileMenuLogout
        '
        Me.FileMenuLogout.Image = CType(resources.GetObject("FileMenuLogout.Image"), System.Drawing.Image)
        Me.FileMenuLogout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FileMenuLogout.Name = "FileMenuLogout"
        Me.FileMenuLogout.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.FileMenuLogout.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuLogout.Text = "Logout"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(248, 6)
        '
        'FileMenuChangeWorkingDirectory
        '
        Me.FileMenuChangeWorkingDirectory.Image = CType(resources.GetObject("FileMenuChangeWorkingDirectory.Image"), System.Drawing.Image)
        Me.FileMenuChangeWorkingDirectory.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.FileMenuChangeWorkingDirectory.Name = "FileMenuChangeWorkingDirectory"
        Me.FileMenuChangeWorkingDirectory.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.FileMenuChangeWorkingDirectory.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuChangeWorkingDirectory.Text = "Change Working Directory"
        '
        'FileMenuRecentDirectories
        '
        Me.FileMenuRecentDirectories.Image = CType(resources.GetObject("FileMenuRecentDirectories.Image"), System.Drawing.Image)
        Me.FileMenuRecentDirectories.Name = "FileMenuRecentDirectories"
        Me.FileMenuRecentDirectories.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.FileMenuRecentDirectories.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuRecentDirectories.Text = "Recent Working Directories"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(248, 6)
        '
        'FileMenuKeyFile
        '
        Me.FileMenuKeyFile.Image = CType(resources.GetObject("FileMenuKeyFile.Image"), System.Drawing.Image)
        Me.FileMenuKeyFile.Name = "FileMenuKeyFile"
        Me.FileMenuKeyFile.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.FileMenuKeyFile.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuKeyFile.Text = "Create Public Key file"
        '
        'FileMenuKeyFileSend
        '
        Me.FileMenuKeyFileSend.Image = CType(resources.GetObject("FileMenuKeyFileSend.Image"), System.Drawing.Image)
        Me.FileMenuKeyFileSend.Name = "FileMenuKeyFileSend"
        Me.FileMenuKeyFileSend.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.FileMenuKeyFileSend.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuKeyFileSend.Text = "Create Public Key file && Email"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(248, 6)
        '
        'FileMenuExportContacts
        '
        Me.FileMenuExportContacts.Image = CType(resources.GetObject("FileMenuExportContacts.Image"), System.Drawing.Image)
        Me.FileMenuExportContacts.Name = "FileMenuExportContacts"
        Me.FileMenuExportContacts.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.FileMenuExportContacts.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuExportContacts.Text = "Export Contacts"
        '
        'FileMenuImportContacts
        '
        Me.FileMenuImportContacts.Image = CType(resources.GetObject("FileMenuImportContacts.Image"), System.Drawing.Image)
        Me.FileMenuImportContacts.Name = "FileMenuImportContacts"
        Me.FileMenuImportContacts.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.FileMenuImportContacts.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuImportContacts.Text = "Import Contacts"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(248, 6)
        '
        'FileMenuExportDatabase
        '
        Me.FileMenuExportDatabase.Image = CType(resources.GetObject("FileMenuExportDatabase.Image"), System.Drawing.Image)
        Me.FileMenuExportDatabase.Name = "FileMenuExportDatabase"
        Me.FileMenuExportDatabase.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.FileMenuExportDatabase.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuExportDatabase.Text = "Export Database && Vault"
        '
        'FileMenuImportDatabase
        '
        Me.FileMenuImportDatabase.Image = CType(resources.GetObject("FileMenuImportDatabase.Image"), System.Drawing.Image)
        Me.FileMenuImportDatabase.Name = "FileMenuImportDatabase"
        Me.FileMenuImportDatabase.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.FileMenuImportDatabase.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuImportDatabase.Text = "Import Database && Vault"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(248, 6)
        '
        'FileMenuBackup
        '
        Me.FileMenuBackup.Image = CType(resources.GetObject("FileMenuBackup.Image"), System.Drawing.Image)
        Me.FileMenuBackup.Name = "FileMenuBackup"
        Me.FileMenuBackup.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.FileMenuBackup.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuBackup.Text = "Backup Database && Vault"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(248, 6)
        '
        'FileMenuPrinterSetup
        '
        Me.FileMenuPrinterSetup.Image = CType(resources.GetObject("FileMenuPrinterSetup.Image"), System.Drawing.Image)
        Me.FileMenuPrinterSetup.Name = "FileMenuPrinterSetup"
        Me.FileMenuPrinterSetup.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.FileMenuPrinterSetup.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuPrinterSetup.Text = "Printer Setup"
        '
        'FileMenuPrint
        '
        Me.FileMenuPrint.Image = CType(resources.GetObject("FileMenuPrint.Image"), System.Drawing.Image)
        Me.FileMenuPrint.Name = "FileMenuPrint"
        Me.FileMenuPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.FileMenuPrint.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuPrint.Text = "Print"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(248, 6)
        '
        'FileMenuExit
        '
        Me.FileMenuExit.Image = CType(resources.GetObject("FileMenuExit.Image"), System.Drawing.Image)
        Me.FileMenuExit.Name = "FileMenuExit"
        Me.FileMenuExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.FileMenuExit.Size = New System.Drawing.Size(251, 22)
        Me.FileMenuExit.Text = "Exit"
        '
        'SettingsMenu
        '
        Me.SettingsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SettingsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsMenuSettings, Me.SettingsMenuSharing, Me.SettingsMenuSave, Me.ToolStripSeparator9, Me.SettingsMenuChangePassword})
        Me.SettingsMenu.Name = "SettingsMenu"
        Me.SettingsMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SettingsMenu.Size = New System.Drawing.Size(57, 20)
        Me.SettingsMenu.Text = "Settings"
        '
        'SettingsMenuSettings
        '
        Me.SettingsMenuSettings.Image = CType(resources.GetObject("SettingsMenuSettings.Image"), System.Drawing.Image)
        Me.SettingsMenuSettings.Name = "SettingsMenuSettings"
        Me.SettingsMenuSettings.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SettingsMenuSettings.Size = New System.Drawing.Size(195, 22)
        Me.SettingsMenuSettings.Text = "Settings"
        '
        'SettingsMenuSharing
        '
        Me.SettingsMenuSharing.Enabled = False
        Me.SettingsMenuSharing.Image = CType(resources.GetObject("SettingsMenuSharing.Image"), System.Drawing.Image)
        Me.SettingsMenuSharing.Name = "SettingsMenuSharing"
        Me.SettingsMenuSharing.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.SettingsMenuSharing.Size = New System.Drawing.Size(195, 22)
        Me.SettingsMenuSharing.Text = "Database Sharing"
        Me.SettingsMenuSharing.Visible = False
        '
        'SettingsMenuSave
        '
        Me.SettingsMenuSave.Image = CType(resources.GetObject("SettingsMenuSave.Image"), System.Drawing.Image)
        Me.SettingsMenuSave.Name = "SettingsMenuSave"
        Me.SettingsMenuSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.SettingsMenuSave.Size = New System.Drawing.Size(195, 22)
        Me.SettingsMenuSave.Text = "Save Settings"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(192, 6)
        '
        'SettingsMenuChangePassword
        '
        Me.SettingsMenuChangePassword.Image = CType(resources.GetObject("SettingsMenuChangePassword.Image"), System.Drawing.Image)
        Me.SettingsMenuChangePassword.Name = "SettingsMenuChangePassword"
        Me.SettingsMenuChangePassword.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.SettingsMenuChangePassword.Size = New System.Drawing.Size(195, 22)
        Me.SettingsMenuChangePassword.Text = "Change Password"
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpMenuContents, Me.HelpMenuEmailTrace, Me.ToolStripSeparator17, Me.HelpMenuRegister, Me.HelpMenuRegisterAdmin, Me.HelpMenuPurchase, Me.HelpMenuDownload, Me.ToolStripSeparator18, Me.HelpMenuAbout})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.HelpMenu.Size = New System.Drawing.Size(41, 20)
        Me.HelpMenu.Text = "Help"
        '
        'HelpMenuContents
        '
        Me.HelpMenuContents.Image = CType(resources.GetObject("HelpMenuContents.Image"), System.Drawing.Image)
        Me.HelpMenuContents.Name = "HelpMenuContents"
        Me.HelpMenuContents.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.HelpMenuContents.Size = New System.Drawing.Size(241, 22)
        Me.HelpMenuContents.Text = "Online Help"
        '
        'HelpMenuEmailTrace
        '
        Me.HelpMenuEmailTrace.Image = CType(resources.GetObject("HelpMenuEmailTrace.Image"), System.Drawing.Image)
        Me.HelpMenuEmailTrace.Name = "HelpMenuEmailTrace"
        Me.HelpMenuEmailTrace.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.HelpMenuEmailTrace.Size = New System.Drawing.Size(241, 22)
        Me.HelpMenuEmailTrace.Text = "Email Trace File"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(238, 6)
        '
        'HelpMenuRegister
        '
        Me.HelpMenuRegister.Image = CType(resources.GetObject("HelpMenuRegister.Image"), System.Drawing.Image)
        Me.HelpMenuRegister.Name = "HelpMenuRegister"
        Me.HelpMenuRegister.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.HelpMenuRegister.Size = New System.Drawing.Size(241, 22)
        Me.HelpMenuRegister.Text = "Register License"
        '
        'HelpMenuRegisterAdmin
        '
        Me.HelpMenuRegisterAdmin.Enabled = False
        Me.HelpMenuRegisterAdmin.Image = My.Resources.Resources.PrimaryKeyHS
        Me.HelpMenuRegisterAdmin.Name = "HelpMenuRegisterAdmin"
        Me.HelpMenuRegisterAdmin.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.HelpMenuRegisterAdmin.Size = New System.Drawing.Size(241, 22)
        Me.HelpMenuRegisterAdmin.Text = "Register Administrator"
        Me.HelpMenuRegisterAdmin.Visible = False
        '
        'HelpMenuPurchase
        '
        Me.HelpMenuPurchase.Image = CType(resources.GetObject("HelpMenuPurchase.Image"), System.Drawing.Image)
        Me.HelpMenuPurchase.Name = "HelpMenuPurchase"
        Me.HelpMenuPurchase.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.U), System.Windows.Forms.Keys)
        Me.HelpMenuPurchase.Size = New System.Drawing.Size(241, 22)
        Me.HelpMenuPurchase.Text = "Purchase/Upgrade License"
        '
        'HelpMenuDownload
        '
        Me.HelpMenuDownload.Image = CType(resources.GetObject("HelpMenuDownload.Image"), System.Drawing.Image)
        Me.HelpMenuDownload.Name = "HelpMenuDownload"
        Me.HelpMenuDownload.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.HelpMenuDownload.Size = New System.Drawing.Size(241, 22)
        Me.HelpMenuDownload.Text = "Download New Version"
        Me.HelpMenuDownload.Visible = False
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(238, 6)
        '
        'HelpMenuAbout
        '
        Me.HelpMenuAbout.Image = CType(resources.GetObject("HelpMenuAbout.Image"), System.Drawing.Image)
        Me.HelpMenuAbout.Name = "HelpMenuAbout"
        Me.HelpMenuAbout.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.HelpMenuAbout.Size = New System.Drawing.Size(241, 22)
        Me.HelpMenuAbout.Text = "About"
        '
        'StatusStrip
        '
        Me.StatusStrip.AutoSize = False
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusArea, Me.StatusProgressBar, Me.StatusDate})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 355)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(732, 22)
        Me.StatusStrip.TabIndex = 3
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'StatusArea
        '
        Me.StatusArea.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusArea.Margin = New System.Windows.Forms.Padding(0)
        Me.StatusArea.Name = "StatusArea"
        Me.StatusArea.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.StatusArea.Size = New System.Drawing.Size(0, 0)
        Me.StatusArea.Spring = True
        Me.StatusArea.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusProgressBar
        '
        Me.StatusProgressBar.Enabled = False
        Me.StatusProgressBar.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.StatusProgressBar.Maximum = 11
        Me.StatusProgressBar.Name = "StatusProgressBar"
        Me.StatusProgressBar.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.StatusProgressBar.Size = New System.Drawing.Size(104, 16)
        Me.StatusProgressBar.Step = 1
        Me.StatusProgressBar.Visible = False
        '
        'StatusDate
        '
        Me.StatusDate.AutoSize = False
        Me.StatusDate.AutoToolTip = True
        Me.StatusDate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StatusDate.Name = "StatusDate"
        Me.StatusDate.Size = New System.Drawing.Size(130, 17)
        Me.StatusDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'StatusTimer
        '
        Me.StatusTimer.Enabled = True
        Me.StatusTimer.Interval = 1000
        '
        'SplitContainer
        '
        Me.SplitContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer.Location = New System.Drawing.Point(0, 52)
        Me.SplitContainer.Name = "SplitContainer"
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.WorkingDirLabel)
        Me.SplitContainer.Panel1.Controls.Add(Me.FilesCaptionBox)
        Me.SplitContainer.Panel1.Controls.Add(Me.FileListBox)
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.SplitContainer1)
        Me.SplitContainer.Size = New System.Drawing.Size(732, 300)
        Me.SplitContainer.SplitterDistance = 359
        Me.SplitContainer.SplitterWidth = 3
        Me.SplitContainer.TabIndex = 4
        Me.SplitContainer.TabStop = False
        '
        'WorkingDirLabel
        '
        Me.WorkingDirLabel.AutoSize = True
        Me.WorkingDirLabel.Location = New System.Drawing.Point(0, 3)
        Me.WorkingDirLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.WorkingDirLabel.Name = "WorkingDirLabel"
        Me.WorkingDirLabel.Size = New System.Drawing.Size(92, 13)
        Me.WorkingDirLabel.TabIndex = 5
        Me.WorkingDirLabel.Text = "Working Directory"
        '
        'FilesCaptionBox
        '
        Me.FilesCaptionBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilesCaptionBox.Location = New System.Drawing.Point(1, 20)
        Me.FilesCaptionBox.Margin = New System.Windows.Forms.Padding(0)
        Me.FilesCaptionBox.Name = "FilesCaptionBox"
        Me.FilesCaptionBox.ReadOnly = True
        Me.FilesCaptionBox.Size = New System.Drawing.Size(357, 20)
        Me.FilesCaptionBox.TabIndex = 2
        Me.FilesCaptionBox.TabStop = False
        Me.FilesCaptionBox.WordWrap = False
        '
        'FileListBox
        '
        Me.FileListBox.AllowColumnReorder = True
        Me.FileListBox.AllowDrop = True
        Me.FileListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileListBox.AutoArrange = False
        Me.FileListBox.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FileListName, Me.FileListSize, Me.FileListModify})
        Me.FileListBox.ContextMenuStrip = Me.FileListContextMenu
        Me.FileListBox.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.FileListBox.LabelWrap = False
        Me.FileListBox.Location = New System.Drawing.Point(1, 41)
        Me.FileListBox.Name = "FileListBox"
        Me.FileListBox.ShowGroups = False
        Me.FileListBox.ShowItemToolTips = True
        Me.FileListBox.Size = New System.Drawing.Size(357, 259)
        Me.FileListBox.SmallImageList = Me.SmallImageList
        Me.FileListBox.TabIndex = 0
        Me.FileListBox.UseCompatibleStateImageBehavior = False
        Me.FileListBox.View = System.Windows.Forms.View.Details
        '
        'FileListName
        '
        Me.FileListName.Text = "Name"
        Me.FileListName.Width = 130
        '
        'FileListSize
        '
        Me.FileListSize.Text = "Size"
        Me.FileListSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.FileListSize.Width = 70
        '
        'FileListModify
        '
        Me.FileListModify.Text = "Modified"
        Me.FileListModify.Width = 140
        '
        'FileListContextMenu
        '
        Me.FileListContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileListContextAdd, Me.FileListContextVaultAdd, Me.ToolStripSeparatorAdd, Me.FileListContextCopy, Me.FileListContextCopyPath, Me.FileListContextCut, Me.FileListContextPaste, Me.FileListContextDelete, Me.ToolStripSeparatorNotepad, Me.FileListContextOpen, Me.FileListContextNotepad})
        Me.FileListContextMenu.Name = "FileListContextMenu"
        Me.FileListContextMenu.Size = New System.Drawing.Size(247, 214)
        '
        'FileListContextAdd
        '
        Me.FileListContextAdd.Enabled = False
        Me.FileListContextAdd.Image = CType(resources.GetObject("FileListContextAdd.Image"), System.Drawing.Image)
        Me.FileListContextAdd.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.FileListContextAdd.Name = "FileListContextAdd"
        Me.FileListContextAdd.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextAdd.Text = "Add to Processing List (ctrl to move)"
        Me.FileListContextAdd.Visible = False
        '
        'FileListContextVaultAdd
        '
        Me.FileListContextVaultAdd.Enabled = False
        Me.FileListContextVaultAdd.Image = My.Resources.Resources.PrimaryKeyHS
        Me.FileListContextVaultAdd.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.FileListContextVaultAdd.Name = "FileListContextVaultAdd"
        Me.FileListContextVaultAdd.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextVaultAdd.Text = "Add to Vault (ctrl to move)"
        Me.FileListContextVaultAdd.Visible = False
        '
        'ToolStripSeparatorAdd
        '
        Me.ToolStripSeparatorAdd.Name = "ToolStripSeparatorAdd"
        Me.ToolStripSeparatorAdd.Size = New System.Drawing.Size(243, 6)
        Me.ToolStripSeparatorAdd.Visible = False
        '
        'FileListContextCopy
        '
        Me.FileListContextCopy.Enabled = False
        Me.FileListContextCopy.Image = CType(resources.GetObject("FileListContextCopy.Image"), System.Drawing.Image)
        Me.FileListContextCopy.Name = "FileListContextCopy"
        Me.FileListContextCopy.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextCopy.Text = "Copy"
        Me.FileListContextCopy.Visible = False
        '
        'FileListContextCopyPath
        '
        Me.FileListContextCopyPath.Enabled = False
        Me.FileListContextCopyPath.Image = CType(resources.GetObject("FileListContextCopyPath.Image"), System.Drawing.Image)
        Me.FileListContextCopyPath.Name = "FileListContextCopyPath"
        Me.FileListContextCopyPath.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextCopyPath.Text = "Copy Path"
        Me.FileListContextCopyPath.Visible = False
        '
        'FileListContextCut
        '
        Me.FileListContextCut.Enabled = False
        Me.FileListContextCut.Image = CType(resources.GetObject("FileListContextCut.Image"), System.Drawing.Image)
        Me.FileListContextCut.Name = "FileListContextCut"
        Me.FileListContextCut.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextCut.Text = "Cut"
        Me.FileListContextCut.Visible = False
        '
        'FileListContextPaste
        '
        Me.FileListContextPaste.Enabled = False
        Me.FileListContextPaste.Image = CType(resources.GetObject("FileListContextPaste.Image"), System.Drawing.Image)
        Me.FileListContextPaste.Name = "FileListContextPaste"
        Me.FileListContextPaste.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextPaste.Text = "Paste"
        Me.FileListContextPaste.Visible = False
        '
        'FileListContextDelete
        '
        Me.FileListContextDelete.Enabled = False
        Me.FileListContextDelete.Image = CType(resources.GetObject("FileListContextDelete.Image"), System.Drawing.Image)
        Me.FileListContextDelete.Name = "FileListContextDelete"
        Me.FileListContextDelete.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextDelete.Text = "Delete"
        Me.FileListContextDelete.Visible = False
        '
        'ToolStripSeparatorNotepad
        '
        Me.ToolStripSeparatorNotepad.Name = "ToolStripSeparatorNotepad"
        Me.ToolStripSeparatorNotepad.Size = New System.Drawing.Size(243, 6)
        Me.ToolStripSeparatorNotepad.Visible = False
        '
        'FileListContextOpen
        '
        Me.FileListContextOpen.Enabled = False
        Me.FileListContextOpen.Name = "FileListContextOpen"
        Me.FileListContextOpen.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextOpen.Text = "Open"
        Me.FileListContextOpen.Visible = False
        '
        'FileListContextNotepad
        '
        Me.FileListContextNotepad.Enabled = False
        Me.FileListContextNotepad.Image = CType(resources.GetObject("FileListContextNotepad.Image"), System.Drawing.Image)
        Me.FileListContextNotepad.Name = "FileListContextNotepad"
        Me.FileListContextNotepad.Size = New System.Drawing.Size(246, 22)
        Me.FileListContextNotepad.Text = "Open with Notepad"
        Me.FileListContextNotepad.Visible = False
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Fuchsia
        Me.SmallImageList.Images.SetKeyName(0, "folderopen")
        Me.SmallImageList.Images.SetKeyName(1, "document")
        Me.SmallImageList.Images.SetKeyName(2, "user")
        Me.SmallImageList.Images.SetKeyName(3, "users")
        Me.SmallImageList.Images.SetKeyName(4, "folder")
        Me.SmallImageList.Images.SetKeyName(5, "working")
        Me.SmallImageList.Images.SetKeyName(6, "warning")
        Me.SmallImageList.Images.SetKeyName(7, "errory")
        Me.SmallImageList.Images.SetKeyName(8, "envelope")
        Me.SmallImageList.Images.SetKeyName(9, "mailclosed")
        Me.SmallImageList.Images.SetKeyName(10, "mailopen")
        Me.SmallImageList.Images.SetKeyName(11, "drive")
        Me.SmallImageList.Images.SetKeyName(12, "drivenet")
        Me.SmallImageList.Images.SetKeyName(13, "drivecd")
        Me.SmallImageList.Images.SetKeyName(14, "drivedsc")
        Me.SmallImageList.Images.SetKeyName(15, "driverem")
        Me.SmallImageList.Images.SetKeyName(16, "owner")
        Me.SmallImageList.Images.SetKeyName(17, "encrypt")
        Me.SmallImageList.Images.SetKeyName(18, "decrypt")
        Me.SmallImageList.Images.SetKeyName(19, ".folderup")
        Me.SmallImageList.Images.SetKeyName(20, "blank")
        Me.SmallImageList.Images.SetKeyName(21, "info")
        Me.SmallImageList.Images.SetKeyName(22, "sync")
        Me.SmallImageList.Images.SetKeyName(23, "greenflag")
        Me.SmallImageList.Images.SetKeyName(24, "redflag")
        Me.SmallImageList.Images.SetKeyName(25, "sort")
        Me.SmallImageList.Images.SetKeyName(26, "ok")
        Me.SmallImageList.Images.SetKeyName(27, "errorx")
        Me.SmallImageList.Images.SetKeyName(28, "error")
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer1.Panel1.Controls.Add(Me.PassPhraseLabel)
        Me.SplitContainer1.Panel1.Controls.Add(Me.PassPhraseBox)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ProcessingListBox)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ProcessingLabel)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer1.Panel2.Controls.Add(Me.UserIdInputBox)
        Me.SplitContainer1.Panel2.Controls.Add(Me.SDPasswordInputBox)
        Me.SplitContainer1.Panel2.Controls.Add(Me.SearchPictureBox)
        Me.SplitContainer1.Panel2.Controls.Add(Me.SearchBox)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DownloadCancelButton)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DownloadButton)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TagInputBox)
        Me.SplitContainer1.Panel2.Controls.Add(Me.EmailInputBox)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ContactsLabel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ContactListBox)
        Me.SplitContainer1.Size = New System.Drawing.Size(364, 304)
        Me.SplitContainer1.SplitterDistance = 168
        Me.SplitContainer1.TabIndex = 4
        Me.SplitContainer1.TabStop = False
        '
        'PassPhraseLabel
        '
        Me.PassPhraseLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PassPhraseLabel.Location = New System.Drawing.Point(198, 1)
        Me.PassPhraseLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.PassPhraseLabel.Name = "PassPhraseLabel"
        Me.PassPhraseLabel.Size = New System.Drawing.Size(68, 13)
        Me.PassPhraseLabel.TabIndex = 6
        Me.PassPhraseLabel.Text = "Pass Phrase"
        Me.PassPhraseLabel.Visible = False
        '
        'PassPhraseBox
        '
        Me.PassPhraseBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PassPhraseBox.Enabled = False
        Me.PassPhraseBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PassPhraseBox.Location = New System.Drawing.Point(267, -1)
        Me.PassPhraseBox.Margin = New System.Windows.Forms.Padding(0)
        Me.PassPhraseBox.MaxLength = 32
        Me.PassPhraseBox.Name = "PassPhraseBox"
        Me.PassPhraseBox.Size = New System.Drawing.Size(97, 18)
        Me.PassPhraseBox.TabIndex = 5
        Me.PassPhraseBox.Visible = False
        Me.PassPhraseBox.WordWrap = False
        '
        'ProcessingListBox
        '
        Me.ProcessingListBox.AllowColumnReorder = True
        Me.ProcessingListBox.AllowDrop = True
        Me.ProcessingListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProcessingListBox.AutoArrange = False
        Me.ProcessingListBox.BackColor = System.Drawing.SystemColors.Window
        Me.ProcessingListBox.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ProcessingListName, Me.ProcessingListSize, Me.ProcessingListModified})
        Me.ProcessingListBox.ContextMenuStrip = Me.ProcessingListContextMenu
        Me.ProcessingListBox.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ProcessingListBox.HideSelection = False
        Me.ProcessingListBox.LabelWrap = False
        Me.ProcessingListBox.Location = New System.Drawing.Point(0, 17)
        Me.ProcessingListBox.Name = "ProcessingListBox"
        Me.ProcessingListBox.ShowGroups = False
        Me.ProcessingListBox.ShowItemToolTips = True
        Me.ProcessingListBox.Size = New System.Drawing.Size(364, 148)
        Me.ProcessingListBox.SmallImageList = Me.SmallImageList
        Me.ProcessingListBox.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ProcessingListBox.TabIndex = 1
        Me.ProcessingListBox.UseCompatibleStateImageBehavior = False
        Me.ProcessingListBox.View = System.Windows.Forms.View.Details
        '
        'ProcessingListName
        '
        Me.ProcessingListName.Text = "Name"
        Me.ProcessingListName.Width = 130
        '
        'ProcessingListSize
        '
        Me.ProcessingListSize.Text = "Size"
        Me.ProcessingListSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ProcessingListSize.Width = 70
        '
        'ProcessingListModified
        '
        Me.ProcessingListModified.Text = "Modified"
        Me.ProcessingListModified.Width = 140
        '
        'ProcessingListContextMenu
        '
        Me.ProcessingListContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProcessingListContextDecrypt, Me.ToolStripSeparatorPLRemove, Me.ProcessingListContextRemove, Me.ToolStripSeparatorPLOpen, Me.ProcessingListContextOpen, Me.ProcessingListContextOpenTracked, Me.ProcessingListContextNotepad, Me.ProcessingListContextOpenContainer, Me.ToolStripSeparatorPLNew, Me.ProcessingListContextNew, Me.ProcessingListContextRename})
        Me.ProcessingListContextMenu.Name = "ContextMenuStrip1"
        Me.ProcessingListContextMenu.Size = New System.Drawing.Size(215, 198)
        '
        'ProcessingListContextDecrypt
        '
        Me.ProcessingListContextDecrypt.Enabled = False
        Me.ProcessingListContextDecrypt.Image = CType(resources.GetObject("ProcessingListContextDecrypt.Image"), System.Drawing.Image)
        Me.ProcessingListContextDecrypt.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.ProcessingListContextDecrypt.Name = "ProcessingListContextDecrypt"
        Me.ProcessingListContextDecrypt.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextDecrypt.Text = "Decrypt"
        Me.ProcessingListContextDecrypt.Visible = False
        '
        'ToolStripSeparatorPLRemove
        '
        Me.ToolStripSeparatorPLRemove.Name = "ToolStripSeparatorPLRemove"
        Me.ToolStripSeparatorPLRemove.Size = New System.Drawing.Size(211, 6)
        Me.ToolStripSeparatorPLRemove.Visible = False
        '
        'ProcessingListContextRemove
        '
        Me.ProcessingListContextRemove.Enabled = False
        Me.ProcessingListContextRemove.Image = CType(resources.GetObject("ProcessingListContextRemove.Image"), System.Drawing.Image)
        Me.ProcessingListContextRemove.Name = "ProcessingListContextRemove"
        Me.ProcessingListContextRemove.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextRemove.Text = "Remove"
        Me.ProcessingListContextRemove.Visible = False
        '
        'ToolStripSeparatorPLOpen
        '
        Me.ToolStripSeparatorPLOpen.Name = "ToolStripSeparatorPLOpen"
        Me.ToolStripSeparatorPLOpen.Size = New System.Drawing.Size(211, 6)
        Me.ToolStripSeparatorPLOpen.Visible = False
        '
        'ProcessingListContextOpen
        '
        Me.ProcessingListContextOpen.Enabled = False
        Me.ProcessingListContextOpen.Name = "ProcessingListContextOpen"
        Me.ProcessingListContextOpen.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextOpen.Text = "Open"
        Me.ProcessingListContextOpen.Visible = False
        '
        'ProcessingListContextOpenTracked
        '
        Me.ProcessingListContextOpenTracked.Enabled = False
        Me.ProcessingListContextOpenTracked.Name = "ProcessingListContextOpenTracked"
        Me.ProcessingListContextOpenTracked.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextOpenTracked.Text = "Open (tracked)"
        Me.ProcessingListContextOpenTracked.Visible = False
        '
        'ProcessingListContextNotepad
        '
        Me.ProcessingListContextNotepad.Enabled = False
        Me.ProcessingListContextNotepad.Image = CType(resources.GetObject("ProcessingListContextNotepad.Image"), System.Drawing.Image)
        Me.ProcessingListContextNotepad.Name = "ProcessingListContextNotepad"
        Me.ProcessingListContextNotepad.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextNotepad.Text = "Open with Notepad (tracked)"
        Me.ProcessingListContextNotepad.Visible = False
        '
        'ProcessingListContextOpenContainer
        '
        Me.ProcessingListContextOpenContainer.Name = "ProcessingListContextOpenContainer"
        Me.ProcessingListContextOpenContainer.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextOpenContainer.Text = "Open"
        '
        'ToolStripSeparatorPLNew
        '
        Me.ToolStripSeparatorPLNew.Name = "ToolStripSeparatorPLNew"
        Me.ToolStripSeparatorPLNew.Size = New System.Drawing.Size(211, 6)
        Me.ToolStripSeparatorPLNew.Visible = False
        '
        'ProcessingListContextNew
        '
        Me.ProcessingListContextNew.Enabled = False
        Me.ProcessingListContextNew.Image = CType(resources.GetObject("ProcessingListContextNew.Image"), System.Drawing.Image)
        Me.ProcessingListContextNew.Name = "ProcessingListContextNew"
        Me.ProcessingListContextNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.ProcessingListContextNew.ShowShortcutKeys = False
        Me.ProcessingListContextNew.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextNew.Text = "New"
        Me.ProcessingListContextNew.Visible = False
        '
        'ProcessingListContextRename
        '
        Me.ProcessingListContextRename.Enabled = False
        Me.ProcessingListContextRename.Image = CType(resources.GetObject("ProcessingListContextRename.Image"), System.Drawing.Image)
        Me.ProcessingListContextRename.Name = "ProcessingListContextRename"
        Me.ProcessingListContextRename.Size = New System.Drawing.Size(214, 22)
        Me.ProcessingListContextRename.Text = "Rename"
        Me.ProcessingListContextRename.Visible = False
        '
        'ProcessingLabel
        '
        Me.ProcessingLabel.AutoSize = True
        Me.ProcessingLabel.Location = New System.Drawing.Point(0, 1)
        Me.ProcessingLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.ProcessingLabel.Name = "ProcessingLabel"
        Me.ProcessingLabel.Size = New System.Drawing.Size(78, 13)
        Me.ProcessingLabel.TabIndex = 4
        Me.ProcessingLabel.Text = "Processing List"
        '
        'UserIdInputBox
        '
        Me.UserIdInputBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UserIdInputBox.Enabled = False
        Me.UserIdInputBox.Location = New System.Drawing.Point(146, 1)
        Me.UserIdInputBox.Name = "UserIdInputBox"
        Me.UserIdInputBox.Size = New System.Drawing.Size(10, 20)
        Me.UserIdInputBox.TabIndex = 10
        Me.UserIdInputBox.TabStop = False
        Me.UserIdInputBox.Visible = False
        '
        'SDPasswordInputBox
        '
        Me.SDPasswordInputBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SDPasswordInputBox.Enabled = False
        Me.SDPasswordInputBox.Location = New System.Drawing.Point(162, 1)
        Me.SDPasswordInputBox.MaxLength = 50
        Me.SDPasswordInputBox.Name = "SDPasswordInputBox"
        Me.SDPasswordInputBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SDPasswordInputBox.Size = New System.Drawing.Size(10, 20)
        Me.SDPasswordInputBox.TabIndex = 9
        Me.SDPasswordInputBox.TabStop = False
        Me.SDPasswordInputBox.Visible = False
        '
        'SearchPictureBox
        '
        Me.SearchPictureBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SearchPictureBox.Image = CType(resources.GetObject("SearchPictureBox.Image"), System.Drawing.Image)
        Me.SearchPictureBox.Location = New System.Drawing.Point(247, 1)
        Me.SearchPictureBox.Name = "SearchPictureBox"
        Me.SearchPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.SearchPictureBox.TabIndex = 8
        Me.SearchPictureBox.TabStop = False
        '
        'SearchBox
        '
        Me.SearchBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SearchBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchBox.Location = New System.Drawing.Point(267, -1)
        Me.SearchBox.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchBox.Name = "SearchBox"
        Me.SearchBox.Size = New System.Drawing.Size(97, 18)
        Me.SearchBox.TabIndex = 2
        Me.SearchBox.WordWrap = False
        '
        'DownloadCancelButton
        '
        Me.DownloadCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DownloadCancelButton.Enabled = False
        Me.DownloadCancelButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DownloadCancelButton.Location = New System.Drawing.Point(296, 0)
        Me.DownloadCancelButton.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DownloadCancelButton.Name = "DownloadCancelButton"
        Me.DownloadCancelButton.Size = New System.Drawing.Size(65, 19)
        Me.DownloadCancelButton.TabIndex = 5
        Me.DownloadCancelButton.TabStop = False
        Me.DownloadCancelButton.Text = "Cancel"
        Me.DownloadCancelButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTip.SetToolTip(Me.DownloadCancelButton, "Cancel download.")
        Me.DownloadCancelButton.UseVisualStyleBackColor = True
        Me.DownloadCancelButton.Visible = False
        '
        'DownloadButton
        '
        Me.DownloadButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DownloadButton.Enabled = False
        Me.DownloadButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DownloadButton.Location = New System.Drawing.Point(225, 0)
        Me.DownloadButton.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DownloadButton.Name = "DownloadButton"
        Me.DownloadButton.Size = New System.Drawing.Size(65, 19)
        Me.DownloadButton.TabIndex = 4
        Me.DownloadButton.TabStop = False
        Me.DownloadButton.Text = "Download"
        Me.DownloadButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTip.SetToolTip(Me.DownloadButton, "Download load selected Contacts.")
        Me.DownloadButton.UseVisualStyleBackColor = True
        Me.DownloadButton.Visible = False
        '
        'TagInputBox
        '
        Me.TagInputBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TagInputBox.Enabled = False
        Me.TagInputBox.Location = New System.Drawing.Point(194, 1)
        Me.TagInputBox.Name = "TagInputBox"
        Me.TagInputBox.Size = New System.Drawing.Size(10, 20)
        Me.TagInputBox.TabIndex = 7
        Me.TagInputBox.TabStop = False
        Me.TagInputBox.Visible = False
        '
        'EmailInputBox
        '
        Me.EmailInputBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailInputBox.Enabled = False
        Me.EmailInputBox.Location = New System.Drawing.Point(178, 1)
        Me.EmailInputBox.Name = "EmailInputBox"
        Me.EmailInputBox.Size = New System.Drawing.Size(10, 20)
        Me.EmailInputBox.TabIndex = 6
        Me.EmailInputBox.TabStop = False
        Me.EmailInputBox.Visible = False
        '
        'ContactsLabel
        '
        Me.ContactsLabel.AutoSize = True
        Me.ContactsLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ContactsLabel.Location = New System.Drawing.Point(0, 1)
        Me.ContactsLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.ContactsLabel.Name = "ContactsLabel"
        Me.ContactsLabel.Size = New System.Drawing.Size(49, 13)
        Me.ContactsLabel.TabIndex = 3
        Me.ContactsLabel.Text = "Contacts"
        '
        'ContactListBox
        '
        Me.ContactListBox.AllowColumnReorder = True
        Me.ContactListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContactListBox.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.UserID, Me.IDCode, Me.CreateDate, Me.Email, Me.SDPassword})
        Me.ContactListBox.ContextMenuStrip = Me.ContactListContextMenu
        Me.ContactListBox.FullRowSelect = True
        Me.ContactListBox.HideSelection = False
        Me.ContactListBox.LabelWrap = False
        Me.ContactListBox.LargeImageList = Me.SmallImageList
        Me.ContactListBox.Location = New System.Drawing.Point(-1, 18)
        Me.ContactListBox.Name = "ContactListBox"
        Me.ContactListBox.OwnerDraw = True
        Me.ContactListBox.ShowGroups = False
        Me.ContactListBox.ShowItemToolTips = True
        Me.ContactListBox.Size = New System.Drawing.Size(365, 107)
        Me.ContactListBox.SmallImageList = Me.SmallImageList
        Me.ContactListBox.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ContactListBox.TabIndex = 3
        Me.ContactListBox.UseCompatibleStateImageBehavior = False
        Me.ContactListBox.View = System.Windows.Forms.View.Details
        '
        'UserID
        '
        Me.UserID.Text = "User-ID"
        Me.UserID.Width = 175
        '
        'IDCode
        '
        Me.IDCode.Text = "Identity-Code"
        Me.IDCode.Width = 76
        '
        'CreateDate
        '
        Me.CreateDate.Tag = "createdate"
        Me.CreateDate.Text = "Create-Date"
        Me.CreateDate.Width = 90
        '
        'Email
        '
        Me.Email.Text = "Email-Address"
        Me.Email.Width = 100
        '
        'SDPassword
        '
        Me.SDPassword.Text = "SD-Password"
        Me.SDPassword.Width = 80
        '
        'ContactListContextMenu
        '
        Me.ContactListContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContactListMenuSendCommonKeyFile, Me.ContactListMenuSendKeyFile, Me.ContactListMenuNew, Me.ContactListMenuDelete})
        Me.ContactListContextMenu.Name = "ContactListContextMenu"
        Me.ContactListContextMenu.Size = New System.Drawing.Size(187, 92)
        '
        'ContactListMenuSendCommonKeyFile
        '
        Me.ContactListMenuSendCommonKeyFile.Enabled = False
        Me.ContactListMenuSendCommonKeyFile.Image = CType(resources.GetObject("ContactListMenuSendCommonKeyFile.Image"), System.Drawing.Image)
        Me.ContactListMenuSendCommonKeyFile.Name = "ContactListMenuSendCommonKeyFile"
        Me.ContactListMenuSendCommonKeyFile.Size = New System.Drawing.Size(186, 22)
        Me.ContactListMenuSendCommonKeyFile.Text = "Email Common Key File"
        Me.ContactListMenuSendCommonKeyFile.Visible = False
        '
        'ContactListMenuSendKeyFile
        '
        Me.ContactListMenuSendKeyFile.Image = CType(resources.GetObject("ContactListMenuSendKeyFile.Image"), System.Drawing.Image)
        Me.ContactListMenuSendKeyFile.Name = "ContactListMenuSendKeyFile"
        Me.ContactListMenuSendKeyFile.Size = New System.Drawing.Size(186, 22)
        Me.ContactListMenuSendKeyFile.Text = "Email Public Key File"
        '
        'ContactListMenuNew
        '
        Me.ContactListMenuNew.Image = CType(resources.GetObject("ContactListMenuNew.Image"), System.Drawing.Image)
        Me.ContactListMenuNew.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.ContactListMenuNew.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ContactListMenuNew.Name = "ContactListMenuNew"
        Me.ContactListMenuNew.Size = New System.Drawing.Size(186, 22)
        Me.ContactListMenuNew.Text = "New"
        '
        'ContactListMenuDelete
        '
        Me.ContactListMenuDelete.Image = CType(resources.GetObject("ContactListMenuDelete.Image"), System.Drawing.Image)
        Me.ContactListMenuDelete.Name = "ContactListMenuDelete"
        Me.ContactListMenuDelete.Size = New System.Drawing.Size(186, 22)
        Me.ContactListMenuDelete.Text = "Delete Contact"
        '
        'ToolStrip
        '
        Me.ToolStrip.AllowMerge = False
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripExit, Me.ToolStripSeparator16, Me.ToolStripLogin, Me.ToolStripLogout, Me.ToolStripSeparator3, Me.ToolStripChangeWorkingDirectory, Me.ToolStripUpDirectory, Me.ToolStripRefresh, Me.ToolStripHome, Me.ToolStripWorkingDirPrev, Me.ToolStripWorkingDirNext, Me.ToolStripSeparator4, Me.ToolStripKeyFile, Me.ToolStripKeyFileMail, Me.ToolStripSendInstall, Me.ToolStripSeparator6, Me.ToolStripSettings, Me.ToolStripSync, Me.ToolStripPrintScreen, Me.ToolStripSeparator7, Me.ToolStripHelp, Me.ToolStripSpacer, Me.ToolStripFinalSeparator, Me.ToolStripVault, Me.ToolStripClearProcessing, Me.ToolStripSeparator12, Me.ToolStripDecrypt, Me.ToolStripSeparator19, Me.ToolStripEncryptSfxMail, Me.ToolStripEncryptSfx, Me.ToolStripSeparator10, Me.ToolStripEncryptMail, Me.ToolStripEncrypt, Me.ToolStripSeparator11, Me.ToolStripSignMail, Me.ToolStripSign})
        Me.ToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(732, 25)
        Me.ToolStrip.TabIndex = 5
        Me.ToolStrip.Text = "ToolStrip"
        '
        'ToolStripExit
        '
        Me.ToolStripExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripExit.Image = CType(resources.GetObject("ToolStripExit.Image"), System.Drawing.Image)
        Me.ToolStripExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripExit.Name = "ToolStripExit"
        Me.ToolStripExit.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripExit.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripExit.Text = "Exit"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLogin
        '
        Me.ToolStripLogin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripLogin.Image = CType(resources.GetObject("ToolStripLogin.Image"), System.Drawing.Image)
        Me.ToolStripLogin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripLogin.Name = "ToolStripLogin"
        Me.ToolStripLogin.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripLogin.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripLogin.Text = "Login"
        Me.ToolStripLogin.ToolTipText = "Login to Database"
        '
        'ToolStripLogout
        '
        Me.ToolStripLogout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripLogout.Enabled = False
        Me.ToolStripLogout.Image = CType(resources.GetObject("ToolStripLogout.Image"), System.Drawing.Image)
        Me.ToolStripLogout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripLogout.Name = "ToolStripLogout"
        Me.ToolStripLogout.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripLogout.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripLogout.Text = "Logout"
        Me.ToolStripLogout.ToolTipText = "Logout from Database"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripChangeWorkingDirectory
        '
        Me.ToolStripChangeWorkingDirectory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripChangeWorkingDirectory.Image = CType(resources.GetObject("ToolStripChangeWorkingDirectory.Image"), System.Drawing.Image)
        Me.ToolStripChangeWorkingDirectory.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripChangeWorkingDirectory.Name = "ToolStripChangeWorkingDirectory"
        Me.ToolStripChangeWorkingDirectory.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripChangeWorkingDirectory.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripChangeWorkingDirectory.ToolTipText = "Change Working Directory"
        '
        'ToolStripUpDirectory
        '
        Me.ToolStripUpDirectory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripUpDirectory.Image = CType(resources.GetObject("ToolStripUpDirectory.Image"), System.Drawing.Image)
        Me.ToolStripUpDirectory.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripUpDirectory.Name = "ToolStripUpDirectory"
        Me.ToolStripUpDirectory.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripUpDirectory.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripUpDirectory.Text = "ToolStripButton1"
        Me.ToolStripUpDirectory.ToolTipText = "Up to Parent Directory"
        '
        'ToolStripRefresh
        '
        Me.ToolStripRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripRefresh.Image = CType(resources.GetObject("ToolStripRefresh.Image"), System.Drawing.Image)
        Me.ToolStripRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripRefresh.Name = "ToolStripRefresh"
        Me.ToolStripRefresh.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripRefresh.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripRefresh.Text = "Refresh"
        Me.ToolStripRefresh.ToolTipText = "Refresh Working Directory"
        '
        'ToolStripHome
        '
        Me.ToolStripHome.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripHome.Image = CType(resources.GetObject("ToolStripHome.Image"), System.Drawing.Image)
        Me.ToolStripHome.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripHome.Name = "ToolStripHome"
        Me.ToolStripHome.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripHome.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripHome.Text = "Home"
        Me.ToolStripHome.ToolTipText = "Display Home Directory."
        '
        'ToolStripWorkingDirPrev
        '
        Me.ToolStripWorkingDirPrev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripWorkingDirPrev.Enabled = False
        Me.ToolStripWorkingDirPrev.Image = CType(resources.GetObject("ToolStripWorkingDirPrev.Image"), System.Drawing.Image)
        Me.ToolStripWorkingDirPrev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripWorkingDirPrev.Name = "ToolStripWorkingDirPrev"
        Me.ToolStripWorkingDirPrev.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripWorkingDirPrev.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripWorkingDirPrev.Text = "Back"
        Me.ToolStripWorkingDirPrev.ToolTipText = "Previous Directory."
        '
        'ToolStripWorkingDirNext
        '
        Me.ToolStripWorkingDirNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripWorkingDirNext.Enabled = False
        Me.ToolStripWorkingDirNext.Image = CType(resources.GetObject("ToolStripWorkingDirNext.Image"), System.Drawing.Image)
        Me.ToolStripWorkingDirNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripWorkingDirNext.Name = "ToolStripWorkingDirNext"
        Me.ToolStripWorkingDirNext.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripWorkingDirNext.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripWorkingDirNext.Text = "Next"
        Me.ToolStripWorkingDirNext.ToolTipText = "Next Directory."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripKeyFile
        '
        Me.ToolStripKeyFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripKeyFile.Image = CType(resources.GetObject("ToolStripKeyFile.Image"), System.Drawing.Image)
        Me.ToolStripKeyFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripKeyFile.Name = "ToolStripKeyFile"
        Me.ToolStripKeyFile.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripKeyFile.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripKeyFile.Text = "KeyFile"
        Me.ToolStripKeyFile.ToolTipText = "Create Public Key File in Working Directory"
        '
        'ToolStripKeyFileMail
        '
        Me.ToolStripKeyFileMail.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripKeyFileMail.Image = CType(resources.GetObject("ToolStripKeyFileMail.Image"), System.Drawing.Image)
        Me.ToolStripKeyFileMail.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripKeyFileMail.Name = "ToolStripKeyFileMail"
        Me.ToolStripKeyFileMail.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripKeyFileMail.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripKeyFileMail.Text = "ToolStripKeyFileMail"
        Me.ToolStripKeyFileMail.ToolTipText = "Create Public Key File and Email"
        '
        'ToolStripSendInstall
        '
        Me.ToolStripSendInstall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSendInstall.Image = CType(resources.GetObject("ToolStripSendInstall.Image"), System.Drawing.Image)
        Me.ToolStripSendInstall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSendInstall.Name = "ToolStripSendInstall"
        Me.ToolStripSendInstall.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSendInstall.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSendInstall.Text = "Email PTP"
        Me.ToolStripSendInstall.ToolTipText = "Email PTP & ptxLauncher Install Files"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSettings
        '
        Me.ToolStripSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSettings.Image = CType(resources.GetObject("ToolStripSettings.Image"), System.Drawing.Image)
        Me.ToolStripSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSettings.Name = "ToolStripSettings"
        Me.ToolStripSettings.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSettings.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSettings.Text = "Settings"
        Me.ToolStripSettings.ToolTipText = "Settings"
        '
        'ToolStripSync
        '
        Me.ToolStripSync.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSync.Enabled = False
        Me.ToolStripSync.Image = CType(resources.GetObject("ToolStripSync.Image"), System.Drawing.Image)
        Me.ToolStripSync.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSync.Name = "ToolStripSync"
        Me.ToolStripSync.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSync.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSync.Tag = "inactive"
        Me.ToolStripSync.Text = "Synchronize Database"
        Me.ToolStripSync.ToolTipText = "Synchronize Contacts"
        Me.ToolStripSync.Visible = False
        '
        'ToolStripPrintScreen
        '
        Me.ToolStripPrintScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripPrintScreen.Image = CType(resources.GetObject("ToolStripPrintScreen.Image"), System.Drawing.Image)
        Me.ToolStripPrintScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripPrintScreen.Name = "ToolStripPrintScreen"
        Me.ToolStripPrintScreen.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripPrintScreen.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripPrintScreen.Text = "ToolStripPrintScreen"
        Me.ToolStripPrintScreen.ToolTipText = "Print Screen"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripHelp
        '
        Me.ToolStripHelp.AutoSize = False
        Me.ToolStripHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripHelp.Image = CType(resources.GetObject("ToolStripHelp.Image"), System.Drawing.Image)
        Me.ToolStripHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripHelp.Name = "ToolStripHelp"
        Me.ToolStripHelp.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripHelp.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripHelp.Text = "ToolStripButton2"
        Me.ToolStripHelp.ToolTipText = "Help"
        '
        'ToolStripSpacer
        '
        Me.ToolStripSpacer.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSpacer.AutoSize = False
        Me.ToolStripSpacer.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSpacer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripSpacer.Name = "ToolStripSpacer"
        Me.ToolStripSpacer.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSpacer.Size = New System.Drawing.Size(10, 22)
        '
        'ToolStripFinalSeparator
        '
        Me.ToolStripFinalSeparator.Name = "ToolStripFinalSeparator"
        Me.ToolStripFinalSeparator.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripFinalSeparator.Visible = False
        '
        'ToolStripVault
        '
        Me.ToolStripVault.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripVault.CheckOnClick = True
        Me.ToolStripVault.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripVault.Enabled = False
        Me.ToolStripVault.Image = CType(resources.GetObject("ToolStripVault.Image"), System.Drawing.Image)
        Me.ToolStripVault.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripVault.Name = "ToolStripVault"
        Me.ToolStripVault.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripVault.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripVault.Text = "Vault"
        Me.ToolStripVault.ToolTipText = "Toggle Data Vault Mode."
        '
        'ToolStripClearProcessing
        '
        Me.ToolStripClearProcessing.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripClearProcessing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripClearProcessing.Enabled = False
        Me.ToolStripClearProcessing.Image = CType(resources.GetObject("ToolStripClearProcessing.Image"), System.Drawing.Image)
        Me.ToolStripClearProcessing.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripClearProcessing.Name = "ToolStripClearProcessing"
        Me.ToolStripClearProcessing.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripClearProcessing.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripClearProcessing.Text = "Clear Processing List"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripDecrypt
        '
        Me.ToolStripDecrypt.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripDecrypt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDecrypt.Enabled = False
        Me.ToolStripDecrypt.Image = CType(resources.GetObject("ToolStripDecrypt.Image"), System.Drawing.Image)
        Me.ToolStripDecrypt.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripDecrypt.Name = "ToolStripDecrypt"
        Me.ToolStripDecrypt.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripDecrypt.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripDecrypt.Text = "Decrypt"
        Me.ToolStripDecrypt.ToolTipText = "Decrypt .ptp file on Processing List"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripEncryptSfxMail
        '
        Me.ToolStripEncryptSfxMail.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripEncryptSfxMail.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripEncryptSfxMail.Enabled = False
        Me.ToolStripEncryptSfxMail.Image = CType(resources.GetObject("ToolStripEncryptSfxMail.Image"), System.Drawing.Image)
        Me.ToolStripEncryptSfxMail.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEncryptSfxMail.Name = "ToolStripEncryptSfxMail"
        Me.ToolStripEncryptSfxMail.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripEncryptSfxMail.Text = "ToolStripButton1"
        Me.ToolStripEncryptSfxMail.ToolTipText = "Encrypt file(s) on Processing List to Self-Decrypting File & Email that File"
        '
        'ToolStripEncryptSfx
        '
        Me.ToolStripEncryptSfx.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripEncryptSfx.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripEncryptSfx.Enabled = False
        Me.ToolStripEncryptSfx.Image = CType(resources.GetObject("ToolStripEncryptSfx.Image"), System.Drawing.Image)
        Me.ToolStripEncryptSfx.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEncryptSfx.Name = "ToolStripEncryptSfx"
        Me.ToolStripEncryptSfx.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripEncryptSfx.Text = "ToolStripButton1"
        Me.ToolStripEncryptSfx.ToolTipText = "Encrypt file(s) on Processing List to an AutoCrypt Self-Decrypting File"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripEncryptMail
        '
        Me.ToolStripEncryptMail.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripEncryptMail.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripEncryptMail.Enabled = False
        Me.ToolStripEncryptMail.Image = CType(resources.GetObject("ToolStripEncryptMail.Image"), System.Drawing.Image)
        Me.ToolStripEncryptMail.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEncryptMail.Name = "ToolStripEncryptMail"
        Me.ToolStripEncryptMail.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripEncryptMail.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripEncryptMail.Text = "ToolStripEncryptMail"
        Me.ToolStripEncryptMail.ToolTipText = "Encrypt file(s) on Processing List & Email the Result"
        '
        'ToolStripEncrypt
        '
        Me.ToolStripEncrypt.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripEncrypt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripEncrypt.Enabled = False
        Me.ToolStripEncrypt.Image = CType(resources.GetObject("ToolStripEncrypt.Image"), System.Drawing.Image)
        Me.ToolStripEncrypt.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEncrypt.Name = "ToolStripEncrypt"
        Me.ToolStripEncrypt.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripEncrypt.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripEncrypt.Text = "Encrypt"
        Me.ToolStripEncrypt.ToolTipText = "Encrypt file(s) on Processing List"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSignMail
        '
        Me.ToolStripSignMail.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSignMail.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSignMail.Enabled = False
        Me.ToolStripSignMail.Image = CType(resources.GetObject("ToolStripSignMail.Image"), System.Drawing.Image)
        Me.ToolStripSignMail.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSignMail.Name = "ToolStripSignMail"
        Me.ToolStripSignMail.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSignMail.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSignMail.Text = "ToolStripSignEmail"
        Me.ToolStripSignMail.ToolTipText = "Sign files on Processing List and Email the result"
        '
        'ToolStripSign
        '
        Me.ToolStripSign.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSign.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSign.Enabled = False
        Me.ToolStripSign.Image = CType(resources.GetObject("ToolStripSign.Image"), System.Drawing.Image)
        Me.ToolStripSign.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSign.Name = "ToolStripSign"
        Me.ToolStripSign.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripSign.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSign.Text = "Sign"
        Me.ToolStripSign.ToolTipText = "Sign files on Processing List"
        '
        'ProgressTimer
        '
        Me.ProgressTimer.Interval = 1000
        '
        'AutoActionTimer
        '
        Me.AutoActionTimer.Interval = 1000
        '
        'NotifyIcon
        '
        Me.NotifyIcon.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon.BalloonTipText = "tip text"
        Me.NotifyIcon.BalloonTipTitle = "tip title"
        Me.NotifyIcon.Text = "NotifyIcon"
        '
        'WorkingDirectoryWatcher
        '
        Me.WorkingDirectoryWatcher.EnableRaisingEvents = True
        Me.WorkingDirectoryWatcher.SynchronizingObject = Me
        '
        'LargeImageList
        '
        Me.LargeImageList.ImageStream = CType(resources.GetObject("LargeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.LargeImageList.TransparentColor = System.Drawing.Color.White
        Me.LargeImageList.Images.SetKeyName(0, "decrypt")
        Me.LargeImageList.Images.SetKeyName(1, "encrypt")
        Me.LargeImageList.Images.SetKeyName(2, "keyfile")
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "ptpc"
        Me.SaveFileDialog.Filter = "Contact Export files (*.ptpc)|*.ptpc"
        Me.SaveFileDialog.Title = "File name for Exported Contacts"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.Filter = "Contact Export files (*.ptpc)|*.ptpc"
        Me.OpenFileDialog.Title = "Open Contact Export file"
        '
        'ToolTip
        '
        Me.ToolTip.IsBalloon = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(732, 377)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.SplitContainer)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.MinimumSize = New System.Drawing.Size(700, 300)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel1.PerformLayout()
        Me.SplitContainer.Panel2.ResumeLayout(False)
        Me.SplitContainer.ResumeLayout(False)
        Me.FileListContextMenu.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ProcessingListContextMenu.ResumeLayout(False)
        CType(Me.SearchPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContactListContextMenu.ResumeLayout(False)
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        CType(Me.WorkingDirectoryWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    End Class

#End Region
