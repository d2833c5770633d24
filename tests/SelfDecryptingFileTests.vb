Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>
''' AutoCrypt's self-decrypting files, made by sfx.exe with the arguments the client's EncryptFilesSfx
''' passes, and opened as their receiver does: a .ptx through ptxLauncher, an .exe run on its own.
''' </summary>
Public Class SelfDecryptingFileTests
    Private Const Password As String = "open sesame"
    Private ReadOnly Source As String = NewFolder()

    Public Sub New()
        File.WriteAllText(Path.Combine(Source, "letter.txt"), "Dear receiver,")
        File.WriteAllBytes(Path.Combine(Source, "photo.jpg"), Enumerable.Range(0, 70000).Select(Function(Index) CByte(Index Mod 251)).ToArray)
    End Sub

    <Fact>
    Public Sub PtxFromTheInternetComesBackWholeThroughPtxLauncher()
        Dim Temp As String = NewFolder()
        Dim Result = Run("ptxLauncher.exe", """" & AutoCrypt("ptx") & """", Input:=Password & vbLf, Environment:=New Dictionary(Of String, String) From {{"TMPDIR", Temp}})
        Assert.True(Result.ExitCode = 0, Result.Output)
        AssertSameFiles(Source, Path.Combine(Temp, "VeldaVik"))
        Assert.Contains("explorer.exe /e," & Temp & "\VeldaVik", Result.Output)
    End Sub

    <Fact>
    Public Sub PtxWithAWrongPasswordIsRefusedAndNothingIsExtracted()
        Dim Temp As String = NewFolder()
        Dim Result = Run("ptxLauncher.exe", """" & AutoCrypt("ptx") & """", Input:="Open sesame" & vbLf, Environment:=New Dictionary(Of String, String) From {{"TMPDIR", Temp}})
        Assert.Contains("Wrong password", Result.Output)
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Temp, "VeldaVik")))
    End Sub

    <Fact>
    Public Sub ExeRunWithItsPasswordUnzipsIntoTheCurrentFolder()
        Dim Target As String = NewFolder()
        Dim Result = Run(AutoCrypt("exe"), "-password """ & Password & """", WorkingDirectory:=Target)
        Assert.True(Result.ExitCode = 0, Result.Output)
        AssertSameFiles(Source, Target)
    End Sub

    ''' <summary>
    ''' Zips Source and runs sfx.exe as EncryptFilesSfx does, into a folder named as a browser's cache is.
    ''' </summary>
    Private Function AutoCrypt(Extension As String) As String
        Dim TempPath As String = NewFolder()
        Dim TargetPath As String = Path.Combine(NewFolder(), "Temporary Internet Files")
        Directory.CreateDirectory(TargetPath)
        Dim ExeDir As String = TempPath + "\letter.zip.zip"
        ZipFile.CreateFromDirectory(Source, ExeDir)
        Dim Result As String = TargetPath + "\letter." + Extension
        Dim Made = Run("sfx.exe", "-cfg """ + BinPath + "\sfx.xml"" -password """ + Password + """" +
            " -encrypt 256 -u SFX_LICENSE_KEY -c ""This Encrypted file was sent to you by tester." + vbCrLf + "Click Decrypt to decrypt the contents.""" +
            " -t ""Person To Person Self Decrypting File"" -pc ""Extracting and Decrypting File"" -pt ""Person To Person Self Decrypting File"" -fc ""Finished Decryption"" " +
            "-ft ""Person To Person Self Decrypting File"" -pwc ""Enter Decryption Password"" -pwt ""Person To Person Self Decrypting File"" -i """ + BinPath +
            "\VeldaVik.ico"" " + "-exe """ + Result + """ """ + ExeDir + """")
        Assert.True(Made.ExitCode = 0, Made.Output)
        Return Result
    End Function

    Friend Shared Sub AssertSameFiles(Source As String, Folder As String)
        Assert.Equal({"letter.txt", "photo.jpg"}, Directory.GetFileSystemEntries(Folder).Select(Function(Entry) Path.GetFileName(Entry)).OrderBy(Function(Name) Name))
        For Each Name As String In {"letter.txt", "photo.jpg"}
            Assert.Equal(File.ReadAllBytes(Path.Combine(Source, Name)), File.ReadAllBytes(Path.Combine(Folder, Name)))
        Next
    End Sub
End Class
