Imports System.IO
Imports Xunit

''' <summary>
''' The client's command-line mode (VeldaVik.exe /cli), run as a user runs it from a console, and a
''' start with an action on the command line, as the Explorer extension starts a client that isn't
''' running.
''' </summary>
Public Class CommandLineTests
    ''' <summary>Runs VeldaVik.exe /cli with the password for a user; returns what it wrote to its console.</summary>
    Private Shared Function Cli(UserFolder As String, ParamArray Arguments() As String) As String
        ' The client's XDG data and config folders and its Mono registry path are pointed into the
        ' given user folder. Each simulated user's settings therefore stay apart from the other
        ' user's and from the machine's.
        Dim User As New Dictionary(Of String, String) From {{"XDG_DATA_HOME", Path.Combine(UserFolder, ".local", "share")}, {"XDG_CONFIG_HOME", Path.Combine(UserFolder, ".config")},
                                                            {"MONO_REGISTRY_PATH", Path.Combine(UserFolder, "registry")}}
        ' Every argument, including /cli and the password switch, is wrapped in double quotes and
        ' joined with spaces. Paths that contain spaces then reach the client as single arguments.
        ' The run starts in the user's work folder.
        Dim Result = Programs.Run("VeldaVik.exe", String.Join(" ", {"/cli", "/pw=" & Password}.Concat(Arguments).Select(Function(Argument) """" & Argument & """")),
                                  WorkFolder(UserFolder), Environment:=User)
        ' A nonzero exit code fails the test, and the captured console output is the assertion
        ' message, so the client's own text shows why.
        Assert.True(Result.ExitCode = 0, Result.Output)
        Return Result.Output
    End Function

    <Fact>
    Public Sub AliceEncryptsAFolderForBobWhoListsTheContainerAndDecryptsOneFile()
        Dim Folders = Correspondents.Make()
        ' The test expects the container in the work folder, under the /targetfile name with the
        ' .ptpz extension. The recipient later lists and decrypts it from there.
        Dim Docs As String = Path.Combine(WorkFolder(Folders.Alice), "docs"), Bundle As String = Path.Combine(WorkFolder(Folders.Alice), "bundle.ptpz")
        ' Four files are written, one in a subfolder and one ending in .log. With /recurse and
        ' /exclude=*.log, three remain: one.txt, two.txt and sub/three.txt. That gives the count
        ' asserted below.
        For Each Name As String In {"one.txt", "two.txt", Path.Combine("sub", "three.txt"), "skip.log"}
            WriteFile(Folders.Alice, Path.Combine("docs", Name))
        Next
        Dim Output As String = Cli(Folders.Alice, "/encrypt=" & Docs & "/*.*", "/recurse", "/exclude=*.log", "/targetfile=bundle", "/contact=" & Bob, "/wd=" & WorkFolder(Folders.Alice))
        Assert.Contains("3 file(s) to be processed.", Output)
        Assert.Contains("Encryption complete.", Output)
        ' An update adds what is new and leaves the unchanged files as they are.
        WriteFile(Folders.Alice, Path.Combine("docs", "four.txt"))
        ' The short forms /e, /u, /tf and /con stand for the long switches used above. With /u the
        ' existing container is updated, so only the new four.txt is encrypted and one.txt is left
        ' as it was.
        Output = Cli(Folders.Alice, "/e=" & Docs & "/*.txt", "/u", "/tf=bundle", "/con=" & Bob, "/wd=" & WorkFolder(Folders.Alice))
        Assert.Contains("Encrypting four.txt", Output)
        Assert.DoesNotContain("Encrypting one.txt", Output)

        ' With /format=1, each line holds the file name, two spaces, the original folder and an
        ' opening parenthesis. Four files are listed: the first three plus four.txt.
        Output = Cli(Folders.Bob, "/list=" & Bundle, "/format=1")
        Assert.Contains("three.txt  " & Path.Combine(Docs, "sub") & " (", Output)
        Assert.Contains("4 file(s) listed from container.", Output)
        ' The wildcard /select=*three* picks only sub/three.txt. Directory.GetFiles reads just the
        ' top level of the work folder, so the check below needs the file written there directly,
        ' with nothing else beside it.
        Output = Cli(Folders.Bob, "/decrypt=" & Bundle, "/select=*three*", "/wd=" & WorkFolder(Folders.Bob))
        Assert.Contains("1 file(s) selected from container.", Output)
        Assert.Contains("Decryption complete.", Output)
        Assert.Equal({"three.txt"}, Directory.GetFiles(WorkFolder(Folders.Bob)).Select(Function(Name) Path.GetFileName(Name)))
    End Sub

    <Fact>
    Public Sub AliceMovesHerFilesIntoAContainerAndRestoresThemWhereTheyWere()
        Dim Folders = Correspondents.Make()
        Dim Names() As String = {"one.txt", Path.Combine("sub", "two.txt")}
        ' Each file's text is its own relative name, so after the restore the contents can be
        ' compared with Names in order.
        Dim Files() As String = Names.Select(Function(Name) WriteFile(Folders.Alice, Path.Combine("docs", Name), Name)).ToArray
        ' With no /wd, the container backup.ptpz is expected beside the sources in docs, where the
        ' decrypt below looks for it. /rec also takes in sub/two.txt.
        Dim Output As String = Cli(Folders.Alice, "/e=" & Path.Combine(WorkFolder(Folders.Alice), "docs", "*.txt"), "/rec", "/deletesource", "/tf=backup")
        Assert.Contains("Encryption complete.", Output)
        Assert.False(Files.Any(Function(Name) File.Exists(Name)))
        ' /restore puts the files back at their recorded paths. That is why the original paths are
        ' read again, and not the work folder.
        Output = Cli(Folders.Alice, "/d=" & Path.Combine(WorkFolder(Folders.Alice), "docs", "backup.ptpz"), "/restore")
        Assert.Contains("Decryption complete.", Output)
        Assert.Equal(Names, Files.Select(Function(Name) File.ReadAllText(Name)))
    End Sub

    <Fact>
    Public Sub AliceSignsAndMailsFromTheCommandLineAndBobVerifies()
        Dim Folders = Correspondents.Make()
        Dim Note As String = WriteFile(Folders.Alice, "note.txt")
        ' Signing is expected to leave note.ptp beside note.txt; the recipient decrypts that file
        ' by swapping the extension.
        Assert.Contains("Signing complete.", Cli(Folders.Alice, "/sign=" & Note))
        Assert.Contains("Decryption complete.", Cli(Folders.Bob, "/d=" & Path.ChangeExtension(Note, ".ptp"), "/wd=" & WorkFolder(Folders.Bob)))
        Assert.Equal("The text of note.txt", File.ReadAllText(Path.Combine(WorkFolder(Folders.Bob), "note.txt")))
        Assert.Contains("Done.", Cli(Folders.Alice, "/keyfile"))
        Assert.True(File.Exists(Path.Combine(WorkFolder(Folders.Alice), "MyPublicKey.ptp")))
        ' The mail variants leave their mails, each with its file, in the pickup folder.
        Assert.Contains("Signing complete.", Cli(Folders.Alice, "/sign-mail=" & Note))
        Assert.Contains("Encryption complete.", Cli(Folders.Alice, "/encrypt-mail=" & Note, "/con=" & Bob))
        Assert.Contains("Done.", Cli(Folders.Alice, "/kfm"))
        ' Each .eml in the Mail folder under the data folder is read whole.
        Dim Mails = Directory.GetFiles(Path.Combine(DataFolder(Folders.Alice), "Mail"), "*.eml").Select(Function(Mail) File.ReadAllText(Mail))
        ' The regex takes the first filename= parameter, quoted or not, up to a quote, line break
        ' or semicolon. Sorting removes any dependence on file order: two note.ptp mails (signed
        ' and encrypted) and one key-file mail.
        Assert.Equal({"MyPublicKey.ptp", "note.ptp", "note.ptp"}, Mails.Select(Function(Mail) Text.RegularExpressions.Regex.Match(Mail, "filename=""?([^""\r\n;]+)").Groups(1).Value).OrderBy(Function(Name) Name))
    End Sub

    <Fact>
    Public Sub AMissingPasswordAnUnknownSwitchOrAMissingFileEndInTheClientsMessages()
        Dim Folders = Correspondents.Make()
        Dim Note As String = WriteFile(Folders.Alice, "note.txt")
        ' Each attempt pairs its arguments with the expected text. These run as a driven session,
        ' because the client shows these errors in a MessageForm, not on the console.
        For Each Attempt In {({"/cli", "/encrypt=" & Note}, "Password missing."), ({"/cli", "/pw=" & Password, "/frobnicate"}, "Invalid argument: /frobnicate.")}
            Using Client As New ClientSession(Folders.Alice, Attempt.Item1)
                Assert.True(Client.Driver.WaitForForm("MessageForm"))
                Assert.Equal(Attempt.Item2, Client.Driver.GetValue("MessageForm", "MessageBox.Text"))
            End Using
        Next
        ' A missing source is not an error: Cli still requires exit code 0, and the client reports
        ' zero files.
        Assert.Contains("0 file(s) to be processed.", Cli(Folders.Alice, "/e=" & Path.Combine(WorkFolder(Folders.Alice), "missing.txt")))
        Assert.Contains("Command Line Inteface help:", Cli(Folders.Alice, "/help"))
    End Sub

    <Fact>
    Public Sub StartedByTheExplorerWithShiftHeldItEncryptsForTheChosenContactAndDeletesTheFiles()
        Dim Folders = Correspondents.Make()
        Dim Files() As String = {WriteFile(Folders.Alice, "one.txt"), WriteFile(Folders.Alice, "two.txt")}
        ' The file paths are joined with | into one /encrypt+shift argument, the form an Explorer
        ' start with Shift held uses here.
        Using Client As ClientSession = StartLoggedIn(Folders.Alice, "/encrypt+shift=" & String.Join("|", Files))
            Assert.True(Client.Driver.WaitForForm("MessageForm"))
            Assert.Equal("Proceed with ENCRYPT operation?", Client.Driver.GetValue("MessageForm", "MessageBox.Text"))
            ' Setting DialogResult to OK answers the confirmation as its OK button would.
            Client.Driver.SetValue("MessageForm", "DialogResult", DialogResult.OK)
            Assert.True(Client.Driver.WaitForForm("ContactSelectForm"))
            Client.Driver.SetValue("ContactSelectForm", "ContactBox.SelectedItem", Bob)
            Client.Driver.Click("ContactSelectForm", "ButtonLayoutPanel.Controls(0)")
            Assert.True(Client.Driver.WaitFor("MainForm", "StatusArea.Text", "Encryption complete."))
        End Using
        ' The container is expected under the first file's name, one.ptpz, and the sources are
        ' expected to be gone.
        Assert.True(File.Exists(Path.Combine(WorkFolder(Folders.Alice), "one.ptpz")))
        Assert.False(Files.Any(Function(Name) File.Exists(Name)))
    End Sub
End Class
