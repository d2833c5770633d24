Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the suite's programs from the build folder as their users start them (mono, MONO_IOMAP=all).
''' </summary>
Public Module Programs
    Public ReadOnly BinPath As String = Path.GetDirectoryName(New Uri(GetType(Programs).Assembly.CodeBase).LocalPath)

    ''' <param name="Input">What the program (and the programs it starts) read from standard input.</param>
    ''' <param name="Environment">Variables set for the program, such as its temporary folder (TMPDIR).</param>
    Public Function Run(Program As String, Arguments As String, Optional WorkingDirectory As String = Nothing, Optional TimeoutSeconds As Integer = 120,
                        Optional Input As String = Nothing, Optional Environment As Dictionary(Of String, String) = Nothing) As (ExitCode As Integer, Output As String)
        Dim StartInfo As New ProcessStartInfo("mono", """" & Path.Combine(BinPath, Program) & """ " & Arguments)
        StartInfo.UseShellExecute = False
        StartInfo.RedirectStandardInput = True
        StartInfo.RedirectStandardOutput = True
        StartInfo.RedirectStandardError = True
        StartInfo.WorkingDirectory = If(WorkingDirectory, BinPath)
        StartInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        For Each Variable In If(Environment, New Dictionary(Of String, String))
            StartInfo.EnvironmentVariables(Variable.Key) = Variable.Value
        Next
        Using Child As Process = Process.Start(StartInfo)
            Child.StandardInput.Write(Input)
            Child.StandardInput.Close()
            ' Read while it runs, so that a program waiting on a prompt is ended at the time limit.
            Dim ErrorText = Child.StandardError.ReadToEndAsync()
            Dim Output = Child.StandardOutput.ReadToEndAsync()
            If Not Child.WaitForExit(TimeoutSeconds * 1000) Then Child.Kill()
            Child.WaitForExit()
            ' A program it started may hold its output open: that is waited for no longer.
            If Not Task.WaitAll(New Task() {Output, ErrorText}, TimeoutSeconds * 1000) Then Return (Child.ExitCode, "(output held open by a program it started)")
            Return (Child.ExitCode, Output.Result & ErrorText.Result)
        End Using
    End Function

    ''' <summary>
    ''' Installs the suite into TargetDir through the installer's host, as a user's setup does.
    ''' </summary>
    Public Function Install(TargetDir As String, Optional Admin As String = "1", Optional Environment As Dictionary(Of String, String) = Nothing) As (ExitCode As Integer, Output As String)
        Directory.CreateDirectory(TargetDir)
        Dim Msi As String = Path.Combine(Path.GetTempPath(), "VeldaVik.msi")
        File.WriteAllText(Msi, "")
        Return Run("InstallerHost.exe", "install CustomInstaller.dll /User=tester /Admin=" & Admin & " /TargetDir=" & TargetDir & "/ /Source=" & Msi &
                   " /Database=" & Msi & " /RestartExplorer=0 /Launch=0 /ReadMe=0 /Tutorial=0 /OutlookExpress=0 /Outlook2007=0 /AllUsers=1" &
                   " /ProductCode={5E0B3C43-6A55-4F3A-9C1D-0D4C2A7E7A11} /ProductVersion=1.0.0 /MsiLogFile=" & Path.Combine(TargetDir, "msi.log"), Environment:=Environment)
    End Function

    ''' <summary>Ends the processes whose command line holds Part (programs that a test's program started).</summary>
    Public Sub EndProcesses(Part As String)
        For Each Candidate As Process In Process.GetProcesses()
            Dim CommandLine As String = ""
            Try
                CommandLine = File.ReadAllText("/proc/" & Candidate.Id & "/cmdline").Replace(vbNullChar, " ")
            Catch ex As IOException
            End Try
            If CommandLine.Contains(Part) Then Candidate.Kill()
        Next
    End Sub

    Public Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "vvtest-" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function
End Module
