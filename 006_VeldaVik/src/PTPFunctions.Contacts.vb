Option Compare Text

Partial Module PTPFunctions

    ''' <summary>
    ''' Layouts of a container listing (/format): 0 path then name, 1 name then path.
    ''' </summary>
    Enum CLIFormats
        [Short] = 0
        [Long] = 1
    End Enum

    ''' <summary>
    ''' Fills PTPContacts from the library, index 0 being the owner, with the fields the user keeps
    ''' for each (saved in My.Settings.ContactXML by SaveContacts), and adds the contacts the user
    ''' created, which the library does not hold. Returns the library's return code.
    ''' </summary>
    Public Function LoadContacts(ByVal Handle As Integer) As Integer
        Dim Count As Integer
        Dim ReturnValue As Integer
        Dim Saved As New List(Of Contact)
        Dim Serializer As New Xml.Serialization.XmlSerializer(GetType(Contact))

        MyTrace(TraceLevel.Info, "")
        If My.Settings.ContactXML IsNot Nothing Then
            For Each ContactXML As String In My.Settings.ContactXML
                Try
                    Saved.Add(CType(Serializer.Deserialize(New IO.StringReader(ContactXML)), Contact))
                Catch ex As Exception
                    MyTrace(TraceLevel.Warning, ex.Message)
                End Try
            Next
        End If
        PTPContacts.Clear()
        OwnerContact = Nothing
        ReturnValue = PTPGetNofContacts(Handle, Count)
        If ReturnValue <> 0 Then Return ReturnValue
        For Index As Integer = 0 To Count - 1
            Dim UserID(256) As Byte
            Dim IdentityCode(256) As Byte
            Dim SetUpDate(256) As Byte
            Dim IDType As ContactIDType

            ReturnValue = PTPGetContact(Handle, Index, UserID, UserID.Length, IdentityCode, IdentityCode.Length, SetUpDate, SetUpDate.Length, IDType)
            If ReturnValue <> 0 Then Return ReturnValue
            Dim Contact As New Contact With {.Index = Index, .UserID = Util.Byte2String(UserID), .IdentityCode = Util.Byte2String(IdentityCode),
                                             .SetUpDate = Util.Byte2String(SetUpDate), .IDType = CType(IDType, Contact.ContactIDType)}
            Dim SavedContact As Contact = Saved.Find(Function(Item) Item.UserID.Equals(Contact.UserID, StringComparison.CurrentCulture))

            If SavedContact IsNot Nothing Then
                SavedContact.Update(Contact)
                Saved.Remove(SavedContact)
            End If
            If Index = 0 Then OwnerContact = Contact
            PTPContacts.Add(Contact)
            MyTrace(TraceLevel.Verbose, Contact.ToString)
        Next
        PTPContacts.AddRange(Saved.FindAll(Function(Item) Item.UserCreated AndAlso Item.IDType = Contact.ContactIDType.NotInitialized))
        Return 0
    End Function

    ''' <summary>
    ''' The contact with this index, UserID, e-mail address or (Pro) tag; Nothing if none.
    ''' </summary>
    Public Function GetContact(ByVal ContactID As String) As Contact
        MyTrace(TraceLevel.Info, ContactID)
        Return PTPContacts.Find(AddressOf New ContactIDPredicate(ContactID).FindContact)
    End Function

End Module
