' Hooks the add-in module into COM registration through Add-in Express and holds two Office
' command bar buttons whose events it can handle; Option Compare Text makes string comparisons in
' this file case-insensitive.
Option Compare Text
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule
 
#Region "Designer class support - do not modify the following code"
 
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        ' Creates the container on first request and reuses it afterwards, so callers never
        ' receive Nothing.
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        GetContainer = components
    End Function
 
    ' COM Registration Function - do not modify
    <ComRegisterFunction()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ' Runs when the assembly is registered for COM, receiving the type being registered.
        ADXAddinModule.ADXRegister(t)
    End Sub
 
    ' COM Unregistration Function - do not modify
    <ComUnregisterFunction()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ADXAddinModule.ADXUnregister(t)
    End Sub

    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub
    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive these buttons' events.
    ''' </summary>
    Private WithEvents SendKeyFileContextButton As Office.CommandBarButton
    Private WithEvents DecryptMessageContextButton As Office.CommandBarButton
#End Region
 
End Class
