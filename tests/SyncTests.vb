Imports Xunit

''' <summary>
''' Database sharing and contact synchronisation (SyncAccess) between two clients on this machine,
''' each with its own user and database: one shares its contacts on SyncPort, the other syncs from
''' localhost. The sharing client runs in this process, where it doesn't bind port 50123 (the client
''' configures its remoting channel from the running program's config, here the test host's); the
''' syncing client runs in a process of its own, with the client's channel, through which it reaches
''' the sharing one. The sharing menu item and the sync button are shown only in the Pro edition,
''' and the engine reports the Free edition, so the tests go in at their click handlers.
''' </summary>
Public Class SyncTests
    Private Const Password As String = "secret-one"
    Private Const SharingPassword As String = "share-pass"

    <Fact>
    Public Sub AContactOnlyTheSharingClientHasIsPreviewedAndDownloaded()
        Dim KeyFile As String
        Using Carol As ClientSession = StartClient()
            RegisterUser(Carol, "carol@example.org", Password)
            KeyFile = MakeKeyFile(Carol)
        End Using
        Using Sharer As ClientSession = StartClient()
            RegisterUser(Sharer, "alice@example.org", Password)
            DecryptReceived(Sharer, KeyFile)
            Share(Sharer)
            Using Syncer As ClientSession = SyncingClient("bob@example.org", SharingPassword)
                ' The preview lists what would be downloaded: Carol, not the two owners.
                Assert.True(Syncer.Driver.WaitFor("MainForm", "DownloadButton.Visible", True))
                Assert.Equal(1, Syncer.Driver.GetValue("MainForm", "ContactListBox.Items.Count"))
                Assert.Equal("carol@example.org", Syncer.Driver.GetValue("MainForm", "ContactListBox.Items(0).Text"))

                Syncer.Driver.SetValue("MainForm", "ContactListBox.Items(0).Checked", True)
                Syncer.Driver.Click("MainForm", "DownloadButton")
                Assert.True(Syncer.Driver.WaitFor("MainForm", "DownloadButton.Visible", False))
                Assert.Equal("Contact Sychnronization completed. 1 Contact(s) downloaded, 0 Contact(s) uploaded.", Syncer.Driver.GetValue("MainForm", "StatusArea.Text"))
                Assert.Equal(2, Syncer.Driver.GetValue("MainForm", "ContactListBox.Items.Count"))
                Assert.Equal("carol@example.org", Syncer.Driver.GetValue("MainForm", "ContactListBox.Items(1).Text"))
                Assert.Equal("carol@example.org", Syncer.Driver.CallAndWait("PTPFunctions", "GetContact", "carol@example.org").UserID)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AWrongSyncPasswordIsRefused()
        Using Sharer As ClientSession = StartClient()
            RegisterUser(Sharer, "alice@example.org", Password)
            Share(Sharer)
            Using Syncer As ClientSession = SyncingClient("bob@example.org", "wrong-pass")
                Assert.True(Syncer.Driver.WaitFor("MainForm", "ExtendedStatusMsg", "Connect to remote system failed.|Synchronization password is not valid."))
                Assert.False(CBool(Syncer.Driver.GetValue("MainForm", "DownloadButton.Visible")))
                ' The shared contacts are handed out only after a Connect with the password.
                Assert.Equal(0, CInt(Sharer.Driver.CallAndWait("Main", "SyncAccessObject.GetSharedContactCount")))
            End Using
        End Using
    End Sub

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

    ''' <summary>
    ''' A new user's client, in a process of its own, set to sync (previewing first) from the client
    ''' sharing on this machine, and its sync button (Pro edition) clicked.
    ''' </summary>
    Private Shared Function SyncingClient(UserId As String, SyncPassword As String) As ClientSession
        Return New ClientSession(Programs.NewFolder(), True).Prepare(
            Sub(Client)
                RegisterUser(Client, UserId, Password)
                ' Errors show in the status bar only, not in a message box as well (Settings: Show error dialog).
                Client.Driver.SetValue("My.MySettingsProperty", "Settings.ShowErrorDialog", False)
                SetSharing(Client, Sub(Dialog)
                                       Dialog.SetValue("SharingForm", "SyncContactsBox.Checked", True)
                                       Dialog.SetValue("SharingForm", "SelectSyncBox.Checked", True)
                                       Dialog.SetValue("SharingForm", "SyncPasswordBox.Text", SyncPassword)
                                       Dialog.SetValue("SharingForm", "SyncSystemBox.Text", "localhost")
                                   End Sub)
                Client.Driver.Invoke("MainForm", "ToolStripSync_Click", Nothing, EventArgs.Empty)
            End Sub)
    End Function
End Class
