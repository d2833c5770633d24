' Keeps the add-in's encryption and decryption option buttons consistent across Outlook menus,
' toolbars and the ribbon, and adds context-menu entries where Outlook still uses command bars. A
' click on an Inspector MB button copies its new state to the TB button for the same option, and
' the reverse. The encrypt handlers make Contents and Attachments exclude each other and keep
' Images only alongside one of them. CommandBarsUpdate picks an insertion point in the explorer's
' context menu and calls AddControl, which reuses a button with the same tag or creates a
' temporary one through a shared ADXCommandBar wrapper. The explorer and inspector events mostly
' write traces, while FolderSwitch shows or hides controls according to the folder's default item
' type.
Option Compare Text

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Flips the button between up and down on each click, then copies the new state to
    ''' ExplorerTBDecryptBody so both controls show the same setting.
    ''' </summary>
    Private Sub ExplorerMBDecryptBody_Click(ByVal sender As Object) Handles ExplorerMBDecryptBody.Click
        Dim btn As AddinExpress.MSO.ADXCommandBarButton = sender
        If btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp Then
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
        Else
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.State.ToString)
        Me.ExplorerTBDecryptBody.State = btn.State
    End Sub

    ''' <summary>
    ''' Pressing Contents releases both Attachments buttons. Releasing Contents while Attachments is
    ''' already up also releases both Images buttons, so this click does not leave Images down with
    ''' neither Contents nor Attachments chosen.
    ''' </summary>
    Private Sub InspectorMBEncryptContents_Click(ByVal sender As Object) Handles InspectorMBEncryptContents.Click
        Dim btn As AddinExpress.MSO.ADXCommandBarButton = sender
        Dim checked As Boolean = btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        If checked Then
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            ' Not of the down state gives the up state under Office's button-state numbering (down
            ' = -1, up = 0), so pressing Contents releases Attachments on both bars.
            Me.InspectorTBEncryptAttachments.State = Not btn.State
            Me.InspectorMBEncryptAttachments.State = Not btn.State
        Else
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            ' Example: Contents goes from down to up while Attachments is already up, so no option
            ' is left and Images is cleared as well. If Attachments is down, Images is kept.
            checked = Me.InspectorMBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            If checked Then
                Me.InspectorTBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
                Me.InspectorMBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            End If
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.State.ToString)
        ' The TB button is updated last, after the dependent buttons are settled, so both bars end
        ' in the same state.
        Me.InspectorTBEncryptContents.State = btn.State
    End Sub

    ''' <summary>
    ''' Mirror of the Contents handler with the two roles swapped: pressing Attachments releases
    ''' Contents, and releasing it with Contents up clears Images.
    ''' </summary>
    Private Sub InspectorMBEncryptAttachments_Click(ByVal sender As Object) Handles InspectorMBEncryptAttachments.Click
        Dim btn As AddinExpress.MSO.ADXCommandBarButton = sender
        Dim checked As Boolean = btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        If checked Then
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            Me.InspectorTBEncryptContents.State = Not btn.State
            Me.InspectorMBEncryptContents.State = Not btn.State
        Else
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            checked = Me.InspectorMBEncryptContents.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            If checked Then
                Me.InspectorTBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
                Me.InspectorMBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            End If
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.State.ToString)
        Me.InspectorTBEncryptAttachments.State = btn.State
    End Sub

    ''' <summary>
    ''' Pressing Images while both Contents and Attachments are up forces Attachments down on both
    ''' bars, so Images always has one of the two beside it. Releasing Images changes nothing else.
    ''' </summary>
    Private Sub InspectorMBEncryptImages_Click(ByVal sender As Object) Handles InspectorMBEncryptImages.Click
        Dim btn As AddinExpress.MSO.ADXCommandBarButton = sender
        Dim checked As Boolean = btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        If checked Then
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            ' And evaluates both sides without short-circuiting; here both sides are only property
            ' reads.
            checked = (Me.InspectorMBEncryptContents.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp And _
            Me.InspectorMBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp)
            If checked Then
                Me.InspectorTBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
                Me.InspectorMBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            End If
        Else
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.State.ToString)
        Me.InspectorTBEncryptImages.State = btn.State
    End Sub

    ''' <summary>
    ''' Toolbar counterpart of InspectorMBEncryptContents_Click with the same rules. It reads the TB
    ''' Attachments state and copies the result to the MB button at the end.
    ''' </summary>
    Private Sub InspectorTBEncryptContents_Click(ByVal sender As Object) Handles InspectorTBEncryptContents.Click
        Dim btn As AddinExpress.MSO.ADXCommandBarButton = sender
        Dim checked As Boolean = btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        If checked Then
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            Me.InspectorTBEncryptAttachments.State = Not btn.State
            Me.InspectorMBEncryptAttachments.State = Not btn.State
        Else
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            checked = Me.InspectorTBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            If checked Then
                Me.InspectorTBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
                Me.InspectorMBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            End If
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.State.ToString)
        Me.InspectorMBEncryptContents.State = btn.State
    End Sub

    ''' <summary>
    ''' Toolbar counterpart of the Attachments menu handler. It reads the TB Contents state when
    ''' deciding whether Images must be cleared.
    ''' </summary>
    Private Sub InspectorTBEncryptAttachments_Click(ByVal sender As Object) Handles InspectorTBEncryptAttachments.Click
        Dim btn As AddinExpress.MSO.ADXCommandBarButton = sender
        Dim checked As Boolean = btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        If checked Then
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            Me.InspectorTBEncryptContents.State = Not btn.State
            Me.InspectorMBEncryptContents.State = Not btn.State
        Else
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            checked = Me.InspectorTBEncryptContents.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            If checked Then
                Me.InspectorTBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
                Me.InspectorMBEncryptImages.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
            End If
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.State.ToString)
        Me.InspectorMBEncryptAttachments.State = btn.State
    End Sub

    ''' <summary>
    ''' Toolbar counterpart of the Images menu handler. Forcing Attachments down updates both the TB
    ''' and MB buttons so the two bars stay in step.
    ''' </summary>
    Private Sub InspectorTBEncryptImages_Click(ByVal sender As Object) Handles InspectorTBEncryptImages.Click
        Dim btn As AddinExpress.MSO.ADXCommandBarButton = sender
        Dim checked As Boolean = btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        If checked Then
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            checked = (Me.InspectorTBEncryptContents.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp And _
            Me.InspectorTBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp)
            If checked Then
                Me.InspectorTBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
                Me.InspectorMBEncryptAttachments.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonDown
            End If
        Else
            btn.State = AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.State.ToString)
        Me.InspectorMBEncryptImages.State = btn.State
    End Sub

    ''' <summary>
    ''' Ribbon checkbox form of the same rules, using Pressed instead of button states. It reads
    ''' btn.Pressed as the already-changed value rather than toggling it.
    ''' </summary>
    Private Sub InspectorRTEncryptContents_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTEncryptContents.OnClick
        Dim btn As AddinExpress.MSO.ADXRibbonCheckBox = sender
        If btn.Pressed Then
            Me.InspectorRTEncryptAttachments.Pressed = False
        ElseIf Not Me.InspectorRTEncryptAttachments.Pressed Then
            Me.InspectorRTEncryptImages.Pressed = False
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.Pressed.ToString)
    End Sub

    ''' <summary>
    ''' Same as the Contents checkbox with the roles swapped: checking Attachments unchecks
    ''' Contents, and unchecking it with Contents clear also clears Images.
    ''' </summary>
    Private Sub InspectorRTEncryptAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTEncryptAttachments.OnClick
        Dim btn As AddinExpress.MSO.ADXRibbonCheckBox = sender
        If btn.Pressed Then
            Me.InspectorRTEncryptContents.Pressed = False
        ElseIf Not Me.InspectorRTEncryptContents.Pressed Then
            Me.InspectorRTEncryptImages.Pressed = False
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.Pressed.ToString)
    End Sub

    ''' <summary>
    ''' Only traces the new Pressed value. Unlike the menu and toolbar Images handlers, it changes
    ''' no other checkbox.
    ''' </summary>
    Private Sub InspectorRTEncryptImages_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles InspectorRTEncryptImages.OnClick
        Dim btn As AddinExpress.MSO.ADXRibbonCheckBox = sender
        If btn.Pressed Then
        Else
        End If
        MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.Pressed.ToString)
    End Sub

    ''' <summary>
    ''' Rebuilds the add-in's context-menu buttons each time Outlook updates its command bars.
    ''' Nothing happens when the add-in is disabled.
    ''' </summary>
    Private Sub OutlookEvents_CommandBarsUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutlookEvents.CommandBarsUpdate
        If Not Me.AddInEnabled Then Return
        MyTrace(TraceLevel.Info, "")
        Dim contextBarSendKeyFileButton As Office.CommandBarControl = Nothing
        Dim explorer As Outlook.Explorer = Nothing
        Dim currentSelection As Outlook.Selection = Nothing
        Dim contextBar As Office.CommandBar = Nothing
        Dim obj As Object
        Dim contextControl As Office.CommandBarControl = Nothing
        Dim contextBarDecryptMessageButton As Office.CommandBarControl = Nothing
        ' Only Outlook version strings starting with "11" get the context-menu buttons. For other
        ' versions this handler only writes the empty trace.
        If Me.OutlookApp.Version.StartsWith("11") Then
            Try
                explorer = Me.OutlookApp.ActiveExplorer()
                currentSelection = explorer.Selection
                ' With no selection there is no item to choose the insertion point from, so
                ' nothing is added.
                Dim Checked As Boolean = Not currentSelection Is Nothing AndAlso currentSelection.Count > 0
                If Checked Then
                    ' CommandBarsObj points at this explorer's bars during the lookups below and
                    ' is reset to Nothing in Finally.
                    Me.CommandBarsObj = explorer.CommandBars
                    contextBar = TryCast(Me.FindCommandBarObj("Context Menu"), Office.CommandBar)
                    Checked = Not contextBar Is Nothing AndAlso contextBar.Controls.Count > 0
                    If Checked Then
                        ' Only the class of the first selected item selects the stopping rule for
                        ' the scan.
                        obj = currentSelection.Item(1)
                        Dim counter As Integer = 0
                        ' contextControl is declared outside the loop, so after the loop it still
                        ' holds the control where the scan stopped, or the last control if no rule
                        ' fired. It is then used as the insertion anchor.
                        For Each contextControl In contextBar.Controls
                            MyTrace(TraceLevel.Info, "  " & contextControl.Caption & ";id=" & contextControl.Id.ToString)
                            ' Example: for a contact the scan stops on the second control with Id
                            ' 32768, and for mail it stops on the first control with Id 356. If
                            ' the stopping control has Index 5, the new buttons go in at Index 6.
                            If obj.class = Outlook.OlObjectClass.olContact Then
                                If contextControl.Id = 32768 Then
                                    counter += 1
                                    If counter > 1 Then Exit For
                                End If
                            End If
                            If obj.class = Outlook.OlObjectClass.olMail Then
                                If contextControl.Id = 356 Then
                                    Exit For
                                End If
                            End If
                        Next contextControl

                        ' AddControl returns the existing control when one with this tag is
                        ' already on the bar, so repeated CommandBarsUpdate events do not add
                        ' duplicate buttons.
                        Me.SendKeyFileContextButton = Me.AddControl(contextBar, "Send &Key File", "PTPSENDKEYFILE", contextControl.Index + 1)
                        Me.SendKeyFileContextButton.Style = Office.MsoButtonStyle.msoButtonIconAndCaption
                        Me.SendKeyFileContextButton.BeginGroup = True
                        ' The icon is copied through CopyFace/PasteFace from the control found by
                        ' this tag. A failure is only traced, and the button stays in place
                        ' without the copied face.
                        contextBarSendKeyFileButton = Me.FindControlObj(Office.MsoControlType.msoControlButton, _
                        "f38d4577-84a1-45cb-a700-f78d1268b5d4")
                        If Not contextBarSendKeyFileButton Is Nothing Then
                            Try
                                CType(contextBarSendKeyFileButton, Object).CopyFace()
                                Me.SendKeyFileContextButton.PasteFace()
                            Catch ex As Exception
                                MyTrace(TraceLevel.Info, ex.ToString)
                            End Try
                            ' Releases the COM reference to the source control once its face has
                            ' been copied.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(contextBarSendKeyFileButton)
                        End If
                        contextBarDecryptMessageButton = Me.FindControlObj(Office.MsoControlType.msoControlButton, _
                        "91b5af23-9d94-4eff-b6ed-15caf45c1641")
                        ' Decrypt Message is added only when its source control exists and is
                        ' visible. Because it is inserted at the same position, it lands before
                        ' Send Key File.
                        If Not contextBarDecryptMessageButton Is Nothing AndAlso contextBarDecryptMessageButton.Visible Then
                            Me.DecryptMessageContextButton = Me.AddControl(contextBar, "Decr&ypt Message", "PTPDECRYPTMESSAGE", contextControl.Index + 1)
                            Me.DecryptMessageContextButton.Style = Office.MsoButtonStyle.msoButtonIconAndCaption
                            Try
                                CType(contextBarDecryptMessageButton, Object).CopyFace()
                                Me.DecryptMessageContextButton.PasteFace()
                            Catch ex As Exception
                                MyTrace(TraceLevel.Info, ex.ToString)
                            End Try
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(contextBarDecryptMessageButton)
                            ' Moving the group separator from Send Key File to Decrypt Message
                            ' makes the two new buttons a single group that starts at Decrypt
                            ' Message.
                            Me.DecryptMessageContextButton.BeginGroup = True
                            Me.SendKeyFileContextButton.BeginGroup = False
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure in the COM calls ends the update with a trace instead of propagating
                ' into Outlook.
                MyTrace(TraceLevel.Info, ex.ToString)
            Finally
                ' Releasing in Finally frees the selection, bar and explorer references whether
                ' the update succeeded or failed.
                Me.CommandBarsObj = Nothing
                If Not currentSelection Is Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(currentSelection)
                If Not contextBar Is Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(contextBar)
                If Not explorer Is Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(explorer)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the Office control that carries ControlTag in ContextBar, creating it first if it is
    ''' absent. New buttons are held in Me.adxCommandBar, which is created on the first call and
    ''' bound to the bar passed at that time; later calls reuse that wrapper.
    ''' </summary>
    Private Function AddControl(ByVal ContextBar As Office.CommandBar, ByVal Caption As String, ByVal ControlTag As String, ByVal Before As Integer, Optional ByVal eventHandler As AddinExpress.MSO.ADXClick_EventHandler = Nothing) As Office.CommandBarControl
        Dim adxctlButton As AddinExpress.MSO.ADXCommandBarButton = Nothing
        ' The search uses the tag alone, with the other criteria left Missing, so it finds a
        ' button this add-in added earlier.
        Dim contextControl As Office.CommandBarControl = _
           ContextBar.FindControl(Office.MsoControlType.msoControlButton, System.Type.Missing, ControlTag, System.Type.Missing, System.Type.Missing)
        MyTrace(TraceLevel.Info, Caption & ";tag=" & ControlTag & ";before=" & Before.ToString)
        If contextControl Is Nothing Then
            MyTrace(TraceLevel.Info, "  adding context menu button: " & Caption & "," & ControlTag)
            ' Protection is cleared before adding so the bar accepts a new control.
            ContextBar.Protection = Office.MsoBarProtection.msoBarNoProtection
            If Me.adxCommandBar Is Nothing Then
                MyTrace(TraceLevel.Info, "  adding adxCommandBar")
                Me.adxCommandBar = New AddinExpress.MSO.ADXCommandBar
                Me.adxCommandBar.CommandBarObj = ContextBar
            Else
                ' A leftover wrapper with the same tag but no matching Office control is detached
                ' and removed before the replacement is created, so this path does not put two
                ' wrappers with one tag in the collection.
                adxctlButton = TryCast(Me.adxCommandBar.Controls.GetControlByControlTag(ControlTag, True), AddinExpress.MSO.ADXCommandBarButton)
                If Not adxctlButton Is Nothing Then
                    MyTrace(TraceLevel.Info, "  adxNewButton found")
                    adxctlButton.ControlObj = Nothing
                    Me.adxCommandBar.Controls.RemoveAt(Me.adxCommandBar.Controls.IndexOf(adxctlButton))
                End If
            End If
            ' Caption-only style and BeginGroup are the defaults here; callers change them on the
            ' returned control afterwards.
            adxctlButton = New AddinExpress.MSO.ADXCommandBarButton
            adxctlButton.ControlTag = ControlTag
            adxctlButton.Before = Before
            ' Temporary, together with the True passed to Controls.Add below, marks the control as
            ' one Office does not keep after the application closes.
            adxctlButton.Temporary = True
            adxctlButton.BeginGroup = True
            adxctlButton.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonCaption
            adxctlButton.Caption = Caption
            If Not eventHandler Is Nothing Then
                AddHandler adxctlButton.Click, eventHandler
            End If
            If Not Me.adxCommandBar.Controls.Add(adxctlButton) Is Nothing Then
                MyTrace(TraceLevel.Info, "  adxNewButton added")
                ' A positive Before on the wrapper is the position passed to Office when the real
                ' control is created.
                If adxctlButton.Before > 0 Then
                    Before = adxctlButton.Before
                Else
                    Before = CInt(System.Type.Missing)
                End If
                ' The Office control is created at position Before and linked to the wrapper as
                ' its ControlObj.
                adxctlButton.ControlObj = ContextBar.Controls.Add(Office.MsoControlType.msoControlButton, System.Type.Missing, System.Type.Missing, Before, True)
                adxctlButton.UpdateControlObj(Me)
            End If
            ' Looking the control up again by tag returns the Office control rather than the
            ' wrapper. If the wrapper was not added, no Office control was created here, and the
            ' result reflects the bar as it stands.
            Return ContextBar.FindControl(Office.MsoControlType.msoControlButton, System.Type.Missing, ControlTag, System.Type.Missing, System.Type.Missing)
        Else
            Return contextControl
        End If

    End Function

    ''' <summary>
    ''' Shows the sender's caption in a message box titled with AddinName. It takes only a sender,
    ''' like the Click handlers in this class.
    ''' </summary>
    Private Sub DoClick(ByVal sender As Object)
        System.Windows.Forms.MessageBox.Show((TryCast(sender, AddinExpress.MSO.ADXCommandBarControl)).Caption, Me.AddinName)
    End Sub

    ''' <summary>
    ''' Traces the explorer's caption, plus its folder name when one is set, as its command bars are
    ''' added. Errors are traced rather than raised.
    ''' </summary>
    Private Sub OutlookEvents_ExplorerAddCommandBars(ByVal sender As Object, ByVal explorer As Object) Handles OutlookEvents.ExplorerAddCommandBars
        Dim myExplorer As Outlook.Explorer = explorer
        If Not Me.AddInEnabled Then Return
        Try
            If myExplorer.CurrentFolder Is Nothing Then
                MyTrace(TraceLevel.Info, myExplorer.Caption)
            Else
                MyTrace(TraceLevel.Info, myExplorer.Caption & ",folder=" & myExplorer.CurrentFolder.Name)
            End If
        Catch ex As Exception
            MyTrace(TraceLevel.Info, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same trace when a new explorer is created, but without a Try around it.
    ''' </summary>
    Private Sub OutlookEvents_NewExplorer(ByVal sender As Object, ByVal explorer As Object) Handles OutlookEvents.NewExplorer
        Dim myExplorer As Outlook.Explorer = explorer
        If Not Me.AddInEnabled Then Return
        If myExplorer.CurrentFolder Is Nothing Then
            MyTrace(TraceLevel.Info, myExplorer.Caption)
        Else
            MyTrace(TraceLevel.Info, myExplorer.Caption & ",folder=" & myExplorer.CurrentFolder.Name)
        End If
    End Sub

    ''' <summary>
    ''' Traces caption and folder on activation. Errors are caught and traced.
    ''' </summary>
    Private Sub OutlookEvents_ExplorerActivate(ByVal sender As Object, ByVal explorer As Object) Handles OutlookEvents.ExplorerActivate
        Dim myExplorer As Outlook.Explorer = explorer
        If Not Me.AddInEnabled Then Return
        Try
            If myExplorer.CurrentFolder Is Nothing Then
                MyTrace(TraceLevel.Info, myExplorer.Caption)
            Else
                MyTrace(TraceLevel.Info, myExplorer.Caption & ",folder=" & myExplorer.CurrentFolder.Name)
            End If
        Catch ex As Exception
            MyTrace(TraceLevel.Info, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same trace on deactivation, using ";" as the separator before the folder name.
    ''' </summary>
    Private Sub OutlookEvents_ExplorerDeactivate(ByVal sender As Object, ByVal explorer As Object) Handles OutlookEvents.ExplorerDeactivate
        Dim myExplorer As Outlook.Explorer = explorer
        If Not Me.AddInEnabled Then Return
        Try
            If myExplorer.CurrentFolder Is Nothing Then
                MyTrace(TraceLevel.Info, myExplorer.Caption)
            Else
                MyTrace(TraceLevel.Info, myExplorer.Caption & ";folder=" & myExplorer.CurrentFolder.Name)
            End If
        Catch ex As Exception
            MyTrace(TraceLevel.Info, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets control visibility from the new folder's default item type.
    ''' </summary>
    Private Sub OutlookEvents_ExplorerFolderSwitch(ByVal sender As Object, ByVal explorer As Object) Handles OutlookEvents.ExplorerFolderSwitch
        Dim myExplorer As Outlook.Explorer = explorer
        If Not Me.AddInEnabled Then Return
        If myExplorer.CurrentFolder Is Nothing Then
            MyTrace(TraceLevel.Info, myExplorer.Caption)
        Else
            MyTrace(TraceLevel.Info, myExplorer.Caption & ";folder=" & myExplorer.CurrentFolder.Name)
            ' In Contacts folders the encrypt and decrypt toolbar buttons and the three ribbon
            ' option groups are hidden, while the ribbon tab stays visible.
            If myExplorer.CurrentFolder.DefaultItemType = Outlook.OlItemType.olContactItem Then
                Me.ExplorerTBEncryptContents.Visible = False
                Me.ExplorerTBEncryptAttachments.Visible = False
                Me.ExplorerTBEncryptImages.Visible = False
                Me.ExplorerTBDecryptBody.Visible = False
                Me.ExplorerTBDecryptAttachments.Visible = False
                Me.ExplorerRibbonTab.Visible = True
                Me.ExplorerRTEncryptionOptions.Visible = False
                Me.ExplorerRTDecryptionOptions.Visible = False
                Me.ExplorerRTOtherOptions.Visible = False
            ElseIf myExplorer.CurrentFolder.DefaultItemType <> Outlook.OlItemType.olMailItem Then
                Me.ExplorerRibbonTab.Visible = False
            Else
                Me.ExplorerTBEncryptContents.Visible = True
                Me.ExplorerTBEncryptAttachments.Visible = True
                Me.ExplorerTBEncryptImages.Visible = True
                Me.ExplorerTBDecryptBody.Visible = True
                Me.ExplorerTBDecryptAttachments.Visible = True
                Me.ExplorerRibbonTab.Visible = True
                Me.ExplorerRTEncryptionOptions.Visible = True
                Me.ExplorerRTDecryptionOptions.Visible = True
                Me.ExplorerRTOtherOptions.Visible = True
            End If
        End If
        ' Runs after every switch, including when the folder is Nothing, so Decrypt Message is
        ' disabled and hidden on the toolbar, the menu and the ribbon.
        Me.ExplorerTBDecryptMessage.Enabled = False
        Me.ExplorerTBDecryptMessage.Visible = False
        Me.ExplorerMBDecryptMessage.Enabled = False
        Me.ExplorerMBDecryptMessage.Visible = False
        Me.ExplorerRTDecryptMessage.Enabled = False
        Me.ExplorerRTDecryptMessage.Visible = False
    End Sub

    ''' <summary>
    ''' Traces the editor type and caption of each new inspector and clears the description of
    ''' InspectorToolBar.
    ''' </summary>
    Private Sub OutlookEvents_NewInspector(ByVal sender As Object, ByVal inspector As Object, ByVal folderName As String) Handles OutlookEvents.NewInspector
        Dim myInspector As Outlook.Inspector = inspector
        If Not Me.AddInEnabled Then Return
        MyTrace(TraceLevel.Info, myInspector.EditorType.ToString & "," & myInspector.Caption)
        Me.InspectorToolBar.Description = ""
    End Sub

End Class
