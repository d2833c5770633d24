Imports System.IO
Imports Xunit

''' <summary>
''' Operations that the other parts hand to the running client over remoting (RemoteAccess.rem, at
''' the address PTPContextMenuExtension.dll.config names), and a second start with /ss that hands
''' its request on the same way.
''' </summary>
Public Class RemotingTests
    ''' <summary>The running client's RemoteAccess, as the Explorer extension reaches it.</summary>
    Private Shared Function RunningClient() As RemotingProxy.RemoteAccess
        Dim Config = XDocument.Load(Path.Combine(Programs.BinPath, "PTPContextMenuExtension.dll.config"))
        Return CType(Activator.GetObject(GetType(RemotingProxy.RemoteAccess), Config.Descendants("wellknown").First.@url), RemotingProxy.RemoteAccess)
    End Function

    ''' <summary>Sends an operation to the running client; answers its consent prompt (and picks the contact for an encryption).</summary>
    Private Shared Function Send(Client As ClientSession, Operation As String, FileName As String, Optional Answer As Integer = 0, Optional Contact As String = Nothing) As String
        Client.Driver.SetValue("MainForm", "StatusArea.Text", "")
        RunningClient().SetContextMenuOperation(Operation, FileName, Path.GetDirectoryName(FileName), True)
        Assert.True(Client.Driver.WaitForForm("MessageForm"))
        Dim Prompt = Client.Driver.GetValue("MessageForm", "MessageBox.Text")
        Client.Driver.Click("MessageForm", "ButtonLayoutPanel.Controls(" & Answer & ")")
        If Contact IsNot Nothing Then
            Assert.True(Client.Driver.WaitForForm("ContactSelectForm"))
            Client.Driver.SetValue("ContactSelectForm", "ContactBox.SelectedItem", Contact)
            Client.Driver.Click("ContactSelectForm", "ButtonLayoutPanel.Controls(0)")
        End If
        Return Prompt
    End Function

    <Fact>
    Public Sub AliceSendsHerFilesFromTheExplorerAndConsentsToEachOperation()
        Dim Users = Correspondents.Make()
        Dim Letter As String = WriteFile(Users.Alice, "letter"), Notice As String = WriteFile(Users.Alice, "notice")
        Using Client As ClientSession = Login(Users.Alice)
            ' Added to the processing list without a prompt.
            RunningClient().SetContextMenuOperation("addpl", Letter & "|" & Notice, WorkFolder(Users.Alice), True)
            Assert.True(Client.Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 2))
            ' Declined: nothing is done and the list is cleared.
            Assert.Equal("Proceed with SIGN operation?", Send(Client, "sign", Notice, 1))
            Assert.True(Client.Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 0))
            Assert.Equal("Proceed with SIGN operation?", Send(Client, "sign", Notice))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Signing complete."))
            Assert.Equal("Proceed with ENCRYPT operation?", Send(Client, "encrypt", Letter, 0, Bob))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
            Assert.Equal("Proceed with SIGN & MAIL operation?", Send(Client, "sign-mail", Notice))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Signing complete."))
            Assert.Equal("Proceed with ENCRYPT & MAIL operation?", Send(Client, "encrypt-mail", Letter, 0, Bob))
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
        End Using
        Assert.True(File.Exists(Path.Combine(WorkFolder(Users.Alice), "notice.ptp")))
        Assert.True(File.Exists(Path.Combine(WorkFolder(Users.Alice), "letter.ptp")))
        Assert.Equal(2, Directory.GetFiles(Path.Combine(DataFolder(Users.Alice), "Mail"), "*.eml").Length)

        ' Bob decrypts what he received where it lies.
        Using Client As ClientSession = Login(Users.Bob)
            For Each Name As String In {"letter", "notice"}
                File.Copy(Path.Combine(WorkFolder(Users.Alice), Name & ".ptp"), Path.Combine(WorkFolder(Users.Bob), Name & ".ptp"))
                Assert.Equal("Proceed with DECRYPT operation?", Send(Client, "decrypt", Path.Combine(WorkFolder(Users.Bob), Name & ".ptp")))
                Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Decryption complete."))
                Assert.Equal("The text of " & Name, File.ReadAllText(Path.Combine(WorkFolder(Users.Bob), Name)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ASecondStartWithSsHandsItsRequestToTheRunningClient()
        Dim Users = Correspondents.Make()
        Dim Sealed As String = WriteFile(Users.Bob, "letter.ptp")
        Dim Started As Date = Now
        Using First As Process = Start(Users.Bob, "/pw=" & Password)
            Try
                Assert.True(WaitForTrace(Started, "MainForm.DisplayStatus: Ready!"))
                ' The second start finds the first by its name, hands the request over remoting and ends.
                Using Again As Process = Start(Users.Bob, "/ss", "/decrypt=" & Sealed)
                    Assert.True(Again.WaitForExit(60000))
                End Using
                Assert.True(WaitForTrace(Started, "OnContextMenuOperation: decrypt=" & Sealed, "AutoAction queued", "MainForm.CheckAutoAction: decrypt", "Proceed with \b DECRYPT\b0  operation?"))
            Finally
                First.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Starts the client as its README does (bin/VeldaVik, the runtime named after the product) for a user.</summary>
    Private Shared Function Start(UserFolder As String, ParamArray Arguments() As String) As Process
        Dim StartInfo As New ProcessStartInfo(Path.Combine(Programs.BinPath, "VeldaVik"), String.Join(" ", {Path.Combine(Programs.BinPath, "VeldaVik.exe")}.Concat(Arguments).Select(Function(Argument) """" & Argument & """")))
        StartInfo.UseShellExecute = False
        For Each Variable In {("MONO_IOMAP", "all"), ("XDG_DATA_HOME", Path.Combine(UserFolder, ".local", "share")), ("XDG_CONFIG_HOME", Path.Combine(UserFolder, ".config")), ("MONO_REGISTRY_PATH", Path.Combine(UserFolder, "registry"))}
            StartInfo.EnvironmentVariables(Variable.Item1) = Variable.Item2
        Next
        Return Process.Start(StartInfo)
    End Function

    ''' <summary>Waits until one of the client's trace files written since Started holds the lines, in this order.</summary>
    Private Shared Function WaitForTrace(Started As Date, ParamArray Lines() As String) As Boolean
        Dim Until As Date = Now.AddSeconds(60)
        Do
            For Each TraceFile As String In Directory.GetFiles(Programs.BinPath, "VeldaVik.exe.tra*").Where(Function(Name) File.GetLastWriteTime(Name) >= Started)
                Using Reader As New StreamReader(New FileStream(TraceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    Dim Trace As String = Reader.ReadToEnd, At As Integer = 0
                    If Lines.All(Function(Line)
                                     At = Trace.IndexOf(Line, At, StringComparison.Ordinal)
                                     Return At >= 0
                                 End Function) Then Return True
                End Using
            Next
            Threading.Thread.Sleep(500)
        Loop Until Now > Until
        Return False
    End Function
End Class
