Imports System.Reflection

Module Main
Public MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

<STAThread()> Sub Main(ByVal Arguments() As String)

    Dim ClearTempDir As Boolean
    Dim UnzipParam As String = ""
    Dim ProgramFile As String

    'C:\Documents and Settings\$user$\Local Settings\Temp
    Dim PtxTempDir As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & AssemblyProduct()

    Dim StartExplorer As Boolean = True

    Try

        If Arguments.Length = 0 Then
            Exit Sub
        End If

        'Good times.  Read our registry settings.
        Using ptxKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & AssemblyCompany() & "\" & AssemblyProduct(), True)
            If Not ptxKey Is Nothing Then
                StartExplorer = ptxKey.GetValue("OpenExplorer", True)
                ClearTempDir = ptxKey.GetValue("ClearTempDir", False)
            End If
        End Using

        If Not My.Computer.FileSystem.DirectoryExists(PtxTempDir) Then
            My.Computer.FileSystem.CreateDirectory(PtxTempDir) 'Fail if we cant create our own dir.
        End If

        If ClearTempDir Then
            My.Computer.FileSystem.DeleteDirectory(PtxTempDir, FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If

        Dim ProgramArgument As String = Arguments(0) 'The ONLY thing a user can send.

        ProgramFile = PtxTempDir & "\" & System.IO.Path.GetFileName(ProgramArgument).Replace(".ptx", ".exe") 'Use this, to make EXTRA SURE we are copying and running an EXE.

        My.Computer.FileSystem.CopyFile(ProgramArgument, ProgramFile, True) 'Overwrite if the same name,
        My.Computer.FileSystem.GetFileInfo(ProgramFile).Attributes = IO.FileAttributes.Normal 'REMOVE READONLY/ARCHIVE FLAGS

        If ProgramArgument.Contains("Temporary") Or ProgramArgument.Contains("Internet") Then
            UnzipParam = " -unzipDir """ & PtxTempDir & """"
        End If

        Shell("""" & ProgramFile & """" & UnzipParam, AppWinStyle.NormalFocus, True) 'utilize the alternate ONLINE UNZIP METHOD. Wait for it to return.

        My.Computer.FileSystem.DeleteFile(ProgramFile) 'Delete Executable :)

        If StartExplorer And (ProgramArgument.Contains("Temporary") Or ProgramArgument.Contains("Internet")) Then
            Shell("explorer.exe /e,""" & PtxTempDir & """", AppWinStyle.NormalFocus) 'open the ONLINE PROGRAM folder if it selected Temporary / Internet
        End If

    Catch ex As Exception
        MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try

End Sub

Private Sub StartProcess(ByVal ProgramFile As String, Optional ByVal Arguments As String = "", Optional ByVal ShellExecute As Boolean = False, Optional ByVal WaitForExit As Boolean = False)
    Dim PStart As System.Diagnostics.ProcessStartInfo
    Dim PMain As System.Diagnostics.Process

    If Arguments.Length = 0 Then
        PStart = New System.Diagnostics.ProcessStartInfo(ProgramFile)
    Else
        PStart = New System.Diagnostics.ProcessStartInfo(ProgramFile, Arguments)
    End If

    PStart.UseShellExecute = ShellExecute 'False for everything but our download methodology
    PStart.ErrorDialog = True

    If WaitForExit Then
        PMain = System.Diagnostics.Process.Start(PStart)
        PMain.WaitForExit()
    Else
        PMain = System.Diagnostics.Process.Start(PStart)
    End If

End Sub

Public Function AssemblyProduct() As String
    Dim attributes As AssemblyProductAttribute() = DirectCast(MyAssembly.GetCustomAttributes(GetType(AssemblyProductAttribute), True), AssemblyProductAttribute())
    Return attributes(0).Product
End Function

Public Function AssemblyCompany() As String
    Dim attributes As AssemblyCompanyAttribute() = DirectCast(MyAssembly.GetCustomAttributes(GetType(AssemblyCompanyAttribute), True), AssemblyCompanyAttribute())
    Return attributes(0).Company
End Function

End Module
