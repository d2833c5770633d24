Option Compare Text
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Handles Outlook's ItemSend event and rewrites the outgoing mail in place before it leaves.
    ''' The choice to encrypt comes from the pressed state of the add-in's controls and from
    ''' properties on the matching contact. The external tool at VeldaVikExePath is then run for the
    ''' license check, contact setup and encryption of each file. The body and attachments are
    ''' swapped for encrypted files. Setting e.Cancel stops the send. Each early Return leaves the
    ''' message as it was, so it goes out unencrypted.
    ''' </summary>
    Private Sub OutlookEvents_ItemSend(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXOlItemSendEventArgs) Handles OutlookEvents.ItemSend

        ' With the add-in switched off, the handler returns before any tracing, so the send leaves
        ' no trace lines.
        If Not AddInEnabled Then
            Return
        End If

        ' All flags start False. encryptfailed makes every later attachment pass through
        ' unencrypted. sfxContentChanged makes sure the body is switched to the self-decrypting
        ' text only once.
        Dim contentsattached, encryptatt, encryptcontents, encryptfailed, encryptimages, encryptsfx, sfxContentChanged, ptphtmlbodychanged, ptpbodychanged As Boolean
        Dim filelist As Collection
        Dim cmdarg As String
        Dim de As Outlook.ContactItem
        Dim mailcopy As Outlook.MailItem = Nothing
        Dim mtx As Outlook.MailItem = Nothing
        Dim sto As Outlook.MailItem = Nothing
        Dim att As AddinAttachment
        Dim current As Outlook.Attachment = Nothing
        Dim newAtt As Outlook.Attachment = Nothing
        Dim cbody, chtmlbody As String
        ' fni is filled by FindContact and appended to every contact property name looked up
        ' below. For example, if it came back as "2", the names checked would be "ptp contact2",
        ' "ptp encrypt contents2" and so on.
        Dim fno, fni, fnp, fntp, fnsi As String
        Dim i As Integer
        Dim r As Outlook.Recipient = Nothing
        Dim authtext As String = ""
        Dim response As DialogResult
        Dim cup As Outlook.UserProperty = Nothing
        Dim strp As String

        strp = ""
        fno = ""
        cmdarg = ""
        ' filelist is created before the Try so the Catch can test its Count. A nonzero count
        ' means attachments were already saved and may have been removed, so the send is cancelled
        ' there.
        filelist = New Collection
        de = Nothing
        fni = Nothing

        Try
            MyTrace(TraceLevel.Info, "Start----------------------------------------------------------------")
            MyTrace(TraceLevel.Info, "class  =" & [Enum].GetName(GetType(Outlook.OlObjectClass), e.Item.Class))
            ' Only mail items are processed. Meeting requests, tasks and other item classes are
            ' sent untouched.
            If Not e.Item.Class = Outlook.OlObjectClass.olMail Then
                Return
            End If
            mailcopy = e.Item
            MyTrace(TraceLevel.Info, "from   =" + CObj(mailcopy).SenderEmailAddress + " (" + mailcopy.SenderName + ")")
            MyTrace(TraceLevel.Info, "to     =" & mailcopy.To)
            MyTrace(TraceLevel.Info, "subj   =" & mailcopy.Subject)
            MyTrace(TraceLevel.Info, "format =" & [Enum].GetName(GetType(Outlook.OlEditorType), CObj(mailcopy).BodyFormat) & ";att=" & mailcopy.Attachments.Count.ToString)
            MyTrace(TraceLevel.Info, "created=" & mailcopy.CreationTime & ";sent=" & mailcopy.SentOn & ";recd=" & mailcopy.ReceivedTime)
            MyTrace(TraceLevel.Info, " folder=" & ParentPath(mailcopy.Parent))
            MyTrace(TraceLevel.Info, "user properties(" & mailcopy.UserProperties.Count.ToString & ")")
            For i = 1 To mailcopy.UserProperties.Count
                cup = mailcopy.UserProperties.Item(i)
                MyTrace(TraceLevel.Info, cup.Name & "=" & cup.Value.ToString)
            Next
            MyTrace(TraceLevel.Info, "recipients(" & mailcopy.Recipients.Count.ToString & ")")
            For i = 1 To mailcopy.Recipients.Count
                r = mailcopy.Recipients.Item(i)
                MyTrace(TraceLevel.Info, "name=" & NullString(r.Name) & _
                           ";addr=" & NullString(r.Address) & _
                        ";type=" & [Enum].GetName(GetType(Outlook.OlMailRecipientType), r.Type))
            Next
            ' The first recipient supplies the default identity. authtext becomes the address, a
            ' vertical bar, then the display name, with quotes stripped from both. A contact's
            ' "ptp contact" property can replace it below.
            r = mailcopy.Recipients.Item(1)
            authtext = StripQuotes(r.Address) & "|" & StripQuotes(r.Name)

            ' Version strings starting 12, 14, 15 or 16 read the ribbon toggles; other versions
            ' read the toolbar and menu buttons. A pressed control in either the inspector or the
            ' response pane sets the flag. Flags are only ever set True here and in the contact
            ' loop, never cleared.
            If (OutlookApp.Version.StartsWith("12") Or OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16")) Then
                If InspectorRTEncryptContents.Pressed() Or ResponseRTEncryptContents.Pressed() Then encryptcontents = True
                If InspectorRTEncryptAttachments.Pressed() Or ResponseRTEncryptAttachments.Pressed() Then encryptatt = True
                If InspectorRTEncryptImages.Pressed() Or ResponseRTEncryptImages.Pressed() Then encryptimages = True
            Else
                If InspectorTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonDown Or InspectorMBEncryptContents.State = ADXMsoButtonState.adxMsoButtonDown Then encryptcontents = True
                If InspectorTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown Or InspectorMBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown Then encryptatt = True
                If InspectorTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonDown Or InspectorMBEncryptImages.State = ADXMsoButtonState.adxMsoButtonDown Then encryptimages = True
            End If

            ' FindContact receives the first recipient, and de stays Nothing when lookup is off.
            ' In that case only the control states decide encryption.
            If OutlookContactLookUp Then
                MyTrace(TraceLevel.Info, "")
                'using recipient default to first to address
                de = FindContact(r, fni, Nothing)
                MyTrace(TraceLevel.Info, "")
            End If
            If Not de Is Nothing Then
                MyTrace(TraceLevel.Info, "checking contact=" & de.FullName & ";emailindex=" & fni & ";propcnt=" & de.UserProperties.Count.ToString)
                For i = 1 To de.UserProperties.Count
                    cup = de.UserProperties.Item(i)
                    MyTrace(TraceLevel.Info, "contact property: " & cup.Name & " (" & [Enum].GetName(GetType(Outlook.OlUserPropertyType), cup.Type) & ") = " & cup.Value.ToString)
                    ' CStr(...).Length is used as a Boolean, so an empty value (length 0) is
                    ' ignored and the recipient-derived authtext is kept.
                    If cup.Name.Equals("ptp contact" & fni, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                        CStr(cup.Value).Length Then
                        authtext = cup.Value
                    End If
                    If cup.Name.Equals("ptp encrypt contents" & fni, StringComparison.InvariantCultureIgnoreCase) Then
                        ' A Yes/No property counts when True; a text property counts when it reads
                        ' "true" or "yes" in any case. Other types or values leave the flag as it
                        ' was.
                        If ((cup.Type = Outlook.OlUserPropertyType.olYesNo AndAlso cup.Value) Or _
                            (cup.Type = Outlook.OlUserPropertyType.olText AndAlso _
                             (cup.Value.ToString.Equals("true", StringComparison.InvariantCultureIgnoreCase) Or _
                              cup.Value.ToString.Equals("yes", StringComparison.InvariantCultureIgnoreCase)))) Then
                            encryptcontents = True
                        End If
                    End If
                    If cup.Name.Equals("ptp encrypt attachments" & fni, StringComparison.InvariantCultureIgnoreCase) Then
                        If ((cup.Type = Outlook.OlUserPropertyType.olYesNo AndAlso cup.Value) Or _
                            (cup.Type = Outlook.OlUserPropertyType.olText AndAlso _
                             (cup.Value.ToString.Equals("true", StringComparison.InvariantCultureIgnoreCase) Or _
                              cup.Value.ToString.Equals("yes", StringComparison.InvariantCultureIgnoreCase)))) Then
                            encryptatt = True
                        End If
                    End If
                    ' A non-empty password forces self-decrypting mode. strp is later handed to
                    ' every encryption run, and the setcontact step is skipped.
                    If cup.Name.Equals("ptp self-decrypting password" & fni, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                        CStr(cup.Value).Length Then
                        strp = cup.Value
                        encryptsfx = True
                    End If
                Next
            End If

            MyTrace(TraceLevel.Info, "encryptcontents=" & encryptcontents.ToString & ",encryptattachments=" & encryptatt.ToString & _
             ",encryptimages=" & encryptimages.ToString & ",encryptsfx=" & encryptsfx.ToString)
            ' Nothing was requested, or only attachments were requested and there are none. Either
            ' way the message is released and sent unchanged.
            If Not encryptcontents And Not encryptatt Then
                If Not cup Is Nothing Then Marshal.ReleaseComObject(cup)
                Marshal.ReleaseComObject(mailcopy)
                Return
            ElseIf (Not encryptcontents) And encryptatt And (mailcopy.Attachments.Count = 0) Then
                If Not cup Is Nothing Then Marshal.ReleaseComObject(cup)
                Marshal.ReleaseComObject(mailcopy)
                Return
            End If

            ' The license check runs only after encryption is known to be needed. On failure an OK
            ' answer lets the mail go out unencrypted, and Cancel stops the send.
            If Not RunProcess(VeldaVikExePath, "checklicense", "", "", True, MessageBoxButtons.OKCancel, response, "") Then
                MyTrace(TraceLevel.Info, "checklicense failed")
                Marshal.ReleaseComObject(mailcopy)
                If response = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                End If
                Return
            End If

            ' Only single-recipient messages can be encrypted. OK sends in the clear; Cancel keeps
            ' the message unsent.
            If mailcopy.Recipients.Count > 1 Then
                Marshal.ReleaseComObject(mailcopy)
                response = MsgBox("Cannot encrypt messages with multiple recipients.", MessageBoxIcon.Exclamation, MessageBoxButtons.OKCancel)
                If response = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                End If
                Return
            End If

            ' RTF with attachments is refused because attachment positions in RTF bodies are kept
            ' and replayed later. Plain RTF without attachments continues.
            If CObj(mailcopy).bodyformat = Outlook.OlEditorType.olEditorRTF And mailcopy.Attachments.Count <> 0 Then
                MyTrace(TraceLevel.Info, "RTF message")
                Marshal.ReleaseComObject(mailcopy)
                response = MsgBox("Cannot encrypt RTF format messages with attachments.", MessageBoxIcon.Exclamation, MessageBoxButtons.OKCancel)
                If response = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                End If
                Return
            End If

            ' A key file or trace archive among the attachments makes the whole message go out
            ' unencrypted without a prompt. An exception reading a FileName is swallowed, so that
            ' attachment simply does not match.
            For i = 1 To mailcopy.Attachments.Count
                current = mailcopy.Attachments.Item(i)
                Try
                    If current.FileName.EndsWith("Public Key.ptp", StringComparison.InvariantCultureIgnoreCase) _
                      Or current.FileName.Equals("MyPublicKey.ptp", StringComparison.InvariantCultureIgnoreCase) _
                      Or current.FileName.Equals("PTPTrace.zip", StringComparison.InvariantCultureIgnoreCase) Then
                        'contains a public key or a trace cannot be encrypted
                        MyTrace(TraceLevel.Info, "public key/trace present")
                        If Not cup Is Nothing Then Marshal.ReleaseComObject(cup)
                        Marshal.ReleaseComObject(mailcopy)
                        Return
                    End If
                Catch ex As Exception
                End Try
            Next

            ' setcontact runs with the recipient identity unless self-decrypting mode is already
            ' chosen. Yes sends in the clear and Cancel cancels. Any other answer, in practice No,
            ' falls through to self-decrypting encryption.
            If Not encryptsfx Then
                If Not RunProcess(VeldaVikExePath, "setcontact", authtext, "", True, MessageBoxButtons.YesNoCancel, response, "") Then
                    MyTrace(TraceLevel.Info, "setcontact failed")
                    If Not cup Is Nothing Then Marshal.ReleaseComObject(cup)
                    If response = Windows.Forms.DialogResult.Yes Then
                        'send message without encryption
                        MyTrace(TraceLevel.Info, "send without encryption")
                        Marshal.ReleaseComObject(mailcopy)
                        Return
                    ElseIf response = Windows.Forms.DialogResult.Cancel Then
                        MyTrace(TraceLevel.Info, "cancel message")
                        Marshal.ReleaseComObject(mailcopy)
                        e.Cancel = True
                        Return
                    End If
                    'response is no, encrypt as sfx
                    MyTrace(TraceLevel.Info, "send self-decrypting")
                    encryptsfx = True
                End If
            End If

            ' The temp directory is emptied so files from an earlier send cannot be matched by the
            ' FileExists test or by GetPTPFileName below.
            If Not My.Computer.FileSystem.DirectoryExists(PTPTempDirectory) Then
                My.Computer.FileSystem.CreateDirectory(PTPTempDirectory)
            Else
                ClearDirectory(PTPTempDirectory)
            End If

            ' The plain and HTML bodies are kept so they can be written back if encryption fails
            ' at the end.
            cbody = mailcopy.Body
            chtmlbody = mailcopy.HTMLBody
            If ExplorerMBSaveOriginal.State = ADXMsoButtonState.adxMsoButtonDown Then
                'copy un-encrypted message to sent items folder so original content is stored locally
                'summary content that gets discarded when message is encryped on server is at least locally available
                'need to lookup the store of the account selected in the SendUsingAccount property and then find the
                'sent items folder for that store and then save the unencrypted copy there

                Dim sua = GetObjectProperty(mailcopy, "SendUsingAccount")
                ' actt stays 0 when SendUsingAccount is missing, so that case takes the
                ' save-to-file branch.
                Dim actt As Integer
                If Not sua Is Nothing Then
                    actt = GetObjectProperty(sua, "AccountType")
                    MyTrace(TraceLevel.Info, "mailitem account=" + GetObjectProperty(sua, "DisplayName"))
                    MyTrace(TraceLevel.Info, "mailitem accounttype=" & actt.ToString)
                End If
                If actt <> 2 Then
                    'sent to an exchange account, will copy to PTP Sent items so we don't take up space on mail server
                    Try
                        fnsi = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                        fnsi = fnsi + "\PTP Sent Items\"
                        If Not My.Computer.FileSystem.DirectoryExists(fnsi) Then
                            My.Computer.FileSystem.CreateDirectory(fnsi)
                        End If
                        ' Characters invalid in file names become underscores. A subject "Re: a/b"
                        ' gives "Re_ a_b-" followed by a yyyyMMddHHmm stamp and ".msg".
                        Dim subj As String = If(mailcopy.Subject, "")
                        For Each ch As Char In Path.GetInvalidFileNameChars()
                            subj = subj.Replace(ch, "_"c)
                        Next
                        fnsi = fnsi & subj & "-" & Now().ToString("yyyyMMddHHmm") & ".msg"
                        MyTrace(TraceLevel.Info, "save original message copy to " & fnsi)
                        mailcopy.SaveAs(fnsi, Outlook.OlSaveAsType.olMSG)
                    Catch ex As Exception
                        MyTrace(TraceLevel.Info, ex.ToString)
                    End Try
                Else
                    Try
                        MyTrace(TraceLevel.Info, "save original message copy to sent items folder")
                        ' A copy of the still-unencrypted message is marked read and moved to the
                        ' folder the message will be saved to after sending. The folder events are
                        ' registered with this module before the move.
                        mtx = mailcopy.Copy
                        mtx.UnRead = False
                        Try
                            If Not mailcopy.SaveSentMessageFolder Is Nothing Then
                                MyTrace(TraceLevel.Info, "sentfolderparent=" + mailcopy.SaveSentMessageFolder.Parent.Name)
                                RegisterSentItemsFolderEvents(mailcopy.SaveSentMessageFolder, Me)
                                sto = mtx.Move(mailcopy.SaveSentMessageFolder)
                            End If
                        Catch ex As Exception
                            MyTrace(TraceLevel.Info, ex.ToString)
                        End Try
                        If Not sto Is Nothing Then
                            'mark encrypted message with link to original that was saved in sent items
                            mailcopy.UserProperties.Add("PTPOriginalID", Outlook.OlUserPropertyType.olText, True).Value = sto.EntryID
                            MyTrace(TraceLevel.Info, "PTPOriginalID=" & sto.EntryID)
                            sto.Save()
                            Marshal.ReleaseComObject(sto)
                        End If
                        Marshal.ReleaseComObject(mtx)
                        sto = Nothing
                        mtx = Nothing
                    Catch ex As Exception
                        MyTrace(TraceLevel.Info, ex.ToString)
                    End Try
                End If
            End If
            ' wait until after the original message is saved to avoid the prompt which seems to generate a busy exception if user responds quickly
            If Not OutlookApp.Version.StartsWith("15") Then mailcopy.Save()

            'make copies of all attachments so we can encrypt them to disk
            ' and replace with encrypted version later
            For i = 1 To mailcopy.Attachments.Count
                ' Each attachment is written to the temp directory under its FileName and
                ' described by an AddinAttachment. This lets it be deleted now and re-added later,
                ' encrypted or not.
                current = mailcopy.Attachments.Item(i)
                Try
                    ' PathName and FileName can throw for some attachment types, so failures
                    ' become Nothing instead of aborting the loop.
                    fntp = current.PathName
                Catch
                    fntp = Nothing
                End Try
                Try
                    fno = current.FileName
                Catch
                    fno = Nothing
                End Try
                MyTrace(TraceLevel.Info, "save att(" & current.Index.ToString & ")=" & NullString(fno) & "," & current.DisplayName & "," & current.Type.ToString & "," & current.Position.ToString & "," & NullString(fntp))

                att = New AddinAttachment
                att.Type = current.Type
                att.DisplayName = current.DisplayName
                att.FileName = current.FileName
                att.Index = current.Index
                att.PathName = fntp
                ' The original attachment position is kept only for RTF bodies on the newer
                ' versions. Every other case re-adds at position 1.
                If OutlookApp.Version.StartsWith("12") Or OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                    If CObj(mailcopy).BodyFormat = Outlook.OlEditorType.olEditorRTF Then
                        att.Position = current.Position
                    Else
                        att.Position = 1
                    End If
                Else
                    att.Position = 1
                End If

                Try
                    ' A save failure is rethrown to the outer Catch. If it is the first
                    ' attachment, filelist is still empty, so the send is not cancelled and
                    ' nothing has been deleted yet.
                    current.SaveAsFile(PTPTempDirectory & current.FileName)
                    filelist.Add(att)
                Catch ex As Exception
                    MyTrace(TraceLevel.Info, ex.ToString)
                    Throw
                End Try
                ' An existing MessageContent attachment means the body was already packaged, so
                ' the body is not attached a second time.
                If att.FileName.Equals("MessageContent.txt", StringComparison.InvariantCultureIgnoreCase) Or _
                    att.FileName.Equals("MessageContent.htm", StringComparison.InvariantCultureIgnoreCase) Or _
                    att.FileName.Equals("MessageContent.rtf", StringComparison.InvariantCultureIgnoreCase) Or _
                    att.FileName.Equals("MessageContent.ptp", StringComparison.InvariantCultureIgnoreCase) Then
                    contentsattached = True
                    MyTrace(TraceLevel.Info, "contents already attached")
                End If
            Next
            ' The body is written to MessageContent.txt, .htm or .rtf according to the body
            ' format, and the visible body is replaced by placeholder text. The changed flags
            ' record which body was replaced for the later SFX switch.
            If Not mailcopy.Body Is Nothing AndAlso encryptcontents AndAlso Not contentsattached Then
                'create an attachment for the body content so it can be encrypted
                MyTrace(TraceLevel.Info, "adding body as attachment")
                att = New AddinAttachment
                Select Case CObj(mailcopy).BodyFormat
                    Case Outlook.OlEditorType.olEditorText
                        fno = PTPTempDirectory & "MessageContent.txt"
                        att.FileName = "MessageContent.txt"
                    Case Outlook.OlEditorType.olEditorHTML
                        fno = PTPTempDirectory & "MessageContent.htm"
                        att.FileName = "MessageContent.htm"
                    Case Outlook.OlEditorType.olEditorRTF
                        fno = PTPTempDirectory & "MessageContent.rtf"
                        att.FileName = "MessageContent.rtf"
                End Select
                att.DisplayName = "MessageContent"
                att.Type = Outlook.OlAttachmentType.olByValue
                att.Position = 1
                filelist.Add(att)

                ' HTMLHeader and HTMLTrailer are module fields reused when the body is rewritten
                ' later. TrimEnd removes the single trailing quote character from the header
                ' literal.
                HTMLHeader = "<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN""><HTML><HEAD><META http-equiv=Content-Type content=""text/html;charset=iso-8859-1""><META content=""MSHTML 6.00.6000.16608"" name=GENERATOR><STYLE></STYLE></HEAD><BODY bgColor=#ffffff><DIV><FONT face=Arial size=2>"""
                HTMLHeader = HTMLHeader.TrimEnd(""""c)
                HTMLTrailer = "</FONT></DIV></BODY></HTML>"
                Select Case CObj(mailcopy).BodyFormat
                    Case Outlook.OlEditorType.olEditorText, Outlook.OlEditorType.olEditorRTF
                        My.Computer.FileSystem.WriteAllText(fno, mailcopy.Body, False)
                        If encryptsfx Then
                            mailcopy.Body = PTPSfxMessageReplacementText
                        Else
                            mailcopy.Body = PTPMessageReplacementText
                        End If
                        ptpbodychanged = True
                    Case Outlook.OlEditorType.olEditorHTML
                        ' The HTML body is passed through FixCID before it is written, while the
                        ' mail keeps only the placeholder HTML.
                        My.Computer.FileSystem.WriteAllText(fno, FixCID(mailcopy.HTMLBody), False)
                        If encryptsfx Then
                            mailcopy.HTMLBody = HTMLHeader & PTPSfxMessageReplacementText.Replace(vbCrLf, "<br>") & HTMLTrailer
                        Else
                            mailcopy.HTMLBody = HTMLHeader & PTPMessageReplacementHtml.Replace(vbCrLf, "<br>") & HTMLTrailer
                        End If
                        ptphtmlbodychanged = True
                End Select
            End If
            MyTrace(TraceLevel.Info, "attcnt=" & mailcopy.Attachments.Count.ToString)
            ' The loop deletes Item(1) once for each attachment. Each delete shifts the rest down,
            ' so Item(1) is always the next remaining one. Delete errors are swallowed.
            For i = mailcopy.Attachments.Count To 1 Step -1
                MyTrace(TraceLevel.Info, "del att=" & i.ToString)
                Try
                    mailcopy.Attachments.Item(1).Delete()
                Catch
                End Try
            Next
            ' filelist.Count is used as a Boolean here, so any nonzero count enters the loop.
            If (encryptcontents Or encryptatt) AndAlso filelist.Count Then
                i = 1
                ' i is advanced by hand because a failed encryption must revisit the same entry
                ' without moving on.
                While i <= filelist.Count
                    att = filelist(i)
                    fntp = PTPTempDirectory & att.FileName
                    ' Entries whose temp file is missing are skipped and not re-added.
                    If Not My.Computer.FileSystem.FileExists(fntp) Then
                        i += 1
                        Continue While
                    End If
                    fnp = Path.GetExtension(att.FileName)
                    ' Files that are already encrypted, by-reference attachments, images when
                    ' image encryption is off, and every entry after a failure are re-attached as
                    ' they are.
                    If fnp.Equals(".ptp", StringComparison.InvariantCultureIgnoreCase) OrElse _
                       fnp.Equals(".ptx", StringComparison.InvariantCultureIgnoreCase) OrElse _
                       att.Type = Outlook.OlAttachmentType.olByReference OrElse _
                       encryptfailed OrElse _
                        ((fnp.Equals(".jpg", StringComparison.InvariantCultureIgnoreCase) OrElse _
                         fnp.Equals(".gif", StringComparison.InvariantCultureIgnoreCase) OrElse _
                         fnp.Equals(".ico", StringComparison.InvariantCultureIgnoreCase) OrElse _
                         fnp.Equals(".bmp", StringComparison.InvariantCultureIgnoreCase) OrElse _
                         fnp.Equals(".png", StringComparison.InvariantCultureIgnoreCase)) AndAlso Not encryptimages _
                        ) Then
                        'no processing required
                        If att.FileName.Equals("ptp32.png", StringComparison.InvariantCultureIgnoreCase) OrElse _
                          att.FileName.Equals("messagecontent.htm", StringComparison.InvariantCultureIgnoreCase) Then
                            'do not copy these files
                        Else
                            MyTrace(TraceLevel.Info, "copying attachment (" & att.Type.ToString & ":" & att.Position.ToString & ") " & att.FileName)
                            fntp = PTPTempDirectory & att.FileName
                            mailcopy.Attachments.Add(fntp, att.Type, att.Position, att.DisplayName)
                        End If
                    Else
                        fno = PTPTempDirectory & att.FileName
                        MyTrace(TraceLevel.Info, "processing file=" & fno)
                        ' The self-decrypting or normal encryption command is chosen per run from
                        ' encryptsfx. strp carries any contact password.
                        If encryptsfx Then
                            cmdarg = "encrypt-outlook-sfx"
                        Else
                            cmdarg = "encrypt-outlook"
                        End If

                        ' encryptfailed is set and i is not advanced, so the next pass takes the
                        ' pass-through branch and attaches this same file unencrypted.
                        If Not RunProcess(VeldaVikExePath, cmdarg, fno, PTPTempDirectory, True, MessageBoxButtons.OKCancel, response, strp) Then
                            'encryption failed, this attachment is copied as it is
                            encryptfailed = True
                            Continue While
                        End If
                        ' A .ptx result means the output is self-decrypting even if it was not
                        ' requested. The replaced body is then switched to the self-decrypting
                        ' placeholder, but only on the first such file.
                        fntp = GetPTPFileName(PTPTempDirectory, fno)
                        If (ptphtmlbodychanged Or ptpbodychanged) AndAlso Path.GetExtension(fntp) = ".ptx" Then
                            'replace message content as SFX
                            If Not sfxContentChanged Then
                                If ptphtmlbodychanged Then
                                    mailcopy.HTMLBody = HTMLHeader & PTPSfxMessageReplacementText.Replace(vbCrLf, "<br>") & HTMLTrailer
                                ElseIf ptpbodychanged Then
                                    mailcopy.Body = PTPSfxMessageReplacementText
                                End If
                                sfxContentChanged = True
                            End If
                        End If
                        If File.Exists(fntp) Then
                            MyTrace(TraceLevel.Info, "adding encrypted attachment (" & att.Type.ToString & ":" & att.Position.ToString & ") " & _
                                    att.FileName & " as " & fntp)
                            ' An embedded item cannot be re-added from a file as embedded, so its
                            ' encrypted output goes in as a by-value file.
                            If att.Type = Outlook.OlAttachmentType.olEmbeddeditem Then
                                att.Type = Outlook.OlAttachmentType.olByValue
                            End If
                            newAtt = mailcopy.Attachments.Add(fntp, att.Type, att.Position, att.DisplayName)
                            If newAtt Is Nothing Then
                                MyTrace(TraceLevel.Info, "failed to add attachment")
                            End If
                        Else
                            ' A missing output file also counts as failure. Later entries pass
                            ' through, and this one is not re-added at all.
                            encryptfailed = True
                        End If
                    End If
                    i += 1
                End While

            End If

            'Add Icon 
            current = mailcopy.Attachments.Add(Path.GetDirectoryName(MyAssembly.Location) & "\ptp32.png", Outlook.OlAttachmentType.olEmbeddeditem, 0, "PTP32.png")
            ' The added icon attachment gets a MAPI property set through its proptag URL to
            ' "ptp32.png", the same name skipped in the copy loop above.
            CObj(current).propertyaccessor.Setproperty("http://schemas.microsoft.com/mapi/proptag/0x3712001E", "ptp32.png")
            Marshal.ReleaseComObject(current)

            ' After any failure the saved bodies are written back. The response from the last
            ' prompt still decides whether Cancel stops the send.
            If encryptfailed Then
                'encryption failed, we tried sfx for certs that don't accept it as a backup so now let the message go out in the clear
                Select Case CObj(mailcopy).BodyFormat
                    Case Outlook.OlEditorType.olEditorText, Outlook.OlEditorType.olEditorRTF
                        mailcopy.Body = cbody
                    Case Outlook.OlEditorType.olEditorHTML
                        mailcopy.HTMLBody = chtmlbody
                End Select
                mailcopy.Save()
                If response = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                End If
            End If

            ' The final save commits the rewritten body and attachments before Outlook sends the
            ' item.
            mailcopy.Save()
            Marshal.ReleaseComObject(mailcopy)

        Catch ex As Exception
            ' The progress form field is closed and cleared so a later send starts without a stale
            ' form. The send is cancelled only if attachment files had already been collected.
            MyTrace(TraceLevel.Error, ex.ToString)
            If Not ProgressForm Is Nothing Then
                ProgressForm.Close()
            End If
            ProgressForm = Nothing
            If filelist.Count > 0 Then
                e.Cancel = True
            End If
            MsgBox(ex.Message, MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
        End Try
        ' Early Returns inside the Try leave the Sub before this line. The end marker is therefore
        ' traced only after a full run or a caught exception.
        MyTrace(TraceLevel.Info, "end-------------------------------------------------------------")

    End Sub

End Class
