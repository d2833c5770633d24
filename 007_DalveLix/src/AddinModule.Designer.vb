Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Friend WithEvents AdxRibbonGroup1 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents InspectorRibbonGroupRead As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents InspectorRTSendKeyFile As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents InspectorRibbonTabContact As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents InspectorRibbonGroupContact As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents InspectorRTContactSendKeyFile As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents InspectorTBSendKeyFile As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorMBSendKeyFile As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents InspectorRTContactEncryptAll As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents InspectorRTContactEncryptAttachments As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents ExplorerMBSaveOriginal As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorRTDecryptMessage As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents InspectorTBDecryptMessage As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents InspectorRTContactEmail As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents InspectorRTContactEmailMenu As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents InspectorRTContactEmail1 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents InspectorRTContactEmail2 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents InspectorRTContactEmail3 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerTBDecryptBody As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerMBDecryptBody As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents ExplorerRibbonTab As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents ExplorerRTStartClient As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents ExplorerRTEncryptionOptions As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents ExplorerRTLabel As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTDecryptionOptions As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents ExplorerRTOtherOptions As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents ExplorerRTActions As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents ExplorerRTEncryptContents As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTEncryptAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTEncryptImages As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTDecryptBody As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTDecryptAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTSaveOriginal As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents ExplorerRTDecryptMessage As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTSendKeyFile As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonSeparator1 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents AdxRibbonSeparator2 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents AdxRibbonSeparator3 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents ExplorerRTCSendKeyFile As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRTCDecryptMessage As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents ExplorerRibbonTabContextMenu As AddinExpress.MSO.ADXRibbonContextMenu
    Friend WithEvents AdxRibbonMenuSeparator1 As AddinExpress.MSO.ADXRibbonMenuSeparator
End Class
