' STAND-IN for Outlook itself, not part of the product: a small in-memory Outlook (application,
' MAPI namespace with one store of folders, explorer with its selection, inspector, mail and contact
' items with attachments, recipients and user properties) behind the interop interfaces of
' stubs/OutlookInterop. It keeps items in memory and attachment contents as bytes, and raises its
' folders' item events as Outlook does. Mail is not delivered anywhere: Send files the item into its
' sent-items folder. Members that the add-in reaches late-bound (Class, SenderEmailAddress,
' BodyFormat, FolderPath, PropertyAccessor, SendUsingAccount) are public members here.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Public Class OutlookApplication
    Implements Outlook._Application

    Public ReadOnly Session As OutlookNameSpace
    Public ReadOnly Explorer As OutlookExplorer
    ''' <summary>
    ''' The open inspector, if any (Display opens one).
    ''' </summary>
    Public Inspector As OutlookInspector

    Public Sub New(Version As String)
        Me.Version = Version
        Session = New OutlookNameSpace(Me)
        Explorer = New OutlookExplorer(Session.Inbox)
    End Sub

    Public ReadOnly Property Version As String Implements Outlook._Application.Version

    Public ReadOnly Property Name As String Implements Outlook._Application.Name
        Get
            Return "Outlook"
        End Get
    End Property

    Public ReadOnly Property ProductCode As String Implements Outlook._Application.ProductCode
        Get
            ' A fixed string in this stub; Outlook reports the code of the installed product.
            Return "{9F3A5C1E-0B7D-4E2A-8C61-5D4B2E7A9C30}"
        End Get
    End Property

    Public Function ActiveExplorer() As Outlook.Explorer Implements Outlook._Application.ActiveExplorer
        Return Explorer
    End Function

    Public Function ActiveInspector() As Outlook.Inspector Implements Outlook._Application.ActiveInspector
        Return Inspector
    End Function

    ''' <summary>
    ''' A new, unsaved mail whose folder is Drafts; the add-in creates mails only.
    ''' </summary>
    Public Function CreateItem(ItemType As Outlook.OlItemType) As Object Implements Outlook._Application.CreateItem
        ' Any type but mail throws here, while Outlook also creates contacts, appointments, tasks
        ' and other items.
        If ItemType <> Outlook.OlItemType.olMailItem Then Throw New NotSupportedException(ItemType.ToString)
        Return New OutlookMailItem(Session.Drafts)
    End Function

    Public Function GetNamespace(Type As String) As Outlook._NameSpace Implements Outlook._Application.GetNamespace
        If Type <> "MAPI" Then Throw New ArgumentException(Type)
        Return Session
    End Function
End Class

