Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>
''' The Help and File menus' other jobs: printing, the help beside the exe, About and the
''' library's information, the version check after login, and the trace and installation files
''' e-mailed (to the mail pickup folder); the purchase page when the demonstration is used up.
''' </summary>
Public Class HelpAndVersionTests
    Inherits WithRegisteredClient

    Public Sub New(Fixture As RegisteredClient)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>Waits for the code's own error window (ExceptionForm), returns its message and chooses Continue.</summary>
    Private Shared Function ErrorShown(Driver As ClientDriver) As String
        Assert.True(Driver.WaitForForm("ExceptionForm"))
        ErrorShown = CStr(Driver.GetValue("ExceptionForm", "Exception.Message"))
        Driver.Click("ExceptionForm", "ButtonContinue")
        Assert.True(UserSteps.Eventually(Function() Not Driver.OpenForms().Contains("ExceptionForm")))
    End Function

    ''' <summary>The mail left in the pickup folder (DataPath/Mail) with Subject.</summary>
    Private Function Mail(Subject As String) As String
        Assert.True(UserSteps.Eventually(Function() Mails(Subject).Any))
        Return Mails(Subject).First
    End Function

    ''' <summary>The mails in the pickup folder with Subject.</summary>
    Private Function Mails(Subject As String) As String()
        Dim Folder As String = Path.Combine(Client.DataHome, "BRIROTEC Security", "VeldaVik", "Mail")
        If Not Directory.Exists(Folder) Then Return {}
        Return Directory.GetFiles(Folder, "*.eml").Select(AddressOf File.ReadAllText).Where(Function(Text) Text.Contains("Subject: " & Subject & vbCrLf)).ToArray
    End Function

    ''' <summary>The names in the zip file attached to Mail as Name.</summary>
    Private Shared Function ZipAttached(Mail As String, Name As String) As String()
        Dim Lines() As String = Mail.Split({vbCrLf}, StringSplitOptions.None)
        Dim Base64 = Lines.SkipWhile(Function(Line) Not Line.EndsWith("filename=" & Name)).Skip(1).SkipWhile(Function(Line) Line.Length > 0).Skip(1).TakeWhile(Function(Line) Not Line.StartsWith("--"))
        Using Zip As New ZipArchive(New MemoryStream(Convert.FromBase64String(String.Concat(Base64))))
            Return Zip.Entries.Select(Function(Entry) Entry.FullName).ToArray
        End Using
    End Function

    <Fact>
    Public Sub PrintingWithoutAPrinterEndsInTheCodesErrorPaths()
        ' Printer Setup: Mono's page setup says so, and Print names no printer.
        Driver.Click("MainForm", "FileMenuPrinterSetup")
        Assert.True(Driver.WaitForForm(""))
        Assert.Equal("No printers are installed.", Driver.GetValue("", "msgbox_text"))
        Driver.SetValue("", "DialogResult", DialogResult.OK)
        Assert.True(Driver.WaitFor("MainForm", "FileMenuPrint.Text", "Print ()"))
        ' F12 prints the window: printing fails, into the client's exception window.
        Driver.Key("MainForm", "", Keys.F12)
        Assert.Equal("No printers are installed.", ErrorShown(Driver))
    End Sub

    <Fact>
    Public Sub HelpBesideTheExeHoldsTheContentsAndTheTopicsTheWindowsOpen()
        Dim HelpPath As String = CStr(Driver.GetValue("Util", "HelpPath"))
        Dim Contents As String = File.ReadAllText(Path.Combine(HelpPath, "index.htm"))
        For Each Topic As String In {"MainForm.htm", "LoginForm.htm", "RegistrationForm.htm", "AdminRegistrationForm.htm", "SfxPasswordForm.htm",
                                     "Data_Vault.htm", "Changing_Your_Password.htm", "Settings.htm", "sharing_settings.htm"}
            Assert.True(File.Exists(Path.Combine(HelpPath, Topic)), Topic)
            Assert.Contains("href=""" & Topic & """", Contents)
        Next
        ' F1 asks for the contents: Mono's Help.ShowHelp with a HelpNavigator does nothing.
        Driver.Key("MainForm", "", Keys.F1)
        Assert.Equal({"MainForm"}, Driver.OpenForms())
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndTheLibrarysInformation()
        Driver.Click("MainForm", "HelpMenuAbout")
        Assert.True(Driver.WaitForForm("About"))
        Assert.Equal("VeldaVik", Driver.GetValue("About", "TitleLabel.Text"))
        Assert.Equal("Version 1.0.0", Driver.GetValue("About", "VersionLabel.Text"))
        Driver.Click("About", "LibraryButton")
        Assert.True(Driver.WaitForForm("DLLInfoForm"))
        Assert.StartsWith("PTPLib", CStr(Driver.GetValue("DLLInfoForm", "TextBox.Text")))
        Driver.SetValue("DLLInfoForm", "DialogResult", DialogResult.Cancel)
        Driver.Click("About", "OK")
        Assert.True(UserSteps.Eventually(Function() Driver.OpenForms().Length = 1))
    End Sub

    <Fact>
    Public Sub NewerVersionOnTheDownloadPageIsNoticedAfterLogin()
        Using Server As New Net.HttpListener
            ' The download page, served on a free port of this machine.
            Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            Probe.Start()
            Dim DownloadUrl As String = "http://127.0.0.1:" & CType(Probe.LocalEndpoint, Net.IPEndPoint).Port & "/download.htm"
            Probe.Stop()
            Server.Prefixes.Add(DownloadUrl.Replace("download.htm", ""))
            Server.Start()
            Server.BeginGetContext(Sub(Result)
                                       Try
                                           Dim Request As Net.HttpListenerContext = Server.EndGetContext(Result)
                                           Dim Body() As Byte = Text.Encoding.UTF8.GetBytes("<html><body><h1>Download</h1><p>VeldaVik 1.2.3 is out; 1.0.0 before it.</p></body></html>")
                                           Request.Response.OutputStream.Write(Body, 0, Body.Length)
                                           Request.Response.Close()
                                       Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is Net.HttpListenerException
                                       End Try
                                   End Sub, Nothing)

            ' A newer version named on the page: the title tells it, and Help offers the download
            ' (its item is made visible; Mono's Available doesn't always follow, so it isn't read).
            Driver.Click("MainForm", "ToolStripLogout")
            Assert.True(Driver.WaitFor("MainForm", "ToolStripLogout.Enabled", False))
            Driver.Click("MainForm", "FileMenuLogin")
            Driver.SetValue("Main", "DownloadUrl", DownloadUrl)
            Users.LogIn(Client, Correspondents.Password)
            Assert.True(UserSteps.Eventually(Function() CStr(Driver.GetValue("MainForm", "Text")).EndsWith(" - Version 1.2.3 available")))
            ' It hands the page to the desktop's browser, which Mono can't (it runs no xdg-open).
            Driver.Click("MainForm", "HelpMenuDownload")
            Assert.Equal("Cannot find the specified file", ErrorShown(Driver))
            Assert.Equal("Opening " & DownloadUrl & "...", Driver.GetValue("MainForm", "StatusArea.Text"))
        End Using
    End Sub

    <Fact>
    Public Sub TraceFilesAreMailedToTheDistributor()
        Driver.Click("MainForm", "HelpMenuEmailTrace")
        Dim Sent As String = Mail("VeldaVik Trace file")
        Assert.Contains("To: support@contoso.example" & vbCrLf, Sent)
        Assert.Contains("OwnerID: " & Correspondents.Alice, Sent)
        Assert.Contains("VeldaVik.exe.tra", ZipAttached(Sent, "PTPTrace"))
    End Sub

    <Fact>
    Public Sub InstallationFilesAreMailedAsADraftToAddress()
        ' The setup's copy of its installer lies beside the exe, as installed.
        Dim Installer As String = Path.Combine(Programs.BinPath, "VeldaVik.msi")
        File.Copy(Path.Combine(Client.UserFolder, "VeldaVik", "VeldaVik.msi"), Installer, True)
        Try
            Driver.Click("MainForm", "ToolStripSendInstall")
            Dim Sent As String = Mail("VeldaVik Installation file")
            Assert.Contains("X-Unsent: 1" & vbCrLf, Sent)
            Assert.Contains("This file was sent to you by " & Correspondents.Alice & ".", Sent)
            Assert.Equal({"VeldaVik.msi"}, ZipAttached(Sent, "VeldaVik"))
            ' Again in the same session: the zip mailed first is written anew.
            VaultSteps.Idle(Driver)
            Driver.Click("MainForm", "ToolStripSendInstall")
            Assert.True(UserSteps.Eventually(Function() Mails("VeldaVik Installation file").Length = 2))
        Finally
            File.Delete(Installer)
        End Try
    End Sub

    <Fact>
    Public Sub PurchasePageOpensWhenTheDemonstrationIsUsedUp()
        Using User = UserSteps.NewUser()
            Dim Files() As String = Enumerable.Range(1, 10).Select(Function(Index) "file" & Index & ".txt").ToArray
            UserSteps.WorkIn(User, "purchase", Files)
            ' Each encryption uses one of the ten demonstration operations the setup recorded.
            For Index As Integer = 1 To 10
                SelectOnly(User.Driver, "FileListBox", Files(Index - 1))
                UserSteps.Choose(User.Driver, "FileListContextAdd")
                Assert.True(User.Driver.WaitFor("MainForm", "ProcessingListBox.Items.Count", 1))
                User.Driver.Click("MainForm", "ToolStripEncrypt")
                Assert.True(UserSteps.Eventually(Function() CStr(User.Driver.GetValue("MainForm", "Text")).EndsWith("(" & 10 - Index & " Encryptions remain in Demonstration)")))
            Next
            Assert.True(User.Driver.WaitForForm("PurchaseForm"))
            Assert.Equal("VeldaVik Purchase License", User.Driver.GetValue("PurchaseForm", "Text"))
            ' No more encryptions.
            User.Driver.Click("MainForm", "ToolStripEncrypt")
            Assert.True(User.Driver.WaitFor("MainForm", "StatusArea.Text", "No Encryptions remain in Demonstration."))
        End Using
    End Sub
End Class
