Option Compare Text

''' <summary>
''' An error the program reports to the user. ExceptionCode is the library's return code (or 1
''' for the program's own refusals); 0 marks a warning rather than an error (see DisplayStatus).
''' Every one is traced when raised, except user errors. It reaches a remote caller (SyncAccess)
''' with its message.
''' </summary>
<Serializable()> Public Class ProgramException
    Inherits System.Exception

    Public Enum ErrorType
        ProgramError
        UserErrorNoTrace
    End Enum

    Public ReadOnly ExceptionCode As Integer

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
        MyTrace(TraceLevel.Error, Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal ExceptionCode As Integer)
        MyBase.New(Message)
        Me.ExceptionCode = ExceptionCode
        MyTrace(TraceLevel.Error, "(" & ExceptionCode.ToString & ") " & Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
        MyTrace(TraceLevel.Error, Message & " (" & InnerException.Message & ")")
    End Sub

    Public Sub New(ByVal Message As String, ByVal Type As ErrorType)
        MyBase.New(Message)
        If Type <> ErrorType.UserErrorNoTrace Then MyTrace(TraceLevel.Error, Message)
    End Sub

    Protected Sub New(ByVal Info As Runtime.Serialization.SerializationInfo, ByVal Context As Runtime.Serialization.StreamingContext)
        MyBase.New(Info, Context)
    End Sub

End Class

''' <summary>
''' Return codes of the library that the program tells apart.
''' </summary>
Public Enum AppExceptionCode
    Contactalreadyexists = 49
End Enum
