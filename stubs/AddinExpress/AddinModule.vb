' STAND-IN for the add-in framework's module, its Outlook events and their enums, not part of the
' product. The framework isn't to be had here; this holds only the types and members that the
' add-in (007_DalveLix) calls, written from those calls. The real framework is driven by Office
' through COM; here a host program (stubs/OutlookHost) sets HostApplication and calls the Raise*
' methods in the order Office would.

''' <summary>
''' The base of the add-in's module: its lifetime events, the host application and the look-ups of
''' its own command-bar and ribbon components.
''' </summary>
Public Class ADXAddinModule
    Inherits Component

    Public Event AddinInitialize As EventHandler
    Public Event AddinStartupComplete As EventHandler
    Public Event AddinBeginShutdown As EventHandler
    Public Event AddinFinalize As EventHandler

    ''' <summary>
    ''' The Office application that loaded the add-in (for Outlook, its _Application).
    ''' </summary>
    Public Property HostApplication As Object
    Public Property OutlookShutdownBehavior As OutlookShutdownBehavior
    ''' <summary>
    ''' The command bars that FindCommandBarObj searches (an Office CommandBars collection).
    ''' </summary>
    Public Property CommandBarsObj As Object
    Public Property AddinName As String
    Public Property Description As String
    Public Property RegisterForAllUsers As Boolean
    Public Property SupportedApps As ADXOfficeHostApp

    ''' <summary>
    ''' The container of the module's designer components; the module overrides it.
    ''' </summary>
    Public Overridable Function GetContainer() As IContainer
        Return Nothing
    End Function

    Public Overridable Sub UninstallControls()
    End Sub

    ''' <summary>
    ''' Called when the add-in's assembly is registered for COM. The stand-in host loads the add-in
    ''' directly, so there is no list of Office add-ins to write to.
    ''' </summary>
    Public Shared Sub ADXRegister(AddinType As Type)
    End Sub

    Public Shared Sub ADXUnregister(AddinType As Type)
    End Sub

    ''' <summary>
    ''' The command bar of that name in CommandBarsObj, or Nothing.
    ''' </summary>
    Public Function FindCommandBarObj(CommandBarName As String) As Object
        If CommandBarsObj Is Nothing Then Return Nothing
        For Each Bar As Office.CommandBar In CType(CommandBarsObj, Office.CommandBars)
            If Bar.Name = CommandBarName Then Return Bar
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The Office control behind the module's own command-bar control of that type and tag;
    ''' Nothing when there is none or its bar hasn't been built in Office.
    ''' </summary>
    Public Function FindControlObj(ControlType As Office.MsoControlType, ControlTag As String) As Object
        For Each Control As ADXCommandBarControl In GetContainer().Components.OfType(Of ADXCommandBarControl)()
            If Control.ControlTag = ControlTag AndAlso (ControlType <> Office.MsoControlType.msoControlButton OrElse TypeOf Control Is ADXCommandBarButton) Then Return Control.ControlObj
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The module's ribbon component with that Id, or Nothing.
    ''' </summary>
    Public Function FindRibbonControl(Id As String) As Object
        Return GetContainer().Components.OfType(Of ADXRibbonControl)().FirstOrDefault(Function(Control) Control.Id = Id)
    End Function

#Region " Host side "

    Public Sub RaiseAddinInitialize()
        RaiseEvent AddinInitialize(Me, EventArgs.Empty)
    End Sub

    Public Sub RaiseAddinStartupComplete()
        RaiseEvent AddinStartupComplete(Me, EventArgs.Empty)
    End Sub

    Public Sub RaiseAddinBeginShutdown()
        RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty)
    End Sub

    Public Sub RaiseAddinFinalize()
        RaiseEvent AddinFinalize(Me, EventArgs.Empty)
    End Sub

#End Region

End Class

''' <summary>
''' How Outlook ends: Normal raises the add-in's shutdown events; Fast quits without them, so the
''' add-in's Quit handler is the last it hears.
''' </summary>
Public Enum OutlookShutdownBehavior
    Normal = 0
    Fast = 1
End Enum

<Flags>
Public Enum ADXOfficeHostApp
    ohaOutlook = 1
End Enum

''' <summary>
''' Outlook's application and explorer events, as the add-in handles them.
''' </summary>
Public Class ADXOutlookAppEvents
    Inherits Component

    Public Event NewExplorer(sender As Object, explorer As Object)
    Public Event ExplorerActivate(sender As Object, explorer As Object)
    Public Event ExplorerDeactivate(sender As Object, explorer As Object)
    Public Event ExplorerFolderSwitch(sender As Object, explorer As Object)
    Public Event ExplorerSelectionChange(sender As Object, explorer As Object)
    Public Event ExplorerAddCommandBars(sender As Object, explorer As Object)
    Public Event NewInspector(sender As Object, inspector As Object, folderName As String)
    Public Event InspectorActivate(sender As Object, inspector As Object, folderName As String)
    Public Event ItemLoad(sender As Object, item As Object)
    Public Event ExplorerInlineResponse(sender As Object, item As Object)
    Public Event Quit As EventHandler
    Public Event CommandBarsUpdate As EventHandler
    Public Event NewMailEx(sender As Object, entryIDCollection As String)
    Public Event ItemSend(sender As Object, e As ADXOlItemSendEventArgs)
    Public Event ItemContextMenuDisplay(sender As Object, commandBar As Object, target As Object)

    Public Sub New()
    End Sub

    Public Sub New(Container As IContainer)
        Container.Add(Me)
    End Sub

