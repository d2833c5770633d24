' Covers the main window's startup, caption, status line, timer and basic menu handlers.
' MainForm_Load restores the saved position and size and shows a splash while the form stays
' minimized. Init then clears the splash reference, restores the layout and either reflects a
' session that is already open or runs DoLogin. ChangeCaption builds the title from the license
' and edition state and switches edition-specific menus and contact columns on. Handlers that
' share GlobalLock wait only 1 ms for it, so a click made while another holder has the mutex is
' silently dropped.
Option Compare Text

Imports System.Threading
Imports System.Threading.Thread


Imports VeldaVik.Util
Imports VeldaVik.PTPFunctions
Imports VeldaVik.Main

Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load leaves the form minimized behind the splash; Init sets it back to Normal once setup
        ' is finished.
        Me.WindowState = FormWindowState.Minimized
        MyTrace(TraceLevel.Info, "")
        ToolStrip.ImageList = SmallImageList
        ' Comparing with Nothing tests against the default Point, so a saved location of (0,0)
        ' counts as unsaved and the designer position is kept; the size check below treats an
        ' empty size the same way.
        If My.Settings.SaveLocation AndAlso My.Settings.SavedLocation <> Nothing Then
            Me.Location = My.Settings.SavedLocation
        End If
        If My.Settings.SaveSize AndAlso My.Settings.SavedSize <> Nothing Then
            Me.Size = My.Settings.SavedSize
        End If
        FixColumns(FileListBox)
        FixColumns(ProcessingListBox)
        FixColumns(ContactListBox)

        Splash = New Splash
        Splash.MainForm = Me

        Splash.Show()
        ChangeCaption()
        NotifyIcon.Text = AssemblyTitle(False)
        NotifyIcon.Icon = XIcon
        If My.Settings.MinimizeToTaskBar Then NotifyIcon.Visible = True
        With HelpMenuAbout
            .Text &= Chr(32) & AssemblyTitle(True)
        End With
        HelpMenuAbout.Image = ProductIcon.ToBitmap
        ' The bare caption is kept so that FileMenuPrinterSetup_Click can rebuild the text with a
        ' new printer name instead of appending a second suffix.
        FileMenuPrintCaption = FileMenuPrint.Text
        FileMenuPrint.Text &= " (" & PrintScreenDocument.PrinterSettings.PrinterName & ")"
        ResizeToolStripSpacer()
        ToolStripEncryptOutlook.Name = "ToolStripEncryptOutlook"
        ToolStripEncryptSfxOutlook.Name = "ToolStripEncryptSfxOutlook"
    End Sub

    Friend Sub Init()
        MyTrace(TraceLevel.Info, "")
        Splash = Nothing
        ' Count is used as a Boolean, so an empty list leaves the designer's menu items in place
        ' rather than clearing them.
        If My.Settings.WorkingDirectories IsNot Nothing AndAlso My.Settings.WorkingDirectories.Count Then
            FileMenuRecentDirectories.DropDownItems.Clear()
            For Each WorkingDir As String In My.Settings.WorkingDirectories
                With FileMenuRecentDirectories.DropDownItems.Add(WorkingDir)
                    ' Every recent-directory item is wired to the same Click handler.
                    AddHandler .Click, AddressOf FileMenuRecentDirectoriesDirectory_Click
                End With
            Next
        End If
        Me.WindowState = FormWindowState.Normal
        ResizeToolStripSpacer()
        DisplayWorkingDirectory(WorkingPath, False)

        Me.SetStyle(ControlStyles.StandardClick, True)
        If My.Settings.SaveSize Then
            ' These Integer settings are used as Booleans: a stored zero means nothing was saved,
            ' so the splitter keeps its designer distance.
            If My.Settings.ProcessingListHeight Then SplitContainer1.SplitterDistance = My.Settings.ProcessingListHeight
            If My.Settings.NavigationWidth Then SplitContainer.SplitterDistance = My.Settings.NavigationWidth
            If My.Settings.SavedColumns IsNot Nothing Then
                SetColumns(FileListBox)
                SetColumns(ProcessingListBox)
            End If
        End If
        ' Not binds tighter than And, which binds tighter than Or, so the form is hidden when
        ' LoginOnly is set, or when StartMinimized is set and StartNormal is not.
        If LoginOnly Or My.Settings.StartMinimized And Not StartNormal Then Me.Visible = False

        Me.BringToFront()
        FormReady = True

        ' A nonzero handle with a non-empty password means a session is already open, so the login
        ' dialog is skipped and only the logged-in UI is set up; DoLogin uses the same test.
        If PTPHandle <> 0 And PTPPassword.Length <> 0 Then
            DisplayStatus("Ready!")
            If OwnerContact IsNot Nothing Then ChangeCaption(OwnerContact.UserID)

            RefreshContactList(PTPContacts)

            If My.Settings.SaveContact And My.Settings.SavedContact.Length <> 0 Then AutoSelectContact(My.Settings.SavedContact)
            CheckVersionNoWait()
            AutoActionTimer.Enabled = True
            ToolStripLogout.Enabled = True
            If VaultEnabled Then
                ToolStripVault.Enabled = True
                ToolStripVault.Visible = True
                ResizeToolStripSpacer()
                If My.Settings.DisplayVaultOnLogin And ProcessingListBox.Items.Count = 0 Then SwitchVault(True, "", True)
            End If
            NotifyIcon.Icon = ProductIcon
        Else
            Dim Success As Boolean = DoLogin()
            ' In LoginOnly mode the login result is reported outward; OpenExisting throws when no
            ' event named "PTPOutLookStartFailed" exists, and the empty Catch makes that case a
            ' no-op.
            If LoginOnly Then
                Me.WindowState = FormWindowState.Minimized
                AutoActionTimer.Enabled = True
                If Success Then
                    SignalOutlook()
                Else
                    Try
                        EventWaitHandle.OpenExisting("PTPOutLookStartFailed").Set()
                    Catch
                    End Try
                End If

            End If
        End If
        If My.Settings.StartMinimized And Not StartNormal Then Me.WindowState = FormWindowState.Minimized
        ' ToolStripSync is only enabled by ChangeCaption for the Pro Edition with SyncContacts
        ' set, so sync-on-start needs that edition and a valid handle.
        If PTPHandle <> 0 And ToolStripSync.Enabled And My.Settings.SyncOnStart Then
            ToolStripSync_Click(Nothing, Nothing)
        End If
    End Sub

    Public Sub ChangeCaption(Optional ByVal Text As String = "")
        MyTrace(TraceLevel.Info, Text)
        ' The title is rebuilt from scratch on each call, so repeated calls do not pile up
        ' suffixes.
        Me.Text = AssemblyTitle(True) & Chr(32) & AssemblyInfoVersion()

        ' An empty Text means no user, and the caption ends in " - Not Logged In".
        If Text.Length Then
            Dim PTPro As Integer
            ' PTPro is read only by the trace line at the end of the logged-in branch.
            PTPFreeOpsRemaining(PTPHandle, FullLicense, MaxOperations, PTPro)
            If FullLicense = 0 Then
                FreeOpsOverride()
                ' A RemainingOperations of -1 after FreeOpsOverride is taken as a full license.
                If RemainingOperations = -1 Then
                    FullLicense = 1
                End If
            End If
            ' A registry "FL" value overrides the computed flag; when the value is absent,
            ' GetValue returns the current FullLicense, so the computed flag stands.
            FullLicense = CInt(SystemRegistryKey.GetValue("FL", FullLicense))
            If FullLicense = 0 Then
                Me.Text &= " - " & Text
                ' Both branches write the same caption; at zero or below the purchase form also
                ' opens and RemainingOperations becomes -1, e.g. 0 shows "(0 Encryptions remain in
                ' Demonstration)".
                If RemainingOperations > 0 Then
                    Me.Text &= " (" & RemainingOperations.ToString & " Encryptions remain in Demonstration)"
                Else
                    Me.Text &= " (" & RemainingOperations.ToString & " Encryptions remain in Demonstration)"
                    With CObj(New PurchaseForm)
                        .Show()
                    End With
                    RemainingOperations = -1
                End If
            Else
                Select Case ProductOptionCode
                    Case PTPFunctions.ProductOptionCodes.FreeEdition
                        Me.Text &= " Free Edition"
                        With New PurchaseForm
                            .FreeEdition = True
                            .Show()
                        End With
                    Case ProductOptionCodes.VaultEdition
                        Me.Text &= " Data Vault Edition"
                    Case ProductOptionCodes.StandardEdition
                        Me.Text &= " Standard Edition"
                    Case ProductOptionCodes.EmailEdition
                        Me.Text &= " Email Edition"
                    Case ProductOptionCodes.ProEdition
                        Me.Text &= " Pro Edition"
                        If PTPHandle <> 0 And PTPPassword.Length <> 0 Then
                            HelpMenuRegisterAdmin.Enabled = True
                            HelpMenuRegisterAdmin.Visible = True
                        End If
                        SettingsMenuSharing.Enabled = True
                        SettingsMenuSharing.Visible = True
                        If My.Settings.SyncContacts Then
                            ToolStripSync.Enabled = True
                            ToolStripSync.Visible = True
                            ToolStripSync.Tag = ""
                            ResizeToolStripSpacer()
                        End If
                        ' Columns are looked up by key first, so calling ChangeCaption again
                        ' reuses the existing headers instead of adding duplicates.
                        Dim PrivateColumnHeader As ColumnHeader = ContactListBox.Columns("private")
                        If PrivateColumnHeader Is Nothing Then
                            PrivateColumnHeader = New ColumnHeader
                            ContactListBox.Columns.Add(PrivateColumnHeader)
                        End If
                        With PrivateColumnHeader
                            .Text = "Private"
                            .Name = "private"
                            ' The string width is converted implicitly to Integer.
                            .Width = "48"
                            .TextAlign = HorizontalAlignment.Center
                        End With
                        Dim UserTagColumnHeader As ColumnHeader = ContactListBox.Columns("usertag")
                        If UserTagColumnHeader Is Nothing Then
                            UserTagColumnHeader = New ColumnHeader
                            ContactListBox.Columns.Add(UserTagColumnHeader)

                        End If
                        With UserTagColumnHeader
                            .Text = "User-Tag"
                            .Name = "usertag"
                            .Width = "60"
                        End With
                        If My.Settings.ShareContacts Then Me.Text &= " (Sharing)"

                End Select

                ' The role suffix comes from OriginalProductOptionCode, not ProductOptionCode, so
                ' the two can differ. Common Id administrators get the common key file menu in
                ' place of the normal send-key-file items.
                Select Case OriginalProductOptionCode
                    Case ProductOptionCodes.Administrator
                        Me.Text &= " (Administrator)"
                    Case ProductOptionCodes.CommonIdAdministrator
                        Me.Text &= " (Common Id Administrator)"
                        ContactListMenuSendCommonKeyFile.Enabled = True
                        ContactListMenuSendCommonKeyFile.Visible = True
                        ContactListMenuSendKeyFile.Enabled = False
                        ContactListMenuSendKeyFile.Visible = False
                        FileMenuKeyFile.Enabled = False
                        FileMenuKeyFileSend.Enabled = False
                End Select
                ' Saved contact columns are applied only after the Pro Edition columns may have
                ' been added.
                If My.Settings.SaveSize Then
                    If My.Settings.SavedColumns IsNot Nothing Then
                        SetColumns(ContactListBox)
                    End If
                End If
                ' A Pro administrator who shares contacts ends with a title such as "<title>
                ' <version> Pro Edition (Sharing) (Administrator) - <user id>".
                Me.Text &= " - " & Text
            End If
            MyTrace(TraceLevel.Info, "fl=" & FullLicense.ToString & ",mo=" & MaxOperations.ToString & ",ptpro=" & PTPro.ToString & ",ro=" & RemainingOperations.ToString)
        Else
            Me.Text &= " - Not Logged In"
        End If
        MyTrace(TraceLevel.Info, Me.Text)
    End Sub

    Public Sub DisplayStatus(ByVal MsgObj As Object, Optional ByVal ImageKey As String = "")
        Dim Msg As String
        ' Worker threads may call this method, so it re-enters itself synchronously on the UI
        ' thread through the _DisplayStatus delegate and returns.
        If ContactListBox.InvokeRequired Then
            Dim Temp As New _DisplayStatus(AddressOf DisplayStatus)
            Me.Invoke(Temp, New Object() {MsgObj, ImageKey})
            Exit Sub
        End If
        If TypeOf MsgObj Is System.Exception Then
            Msg = MsgObj.message
            ' The " |" marker separates the short status text from the inner exception detail;
            ' later steps split on it.
            If MsgObj.innerexception IsNot Nothing Then Msg += " |" + vbCrLf + "(" + MsgObj.innerexception.message + ")"
            If ImageKey.Length = 0 Then
                ImageKey = "warning"
                ' Exceptions default to a warning icon; a ProgramException with a nonzero
                ' ExceptionCode is raised to error. An ImageKey passed by the caller always wins.
                If TypeOf MsgObj Is VeldaVik.ProgramException AndAlso MsgObj.ExceptionCode <> 0 Then
                    ImageKey = "error"
                End If
            End If
            MyTrace(TraceLevel.Info, MsgObj.ToString & ",imagekey=" & ImageKey)
        Else
            Msg = CStr(MsgObj)
            MyTrace(TraceLevel.Info, Msg & ",imagekey=" & ImageKey)
        End If
        ' In CLI mode only the text is written, with no status strip, remote error record or
        ' dialog.
        If CLIMode Then
            Console.WriteLine(Msg)
            Exit Sub
        End If
        If ImageKey = "warning" Or ImageKey = "error" Then
            RemoteAccessObject.LastErrorMessage = Msg.Replace("|", " ")
        End If

        If Msg.Contains("|") Then
            ' The cut stops one character before the pipe, which drops the space of " |"; e.g.
            ' "Open failed |" plus CRLF and "(denied)" shows "Open failed" as a link, and
            ' ExtendedStatusMsg keeps the whole text.
            StatusArea.Text = Msg.Substring(0, Msg.IndexOf("|") - 1)
            StatusArea.IsLink = True
            ExtendedStatusMsg = Msg
        Else
            StatusArea.Text = Msg
            StatusArea.IsLink = False
            ExtendedStatusMsg = ""
        End If
        ' Plain messages over 110 characters are cut to 110 and made a link that carries the full
        ' text.
        If Not StatusArea.IsLink AndAlso Msg.Length > 110 Then
            StatusArea.Text = Msg.Substring(0, 110)
            StatusArea.IsLink = True
            ExtendedStatusMsg = Msg
        End If
        ' With no key, a non-empty message gets the "ok" icon; an empty message clears the key but
        ' leaves the current image on screen.
        If ImageKey = "" Then
            If Msg.Length Then
                StatusArea.Image = SmallImageList.Images.Item("ok")
                StatusImageKey = "ok"
            Else
                StatusImageKey = ""
            End If
        Else
            StatusArea.Image = SmallImageList.Images.Item(ImageKey)
            StatusImageKey = ImageKey
        End If
        ' DoEvents lets the status strip repaint before the caller goes on with long work.
        Application.DoEvents()
        ' The dialog appears only for the "error" key, outside Outlook mode, and only when
        ' ShowErrorDialog is set.
        If My.Settings.ShowErrorDialog And Not OutLookMode And ImageKey = "error" Then
            Select Case StatusImageKey
                Case "warning"
                    MsgBox(Msg.Replace("|", " "), MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground, AssemblyTitle(True))
                Case "error"
                    MsgBox(Msg.Replace("|", " "), MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, AssemblyTitle(True))
                Case "info"
                    MsgBox(Msg.Replace("|", " "), MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, AssemblyTitle(True))
                Case Else
                    MsgBox(Msg.Replace("|", " "), MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, AssemblyTitle(True))
            End Select
        End If
    End Sub


    Private Sub StatusTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles StatusTimer.Tick
        StatusDate.Text = Format(Now, "")
        ' Statuses other than ok and info blink: each tick swaps between "blank" and the current
        ' key, e.g. error, blank, error.
        If StatusImageKey <> "ok" And StatusImageKey <> "info" Then
            If SaveStatusImageKey = "blank" Then
                SaveStatusImageKey = StatusImageKey
            Else
                SaveStatusImageKey = "blank"
            End If
            StatusArea.Image = SmallImageList.Images.Item(SaveStatusImageKey)
        End If
        ' The counter rises by one per tick and is reset by any key release; with
        ' InactivityTimeOut 5 the logout happens on the 301st tick. No inactivity logout happens
        ' while contacts are shared.
        If My.Settings.InactivityTimeOut AndAlso PTPHandle AndAlso PTPPassword.Length AndAlso (Not My.Settings.ShareContacts) Then
            InactivityCounter += 1
            MyTrace(TraceLevel.Info, "inactcounter=" & InactivityCounter.ToString)
            If InactivityCounter > (My.Settings.InactivityTimeOut * 60) Then
                DoLogout()
                DisplayStatus("Logged out due to Inactivity.", "warning")
            End If
        End If
        ' The version notice is appended to the caption once, and the download menu is shown.
        If NewVersionNotice IsNot Nothing AndAlso Not NewVersionNoticePosted Then
            Main.MainForm.Text &= NewVersionNotice
            NewVersionNoticePosted = True
            HelpMenuDownload.Visible = True
        End If
    End Sub


    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyTrace(TraceLevel.Info, "")
        ' No prompt is shown during Windows shutdown. Answering No reloads the stored settings,
        ' discarding the edits, and restores DecryptToWD; ShutDown runs after either answer.
        If SettingsChanged AndAlso e.CloseReason <> CloseReason.WindowsShutDown Then
            Dim Result As MsgBoxResult
            Result = MsgBox("You have changed your settings but have not saved them." & vbCrLf & "Do you wish to save them now?", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, AssemblyTitle(True))
            If Result = MsgBoxResult.No Then
                My.Settings.Reload()
                DecryptToWD = SaveDecryptToWD
                SettingsChanged = False
            End If
        End If
        ShutDown()
    End Sub

    Private Sub FileMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuExit.Click, ToolStripExit.Click
        Me.Close()
    End Sub

    Private Sub HelpMenuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuAbout.Click
        Dim AboutForm As New About
        MyTrace(TraceLevel.Info, "")
        AboutForm.Show()
    End Sub

    Private Sub MainForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Any key release counts as activity for the inactivity logout in StatusTimer_Tick.
        InactivityCounter = 0
        If e.KeyData = Keys.F1 Then
            ' In vault mode F1 opens the vault topic; otherwise it opens the help table of
            ' contents.
            If VaultMode Then
                Help.ShowHelp(Me, HelpPath(), HelpNavigator.Topic, "Data_Vault.htm")
            Else
                HelpContents_Click(sender, New System.EventArgs)
            End If
            e.Handled = True
        End If
        If e.KeyData = Keys.F12 Then
            Print_Click(sender, e)
            e.Handled = True
        End If
    End Sub

    Private Sub FormHelp()
        MyTrace(TraceLevel.Info, "")
        ' The help topic file is named after the form's Name.
        Help.ShowHelp(Me, HelpPath(), HelpNavigator.Topic, Me.Name & ".htm")
    End Sub

    Private Sub HelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuContents.Click, ToolStripHelp.Click
        MyTrace(TraceLevel.Info, "")
        Help.ShowHelp(Me, HelpPath(), HelpNavigator.TableOfContents)
    End Sub


    Private Sub Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuPrint.Click, ToolStripPrintScreen.Click
        MyTrace(TraceLevel.Info, "")
        ' GlobalLock is waited on for 1 ms; if another holder has it, the print request is
        ' dropped. A Mutex is re-entrant for its owning thread, so the UI thread can take it again
        ' while it already holds it.
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If
        Try
            ' Pending painting is processed before the form image is printed.
            Application.DoEvents()
            PrintForm(Me)
            DisplayStatus("Printing completed...")

        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Private Sub FileMenuPrinterSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuPrinterSetup.Click
        MyTrace(TraceLevel.Info, "")
        PageSetupDialog.Document = PrintScreenDocument
        PageSetupDialog.ShowDialog()
        ' The caption is rebuilt from the saved base text so that the printer name reflects the
        ' choice made in the dialog.
        FileMenuPrint.Text = FileMenuPrintCaption & " (" & PrintScreenDocument.PrinterSettings.PrinterName & ")"
    End Sub

    Private Sub Settings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsMenuSettings.Click, ToolStripSettings.Click
        Dim SettingsForm As New SettingsForm
        MyTrace(TraceLevel.Info, "")
        ' The form is created before the lock attempt, so it must be disposed on this early exit
        ' as well.
        If Not GlobalLock.WaitOne(1, False) Then
            SettingsForm.Dispose()
            Exit Sub
        End If
        Try
            ' Returning here still runs the Finally, which disposes the form and releases the
            ' mutex.
            If PTPHandle = 0 Or PTPPassword.Length = 0 Then
                DisplayStatus("Not logged in.", "warning")
                Exit Sub
            End If
            SettingsForm.ShowDialog()
            ' Settings edited in the dialog are applied right away: the start link is updated and
            ' the encryption method is reset.
            ManageStartLink()
            SetEncryptionMethod(My.Settings.EncryptionMethod)
        Finally
            SettingsForm.Dispose()
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Private Sub SettingsMenuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsMenuSave.Click
        MyTrace(TraceLevel.Info, "")
        SaveSettings()
        ' Clearing the flag keeps FormClosing from asking again.
        SettingsChanged = False
        DisplayStatus("Settings have been saved...")
    End Sub

    Private Sub FileMenuLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuLogin.Click
        If Not GlobalLock.WaitOne(1, False) Then
            Exit Sub
        End If
        Try
            DoLogin()
        Finally
            GlobalLock.ReleaseMutex()
        End Try
    End Sub

    Friend Function DoLogin(Optional ByVal StartAutoActionTimer As Object = True) As Boolean
        Dim LoginForm As New LoginForm
        MyTrace(TraceLevel.Info, "")
        ' The warning is shown before the dialog, so a cancelled or failed login leaves it on the
        ' status line.
        DisplayStatus("Not logged in.", "warning")
        If CLIMode Then
            Return False
        End If
        LoginForm.ShowDialog()
        ' Success is judged by the same handle-and-password test that Init uses; a failure resets
        ' the caption to "Not Logged In" and the tray icon to XIcon.
        If PTPHandle <> 0 And PTPPassword.Length <> 0 Then
            ChangeCaption(OwnerContact.UserID)

            If My.Settings.SaveContact And My.Settings.SavedContact.Length <> 0 Then AutoSelectContact(My.Settings.SavedContact)
            DisplayStatus("Ready!")
            ToolStripLogout.Enabled = True
            If VaultEnabled Then
                ToolStripVault.Enabled = True
                ToolStripVault.Visible = True
                ResizeToolStripSpacer()
                If My.Settings.DisplayVaultOnLogin And ProcessingListBox.Items.Count = 0 Then SwitchVault(True, "", True)
            End If
            NotifyIcon.Icon = ProductIcon
            ' Assigning to the function name sets the return value; on failure it keeps the
            ' default False.
            DoLogin = True
        Else
            ChangeCaption()
            NotifyIcon.Icon = XIcon
        End If
        LoginForm.Dispose()
        ' The version check runs whether or not the login succeeded. StartAutoActionTimer is an
        ' Object used as a Boolean, and it is True by default.
        CheckVersionNoWait()
        If StartAutoActionTimer Then AutoActionTimer.Enabled = True
    End Function

End Class
