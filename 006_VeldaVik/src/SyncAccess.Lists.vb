Option Compare Text

Partial Public Class SyncAccess

    ''' <summary>
    ''' The shared contacts this side lacks (by UserID), leaving out both owners.
    ''' </summary>
    Private Sub CreateDownLoadList()
        Util.MyTrace(TraceLevel.Info, "")
        DownLoadContactList = SharedContactList.FindAll(Function(Remote) Not IsOwner(Remote) AndAlso Remote.UserID <> PTPFunctions.OwnerContact.UserID AndAlso
                                                            Not PTPFunctions.PTPContacts.Exists(Function(Local) Local.UserID = Remote.UserID))
    End Sub

    ''' <summary>
    ''' This side's contacts the sharing side lacks (by UserID), leaving out both owners.
    ''' </summary>
    Private Sub CreateUpLoadList()
        Util.MyTrace(TraceLevel.Info, "")
        UpLoadContactList = PTPFunctions.PTPContacts.FindAll(Function(Local) Not IsOwner(Local) AndAlso Local.UserID <> SharingUserID AndAlso
                                                                 Not SharedContactList.Exists(Function(Remote) Remote.UserID = Local.UserID))
    End Sub

    ''' <summary>
    ''' A database's owner is its contact at index 0 (user-created contacts have no index).
    ''' </summary>
    Private Shared Function IsOwner(ByVal Contact As Contact) As Boolean
        Return Contact.Index = 0 AndAlso Not Contact.UserCreated
    End Function

End Class
