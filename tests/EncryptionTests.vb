Imports System.IO
Imports Xunit

''' <summary>
''' Two users of the client, Alice and Bob, who exchanged their key files (Users.ExchangeKeyFiles):
''' made once, each test starts from a copy of their folders.
''' </summary>
Public Module Correspondents
    Public Const Alice As String = "alice@example.org", Bob As String = "bob@example.org", Password As String = "secret-one"
    Private Prepared As String()

    ''' <summary>Copies of Alice's and Bob's user folders, with an empty work folder in each.</summary>
    Public Function Make() As (Alice As String, Bob As String)
        If Prepared Is Nothing Then
            Prepared = ExchangeKeyFiles(Alice, Bob, Password)
            For Each UserFolder As String In Prepared
                Directory.Delete(WorkFolder(UserFolder), True)
                Directory.Delete(Path.Combine(UserFolder, "inbox"), True)
            Next
        End If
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

    ''' <summary>The folder a user works in (the working directory).</summary>
    Public Function WorkFolder(UserFolder As String) As String
        Return Path.Combine(UserFolder, "work")
    End Function

    ''' <summary>The client's data folder (DataPath) of a user.</summary>
    Public Function DataFolder(UserFolder As String) As String
        Return Path.Combine(UserFolder, ".local", "share", "BRIROTEC Security", "VeldaVik")
    End Function

    ''' <summary>
    ''' Starts the client again for a user, in the work folder and with an action if given, and logs
    ''' in; errors then show in the status bar only (Settings: Use Dialog Box for Errors off).
    ''' </summary>
    Public Function StartLoggedIn(UserFolder As String, Optional Action As String = Nothing, Optional OwnProcess As Boolean = False) As ClientSession
        Return New ClientSession(UserFolder, OwnProcess, {"/wd=" & WorkFolder(UserFolder), Action}.Where(Function(Argument) Argument IsNot Nothing).ToArray).Prepare(
            Sub(Client)
                Users.LogIn(Client, Password)
                Client.Driver.SetValue("My.MySettings", "Default.ShowErrorDialog", False)
            End Sub)
    End Function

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
        Dim Folders = Correspondents.Make()
        WriteFile(Folders.Alice, "alpha")
        WriteFile(Folders.Alice, "beta")
        WriteFile(Folders.Alice, Path.Combine("sub", "gamma"))
        Dim Sealed As String = WriteFile(Folders.Alice, Path.Combine("in", "sealed.ptp"))
        Using Client As ClientSession = StartLoggedIn(Folders.Alice)
            Dim Driver = Client.Driver
            ' The file list's menu adds the selected files and the files in the selected folders.
            Driver.SetValue("MainForm", "FileListBox.Items(alpha).Selected", True)
            Driver.SetValue("MainForm", "FileListBox.Items(sub).Selected", True)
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
        Dim Folders = Correspondents.Make()
        Dim Letter As String = WriteFile(Folders.Alice, "letter")
        Dim Parts() As String = {WriteFile(Folders.Alice, "part1"), WriteFile(Folders.Alice, "part2")}
        Using Client As ClientSession = StartLoggedIn(Folders.Alice)
            ' One file: <name>.ptp, here as text (EncryptAscii).
            Client.Driver.SetValue("My.MySettings", "Default.EncryptAscii", True)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Letter)
            ' Several: one .ptpz container named after the first, here of files that expire in a month.
            Client.Driver.SetValue("My.MySettings", "Default.EncryptAscii", False)
            Client.Driver.SetValue("My.MySettings", "Default.EncryptionExpirationDays", 30)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Parts)
            ' A file of 2 GB gets as far as the question whether to overwrite its .ptp, answered No.
            WriteFile(Folders.Alice, "big.ptp")
            Using Big As New FileStream(Path.Combine(WorkFolder(Folders.Alice), "big"), FileMode.Create)
                Big.SetLength(1L << 31)
            End Using
            Queue(Client, Path.Combine(WorkFolder(Folders.Alice), "big"))
            Client.Driver.Click("MainForm", "ToolStripEncrypt")
            Assert.True(Client.Driver.WaitForForm(""))
            Client.Driver.SetValue("", "DialogResult", DialogResult.No)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption cancelled."))
        End Using
        Dim Sealed As String = Path.Combine(WorkFolder(Folders.Alice), "letter.ptp")
        Assert.True(File.ReadAllBytes(Sealed).All(Function(Character) Character < 128))
        Assert.DoesNotContain("The text of letter", File.ReadAllText(Sealed))
        Using Zip = Compression.ZipFile.OpenRead(Path.Combine(WorkFolder(Folders.Alice), "part1.ptpz"))
            Assert.Equal(2, Zip.Entries.Count)
        End Using

        Using Client As ClientSession = StartLoggedIn(Folders.Bob)
            Assert.Equal("Decryption complete.", Decrypt(Client, Sealed))
            Assert.Equal("The text of letter", File.ReadAllText(Path.Combine(WorkFolder(Folders.Bob), "letter")))
            ' Without "Decrypt to Working Directory" the files go to the Decrypt folder.
            Client.Driver.SetValue("Main", "DecryptToWD", False)
            Assert.Equal("Decryption complete.", Decrypt(Client, Path.Combine(WorkFolder(Folders.Alice), "part1.ptpz")))
            For Each Part As String In {"part1", "part2"}
                Assert.Equal("The text of " & Part, File.ReadAllText(Path.Combine(DataFolder(Folders.Bob), "Decrypt", Part)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AliceSignsWithAPassPhraseThatBobNeedsToVerify()
        Dim Folders = Correspondents.Make()
        Dim Notice As String = WriteFile(Folders.Alice, "notice")
        Using Client As ClientSession = StartLoggedIn(Folders.Alice)
            Client.Driver.SetValue("My.MySettings", "Default.SigningPassPhrase", "open sesame")
            ProcessFor(Client, Alice, "ToolStripSign", Notice)
        End Using
        Dim Signed As String = Path.Combine(WorkFolder(Folders.Alice), "notice.ptp")
        Using Client As ClientSession = StartLoggedIn(Folders.Bob)
            Assert.Equal("(141) Pass Phrase required for signed file. Enter Pass Phrase and decrypt again.", Decrypt(Client, Signed))
            Assert.True(CBool(Client.Driver.GetValue("MainForm", "PassPhraseBox.Visible")))
            Client.Driver.SetValue("MainForm", "PassPhraseBox.Text", "open sesame!")
            Assert.StartsWith("(134) Cannot Decrypt the file.", Perform(Client, "ToolStripDecrypt", "Decryption complete."))
            Client.Driver.SetValue("MainForm", "PassPhraseBox.Text", "open sesame")
            Assert.Equal("Decryption complete.", Perform(Client, "ToolStripDecrypt", "Decryption complete."))
        End Using
        Assert.Equal("The text of notice", File.ReadAllText(Path.Combine(WorkFolder(Folders.Bob), "notice")))
    End Sub

    <Fact>
    Public Sub TheMailVariantsLeaveAMailWithTheFileForAliceToAddress()
        Dim Folders = Correspondents.Make()
        Dim Letter As String = WriteFile(Folders.Alice, "letter"), Notice As String = WriteFile(Folders.Alice, "notice")
        Using Client As ClientSession = StartLoggedIn(Folders.Alice)
            ProcessFor(Client, Bob, "ToolStripEncryptMail", Letter)
            ProcessFor(Client, Bob, "ToolStripSignMail", Notice)
        End Using
        ' Bob's contact has no address yet: each mail waits in the pickup folder as a draft.
        Dim Mails() As String = Directory.GetFiles(Path.Combine(DataFolder(Folders.Alice), "Mail"), "*.eml").Select(Function(Mail) File.ReadAllText(Mail)).ToArray
        Assert.Equal(2, Mails.Length)
        Assert.All(Mails, Sub(Mail) Assert.Contains("X-Unsent: 1", Mail))
        Dim Attachments = Mails.SelectMany(Function(Mail) Text.RegularExpressions.Regex.Matches(Mail, "filename=""?([^""\r\n;]+)""?\r\n(?:\S.*\r\n)*\r\n([A-Za-z0-9+/=\r\n]+)").Cast(Of Text.RegularExpressions.Match)) _
                                   .ToDictionary(Function(Found) Found.Groups(1).Value, Function(Found) Convert.FromBase64String(Found.Groups(2).Value))
        Assert.Equal({"letter.ptp", "notice.ptp"}, Attachments.Keys.OrderBy(Function(Name) Name))
        Using Client As ClientSession = StartLoggedIn(Folders.Bob)
            For Each Attachment In Attachments
                File.WriteAllBytes(Path.Combine(Folders.Bob, Attachment.Key), Attachment.Value)
                Assert.Equal("Decryption complete.", Decrypt(Client, Path.Combine(Folders.Bob, Attachment.Key)))
            Next
        End Using
        Assert.Equal("The text of letter", File.ReadAllText(Path.Combine(WorkFolder(Folders.Bob), "letter")))
        Assert.Equal("The text of notice", File.ReadAllText(Path.Combine(WorkFolder(Folders.Bob), "notice")))
    End Sub

    <Fact>
    Public Sub AFileForAnotherUserOrPastItsExpiryIsNotDecrypted()
        Dim Folders = Correspondents.Make()
        Dim Own As String = WriteFile(Folders.Alice, "own"), Dated As String = WriteFile(Folders.Alice, "dated")
        Using Client As ClientSession = StartLoggedIn(Folders.Alice)
            ProcessFor(Client, Alice, "ToolStripEncrypt", Own)
            ' A file that expires after EncryptionExpirationDays, here a day ago.
            Client.Driver.SetValue("My.MySettings", "Default.EncryptionExpirationDays", -1)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Dated)
        End Using
        Using Client As ClientSession = StartLoggedIn(Folders.Bob)
            Assert.StartsWith("(134) Cannot Decrypt the file. The file was not encrypted with your correct public key", Decrypt(Client, Path.Combine(WorkFolder(Folders.Alice), "own.ptp")))
            Client.Driver.Click("MainForm", "ToolStripClearProcessing")
            Assert.Equal("(153) Encrypted file has expired and can no longer be decrypted.", Decrypt(Client, Path.Combine(WorkFolder(Folders.Alice), "dated.ptp")))
        End Using
        Assert.Empty(Directory.GetFiles(WorkFolder(Folders.Bob)))
    End Sub

    <Fact>
    Public Sub BobOpensAContainerAndDecryptsOneOfItsFiles()
        Dim Folders = Correspondents.Make()
        Dim Parts() As String = {WriteFile(Folders.Alice, "part1"), WriteFile(Folders.Alice, "part2")}
        Using Client As ClientSession = StartLoggedIn(Folders.Alice)
            ProcessFor(Client, Bob, "ToolStripEncrypt", Parts)
        End Using
        Using Client As ClientSession = StartLoggedIn(Folders.Bob)
            Dim Driver = Client.Driver
            Queue(Client, Path.Combine(WorkFolder(Folders.Alice), "part1.ptpz"))
            Driver.SetValue("MainForm", "ProcessingListBox.Items(0).Selected", True)
            Driver.Click("MainForm", "ProcessingListContextOpenContainer")
            Assert.True(Driver.WaitFor("MainForm", "ProcessingLabel.Text", "part1.ptpz Contents"))
            Assert.Equal({"part1", "part2"}, {0, 1}.Select(Function(Index) Driver.GetValue("MainForm", "ProcessingListBox.Items(" & Index & ").Text")))
            Driver.SetValue("MainForm", "ProcessingListBox.Items(1).Selected", True)
            Assert.Equal("Done.", Perform(Client, "ProcessingListContextDecrypt", "Done."))
        End Using
        Assert.Equal({"part2"}, Directory.GetFiles(WorkFolder(Folders.Bob)).Select(Function(Name) Path.GetFileName(Name)))
    End Sub
End Class
