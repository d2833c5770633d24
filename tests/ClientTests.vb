Imports System.IO
Imports Xunit

''' <summary>
''' The client (006) started as its users start it: after the setup, on the runtime copy named
''' after the product, with a user of its own (HOME, registry).
''' </summary>
Public Class ClientTests
    <Fact>
    Public Sub FirstStartReadsTheInstalledDemoOperationsAndAsksForARegistration()
        Dim UserFolder As String = Programs.NewFolder()
        Dim User As New Dictionary(Of String, String) From {{"HOME", UserFolder}, {"MONO_REGISTRY_PATH", Path.Combine(UserFolder, "registry")},
                                                            {"XDG_DATA_HOME", Path.Combine(UserFolder, ".local/share")}, {"XDG_CONFIG_HOME", Path.Combine(UserFolder, ".config")}}
        Dim Installed = Programs.Install(Path.Combine(UserFolder, "VeldaVik"), Environment:=User)
        Assert.True(Installed.ExitCode = 0, Installed.Output)

        Dim TraceFile As String = Path.Combine(Programs.BinPath, "VeldaVik.exe.tra")
        Dim StartInfo As New ProcessStartInfo(Path.Combine(Programs.BinPath, "VeldaVik"), """" & Path.Combine(Programs.BinPath, "VeldaVik.exe") & """")
        StartInfo.UseShellExecute = False
        StartInfo.WorkingDirectory = UserFolder
        StartInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        For Each Variable In User
            StartInfo.EnvironmentVariables(Variable.Key) = Variable.Value
        Next
        Dim Started As Date = Now
        Using Client As Process = Process.Start(StartInfo)
            Try
                Dim Trace As String = ""
                Do Until Trace.Contains("RegistrationForm.DisplayStatus: Select License Type") OrElse Client.HasExited OrElse Now > Started.AddSeconds(90)
                    Threading.Thread.Sleep(500)
                    If File.Exists(TraceFile) AndAlso File.GetLastWriteTime(TraceFile) >= Started.AddSeconds(-1) Then
                        Using Reader As New StreamReader(New FileStream(TraceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                            Trace = Reader.ReadToEnd()
                        End Using
                    End If
                Loop
                ' The parts find the running client by its product name.
                Assert.Contains(Client.Id, Process.GetProcessesByName("VeldaVik").Select(Function(Found) Found.Id))
                ' The demo operations the setup recorded (encrypted, with the install date) are read.
                Assert.Contains("GetOps: date matched", Trace)
                ' A new database: the splash's registration step opens the registration dialog.
                Assert.Contains("PTPFunctions.RegistrationStatus: =0", Trace)
                Assert.Contains("RegistrationForm.DisplayStatus: Select License Type and complete the data fields.", Trace)
            Finally
                If Not Client.HasExited Then Client.Kill()
            End Try
        End Using
    End Sub
End Class
