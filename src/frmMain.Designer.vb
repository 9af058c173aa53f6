Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents tsmiVersionInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSourceFilePath As System.Windows.Forms.TextBox
    Friend WithEvents btnSourceFileBrowse As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnWorkFolderBrowse As System.Windows.Forms.Button
    Friend WithEvents txtWorkFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnFfmpegPathBrowse As System.Windows.Forms.Button
    Friend WithEvents txtFfmpegPath As System.Windows.Forms.TextBox
    Friend WithEvents lblFfmpegPath As System.Windows.Forms.Label
    Friend WithEvents ssMain As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnAbort As System.Windows.Forms.Button
    Friend WithEvents cbVideoResolutionChange As System.Windows.Forms.CheckBox
    Friend WithEvents cbVideoResolution As System.Windows.Forms.ComboBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents cbAudioBitRate As System.Windows.Forms.ComboBox
    Friend WithEvents cbAudioBitRateChange As System.Windows.Forms.CheckBox
    Friend WithEvents cbVideoBitRateChange As System.Windows.Forms.CheckBox
    Friend WithEvents cbVideoBitRate As System.Windows.Forms.ComboBox
    Friend WithEvents cbAspectRatioKeep As System.Windows.Forms.CheckBox
    Friend WithEvents tsslProcessTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tMain As System.Windows.Forms.Timer
    Friend WithEvents cbDeleteWorkFile As System.Windows.Forms.CheckBox
    Friend WithEvents txtCrf As System.Windows.Forms.TextBox
    Friend WithEvents cbCrfChange As System.Windows.Forms.CheckBox
    Friend WithEvents tsmiOpenWorkFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cbVideoResolutionChangeExecFfmpeg As System.Windows.Forms.CheckBox
    Friend WithEvents cbCommentImageMultiThread As System.Windows.Forms.CheckBox
End Class
