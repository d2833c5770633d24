' Holds one contact's identity and editable data, marked for serialisation, with XmlIgnore keeping
' IsSelected and the decrypting SDPassword property out of XML output. ToXml builds an element
' holding the editable fields plus the export record read from the device at Index, and first
' checks that the device's UserID matches. FromXml restores only the editable fields, because
' identity fields come from the device. Update copies the same editable set into another contact.
' The password is kept encrypted in _SDPassword and decrypted only through the SDPassword
' property.
Option Compare Text
Option Explicit On
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
<Serializable()> Public Class Contact

    '--------------------
    '-----Member Data----
    '--------------------
    Public Enum ContactIDType
        NormalID = 0
        CommonID = 1
        Unknown135 = 135
        Unknown164 = 164
        Unknown228 = 228
        ''' <summary>
        ''' NotInitialized is the starting IDType. Together with UserCreated it decides whether
        ''' ToXml fetches a device record.
        ''' </summary>
        NotInitialized = 238
    End Enum
    Public Index As Integer 'Index of contact's address in contacts config file
    Public UserID As String = ""
    Public IdentityCode As String = ""
    Public IdentityVerified As Boolean
    Public IDType As ContactIDType = ContactIDType.NotInitialized
    Public UserTag As String = ""
    Public SetUpDate As String = ""
    Private _EmailAddress As String = ""
    Public IsPrivate As Boolean
    ''' <summary>
    ''' Defaults to the moment the object is created; FromXml and Update overwrite it.
    ''' </summary>
    Public ModifyDate As DateTime = Now()
    '--Added
    Public UserCreated As Boolean
    Public Imported As Boolean
    Public Synched As Boolean
    ''' <summary>
    ''' Holds the encrypted form of the password; callers wanting plain text go through SDPassword.
    ''' </summary>
    Public _SDPassword As String = ""
    '------------
    'Non-serialized items
    '------------------------
    <XmlIgnore()> _
    Public IsSelected As Boolean


    '--------------
    '---Methods----
    '-------------
    Public Sub New()
        ' New contacts get today's date as dd/MM/yy text.
        SetSetUpDate(Now)
    End Sub
    Public Overrides Function ToString() As String
        Return "contact<" & Format(Index) & ">: " & UserID & "," & IdentityCode & "," & SetUpDate & "," & _
                    ModifyDate.ToString & "," & EmailAddress & ",verified=" & Format(IdentityVerified) & ",private=" & Format(IsPrivate) & ",tag=" & UserTag & _
                    ",usercreated=" & Format(UserCreated) & ",syncd=" & Format(Synched) & ",imported=" & Format(Imported)
    End Function
    Public Sub SetSetUpDate(ByVal DateToSet As DateTime)
        ' Stored as two-digit day, month and year text, the layout SetUpDateAsDate slices by
        ' position.
        SetUpDate = Format(DateToSet, "dd/MM/yy")
    End Sub
    Public Function SetUpDateFormatted(Optional ByVal FormatString As String = "d") As String
        Return Format(SetUpDateAsDate, FormatString)
    End Function
    Public Function SetUpDateAsDate() As DateTime
        ' Day is read from characters 0 to 1, month from 3 to 4, and the year from 6 onward plus
        ' 2000, so year text "09" becomes 2009. Text in any other layout makes CInt or Substring
        ' throw.
        Return New DateTime(2000 + CInt(SetUpDate.Substring(6)), CInt(SetUpDate.Substring(3, 2)), CInt(SetUpDate.Substring(0, 2)))
    End Function
    ''' <summary>
    ''' UserID, IdentityCode, IDType, Index and SetUpDate are left as they are on the target.
    ''' </summary>
    Public Sub Update(ByVal TargetContact As Contact)
        'Updates all but identity-related data in the target contact
        With TargetContact
            .IdentityVerified = IdentityVerified
            .EmailAddress = EmailAddress
            .IsPrivate = IsPrivate
            .ModifyDate = ModifyDate
            .UserTag = UserTag
            ' Goes through the property pair, so the value is decrypted here and encrypted again
            ' on the target.
            .SDPassword = SDPassword        '-- added v3.8
            .UserCreated = UserCreated      '-- added v3.8
            .Synched = Synched              '-- added v3.8
            .Imported = Imported            '-- added v3.8
        End With
    End Sub
    Public Function ToXml(ByVal ContactDoc As XmlDocument) As XmlElement
        Dim DeviceRecord As String = ""
        ' This local shadows the field. It receives the device's UserID, while Me.UserID refers to
        ' the contact's own.
        Dim UserID As String = ""

        Util.MyTrace(Util.TraceSeverity.Expanded, Me.UserID)
        '---------------------------------------------------------------------------
        'If contact was created by user, there won't be a contact exported on the 
        '   device, so don't do it!
        '---------------------------------------------------------------------------
        If UserCreated = False Or IDType <> Contact.ContactIDType.NotInitialized Then
            PTPFunctions.GetContactExportRecord(Index, UserID, DeviceRecord)
            ' A device record whose UserID differs from this contact's throws, so a shifted Index
            ' cannot pair the contact with someone else's record.
            If Me.UserID <> UserID Then Throw New ProgramException("UserID mismatch on Contact Export")
        End If
        ' The element name carries the index, for example Contact-3 for Index 3.
        Dim element As XmlElement = ContactDoc.CreateElement("Contact-" & Index.ToString)

        element.AppendChild(ContactDoc.CreateElement("UserID"))
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.UserID))

        element.AppendChild(ContactDoc.CreateElement("EmailAddress"))
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.EmailAddress))

        element.AppendChild(ContactDoc.CreateElement("UserTag"))
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.UserTag))

        element.AppendChild(ContactDoc.CreateElement("IdentityVerified"))
        ' Booleans are written as their string form, which CBool in FromXml reads back.
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.IdentityVerified))

        element.AppendChild(ContactDoc.CreateElement("IsPrivate"))
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.IsPrivate))

        element.AppendChild(ContactDoc.CreateElement("UserCreated"))
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.UserCreated))

        element.AppendChild(ContactDoc.CreateElement("Imported"))
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.Imported))

        element.AppendChild(ContactDoc.CreateElement("Synched"))
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.Synched))

        element.AppendChild(ContactDoc.CreateElement("SDPassword"))
        ' The stored encrypted value is written, not the decrypted password.
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me._SDPassword))

        element.AppendChild(ContactDoc.CreateElement("ModifyDate"))
        ' Written with the current culture's date format and read back by DateTime.Parse, so both
        ' ends need matching culture settings.
        element.LastChild.AppendChild(ContactDoc.CreateTextNode(Me.ModifyDate.ToString))

        element.AppendChild(ContactDoc.CreateElement("Record"))
        ' Same condition as above. When no device record was fetched, the Record element is
        ' written empty.
        If UserCreated = False Or IDType <> Contact.ContactIDType.NotInitialized Then
            element.LastChild.AppendChild(ContactDoc.CreateTextNode(DeviceRecord))
        Else
            element.LastChild.AppendChild(ContactDoc.CreateTextNode(""))
        End If
        Return element
    End Function
    Public Sub FromXml(ByVal ContactElement As XmlElement)
        '-----------------------------------------------------------------------
        '-----Read the editable info back in Imported contacts---------
        '-----We create the contact from the device, so don't read UserID, 
        '--------------------or IndentityCode from the XmlFile----------------
        '------------------------------------------------------------------------
        Dim elem As XmlElement
        ' These four elements and ModifyDate are required; a missing one leaves elem as Nothing
        ' and reading InnerText throws.
        elem = CType(ContactElement("EmailAddress"), XmlElement)
        Me.EmailAddress = elem.InnerText
        elem = CType(ContactElement("UserTag"), XmlElement)
        ' Assigned after EmailAddress, so any tag the EmailAddress setter derived from the address
        ' is replaced by the stored tag.
        Me.UserTag = elem.InnerText
        elem = CType(ContactElement("IdentityVerified"), XmlElement)
        Me.IdentityVerified = CBool(elem.InnerText)
        elem = CType(ContactElement("IsPrivate"), XmlElement)
        Me.IsPrivate = CBool(elem.InnerText)
        '----Optional for compatibility-----
        elem = CType(ContactElement("UserCreated"), XmlElement)
        If Not elem Is Nothing Then Me.UserCreated = CBool(elem.InnerText)
        elem = CType(ContactElement("Imported"), XmlElement)
        If Not elem Is Nothing Then Me.Imported = CBool(elem.InnerText)
        elem = CType(ContactElement("Synched"), XmlElement)
        If Not elem Is Nothing Then Me.Synched = CBool(elem.InnerText)
        elem = CType(ContactElement("SDPassword"), XmlElement)
        ' Copied raw into the field because the file already holds the encrypted form.
        If Not elem Is Nothing Then Me._SDPassword = elem.InnerText

        elem = CType(ContactElement("ModifyDate"), XmlElement)
        Me.ModifyDate = DateTime.Parse(elem.InnerText)

    End Sub
    Public Function ShallowCopy() As Contact
        ' Every field is a value type or a string, so changing the copy's fields does not affect
        ' the original.
        Return CType(Me.MemberwiseClone, Contact)
    End Function
    '----------------------------
    '-----Properties------------
    '----------------------------
    Public Property EmailAddress() As String
        Get
            Return _EmailAddress
        End Get
        Set(ByVal Value As String)
            _EmailAddress = Value
            '--added v3.8--------------
            'Special for PRO edition
            'if user does not provide a tag, and the email address is of the form acct@tag,
            '   put the tag in the UserTag field.
            '-----------------------------------------------------------------
            If PTPFunctions.ProductOptionCode = PTPFunctions.ProductOptionCodes.ProEdition And _
                    Me.UserTag.Length = 0 And _EmailAddress.Length <> 0 Then
                Dim parsed As String() = _EmailAddress.Split("@"c)
                ' Exactly one @ is required: "acct@tag" sets UserTag to "tag", while "a@b@c"
                ' splits into three parts and leaves the tag empty.
                If parsed.GetLength(0) = 2 Then Me.UserTag = parsed(1)
            End If
        End Set
    End Property
    <XmlIgnore()> _
    Public Property SDPassword() As String
        Get
            Return Util.DecryptString(_SDPassword)        '-- added v3.8
        End Get
        Set(ByVal Value As String)
            _SDPassword = Util.EncryptString(Value)        '-- added v3.8
        End Set
    End Property
End Class
