Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>
''' The data vault (J20-J22): opened and locked from the tool strip, files added from the file list
''' and by Explorer, extracted, renamed, removed and made from the New menu in the processing list.
''' </summary>
Public Class VaultTests
    <Fact>
    Public Sub TheVaultOpensWithItsReadMeAndKeepsAddedFilesEncryptedWhenLocked()
        Dim Work As String = Programs.NewFolder()
        File.WriteAllText(Path.Combine(Work, "letter.txt"), "Dear Bob")
        Using Client As ClientSession = Registered.Start(Work)
            Dim D As ClientDriver = Client.Driver
            Assert.Equal({"Data Vault ReadMe.txt"}, Registered.ToggleVault(D))
            ' Add to Vault with Ctrl held as the menu opens: the source is wiped and deleted.
            Registered.SelectItem(D, "FileListBox", "letter.txt")
            D.SetValue("MainForm", "FileListContextMenuControl", True)
            Registered.ContextMenu(D, "FileListContextMenu", "FileListContextVaultAdd")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "2 file(s) in Vault."))
            Assert.False(File.Exists(Path.Combine(Work, "letter.txt")))
            Assert.Contains("(9 Encryptions remain in Demonstration)", CStr(D.GetValue("MainForm", "Text")))
            ' Locked: the vault file holds the letter encrypted.
            Assert.Empty(Registered.ToggleVault(D))
            Using Vault As ZipArchive = ZipFile.OpenRead(Path.Combine(Client.DataHome, "BRIROTEC Security", "VeldaVik", "Vault.ptpv"))
                Assert.Equal({"Data Vault ReadMe.txt", "letter.txt"}, Vault.Entries.Select(Function(Entry) Entry.FullName).ToArray)
                Using Reader As New StreamReader(Vault.GetEntry("letter.txt").Open())
                    Assert.DoesNotContain("Dear Bob", Reader.ReadToEnd())
                End Using
            End Using
            Assert.Equal({"Data Vault ReadMe.txt", "letter.txt"}, Registered.ToggleVault(D))
        End Using
    End Sub

    <Fact>
    Public Sub VaultFilesAreExtractedRenamedRemovedAndMadeNewButNotUnderAnUnsupportedName()
        Dim Work As String = Programs.NewFolder()
        File.WriteAllText(Path.Combine(Work, "letter.txt"), "Dear Bob")
        File.WriteAllText(Path.Combine(Work, "naïve.txt"), "")
        Using Client As ClientSession = Registered.Start(Work)
            Dim D As ClientDriver = Client.Driver
            Registered.ToggleVault(D)
            Registered.SelectItem(D, "FileListBox", "letter.txt")
            Registered.ContextMenu(D, "FileListContextMenu", "FileListContextVaultAdd")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "2 file(s) in Vault."))
            ' A name the engine cannot take is refused.
            Registered.SelectItem(D, "FileListBox", "naïve.txt")
            Registered.ContextMenu(D, "FileListContextMenu", "FileListContextVaultAdd")
            Assert.Equal("File name contains unsupported characters, cannot process.", Registered.Answer(D))
            ' Extracted into the working directory.
            File.Delete(Path.Combine(Work, "letter.txt"))
            Registered.SelectItem(D, "ProcessingListBox", "letter.txt")
            Registered.ContextMenu(D, "ProcessingListContextMenu", "ProcessingListContextDecrypt")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "Done."))
            Assert.Equal("Dear Bob", File.ReadAllText(Path.Combine(Work, "letter.txt")))
            ' Renamed; a refused new name leaves the file as it was.
            Registered.SelectItem(D, "ProcessingListBox", "letter.txt")
            Registered.ContextMenu(D, "ProcessingListContextMenu", "ProcessingListContextRename")
            Registered.EditLabel(D, "note.txt")
            Assert.True(D.WaitFor("MainForm", "ProcessingListBox.LabelEdit", False))
            Registered.SelectItem(D, "ProcessingListBox", "note.txt")
            Registered.ContextMenu(D, "ProcessingListContextMenu", "ProcessingListContextRename")
            Registered.EditLabel(D, "nöte.txt")
            Assert.Equal("File name contains unsupported characters, cannot process.", Registered.Answer(D))
            Assert.True(D.WaitFor("MainForm", "ProcessingListBox.LabelEdit", False))
            Registered.ToggleVault(D)
            Assert.Equal({"Data Vault ReadMe.txt", "note.txt"}, Registered.ToggleVault(D))
            ' Removed.
            Registered.SelectItem(D, "ProcessingListBox", "note.txt")
            Registered.ContextMenu(D, "ProcessingListContextMenu", "ProcessingListContextRemove")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "1 file(s) in Vault."))
            ' New > Text Document: an empty file, named by the user.
            Registered.ContextMenu(D, "ProcessingListContextMenu", "ProcessingListContextNew.DropDownItems(0)")
            Registered.EditLabel(D, "todo.txt")
            Assert.True(D.WaitFor("MainForm", "ProcessingListBox.LabelEdit", False))
            Registered.ToggleVault(D)
            Assert.Equal({"Data Vault ReadMe.txt", "todo.txt"}, Registered.ToggleVault(D))
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerAddsToTheVaultAndTheVaultOpensOnLoginOrFromTheCommandLine()
        Dim Work As String = Programs.NewFolder()
        Dim Letter As String = Path.Combine(Work, "letter.txt")
        File.WriteAllText(Letter, "Dear Bob")
        Dim UserFolder As String
        Using Client As ClientSession = Registered.Start(Work)
            Dim D As ClientDriver = Client.Driver
            UserFolder = Client.UserFolder
            ' Explorer's "Add to Vault" with Shift held, as its call reaches the client's remoting object.
            D.CallAndWait("Main", "RemoteAccessObject.SetContextMenuOperation", "addvault+shift", Letter, Work, True)
            Assert.True(D.WaitForForm("MessageForm"))
            D.Click("MessageForm", "ButtonLayoutPanel.Controls(0)")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "2 file(s) in Vault."))
            Assert.False(File.Exists(Letter))
            ' Settings > Display Vault on Login.
            D.Click("MainForm", "ToolStripSettings")
            Assert.True(D.WaitForForm("SettingsForm"))
            D.SetValue("SettingsForm", "DisplayVaultBox.Checked", True)
            D.Click("SettingsForm", "OK")
            D.Click("MainForm", "ToolStripLogout")
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "Not logged in."))
            D.Click("MainForm", "ToolStripLogin")
            Registered.Login(D)
            Assert.True(D.WaitFor("MainForm", "StatusArea.Text", "2 file(s) in Vault."))
            Registered.Settle()
        End Using
        ' /vault=<file> opens that vault file after the login: a copy that holds the letter alone.
        Dim Copy As String = Path.Combine(Work, "copy.ptpv")
        File.Copy(Path.Combine(UserFolder, ".local", "share", "BRIROTEC Security", "VeldaVik", "Vault.ptpv"), Copy)
        Using Vault As ZipArchive = ZipFile.Open(Copy, ZipArchiveMode.Update)
            Vault.GetEntry("Data Vault ReadMe.txt").Delete()
        End Using
        Using Client As New ClientSession(UserFolder, "/vault=" & Copy)
            Registered.Login(Client.Driver)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "1 file(s) in Vault."))
            Assert.Equal({"letter.txt"}, Registered.Items(Client.Driver, "ProcessingListBox"))
            Registered.Settle()
        End Using
    End Sub
End Class

''' <summary>
''' A registered user's run of the client, and the gestures the vault, backup and password tests
''' repeat: selecting list items, opening context menus, answering message boxes, editing labels.
''' Each gesture waits for the status its handler ends with, as a user does before the next click.
''' </summary>
Friend Module Registered
    Friend Const Password As String = "secret-one"

    ''' <summary>Starts a new user's client on Work, registers them (Free) and waits for the main window.</summary>
    Friend Function Start(Work As String, Optional UserId As String = "alice@example.org") As ClientSession
        Dim Client As New ClientSession(Programs.NewFolder(), "/wd=" & Work)
        Dim D As ClientDriver = Client.Driver
        Assert.True(D.WaitForForm("RegistrationForm"))
        D.SetValue("RegistrationForm", "UserIdentityBox.Text", UserId)
        D.SetValue("RegistrationForm", "PasswordBox.Text", Password)
        D.SetValue("RegistrationForm", "VerifyPasswordBox.Text", Password)
        D.SetValue("RegistrationForm", "FreeButton.Checked", True)
        D.Click("RegistrationForm", "OK")
        Assert.True(D.WaitFor("MainForm", "AutoActionTimer.Enabled", True))
        Return Client
    End Function

    Friend Sub Login(D As ClientDriver, Optional Secret As String = Password)
        Assert.True(D.WaitForForm("LoginForm"))
        D.SetValue("LoginForm", "PasswordBox.Text", Secret)
        D.Click("LoginForm", "OK")
    End Sub

    Friend Function Items(D As ClientDriver, List As String) As String()
        Return Enumerable.Range(0, CInt(D.GetValue("MainForm", List & ".Items.Count"))).Select(Function(Index) CStr(D.GetValue("MainForm", List & ".Items(" & Index & ").Text"))).ToArray
    End Function

    Friend Sub SelectItem(D As ClientDriver, List As String, Text As String)
        Dim Names() As String = Items(D, List)
        Assert.Contains(Text, Names)
        For Index As Integer = 0 To Names.Length - 1
            D.SetValue("MainForm", List & ".Items(" & Index & ").Selected", Names(Index) = Text)
        Next
    End Sub

    ''' <summary>Opens a context menu (its Opening handler enables the items) and clicks an item.</summary>
    Friend Sub ContextMenu(D As ClientDriver, Menu As String, Item As String)
        D.CallAndWait("MainForm", Menu & "_Opening", Nothing, Nothing)
        D.Click("MainForm", Item)
    End Sub

    ''' <summary>Types a name into the processing list's label editor and clicks elsewhere (the edit ends once LabelEdit is off).</summary>
    Friend Sub EditLabel(D As ClientDriver, Text As String)
        Assert.True(D.WaitFor("MainForm", "ProcessingListBox.LabelEdit", True))
        D.SetValue("MainForm", "ProcessingListBox.item_control.edit_text_box.Text", Text)
        D.CallAndWait("MainForm", "ProcessingListBox.item_control.edit_text_box.Focus")
        D.Invoke("MainForm", "FileListBox.Focus")
    End Sub

    ''' <summary>Answers the message box that is open with its default button and returns its text.</summary>
    Friend Function Answer(D As ClientDriver) As String
        Assert.True(D.WaitForForm(""))
        Dim Text As String = CStr(D.GetValue("", "msgbox_text"))
        D.Click("", "AcceptButton")
        Return Text
    End Function

    ''' <summary>Clicks the Vault button and waits for the status the switch ends with: the files listed.</summary>
    Friend Function ToggleVault(D As ClientDriver) As String()
        Dim Opening As Boolean = Not CBool(D.GetValue("Main", "VaultMode"))
        D.Click("MainForm", "ToolStripVault")
        Dim Until As Date = Now.AddSeconds(60)
        Do Until CStr(D.GetValue("MainForm", "StatusArea.Text")).EndsWith(If(Opening, " file(s) in Vault.", " file(s) to be processed."))
            Assert.True(Now < Until, "the vault did not switch")
            Threading.Thread.Sleep(200)
        Loop
        Settle()
        Return Items(D, "ProcessingListBox")
    End Function

    ''' <summary>
    ''' Lets the handler that showed the awaited status return: it shows it through
    ''' Application.DoEvents, which would run the next click (or the exit) inside the handler.
    ''' </summary>
    Friend Sub Settle()
        Threading.Thread.Sleep(500)
    End Sub
End Module
