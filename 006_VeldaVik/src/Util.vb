Option Compare Text

''' <summary>
''' Helpers shared by the client and its Outlook add-in: one source compiled into each part's root
''' namespace (VeldaVik, DalveLix). It reads MyAssembly (the part's own assembly) and TraceFlag (its
''' TraceSwitch on the TraceLevel scale: 0 Off, 1 Error, 2 Warning, 3 Info, 4 Verbose), which each
''' part declares itself. Trace and exception files lie beside the assembly: &lt;file&gt;.tra and
''' &lt;file&gt;.exc, with the three before them kept as .save1 to .save3.
''' </summary>
Partial Module Util

    Private Const TraceListenerName As String = "MyTrace"

#Region " Tracing and logging "

    ''' <summary>
    ''' Writes the calling method's name and Message to the trace when Level is within TraceFlag.
    ''' </summary>
    Public Sub MyTrace(ByVal Level As Integer, Optional ByVal Message As String = "")
        If Level > CInt(TraceFlag.Level) Then Exit Sub
        Dim Caller As Reflection.MethodBase = New StackFrame(1).GetMethod
        Dim CallerName As String = ""

        If Caller IsNot Nothing AndAlso Caller.DeclaringType IsNot Nothing Then CallerName = Caller.DeclaringType.Name & "." & Caller.Name
        Trace.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " [" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] " & Level.ToString & " " & CallerName & ": " & Message)
    End Sub

    ''' <summary>
    ''' Starts a new trace file, keeping the last three.
    ''' </summary>
    Public Sub OpenTrace()
        Dim TraceFile As String = MyAssembly.Location & ".tra"

        If Trace.Listeners(TraceListenerName) IsNot Nothing Then
            Trace.Listeners(TraceListenerName).Close()
            Trace.Listeners.Remove(TraceListenerName)
        End If
        SaveOldCopies(TraceFile)
        Try
            Trace.Listeners.Add(New TextWriterTraceListener(TraceFile, TraceListenerName))
            Trace.AutoFlush = True
        Catch ex As Exception
            ' A folder the user cannot write to leaves tracing off.
        End Try
        MyTrace(TraceLevel.Info, AssemblyTitle(True) & " v" & AssemblyInfoVersion() & " " & Environment.OSVersion.ToString)
    End Sub

    ''' <summary>
    ''' Writes the exception to a new exception file, keeping the last three, and to the trace.
    ''' </summary>
    Public Sub SaveException(ByVal Ex As Exception)
        Dim ExceptionFile As String = MyAssembly.Location & ".exc"

        MyTrace(TraceLevel.Error, Ex.ToString)
        SaveOldCopies(ExceptionFile)
        Try
            IO.File.WriteAllText(ExceptionFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & AssemblyTitle(True) & " v" & AssemblyInfoVersion() & vbCrLf & Ex.ToString & vbCrLf)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Moves FileName to FileName.save1, .save1 to .save2 and .save2 to .save3.
    ''' </summary>
    Private Sub SaveOldCopies(ByVal FileName As String)
        Try
            For Index As Integer = 3 To 1 Step -1
                Dim Source As String = If(Index = 1, FileName, FileName & ".save" & (Index - 1).ToString)

                If IO.File.Exists(Source) Then
                    IO.File.Delete(FileName & ".save" & Index.ToString)
                    IO.File.Move(Source, FileName & ".save" & Index.ToString)
                End If
            Next
        Catch
            ' Another running copy may hold the file; it is then written over or appended to.
        End Try
    End Sub

    ''' <summary>
    ''' Writes an entry to the system event log; an empty Source stands for the product. Returns
    ''' False when the log cannot be written.
    ''' </summary>
    Public Function WriteToEventLog(ByVal Entry As String, ByVal EventType As EventLogEntryType, ByVal Source As String, ByVal LogName As String) As Boolean
        If Source.Length = 0 Then Source = AssemblyProduct()
        MyTrace(TraceLevel.Info, EventType.ToString & ": " & Entry)
        Try
            If Not EventLog.SourceExists(Source) Then EventLog.CreateEventSource(Source, LogName)
            Using Log As New EventLog(LogName)
                Log.Source = Source
                Log.WriteEntry(Entry, EventType)
            End Using
            Return True
        Catch ex As Exception
            MyTrace(TraceLevel.Warning, ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region " Assembly information "

    Private Function AssemblyAttribute(Of T As Attribute)() As T
        Return CType(Attribute.GetCustomAttribute(MyAssembly, GetType(T)), T)
    End Function

    ''' <summary>
    ''' The title; RemoveTradeMark drops a trade mark sign, as captions and messages show it.
    ''' </summary>
    Public Function AssemblyTitle(Optional ByVal RemoveTradeMark As Boolean = False) As String
        Dim Title As String = AssemblyAttribute(Of Reflection.AssemblyTitleAttribute)().Title

        If RemoveTradeMark Then Title = Title.Replace("™", "").Replace("®", "").Replace("(TM)", "").Trim
        Return Title
    End Function

    Public Function AssemblyProduct() As String
        Return AssemblyAttribute(Of Reflection.AssemblyProductAttribute)().Product
    End Function

    Public Function AssemblyCompany() As String
        Return AssemblyAttribute(Of Reflection.AssemblyCompanyAttribute)().Company
    End Function

    ''' <summary>
    ''' The copyright; PlainText spells "©" as "(c)" for the console.
    ''' </summary>
    Public Function AssemblyCopyRight(Optional ByVal PlainText As Boolean = False) As String
        Dim CopyRight As String = AssemblyAttribute(Of Reflection.AssemblyCopyrightAttribute)().Copyright

        If PlainText Then CopyRight = CopyRight.Replace("©", "(c)")
        Return CopyRight
    End Function

    Public Function AssemblyInfoVersion() As String
        Return AssemblyAttribute(Of Reflection.AssemblyInformationalVersionAttribute)().InformationalVersion
    End Function

    Public Function AssemblyVersion() As String
        Return MyAssembly.GetName.Version.ToString
    End Function

#End Region

#Region " Strings and files "

    ''' <summary>
    ''' Nothing as "", for values that may be missing.
    ''' </summary>
    Public Function NullString(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value
    End Function

    ''' <summary>
    ''' Plain text for the RTF of MessageForm, whose callers mark words bold with \b: backslashes and
    ''' braces are escaped, so a path or a brace shows as it is.
    ''' </summary>
    Public Function RtfText(ByVal Text As String) As String
        Return Text.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}")
    End Function

    ''' <summary>
    ''' Deletes the files in DirectoryPath and, with Recurse, its subfolders; the folder stays.
    ''' Files in use are left.
    ''' </summary>
    Public Sub ClearDirectory(ByVal DirectoryPath As String, Optional ByVal Recurse As Boolean = True)
        MyTrace(TraceLevel.Info, DirectoryPath)
        If Not IO.Directory.Exists(DirectoryPath) Then Exit Sub
        For Each FileName As String In IO.Directory.GetFiles(DirectoryPath)
            Try
                IO.File.SetAttributes(FileName, IO.FileAttributes.Normal)
                IO.File.Delete(FileName)
            Catch ex As Exception
                MyTrace(TraceLevel.Warning, ex.Message)
            End Try
        Next
        If Recurse Then
            For Each SubDirectory As String In IO.Directory.GetDirectories(DirectoryPath)
                Try
                    IO.Directory.Delete(SubDirectory, True)
                Catch ex As Exception
                    MyTrace(TraceLevel.Warning, ex.Message)
                End Try
            Next
        End If
    End Sub

#End Region

End Module
