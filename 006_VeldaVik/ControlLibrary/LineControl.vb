Imports System.ComponentModel

''' <summary>
''' A separator line for dialogs: the client's and the add-in's forms place it above their
''' buttons. It draws a line of LineWidth pixels across its width in one of the LineStyle looks.
''' </summary>
Public Class LineControl
    Inherits Control

    Public Enum LineStyle
        Flat
        Horizontal
        Etched
        etchedHorizontalLine
        Sunken
        Pressed
        [Static]
    End Enum

    Private _Style As LineStyle = LineStyle.Etched
    Private _LineWidth As Integer = 2

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        TabStop = False
    End Sub

    <DefaultValue(GetType(LineStyle), "Etched")>
    Public Property Style As LineStyle
        Get
            Return _Style
        End Get
        Set(value As LineStyle)
            _Style = value
            Invalidate()
        End Set
    End Property

    <DefaultValue(2)>
    Public Property LineWidth As Integer
        Get
            Return _LineWidth
        End Get
        Set(value As Integer)
            _LineWidth = Math.Max(1, value)
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim Top As Integer = Math.Max(0, (Height - _LineWidth) \ 2)
        Dim Half As Integer = Math.Max(1, _LineWidth \ 2)

        Select Case _Style
            Case LineStyle.Flat, LineStyle.Horizontal
                ' One solid line in the text colour.
                Using Brush As New SolidBrush(ForeColor)
                    e.Graphics.FillRectangle(Brush, 0, Top, Width, _LineWidth)
                End Using
            Case Else
                ' Etched, Sunken, Pressed and Static: dark over light, a groove cut into the surface.
                e.Graphics.FillRectangle(SystemBrushes.ControlDark, 0, Top, Width, Half)
                e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, 0, Top + Half, Width, Half)
        End Select
    End Sub

End Class
