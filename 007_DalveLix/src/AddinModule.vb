' Declares the state of an Outlook add-in built on Add-in Express: path, URL and message strings,
' on/off flags, an Outlook namespace handle, a registry key, a wait handle, and the command bar,
' menu, ribbon and timer controls for explorer and inspector windows. The class is partial and
' most members are Friend, so any code in the assembly can read and set them. Controls are held
' WithEvents so handlers can attach to them through Handles clauses. Option Compare Text makes
' string comparisons written in this file case-insensitive.
Option Compare Text
Option Explicit On 


Imports System.Threading
Imports System.Runtime.InteropServices

Imports Microsoft.Win32
Imports System.Windows.Forms

<ProgId("OutLookAddIn.AddinModule")> _
<Guid("6AB15448-788F-48A4-BABC-7D72BA291AAC")> _
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Private components As System.ComponentModel.IContainer

    Friend VeldaVikExePath As String
    Friend DalveLixDllPath As String
    Friend PTPTempDirectory As String
    Private WaitHandle As EventWaitHandle
    ''' <summary>
    ''' A RegistryKey keeps its underlying handle open until it is closed or disposed.
    ''' </summary>
    Friend UserRegistryKey As Microsoft.Win32.RegistryKey
    Friend AddInEnabled As Boolean
    Friend SendKeyFileDefault As Boolean
    Friend PTPUrl As String
    Friend ResultMessage As String

    Friend PTPMessageReplacementHtml As String
    Friend PTPMessageReplacementText As String
    Friend PTPSfxMessageReplacementText As String

    Friend ClientVersion As String

    Friend ClientCopyRight As String
    Friend HTMLHeader As String
    Friend HTMLTrailer As String
    Friend OutlookContactStrictMatch As Boolean
    Friend OutlookContactLookUp As Boolean

    ''' <summary>
    ''' Typed against the Outlook _NameSpace interface, so calls through it are bound at compile
    ''' time rather than looked up by name at run time.
    ''' </summary>
    Friend OutLookNS As Outlook._NameSpace
    Private ProgressForm As ProgressForm

    Private adxCommandBar As AddinExpress.MSO.ADXCommandBar

    ''' <summary>
    ''' A Visual Basic Collection, so its items are indexed from 1 and can also be stored and
    ''' fetched by string key.
    ''' </summary>
    Friend SentItemsEventsList As Collection

    Friend WithEvents MapiStoreAccessor As Object
    ''' <summary>
    ''' The explorer and inspector each get a toolbar and a menu bar with parallel Encrypt entries,
    ''' and the inspector and response views also get ribbon check boxes. An option added to one
    ''' surface usually needs a matching control on the others.
    ''' </summary>
    Friend WithEvents ExplorerToolBar As AddinExpress.MSO.ADXOlExplorerCommandBar
    Friend WithEvents OutlookEvents As AddinExpress.MSO.ADXOutlookAppEvents
    Friend WithEvents ExplorerTBLabel As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents ExplorerTBEncryptContents As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerTBEncryptAttachments As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerTBEncryptImages As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerTBDecryptAttachments As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerMenuBar As AddinExpress.MSO.ADXOlExplorerCommandBar
    Friend WithEvents ExplorerMBTools As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents ExplorerMBPTP As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents ExplorerMBEncryptContents As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerMBEncryptAttachments As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerMBEncryptImages As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerMBDecryptAttachments As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorToolBar As AddinExpress.MSO.ADXOlInspectorCommandBar
    Friend WithEvents InspectorTBLabel As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorTBEncryptContents As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorTBEncryptAttachments As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorTBEncryptImages As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorMenuBar As AddinExpress.MSO.ADXOlInspectorCommandBar
    Friend WithEvents InspectorMBTools As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents InspectorMBPTP As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents InspectorMBEncryptContents As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorMBEncryptAttachments As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorMBEncryptImages As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorRibbonTab As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents InspectorRibbonGroup As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents InspectorRTEncryptContents As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents InspectorRTEncryptAttachments As AddinExpress.MSO.ADXRibbonCheckBox
    ''' <summary>
    ''' A Windows Forms timer raises Tick through the message loop on the thread that created it, so
    ''' its handler never runs on a worker thread.
    ''' </summary>
    Friend WithEvents OutBoxTimer As System.Windows.Forms.Timer
    Friend WithEvents ExplorerTBDecryptMessage As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerMBDecryptMessage As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerTBSendKeyFile As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerMBSendKeyFile As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorRibbonTabRead As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents ResponseRibbonTab As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents ResponseRibbonGroup As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents ResponseRTEncryptContents As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents ResponseRTEncryptAttachments As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents ResponseRTEncryptImages As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents InspectorRTEncryptImages As AddinExpress.MSO.ADXRibbonCheckBox
End Class
