Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class CustomInstallerTests
    Private Const ProductKey As String = "SOFTWARE\BRIROTEC Security\VeldaVik"

    Public Sub New()
        Registry.LocalMachine.DeleteSubKeyTree(ProductKey, False)
    End Sub

    <Fact>
    Public Sub InstallRecordsStateAndWritesTheValuesTheClientReads()
        Dim Target As String = NewFolder()
        Dim Result = Install(Target)
        Assert.True(Result.ExitCode = 0, Result.Output)
        Assert.True(File.Exists(Path.Combine(Target, "CustomInstaller.InstallState")))
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(ProductKey)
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
        Assert.Null(Registry.LocalMachine.OpenSubKey(ProductKey))
    End Sub

    <Fact>
    Public Sub UpgradeUninstallRemovesTheEventLogMessageFile()
        Dim Target As String = NewFolder()
        Assert.Equal(0, Install(Target).ExitCode)
        File.WriteAllText(Path.Combine(Target, "EventLogMsgs.dll"), "")
        Dim Result = Run("InstallerHost.exe", "uninstall CustomInstaller.dll /UpgradeCode={7D1F} /TargetDir=" & Target & "/ /MsiLogFile=" & Path.Combine(Target, "msi.log"))
        Assert.True(Result.ExitCode = 0, Result.Output)
        Assert.False(File.Exists(Path.Combine(Target, "EventLogMsgs.dll")))
        Assert.True(File.Exists(Path.Combine(Target, "VeldaVik.msi")))
    End Sub
End Class
