Imports Xunit

''' <summary>
''' Registration at the first start, login, logout and exit, as a user does them from the client's
''' dialogs and main window.
''' </summary>
Public Class RegistrationTests
    <Fact>
    Public Sub FirstStartRegistersAFreeLicenceAndListsTheOwner()
        ' Each StartClient() here opens at the RegistrationForm, as the other tests wait for it,
        ' so every test registers a user of its own before the main window shows.
        Using Client As ClientSession = StartClient()
            RegisterUser(Client, "alice@example.org", "secret-one")
            ' Item 0 is the registered user themself, marked by the image key "owner", and the
            ' caption counts the demonstration's 10 encryptions still left.
            Assert.Equal("alice@example.org", Client.Driver.GetValue("MainForm", "ContactListBox.Items(0).Text"))
            Assert.Equal("owner", Client.Driver.GetValue("MainForm", "ContactListBox.Items(0).ImageKey"))
            Assert.EndsWith("alice@example.org (10 Encryptions remain in Demonstration)", CStr(Client.Driver.GetValue("MainForm", "Text")))
        End Using
    End Sub

    <Fact>
    Public Sub RegistrationRefusesAShortUserIdAShortPasswordAndPasswordsThatDiffer()
        Using Client As ClientSession = StartClient()
            Assert.True(Client.Driver.WaitForForm("RegistrationForm"))
            Client.Driver.SetValue("RegistrationForm", "FreeButton.Checked", True)
            ' Each row holds the identity, password, verification and expected status. "alice@ex"
            ' is exactly 8 characters, so it passes the identity rule and only the 5-character
            ' password is refused. The last row shows that the verification is compared case by
            ' case.
            For Each Entry In {("alice@ex", "short", "short", "Password must be 6 to 32 characters long."),
                               ("alice", "secret-one", "secret-one", "User Identity must be 8 to 100 characters long."),
                               ("alice@example.org", "secret-one", "secret-two", "Password verification does not match"),
                               ("alice@example.org", "secret-one", "Secret-One", "Password verification does not match")}
                Client.Driver.SetValue("RegistrationForm", "UserIdentityBox.Text", Entry.Item1)
                Client.Driver.SetValue("RegistrationForm", "PasswordBox.Text", Entry.Item2)
                Client.Driver.SetValue("RegistrationForm", "VerifyPasswordBox.Text", Entry.Item3)
                Client.Driver.Click("RegistrationForm", "OK")
                ' The status text actually shown becomes the failure message when the wait runs
                ' out.
                Assert.True(Client.Driver.WaitFor("RegistrationForm", "StatusArea.Text", Entry.Item4, 10), CStr(Client.Driver.GetValue("RegistrationForm", "StatusArea.Text")))
            Next
            ' After four refused attempts, a RegistrationStatus of 0 means none of them registered
            ' anything.
            Assert.Equal(0, Client.Driver.CallAndWait("PTPFunctions", "RegistrationStatus"))
        End Using
    End Sub

    <Fact>
    Public Sub PaidLicencesAreRefusedByTheEngine()
        Using Client As ClientSession = StartClient()
            ' At the first start: a full licence.
            Assert.True(Client.Driver.WaitForForm("RegistrationForm"))
            Client.Driver.SetValue("RegistrationForm", "FullButton.Checked", True)
            FillIn(Client, "RegistrationForm")
            ' Every paid path, whether full, upgrade or administrator, ends at the same Refused
            ' text.
            Assert.True(Client.Driver.WaitFor("RegistrationForm", "StatusArea.Text", Refused, 10), CStr(Client.Driver.GetValue("RegistrationForm", "StatusArea.Text")))
            ' The free licence then registers.
            Client.Driver.SetValue("RegistrationForm", "FreeButton.Checked", True)
            Client.Driver.Click("RegistrationForm", "OK")
            ' The logout button is enabled only once the main window has a user logged in.
            Assert.True(Client.Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", True))
            ' Help > Register License offers the upgrade to a full licence.
            Client.Driver.Click("MainForm", "HelpMenuRegister")
            Assert.True(Client.Driver.WaitForForm("RegistrationForm"))
            ' When a user is already registered, the dialog preselects the upgrade.
            Assert.True(CBool(Client.Driver.GetValue("RegistrationForm", "UpgradeButton.Checked")))
            FillIn(Client, "RegistrationForm")
            Assert.True(Client.Driver.WaitFor("RegistrationForm", "StatusArea.Text", Refused, 10), CStr(Client.Driver.GetValue("RegistrationForm", "StatusArea.Text")))
            Client.Driver.Click("RegistrationForm", "Cancel")
            ' Help > Register Administrator is for the Pro edition only; its dialog is refused too.
            Assert.False(CBool(Client.Driver.GetValue("MainForm", "HelpMenuRegisterAdmin.Enabled")))
            ' The menu item is disabled, so its click handler is invoked directly to reach the
            ' dialog.
            Client.Driver.Invoke("MainForm", "HelpMenuRegisterAdmin_Click", Nothing, EventArgs.Empty)
            Assert.True(Client.Driver.WaitForForm("AdminRegistrationForm"))
            FillIn(Client, "AdminRegistrationForm")
            Assert.True(Client.Driver.WaitFor("AdminRegistrationForm", "StatusArea.Text", Refused, 10), CStr(Client.Driver.GetValue("AdminRegistrationForm", "StatusArea.Text")))
        End Using
    End Sub

    ''' <summary>
    ''' This is the exact status text that all three dialogs show for a paid licence.
    ''' </summary>
    Private Const Refused As String = "(DLL-7) Paid licences cannot be registered: only a free licence is available."

    ''' <summary>
    ''' Enters the same values into whichever registration dialog is named and presses OK; the codes
    ''' only fill the boxes a paid licence asks for.
    ''' </summary>
    Private Shared Sub FillIn(Client As ClientSession, FormName As String)
        Client.Driver.SetValue(FormName, "UserIdentityBox.Text", "alice@example.org")
        Client.Driver.SetValue(FormName, "PasswordBox.Text", "secret-one")
        Client.Driver.SetValue(FormName, "VerifyPasswordBox.Text", "secret-one")
        Client.Driver.SetValue(FormName, "RegistrationCodeBox.Text", "1234-5678")
        Client.Driver.SetValue(FormName, "SetupCodeBox.Text", "8765-4321")
        Client.Driver.Click(FormName, "OK")
    End Sub

    <Fact>
    Public Sub LoginRefusesAWrongPasswordWithCode15AndOpensTheContactsSavedAtExit()
        ' Both sessions share one folder, so the second start finds the registered user and opens
        ' at the LoginForm.
        Dim Folder As String = Programs.NewFolder()
        Using Client As ClientSession = StartClient(Folder)
            RegisterUser(Client, "alice@example.org", "secret-one")
            Client.Driver.Click("MainForm", "ContactListMenuNew")
            ' The count is 2: the owner plus the new contact, which is saved when the first
            ' session ends.
            Assert.True(Client.Driver.WaitFor("MainForm", "ContactListBox.Items.Count", 2))
        End Using
        Using Client As ClientSession = StartClient(Folder)
            Assert.True(Client.Driver.WaitForForm("LoginForm"))
            Client.Driver.SetValue("LoginForm", "PasswordBox.Text", "secret-two")
            Client.Driver.Click("LoginForm", "OK")
            Assert.True(Client.Driver.WaitFor("LoginForm", "StatusArea.Text", "(15) Unrecognized Password, please try again."))
            LogIn(Client, "secret-one")
            ' The contact at index 1 is the one added before exit, reopened from the saved
            ' database.
            Assert.Equal("New Contact", Client.Driver.GetValue("MainForm", "ContactListBox.Items(1).Text"))
            Assert.EndsWith("alice@example.org (10 Encryptions remain in Demonstration)", CStr(Client.Driver.GetValue("MainForm", "Text")))
        End Using
    End Sub

    <Fact>
    Public Sub LogoutByHandAndAfterInactivityClosesTheDatabase()
        Using Client As ClientSession = StartClient()
            RegisterUser(Client, "alice@example.org", "secret-one")
            Client.Driver.Click("MainForm", "ToolStripLogout")
            Assert.True(Client.Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", False))
            Assert.EndsWith(" - Not Logged In", CStr(Client.Driver.GetValue("MainForm", "Text")))
            ' A PTPHandle of 0 shows that logging out closed the database.
            Assert.Equal(0, Client.Driver.GetValue("PTPFunctions", "PTPHandle"))
            Client.Driver.Click("MainForm", "FileMenuLogin")
            LogIn(Client, "secret-one")
            ' Thirty minutes (the default) without a key or a click, then the status timer's tick; an
            ' activation of the window in between (which starts the count anew) is waited out.
            Dim Until As Date = Now.AddSeconds(20)
            Do
                ' 30 * 60 = 1800 seconds, the thirty minutes after which the tick logs out.
                Client.Driver.SetValue("Main", "InactivityCounter", 30 * 60)
                Client.Driver.CallAndWait("MainForm", "StatusTimer_Tick", Nothing, EventArgs.Empty)
            Loop Until Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Logged out due to Inactivity.", 2) OrElse Now > Until
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Logged out due to Inactivity.", 10), CStr(Client.Driver.GetValue("MainForm", "StatusArea.Text")))
            Assert.Equal(0, Client.Driver.GetValue("PTPFunctions", "PTPHandle"))
        End Using
    End Sub
End Class
