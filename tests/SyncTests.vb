Imports System.IO
Imports Xunit

''' <summary>
''' Database sharing and contact synchronisation (SyncAccess) between two clients on this machine,
''' each with its own user and database: one shares its contacts on SyncPort, the other syncs
''' from localhost. Both run as ClientSessions in this process; neither binds port 50123 there
''' (the client configures its remoting channel from the running program's config, here the test
''' host's). The sharing menu and the sync button are shown only in the Pro edition, and the
''' engine reports the Free edition, so the tests go in at their click handlers, past that check.
''' </summary>
Public Class SyncTests
    Private Const SharingPassword As String = "share-pass"

    <Fact>
    Public Sub AContactOnlyTheSharingClientHasIsPreviewedAndDownloaded()
        Dim KeyFolder As String = Programs.NewFolder()
        Using Carol = Registered("carol@example.org")
            Carol.Driver.CallAndWait("PTPFunctions", "CreatePublicKey", KeyFolder)
        End Using
        Using Sharer = Registered("alice@example.org")
            ' Alice takes Carol's key file (decrypting it adds Carol to her contacts).
            Sharer.Driver.CallAndWait("PTPFunctions", "DecryptFile", Path.Combine(KeyFolder, "MyPublicKey.ptp"), KeyFolder,
                                         [Enum].ToObject(Type.GetType("VeldaVik.PTPFunctions+ContactChangeFlag, VeldaVik"), 0), "")
            Sharer.Driver.CallAndWait("PTPFunctions", "LoadContacts", Sharer.Driver.GetValue("PTPFunctions", "PTPHandle"))
            Share(Sharer)
            Using Syncer = Registered("bob@example.org")
                SyncFrom(Syncer, SharingPassword)

                ' The preview lists what would be downloaded: Carol, not the two owners.
                Assert.True(Syncer.Driver.WaitFor("MainForm", "DownloadButton.Visible", True))
                Assert.Equal(1, Syncer.Driver.GetValue("MainForm", "ContactListBox.Items.Count"))
                Assert.Equal("carol@example.org", Syncer.Driver.GetValue("MainForm", "ContactListBox.Items(0).Text"))

                Syncer.Driver.SetValue("MainForm", "ContactListBox.Items(0).Checked", True)
                Syncer.Driver.Click("MainForm", "DownloadButton")
                Assert.True(Syncer.Driver.WaitFor("MainForm", "DownloadButton.Visible", False))
                Assert.Equal("Contact Sychnronization completed. 1 Contact(s) downloaded, 0 Contact(s) uploaded.", Syncer.Driver.GetValue("MainForm", "StatusArea.Text"))
                Assert.Equal(2, Syncer.Driver.GetValue("MainForm", "ContactListBox.Items.Count"))
                Assert.Equal("carol@example.org", Syncer.Driver.CallAndWait("PTPFunctions", "GetContact", "carol@example.org").UserID)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AWrongSyncPasswordIsRefused()
        Using Sharer = Registered("alice@example.org")
            Share(Sharer)
            Using Syncer = Registered("bob@example.org")
                SyncFrom(Syncer, "wrong-pass")
                Assert.True(Syncer.Driver.WaitFor("MainForm", "ExtendedStatusMsg", "Connect to remote system failed.|Synchronization password is not valid."))
                Assert.False(CBool(Syncer.Driver.GetValue("MainForm", "DownloadButton.Visible")))
            End Using
        End Using
    End Sub

    Private Shared Function Registered(UserID As String) As ClientSession
        Dim Client As New ClientSession()
        Assert.True(Client.Driver.WaitForForm("RegistrationForm"))
        Client.Driver.SetValue("RegistrationForm", "UserIdentityBox.Text", UserID)
        Client.Driver.SetValue("RegistrationForm", "PasswordBox.Text", "secret-one")
        Client.Driver.SetValue("RegistrationForm", "VerifyPasswordBox.Text", "secret-one")
        Client.Driver.SetValue("RegistrationForm", "FreeButton.Checked", True)
        Client.Driver.Click("RegistrationForm", "OK")
        ' The start is over (the contact list filled) once Logout is enabled.
        Assert.True(Client.Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", True))
        Return Client
    End Function

    ''' <summary>Settings > Database Sharing (the Pro edition's menu item), filled in and accepted; Settings > Save.</summary>
    Private Shared Sub SetSharing(Client As ClientSession, Fill As Action(Of ClientDriver))
        Client.Driver.Invoke("MainForm", "SettingsMenuSharing_Click", Nothing, EventArgs.Empty)
        Assert.True(Client.Driver.WaitForForm("SharingForm"))
        Fill(Client.Driver)
        Client.Driver.Click("SharingForm", "ButtonOK")
        Dim Until As Date = Now.AddSeconds(30)
        Do While Client.Driver.OpenForms.Contains("SharingForm") AndAlso Now < Until
            Threading.Thread.Sleep(200)
        Loop
        Client.Driver.Click("MainForm", "SettingsMenuSave")
    End Sub

    Private Shared Sub Share(Client As ClientSession)
        SetSharing(Client, Sub(Dialog)
                               Dialog.SetValue("SharingForm", "ShareContactsBox.Checked", True)
                               Dialog.SetValue("SharingForm", "SharingPasswordBox.Text", SharingPassword)
                           End Sub)
    End Sub

    ''' <summary>Syncs (previewing first) from the client sharing on this machine: the sync button (Pro edition).</summary>
    Private Shared Sub SyncFrom(Client As ClientSession, Password As String)
        ' Errors show in the status bar only, not in a message box as well (Settings: Show error dialog).
        Client.Driver.SetValue("My.MySettingsProperty", "Settings.ShowErrorDialog", False)
        SetSharing(Client, Sub(Dialog)
                               Dialog.SetValue("SharingForm", "SyncContactsBox.Checked", True)
                               Dialog.SetValue("SharingForm", "SelectSyncBox.Checked", True)
                               Dialog.SetValue("SharingForm", "SyncPasswordBox.Text", Password)
                               Dialog.SetValue("SharingForm", "SyncSystemBox.Text", "localhost")
                           End Sub)
        Client.Driver.Invoke("MainForm", "ToolStripSync_Click", Nothing, EventArgs.Empty)
    End Sub
End Class
