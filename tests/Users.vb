Imports System.IO
Imports Xunit

''' <summary>
''' Users of the client for the tests: a user registered at the first start, or two users who
''' exchanged their public key files. Each user works in the folder "work" of the user's folder.
''' </summary>
Public Module Users
    ''' <summary>Starts the client for the user of UserFolder (a new user if none) with its working directory.</summary>
    Public Function StartClient(Optional UserFolder As String = Nothing) As ClientSession
        If UserFolder Is Nothing Then UserFolder = Programs.NewFolder()
        Directory.CreateDirectory(Path.Combine(UserFolder, "work"))
        Return New ClientSession(UserFolder, "/wd=" & Path.Combine(UserFolder, "work"))
    End Function

    ''' <summary>Registers a free licence in the registration dialog of the first start; the main window then lists the owner.</summary>
    Public Sub RegisterUser(Client As ClientSession, UserId As String, Password As String)
        Assert.True(Client.Driver.WaitForForm("RegistrationForm"))
        Client.Driver.SetValue("RegistrationForm", "UserIdentityBox.Text", UserId)
        Client.Driver.SetValue("RegistrationForm", "PasswordBox.Text", Password)
        Client.Driver.SetValue("RegistrationForm", "VerifyPasswordBox.Text", Password)
        Client.Driver.SetValue("RegistrationForm", "FreeButton.Checked", True)
        Client.Driver.Click("RegistrationForm", "OK")
        Assert.True(Client.Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", True))
    End Sub

    ''' <summary>The texts of a list's items, read at once, as the folder's watcher may change the list between two reads.</summary>
    Public Function Items(Driver As ClientDriver, List As String) As String()
        Return Driver.ItemTexts("MainForm", List)
    End Function

    ''' <summary>Selects the items of a list that show Text, and no others.</summary>
    Public Sub SelectOnly(Driver As ClientDriver, List As String, Text As String)
        Dim Names() As String = Items(Driver, List)
        For Index As Integer = 0 To Names.Length - 1
            Driver.SetValue("MainForm", List & ".Items(" & Index & ").Selected", Names(Index) = Text)
        Next
    End Sub

    ''' <summary>Types a full file name into the open file dialog and clicks its Open or Save button.</summary>
    Public Sub AnswerFileDialog(Driver As ClientDriver, DialogName As String, FileName As String)
        Assert.True(Driver.WaitFor("MainForm", DialogName & ".fileNameComboBox.Visible", True))
        Driver.SetValue("MainForm", DialogName & ".fileNameComboBox.Text", FileName)
        Driver.Click("MainForm", DialogName & ".openSaveButton")
    End Sub

    ''' <summary>Logs in at a later start.</summary>
    Public Sub LogIn(Client As ClientSession, Password As String)
        Assert.True(Client.Driver.WaitForForm("LoginForm"))
        Client.Driver.SetValue("LoginForm", "PasswordBox.Text", Password)
        Client.Driver.Click("LoginForm", "OK")
        Assert.True(Client.Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", True))
    End Sub

    ''' <summary>Creates the user's own key file from the tool strip and returns it.</summary>
    Public Function MakeKeyFile(Client As ClientSession) As String
        Dim KeyFile As String = Path.Combine(Client.UserFolder, "work", "MyPublicKey.ptp")
        Client.Driver.Click("MainForm", "ToolStripKeyFile")
        Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
        Assert.True(File.Exists(KeyFile))
        Return KeyFile
    End Function

    ''' <summary>Decrypts a received file from the processing list.</summary>
    Public Sub DecryptReceived(Client As ClientSession, FileName As String)
        Client.Driver.CallAndWait("MainForm", "AddFileToProcessingList", Path.GetFileName(FileName), Path.GetDirectoryName(FileName))
        Client.Driver.Click("MainForm", "ToolStripDecrypt")
        Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Decryption complete."), CStr(Client.Driver.GetValue("MainForm", "StatusArea.Text")))
    End Sub

    ''' <summary>
    ''' Two users registered with Password, each of whom decrypted the other's key file (received in
    ''' the folder "inbox"); returns their folders.
    ''' </summary>
    Public Function ExchangeKeyFiles(UserId1 As String, UserId2 As String, Password As String) As String()
        Dim Folders() As String = {Programs.NewFolder(), Programs.NewFolder()}
        Dim Received() As String = {Path.Combine(Folders(0), "inbox", "MyPublicKey.ptp"), Path.Combine(Folders(1), "inbox", "MyPublicKey.ptp")}
        Directory.CreateDirectory(Path.GetDirectoryName(Received(0)))
        Directory.CreateDirectory(Path.GetDirectoryName(Received(1)))
        Using Client As ClientSession = StartClient(Folders(0))
            RegisterUser(Client, UserId1, Password)
            File.Copy(MakeKeyFile(Client), Received(1))
        End Using
        Using Client As ClientSession = StartClient(Folders(1))
            RegisterUser(Client, UserId2, Password)
            DecryptReceived(Client, Received(1))
            Assert.Equal(UserId1, Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).Text"))
            File.Copy(MakeKeyFile(Client), Received(0))
        End Using
        Using Client As ClientSession = StartClient(Folders(0))
            LogIn(Client, Password)
            DecryptReceived(Client, Received(0))
            Assert.Equal(UserId2, Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).Text"))
        End Using
        Return Folders
    End Function
End Module
