Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Steps of the tests of the settings, the file list and the Help menu, beside Users': a user
''' registered (Correspondents.Alice) up to the main window's "Ready!", and the file list's
''' working directory, selection and context menu.
''' </summary>
Friend Module UserSteps
    Public Function NewUser() As ClientSession
        Return Users.StartClient().Prepare(Sub(Client)
                                               Users.RegisterUser(Client, Correspondents.Alice, Correspondents.Password)
                                               Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Ready!"))
                                           End Sub)
    End Function

    ''' <summary>Waits until Condition holds: what the client does after a window closes, in files or elsewhere.</summary>
    Public Function Eventually(Condition As Func(Of Boolean), Optional TimeoutSeconds As Integer = 30) As Boolean
        Dim Until As Date = Now.AddSeconds(TimeoutSeconds)
        Do Until Condition()
            If Now > Until Then Return False
            Threading.Thread.Sleep(200)
        Loop
        Return True
    End Function

    ''' <summary>A new folder (with a subfolder "sub") holding Files, their names as their text, shown as the working directory (File, Change Working Directory).</summary>
    Public Function WorkIn(Client As ClientSession, Name As String, ParamArray Files() As String) As String
        Dim Folder As String = Path.Combine(Client.UserFolder, Name)
        Directory.CreateDirectory(Path.Combine(Folder, "sub"))
        For Each FileName As String In Files
            File.WriteAllText(Path.Combine(Folder, FileName), FileName)
        Next
        Client.Driver.Click("MainForm", "FileMenuChangeWorkingDirectory")
        Client.Driver.AnswerDialog("SelectedPath", Folder)
        Shows(Client.Driver, Folder)
        Return Folder
    End Function

    ''' <summary>Waits until the list shows Folder (its caption, and the count that ends the listing).</summary>
    Public Sub Shows(Driver As ClientDriver, Folder As String)
        Assert.True(Eventually(Function() CStr(Driver.GetValue("MainForm", "FilesCaptionBox.Text")) = Folder AndAlso
                                          CStr(Driver.GetValue("MainForm", "StatusArea.Text")).EndsWith(" file(s).")),
                    Folder & " <> " & CStr(Driver.GetValue("MainForm", "FilesCaptionBox.Text")) & ": " & CStr(Driver.GetValue("MainForm", "StatusArea.Text")))
    End Sub

    ''' <summary>Right-clicks the list and chooses Item of its menu, holding Shift when asked.</summary>
    Public Sub Choose(Driver As ClientDriver, Item As String, Optional Shift As Boolean = False)
        Driver.ShowContextMenu("MainForm", "FileListBox")
        If Shift Then Driver.Key("MainForm", "FileListContextMenu", Keys.ShiftKey Or Keys.Shift, Release:=False)
        Driver.Click("MainForm", Item)
    End Sub
End Module

''' <summary>One registered user's client for the tests of a class.</summary>
Public NotInheritable Class RegisteredClient
    Implements IDisposable

    Public ReadOnly Client As ClientSession = UserSteps.NewUser()

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Dispose()
    End Sub
End Class

''' <summary>Tests that share one registered user's client within their class.</summary>
Public MustInherit Class WithRegisteredClient
    Implements IClassFixture(Of RegisteredClient)

    Protected ReadOnly Client As ClientSession
    Protected ReadOnly Driver As ClientDriver

    Protected Sub New(Fixture As RegisteredClient)
        Client = Fixture.Client
        Driver = Client.Driver
    End Sub
End Class

''' <summary>
''' Settings (Settings, Settings and Save Settings): kept in the user's settings, the values the
''' Outlook add-in reads written to HKCU\SOFTWARE\BRIROTEC Security\VeldaVik, and the start with
''' the desktop session as an autostart entry.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub SettingsAreKeptForTheNextStartAndSavedWhereTheAddinReadsThem()
        Dim UserFolder As String
        Dim StartLink As String
        Using Client = UserSteps.NewUser()
            UserFolder = Client.UserFolder
            StartLink = Path.Combine(UserFolder, ".config", "autostart", "VeldaVik.desktop")
            Dim UserKey = CType(Client.Driver.GetValue("Main", "UserRegistryKey"), RegistryKey)
            Assert.Equal("HKEY_CURRENT_USER\SOFTWARE\BRIROTEC Security\VeldaVik", UserKey.Name, ignoreCase:=True)

            Client.Driver.Click("MainForm", "ToolStripSettings")
            Assert.True(Client.Driver.WaitForForm("SettingsForm"))
            ' The e-mail start timeout must be greater than the login timeout: nothing is taken.
            Client.Driver.SetValue("SettingsForm", "LoginTimeoutBox.Value", 45D)
            Client.Driver.SetValue("SettingsForm", "StartTimeoutBox.Value", 30D)
            Client.Driver.Click("SettingsForm", "ButtonOK")
            Assert.True(Client.Driver.WaitFor("SettingsForm", "StatusArea.Text", "Email Start Timeout must be greater than Login Timeout."))
            Client.Driver.SetValue("SettingsForm", "StartTimeoutBox.Value", 90D)
            ' A demonstration user is offered the Outlook integration.
            Assert.True(CBool(Client.Driver.GetValue("SettingsForm", "EmailEnabledBox.Enabled")))
            For Each Box In {"EmailEnabledBox", "StartWithWindowsBox"}
                Client.Driver.Click("SettingsForm", Box)
                Assert.True(Client.Driver.WaitFor("SettingsForm", Box & ".Checked", True))
            Next
            Client.Driver.Click("SettingsForm", "ButtonOK")
            Assert.True(UserSteps.Eventually(Function() File.Exists(StartLink)))
            Assert.Contains("VeldaVik.exe""", File.ReadAllText(StartLink))
            ' Accepted, not saved: the add-in still reads the value written at start.
            Assert.Equal("False", CStr(UserKey.GetValue("EmailEnabled")))

            Client.Driver.Click("MainForm", "SettingsMenuSave")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Settings have been saved..."))
            Assert.Equal("True", CStr(UserKey.GetValue("EmailEnabled")))
            Assert.Equal("90", CStr(UserKey.GetValue("ClientStartTimeout")))

            ' An accepted change left unsaved: at exit the user is asked, and No drops it.
            Client.Driver.Click("MainForm", "ToolStripSettings")
            Assert.True(Client.Driver.WaitForForm("SettingsForm"))
            Client.Driver.Click("SettingsForm", "StartWithWindowsBox")
            Assert.True(Client.Driver.WaitFor("SettingsForm", "StartWithWindowsBox.Checked", False))
            Client.Driver.Click("SettingsForm", "ButtonOK")
            Assert.True(UserSteps.Eventually(Function() Not File.Exists(StartLink)))
            Client.Driver.Click("MainForm", "FileMenuExit")
            Assert.True(Client.Driver.WaitForForm(""))
            Client.Driver.SetValue("", "DialogResult", DialogResult.No)
            Assert.True(Client.Driver.WaitForEnd())
        End Using

        Using Client As ClientSession = Users.StartClient(UserFolder)
            Users.LogIn(Client, Correspondents.Password)
            Client.Driver.Click("MainForm", "ToolStripSettings")
            Assert.True(Client.Driver.WaitForForm("SettingsForm"))
            Assert.True(CBool(Client.Driver.GetValue("SettingsForm", "EmailEnabledBox.Checked")))
            Assert.True(CBool(Client.Driver.GetValue("SettingsForm", "StartWithWindowsBox.Checked")))
            Assert.Equal(45D, Client.Driver.GetValue("SettingsForm", "LoginTimeoutBox.Value"))
        End Using
    End Sub
End Class
