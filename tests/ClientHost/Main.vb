' A test's run of the client (006) in a process of its own (tests/ClientSession.vb), started on the
' runtime copy bin/VeldaVik as the user's client is, so that it bears the product's name, reads the
' client's config (its remoting channel) and has the client's folder as its start-up path:
'   VeldaVik ClientHost.exe <channel> <domain name> <client argument>...
' As in the test process, the client runs in an application domain of its own (so its assembly, not
' this one, is the application it finds), where ClientDriver.Serve takes over. Started on mono with
' another program of the suite in the client's place (InstallerHost.exe ...), it runs that one.
Imports System.Reflection

Module Main
    Sub Main(Arguments() As String)
        Dim Domain As AppDomain = AppDomain.CreateDomain(Arguments(1), Nothing, AppDomain.CurrentDomain.SetupInformation)
        Domain.SetData("Arguments", Arguments)
        Domain.DoCallBack(AddressOf Serve)
    End Sub

    Private Sub Serve()
        Dim Arguments() As String = CType(AppDomain.CurrentDomain.GetData("Arguments"), String())
        Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VeldaVik.Tests.dll")).GetType("VeldaVik.Tests.ClientDriver").GetMethod("Serve").Invoke(Nothing, New Object() {Arguments(0), Arguments.Skip(2).ToArray})
    End Sub
End Module
