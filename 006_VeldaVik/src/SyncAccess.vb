Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Net.Sockets

Partial Public Class SyncAccess
    Inherits MarshalByRefObject
    Dim _LastErrorMessage As String
    Dim _LastErrorCode As Integer

#Region "Class Level (Module) Declarations"
    Private _MainForm As MainForm                     'appplication main form
    Private SharedContactList As List(Of Contact)     'list of contacts shared with us
    Public DownLoadContactList As List(Of Contact)    'list of contacts to be downloaded
    Private UpLoadContactList As List(Of Contact)    'list of contacts to be uploaded
    Private SharingUserID As String                   'sharing user's ID
    Private SynchronizingUserID As String             'synchronization user id
    Private SynchronizingIpAddress As String          'synchronization client ipaddress
    Private SelectiveDownload As Boolean              'flag for selective download
    Private ContactsDownloaded As Integer             'count of contacts downloaded
    Private ContactsUploaded As Integer               'count of contacts uploaded

    Private SyncObject As SyncAccess                  'remote sync object on the sharing system

    Private RemoteObjectReference As ObjRef           'object refrence for Remote object instanced on loggin in
    Private SyncObjectReference As ObjRef          'object refrence for sync object 
    Private SyncServerChannel As TcpServerChannel    'channel in used for sync object
    Private SyncAuthorized As Boolean                 'set when a synchronizing user has connected with a valid password

#End Region

#Region "Constructors, Destructors and Site Initialization"
    Public Sub New(ByVal MainForm As MainForm)
        Util.MyTrace(TraceLevel.Info, "")

        _MainForm = MainForm
    End Sub
#End Region

#Region "Start and Stop Sharing"
    Public Sub StartSharing()
        Dim binaryServerSinkProvider As New BinaryServerFormatterSinkProvider
        Dim serverSinkProvider As New ServerSinkProvider
        Util.MyTrace(TraceLevel.Info, Format(My.Settings.SyncPort))

        'set the server sink provider type for this channel
        binaryServerSinkProvider.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Low
        binaryServerSinkProvider.Next = serverSinkProvider

        'create a tcp/ip server channel
        SyncServerChannel = New TcpServerChannel("PTPSyncServer", My.Settings.SyncPort, binaryServerSinkProvider)
        ChannelServices.RegisterChannel(SyncServerChannel, False)

        'register this object with the remote client on end of channel
        SyncObjectReference = RemotingServices.Marshal(SyncAccessObject, "SyncAccess.rem")
    End Sub
    Public Sub StopSharing()
        Util.MyTrace(TraceLevel.Info, "")

        If Not (SyncObjectReference Is Nothing) Then
            'the following revokes this object from the remote client
            RemotingServices.Disconnect(RemotingServices.Unmarshal(SyncObjectReference))
        End If
        SyncObjectReference = Nothing

        'deregister channel
        ChannelServices.UnregisterChannel(SyncServerChannel)
        SyncServerChannel = Nothing
    End Sub
#End Region

#Region "Connect and Disconnect"
    Public Function Connect(ByVal UserID As String, ByVal Password As String) As String
        Dim ErrorList() As String
        Util.MyTrace(TraceLevel.Info, UserID)

        SyncAuthorized = False
        SynchronizingUserID = UserID
        SynchronizingIpAddress = CStr(Runtime.Remoting.Messaging.CallContext.GetData("ClientIP")) ' retreive ipaddress of connecting system
        If Util.DecryptString(My.Settings.SharingPassword).Equals(Util.DecryptString(Password)) = False Then
            Util.WriteToEventLog("Invalid password on synchronization request from " & SynchronizingUserID & " on system " & SynchronizingIpAddress, EventLogEntryType.Warning, "", "Application")
            Throw New ProgramException("Synchronization password is not valid.")
        End If

        If PTPFunctions.PTPHandle = 0 Or PTPFunctions.PTPPassword.Length = 0 Then
            ReDim ErrorList(4)
            ErrorList(0) = "Synchronization request from "
            ErrorList(1) = SynchronizingUserID
            ErrorList(2) = " on system "
            ErrorList(3) = SynchronizingIpAddress
            ErrorList(4) = " refused, not logged in."
            Util.WriteToEventLog(String.Concat(ErrorList), EventLogEntryType.Warning, "", "Application")
            Throw New ProgramException("Sharing user is not logged in.")
        End If

        Util.MyTrace(TraceLevel.Info, "client address=" & SynchronizingIpAddress)
        Util.WriteToEventLog("Synchronization request from " & SynchronizingUserID & " on system " & SynchronizingIpAddress, EventLogEntryType.Information, "", "Application")
        SyncAuthorized = True
        Return PTPFunctions.OwnerContact.UserID
    End Function

    Public Sub Disconnect()
        Util.MyTrace(TraceLevel.Info, "")

        SyncAuthorized = False
        SynchronizingUserID = ""
        SynchronizingIpAddress = ""
    End Sub
