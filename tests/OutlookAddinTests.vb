Imports System.IO
Imports System.Reflection
Imports AddinExpress.MSO
Imports OutlookHost
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Xunit

''' <summary>
''' The Outlook add-in (007) in the in-memory Outlook, driven as Outlook drives it. The add-in stays
''' off until the client sets EmailEnabled from its own settings and licence, which nothing here
''' does; a job whose handler opens with that check is not run past it. The tests that go further
''' begin behind the check, in handlers that don't make it.
''' </summary>
Public Class OutlookAddinTests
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
        Dim App As New OutlookApplication("16.0.0.0")
        Dim Addin As New DalveLix.AddinModule
        Addin.HostApplication = App
        ' The contact tab stays while the add-in is off; begun behind the check, with the MAPI
        ' namespace that start-up takes past it.
        GetType(DalveLix.AddinModule).GetField("OutLookNS", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Addin, App.GetNamespace("MAPI"))
        Dim Bob As OutlookContactItem = App.Session.Contacts.NewContact
        Bob.FullName = "Bob Example"
        Bob.Email1Address = "bob@example.org"
        Bob.Email2Address = "bob@work.example.org"
        Bob.Save()
        App.Inspector = New OutlookInspector(Bob)

        Click(Addin, "InspectorRTContactEncryptAll")
        Click(Addin, "InspectorRTContactEmail")
        Assert.Equal(2, Control(Addin, "InspectorRTContactEmail").Tag)
        Assert.False(Control(Addin, "InspectorRTContactEncryptAll").Pressed)
        Click(Addin, "InspectorRTContactEncryptAttachments")

        Click(Addin, "InspectorRTContactEmail1")
        Assert.True(Control(Addin, "InspectorRTContactEncryptAll").Pressed)
        Assert.False(Control(Addin, "InspectorRTContactEncryptAttachments").Pressed)
        Click(Addin, "InspectorRTContactEmail2")
        Assert.False(Control(Addin, "InspectorRTContactEncryptAll").Pressed)
        Assert.True(Control(Addin, "InspectorRTContactEncryptAttachments").Pressed)
        ' The names the send looks the contact's choices up by, in any case.
        Dim Saved As Outlook.UserProperties = CType(App.Session.GetItemFromID(Bob.EntryID), Outlook.ContactItem).UserProperties
        Assert.Equal(True, Saved.Find("ptp encrypt contents").Value)
        Assert.Equal(True, Saved.Find("ptp encrypt attachments 2").Value)
        Assert.NotNull(Saved.Find("ptp contact 2"))
    End Sub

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
