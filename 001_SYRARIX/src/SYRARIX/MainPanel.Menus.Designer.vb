Namespace SYRARIX
Partial Class MainPanel
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuHelp_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp_CheckForUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuOptions_Select As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbSelectBdr As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents cmnuPlaceLight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Runways As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Links_Wide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Links_Narrow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Aprons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDelete_Light As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_GetAirportData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lbFileSelect As System.Windows.Forms.ListBox
    Friend WithEvents tbFileAP As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents mnuView_Links_Closed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuView_SetNarrow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbSetNarrow As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmnuUseStock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuView_DarkBG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDelete_Edge_CL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuEdge_CL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuLightBars As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuApproach As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuPlaceLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuInsertLight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDelete_Approach As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuSep_UseStock As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmnuPAPI_VASI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDelete_PAPI_VASI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuEdit_LightBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuEdit_Line As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuSep_Delete As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmnuDelete_LightBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_PCL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Links_Blank As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuEdit_Light As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDelete_LightBars As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_Select As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbProjects As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents mnuProject_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_Create As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_Compile As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
