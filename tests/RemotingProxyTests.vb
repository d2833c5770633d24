Imports Xunit

Public Class RemotingProxyTests
    <Fact>
    Public Sub SetContextMenuOperationHandsTheOperationToTheHandler()
        Dim Proxy As New RemotingProxy.RemoteAccess
        Dim Seen As String = ""
        ' The handler joins its four arguments with "|". The target list is already "|"-separated,
        ' so the expected string has five fields, and Execute prints as "True".
        AddHandler Proxy.OnContextMenuOperation, Sub(Operation, TargetList, TargetDirectory, Execute) Seen = Operation & "|" & TargetList & "|" & TargetDirectory & "|" & Execute
        Proxy.SetContextMenuOperation("encrypt", "a.txt|b.txt", "/tmp/wd", True)
        Assert.Equal("encrypt|a.txt|b.txt|/tmp/wd|True", Seen)
    End Sub
End Class