''' <summary>
''' The MAPI session: one store ("Personal Folders") with the default folders.
''' </summary>
Public Class OutlookNameSpace
    Implements Outlook._NameSpace

    Private ReadOnly App As OutlookApplication
    Private ReadOnly Stores As New OutlookFolders
    Public ReadOnly Store, Inbox, Outbox, SentMail, Drafts, Contacts, Calendar As OutlookFolder
    Public ReadOnly User As New OutlookRecipient("Example User", "user@example.org")
    Public ReadOnly Account As New OutlookAccount With {.DisplayName = "user@example.org", .UserName = "Example User", .SmtpAddress = "user@example.org", .AccountType = 2}

    Public Sub New(App As OutlookApplication)
        Me.App = App
        Store = New OutlookFolder(Me, "Personal Folders", Outlook.OlItemType.olMailItem, Me)
        Stores.List.Add(Store)
        Inbox = Store.AddFolder("Inbox", Outlook.OlItemType.olMailItem)
        Outbox = Store.AddFolder("Outbox", Outlook.OlItemType.olMailItem)
        SentMail = Store.AddFolder("Sent Items", Outlook.OlItemType.olMailItem)
        Drafts = Store.AddFolder("Drafts", Outlook.OlItemType.olMailItem)
        Contacts = Store.AddFolder("Contacts", Outlook.OlItemType.olContactItem)
        Calendar = Store.AddFolder("Calendar", Outlook.OlItemType.olAppointmentItem)
    End Sub

    Public ReadOnly Property Application As Outlook._Application Implements Outlook._NameSpace.Application
        Get
            Return App
        End Get
    End Property

    Public ReadOnly Property CurrentUser As Outlook.Recipient Implements Outlook._NameSpace.CurrentUser
        Get
            Return User
        End Get
    End Property

    Public ReadOnly Property Folders As Outlook.Folders Implements Outlook._NameSpace.Folders
        Get
            Return Stores
        End Get
    End Property

    Public Function GetDefaultFolder(FolderType As Outlook.OlDefaultFolders) As Outlook.MAPIFolder Implements Outlook._NameSpace.GetDefaultFolder
        ' Only Outbox and Calendar are served; any other default folder throws here, though
        ' Outlook returns Inbox, Drafts, Sent Items, Contacts and the rest.
        Select Case FolderType
            Case Outlook.OlDefaultFolders.olFolderOutbox : Return Outbox
            Case Outlook.OlDefaultFolders.olFolderCalendar : Return Calendar
        End Select
        Throw New ArgumentException(FolderType.ToString)
    End Function

    ''' <summary>
    ''' The item with that entry id in any folder; as Outlook, a COMException when there is none.
    ''' </summary>
    Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object Implements Outlook._NameSpace.GetItemFromID
        ' EntryIDStore is ignored and the single store is searched, each folder's own items before
        ' its subfolders, depth first.
        Dim Item As OutlookItem = Store.FindItem(EntryIDItem)
        If Item Is Nothing Then Throw New COMException("The operation failed. An object could not be found.", &H8004010F)
        Return Item
    End Function
End Class

Public Class OutlookExplorer
    Implements Outlook.Explorer

    Public Folder As OutlookFolder
    Public ReadOnly Selected As New OutlookSelection
    Public ReadOnly Bars As New OfficeCommandBars

    Public Sub New(Folder As OutlookFolder)
        Me.Folder = Folder
    End Sub

    Public ReadOnly Property Caption As String Implements Outlook.Explorer.Caption
        Get
            Return Folder.Name & " - Outlook"
        End Get
    End Property

    Public ReadOnly Property CurrentFolder As Outlook.MAPIFolder Implements Outlook.Explorer.CurrentFolder
        Get
            Return Folder
        End Get
    End Property

    Public ReadOnly Property Selection As Outlook.Selection Implements Outlook.Explorer.Selection
        Get
            Return Selected
        End Get
    End Property

    Public ReadOnly Property CommandBars As Office.CommandBars Implements Outlook.Explorer.CommandBars
        Get
            Return Bars
        End Get
    End Property
End Class

Public Class OutlookSelection
    Implements Outlook.Selection

    Public ReadOnly List As New List(Of Object)

    Public ReadOnly Property Count As Integer Implements Outlook.Selection.Count
        Get
            Return List.Count
        End Get
    End Property

    Public Function Item(Index As Object) As Object Implements Outlook.Selection.Item
        Return List(CInt(Index) - 1)
    End Function
End Class

Public Class OutlookInspector
    Implements Outlook.Inspector

    Private ReadOnly Item As OutlookItem

    Public Sub New(Item As OutlookItem)
        Me.Item = Item
    End Sub

    Public ReadOnly Property Caption As String Implements Outlook.Inspector.Caption
        Get
            Return Item.Title & " - " & If(TypeOf Item Is OutlookMailItem, "Message", "Contact")
        End Get
    End Property

    Public ReadOnly Property CurrentItem As Object Implements Outlook.Inspector.CurrentItem
        Get
            Return Item
        End Get
    End Property

    Public ReadOnly Property EditorType As Outlook.OlEditorType Implements Outlook.Inspector.EditorType
        Get
            If TypeOf Item Is OutlookMailItem Then Return CType(CType(Item, OutlookMailItem).BodyFormat, Outlook.OlEditorType)
            Return Outlook.OlEditorType.olEditorRTF
        End Get
    End Property

    Public Function IsWordMail() As Boolean Implements Outlook.Inspector.IsWordMail
        ' Always False here; Outlook returns True when Word is the item's editor.
        Return False
    End Function
