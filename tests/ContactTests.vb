Imports System.IO
Imports Xunit

''' <summary>
''' The contact list of the client's main window, its contacts and public key files, as a user
''' handles them from the list, its context menu, the menus and the tool strip.
''' </summary>
Public Class ContactTests
    <Fact>
    Public Sub ContactListIsSortedByTheClickedColumnAndSearched()
        Using Client As ClientSession = StartClient()
            RegisterUser(Client, "alice@example.org", "secret-one")
            NewContact(Client, "zoe@example.org", "a@mail.example.org")
            NewContact(Client, "bea@example.org", "b@mail.example.org")
            ' Column 3 holds the e-mail address, as NewContact shows. Zoe's address starts with a
            ' and Bea's with b, so sorting by it puts Zoe in row 1 and Bea in row 2. Rows(Client)
            ' supplies the actual order if the wait fails.
            Client.Driver.Raise("MainForm", "ContactListBox", "ColumnClick", 3)
            Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.Items(1).Text", "zoe@example.org"), Rows(Client))
            Assert.Equal("bea@example.org", Client.Driver.GetValue("MainForm", "ContactListBox.Items(2).Text"))
            ' The sorted column carries the "sort" image key. Sorting by another column clears it
            ' to "", as checked below.
            Assert.Equal("sort", Client.Driver.GetValue("MainForm", "ContactListBox.Columns(3).ImageKey"))
            ' Sorting by column 0, the user id, gives the alphabetical order of the three ids: the
            ' registered user, then Bea, then Zoe.
            Client.Driver.Raise("MainForm", "ContactListBox", "ColumnClick", 0)
            Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.Items(1).Text", "bea@example.org"), Rows(Client))
            Assert.Equal("alice@example.org", Client.Driver.GetValue("MainForm", "ContactListBox.Items(0).Text"))
            Assert.Equal("", Client.Driver.GetValue("MainForm", "ContactListBox.Columns(3).ImageKey"))
            ' The search runs on Enter in KeyDown. "ZO" finds Zoe's id in spite of the case,
            ' selects her row and makes her the current contact in PTPFunctions.
            Client.Driver.SetValue("MainForm", "SearchBox.Text", "ZO")
            Client.Driver.Raise("MainForm", "SearchBox", "KeyDown", Keys.Enter)
            Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.SelectedItems(0).Text", "zoe@example.org"))
            Assert.Equal("zoe@example.org", Client.Driver.GetValue("PTPFunctions", "CurrentContact.UserID"))
            ' The Free edition and the demonstration show no Pro columns (Private, User-Tag).
            Assert.Equal(5, Client.Driver.GetValue("MainForm", "ContactListBox.Columns.Count"))
        End Using
    End Sub

    <Fact>
    Public Sub NewContactIsEditedInPlaceAndKeptAfterExit()
        ' One folder is shared by both sessions, so the second start reads what the first one
        ' saved.
        Dim Folder As String = Programs.NewFolder()
        Using Client As ClientSession = StartClient(Folder)
            RegisterUser(Client, "alice@example.org", "secret-one")
            NewContact(Client, "carol@example.org", "carol@mail.example.org")
            ' Column 4 is the contact's SD password. Its cell shows only asterisks; the stored
            ' value is checked after the restart.
            EditCell(Client, 1, 4, "SDPasswordInputBox", "sfx-secret", Keys.Enter)
            ' Escape leaves the cell as it was.
            EditCell(Client, 1, 3, "EmailInputBox", "wrong@example.org", Keys.Escape)
            Assert.Equal("carol@mail.example.org", Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).SubItems(3).Text"))
            Assert.Equal("**********", Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).SubItems(4).Text"))
        End Using
        Using Client As ClientSession = StartClient(Folder)
            ' LogIn, not RegisterUser, because the user already exists in this folder.
            LogIn(Client, "secret-one")
            Assert.Equal("carol@example.org", Client.Driver.GetValue("PTPFunctions", "PTPContacts(1).UserID"))
            Assert.Equal("carol@mail.example.org", Client.Driver.GetValue("PTPFunctions", "PTPContacts(1).EmailAddress"))
            Assert.Equal("sfx-secret", Client.Driver.GetValue("PTPFunctions", "PTPContacts(1).SDPassword"))
        End Using
    End Sub

    <Fact>
    Public Sub DeletedContactsLeaveTheDatabaseAndTheSettings()
        ' Index 0 is the first user's folder. Its list then holds the own user in row 0, the
        ' exchanged contact in row 1 and the contact added below in row 2.
        Dim Folders() As String = ExchangeKeyFiles("alice@example.org", "bob@example.org", "secret-one")
        Using Client As ClientSession = StartClient(Folders(0))
            LogIn(Client, "secret-one")
            NewContact(Client, "carol@example.org", "carol@mail.example.org")
            ' Row 0 is deselected so that the delete takes only rows 1 and 2, leaving one item.
            Client.Driver.SetValue("MainForm", "ContactListBox.Items(0).Selected", False)
            Client.Driver.SetValue("MainForm", "ContactListBox.Items(1).Selected", True)
            Client.Driver.SetValue("MainForm", "ContactListBox.Items(2).Selected", True)
            DeleteSelected(Client)
            Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.Items.Count", 1))
        End Using
        Using Client As ClientSession = StartClient(Folders(0))
            LogIn(Client, "secret-one")
            ' After a new start only one contact remains, so the deletion was stored, not just
            ' removed from the list.
            Assert.Equal(1, Client.Driver.GetValue("PTPFunctions", "PTPContacts.Count"))
        End Using
    End Sub

    <Fact>
    Public Sub OwnKeyFileIsMadeAndMailedAsADraftAndToAContact()
        Using Client As ClientSession = StartClient()
            Dim Mail As String = Path.Combine(Client.DataHome, "BRIROTEC Security", "VeldaVik", "Mail")
            RegisterUser(Client, "alice@example.org", "secret-one")
            MakeKeyFile(Client)
            ' Sending the key file from the File menu should leave exactly one .eml, marked
            ' X-Unsent: 1 as a draft; Single fails on any other count.
            Client.Driver.Click("MainForm", "FileMenuKeyFileSend")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
            Dim Draft As String = File.ReadAllText(Directory.GetFiles(Mail, "*.eml").Single)
            Assert.Contains("X-Unsent: 1", Draft)
            Assert.Contains("MyPublicKey.ptp", Draft)
            NewContact(Client, "carol@example.org", "carol@mail.example.org")
            Client.Driver.Click("MainForm", "ContactListMenuSendKeyFile")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
            ' After the send to the contact there are two mails. Exactly one must lack the
            ' X-Unsent header, and that one is addressed to the contact.
            Dim Sent As String = File.ReadAllText(Directory.GetFiles(Mail, "*.eml").Single(Function(Name) Not File.ReadAllText(Name).Contains("X-Unsent")))
            Assert.Contains("To: carol@mail.example.org", Sent)
            Assert.Contains("MyPublicKey.ptp", Sent)
        End Using
    End Sub

    <Fact>
    Public Sub DecryptedKeyFilesMakeEachUserTheOthersContact()
        ' Index 1 is the second user's folder. After the exchange the first user appears in row 1
        ' with the "user" image.
        Dim Folders() As String = ExchangeKeyFiles("alice@example.org", "bob@example.org", "secret-one")
        Using Client As ClientSession = StartClient(Folders(1))
            LogIn(Client, "secret-one")
            Assert.Equal("alice@example.org", Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).Text"))
            Assert.Equal("user", Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).ImageKey"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportedContactsComeBackAndAnotherPersonWithTheSameUserIdIsRefused()
        Dim Folders() As String = ExchangeKeyFiles("alice@example.org", "bob@example.org", "secret-one")
        ' The key file of a second registration under the same user id is copied into a separate
        ' inbox subfolder. It stays apart from the first exchange's files.
        Dim OtherBob As String = Path.Combine(Folders(0), "inbox", "other", "MyPublicKey.ptp")
        Directory.CreateDirectory(Path.GetDirectoryName(OtherBob))
        ' A fresh client with its own folder registers that other person with another password, so
        ' the resulting key differs from the exchanged one.
        Using Client As ClientSession = StartClient()
            RegisterUser(Client, "bob@example.org", "secret-two")
            File.Copy(MakeKeyFile(Client), OtherBob)
        End Using
        Using Client As ClientSession = StartClient(Folders(0))
            Dim Exported As String = Path.Combine(Folders(0), "work", "contacts.ptpc")
            LogIn(Client, "secret-one")
            Client.Driver.Click("MainForm", "FileMenuExportContacts")
            AnswerFileDialog(Client.Driver, "SaveFileDialog", Exported)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Done."))
            Assert.True(File.Exists(Exported))
            ' The exchanged contact in row 1 is deleted, and the import below must bring it back
            ' as one updated contact.
            Client.Driver.SetValue("MainForm", "ContactListBox.Items(1).Selected", True)
            DeleteSelected(Client)
            Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.Items.Count", 1))
            Client.Driver.Click("MainForm", "FileMenuImportContacts")
            AnswerFileDialog(Client.Driver, "OpenFileDialog", Exported)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Done. 1 Contacts updated."))
            Assert.Equal("bob@example.org", Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).Text"))
            ' Another bob@example.org replaces him; the exported one is then another person (49).
            Client.Driver.SetValue("MainForm", "ContactListBox.Items(1).Selected", True)
            DeleteSelected(Client)
            Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.Items.Count", 1))
            ' DecryptReceived is expected to add the other key as the row 1 contact. Its
            ' IdentityCode is kept for the comparison at the end.
            DecryptReceived(Client, OtherBob)
            Dim OtherCode As Object = Client.Driver.GetValue("PTPFunctions", "PTPContacts(1).IdentityCode")
            Client.Driver.Click("MainForm", "FileMenuImportContacts")
            AnswerFileDialog(Client.Driver, "OpenFileDialog", Exported)
            ' The import now meets an existing contact with the same user id and first reports
            ' that it already exists.
            Assert.True(Client.Driver.WaitForForm("MessageForm"))
            Assert.Contains("already exists", CStr(Client.Driver.GetValue("MessageForm", "MessageBox.Text")))
            Client.Driver.Click("MessageForm", "ButtonLayoutPanel.Controls(0)")
            ' After the first click another message follows in the same form, so the loop polls
            ' its text for up to 30 seconds. It reads "" whenever no MessageForm is open, rather
            ' than waiting for one fixed value.
            Dim Until As Date = Now.AddSeconds(30)
            Do Until CStr(If(Client.Driver.OpenForms.Contains("MessageForm"), Client.Driver.GetValue("MessageForm", "MessageBox.Text"), "")).Contains("do not appear to represent the same person") OrElse Now > Until
                Threading.Thread.Sleep(200)
            Loop
            Assert.Contains("do not appear to represent the same person", CStr(Client.Driver.GetValue("MessageForm", "MessageBox.Text")))
            Client.Driver.Click("MessageForm", "ButtonLayoutPanel.Controls(0)")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Done. 1 Contacts updated."))
            ' The status still reports one contact updated, but the identity code is still the
            ' other person's.
            Assert.Equal(OtherCode, Client.Driver.GetValue("PTPFunctions", "PTPContacts(1).IdentityCode"))
        End Using
    End Sub

    <Fact>
    Public Sub EncryptByRequestEncryptsForTheContactPickedFromTheList()
        Dim Folder As String = Programs.NewFolder()
        Using Client As ClientSession = StartClient(Folder)
            RegisterUser(Client, "alice@example.org", "secret-one")
            NewContact(Client, "carol@example.org", "carol@mail.example.org")
        End Using
        Dim Source As String = Path.Combine(Folder, "work", "report.txt")
        File.WriteAllText(Source, "quarterly figures")
        ' The session is started with /wd and /encrypt, like a start with an action on the command
        ' line. The user logs in first, and then the confirmation message appears.
        Using Client As New ClientSession(Folder, "/wd=" & Path.Combine(Folder, "work"), "/encrypt=" & Source)
            LogIn(Client, "secret-one")
            Assert.True(Client.Driver.WaitForForm("MessageForm"))
            Client.Driver.Click("MessageForm", "ButtonLayoutPanel.Controls(0)")
            Assert.True(Client.Driver.WaitForForm("ContactSelectForm"))
            ' Index 1 is checked to be Carol. Index 0, the own user, is then chosen, so the file
            ' is encrypted for oneself and the current contact ends as the own id.
            Client.Driver.SetValue("ContactSelectForm", "ContactBox.SelectedIndex", 1)
            Assert.Equal("carol@example.org", Client.Driver.GetValue("ContactSelectForm", "ContactBox.Text"))
            Client.Driver.SetValue("ContactSelectForm", "ContactBox.SelectedIndex", 0)
            Client.Driver.Click("ContactSelectForm", "ButtonLayoutPanel.Controls(0)")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."), CStr(Client.Driver.GetValue("MainForm", "StatusArea.Text")))
            Assert.Equal("alice@example.org", Client.Driver.GetValue("PTPFunctions", "CurrentContact.UserID"))
            ' The encrypted file is expected in the /wd folder, named after the source with .ptp.
            Assert.True(File.Exists(Path.Combine(Folder, "work", "report.ptp")))
        End Using
    End Sub

    ''' <summary>
    ''' The text of each row is joined with commas to serve as an assertion message, so a failed
    ''' sort shows the order the list actually has.
    ''' </summary>
    Private Shared Function Rows(Client As ClientSession) As String
        Return String.Join(",", Enumerable.Range(0, CInt(Client.Driver.GetValue("MainForm", "ContactListBox.Items.Count"))).Select(Function(Row) CStr(Client.Driver.GetValue("MainForm", "ContactListBox.Items(" & Row & ").Text"))))
    End Function

    ''' <summary>Adds a contact from the list's context menu and gives it a user id and an e-mail address in place.</summary>
    Private Shared Sub NewContact(Client As ClientSession, UserId As String, Email As String)
        ' The count is taken before the click so the wait can see the new row. The new row is
        ' found by its selection, not by assuming it is last.
        Dim Count As Integer = CInt(Client.Driver.GetValue("MainForm", "ContactListBox.Items.Count"))
        Client.Driver.Click("MainForm", "ContactListMenuNew")
        Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.Items.Count", Count + 1))
        Dim Row As Integer = CInt(Client.Driver.GetValue("MainForm", "ContactListBox.SelectedIndices(0)"))
        ' The user id goes in column 0 and the e-mail in column 3, each through its own input box.
        EditCell(Client, Row, 0, "UserIdInputBox", UserId, Keys.Enter)
        EditCell(Client, Row, 3, "EmailInputBox", Email, Keys.Enter)
        Assert.Equal(UserId, Client.Driver.GetValue("MainForm", "ContactListBox.Items(" & Row & ").Text"))
        Assert.Equal(Email, Client.Driver.GetValue("MainForm", "ContactListBox.Items(" & Row & ").SubItems(3).Text"))
    End Sub

    ''' <summary>Double-clicks a cell of the contact list, types Text into the box that opens over it and presses Key.</summary>
    Private Shared Sub EditCell(Client As ClientSession, Row As Integer, Column As Integer, BoxName As String, Text As String, Key As Keys)
        ' The cell's bounds come from the running client. The double-click is raised 5 pixels
        ' inside its top-left corner, with the MouseEventArgs arguments button, click count 2, x,
        ' y and wheel delta 0.
        Dim Cell As Drawing.Rectangle = CType(Client.Driver.GetValue("MainForm", "ContactListBox.Items(" & Row & ").SubItems(" & Column & ").Bounds"), Drawing.Rectangle)
        Client.Driver.Raise("MainForm", "ContactListBox", "MouseDoubleClick", MouseButtons.Left, 2, Cell.X + 5, Cell.Y + 5, 0)
        Assert.True(Client.Driver.WaitFor("MainForm", BoxName & ".Visible", True, 10))
        Client.Driver.SetValue("MainForm", BoxName & ".Text", Text)
        ' The key goes to KeyUp. Either key must hide the box again: Enter keeps the text and
        ' Escape discards it, as the e-mail check in the test above shows.
        Client.Driver.Raise("MainForm", BoxName, "KeyUp", Key)
        Assert.True(Client.Driver.WaitFor("MainForm", BoxName & ".Visible", False, 10))
    End Sub

    ''' <summary>Deletes the selected contacts from the list's context menu, confirming.</summary>
    Private Shared Sub DeleteSelected(Client As ClientSession)
        ' The first button of the MessageForm layout panel confirms the deletion.
        Client.Driver.Click("MainForm", "ContactListMenuDelete")
        Assert.True(Client.Driver.WaitForForm("MessageForm"))
        Client.Driver.Click("MessageForm", "ButtonLayoutPanel.Controls(0)")
    End Sub
End Class
