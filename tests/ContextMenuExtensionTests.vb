Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The Explorer context-menu extension (003), run by the Explorer stand-in as Explorer runs it. Its
''' failures go to the event log, which Mono keeps in a folder under MONO_EVENTLOG_TYPE=local:.
''' </summary>
Public Class ContextMenuExtensionTests
    <Fact>
    Public Sub MenuFollowsTheSelection()
        Dim One As String = Programs.Run("ExplorerHost.exe", "/tmp/a.txt").Output
        Assert.Equal("parentitem addpl addvault - sign sign-mail - encrypt encrypt-mail - encryptsfx encryptsfx-mail", Verbs(One))
        Assert.Contains("  Encrypt 'a.txt' [encrypt]", One)
        Assert.Contains("  Add 3 items to Vault [addvault]", Programs.Run("ExplorerHost.exe", "/tmp/a.txt /tmp/b.txt /tmp/c").Output)
        ' Only a single .ptp file is offered for decryption, whatever the case of its extension.
        Dim Ptp As String = Programs.Run("ExplorerHost.exe", "/tmp/a.PTP").Output
        Assert.Equal("parentitem addpl addvault - decrypt", Verbs(Ptp))
        Assert.Contains("  Decrypt 'a.PTP' [decrypt]", Ptp)
        Assert.Contains("[sign]", Programs.Run("ExplorerHost.exe", "/tmp/a.ptp /tmp/b.ptp").Output)
        ' A drive root has no file name and gets no menu.
        Assert.Equal("(no menu)", Programs.Run("ExplorerHost.exe", "/").Output.Trim())
    End Sub

    <Fact>
    Public Sub DrawingWritesTheMenuImage()
        Dim Folder As String = Programs.NewFolder()
        Dim Image As String = Path.Combine(Folder, "menu.png")
        Dim Result = Programs.Run("ExplorerHost.exe", "--draw=" & Image & " /tmp/a.txt", Environment:=EventLog(Folder))
        Assert.Equal(0, Result.ExitCode)
        Using Drawn As New Bitmap(Image)
            Assert.True(Drawn.Width > Drawn.Height, "the submenu is drawn beside its parent item")
        End Using
        ' Every item's image is found among the resources and drawn without error.
        Assert.Empty(Directory.GetFiles(Folder, "*.log", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub ExecutingAVerbStartsTheClientWithTheVerbAndTheSelection()
        ' A copy of the extension with no client beside it: the start fails, and the extension logs
        ' the command line it gave.
        Dim Folder As String = Programs.NewFolder()
        For Each Name As String In {"ExplorerHost.exe", "LogicNP.EZShellExtensions.dll", "PTPContextMenuExtension.dll", "RemotingProxy.dll"}
            File.Copy(Path.Combine(Programs.BinPath, Name), Path.Combine(Folder, Name))
        Next
        Dim Result = Programs.Run(Path.Combine(Folder, "ExplorerHost.exe"), "--verb=encrypt --shift /tmp/a.txt /tmp/b.txt", Environment:=EventLog(Folder))
        Assert.Contains("executed encrypt: True", Result.Output)
        Dim Logged As String = String.Concat(Directory.GetFiles(Folder, "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
        Assert.Contains("CommandLine='/encrypt+shift=""/tmp/a.txt|/tmp/b.txt""'", Logged)
        Assert.Contains("2:" & Folder & "\VeldaVik.exe", Logged)
    End Sub

    Private Shared Function Verbs(Menu As String) As String
        Return String.Join(" ", Regex.Matches(Menu, "\[(.*)\]|----").Cast(Of Match).Select(Function(Found) If(Found.Value = "----", "-", Found.Groups(1).Value)))
    End Function

    Private Shared Function EventLog(Folder As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Folder, "eventlog")}}
    End Function
End Class
