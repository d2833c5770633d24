' Drives the Outlook Explorer and Inspector buttons for sending a public key file and for
' decrypting messages, based on what is selected. The selection-change handler checks the first
' selected item. It hides the send-key-file buttons for an empty selection or the default Calendar
' folder, and it shows the decrypt buttons only for a mail item that has a .ptp attachment. The
' send-key-file handler has the VeldaVik executable check the license and write the key file into
' PTPTempDirectory, then builds one key mail for each selected mail or contact. The MB click
' handlers delegate to the TB handlers, and COM objects are released explicitly with
' Marshal.ReleaseComObject. Option Compare Text makes the file's string = and <> comparisons
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule


    ''' <summary>
    ''' Disables itself first, so each arming of the timer sends at most one mail. Tag is read as
    ''' the EntryID of the mail to look up in the namespace, send and release.
    ''' </summary>
    Private Sub OutBoxTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutBoxTimer.Tick
        OutBoxTimer.Enabled = False
        MyTrace(TraceLevel.Info, CStr(OutBoxTimer.Tag))
        Dim MailItem As Outlook.MailItem = Nothing
        MailItem = OutLookNS.GetItemFromID(CStr(OutBoxTimer.Tag))
        MailItem.Send()
        Runtime.InteropServices.Marshal.ReleaseComObject(MailItem)
    End Sub

    Private Sub OutlookEvents_ExplorerSelectionChange(ByVal sender As Object, ByVal explorer As Object) Handles OutlookEvents.ExplorerSelectionChange
        Dim OutlookExplorer As Outlook.Explorer = CType(explorer, Outlook.Explorer)
        Dim MailItem As Outlook.MailItem
        Dim Attachment As Outlook.Attachment
        MailItem = Nothing
        Attachment = Nothing
        ' Button states are left unchanged while the add-in is disabled.
        If AddInEnabled = False Then Exit Sub
        If OutlookExplorer.CurrentFolder Is Nothing Then
            MyTrace(TraceLevel.Info, (OutlookExplorer.Caption))
        Else
            MyTrace(TraceLevel.Info, (OutlookExplorer.Caption & ",folder=" & OutlookExplorer.CurrentFolder.Name))
        End If
        Try
            ' Example: with nothing selected, or when the current folder's EntryID matches the
            ' default Calendar's, both send-key-file buttons are hidden and disabled. A Nothing
            ' current folder skips the Calendar check and falls through to the Else branch.
            If OutlookExplorer.Selection.Count = 0 OrElse (OutlookExplorer.CurrentFolder IsNot Nothing AndAlso OutlookExplorer.CurrentFolder.EntryID = OutLookNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).EntryID) Then
                ExplorerTBSendKeyFile.Visible = False
                ExplorerTBSendKeyFile.Enabled = False
                ExplorerMBSendKeyFile.Visible = False
                ExplorerMBSendKeyFile.Enabled = False
            Else
                ' The TB button is set only when the version string does not start with 14, 15 or
                ' 16. For those versions it keeps whatever state it had, and only the MB button is
                ' shown.
                If Not (OutlookApp.Version.StartsWith("14")) And Not (OutlookApp.Version.StartsWith("15")) And Not (OutlookApp.Version.StartsWith("16")) Then
                    ExplorerTBSendKeyFile.Visible = True
                    ExplorerTBSendKeyFile.Enabled = True
                End If
                ExplorerMBSendKeyFile.Visible = True
                ExplorerMBSendKeyFile.Enabled = True
            End If
            ' defaults disabled 
            ExplorerTBDecryptMessage.Enabled = False
            ' Every decrypt button is reset on each selection change, so the state from a previous
            ' selection cannot carry over. Only a .ptp attachment found below turns them back on,
            ' and ExplorerRTCDecryptMessage is never turned back on here.
            ExplorerTBDecryptMessage.Visible = False
            ExplorerMBDecryptMessage.Enabled = False
            ExplorerMBDecryptMessage.Visible = False
            InspectorRTDecryptMessage.Enabled = False
            InspectorRTDecryptMessage.Visible = False
            InspectorTBDecryptMessage.Enabled = False
            InspectorTBDecryptMessage.Visible = False
            ExplorerRTDecryptMessage.Enabled = False
            ExplorerRTDecryptMessage.Visible = False
            ExplorerRTCDecryptMessage.Enabled = False
            ExplorerRTCDecryptMessage.Visible = False
            ' By default the send-key-file controls start a new group. This is cleared further
            ' down when the decrypt buttons are shown above them.
            ExplorerTBSendKeyFile.BeginGroup = True
            ExplorerMBSendKeyFile.BeginGroup = True
            InspectorTBSendKeyFile.BeginGroup = True

            ' Outbox items get no attachment scan, so their decrypt buttons stay hidden. A Nothing
            ' current folder counts as not being the Outbox.
            If OutlookExplorer.Selection.Count <> 0 AndAlso (OutlookExplorer.CurrentFolder Is Nothing OrElse OutlookExplorer.CurrentFolder.EntryID <> OutLookNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox).EntryID) Then
                ' Only the first selected item is examined, even when several items are selected.
                Dim Obj As Object = OutlookExplorer.Selection.Item(1)
                MyTrace(TraceLevel.Info, "item class=" & [Enum].GetName(GetType(Outlook.OlObjectClass), Obj.class))
                ' The class is read late-bound. Any non-mail item releases Obj and leaves with all
                ' decrypt buttons hidden.
                If Not Obj.class = Outlook.OlObjectClass.olMail Then
                    Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
                    Exit Sub
                End If
                Try
                    ' Fetches the same first item again, typed as a MailItem. If the assignment
                    ' throws, the handler exits after releasing Obj.
                    MailItem = OutlookExplorer.Selection.Item(1)
                Catch
                    Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
                    Exit Sub
                End Try
                Try
                    ' Reading EntryID can throw. The error is traced and the handler exits with
                    ' the decrypt buttons still hidden.
                    MyTrace(TraceLevel.Info, "item id=" + Obj.EntryID)
                Catch ex As Exception
                    MyTrace(TraceLevel.Info, ex.ToString)
                    Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
                    Exit Sub
                End Try
                Dim ptpfound As Boolean = False
                Dim AttachList As Outlook.Attachments = MailItem.Attachments
                ' The Attachments collection is 1-based, and a mail with no attachments skips the
                ' loop, leaving ptpfound False.
                For Idx As Integer = 1 To AttachList.Count
                    Attachment = AttachList.Item(Idx)
                    Try
                        ' The extension match ignores case, so "key.PTP" counts. An attachment
                        ' whose FileName or extension check throws is skipped silently.
                        If Path.GetExtension(Attachment.FileName).Equals(".ptp", StringComparison.InvariantCultureIgnoreCase) Then
                            ptpfound = True
                            Exit For
                        End If
                    Catch
                    End Try
                    ' The .ptp attachment that ends the loop is released below, with the mail.
                    Runtime.InteropServices.Marshal.ReleaseComObject(Attachment)
                Next Idx
                MyTrace(TraceLevel.Info, "ptpfound=" + ptpfound.ToString)
                If ptpfound Then
                    If Not OutlookApp.Version.StartsWith("14") And Not (OutlookApp.Version.StartsWith("15")) And Not (OutlookApp.Version.StartsWith("16")) Then
                        ExplorerTBDecryptMessage.Enabled = True
                        ExplorerTBDecryptMessage.Visible = True
                    End If
                    ExplorerMBDecryptMessage.Enabled = True
                    ExplorerMBDecryptMessage.Visible = True
                    InspectorRTDecryptMessage.Enabled = True
                    InspectorRTDecryptMessage.Visible = True
                    InspectorTBDecryptMessage.Enabled = True
                    InspectorTBDecryptMessage.Visible = True
                    ExplorerRTDecryptMessage.Enabled = True
                    ExplorerRTDecryptMessage.Visible = True
                    ExplorerTBSendKeyFile.BeginGroup = False
                    ExplorerMBSendKeyFile.BeginGroup = False
                    InspectorTBSendKeyFile.BeginGroup = False
                End If
                ' Obj is handed on here, before it is released a few lines below.
                If OutlookApp.Version.StartsWith("15") Or (OutlookApp.Version.StartsWith("16")) Then ' changes in Outlook 15.0 disables registered context menus
                    ExplorerRTContextMenuDisplay(Obj)
                End If
                ' Attachment is released only when the loop broke on a match. Otherwise it still
                ' refers to the last attachment, which the loop has already released, and
                ' releasing it here would release it twice.
                Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
                Runtime.InteropServices.Marshal.ReleaseComObject(MailItem)
                If ptpfound Then Runtime.InteropServices.Marshal.ReleaseComObject(Attachment)
                Runtime.InteropServices.Marshal.ReleaseComObject(AttachList)
            End If
        Catch ex As Exception
            ' On any failure the send-key-file buttons are hidden. Errors whose message contains
            ' "Explorer has been closed" are not posted.
            ExplorerTBSendKeyFile.Visible = False
            ExplorerTBSendKeyFile.Enabled = False
            ExplorerMBSendKeyFile.Visible = False
            ExplorerMBSendKeyFile.Enabled = False
            If Not ex.Message.Contains("Explorer has been closed") Then
                PostException(ex)
            End If
        End Try
    End Sub

    Private Sub ExplorerMBDecryptMessage_Click(ByVal sender As Object) Handles ExplorerMBDecryptMessage.Click
        ' The TB handler checks AddInEnabled again, so both paths are guarded.
        If AddInEnabled = False Then Exit Sub
        MyTrace(TraceLevel.Info, "")
        ExplorerTBDecryptMessage_Click(sender)
    End Sub

    ''' <summary>
    ''' Takes the first selected item of the active Explorer, and if it is a mail, passes its
    ''' EntryID to NewMail with True. It then hides the Explorer TB, MB and RT decrypt buttons, but
    ''' the Inspector ones are left as they were. It reads Selection.Item(1) without a count check.
    ''' </summary>
    Private Sub ExplorerTBDecryptMessage_Click(ByVal sender As Object) Handles ExplorerTBDecryptMessage.Click
        ' Decrypt message in Outlook Explorer 

        Dim Explorer As Outlook.Explorer = OutlookApp.ActiveExplorer()
        Dim MailItem As Outlook.MailItem = Nothing
        Dim Obj As Object = Nothing
        If AddInEnabled = False Then Exit Sub
        If Explorer.CurrentFolder Is Nothing Then
            MyTrace(TraceLevel.Info, (Explorer.Caption))
        Else
            MyTrace(TraceLevel.Info, (Explorer.Caption & ",folder=" & Explorer.CurrentFolder.Name))
        End If
        Obj = Explorer.Selection.Item(1)
        MyTrace(TraceLevel.Info, "item class=" & [Enum].GetName(GetType(Outlook.OlObjectClass), Obj.class))
        If Not Obj.class = Outlook.OlObjectClass.olMail Then
            Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
            Exit Sub
        End If
        MailItem = CType(Explorer.Selection.Item(1), Outlook.MailItem)
        NewMail(MailItem.EntryID, True)
        ExplorerTBDecryptMessage.Enabled = False
        ExplorerTBDecryptMessage.Visible = False
        ExplorerMBDecryptMessage.Enabled = False
        ExplorerMBDecryptMessage.Visible = False
        ExplorerRTDecryptMessage.Enabled = False
        ExplorerRTDecryptMessage.Visible = False
        Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
        Runtime.InteropServices.Marshal.ReleaseComObject(MailItem)

    End Sub


    Private Sub ExplorerTBLabel_Click(ByVal sender As Object) Handles ExplorerTBLabel.Click, InspectorTBLabel.Click
        ' Startup VeldaVik
        MyTrace(TraceLevel.Info, "")
        ' Launches the VeldaVik executable with empty arguments, and the result of RunProcess is
        ' ignored.
        RunProcess(VeldaVikExePath, "", "", "", False, MessageBoxButtons.OK, DialogResult.OK, "")
    End Sub

    ''' <summary>
    ''' Sends the user's public key file to the sender of each selected mail or to each selected
    ''' contact's first email address, showing a progress form while it works.
    ''' </summary>
    Private Sub ExplorerTBSendKeyFile_Click(ByVal sender As Object) Handles ExplorerTBSendKeyFile.Click

        Dim Explorer As Outlook.Explorer = OutlookApp.ActiveExplorer()
        Dim MailItem As Outlook.MailItem = Nothing
        Dim ContactItem As Outlook.ContactItem = Nothing
        Dim KeyMailItem As Outlook.MailItem = Nothing
        Dim Attachment As Outlook.Attachment = Nothing
        Dim Recipient As Outlook.Recipient = Nothing
        Dim Obj As Object = Nothing
        Dim ItemIndex As Integer = 1
        Dim LastException As System.Exception = Nothing
        Dim KeyMailOpen As Boolean = False

        If AddInEnabled = False Then Exit Sub
        If Explorer.CurrentFolder Is Nothing Then
            MyTrace(TraceLevel.Info, (Explorer.Caption))
        Else
            MyTrace(TraceLevel.Info, (Explorer.Caption & ",folder=" & Explorer.CurrentFolder.Name))
        End If
        ' Order matters. "checklicense" must succeed first, then "keyfile-outlook" writes into
        ' PTPTempDirectory the key file that PublicKeyFilePath attaches later. If either step
        ' fails, the handler returns before any form or mail is created.
        If Not RunProcess(VeldaVikExePath, "checklicense", "", "", True, MessageBoxButtons.OKCancel, DialogResult.OK, "") Then
            MyTrace(TraceLevel.Info, "checklicense failed")
            Exit Sub
        End If
        If Not RunProcess(VeldaVikExePath, "keyfile-outlook", "", PTPTempDirectory, True, MessageBoxButtons.OK, DialogResult.OK, "") Then
            MyTrace(TraceLevel.Info, "keyfile-outlook failed")
            Exit Sub
        End If
        ProgressForm = New ProgressForm("Sending Public Key to recipient(s)...", "keyfile")
        ProgressForm.Show()
        Try
            ' Selection.Count is re-read on every pass, and DoEvents keeps the progress form
            ' responsive between items.
            While ItemIndex <= Explorer.Selection.Count
                Application.DoEvents()
                Obj = Explorer.Selection.Item(ItemIndex)
                MyTrace(TraceLevel.Info, "item class=" & [Enum].GetName(GetType(Outlook.OlObjectClass), Obj.class))
                If Obj.class = Outlook.OlObjectClass.olMail Then
                    ' Mail Item
                    MailItem = CType(Obj, Outlook.MailItem)
                    KeyMailItem = OutlookApp.CreateItem(Outlook.OlItemType.olMailItem)
                    MyTrace(TraceLevel.Info, "recipient name=" & MailItem.SenderName & ";email=" & CObj(MailItem).senderemailaddress)
                    ' The sender address is read late-bound through CObj, so the key mail goes
                    ' back to whoever sent the selected mail.
                    KeyMailItem.To = CObj(MailItem).senderemailaddress
                    SetKeyFileMessageBody(KeyMailItem)
                    ' Attaches the public key, then embeds ptp32.png from the add-in assembly's
                    ' folder at position 0 under the display name PTP32.png. The png attachment
                    ' also gets a MAPI property, set through PropertyAccessor, with the value
                    ' "ptp32.png".
                    KeyMailItem.Attachments.Add(PublicKeyFilePath(PTPTempDirectory))
                    Attachment = KeyMailItem.Attachments.Add(Path.GetDirectoryName(MyAssembly.Location) + "\ptp32.png", Outlook.OlAttachmentType.olEmbeddeditem, 0, "PTP32.png")
                    CObj(Attachment).propertyaccessor.Setproperty("http://schemas.microsoft.com/mapi/proptag/0x3712001E", "ptp32.png")
                    Runtime.InteropServices.Marshal.ReleaseComObject(Attachment)
                    ' For versions starting 12, 14, 15 or 16, the selected mail's SendUsingAccount
                    ' is copied onto the key mail through late-bound InvokeMember. If the get
                    ' fails, the account stays Nothing and the set is skipped, and failures of
                    ' either step are only traced.
                    If OutlookApp.Version.StartsWith("12") Or OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                        ' vista outlook 2007 templates have multiple accounts
                        Dim SmtpPropertyAccount As Object = Nothing
                        Try
                            SmtpPropertyAccount = MailItem.GetType.InvokeMember("SendUsingAccount", System.Reflection.BindingFlags.GetProperty, Nothing, MailItem, Nothing)
                            MyTrace(TraceLevel.Info, "  sourceaccount=" & SmtpPropertyAccount.DisplayName & "/" & SmtpPropertyAccount.username & "/" & SmtpPropertyAccount.smtpaddress)
                        Catch invokeGexcept As Exception
                            MyTrace(TraceLevel.Info, "  get invoke exception=" & invokeGexcept.ToString)
                        End Try
                        If Not SmtpPropertyAccount Is Nothing Then
                            Try
                                ' need to set again to sync to this mail item in case user changes mailbox name before sending template instance
                                SmtpPropertyAccount = KeyMailItem.GetType.InvokeMember("SendUsingAccount", System.Reflection.BindingFlags.SetProperty, Nothing, KeyMailItem, New Object() {SmtpPropertyAccount})
                            Catch invokeSexcept As Exception
                                MyTrace(TraceLevel.Info, "  set invoke exception=" & invokeSexcept.ToString)
                            End Try
                        End If
                    End If
                    Try
                        ' When SendKeyFileDefault is True the mail is sent at once, and when it is
                        ' False it is opened for the user to review. An AccessViolationException
                        ' is only traced, other errors are posted, and KeyMailItem is released in
                        ' every case.
                        If SendKeyFileDefault Then
                            KeyMailItem.Send()
                        Else
                            KeyMailItem.Display()
                        End If
                    Catch ex2 As System.AccessViolationException
                        MyTrace(TraceLevel.Info, ex2.ToString)
                    Catch ex2 As System.Exception
                        PostException(ex2)
                    Finally
                        Runtime.InteropServices.Marshal.ReleaseComObject(KeyMailItem)
                    End Try
                End If
                ' A separate If rather than Else, but an item's class cannot match both branches,
                ' so at most one key mail is made per item.
                If Obj.class = Outlook.OlObjectClass.olContact Then
                    ' Contact Item
                    ContactItem = CType(Obj, Outlook.ContactItem)
                    ' A contact without an email address ends the whole loop, so later selected
                    ' items are not processed. ProgressForm is set to Nothing here, so the Close
                    ' after the loop is skipped.
                    If ContactItem.Email1Address Is Nothing OrElse ContactItem.Email1Address.Length = 0 Then
                        ProgressForm.Close()
                        ProgressForm = Nothing
                        MsgBox("Outlook Contact has no email address.", MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
                        Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
                        Exit While
                    Else
                        KeyMailItem = OutlookApp.CreateItem(Outlook.OlItemType.olMailItem)
                        ' KeyMailOpen stays True until the Finally below releases the mail. If
                        ' something throws in between, the release after the loop still frees it.
                        KeyMailOpen = True
                        MyTrace(TraceLevel.Info, "contact=" & ContactItem.Email1DisplayName & ";" & ContactItem.Email1Address)
                        KeyMailItem.To = ContactItem.Email1Address
                        ' Adds the address as an explicit recipient and copies the contact's
                        ' Email1AddressType onto its AddressEntry. The recipient is then released
                        ' and set to Nothing, so the Catch below cannot release it a second time.
                        Recipient = KeyMailItem.Recipients.Add(ContactItem.Email1Address)
                        Recipient.AddressEntry.Type = ContactItem.Email1AddressType
                        Runtime.InteropServices.Marshal.ReleaseComObject(Recipient)
                        Recipient = Nothing
                        SetKeyFileMessageBody(KeyMailItem)
                        KeyMailItem.Attachments.Add(PublicKeyFilePath(PTPTempDirectory))
                        Attachment = KeyMailItem.Attachments.Add(Path.GetDirectoryName(MyAssembly.Location) + "\ptp32.png", Outlook.OlAttachmentType.olEmbeddeditem, 0, "PTP32.png")
                        CObj(Attachment).propertyaccessor.Setproperty("http://schemas.microsoft.com/mapi/proptag/0x3712001E", "ptp32.png")
                        Runtime.InteropServices.Marshal.ReleaseComObject(Attachment)
                        Try
                            If SendKeyFileDefault Then
                                KeyMailItem.Send()
                            Else
                                KeyMailItem.Display()
                            End If
                        Catch ex2 As System.AccessViolationException
                            MyTrace(TraceLevel.Info, ex2.ToString)
                        Catch ex2 As System.Exception
                            PostException(ex2)
                        Finally
                            Runtime.InteropServices.Marshal.ReleaseComObject(KeyMailItem)
                            KeyMailOpen = False
                        End Try
                    End If
                End If
                ' Obj is set to Nothing after release, so the outer Catch releases only an item
                ' that failed partway.
                Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
                Obj = Nothing
                ItemIndex += 1
            End While
        Catch ex As System.Exception
            ' Any exception stops the loop, and the items after it are skipped. The error is kept
            ' so it can be shown after the progress form closes.
            LastException = ex
            MyTrace(TraceLevel.Error, ex.ToString)
            If Not Recipient Is Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(Recipient)
            If Not Obj Is Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
        End Try
        If Not ProgressForm Is Nothing Then ProgressForm.Close()
        ProgressForm = Nothing
        If Not LastException Is Nothing Then
            ' String.Contains is ordinal and case-sensitive, unaffected by Option Compare Text. On
            ' a match, the key mail's To line is appended to the message.
            If LastException.Message.Contains("recipient") Then
                MsgBox(LastException.Message & vbCrLf & KeyMailItem.To, MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
            Else
                MsgBox(LastException.Message, MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
            End If
        End If
        If KeyMailOpen Then Runtime.InteropServices.Marshal.ReleaseComObject(KeyMailItem)

    End Sub

    Private Sub ExplorerMBSendKeyFile_Click(ByVal sender As Object) Handles ExplorerMBSendKeyFile.Click
        ' Guarded by AddInEnabled, then reuses the TB handler, which runs the same license and
        ' key-file steps.
        If AddInEnabled = False Then Exit Sub
        MyTrace(TraceLevel.Info, "")
        ExplorerTBSendKeyFile_Click(sender)


    End Sub


End Class
