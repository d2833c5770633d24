Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The data vault (J20-J22), the backup, export and import of the database and vault, and the
''' password change, each run from the main window's menus and buttons.
''' </summary>
Public Class VaultTests
    Private Const UserId As String = "alice@example.org"
    Private Const Password As String = "secret-one"

    <Fact>
    Public Sub TheVaultOpensAndKeepsFilesAddedWithCtrlEncryptedWhenLockedButNotWhileItsFileIsInUse()
        Using Client As ClientSession = VaultSteps.Start(UserId, Password, "letter.txt", "memo.txt")
            Dim D As ClientDriver = Client.Driver
            Dim VaultFile As String = Path.Combine(Client.DataHome, "BRIROTEC Security", "VeldaVik", "Vault.ptpv")
            Assert.Equal({"Data Vault ReadMe.txt"}, VaultSteps.ToggleVault(D))
            ' Add to Vault with Ctrl held (the menu gets no key events): the source is wiped and deleted.
            VaultSteps.SelectItem(D, "FileListBox", "letter.txt")
            D.HoldKey(Keys.ControlKey, True)
            Try
                D.Click("MainForm", "FileListContextVaultAdd")
                Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "2 file(s) in Vault."))
                Assert.False(File.Exists(Path.Combine(Client.UserFolder, "work", "letter.txt")))
                ' So is a file dragged onto the vault with Ctrl held, which a drag's KeyState doesn't tell here.
                VaultSteps.Idle(D)
                VaultSteps.SelectItem(D, "FileListBox", "memo.txt")
                D.DragItems("MainForm", "FileListBox", "ProcessingListBox", 0)
                Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "3 file(s) in Vault."))
                Assert.False(File.Exists(Path.Combine(Client.UserFolder, "work", "memo.txt")))
            Finally
                D.HoldKey(Keys.ControlKey, False)
            End Try
            Assert.Contains("(8 Encryptions remain in Demonstration)", CStr(D.GetValue("MainForm", "Text")))
            ' Locked: the vault file holds the letter encrypted.
            Assert.Empty(VaultSteps.ToggleVault(D))
            Using Vault As ZipArchive = ZipFile.OpenRead(VaultFile)
                Assert.Equal({"Data Vault ReadMe.txt", "letter.txt", "memo.txt"}, Vault.Entries.Select(Function(Entry) Entry.FullName).ToArray)
                Using Reader As New StreamReader(Vault.GetEntry("letter.txt").Open())
                    Assert.DoesNotContain("Dear Bob", Reader.ReadToEnd())
                End Using
            End Using
            ' A vault file another program holds stays locked.
            Using Busy As New FileStream(VaultFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                D.Click("MainForm", "ToolStripVault")
                Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "Vault file open failed"))
                Assert.False(CBool(D.GetValue("Main", "VaultMode")))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub VaultFilesAreExtractedRenamedRemovedAndMadeNewButNotUnderAnUnsupportedName()
        Using Client As ClientSession = VaultSteps.Start(UserId, Password, "letter.txt", "naïve.txt")
            Dim D As ClientDriver = Client.Driver
            Dim Letter As String = Path.Combine(Client.UserFolder, "work", "letter.txt")
            VaultSteps.ToggleVault(D)
            VaultSteps.SelectItem(D, "FileListBox", "letter.txt")
            D.Click("MainForm", "FileListContextVaultAdd")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "2 file(s) in Vault."))
            VaultSteps.Idle(D)
            ' A name the engine cannot take is refused.
            VaultSteps.SelectItem(D, "FileListBox", "naïve.txt")
            D.Click("MainForm", "FileListContextVaultAdd")
            Assert.Equal("File name contains unsupported characters, cannot process.", VaultSteps.Answer(D))
            VaultSteps.Idle(D)
            ' Extracted into the working directory.
            File.Delete(Letter)
            VaultSteps.SelectItem(D, "ProcessingListBox", "letter.txt")
            D.Click("MainForm", "ProcessingListContextDecrypt")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "Done."))
            VaultSteps.Idle(D)
            Assert.Equal("Dear Bob", File.ReadAllText(Letter))
            ' Renamed; a refused new name leaves the file as it was.
            VaultSteps.SelectItem(D, "ProcessingListBox", "letter.txt")
            D.Click("MainForm", "ProcessingListContextRename")
            VaultSteps.EditLabel(D, "note.txt")
            VaultSteps.Idle(D)
            ' The copy renamed on its way back into the vault doesn't stay behind in plain text.
            Assert.False(File.Exists(Path.Combine(Client.UserFolder, ".local", "share", "BRIROTEC Security", "VeldaVik", "Temp", "note.txt")))
            VaultSteps.SelectItem(D, "ProcessingListBox", "note.txt")
            D.Click("MainForm", "ProcessingListContextRename")
            VaultSteps.EditLabel(D, "nöte.txt")
            Assert.Equal("File name contains unsupported characters, cannot process.", VaultSteps.Answer(D))
            VaultSteps.Idle(D)
            VaultSteps.ToggleVault(D)
            Assert.Equal({"Data Vault ReadMe.txt", "note.txt"}, VaultSteps.ToggleVault(D))
            ' Removed.
            VaultSteps.SelectItem(D, "ProcessingListBox", "note.txt")
            D.Click("MainForm", "ProcessingListContextRemove")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "1 file(s) in Vault."))
            VaultSteps.Idle(D)
            ' New > Text Document (the menu fills its list as it opens): an empty file, named by the user.
            D.Click("MainForm", "ProcessingListContextNew")
            D.Click("MainForm", "ProcessingListContextNew.DropDownItems(0)")
            VaultSteps.EditLabel(D, "todo.txt")
            VaultSteps.Idle(D)
            VaultSteps.ToggleVault(D)
            Assert.Equal({"Data Vault ReadMe.txt", "todo.txt"}, VaultSteps.ToggleVault(D))
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerAddsToTheVaultWithShiftAndTheVaultOpensOnLoginOrFromTheCommandLine()
        Dim UserFolder As String
        Using Client As ClientSession = VaultSteps.Start(UserId, Password, "letter.txt")
            Dim D As ClientDriver = Client.Driver
            Dim Letter As String = Path.Combine(Client.UserFolder, "work", "letter.txt")
            Dim Letters As String = Directory.CreateDirectory(Path.Combine(Client.UserFolder, "work", "letters")).FullName
            File.WriteAllText(Path.Combine(Letters, "memo.txt"), "Call Bob")
            ' A folder with a file that cannot be added is kept.
            Dim Drafts As String = Directory.CreateDirectory(Path.Combine(Client.UserFolder, "work", "drafts")).FullName
            File.WriteAllText(Path.Combine(Drafts, "naïve.txt"), "Draft")
            UserFolder = Client.UserFolder
            ' Explorer's "Add to Vault" with Shift held on a file and folders, as its call reaches the client's remoting object.
            D.CallAndWait("Main", "RemoteAccessObject.SetContextMenuOperation", "addvault+shift", Letter & "|" & Letters & "|" & Drafts, Path.GetDirectoryName(Letter), True)
            Assert.True(D.WaitForForm("MessageForm"))
            D.Click("MessageForm", "ButtonLayoutPanel.Controls(0)")
            Assert.Equal("File name contains unsupported characters, cannot process.", VaultSteps.Answer(D))
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "3 file(s) in Vault."))
            VaultSteps.Idle(D)
            Assert.False(File.Exists(Letter))
            Assert.False(Directory.Exists(Letters))
            Assert.True(File.Exists(Path.Combine(Drafts, "naïve.txt")))
            ' Settings > Display Vault on Login.
            D.Click("MainForm", "ToolStripSettings")
            Assert.True(D.WaitForForm("SettingsForm"))
            D.SetValue("SettingsForm", "DisplayVaultBox.Checked", True)
            D.Click("SettingsForm", "ButtonOK")
            VaultSteps.Idle(D)
            D.Click("MainForm", "SettingsMenuSave")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "Settings have been saved..."))
        End Using
        Using Client As ClientSession = StartClient(UserFolder)
            LogIn(Client, Password)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "3 file(s) in Vault."))
            VaultSteps.Idle(Client.Driver)
        End Using
        ' /vault=<file> opens that vault file after the login: a copy that holds the letter alone.
        Dim Copy As String = Path.Combine(UserFolder, "work", "copy.ptpv")
        File.Copy(Path.Combine(UserFolder, ".local", "share", "BRIROTEC Security", "VeldaVik", "Vault.ptpv"), Copy)
        Using Vault As ZipArchive = ZipFile.Open(Copy, ZipArchiveMode.Update)
            Vault.GetEntry("Data Vault ReadMe.txt").Delete()
            Vault.GetEntry("memo.txt").Delete()
        End Using
        Using Client As New ClientSession(UserFolder, "/vault=" & Copy)
            LogIn(Client, Password)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "1 file(s) in Vault."))
            Assert.Equal({"letter.txt"}, Items(Client.Driver, "ProcessingListBox"))
            VaultSteps.Idle(Client.Driver)
        End Using
    End Sub

    <Fact>
    Public Sub TheBackupAndTheExportBringBackContactsAndVaultAfterTheImport()
        Dim BobsKeyFile As String
        Using Bob As ClientSession = StartClient()
            RegisterUser(Bob, "bob@example.org", Password)
            BobsKeyFile = MakeKeyFile(Bob)
        End Using
        Using Client As ClientSession = VaultSteps.Start(UserId, Password, "letter.txt")
            Dim D As ClientDriver = Client.Driver
            DecryptReceived(Client, BobsKeyFile)
            VaultSteps.Idle(D)
            Dim DataFolder As String = Path.Combine(Client.DataHome, "BRIROTEC Security", "VeldaVik")
            Dim Exported As String = Path.Combine(Client.UserFolder, "work", "alice.ptpdb")
            VaultSteps.SelectItem(D, "FileListBox", "letter.txt")
            D.Click("MainForm", "FileListContextVaultAdd")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "2 file(s) in Vault."))
            VaultSteps.Idle(D)
            ' File > Backup, then File > Export: each closes the database and asks for the login again.
            D.Click("MainForm", "FileMenuBackup")
            LogIn(Client, Password)
            Assert.True(File.Exists(Path.Combine(DataFolder, "Backup", "Backup.ptpdb")))
            VaultSteps.Idle(D)
            D.Click("MainForm", "FileMenuExportDatabase")
            AnswerFileDialog(D, "SaveFileDialog", Exported)
            LogIn(Client, Password)
            VaultSteps.Idle(D)
            File.Delete(Path.Combine(DataFolder, "Vault.ptpv"))
            ' File > Import, confirmed: the vault and the contacts are back after the login.
            D.Click("MainForm", "FileMenuImportDatabase")
            AnswerFileDialog(D, "OpenFileDialog", Exported)
            Assert.StartsWith("Importing a Database will OVERWRITE", VaultSteps.Answer(D))
            LogIn(Client, Password)
            VaultSteps.Idle(D)
            Assert.Equal("Ready!", D.GetValue("MainForm", "StatusArea.Text"))
            Assert.Equal({UserId, "bob@example.org"}, Items(D, "ContactListBox"))
            Assert.Equal({"Data Vault ReadMe.txt", "letter.txt"}, VaultSteps.ToggleVault(D))
            VaultSteps.ToggleVault(D)
            ' Backup on exit, set in the settings.
            File.Delete(Path.Combine(DataFolder, "Backup", "Backup.ptpdb"))
            D.Click("MainForm", "ToolStripSettings")
            Assert.True(D.WaitForForm("SettingsForm"))
            D.SetValue("SettingsForm", "AutoBackupBox.Checked", True)
            D.Click("SettingsForm", "ButtonOK")
            VaultSteps.Idle(D)
            D.Click("MainForm", "SettingsMenuSave")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "Settings have been saved..."))
            D.Exit()
            Assert.True(File.Exists(Path.Combine(DataFolder, "Backup", "Backup.ptpdb")))
        End Using
    End Sub

    <Fact>
    Public Sub AChangedPasswordOpensTheSameContactsAndTheOldOneNoLonger()
        Dim UserFolder As String
        Using Client As ClientSession = VaultSteps.Start(UserId, Password)
            Dim D As ClientDriver = Client.Driver
            UserFolder = Client.UserFolder
            D.Click("MainForm", "SettingsMenuChangePassword")
            Assert.True(D.WaitForForm("ChangePasswordForm"))
            D.SetValue("ChangePasswordForm", "PasswordBox.Text", "short")
            D.Click("ChangePasswordForm", "OK")
            Assert.True(D.WaitFor("ChangePasswordForm", "StatusArea.Text", "Password must be 6 to 32 characters long."))
            D.SetValue("ChangePasswordForm", "PasswordBox.Text", "secret-two")
            D.Click("ChangePasswordForm", "OK")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "Done!"))
            VaultSteps.Idle(D)
        End Using
        Using Client As ClientSession = StartClient(UserFolder)
            Assert.True(Client.Driver.WaitForForm("LoginForm"))
            Client.Driver.SetValue("LoginForm", "PasswordBox.Text", Password)
            Client.Driver.Click("LoginForm", "OK")
            Assert.True(Client.Driver.WaitFor("LoginForm", "StatusArea.Text", "(15) Unrecognized Password, please try again."))
            LogIn(Client, "secret-two")
            Assert.Equal({UserId}, Items(Client.Driver, "ContactListBox"))
        End Using
    End Sub
