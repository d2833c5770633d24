' STAND-IN for the LogicNP EZShellExtensions framework, not part of the product and not its maker's
' code. The real framework is the bridge between Windows Explorer and a managed context-menu
' extension; no package serves it. This one holds only the members 003's PTPContextMenuExtension
' uses, written from its calls: the host (Explorer, here stubs/ExplorerHost) sets TargetFiles and
' calls the overridable handlers with these event arguments; RegisterExtension/UnRegisterExtension
' write and remove the shell's handler keys for each TargetExtension.
Imports Microsoft.Win32

''' <summary>
''' A context-menu extension: Explorer hands it the selected paths, asks it for menu items, has it
''' measure and draw the owner-drawn ones and runs the chosen item through it.
''' </summary>
Public MustInherit Class ContextMenuExtension

    ''' <summary>The full paths of the items selected in Explorer.</summary>
    Public Property TargetFiles As String() = New String() {}

    ''' <summary>Called once before use; the extension is not used when it returns False.</summary>
    Protected Overridable Function OnInitialize() As Boolean
        Return True
    End Function

    Protected Overridable Sub OnGetMenuItems(ByVal e As GetMenuitemsEventArgs)
    End Sub

    Protected Overridable Function OnExecuteMenuItem(ByVal e As ExecuteItemEventArgs) As Boolean
        Return False
    End Function

    Protected Overridable Sub OnMeasureMenuItem(ByVal e As EZSMeasureItemEventArgs)
    End Sub

    Protected Overridable Sub OnDrawMenuItem(ByVal e As EZSDrawItemEventArgs)
    End Sub

    ''' <summary>
    ''' Registers the extension with the shell: HKCR\&lt;target&gt;\shellex\ContextMenuHandlers\&lt;type&gt;
    ''' holds the class id, for each TargetExtension attribute of the type.
    ''' </summary>
    Public Shared Sub RegisterExtension(ByVal ExtensionType As Type)
        For Each Target As TargetExtensionAttribute In ExtensionType.GetCustomAttributes(GetType(TargetExtensionAttribute), False)
            Using Key As RegistryKey = Registry.ClassesRoot.CreateSubKey(HandlerKey(Target, ExtensionType))
                Key.SetValue("", ExtensionType.GUID.ToString("B"))
            End Using
        Next
    End Sub

    Public Shared Sub UnRegisterExtension(ByVal ExtensionType As Type)
        For Each Target As TargetExtensionAttribute In ExtensionType.GetCustomAttributes(GetType(TargetExtensionAttribute), False)
            Registry.ClassesRoot.DeleteSubKeyTree(HandlerKey(Target, ExtensionType), False)
        Next
    End Sub

    Private Shared Function HandlerKey(ByVal Target As TargetExtensionAttribute, ByVal ExtensionType As Type) As String
        Return Target.Extension & "\shellex\ContextMenuHandlers\" & ExtensionType.FullName
    End Function
End Class

''' <summary>
''' The file extension ("*" for every file, "Folder" for folders) an extension applies to. The
''' extension passes False as the second argument; its callers don't show what it means, so it is
''' not used here.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public Class TargetExtensionAttribute
    Inherits Attribute

    Public ReadOnly Property Extension As String

    Public Sub New(ByVal Extension As String, ByVal Value As Boolean)
        Me.Extension = Extension
    End Sub
End Class

''' <summary>A menu: the context menu itself or an item's submenu.</summary>
Public Class ShellMenu
    Public ReadOnly Property Items As New List(Of ShellMenuItem)

    Public Function AddItem(ByVal Caption As String, ByVal Verb As String, ByVal HelpString As String) As ShellMenuItem
        Return InsertItem(Caption, Verb, HelpString, Items.Count)
    End Function

    Public Function InsertItem(ByVal Caption As String, ByVal Verb As String, ByVal HelpString As String, ByVal Position As Integer) As ShellMenuItem
        Dim Item As New ShellMenuItem With {.Caption = Caption, .Verb = Verb, .HelpString = HelpString}
        Items.Insert(Math.Min(Position, Items.Count), Item)
        Return Item
    End Function

    Public Function InsertItem(ByVal Caption As String, ByVal Position As Integer) As ShellMenuItem
        Return InsertItem(Caption, "", "", Position)
    End Function
End Class

Public Class ShellMenuItem
    Public Property Caption As String
    ''' <summary>The name the extension gives the item; handed back when it is chosen.</summary>
    Public Property Verb As String
    ''' <summary>The text Explorer shows in its status bar for the item.</summary>
    Public Property HelpString As String
    Public Property Separator As Boolean
    ''' <summary>True when the extension measures and draws the item itself.</summary>
    Public Property OwnerDraw As Boolean
    Public Property HasSubMenu As Boolean
    Public ReadOnly Property SubMenu As New ShellMenu
End Class

Public Class GetMenuitemsEventArgs
    Inherits EventArgs

    Public ReadOnly Property Menu As ShellMenu

    Public Sub New(ByVal Menu As ShellMenu)
        Me.Menu = Menu
    End Sub
End Class

Public Class ExecuteItemEventArgs
    Inherits EventArgs

    Public ReadOnly Property MenuItem As ShellMenuItem
    ''' <summary>The shell's invoke flags: &amp;H40000000 while Control is held, &amp;H10000000 while Shift is.</summary>
    Public ReadOnly Property Flags As Integer

    Public Sub New(ByVal MenuItem As ShellMenuItem, ByVal Flags As Integer)
        Me.MenuItem = MenuItem
        Me.Flags = Flags
    End Sub
End Class

Public Class EZSMeasureItemEventArgs
    Inherits MeasureItemEventArgs

    Public ReadOnly Property MenuItem As ShellMenuItem

    Public Sub New(ByVal Graphics As Graphics, ByVal Index As Integer, ByVal MenuItem As ShellMenuItem)
        MyBase.New(Graphics, Index)
        Me.MenuItem = MenuItem
    End Sub
End Class

Public Class EZSDrawItemEventArgs
    Inherits DrawItemEventArgs

    Public ReadOnly Property MenuItem As ShellMenuItem

    Public Sub New(ByVal Graphics As Graphics, ByVal Font As Font, ByVal Bounds As Rectangle, ByVal Index As Integer, ByVal State As DrawItemState, ByVal MenuItem As ShellMenuItem)
        MyBase.New(Graphics, Font, Bounds, Index, State)
        Me.MenuItem = MenuItem
    End Sub
End Class
