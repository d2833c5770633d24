' Keeps the inline-reply ribbon's three encryption checkboxes consistent and seeds them from the
' explorer toolbar. When an inline response opens and the add-in is enabled, each checkbox is
' pressed unless its matching toolbar button is up. Checking contents or attachments unchecks the
' other. Unchecking either while the other is also unchecked clears images. Late-bound reads such
' as itemObject.class compile because Option Strict is Off.
Option Strict Off
Option Explicit On

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule


    Private Sub ResponseRTEncryptContents_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles ResponseRTEncryptContents.OnClick
        Dim btn As AddinExpress.MSO.ADXRibbonCheckBox = sender

        ' Pressed already holds the new state here. Unchecking contents while attachments is also
        ' unchecked leaves images with neither partner, so images is cleared too.
        If btn.Pressed Then
            'remove button 2
            ResponseRTEncryptAttachments.Pressed = False
        ElseIf Not ResponseRTEncryptAttachments.Pressed Then
            ResponseRTEncryptImages.Pressed = False
        End If
        Util.MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.Pressed.ToString)

    End Sub

    Private Sub ResponseRTEncryptAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles ResponseRTEncryptAttachments.OnClick
        Dim btn As AddinExpress.MSO.ADXRibbonCheckBox = sender

        ' Mirrors the contents handler: checking attachments unchecks contents.
        If btn.Pressed Then
            ResponseRTEncryptContents.Pressed = False
        ElseIf Not ResponseRTEncryptContents.Pressed Then
            ResponseRTEncryptImages.Pressed = False
        End If
        Util.MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.Pressed.ToString)

    End Sub


    Private Sub ResponseRTEncryptImages_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles ResponseRTEncryptImages.OnClick
        Dim btn As AddinExpress.MSO.ADXRibbonCheckBox = sender

        ' Only logs; clicking images never changes the other two boxes.
        Util.MyTrace(TraceLevel.Info, btn.Caption & "=" & btn.Pressed.ToString)
    End Sub

    Private Sub OutlookEvents_ExplorerInlineResponse(ByVal sender As Object, ByVal itemObject As Object) Handles OutlookEvents.ExplorerInlineResponse

        If Not AddInEnabled Then Return
        Util.MyTrace(TraceLevel.Info, "item class=" & [Enum].GetName(GetType(Outlook.OlObjectClass), itemObject.class))
        ' Any toolbar state other than up counts as pressed.
        ResponseRTEncryptContents.Pressed = ExplorerTBEncryptContents.State <> AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        ResponseRTEncryptAttachments.Pressed = ExplorerTBEncryptAttachments.State <> AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp
        ResponseRTEncryptImages.Pressed = ExplorerTBEncryptImages.State <> AddinExpress.MSO.ADXMsoButtonState.adxMsoButtonUp

    End Sub

End Class
