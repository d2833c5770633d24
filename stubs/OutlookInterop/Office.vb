' STAND-IN for Office's shared command-bar types (Microsoft.Office.Core) as the add-in
' (007_DalveLix) uses them, not part of the product: only the interfaces, members and enum values
' that the add-in's code calls, with Office's numeric values.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Enum MsoBarProtection
        msoBarNoProtection = 0
    End Enum

    Public Interface CommandBars
        Inherits IEnumerable
        Default ReadOnly Property Item(Index As Object) As CommandBar
    End Interface

    Public Interface CommandBar
        ''' <summary>
        ''' Read-only in this stub, whereas Office's CommandBar.Name can also be set.
        ''' </summary>
        ReadOnly Property Name As String
        ReadOnly Property Controls As CommandBarControls
        Property Protection As MsoBarProtection
        Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing, Optional Recursive As Object = Nothing) As CommandBarControl
    End Interface

    Public Interface CommandBarControls
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
    End Interface

    Public Interface CommandBarControl
        ReadOnly Property Id As Integer
        ReadOnly Property Index As Integer
        Property Caption As String
        Property Tag As String
        Property Visible As Boolean
        Property BeginGroup As Boolean
    End Interface

    Public Interface CommandBarButton
        Inherits CommandBarControl
        Property Style As MsoButtonStyle
        Sub CopyFace()
        Sub PasteFace()
        Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
    End Interface

End Namespace
