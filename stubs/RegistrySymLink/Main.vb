' STAND-IN for RegistrySymLink.exe, a tool that the setup ships into the install folder, not part
' of the product. 005's installer runs it for Outlook 2013 Click-To-Run's view of the registry:
'   RegistrySymLink -d "<key under HKLM>"              deletes that key (exit code 1 when there is none)
'   RegistrySymLink -c "<link key>" "<target key>"     makes the link key lead to the target key
' Mono keeps each registry key as a folder (its name in lower case) under LocalMachine in its
' registry folder (MONO_REGISTRY_PATH, else "registry" beside the runtime's configuration
' folders); the link key is a symbolic link to the target key's folder. A failure gives exit code 1.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module Main

    <DllImport("libc", SetLastError:=True)>
    Private Function symlink(Target As String, LinkPath As String) As Integer
    End Function

    <DllImport("libc", SetLastError:=True)>
    Private Function unlink(Path As String) As Integer
    End Function

    Function Main(Arguments() As String) As Integer
        Try
            If Arguments.Length = 2 AndAlso Arguments(0) = "-d" Then
                If Registry.LocalMachine.OpenSubKey(Arguments(1)) Is Nothing Then Return 1
                ' A link key goes alone: Mono's DeleteSubKeyTree would empty the key it leads to.
                If New DirectoryInfo(KeyFolder(Arguments(1))).Attributes.HasFlag(FileAttributes.ReparsePoint) Then Return If(unlink(KeyFolder(Arguments(1))) = 0, 0, 1)
                Registry.LocalMachine.DeleteSubKeyTree(Arguments(1))
                Return 0
            ElseIf Arguments.Length = 3 AndAlso Arguments(0) = "-c" Then
                Dim Link As String = KeyFolder(Arguments(1))
                Directory.CreateDirectory(Path.GetDirectoryName(Link))
                Return If(symlink(KeyFolder(Arguments(2)), Link) = 0, 0, 1)
            End If
            Console.Error.WriteLine("usage: RegistrySymLink -d <key> | -c <link key> <target key>")
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
        Return 1
    End Function

    ''' <summary>The folder in which Mono keeps a key under HKEY_LOCAL_MACHINE.</summary>
    Private Function KeyFolder(Key As String) As String
        Dim Store As String = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")
        If Store Is Nothing Then Store = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(RuntimeEnvironment.SystemConfigurationFile)), "registry")
        Return Path.Combine(Store, "LocalMachine", Key.Replace("\", "/").ToLower())
    End Function

End Module
