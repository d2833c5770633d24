Option Compare Text

Imports System.IO
Imports System.Runtime.Remoting
Imports System.Drawing.Printing
Imports System.Threading.Thread

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base class release the window handle even if disposing the component
        ' container throws.
        Try
            ' Managed objects are touched only when disposing is True. A finalizer call passes
            ' False, and these objects may already be finalized then. The container stays Nothing
            ' when no designer component was registered in it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This must run last so the form's own handle and child controls go away after the
            ' components that may reference them.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SDPasswordInputBox As System.Windows.Forms.TextBox
    Friend WithEvents ContactListMenuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UserIdInputBox As System.Windows.Forms.TextBox
    Friend WithEvents HelpMenuDownload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessingListContextOpenContainer As System.Windows.Forms.ToolStripMenuItem

#Region " Class-Level Declarations "

    Public Splash As Splash
    ''' <summary>
    ''' Boolean fields start as False, so any check on this flag treats the form as not ready until
    ''' it is set explicitly.
    ''' </summary>
    Private FormReady As Boolean 'used to point out when start-up has completed
    Private FileMenuPrintCaption As String
    ''' <summary>
    ''' FormWindowState defaults to Normal, its zero value, until assigned.
    ''' </summary>
    Public SavedWindowState As FormWindowState
    ''' <summary>
    ''' Point and Size are structures, so these start as Point.Empty and Size.Empty, not Nothing.
    ''' Zero width and height have to be handled when they are restored.
    ''' </summary>
    Public SavedWindowLoc As Point
    Public SavedWindowSize As Size
    ''' <summary>
    ''' These two reference one row and cell of a ListView. They stop pointing at a displayed item
    ''' once that item is removed from the list.
    ''' </summary>
    Public ContactSI As ListViewItem.ListViewSubItem 'used when editing contacts
    Public ContactLI As ListViewItem
    Private DriveListDisplayed As Boolean 'tells if script is for changing or viewing WorkingDirectory
    Private ExtendedStatusMsg As String
    Private ProgressForm As ProgressForm
    Private SingleDecrypt As Boolean
    Private StatusImageKey As String
    Private SaveStatusImageKey As String
    ''' <summary>Keeps track of where the mouse is on a dragging action</summary>
    Private MouseLocation As Point
    ''' <summary>Identifies the column to sort the processing box. Positive value is ascending and negative is descending.</summary>
    Private CurrentSortColumn As Integer
    ''' <summary>This List keeps the information of the current contacts between refreshes.</summary>
    Public CurrentContacts As List(Of Contact)
    ''' <summary>Keeps track of which directory in the History you are on.</summary>
    Private WorkingDirHistoryIndex As Integer
    ''' <summary>Keep track whether the alt or shift key is down during the mouse down event.</summary>
    ''' <remarks>This works around a misbehaving Mono 2.0 and does not appear to be the bug Microsoft fixed in .NET 3.0 that supposedly addresses this problem of these properties.</remarks>
    Private FileListContextMenuAlt, FileListContextMenuShift, FileListContextMenuControl As Boolean
    ''' <summary>
    ''' This is the processing-list counterpart of the three flags above, recorded separately so
    ''' that state from one list never leaks into the other's menu. All of them start as False.
    ''' </summary>
    Private ProcessingListContextMenuAlt, ProcessingListContextMenuShift, ProcessingListContextMenuControl As Boolean
    ''' <summary>Keep track whether the alt or shift key is down during the selected index change events.</summary>
    ''' <remarks>This works around a misbehaving Mono 2.0 and does not appear to be the bug Microsoft fixed in .NET 3.0 that supposedly addresses this problem of these properties.</remarks>
    Private FileListAlt, FileListShift, FileListControl As Boolean
    Private OriginalPath As String
    Private PTPzListMode As Boolean
    Private PTPzFileName As String
    ''' <summary>
    ''' These two share one Dim line but keep their own types. SaveBGColor is a structure that
    ''' starts as Color.Empty, while SaveLabel starts as Nothing.
    ''' </summary>
    Private SaveLabel As String, SaveBGColor As Color
    ''' <summary>
    ''' Font is a reference type, so this is Nothing until a font is stored. A restore from it needs
    ''' to handle that case.
    ''' </summary>
    Private SaveFont As Font

#End Region

End Class
