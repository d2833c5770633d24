' Sends the user's public key file by email and adds key-file and decrypt entries to Outlook's
' context menus. Both inspector ribbon handlers follow the same sequence: show a progress form,
' run the external tool at VeldaVikExePath with checklicense and then keyfile-outlook, build a new
' mail through SetKeyFileMessageBody, attach the file named by PublicKeyFilePath plus an inline
' logo, then send or display it according to SendKeyFileDefault. The toolbar, menu and
' context-menu click handlers all forward to ExplorerTBSendKeyFile_Click or
' ExplorerTBDecryptMessage_Click. The context-menu display handler either toggles ribbon context
' buttons or inserts command-bar buttons, depending on the Outlook version string. The two contact
' checkboxes are kept mutually exclusive before UpdateContact runs.
Option Compare Text

Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports Extensibility
Imports System.Windows
Imports System.Windows.Forms
Imports System.Resources

Imports System.Security.Cryptography
Imports System.IO


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule


    ''' <summary>
    ''' Replies to the sender of the mail open in the active inspector with a new mail carrying the
    ''' key file. Items of any other class skip all the work, but they still show and close the
    ''' progress form.
    ''' </summary>
    Private Sub InspectorRTSendKeyFile_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTSendKeyFile.OnClick

        Dim Insp As Outlook.Inspector = OutlookApp.ActiveInspector()

        Dim attachment As Outlook.Attachment = Nothing
        Dim Msg As Outlook.MailItem = Nothing

        Dim MailItem As Outlook.MailItem
        Dim MyRecipient As Outlook.Recipient = Nothing

        Dim progress As ProgressForm

        Dim account As Object = Nothing

        If Not (AddInEnabled) Then Return

        Util.MyTrace(TraceLevel.Info, Insp.Caption)

        Dim item As Object = Insp.CurrentItem
        Util.MyTrace(TraceLevel.Info, "item class=" & System.Enum.GetName(GetType(Outlook.OlObjectClass), item.class))

        ' The progress form is shown before the class test, so every path below has to close it:
        ' the early returns do so themselves, and the normal path does so at the end.
        progress = New ProgressForm("Sending Public Key to recipient(s)...", "keyfile")
        progress.Show()

        If (item.class = Outlook.OlObjectClass.olMail) Then
            ' A false result from either tool run aborts the send. These returns skip the shared
            ' cleanup at the end, so each one closes the progress form and releases the item
            ' itself.
            If Not (RunProcess(VeldaVikExePath, "checklicense", "", "", True, MessageBoxButtons.OKCancel, DialogResult.OK, "")) Then
                Util.MyTrace(TraceLevel.Info, "checklicense failed")
                progress.Close()
                progress = Nothing
                Marshal.ReleaseComObject(item)
                Return
            End If

            ' The keyfile-outlook run is given PTPTempDirectory, the same folder that
            ' PublicKeyFilePath is handed when the key is attached below.
            If Not (RunProcess(VeldaVikExePath, "keyfile-outlook", "", PTPTempDirectory, True, MessageBoxButtons.OK, DialogResult.OK, "")) Then
                Util.MyTrace(TraceLevel.Info, "keyfile-outlook failed")
                progress.Close()
                progress = Nothing
                Marshal.ReleaseComObject(item)
                Return
            End If

            Msg = CType(item, Outlook.MailItem)
            MailItem = OutlookApp.CreateItem(Outlook.OlItemType.olMailItem)
            ' The sender address is read late-bound through an Object cast. The reply therefore
            ' goes to whoever sent the open message.
            MailItem.To = CType(Msg, Object).senderemailaddress
            SetKeyFileMessageBody(MailItem)
            MailItem.Attachments.Add(PublicKeyFilePath(PTPTempDirectory))
            ' The logo is loaded from the folder holding the add-in assembly and added as an
            ' embedded item at position 0, under the display name PTP32.png.
            attachment = MailItem.Attachments.Add(System.IO.Path.GetDirectoryName(Util.MyAssembly.Location) & "\ptp32.png", Outlook.OlAttachmentType.olEmbeddeditem, 0, "PTP32.png")
            ' The property is set to "ptp32.png", the same name the body's cid:ptp32.png image
            ' reference uses. This ties the embedded logo to the HTML tag.
            CType(attachment, Object).propertyaccessor.Setproperty("http://schemas.microsoft.com/mapi/proptag/0x3712001E", "ptp32.png")
            Marshal.ReleaseComObject(attachment)


            ' SendUsingAccount is read from the open message and written to the new mail with
            ' late-bound InvokeMember calls. This happens only when the version string starts with
            ' 12, 14, 15 or 16. If the read fails, account stays Nothing and the set is skipped;
            ' any failure is only traced.
            If OutlookApp.Version.StartsWith("12") Or OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                Try
                    account = Msg.GetType().InvokeMember("SendUsingAccount", Reflection.BindingFlags.GetProperty, Nothing, Msg, Nothing)
                    Util.MyTrace(TraceLevel.Info, "  sourceaccount=" + account.DisplayName + "/" + account.username + "/" + account.smtpaddress)
                Catch e1 As Exception
                    Util.MyTrace(TraceLevel.Info, "  get invoke exception=" & e1.ToString)
                End Try
                If Not account Is Nothing Then
                    Try
                        ' The new mail is sent from the same account the original message used.
                        account = MailItem.GetType().InvokeMember("SendUsingAccount", Reflection.BindingFlags.SetProperty, Nothing, MailItem, New Object() {account})
                    Catch e2 As Exception
                        Util.MyTrace(TraceLevel.Info, "  set invoke exception=" & e2.ToString)
                    End Try
                End If
            End If

            ' An AccessViolationException is only traced, while other exceptions go to
            ' PostException. The Finally block releases the new mail whether it was sent,
            ' displayed or failed.
            Try
                If (SendKeyFileDefault) Then
                    MailItem.Send()
                Else
                    MailItem.Display()
                End If
            Catch eav As AccessViolationException
                Util.MyTrace(TraceLevel.Info, eav.ToString())
            Catch ex As Exception
                PostException(ex)
            Finally
                Marshal.ReleaseComObject(MailItem)
            End Try
        End If

        Marshal.ReleaseComObject(item)
        progress.Close()
        progress = Nothing

    End Sub
    ''' <summary>
    ''' Builds the subject and HTML body by appending to HTMLBody step by step, using vbLf as the
    ''' line break throughout. The final Replace turns every vbLf, including any inside HTMLHeader
    ''' and HTMLTrailer, into &lt;br&gt;. For example, "A" &amp; vbLf &amp; vbLf &amp; "B" becomes
    ''' "A&lt;br&gt;&lt;br&gt;B".
    ''' </summary>
    Private Sub SetKeyFileMessageBody(ByVal MailItem As Outlook.MailItem)
        MailItem.Subject = Util.AssemblyTitle(True) & " Public Key file"
        MailItem.HTMLBody = HTMLHeader
        MailItem.HTMLBody = MailItem.HTMLBody & "The attached file is a " & Util.AssemblyTitle(True) & " Encryption Tool Public Key File." & vbLf & vbLf & _
            "This file was sent to you by " & OutLookNS.CurrentUser.Name & "." & vbLf & vbLf & _
            "Import this key file into your " & Util.AssemblyTitle(True) & " client to enable encrypted communications with " & OutLookNS.CurrentUser.Name & "." & vbLf & vbLf & _
            "You can download " & Util.AssemblyTitle(True) & " at " & PTPUrl & "."
        ' The two-cell table places the cid:ptp32.png logo to the left of the product line. It
        ' only renders if the caller embeds an attachment under that content name.
        MailItem.HTMLBody = MailItem.HTMLBody & vbLf & vbLf & _
            "<table><tr><td><IMG valign=baseline border=0 hspace=0 vspace=0 align=left src=cid:ptp32.png></td><td><font face=arial size=2>"
        MailItem.HTMLBody = MailItem.HTMLBody & Util.AssemblyTitle(True) & " v" & Util.AssemblyInfoVersion() & vbLf & _
        Util.AssemblyCopyRight()
        MailItem.HTMLBody = MailItem.HTMLBody & "</font></td></tr></table>" & HTMLTrailer
        MailItem.HTMLBody = MailItem.HTMLBody.Replace(vbLf, "<br>")

    End Sub
    ''' <summary>
    ''' The contact version of the key-file send. The recipient comes from one of the open contact's
    ''' address slots. Unlike the mail handler, it copies no sending account and has no separate
    ''' AccessViolationException catch.
    ''' </summary>
    Private Sub InspectorRTContactSendKeyFile_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTContactSendKeyFile.OnClick

        Dim Insp As Outlook.Inspector = OutlookApp.ActiveInspector()

        Dim attachment As Outlook.Attachment = Nothing
        Dim Msg As Outlook.ContactItem = Nothing

        Dim MailItem As Outlook.MailItem

        Dim progress As ProgressForm

        If Not (AddInEnabled) Then Return

        Util.MyTrace(TraceLevel.Info, Insp.Caption)

        Dim item As Object = Insp.CurrentItem

        Util.MyTrace(TraceLevel.Info, "item class=" & System.Enum.GetName(GetType(Outlook.OlObjectClass), item.class))

        progress = New ProgressForm("Sending Public Key to recipient(s)...", "keyfile")
        progress.Show()

        If (item.class = Outlook.OlObjectClass.olContact) Then

            ' As in the mail handler, each early return releases the item and closes the progress
            ' form, because the cleanup at the end is skipped.
            If Not (RunProcess(VeldaVikExePath, "checklicense", "", "", True, MessageBoxButtons.OKCancel, DialogResult.OK, "")) Then
                Util.MyTrace(TraceLevel.Info, "checklicense failed")
                Marshal.ReleaseComObject(item)
                progress.Close()
                progress = Nothing
                Return
            End If

            If Not (RunProcess(VeldaVikExePath, "keyfile-outlook", "", PTPTempDirectory, True, MessageBoxButtons.OK, DialogResult.OK, "")) Then
                Util.MyTrace(TraceLevel.Info, "keyfile-outlook failed")
                Marshal.ReleaseComObject(item)
                progress.Close()
                progress = Nothing
                Return
            End If

            Msg = CType(item, Outlook.ContactItem)
            MailItem = OutlookApp.CreateItem(Outlook.OlItemType.olMailItem)
            ' InspectorRTContactEmail.Tag chooses the address slot: a Tag of 2 uses Email2Address.
            ' Any value other than 1, 2 or 3 falls back to Email1Address.
            Select Case InspectorRTContactEmail.Tag
                Case 1 : MailItem.To = Msg.Email1Address
                Case 2 : MailItem.To = Msg.Email2Address
                Case 3 : MailItem.To = Msg.Email3Address
                Case Else : MailItem.To = Msg.Email1Address
            End Select
            ' An empty or missing address stops the send before any body or attachment is added.
            ' The new mail was already created, so it is released along with the contact.
            If MailItem.To = Nothing OrElse MailItem.To.Length = Nothing Then
                Util.MyTrace(TraceLevel.Info, "Email address not defined")
                Marshal.ReleaseComObject(MailItem)
                Marshal.ReleaseComObject(item)
                progress.Close()
                progress = Nothing
                Return
            End If

            SetKeyFileMessageBody(MailItem)

            MailItem.Attachments.Add(PublicKeyFilePath(PTPTempDirectory))
            attachment = MailItem.Attachments.Add(System.IO.Path.GetDirectoryName(Util.MyAssembly.Location) & "\ptp32.png", Outlook.OlAttachmentType.olEmbeddeditem, 0, "PTP32.png")
            CType(attachment, Object).propertyaccessor.Setproperty("http://schemas.microsoft.com/mapi/proptag/0x3712001E", "ptp32.png")
            Marshal.ReleaseComObject(attachment)

            Try
                If (SendKeyFileDefault) Then
                    MailItem.Send()
                Else
                    MailItem.Display()
                End If
            Catch ex As Exception
                PostException(ex)
            Finally
                Marshal.ReleaseComObject(MailItem)
            End Try

        End If

        Marshal.ReleaseComObject(item)
        progress.Close()
        progress = Nothing

    End Sub
    ''' <summary>
    ''' The inspector toolbar button forwards its sender to the explorer toolbar handler, which does
    ''' the actual send.
    ''' </summary>
    Private Sub InspectorTBSendKeyFile_Click(ByVal sender As Object) Handles InspectorTBSendKeyFile.Click

        If Not (AddInEnabled) Then Return

        Util.MyTrace(TraceLevel.Info, "")

        ExplorerTBSendKeyFile_Click(sender)

    End Sub
    ''' <summary>
    ''' The inspector menu button forwards the same way as the toolbar button.
    ''' </summary>
    Private Sub InspectorMBSendKeyFile_Click(ByVal sender As Object) Handles InspectorMBSendKeyFile.Click

        If Not (AddInEnabled) Then Return

        Util.MyTrace(TraceLevel.Info, "")

        ExplorerTBSendKeyFile_Click(sender)

    End Sub
    ''' <summary>
    ''' Runs when Outlook shows an item's context menu. Only the first selected item decides which
    ''' entries appear, although the class of every selected item is traced.
    ''' </summary>
    Private Sub OutlookEvents_ItemContextMenuDisplay(ByVal sender As Object, ByVal commandBar As Object, ByVal target As Object) Handles OutlookEvents.ItemContextMenuDisplay

        Dim Exp As Outlook.Explorer = OutlookApp.ActiveExplorer()

        Dim cmdbar As Office.CommandBar = CType(commandBar, Office.CommandBar)

        Dim cmdbarbtn As Office.CommandBarControl = Nothing

        Dim Sel As Outlook.Selection = CType(target, Outlook.Selection)

        Dim resultbtn As Office.CommandBarButton

        If Not (AddInEnabled) Then Return

        If (Exp.CurrentFolder Is Nothing) Then
            Util.MyTrace(TraceLevel.Info, Exp.Caption & ";cmdbar=" & cmdbar.Name)
        Else
            Util.MyTrace(TraceLevel.Info, Exp.Caption & ";cmdbar=" & cmdbar.Name & ",folder=" & Exp.CurrentFolder.Name)
        End If

        Util.MyTrace(TraceLevel.Info, sender.GetType().Name)

        Dim i As Integer

        For i = 1 To Sel.Count
            Dim SelItem As Object = Sel.Item(i)
            Util.MyTrace(TraceLevel.Info, "item class=" & System.Enum.GetName(GetType(Outlook.OlObjectClass), SelItem.class))
        Next i

        Dim TheItem As Object = Sel.Item(1)

        ' When the version string starts with 14, 15 or 16, the ribbon context buttons are
        ' toggled. Otherwise buttons are inserted into the command bar directly.
        If (OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16")) Then

            ExplorerRTContextMenuDisplay(TheItem)

        Else

            ' This loop only traces the existing controls. The next loop repeats the walk to find
            ' an anchor position.
            For Each cmdbarbtn In cmdbar.Controls
                Util.MyTrace(TraceLevel.Info, cmdbarbtn.Caption & ";id=" & Format(cmdbarbtn.Id, "") & ";idx=" & Format(cmdbarbtn.Index, ""))
            Next

            i = 0
            ' For contacts the scan stops at the second control with id 32768, and for mail at the
            ' first control with id 356. cmdbarbtn keeps the control the scan stopped on, and both
            ' inserts below are placed relative to its Index.
            For Each cmdbarbtn In cmdbar.Controls
                Util.MyTrace(TraceLevel.Info, cmdbarbtn.Caption & ";id=" & Format(cmdbarbtn.Id, "") & ";idx=" & Format(cmdbarbtn.Index, ""))
                If (TheItem.class = Outlook.OlObjectClass.olContact) Then
                    If (cmdbarbtn.Id = 32768) Then
                        i = i + 1
                        If (i > 1) Then
                            Exit For
                        End If
                    End If
                End If
                If (TheItem.class = Outlook.OlObjectClass.olMail) Then
                    If (cmdbarbtn.Id = 356) Then
                        Exit For
                    End If
                End If
            Next

            If (TheItem.class = Outlook.OlObjectClass.olContact) Or (TheItem.class = Outlook.OlObjectClass.olMail) Then

                ' The button is added as temporary at Before = Index + 1, which puts it directly
                ' after the anchor control. For example, an anchor at index 5 puts Send Key File
                ' at 6.
                SendKeyFileContextButton = cmdbar.Controls.Add(Office.MsoControlType.msoControlButton, 1, , cmdbarbtn.Index + 1, True)
                SendKeyFileContextButton.Caption = "Send &Key File"
                SendKeyFileContextButton.Style = Office.MsoButtonStyle.msoButtonIconAndCaption
                SendKeyFileContextButton.BeginGroup = True

            End If

            ' The icon is copied from another command-bar button found by its tag, using CopyFace
            ' and PasteFace. Any failure is ignored, and the button keeps its default face.
            resultbtn = FindControlObj(Office.MsoControlType.msoControlButton, "f38d4577-84a1-45cb-a700-f78d1268b5d4")
            If Not resultbtn Is Nothing Then
                Try
                    resultbtn.CopyFace()
                    SendKeyFileContextButton.PasteFace()
                Catch
                End Try
                Marshal.ReleaseComObject(resultbtn)
            End If

            resultbtn = FindControlObj(Office.MsoControlType.msoControlButton, "91b5af23-9d94-4eff-b6ed-15caf45c1641")
            ' Decrypt Message is added only when the button found by this tag exists and is
            ' visible. If it exists but is hidden, it is released in the ElseIf branch.
            If Not resultbtn Is Nothing AndAlso resultbtn.Visible Then

                ' This insert uses the same Before position, so it pushes Send Key File down one
                ' place. In the example, Decrypt lands at 6 and Send Key File moves to 7.
                DecryptMessageContextButton = cmdbar.Controls.Add(Office.MsoControlType.msoControlButton, 1, , cmdbarbtn.Index + 1, True)
                DecryptMessageContextButton.Caption = "Decr&ypt Message"
                DecryptMessageContextButton.Style = Office.MsoButtonStyle.msoButtonIconAndCaption

                Try
                    resultbtn.CopyFace()
                    DecryptMessageContextButton.PasteFace()
                Catch
                End Try

                Marshal.ReleaseComObject(resultbtn)

                DecryptMessageContextButton.BeginGroup = True
                ' Decrypt now heads the group, so Send Key File stops starting a separator of its
                ' own. The class test mirrors the one that decided whether Send Key File was
                ' created.
                If (TheItem.class = Outlook.OlObjectClass.olContact) Or (TheItem.class = Outlook.OlObjectClass.olMail) Then SendKeyFileContextButton.BeginGroup = False

            ElseIf Not resultbtn Is Nothing Then
                Marshal.ReleaseComObject(resultbtn)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Ribbon counterpart of the command-bar insertion. Send Key File is shown only for contacts
    ''' and mail. The decrypt context entry follows whether the ExplorerRTDecryptMessage ribbon
    ''' button is currently visible.
    ''' </summary>
    Private Sub ExplorerRTContextMenuDisplay(ByVal Item As Object)
        Util.MyTrace(TraceLevel.Info, "")
        If (Item.class = Outlook.OlObjectClass.olContact) Or (Item.class = Outlook.OlObjectClass.olMail) Then
            ExplorerRTCSendKeyFile.Visible = True
        Else
            ExplorerRTCSendKeyFile.Visible = False
        End If
        If (ExplorerRTDecryptMessage.Visible) Then
            ExplorerRTCDecryptMessage.Visible = True
            ExplorerRTCDecryptMessage.Enabled = True
        Else
            ExplorerRTCDecryptMessage.Visible = False
            ExplorerRTCDecryptMessage.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Forwards to the explorer toolbar handler with Nothing as the sender, so that handler must
    ''' not depend on its sender argument.
    ''' </summary>
    Private Sub SendKeyFileContextButton_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles SendKeyFileContextButton.Click

        If Not (AddInEnabled) Then Return

        Util.MyTrace(TraceLevel.Info, "")

        ExplorerTBSendKeyFile_Click(Nothing)

    End Sub
    ''' <summary>
    ''' Forwards to the explorer toolbar handler, passing Nothing as the sender.
    ''' </summary>
    Private Sub ExplorerRTCSendKeyFile_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTCSendKeyFile.OnClick

        If Not (AddInEnabled) Then Return

        Util.MyTrace(TraceLevel.Info, "")

        ExplorerTBSendKeyFile_Click(Nothing)

    End Sub
    ''' <summary>
    ''' Forwards to the explorer decrypt handler, passing Nothing as the sender.
    ''' </summary>
    Private Sub ExplorerRTCDecryptMessage_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTCDecryptMessage.OnClick
        If Not (AddInEnabled) Then Return

        Util.MyTrace(TraceLevel.Info, "")

        ExplorerTBDecryptMessage_Click(Nothing)
    End Sub

    ''' <summary>
    ''' Appends a backslash only when one is missing, then adds the fixed name MyPublicKey.ptp. For
    ''' example, "C:\Temp" and "C:\Temp\" both give "C:\Temp\MyPublicKey.ptp".
    ''' </summary>
    Public Function PublicKeyFilePath(ByVal Path As String) As String

        If Not (Path.EndsWith("\")) Then Path = Path & "\"

        Util.MyTrace(TraceLevel.Info, Path & "MyPublicKey.ptp")

        Return (Path & "MyPublicKey.ptp")

    End Function

    ''' <summary>
    ''' Checking this box unchecks the attachments-only box, so the two are never both on.
    ''' Unchecking it leaves the other box as it was. UpdateContact runs in either case.
    ''' </summary>
    Private Sub InspectorRTContactEncryptAll_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTContactEncryptAll.OnClick

        Dim chkbox As AddinExpress.MSO.ADXRibbonCheckBox = DirectCast(sender, AddinExpress.MSO.ADXRibbonCheckBox)

        If chkbox.Pressed Then
            InspectorRTContactEncryptAttachments.Pressed = False
        End If

        Util.MyTrace(TraceLevel.Info, chkbox.Caption + "=" + chkbox.Pressed.ToString)

        UpdateContact()

    End Sub

    ''' <summary>
    ''' Mirror of the encrypt-all handler: checking this box clears InspectorRTContactEncryptAll,
    ''' and UpdateContact then runs with the new state.
    ''' </summary>
    Private Sub InspectorRTContactEncryptAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTContactEncryptAttachments.OnClick

        Dim chkbox As AddinExpress.MSO.ADXRibbonCheckBox = DirectCast(sender, AddinExpress.MSO.ADXRibbonCheckBox)

        If chkbox.Pressed Then
            InspectorRTContactEncryptAll.Pressed = False
        End If

        Util.MyTrace(TraceLevel.Info, chkbox.Caption + "=" + chkbox.Pressed.ToString)

        UpdateContact()

    End Sub

End Class
