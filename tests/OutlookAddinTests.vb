Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports AddinExpress.MSO
Imports Xunit

''' <summary>
''' The Outlook add-in (007) in the in-memory Outlook, driven as Outlook drives it. The add-in stays
''' off until the client sets EmailEnabled: a user turns "Enable Outlook Integration" on in the
''' client's Settings (<see cref="OutlookUser"/>). Its jobs then run up to the client call or the
''' first release of an Outlook object, which isn't a COM object here.
''' </summary>
Public Class OutlookAddinTests
    Implements IClassFixture(Of OutlookUser)

    Private ReadOnly Enabled As OutlookUser

    Public Sub New(Enabled As OutlookUser)
        Me.Enabled = Enabled
    End Sub

    <Fact>
    Public Sub StartupWithoutEmailEnabledTakesOutTheAddinsBarsAndTabs()
        ' A user for whom the client never ran: no EmailEnabled.
        Dim UserFolder As String = Programs.NewFolder()
        Dim TraceFile As String = Path.Combine(Programs.BinPath, "DalveLix.dll.tra")
        Dim Started As Date = Now.AddSeconds(-1)
        Dim Result = Programs.Run("OutlookHost.exe", "start", Environment:=New Dictionary(Of String, String) From {{"HOME", UserFolder}})
        Assert.True(Result.ExitCode = 0, Result.Output)
        Assert.DoesNotContain("  ! ", Result.Output)
        Assert.True(File.GetLastWriteTime(TraceFile) >= Started, "the add-in opened its trace")
        Dim Trace As String = File.ReadAllText(TraceFile)
        Assert.Contains("OutLook Version        =16.0.0.0", Trace)
        Assert.Contains("AddInEnabled           =False", Trace)
        ' The explorer tab, with the label that starts the client, is gone: the client isn't started.
        Assert.Contains("click ExplorerRTLabel: not shown", Result.Output)
        Assert.DoesNotContain("RunProcess", Trace)
    End Sub

    <Fact>
    Public Sub EncryptionTogglesExcludeEachOtherAndShowOnTheirTwins()
        Dim Addin As New DalveLix.AddinModule
        ' Images alone presses Attachments with it, on the toolbar and its menu twin.
        Click(Addin, "ExplorerTBEncryptImages")
        Assert.Equal(ADXMsoButtonState.adxMsoButtonDown, Control(Addin, "ExplorerTBEncryptAttachments").State)
        Assert.Equal(ADXMsoButtonState.adxMsoButtonDown, Control(Addin, "ExplorerMBEncryptImages").State)
        ' Contents releases Attachments.
        Click(Addin, "ExplorerTBEncryptContents")
        Assert.Equal(ADXMsoButtonState.adxMsoButtonDown, Control(Addin, "ExplorerMBEncryptContents").State)
        Assert.Equal(ADXMsoButtonState.adxMsoButtonUp, Control(Addin, "ExplorerTBEncryptAttachments").State)
        Assert.Equal(ADXMsoButtonState.adxMsoButtonUp, Control(Addin, "ExplorerMBEncryptAttachments").State)
        ' Releasing Contents with Attachments up leaves Images nothing to go with.
        Click(Addin, "ExplorerMBEncryptContents")
        Assert.Equal(ADXMsoButtonState.adxMsoButtonUp, Control(Addin, "ExplorerTBEncryptContents").State)
        Assert.Equal(ADXMsoButtonState.adxMsoButtonUp, Control(Addin, "ExplorerTBEncryptImages").State)
        ' The ribbon's choice is shown on the toolbar, whose states are the ones kept.
        Click(Addin, "ExplorerRTEncryptAttachments")
        Assert.Equal(ADXMsoButtonState.adxMsoButtonDown, Control(Addin, "ExplorerTBEncryptAttachments").State)
    End Sub

    <Fact>
    Public Sub ContactSettingsAreWrittenAndReadBackPerAddress()
        ' With the add-in on, start-up takes the MAPI namespace that the contact tab's buttons use.
        Dim Output As String = Host("contact", Enabled.User.Environment)
        ' E-mail 2 is chosen and given Attachments; E-mail 1 then shows its own choice again.
        Assert.Contains("click InspectorRTContactEmail1" & vbLf & "  InspectorRTContactEmail=E-mail(1), InspectorRTContactEncryptAll=Pressed, InspectorRTContactEncryptAttachments=Released", Output)
        ' Under the names the send looks the contact's choices up by.
        Assert.Contains("contact Bob Example: PTP Contact=, PTP Encrypt Contents=True, PTP Encrypt Attachments=False, PTP Contact 2=, PTP Encrypt Contents 2=False, PTP Encrypt Attachments 2=True", Output)
    End Sub

    <Fact>
    Public Sub ExplorerAdaptsToTheFolderAndTheSelection()
        Dim Output As String = Host("explorer", Enabled.User.Environment)
        ' A contact folder hides the option groups, another folder without mail the whole tab.
        Assert.Contains("ExplorerFolderSwitch Contacts" & vbLf & "  ExplorerRibbonTab=Shown, ExplorerRTEncryptionOptions=Hidden, ExplorerRTDecryptionOptions=Hidden", Output)
        Assert.Contains("ExplorerFolderSwitch Calendar" & vbLf & "  ExplorerRibbonTab=Hidden", Output)
        Assert.Contains("ExplorerFolderSwitch Inbox" & vbLf & "  ExplorerRibbonTab=Shown, ExplorerRTEncryptionOptions=Shown, ExplorerRTDecryptionOptions=Shown", Output)
        ' A selected mail with a .ptp offers Decrypt Message; then the release of the item ends the
        ' handler.
        Assert.Contains("ExplorerSelectionChange" & vbLf & "  ! ArgumentException: Value must be a Com object." & vbLf & "Parameter name: o (at DalveLix.AddinModule.PostException)" & vbLf & "  ExplorerRTDecryptMessage=Shown", Output)
    End Sub

    <Fact>
    Public Sub NewMailAndDecryptMessageStopAtAReleaseBeforeTheClientCall()
        For Each Job As String In {"newmail", "decrypt"}
            Dim Output As String = Host(Job, Enabled.User.Environment)
            Dim Trace As String = File.ReadAllText(Path.Combine(Programs.BinPath, "DalveLix.dll.tra"))
            Assert.Contains("Value must be a Com object." & vbLf & "Parameter name: o" & vbLf & "  at System.Runtime.InteropServices.Marshal.ReleaseComObject", Trace)
            Assert.Contains("at DalveLix.AddinModule.NewMail (System.String entryIDCollection, System.Boolean ForceDecrypt)", Trace)
            Assert.DoesNotContain("RunProcess", Trace)
            Assert.Contains("mail ""Encrypted"" in Inbox, to Example User: <p>This message is encrypted.</p>" & vbLf & "  attachments: MessageContent.ptp", Output)
        Next
    End Sub

    <Fact>
    Public Sub SendAndSendKeyFileAskTheRunningClientForItsLicence()
        Dim Jobs As New List(Of Task(Of String))
        Dim Trace As String = ""
        Try
            Using Client As ClientSession = Enabled.User.LogIn()
                ' Both wait for the client's signal "PTPOutLook", which doesn't cross processes
                ' here, as long as the client runs.
                Jobs.Add(Task.Run(Function() Host("send", Enabled.User.Environment)))
                Jobs.Add(Task.Run(Function() Host("keyfile", Enabled.User.Environment)))
                Dim Until As Date = Now.AddSeconds(60)
                Do Until Regex.Matches(Trace, "checklicense=").Count >= 2 OrElse Now > Until
                    Threading.Thread.Sleep(500)
                    Trace = Client.Driver.TraceText
                Loop
            End Using
            Assert.True(Task.WaitAll(Jobs.ToArray, 60000))
        Finally
            ' With no client found by its name, the add-in starts one.
            EndProcesses(Path.Combine(Programs.BinPath, "OutlookHost.exe"))
            EndProcesses(Path.Combine(Programs.BinPath, "VeldaVik.exe") & " /lo")
        End Try
        ' The client, logged in, took both calls (whose trace lines may interleave); they end when it does.
        ' A call that comes while the other holds the client's lock fails there, and the add-in sends it again.
        Assert.InRange(Regex.Matches(Trace, "OnContextMenuOperation: checklicense=").Count, 2, 3)
        For Each Output As String In Jobs.Select(Function(Job) Job.Result)
            Assert.Contains("Client did not respond.", Output)
        Next
        ' On a send, OK sends the mail as it was written.
        Assert.Contains("mail ""Figures"" in Sent Items, to Bob Example, sent: <p>Here are the figures.</p>" & vbLf & "  attachments: Report.txt", Jobs(0).Result)
    End Sub

    <Fact>
    Public Sub TheClientSignalsTheAddinOnceItHasCheckedItsLicence()
        Using Client As ClientSession = Enabled.User.LogIn()
            ' The add-in's event, made where it is seen here: Mono's named events don't cross processes.
            Dim Signal As Threading.EventWaitHandle = Client.Driver.NewEvent("PTPOutLook")
            Dim Url As String = XDocument.Load(Path.Combine(Programs.BinPath, "DalveLix.dll.config")).Descendants("wellknown").First.@url
            CType(Activator.GetObject(GetType(RemotingProxy.RemoteAccess), Url), RemotingProxy.RemoteAccess).SetContextMenuOperation("checklicense", "", "", True)
            Assert.True(Signal.WaitOne(30000))
        End Using
    End Sub

    <Fact>
    Public Sub StartUpStartsTheClientFromTheLabel()
        ' A user of its own: the client that the label starts has settings apart from the tests'
        ' runs of it, and it writes their EmailEnabled (off) when it starts.
        Dim Own As New OutlookUser
        Dim Started As Date = Now
        Dim Job As Task(Of String) = Task.Run(Function() Host("start", Own.User.Environment))
        Try
            ' No client runs, so the label's RunProcess starts one, which asks for the login.
            Do Until ClientTrace(Started).Contains("LoginForm.DisplayStatus: Enter your password.") OrElse Job.IsCompleted OrElse Now > Started.AddSeconds(60)
                Threading.Thread.Sleep(500)
            Loop
        Finally
            ' It holds the host's output open until it ends.
            EndProcesses(Path.Combine(Programs.BinPath, "VeldaVik.exe") & " /lo")
        End Try
        Dim Output As String = Job.Result
        Assert.True(ClientTrace(Started).Contains("LoginForm.DisplayStatus: Enter your password."), Output)
        ' Start-up lists the folders up to the first release; the client's signal doesn't reach the
        ' add-in, which waits ClientStartTimeout for it; shutdown stops at its first release,
        ' before it saves the toggle states.
        Assert.Contains("AddinStartupComplete" & vbLf & "  ! ArgumentException: Value must be a Com object." & vbLf & "Parameter name: o (at System.Runtime.InteropServices.Marshal.ReleaseComObject in DalveLix.AddinModule.FindFolder)", Output)
        Assert.Contains("click ExplorerRTLabel" & vbLf & "  dialog ""DalveLix"": DalveLix Client did not start.", Output)
        Assert.Contains("(at System.Runtime.InteropServices.Marshal.ReleaseComObject in DalveLix.AddinModule.AddinModule_AddinBeginShutdown)", Output)
    End Sub

    ''' <summary>Runs a job of the host for the user whose environment is given; the add-in is on.</summary>
    Private Shared Function Host(Job As String, Environment As Dictionary(Of String, String)) As String
        Dim Result = Programs.Run("OutlookHost.exe", Job, Environment:=Environment)
        Assert.True(Result.ExitCode = 0, Result.Output)
        Assert.Contains("EmailEnabled (set by the client) = True", Result.Output)
        Return Result.Output
    End Function

    ''' <summary>The client's trace, of its last start if that was after Since.</summary>
    Private Shared Function ClientTrace(Optional Since As Date = Nothing) As String
        Dim TraceFile As String = Path.Combine(Programs.BinPath, "VeldaVik.exe.tra")
        If File.GetLastWriteTime(TraceFile) < Since Then Return ""
        Using Reader As New StreamReader(New FileStream(TraceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return Reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' One of the add-in's controls, by its name in the designer code.
    ''' </summary>
    Private Shared Function Control(Addin As DalveLix.AddinModule, Name As String) As Object
        Return GetType(DalveLix.AddinModule).GetProperty(Name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Addin)
    End Function

    Private Shared Sub Click(Addin As DalveLix.AddinModule, Name As String)
        Control(Addin, Name).PerformClick()
    End Sub
End Class

''' <summary>
''' A registered user (a Demonstration user, as the engine stand-in makes everyone) who turned
''' "Enable Outlook Integration" on in the client's Settings and saved them: the client writes
''' EmailEnabled to the user's registry (under HOME), where the add-in reads it.
''' </summary>
Public NotInheritable Class OutlookUser
    Public ReadOnly User As New RegisteredUser

    Public Sub New()
        Using Client As ClientSession = User.LogIn()
            Client.Driver.Click("MainForm", "ToolStripSettings")
            Assert.True(Client.Driver.WaitForForm("SettingsForm"))
            Client.Driver.Click("SettingsForm", "EmailEnabledBox")
            Assert.True(Client.Driver.WaitFor("SettingsForm", "EmailEnabledBox.Checked", True))
            ' The shortest wait for a client that the add-in starts.
            Client.Driver.SetValue("SettingsForm", "LoginTimeoutBox.Value", 10D)
            Client.Driver.SetValue("SettingsForm", "StartTimeoutBox.Value", 10D)
            Client.Driver.Click("SettingsForm", "ButtonOK")
            Client.Driver.Click("MainForm", "SettingsMenuSave")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Settings have been saved..."))
            ' Mono writes a change of the registry to its file a few seconds later.
            Dim Values As String = Path.Combine(User.Folder, ".mono", "registry", "CurrentUser", "software", "brirotec security", "veldavik", "values.xml")
            Dim Until As Date = Now.AddSeconds(30)
            Do Until File.Exists(Values) AndAlso File.ReadAllText(Values).Contains("<value name=""EmailEnabled""" & vbLf & "type=""string"">True</value>")
                Assert.True(Now < Until, "EmailEnabled is written")
                Threading.Thread.Sleep(200)
            Loop
        End Using
    End Sub
End Class
