Imports System.ComponentModel
Imports System.Windows.Forms

Namespace SYRARIX
Partial Class MainPanel
    Inherits Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblGroundElev_Units = New System.Windows.Forms.Label()
        Me.tbGroundElev = New System.Windows.Forms.TextBox()
        Me.lblGroundElev = New System.Windows.Forms.Label()
        Me.lblCursor = New System.Windows.Forms.Label()
        Me.lblDisplayedArea = New System.Windows.Forms.Label()
        Me.btnRedo = New System.Windows.Forms.Button()
        Me.btnUndo = New System.Windows.Forms.Button()
        Me.chkNoPauseAfterSlew = New System.Windows.Forms.CheckBox()
        Me.gbHdgRef = New System.Windows.Forms.GroupBox()
        Me.rbHdgRef_Cardinal = New System.Windows.Forms.RadioButton()
        Me.rbHdgRef_AC = New System.Windows.Forms.RadioButton()
        Me.lblSlew = New System.Windows.Forms.Label()
        Me.gbSlewSpeed = New System.Windows.Forms.GroupBox()
        Me.rbSlew_Nudge = New System.Windows.Forms.RadioButton()
        Me.rbSlew_Medium = New System.Windows.Forms.RadioButton()
        Me.rbSlew_Slow = New System.Windows.Forms.RadioButton()
        Me.rbSlew_Fast = New System.Windows.Forms.RadioButton()
        Me.btnSlewS = New System.Windows.Forms.Button()
        Me.btnSlewW = New System.Windows.Forms.Button()
        Me.btnSlewN = New System.Windows.Forms.Button()
        Me.btnSlewE = New System.Windows.Forms.Button()
        Me.lblZoom = New System.Windows.Forms.Label()
        Me.pbData = New System.Windows.Forms.PictureBox()
        Me.cmnu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnuEdge_CL = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuApproach = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuPAPI_VASI = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuLightBars = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuPlaceLight = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuPlaceLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEditLinkLighting = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEdit_Light = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEdit_Line = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEdit_RunwayEnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEdit_PAPI_VASI = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEdit_Edge_CL = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEdit_Approach = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEdit_LightBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuLineExtend = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuInsertLight = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuSep_Edit = New System.Windows.Forms.ToolStripSeparator()
        Me.cmnuJoin = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuPasteLight = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuAssign = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuCopyLight = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuSep_Delete = New System.Windows.Forms.ToolStripSeparator()
        Me.cmnuDelete_Edge_CL = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDelete_Approach = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDelete_PAPI_VASI = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDelete_LightBars = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDelete_LightBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDelete_Light = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDeleteLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuSep_UseStock = New System.Windows.Forms.ToolStripSeparator()
        Me.cmnuUseStock = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuSep_UserAC = New System.Windows.Forms.ToolStripSeparator()
        Me.cmnuCenterOnAC = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuRecenterAtMouse = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuACtoMouse = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnZoomOut = New System.Windows.Forms.Button()
        Me.btnZoomIn = New System.Windows.Forms.Button()
        Me.tt = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProject_Select = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbProjects = New System.Windows.Forms.ToolStripComboBox()
        Me.mnuProject_Create = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProject_Import = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProject_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProject_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProject_SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProject_ClearData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProject_Compile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProject_StripArport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProject_GetAirportData = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFileAP = New System.Windows.Forms.ToolStripTextBox()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions_Tooltips = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOptions_Formats = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions_Select = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbSelectBdr = New System.Windows.Forms.ToolStripTextBox()
        Me.mnuOptions_Breakout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbBreakout = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOptions_TaxiwayLighting = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions_NoPurge = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOptions_UpdateOnStartup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions_Updates_GenRelease = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions_Updates_Development = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions_RepositionAC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp_Manual = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp_CheckForUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu = New System.Windows.Forms.MenuStrip()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_Runways = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_Links_Wide = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_Links_Narrow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_Links_Blank = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_Links_Closed = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_TaxiPaths = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_VehiclePaths = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_Aprons = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuView_FailedTaxiways = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuView_StockData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuView_LightSize_Increase = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_LightSize_Decrease = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_LightSize_Auto = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuView_SetNarrow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbSetNarrow = New System.Windows.Forms.ToolStripTextBox()
        Me.mnuView_PathWidth = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbPathWidth = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuView_DarkBG = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_PCL = New System.Windows.Forms.ToolStripMenuItem()
        Me.lbFileSelect = New System.Windows.Forms.ListBox()
        Me.lblShowData = New System.Windows.Forms.Label()
        Me.gbHdgRef.SuspendLayout()
        Me.gbSlewSpeed.SuspendLayout()
        CType(Me.pbData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmnu.SuspendLayout()
        Me.mnu.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblGroundElev_Units
        '
        Me.lblGroundElev_Units.AutoSize = True
        Me.lblGroundElev_Units.Location = New System.Drawing.Point(1027, 178)
        Me.lblGroundElev_Units.Name = "lblGroundElev_Units"
        Me.lblGroundElev_Units.Size = New System.Drawing.Size(27, 13)
        Me.lblGroundElev_Units.TabIndex = 370
        Me.lblGroundElev_Units.Text = "   m."
        Me.lblGroundElev_Units.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbGroundElev
        '
        Me.tbGroundElev.Location = New System.Drawing.Point(979, 175)
        Me.tbGroundElev.Name = "tbGroundElev"
        Me.tbGroundElev.ReadOnly = True
        Me.tbGroundElev.Size = New System.Drawing.Size(45, 20)
        Me.tbGroundElev.TabIndex = 369
        Me.tbGroundElev.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblGroundElev
        '
        Me.lblGroundElev.AutoSize = True
        Me.lblGroundElev.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGroundElev.Location = New System.Drawing.Point(957, 159)
        Me.lblGroundElev.Name = "lblGroundElev"
        Me.lblGroundElev.Size = New System.Drawing.Size(105, 13)
        Me.lblGroundElev.TabIndex = 368
        Me.lblGroundElev.Text = "Ground Elevation"
        '
        'lblCursor
        '
        Me.lblCursor.AutoSize = True
        Me.lblCursor.Location = New System.Drawing.Point(28, 600)
        Me.lblCursor.Name = "lblCursor"
        Me.lblCursor.Size = New System.Drawing.Size(69, 13)
        Me.lblCursor.TabIndex = 364
        Me.lblCursor.Text = "Cursor Pos'n:"
        '
        'lblDisplayedArea
        '
        Me.lblDisplayedArea.AutoSize = True
        Me.lblDisplayedArea.Location = New System.Drawing.Point(692, 600)
        Me.lblDisplayedArea.Name = "lblDisplayedArea"
        Me.lblDisplayedArea.Size = New System.Drawing.Size(81, 13)
        Me.lblDisplayedArea.TabIndex = 363
        Me.lblDisplayedArea.Text = "Displayed Area:"
        Me.lblDisplayedArea.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnRedo
        '
        Me.btnRedo.Location = New System.Drawing.Point(1001, 582)
        Me.btnRedo.Enabled = False
        Me.btnRedo.Name = "btnRedo"
        Me.btnRedo.Size = New System.Drawing.Size(48, 26)
        Me.btnRedo.TabIndex = 362
        Me.btnRedo.Text = "Redo"
        Me.btnRedo.UseVisualStyleBackColor = True
        '
        'btnUndo
        '
        Me.btnUndo.Location = New System.Drawing.Point(942, 582)
        Me.btnUndo.Enabled = False
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Size = New System.Drawing.Size(53, 26)
        Me.btnUndo.TabIndex = 361
        Me.btnUndo.Text = "Undo"
        Me.btnUndo.UseVisualStyleBackColor = True
        '
        'chkNoPauseAfterSlew
        '
        Me.chkNoPauseAfterSlew.AutoSize = True
        Me.chkNoPauseAfterSlew.Location = New System.Drawing.Point(938, 526)
        Me.chkNoPauseAfterSlew.Name = "chkNoPauseAfterSlew"
        Me.chkNoPauseAfterSlew.Size = New System.Drawing.Size(124, 17)
        Me.chkNoPauseAfterSlew.TabIndex = 360
        Me.chkNoPauseAfterSlew.Text = "No Pause After Slew"
        Me.chkNoPauseAfterSlew.UseVisualStyleBackColor = True
        '
        'gbHdgRef
        '
        Me.gbHdgRef.Controls.Add(Me.rbHdgRef_Cardinal)
        Me.gbHdgRef.Controls.Add(Me.rbHdgRef_AC)
        Me.gbHdgRef.Location = New System.Drawing.Point(960, 450)
        Me.gbHdgRef.Name = "gbHdgRef"
        Me.gbHdgRef.Size = New System.Drawing.Size(86, 70)
        Me.gbHdgRef.TabIndex = 359
        Me.gbHdgRef.TabStop = False
        Me.gbHdgRef.Text = "Relative to"
        '
        'rbHdgRef_Cardinal
        '
        Me.rbHdgRef_Cardinal.AutoSize = True
        Me.rbHdgRef_Cardinal.Location = New System.Drawing.Point(6, 41)
        Me.rbHdgRef_Cardinal.Name = "rbHdgRef_Cardinal"
        Me.rbHdgRef_Cardinal.Size = New System.Drawing.Size(63, 17)
        Me.rbHdgRef_Cardinal.TabIndex = 209
        Me.rbHdgRef_Cardinal.TabStop = True
        Me.rbHdgRef_Cardinal.Text = "Cardinal"
        Me.rbHdgRef_Cardinal.UseVisualStyleBackColor = True
        '
        'rbHdgRef_AC
        '
        Me.rbHdgRef_AC.AutoSize = True
        Me.rbHdgRef_AC.Location = New System.Drawing.Point(6, 18)
        Me.rbHdgRef_AC.Name = "rbHdgRef_AC"
        Me.rbHdgRef_AC.Size = New System.Drawing.Size(67, 17)
        Me.rbHdgRef_AC.TabIndex = 107
        Me.rbHdgRef_AC.TabStop = True
        Me.rbHdgRef_AC.Text = "A/C Hdg"
        Me.rbHdgRef_AC.UseVisualStyleBackColor = True
        '
        'lblSlew
        '
        Me.lblSlew.AutoSize = True
        Me.lblSlew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSlew.Location = New System.Drawing.Point(956, 213)
        Me.lblSlew.Name = "lblSlew"
        Me.lblSlew.Size = New System.Drawing.Size(84, 13)
        Me.lblSlew.TabIndex = 358
        Me.lblSlew.Text = "Slew Controls"
        '
        'gbSlewSpeed
        '
        Me.gbSlewSpeed.Controls.Add(Me.rbSlew_Nudge)
        Me.gbSlewSpeed.Controls.Add(Me.rbSlew_Medium)
        Me.gbSlewSpeed.Controls.Add(Me.rbSlew_Slow)
        Me.gbSlewSpeed.Controls.Add(Me.rbSlew_Fast)
        Me.gbSlewSpeed.Location = New System.Drawing.Point(961, 317)
        Me.gbSlewSpeed.Name = "gbSlewSpeed"
        Me.gbSlewSpeed.Size = New System.Drawing.Size(79, 120)
        Me.gbSlewSpeed.TabIndex = 357
        Me.gbSlewSpeed.TabStop = False
        Me.gbSlewSpeed.Text = "Speed"
        '
        'rbSlew_Nudge
        '
        Me.rbSlew_Nudge.AutoSize = True
        Me.rbSlew_Nudge.Location = New System.Drawing.Point(6, 94)
        Me.rbSlew_Nudge.Name = "rbSlew_Nudge"
        Me.rbSlew_Nudge.Size = New System.Drawing.Size(57, 17)
        Me.rbSlew_Nudge.TabIndex = 210
        Me.rbSlew_Nudge.TabStop = True
        Me.rbSlew_Nudge.Text = "Nudge"
        Me.rbSlew_Nudge.UseVisualStyleBackColor = True
        '
        'rbSlew_Medium
        '
        Me.rbSlew_Medium.AutoSize = True
        Me.rbSlew_Medium.Location = New System.Drawing.Point(6, 44)
        Me.rbSlew_Medium.Name = "rbSlew_Medium"
        Me.rbSlew_Medium.Size = New System.Drawing.Size(62, 17)
        Me.rbSlew_Medium.TabIndex = 209
        Me.rbSlew_Medium.TabStop = True
        Me.rbSlew_Medium.Text = "Medium"
        Me.rbSlew_Medium.UseVisualStyleBackColor = True
        '
        'rbSlew_Slow
        '
        Me.rbSlew_Slow.AutoSize = True
        Me.rbSlew_Slow.Location = New System.Drawing.Point(6, 69)
        Me.rbSlew_Slow.Name = "rbSlew_Slow"
        Me.rbSlew_Slow.Size = New System.Drawing.Size(48, 17)
        Me.rbSlew_Slow.TabIndex = 108
        Me.rbSlew_Slow.TabStop = True
        Me.rbSlew_Slow.Text = "Slow"
        Me.rbSlew_Slow.UseVisualStyleBackColor = True
        '
        'rbSlew_Fast
        '
        Me.rbSlew_Fast.AutoSize = True
        Me.rbSlew_Fast.Location = New System.Drawing.Point(6, 19)
        Me.rbSlew_Fast.Name = "rbSlew_Fast"
        Me.rbSlew_Fast.Size = New System.Drawing.Size(45, 17)
        Me.rbSlew_Fast.TabIndex = 107
        Me.rbSlew_Fast.TabStop = True
        Me.rbSlew_Fast.Text = "Fast"
        Me.rbSlew_Fast.UseVisualStyleBackColor = True
        '
        'btnSlewS
        '
        Me.btnSlewS.Location = New System.Drawing.Point(984, 281)
        Me.btnSlewS.Name = "btnSlewS"
        Me.btnSlewS.Size = New System.Drawing.Size(28, 28)
        Me.btnSlewS.TabIndex = 356
        Me.btnSlewS.Text = "\/"
        Me.btnSlewS.UseVisualStyleBackColor = True
        '
        'btnSlewW
        '
        Me.btnSlewW.Location = New System.Drawing.Point(950, 260)
        Me.btnSlewW.Name = "btnSlewW"
        Me.btnSlewW.Size = New System.Drawing.Size(28, 28)
        Me.btnSlewW.TabIndex = 355
        Me.btnSlewW.Text = "<--"
        Me.btnSlewW.UseVisualStyleBackColor = True
        '
        'btnSlewN
        '
        Me.btnSlewN.Location = New System.Drawing.Point(984, 238)
        Me.btnSlewN.Name = "btnSlewN"
        Me.btnSlewN.Size = New System.Drawing.Size(28, 28)
        Me.btnSlewN.TabIndex = 354
        Me.btnSlewN.Text = "/\"
        Me.btnSlewN.UseVisualStyleBackColor = True
        '
        'btnSlewE
        '
        Me.btnSlewE.Location = New System.Drawing.Point(1018, 260)
        Me.btnSlewE.Name = "btnSlewE"
        Me.btnSlewE.Size = New System.Drawing.Size(28, 28)
        Me.btnSlewE.TabIndex = 353
        Me.btnSlewE.Text = "-->"
        Me.btnSlewE.UseVisualStyleBackColor = True
        '
        'lblZoom
        '
        Me.lblZoom.AutoSize = True
        Me.lblZoom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZoom.Location = New System.Drawing.Point(978, 91)
        Me.lblZoom.Name = "lblZoom"
        Me.lblZoom.Size = New System.Drawing.Size(38, 13)
        Me.lblZoom.TabIndex = 352
        Me.lblZoom.Text = "Zoom"
        '
        'pbData
        '
        Me.pbData.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbData.ContextMenuStrip = Me.cmnu
        Me.pbData.Location = New System.Drawing.Point(12, 27)
        Me.pbData.Name = "pbData"
        Me.pbData.Size = New System.Drawing.Size(909, 565)
        Me.pbData.TabIndex = 351
        Me.pbData.TabStop = False
        '
        'cmnu
        '
        Me.cmnu.AllowDrop = True
        Me.cmnu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuEdge_CL, Me.cmnuApproach, Me.cmnuPAPI_VASI, Me.cmnuLightBars, Me.cmnuPlaceLight, Me.cmnuPlaceLine, Me.cmnuEditLinkLighting, Me.cmnuEdit_Light, Me.cmnuEdit_Line, Me.cmnuEdit_RunwayEnd, Me.cmnuEdit_PAPI_VASI, Me.cmnuEdit_Edge_CL, Me.cmnuEdit_Approach, Me.cmnuEdit_LightBar, Me.cmnuLineExtend, Me.cmnuInsertLight, Me.cmnuSep_Edit, Me.cmnuJoin, Me.cmnuPasteLight, Me.cmnuAssign, Me.cmnuCopyLight, Me.cmnuSep_Delete, Me.cmnuDelete_Edge_CL, Me.cmnuDelete_Approach, Me.cmnuDelete_PAPI_VASI, Me.cmnuDelete_LightBars, Me.cmnuDelete_LightBar, Me.cmnuDelete_Light, Me.cmnuDeleteLine, Me.cmnuSep_UseStock, Me.cmnuUseStock, Me.cmnuSep_UserAC, Me.cmnuCenterOnAC, Me.cmnuRecenterAtMouse, Me.cmnuACtoMouse})
        Me.cmnu.Name = "cmnu_RightClick"
        Me.cmnu.Size = New System.Drawing.Size(254, 710)
        '
        'cmnuEdge_CL
        '
        Me.cmnuEdge_CL.Name = "cmnuEdge_CL"
        Me.cmnuEdge_CL.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdge_CL.Text = "Add/Edit Edge and C/L Lights"
        '
        'cmnuApproach
        '
        Me.cmnuApproach.Name = "cmnuApproach"
        Me.cmnuApproach.Size = New System.Drawing.Size(253, 22)
        Me.cmnuApproach.Text = "Add/Edit Approach Lights"
        '
        'cmnuPAPI_VASI
        '
        Me.cmnuPAPI_VASI.Name = "cmnuPAPI_VASI"
        Me.cmnuPAPI_VASI.Size = New System.Drawing.Size(253, 22)
        Me.cmnuPAPI_VASI.Text = "Add/Edit PAPI/VASI(s)"
        '
        'cmnuLightBars
        '
        Me.cmnuLightBars.Name = "cmnuLightBars"
        Me.cmnuLightBars.Size = New System.Drawing.Size(253, 22)
        Me.cmnuLightBars.Text = "Add Dual Light Bars"
        '
        'cmnuPlaceLight
        '
        Me.cmnuPlaceLight.Name = "cmnuPlaceLight"
        Me.cmnuPlaceLight.Size = New System.Drawing.Size(253, 22)
        Me.cmnuPlaceLight.Text = "Add Single Light"
        '
        'cmnuPlaceLine
        '
        Me.cmnuPlaceLine.Name = "cmnuPlaceLine"
        Me.cmnuPlaceLine.Size = New System.Drawing.Size(253, 22)
        Me.cmnuPlaceLine.Text = "Add Line of Lights"
        '
        'cmnuEditLinkLighting
        '
        Me.cmnuEditLinkLighting.Name = "cmnuEditLinkLighting"
        Me.cmnuEditLinkLighting.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEditLinkLighting.Text = "Edit Link Lighting"
        '
        'cmnuEdit_Light
        '
        Me.cmnuEdit_Light.Name = "cmnuEdit_Light"
        Me.cmnuEdit_Light.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdit_Light.Text = "Edit Selected Light(s)"
        '
        'cmnuEdit_Line
        '
        Me.cmnuEdit_Line.Name = "cmnuEdit_Line"
        Me.cmnuEdit_Line.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdit_Line.Text = "Edit Line Parameters"
        '
        'cmnuEdit_RunwayEnd
        '
        Me.cmnuEdit_RunwayEnd.Name = "cmnuEdit_RunwayEnd"
        Me.cmnuEdit_RunwayEnd.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdit_RunwayEnd.Text = "Edit Runway End Lights"
        '
        'cmnuEdit_PAPI_VASI
        '
        Me.cmnuEdit_PAPI_VASI.Name = "cmnuEdit_PAPI_VASI"
        Me.cmnuEdit_PAPI_VASI.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdit_PAPI_VASI.Text = "Edit PAPI/VASI"
        '
        'cmnuEdit_Edge_CL
        '
        Me.cmnuEdit_Edge_CL.Name = "cmnuEdit_Edge_CL"
        Me.cmnuEdit_Edge_CL.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdit_Edge_CL.Text = "Edit Edge/CL Lights"
        '
        'cmnuEdit_Approach
        '
        Me.cmnuEdit_Approach.Name = "cmnuEdit_Approach"
        Me.cmnuEdit_Approach.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdit_Approach.Text = "Edit Approach Lights"
        '
        'cmnuEdit_LightBar
        '
        Me.cmnuEdit_LightBar.Name = "cmnuEdit_LightBar"
        Me.cmnuEdit_LightBar.Size = New System.Drawing.Size(253, 22)
        Me.cmnuEdit_LightBar.Text = "Edit Light Bar"
        '
        'cmnuLineExtend
        '
        Me.cmnuLineExtend.Name = "cmnuLineExtend"
        Me.cmnuLineExtend.Size = New System.Drawing.Size(253, 22)
        Me.cmnuLineExtend.Text = "Extend Line"
        '
        'cmnuInsertLight
        '
        Me.cmnuInsertLight.Name = "cmnuInsertLight"
        Me.cmnuInsertLight.Size = New System.Drawing.Size(253, 22)
        Me.cmnuInsertLight.Text = "Insert Light into Line"
        '
        'cmnuSep_Edit
        '
        Me.cmnuSep_Edit.Name = "cmnuSep_Edit"
        Me.cmnuSep_Edit.Size = New System.Drawing.Size(250, 6)
        '
        'cmnuJoin
        '
        Me.cmnuJoin.Name = "cmnuJoin"
        Me.cmnuJoin.Size = New System.Drawing.Size(253, 22)
        Me.cmnuJoin.Text = "Join Lights"
        '
        'cmnuPasteLight
        '
        Me.cmnuPasteLight.Name = "cmnuPasteLight"
        Me.cmnuPasteLight.Size = New System.Drawing.Size(253, 22)
        Me.cmnuPasteLight.Text = "Paste Light"
        '
        'cmnuAssign
        '
        Me.cmnuAssign.Name = "cmnuAssign"
        Me.cmnuAssign.Size = New System.Drawing.Size(253, 22)
        Me.cmnuAssign.Text = "Assign"
        '
        'cmnuCopyLight
        '
        Me.cmnuCopyLight.Name = "cmnuCopyLight"
        Me.cmnuCopyLight.Size = New System.Drawing.Size(253, 22)
        Me.cmnuCopyLight.Text = "Copy Light"
        '
        'cmnuSep_Delete
        '
        Me.cmnuSep_Delete.Name = "cmnuSep_Delete"
        Me.cmnuSep_Delete.Size = New System.Drawing.Size(250, 6)
        '
        'cmnuDelete_Edge_CL
        '
        Me.cmnuDelete_Edge_CL.Name = "cmnuDelete_Edge_CL"
        Me.cmnuDelete_Edge_CL.Size = New System.Drawing.Size(253, 22)
        Me.cmnuDelete_Edge_CL.Text = "Delete Edge and C/L Lights"
        '
        'cmnuDelete_Approach
        '
        Me.cmnuDelete_Approach.Name = "cmnuDelete_Approach"
        Me.cmnuDelete_Approach.Size = New System.Drawing.Size(253, 22)
        Me.cmnuDelete_Approach.Text = "Delete Approach Lights"
        '
        'cmnuDelete_PAPI_VASI
        '
        Me.cmnuDelete_PAPI_VASI.Name = "cmnuDelete_PAPI_VASI"
        Me.cmnuDelete_PAPI_VASI.Size = New System.Drawing.Size(253, 22)
        Me.cmnuDelete_PAPI_VASI.Text = "Delete PAPI/VASIs"
        '
        'cmnuDelete_LightBars
        '
        Me.cmnuDelete_LightBars.Name = "cmnuDelete_LightBars"
        Me.cmnuDelete_LightBars.Size = New System.Drawing.Size(253, 22)
        Me.cmnuDelete_LightBars.Text = "Delete Light Bars"
        '
        'cmnuDelete_LightBar
        '
        Me.cmnuDelete_LightBar.Name = "cmnuDelete_LightBar"
        Me.cmnuDelete_LightBar.Size = New System.Drawing.Size(253, 22)
        Me.cmnuDelete_LightBar.Text = "Delete Light Bar"
        '
        'cmnuDelete_Light
        '
        Me.cmnuDelete_Light.Name = "cmnuDelete_Light"
        Me.cmnuDelete_Light.Size = New System.Drawing.Size(253, 22)
        Me.cmnuDelete_Light.Text = "Delete Selected Light(s)"
        '
        'cmnuDeleteLine
        '
        Me.cmnuDeleteLine.Name = "cmnuDeleteLine"
        Me.cmnuDeleteLine.Size = New System.Drawing.Size(253, 22)
        Me.cmnuDeleteLine.Text = "Delete Line"
        '
        'cmnuSep_UseStock
        '
        Me.cmnuSep_UseStock.Name = "cmnuSep_UseStock"
        Me.cmnuSep_UseStock.Size = New System.Drawing.Size(250, 6)
        '
        'cmnuUseStock
        '
        Me.cmnuUseStock.Name = "cmnuUseStock"
        Me.cmnuUseStock.Size = New System.Drawing.Size(253, 22)
        Me.cmnuUseStock.Text = "Add/Use Stock Data"
        '
        'cmnuSep_UserAC
        '
        Me.cmnuSep_UserAC.Name = "cmnuSep_UserAC"
        Me.cmnuSep_UserAC.Size = New System.Drawing.Size(250, 6)
        '
        'cmnuCenterOnAC
        '
        Me.cmnuCenterOnAC.Name = "cmnuCenterOnAC"
        Me.cmnuCenterOnAC.Size = New System.Drawing.Size(253, 22)
        Me.cmnuCenterOnAC.Text = "Recenter on User A/C (Ctrl-C)"
        '
        'cmnuRecenterAtMouse
        '
        Me.cmnuRecenterAtMouse.Name = "cmnuRecenterAtMouse"
        Me.cmnuRecenterAtMouse.Size = New System.Drawing.Size(253, 22)
        Me.cmnuRecenterAtMouse.Text = "Recenter at Mouse Position"
        '
        'cmnuACtoMouse
        '
        Me.cmnuACtoMouse.Name = "cmnuACtoMouse"
        Me.cmnuACtoMouse.Size = New System.Drawing.Size(253, 22)
        Me.cmnuACtoMouse.Text = "Move User A/C to Mouse Position"
        '
        'btnZoomOut
        '
        Me.btnZoomOut.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnZoomOut.Location = New System.Drawing.Point(1020, 84)
        Me.btnZoomOut.Name = "btnZoomOut"
        Me.btnZoomOut.Size = New System.Drawing.Size(25, 25)
        Me.btnZoomOut.TabIndex = 350
        Me.btnZoomOut.Text = "-"
        Me.btnZoomOut.UseVisualStyleBackColor = True
        '
        'btnZoomIn
        '
        Me.btnZoomIn.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnZoomIn.Location = New System.Drawing.Point(947, 84)
        Me.btnZoomIn.Name = "btnZoomIn"
        Me.btnZoomIn.Size = New System.Drawing.Size(25, 25)
        Me.btnZoomIn.TabIndex = 349
        Me.btnZoomIn.Text = "+"
        Me.btnZoomIn.UseVisualStyleBackColor = True
        '
        'tt
        '
        Me.tt.AutoPopDelay = 60000
        Me.tt.InitialDelay = INVALID_POSN
        Me.tt.ReshowDelay = 100
        '
        'mnuProject
        '
        Me.mnuProject.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProject_Select, Me.mnuProject_Create, Me.mnuProject_Import, Me.mnuProject_Delete, Me.ToolStripSeparator19, Me.mnuProject_Save, Me.mnuProject_SaveAs, Me.mnuProject_ClearData, Me.ToolStripSeparator18, Me.mnuProject_Compile, Me.mnuProject_StripArport, Me.ToolStripSeparator1, Me.mnuProject_GetAirportData})
        Me.mnuProject.Name = "mnuProject"
        Me.mnuProject.Size = New System.Drawing.Size(56, 20)
        Me.mnuProject.Text = "Project"
        '
        'mnuProject_Select
        '
        Me.mnuProject_Select.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cbProjects})
        Me.mnuProject_Select.Name = "mnuProject_Select"
        Me.mnuProject_Select.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_Select.Text = "Select Project"
        '
        'cbProjects
        '
        Me.cbProjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProjects.MaxDropDownItems = 25
        Me.cbProjects.Name = "cbProjects"
        Me.cbProjects.Size = New System.Drawing.Size(121, 23)
        '
        'mnuProject_Create
        '
        Me.mnuProject_Create.Name = "mnuProject_Create"
        Me.mnuProject_Create.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_Create.Text = "Create New Project"
        '
        'mnuProject_Import
        '
        Me.mnuProject_Import.Name = "mnuProject_Import"
        Me.mnuProject_Import.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_Import.Text = "Import EVMEREX 2/3 Project Data"
        '
        'mnuProject_Delete
        '
        Me.mnuProject_Delete.Name = "mnuProject_Delete"
        Me.mnuProject_Delete.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_Delete.Text = "Delete Project"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(277, 6)
        '
        'mnuProject_Save
        '
        Me.mnuProject_Save.Name = "mnuProject_Save"
        Me.mnuProject_Save.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_Save.Text = "Save Placement Data"
        '
        'mnuProject_SaveAs
        '
        Me.mnuProject_SaveAs.Name = "mnuProject_SaveAs"
        Me.mnuProject_SaveAs.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_SaveAs.Text = "Save Placement Data As ..."
        '
        'mnuProject_ClearData
        '
        Me.mnuProject_ClearData.Name = "mnuProject_ClearData"
        Me.mnuProject_ClearData.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_ClearData.Text = "Clear Placement Data"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(277, 6)
        '
        'mnuProject_Compile
        '
        Me.mnuProject_Compile.Name = "mnuProject_Compile"
        Me.mnuProject_Compile.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_Compile.Text = "Compile Data"
        '
        'mnuProject_StripArport
        '
        Me.mnuProject_StripArport.Name = "mnuProject_StripArport"
        Me.mnuProject_StripArport.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_StripArport.Text = "Purge Airport Reference File Stock Data"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(277, 6)
        '
        'mnuProject_GetAirportData
        '
        Me.mnuProject_GetAirportData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbFileAP})
        Me.mnuProject_GetAirportData.Name = "mnuProject_GetAirportData"
        Me.mnuProject_GetAirportData.Size = New System.Drawing.Size(280, 22)
        Me.mnuProject_GetAirportData.Text = "(Re)Load Airport Reference File"
        '
        'tbFileAP
        '
        Me.tbFileAP.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbFileAP.Name = "tbFileAP"
        Me.tbFileAP.Size = New System.Drawing.Size(100, 23)
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions_Tooltips, Me.ToolStripSeparator7, Me.mnuOptions_Formats, Me.mnuOptions_Select, Me.mnuOptions_Breakout, Me.ToolStripSeparator3, Me.mnuOptions_TaxiwayLighting, Me.mnuOptions_NoPurge, Me.ToolStripSeparator8, Me.mnuOptions_UpdateOnStartup, Me.mnuOptions_RepositionAC})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(61, 20)
        Me.mnuOptions.Text = "Options"
        '
        'mnuOptions_Tooltips
        '
        Me.mnuOptions_Tooltips.Checked = True
        Me.mnuOptions_Tooltips.CheckOnClick = True
        Me.mnuOptions_Tooltips.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuOptions_Tooltips.Name = "mnuOptions_Tooltips"
        Me.mnuOptions_Tooltips.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_Tooltips.Text = "Show Tooltips"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(252, 6)
        '
        'mnuOptions_Formats
        '
        Me.mnuOptions_Formats.Name = "mnuOptions_Formats"
        Me.mnuOptions_Formats.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_Formats.Text = "Display Formats/Units"
        '
        'mnuOptions_Select
        '
        Me.mnuOptions_Select.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbSelectBdr})
        Me.mnuOptions_Select.Name = "mnuOptions_Select"
        Me.mnuOptions_Select.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_Select.Text = "Select Proximity (pixels)"
        '
        'tbSelectBdr
        '
        Me.tbSelectBdr.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbSelectBdr.Name = "tbSelectBdr"
        Me.tbSelectBdr.Size = New System.Drawing.Size(100, 23)
        '
        'mnuOptions_Breakout
        '
        Me.mnuOptions_Breakout.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbBreakout})
        Me.mnuOptions_Breakout.Name = "mnuOptions_Breakout"
        Me.mnuOptions_Breakout.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_Breakout.Text = "Mouse Breakout (pixels)"
        '
        'tbBreakout
        '
        Me.tbBreakout.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbBreakout.Name = "tbBreakout"
        Me.tbBreakout.Size = New System.Drawing.Size(100, 23)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(252, 6)
        '
        'mnuOptions_TaxiwayLighting
        '
        Me.mnuOptions_TaxiwayLighting.Name = "mnuOptions_TaxiwayLighting"
        Me.mnuOptions_TaxiwayLighting.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_TaxiwayLighting.Text = "Default Lighting Parameters"
        '
        'mnuOptions_NoPurge
        '
        Me.mnuOptions_NoPurge.CheckOnClick = True
        Me.mnuOptions_NoPurge.Name = "mnuOptions_NoPurge"
        Me.mnuOptions_NoPurge.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_NoPurge.Text = "Don't Purge PAPI/VASIs"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(252, 6)
        '
        'mnuOptions_UpdateOnStartup
        '
        Me.mnuOptions_UpdateOnStartup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions_Updates_GenRelease, Me.mnuOptions_Updates_Development})
        Me.mnuOptions_UpdateOnStartup.Name = "mnuOptions_UpdateOnStartup"
        Me.mnuOptions_UpdateOnStartup.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_UpdateOnStartup.Text = "Check for Updates at Startup"
        '
        'mnuOptions_Updates_GenRelease
        '
        Me.mnuOptions_Updates_GenRelease.Checked = True
        Me.mnuOptions_Updates_GenRelease.CheckOnClick = True
        Me.mnuOptions_Updates_GenRelease.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuOptions_Updates_GenRelease.Name = "mnuOptions_Updates_GenRelease"
        Me.mnuOptions_Updates_GenRelease.Size = New System.Drawing.Size(192, 22)
        Me.mnuOptions_Updates_GenRelease.Text = "General Releases"
        '
        'mnuOptions_Updates_Development
        '
        Me.mnuOptions_Updates_Development.Checked = True
        Me.mnuOptions_Updates_Development.CheckOnClick = True
        Me.mnuOptions_Updates_Development.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuOptions_Updates_Development.Name = "mnuOptions_Updates_Development"
        Me.mnuOptions_Updates_Development.Size = New System.Drawing.Size(192, 22)
        Me.mnuOptions_Updates_Development.Text = "Development Releases"
        '
        'mnuOptions_RepositionAC
        '
        Me.mnuOptions_RepositionAC.CheckOnClick = True
        Me.mnuOptions_RepositionAC.Name = "mnuOptions_RepositionAC"
        Me.mnuOptions_RepositionAC.Size = New System.Drawing.Size(255, 22)
        Me.mnuOptions_RepositionAC.Text = "Reposition A/C when Data Loaded"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelp_Manual, Me.mnuHelp_About, Me.mnuHelp_CheckForUpdate})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "Help"
        '
        'mnuHelp_Manual
        '
        Me.mnuHelp_Manual.Name = "mnuHelp_Manual"
        Me.mnuHelp_Manual.Size = New System.Drawing.Size(166, 22)
        Me.mnuHelp_Manual.Text = "User Manual"
        '
        'mnuHelp_About
        '
        Me.mnuHelp_About.Name = "mnuHelp_About"
        Me.mnuHelp_About.Size = New System.Drawing.Size(166, 22)
        Me.mnuHelp_About.Text = "About"
        '
        'mnuHelp_CheckForUpdate
        '
        Me.mnuHelp_CheckForUpdate.Name = "mnuHelp_CheckForUpdate"
        Me.mnuHelp_CheckForUpdate.Size = New System.Drawing.Size(166, 22)
        Me.mnuHelp_CheckForUpdate.Text = "Check for Update"
        '
        'mnu
        '
        Me.mnu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.mnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProject, Me.mnuView, Me.mnuOptions, Me.mnuHelp})
        Me.mnu.Location = New System.Drawing.Point(0, 0)
        Me.mnu.Name = "mnu"
        Me.mnu.Size = New System.Drawing.Size(1094, 24)
        Me.mnu.TabIndex = 365
        Me.mnu.Text = "mnu"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuView_Runways, Me.mnuView_Links_Wide, Me.mnuView_Links_Narrow, Me.mnuView_Links_Blank, Me.mnuView_Links_Closed, Me.mnuView_TaxiPaths, Me.mnuView_VehiclePaths, Me.mnuView_Aprons, Me.ToolStripSeparator9, Me.mnuView_FailedTaxiways, Me.ToolStripSeparator4, Me.mnuView_StockData, Me.ToolStripSeparator6, Me.mnuView_LightSize_Increase, Me.mnuView_LightSize_Decrease, Me.mnuView_LightSize_Auto, Me.ToolStripSeparator2, Me.mnuView_SetNarrow, Me.mnuView_PathWidth, Me.ToolStripSeparator5, Me.mnuView_DarkBG, Me.mnuView_PCL})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(44, 20)
        Me.mnuView.Text = "View"
        '
        'mnuView_Runways
        '
        Me.mnuView_Runways.CheckOnClick = True
        Me.mnuView_Runways.Name = "mnuView_Runways"
        Me.mnuView_Runways.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_Runways.Text = "Runways"
        '
        'mnuView_Links_Wide
        '
        Me.mnuView_Links_Wide.CheckOnClick = True
        Me.mnuView_Links_Wide.Name = "mnuView_Links_Wide"
        Me.mnuView_Links_Wide.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_Links_Wide.Text = "Links - Wide (with designator)"
        '
        'mnuView_Links_Narrow
        '
        Me.mnuView_Links_Narrow.CheckOnClick = True
        Me.mnuView_Links_Narrow.Name = "mnuView_Links_Narrow"
        Me.mnuView_Links_Narrow.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_Links_Narrow.Text = "Links - Narrow"
        '
        'mnuView_Links_Blank
        '
        Me.mnuView_Links_Blank.CheckOnClick = True
        Me.mnuView_Links_Blank.Name = "mnuView_Links_Blank"
        Me.mnuView_Links_Blank.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_Links_Blank.Text = "Links - No Designator"
        '
        'mnuView_Links_Closed
        '
        Me.mnuView_Links_Closed.CheckOnClick = True
        Me.mnuView_Links_Closed.Name = "mnuView_Links_Closed"
        Me.mnuView_Links_Closed.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_Links_Closed.Text = "Links - Closed"
        '
        'mnuView_TaxiPaths
        '
        Me.mnuView_TaxiPaths.CheckOnClick = True
        Me.mnuView_TaxiPaths.Name = "mnuView_TaxiPaths"
        Me.mnuView_TaxiPaths.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_TaxiPaths.Text = "Taxi Paths and Parking"
        '
        'mnuView_VehiclePaths
        '
        Me.mnuView_VehiclePaths.CheckOnClick = True
        Me.mnuView_VehiclePaths.Name = "mnuView_VehiclePaths"
        Me.mnuView_VehiclePaths.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_VehiclePaths.Text = "Vehicle Paths"
        '
        'mnuView_Aprons
        '
        Me.mnuView_Aprons.CheckOnClick = True
        Me.mnuView_Aprons.Name = "mnuView_Aprons"
        Me.mnuView_Aprons.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_Aprons.Text = "Aprons"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(296, 6)
        '
        'mnuView_FailedTaxiways
        '
        Me.mnuView_FailedTaxiways.CheckOnClick = True
        Me.mnuView_FailedTaxiways.Name = "mnuView_FailedTaxiways"
        Me.mnuView_FailedTaxiways.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_FailedTaxiways.Text = "Failed Taxiways"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(296, 6)
        '
        'mnuView_StockData
        '
        Me.mnuView_StockData.CheckOnClick = True
        Me.mnuView_StockData.Name = "mnuView_StockData"
        Me.mnuView_StockData.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_StockData.Text = "Stock Data"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(296, 6)
        '
        'mnuView_LightSize_Increase
        '
        Me.mnuView_LightSize_Increase.Name = "mnuView_LightSize_Increase"
        Me.mnuView_LightSize_Increase.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_LightSize_Increase.Text = "Light Size - Increase "
        '
        'mnuView_LightSize_Decrease
        '
        Me.mnuView_LightSize_Decrease.Name = "mnuView_LightSize_Decrease"
        Me.mnuView_LightSize_Decrease.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_LightSize_Decrease.Text = "Light Size - Decrease "
        '
        'mnuView_LightSize_Auto
        '
        Me.mnuView_LightSize_Auto.Name = "mnuView_LightSize_Auto"
        Me.mnuView_LightSize_Auto.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_LightSize_Auto.Text = "Light Size - Auto"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(296, 6)
        '
        'mnuView_SetNarrow
        '
        Me.mnuView_SetNarrow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbSetNarrow})
        Me.mnuView_SetNarrow.Name = "mnuView_SetNarrow"
        Me.mnuView_SetNarrow.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_SetNarrow.Text = "Set Taxiway Wide/Narrow Width"
        '
        'tbSetNarrow
        '
        Me.tbSetNarrow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbSetNarrow.Name = "tbSetNarrow"
        Me.tbSetNarrow.Size = New System.Drawing.Size(100, 23)
        '
        'mnuView_PathWidth
        '
        Me.mnuView_PathWidth.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbPathWidth})
        Me.mnuView_PathWidth.Name = "mnuView_PathWidth"
        Me.mnuView_PathWidth.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_PathWidth.Text = "Set Displayed Width of Paths/Narrow Links"
        '
        'tbPathWidth
        '
        Me.tbPathWidth.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbPathWidth.Name = "tbPathWidth"
        Me.tbPathWidth.Size = New System.Drawing.Size(100, 23)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(296, 6)
        '
        'mnuView_DarkBG
        '
        Me.mnuView_DarkBG.CheckOnClick = True
        Me.mnuView_DarkBG.Name = "mnuView_DarkBG"
        Me.mnuView_DarkBG.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_DarkBG.Text = "Dark Background"
        '
        'mnuView_PCL
        '
        Me.mnuView_PCL.CheckOnClick = True
        Me.mnuView_PCL.Name = "mnuView_PCL"
        Me.mnuView_PCL.Size = New System.Drawing.Size(299, 22)
        Me.mnuView_PCL.Text = "On for PCL"
        '
        'lbFileSelect
        '
        Me.lbFileSelect.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbFileSelect.FormattingEnabled = True
        Me.lbFileSelect.ItemHeight = 15
        Me.lbFileSelect.Location = New System.Drawing.Point(414, 12)
        Me.lbFileSelect.Name = "lbFileSelect"
        Me.lbFileSelect.Size = New System.Drawing.Size(120, 49)
        Me.lbFileSelect.TabIndex = 371
        '
        'lblShowData
        '
        Me.lblShowData.AutoSize = True
        Me.lblShowData.Location = New System.Drawing.Point(336, 600)
        Me.lblShowData.Name = "lblShowData"
        Me.lblShowData.Size = New System.Drawing.Size(33, 13)
        Me.lblShowData.TabIndex = 372
        Me.lblShowData.Text = "Data:"
        '
        'MainPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1094, 632)
        Me.Controls.Add(Me.lblShowData)
        Me.Controls.Add(Me.lbFileSelect)
        Me.Controls.Add(Me.lblGroundElev_Units)
        Me.Controls.Add(Me.tbGroundElev)
        Me.Controls.Add(Me.lblGroundElev)
        Me.Controls.Add(Me.mnu)
        Me.Controls.Add(Me.lblCursor)
        Me.Controls.Add(Me.lblDisplayedArea)
        Me.Controls.Add(Me.btnRedo)
        Me.Controls.Add(Me.btnUndo)
        Me.Controls.Add(Me.chkNoPauseAfterSlew)
        Me.Controls.Add(Me.gbHdgRef)
        Me.Controls.Add(Me.lblSlew)
        Me.Controls.Add(Me.gbSlewSpeed)
        Me.Controls.Add(Me.btnSlewS)
        Me.Controls.Add(Me.btnSlewW)
        Me.Controls.Add(Me.btnSlewN)
        Me.Controls.Add(Me.btnSlewE)
        Me.Controls.Add(Me.lblZoom)
        Me.Controls.Add(Me.pbData)
        Me.Controls.Add(Me.btnZoomOut)
        Me.Controls.Add(Me.btnZoomIn)
        Me.KeyPreview = True
        Me.Name = "MainPanel"
        Me.Text = "Form1"
        Me.gbHdgRef.ResumeLayout(False)
        Me.gbHdgRef.PerformLayout()
        Me.gbSlewSpeed.ResumeLayout(False)
        Me.gbSlewSpeed.PerformLayout()
        CType(Me.pbData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmnu.ResumeLayout(False)
        Me.mnu.ResumeLayout(False)
        Me.mnu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
