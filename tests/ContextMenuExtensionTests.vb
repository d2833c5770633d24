Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The Explorer context-menu extension (003), run by the Explorer stand-in as Explorer runs it. Its
''' failures go to the event log, which Mono keeps in a folder under MONO_EVENTLOG_TYPE=local:.
''' </summary>
Public Class ContextMenuExtensionTests
    Implements IClassFixture(Of RegisteredUser)

    Private ReadOnly User As RegisteredUser
    Private ReadOnly Selection() As String

    Public Sub New(User As RegisteredUser)
        Me.User = User
        Dim Folder As String = Programs.NewFolder()
        Selection = {Path.Combine(Folder, "a.txt"), Path.Combine(Folder, "b.txt")}
        For Each Selected As String In Selection
            File.WriteAllText(Selected, Path.GetFileName(Selected))
        Next
    End Sub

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
        Assert.Contains("2:" & Path.Combine(Folder, "VeldaVik.exe"), Logged)
    End Sub

    <Fact>
    Public Sub EncryptVerbStartsTheClientWhichEncryptsForTheChosenContact()
        ' With no client running, the extension starts one with the verb and the selection. Under
        ' Mono it runs on the extension's runtime (mono), where a test can't drive it: it is seen,
        ' through its trace, taking the selection onto its processing list and asking for the login.
        Dim TraceFile As String = Path.Combine(Programs.BinPath, "VeldaVik.exe.tra")
        Dim Trace As String = ""
        Dim StartInfo As New ProcessStartInfo("mono", """" & Path.Combine(Programs.BinPath, "ExplorerHost.exe") & """ --verb=encrypt " & String.Join(" ", Selection))
        StartInfo.UseShellExecute = False
        StartInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        For Each Variable In User.Environment
            StartInfo.EnvironmentVariables(Variable.Key) = Variable.Value
        Next
        Dim Started As Date = Now
        Try
            Using Explorer As Process = Process.Start(StartInfo)
                Assert.True(Explorer.WaitForExit(60000))
            End Using
            Do Until Trace.Contains("LoginForm.DisplayStatus: Enter your password.") OrElse Now > Started.AddSeconds(60)
                Threading.Thread.Sleep(500)
                If File.GetLastWriteTime(TraceFile) >= Started Then
                    Using Reader As New StreamReader(New FileStream(TraceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                        Trace = Reader.ReadToEnd()
                    End Using
                End If
            Loop
        Finally
            Programs.EndProcesses("/encrypt=" & Selection(0))
        End Try
        For Each Selected As String In Selection
            Assert.Contains("MainForm.AddFileToProcessingList: file=" & Path.GetFileName(Selected) & ";path=" & Path.GetDirectoryName(Selected), Trace)
        Next
        Assert.Contains("LoginForm.DisplayStatus: Enter your password.", Trace)
        Dim Container As String
        ' The client started so, once logged in, asks for the contact and encrypts for it.
        Using Client As ClientSession = User.LogIn("/encrypt=" & String.Join("|", Selection))
            Assert.True(Client.Driver.WaitForForm("MessageForm"))
            Client.Driver.SetValue("MessageForm", "DialogResult", DialogResult.OK)
            Assert.True(Client.Driver.WaitForForm("ContactSelectForm"))
            Client.Driver.SetValue("ContactSelectForm", "ContactBox.SelectedIndex", 0)
            Client.Driver.Invoke("ContactSelectForm", "Ok_Button_Click", Nothing, Nothing)
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
            ' The container is named after the first file, in the working folder: the one the
            ' client remembered from its last run, which its start-up settings put back.
            Container = Path.Combine(CStr(Client.Driver.GetValue("PTPFunctions", "WorkingPath")).Replace("\", "/"), "a.ptpz")
        End Using
        Using Encrypted As ZipArchive = ZipFile.OpenRead(Container)
            Assert.Equal({"a.ptp", "b.ptp"}, Encrypted.Entries.Select(Function(Entry) Entry.Name).OrderBy(Function(Name) Name))
        End Using
    End Sub

    <Fact>
    Public Sub AddToProcessingListVerbReachesTheRunningClient()
        Try
            Using Client As ClientSession = User.LogIn()
                Assert.Contains("executed addpl: True", Programs.Run("ExplorerHost.exe", "--verb=addpl " & String.Join(" ", Selection)).Output)
                Assert.True(Client.Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 2))
                Assert.Equal(Path.GetFileName(Selection(1)), Client.Driver.GetValue("MainForm", "ProcessingListBox.Items(1).Text"))
            End Using
        Finally
            ' A client that the extension started, not finding this one by its name.
            Programs.EndProcesses(Selection(0))
        End Try
    End Sub

    Private Shared Function Verbs(Menu As String) As String
        Return String.Join(" ", Regex.Matches(Menu, "\[(.*)\]|----").Cast(Of Match).Select(Function(Found) If(Found.Value = "----", "-", Found.Groups(1).Value)))
    End Function

    Private Shared Function EventLog(Folder As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Folder, "eventlog")}}
    End Function
End Class
