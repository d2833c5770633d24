' Stores per-contact encryption preferences, keeps the encryption ribbon and toolbar controls in
' step, and finds the Outlook contact behind a message recipient. The contact split button's Tag
' picks one of three e-mail slots. UpdateContact turns that Tag into a property-name suffix, and
' FindContactInFolder reports a matched slot with the same suffix values ("", " 2", " 3"), so
' properties written for a slot can be found again for a recipient. FindContact runs a two-pass
' depth-first search starting at the session's root folders: pass one matches by display name and
' pass two by address. Option Compare Text makes plain = and <> string comparisons in this file
' case-insensitive, while the Equals calls state their own comparison.
Option Compare Text

#Region "Imports directives"
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports PTPsFuncs
Imports System.Security.Cryptography
Imports AddinExpress.MSO
#End Region

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Module-level variable declarations"

    ' The following variables are visible in all methods
    ' of the present class

#End Region

#Region "Now Encrypted"

    ''' <summary>
    ''' Saves the ribbon check boxes into user properties of the open contact, one set per e-mail
    ''' slot. The slot comes from the split button's Tag. Tag 0 or 1 gives no suffix, and tag 2 or 3
    ''' gives " 2" or " 3". For example, tag 2 writes "PTP Encrypt Contents 2".
    ''' </summary>
    Private Sub UpdateContact()
        Dim EmailIndex As String = String.Empty

        Dim NewContact As Outlook.ContactItem = Nothing
        Dim UserProp As Outlook.UserProperty = Nothing

        Util.MyTrace(TraceLevel.Info, OutLookNS.Application.ActiveInspector.Caption)
        ' Only a contact item is updated. For any other kind of item in the active inspector,
        ' nothing is written or saved.
        If OutLookNS.Application.ActiveInspector.CurrentItem.Class = Outlook.OlObjectClass.olContact Then
            NewContact = CType(OutLookNS.Application.ActiveInspector.CurrentItem, Outlook.ContactItem)
            If InspectorRTContactEmail.Tag > 1 Then
                EmailIndex = " "
                EmailIndex &= Me.InspectorRTContactEmail.Tag.ToString
            End If
            Util.MyTrace(TraceLevel.Info, "emailindex=" & EmailIndex)

            ' The "PTP Contact" property is created as empty text when missing, and an existing
            ' value is left as it is. The two yes/no properties below are overwritten on every
            ' call.
            UserProp = NewContact.UserProperties.Find("PTP Contact" & EmailIndex)
            If UserProp Is Nothing Then
                UserProp = NewContact.UserProperties.Add("PTP Contact" & EmailIndex, Outlook.OlUserPropertyType.olText)
                UserProp.Value = ""
            End If

            UserProp = NewContact.UserProperties.Find("PTP Encrypt Contents" & EmailIndex)
            If UserProp Is Nothing Then
                UserProp = NewContact.UserProperties.Add("PTP Encrypt Contents" & EmailIndex, Outlook.OlUserPropertyType.olYesNo)
            End If
            ' The Pressed state of each ribbon check box is copied into the slot's yes/no
            ' property, so the contact mirrors whatever the ribbon shows right now.
            UserProp.Value = Me.InspectorRTContactEncryptAll.Pressed

            UserProp = NewContact.UserProperties.Find("PTP Encrypt Attachments" & EmailIndex)
            If UserProp Is Nothing Then
                UserProp = NewContact.UserProperties.Add("PTP Encrypt Attachments" & EmailIndex, Outlook.OlUserPropertyType.olYesNo)
            End If
            UserProp.Value = Me.InspectorRTContactEncryptAttachments.Pressed

            ' Without Save, the added or changed user properties stay only on the open item and
            ' are not persisted.
            NewContact.Save()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the contact for a recipient and, through EmailIndex, reports which e-mail slot
    ''' matched. Returns Nothing when neither pass finds a match. Any exception is logged and also
    ''' yields Nothing. EmailIndex is written only when a match is found.
    ''' </summary>
    Private Function FindContact(ByVal Recipient As Outlook.Recipient, ByRef EmailIndex As String, Optional ByVal Folders As Outlook.Folders = Nothing) As Outlook.ContactItem
        Dim Contact As Outlook.ContactItem = Nothing

        Util.MyTrace(TraceLevel.Info, "name=" & Recipient.Name & ";addr=" & Recipient.Address)

        Try
            ' Pass one uses the default Pass of 1 (name match). The address-only pass runs only
            ' when the name pass finds nothing, so a display-name hit in any folder beats an
            ' address hit.
            Contact = FindContactFolders(Recipient, EmailIndex, Folders)
            If Contact Is Nothing Then
                Contact = FindContactFolders(Recipient, EmailIndex, Folders, 2)
            End If
        Catch ex As System.Exception
            Util.MyTrace(TraceLevel.Error, ex.ToString)
        End Try

        Return Contact
    End Function

    ''' <summary>
    ''' Walks the folder tree depth-first. Each contact folder is searched before the walk descends
    ''' into that folder's subfolders. The first contact found ends the whole walk. Indent only
    ''' widens the trace output, by two spaces per level.
    ''' </summary>
    Private Function FindContactFolders(ByVal Recipient As Outlook.Recipient, ByRef EmailIndex As String, Optional ByVal Folders As Outlook.Folders = Nothing, Optional ByVal Pass As Integer = 1, Optional ByVal Indent As Integer = 0) As Outlook.ContactItem
        Dim Contact As Outlook.ContactItem
        Dim Folder As Outlook.MAPIFolder
        Dim Exception As System.Exception

        ' Only the top-level call logs the pass and recipient. Recursive calls pass a non-zero
        ' Indent.
        If Indent = 0 Then
            Util.MyTrace(TraceLevel.Info, "pass=" & Pass.ToString & ";name=" & Recipient.Name & ";addr=" & Recipient.Address)
        End If

        ' A call without a Folders collection starts at the session's root folders, which is how
        ' FindContact begins the search.
        If Folders Is Nothing Then
            Folders = OutLookNS.Folders
        End If
        Folder = Folders.GetFirst
        While Not Folder Is Nothing
            ' Some folders can throw when their properties are read for the trace. The error is
            ' logged and the walk carries on with that folder.
            Try
                Util.MyTrace(TraceLevel.Verbose, Space(Indent + 1) & "folder=" & Folder.Name & ";itemtype=" & [Enum].GetName(GetType(Outlook.OlItemType), Folder.DefaultItemType))
            Catch Exception
                Util.MyTrace(TraceLevel.Info, Exception.ToString)
            End Try

            ' Only folders whose default item type is contact are searched for items. Other
            ' folders are still descended into below.
            If Folder.DefaultItemType = Outlook.OlItemType.olContactItem Then
                Contact = FindContactInFolder(Recipient, Folder, Pass, EmailIndex, Indent + 2)
                If Not Contact Is Nothing Then
                    Runtime.InteropServices.Marshal.ReleaseComObject(Folder)
                    Runtime.InteropServices.Marshal.ReleaseComObject(Folders)
                    Return Contact
                End If
            End If

            ' The recursive call gets the same Pass and EmailIndex, so a match deep in the tree
            ' sets the slot suffix for the original caller.
            If Not Folder.Folders Is Nothing Then
                Contact = FindContactFolders(Recipient, EmailIndex, Folder.Folders, Pass, Indent + 2)
                If Not Contact Is Nothing Then
                    Runtime.InteropServices.Marshal.ReleaseComObject(Folder)
                    Runtime.InteropServices.Marshal.ReleaseComObject(Folders)
                    Return Contact
                End If
            End If
            ' A folder that produced no match is released before the next sibling is fetched. On a
            ' match, the current folder and its collection are released before returning.
            Runtime.InteropServices.Marshal.ReleaseComObject(Folder)
            Folder = Folders.GetNext
        End While
        Runtime.InteropServices.Marshal.ReleaseComObject(Folders)
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans one folder's items for a contact that matches the recipient under the given pass. It
    ''' returns the first match and sets EmailIndex to "", " 2" or " 3" for e-mail slot 1, 2 or 3.
    ''' Slots are tried in that order, so the lowest matching slot wins.
    ''' </summary>
    Private Function FindContactInFolder(ByVal Recipient As Outlook.Recipient, ByVal Folder As Outlook.MAPIFolder, ByVal Pass As Integer, ByRef EmailIndex As String, Optional ByVal Indent As Integer = 0) As Outlook.ContactItem
        Dim Contact As Outlook.ContactItem
        Dim ContactItems As Outlook.Items
        Dim Item As Object

        Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "folder=" & Folder.Name & ";itemtype=" & [Enum].GetName(GetType(Outlook.OlItemType), Folder.DefaultItemType) & ";items=" & Folder.Items.Count.ToString & ";folders=" & Folder.Folders.Count.ToString & ";pass=" & Pass.ToString)
        ContactItems = Folder.Items
        Item = ContactItems.GetFirst
        While Not Item Is Nothing
            ' Items that are not contacts, such as distribution lists, are skipped.
            If Not Item.Class = Outlook.OlObjectClass.olContact Then
                Item = ContactItems.GetNext
            Else
                Contact = CType(Item, Outlook.ContactItem)

                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "  Contact: " & Contact.FullName)

                ' Slot 1 is always traced. Slots 2 and 3 are traced only when they have a display
                ' name.
                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "   Email1: " & Util.NullString(Contact.Email1DisplayName) & "|" & Util.NullString(Contact.Email1Address) & "|" & Util.NullString(Contact.Email1AddressType))
                If Not Contact.Email2DisplayName Is Nothing Then
                    Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "   Email2: " & Util.NullString(Contact.Email2DisplayName) & "|" & Util.NullString(Contact.Email2Address) & "|" & Util.NullString(Contact.Email2AddressType))
                End If
                If Not Contact.Email3DisplayName Is Nothing Then
                    Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "   Email3: " & Util.NullString(Contact.Email3DisplayName) & "|" & Util.NullString(Contact.Email3Address) & "|" & Util.NullString(Contact.Email3AddressType))
                End If

                ' Any pass other than 1 falls through to the address-only branch below.
                If Pass = 1 Then  ' force name match first before generic email match
                    ' A name match is tried only when the recipient's name differs from its
                    ' address. When the name is just the address, pass one cannot match, and the
                    ' recipient is left to the address pass.
                    If CBool((Not Recipient.Name.Equals(Recipient.Address, StringComparison.OrdinalIgnoreCase))) Then
                        ' In strict mode, the display name and the address must both match within
                        ' the same slot. For example, a recipient whose name matches slot 1 but
                        ' whose address matches only slot 2 is not a strict match.
                        If OutlookContactStrictMatch = True Then
                            If Util.NullString(Contact.Email1DisplayName).Equals(Recipient.Name, StringComparison.OrdinalIgnoreCase) AndAlso Util.NullString(Contact.Email1Address).Equals(Recipient.Address, StringComparison.OrdinalIgnoreCase) Then
                                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "namematch-1-strict")
                                EmailIndex = ""
                                Return Contact
                            ElseIf Util.NullString(Contact.Email2DisplayName).Equals(Recipient.Name, StringComparison.OrdinalIgnoreCase) AndAlso Util.NullString(Contact.Email2Address).Equals(Recipient.Address, StringComparison.OrdinalIgnoreCase) Then
                                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "namematch-2-strict")
                                EmailIndex = " 2"
                                Return Contact
                            ElseIf Util.NullString(Contact.Email3DisplayName).Equals(Recipient.Name, StringComparison.OrdinalIgnoreCase) AndAlso Util.NullString(Contact.Email3Address).Equals(Recipient.Address, StringComparison.OrdinalIgnoreCase) Then
                                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "namematch-3-strict")
                                EmailIndex = " 3"
                                Return Contact
                            End If
                        Else
                            ' In non-strict mode, the display name alone decides, ignoring case. A
                            ' recipient named "Sales Desk" matches a contact whose
                            ' Email2DisplayName is "sales desk" and returns " 2", even if the
                            ' addresses differ.
                            If Util.NullString(Contact.Email1DisplayName).Equals(Recipient.Name, StringComparison.OrdinalIgnoreCase) Then
                                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "namematch-1")
                                EmailIndex = ""
                                Return Contact
                            ElseIf Util.NullString(Contact.Email2DisplayName).Equals(Recipient.Name, StringComparison.OrdinalIgnoreCase) Then
                                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "namematch-2")
                                EmailIndex = " 2"
                                Return Contact
                            ElseIf Util.NullString(Contact.Email3DisplayName).Equals(Recipient.Name, StringComparison.OrdinalIgnoreCase) Then
                                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "namematch-3")
                                EmailIndex = " 3"
                                Return Contact
                            End If
                        End If
                    End If
                Else
                    ' The address pass ignores display names and compares each slot's address to
                    ' the recipient's address, ignoring case.
                    If Util.NullString(Contact.Email1Address).Equals(Recipient.Address, StringComparison.OrdinalIgnoreCase) Then
                        Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "emailmatch-1")
                        EmailIndex = ""
                        Return Contact
                    ElseIf Util.NullString(Contact.Email2Address).Equals(Recipient.Address, StringComparison.OrdinalIgnoreCase) Then
                        Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "emailmatch-2")
                        EmailIndex = " 2"
                        Return Contact
                    ElseIf Util.NullString(Contact.Email3Address).Equals(Recipient.Address, StringComparison.OrdinalIgnoreCase) Then
                        Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "emailmatch-3")
                        EmailIndex = " 3"
                        Return Contact
                    End If
                End If

                ' The iterator advances only after a contact that did not match, because a match
                ' returns above.
                Item = ContactItems.GetNext
            End If
        End While
        ' No contact in this folder matched under this pass, so the folder walk moves on.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first folder, in depth-first order, whose name equals FolderName ignoring case.
    ''' A parent is checked before its children, and children before later siblings. The returned
    ''' folder is not released here, so the caller holds it.
    ''' </summary>
    Private Function FindFolder(ByVal FolderName As String, Optional ByVal StartFolder As Outlook.MAPIFolder = Nothing, Optional ByVal Indent As Integer = 0) As Outlook.MAPIFolder
        Dim Folder As Outlook.MAPIFolder
        Dim Exception As System.Exception
        Dim Folders As Outlook.Folders

        If Indent = 0 Then
            Util.MyTrace(TraceLevel.Info, "targetfolder=" & FolderName)
        End If

        ' Without a start folder, the search begins at the session's root folders. Otherwise it
        ' begins at the start folder's subfolders, so the start folder itself is never compared.
        If StartFolder Is Nothing Then
            Folders = OutLookNS.Folders
            Folder = Folders.GetFirst
        Else
            Folders = StartFolder.Folders
            Folder = Folders.GetFirst
        End If
        While Not Folder Is Nothing
            Try
                Util.MyTrace(TraceLevel.Verbose, Space(Indent) & "folder=" & Folder.Name & ";desc=" & Folder.Description & ";itemtype=" & [Enum].GetName(GetType(Outlook.OlItemType), Folder.DefaultItemType) & ";defmsgcls=" & Folder.DefaultMessageClass)
            Catch Exception
                Util.MyTrace(TraceLevel.Info, Exception.ToString)
            End Try

            ' The name comparison uses the invariant culture, so the result does not depend on the
            ' user's locale.
            If Folder.Name.Equals(FolderName, System.StringComparison.InvariantCultureIgnoreCase) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(Folders)
                Return Folder
            End If
            If Not Folder.Folders Is Nothing Then
                ' The result of the subtree search replaces Folder. When the subtree has no match,
                ' the following GetNext still continues along this collection's own enumeration.
                Folder = FindFolder(FolderName, Folder, Indent + 2)
                If Not Folder Is Nothing Then
                    Runtime.InteropServices.Marshal.ReleaseComObject(Folders)
                    Return Folder
                End If
            End If

            Folder = Folders.GetNext
        End While
        ' Each level releases only its own Folders collection, whether or not it found a match.
        Runtime.InteropServices.Marshal.ReleaseComObject(Folders)
        Return Nothing
    End Function

#End Region

#Region "Explorer Commandbar Button Events"
    ''' <summary>
    ''' The context-menu decrypt reuses the toolbar handler with no sender. It does nothing while
    ''' the add-in is disabled.
    ''' </summary>
    Private Sub DecryptMessageContextButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles DecryptMessageContextButton.Click
        If AddInEnabled = False Then Exit Sub
        Util.MyTrace(TraceLevel.Info, "")
        ExplorerTBDecryptMessage_Click(Nothing)
    End Sub
    ''' <summary>
    ''' The sender's state is flipped between up and down. The new state is also written to the
    ''' ExplorerMBSaveOriginal field, which ExplorerRTAttachOriginal_OnClick also drives from the
    ''' ribbon.
    ''' </summary>
    Private Sub ExplorerMBSaveOriginal_Click(ByVal sender As Object) Handles ExplorerMBSaveOriginal.Click
        Dim ADXContrl As ADXCommandBarButton = sender
        If ADXContrl.State = ADXMsoButtonState.adxMsoButtonUp Then
            ADXContrl.State = ADXMsoButtonState.adxMsoButtonDown
            ExplorerMBSaveOriginal.State = ADXContrl.State
        Else
            ADXContrl.State = ADXMsoButtonState.adxMsoButtonUp
            ExplorerMBSaveOriginal.State = ADXContrl.State
        End If
        Util.MyTrace(TraceLevel.Info, ADXContrl.Caption & "=" & ADXContrl.State.ToString)
    End Sub
