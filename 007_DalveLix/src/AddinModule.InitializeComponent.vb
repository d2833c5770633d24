Imports AddinExpress.MSO

Partial Public Class AddinModule
	Inherits ADXAddinModule

#Region "Component Designer generated code"

       'NOTE: The following procedure is required by the Component Designer
       'It can be modified using the Component Designer.  Do not modify it
       'using the code editor.
       Private Sub InitializeComponent()
           Me.components = New System.ComponentModel.Container
           Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
           Me.ExplorerToolBar = New AddinExpress.MSO.ADXOlExplorerCommandBar(Me.components)
           Me.ExplorerTBLabel = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
           Me.ExplorerTBEncryptContents = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
           Me.ExplorerTBEncryptAttachments = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerTBEncryptImages = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerTBDecryptBody = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerTBDecryptAttachments = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerTBDecryptMessage = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerTBSendKeyFile = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.OutlookEvents = New AddinExpress.MSO.ADXOutlookAppEvents(Me.components)
           Me.ExplorerMenuBar = New AddinExpress.MSO.ADXOlExplorerCommandBar(Me.components)
           Me.ExplorerMBTools = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
           Me.ExplorerMBPTP = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
           Me.ExplorerMBEncryptContents = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerMBEncryptAttachments = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerMBEncryptImages = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerMBDecryptBody = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerMBDecryptAttachments = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerMBSaveOriginal = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerMBDecryptMessage = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.ExplorerMBSendKeyFile = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorToolBar = New AddinExpress.MSO.ADXOlInspectorCommandBar(Me.components)
           Me.InspectorTBLabel = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorTBEncryptContents = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorTBEncryptAttachments = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorTBEncryptImages = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorTBDecryptMessage = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorTBSendKeyFile = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorMenuBar = New AddinExpress.MSO.ADXOlInspectorCommandBar(Me.components)
           Me.InspectorMBTools = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
           Me.InspectorMBPTP = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
           Me.InspectorMBEncryptContents = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorMBEncryptAttachments = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorMBEncryptImages = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorMBSendKeyFile = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
           Me.InspectorRibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
           Me.InspectorRibbonGroup = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.InspectorRTEncryptContents = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.InspectorRTEncryptAttachments = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.InspectorRTEncryptImages = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.OutBoxTimer = New System.Windows.Forms.Timer(Me.components)
           Me.InspectorRibbonTabRead = New AddinExpress.MSO.ADXRibbonTab(Me.components)
           Me.InspectorRibbonGroupRead = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.InspectorRTDecryptMessage = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.InspectorRTSendKeyFile = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.InspectorRibbonTabContact = New AddinExpress.MSO.ADXRibbonTab(Me.components)
           Me.InspectorRibbonGroupContact = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.InspectorRTContactEmail = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
           Me.InspectorRTContactEmailMenu = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
           Me.InspectorRTContactEmail1 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.InspectorRTContactEmail2 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.InspectorRTContactEmail3 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.InspectorRTContactEncryptAll = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.InspectorRTContactEncryptAttachments = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.InspectorRTContactSendKeyFile = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
           Me.ExplorerRTStartClient = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.ExplorerRTLabel = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRTEncryptionOptions = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.ExplorerRTEncryptContents = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.AdxRibbonSeparator1 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
           Me.ExplorerRTEncryptAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.AdxRibbonSeparator2 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
           Me.ExplorerRTEncryptImages = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRTDecryptionOptions = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.ExplorerRTDecryptBody = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.AdxRibbonSeparator3 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
           Me.ExplorerRTDecryptAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRTOtherOptions = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.ExplorerRTSaveOriginal = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.ExplorerRTActions = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.ExplorerRTDecryptMessage = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRTSendKeyFile = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRTCSendKeyFile = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRTCDecryptMessage = New AddinExpress.MSO.ADXRibbonButton(Me.components)
           Me.ExplorerRibbonTabContextMenu = New AddinExpress.MSO.ADXRibbonContextMenu(Me.components)
           Me.AdxRibbonMenuSeparator1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
           Me.ResponseRibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
           Me.ResponseRibbonGroup = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
           Me.ResponseRTEncryptContents = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.ResponseRTEncryptAttachments = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           Me.ResponseRTEncryptImages = New AddinExpress.MSO.ADXRibbonCheckBox(Me.components)
           '
           'ExplorerToolBar
           '
           Me.ExplorerToolBar.CommandBarName = "Person To Person"
           Me.ExplorerToolBar.CommandBarTag = "78a37d43-28cd-4c7f-8276-7215cddfc92f"
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBLabel)
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBEncryptContents)
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBEncryptAttachments)
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBEncryptImages)
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBDecryptBody)
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBDecryptAttachments)
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBDecryptMessage)
           Me.ExplorerToolBar.Controls.Add(Me.ExplorerTBSendKeyFile)
           Me.ExplorerToolBar.ItemTypes = CType(5, AddinExpress.MSO.ADXOlExplorerItemTypes)
           Me.ExplorerToolBar.Temporary = True
           Me.ExplorerToolBar.UpdateCounter = 46
           '
           'ExplorerTBLabel
           '
           Me.ExplorerTBLabel.Caption = "Person To Person"
           Me.ExplorerTBLabel.ControlTag = "def5357e-162f-4e40-9b9f-1dad90f8b675"
           Me.ExplorerTBLabel.Image = 0
           Me.ExplorerTBLabel.ImageList = Me.ImageList
           Me.ExplorerTBLabel.ImageTransparentColor = System.Drawing.Color.Black
           Me.ExplorerTBLabel.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBLabel.Temporary = True
           Me.ExplorerTBLabel.TooltipText = "Start Personal Encryption Tool."
           Me.ExplorerTBLabel.UpdateCounter = 20
           '
           'ImageList
           '
           Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
           Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
           Me.ImageList.Images.SetKeyName(0, "VeldaVik.ico")
           Me.ImageList.Images.SetKeyName(1, "Lock32.bmp")
           Me.ImageList.Images.SetKeyName(2, "Unlock32-A.bmp")
           Me.ImageList.Images.SetKeyName(3, "Keys.ico")
           Me.ImageList.Images.SetKeyName(4, "AddressBook.png")
           Me.ImageList.Images.SetKeyName(5, "image2.bmp")
           Me.ImageList.Images.SetKeyName(6, "image3.bmp")
           Me.ImageList.Images.SetKeyName(7, "KeysRed.bmp")
           Me.ImageList.Images.SetKeyName(8, "keys32.bmp")
           '
           'ExplorerTBEncryptContents
           '
           Me.ExplorerTBEncryptContents.BeginGroup = True
           Me.ExplorerTBEncryptContents.Caption = "Encrypt All"
           Me.ExplorerTBEncryptContents.ControlTag = "da28b702-42b2-492f-b351-d4a6728e4833"
           Me.ExplorerTBEncryptContents.Image = 2
           Me.ExplorerTBEncryptContents.ImageList = Me.ImageList2
           Me.ExplorerTBEncryptContents.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerTBEncryptContents.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBEncryptContents.Temporary = True
           Me.ExplorerTBEncryptContents.TooltipText = "Encrypt Body and Attachments for All Outgoing Messages."
           Me.ExplorerTBEncryptContents.UpdateCounter = 30
           '
           'ImageList2
           '
           Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
           Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
           Me.ImageList2.Images.SetKeyName(0, "keys.bmp")
           Me.ImageList2.Images.SetKeyName(1, "Unlock32-A.bmp")
           Me.ImageList2.Images.SetKeyName(2, "Lock32.bmp")
           Me.ImageList2.Images.SetKeyName(3, "AddressBook.png")
           '
           'ExplorerTBEncryptAttachments
           '
           Me.ExplorerTBEncryptAttachments.Caption = "Encrypt Attachments"
           Me.ExplorerTBEncryptAttachments.ControlTag = "c0886347-e657-4a24-9981-7d8fa5793925"
           Me.ExplorerTBEncryptAttachments.Image = 2
           Me.ExplorerTBEncryptAttachments.ImageList = Me.ImageList2
           Me.ExplorerTBEncryptAttachments.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerTBEncryptAttachments.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBEncryptAttachments.Temporary = True
           Me.ExplorerTBEncryptAttachments.TooltipText = "Encrypt Only Attachments on All Outgoing Messages."
           Me.ExplorerTBEncryptAttachments.UpdateCounter = 15
           '
           'ExplorerTBEncryptImages
           '
           Me.ExplorerTBEncryptImages.Caption = "Encrypt Images"
           Me.ExplorerTBEncryptImages.ControlTag = "bb95d710-a255-48ae-9a2d-ab1e09e3f540"
           Me.ExplorerTBEncryptImages.Image = 2
           Me.ExplorerTBEncryptImages.ImageList = Me.ImageList2
           Me.ExplorerTBEncryptImages.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerTBEncryptImages.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBEncryptImages.Temporary = True
           Me.ExplorerTBEncryptImages.TooltipText = "Include Images in the Encryption."
           Me.ExplorerTBEncryptImages.UpdateCounter = 13
           '
           'ExplorerTBDecryptBody
           '
           Me.ExplorerTBDecryptBody.BeginGroup = True
           Me.ExplorerTBDecryptBody.Caption = "Decrypt Body"
           Me.ExplorerTBDecryptBody.ControlTag = "5c9bac37-cfaf-41d3-9a1c-11eccf5494f9"
           Me.ExplorerTBDecryptBody.Image = 1
           Me.ExplorerTBDecryptBody.ImageList = Me.ImageList2
           Me.ExplorerTBDecryptBody.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerTBDecryptBody.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBDecryptBody.Temporary = True
           Me.ExplorerTBDecryptBody.TooltipText = "Decrypt Message Body on Incoming Messages."
           Me.ExplorerTBDecryptBody.UpdateCounter = 9
           '
           'ExplorerTBDecryptAttachments
           '
           Me.ExplorerTBDecryptAttachments.Caption = "Decrypt Attachments"
           Me.ExplorerTBDecryptAttachments.ControlTag = "2e737726-4905-43e7-a739-66efc995a9a9"
           Me.ExplorerTBDecryptAttachments.Image = 1
           Me.ExplorerTBDecryptAttachments.ImageList = Me.ImageList2
           Me.ExplorerTBDecryptAttachments.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerTBDecryptAttachments.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBDecryptAttachments.Temporary = True
           Me.ExplorerTBDecryptAttachments.TooltipText = "Decrypt Attachments on Incoming Messages."
           Me.ExplorerTBDecryptAttachments.UpdateCounter = 12
           '
           'ExplorerTBDecryptMessage
           '
           Me.ExplorerTBDecryptMessage.BeginGroup = True
           Me.ExplorerTBDecryptMessage.Caption = "Decrypt Message"
           Me.ExplorerTBDecryptMessage.ControlTag = "91b5af23-9d94-4eff-b6ed-15caf45c1641"
           Me.ExplorerTBDecryptMessage.Image = 1
           Me.ExplorerTBDecryptMessage.ImageList = Me.ImageList2
           Me.ExplorerTBDecryptMessage.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerTBDecryptMessage.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBDecryptMessage.Temporary = True
           Me.ExplorerTBDecryptMessage.TooltipText = "Decrypt the Selected Message."
           Me.ExplorerTBDecryptMessage.UpdateCounter = 16
           '
           'ExplorerTBSendKeyFile
           '
           Me.ExplorerTBSendKeyFile.BeginGroup = True
           Me.ExplorerTBSendKeyFile.Caption = "Send Key File"
           Me.ExplorerTBSendKeyFile.ControlTag = "f38d4577-84a1-45cb-a700-f78d1268b5d4"
           Me.ExplorerTBSendKeyFile.Image = 0
           Me.ExplorerTBSendKeyFile.ImageList = Me.ImageList2
           Me.ExplorerTBSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerTBSendKeyFile.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerTBSendKeyFile.Temporary = True
           Me.ExplorerTBSendKeyFile.TooltipText = "Send your Public Key File to the sender of the selected messages."
           Me.ExplorerTBSendKeyFile.UpdateCounter = 62
           '
           'ExplorerMenuBar
           '
           Me.ExplorerMenuBar.CommandBarName = "Menu Bar"
           Me.ExplorerMenuBar.CommandBarTag = "dc5b056e-1064-411f-b84c-befdbe56954f"
           Me.ExplorerMenuBar.Controls.Add(Me.ExplorerMBTools)
           Me.ExplorerMenuBar.Position = AddinExpress.MSO.ADXMsoBarPosition.adxMsoBarPopup
           Me.ExplorerMenuBar.Temporary = True
           Me.ExplorerMenuBar.UpdateCounter = 42
           '
           'ExplorerMBTools
           '
           Me.ExplorerMBTools.AfterID = 522
           Me.ExplorerMBTools.Caption = "ExplorerMBTools"
           Me.ExplorerMBTools.Controls.Add(Me.ExplorerMBPTP)
           Me.ExplorerMBTools.ControlTag = "405bb462-2ea5-4c7e-ace8-b0c4ac684b61"
           Me.ExplorerMBTools.Id = 30007
           Me.ExplorerMBTools.Temporary = True
           Me.ExplorerMBTools.UpdateCounter = 19
           '
           'ExplorerMBPTP
           '
           Me.ExplorerMBPTP.BeginGroup = True
           Me.ExplorerMBPTP.Caption = "Person To Person"
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBEncryptContents)
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBEncryptAttachments)
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBEncryptImages)
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBDecryptBody)
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBDecryptAttachments)
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBSaveOriginal)
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBDecryptMessage)
           Me.ExplorerMBPTP.Controls.Add(Me.ExplorerMBSendKeyFile)
           Me.ExplorerMBPTP.ControlTag = "d5a48abb-2b6c-495d-bab0-80e53900d2bc"
           Me.ExplorerMBPTP.Temporary = True
           Me.ExplorerMBPTP.UpdateCounter = 15
           '
           'ExplorerMBEncryptContents
           '
           Me.ExplorerMBEncryptContents.Caption = "Encrypt Body and Attachments of All Outgoing Messages"
           Me.ExplorerMBEncryptContents.ControlTag = "131f7656-7fad-4c87-ad58-a55e08588cb5"
           Me.ExplorerMBEncryptContents.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerMBEncryptContents.Temporary = True
           Me.ExplorerMBEncryptContents.UpdateCounter = 4
           '
           'ExplorerMBEncryptAttachments
           '
           Me.ExplorerMBEncryptAttachments.Caption = "Encrypt Only Attachments of All Outgoing Messages"
           Me.ExplorerMBEncryptAttachments.ControlTag = "c5b4f3d7-ef45-4fa1-bd7d-4b178da30a2a"
           Me.ExplorerMBEncryptAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerMBEncryptAttachments.Temporary = True
           Me.ExplorerMBEncryptAttachments.UpdateCounter = 5
           '
           'ExplorerMBEncryptImages
           '
           Me.ExplorerMBEncryptImages.Caption = "Include Images in the Encryption"
           Me.ExplorerMBEncryptImages.ControlTag = "7eb95a7d-27a7-4a24-aec0-29ce2ba57de4"
           Me.ExplorerMBEncryptImages.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerMBEncryptImages.Temporary = True
           Me.ExplorerMBEncryptImages.UpdateCounter = 2
           '
           'ExplorerMBDecryptBody
           '
           Me.ExplorerMBDecryptBody.Caption = "Decrypt Incoming Message Body"
           Me.ExplorerMBDecryptBody.ControlTag = "bf7a255d-6748-4fb1-9333-93b076fa7377"
           Me.ExplorerMBDecryptBody.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerMBDecryptBody.Temporary = True
           Me.ExplorerMBDecryptBody.UpdateCounter = 3
           '
           'ExplorerMBDecryptAttachments
           '
           Me.ExplorerMBDecryptAttachments.Caption = "Decrypt Incoming Attachments"
           Me.ExplorerMBDecryptAttachments.ControlTag = "c7690055-6064-4c90-bcdc-1c19bbd7536e"
           Me.ExplorerMBDecryptAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerMBDecryptAttachments.Temporary = True
           Me.ExplorerMBDecryptAttachments.UpdateCounter = 4
           '
           'ExplorerMBSaveOriginal
           '
           Me.ExplorerMBSaveOriginal.Caption = "Save Original Copy to Sent Items"
           Me.ExplorerMBSaveOriginal.ControlTag = "808ebcc3-e756-4938-8bb6-2f300a2ff896"
           Me.ExplorerMBSaveOriginal.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerMBSaveOriginal.Temporary = True
           Me.ExplorerMBSaveOriginal.UpdateCounter = 6
           '
           'ExplorerMBDecryptMessage
           '
           Me.ExplorerMBDecryptMessage.BeginGroup = True
           Me.ExplorerMBDecryptMessage.Caption = "Decrypt Selected Message"
           Me.ExplorerMBDecryptMessage.ControlTag = "5bcec6bc-0763-4ee7-879d-da0c22bd8f38"
           Me.ExplorerMBDecryptMessage.Image = 1
           Me.ExplorerMBDecryptMessage.ImageList = Me.ImageList2
           Me.ExplorerMBDecryptMessage.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerMBDecryptMessage.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerMBDecryptMessage.Temporary = True
           Me.ExplorerMBDecryptMessage.UpdateCounter = 12
           '
           'ExplorerMBSendKeyFile
           '
           Me.ExplorerMBSendKeyFile.BeginGroup = True
           Me.ExplorerMBSendKeyFile.Caption = "Send Public Key File"
           Me.ExplorerMBSendKeyFile.ControlTag = "9fb40437-7fa2-4843-8965-5f4d5d7dda9e"
           Me.ExplorerMBSendKeyFile.Image = 0
           Me.ExplorerMBSendKeyFile.ImageList = Me.ImageList2
           Me.ExplorerMBSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerMBSendKeyFile.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.ExplorerMBSendKeyFile.Temporary = True
           Me.ExplorerMBSendKeyFile.UpdateCounter = 14
           '
           'InspectorToolBar
           '
           Me.InspectorToolBar.CommandBarName = "Person To Person"
           Me.InspectorToolBar.CommandBarTag = "40eeea78-649a-4282-8821-27188b50f75b"
           Me.InspectorToolBar.Controls.Add(Me.InspectorTBLabel)
           Me.InspectorToolBar.Controls.Add(Me.InspectorTBEncryptContents)
           Me.InspectorToolBar.Controls.Add(Me.InspectorTBEncryptAttachments)
           Me.InspectorToolBar.Controls.Add(Me.InspectorTBEncryptImages)
           Me.InspectorToolBar.Controls.Add(Me.InspectorTBDecryptMessage)
           Me.InspectorToolBar.Controls.Add(Me.InspectorTBSendKeyFile)
           Me.InspectorToolBar.Temporary = True
           Me.InspectorToolBar.UpdateCounter = 50
           '
           'InspectorTBLabel
           '
           Me.InspectorTBLabel.Caption = "Person To Person"
           Me.InspectorTBLabel.ControlTag = "d501d521-6ec0-459c-be2d-b28cf98c2b2b"
           Me.InspectorTBLabel.Image = 0
           Me.InspectorTBLabel.ImageList = Me.ImageList
           Me.InspectorTBLabel.ImageTransparentColor = System.Drawing.Color.Black
           Me.InspectorTBLabel.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.InspectorTBLabel.Temporary = True
           Me.InspectorTBLabel.TooltipText = "Start Personal Encryption Tool."
           Me.InspectorTBLabel.UpdateCounter = 8
           '
           'InspectorTBEncryptContents
           '
           Me.InspectorTBEncryptContents.BeginGroup = True
           Me.InspectorTBEncryptContents.Caption = "Encrypt All"
           Me.InspectorTBEncryptContents.ControlTag = "95edc3cf-442d-482c-aaaa-8a2cc3751ac5"
           Me.InspectorTBEncryptContents.Image = 2
           Me.InspectorTBEncryptContents.ImageList = Me.ImageList2
           Me.InspectorTBEncryptContents.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorTBEncryptContents.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.InspectorTBEncryptContents.Temporary = True
           Me.InspectorTBEncryptContents.TooltipText = "Encrypt the Body and Attachments of this Message."
           Me.InspectorTBEncryptContents.UpdateCounter = 13
           '
           'InspectorTBEncryptAttachments
           '
           Me.InspectorTBEncryptAttachments.Caption = "Encrypt Attachments"
           Me.InspectorTBEncryptAttachments.ControlTag = "d4bf5060-c319-4b1a-858f-42b25917445a"
           Me.InspectorTBEncryptAttachments.Image = 2
           Me.InspectorTBEncryptAttachments.ImageList = Me.ImageList2
           Me.InspectorTBEncryptAttachments.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorTBEncryptAttachments.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.InspectorTBEncryptAttachments.Temporary = True
           Me.InspectorTBEncryptAttachments.TooltipText = "Encrypt Only the Attachments of this Message."
           Me.InspectorTBEncryptAttachments.UpdateCounter = 12
           '
           'InspectorTBEncryptImages
           '
           Me.InspectorTBEncryptImages.Caption = "Encrypt Images"
           Me.InspectorTBEncryptImages.ControlTag = "08d7ee79-0a06-4e33-aa4c-a32d287f970a"
           Me.InspectorTBEncryptImages.Image = 2
           Me.InspectorTBEncryptImages.ImageList = Me.ImageList2
           Me.InspectorTBEncryptImages.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorTBEncryptImages.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.InspectorTBEncryptImages.Temporary = True
           Me.InspectorTBEncryptImages.TooltipText = "Include Images in the Encryption."
           Me.InspectorTBEncryptImages.UpdateCounter = 10
           '
           'InspectorTBDecryptMessage
           '
           Me.InspectorTBDecryptMessage.BeginGroup = True
           Me.InspectorTBDecryptMessage.Caption = "Decrypt Message"
           Me.InspectorTBDecryptMessage.ControlTag = "0e218911-0045-46ae-8113-c49013fec9d6"
           Me.InspectorTBDecryptMessage.Image = 1
           Me.InspectorTBDecryptMessage.ImageList = Me.ImageList2
           Me.InspectorTBDecryptMessage.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorTBDecryptMessage.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.InspectorTBDecryptMessage.Temporary = True
           Me.InspectorTBDecryptMessage.TooltipText = "Decrypt any encrypted components of this message."
           Me.InspectorTBDecryptMessage.UpdateCounter = 8
           '
           'InspectorTBSendKeyFile
           '
           Me.InspectorTBSendKeyFile.BeginGroup = True
           Me.InspectorTBSendKeyFile.Caption = "Send Key File"
           Me.InspectorTBSendKeyFile.ControlTag = "ae7a4dd0-50bd-4ff7-9382-c5ebcf290647"
           Me.InspectorTBSendKeyFile.Image = 0
           Me.InspectorTBSendKeyFile.ImageList = Me.ImageList2
           Me.InspectorTBSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorTBSendKeyFile.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.InspectorTBSendKeyFile.Temporary = True
           Me.InspectorTBSendKeyFile.TooltipText = "Send Public Key File to the sender of this message."
           Me.InspectorTBSendKeyFile.UpdateCounter = 11
           '
           'InspectorMenuBar
           '
           Me.InspectorMenuBar.CommandBarName = "Menu Bar"
           Me.InspectorMenuBar.CommandBarTag = "24183de8-d0fd-4f04-bf65-37cb88eed257"
           Me.InspectorMenuBar.Controls.Add(Me.InspectorMBTools)
           Me.InspectorMenuBar.Temporary = True
           Me.InspectorMenuBar.UpdateCounter = 35
           '
           'InspectorMBTools
           '
           Me.InspectorMBTools.BeginGroup = True
           Me.InspectorMBTools.Caption = "InspectorMBTools"
           Me.InspectorMBTools.Controls.Add(Me.InspectorMBPTP)
           Me.InspectorMBTools.ControlTag = "389a1311-447c-48db-b8f1-0d53350f630b"
           Me.InspectorMBTools.Id = 30007
           Me.InspectorMBTools.Temporary = True
           Me.InspectorMBTools.UpdateCounter = 9
           '
           'InspectorMBPTP
           '
           Me.InspectorMBPTP.BeginGroup = True
           Me.InspectorMBPTP.Caption = "Person To Person"
           Me.InspectorMBPTP.Controls.Add(Me.InspectorMBEncryptContents)
           Me.InspectorMBPTP.Controls.Add(Me.InspectorMBEncryptAttachments)
           Me.InspectorMBPTP.Controls.Add(Me.InspectorMBEncryptImages)
           Me.InspectorMBPTP.Controls.Add(Me.InspectorMBSendKeyFile)
           Me.InspectorMBPTP.ControlTag = "da3f0022-4984-4355-8d38-6f0a28d2eff5"
           Me.InspectorMBPTP.Temporary = True
           Me.InspectorMBPTP.UpdateCounter = 7
           '
           'InspectorMBEncryptContents
           '
           Me.InspectorMBEncryptContents.Caption = "Encrypt Message Body and Attachments"
           Me.InspectorMBEncryptContents.ControlTag = "158c22f3-c054-41fb-90d0-f049b9b63e39"
           Me.InspectorMBEncryptContents.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorMBEncryptContents.Temporary = True
           Me.InspectorMBEncryptContents.UpdateCounter = 3
           '
           'InspectorMBEncryptAttachments
           '
           Me.InspectorMBEncryptAttachments.Caption = "Encrypt Message Attachments Only"
           Me.InspectorMBEncryptAttachments.ControlTag = "11ea8c89-4b6c-4ece-a81f-f512dd33eaf4"
           Me.InspectorMBEncryptAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorMBEncryptAttachments.Temporary = True
           Me.InspectorMBEncryptAttachments.UpdateCounter = 2
           '
           'InspectorMBEncryptImages
           '
           Me.InspectorMBEncryptImages.Caption = "Include Images in the Encryption"
           Me.InspectorMBEncryptImages.ControlTag = "def54d24-ef28-4167-9cdb-de613e702513"
           Me.InspectorMBEncryptImages.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorMBEncryptImages.Temporary = True
           Me.InspectorMBEncryptImages.UpdateCounter = 2
           '
           'InspectorMBSendKeyFile
           '
           Me.InspectorMBSendKeyFile.BeginGroup = True
           Me.InspectorMBSendKeyFile.Caption = "Send Public Key File"
           Me.InspectorMBSendKeyFile.ControlTag = "bf7b626e-c6d0-43c8-845b-bb5c850c5d35"
           Me.InspectorMBSendKeyFile.Image = 0
           Me.InspectorMBSendKeyFile.ImageList = Me.ImageList2
           Me.InspectorMBSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorMBSendKeyFile.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
           Me.InspectorMBSendKeyFile.Temporary = True
           Me.InspectorMBSendKeyFile.UpdateCounter = 9
           '
           'InspectorRibbonTab
           '
           Me.InspectorRibbonTab.Caption = "Person To Person"
           Me.InspectorRibbonTab.Controls.Add(Me.InspectorRibbonGroup)
           Me.InspectorRibbonTab.Id = "adxRibbonTab_d932474277794246b83f5dc32feb971c"
           Me.InspectorRibbonTab.IdMso = "TabNewMailMessage"
           Me.InspectorRibbonTab.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
           '
           'InspectorRibbonGroup
           '
           Me.InspectorRibbonGroup.Caption = "Person To Person"
           Me.InspectorRibbonGroup.Controls.Add(Me.InspectorRTEncryptContents)
           Me.InspectorRibbonGroup.Controls.Add(Me.InspectorRTEncryptAttachments)
           Me.InspectorRibbonGroup.Controls.Add(Me.InspectorRTEncryptImages)
           Me.InspectorRibbonGroup.Id = "adxRibbonGroup_33e529b9a04a415ea307bfea925f9c62"
           Me.InspectorRibbonGroup.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRibbonGroup.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRibbonGroup.ScreenTip = "Person To Person"
           Me.InspectorRibbonGroup.SuperTip = "Person To Person Personal Encryption Tool."
           '
           'InspectorRTEncryptContents
           '
           Me.InspectorRTEncryptContents.Caption = "Encrypt All"
           Me.InspectorRTEncryptContents.Id = "adxRibbonCheckBox_7ca580a0915844cc8490dd89aae57aa1"
           Me.InspectorRTEncryptContents.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTEncryptContents.ScreenTip = "Encrypt Contents"
           Me.InspectorRTEncryptContents.SuperTip = "Encrypt the Body and Attachments of this Message."
           '
           'InspectorRTEncryptAttachments
           '
           Me.InspectorRTEncryptAttachments.Caption = "Encrypt Attachments"
           Me.InspectorRTEncryptAttachments.Id = "adxRibbonCheckBox_7d5e1b5ce23a481d97f28bda6484e12d"
           Me.InspectorRTEncryptAttachments.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTEncryptAttachments.ScreenTip = "Encrypt Attachments"
           Me.InspectorRTEncryptAttachments.SuperTip = "Encrypt Only the Attachments of this Message."
           '
           'InspectorRTEncryptImages
           '
           Me.InspectorRTEncryptImages.Caption = "Encrypt Images"
           Me.InspectorRTEncryptImages.Id = "adxRibbonCheckBox_d55fa299e0eb48e59d714026766fc161"
           Me.InspectorRTEncryptImages.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTEncryptImages.ScreenTip = "Include Images"
           Me.InspectorRTEncryptImages.SuperTip = "Include Images in the Encryption."
           '
           'OutBoxTimer
           '
           '
           'InspectorRibbonTabRead
           '
           Me.InspectorRibbonTabRead.Caption = "Person To Person"
           Me.InspectorRibbonTabRead.Controls.Add(Me.InspectorRibbonGroupRead)
           Me.InspectorRibbonTabRead.Id = "adxRibbonTab_d201d1577fab4345810c1b763ea904d8"
           Me.InspectorRibbonTabRead.IdMso = "TabReadMessage"
           Me.InspectorRibbonTabRead.Ribbons = CType(1L, AddinExpress.MSO.ADXRibbons)
           '
           'InspectorRibbonGroupRead
           '
           Me.InspectorRibbonGroupRead.Caption = "Person To Person"
           Me.InspectorRibbonGroupRead.Controls.Add(Me.InspectorRTDecryptMessage)
           Me.InspectorRibbonGroupRead.Controls.Add(Me.InspectorRTSendKeyFile)
           Me.InspectorRibbonGroupRead.Id = "adxRibbonGroup_deed1e74a450457a853fa706e20b0eea"
           Me.InspectorRibbonGroupRead.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRibbonGroupRead.Ribbons = CType(1L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRibbonGroupRead.ScreenTip = "Person To Person"
           Me.InspectorRibbonGroupRead.SuperTip = "Person To Person Personal Encryption Tool."
           '
           'InspectorRTDecryptMessage
           '
           Me.InspectorRTDecryptMessage.Caption = "Decrypt Message"
           Me.InspectorRTDecryptMessage.Id = "adxRibbonButton_4f0698da33b645de87736c65c2d39f09"
           Me.InspectorRTDecryptMessage.Image = 1
           Me.InspectorRTDecryptMessage.ImageList = Me.ImageList2
           Me.InspectorRTDecryptMessage.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorRTDecryptMessage.Ribbons = CType(1L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTDecryptMessage.ScreenTip = "Decrypt Message"
           Me.InspectorRTDecryptMessage.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.InspectorRTDecryptMessage.SuperTip = "Decrypt any encrypted components of this message."
           Me.InspectorRTDecryptMessage.Visible = False
           '
           'InspectorRTSendKeyFile
           '
           Me.InspectorRTSendKeyFile.Caption = "Send Key File"
           Me.InspectorRTSendKeyFile.Id = "adxRibbonButton_faffe177afd6463c88cf8bb4b3604bb7"
           Me.InspectorRTSendKeyFile.Image = 7
           Me.InspectorRTSendKeyFile.ImageList = Me.ImageList
           Me.InspectorRTSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorRTSendKeyFile.Ribbons = CType(1L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTSendKeyFile.ScreenTip = "Send Key File"
           Me.InspectorRTSendKeyFile.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.InspectorRTSendKeyFile.SuperTip = "Send your Public Key file to the sender of this message."
           '
           'AdxRibbonGroup1
           '
           Me.AdxRibbonGroup1.Caption = "AdxRibbonGroup1"
           Me.AdxRibbonGroup1.Id = "adxRibbonGroup_7556c6a427fc41caa4a68089122b2dd8"
           Me.AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.AdxRibbonGroup1.Ribbons = CType(1L, AddinExpress.MSO.ADXRibbons)
           '
           'InspectorRibbonTabContact
           '
           Me.InspectorRibbonTabContact.Caption = "Person To Person"
           Me.InspectorRibbonTabContact.Controls.Add(Me.InspectorRibbonGroupContact)
           Me.InspectorRibbonTabContact.Id = "adxRibbonTab_d201d1577fab4345810c1b763ea904d8"
           Me.InspectorRibbonTabContact.IdMso = "TabContact"
           Me.InspectorRibbonTabContact.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           '
           'InspectorRibbonGroupContact
           '
           Me.InspectorRibbonGroupContact.Caption = "Person To Person"
           Me.InspectorRibbonGroupContact.Controls.Add(Me.InspectorRTContactEmail)
           Me.InspectorRibbonGroupContact.Controls.Add(Me.InspectorRTContactEncryptAll)
           Me.InspectorRibbonGroupContact.Controls.Add(Me.InspectorRTContactEncryptAttachments)
           Me.InspectorRibbonGroupContact.Controls.Add(Me.InspectorRTContactSendKeyFile)
           Me.InspectorRibbonGroupContact.Id = "adxRibbonGroup_deed1e74a450457a853fa706e20b0eea"
           Me.InspectorRibbonGroupContact.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRibbonGroupContact.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRibbonGroupContact.ScreenTip = "Person To Person"
           Me.InspectorRibbonGroupContact.SuperTip = "Person To Person Personal Encryption Tool."
           '
           'InspectorRTContactEmail
           '
           Me.InspectorRTContactEmail.Caption = "E-mail"
           Me.InspectorRTContactEmail.Controls.Add(Me.InspectorRTContactEmailMenu)
           Me.InspectorRTContactEmail.Id = "adxRibbonSplitButton_008cb0c90e0742e389144f7922da3118"
           Me.InspectorRTContactEmail.Image = 3
           Me.InspectorRTContactEmail.ImageList = Me.ImageList2
           Me.InspectorRTContactEmail.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRTContactEmail.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactEmail.ScreenTip = "Select Email Address"
           Me.InspectorRTContactEmail.SuperTip = "Select the Email Address these settings will apply to."
           '
           'InspectorRTContactEmailMenu
           '
           Me.InspectorRTContactEmailMenu.Controls.Add(Me.InspectorRTContactEmail1)
           Me.InspectorRTContactEmailMenu.Controls.Add(Me.InspectorRTContactEmail2)
           Me.InspectorRTContactEmailMenu.Controls.Add(Me.InspectorRTContactEmail3)
           Me.InspectorRTContactEmailMenu.Id = "adxRibbonMenu_076663ca92a34ca2a4c4c3ce4062c1bb"
           Me.InspectorRTContactEmailMenu.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRTContactEmailMenu.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactEmailMenu.Title = "test title"
           '
           'InspectorRTContactEmail1
           '
           Me.InspectorRTContactEmail1.Caption = "E-mail"
           Me.InspectorRTContactEmail1.Id = "adxRibbonButton_3d6215ed6a2642f98da3cfcef6324527"
           Me.InspectorRTContactEmail1.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRTContactEmail1.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactEmail1.Tag = 1
           '
           'InspectorRTContactEmail2
           '
           Me.InspectorRTContactEmail2.Caption = "E-mail 2"
           Me.InspectorRTContactEmail2.Id = "adxRibbonButton_8b6974dac4374490a118c45491e8561b"
           Me.InspectorRTContactEmail2.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRTContactEmail2.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactEmail2.Tag = 2
           '
           'InspectorRTContactEmail3
           '
           Me.InspectorRTContactEmail3.Caption = "E-mail 3"
           Me.InspectorRTContactEmail3.Id = "adxRibbonButton_8df7636773054dcfa15bb3d025a93de5"
           Me.InspectorRTContactEmail3.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.InspectorRTContactEmail3.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactEmail3.Tag = 3
           '
           'InspectorRTContactEncryptAll
           '
           Me.InspectorRTContactEncryptAll.Caption = "Encrypt Contents"
           Me.InspectorRTContactEncryptAll.Id = "adxRibbonCheckBox_691aaef53deb4442b8dee024c801dbcf"
           Me.InspectorRTContactEncryptAll.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactEncryptAll.ScreenTip = "Encrypt Contents"
           Me.InspectorRTContactEncryptAll.SuperTip = "Encrypt the Body and Attachments of messages sent by this Contact."
           '
           'InspectorRTContactEncryptAttachments
           '
           Me.InspectorRTContactEncryptAttachments.Caption = "Encrypt Attachments"
           Me.InspectorRTContactEncryptAttachments.Id = "adxRibbonCheckBox_9672580281ee424ea5ed23dcd6eacd21"
           Me.InspectorRTContactEncryptAttachments.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactEncryptAttachments.ScreenTip = "Encrypt Attachments"
           Me.InspectorRTContactEncryptAttachments.SuperTip = "Encrypt Only the Attachments of messages sent by this Contact."
           '
           'InspectorRTContactSendKeyFile
           '
           Me.InspectorRTContactSendKeyFile.Caption = "Send Key File"
           Me.InspectorRTContactSendKeyFile.Id = "adxRibbonButton_faffe177afd6463c88cf8bb4b3604bb8"
           Me.InspectorRTContactSendKeyFile.Image = 0
           Me.InspectorRTContactSendKeyFile.ImageList = Me.ImageList2
           Me.InspectorRTContactSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.InspectorRTContactSendKeyFile.Ribbons = CType(32L, AddinExpress.MSO.ADXRibbons)
           Me.InspectorRTContactSendKeyFile.ScreenTip = "Send Key File"
           Me.InspectorRTContactSendKeyFile.ShowCaption = False
           Me.InspectorRTContactSendKeyFile.SuperTip = "Send your Public Key file to this Contact's selected E-mail address."
           '
           'ExplorerRibbonTab
           '
           Me.ExplorerRibbonTab.Caption = "Person To Person"
           Me.ExplorerRibbonTab.Controls.Add(Me.ExplorerRTStartClient)
           Me.ExplorerRibbonTab.Controls.Add(Me.ExplorerRTEncryptionOptions)
           Me.ExplorerRibbonTab.Controls.Add(Me.ExplorerRTDecryptionOptions)
           Me.ExplorerRibbonTab.Controls.Add(Me.ExplorerRTOtherOptions)
           Me.ExplorerRibbonTab.Controls.Add(Me.ExplorerRTActions)
           Me.ExplorerRibbonTab.Id = "adxRibbonTab_58f98f19e9e54869a04b71c6ee20b184"
           Me.ExplorerRibbonTab.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTStartClient
           '
           Me.ExplorerRTStartClient.Caption = "Start Client"
           Me.ExplorerRTStartClient.Controls.Add(Me.ExplorerRTLabel)
           Me.ExplorerRTStartClient.Id = "adxRibbonGroup_c2f14c17f4ca454aa9932cdf5de6134f"
           Me.ExplorerRTStartClient.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerRTStartClient.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTLabel
           '
           Me.ExplorerRTLabel.Caption = "vn.n.n"
           Me.ExplorerRTLabel.Id = "adxRibbonButton_750da7644fa546b2b6725ffd43665073"
           Me.ExplorerRTLabel.Image = 0
           Me.ExplorerRTLabel.ImageList = Me.ImageList
           Me.ExplorerRTLabel.ImageTransparentColor = System.Drawing.Color.Black
           Me.ExplorerRTLabel.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTLabel.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           '
           'ExplorerRTEncryptionOptions
           '
           Me.ExplorerRTEncryptionOptions.Caption = "Encryption Options"
           Me.ExplorerRTEncryptionOptions.Controls.Add(Me.ExplorerRTEncryptContents)
           Me.ExplorerRTEncryptionOptions.Controls.Add(Me.AdxRibbonSeparator1)
           Me.ExplorerRTEncryptionOptions.Controls.Add(Me.ExplorerRTEncryptAttachments)
           Me.ExplorerRTEncryptionOptions.Controls.Add(Me.AdxRibbonSeparator2)
           Me.ExplorerRTEncryptionOptions.Controls.Add(Me.ExplorerRTEncryptImages)
           Me.ExplorerRTEncryptionOptions.Id = "adxRibbonGroup_3a5a18047a00416d9142ff04374bce05"
           Me.ExplorerRTEncryptionOptions.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerRTEncryptionOptions.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTEncryptContents
           '
           Me.ExplorerRTEncryptContents.Caption = "Encrypt All"
           Me.ExplorerRTEncryptContents.Id = "adxRibbonButton_7775f12e02a14593883038623cd6f94e"
           Me.ExplorerRTEncryptContents.Image = 5
           Me.ExplorerRTEncryptContents.ImageList = Me.ImageList
           Me.ExplorerRTEncryptContents.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTEncryptContents.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTEncryptContents.ScreenTip = "Encrypt All."
           Me.ExplorerRTEncryptContents.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.ExplorerRTEncryptContents.SuperTip = "Encrypt Body and Attachments for All Outgoing Messages."
           Me.ExplorerRTEncryptContents.ToggleButton = True
           '
           'AdxRibbonSeparator1
           '
           Me.AdxRibbonSeparator1.Id = "adxRibbonSeparator_de79dceca6394b788b7cabdabee13a7a"
           Me.AdxRibbonSeparator1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTEncryptAttachments
           '
           Me.ExplorerRTEncryptAttachments.Caption = "Encrypt Attachments"
           Me.ExplorerRTEncryptAttachments.Id = "adxRibbonButton_3f4b28a74b2441e984eef78a20e57075"
           Me.ExplorerRTEncryptAttachments.Image = 5
           Me.ExplorerRTEncryptAttachments.ImageList = Me.ImageList
           Me.ExplorerRTEncryptAttachments.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTEncryptAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTEncryptAttachments.ScreenTip = "Encrypt Attachments."
           Me.ExplorerRTEncryptAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.ExplorerRTEncryptAttachments.SuperTip = "Encrypt Only Attachments on All Outgoing Messages."
           Me.ExplorerRTEncryptAttachments.ToggleButton = True
           '
           'AdxRibbonSeparator2
           '
           Me.AdxRibbonSeparator2.Id = "adxRibbonSeparator_5c39c77750c24fc89f06bc8da379711d"
           Me.AdxRibbonSeparator2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTEncryptImages
           '
           Me.ExplorerRTEncryptImages.Caption = "Encrypt Images"
           Me.ExplorerRTEncryptImages.Id = "adxRibbonButton_43d556b4df8147b7954127ed377af8c1"
           Me.ExplorerRTEncryptImages.Image = 5
           Me.ExplorerRTEncryptImages.ImageList = Me.ImageList
           Me.ExplorerRTEncryptImages.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTEncryptImages.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTEncryptImages.ScreenTip = "Encrypt Images."
           Me.ExplorerRTEncryptImages.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.ExplorerRTEncryptImages.SuperTip = "Include Images in the Encryption."
           Me.ExplorerRTEncryptImages.ToggleButton = True
           '
           'ExplorerRTDecryptionOptions
           '
           Me.ExplorerRTDecryptionOptions.Caption = "Decryption Options"
           Me.ExplorerRTDecryptionOptions.Controls.Add(Me.ExplorerRTDecryptBody)
           Me.ExplorerRTDecryptionOptions.Controls.Add(Me.AdxRibbonSeparator3)
           Me.ExplorerRTDecryptionOptions.Controls.Add(Me.ExplorerRTDecryptAttachments)
           Me.ExplorerRTDecryptionOptions.Id = "adxRibbonGroup_21df5723cc9e4a31afcf2f31b261e328"
           Me.ExplorerRTDecryptionOptions.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerRTDecryptionOptions.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTDecryptBody
           '
           Me.ExplorerRTDecryptBody.Caption = "Decrypt Body"
           Me.ExplorerRTDecryptBody.Id = "adxRibbonButton_19e5ea1d810f4df3967ba734196207c4"
           Me.ExplorerRTDecryptBody.Image = 6
           Me.ExplorerRTDecryptBody.ImageList = Me.ImageList
           Me.ExplorerRTDecryptBody.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTDecryptBody.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTDecryptBody.ScreenTip = "Decrypt Body."
           Me.ExplorerRTDecryptBody.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.ExplorerRTDecryptBody.SuperTip = "Decrypt Message Body on Incoming Messages."
           Me.ExplorerRTDecryptBody.ToggleButton = True
           '
           'AdxRibbonSeparator3
           '
           Me.AdxRibbonSeparator3.Id = "adxRibbonSeparator_4584d8568a874773b05f48bfb311ffb4"
           Me.AdxRibbonSeparator3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTDecryptAttachments
           '
           Me.ExplorerRTDecryptAttachments.Caption = "Decrypt Attachments"
           Me.ExplorerRTDecryptAttachments.Id = "adxRibbonButton_cfb9cb5f8216477fb4db27ef7925462f"
           Me.ExplorerRTDecryptAttachments.Image = 6
           Me.ExplorerRTDecryptAttachments.ImageList = Me.ImageList
           Me.ExplorerRTDecryptAttachments.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTDecryptAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTDecryptAttachments.ScreenTip = "Decrypt Attachments."
           Me.ExplorerRTDecryptAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.ExplorerRTDecryptAttachments.SuperTip = "Decrypt Attachments on Incoming Messages."
           Me.ExplorerRTDecryptAttachments.ToggleButton = True
           '
           'ExplorerRTOtherOptions
           '
           Me.ExplorerRTOtherOptions.Caption = "Other Options"
           Me.ExplorerRTOtherOptions.Controls.Add(Me.ExplorerRTSaveOriginal)
           Me.ExplorerRTOtherOptions.Id = "adxRibbonGroup_84016d95063d4ea9b5e3f6d4947b9b0b"
           Me.ExplorerRTOtherOptions.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerRTOtherOptions.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTSaveOriginal
           '
           Me.ExplorerRTSaveOriginal.Caption = "Save Original Copy to Sent Items"
           Me.ExplorerRTSaveOriginal.Id = "adxRibbonCheckBox_f03b2e3d0c554169ad2d662edf6d5ce0"
           Me.ExplorerRTSaveOriginal.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTSaveOriginal.ScreenTip = "Attach Original to Sent Item."
           Me.ExplorerRTSaveOriginal.SuperTip = "Attach Original Message to Encrypted Message saved in Sent Items."
           '
           'ExplorerRTActions
           '
           Me.ExplorerRTActions.Caption = "Actions"
           Me.ExplorerRTActions.Controls.Add(Me.ExplorerRTDecryptMessage)
           Me.ExplorerRTActions.Controls.Add(Me.ExplorerRTSendKeyFile)
           Me.ExplorerRTActions.Id = "adxRibbonGroup_1b44a323170b4d44a5bdd36b42f4c137"
           Me.ExplorerRTActions.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ExplorerRTActions.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTDecryptMessage
           '
           Me.ExplorerRTDecryptMessage.Caption = "Decrypt Message"
           Me.ExplorerRTDecryptMessage.Id = "adxRibbonButton_93602c1730c44c3780775228fb7aeef6"
           Me.ExplorerRTDecryptMessage.Image = 6
           Me.ExplorerRTDecryptMessage.ImageList = Me.ImageList
           Me.ExplorerRTDecryptMessage.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTDecryptMessage.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTDecryptMessage.ScreenTip = "Decrypt Message."
           Me.ExplorerRTDecryptMessage.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.ExplorerRTDecryptMessage.SuperTip = "Decrypt the currently selected message."
           '
           'ExplorerRTSendKeyFile
           '
           Me.ExplorerRTSendKeyFile.Caption = "Send Key File"
           Me.ExplorerRTSendKeyFile.Id = "adxRibbonButton_c314b58b060549bb9be67db8539b0fc2"
           Me.ExplorerRTSendKeyFile.Image = 8
           Me.ExplorerRTSendKeyFile.ImageList = Me.ImageList
           Me.ExplorerRTSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTSendKeyFile.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           Me.ExplorerRTSendKeyFile.ScreenTip = "Send Key File"
           Me.ExplorerRTSendKeyFile.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonControlSizeLarge
           Me.ExplorerRTSendKeyFile.SuperTip = "Send your Public Key File to the sender of the currently selected messages."
           '
           'ExplorerRTCSendKeyFile
           '
           Me.ExplorerRTCSendKeyFile.Caption = "Send &Key File"
           Me.ExplorerRTCSendKeyFile.Id = "adxRibbonButton_e72b74052bde4df7babffa63f74c4da4"
           Me.ExplorerRTCSendKeyFile.Image = 0
           Me.ExplorerRTCSendKeyFile.ImageList = Me.ImageList2
           Me.ExplorerRTCSendKeyFile.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTCSendKeyFile.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRTCDecryptMessage
           '
           Me.ExplorerRTCDecryptMessage.Caption = "Decr&ypt Message"
           Me.ExplorerRTCDecryptMessage.Id = "adxRibbonButton_563bae8da00b4b7f94ac898d98703283"
           Me.ExplorerRTCDecryptMessage.Image = 1
           Me.ExplorerRTCDecryptMessage.ImageList = Me.ImageList2
           Me.ExplorerRTCDecryptMessage.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
           Me.ExplorerRTCDecryptMessage.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ExplorerRibbonTabContextMenu
           '
           Me.ExplorerRibbonTabContextMenu.ContextMenuNames.AddRange(New String() {"Outlook.Explorer.ContextMenuMailItem", "Outlook.Explorer.ContextMenuMultipleItems", "Outlook.Explorer.ContextMenuContactItem"})
           Me.ExplorerRibbonTabContextMenu.Controls.Add(Me.AdxRibbonMenuSeparator1)
           Me.ExplorerRibbonTabContextMenu.Controls.Add(Me.ExplorerRTCDecryptMessage)
           Me.ExplorerRibbonTabContextMenu.Controls.Add(Me.ExplorerRTCSendKeyFile)
           Me.ExplorerRibbonTabContextMenu.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'AdxRibbonMenuSeparator1
           '
           Me.AdxRibbonMenuSeparator1.Caption = "AdxRibbonMenuSeparator1"
           Me.AdxRibbonMenuSeparator1.Id = "adxRibbonMenuSeparator_24ebb8e58ffe4931b9542d62b617b711"
           Me.AdxRibbonMenuSeparator1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
           '
           'ResponseRibbonTab
           '
           Me.ResponseRibbonTab.Caption = "Person To Person"
           Me.ResponseRibbonTab.Controls.Add(Me.ResponseRibbonGroup)
           Me.ResponseRibbonTab.Id = "adxRibbonTab_response"
           Me.ResponseRibbonTab.Ribbons = CType(0, AddinExpress.MSO.ADXRibbons)
           '
           'ResponseRibbonGroup
           '
           Me.ResponseRibbonGroup.Caption = "Person To Person"
           Me.ResponseRibbonGroup.Controls.Add(Me.ResponseRTEncryptContents)
           Me.ResponseRibbonGroup.Controls.Add(Me.ResponseRTEncryptAttachments)
           Me.ResponseRibbonGroup.Controls.Add(Me.ResponseRTEncryptImages)
           Me.ResponseRibbonGroup.Id = "adxRibbonGroup_Response"
           Me.ResponseRibbonGroup.ImageTransparentColor = System.Drawing.Color.Transparent
           Me.ResponseRibbonGroup.Ribbons = CType(0, AddinExpress.MSO.ADXRibbons)
           Me.ResponseRibbonGroup.ScreenTip = "Person To Person"
           Me.ResponseRibbonGroup.SuperTip = "Person To Person Personal Encryption Tool."
           '
           'ResponseRTEncryptContents
           '
           Me.ResponseRTEncryptContents.Caption = "Encrypt All"
           Me.ResponseRTEncryptContents.Id = "adxRibbonCheckBox1"
           Me.ResponseRTEncryptContents.Ribbons = CType(0, AddinExpress.MSO.ADXRibbons)
           Me.ResponseRTEncryptContents.ScreenTip = "Encrypt Contents"
           Me.ResponseRTEncryptContents.SuperTip = "Encrypt the Body and Attachments of this Message."
           '
           'ResponseRTEncryptAttachments
           '
           Me.ResponseRTEncryptAttachments.Caption = "Encrypt Attachments"
           Me.ResponseRTEncryptAttachments.Id = "adxRibbonCheckBox2"
           Me.ResponseRTEncryptAttachments.Ribbons = CType(0, AddinExpress.MSO.ADXRibbons)
           Me.ResponseRTEncryptAttachments.ScreenTip = "Encrypt Attachments"
           Me.ResponseRTEncryptAttachments.SuperTip = "Encrypt Only the Attachments of this Message."
           '
           'ResponseRTEncryptImages
           '
           Me.ResponseRTEncryptImages.Caption = "Encrypt Images"
           Me.ResponseRTEncryptImages.Id = "adxRibbonCheckBox3"
           Me.ResponseRTEncryptImages.Ribbons = CType(0, AddinExpress.MSO.ADXRibbons)
           Me.ResponseRTEncryptImages.ScreenTip = "Include Images"
           Me.ResponseRTEncryptImages.SuperTip = "Include Images in the Encryption."
           '
           'AddinModule
           '
           Me.AddinName = "Person To Person"
           Me.Description = "Person To Person Encryption Tool Add-In."
           Me.RegisterForAllUsers = True
           Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaOutlook

       End Sub

#End Region

End Class
