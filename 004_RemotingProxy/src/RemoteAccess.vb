' A by-reference remotable object: callers share error, message, password and client details
' through its properties, and context-menu requests are passed on as an event to the instance's
' subscribers.
Option Explicit On
Public Class RemoteAccess
    Inherits MarshalByRefObject

    Private _MessageReplacement As String

    Public Event OnContextMenuOperation(ByVal Operation As String, ByVal TargetList As String, ByVal TargetDirectory As String, ByVal Execute As Boolean)

    ''' <summary>
    ''' Omitted arguments arrive as an empty directory and Execute False.
    ''' </summary>
    Public Sub SetContextMenuOperation(ByVal Operation As String, ByVal TargetList As String, Optional ByVal TargetDirectory As String = "", Optional ByVal Execute As Boolean = False)
        ' Handlers run synchronously before this call returns.
        RaiseEvent OnContextMenuOperation(Operation, TargetList, TargetDirectory, Execute)
    End Sub
    Public Property LastErrorMessage As String
    Public Property LastErrorCode As Integer
    Public Property MessageReplacment As String
        Get
            Return _MessageReplacement
        End Get
        Set(ByVal value As String)
            _MessageReplacement = value
        End Set
    End Property
    Public Property SfxPassword As String
    Public Property ClientVersion As String
    Public Property ClientCopyRight As String
    ''' <summary>
    ''' Returning Nothing gives the remoting lease no expiry, so the object is not released after a
    ''' lease timeout.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
