' Reacts to Outlook inspector activation and new mail, sets up the encryption toolbar, menu and
' ribbon buttons for sent mail, unsent mail and contacts, and drives an external client process
' that does the encryption work. RunProcess starts the client when none is running, waits on named
' events that the client signals, then sends an operation through a remoting proxy and waits on
' the shared "PTPOutLook" event for it to finish. The client's results are copied back into module
' fields such as ResultMessage, ClientVersion and the message replacement texts. MsgBox and
' MsgBoxNoWait report outcomes to the user. Option Compare Text makes the "=" string comparisons
' below case-insensitive.
Option Compare Text

#Region " Imports "

Imports System.IO
Imports System.Runtime.Remoting
Imports System.Threading
Imports System.Windows.Forms

Imports AddinExpress.MSO
Imports System.Collections.ObjectModel
Imports Microsoft.Win32

#End Region

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " Private Variables "
#End Region

#Region " Properties "

#Region " Explorer Toolbar Properties "
#End Region

#Region " Inspector Toolbar Properties "

#End Region

#Region " Inspector Context Menu Properties "
#End Region

#Region " Inspector Ribbon Properties "
#End Region

#End Region

#Region " Events "

        ''' <summary>
        ''' Fires each time an inspector window is activated, so the same window can pass through
        ''' here many times. The settings for unsent mail are applied only on the first pass, and
        ''' contact settings are reloaded on every pass.
        ''' </summary>
        Private Sub OutlookEvents_InspectorActivate(ByVal sender As Object, ByVal inspector As Object, ByVal folderName As String) Handles OutlookEvents.InspectorActivate
            Dim OutlookInspector As Outlook.Inspector = CType(inspector, Outlook.Inspector)
            Dim OutLookMailItem As Outlook.MailItem = Nothing

            If Not AddInEnabled Then Exit Sub

            ' The trace runs after the enabled check, so disabled add-ins log nothing here.
            Util.MyTrace(TraceLevel.Info, "item class=" + System.Enum.GetName(GetType(Outlook.OlObjectClass), OutlookInspector.CurrentItem.Class) + ",editor=" + OutlookInspector.EditorType.ToString() + ",caption=" + OutlookInspector.Caption + ",iswordmail=" + OutlookInspector.IsWordMail().ToString())

            ' The tab is looked up by its control id on every activation and stored in
            ' InspectorRibbonTab for use by other members of the module.
            InspectorRibbonTab = CType(FindRibbonControl("adxRibbonTab_d932474277794246b83f5dc32feb971c"), AddinExpress.MSO.ADXRibbonTab)

            If OutlookInspector.CurrentItem.Class = Outlook.OlObjectClass.olMail Then
                OutLookMailItem = CType(OutlookInspector.CurrentItem, Outlook.MailItem)
                ' Sent mail is shown in read mode: the encrypt buttons are hidden because
                ' encryption applies only to outgoing mail, and the send-key-file buttons are
                ' shown.
                If OutLookMailItem.Sent Then
                    Util.MyTrace(TraceLevel.Info, "initialize toolbar/menu/ribbon for read")
                    InspectorTBEncryptContents.Visible = False
                    InspectorTBEncryptAttachments.Visible = False
                    InspectorTBEncryptImages.Visible = False
                    InspectorTBSendKeyFile.Visible = True
                    InspectorMBSendKeyFile.Visible = True
                Else
                    ' An empty Description marks a toolbar that has not been set up yet. Setting
                    ' it to "Set" means later activations skip this block, so a user's toggles on
                    ' the compose window are not overwritten by the explorer defaults.
                    If InspectorToolBar.Description.Length = 0 Then
                        Util.MyTrace(TraceLevel.Info, "initialize toolbar/menu/ribbon for send")
                        InspectorToolBar.Description = "Set"
                        ' The explorer toolbar states are the defaults, copied to the inspector
                        ' toolbar, the menu and the ribbon so all three agree when composing
                        ' starts.
                        InspectorTBEncryptContents.State = ExplorerTBEncryptContents.State
                        InspectorTBEncryptAttachments.State = ExplorerTBEncryptAttachments.State
                        InspectorTBEncryptImages.State = ExplorerTBEncryptImages.State
                        InspectorMBEncryptContents.State = ExplorerTBEncryptContents.State
                        InspectorMBEncryptAttachments.State = ExplorerTBEncryptAttachments.State
                        InspectorMBEncryptImages.State = ExplorerTBEncryptImages.State
                        ' Ribbon toggles take a Boolean, so the explorer button state is converted
                        ' rather than assigned directly.
                        InspectorRTEncryptContents.Pressed = CType(ExplorerTBEncryptContents.State, Boolean)
                        InspectorRTEncryptAttachments.Pressed = CType(ExplorerTBEncryptAttachments.State, Boolean)
                        InspectorRTEncryptImages.Pressed = CType(ExplorerTBEncryptImages.State, Boolean)
                        ResponseRTEncryptContents.Pressed = False
                        ResponseRTEncryptAttachments.Pressed = False
                        ResponseRTEncryptImages.Pressed = False
                        InspectorTBEncryptContents.Visible = True
                        InspectorTBEncryptAttachments.Visible = True
                        InspectorTBEncryptImages.Visible = True
                        InspectorTBSendKeyFile.Visible = False
                        InspectorMBSendKeyFile.Visible = False
                    End If
                End If
            End If

            ' Contacts get the read-mode toolbar layout and ribbon toggles for their stored
            ' encryption preferences.
            If OutlookInspector.CurrentItem.Class = Outlook.OlObjectClass.olContact Then
                InspectorTBEncryptContents.Visible = False
                InspectorTBEncryptAttachments.Visible = False
                InspectorTBEncryptImages.Visible = False
                InspectorTBSendKeyFile.Visible = True
                InspectorMBSendKeyFile.Visible = True

                InspectorRTContactEncryptAll.Pressed = False
                InspectorRTContactEncryptAttachments.Pressed = False
                ' The first entry of the contact e-mail menu is chosen as the current address. Its
                ' Tag carries the address number that DisplayContactProperties uses to build
                ' property names, so the menu must have at least one button.
                Dim ribbonbutton As AddinExpress.MSO.ADXRibbonButton = CType(InspectorRTContactEmailMenu.Controls.Item(0), AddinExpress.MSO.ADXRibbonButton)
                InspectorRTContactEmail.Caption = ribbonbutton.Caption
                InspectorRTContactEmail.Tag = ribbonbutton.Tag
                DisplayContactProperties(OutlookInspector)
            End If


        End Sub

        ''' <summary>
        ''' Loads the contact's saved encryption choices for the currently selected e-mail address
        ''' into the two contact ribbon toggles.
        ''' </summary>
        Private Sub DisplayContactProperties( _
          ByVal OutLookInspector As Outlook.Inspector)
            Dim OutLookContactItem As Outlook.ContactItem = Nothing
            Dim OutLookModifiedCustomUserProperty As Outlook.UserProperty = Nothing
            Dim EmailIndex As String = ""

            ' Only addresses numbered above 1 get a suffix. For example, Tag 2 gives " 2" and the
            ' property "PTP Encrypt Contents 2", while Tag 1 looks up plain "PTP Encrypt
            ' Contents".
            If InspectorRTContactEmail.Tag > 1 Then
                EmailIndex = " " + InspectorRTContactEmail.Tag.ToString()
            End If
            Util.MyTrace(TraceLevel.Info, "emailindex=" + EmailIndex)
            OutLookContactItem = CType(OutLookInspector.CurrentItem, Outlook.ContactItem)

            OutLookModifiedCustomUserProperty = OutLookContactItem.UserProperties.Find("PTP Encrypt Contents" + EmailIndex)
            ' Only a yes/no property counts. A missing property, or one of another type, leaves
            ' the toggle off.
            If Not (OutLookModifiedCustomUserProperty Is Nothing) _
              AndAlso OutLookModifiedCustomUserProperty.Type = Outlook.OlUserPropertyType.olYesNo _
              Then
                Util.MyTrace(TraceLevel.Info, OutLookModifiedCustomUserProperty.Name + "=" + OutLookModifiedCustomUserProperty.Value.ToString())
                InspectorRTContactEncryptAll.Pressed = CType(OutLookModifiedCustomUserProperty.Value, Boolean)
            Else
                InspectorRTContactEncryptAll.Pressed = False
            End If

            ' Same lookup for the attachments flag, using the same address suffix.
            OutLookModifiedCustomUserProperty = OutLookContactItem.UserProperties.Find("PTP Encrypt Attachments" + EmailIndex)
            If Not (OutLookModifiedCustomUserProperty Is Nothing) _
              AndAlso OutLookModifiedCustomUserProperty.Type = Outlook.OlUserPropertyType.olYesNo _
              Then
                Util.MyTrace(TraceLevel.Info, OutLookModifiedCustomUserProperty.Name + "=" + OutLookModifiedCustomUserProperty.Value.ToString())
                InspectorRTContactEncryptAttachments.Pressed = CType(OutLookModifiedCustomUserProperty.Value, Boolean)
            Else
                InspectorRTContactEncryptAttachments.Pressed = False
            End If

        End Sub

        ''' <summary>
        ''' Within this class, this name hides Visual Basic's own MsgBox. It logs the message,
        ''' converts it to RTF for MessageForm and returns the form's dialog result.
        ''' </summary>
        Private Function MsgBox( _
          ByVal Message As String, _
          Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.Information, _
          Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK) As MessageBoxButtons

            Util.MyTrace(TraceLevel.Info, Message)
            Message = Util.RtfText(Message)
            Dim Timeout As Integer = 0

            ' For OKCancel and YesNoCancel prompts, explanations of the buttons are appended using
            ' RTF bold markers (\b, \b0), and a timeout of 10 is passed to the form. Other button
            ' sets get no timeout (0).
            If Buttons = MessageBoxButtons.OKCancel Then
                Message += vbCrLf + vbCrLf + "Click \b OK \b0 to send the message \b WITHOUT \b0 encryption."
                Timeout = 10
            End If

            If Buttons = MessageBoxButtons.YesNoCancel Then
                Message += vbCrLf + vbCrLf + "Click \b Yes \b0 to send the message \b WITHOUT \b0 encryption."
                Message += vbCrLf + vbCrLf + "Click \b No \b0 to send the message as a \b Self-Decrypting \b0 file."
                Timeout = 10
            End If

            Dim mf As MessageForm
            mf = New MessageForm(Message, Icon, Buttons, Util.AssemblyTitle(True), Timeout)
            ' When the active inspector uses the Word editor, the form is forced on top so it is
            ' not hidden behind the compose window.
            If Not OutlookApp.ActiveInspector Is Nothing AndAlso OutlookApp.ActiveInspector.IsWordMail() Then mf.TopMost = True
            MsgBox = CType(mf.ShowDialog(), MessageBoxButtons)

        End Function

        ''' <summary>
        ''' Shows a standard MessageBox with plain text, with no RTF conversion and no timeout. Only
        ''' OKCancel gets an added note, and that note has no bold markers.
        ''' </summary>
        Private Function MsgBoxNoWait( _
          ByVal Message As String, _
          Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.Information, _
          Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK _
          ) As MessageBoxButtons

            Util.MyTrace(TraceLevel.Info, Message)
            If Buttons = MessageBoxButtons.OKCancel Then
                Message += vbCrLf + vbCrLf + "Click OK to send the message WITHOUT encryption."
            End If

            MsgBoxNoWait = CType(MessageBox.Show(Message, Util.AssemblyTitle(True), Buttons, Icon, MessageBoxDefaultButton.Button1), MessageBoxButtons)

        End Function

        ''' <summary>
        ''' Makes sure the client process is running and, when Operation is given, passes the
        ''' operation to it. It returns False if the client fails to start, if remoting fails or if
        ''' the client reports a nonzero error code. Buttons, ResultButton and SfxPassword are
        ''' ByRef: the caller's button choice comes back in ResultButton, and the client's password
        ''' value comes back in SfxPassword.
        ''' </summary>
        Private Function RunProcess( _
          ByVal ExeFile As String, _
          Optional ByVal Operation As String = "", _
          Optional ByVal TargetList As String = "", _
          Optional ByVal TargetFolder As String = "", _
          Optional ByVal Execute As Boolean = False, _
          Optional ByRef Buttons As MessageBoxButtons = MessageBoxButtons.OK, _
          Optional ByRef ResultButton As System.Windows.Forms.DialogResult = DialogResult.OK, _
          Optional ByRef SfxPassword As String = "") As Boolean

            Dim Params As String = ""
            Dim ProcessEx() As Process
            Dim WaitHandleArray(1) As EventWaitHandle
            Dim MessageReplacementArray() As String
            Dim Timeout As Integer
            Dim ExitLoop As Boolean
            Dim Result As Boolean
            Dim SignalReceived As Integer
            Dim MessageReplacement As String = Nothing

            Util.MyTrace(TraceLevel.Info, Util.AssemblyProduct() + ";op=" + Operation + ";ex=" + Execute.ToString() + ";targetfolder=" + TargetFolder + ";targetlist=" + TargetList)
            ResultMessage = ""
            Result = True

            Try

                ' The named manual-reset event "PTPOutLook" is shared with the client process. It
                ' is created once and kept in WaitHandle, and it is reset so that a signal left
                ' from an earlier call is not taken as the new one.
                If (WaitHandle Is Nothing) Then
                    Util.MyTrace(TraceLevel.Info, "creating wait handle")
                    WaitHandle = New EventWaitHandle(False, EventResetMode.ManualReset, "PTPOutLook")
                Else
                    WaitHandle.Reset()
                End If

                ' The client is found by process name, which equals the assembly product name.
                ProcessEx = Process.GetProcessesByName(Util.AssemblyProduct())
                Util.MyTrace(TraceLevel.Info, "Existingprocess.Length=" + ProcessEx.Length.ToString())
                ' When no client is running, it is started with "/lo". A second named event,
                ' "PTPOutLookStartFailed", lets the client report a failed start separately from a
                ' timeout.
                If ProcessEx.Length = 0 Then
                    Params = "/lo"
                    Dim StartInfo As ProcessStartInfo = New ProcessStartInfo(ExeFile, Params)
                    StartInfo.ErrorDialog = True
                    StartInfo.UseShellExecute = False
                    WaitHandleArray(0) = WaitHandle
                    WaitHandleArray(1) = New EventWaitHandle(False, EventResetMode.ManualReset, "PTPOutLookStartFailed")
                    WaitHandleArray(1).Reset()
                    Util.MyTrace(TraceLevel.Info, "starting: " + ExeFile + " " + Params)
                    Process.Start(StartInfo)
                    ' The registry value is in seconds, with a default of 45. With the default,
                    ' the wait is 45 * 1000 = 45000 ms.
                    Timeout = UserRegistryKey.GetValue("ClientStartTimeout", 45) * 1000
                    Util.MyTrace(TraceLevel.Info, "waiting for client start(" + Timeout.ToString() + ")")
                    ' WaitAny returns 0 when the client signals it is ready and 1 when it signals
                    ' a failed start. On a timeout it returns WaitHandle.WaitTimeout, which falls
                    ' to the last branch.
                    SignalReceived = Threading.WaitHandle.WaitAny(WaitHandleArray, Timeout, False)
                    Util.MyTrace(TraceLevel.Info, "signal recd=" + SignalReceived.ToString())
                    If SignalReceived = 0 Then
                        ' success
                    ElseIf SignalReceived = 1 Then
                        ' The early returns still run the Finally block, which closes the
                        ' start-failure event.
                        ResultButton = MsgBox(Util.AssemblyTitle(True) & " Client did not start correctly." & vbCrLf & vbCrLf & "See Client screen for more information.", MessageBoxIcon.Warning, Buttons)
                        Return False
                    Else
                        ResultButton = MsgBox(Util.AssemblyTitle(True) & " Client did not start." & vbCrLf & vbCrLf & "Encryption disabled.", MessageBoxIcon.Warning, Buttons)
                        Return False
                    End If
                    WaitHandleArray(1).Close()
                    ProcessEx = Process.GetProcessesByName(Util.AssemblyProduct())
                End If
                Util.MyTrace(TraceLevel.Info, ProcessEx(0).ProcessName + " active id=" + ProcessEx(0).Id.ToString())

                ' With no operation, the call only ensures that the client is running. This return
                ' also skips the replacement-text parsing, so those fields keep their earlier
                ' values.
                If Operation.Length = 0 Then
                    Util.MyTrace(TraceLevel.Info, "end=" + Result.ToString())
                    Return Result
                End If

                ' The event is reset again so that only the signal for this operation ends the
                ' wait.
                WaitHandle.Reset()
                Try
                    ' Remoting can be configured only once per application domain, and a second
                    ' Configure call throws. The Catch below then repeats the same proxy steps
                    ' without configuring. Any other exception in this block also leads to that
                    ' retry, which sends the operation a second time.
                    RemotingConfiguration.Configure(DalveLixDllPath + ".config", False)
                    Util.MyTrace(TraceLevel.Info, "remoting configuration completed")

                    ' The password is set on the proxy before the operation starts, so the client
                    ' can read it.
                    Dim rt As New RemotingProxy.RemoteAccess()
                    rt.SfxPassword = SfxPassword
                    rt.SetContextMenuOperation(Operation, TargetList, TargetFolder, Execute)
                    If Execute Then
                        Util.MyTrace(TraceLevel.Info, "waiting for client")
                        ' The wait runs in 3-second slices so that a client which exits without
                        ' signalling raises an exception instead of blocking Outlook forever.
                        Do
                            ExitLoop = WaitHandle.WaitOne(3000, False)
                            If Not ExitLoop AndAlso ProcessEx(0).HasExited Then
                                Throw New Exception("Unexpected client process termination.")
                            End If
                        Loop Until ExitLoop
                        ' Once the event is signalled, the client's results are read from the
                        ' proxy. A nonzero code is an error, and the client's message is shown to
                        ' the user.
                        SignalReceived = rt.LastErrorCode
                        Util.MyTrace(TraceLevel.Info, "signal recd, code=" + SignalReceived.ToString())
                        ResultMessage = rt.LastErrorMessage
                        SfxPassword = rt.SfxPassword
                        MessageReplacement = rt.MessageReplacment
                        ClientVersion = rt.ClientVersion
                        ClientCopyRight = rt.ClientCopyRight
                        If SignalReceived <> 0 Then
                            ResultButton = MsgBox(ResultMessage, MessageBoxIcon.Error, Buttons)
                            Result = False
                        End If
                    End If

                Catch ex2 As Exception
                    ' Same sequence as above for when remoting is already configured. A failure
                    ' here goes to the outer handler.
                    Try
                        Util.MyTrace(TraceLevel.Info, "remoting already configured")
                        Dim rt As New RemotingProxy.RemoteAccess()
                        rt.SfxPassword = SfxPassword
                        rt.SetContextMenuOperation(Operation, TargetList, TargetFolder, Execute)
                        If Execute Then
                            Util.MyTrace(TraceLevel.Info, "waiting for client")
                            Do
                                ExitLoop = WaitHandle.WaitOne(3000, False)
                                If Not ExitLoop AndAlso ProcessEx(0).HasExited Then
                                    Throw New Exception("Unexpected client process termination.")
                                End If
                            Loop Until ExitLoop
                            SignalReceived = rt.LastErrorCode
                            Util.MyTrace(TraceLevel.Info, "signal recd, code=" + SignalReceived.ToString())
                            ResultMessage = rt.LastErrorMessage
                            SfxPassword = rt.SfxPassword
                            MessageReplacement = rt.MessageReplacment
                            ClientVersion = rt.ClientVersion
                            ClientCopyRight = rt.ClientCopyRight
                            If SignalReceived <> 0 Then
                                ResultButton = MsgBox(ResultMessage, MessageBoxIcon.Error, Buttons)
                                Result = False
                            End If
                        End If
                    Catch ex3 As Exception
                        Throw ex3
                    End Try
                End Try

            Catch ex As Exception
                ' Any failure talking to the client is logged in the Application event log and
                ' reported as "did not respond", and encryption is treated as unavailable.
                Util.WriteToEventLog(ex.ToString(), EventLogEntryType.Error, "", "Application")
                ResultButton = MsgBox(Util.AssemblyTitle(True) & " Client did not respond." & vbCrLf & vbCrLf & "Encryption disabled." & vbCrLf & vbCrLf & "See Application Event Log for more information.", MessageBoxIcon.Error, Buttons)
                Result = False
            Finally
                ' The start-failure event exists only when this call started the client, so it is
                ' closed only in that case.
                If WaitHandleArray(1) IsNot Nothing Then WaitHandleArray(1).Close()
            End Try

            ' The client's replacement text has the form "html|text|sfx", and missing parts fall
            ' back to the first part. For example, "A|B" gives html A, text B and sfx A. When the
            ' text is empty, the html, text and sfx values are all cleared.
            If MessageReplacement Is Nothing OrElse MessageReplacement.Length = 0 Then
                PTPMessageReplacementHtml = ""
                PTPMessageReplacementText = ""
                PTPSfxMessageReplacementText = ""
            Else
                MessageReplacementArray = MessageReplacement.Split("|"c)
                PTPMessageReplacementHtml = MessageReplacementArray(0).Replace("(c)", "©")
                If MessageReplacementArray.Length > 1 Then
                    PTPMessageReplacementText = MessageReplacementArray(1)
                Else
                    PTPMessageReplacementText = MessageReplacementArray(0)
                End If
                If MessageReplacementArray.Length > 2 Then
                    PTPSfxMessageReplacementText = MessageReplacementArray(2)
                Else
                    PTPSfxMessageReplacementText = MessageReplacementArray(0)
                End If
                Util.MyTrace(TraceLevel.Verbose, "replacementhtml=" + PTPMessageReplacementHtml)
                Util.MyTrace(TraceLevel.Verbose, "replacementtext=" + PTPMessageReplacementText)
                Util.MyTrace(TraceLevel.Verbose, "sfxreplacementtext=" + PTPSfxMessageReplacementText)
            End If

            Util.MyTrace(TraceLevel.Info, "end=" + Result.ToString())
            Return Result

        End Function

        ''' <summary>
        ''' Directory is joined by plain concatenation, so it must end with a path separator. The
        ''' .ptp file is preferred, then the .ptx file. For example, "dir\" and "report.doc" give
        ''' "dir\report.ptp" if that file exists. If neither file exists, the .exe path is returned
        ''' without checking that it exists.
        ''' </summary>
        Private Function GetPTPFileName(ByVal Directory As String, ByVal FileName As String) As String
            Dim PTPFileName As String = Directory + Path.GetFileNameWithoutExtension(FileName) + ".ptp"
            Util.MyTrace(TraceLevel.Info, "trying: " + PTPFileName)
            If Not IO.File.Exists(PTPFileName) Then
                PTPFileName = Directory + Path.GetFileNameWithoutExtension(FileName) + ".ptx"
                Util.MyTrace(TraceLevel.Info, "trying: " + PTPFileName)
                If Not IO.File.Exists(PTPFileName) Then
                    PTPFileName = Directory + Path.GetFileNameWithoutExtension(FileName) + ".exe"
                    Util.MyTrace(TraceLevel.Info, "trying: " + PTPFileName)
                End If
            End If
            Return PTPFileName
        End Function

        ''' <summary>
        ''' Returns the first file in Directory whose base name matches FileName and whose extension
        ''' is not .ptp. Because of Option Compare Text, the name match ignores case. The order of
        ''' GetFiles is not specified, so with several matches, such as a .ptx or .exe beside the
        ''' original, any of them may be returned. An empty string means no match.
        ''' </summary>
        Private Function GetNormalFileName(ByVal Directory As String, ByVal FileName As String) As String
            Dim fc As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Directory)
            Dim fn As String
            For Each fn In fc
                If Path.GetFileNameWithoutExtension(fn) = Path.GetFileNameWithoutExtension(FileName) Then
                    If Not Path.GetExtension(fn).Equals(".ptp", StringComparison.InvariantCultureIgnoreCase) Then
                        Util.MyTrace(TraceLevel.Info, fn)
                        Return fn
                    End If
                End If
            Next
            Util.MyTrace(TraceLevel.Info, "")
            Return ""
        End Function

        ''' <summary>
        ''' Outlook passes the entry IDs of newly arrived items as one comma-separated string, and
        ''' NewMail receives it with False as its second argument.
        ''' </summary>
        Private Sub OutlookEvents_NewMailEx(ByVal sender As Object, ByVal entryIDCollection As String) Handles OutlookEvents.NewMailEx
            If Not AddInEnabled Then Exit Sub
            Util.MyTrace(TraceLevel.Info, "")
            NewMail(entryIDCollection, False)
        End Sub
#End Region

    End Class
