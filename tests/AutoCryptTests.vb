Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' AutoCrypt: the client zips the files on its processing list and has sfx.exe (beside it) make
''' them into a self-decrypting program, kept as an .exe or mailed as a .ptx, which its receiver
''' opens with the password: the .exe run on its own, the .ptx through ptxLauncher or the client's
''' own decryptptx. The engine gives the client Demonstration mode, where AutoCrypt is allowed (the
''' Free edition's refusal applies to a full licence only).
''' </summary>
Public Class AutoCryptTests
    Implements IClassFixture(Of RegisteredUser)

    Private Const Password As String = "open sesame"
    Private ReadOnly User As RegisteredUser
    Private ReadOnly Folder As String = Programs.NewFolder()
    Private ReadOnly Source As String = Path.Combine(Folder, "letters")

    Public Sub New(User As RegisteredUser)
        Me.User = User
        Directory.CreateDirectory(Source)
        File.WriteAllText(Path.Combine(Source, "letter.txt"), "Dear receiver,")
        File.WriteAllBytes(Path.Combine(Source, "photo.jpg"), Enumerable.Range(0, 70000).Select(Function(Index) CByte(Index Mod 251)).ToArray)
    End Sub

    <Fact>
    Public Sub AutoCryptFromTheWindowMakesAnExeThatOpensWithItsPasswordOnly()
        Using Client As ClientSession = User.LogIn()
            EncryptFolder(Client, "ToolStripEncryptSfx")
            ' A password shorter than 6 characters is refused, and the window stays.
            Client.Driver.SetValue("SfxPasswordForm", "PasswordBox.Text", "abc")
            Client.Driver.Click("SfxPasswordForm", "OK")
            Assert.True(Client.Driver.WaitFor("SfxPasswordForm", "StatusArea.Text", "Password must be at least 6 characters long."))
            Client.Driver.SetValue("SfxPasswordForm", "PasswordBox.Text", Password)
            Client.Driver.SetValue("SfxPasswordForm", "ExeButton.Checked", True)
            Client.Driver.Click("SfxPasswordForm", "OK")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
        End Using
        Dim Target As String = Programs.NewFolder()
        Dim Refused = Programs.Run(Path.Combine(Folder, "letter.exe"), "-password ""Open sesame""", WorkingDirectory:=Target)
        Assert.Equal(1, Refused.ExitCode)
        Assert.Empty(Directory.GetFileSystemEntries(Target))
        AssertOpensWithItsPassword(Path.Combine(Folder, "letter.exe"))
    End Sub

    <Fact>
    Public Sub AutoCryptAndMailSendsAPtxThatComesBackWholeThroughPtxLauncher()
        Using Client As ClientSession = User.LogIn()
            EncryptFolder(Client, "ToolStripEncryptSfxMail")
            ' A .ptx is asked for: the choice of an .exe is not offered.
            Assert.False(CBool(Client.Driver.GetValue("SfxPasswordForm", "ExeButton.Visible")))
            Client.Driver.SetValue("SfxPasswordForm", "PasswordBox.Text", Password)
            Client.Driver.Click("SfxPasswordForm", "OK")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
        End Using
        Dim Ptx As String = Received()
        Dim Temp As String = Programs.NewFolder()
        Dim Refused = Programs.Run("ptxLauncher.exe", """" & Ptx & """", Input:="Open sesame" & vbLf, Environment:=New Dictionary(Of String, String) From {{"TMPDIR", Temp}})
        Assert.Contains("Wrong password", Refused.Output)
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Temp, "VeldaVik")))
        Dim Opened = Programs.Run("ptxLauncher.exe", """" & Ptx & """", Input:=Password & vbLf, Environment:=New Dictionary(Of String, String) From {{"TMPDIR", Temp}})
        AssertSameFiles(Source, Path.Combine(Temp, "VeldaVik"))
        Assert.Contains("explorer.exe /e," & Temp & "\VeldaVik", Opened.Output)
    End Sub

    <Fact>
    Public Sub AutoCryptFromTheCommandLineTakesTheSelfDecryptPassword()
        Dim Made = Programs.Run("VeldaVik.exe", "/cli /pw=" & RegisteredUser.Password & " ""/sdpw=" & Password & """ /encryptsfd=" & Source & "/*", Environment:=User.Environment)
        Assert.Contains("Encryption complete.", Made.Output)
        AssertOpensWithItsPassword(Path.Combine(Source, "letter.exe"))
    End Sub

    <Fact>
    Public Sub AutoCryptFromTheCommandLineWithoutASelfDecryptPasswordIsRefused()
        Using Client As New ClientSession(User.Folder, "/cli", "/pw=" & RegisteredUser.Password, "/encryptsfd=" & Source & "/*")
            Assert.True(Client.Driver.WaitForForm("MessageForm"))
            Assert.Equal("Self-Decrypt Password missing.", CStr(Client.Driver.GetValue("MessageForm", "MessageBox.Text")).Trim())
        End Using
        Assert.Equal({"letter.txt", "photo.jpg"}, Directory.GetFiles(Source).Select(Function(Name) Path.GetFileName(Name)).OrderBy(Function(Name) Name))
    End Sub

    <Fact>
    Public Sub DecryptPtxOpensTheFilesInTheDecryptFolderAndWipesThemAtExit()
        Dim Ptx As String = MailedFromTheCommandLine()
        Dim Hidden As String = Path.Combine(User.DataPath, "Decrypt")
        Using Client As ClientSession = User.LogIn("/decryptptx=" & Ptx)
            Dim UsersFolder As Object = Client.Driver.GetValue("PTPFunctions", "WorkingPath")
            Assert.True(Client.Driver.WaitForForm("MessageForm"))
            ' The program asks for the password, here on the standard input it shares with the client.
            Client.Input.WriteLine(Password)
            Client.Input.Flush()
            Client.Driver.SetValue("MessageForm", "DialogResult", DialogResult.OK)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
            AssertSameFiles(Source, Hidden)
            ' The window shows the folder and works in it; the folder saved for the next start stays the user's.
            Assert.Equal(Hidden, CStr(Client.Driver.GetValue("PTPFunctions", "WorkingPath")).Replace("\", "/"))
            Assert.Equal(2, Client.Driver.GetValue("MainForm", "FileListBox.Items.Count"))
            Client.Driver.CallAndWait("Main", "SaveSettings")
            Assert.Equal(UsersFolder, Client.Driver.GetValue("My.MySettings", "Default.WorkingDirectory"))
        End Using
        Assert.Empty(Directory.GetFiles(Path.Combine(User.DataPath, "Temp"), "*", SearchOption.AllDirectories))
        Assert.Empty(Directory.GetFiles(Hidden))
    End Sub

    <Fact>
    Public Sub DecryptPtxFromASecondStartReachesTheRunningClientAndAWrongPasswordIsRefused()
        Dim Ptx As String = MailedFromTheCommandLine()
        Using Client As ClientSession = User.LogIn()
            Dim SecondStart As New ProcessStartInfo(Path.Combine(Programs.BinPath, "VeldaVik"), """" & Path.Combine(Programs.BinPath, "VeldaVik.exe") & """ /ss ""/decryptptx=" & Ptx & """")
            SecondStart.UseShellExecute = False
            Using Second As Process = Process.Start(SecondStart)
                Dim Ended As Boolean = Second.WaitForExit(60000)
                If Not Ended Then Second.Kill()
                Assert.True(Ended)
            End Using
            Assert.True(Client.Driver.WaitForForm("MessageForm"))
            Client.Input.WriteLine("Open sesame")
            Client.Input.Flush()
            Client.Driver.SetValue("MessageForm", "DialogResult", DialogResult.OK)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "letter.ptx was not decrypted (1)."))
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(User.DataPath, "Temp", ".letter")))
        End Using
    End Sub

    ''' <summary>
    ''' Adds the folder of two files to the processing list from the file list, chooses the owner
    ''' and clicks the AutoCrypt button, which asks for the password.
    ''' </summary>
    Private Sub EncryptFolder(Client As ClientSession, Button As String)
        Client.Driver.SetValue("PTPFunctions", "WorkingPath", Folder)
        Client.Driver.CallAndWait("MainForm", "DisplayWorkingDirectory", Folder, False)
        Client.Driver.SetValue("MainForm", "FileListBox.Items(1).Selected", True)
        Client.Driver.Click("MainForm", "FileListContextAdd")
        Assert.True(Client.Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 2))
        Client.Driver.SetValue("MainForm", "ContactListBox.Items(0).Selected", True)
        Client.Driver.Click("MainForm", Button)
        Assert.True(Client.Driver.WaitForForm("SfxPasswordForm"))
    End Sub

    ''' <summary>A .ptx made and mailed by the client in CLI mode (/encryptsfd-mail), as received.</summary>
    Private Function MailedFromTheCommandLine() As String
        Dim Made = Programs.Run("VeldaVik.exe", "/cli /pw=" & RegisteredUser.Password & " ""/sdpw=" & Password & """ /encryptsfd-mail=" & Source & "/*", Environment:=User.Environment)
        Assert.Contains("Encryption complete.", Made.Output)
        Return Received()
    End Function

    ''' <summary>
    ''' The .ptx attached to the newest mail in the client's pickup folder, saved where a browser
    ''' keeps what it downloads.
    ''' </summary>
    Private Function Received() As String
        Dim Mail As String = File.ReadAllText(New DirectoryInfo(Path.Combine(User.DataPath, "Mail")).GetFiles("*.eml").OrderBy(Function(Found) Found.LastWriteTime).Last.FullName)
        Dim Attachment As Match = Regex.Match(Mail, "filename=""?(?<Name>[^""\r\n]+\.ptx)""?\r?\n(?:\S[^\r\n]*\r?\n)*\r?\n(?<Data>[A-Za-z0-9+/=\r\n]+)")
        Assert.True(Attachment.Success, Mail)
        Dim Saved As String = Path.Combine(Programs.NewFolder(), "Temporary Internet Files", Attachment.Groups("Name").Value)
        Directory.CreateDirectory(Path.GetDirectoryName(Saved))
        File.WriteAllBytes(Saved, Convert.FromBase64String(Attachment.Groups("Data").Value))
        Return Saved
    End Function

    Private Sub AssertOpensWithItsPassword(Program As String)
        Dim Target As String = Programs.NewFolder()
        Dim Opened = Programs.Run(Program, "-password """ & Password & """", WorkingDirectory:=Target)
        Assert.True(Opened.ExitCode = 0, Opened.Output)
        AssertSameFiles(Source, Target)
    End Sub

    Private Shared Sub AssertSameFiles(Source As String, Folder As String)
        Assert.Equal({"letter.txt", "photo.jpg"}, Directory.GetFileSystemEntries(Folder).Select(Function(Entry) Path.GetFileName(Entry)).OrderBy(Function(Name) Name))
        For Each Name As String In {"letter.txt", "photo.jpg"}
            Assert.Equal(File.ReadAllBytes(Path.Combine(Source, Name)), File.ReadAllBytes(Path.Combine(Folder, Name)))
        Next
    End Sub
End Class

''' <summary>
''' A user registered once for a test class (a Free/Demo registration, as the engine gives), whose
''' client the tests start again and log in to.
''' </summary>
Public NotInheritable Class RegisteredUser
    Public Const Password As String = "secret-one"
    Public ReadOnly Folder As String

    Public Sub New()
        Using Client As New ClientSession()
            Folder = Client.UserFolder
            Users.RegisterUser(Client, "alice@example.org", Password)
        End Using
    End Sub

    ''' <summary>Starts the user's client in a process of its own with Arguments and logs in.</summary>
    Public Function LogIn(ParamArray Arguments() As String) As ClientSession
        Return New ClientSession(Folder, True, Arguments).Prepare(Sub(Client) Users.LogIn(Client, Password))
    End Function

    ''' <summary>The client's data folder (DataPath): database, Temp and Mail.</summary>
    Public ReadOnly Property DataPath As String
        Get
            Return Path.Combine(Folder, ".local", "share", "BRIROTEC Security", "VeldaVik")
        End Get
    End Property

    ''' <summary>The user's environment, for the client run out of process in CLI mode.</summary>
    Public ReadOnly Property Environment As Dictionary(Of String, String)
        Get
            Return New Dictionary(Of String, String) From {{"HOME", Folder}, {"MONO_REGISTRY_PATH", Path.Combine(Folder, "registry")},
                                                           {"XDG_DATA_HOME", Path.Combine(Folder, ".local", "share")}, {"XDG_CONFIG_HOME", Path.Combine(Folder, ".config")}}
        End Get
    End Property
End Class
