' STAND-IN for Office's command bars, not part of the product: an explorer's command bars (one
' context menu) whose controls the add-in (007_DalveLix) finds, inserts and binds, with buttons the
' host can click. Faces are copied and pasted through one clipboard, as in Office.

Public Class OfficeCommandBars
    Implements Office.CommandBars

    Public ReadOnly List As New List(Of OfficeCommandBar)

    Default Public ReadOnly Property Item(Index As Object) As Office.CommandBar Implements Office.CommandBars.Item
        Get
            ' An unknown name gives Nothing here, where Office raises an error.
            If TypeOf Index Is String Then Return List.FirstOrDefault(Function(Bar) Bar.Name = CStr(Index))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator
    End Function
End Class

Public Class OfficeCommandBar
    Implements Office.CommandBar

    Public ReadOnly Buttons As New OfficeCommandBarControls

    Public Sub New(Name As String)
        Me.Name = Name
    End Sub

    Public ReadOnly Property Name As String Implements Office.CommandBar.Name
    Public Property Protection As Office.MsoBarProtection Implements Office.CommandBar.Protection

    Public ReadOnly Property Controls As Office.CommandBarControls Implements Office.CommandBar.Controls
        Get
            Return Buttons
        End Get
    End Property

    ''' <summary>
    ''' The first control with the given id and tag (either may be left out), or Nothing.
    ''' </summary>
    Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing, Optional Recursive As Object = Nothing) As Office.CommandBarControl Implements Office.CommandBar.FindControl
        ' Type, Visible and Recursive are ignored here; Office's FindControl filters on control
        ' type and visibility and can search submenus.
        Return Buttons.List.FirstOrDefault(Function(Button) (Not TypeOf Id Is Integer OrElse Button.Id = CInt(Id)) AndAlso (Not TypeOf Tag Is String OrElse Button.Tag = CStr(Tag)))
    End Function
End Class

Public Class OfficeCommandBarControls
    Implements Office.CommandBarControls

    Public ReadOnly List As New List(Of OfficeCommandBarButton)

    Public ReadOnly Property Count As Integer Implements Office.CommandBarControls.Count
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>
    ''' Inserts a button before the control at position Before (from 1), or at the end.
    ''' </summary>
    Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As Office.CommandBarControl Implements Office.CommandBarControls.Add
        ' Type, Parameter and Temporary are ignored and every control is a button; Office adds the
        ' control type asked for.
        Dim Button As New OfficeCommandBarButton(Me, If(TypeOf Id Is Integer, CInt(Id), 1))
        If TypeOf Before Is Integer AndAlso CInt(Before) >= 1 AndAlso CInt(Before) <= List.Count Then
            List.Insert(CInt(Before) - 1, Button)
        Else
            List.Add(Button)
        End If
        Return Button
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator
    End Function
End Class

Public Class OfficeCommandBarButton
    Implements Office.CommandBarButton

    Private Shared Clipboard As Object
    Private ReadOnly Owner As OfficeCommandBarControls
    Public Face As Object

    Public Event Click(Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Implements Office.CommandBarButton.Click

    Public Sub New(Owner As OfficeCommandBarControls, Id As Integer)
        Me.Owner = Owner
        Me.Id = Id
    End Sub

    Public ReadOnly Property Id As Integer Implements Office.CommandBarControl.Id
    Public Property Caption As String Implements Office.CommandBarControl.Caption
    Public Property Tag As String = "" Implements Office.CommandBarControl.Tag
    Public Property Visible As Boolean = True Implements Office.CommandBarControl.Visible
    Public Property BeginGroup As Boolean Implements Office.CommandBarControl.BeginGroup
    Public Property Style As Office.MsoButtonStyle Implements Office.CommandBarButton.Style

    Public ReadOnly Property Index As Integer Implements Office.CommandBarControl.Index
        Get
            Return Owner.List.IndexOf(Me) + 1
        End Get
    End Property

    Public Sub CopyFace() Implements Office.CommandBarButton.CopyFace
        ' The face goes to a field shared by all buttons, not to the system clipboard.
        Clipboard = Face
    End Sub

    Public Sub PasteFace() Implements Office.CommandBarButton.PasteFace
        Face = Clipboard
    End Sub

    ''' <summary>
    ''' The user's click on the menu entry.
    ''' </summary>
    Public Sub PerformClick()
        Dim CancelDefault As Boolean
        RaiseEvent Click(Me, CancelDefault)
    End Sub
End Class