#End Region

#Region "Access by Other Objects in this Application Instance"

    Public Function GetSharedContactCount() As Integer
        Util.MyTrace(TraceLevel.Info, "")

        If Not SyncAuthorized Then Return 0
        Return PTPFunctions.PTPContacts.Count
    End Function

    Public Function GetSharedContact(ByVal ContactListIndex As Integer) As Contact
        Util.MyTrace(TraceLevel.Info, Format(ContactListIndex))

        If Not SyncAuthorized Then Return Nothing
        On Error Resume Next
        GetSharedContact = PTPFunctions.PTPContacts.Item(ContactListIndex)
    End Function

    Public Sub GetContactRecord(ByVal DatabaseIndex As Integer, ByRef UserID As String, ByRef ContactRecord As String)
        Util.MyTrace(TraceLevel.Info, Format(DatabaseIndex))

        If Not SyncAuthorized Then Return
        PTPFunctions.GetContactExportRecord(DatabaseIndex, UserID, ContactRecord)
    End Sub

    Public Function GetUploadFlag() As Boolean
        Util.MyTrace(TraceLevel.Info, CStr(My.Settings.AcceptContacts))

        GetUploadFlag = My.Settings.AcceptContacts
    End Function
#End Region

#Region "Synchronize Active Connection "
    Private Sub DownloadSharedContacts()
        Dim Contact As Contact, SharedContact As Contact
        Dim i As Integer
        Util.MyTrace(TraceLevel.Info, "")

        SharedContactList = New List(Of Contact)             'initialize contact list

        For i = 0 To SyncObject.GetSharedContactCount - 1
            SharedContact = SyncObject.GetSharedContact(i)
            If Not SharedContact Is Nothing Then
                Contact = SharedContact.ShallowCopy
                SharedContactList.Add(Contact)
                Util.MyTrace(TraceLevel.Info, Contact.ToString)
            End If
            System.Windows.Forms.Application.DoEvents()
        Next

    End Sub
    Private Sub DownLoadContacts()
        Dim Contact As Contact
        Dim ContactRecord As String, UserId As String
        Dim ContactAdded As Boolean
        Dim ErrorList() As String
        Util.MyTrace(TraceLevel.Info, "")

        UserId = Nothing                       'initialize to nothing
        ContactRecord = Nothing                    'initialize to nothing

        'loop through the contact list for all contacts to be downloaded 
        ContactsDownloaded = 0
        For Each Contact In DownLoadContactList
            Util.MyTrace(TraceLevel.Info, "downloading: " & Contact.UserID)

            ContactAdded = False                        'initialize the add indicator flag to false
            Contact.Synched = True                      'set the matching contact to synched if it was not already

            'see if the contact was selected and either updates are allowed or it is a new contact
            If (SelectiveDownload = False) Or (SelectiveDownload And Contact.IsSelected) Then
                If Contact.UserCreated Then                 'if new contact on sharing system

                    PTPFunctions.PTPContacts.Add(Contact) 'add it to the sychronized user's personal Contact List
                    Util.AddSettingsContact(Contact)           'add it to local settings
                    ContactAdded = True                      'set the added indicator flag to true

                Else                                        'not a new contact, try to update it

                    'first get the record data from the sharing user via sychronized user's physical PTP file
                    SyncObject.GetContactRecord(Contact.Index, UserId, ContactRecord)
                    Util.MyTrace(TraceLevel.Info, "getrecord  : " & UserId)

                    'check that the database and data cache contact numbers match
                    If Contact.UserID.Equals(UserId) = False Then   'if the userids do not match
                        Throw New ProgramException("Contact mismatch on record download")
                    End If

                    ContactAdded = ImportContact(Contact, ContactRecord)   'now re-import the contact record
                End If

                If ContactAdded Then        'if the contact was added or updated above
                    ReDim ErrorList(6)             'create and init the errorlist array
                    ErrorList(0) = "Contact '"    'build the event log message
                    ErrorList(1) = Contact.UserID
                    ErrorList(2) = "' downloaded from "
                    ErrorList(3) = SharingUserID
                    ErrorList(4) = " on system "
                    ErrorList(5) = My.Settings.SyncSystem
                    ErrorList(6) = "."
                    Util.WriteToEventLog(String.Concat(ErrorList), EventLogEntryType.Information, "", "Application") 'log the message

                    ContactsDownloaded += 1      'increment the contacts downloaded counter
                End If

            End If

        Next
        System.Windows.Forms.Application.DoEvents()

    End Sub
    Private Function ImportContact(ByRef Contact As Contact, ByVal ContactRecord As String) As Boolean
        Util.MyTrace(TraceLevel.Info, Contact.UserID)

        'import unless the matching contact is the owner or one the user created (index 0)
        Dim MatchedContact As Contact = PTPFunctions.GetContact(Contact.UserID)
        If MatchedContact Is Nothing OrElse MatchedContact.Index <> 0 Then

            Main.SaveContacts()                         'save contacts to ptp file
            Try                                     'try to import the contact
                PTPFunctions.ImportContactRecord(Contact.UserID, ContactRecord) 'this will add contact to ptp file

            Catch Ex As ProgramException        'check for contactalreadyexists exception
                If Ex.ExceptionCode <> AppExceptionCode.Contactalreadyexists Then Throw
                If Ex.ExceptionCode = AppExceptionCode.Contactalreadyexists And SyncObjectReference Is Nothing Then
                    Util.xMsgBox("Shared Contact \b " & Contact.UserID & "\b0  matches a Contact in your Contact List." & vbCrLf & vbCrLf & _
                                 "However, these two Contacts do not appear to represent the same person and" & vbCrLf & _
                                 "cannot be synchronized. If you wish to use the shared Contact, you will need" & vbCrLf & _
                                 "to delete your existing Contact and synchronize again.", _
                                 MessageBoxIcon.Exclamation, _
                                 MessageBoxButtons.OK, "", Contact.UserID.Length)

                Else
                    Util.WriteToEventLog("Uploaded Contact " & Contact.UserID & " matches a Contact in your Contact List. However, these two Contacts do not appear to represent the same person and cannot be synchronized. If you wish to use the uploaded Contact, you will need to delete your existing Contact and synchronize again.", EventLogEntryType.Warning, "", "Application")
                End If
                Exit Function
            End Try

            PTPFunctions.LoadContacts(PTPFunctions.PTPHandle)                   'reload contact database
            MatchedContact = PTPFunctions.GetContact(Contact.UserID)
            Contact.Update(MatchedContact)                          'update the downloaded contact 
            ImportContact = True
        End If
    End Function

    Public Function UploadContact(ByVal Contact As Contact, ByVal ContactRecord As String) As Boolean
        Util.MyTrace(TraceLevel.Info, Contact.UserID)

        If Not SyncAuthorized OrElse Not My.Settings.AcceptContacts Then Return False

        'set the synch attribute in the sync user's ptp cache to true for the contact
        Contact.Synched = True

        If Contact.UserCreated Then
            Util.AddSettingsContact(Contact)        'add new contact to local settings file
            PTPFunctions.PTPContacts.Add(Contact)     'add contact to the PTP Contact List
        Else                                        'not new contact, so try to import it
            If Not ImportContact(Contact, ContactRecord) Then Return False
        End If

        'update the contact list in listbox
        _MainForm.RefreshContactList(PTPFunctions.PTPContacts)
        _MainForm.DisplayStatus("Contact uploaded from synchronizing user " & SynchronizingUserID & " on system " & SynchronizingIpAddress & ".", "sync")

        'log the message
        Dim ErrorList() As String
        ReDim ErrorList(6)             'create and init the errorlist array
        ErrorList(0) = "Contact '"    'build the event log message
        ErrorList(1) = Contact.UserID
        ErrorList(2) = "' uploaded from "
        ErrorList(3) = SynchronizingUserID
        ErrorList(4) = " on system "
        ErrorList(5) = SynchronizingIpAddress
        ErrorList(6) = "."
        Util.WriteToEventLog(String.Concat(ErrorList), EventLogEntryType.Information, "", "Application") 'log the message

        UploadContact = True

    End Function

    Private Sub UpLoadContacts()
        Dim Contact As Contact
        Dim ContactRecord As String, UserId As String

        Util.MyTrace(TraceLevel.Info, "")

        UserId = Nothing                       'initialize to nothing
        ContactRecord = Nothing                    'initialize to nothing

        'loop through the contact list for all contacts to be uploaded 
        ContactsUploaded = 0
        For Each Contact In UpLoadContactList
            Util.MyTrace(TraceLevel.Info, "uploading: " & Contact.UserID)

            If Contact.UserCreated Then             'if new contact on sharing system
                ContactRecord = ""                      'leave contact record blank
            Else                                    'existing contact, so get the record for the import
                GetContactRecord(Contact.Index, UserId, ContactRecord)
            End If
            If SyncObject.UploadContact(Contact, ContactRecord) Then ContactsUploaded += 1
            System.Windows.Forms.Application.DoEvents()
        Next

    End Sub
    Public Function SyncContacts() As Boolean
        Dim SyncConnected As Boolean
        Dim ErrorMessage As String = ""
        Util.MyTrace(TraceLevel.Info, My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort))

        _MainForm.DisplayStatus("Connecting to remote system " & My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort) & "...", "sync")
        Try
            ErrorMessage = "Connect to remote system failed."
            SyncObject = CType(Activator.GetObject(GetType(SyncAccess), "tcp://" & My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort) & "/SyncAccess.rem"), SyncAccess)
            SharingUserID = SyncObject.Connect(PTPFunctions.OwnerContact.UserID, My.Settings.SyncPassword)
            SyncConnected = True

            _MainForm.DisplayStatus("Connected. Getting Contact List...", "sync")
            ErrorMessage = "Retrieval of Contact List failed."
            DownloadSharedContacts()

            _MainForm.DisplayStatus("Contact List received...processing list.", "working")
            ErrorMessage = "Contact List processing failed."
            CreateDownLoadList()
            If My.Settings.SendContacts AndAlso SyncObject.GetUploadFlag Then CreateUpLoadList() Else UpLoadContactList = New List(Of Contact)

            SelectiveDownload = False
            If DownLoadContactList.Count <> 0 Then               'if there are any changed contacts to import
                _MainForm.DisplayStatus("Downloading Contacts from remote system...", "sync")
                ErrorMessage = "Contact download failed."
                DownLoadContacts()
            End If

            If UpLoadContactList.Count <> 0 Then               'if there are any changed contacts to export
                _MainForm.DisplayStatus("Uploading Contacts to remote system...", "sync")
                ErrorMessage = "Contact upload failed."
                UpLoadContacts()
            End If

            SyncObject.Disconnect()
            _MainForm.DisplayStatus("Contact Sychnronization completed. " & Format(ContactsDownloaded) & " Contact(s) downloaded, " & Format(ContactsUploaded) & " Contact(s) uploaded.", "ok")

            SyncObject = Nothing
            Return True

        Catch Ex As SocketException
            Util.SaveSocketException(Ex)                 'save it for display after exit

            _MainForm.DisplayStatus(ErrorMessage & "|" & Ex.Message, "error")
            GoTo ErrorExit

        Catch Ex As Exception
            Util.SaveException(Ex)                       'save it for display after exit

            _MainForm.DisplayStatus(ErrorMessage & "|" & Ex.Message, "error")
            GoTo ErrorExit
        End Try

        Exit Function

