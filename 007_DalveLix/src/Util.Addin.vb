Imports System.Text.RegularExpressions

''' <summary>
''' The add-in's own part of Util. The part shared with the client is 006_VeldaVik/src/Util.vb; the
''' client declares MyAssembly and TraceFlag in its Main module instead.
''' </summary>
Partial Module Util

    Public MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
    Public TraceFlag As New TraceSwitch("TraceLevel", "", 0)

    ''' <summary>
    ''' Reads a property by name, late-bound; Nothing when the object has no such property (an
    ''' Outlook without accounts has no SendUsingAccount).
    ''' </summary>
    Public Function GetObjectProperty(ByVal Obj As Object, ByVal PropertyName As String) As Object
        Try
            Return CallByName(Obj, PropertyName, CallType.Get)
        Catch ex As MissingMemberException
            MyTrace(TraceLevel.Info, ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Drops the quotes Outlook puts around unresolved names and addresses ('a@b.com', "Name").
    ''' </summary>
    Public Function StripQuotes(ByVal Text As String) As String
        Return NullString(Text).Trim(""""c, "'"c)
    End Function

    ''' <summary>
    ''' The folder path of an item's parent, or "" when the parent is not a folder.
    ''' </summary>
    Public Function ParentPath(ByVal Parent As Object) As String
        If TypeOf Parent Is Outlook.MAPIFolder Then Return Parent.FolderPath
        Return ""
    End Function

    ''' <summary>
    ''' Cuts the "@..." part off every content id in the HTML, so an inline image is referenced by
    ''' its attachment's file name ("cid:image001.png"), as the add-in's own ptp32.png is.
    ''' </summary>
    Public Function FixCID(ByVal Html As String) As String
        Return Regex.Replace(NullString(Html), "(cid:[^@""'\s>]+)@[^""'\s>]*", "$1", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Attaches a SentItemsEvents to the folder that sent mails are saved to, once per folder, so
    ''' the originals kept there are attached to their sent copies (SentItemsEvents.ProcessItemAdd).
    ''' </summary>
    Public Sub RegisterSentItemsFolderEvents(ByVal SentItemsFolder As Outlook.MAPIFolder, ByVal ADXModule As AddinModule)
        If ADXModule.SentItemsEventsList.Contains(SentItemsFolder.EntryID) Then Return
        Dim SentItemsEvt As New SentItemsEvents(ADXModule)
        SentItemsEvt.ConnectTo(SentItemsFolder)
        ADXModule.SentItemsEventsList.Add(SentItemsEvt, SentItemsFolder.EntryID)
        MyTrace(TraceLevel.Info, "sentitems folder=" & SentItemsFolder.Name)
    End Sub

End Module
