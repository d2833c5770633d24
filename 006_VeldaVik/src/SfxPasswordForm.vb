' Collects a password for a self-decrypting file in a modal dialog that closes with OK or Cancel
' as its result. On load, each text box, radio button, check box, numeric box and button gets its
' Tag as a tooltip and gets focus handlers that show that Tag in the status area. OK closes the
' dialog only after ValidateControls has run the password length check. The password box starts
' filled from the saved signing pass phrase.
Option Compare Text
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Public Class SfxPasswordForm
    Dim CancelFlag As Boolean

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Util.MyTrace(TraceLevel.Info, "")
        ' A failed check returns without closing, so the dialog stays open with the warning shown.
        If Not ValidateControls() Then Exit Sub
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Util.MyTrace(TraceLevel.Info, "")
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub SfxPasswordForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyData = Keys.F1 Then
            ' The help topic is named after the form, e.g. SfxPasswordForm.htm.
            Help.ShowHelp(Me, Util.HelpPath(), HelpNavigator.Topic, Me.Name & ".htm")
            e.Handled = True
        End If

        If e.KeyData = Keys.F12 Then
            ' Lets pending window messages be handled before the form is printed.
            Application.DoEvents()
            Util.PrintForm(Me)
            DisplayStatus("Printing completed...")
            e.Handled = True
        End If
    End Sub

    Private Sub SfxPasswordForm_load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Util.MyTrace(TraceLevel.Info, "")
        Text = Util.AssemblyTitle(True) & " Self-Decrypting File"
        Icon = Main.MainForm.Icon
        For Each Ctrl As Control In [Controls] 'build tooltip list
            If IsFocusControl(Ctrl) Then
                ToolTip.SetToolTip(Ctrl, Ctrl.Tag)
                AddHandler Ctrl.GotFocus, AddressOf Control_GotFocus
                AddHandler Ctrl.LostFocus, AddressOf Control_LostFocus
            End If
        Next
    End Sub

    Private Function IsFocusControl(ByVal Control As Control) As Boolean
        ' Controls of any other type fall through to the default False, so they get no tooltip or
        ' focus handlers.
        If TypeOf Control Is TextBox _
                Or TypeOf Control Is RadioButton _
                Or TypeOf Control Is CheckBox _
                Or TypeOf Control Is NumericUpDown _
                Or TypeOf Control Is Button _
                Then
            Return True
        Else

        End If
    End Function

    Private Sub DisplayStatus(ByVal MsgObj As Object, Optional ByVal ImageKey As String = "")
        Dim MsgText As String
        ' An exception shows only its message but traces its full text, and uses the warning image
        ' when no image is given.
        If TypeOf MsgObj Is System.Exception Then
            MsgText = MsgObj.message
            If ImageKey.Length = 0 Then ImageKey = "warning"
            Util.MyTrace(TraceLevel.Info, MsgObj.ToString)
        Else
            MsgText = MsgObj
            Util.MyTrace(TraceLevel.Info, MsgText)
        End If
        StatusArea.Text = MsgText
        If ImageKey = "" Then
            StatusArea.Image = Nothing
        Else
            StatusArea.Image = Main.MainForm.SmallImageList.Images(ImageKey)
        End If
        ' Processes pending messages so the status text repaints at once.
        Application.DoEvents()
    End Sub

    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        DisplayStatus(sender.tag)
        ' Buttons keep their colour; other inputs stay highlighted until LostFocus resets them to
        ' black.
        If Not TypeOf sender Is Button Then
            CType(sender, Control).ForeColor = SystemColors.ActiveCaption
        End If
    End Sub

    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, Control).ForeColor = Color.Black
    End Sub

    Private Sub PasswordBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PasswordBox.Validating
        ' For example, a 5 character password cancels validation and keeps focus in the box, while
        ' 6 or more characters pass.
        If CType(sender, TextBox).Text.Length < 6 Then
            DisplayStatus("Password must be at least 6 characters long.", "warning")
            e.Cancel = True
        End If
    End Sub

    Private Function ValidateControls() As Boolean
        Util.MyTrace(TraceLevel.Info, "")
        For Each Ctrl As Control In [Controls] ' force validation of the text boxes
            If TypeOf Ctrl Is TextBox Then
                ' Validation is switched on for one box at a time and back off after each check,
                ' so ValidateChildren checks only this box.
                Ctrl.CausesValidation = True
                Ctrl.Focus()
                ' ValidateChildren runs the Validating handler of the box switched on (Mono's
                ' Validate runs none). On failure the focus stays in the offending box.
                If Not ValidateChildren() Then
                    Ctrl.CausesValidation = False
                    Return False
                Else
                    Ctrl.CausesValidation = False
                End If
            End If
        Next
        Return True
    End Function

    Public Sub New()
        InitializeComponent()
        ' The Validating check still applies to this pre-filled value.
        PasswordBox.Text = My.Settings.SigningPassPhrase
    End Sub

End Class
