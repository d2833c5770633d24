' Pairs a file path with one stream so SharpZipLib can read entry data through GetSource; each
' constructor sets FileName, then either opens that file for reading or keeps the caller's stream.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Public Class ZipFileSource
    Implements IStaticDataSource

    Sub New(ByVal FileName As String)
        Me.FileName = FileName
        ' FileShare.ReadWrite lets the file open even while other handles are reading or writing
        ' it.
        Stream = New System.IO.FileStream(Me.FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    End Sub

    Sub New(ByVal FileName As String, ByVal FileStream As System.IO.Stream)
        Me.FileName = FileName
        ' Any Stream type is accepted, and Nothing passes through.
        Stream = FileStream
    End Sub

    Sub New(ByVal Path As String, ByVal FileName As String)
        ' Path "C:\data" with "a.txt" gives "C:\data\a.txt"; a trailing backslash is not doubled.
        If Path.EndsWith("\") Then
            Me.FileName = Path & FileName
        Else
            Me.FileName = Path & "\" & FileName
        End If
        Stream = New System.IO.FileStream(Me.FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    End Sub

    Sub New(ByVal Path As String, ByVal FileName As String, ByVal FileStream As IO.Stream)
        If Path.EndsWith("\") Then
            Me.FileName = Path & FileName
        Else
            Me.FileName = Path & "\" & FileName
        End If
        Stream = FileStream
    End Sub

    Private Stream As System.IO.Stream
    Public FileName As String

    Function GetSource() As IO.Stream Implements ICSharpCode.SharpZipLib.Zip.IStaticDataSource.GetSource
        ' Every call returns the same stream object without reopening or rewinding it.
        Return Stream
    End Function

End Class
