' STAND-IN for sfx.exe, the third-party self-extractor builder, not part of the product. The client
' (006 MainForm.EncryptFilesSfx) zips the files and runs, from its own folder:
'   sfx.exe -cfg <folder>\sfx.xml -password <password> -encrypt 256 -u <licence key> -c <text> -t <title>
'           -pc <text> -pt <title> -fc <text> -ft <title> -pwc <text> -pwt <title> -i <folder>\VeldaVik.ico
'           [-run <file> -AutoExit] -exe <output .exe or .ptx> <zip>
' This program writes <output> as a copy of itself with the zip appended, encrypted with AES-256 under
' a key drawn from the password (PBKDF2) and checked by an HMAC-SHA256, so that a wrong password is
' found before anything is written. Started with that data inside, it is the self-extractor:
'   <output> [-unzipDir <folder>] [-password <password>]
' Without -password it reads the password as a line from standard input when that is redirected, else
' asks for it in a small window (titled -pwt, with the -pwc text). It unzips into the -unzipDir folder,
' or the current folder, and opens the -run file there. A wrong password is refused with exit code 1
' and nothing extracted. The other texts, the icon, the licence key and -AutoExit (this program never
' waits at the end) are taken and not used, and sfx.xml is not read.
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Security.Cryptography

Module Main
    Private ReadOnly Magic As Byte() = Text.Encoding.ASCII.GetBytes("SFXDATA1")
    Private ReadOnly Options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Asked As Boolean

    Function Main(Arguments() As String) As Integer
        Dim ZipFile As String = Nothing
        Dim Index As Integer = 0
        Do While Index < Arguments.Length
            If Not Arguments(Index).StartsWith("-") Then
                ZipFile = Arguments(Index)
            ElseIf Not Arguments(Index).Equals("-AutoExit", StringComparison.OrdinalIgnoreCase) AndAlso Index + 1 < Arguments.Length Then
                Options(Arguments(Index)) = Arguments(Index + 1)
                Index += 1
            End If
            Index += 1
        Loop
        Try
            Dim Program As Byte() = File.ReadAllBytes(Assembly.GetEntryAssembly.Location)
            Dim Length As Integer = Program.Length
            If Length > 16 AndAlso Program.Skip(Length - 8).SequenceEqual(Magic) Then
                Dim Start As Integer = CInt(BitConverter.ToInt64(Program, Length - 16))
                Return Extract(New BinaryReader(New MemoryStream(Program, Start, Length - Start)))
            End If
            Return Build(Program, ZipFile)
        Catch ex As Exception
            Return Fail(ex.Message)
        End Try
    End Function

    Private Function Build(Program As Byte(), ZipFile As String) As Integer
        If ZipFile Is Nothing OrElse Value("-exe") Is Nothing OrElse Value("-password") Is Nothing Then
            Console.Error.WriteLine("usage: sfx -password <password> [-run <file>] [-pwt <title> -pwc <text>] -exe <output> <zip>")
            Return 2
        End If
        Dim Salt(15) As Byte
        Using Random As RandomNumberGenerator = RandomNumberGenerator.Create()
            Random.GetBytes(Salt)
        End Using
        Dim Keys As Byte() = DeriveKeys(Value("-password"), Salt)
        Dim Plain As Byte() = File.ReadAllBytes(ZipFile)
        Using Cipher As Aes = Aes.Create(), Output As New BinaryWriter(File.Create(Value("-exe")))
            Cipher.Key = Keys.Take(32).ToArray
            Dim Encrypted As Byte() = Cipher.CreateEncryptor.TransformFinalBlock(Plain, 0, Plain.Length)
            Output.Write(Program)
            Output.Write(If(Value("-run"), ""))
            Output.Write(If(Value("-pwt"), "sfx"))
            Output.Write(If(Value("-pwc"), "Password"))
            Output.Write(Salt)
            Output.Write(Cipher.IV)
            Output.Write(Check(Keys, Cipher.IV, Encrypted))
            Output.Write(Encrypted.Length)
            Output.Write(Encrypted)
            Output.Write(CLng(Program.Length))
            Output.Write(Magic)
        End Using
        Return 0
    End Function

    Private Function Extract(Data As BinaryReader) As Integer
        Dim RunFile As String = Data.ReadString()
        Dim Title As String = Data.ReadString()
        Dim Caption As String = Data.ReadString()
        Dim Salt As Byte() = Data.ReadBytes(16)
        Dim IV As Byte() = Data.ReadBytes(16)
        Dim Expected As Byte() = Data.ReadBytes(32)
        Dim Encrypted As Byte() = Data.ReadBytes(Data.ReadInt32())
        Dim Password As String = Value("-password")
        If Password Is Nothing AndAlso Console.IsInputRedirected Then Password = Console.In.ReadLine()
        If Password Is Nothing Then
            Password = AskPassword(Title, Caption)
            If Password Is Nothing Then Return Fail("Cancelled: nothing was extracted.")
            Asked = True
        End If
        Dim Keys As Byte() = DeriveKeys(Password, Salt)
        If Not Check(Keys, IV, Encrypted).SequenceEqual(Expected) Then Return Fail("Wrong password: nothing was extracted.")
        Dim Plain As Byte()
        Using Cipher As Aes = Aes.Create()
            Cipher.Key = Keys.Take(32).ToArray
            Cipher.IV = IV
            Plain = Cipher.CreateDecryptor.TransformFinalBlock(Encrypted, 0, Encrypted.Length)
        End Using
        Dim Folder As String = If(Value("-unzipDir"), Environment.CurrentDirectory)
        Using Archive As New ZipArchive(New MemoryStream(Plain))
            For Each Entry As ZipArchiveEntry In Archive.Entries
                Dim Target As String = Path.Combine(Folder, Entry.FullName)
                Directory.CreateDirectory(Path.GetDirectoryName(Target))
                If Entry.Name.Length > 0 Then Entry.ExtractToFile(Target, True)
            Next
            Console.WriteLine("Extracted " & Archive.Entries.Count & " file(s) into " & Folder)
        End Using
        If RunFile.Length > 0 Then Process.Start(New ProcessStartInfo(Path.Combine(Folder, RunFile)) With {.UseShellExecute = True, .WorkingDirectory = Folder})
        Return 0
    End Function

    ''' <summary>First 32 bytes: the AES-256 key; last 32: the HMAC key.</summary>
    Private Function DeriveKeys(Password As String, Salt As Byte()) As Byte()
        Using Derive As New Rfc2898DeriveBytes(Password, Salt, 100000, HashAlgorithmName.SHA256)
            Return Derive.GetBytes(64)
        End Using
    End Function

    Private Function Check(Keys As Byte(), IV As Byte(), Encrypted As Byte()) As Byte()
        Using Hmac As New HMACSHA256(Keys.Skip(32).ToArray)
            Return Hmac.ComputeHash(IV.Concat(Encrypted).ToArray)
        End Using
    End Function

    Private Function AskPassword(Title As String, Caption As String) As String
        Using Prompt As New Form With {.Text = Title, .ClientSize = New Size(340, 96), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                       .StartPosition = FormStartPosition.CenterScreen, .MaximizeBox = False, .MinimizeBox = False}
            Dim PasswordBox As New TextBox With {.Location = New Point(10, 32), .Width = 320, .UseSystemPasswordChar = True}
            Dim OKButton As New Button With {.Text = "OK", .Location = New Point(174, 62), .DialogResult = DialogResult.OK}
            Dim CancelButton As New Button With {.Text = "Cancel", .Location = New Point(255, 62), .DialogResult = DialogResult.Cancel}
            Prompt.Controls.AddRange({New Label With {.Text = Caption, .Location = New Point(10, 10), .AutoSize = True}, PasswordBox, OKButton, CancelButton})
            Prompt.AcceptButton = OKButton
            Prompt.CancelButton = CancelButton
            Return If(Prompt.ShowDialog() = DialogResult.OK, PasswordBox.Text, Nothing)
        End Using
    End Function

    Private Function Value(Name As String) As String
        Dim Found As String = Nothing
        Options.TryGetValue(Name, Found)
        Return Found
    End Function

    Private Function Fail(Message As String) As Integer
        Console.Error.WriteLine(Message)
        If Asked Then MessageBox.Show(Message, "sfx", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return 1
    End Function

End Module
