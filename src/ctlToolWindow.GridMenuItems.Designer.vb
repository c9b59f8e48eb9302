Partial Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cmiLanguageGoogleTranslator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiUseStatusTooltip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOutOfDate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bwTestMicrosoftTranslator As System.ComponentModel.BackgroundWorker
    Friend WithEvents cmiLanguageAddToProject As System.Windows.Forms.ToolStripMenuItem
End Class
