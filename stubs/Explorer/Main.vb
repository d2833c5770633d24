' STAND-IN for Windows Explorer (explorer.exe), the host program, not part of the product.
' 001_ptxLauncher opens the folder it extracted into with Shell("explorer.exe /e,""<folder>""").
' This console program only says which folder it was asked to open; it shows no window.
Module Main

    Sub Main(Arguments() As String)
        Console.WriteLine("explorer.exe " & String.Join(" ", Arguments))
    End Sub

End Module
