' STAND-IN for Outlook's part in running the add-in (007_DalveLix), not part of the product: an
' example host. As Outlook does, it loads the add-in's module from DalveLix.dll by its ProgId, hands
' it the in-memory Outlook (InMemoryOutlook.vb) as HostApplication and raises AddinInitialize and
' AddinStartupComplete; then it raises the event or clicks the control that the job named on its
' command line starts from, and shuts the add-in down. It prints what happens:
'   OutlookHost <job> [/Version=16.0.0.0] [/Answer=OK|Cancel|Yes|No]
' Jobs: start, toggles, compose, contact, explorer, contextmenu, send, newmail, decrypt, keyfile.
' Controls are found by their names in the add-in's designer code. A dialog the add-in shows is
' printed and answered with /Answer (default OK), as its user would. An exception that the add-in
' lets out of an event is printed, as Outlook drops it, and the host goes on.
Imports System.IO
Imports System.Reflection
Imports AddinExpress.MSO

''' <summary>
''' Sets up the in-memory Outlook from the options, creates the module from the assembly type whose
''' ProgIdAttribute matches AddinProgId, then drives every job through a few shared helpers. App,
''' Addin and Events must be set before any helper runs, since each one reads them. Raise prints an
''' event name and runs it, catching what escapes. Click and Show find controls by reflection on the
''' module's properties, and Shown decides visibility by walking each container root through Shows
''' (version rules) and Holds (visible nesting). After the job, Quit is always raised, but
''' AddinBeginShutdown and AddinFinalize only under Normal shutdown behavior.
''' </summary>
Module Main

    Private Const AddinFile As String = "DalveLix.dll"
    Private Const AddinProgId As String = "OutLookAddIn.AddinModule"

    Private Addin As ADXAddinModule
    Private Events As ADXOutlookAppEvents
    Private App As OutlookApplication
    Private Answer As DialogResult = DialogResult.OK

    <STAThread>
    Function Main(Arguments() As String) As Integer
        If Arguments.Length < 1 Then
            Console.Error.WriteLine("usage: OutlookHost start|toggles|compose|contact|explorer|contextmenu|send|newmail|decrypt|keyfile [/Version=16.0.0.0] [/Answer=OK|Cancel|Yes|No]")
            Return 2
        End If
        Dim Options As Dictionary(Of String, String) = Arguments.Skip(1).Select(Function(Argument) Argument.TrimStart("/"c).Split(New Char() {"="c}, 2)).ToDictionary(Function(Pair) Pair(0), Function(Pair) Pair.Last, StringComparer.OrdinalIgnoreCase)
        If Options.ContainsKey("Answer") Then Answer = CType([Enum].Parse(GetType(DialogResult), Options("Answer"), True), DialogResult)
        App = New OutlookApplication(If(Options.ContainsKey("Version"), Options("Version"), "16.0.0.0"))
        ' A WinForms Timer ticks only while a message loop runs, and a modal ShowDialog runs its
        ' own, so AnswerDialogs gets its calls while the add-in is waiting on a dialog.
        Dim Dialogs As New Timer With {.Interval = 250, .Enabled = True}
        AddHandler Dialogs.Tick, AddressOf AnswerDialogs

        Dim AddinAssembly As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AddinFile))
        Dim AddinType As Type = AddinAssembly.GetTypes.First(Function(Candidate) Candidate.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False).OfType(Of Runtime.InteropServices.ProgIdAttribute).Any(Function(ProgId) ProgId.Value = AddinProgId))
        Addin = CType(Activator.CreateInstance(AddinType), ADXAddinModule)
        Events = AddinControl(Of ADXOutlookAppEvents)("OutlookEvents")
        Dim Company As String = AddinAssembly.GetCustomAttribute(Of AssemblyCompanyAttribute).Company
        Dim Product As String = AddinAssembly.GetCustomAttribute(Of AssemblyProductAttribute).Product
        Print("Outlook " & App.Version & " loads " & AddinType.FullName & "; EmailEnabled (set by the client) = " &
              If(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & Company & "\" & Product)?.GetValue("EmailEnabled"), "(none)").ToString)
        Addin.HostApplication = App
        Raise("AddinInitialize", AddressOf Addin.RaiseAddinInitialize)
        Raise("AddinStartupComplete", AddressOf Addin.RaiseAddinStartupComplete)

        ' Outlook would start with the profile's own contacts and mail; this host instead seeds
        ' one fixed contact and one unread received message, with a .ptp file and an embedded PNG
        ' attached, before every job.
        Dim Bob As OutlookContactItem = App.Session.Contacts.NewContact
        Bob.FullName = "Bob Example"
        Bob.Email1Address = "bob@example.org"
        Bob.Email1AddressType = "SMTP"
        Bob.Email1DisplayName = "Bob Example"
        Bob.Save()
        Dim Received As OutlookMailItem = App.Session.Inbox.NewMail
        Received.Subject = "Encrypted"
        Received.SenderName = Bob.FullName
        Received.SenderEmailAddress = Bob.Email1Address
        Received.Addressees.Add(App.Session.User.Name, App.Session.User.Address)
        Received.HTMLBody = "<p>This message is encrypted.</p>"
        Received.Files.Add(TempFile("MessageContent.ptp", "encrypted body"))
        Received.Files.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ptp32.png"), Outlook.OlAttachmentType.olEmbeddeditem, 0, "PTP32.png")
        Received.UnRead = True
        Received.ReceivedTime = Now
        Received.Save()

        Select Case Arguments(0)
            Case "start"
                Click(If(Major() >= 14, "ExplorerRTLabel", "ExplorerTBLabel"))
            Case "toggles"
                For Each Name As String In If(Major() >= 14, {"ExplorerRTEncryptContents", "ExplorerRTEncryptAttachments", "ExplorerRTEncryptImages", "ExplorerRTDecryptAttachments", "ExplorerRTDecryptBody", "ExplorerRTSaveOriginal"},
                                              {"ExplorerTBEncryptContents", "ExplorerMBEncryptAttachments", "ExplorerTBEncryptImages", "ExplorerTBDecryptAttachments", "ExplorerMBDecryptBody", "ExplorerMBSaveOriginal"})
                    Click(Name)
                    Show("ExplorerTBEncryptContents", "ExplorerTBEncryptAttachments", "ExplorerTBEncryptImages", "ExplorerMBEncryptContents", "ExplorerMBEncryptAttachments", "ExplorerMBEncryptImages",
                         "ExplorerRTEncryptContents", "ExplorerRTEncryptAttachments", "ExplorerRTEncryptImages", "ExplorerTBDecryptBody", "ExplorerTBDecryptAttachments", "ExplorerMBSaveOriginal")
                Next
            Case "compose"
                Dim Mail As OutlookMailItem = Compose(Bob)
                Show("InspectorRTEncryptContents", "InspectorRTEncryptAttachments", "InspectorRTEncryptImages", "InspectorTBEncryptContents", "InspectorTBEncryptAttachments")
                Click(If(Major() >= 12, "InspectorRTEncryptAttachments", "InspectorTBEncryptAttachments"))
                Click(If(Major() >= 12, "InspectorRTEncryptContents", "InspectorMBEncryptContents"))
                Show("InspectorRTEncryptContents", "InspectorRTEncryptAttachments", "InspectorRTEncryptImages", "InspectorTBEncryptContents", "InspectorTBEncryptAttachments", "InspectorMBEncryptAttachments")
                Raise("ExplorerInlineResponse", Sub() Events.RaiseExplorerInlineResponse(Mail))
                Show("ResponseRTEncryptContents", "ResponseRTEncryptAttachments", "ResponseRTEncryptImages")
            Case "contact"
                Open(Bob)
                For Each Name As String In {"InspectorRTContactEncryptAll", "InspectorRTContactEmail", "InspectorRTContactEncryptAttachments", "InspectorRTContactEmail1"}
                    Click(Name)
                    Show("InspectorRTContactEmail", "InspectorRTContactEncryptAll", "InspectorRTContactEncryptAttachments")
                Next
                Print("contact " & Bob.FullName & ": " & String.Join(", ", Bob.Properties.List.Select(Function(UserProperty) UserProperty.Name & "=" & UserProperty.Value.ToString)))
            Case "explorer"
                For Each Folder As OutlookFolder In {App.Session.Contacts, App.Session.Calendar, App.Session.Inbox}
                    App.Explorer.Folder = Folder
                    Raise("ExplorerFolderSwitch " & Folder.Name, Sub() Events.RaiseExplorerFolderSwitch(App.Explorer))
                    Show("ExplorerRibbonTab", "ExplorerRTEncryptionOptions", "ExplorerRTDecryptionOptions", "ExplorerTBEncryptContents", "ExplorerRTDecryptMessage")
                Next
                SelectItem(Received)
                Show("ExplorerRTDecryptMessage", "ExplorerMBDecryptMessage", "ExplorerMBSendKeyFile", "ExplorerRTCSendKeyFile", "ExplorerRTCDecryptMessage")
            Case "contextmenu"
                Dim ContextMenu As New OfficeCommandBar("Context Menu")
                For Each Entry In {("&Open", 1), ("&Reply", 356), ("Reply to A&ll", 357), ("&Delete", 478)}
                    ContextMenu.Controls.Add(Office.MsoControlType.msoControlButton, Entry.Item2).Caption = Entry.Item1
                Next
                App.Explorer.Bars.List.Add(ContextMenu)
                App.Explorer.Selected.List.Add(Received)
                If App.Version.StartsWith("11") Then Raise("CommandBarsUpdate", AddressOf Events.RaiseCommandBarsUpdate)
                Raise("ItemContextMenuDisplay", Sub() Events.RaiseItemContextMenuDisplay(ContextMenu, App.Explorer.Selected))
                Print("context menu: " & String.Join(" | ", ContextMenu.Buttons.List.Select(Function(Button) Button.Caption)))
                Show("ExplorerRTCSendKeyFile", "ExplorerRTCDecryptMessage")
                Dim SendKeyFile As OfficeCommandBarButton = ContextMenu.Buttons.List.FirstOrDefault(Function(Button) Button.Caption = "Send &Key File")
                If SendKeyFile IsNot Nothing Then
                    Raise("click Send &Key File", AddressOf SendKeyFile.PerformClick)
                Else
                    Click("ExplorerRTCSendKeyFile")
                End If
            Case "send"
                Click(If(Major() >= 14, "ExplorerRTSaveOriginal", "ExplorerMBSaveOriginal"))
                Dim Mail As OutlookMailItem = Compose(Bob)
                Mail.Files.Add(TempFile("Report.txt", "quarterly figures"))
                Click(If(Major() >= 12, "InspectorRTEncryptContents", "InspectorTBEncryptContents"))
                Dim Sending As New ADXOlItemSendEventArgs(Mail)
                Raise("ItemSend", Sub() Events.RaiseItemSend(Sending))
                If Sending.Cancel Then
                    Print("send cancelled")
                Else
                    Mail.Send()
                End If
                ShowMail(Mail)
                Print("Sent Items: " & String.Join(" | ", App.Session.SentMail.Contents.List.OfType(Of OutlookMailItem).Select(Function(Sent) Sent.Subject)))
            Case "newmail"
                Raise("NewMailEx", Sub() Events.RaiseNewMailEx(Received.EntryID))
                ShowMail(Received)
            Case "decrypt"
                SelectItem(Received)
                Click(If(Major() >= 14, "ExplorerRTDecryptMessage", "ExplorerMBDecryptMessage"))
                ShowMail(Received)
            Case "keyfile"
                SelectItem(Received)
                Click(If(Major() >= 14, "ExplorerRTSendKeyFile", "ExplorerMBSendKeyFile"))
                For Each Mail As OutlookMailItem In App.Session.SentMail.Contents.List.OfType(Of OutlookMailItem).Concat(App.Session.Drafts.Contents.List.OfType(Of OutlookMailItem))
                    ShowMail(Mail)
                Next
            Case Else
                Console.Error.WriteLine("unknown job: " & Arguments(0))
                Return 2
        End Select

        Raise("Quit", AddressOf Events.RaiseQuit)
        If Addin.OutlookShutdownBehavior = OutlookShutdownBehavior.Normal Then
            Raise("AddinBeginShutdown", AddressOf Addin.RaiseAddinBeginShutdown)
            Raise("AddinFinalize", AddressOf Addin.RaiseAddinFinalize)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' A new mail to the contact, opened in an inspector (NewInspector, then InspectorActivate).
    ''' </summary>
    Private Function Compose(Contact As OutlookContactItem) As OutlookMailItem
        Dim Mail As OutlookMailItem = App.Session.Drafts.NewMail
        Mail.Subject = "Figures"
        Mail.Addressees.Add(Contact.Email1DisplayName, Contact.Email1Address)
        Mail.Body = "Here are the figures."
        Mail.HTMLBody = "<p>Here are the figures.</p>"
        Open(Mail)
        Return Mail
    End Function

    Private Sub Open(Item As OutlookItem)
        App.Inspector = New OutlookInspector(Item)
        Raise("NewInspector", Sub() Events.RaiseNewInspector(App.Inspector, Item.Folder.Name))
        Raise("InspectorActivate", Sub() Events.RaiseInspectorActivate(App.Inspector, Item.Folder.Name))
    End Sub

    Private Sub SelectItem(Item As OutlookItem)
        App.Explorer.Folder = Item.Folder
        App.Explorer.Selected.List.Clear()
        App.Explorer.Selected.List.Add(Item)
        Raise("ExplorerSelectionChange", Sub() Events.RaiseExplorerSelectionChange(App.Explorer))
    End Sub

    Private Function TempFile(Name As String, Content As String) As String
        Dim FilePath As String = Path.Combine(Path.GetTempPath, "OutlookHost", Name)
        Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        File.WriteAllText(FilePath, Content)
        Return FilePath
    End Function

    Private Function AddinControl(Of T)(Name As String) As T
        Return CType(Addin.GetType.GetProperty(Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Addin), T)
    End Function

    ''' <summary>
    ''' The user's click on a control of the add-in; only one that Outlook shows can be clicked.
    ''' </summary>
    Private Sub Click(Name As String)
        Dim Target As Object = AddinControl(Of Object)(Name)
        If Not Shown(Target) OrElse Not Target.Enabled Then
            Print("click " & Name & ": not shown")
        Else
            Raise("click " & Name, Sub() Target.GetType.GetMethod("PerformClick").Invoke(Target, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Whether Outlook shows the control: it is visible and sits, through visible controls, on one
    ''' of the module's bars, ribbon tabs or context menus (those the module keeps in its container).
    ''' </summary>
    Private Function Shown(Target As Object) As Boolean
        Return Addin.GetContainer.Components.Cast(Of Object).Any(Function(Root) Shows(Root) AndAlso Holds(Root, Target))
    End Function

    ''' <summary>
    ''' Whether Outlook shows a bar, tab or context menu: explorers have a ribbon from Outlook 14 on,
    ''' inspectors from 12 on, and a command bar shows on a ribbon only when it is used for it.
    ''' </summary>
    Private Function Shows(Root As Object) As Boolean
        If TypeOf Root Is ADXCommandBar Then Return Root.UseForRibbon OrElse Major() < If(TypeOf Root Is ADXOlExplorerCommandBar, 14, 12)
        If TypeOf Root Is ADXRibbonTab OrElse TypeOf Root Is ADXRibbonContextMenu Then Return Root.Ribbons <> 0 AndAlso Major() >= If((Root.Ribbons And ADXRibbons.OutlookExplorer) <> 0, 14, 12)
        Return False
    End Function

    Private Function Major() As Integer
        Return CInt(App.Version.Split("."c)(0))
    End Function

    Private Function Holds(Parent As Object, Target As Object) As Boolean
        If TypeOf Parent IsNot ADXCommandBar AndAlso Not Parent.Visible Then Return False
        If Parent Is Target Then Return True
        If TypeOf Parent Is ADXCommandBarButton Then Return False
        Return CType(Parent.Controls, IEnumerable).Cast(Of Object).Any(Function(Child) Holds(Child, Target))
    End Function

    Private Sub Raise(Name As String, Action As Action)
        Print(Name)
        Try
            Action()
        Catch Thrown As Exception
            Dim ex As Exception = If(TypeOf Thrown Is TargetInvocationException, Thrown.InnerException, Thrown)
            Dim Frames As String() = ex.StackTrace.Split(ControlChars.Lf).Select(Function(Frame) Frame.Trim.Split(" "c).Skip(1).FirstOrDefault).ToArray
            Dim AddinFrame As String = Frames.FirstOrDefault(Function(Frame) Frame.StartsWith(Addin.GetType.Namespace & "."))
            Print("  ! " & ex.GetType.Name & ": " & ex.Message & " (at " & Frames.First & If(AddinFrame Is Nothing OrElse AddinFrame = Frames.First, "", " in " & AddinFrame) & ")")
        End Try
    End Sub

    Private Sub Show(ParamArray Names() As String)
        Print("  " & String.Join(", ", Names.Select(Function(Name) Name & "=" & State(AddinControl(Of Object)(Name)))))
    End Sub

    Private Function State(Target As Object) As String
        Dim Hidden As String = If(Shown(Target), "", "(hidden)")
        If TypeOf Target Is ADXCommandBarButton Then Return CType(Target, ADXCommandBarButton).State.ToString.Replace("adxMsoButton", "") & Hidden
        If TypeOf Target Is ADXRibbonCheckBox OrElse TypeOf Target Is ADXRibbonButton AndAlso Target.ToggleButton Then Return If(Target.Pressed, "Pressed", "Released") & Hidden
        If TypeOf Target Is ADXRibbonSplitButton Then Return Target.Caption & "(" & Target.Tag & ")" & Hidden
        Return If(Hidden = "", "Shown", "Hidden")
    End Function

    Private Sub ShowMail(Mail As OutlookMailItem)
        Print("mail """ & Mail.Subject & """ in " & Mail.Folder.Name & ", to " & Mail.To & If(Mail.Sent, ", sent", "") & ": " & If(Mail.BodyFormat = 2, Mail.HTMLBody, Mail.Body))
        Print("  attachments: " & String.Join(", ", Mail.Files.List.Select(Function(File) File.FileName & " (" & File.Content.Length & " bytes)")))
        Print("  user properties: " & String.Join(", ", Mail.Properties.List.Select(Function(UserProperty) UserProperty.Name & "=" & UserProperty.Value.ToString)))
    End Sub

    ''' <summary>
    ''' Prints a dialog the add-in shows and answers it, as its user would.
    ''' </summary>
    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each Dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(Form) Form.Modal).ToList
            Dim Buttons As List(Of Button) = Controls(Dialog).OfType(Of Button).ToList
            Print("  dialog """ & Dialog.Text & """: " & String.Join(" ", Controls(Dialog).OfType(Of TextBoxBase).Select(Function(Box) Box.Text)).Replace(vbLf, " ") &
                  " [" & String.Join("|", Buttons.Select(Function(Button) Button.Text)) & "] -> " & Answer.ToString)
            ' A real user presses a button; here the dialog's DialogResult is set directly, to
            ' /Answer when some button carries it or when there are no buttons, and otherwise to
            ' the first button's result.
            Dialog.DialogResult = If(Buttons.Any(Function(Button) Button.DialogResult = Answer) OrElse Buttons.Count = 0, Answer, Buttons(0).DialogResult)
        Next
    End Sub

    Private Function Controls(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(Child) {Child}.Concat(Controls(Child)))
    End Function

    Private Sub Print(Line As String)
        Console.WriteLine(Line)
    End Sub

End Module