ErrorExit:
        If Not (SyncObject Is Nothing) And SyncConnected Then  'if disconnect failed then try it now
            Try
                SyncObject.Disconnect()
            Catch DisconnectEx As Exception
                Util.MyTrace(TraceLevel.Info, DisconnectEx.Message)
            End Try
        End If
        SyncObject = Nothing

    End Function

    Public Function SyncContactsPreview() As Boolean
        Dim SyncConnected As Boolean
        Dim ErrorMessage As String = ""
        Util.MyTrace(TraceLevel.Info, My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort))

        _MainForm.DisplayStatus("Connecting to remote system " & My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort) & "...", "sync")
        Try
            ErrorMessage = "Connect to remote system failed."
            SyncObject = CType(Activator.GetObject(GetType(SyncAccess), "tcp://" & My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort) & "/SyncAccess.rem"), SyncAccess)
            SharingUserID = SyncObject.Connect(PTPFunctions.OwnerContact.UserID, My.Settings.SyncPassword)
            SyncConnected = True

            _MainForm.DisplayStatus("Connected. Getting Contact List...", "sync")
            ErrorMessage = "Retrieval of Contact List failed."
            DownloadSharedContacts()

            _MainForm.DisplayStatus("Contact List received...processing list.", "working")
            ErrorMessage = "Contact List processing failed."
            CreateDownLoadList()
            If My.Settings.SendContacts AndAlso SyncObject.GetUploadFlag Then CreateUpLoadList() Else UpLoadContactList = New List(Of Contact)

            SyncObject.Disconnect()
            _MainForm.DisplayStatus("Contact Sychnronization preview completed. Select desired Contacts and click Download or click Cancel.", "sync")

            SyncObject = Nothing
            Return True

        Catch Ex As SocketException
            Util.SaveSocketException(Ex)                 'save it for display after exit

            _MainForm.DisplayStatus(ErrorMessage & "|" & Ex.Message, "error")
            GoTo ErrorExit

        Catch Ex As Exception
            Util.SaveException(Ex)                       'save it for display after exit

            _MainForm.DisplayStatus(ErrorMessage & "|" & Ex.Message, "error")
            GoTo ErrorExit
        End Try

        Exit Function