End Class

Public Class OutlookFolder
    Implements Outlook.MAPIFolder

    Private ReadOnly Session As OutlookNameSpace
    Private ReadOnly ParentObject As Object
    Public ReadOnly SubFolders As New OutlookFolders
    Public ReadOnly Contents As New OutlookItems

    Public Sub New(Session As OutlookNameSpace, Name As String, ItemType As Outlook.OlItemType, Parent As Object)
        Me.Session = Session
        Me.Name = Name
        DefaultItemType = ItemType
        ParentObject = Parent
    End Sub

    Public ReadOnly Property Name As String Implements Outlook.MAPIFolder.Name
    Public ReadOnly Property EntryID As String = NewEntryID() Implements Outlook.MAPIFolder.EntryID
    Public ReadOnly Property DefaultItemType As Outlook.OlItemType Implements Outlook.MAPIFolder.DefaultItemType

    Public ReadOnly Property Description As String Implements Outlook.MAPIFolder.Description
        Get
            ' Always empty here, where Outlook returns the folder's own description.
            Return ""
        End Get
    End Property

    Public ReadOnly Property DefaultMessageClass As String Implements Outlook.MAPIFolder.DefaultMessageClass
        Get
            Select Case DefaultItemType
                Case Outlook.OlItemType.olContactItem : Return "IPM.Contact"
                Case Outlook.OlItemType.olAppointmentItem : Return "IPM.Appointment"
            End Select
            ' Task, note and journal folders would also get IPM.Note here, where Outlook gives
            ' each its own class.
            Return "IPM.Note"
        End Get
    End Property

    Public ReadOnly Property Folders As Outlook.Folders Implements Outlook.MAPIFolder.Folders
        Get
            Return SubFolders
        End Get
    End Property

    Public ReadOnly Property Items As Outlook.Items Implements Outlook.MAPIFolder.Items
        Get
            Return Contents
        End Get
    End Property

    Public ReadOnly Property Parent As Object Implements Outlook.MAPIFolder.Parent
        Get
            Return ParentObject
        End Get
    End Property

    Public ReadOnly Property FolderPath As String
        Get
            If TypeOf ParentObject Is OutlookFolder Then Return CType(ParentObject, OutlookFolder).FolderPath & "\" & Name
            Return "\\" & Name
        End Get
    End Property

    Public Function AddFolder(Name As String, ItemType As Outlook.OlItemType) As OutlookFolder
        Dim Folder As New OutlookFolder(Session, Name, ItemType, Me)
        SubFolders.List.Add(Folder)
        Return Folder
    End Function

    Public Function NewMail() As OutlookMailItem
        Return New OutlookMailItem(Me)
    End Function

    Public Function NewContact() As OutlookContactItem
        Return New OutlookContactItem(Me)
    End Function

    Friend ReadOnly Property [NameSpace] As OutlookNameSpace
        Get
            Return Session
        End Get
    End Property

    Friend Function FindItem(EntryID As String) As OutlookItem
        Dim Found As OutlookItem = Contents.List.OfType(Of OutlookItem).FirstOrDefault(Function(Item) Item.EntryID = EntryID)
        For Each Folder As OutlookFolder In SubFolders.List
            If Found Is Nothing Then Found = Folder.FindItem(EntryID)
        Next
        Return Found
    End Function

    Friend Shared Function NewEntryID() As String
        Return Guid.NewGuid.ToString("N").ToUpperInvariant
    End Function
End Class

