Option Compare Text

Imports System.IO
Imports HtmlAgilityPack

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Version check "

    ''' <summary>
    ''' Reads the download page in the background; when it names a version newer than this one,
    ''' Main.NewVersionNotice is set for the status timer to show.
    ''' </summary>
    Friend Sub CheckVersionNoWait()
        MyTrace(TraceLevel.Info, DownloadUrl)
        Threading.ThreadPool.QueueUserWorkItem(AddressOf CheckVersion)
    End Sub

    Private Sub CheckVersion(ByVal State As Object)
        Try
            Dim Newest As Version = Version.Parse(AssemblyInfoVersion())
            Dim Page As HtmlDocument = New HtmlWeb().Load(If(DownloadUrl.Contains("://"), DownloadUrl, "http://" & DownloadUrl))

            For Each Named As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(Page.DocumentNode.InnerText, "\b\d+\.\d+\.\d+(\.\d+)?\b")
                Dim PageVersion As Version = Version.Parse(Named.Value)

                If PageVersion > Newest Then Newest = PageVersion
            Next
            If Newest > Version.Parse(AssemblyInfoVersion()) Then NewVersionNotice = " - Version " & Newest.ToString & " available"
        Catch ex As Exception
            MyTrace(TraceLevel.Info, ex.Message)
        End Try
    End Sub

#End Region

#Region " Self-decrypting files "

    ''' <summary>
    ''' Opens received self-decrypting files (.ptx): each is run, as the program it is, from a
    ''' hidden folder under TempPath and unzips into DecryptPath (it asks for its password), which
    ''' the file list then shows as the decrypt operations do (the working folder saved stays the
    ''' user's); the files are wiped with DecryptPath at logout or exit.
    ''' </summary>
    Friend Sub DecryptPTX(ByVal TargetList As String)
        MyTrace(TraceLevel.Info, TargetList)
        If Not GlobalLock.WaitOne(1, False) Then Exit Sub
        Try
            For Each PtxFile As String In TargetList.Split("|"c)
                Dim Folder As New DirectoryInfo(PTPFunctions.TempPath & "\." & Path.GetFileNameWithoutExtension(PtxFile))
                Dim SfxFile As String = Folder.FullName & "\" & Path.GetFileNameWithoutExtension(PtxFile) & ".exe"
                Dim UnzipDir As String = DecryptPath

                DisplayStatus("Decrypting " & Path.GetFileName(PtxFile) & "...", "working")
                Folder.Create()
                Folder.Attributes = Folder.Attributes Or FileAttributes.Hidden
                File.Copy(PtxFile, SfxFile, True)
                Dim StartInfo As New ProcessStartInfo(Path.GetFullPath(SfxFile), "-unzipDir """ & UnzipDir & """")

                StartInfo.UseShellExecute = False
                StartInfo.WorkingDirectory = Folder.FullName
                Using Sfx As Process = Process.Start(StartInfo)
                    Do Until Sfx.HasExited
                        Application.DoEvents()
                        Threading.Thread.Sleep(50)
                    Loop
                    WipeFile(New FileInfo(SfxFile))
                    File.Delete(SfxFile)
                    If Sfx.ExitCode <> 0 OrElse Not Directory.Exists(UnzipDir) Then
                        Throw New ProgramException(Path.GetFileName(PtxFile) & " was not decrypted (" & Sfx.ExitCode.ToString & ").", 1)
                    End If
                End Using
                WorkingPath = DisplayWorkingDirectory(UnzipDir, True)
            Next
            DisplayStatus("Done.", "")
        Catch ex As Exception
            DisplayStatus(ex, "")
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

#End Region

End Class
