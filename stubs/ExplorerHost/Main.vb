' STAND-IN for Windows Explorer's part in running the context-menu extension, not part of the
' product. It does what Explorer does and no more: loads PTPContextMenuExtension.dll from its own
' folder, hands it the selected paths, asks it for its menu and prints it, has it measure and draw
' its owner-drawn items onto an image (Explorer draws the separators), and runs the chosen verb:
'   ExplorerHost [--draw=<png>] [--verb=<verb>] [--shift] [--control] <path>...
' Explorer reaches the extension's protected handlers through the framework's COM interfaces; this
' host calls them by reflection instead.
Imports System.IO
Imports System.Reflection
Imports LogicNP.EZShellExtensions

Module Main

    Function Main(Arguments() As String) As Integer
        Dim Paths = Arguments.Where(Function(Argument) Not Argument.StartsWith("--")).Select(Function(Item) Path.GetFullPath(Item)).ToArray()
        Dim DrawTo As String = Nothing, Verb As String = Nothing, Flags As Integer = 0
        For Each Argument As String In Arguments.Where(Function(Item) Item.StartsWith("--"))
            If Argument.StartsWith("--draw=") Then DrawTo = Argument.Substring(7)
            If Argument.StartsWith("--verb=") Then Verb = Argument.Substring(7)
            If Argument = "--control" Then Flags = Flags Or &H40000000
            If Argument = "--shift" Then Flags = Flags Or &H10000000
        Next
        If Paths.Length = 0 Then
            Console.Error.WriteLine("usage: ExplorerHost [--draw=<png>] [--verb=<verb>] [--shift] [--control] <path>...")
            Return 2
        End If

        Dim ExtensionAssembly As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PTPContextMenuExtension.dll"))
        Dim Extension = CType(Activator.CreateInstance(ExtensionAssembly.GetTypes().First(Function(Item) Item.IsSubclassOf(GetType(ContextMenuExtension)))), ContextMenuExtension)
        Extension.TargetFiles = Paths
        If Not CBool(Handler(Extension, "OnInitialize")) Then Return 1
        Dim Menu As New ShellMenu
        Handler(Extension, "OnGetMenuItems", New GetMenuitemsEventArgs(Menu))
        If Menu.Items.Count = 0 Then Console.WriteLine("(no menu)")
        Print(Menu, "")

        Dim Chosen As ShellMenuItem = Nothing
        If Verb IsNot Nothing Then
            Chosen = AllItems(Menu).FirstOrDefault(Function(Item) Item.Verb = Verb)
            If Chosen Is Nothing Then
                Console.Error.WriteLine("no menu item has the verb " & Verb)
                Return 1
            End If
        End If
        If DrawTo IsNot Nothing AndAlso Menu.Items.Count > 0 Then Draw(Extension, Menu, Chosen, DrawTo)
        If Chosen IsNot Nothing Then
            Console.WriteLine("executed " & Verb & ": " & CStr(Handler(Extension, "OnExecuteMenuItem", New ExecuteItemEventArgs(Chosen, Flags))))
        End If
        Return 0
    End Function

    Private Function Handler(Extension As ContextMenuExtension, Name As String, ParamArray HandlerArguments() As Object) As Object
        Return GetType(ContextMenuExtension).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Extension, HandlerArguments)
    End Function

    Private Sub Print(Menu As ShellMenu, Indent As String)
        For Each Item As ShellMenuItem In Menu.Items
            Console.WriteLine(Indent & If(Item.Separator, "----", Item.Caption & " [" & Item.Verb & "] (" & Item.HelpString & ")"))
            If Item.HasSubMenu Then Print(Item.SubMenu, Indent & "  ")
        Next
    End Sub

    Private Function AllItems(Menu As ShellMenu) As IEnumerable(Of ShellMenuItem)
        Return Menu.Items.SelectMany(Function(Item) If(Item.HasSubMenu, {Item}.Concat(AllItems(Item.SubMenu)), {Item}))
    End Function

    ''' <summary>
    ''' Draws the menu and each submenu as columns side by side, as they cascade on screen; the chosen
    ''' item is drawn selected.
    ''' </summary>
    Private Sub Draw(Extension As ContextMenuExtension, Menu As ShellMenu, Chosen As ShellMenuItem, DrawTo As String)
        Const SeparatorHeight As Integer = 8
        Dim Columns As New List(Of List(Of ShellMenuItem)) From {Menu.Items}
        Columns.AddRange(AllItems(Menu).Where(Function(Item) Item.HasSubMenu).Select(Function(Item) Item.SubMenu.Items))
        Dim Sizes As New Dictionary(Of ShellMenuItem, Size)
        Using Scratch As New Bitmap(1, 1), ScratchGraphics As Graphics = Graphics.FromImage(Scratch)
            For Each Column In Columns
                For Each Item As ShellMenuItem In Column
                    Dim Measure As New EZSMeasureItemEventArgs(ScratchGraphics, Column.IndexOf(Item), Item)
                    If Not Item.Separator Then Handler(Extension, "OnMeasureMenuItem", Measure)
                    Sizes(Item) = New Size(Measure.ItemWidth, If(Item.Separator, SeparatorHeight, Measure.ItemHeight))
                Next
            Next
        End Using
        Dim Widths = Columns.Select(Function(Column) Column.Max(Function(Item) Sizes(Item).Width)).ToList()
        Using Image As New Bitmap(Math.Max(1, Widths.Sum()), Math.Max(1, Columns.Max(Function(Column) Column.Sum(Function(Item) Sizes(Item).Height)))),
              ImageGraphics As Graphics = Graphics.FromImage(Image)
            ImageGraphics.Clear(SystemColors.Menu)
            For ColumnIndex As Integer = 0 To Columns.Count - 1
                ' Each menu is a window of its own: its items are drawn from its own left edge.
                ImageGraphics.ResetTransform()
                ImageGraphics.TranslateTransform(Widths.Take(ColumnIndex).Sum(), 0)
                Dim Top As Integer = 0
                For Each Item As ShellMenuItem In Columns(ColumnIndex)
                    Dim Bounds As New Rectangle(0, Top, Widths(ColumnIndex), Sizes(Item).Height)
                    If Item.Separator Then
                        ImageGraphics.DrawLine(SystemPens.ControlDark, Bounds.Left + 2, Bounds.Top + SeparatorHeight \ 2, Bounds.Right - 2, Bounds.Top + SeparatorHeight \ 2)
                    Else
                        Dim State As DrawItemState = If(Item Is Chosen, DrawItemState.Selected Or DrawItemState.NoAccelerator, DrawItemState.NoAccelerator)
                        Handler(Extension, "OnDrawMenuItem", New EZSDrawItemEventArgs(ImageGraphics, SystemInformation.MenuFont, Bounds, Columns(ColumnIndex).IndexOf(Item), State, Item))
                    End If
                    Top += Bounds.Height
                Next
            Next
            Image.Save(DrawTo, Imaging.ImageFormat.Png)
        End Using
        Console.WriteLine("drawn to " & DrawTo)
    End Sub
End Module