Public Class OutlookFolders
    Implements Outlook.Folders

    Public ReadOnly List As New List(Of OutlookFolder)
    Private Cursor As Integer

    Public ReadOnly Property Count As Integer Implements Outlook.Folders.Count
        Get
            Return List.Count
        End Get
    End Property

    Public Function GetFirst() As Outlook.MAPIFolder Implements Outlook.Folders.GetFirst
        Cursor = 0
        Return GetNext()
    End Function

    Public Function GetNext() As Outlook.MAPIFolder Implements Outlook.Folders.GetNext
        Cursor += 1
        Return If(Cursor <= List.Count, List(Cursor - 1), Nothing)
    End Function
End Class

''' <summary>
''' A folder's items; adding, changing and removing one raises the folder's item events.
''' </summary>
Public Class OutlookItems
    Implements Outlook.Items

    Public ReadOnly List As New List(Of Object)
    Private Cursor As Integer

    Public Event ItemAdd(Item As Object) Implements Outlook.Items.ItemAdd
    Public Event ItemChange(Item As Object) Implements Outlook.Items.ItemChange
    Public Event ItemRemove() Implements Outlook.Items.ItemRemove

    Public ReadOnly Property Count As Integer Implements Outlook.Items.Count
        Get
            Return List.Count
        End Get
    End Property

    Public Function GetFirst() As Object Implements Outlook.Items.GetFirst
        Cursor = 0
        Return GetNext()
    End Function

    Public Function GetNext() As Object Implements Outlook.Items.GetNext
        Cursor += 1
        Return If(Cursor <= List.Count, List(Cursor - 1), Nothing)
    End Function

    Friend Sub Store(Item As Object)
        If List.Contains(Item) Then
            RaiseEvent ItemChange(Item)
        Else
            List.Add(Item)
            RaiseEvent ItemAdd(Item)
        End If
    End Sub

    Friend Sub Remove(Item As Object)
        If List.Remove(Item) Then RaiseEvent ItemRemove()
    End Sub
End Class

''' <summary>
''' What mail and contact items share: the entry id, the folder, the user properties and saving.
''' </summary>
Public MustInherit Class OutlookItem
    Public ReadOnly EntryID As String = OutlookFolder.NewEntryID
    Public Folder As OutlookFolder
    Public ReadOnly Properties As New OutlookUserProperties

    Protected Sub New(Folder As OutlookFolder)
        Me.Folder = Folder
    End Sub

    Public MustOverride ReadOnly Property Title As String

    ''' <summary>
    ''' Saves the item into its folder (ItemAdd the first time, ItemChange after).
    ''' </summary>
    Public Sub Store()
        Folder.Contents.Store(Me)
    End Sub

    Public Sub MoveTo(Destination As OutlookFolder)
        Folder.Contents.Remove(Me)
        Folder = Destination
        Folder.Contents.Store(Me)
    End Sub

    Public Sub Remove()
        Folder.Contents.Remove(Me)
    End Sub
End Class

Public Class OutlookMailItem
    Inherits OutlookItem
    Implements Outlook.MailItem

    Public ReadOnly Addressees As New OutlookRecipients
    Public ReadOnly Files As OutlookAttachments
    Private HTMLText As String = ""

    Public Sub New(Folder As OutlookFolder)
        MyBase.New(Folder)
        Files = New OutlookAttachments(Me)
        SaveSentMessageFolderValue = Folder.NameSpace.SentMail
        SenderName = Folder.NameSpace.User.Name
        SenderEmailAddress = Folder.NameSpace.User.Address
        SendUsingAccount = Folder.NameSpace.Account
    End Sub

    Public ReadOnly Property [Class] As Outlook.OlObjectClass = Outlook.OlObjectClass.olMail
    Public Property SenderEmailAddress As String
    ''' <summary>
    ''' Outlook's body format: 1 plain text, 2 HTML, 3 rich text.
    ''' </summary>
    Public Property BodyFormat As Integer = 1
    Public Property SendUsingAccount As OutlookAccount
    Public Property Subject As String = "" Implements Outlook.MailItem.Subject
    Public Property Body As String = "" Implements Outlook.MailItem.Body
    Public Property SenderName As String Implements Outlook.MailItem.SenderName
    Public ReadOnly Property CreationTime As Date = Now Implements Outlook.MailItem.CreationTime
    Public Property SentOn As Date Implements Outlook.MailItem.SentOn
    Public Property ReceivedTime As Date Implements Outlook.MailItem.ReceivedTime
    Public Property UnRead As Boolean Implements Outlook.MailItem.UnRead
    Public Property Sent As Boolean Implements Outlook.MailItem.Sent
    Public Property Submitted As Boolean Implements Outlook.MailItem.Submitted
    Private SaveSentMessageFolderValue As OutlookFolder

    Public Overrides ReadOnly Property Title As String
        Get
            Return Subject
        End Get
    End Property

    ''' <summary>
    ''' Setting the HTML body makes the mail an HTML mail.
    ''' </summary>
    Public Property HTMLBody As String Implements Outlook.MailItem.HTMLBody
        Get
            Return HTMLText
        End Get
        Set(value As String)
            HTMLText = value
            BodyFormat = 2
        End Set
    End Property

    ''' <summary>
    ''' The display names of the recipients; setting it replaces them.
    ''' </summary>
    Public Property [To] As String Implements Outlook.MailItem.To
        Get
            Return String.Join("; ", Addressees.List.Select(Function(Recipient) Recipient.Name))
        End Get
        Set(value As String)
            Addressees.List.Clear()
            For Each Name As String In If(value, "").Split(";"c).Select(Function(Part) Part.Trim).Where(Function(Part) Part.Length > 0)
                Addressees.Add(Name)
            Next
        End Set
    End Property

    Public ReadOnly Property EntryIDValue As String Implements Outlook.MailItem.EntryID
        Get
            Return EntryID
        End Get
    End Property

    Public ReadOnly Property Parent As Object Implements Outlook.MailItem.Parent
        Get
            Return Folder
        End Get
    End Property

    Public ReadOnly Property Recipients As Outlook.Recipients Implements Outlook.MailItem.Recipients
        Get
            Return Addressees
        End Get
    End Property

    Public ReadOnly Property Attachments As Outlook.Attachments Implements Outlook.MailItem.Attachments
        Get
            Return Files
        End Get
    End Property

    Public ReadOnly Property UserProperties As Outlook.UserProperties Implements Outlook.MailItem.UserProperties
        Get
            Return Properties
        End Get
    End Property

    Public ReadOnly Property Size As Integer Implements Outlook.MailItem.Size
        Get
            ' Counts only body and HTML characters plus attachment bytes, without the header and
            ' property overhead that Outlook's Size includes; a 2-character body, no HTML and one
            ' 10-byte attachment give 12.
            Return Body.Length + HTMLText.Length + Files.List.Sum(Function(File) File.Content.Length)
        End Get
    End Property

    Public ReadOnly Property SaveSentMessageFolder As Outlook.MAPIFolder Implements Outlook.MailItem.SaveSentMessageFolder
        Get
            Return SaveSentMessageFolderValue
        End Get
    End Property

    Public Sub Save() Implements Outlook.MailItem.Save
        Store()
    End Sub

    ''' <summary>
    ''' Sends the mail: it leaves its folder and is filed, sent, into its sent-items folder.
    ''' </summary>
    Public Sub Send() Implements Outlook.MailItem.Send
        Submitted = True
        Sent = True
        SentOn = Now
        MoveTo(SaveSentMessageFolderValue)
    End Sub

    Public Sub Display(Optional Modal As Object = Nothing) Implements Outlook.MailItem.Display
        ' No window opens and Modal is ignored; the mail only becomes what ActiveInspector
        ' returns, replacing any earlier inspector.
        CType(Folder.NameSpace.Application, OutlookApplication).Inspector = New OutlookInspector(Me)
    End Sub

    Public Sub Delete() Implements Outlook.MailItem.Delete
        ' The mail is dropped from its folder outright, where Outlook moves a deleted item to
        ' Deleted Items, a folder this store lacks.
        Remove()
    End Sub

    ''' <summary>
    ''' A saved copy in the same folder, with its own entry id.
    ''' </summary>
    Public Function Copy() As Object Implements Outlook.MailItem.Copy
        Dim Duplicate As New OutlookMailItem(Folder) With {.Subject = Subject, .Body = Body, .HTMLText = HTMLText, .BodyFormat = BodyFormat,
            .SenderName = SenderName, .SenderEmailAddress = SenderEmailAddress, .SendUsingAccount = SendUsingAccount}
        For Each Recipient As OutlookRecipient In Addressees.List
            Duplicate.Addressees.Add(Recipient.Name, Recipient.Address)
        Next
        For Each File As OutlookAttachment In Files.List
            Duplicate.Files.List.Add(File.CopyTo(Duplicate))
        Next
        For Each UserProperty As OutlookUserProperty In Properties.List
            Duplicate.Properties.Add(UserProperty.Name, UserProperty.Type).Value = UserProperty.Value
        Next
        Duplicate.Store()
        Return Duplicate
    End Function

    Public Function Move(DestFldr As Outlook.MAPIFolder) As Object Implements Outlook.MailItem.Move
        MoveTo(CType(DestFldr, OutlookFolder))
        Return Me
    End Function

    ''' <summary>
    ''' Writes the mail to a file; the stand-in writes it as text, not in Outlook's .msg format.
    ''' </summary>
    Public Sub SaveAs(Path As String, Optional Type As Object = Nothing) Implements Outlook.MailItem.SaveAs
        IO.File.WriteAllText(Path, Text)
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return "From: " & SenderName & " <" & SenderEmailAddress & ">" & vbCrLf & "To: " & [To] & vbCrLf & "Subject: " & Subject & vbCrLf & vbCrLf &
                If(BodyFormat = 2, HTMLText, Body)
        End Get
    End Property
End Class

Public Class OutlookContactItem
    Inherits OutlookItem
    Implements Outlook.ContactItem

    Public Sub New(Folder As OutlookFolder)
        MyBase.New(Folder)
    End Sub

    Public ReadOnly Property [Class] As Outlook.OlObjectClass = Outlook.OlObjectClass.olContact
    Public Property FullName As String Implements Outlook.ContactItem.FullName
    Public Property Email1Address As String Implements Outlook.ContactItem.Email1Address
    Public Property Email1AddressType As String Implements Outlook.ContactItem.Email1AddressType
    Public Property Email1DisplayName As String Implements Outlook.ContactItem.Email1DisplayName
    Public Property Email2Address As String Implements Outlook.ContactItem.Email2Address
    Public Property Email2AddressType As String Implements Outlook.ContactItem.Email2AddressType
    Public Property Email2DisplayName As String Implements Outlook.ContactItem.Email2DisplayName
    Public Property Email3Address As String Implements Outlook.ContactItem.Email3Address
    Public Property Email3AddressType As String Implements Outlook.ContactItem.Email3AddressType
    Public Property Email3DisplayName As String Implements Outlook.ContactItem.Email3DisplayName

    Public Overrides ReadOnly Property Title As String
        Get
            Return FullName
        End Get
    End Property

    Public ReadOnly Property EntryIDValue As String Implements Outlook.ContactItem.EntryID
        Get
            Return EntryID
        End Get
    End Property

    Public ReadOnly Property UserProperties As Outlook.UserProperties Implements Outlook.ContactItem.UserProperties
        Get
            Return Properties
        End Get
    End Property

    Public Sub Save() Implements Outlook.ContactItem.Save
        Store()
    End Sub
End Class

''' <summary>
''' The account a mail is sent through.
''' </summary>
Public Class OutlookAccount
    Public Property DisplayName As String
    Public Property UserName As String
    Public Property SmtpAddress As String
    ''' <summary>
    ''' Outlook's account type (0 Exchange, 1 IMAP, 2 POP3, ...).
    ''' </summary>
    Public Property AccountType As Integer
End Class

Public Class OutlookAttachments
    Implements Outlook.Attachments

    Private ReadOnly Mail As OutlookMailItem
    Public ReadOnly List As New List(Of OutlookAttachment)

    Public Sub New(Mail As OutlookMailItem)
        Me.Mail = Mail
    End Sub

    Public ReadOnly Property Count As Integer Implements Outlook.Attachments.Count
        Get
            Return List.Count
        End Get
    End Property

    Public Function Item(Index As Object) As Outlook.Attachment Implements Outlook.Attachments.Item
        Return List(CInt(Index) - 1)
    End Function

    ''' <summary>
    ''' Attaches a file (its path as Windows or Unix path) or another mail; the content is copied in.
    ''' </summary>
    Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Outlook.Attachment Implements Outlook.Attachments.Add
        Dim Attachment As New OutlookAttachment(Me)
        If TypeOf Source Is OutlookMailItem Then
            ' The attachment holds the mail's plain Text form as UTF-8, though its name ends in
            ' .msg.
            Attachment.Content = Encoding.UTF8.GetBytes(CType(Source, OutlookMailItem).Text)
            Attachment.FileName = CType(Source, OutlookMailItem).Subject & ".msg"
        Else
            Dim FilePath As String = CStr(Source)
            Attachment.Content = File.ReadAllBytes(FilePath)
            Attachment.FileName = FilePath.Substring(FilePath.LastIndexOfAny({"\"c, "/"c}) + 1)
            Attachment.SourcePath = FilePath
        End If
        Attachment.AttachmentType = If(Type Is Nothing, Outlook.OlAttachmentType.olByValue, CType(Type, Outlook.OlAttachmentType))
        ' Position is only stored: the attachment is appended whatever its value, and nothing is
        ' placed in the body.
        Attachment.Position = If(Position Is Nothing, 0, CInt(Position))
        Attachment.DisplayName = If(DisplayName Is Nothing, Attachment.FileName, CStr(DisplayName))
        List.Add(Attachment)
        Return Attachment
    End Function
End Class

Public Class OutlookAttachment
    Implements Outlook.Attachment

    Private Owner As OutlookAttachments
    Public Content As Byte()
    Public SourcePath As String
    Public AttachmentType As Outlook.OlAttachmentType
    Public ReadOnly PropertyAccessor As New OutlookPropertyAccessor

    Public Sub New(Owner As OutlookAttachments)
        Me.Owner = Owner
    End Sub

    Public Property FileName As String Implements Outlook.Attachment.FileName
    Public Property DisplayName As String Implements Outlook.Attachment.DisplayName
    Public Property Position As Integer Implements Outlook.Attachment.Position

    Public ReadOnly Property Index As Integer Implements Outlook.Attachment.Index
        Get
            Return Owner.List.IndexOf(Me) + 1
        End Get
    End Property

    ''' <summary>
    ''' The linked file's path for an attachment by reference; "" for a copy.
    ''' </summary>
    Public ReadOnly Property PathName As String Implements Outlook.Attachment.PathName
        Get
            Return If(AttachmentType = Outlook.OlAttachmentType.olByReference, SourcePath, "")
        End Get
    End Property

    Public ReadOnly Property Type As Outlook.OlAttachmentType Implements Outlook.Attachment.Type
        Get
            Return AttachmentType
        End Get
    End Property

    Public Sub SaveAsFile(Path As String) Implements Outlook.Attachment.SaveAsFile
        File.WriteAllBytes(Path, Content)
    End Sub

    Public Sub Delete() Implements Outlook.Attachment.Delete
        Owner.List.Remove(Me)
    End Sub

    Friend Function CopyTo(Mail As OutlookMailItem) As OutlookAttachment
        Dim Copy As OutlookAttachment = CType(MemberwiseClone(), OutlookAttachment)
        Copy.Owner = Mail.Files
        Return Copy
    End Function
End Class

''' <summary>
''' MAPI properties set on an attachment by their schema name (such as its content id).
''' </summary>
Public Class OutlookPropertyAccessor
    Public ReadOnly Values As New Dictionary(Of String, Object)

    Public Sub SetProperty(SchemaName As String, Value As Object)
        ' Any schema name and value are stored unchecked here; Outlook rejects names it does not
        ' know and properties that are read-only.
        Values(SchemaName) = Value
    End Sub
End Class

Public Class OutlookRecipients
    Implements Outlook.Recipients

    Public ReadOnly List As New List(Of OutlookRecipient)

    Public ReadOnly Property Count As Integer Implements Outlook.Recipients.Count
        Get
            Return List.Count
        End Get
    End Property

    Public Function Item(Index As Object) As Outlook.Recipient Implements Outlook.Recipients.Item
        Return List(CInt(Index) - 1)
    End Function

    ''' <summary>
    ''' Adds a recipient by name; the stand-in has no address book, so the name is its address.
    ''' </summary>
    Public Function Add(Name As String) As Outlook.Recipient Implements Outlook.Recipients.Add
        Return Add(Name, Name)
    End Function

    Public Function Add(Name As String, Address As String) As OutlookRecipient
        Dim Recipient As New OutlookRecipient(Name, Address)
        List.Add(Recipient)
        Return Recipient
    End Function
End Class

Public Class OutlookRecipient
    Implements Outlook.Recipient

    Public Sub New(Name As String, Address As String)
        Me.Name = Name
        Me.Address = Address
    End Sub

    Public ReadOnly Property Name As String Implements Outlook.Recipient.Name
    Public ReadOnly Property Address As String Implements Outlook.Recipient.Address
    Public Property Type As Integer = Outlook.OlMailRecipientType.olTo Implements Outlook.Recipient.Type
    Public ReadOnly Property AddressEntry As Outlook.AddressEntry = New OutlookAddressEntry Implements Outlook.Recipient.AddressEntry
End Class

Public Class OutlookAddressEntry
    Implements Outlook.AddressEntry

    ''' <summary>
    ''' Every address entry reports SMTP here, whatever the address; Outlook gives each entry's real
    ''' type, such as EX for Exchange users.
    ''' </summary>
    Public Property Type As String = "SMTP" Implements Outlook.AddressEntry.Type
End Class

Public Class OutlookUserProperties
    Implements Outlook.UserProperties

    Public ReadOnly List As New List(Of OutlookUserProperty)

    Public ReadOnly Property Count As Integer Implements Outlook.UserProperties.Count
        Get
            Return List.Count
        End Get
    End Property

    Public Function Item(Index As Object) As Outlook.UserProperty Implements Outlook.UserProperties.Item
        If TypeOf Index Is String Then Return Find(CStr(Index))
        Return List(CInt(Index) - 1)
    End Function

    ''' <summary>
    ''' The property of that name, in any case, or Nothing.
    ''' </summary>
    Public Function Find(Name As String, Optional Custom As Object = Nothing) As Outlook.UserProperty Implements Outlook.UserProperties.Find
        Return List.FirstOrDefault(Function(UserProperty) String.Equals(UserProperty.Name, Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function Add(Name As String, Type As Outlook.OlUserPropertyType, Optional AddToFolderFields As Object = Nothing, Optional DisplayFormat As Object = Nothing) As Outlook.UserProperty Implements Outlook.UserProperties.Add
        Dim UserProperty As New OutlookUserProperty(Name, Type)
        List.Add(UserProperty)
        Return UserProperty
    End Function

    Public Sub Remove(Index As Integer) Implements Outlook.UserProperties.Remove
        List.RemoveAt(Index - 1)
    End Sub
End Class

Public Class OutlookUserProperty
    Implements Outlook.UserProperty

    Public Sub New(Name As String, Type As Outlook.OlUserPropertyType)
        Me.Name = Name
        Me.Type = Type
        Value = If(Type = Outlook.OlUserPropertyType.olYesNo, CObj(False), "")
    End Sub

    Public ReadOnly Property Name As String Implements Outlook.UserProperty.Name
    Public ReadOnly Property Type As Outlook.OlUserPropertyType Implements Outlook.UserProperty.Type
    Public Property Value As Object Implements Outlook.UserProperty.Value
End Class
