Imports System.IO
Imports Xunit

''' <summary>
''' Two users of the client, each with a database of their own, who have exchanged their key files
''' (each made one with Create Public Key File and decrypted the other's): each is the other's
''' contact. They are made once through the client's windows; each test starts from a copy.
''' </summary>
Public Module Correspondents
    Public Const Alice As String = "alice@example.org", Bob As String = "bob@example.org", Password As String = "secret-one"
    Private Prepared As String()

    ''' <summary>Copies of Alice's and Bob's user folders, with an empty working folder in each.</summary>
    Public Function Make() As (Alice As String, Bob As String)
        If Prepared Is Nothing Then Prepared = Prepare()
        Dim Copies = Prepared.Select(Function(Original)
                                         Dim Copy As String = Programs.NewFolder()
                                         Process.Start("cp", "-a """ & Original & "/."" """ & Copy & """").WaitForExit()
                                         ' The client's settings lie in a folder named after its run (its application domain).
                                         For Each Settings As String In Directory.GetDirectories(Path.Combine(Copy, ".local", "share"), "*" & Path.GetFileName(Original) & "*", SearchOption.AllDirectories)
                                             Directory.Move(Settings, Settings.Replace(Path.GetFileName(Original), Path.GetFileName(Copy)))
                                         Next
                                         Directory.CreateDirectory(WorkFolder(Copy))
                                         Return Copy
                                     End Function).ToArray
        Return (Copies(0), Copies(1))
    End Function

    ''' <summary>The folder a user's tests work in.</summary>
    Public Function WorkFolder(UserFolder As String) As String
        Return Path.Combine(UserFolder, "Work")
    End Function

    ''' <summary>The client's data folder (DataPath) of a user.</summary>
    Public Function DataFolder(UserFolder As String) As String
        Return Path.Combine(UserFolder, ".local", "share", "BRIROTEC Security", "VeldaVik")
    End Function

    Private Function Prepare() As String()
        Dim AliceFolder As String = Programs.NewFolder(), BobFolder As String = Programs.NewFolder()
        Using Client As New ClientSession(AliceFolder)
            Register(Client, Alice)
            Assert.Equal("Done.", Perform(Client, "ToolStripKeyFile", "Done."))
        End Using
        Using Client As New ClientSession(BobFolder)
            Register(Client, Bob)
            Assert.Equal("Done.", Perform(Client, "ToolStripKeyFile", "Done."))
            Assert.Equal("Decryption complete.", Decrypt(Client, Path.Combine(WorkFolder(AliceFolder), "MyPublicKey.ptp")))
        End Using
        Using Client As ClientSession = Login(AliceFolder)
            Assert.Equal("Decryption complete.", Decrypt(Client, Path.Combine(WorkFolder(BobFolder), "MyPublicKey.ptp")))
        End Using
        For Each UserFolder As String In {AliceFolder, BobFolder}
            Directory.Delete(WorkFolder(UserFolder), True)
        Next
        Return {AliceFolder, BobFolder}
    End Function

    Private Sub Register(Client As ClientSession, UserId As String)
        Assert.True(Client.Driver.WaitForForm("RegistrationForm"))
        Client.Driver.SetValue("RegistrationForm", "UserIdentityBox.Text", UserId)
        Client.Driver.SetValue("RegistrationForm", "PasswordBox.Text", Password)
        Client.Driver.SetValue("RegistrationForm", "VerifyPasswordBox.Text", Password)
        Client.Driver.SetValue("RegistrationForm", "FreeButton.Checked", True)
        Client.Driver.Click("RegistrationForm", "OK")
        Assert.True(Client.Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", True))
        ' Errors show in the status bar only (Settings: Use Dialog Box for Errors off).
        Client.Driver.SetValue("My.MySettings", "Default.ShowErrorDialog", False)
        OpenWorkFolder(Client)
    End Sub

    ''' <summary>Starts the client again for a user and logs in; the working directory is the user's work folder.</summary>
    Public Function Login(UserFolder As String, ParamArray Arguments() As String) As ClientSession
        Dim Client As New ClientSession(UserFolder, Arguments)
        Assert.True(Client.Driver.WaitForForm("LoginForm"))
        Client.Driver.SetValue("LoginForm", "PasswordBox.Text", Password)
        Client.Driver.Click("LoginForm", "OK")
        Assert.True(Client.Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", True))
        OpenWorkFolder(Client)
        Return Client
    End Function

    ''' <summary>Opens the user's work folder as the working directory (as Change Working Directory does).</summary>
    Private Sub OpenWorkFolder(Client As ClientSession)
        Directory.CreateDirectory(WorkFolder(Client.UserFolder))
        Client.Driver.SetValue("PTPFunctions", "WorkingPath", WorkFolder(Client.UserFolder))
        Client.Driver.CallAndWait("MainForm", "DisplayWorkingDirectory", WorkFolder(Client.UserFolder), False)
    End Sub

    ''' <summary>Writes a file into the user's work folder; returns its path.</summary>
    Public Function WriteFile(UserFolder As String, Name As String, Optional Text As String = Nothing) As String
        Dim FileName As String = Path.Combine(WorkFolder(UserFolder), Name)
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllText(FileName, If(Text, "The text of " & Name))
        Return FileName
    End Function

    ''' <summary>Puts files on the processing list, as a drop from outside the client does.</summary>
    Public Sub Queue(Client As ClientSession, ParamArray FileNames() As String)
        For Each FileName As String In FileNames
            Client.Driver.CallAndWait("MainForm", "AddFileToProcessingList", Path.GetFileName(FileName), Path.GetDirectoryName(FileName), False)
        Next
        Client.Driver.CallAndWait("MainForm", "ManageProcessingListButtons", False)
    End Sub

    ''' <summary>Clicks a button of the main window and waits until the status shows Done or an error ("(n) ..."); returns the status.</summary>
    Public Function Perform(Client As ClientSession, Button As String, Done As String) As String
        Client.Driver.SetValue("MainForm", "StatusArea.Text", "")
        Client.Driver.Click("MainForm", Button)
        Dim Until As Date = Now.AddSeconds(30)
        Dim Status As String
        Do
            Threading.Thread.Sleep(200)
            Status = CStr(Client.Driver.GetValue("MainForm", "StatusArea.Text"))
        Loop Until Status = Done OrElse Status.StartsWith("(") OrElse Now > Until
        Return Status
    End Function

    ''' <summary>Selects a contact, puts files on the processing list and clicks Encrypt or Sign (or one of their mail variants).</summary>
    Public Sub ProcessFor(Client As ClientSession, Contact As String, Button As String, ParamArray FileNames() As String)
        Client.Driver.CallAndWait("MainForm", "AutoSelectContact", Contact)
        Queue(Client, FileNames)
        Dim Done As String = If(Button.Contains("Sign"), "Signing complete.", "Encryption complete.")
        Assert.Equal(Done, Perform(Client, Button, Done))
    End Sub

    ''' <summary>Puts a file on the processing list and clicks Decrypt; returns the status shown.</summary>
    Public Function Decrypt(Client As ClientSession, FileName As String) As String
        Queue(Client, FileName)
        Return Perform(Client, "ToolStripDecrypt", "Decryption complete.")
    End Function
End Module

''' <summary>
''' Encryption, decryption and signing from the client's window, between two users who exchanged
''' their key files; the processing list they work on.
''' </summary>
Public Class EncryptionTests
    <Fact>
    Public Sub TheProcessingListTakesFilesFromTheFileListAndOffersWhatSuitsThem()
        Dim Users = Correspondents.Make()
        WriteFile(Users.Alice, "alpha")
        WriteFile(Users.Alice, "beta")
        WriteFile(Users.Alice, Path.Combine("sub", "gamma"))
        Dim Sealed As String = WriteFile(Users.Alice, Path.Combine("in", "sealed.ptp"))
        Using Client As ClientSession = Login(Users.Alice)
            Dim Driver = Client.Driver
            ' The file list's menu adds the selected files and the files in the selected folders.
            Driver.SetValue("MainForm", "FileListBox.Items(alpha).Selected", True)
            Driver.SetValue("MainForm", "FileListBox.Items(sub).Selected", True)
            Driver.CallAndWait("MainForm", "FileListContextMenu_Opening", Nothing, Nothing)
            Driver.Click("MainForm", "FileListContextAdd")
            Assert.True(Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 2))
            ' A drag from the file list adds as well; with Ctrl held the file is to be moved (deleted once
            ' processed). The list is sorted by name.
            Driver.SetValue("MainForm", "FileListBox.Items(beta).Selected", True)
            Driver.DragItems("MainForm", "FileListBox", "ProcessingListBox", 8)
            Assert.Equal({"alpha ", "beta delete", "gamma "}, {0, 1, 2}.Select(Function(Index) Driver.GetValue("MainForm", "ProcessingListBox.Items(" & Index & ").Text") & " " & Driver.GetValue("MainForm", "ProcessingListBox.Items(" & Index & ").Tag")))
            Assert.Equal("3 file(s) to be processed.", Driver.GetValue("MainForm", "StatusArea.Text"))
            For Each Button As String In {"ToolStripEncrypt", "ToolStripEncryptMail", "ToolStripSign", "ToolStripSignMail", "ToolStripClearProcessing"}
                Assert.True(CBool(Driver.GetValue("MainForm", Button & ".Enabled")), Button)
            Next
            Assert.False(CBool(Driver.GetValue("MainForm", "ToolStripDecrypt.Enabled")))
            ' A double-click takes a file off (the menu's Remove is the vault's); Clear empties the list.
            Driver.SetValue("MainForm", "ProcessingListBox.Items(0).Selected", True)
            Driver.CallAndWait("MainForm", "ProcessListBox_DoubleClick", Nothing, Nothing)
            Assert.Equal("beta", Driver.GetValue("MainForm", "ProcessingListBox.Items(0).Text"))
            Driver.Click("MainForm", "ToolStripClearProcessing")
            Assert.True(Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 0))
            Assert.False(CBool(Driver.GetValue("MainForm", "ToolStripEncrypt.Enabled")))
            ' One encrypted file on its own is there to be decrypted.
            Queue(Client, Sealed)
            Assert.True(CBool(Driver.GetValue("MainForm", "ToolStripDecrypt.Enabled")))
            Assert.False(CBool(Driver.GetValue("MainForm", "ToolStripEncrypt.Enabled")))
        End Using
    End Sub

    <Fact>
    Public Sub AliceEncryptsForBobWhoDecryptsInTheWorkingOrTheDecryptFolder()
        Dim Users = Correspondents.Make()
        Dim Letter As String = WriteFile(Users.Alice, "letter")
        Dim Parts() As String = {WriteFile(Users.Alice, "part1"), WriteFile(Users.Alice, "part2")}
        Using Client As ClientSession = Login(Users.Alice)
            ' One file: <name>.ptp, here as text (EncryptAscii).
            Client.Driver.SetValue("My.MySettings", "Default.EncryptAscii", True)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Letter)
            ' Several: one .ptpz container named after the first, here of files that expire in a month.
            Client.Driver.SetValue("My.MySettings", "Default.EncryptAscii", False)
            Client.Driver.SetValue("My.MySettings", "Default.EncryptionExpirationDays", 30)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Parts)
        End Using
        Dim Sealed As String = Path.Combine(WorkFolder(Users.Alice), "letter.ptp")
        Assert.True(File.ReadAllBytes(Sealed).All(Function(Character) Character < 128))
        Assert.DoesNotContain("The text of letter", File.ReadAllText(Sealed))
        Using Zip = Compression.ZipFile.OpenRead(Path.Combine(WorkFolder(Users.Alice), "part1.ptpz"))
            Assert.Equal(2, Zip.Entries.Count)
        End Using

        Using Client As ClientSession = Login(Users.Bob)
            Assert.Equal("Decryption complete.", Decrypt(Client, Sealed))
            Assert.Equal("The text of letter", File.ReadAllText(Path.Combine(WorkFolder(Users.Bob), "letter")))
            ' Without "Decrypt to Working Directory" the files go to the Decrypt folder.
            Client.Driver.SetValue("Main", "DecryptToWD", False)
            Assert.Equal("Decryption complete.", Decrypt(Client, Path.Combine(WorkFolder(Users.Alice), "part1.ptpz")))
            For Each Part As String In {"part1", "part2"}
                Assert.Equal("The text of " & Part, File.ReadAllText(Path.Combine(DataFolder(Users.Bob), "Decrypt", Part)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AliceSignsWithAPassPhraseThatBobNeedsToVerify()
        Dim Users = Correspondents.Make()
        Dim Notice As String = WriteFile(Users.Alice, "notice")
        Using Client As ClientSession = Login(Users.Alice)
            Client.Driver.SetValue("My.MySettings", "Default.SigningPassPhrase", "open sesame")
            ProcessFor(Client, Alice, "ToolStripSign", Notice)
        End Using
        Dim Signed As String = Path.Combine(WorkFolder(Users.Alice), "notice.ptp")
        Using Client As ClientSession = Login(Users.Bob)
            Assert.Equal("(141) Pass Phrase required for signed file. Enter Pass Phrase and decrypt again.", Decrypt(Client, Signed))
            Assert.True(CBool(Client.Driver.GetValue("MainForm", "PassPhraseBox.Visible")))
            Client.Driver.SetValue("MainForm", "PassPhraseBox.Text", "open sesame!")
            Assert.StartsWith("(134) Cannot Decrypt the file.", Perform(Client, "ToolStripDecrypt", "Decryption complete."))
            Client.Driver.SetValue("MainForm", "PassPhraseBox.Text", "open sesame")
            Assert.Equal("Decryption complete.", Perform(Client, "ToolStripDecrypt", "Decryption complete."))
        End Using
        Assert.Equal("The text of notice", File.ReadAllText(Path.Combine(WorkFolder(Users.Bob), "notice")))
    End Sub

    <Fact>
    Public Sub TheMailVariantsLeaveAMailWithTheFileForAliceToAddress()
        Dim Users = Correspondents.Make()
        Dim Letter As String = WriteFile(Users.Alice, "letter"), Notice As String = WriteFile(Users.Alice, "notice")
        Using Client As ClientSession = Login(Users.Alice)
            ProcessFor(Client, Bob, "ToolStripEncryptMail", Letter)
            ProcessFor(Client, Bob, "ToolStripSignMail", Notice)
        End Using
        ' Bob's contact has no address yet: each mail waits in the pickup folder as a draft.
        Dim Mails() As String = Directory.GetFiles(Path.Combine(DataFolder(Users.Alice), "Mail"), "*.eml").Select(Function(Mail) File.ReadAllText(Mail)).ToArray
        Assert.Equal(2, Mails.Length)
        Assert.All(Mails, Sub(Mail) Assert.Contains("X-Unsent: 1", Mail))
        Dim Attachments = Mails.SelectMany(Function(Mail) Text.RegularExpressions.Regex.Matches(Mail, "filename=""?([^""\r\n;]+)""?\r\n(?:\S.*\r\n)*\r\n([A-Za-z0-9+/=\r\n]+)").Cast(Of Text.RegularExpressions.Match)) _
                                   .ToDictionary(Function(Found) Found.Groups(1).Value, Function(Found) Convert.FromBase64String(Found.Groups(2).Value))
        Assert.Equal({"letter.ptp", "notice.ptp"}, Attachments.Keys.OrderBy(Function(Name) Name))
        Using Client As ClientSession = Login(Users.Bob)
            For Each Attachment In Attachments
                File.WriteAllBytes(Path.Combine(Users.Bob, Attachment.Key), Attachment.Value)
                Assert.Equal("Decryption complete.", Decrypt(Client, Path.Combine(Users.Bob, Attachment.Key)))
            Next
        End Using
        Assert.Equal("The text of letter", File.ReadAllText(Path.Combine(WorkFolder(Users.Bob), "letter")))
        Assert.Equal("The text of notice", File.ReadAllText(Path.Combine(WorkFolder(Users.Bob), "notice")))
    End Sub

    <Fact>
    Public Sub AFileForAnotherUserOrPastItsExpiryIsNotDecrypted()
        Dim Users = Correspondents.Make()
        Dim Own As String = WriteFile(Users.Alice, "own"), Dated As String = WriteFile(Users.Alice, "dated")
        Using Client As ClientSession = Login(Users.Alice)
            ProcessFor(Client, Alice, "ToolStripEncrypt", Own)
            ' A file that expires after EncryptionExpirationDays, here a day ago.
            Client.Driver.SetValue("My.MySettings", "Default.EncryptionExpirationDays", -1)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Dated)
        End Using
        Using Client As ClientSession = Login(Users.Bob)
            Assert.StartsWith("(134) Cannot Decrypt the file. The file was not encrypted with your correct public key", Decrypt(Client, Path.Combine(WorkFolder(Users.Alice), "own.ptp")))
            Client.Driver.Click("MainForm", "ToolStripClearProcessing")
            Assert.Equal("(153) Encrypted file has expired and can no longer be decrypted.", Decrypt(Client, Path.Combine(WorkFolder(Users.Alice), "dated.ptp")))
        End Using
        Assert.Empty(Directory.GetFiles(WorkFolder(Users.Bob)))
    End Sub

    <Fact>
    Public Sub BobOpensAContainerAndDecryptsOneOfItsFiles()
        Dim Users = Correspondents.Make()
        Dim Parts() As String = {WriteFile(Users.Alice, "part1"), WriteFile(Users.Alice, "part2")}
        Using Client As ClientSession = Login(Users.Alice)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Parts)
        End Using
        Using Client As ClientSession = Login(Users.Bob)
            Dim Driver = Client.Driver
            Queue(Client, Path.Combine(WorkFolder(Users.Alice), "part1.ptpz"))
            Driver.SetValue("MainForm", "ProcessingListBox.Items(0).Selected", True)
            Driver.CallAndWait("MainForm", "ProcessingListContextMenu_Opening", Nothing, Nothing)
            Driver.Click("MainForm", "ProcessingListContextOpenContainer")
            Assert.True(Driver.WaitFor("MainForm", "ProcessingLabel.Text", "part1.ptpz Contents"))
            Assert.Equal({"part1", "part2"}, {0, 1}.Select(Function(Index) Driver.GetValue("MainForm", "ProcessingListBox.Items(" & Index & ").Text")))
            Driver.SetValue("MainForm", "ProcessingListBox.Items(1).Selected", True)
            Driver.CallAndWait("MainForm", "ProcessingListContextMenu_Opening", Nothing, Nothing)
            Assert.Equal("Done.", Perform(Client, "ProcessingListContextDecrypt", "Done."))
        End Using
        Assert.Equal({"part2"}, Directory.GetFiles(WorkFolder(Users.Bob)).Select(Function(Name) Path.GetFileName(Name)))
    End Sub
End Class