ErrorExit:
        If Not (SyncObject Is Nothing) And SyncConnected Then  'if disconnect failed then try it now
            Try
                SyncObject.Disconnect()
            Catch DisconnectEx As Exception
                Util.MyTrace(TraceLevel.Info, DisconnectEx.Message)
            End Try
        End If
        SyncObject = Nothing

    End Function

    Public Function SyncPreview() As Boolean
        Dim SyncConnected As Boolean
        Dim ErrorMessage As String = ""
        Util.MyTrace(TraceLevel.Info, My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort))

        _MainForm.DisplayStatus("Connecting to remote system " & My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort) & "...", "sync")
        Try
            ErrorMessage = "Connect to remote system failed."
            SyncObject = CType(Activator.GetObject(GetType(SyncAccess), "tcp://" & My.Settings.SyncSystem & ":" & Format(My.Settings.SyncPort) & "/SyncAccess.rem"), SyncAccess)
            SharingUserID = SyncObject.Connect(PTPFunctions.OwnerContact.UserID, My.Settings.SyncPassword)
            SyncConnected = True

            _MainForm.DisplayStatus("Connected...", "sync")

            SelectiveDownload = True
            If DownLoadContactList.Count <> 0 Then               'if there are any changed contacts to import
                _MainForm.DisplayStatus("Downloading Contacts from remote system...", "sync")
                ErrorMessage = "Contact download failed."
                DownLoadContacts()
            End If

            If UpLoadContactList.Count <> 0 Then               'if there are any changed contacts to export
                _MainForm.DisplayStatus("Uploading Contacts to remote system...", "sync")
                ErrorMessage = "Contact upload failed."
                UpLoadContacts()
            End If

            SyncObject.Disconnect()
            _MainForm.DisplayStatus("Contact Sychnronization completed. " & Format(ContactsDownloaded) & " Contact(s) downloaded, " & Format(ContactsUploaded) & " Contact(s) uploaded.", "ok")

            SyncObject = Nothing
            Return True

        Catch Ex As SocketException
            Util.SaveSocketException(Ex)                 'save it for display after exit

            _MainForm.DisplayStatus(ErrorMessage & "|" & Ex.Message, "error")
            GoTo ErrorExit

        Catch Ex As Exception
            Util.SaveException(Ex)                       'save it for display after exit

            _MainForm.DisplayStatus(ErrorMessage & "|" & Ex.Message, "error")
            GoTo ErrorExit
        End Try

        Exit Function

ErrorExit:
        If Not (SyncObject Is Nothing) And SyncConnected Then  'if disconnect failed then try it now
            Try
                SyncObject.Disconnect()
            Catch DisconnectEx As Exception
                Util.MyTrace(TraceLevel.Info, DisconnectEx.Message)
            End Try
        End If
        SyncObject = Nothing

    End Function

#End Region

#Region "Properties"

    Public Property LastErrorMessage() As String
        Get
            LastErrorMessage = _LastErrorMessage
        End Get
        Set(ByVal Value As String)
            _LastErrorMessage = Value
        End Set
    End Property

    Public Property LastErrorCode() As Integer
        Get
            LastErrorCode = _LastErrorCode
        End Get
        Set(ByVal Value As Integer)
            _LastErrorCode = Value
        End Set
    End Property

#End Region

    Public Overrides Function InitializeLifetimeService() As Object
        ' Equivalent to Infinity, this object will stay in memory and 
        ' be ready to service requests forever (or at least until the 
        ' machine reboots)
        Return Nothing
    End Function
End Class