End Class

''' <summary>
''' A registered user's run with files in the working folder, and the steps the vault tests repeat.
''' Each step waits until the handler it started has returned (GlobalLock is free again).
''' </summary>
Friend Module VaultSteps
    ''' <summary>Starts a new user's client with text files in the working folder and registers the user.</summary>
    Friend Function Start(UserId As String, Password As String, ParamArray TextFiles() As String) As ClientSession
        Dim UserFolder As String = Programs.NewFolder()
        Directory.CreateDirectory(Path.Combine(UserFolder, "work"))
        For Each Name As String In TextFiles
            File.WriteAllText(Path.Combine(UserFolder, "work", Name), "Dear Bob")
        Next
        Return StartClient(UserFolder).Prepare(Sub(Client)
                                                   RegisterUser(Client, UserId, Password)
                                                   Idle(Client.Driver)
                                               End Sub)
    End Function

    ''' <summary>Selects the one item of a list that shows Text.</summary>
    Friend Sub SelectItem(D As ClientDriver, List As String, Text As String)
        Assert.Contains(Text, Items(D, List))
        SelectOnly(D, List, Text)
    End Sub

    ''' <summary>Answers the message box that is open with its default button and returns its text.</summary>
    Friend Function Answer(D As ClientDriver) As String
        Assert.True(D.WaitForForm(""))
        Dim Text As String = CStr(D.GetValue("", "msgbox_text"))
        D.Click("", "AcceptButton")
        Return Text
    End Function

    ''' <summary>Types a name into the processing list's label editor and leaves it.</summary>
    Friend Sub EditLabel(D As ClientDriver, Text As String)
        Assert.True(D.WaitFor("MainForm", "ProcessingListBox.LabelEdit", True))
        D.SetValue("MainForm", "ProcessingListBox.item_control.edit_text_box.Text", Text)
        D.CallAndWait("MainForm", "ProcessingListBox.item_control.edit_text_box.Focus")
        D.Invoke("MainForm", "FileListBox.Focus")
    End Sub

    ''' <summary>Clicks the Vault button, waits until the switch is done and returns the files listed.</summary>
    Friend Function ToggleVault(D As ClientDriver) As String()
        Dim Opening As Boolean = Not CBool(D.GetValue("Main", "VaultMode"))
        D.Click("MainForm", "ToolStripVault")
        Assert.True(D.WaitFor("MainForm", "ToolStripVault.Checked", Opening))
        Idle(D)
        Return Items(D, "ProcessingListBox")
    End Function

    ''' <summary>
    ''' Waits until no handler holds the client's GlobalLock: a handler shows its last status through
    ''' Application.DoEvents, which would run the next click inside it.
    ''' </summary>
    Friend Sub Idle(D As ClientDriver)
        Dim Lock As Threading.Mutex = CType(D.GetValue("Main", "GlobalLock"), Threading.Mutex)
        Assert.True(Lock.WaitOne(30000))
        Lock.ReleaseMutex()
    End Sub
End Module
