' STAND-IN for the add-in framework's command-bar components (toolbars, menus, their buttons and
' pop-ups), not part of the product: only the types and members that the add-in (007_DalveLix)
' calls. The stand-in host doesn't build the bars in Office, so a control's ControlObj stays
' Nothing until the add-in binds one itself; PerformClick is the host's click on a button.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

Public Delegate Sub ADXClick_EventHandler(sender As Object)

''' <summary>
''' Office's button states: Up = 0 and Down = -1, so Not turns one into the other.
''' </summary>
Public Enum ADXMsoButtonState
    adxMsoButtonUp = 0
    adxMsoButtonDown = -1
End Enum

Public Enum ADXMsoButtonStyle
    adxMsoButtonCaption = 2
    adxMsoButtonIconAndCaption = 3
End Enum

Public Enum ADXMsoBarPosition
    adxMsoBarPopup = 5
End Enum

''' <summary>
''' The explorer item types a bar shows for, one bit per Outlook item type (1 shifted by OlItemType).
''' </summary>
<Flags>
Public Enum ADXOlExplorerItemTypes
    olMailItem = 1
    olContactItem = 4
End Enum

''' <summary>
''' The controls of a bar or pop-up, in order. Add returns the control it added.
''' </summary>
Public Class ADXCommandBarControlCollection
    Inherits Collection(Of ADXCommandBarControl)

    Public Shadows Function Add(Control As ADXCommandBarControl) As ADXCommandBarControl
        MyBase.Add(Control)
        Return Control
    End Function

    Public Function GetControlByControlTag(ControlTag As String, Recursive As Boolean) As ADXCommandBarControl
        For Each Control As ADXCommandBarControl In Me
            If Control.ControlTag = ControlTag Then Return Control
            If Recursive AndAlso TypeOf Control Is ADXCommandBarPopup Then
                Dim Found As ADXCommandBarControl = CType(Control, ADXCommandBarPopup).Controls.GetControlByControlTag(ControlTag, True)
                If Found IsNot Nothing Then Return Found
            End If
        Next
        Return Nothing
    End Function
End Class

Public Class ADXCommandBar
    Inherits Component

    Public Property CommandBarName As String
    Public Property CommandBarTag As String
    Public ReadOnly Property Controls As New ADXCommandBarControlCollection
    Public Property Position As ADXMsoBarPosition
    Public Property Temporary As Boolean
    Public Property UpdateCounter As Integer
    Public Property UseForRibbon As Boolean = True
    Public Property Description As String = ""
    ''' <summary>
    ''' The Office command bar this bar stands for.
    ''' </summary>
    Public Property CommandBarObj As Object

    Public Sub New()
    End Sub

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXOlExplorerCommandBar
    Inherits ADXCommandBar

    Public Property ItemTypes As ADXOlExplorerItemTypes

    Public Sub New(Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class

Public Class ADXOlInspectorCommandBar
    Inherits ADXCommandBar

    Public Sub New(Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class

Public MustInherit Class ADXCommandBarControl
    Inherits Component

    Public Property Caption As String
    Public Property ControlTag As String
    Public Property Temporary As Boolean
    Public Property UpdateCounter As Integer
    Public Property BeginGroup As Boolean
    Public Property Visible As Boolean = True
    Public Property Enabled As Boolean = True
    ''' <summary>
    ''' The Office control this control stands for, once its bar is built.
    ''' </summary>
    Public Property ControlObj As Object
End Class

Public Class ADXCommandBarPopup
    Inherits ADXCommandBarControl

    Public ReadOnly Property Controls As New ADXCommandBarControlCollection
    Public Property Id As Integer
    Public Property AfterID As Integer

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub
End Class

Public Class ADXCommandBarButton
    Inherits ADXCommandBarControl

    Public Event Click As ADXClick_EventHandler

    Public Property State As ADXMsoButtonState
    Public Property Style As ADXMsoButtonStyle
    Public Property TooltipText As String
    Public Property Image As Integer = -1
    Public Property ImageList As ImageList
    Public Property ImageTransparentColor As Color
    ''' <summary>
    ''' The position on the bar before which the Office control goes (0: at the end).
    ''' </summary>
    Public Property Before As Integer

    Public Sub New()
    End Sub

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Copies this button's settings to its Office control.
    ''' </summary>
    Public Sub UpdateControlObj(AddinModule As ADXAddinModule)
        Dim Button As Office.CommandBarButton = CType(ControlObj, Office.CommandBarButton)
        Button.Caption = Caption
        Button.Tag = ControlTag
        Button.BeginGroup = BeginGroup
        Button.Visible = Visible
        Button.Style = CType(Style, Office.MsoButtonStyle)
    End Sub

    Public Sub PerformClick()
        RaiseEvent Click(Me)
    End Sub
End Class
