Option Compare Text

Imports System.IO
Imports Outlook
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Partial Public Class AddinModule
	Inherits AddinExpress.MSO.ADXAddinModule

	''' <summary>
	''' Fetches the item by entry ID and traces its details. For a mail with attachments, it saves
	''' each selected .ptp attachment to PTPTempDirectory, has the external client decrypt it, and
	''' puts the result in place: MessageContent.ptp replaces the body, and any other .ptp file is
	''' swapped for its decrypted file. ForceDecrypt acts as if both decrypt toolbar buttons were
	''' down.
	''' </summary>
	Private Sub NewMail(ByVal entryIDCollection As String, Optional ByVal ForceDecrypt As Boolean = False)
		If Not AddInEnabled Then Return
		Dim DeCrypted As Boolean = False
		Dim Cancel As Boolean = False
		Dim objMail As Outlook.MailItem = Nothing
		Dim attachment1 As Outlook.Attachment = Nothing
		Dim names As New Collection
		Dim cnt As Integer = 1
		Dim opt As MessageBoxButtons = MessageBoxButtons.OK

		Try
			MyTrace(TraceLevel.Info, "")
			MyTrace(TraceLevel.Info, "Start-----------------------------------------------------------")
			MyTrace(TraceLevel.Info, "forcedc=" & ForceDecrypt.ToString)
			MyTrace(TraceLevel.Info, "ID     =" & entryIDCollection)
			Dim obj As Object
			Try
				' Only this one COM error code ends the call quietly after a trace. Any other code
				' is rethrown to the outer handler, which passes it to PostException.
				obj = OutLookNS.GetItemFromID(entryIDCollection)
			Catch comx As System.Runtime.InteropServices.COMException
				If comx.ErrorCode = &H80040111 Then
					MyTrace(TraceLevel.Info, comx.Message)
					Return
				Else
					Throw comx
				End If
			End Try
			MyTrace(TraceLevel.Info, "class  =" & System.Enum.GetName(GetType(OlObjectClass), obj.class))

			' Anything other than a mail item returns here, and nothing is saved.
			If Not obj.class = OlObjectClass.olMail Then Return
			System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
			' The item is fetched a second time, now typed as MailItem, after the untyped
			' reference has been released.
			Try
				objMail = OutLookNS.GetItemFromID(entryIDCollection)
			Catch comx As System.Runtime.InteropServices.COMException
				If comx.ErrorCode = &H80040111 Then
					MyTrace(TraceLevel.Info, comx.Message)
					Return
				Else
					Throw comx
				End If
			End Try

			' --- write some log information to the debug viewer
			MyTrace(TraceLevel.Info, "from   =" + objMail.SenderName + " (" + CType(objMail, Object).Senderemailaddress + ");to=" + objMail.To)
			MyTrace(TraceLevel.Info, "subj   =" & objMail.Subject)
			MyTrace(TraceLevel.Info, "format =" & System.Enum.GetName(GetType(OlEditorType), CType(objMail, Object).BodyFormat) & ";att=" & objMail.Attachments.Count.ToString)
			MyTrace(TraceLevel.Info, "folder =" + objMail.Parent.folderpath)
			MyTrace(TraceLevel.Info, "unread =" & objMail.UnRead.ToString)
			MyTrace(TraceLevel.Info, "created=" & objMail.CreationTime & ";sent=" & objMail.SentOn & ";recd=" & objMail.ReceivedTime)
			MyTrace(TraceLevel.Info, "size   =" & objMail.Size.ToString)
			MyTrace(TraceLevel.Info, "attachm=" & objMail.Attachments.Count.ToString)
			For index As Integer = 1 To objMail.UserProperties.Count
				Dim myUserDefinedProperty As Outlook.UserProperty
				myUserDefinedProperty = objMail.UserProperties.Item(index)
				MyTrace(TraceLevel.Info, myUserDefinedProperty.Name & "=" & myUserDefinedProperty.Value.ToString)
			Next

			If Not objMail.Attachments.Count = 0 Then
				' delete allready existing attachments 
				If Not My.Computer.FileSystem.DirectoryExists(PTPTempDirectory) Then
					My.Computer.FileSystem.CreateDirectory(PTPTempDirectory)
				Else
					ClearDirectory(PTPTempDirectory)
				End If
				For index As Integer = 1 To objMail.Attachments.Count
					attachment1 = objMail.Attachments.Item(index)
					Dim strFile As String
					Try
						' When PathName throws, strFile is Nothing, and it is used only in the
						' trace line below.
						strFile = attachment1.PathName
					Catch ' KLUDGE: if attachment is an embedded message
						strFile = Nothing
					End Try
					MyTrace(TraceLevel.Info, "att(" & attachment1.Index.ToString & ")=" & attachment1.FileName & "," & attachment1.DisplayName & "," & attachment1.Type.ToString & "," & attachment1.Position.ToString & "," & NullString(strFile))
					' The names are captured before any attachment is deleted or added, so the
					' loop below walks the original list while the Attachments collection changes.
					names.Add(attachment1.FileName)
				Next
				' only process the files with a name as ptp after the user has clicked on the button
				Do While cnt <= names.Count And Not Cancel
					For index As Integer = 1 To objMail.Attachments.Count
						attachment1 = objMail.Attachments.Item(index)
						If attachment1.FileName.Equals(names.Item(cnt)) Then Exit For
					Next
					' Example: report.ptp with only decrypt-body down is skipped, while
					' MessageContent.ptp in the same mail is decrypted.
					If ((ExplorerTBDecryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown) Or (ForceDecrypt)) And (Path.GetExtension(attachment1.FileName).Equals(".ptp", StringComparison.InvariantCultureIgnoreCase) And (Not attachment1.FileName.Equals("MessageContent.ptp", StringComparison.InvariantCultureIgnoreCase))) Or
					(attachment1.FileName.Equals("MessageContent.ptp", StringComparison.InvariantCultureIgnoreCase) And ((ExplorerTBDecryptBody.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown) Or (ForceDecrypt))) Then
						Dim strFile As String = PTPTempDirectory & Path.GetFileName(attachment1.FileName)
						MyTrace(TraceLevel.Info, "decrypting file=" & strFile)
						attachment1.SaveAsFile(strFile)
						' The sender's address and name go to the client joined by "|" before
						' decryption. If either call fails, the loop ends and later attachments
						' stay as they are.
						If Not RunProcess(VeldaVikExePath, "setsender", CType(objMail, Object).Senderemailaddress + "|" + objMail.SenderName, "", False, MessageBoxButtons.OK, DialogResult.OK, "") Then
							Cancel = True
							Exit Do
						End If
						If Not RunProcess(VeldaVikExePath, "decrypt-outlook", strFile, PTPTempDirectory, True, MessageBoxButtons.OK, DialogResult.OK, "") Then
							Cancel = True
							Exit Do
						End If

						' The encrypted attachment is deleted only after its decrypted file is
						' found. A missing file sets Cancel instead.
						Dim DeCryptedFile As String = GetNormalFileName(PTPTempDirectory, strFile)
						If File.Exists(DeCryptedFile) Then
							attachment1.Delete()
							If Path.GetFileName(strFile).Equals("MessageContent.ptp", StringComparison.InvariantCultureIgnoreCase) Then
								MyTrace(TraceLevel.Info, "replacing body")
								DeCrypted = True
								Dim str As String = My.Computer.FileSystem.ReadAllText(DeCryptedFile)
								' Text and RTF bodies take the text through Body, and HTML through
								' HTMLBody. Any other format leaves the body as it is.
								Select Case CType(objMail, Object).BodyFormat
									Case OlEditorType.olEditorText, OlEditorType.olEditorRTF
										objMail.Body = str
									Case OlEditorType.olEditorHTML
										objMail.HTMLBody = str
								End Select
							Else
								MyTrace(TraceLevel.Info, "replacing attachment")
								objMail.Attachments.Add(DeCryptedFile)
							End If

						Else
							Cancel = True
						End If
					End If
					cnt = cnt + 1
				Loop

				' Runs only when a body was decrypted and no step was cancelled. ptp32.png is
				' removed only when it is the first attachment; at any other position it is kept.
				If (Not Cancel) And DeCrypted Then
					MyTrace(TraceLevel.Info, "delete ptp32.png")
					For index As Integer = 1 To objMail.Attachments.Count
						attachment1 = objMail.Attachments.Item(index)
						If (attachment1.DisplayName.Equals("ptp32.png", StringComparison.InvariantCultureIgnoreCase) And (attachment1.Index = 1)) Then
							attachment1.Delete()
							Exit For
						End If
					Next
				End If
			End If
			' Every mail that reaches this point is saved, whether anything changed or not, and
			' even after a cancelled step.
			objMail.Save()
			System.Runtime.InteropServices.Marshal.ReleaseComObject(objMail)
		Catch ex As System.Exception
			PostException(ex)
		End Try
		MyTrace(TraceLevel.Info, "end-------------------------------------------------------------")
	End Sub ' NewMail
End Class
