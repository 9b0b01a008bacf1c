Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuWindow As System.Windows.Forms.ToolStripMenuItem
End Class
