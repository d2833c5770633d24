' STAND-IN for Outlook's object model as the add-in (007_DalveLix) sees it through the interop
' assembly, not part of the product. Outlook can't run here, so this declares only the interfaces,
' members and enum values that the add-in's code calls, with Outlook's numeric values. Members the
' add-in reaches late-bound (Class, SenderEmailAddress, BodyFormat, FolderPath, PropertyAccessor,
' SendUsingAccount) are not declared here: the objects that stand in for Outlook's (stubs/OutlookHost)
' carry them by name. Collections are indexed from 1, as in Outlook.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlObjectClass
        olContact = 40
        olMail = 43
    End Enum

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
    End Enum

    Public Enum OlEditorType
        olEditorText = 1
        olEditorHTML = 2
        olEditorRTF = 3
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
        olByReference = 4
        olEmbeddeditem = 5
    End Enum

    Public Enum OlUserPropertyType
        olText = 1
        olYesNo = 6
    End Enum

    Public Enum OlSaveAsType
        olMSG = 3
    End Enum

    Public Enum OlDefaultFolders
        olFolderOutbox = 4
        olFolderCalendar = 9
    End Enum

    Public Enum OlMailRecipientType
        olTo = 1
    End Enum

    Public Interface _Application
        ReadOnly Property Version As String
        ReadOnly Property Name As String
        ReadOnly Property ProductCode As String
        Function ActiveExplorer() As Explorer
        Function ActiveInspector() As Inspector
        Function CreateItem(ItemType As OlItemType) As Object
        Function GetNamespace(Type As String) As _NameSpace
    End Interface

    Public Interface _NameSpace
        ReadOnly Property Application As _Application
        ReadOnly Property CurrentUser As Recipient
        ReadOnly Property Folders As Folders
        Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
        Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
    End Interface

    Public Interface Explorer
        ReadOnly Property Caption As String
        ReadOnly Property CurrentFolder As MAPIFolder
        ReadOnly Property Selection As Selection
        ReadOnly Property CommandBars As Global.Microsoft.Office.Core.CommandBars
    End Interface

    Public Interface Inspector
        ReadOnly Property Caption As String
        ReadOnly Property CurrentItem As Object
        ReadOnly Property EditorType As OlEditorType
        Function IsWordMail() As Boolean
    End Interface

    Public Interface Selection
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As Object
    End Interface

    Public Interface MAPIFolder
        ''' <summary>
        ''' Name and Description are read-only in this stub, whereas Outlook's folder lets both be
        ''' set as well.
        ''' </summary>
        ReadOnly Property Name As String
        ReadOnly Property EntryID As String
        ReadOnly Property Description As String
        ReadOnly Property DefaultItemType As OlItemType
        ReadOnly Property DefaultMessageClass As String
        ReadOnly Property Folders As Folders
        ReadOnly Property Items As Items
        ReadOnly Property Parent As Object
    End Interface

    Public Interface Folders
        ReadOnly Property Count As Integer
        Function GetFirst() As MAPIFolder
        Function GetNext() As MAPIFolder
    End Interface

    Public Interface Items
        ReadOnly Property Count As Integer
        Function GetFirst() As Object
        Function GetNext() As Object
        Event ItemAdd(Item As Object)
        Event ItemChange(Item As Object)
        Event ItemRemove()
    End Interface

    Public Interface MailItem
        ReadOnly Property EntryID As String
        ReadOnly Property Parent As Object
        Property Subject As String
        Property [To] As String
        Property Body As String
        Property HTMLBody As String
        ReadOnly Property SenderName As String
        ReadOnly Property Recipients As Recipients
        ReadOnly Property Attachments As Attachments
        ReadOnly Property UserProperties As UserProperties
        ReadOnly Property CreationTime As Date
        ReadOnly Property SentOn As Date
        ReadOnly Property ReceivedTime As Date
        Property UnRead As Boolean
        ReadOnly Property Sent As Boolean
        ReadOnly Property Submitted As Boolean
        ReadOnly Property Size As Integer
        ''' <summary>
        ''' Read-only in this stub, whereas Outlook also lets this folder be set.
        ''' </summary>
        ReadOnly Property SaveSentMessageFolder As MAPIFolder
        Sub Save()
        Sub Send()
        Sub Display(Optional Modal As Object = Nothing)
        Sub Delete()
        Function Copy() As Object
        Function Move(DestFldr As MAPIFolder) As Object
        Sub SaveAs(Path As String, Optional Type As Object = Nothing)
    End Interface

    Public Interface ContactItem
        ReadOnly Property EntryID As String
        ''' <summary>
        ''' FullName and Email1Address are read-only in this stub, whereas Outlook's ContactItem
        ''' lets both be set.
        ''' </summary>
        ReadOnly Property FullName As String
        ReadOnly Property Email1Address As String
        ReadOnly Property Email1AddressType As String
        ReadOnly Property Email1DisplayName As String
        ReadOnly Property Email2Address As String
        ReadOnly Property Email2AddressType As String
        ReadOnly Property Email2DisplayName As String
        ReadOnly Property Email3Address As String
        ReadOnly Property Email3AddressType As String
        ReadOnly Property Email3DisplayName As String
        ReadOnly Property UserProperties As UserProperties
        Sub Save()
    End Interface

    Public Interface Attachments
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As Attachment
        Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
    End Interface

    Public Interface Attachment
        ReadOnly Property Index As Integer
        ReadOnly Property FileName As String
        Property DisplayName As String
        ReadOnly Property PathName As String
        Property Position As Integer
        ReadOnly Property Type As OlAttachmentType
        Sub SaveAsFile(Path As String)
        Sub Delete()
    End Interface

    Public Interface Recipients
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As Recipient
        Function Add(Name As String) As Recipient
    End Interface

    Public Interface Recipient
        ReadOnly Property Name As String
        ReadOnly Property Address As String
        Property Type As Integer
        ReadOnly Property AddressEntry As AddressEntry
    End Interface

    Public Interface AddressEntry
        Property Type As String
    End Interface

    Public Interface UserProperties
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As UserProperty
        Function Find(Name As String, Optional Custom As Object = Nothing) As UserProperty
        Function Add(Name As String, Type As OlUserPropertyType, Optional AddToFolderFields As Object = Nothing, Optional DisplayFormat As Object = Nothing) As UserProperty
        Sub Remove(Index As Integer)
    End Interface

    Public Interface UserProperty
        ReadOnly Property Name As String
        ReadOnly Property Type As OlUserPropertyType
        Property Value As Object
    End Interface

End Namespace
