' STAND-IN for the add-in framework's ribbon components (tabs, groups, buttons, check boxes, menus
' and the context menu), not part of the product: only the types and members that the add-in
' (007_DalveLix) calls. PerformClick is the host's click: a check box or toggle button changes its
' Pressed state first, then OnClick is raised with it.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The ribbon control that Office hands to a click handler.
''' </summary>
Public Interface IRibbonControl
End Interface

Public Delegate Sub ADXRibbonOnClick_EventHandler(sender As Object, control As IRibbonControl, pressed As Boolean)

''' <summary>
''' The kinds of Office window a ribbon control appears in (Outlook's inspector kinds and its
''' explorer).
''' </summary>
<Flags>
Public Enum ADXRibbons As Long
    OutlookMailRead = 1
    OutlookMailCompose = 2
    OutlookContact = 32
    OutlookExplorer = 16777216
End Enum

Public Enum ADXRibbonXControlSize
    RibbonControlSizeRegular = 0
    RibbonControlSizeLarge = 1
End Enum

Public MustInherit Class ADXRibbonControl
    Inherits Component

    Public Property Id As String
    Public Property Caption As String
    Public Property Ribbons As ADXRibbons
    Public Property Visible As Boolean = True
    Public Property Enabled As Boolean = True
    Public Property ScreenTip As String
    Public Property SuperTip As String
    Public Property ImageTransparentColor As Color
    ''' <summary>
    ''' The controls inside this one (a tab's groups, a group's or menu's buttons).
    ''' </summary>
    Public ReadOnly Property Controls As New Collection(Of ADXRibbonControl)
End Class

Public Class ADXRibbonTab
    Inherits ADXRibbonControl

    ''' <summary>
    ''' The built-in Office tab this tab adds to.
    ''' </summary>
    Public Property IdMso As String
    ''' <summary>
    ''' The contextual tab set the tab shows in.
    ''' </summary>
    Public Property Context As String

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXRibbonGroup
    Inherits ADXRibbonControl

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXRibbonMenu
    Inherits ADXRibbonControl

    Public Property Title As String

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXRibbonContextMenu
    Inherits ADXRibbonControl

    ''' <summary>
    ''' The Office context menus this menu adds to.
    ''' </summary>
    Public ReadOnly Property ContextMenuNames As New List(Of String)

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXRibbonSeparator
    Inherits ADXRibbonControl

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXRibbonMenuSeparator
    Inherits ADXRibbonControl

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXRibbonButton
    Inherits ADXRibbonControl

    Public Event OnClick As ADXRibbonOnClick_EventHandler

    Public Property ToggleButton As Boolean
    Public Property Pressed As Boolean
    Public Property Tag As Integer
    Public Property Image As Integer = -1
    Public Property ImageList As ImageList
    Public Property Size As ADXRibbonXControlSize
    Public Property ShowCaption As Boolean = True

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub

    Public Sub PerformClick()
        If ToggleButton Then Pressed = Not Pressed
        RaiseEvent OnClick(Me, Nothing, Pressed)
    End Sub
End Class

Public Class ADXRibbonCheckBox
    Inherits ADXRibbonControl

    Public Event OnClick As ADXRibbonOnClick_EventHandler

    Public Property Pressed As Boolean

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub

    Public Sub PerformClick()
        Pressed = Not Pressed
        RaiseEvent OnClick(Me, Nothing, Pressed)
    End Sub
End Class

''' <summary>
''' A button with a menu (in Controls) beside it; clicking the button part raises OnClick.
''' </summary>
Public Class ADXRibbonSplitButton
    Inherits ADXRibbonControl

    Public Event OnClick As ADXRibbonOnClick_EventHandler

    Public Property Tag As Integer
    Public Property Image As Integer = -1
    Public Property ImageList As ImageList

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub

    Public Sub PerformClick()
        RaiseEvent OnClick(Me, Nothing, False)
    End Sub
End Class
