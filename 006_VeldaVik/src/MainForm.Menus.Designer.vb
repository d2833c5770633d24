Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog

    Friend WithEvents FileMenuExportDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenuImportDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FileMenuLogout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLogin As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLogout As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSendInstall As System.Windows.Forms.ToolStripButton
    Friend WithEvents HelpMenuEmailTrace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsMenuSharing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSync As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TagInputBox As System.Windows.Forms.TextBox
    Friend WithEvents DownloadButton As System.Windows.Forms.Button
    Friend WithEvents DownloadCancelButton As System.Windows.Forms.Button
    Friend WithEvents SearchBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents HelpMenuRegister As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpMenuPurchase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents WorkingDirLabel As System.Windows.Forms.Label
    Friend WithEvents ToolStripWorkingDirPrev As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripWorkingDirNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents FileListContextPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenuRecentDirectories As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripHome As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripFinalSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripVault As System.Windows.Forms.ToolStripButton
    Friend WithEvents FileListContextVaultAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorPLOpen As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProcessingListContextOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessingListContextNotepad As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessingListContextDecrypt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorPLRemove As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FileMenuBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorPLNew As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProcessingListContextNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessingListContextRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PassPhraseLabel As System.Windows.Forms.Label
    Friend WithEvents PassPhraseBox As System.Windows.Forms.TextBox
    Friend WithEvents HelpMenuRegisterAdmin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripEncryptSfxMail As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripEncryptSfx As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContactListMenuSendCommonKeyFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessingListContextOpenTracked As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SDPassword As System.Windows.Forms.ColumnHeader

End Class
