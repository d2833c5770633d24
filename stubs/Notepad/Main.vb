' STAND-IN for Notepad (Notepad.exe), the host's text editor, not part of the product.
' The client's file list opens a file in it with Process.Start("Notepad.exe", """<folder>\<file>""").
' This console program only says which file it was asked to open and whether it is there; it
' shows no window.
Module Main

    Sub Main(Arguments() As String)
        Dim FileName As String = String.Join(" ", Arguments)

        Console.WriteLine("Notepad.exe " & FileName & If(IO.File.Exists(FileName), "", " (not found)"))
    End Sub

End Module
