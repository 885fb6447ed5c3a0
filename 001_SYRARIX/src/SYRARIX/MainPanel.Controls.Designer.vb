Namespace SYRARIX
Partial Class MainPanel
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblGroundElev_Units As System.Windows.Forms.Label
    Friend WithEvents tbGroundElev As System.Windows.Forms.TextBox
    Friend WithEvents lblGroundElev As System.Windows.Forms.Label
    Friend WithEvents lblCursor As System.Windows.Forms.Label
    Friend WithEvents lblDisplayedArea As System.Windows.Forms.Label
    Friend WithEvents btnRedo As System.Windows.Forms.Button
    Friend WithEvents btnUndo As System.Windows.Forms.Button
    Friend WithEvents chkNoPauseAfterSlew As System.Windows.Forms.CheckBox
    Friend WithEvents gbHdgRef As System.Windows.Forms.GroupBox
    Friend WithEvents rbHdgRef_Cardinal As System.Windows.Forms.RadioButton
    Friend WithEvents rbHdgRef_AC As System.Windows.Forms.RadioButton
    Friend WithEvents lblSlew As System.Windows.Forms.Label
    Friend WithEvents gbSlewSpeed As System.Windows.Forms.GroupBox
    Friend WithEvents rbSlew_Nudge As System.Windows.Forms.RadioButton
    Friend WithEvents rbSlew_Medium As System.Windows.Forms.RadioButton
    Friend WithEvents rbSlew_Slow As System.Windows.Forms.RadioButton
    Friend WithEvents rbSlew_Fast As System.Windows.Forms.RadioButton
    Friend WithEvents btnSlewS As System.Windows.Forms.Button
    Friend WithEvents btnSlewW As System.Windows.Forms.Button
    Friend WithEvents btnSlewN As System.Windows.Forms.Button
    Friend WithEvents btnSlewE As System.Windows.Forms.Button
    Friend WithEvents lblZoom As System.Windows.Forms.Label
    Friend WithEvents pbData As System.Windows.Forms.PictureBox
    Friend WithEvents btnZoomOut As System.Windows.Forms.Button
    Friend WithEvents btnZoomIn As System.Windows.Forms.Button
    Friend WithEvents tt As System.Windows.Forms.ToolTip
    Friend WithEvents cmnu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_ClearData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProject_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_SaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions_Formats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions_Breakout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbBreakout As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOptions_UpdateOnStartup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions_Updates_GenRelease As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions_Updates_Development As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions_RepositionAC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions_Tooltips As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp_Manual As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
