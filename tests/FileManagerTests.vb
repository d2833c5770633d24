Imports System.IO
Imports Xunit

''' <summary>
''' The working-directory file list of the main window: moving through folders, the files' context
''' menu, files dragged in, and the tray icon. Each test works in a folder of its own.
''' </summary>
Public Class FileManagerTests
    Inherits WithRegisteredClient

    Public Sub New(Fixture As RegisteredClient)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>The file that copy or cut put on the clipboard.</summary>
    Private Function OnClipboard() As String
        Dim Files = CType(Driver.CallAndWait("System.Windows.Forms.Clipboard", "GetFileDropList"), Specialized.StringCollection)
        Return If(Files Is Nothing OrElse Files.Count = 0, "", Files(0))
    End Function

    Private Function IconBytes(Owner As String, MemberPath As String) As Byte()
        Using Bytes As New MemoryStream
            CType(Driver.GetValue(Owner, MemberPath), Drawing.Icon).Save(Bytes)
            Return Bytes.ToArray
        End Using
    End Function

    Private Sub Navigate(Button As String, Folder As String)
        Driver.Click("MainForm", Button)
        Assert.True(UserSteps.Eventually(Function() CStr(Driver.GetValue("PTPFunctions", "WorkingPath")) = Folder))
        UserSteps.Shows(Driver, Folder)
    End Sub

    <Fact>
    Public Sub NavigationGoesThroughFoldersTheirHistoryAndTheDrives()
        Dim Work As String = UserSteps.WorkIn(Client, "navigate", "x.txt")
        Dim SubFolder As String = Work & "\sub"
        Assert.Equal({"..", "sub", "x.txt"}, Items(Driver, "FileListBox"))

        ' A folder opens with a click; back, next, up and home follow.
        SelectOnly(Driver, "FileListBox", "sub")
        Navigate("FileListBox", SubFolder)
        Assert.Equal({".."}, Items(Driver, "FileListBox"))
        Navigate("ToolStripWorkingDirPrev", Work)
        Navigate("ToolStripWorkingDirNext", SubFolder)
        Navigate("ToolStripUpDirectory", Work)
        Navigate("ToolStripHome", CStr(Driver.GetValue("My.MySettingsProperty", "Settings.HomePath")))
        ' Recent working directories: the folders shown, the newest last.
        Dim Recent As Integer = CInt(Driver.GetValue("MainForm", "FileMenuRecentDirectories.DropDownItems.Count"))
        Assert.Equal(Work, Driver.GetValue("MainForm", "FileMenuRecentDirectories.DropDownItems(" & Recent - 2 & ").Text"))
        Navigate("FileMenuRecentDirectories.DropDownItems(" & Recent - 2 & ")", Work)

        ' A file made outside shows after a refresh.
        File.WriteAllText(Path.Combine(Work, "y.txt"), "")
        Driver.Click("MainForm", "ToolStripRefresh")
        Assert.True(UserSteps.Eventually(Function() Items(Driver, "FileListBox").Contains("y.txt")))

        ' Up from the root of the file system lists the drives; a drive opens with a click.
        Driver.Click("MainForm", "FileMenuChangeWorkingDirectory")
        Driver.AnswerDialog("SelectedPath", "/")
        UserSteps.Shows(Driver, "/")
        Driver.Click("MainForm", "ToolStripUpDirectory")
        Assert.True(Driver.WaitFor("MainForm", "DriveListDisplayed", True))
        Assert.Equal(Environment.MachineName, Driver.GetValue("MainForm", "FilesCaptionBox.Text"))
        Assert.Contains(" / (/)", Items(Driver, "FileListBox"))
        SelectOnly(Driver, "FileListBox", " / (/)")
        Navigate("FileListBox", "/")
        Assert.Contains("tmp", Items(Driver, "FileListBox"))
    End Sub

    <Fact>
    Public Sub TheListFollowsFilesMadeAndDeletedInItsFolder()
        Dim Work As String = UserSteps.WorkIn(Client, "watched")
        Dim SubFolder As String = Path.Combine(Work, "sub")
        File.WriteAllText(Path.Combine(SubFolder, "deleted.txt"), "")
        ' A folder opened from the list is shown as the client joins it, with a backslash.
        SelectOnly(Driver, "FileListBox", "sub")
        Navigate("FileListBox", Work & "\sub")
        Assert.Equal({"..", "deleted.txt"}, Items(Driver, "FileListBox"))
        File.WriteAllText(Path.Combine(SubFolder, "made.txt"), "")
        File.Delete(Path.Combine(SubFolder, "deleted.txt"))
        Assert.True(UserSteps.Eventually(Function() Items(Driver, "FileListBox").SequenceEqual({"..", "made.txt"})))
    End Sub

    <Fact>
    Public Sub FilesAreCopiedCutPastedAndDeletedOrWiped()
        Dim Work As String = UserSteps.WorkIn(Client, "actions", "copied.txt", "cut.txt", "deleted.txt", "wiped.txt")

        SelectOnly(Driver, "FileListBox", "copied.txt")
        UserSteps.Choose(Driver, "FileListContextCopyPath")
        Assert.True(Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
        Assert.Equal(Work & "\copied.txt", Driver.CallAndWait("System.Windows.Forms.Clipboard", "GetText"))

        For Each Action In {("copied.txt", "FileListContextCopy"), ("cut.txt", "FileListContextCut")}
            SelectOnly(Driver, "FileListBox", Action.Item1)
            UserSteps.Choose(Driver, Action.Item2)
            Assert.True(UserSteps.Eventually(Function() OnClipboard() = Work & "\" & Action.Item1))
            SelectOnly(Driver, "FileListBox", "sub")
            Navigate("FileListBox", Work & "\sub")
            ' With nothing selected, Paste is the menu's only item.
            UserSteps.Choose(Driver, "FileListContextPaste")
            Assert.True(UserSteps.Eventually(Function() File.Exists(Path.Combine(Work, "sub", Action.Item1))))
            Navigate("ToolStripUpDirectory", Work)
        Next
        Assert.True(File.Exists(Path.Combine(Work, "copied.txt")))
        Assert.False(File.Exists(Path.Combine(Work, "cut.txt")))

        ' Delete removes a file (Mono's file system has no recycle bin); with Shift held it is
        ' overwritten first, which a second (hard) link to it shows.
        For Each Name As String In {"deleted.txt", "wiped.txt"}
            Process.Start("ln", """" & Path.Combine(Work, Name) & """ """ & Path.Combine(Client.UserFolder, Name) & """").WaitForExit()
        Next
        SelectOnly(Driver, "FileListBox", "deleted.txt")
        UserSteps.Choose(Driver, "FileListContextDelete")
        Assert.True(Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
        SelectOnly(Driver, "FileListBox", "wiped.txt")
        UserSteps.Choose(Driver, "FileListContextDelete", Shift:=True)
        Assert.True(UserSteps.Eventually(Function() Not File.Exists(Path.Combine(Work, "wiped.txt"))))
        Assert.False(File.Exists(Path.Combine(Work, "deleted.txt")))
        Assert.Equal("deleted.txt", File.ReadAllText(Path.Combine(Client.UserFolder, "deleted.txt")))
        Assert.Equal(New String(Chr(0), "wiped.txt".Length), File.ReadAllText(Path.Combine(Client.UserFolder, "wiped.txt")))
        Assert.Equal({"..", "sub", "copied.txt"}, Items(Driver, "FileListBox"))
    End Sub

    <Fact>
    Public Sub OpenStartsOnlyApprovedFilesAndNotepadOpensAFile()
        UserSteps.WorkIn(Client, "open", "notes.txt", "report.doc", "setup.sh")

        ' A script is not opened: the menu item does nothing.
        SelectOnly(Driver, "FileListBox", "setup.sh")
        UserSteps.Choose(Driver, "FileListContextOpen")
        Assert.True(Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
        ' A document goes to the desktop's program for it; Mono hands a document to none (it
        ' doesn't run xdg-open), so the code's own error path shows the refusal.
        SelectOnly(Driver, "FileListBox", "report.doc")
        UserSteps.Choose(Driver, "FileListContextOpen")
        Assert.True(Driver.WaitFor("MainForm", "StatusArea.Text", "Access denied"))
        ' Notepad (the stand-in Notepad.exe, found in the current folder, bin/) opens a file.
        SelectOnly(Driver, "FileListBox", "notes.txt")
        UserSteps.Choose(Driver, "FileListContextNotepad")
        Assert.True(Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
        Assert.DoesNotContain("ExceptionForm", Driver.OpenForms())
    End Sub

    <Fact>
    Public Sub FilesDraggedInAreMovedOrWithCtrlCopied()
        Dim Work As String = UserSteps.WorkIn(Client, "dropped")
        Dim Outside As String = Path.Combine(Client.UserFolder, "outside")
        Directory.CreateDirectory(Outside)
        File.WriteAllText(Path.Combine(Outside, "moved.txt"), "")
        File.WriteAllText(Path.Combine(Outside, "copied.txt"), "")

        Driver.Drop("MainForm", "FileListBox", {Path.Combine(Outside, "moved.txt")})
        Assert.True(UserSteps.Eventually(Function() File.Exists(Path.Combine(Work, "moved.txt"))))
        Assert.False(File.Exists(Path.Combine(Outside, "moved.txt")))
        Driver.Drop("MainForm", "FileListBox", {Path.Combine(Outside, "copied.txt")}, KeyState:=8)
        Assert.True(UserSteps.Eventually(Function() File.Exists(Path.Combine(Work, "copied.txt"))))
        Assert.True(File.Exists(Path.Combine(Outside, "copied.txt")))
        Assert.True(UserSteps.Eventually(Function() Items(Driver, "FileListBox").Contains("moved.txt") AndAlso Items(Driver, "FileListBox").Contains("copied.txt")))
    End Sub

    <Fact>
    Public Sub TrayIconFollowsTheSettingAndTheLogin()
        Assert.False(CBool(Driver.GetValue("MainForm", "NotifyIcon.Visible")))
        Driver.Click("MainForm", "ToolStripSettings")
        Assert.True(Driver.WaitForForm("SettingsForm"))
        Driver.Click("SettingsForm", "MinimizeToBarBox")
        Assert.True(Driver.WaitFor("SettingsForm", "MinimizeToBarBox.Checked", True))
        Driver.Click("SettingsForm", "ButtonOK")
        Assert.True(UserSteps.Eventually(Function() CBool(Driver.GetValue("MainForm", "NotifyIcon.Visible"))))
        ' The Settings handler ends (it applies the settings once the dialog has closed) before the next click.
        VaultSteps.Idle(Driver)
        Driver.Click("MainForm", "SettingsMenuSave")

        ' The icon shows whether the user is logged in.
        Driver.Click("MainForm", "ToolStripLogout")
        Assert.True(Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", False))
        Dim LoggedOutIcon() As Byte = IconBytes("MainForm", "NotifyIcon.Icon")
        Driver.Click("MainForm", "FileMenuLogin")
        Users.LogIn(Client, Correspondents.Password)
        Assert.Equal(IconBytes("Main", "XIcon"), LoggedOutIcon)
        Assert.Equal(IconBytes("Main", "ProductIcon"), IconBytes("MainForm", "NotifyIcon.Icon"))

        ' Xvfb has no window manager to minimize the window into the tray; a click on the icon
        ' shows the window in its last state.
        Driver.Invoke("MainForm", "NotifyIcon_Click", Nothing, Nothing)
        Assert.True(Driver.WaitFor("MainForm", "WindowState", FormWindowState.Normal))
        Assert.True(CBool(Driver.GetValue("MainForm", "Visible")))
    End Sub
End Class
