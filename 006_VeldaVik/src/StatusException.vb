' An exception type that only passes its message to the base Exception.
Option Compare Text

Public Class StatusException
    Inherits System.Exception

    Public Sub New(ByVal Message As String)

        MyBase.New(Message)

    End Sub

End Class
