' STAND-IN for the Windows Installer (msiexec), not part of the product. The real host runs the
' installer class of CustomInstaller.dll as a custom action and hands it the CustomActionData
' (User, Admin, TargetDir, Source, Database, ProductCode, ...) as Context.Parameters; Mono's
' installutil can't pass those. This console program does that part and no more:
'   InstallerHost install|uninstall <assembly> /Name=Value ...
' install runs Install and then Commit (which raises Committed) with one saved-state dictionary and
' keeps that state in <TargetDir><assembly name>.InstallState; uninstall reads it back and runs
' Uninstall. A failed install is rolled back, as the real host does. Mono's Installer base class
' leaves Install, Commit and Uninstall empty, so this host raises the events around each phase
' (BeforeInstall/AfterInstall, Committing/Committed, BeforeUninstall/AfterUninstall) that .NET's
' base class raises.
Imports System.Configuration.Install
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary

Module Main

    Function Main(Arguments() As String) As Integer
        If Arguments.Length < 2 Then
            Console.Error.WriteLine("usage: InstallerHost install|uninstall <assembly> /TargetDir=<folder>/ /Name=Value ...")
            Return 2
        End If
        Dim InstallerAssembly As Assembly = Assembly.LoadFrom(Path.GetFullPath(Arguments(1)))
        Dim Context As New InstallContext()
        For Each Argument As String In Arguments.Skip(2)
            Dim Pair() As String = Argument.TrimStart("/"c).Split(New Char() {"="c}, 2)
            Context.Parameters(Pair(0)) = If(Pair.Length > 1, Pair(1), "")
        Next
        Dim StateFile As String = Context.Parameters("TargetDir") & InstallerAssembly.GetName.Name & ".InstallState"
        Try
            For Each InstallerType As Type In InstallerAssembly.GetTypes
                Dim RunInstaller As ComponentModel.RunInstallerAttribute = InstallerType.GetCustomAttributes(GetType(ComponentModel.RunInstallerAttribute), False).OfType(Of ComponentModel.RunInstallerAttribute).FirstOrDefault
                If RunInstaller Is Nothing OrElse Not RunInstaller.RunInstaller Then Continue For
                Dim Installer As Installer = CType(Activator.CreateInstance(InstallerType), Installer)
                Installer.Context = Context
                If Arguments(0) = "install" Then
                    Dim State As New Hashtable
                    Try
                        Raise(Installer, "OnBeforeInstall", State)
                        Installer.Install(State)
                        Raise(Installer, "OnAfterInstall", State)
                    Catch
                        Installer.Rollback(State)
                        Throw
                    End Try
                    SaveState(StateFile, State)
                    Raise(Installer, "OnCommitting", State)
                    Installer.Commit(State)
                    Raise(Installer, "OnCommitted", State)
                    SaveState(StateFile, State)
                Else
                    Dim State As IDictionary
                    Using Stream As FileStream = File.OpenRead(StateFile)
                        State = CType(New BinaryFormatter().Deserialize(Stream), IDictionary)
                    End Using
                    Raise(Installer, "OnBeforeUninstall", State)
                    Installer.Uninstall(State)
                    Raise(Installer, "OnAfterUninstall", State)
                    File.Delete(StateFile)
                End If
            Next
            Console.WriteLine(Arguments(0) & " completed.")
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString)
            Return 1
        End Try
    End Function

    Private Sub Raise(Installer As Installer, EventMethod As String, State As IDictionary)
        Try
            GetType(Installer).GetMethod(EventMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Installer, New Object() {State})
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    Private Sub SaveState(StateFile As String, State As IDictionary)
        Using Stream As FileStream = File.Create(StateFile)
            Call New BinaryFormatter().Serialize(Stream, State)
        End Using
    End Sub

End Module
