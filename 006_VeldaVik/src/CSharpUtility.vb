Option Compare Text

Namespace CSharpUtility

    ''' <summary>
    ''' Text kept with a file under a stream name (the source path of a file unzipped from a
    ''' container). The file systems here have no alternate data streams, so each stream is a file
    ''' of a hidden folder beside the file, named after the stream: ".&lt;stream name&gt;/&lt;file name&gt;";
    ''' listing the folder's files shows only the files themselves, as with streams.
    ''' </summary>
    Public Class ADSFile

        Private Shared Function StreamFile(ByVal FilePath As String, ByVal StreamName As String) As String
            Return IO.Path.GetDirectoryName(FilePath) & "\." & StreamName & "\" & IO.Path.GetFileName(FilePath)
        End Function

        Public Shared Sub Write(ByVal Text As String, ByVal FilePath As String, ByVal StreamName As String)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(StreamFile(FilePath, StreamName)))
            IO.File.WriteAllText(StreamFile(FilePath, StreamName), Text)
        End Sub

        ''' <summary>
        ''' The stream's text, "" when the file has none.
        ''' </summary>
        Public Shared Function Read(ByVal FilePath As String, ByVal StreamName As String) As String
            If Not IO.File.Exists(StreamFile(FilePath, StreamName)) Then Return ""
            Return IO.File.ReadAllText(StreamFile(FilePath, StreamName))
        End Function

    End Class

    ''' <summary>
    ''' The sort mark in a list view's column headers: the list's "sort" image moves from the old
    ''' sort column to the new one.
    ''' </summary>
    Public Class SortIcon

        Public Shared Sub SetSortIcon(ByVal List As ListView, ByVal OldColumn As Integer, ByVal NewColumn As Integer)
            If OldColumn >= 0 AndAlso OldColumn < List.Columns.Count Then List.Columns(OldColumn).ImageKey = Nothing
            If NewColumn >= 0 AndAlso NewColumn < List.Columns.Count Then List.Columns(NewColumn).ImageKey = "sort"
        End Sub

    End Class

End Namespace

''' <summary>
''' The version of the operating system the client runs on.
''' </summary>
Public Class OSVersionInfo
    Public Shared ReadOnly MajorVersion As Integer = Environment.OSVersion.Version.Major
    Public Shared ReadOnly MinorVersion As Integer = Environment.OSVersion.Version.Minor
End Class