#End Region

#Region "Inspector events (ribbon, context and toolbar)"

#Region "RTB Click Handlers"
    ''' <summary>
    ''' The inspector is read before the AddInEnabled check, but it is used only after it. The
    ''' caption and item class are only traced, and the actual work is delegated to the explorer
    ''' decrypt handler with this sender.
    ''' </summary>
    Private Sub InspectorRTDecryptMessage_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTDecryptMessage.OnClick
        Dim ItemX As Object
        Dim InspectorX As Outlook.Inspector = OutlookApp.ActiveInspector

        If AddInEnabled = False Then Exit Sub
        Util.MyTrace(TraceLevel.Info, InspectorX.Caption)
        ItemX = InspectorX.CurrentItem()
        Util.MyTrace(TraceLevel.Info, "item class=" & System.[Enum].GetName(GetType(Outlook.OlObjectClass), ItemX.class))

        ExplorerTBDecryptMessage_Click(sender)

    End Sub

    ''' <summary>
    ''' This is the toolbar twin of InspectorRTDecryptMessage_OnClick and follows the same
    ''' trace-then-delegate path.
    ''' </summary>
    Private Sub InspectorTBDecryptMessage_Click(ByVal sender As Object) Handles InspectorTBDecryptMessage.Click
        Dim ItemX As Object
        Dim InspectorX As Outlook.Inspector = OutlookApp.ActiveInspector

        If AddInEnabled = False Then Exit Sub
        Util.MyTrace(TraceLevel.Info, InspectorX.Caption)
        ItemX = InspectorX.CurrentItem()
        Util.MyTrace(TraceLevel.Info, "item class=" & System.[Enum].GetName(GetType(Outlook.OlObjectClass), ItemX.class))

        ExplorerTBDecryptMessage_Click(sender)

    End Sub
    ''' <summary>
    ''' Each slot menu button copies its caption and Tag onto the split button. This makes the split
    ''' button's Tag the slot that UpdateContact will write, and the display is then refreshed for
    ''' that slot.
    ''' </summary>
    Private Sub InspectorRTContactEmail1_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTContactEmail1.OnClick
        Dim Button As ADXRibbonButton
        Button = sender
        Util.MyTrace(TraceLevel.Info, Button.Caption & ";tag=" & Button.Tag.ToString)
        Me.InspectorRTContactEmail.Caption = Button.Caption
        Me.InspectorRTContactEmail.Tag = Button.Tag
        DisplayContactProperties(OutLookNS.Application.ActiveInspector())
    End Sub

    Private Sub InspectorRTContactEmail2_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTContactEmail2.OnClick
        Dim Button As ADXRibbonButton
        Button = sender
        Util.MyTrace(TraceLevel.Info, Button.Caption & ";tag=" & Button.Tag.ToString)
        Me.InspectorRTContactEmail.Caption = Button.Caption
        Me.InspectorRTContactEmail.Tag = Button.Tag
        DisplayContactProperties(OutLookNS.Application.ActiveInspector())
    End Sub

    Private Sub InspectorRTContactEmail3_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTContactEmail3.OnClick
        Dim Button As ADXRibbonButton
        Button = sender
        Util.MyTrace(TraceLevel.Info, Button.Caption & ";tag=" & Button.Tag.ToString)
        Me.InspectorRTContactEmail.Caption = Button.Caption
        Me.InspectorRTContactEmail.Tag = Button.Tag
        DisplayContactProperties(OutLookNS.Application.ActiveInspector())
    End Sub

    ''' <summary>
    ''' Clicking the split button itself cycles through the three slots. A Tag of 0 counts as slot
    ''' 1, and the value wraps after 3. For example, Tag 3 becomes 4, wraps to 1 and picks menu item
    ''' 0. Tag 0 becomes 1 and then 2, and picks menu item 1.
    ''' </summary>
    Private Sub InspectorRTContactEmail_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTContactEmail.OnClick
        Dim nextButton As ADXRibbonSplitButton
        Dim currentTag As Integer
        Dim nextButtonTo As ADXRibbonButton = Nothing

        nextButton = sender
        Util.MyTrace(TraceLevel.Info, nextButton.Caption & ";tag=" & nextButton.Tag.ToString)
        If InspectorRTContactEmail.Tag = 0 Then
            InspectorRTContactEmail.Tag = 1
        End If
        currentTag = InspectorRTContactEmail.Tag
        currentTag = currentTag + 1
        If currentTag > 3 Then
            currentTag = 1
        End If
        ' The menu item index is the new slot minus one. The Tag copied onto the split button
        ' comes from that menu button rather than from currentTag.
        nextButtonTo = CType(InspectorRTContactEmailMenu.Controls.Item(currentTag - 1), ADXRibbonButton)
        Me.InspectorRTContactEmail.Caption = nextButtonTo.Caption
        Me.InspectorRTContactEmail.Tag = nextButtonTo.Tag
        DisplayContactProperties(OutLookNS.Application.ActiveInspector())
    End Sub

#End Region

#Region "Explorer Click Handlers"
    ''' <summary>
    ''' Encrypt contents and encrypt attachments exclude each other, on both the ribbon and the
    ''' toolbar. When contents is turned off and attachments is also off, encrypt images is cleared
    ''' too, so images is never left on alone.
    ''' </summary>
    Private Sub ExplorerRTEncryptContents_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTEncryptContents.OnClick
        If pressed Then
            ExplorerRTEncryptAttachments.Pressed = False
            ExplorerTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonDown
            ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonUp
        Else
            ExplorerTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonUp
            If Not (ExplorerRTEncryptAttachments.Pressed) Then
                ExplorerRTEncryptImages.Pressed = False
                ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
            End If
        End If
        Util.MyTrace(TraceLevel.Info, sender.caption + "=" + pressed.ToString)
    End Sub

    ''' <summary>
    ''' This mirrors the contents handler. Pressing attachments clears contents, and releasing it
    ''' clears images unless contents is still on.
    ''' </summary>
    Private Sub ExplorerRTEncryptAttachments_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTEncryptAttachments.OnClick
        If pressed Then
            ExplorerRTEncryptContents.Pressed = False
            ExplorerTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonUp
            ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown
        Else
            ExplorerTBEncryptContents.State = ADXMsoButtonState.adxMsoButtonUp
            ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonUp
            If Not (ExplorerRTEncryptContents.Pressed) Then
                ExplorerRTEncryptImages.Pressed = False
                ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
            End If
        End If
        Util.MyTrace(TraceLevel.Info, sender.caption + "=" + pressed.ToString)
    End Sub

    ''' <summary>
    ''' Turning on encrypt images when neither contents nor attachments is on also turns on
    ''' attachments. Images is never enabled without one of the two.
    ''' </summary>
    Private Sub ExplorerRTEncryptImages_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTEncryptImages.OnClick
        If pressed Then
            ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonDown
            If Not (ExplorerRTEncryptContents.Pressed) And Not (ExplorerRTEncryptAttachments.Pressed) Then
                ExplorerTBEncryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown
                ExplorerRTEncryptAttachments.Pressed = True
            End If
        Else
            ExplorerTBEncryptImages.State = ADXMsoButtonState.adxMsoButtonUp
        End If
        Util.MyTrace(TraceLevel.Info, sender.caption + "=" + pressed.ToString)
    End Sub
    ''' <summary>
    ''' The decrypt-body and decrypt-attachments toggles only mirror their ribbon state onto the
    ''' matching toolbar buttons.
    ''' </summary>
    Private Sub ExplorerRTDecryptBody_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTDecryptBody.OnClick
        If pressed Then
            ExplorerTBDecryptBody.State = ADXMsoButtonState.adxMsoButtonDown
        Else
            ExplorerTBDecryptBody.State = ADXMsoButtonState.adxMsoButtonUp
        End If
        Util.MyTrace(TraceLevel.Info, sender.caption + "=" + pressed.ToString)
    End Sub
    Private Sub ExplorerRTDecryptAttachments_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTDecryptAttachments.OnClick
        If pressed Then
            ExplorerTBDecryptAttachments.State = ADXMsoButtonState.adxMsoButtonDown
        Else
            ExplorerTBDecryptAttachments.State = ADXMsoButtonState.adxMsoButtonUp
        End If
        Util.MyTrace(TraceLevel.Info, sender.caption + "=" + pressed.ToString)
    End Sub
    ''' <summary>
    ''' This is bound to ExplorerRTSaveOriginal. It mirrors the ribbon toggle onto
    ''' ExplorerMBSaveOriginal, the same button that ExplorerMBSaveOriginal_Click toggles.
    ''' </summary>
    Private Sub ExplorerRTAttachOriginal_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTSaveOriginal.OnClick
        If pressed Then
            ExplorerMBSaveOriginal.State = ADXMsoButtonState.adxMsoButtonDown
        Else
            ExplorerMBSaveOriginal.State = ADXMsoButtonState.adxMsoButtonUp
        End If
        Util.MyTrace(TraceLevel.Info, sender.caption + "=" + pressed.ToString)
    End Sub

    ''' <summary>
    ''' These ribbon buttons trace their caption and forward to the matching toolbar click handler,
    ''' so ribbon and toolbar share a single code path.
    ''' </summary>
    Private Sub ExplorerRTSendKeyFile_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTSendKeyFile.OnClick
        Util.MyTrace(TraceLevel.Info, sender.caption)
        ExplorerTBSendKeyFile_Click(sender)
    End Sub
    Private Sub ExplorerRTDecryptMessage_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTDecryptMessage.OnClick
        Util.MyTrace(TraceLevel.Info, sender.caption)
        ExplorerTBDecryptMessage_Click(sender)
    End Sub

    Private Sub ExplorerRTLabel_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean) Handles ExplorerRTLabel.OnClick
        Util.MyTrace(TraceLevel.Info, sender.caption)
        ExplorerTBLabel_Click(sender)
    End Sub

#End Region


#End Region

End Class
