' Reads a text manifest line by line, splitting each line on colons and slashes, and keeps the
' sender, up to five file names and a creation timestamp built from separate Date and Time lines.
' The constructor parses at once, so a new instance is filled or construction throws. Option
' Compare Text makes the Select Case keys match regardless of letter case.
Option Compare Text

Public Class PTPManifest

    Public SourceFile As String
    Public TimeCreated As Date
    Public Sender As String
    Public FileName1 As String
    Public FileName2 As String
    Public FileName3 As String
    Public FileName4 As String
    Public FileName5 As String

    Public Sub New(ByVal PTPFileName)
        ParseManifest(PTPFileName)
    End Sub


    '****************************************************************
    Public Sub ParseManifest(ByVal PTPFileName As String)
        Dim Rec As String
        Dim FPart As String = ""
        Dim TPart As String = ""
        Dim F() As String
        Dim Key As String
        Dim SplitChrs(1) As Char
        Dim SR As IO.StreamReader
        SplitChrs(0) = ":"
        SplitChrs(1) = "/"
        MyTrace(TraceLevel.Info, PTPFileName)

        SR = My.Computer.FileSystem.OpenTextFileReader(PTPFileName)
        Try

            Do
                Rec = SR.ReadLine
                F = Rec.Split(SplitChrs)
                Key = F(0)
                Select Case Key
                    Case "Date"
                        ' Swaps the first two date parts, so "Date:12/05/2009" becomes
                        ' "05/12/2009" before parsing.
                        FPart = F(2).Trim & "/" & F(1) & "/" & F(3)
                    Case "Time"
                        ' For "Time:14:30:05" the splits give "14", "30" and "05", rejoined as
                        ' "14:30:05".
                        TPart = F(1).Trim & ":" & F(2) & ":" & F(3)
                    Case "Sender"
                        Me.Sender = F(1).Trim
                    Case "File 1 Name"
                        Me.FileName1 = F(1).Trim
                    Case "File 2 Name"
                        Me.FileName2 = F(1).Trim
                    Case "File 3 Name"
                        Me.FileName3 = F(1).Trim
                    Case "File 4 Name"
                        Me.FileName4 = F(1).Trim
                    Case "File 5 Name"
                        Me.FileName5 = F(1).Trim
                End Select

            Loop While Not (Rec.StartsWith("Signature") Or Rec.StartsWith("Secure"))

        Finally
            ' Runs even when a line has fewer fields than its key needs and indexing F throws.
            SR.Close()
        End Try
        ' Date.Parse uses the current culture, so the reordered day and month must suit it.
        Me.TimeCreated = Date.Parse(FPart & " " & TPart)
        Me.SourceFile = PTPFileName

    End Sub

End Class
