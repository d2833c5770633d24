Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Threading

''' <summary>
''' A user's run of the client (006), started in this test process the way the user starts it:
''' the setup is run first (through the installer's host), then the client's own Sub Main runs
''' with the given arguments on a UI thread of its own, in an application domain of its own (so
''' every run starts with fresh module state, like a new process), with a user data folder, user
''' settings folder and machine registry of its own. The test drives the windows that the client
''' opens through <see cref="ClientDriver"/>, as a user does: it fills in boxes, clicks buttons and
''' menu items, and reads what the windows show.
''' </summary>
Public NotInheritable Class ClientSession
    Implements IDisposable

    Public ReadOnly UserFolder As String
    Public ReadOnly Driver As ClientDriver
    Private ReadOnly Domain As AppDomain
    Private ReadOnly Host As Process
    Private ReadOnly SavedEnvironment As New Dictionary(Of String, String)

    Public Sub New(ParamArray Arguments() As String)
        Me.New(Programs.NewFolder(), Arguments)
    End Sub

    ''' <summary>Starts the client again for the user of UserFolder (whose setup has run).</summary>
    Public Sub New(UserFolder As String, ParamArray Arguments() As String)
        Me.New(UserFolder, False, Arguments)
    End Sub

    ''' <param name="OwnProcess">
    ''' Runs the client in a process of its own (tests/ClientHost), as the user's client runs: found by
    ''' its name by the other parts and a second start, reached over its remoting channel, and running
    ''' the programs beside it (sfx.exe), none of which a run inside the test process gives. What the
    ''' programs it starts read from standard input is written to <see cref="Input"/>.
    ''' </param>
    Public Sub New(UserFolder As String, OwnProcess As Boolean, ParamArray Arguments() As String)
        Me.UserFolder = UserFolder
        For Each Variable In {("XDG_DATA_HOME", DataHome), ("XDG_CONFIG_HOME", Path.Combine(UserFolder, ".config")), ("MONO_REGISTRY_PATH", Path.Combine(UserFolder, "registry"))}
            SavedEnvironment(Variable.Item1) = Environment.GetEnvironmentVariable(Variable.Item1)
            Environment.SetEnvironmentVariable(Variable.Item1, Variable.Item2)
        Next
        If Not Directory.Exists(Path.Combine(UserFolder, "VeldaVik")) Then
            Dim Installed = Programs.Install(Path.Combine(UserFolder, "VeldaVik"))
            If Installed.ExitCode <> 0 Then Throw New InvalidOperationException(Installed.Output)
        End If
        If OwnProcess Then
            ' The user's home, where Mono keeps the user's registry (HKEY_CURRENT_USER).
            With StartHost(Path.Combine(Programs.BinPath, "VeldaVik"), DomainName, New Dictionary(Of String, String) From {{"HOME", UserFolder}}, Arguments)
                Host = .Host
                Driver = .Driver
            End With
            Return
        End If
        Dim Setup As New AppDomainSetup With {.ApplicationBase = Programs.BinPath, .ApplicationName = "VeldaVik",
                                              .ConfigurationFile = Path.Combine(Programs.BinPath, "VeldaVik.exe.config")}
        Domain = AppDomain.CreateDomain(DomainName, Nothing, Setup)
        Driver = CType(Domain.CreateInstanceAndUnwrap(GetType(ClientDriver).Assembly.FullName, GetType(ClientDriver).FullName), ClientDriver)
        Driver.Start(Arguments)
    End Sub

    ''' <summary>
    ''' Starts tests/ClientHost on Runtime (the product's copy of mono, or mono), with Environment
    ''' beside this process's, where a driver runs Arguments: the client's, or another program of
    ''' the suite and its arguments ("InstallerHost.exe", ...). Returns once the driver answers.
    ''' </summary>
    Public Shared Function StartHost(Runtime As String, DomainName As String, Environment As Dictionary(Of String, String), Arguments() As String) As (Host As Process, Driver As ClientDriver)
        Dim Channel As String = "VeldaVik-" & Guid.NewGuid.ToString("N")
        Dim StartInfo As New ProcessStartInfo(Runtime,
            String.Join(" ", {"ClientHost.exe", Channel, DomainName}.Concat(Arguments).Select(Function(Argument) """" & Argument.Replace("""", "\""") & """")))
        StartInfo.UseShellExecute = False
        StartInfo.RedirectStandardInput = True
        StartInfo.WorkingDirectory = Programs.BinPath
        StartInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        For Each Variable In Environment
            StartInfo.EnvironmentVariables(Variable.Key) = Variable.Value
        Next
        Dim Host As Process = Process.Start(StartInfo)
        If Not ChannelServices.RegisteredChannels.OfType(Of IpcClientChannel).Any Then ChannelServices.RegisterChannel(New IpcClientChannel(), False)
        Dim Driver = CType(Activator.GetObject(GetType(ClientDriver), "ipc://" & Channel & "/ClientDriver"), ClientDriver)
        Dim Until As Date = Now.AddSeconds(60)
        Do
            Try
                Dim Ended As Boolean = Driver.Ended
                Return (Host, Driver)
            Catch ex As RemotingException When Now < Until AndAlso Not Host.HasExited
                Thread.Sleep(200)
            Catch
                If Not Host.HasExited Then Host.Kill()
                Throw
            End Try
        Loop
    End Function

    ''' <summary>Named after the user, as the client's user settings are kept under its application domain's name.</summary>
    Private ReadOnly Property DomainName As String
        Get
            Return "VeldaVik " & UserFolder
        End Get
    End Property

    ''' <summary>Standard input of a client run in its own process, which the programs it starts read.</summary>
    Public ReadOnly Property Input As StreamWriter
        Get
            Return Host.StandardInput
        End Get
    End Property

    ''' <summary>The user's data folder, under which the client keeps its database (DataPath).</summary>
    Public ReadOnly Property DataHome As String
        Get
            Return Path.Combine(UserFolder, ".local", "share")
        End Get
    End Property

    ''' <summary>
    ''' Takes Steps (a registration, a login) on this run before a test works with it; when a step
    ''' fails, the run is ended before the failure is handed on.
    ''' </summary>
    Public Function Prepare(Steps As Action(Of ClientSession)) As ClientSession
        Try
            Steps(Me)
        Catch
            Dispose()
            Throw
        End Try
        Return Me
    End Function

    ''' <summary>Closes the client's windows as File > Exit does and ends its run.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Driver.Exit()
        Finally
            ' A run that didn't end is left behind rather than waited for.
            If Host IsNot Nothing AndAlso Not Host.WaitForExit(30000) Then Host.Kill()
            Dim Unloading As New Thread(Sub() If Domain IsNot Nothing Then AppDomain.Unload(Domain)) With {.IsBackground = True}
            Unloading.Start()
            Unloading.Join(30000)
            For Each Variable In SavedEnvironment
                Environment.SetEnvironmentVariable(Variable.Key, Variable.Value)
            Next
        End Try
    End Sub
End Class

''' <summary>
''' Lives in the client's application domain and acts on its windows on their UI thread. Windows,
''' controls and members are named as the client's code names them.
''' </summary>
Public NotInheritable Class ClientDriver
    Inherits MarshalByRefObject

    Private ReadOnly Client As Assembly = Assembly.Load("VeldaVik")
    Private UIThread As Thread
    Private Failure As Exception
    ''' <summary>What this run writes to its trace (the trace file beside the exe is another start's once that one has begun).</summary>
    Private ReadOnly Traced As New StringWriter
    Private ReadOnly TraceWriter As TextWriter = TextWriter.Synchronized(Traced)
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase

    ''' <summary>
    ''' Run by ClientHost.exe in the client's own process: offers this driver on the IPC channel named
    ''' Channel and runs the client until it ends.
    ''' </summary>
    Public Shared Sub Serve(Channel As String, Arguments() As String)
        ChannelServices.RegisterChannel(New IpcServerChannel(Channel), False)
        Dim Driver As New ClientDriver
        ' Started before it is offered, so that no call finds it without its run.
        Driver.Start(Arguments)
        RemotingServices.Marshal(Driver, "ClientDriver")
        Driver.UIThread.Join()
    End Sub

    Public Sub Start(Arguments() As String)
        Trace.Listeners.Add(New TextWriterTraceListener(TraceWriter))
        UIThread = New Thread(Sub()
                                  Try
                                      If Arguments.FirstOrDefault?.EndsWith(".exe") Then
                                          AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Arguments(0)), Arguments.Skip(1).ToArray)
                                          Return
                                      End If
                                      Client.GetType("VeldaVik.Main").GetMethod("Main").Invoke(Nothing, New Object() {Arguments})
                                  Catch ex As TargetInvocationException
                                      Failure = ex.InnerException
                                  End Try
                              End Sub)
        UIThread.SetApartmentState(ApartmentState.STA)
        UIThread.IsBackground = True
        UIThread.Start()
    End Sub

    Public ReadOnly Property TraceText As String
        Get
            ' The synchronized writer writes under a lock on itself.
            SyncLock TraceWriter
                Return Traced.ToString
            End SyncLock
        End Get
    End Property

    ''' <summary>True once the client's Sub Main has returned.</summary>
    Public ReadOnly Property Ended As Boolean
        Get
            If Failure IsNot Nothing Then Throw New InvalidOperationException("The client failed: " & Failure.ToString)
            Return Not UIThread.IsAlive
        End Get
    End Property

    Public Function WaitForEnd(Optional TimeoutSeconds As Integer = 60) As Boolean
        Return UIThread.Join(TimeoutSeconds * 1000)
    End Function

    ''' <summary>Waits until the named window is open and shown.</summary>
    Public Function WaitForForm(FormName As String, Optional TimeoutSeconds As Integer = 60) As Boolean
        Dim Until As Date = Now.AddSeconds(TimeoutSeconds)
        Do
            If FindForm(FormName) IsNot Nothing Then Return True
            If Ended OrElse Now > Until Then Return False
            Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Waits until Condition (evaluated on the UI thread against the window) holds.</summary>
    Public Function WaitFor(FormName As String, MemberPath As String, Expected As Object, Optional TimeoutSeconds As Integer = 60) As Boolean
        Dim Until As Date = Now.AddSeconds(TimeoutSeconds)
        Do
            If FindForm(FormName) IsNot Nothing AndAlso Object.Equals(GetValue(FormName, MemberPath), Expected) Then Return True
            If Ended OrElse Now > Until Then Return False
            Thread.Sleep(200)
        Loop
    End Function

    Public Function OpenForms() As String()
        Return OnUI(Function() Forms().Select(Function(Open) Open.Name).ToArray)
    End Function

    ''' <summary>Reads a member of a window, a control or a module: "MainForm.ContactListBox.Items.Count", or "PTPFunctions.WorkingPath".</summary>
    Public Function GetValue(FormName As String, MemberPath As String) As Object
        Return OnUI(Function() Resolve(Owner(FormName), MemberPath))
    End Function

    ''' <summary>The texts of the items of a list (a ListView) of a window.</summary>
    Public Function ItemTexts(FormName As String, List As String) As String()
        Return OnUI(Function() CType(Resolve(Owner(FormName), List), ListView).Items.Cast(Of ListViewItem).Select(Function(Item) Item.Text).ToArray)
    End Function

    Public Sub SetValue(FormName As String, MemberPath As String, Value As Object)
        OnUI(Function()
                 Dim Parts() As String = MemberPath.Split("."c)
                 Dim Target As Object = Resolve(Owner(FormName), String.Join(".", Parts, 0, Parts.Length - 1))
                 SetMember(Target, Parts.Last, Value)
                 Return Nothing
             End Function)
    End Sub

    ''' <summary>
    ''' Clicks a button, check box, menu or tool-strip item, or a list's selected item, of a window,
    ''' as a user does; returns at once, since the click may open a modal window.
    ''' </summary>
    Public Sub Click(FormName As String, ControlName As String)
        Dim Target As Object = OnUI(Function() Resolve(Owner(FormName), ControlName))
        Dim Form As Form = FindForm(FormName)
        AsUser(Form, Sub()
                                               If TypeOf Target Is ToolStripItem Then
                                                   ' An item of a context menu is reached by opening the menu on its control first.
                                                   Dim Menu = TryCast(CType(Target, ToolStripItem).Owner, ContextMenuStrip)
                                                   If Menu IsNot Nothing Then Menu.Show(AllControls(Form).First(Function(Found) Found.ContextMenuStrip Is Menu), Point.Empty)
                                                   CType(Target, ToolStripItem).PerformClick()
                                                   If Menu IsNot Nothing Then Menu.Close()
                                               ElseIf TypeOf Target Is ButtonBase AndAlso Not TypeOf Target Is Button Then
                                                   CType(Target, ButtonBase).Focus()
                                                   Target.Checked = Not Target.Checked
                                               ElseIf TypeOf Target Is Button Then
                                                   CType(Target, Button).PerformClick()
                                               Else
                                                   ' A list: the click lands on its selected item.
                                                   Raise(Target, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                                               End If
                                           End Sub)
    End Sub

    ''' <summary>Right-clicks a control: opens its context menu, whose items Click then chooses.</summary>
    Public Sub ShowContextMenu(FormName As String, ControlName As String)
        Dim Target As Control = CType(OnUI(Function() Resolve(Owner(FormName), ControlName)), Control)
        AsUser(FindForm(FormName), Sub() Target.ContextMenuStrip.Show(Target, New Point(Target.Width \ 2, Target.Height \ 2)))
    End Sub

    ''' <summary>
    ''' Presses a key (KeyData, with its modifiers) in a window or one of its controls ("" for the
    ''' window itself); with Release False the key stays held.
    ''' </summary>
    Public Sub Key(FormName As String, ControlName As String, KeyData As Keys, Optional Release As Boolean = True)
        Dim Target As Object = OnUI(Function() Resolve(Owner(FormName), ControlName))
        AsUser(FindForm(FormName), Sub()
                                       Raise(Target, "OnKeyDown", New KeyEventArgs(KeyData))
                                       If Release Then Raise(Target, "OnKeyUp", New KeyEventArgs(KeyData))
                                   End Sub)
    End Sub

    ''' <summary>
    ''' Holds a key (Keys.ControlKey) down on the keyboard, or lets it go, as Mono's X11 keyboard
    ''' reports it to the client (Control.ModifierKeys); Mono sends an open menu no key events.
    ''' </summary>
    Public Sub HoldKey(Key As Keys, Down As Boolean)
        Dim Keyboard As Object = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", Members).GetValue(Nothing)
        CType(Keyboard.GetType.GetField("key_state_table", Members).GetValue(Keyboard), Byte())(Key) = If(Down, CByte(&H80), CByte(0))
    End Sub

    ''' <summary>Makes a named event in the client's process, as a part that waits for the client's signal (the Outlook add-in) does.</summary>
    Public Function NewEvent(Name As String) As EventWaitHandle
        Return New EventWaitHandle(False, EventResetMode.ManualReset, Name)
    End Function

    ''' <summary>Drags files from outside (a file manager) onto a control and drops them there; KeyState 8 holds Ctrl.</summary>
    Public Sub Drop(FormName As String, ControlName As String, Files() As String, Optional KeyState As Integer = 0)
        Dim Target As Object = OnUI(Function() Resolve(Owner(FormName), ControlName))
        AsUser(FindForm(FormName), Sub()
                                       Dim Dragged As New DragEventArgs(New DataObject(DataFormats.FileDrop, Files), KeyState, 0, 0, DragDropEffects.Copy Or DragDropEffects.Move, DragDropEffects.None)
                                       Raise(Target, "OnDragEnter", Dragged)
                                       If Dragged.Effect <> DragDropEffects.None Then Raise(Target, "OnDragDrop", Dragged)
                                   End Sub)
    End Sub

    ''' <summary>
    ''' Answers the folder or file dialog that the client opens as a user does: chooses Value in it
    ''' (Choice: the dialog's property, SelectedPath or FileName) and presses OK.
    ''' </summary>
    Public Sub AnswerDialog(Choice As String, Value As Object, Optional TimeoutSeconds As Integer = 60)
        Dim Until As Date = Now.AddSeconds(TimeoutSeconds)
        Do Until OnUI(Function()
                          ' Mono's common dialogs show a form that keeps its dialog in "owner".
                          Dim Dialog As Form = Forms().LastOrDefault(Function(Open) Open.Modal AndAlso Open.GetType.GetField("owner", Members) IsNot Nothing)
                          If Dialog Is Nothing Then Return False
                          SetMember(Dialog.GetType.GetField("owner", Members).GetValue(Dialog), Choice, Value)
                          Dialog.DialogResult = DialogResult.OK
                          Return True
                      End Function)
            If Now > Until Then Throw New TimeoutException("No dialog opened.")
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>Does Work on the UI thread as the user's gesture; what it throws goes where a real gesture's goes.</summary>
    Private Shared Sub AsUser(Form As Form, Work As MethodInvoker)
        Form.BeginInvoke(New MethodInvoker(Sub()
                                               Try
                                                   Work()
                                               Catch ex As Exception
                                                   Application.OnThreadException(If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex))
                                               End Try
                                           End Sub))
    End Sub

    Private Shared Sub Raise(Target As Object, EventMethod As String, Arguments As EventArgs)
        Target.GetType.GetMethod(EventMethod, Members).Invoke(Target, New Object() {Arguments})
    End Sub

    ''' <summary>
    ''' Drags the selected items of a list view onto a control of the same window, as the client's
    ''' list views hand on their items (an array of ListViewItem); KeyState 8 holds Ctrl down.
    ''' </summary>
    Public Sub DragItems(FormName As String, SourceList As String, TargetControl As String, KeyState As Integer)
        OnUI(Function()
                 Dim Items() As ListViewItem = CType(Resolve(Owner(FormName), SourceList), ListView).SelectedItems.Cast(Of ListViewItem).ToArray
                 Dim Target As Control = CType(Resolve(Owner(FormName), TargetControl), Control)
                 Dim Drag As New DragEventArgs(New DataObject("System.Windows.Forms.ListViewItem()", Items), KeyState, 0, 0, DragDropEffects.Move Or DragDropEffects.Copy, DragDropEffects.None)
                 For Each Handler As String In {"OnDragEnter", "OnDragDrop"}
                     GetType(Control).GetMethod(Handler, Members).Invoke(Target, New Object() {Drag})
                 Next
                 Return Nothing
             End Function)
    End Sub

    ''' <summary>
    ''' Raises an event of a control as the user's mouse or keyboard does: the control's On[Event]
    ''' runs with event data made of Arguments ("MouseDoubleClick", MouseButtons.Left, 2, x, y, 0;
    ''' "KeyUp", Keys.Enter); returns at once.
    ''' </summary>
    Public Sub Raise(FormName As String, ControlName As String, EventName As String, ParamArray Arguments() As Object)
        Dim Target As Object = OnUI(Function() Resolve(Owner(FormName), ControlName))
        Dim Handler As MethodInfo = Target.GetType.GetMethod("On" & EventName, Members)
        Dim Data As Object = Activator.CreateInstance(Handler.GetParameters()(0).ParameterType, Arguments)
        FindForm(FormName).BeginInvoke(New MethodInvoker(Sub() Handler.Invoke(Target, {Data})))
    End Sub

    ''' <summary>
    ''' Calls a method of a window or module, or of one of its members ("FileListBox.Focus"), on the UI thread (for what a user does with the mouse
    ''' or keyboard that no single control click stands for); returns at once.
    ''' </summary>
    Public Sub Invoke(FormName As String, MethodName As String, ParamArray Arguments() As Object)
        Dim Target As Object = Owner(FormName)
        Dim Form As Form = If(FindForm(FormName), Forms().First)
        Form.BeginInvoke(New MethodInvoker(Sub() CallMember(Target, MethodName, Arguments)))
    End Sub

    ''' <summary>Calls a method of a window or module on the UI thread and returns its result.</summary>
    Public Function CallAndWait(FormName As String, MethodName As String, ParamArray Arguments() As Object) As Object
        Return OnUI(Function() CallMember(Owner(FormName), MethodName, Arguments))
    End Function

    ''' <summary>Ends the run as File > Exit does, answering any window still open with Cancel.</summary>
    Public Sub [Exit]()
        Dim Until As Date = Now.AddSeconds(60)
        ' A handler still pumping messages (DoEvents) after its last visible change returns first:
        ' under Mono a window closed from within such a handler stays open.
        Thread.Sleep(500)
        Do While UIThread.IsAlive AndAlso Now < Until
            Try
                ' One step a time, as a user does: first the topmost dialog is cancelled, then
                ' the last window is closed.
                OnUI(Function()
                         Dim Open As Form = Forms().LastOrDefault(Function(Candidate) Candidate.Modal)
                         If Open IsNot Nothing Then
                             Open.DialogResult = DialogResult.Cancel
                         Else
                             ' Closing may ask something first (a message box): that is answered
                             ' in the next step, so the close isn't waited for here.
                             Dim Last As Form = Forms().Last
                             Last.BeginInvoke(New MethodInvoker(AddressOf Last.Close))
                         End If
                         Return Nothing
                     End Function)
            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is TimeoutException
            End Try
            UIThread.Join(1000)
        Loop
    End Sub

    Private Shared Function AllControls(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(Child) {Child}.Concat(AllControls(Child)))
    End Function

    Private Function FindForm(FormName As String) As Form
        Try
            Return OnUI(Function() Forms().FirstOrDefault(Function(Open) Open.Name = FormName AndAlso Open.Visible))
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    ''' <summary>A window by its name, or else a module of the client, or a type of Windows Forms (System.Windows.Forms.Clipboard), by its name.</summary>
    Private Function Owner(Name As String) As Object
        Dim Form As Form = Forms().FirstOrDefault(Function(Open) Open.Name = Name)
        If Form IsNot Nothing Then Return Form
        Dim [Module] As Type = If(Client.GetType("VeldaVik." & Name, False, True), GetType(Form).Assembly.GetType(Name, False, True))
        If [Module] Is Nothing Then Throw New InvalidOperationException(Name & " is neither an open window nor a module; open: " & String.Join(", ", OpenForms))
        Return [Module]
    End Function

    Private Shared Function Resolve(Target As Object, MemberPath As String) As Object
        For Each Name As String In MemberPath.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
            ' "Items(2)" takes an item by its index, "Items(notes)" by its key.
            Dim Key As String = Nothing, Index As Integer
            If Name.EndsWith(")") Then
                Key = Name.Substring(Name.IndexOf("("c) + 1).TrimEnd(")"c)
                Name = Name.Substring(0, Name.IndexOf("("c))
            End If
            Target = GetMember(Target, Name)
            If Key IsNot Nothing Then Target = If(Integer.TryParse(Key, Index), Target(Index), Target(Key))
        Next
        Return Target
    End Function

    Private Shared Function GetMember(Target As Object, Name As String) As Object
        Dim TargetType As Type = If(TypeOf Target Is Type, CType(Target, Type), Target.GetType)
        Dim Instance As Object = If(TypeOf Target Is Type, Nothing, Target)
        ' From the target's own class to its bases: a member that a class redeclares (New) or keeps
        ' private (such as a file dialog's own boxes) is found in that class.
        Dim Level As Type = TargetType
        Do While Level IsNot Nothing
            Dim [Property] As PropertyInfo = Level.GetProperty(Name, Members Or BindingFlags.DeclaredOnly)
            If [Property] IsNot Nothing AndAlso [Property].GetIndexParameters.Length = 0 Then Return [Property].GetValue(Instance)
            Dim Field As FieldInfo = Level.GetField(Name, Members Or BindingFlags.DeclaredOnly)
            If Field IsNot Nothing Then Return Field.GetValue(Instance)
            Level = Level.BaseType
        Loop
        If TypeOf Target Is Control Then
            Dim Found() As Control = CType(Target, Control).Controls.Find(Name, True)
            If Found.Length > 0 Then Return Found(0)
        End If
        Throw New MissingMemberException(TargetType.Name, Name)
    End Function

    Private Shared Sub SetMember(Target As Object, Name As String, Value As Object)
        Dim TargetType As Type = If(TypeOf Target Is Type, CType(Target, Type), Target.GetType)
        Dim Instance As Object = If(TypeOf Target Is Type, Nothing, Target)
        Dim [Property] As PropertyInfo = TargetType.GetProperty(Name, Members)
        If [Property] IsNot Nothing Then
            [Property].SetValue(Instance, Value)
        Else
            TargetType.GetField(Name, Members).SetValue(Instance, Value)
        End If
    End Sub

    Private Shared Function CallMember(Target As Object, Name As String, Arguments() As Object) As Object
        If Name.Contains(".") Then
            Target = Resolve(Target, Name.Substring(0, Name.LastIndexOf("."c)))
            Name = Name.Substring(Name.LastIndexOf("."c) + 1)
        End If
        Dim TargetType As Type = If(TypeOf Target Is Type, CType(Target, Type), Target.GetType)
        Dim Method As MethodInfo = TargetType.GetMethods(Members).First(Function(Candidate) String.Equals(Candidate.Name, Name, StringComparison.OrdinalIgnoreCase) AndAlso
                                                                          Candidate.GetParameters.Length >= Arguments.Length AndAlso
                                                                          Candidate.GetParameters.Skip(Arguments.Length).All(Function(Parameter) Parameter.IsOptional))
        Dim Values As Object() = Arguments.Concat(Method.GetParameters.Skip(Arguments.Length).Select(Function(Parameter) Parameter.DefaultValue)).ToArray
        Try
            Return Method.Invoke(If(TypeOf Target Is Type, Nothing, Target), Values)
        Catch ex As TargetInvocationException
            Throw New InvalidOperationException(ex.InnerException.GetType.Name & ": " & ex.InnerException.Message, ex.InnerException)
        End Try
    End Function

    ''' <summary>
    ''' The client's open windows, read under the lock that Windows Forms takes on the list when a
    ''' window of another thread opens or closes, so that the list does not change while it is read.
    ''' </summary>
    Private Shared Function Forms() As Form()
        SyncLock Application.OpenForms
            Return Application.OpenForms.Cast(Of Form).ToArray
        End SyncLock
    End Function

    ''' <summary>Runs Work on the client's UI thread (through its main window or any open window).</summary>
    Private Function OnUI(Of T)(Work As Func(Of T)) As T
        Dim Form As Form = Nothing
        Dim Until As Date = Now.AddSeconds(60)
        Do
            ' A window whose handle is made but whose thread is not yet recorded would run Work here.
            Form = Forms().FirstOrDefault(Function(Open) Open.IsHandleCreated AndAlso Open.InvokeRequired)
            If Form IsNot Nothing Then Exit Do
            If Not UIThread.IsAlive Then Throw New InvalidOperationException("The client has ended." & If(Failure IsNot Nothing, " " & Failure.ToString, ""))
            If Now > Until Then Throw New TimeoutException("The client opened no window.")
            Thread.Sleep(100)
        Loop
        Return CType(Form.Invoke(Work), T)
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
