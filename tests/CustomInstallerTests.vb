Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Each test expects the product's HKLM key to be absent at its start; the constructor deletes the
''' whole tree, and its False argument makes a missing key no error.
''' </summary>
Public Class CustomInstallerTests
    Private Const ProductKey As String = "SOFTWARE\BRIROTEC Security\VeldaVik"

    Public Sub New()
        Registry.LocalMachine.DeleteSubKeyTree(ProductKey, False)
    End Sub

    <Fact>
    Public Sub InstallRecordsStateAndWritesTheValuesTheClientReads()
        Dim Target As String = NewFolder()
        Dim Result = Install(Target)
        ' The installer's output is the assertion message, so a failed install shows why.
        Assert.True(Result.ExitCode = 0, Result.Output)
        Assert.True(File.Exists(Path.Combine(Target, "CustomInstaller.InstallState")))
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(ProductKey)
            ' The recorded install directory is the target with a trailing slash, e.g. "/tmp/x"
            ' becomes "/tmp/x/".
            Assert.Equal(Target & "/", Key.GetValue("InstallDirectory"))
            Assert.Equal("{5E0B3C43-6A55-4F3A-9C1D-0D4C2A7E7A11}", Key.GetValue("ProductCode"))
            Assert.Equal("install", Key.GetValue("InstallerMode"))
            Assert.Equal("VeldaVik.msi", Key.GetValue("InstallSource"))
            Assert.NotEmpty(CStr(Key.GetValue("DateInstalled")))
            Assert.NotEmpty(CStr(Key.GetValue("ProductOptionCode")))
        End Using
        Assert.True(File.Exists(Path.Combine(Target, "VeldaVik.msi")))
    End Sub

    <Fact>
    Public Sub InstallRefusesANonAdministrator()
        Dim Result = Install(NewFolder(), Admin:="0")
        Assert.NotEqual(0, Result.ExitCode)
        Assert.Contains("You are not an Administrator", Result.Output)
        ' This holds only because the constructor removed the key, so a refused install must have
        ' written nothing.
        Assert.Null(Registry.LocalMachine.OpenSubKey(ProductKey))
    End Sub

    <Fact>
    Public Sub UpgradeUninstallRemovesTheEventLogMessageFile()
        Dim Target As String = NewFolder()
        Assert.Equal(0, Install(Target).ExitCode)
        ' An empty file is enough: only its existence is checked after the uninstall.
        File.WriteAllText(Path.Combine(Target, "EventLogMsgs.dll"), "")
        ' An uninstall with a non-empty UpgradeCode deletes the message file but keeps
        ' VeldaVik.msi, as the next two asserts show.
        Dim Result = Run("InstallerHost.exe", "uninstall CustomInstaller.dll /UpgradeCode={7D1F} /TargetDir=" & Target & "/ /MsiLogFile=" & Path.Combine(Target, "msi.log"))
        Assert.True(Result.ExitCode = 0, Result.Output)
        Assert.False(File.Exists(Path.Combine(Target, "EventLogMsgs.dll")))
        Assert.True(File.Exists(Path.Combine(Target, "VeldaVik.msi")))
    End Sub

    <Fact>
    Public Sub FullUninstallAnsweredNoThenYesRemovesTheProductTheUsersDataAndItsKeys()
        ' The search for the product's folders starts two levels from the root of the user's local
        ' application data (C:\Users\ on Windows): the user's home lies in a folder of its own at the root.
        Dim Root As String = "/vvtest-" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim Home As String = Path.Combine(Root, "home")
        ' HOME, XDG_DATA_HOME and MONO_REGISTRY_PATH all point under Root, so the uninstaller's
        ' deletions reach only this test's user folders and registry.
        Dim User As New Dictionary(Of String, String) From {{"HOME", Home}, {"XDG_DATA_HOME", Path.Combine(Home, ".local", "share")}, {"MONO_REGISTRY_PATH", Path.Combine(Root, "registry")}}
        Dim Data As String = Path.Combine(Home, ".local", "share", "BRIROTEC Security", "VeldaVik")
        ' Mono keeps CurrentUser keys as lower-cased folders under ~/.mono/registry, so removing
        ' the settings key shows up as a vanished directory.
        Dim UserKey As String = Path.Combine(Home, ".mono", "registry", "CurrentUser", "software", "brirotec security", "veldavik")
        Dim Target As String = Path.Combine(NewFolder(), "VeldaVik")
        Try
            ' The setup has copied its files, the installer class and its registry tool among them.
            Directory.CreateDirectory(Target)
            ' RegistrySymLink.exe is copied so the uninstall has a second file to remove;
            ' afterwards only CustomInstaller.dll may remain, without VeldaVik.msi or this tool.
            For Each Name As String In {"CustomInstaller.dll", "RegistrySymLink.exe"}
                File.Copy(Path.Combine(BinPath, Name), Path.Combine(Target, Name))
            Next
            Assert.Equal(0, Install(Target, Environment:=User).ExitCode)
            ' What the client keeps for its user: its data folder and settings key.
            Directory.CreateDirectory(Data)
            Directory.CreateDirectory(UserKey)
            ' A user's own folder whose name begins with the product's is not the application's.
            Dim Letters As String = Directory.CreateDirectory(Path.Combine(Home, "Documents", "VeldaVik Letters")).FullName
            File.WriteAllText(Path.Combine(Letters, "letter.txt"), "Dear Bob")
            ' The empty UpgradeCode makes this a full uninstall, unlike the upgrade case above,
            ' and it runs in a host under mono whose dialogs the driver can answer.
            Dim Uninstall = ClientSession.StartHost("mono", "Uninstall", User, {"InstallerHost.exe", "uninstall", Path.Combine(Target, "CustomInstaller.dll"), "/UpgradeCode=", "/TargetDir=" & Target & "/", "/MsiLogFile=" & Path.Combine(Target, "msi.log")})
            Try
                ' The answers come in the order the uninstaller asks: No to keeping the database,
                ' which lets the data folder go, then Yes to confirm.
                Answer(Uninstall.Driver, "Keep your Database?", DialogResult.No)
                Answer(Uninstall.Driver, "Click YES to confirm complete removal", DialogResult.Yes)
                Assert.True(Uninstall.Driver.WaitForEnd())
            Finally
                ' The host gets 30 seconds to exit and is killed otherwise, so a hung dialog does
                ' not outlive the test.
                If Not Uninstall.Host.WaitForExit(30000) Then Uninstall.Host.Kill()
            End Try
            Assert.Equal({"CustomInstaller.dll"}, Directory.GetFiles(Target).Select(AddressOf Path.GetFileName))
            Assert.False(Directory.Exists(Data))
            Assert.True(File.Exists(Path.Combine(Letters, "letter.txt")))
            Assert.False(Directory.Exists(UserKey))
            ' The machine-wide key lives under the redirected MONO_REGISTRY_PATH, not the real
            ' registry.
            Assert.False(Directory.Exists(Path.Combine(Root, "registry", "LocalMachine", "software", "brirotec security", "veldavik")))
        Finally
            ' Root sits at the file-system root, outside NewFolder's folders, so it is deleted
            ' here even when an assert fails.
            If Directory.Exists(Root) Then Directory.Delete(Root, True)
        End Try
    End Sub

    ''' <summary>Waits for the installer's message box that begins with Text and answers it with Choice.</summary>
    Private Shared Sub Answer(Driver As ClientDriver, Text As String, Choice As DialogResult)
        ' Polling until the shown message starts with Text keeps an earlier box with other text
        ' from getting this answer.
        Assert.True(UserSteps.Eventually(Function() Driver.WaitForForm("") AndAlso CStr(Driver.GetValue("", "msgbox_text")).StartsWith(Text), 60))
        Driver.SetValue("", "DialogResult", Choice)
    End Sub
End Class
