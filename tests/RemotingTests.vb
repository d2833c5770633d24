Imports System.IO
Imports Xunit

''' <summary>
''' Operations that the other parts (the Explorer extension, a second start with /ss) hand to the
''' running client over remoting: RemoteAccess.rem, at the address PTPContextMenuExtension.dll.config
''' names. The client runs in a process of its own, which listens there as the user's client does.
''' </summary>
Public Class RemotingTests
    ''' <summary>The running client's RemoteAccess, as the Explorer extension reaches it.</summary>
    Private Shared Function RunningClient() As RemotingProxy.RemoteAccess
        Dim Config = XDocument.Load(Path.Combine(Programs.BinPath, "PTPContextMenuExtension.dll.config"))
        Return CType(Activator.GetObject(GetType(RemotingProxy.RemoteAccess), Config.Descendants("wellknown").First.@url), RemotingProxy.RemoteAccess)
    End Function

    ''' <summary>Sends an operation to the running client; answers its consent prompt (and picks the contact for an encryption).</summary>
    Private Shared Function Send(Client As ClientSession, Operation As String, FileName As String, Optional Answer As DialogResult = DialogResult.OK, Optional Contact As String = Nothing) As String
        ' As a user does, waits until the client has finished the last operation: one that comes
        ' while the client ends the last one (AutoAction not yet cleared) is lost.
        Assert.True(UserSteps.Eventually(Function() CStr(Client.Driver.GetValue("PTPFunctions", "AutoAction")) = "", 60))
        Client.Driver.SetValue("MainForm", "StatusArea.Text", "")
        RunningClient().SetContextMenuOperation(Operation, FileName, Path.GetDirectoryName(FileName), True)
        Assert.True(Client.Driver.WaitForForm("MessageForm"))
        Dim Prompt = Client.Driver.GetValue("MessageForm", "MessageBox.Text")
        Client.Driver.SetValue("MessageForm", "DialogResult", Answer)
        If Contact IsNot Nothing Then
            Assert.True(Client.Driver.WaitForForm("ContactSelectForm"))
            Client.Driver.SetValue("ContactSelectForm", "ContactBox.SelectedItem", Contact)
            Client.Driver.Click("ContactSelectForm", "ButtonLayoutPanel.Controls(0)")
        End If
        Return Prompt
    End Function

    <Fact>
    Public Sub AliceSendsHerFilesFromTheExplorerAndConsentsToEachOperation()
        Dim Folders = Correspondents.Make()
        Dim Letter As String = WriteFile(Folders.Alice, "letter"), Notice As String = WriteFile(Folders.Alice, "notice")
        Using Client As ClientSession = StartLoggedIn(Folders.Alice, OwnProcess:=True)
            ' Added to the processing list without a prompt.
            RunningClient().SetContextMenuOperation("addpl", Letter & "|" & Notice, WorkFolder(Folders.Alice), True)
            Assert.True(Client.Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 2))
            ' Declined: nothing is done and the list is cleared.
            Assert.Equal("Proceed with SIGN operation?", Send(Client, "sign", Notice, DialogResult.Cancel))
            Assert.True(Client.Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 0))
            Assert.Equal("Proceed with SIGN operation?", Send(Client, "sign", Notice))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Signing complete."))
            Assert.Equal("Proceed with ENCRYPT operation?", Send(Client, "encrypt", Letter, Contact:=Bob))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
            Assert.Equal("Proceed with SIGN & MAIL operation?", Send(Client, "sign-mail", Notice))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Signing complete."))
            Assert.Equal("Proceed with ENCRYPT & MAIL operation?", Send(Client, "encrypt-mail", Letter, Contact:=Bob))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
        End Using
        Assert.True(File.Exists(Path.Combine(WorkFolder(Folders.Alice), "notice.ptp")))
        Assert.True(File.Exists(Path.Combine(WorkFolder(Folders.Alice), "letter.ptp")))
        Assert.Equal(2, Directory.GetFiles(Path.Combine(DataFolder(Folders.Alice), "Mail"), "*.eml").Length)

        ' Bob decrypts what he received where it lies.
        Using Client As ClientSession = StartLoggedIn(Folders.Bob, OwnProcess:=True)
            For Each Name As String In {"letter", "notice"}
                File.Copy(Path.Combine(WorkFolder(Folders.Alice), Name & ".ptp"), Path.Combine(WorkFolder(Folders.Bob), Name & ".ptp"))
                Assert.Equal("Proceed with DECRYPT operation?", Send(Client, "decrypt", Path.Combine(WorkFolder(Folders.Bob), Name & ".ptp")))
                Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Decryption complete."))
                Assert.Equal("The text of " & Name, File.ReadAllText(Path.Combine(WorkFolder(Folders.Bob), Name)))
            Next
        End Using
    End Sub
End Class