#Region " Host side "

    Public Sub RaiseExplorerFolderSwitch(Explorer As Outlook.Explorer)
        RaiseEvent ExplorerFolderSwitch(Me, Explorer)
    End Sub

    Public Sub RaiseExplorerSelectionChange(Explorer As Outlook.Explorer)
        RaiseEvent ExplorerSelectionChange(Me, Explorer)
    End Sub

    Public Sub RaiseNewInspector(Inspector As Outlook.Inspector, FolderName As String)
        RaiseEvent NewInspector(Me, Inspector, FolderName)
    End Sub

    Public Sub RaiseInspectorActivate(Inspector As Outlook.Inspector, FolderName As String)
        RaiseEvent InspectorActivate(Me, Inspector, FolderName)
    End Sub

    Public Sub RaiseExplorerInlineResponse(Item As Object)
        RaiseEvent ExplorerInlineResponse(Me, Item)
    End Sub

    Public Sub RaiseQuit()
        RaiseEvent Quit(Me, EventArgs.Empty)
    End Sub

    Public Sub RaiseCommandBarsUpdate()
        RaiseEvent CommandBarsUpdate(Me, EventArgs.Empty)
    End Sub

    Public Sub RaiseNewMailEx(EntryIDCollection As String)
        RaiseEvent NewMailEx(Me, EntryIDCollection)
    End Sub

    Public Sub RaiseItemSend(e As ADXOlItemSendEventArgs)
        RaiseEvent ItemSend(Me, e)
    End Sub

    Public Sub RaiseItemContextMenuDisplay(CommandBar As Office.CommandBar, Target As Outlook.Selection)
        RaiseEvent ItemContextMenuDisplay(Me, CommandBar, Target)
    End Sub

#End Region

End Class

''' <summary>
''' The item about to be sent; setting Cancel keeps it from being sent.
''' </summary>
Public Class ADXOlItemSendEventArgs
    Inherits EventArgs

    Public Sub New(Item As Object)
        Me.Item = Item
    End Sub

    Public ReadOnly Property Item As Object
    Public Property Cancel As Boolean
End Class

''' <summary>
''' Item events of one Outlook folder, handed to the Process* methods that a derived class
''' overrides. ConnectTo attaches it to a folder, RemoveConnection detaches it.
''' </summary>
Public Class ADXOutlookItemsEvents
    Private WithEvents FolderItems As Outlook.Items

    ''' <summary>
    ''' The stand-in needs nothing from the module that owns the connection.
    ''' </summary>
    Public Sub New(AddinModule As ADXAddinModule)
    End Sub

    Public Sub ConnectTo(Folder As Outlook.MAPIFolder)
        FolderItems = Folder.Items
    End Sub

    Public Sub RemoveConnection()
        FolderItems = Nothing
    End Sub

    Public Overridable Sub ProcessItemAdd(Item As Object)
    End Sub

    Public Overridable Sub ProcessItemChange(Item As Object)
    End Sub

    Public Overridable Sub ProcessItemRemove()
    End Sub

    Private Sub FolderItems_ItemAdd(Item As Object) Handles FolderItems.ItemAdd
        ProcessItemAdd(Item)
    End Sub

    Private Sub FolderItems_ItemChange(Item As Object) Handles FolderItems.ItemChange
        ProcessItemChange(Item)
    End Sub

    Private Sub FolderItems_ItemRemove() Handles FolderItems.ItemRemove
        ProcessItemRemove()
    End Sub
End Class
