Namespace FS_Airfield_Lights
Partial Class AF_Lights
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkKillShadow = New System.Windows.Forms.CheckBox
        Me.lblFolder_Library = New System.Windows.Forms.Label
        Me.btnSelect_Library = New System.Windows.Forms.Button
        Me.tbPath_Library = New System.Windows.Forms.TextBox
        Me.btnMakeArray = New System.Windows.Forms.Button
        Me.btnMakeLibrary = New System.Windows.Forms.Button
        Me.tbBaseModel = New System.Windows.Forms.TextBox
        Me.lblBaseModel = New System.Windows.Forms.Label
        Me.btnElement_New = New System.Windows.Forms.Button
        Me.cbElement = New System.Windows.Forms.ComboBox
        Me.tbGuid = New System.Windows.Forms.TextBox
        Me.gbGuid = New System.Windows.Forms.GroupBox
        Me.rbGuid_FS9 = New System.Windows.Forms.RadioButton
        Me.rbGuid_Std = New System.Windows.Forms.RadioButton
        Me.lblGuid = New System.Windows.Forms.Label
        Me.chkAllInOne = New System.Windows.Forms.CheckBox
        Me.lblGuidFormat = New System.Windows.Forms.Label
        Me.chkLightOnly = New System.Windows.Forms.CheckBox
        Me.btnElement_Edit = New System.Windows.Forms.Button
        Me.btnNewGuid = New System.Windows.Forms.Button
        Me.lblType_Light = New System.Windows.Forms.Label
        Me.cbColor_Front = New System.Windows.Forms.ComboBox
        Me.cbColor_Back = New System.Windows.Forms.ComboBox
        Me.lblColor_Front = New System.Windows.Forms.Label
        Me.lblColor_Back = New System.Windows.Forms.Label
        Me.gbColor = New System.Windows.Forms.GroupBox
        Me.lblVisLimits = New System.Windows.Forms.Label
        Me.tbRange = New System.Windows.Forms.TextBox
        Me.lblSpread_H = New System.Windows.Forms.Label
        Me.lblRange = New System.Windows.Forms.Label
        Me.tbSpread_H = New System.Windows.Forms.TextBox
        Me.tbSpread_V = New System.Windows.Forms.TextBox
        Me.lblSpread_V = New System.Windows.Forms.Label
        Me.gbVisLimits = New System.Windows.Forms.GroupBox
        Me.lblColor = New System.Windows.Forms.Label
        Me.btnGo = New System.Windows.Forms.Button
        Me.cbType_Light = New System.Windows.Forms.ComboBox
        Me.lblPCL = New System.Windows.Forms.Label
        Me.lblPCL_Limit_Lower = New System.Windows.Forms.Label
        Me.tbPCL_Limit_Lower = New System.Windows.Forms.TextBox
        Me.lblPCL_Limit_Upper = New System.Windows.Forms.Label
        Me.lblPCL_Address = New System.Windows.Forms.Label
        Me.lblPCL_OperatingHours = New System.Windows.Forms.Label
        Me.tbPCL_Airport_Opens = New System.Windows.Forms.TextBox
        Me.tbPCL_Limit_Upper = New System.Windows.Forms.TextBox
        Me.lblPCL_Airport_Closes = New System.Windows.Forms.Label
        Me.cbPCL = New System.Windows.Forms.ComboBox
        Me.tbPCL_Airport_Closes = New System.Windows.Forms.TextBox
        Me.lblPCL_Airport_OffsetUTC = New System.Windows.Forms.Label
        Me.lblPCL_AutoOff = New System.Windows.Forms.Label
        Me.tbPCL_Airport_OffsetUTC = New System.Windows.Forms.TextBox
        Me.tbPCL_AutoOff = New System.Windows.Forms.TextBox
        Me.gbPCL = New System.Windows.Forms.GroupBox
        Me.lblSlope = New System.Windows.Forms.Label
        Me.lblHeading = New System.Windows.Forms.Label
        Me.tbHeading = New System.Windows.Forms.TextBox
        Me.tbSlope = New System.Windows.Forms.TextBox
        Me.gbOrientation = New System.Windows.Forms.GroupBox
        Me.lblOrientation = New System.Windows.Forms.Label
        Me.lblSequence = New System.Windows.Forms.Label
        Me.cbSequence = New System.Windows.Forms.ComboBox
        Me.rbStrobes_8 = New System.Windows.Forms.RadioButton
        Me.rbStrobes_16 = New System.Windows.Forms.RadioButton
        Me.gbStrobe = New System.Windows.Forms.GroupBox
        Me.cbStrobe_Seed = New System.Windows.Forms.ComboBox
        Me.lblStrobe_Seed = New System.Windows.Forms.Label
        Me.chkStrobe_LimitVis = New System.Windows.Forms.CheckBox
        Me.lblSeq_Of = New System.Windows.Forms.Label
        Me.lblQtyBulbs = New System.Windows.Forms.Label
        Me.tbQtyBulbs = New System.Windows.Forms.TextBox
        Me.lblElement = New System.Windows.Forms.Label
        Me.btnSelect_BaseModel = New System.Windows.Forms.Button
        Me.lblStrobe = New System.Windows.Forms.Label
        Me.lblBeacon = New System.Windows.Forms.Label
        Me.gbBeacon = New System.Windows.Forms.GroupBox
        Me.tbBeacon_Period = New System.Windows.Forms.TextBox
        Me.tbBeacon_Strobes = New System.Windows.Forms.TextBox
        Me.lblBeacon_Strobes = New System.Windows.Forms.Label
        Me.tbBeacon_On_Sec = New System.Windows.Forms.TextBox
        Me.lblBeacon_On_Sec = New System.Windows.Forms.Label
        Me.lblBeacon_Period = New System.Windows.Forms.Label
        Me.gbGuid.SuspendLayout()
        Me.gbColor.SuspendLayout()
        Me.gbVisLimits.SuspendLayout()
        Me.gbPCL.SuspendLayout()
        Me.gbOrientation.SuspendLayout()
        Me.gbStrobe.SuspendLayout()
        Me.gbBeacon.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkKillShadow
        '
        Me.chkKillShadow.AutoSize = True
        Me.chkKillShadow.Location = New System.Drawing.Point(268, 172)
        Me.chkKillShadow.Name = "chkKillShadow"
        Me.chkKillShadow.Size = New System.Drawing.Size(81, 17)
        Me.chkKillShadow.TabIndex = 32
        Me.chkKillShadow.Text = "Kill Shadow"
        Me.chkKillShadow.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkKillShadow.UseVisualStyleBackColor = True
        '
        'lblFolder_Library
        '
        Me.lblFolder_Library.AutoSize = True
        Me.lblFolder_Library.Location = New System.Drawing.Point(256, 18)
        Me.lblFolder_Library.Name = "lblFolder_Library"
        Me.lblFolder_Library.Size = New System.Drawing.Size(70, 13)
        Me.lblFolder_Library.TabIndex = 93
        Me.lblFolder_Library.Text = "Library Folder"
        '
        'btnSelect_Library
        '
        Me.btnSelect_Library.Location = New System.Drawing.Point(480, 28)
        Me.btnSelect_Library.Name = "btnSelect_Library"
        Me.btnSelect_Library.Size = New System.Drawing.Size(91, 30)
        Me.btnSelect_Library.TabIndex = 92
        Me.btnSelect_Library.Text = "Select"
        Me.btnSelect_Library.UseVisualStyleBackColor = True
        '
        'tbPath_Library
        '
        Me.tbPath_Library.Location = New System.Drawing.Point(141, 34)
        Me.tbPath_Library.Name = "tbPath_Library"
        Me.tbPath_Library.Size = New System.Drawing.Size(320, 20)
        Me.tbPath_Library.TabIndex = 1
        '
        'btnMakeArray
        '
        Me.btnMakeArray.Location = New System.Drawing.Point(383, 72)
        Me.btnMakeArray.Name = "btnMakeArray"
        Me.btnMakeArray.Size = New System.Drawing.Size(123, 30)
        Me.btnMakeArray.TabIndex = 93
        Me.btnMakeArray.Text = "Make Array"
        Me.btnMakeArray.UseVisualStyleBackColor = True
        '
        'btnMakeLibrary
        '
        Me.btnMakeLibrary.Location = New System.Drawing.Point(88, 72)
        Me.btnMakeLibrary.Name = "btnMakeLibrary"
        Me.btnMakeLibrary.Size = New System.Drawing.Size(125, 30)
        Me.btnMakeLibrary.TabIndex = 95
        Me.btnMakeLibrary.Text = "Make Library"
        Me.btnMakeLibrary.UseVisualStyleBackColor = True
        '
        'tbBaseModel
        '
        Me.tbBaseModel.Location = New System.Drawing.Point(133, 649)
        Me.tbBaseModel.Name = "tbBaseModel"
        Me.tbBaseModel.Size = New System.Drawing.Size(187, 20)
        Me.tbBaseModel.TabIndex = 20
        '
        'lblBaseModel
        '
        Me.lblBaseModel.AutoSize = True
        Me.lblBaseModel.Location = New System.Drawing.Point(24, 649)
        Me.lblBaseModel.Name = "lblBaseModel"
        Me.lblBaseModel.Size = New System.Drawing.Size(94, 13)
        Me.lblBaseModel.TabIndex = 113
        Me.lblBaseModel.Text = "Base Model Name"
        '
        'btnElement_New
        '
        Me.btnElement_New.Location = New System.Drawing.Point(32, 135)
        Me.btnElement_New.Name = "btnElement_New"
        Me.btnElement_New.Size = New System.Drawing.Size(91, 30)
        Me.btnElement_New.TabIndex = 114
        Me.btnElement_New.Text = "New"
        Me.btnElement_New.UseVisualStyleBackColor = True
        '
        'cbElement
        '
        Me.cbElement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbElement.FormattingEnabled = True
        Me.cbElement.Location = New System.Drawing.Point(141, 141)
        Me.cbElement.Name = "cbElement"
        Me.cbElement.Size = New System.Drawing.Size(320, 21)
        Me.cbElement.TabIndex = 2
        '
        'tbGuid
        '
        Me.tbGuid.Location = New System.Drawing.Point(154, 217)
        Me.tbGuid.Name = "tbGuid"
        Me.tbGuid.Size = New System.Drawing.Size(256, 20)
        Me.tbGuid.TabIndex = 122
        '
        'gbGuid
        '
        Me.gbGuid.Controls.Add(Me.rbGuid_FS9)
        Me.gbGuid.Controls.Add(Me.rbGuid_Std)
        Me.gbGuid.Location = New System.Drawing.Point(481, 207)
        Me.gbGuid.Name = "gbGuid"
        Me.gbGuid.Size = New System.Drawing.Size(105, 34)
        Me.gbGuid.TabIndex = 124
        Me.gbGuid.TabStop = False
        '
        'rbGuid_FS9
        '
        Me.rbGuid_FS9.AutoSize = True
        Me.rbGuid_FS9.Location = New System.Drawing.Point(6, 11)
        Me.rbGuid_FS9.Name = "rbGuid_FS9"
        Me.rbGuid_FS9.Size = New System.Drawing.Size(44, 17)
        Me.rbGuid_FS9.TabIndex = 74
        Me.rbGuid_FS9.TabStop = True
        Me.rbGuid_FS9.Text = "FS9"
        Me.rbGuid_FS9.UseVisualStyleBackColor = True
        '
        'rbGuid_Std
        '
        Me.rbGuid_Std.AutoSize = True
        Me.rbGuid_Std.Location = New System.Drawing.Point(57, 11)
        Me.rbGuid_Std.Name = "rbGuid_Std"
        Me.rbGuid_Std.Size = New System.Drawing.Size(44, 17)
        Me.rbGuid_Std.TabIndex = 75
        Me.rbGuid_Std.TabStop = True
        Me.rbGuid_Std.Text = "Std."
        Me.rbGuid_Std.UseVisualStyleBackColor = True
        '
        'lblGuid
        '
        Me.lblGuid.AutoSize = True
        Me.lblGuid.Location = New System.Drawing.Point(269, 201)
        Me.lblGuid.Name = "lblGuid"
        Me.lblGuid.Size = New System.Drawing.Size(29, 13)
        Me.lblGuid.TabIndex = 125
        Me.lblGuid.Text = "Guid"
        '
        'chkAllInOne
        '
        Me.chkAllInOne.AutoSize = True
        Me.chkAllInOne.Location = New System.Drawing.Point(471, 173)
        Me.chkAllInOne.Name = "chkAllInOne"
        Me.chkAllInOne.Size = New System.Drawing.Size(72, 17)
        Me.chkAllInOne.TabIndex = 126
        Me.chkAllInOne.Text = "All In One"
        Me.chkAllInOne.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAllInOne.UseVisualStyleBackColor = True
        '
        'lblGuidFormat
        '
        Me.lblGuidFormat.AutoSize = True
        Me.lblGuidFormat.Location = New System.Drawing.Point(437, 220)
        Me.lblGuidFormat.Name = "lblGuidFormat"
        Me.lblGuidFormat.Size = New System.Drawing.Size(39, 13)
        Me.lblGuidFormat.TabIndex = 128
        Me.lblGuidFormat.Text = "Format"
        '
        'chkLightOnly
        '
        Me.chkLightOnly.AutoSize = True
        Me.chkLightOnly.Location = New System.Drawing.Point(363, 172)
        Me.chkLightOnly.Name = "chkLightOnly"
        Me.chkLightOnly.Size = New System.Drawing.Size(73, 17)
        Me.chkLightOnly.TabIndex = 131
        Me.chkLightOnly.Text = "Light Only"
        Me.chkLightOnly.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLightOnly.UseVisualStyleBackColor = True
        '
        'btnElement_Edit
        '
        Me.btnElement_Edit.Location = New System.Drawing.Point(141, 168)
        Me.btnElement_Edit.Name = "btnElement_Edit"
        Me.btnElement_Edit.Size = New System.Drawing.Size(101, 22)
        Me.btnElement_Edit.TabIndex = 132
        Me.btnElement_Edit.Text = "Change Name"
        Me.btnElement_Edit.UseVisualStyleBackColor = True
        '
        'btnNewGuid
        '
        Me.btnNewGuid.Location = New System.Drawing.Point(46, 215)
        Me.btnNewGuid.Name = "btnNewGuid"
        Me.btnNewGuid.Size = New System.Drawing.Size(91, 30)
        Me.btnNewGuid.TabIndex = 133
        Me.btnNewGuid.Text = "New"
        Me.btnNewGuid.UseVisualStyleBackColor = True
        '
        'lblType_Light
        '
        Me.lblType_Light.AutoSize = True
        Me.lblType_Light.Location = New System.Drawing.Point(76, 259)
        Me.lblType_Light.Name = "lblType_Light"
        Me.lblType_Light.Size = New System.Drawing.Size(57, 13)
        Me.lblType_Light.TabIndex = 31
        Me.lblType_Light.Text = "Light Type"
        '
        'cbColor_Front
        '
        Me.cbColor_Front.FormattingEnabled = True
        Me.cbColor_Front.Location = New System.Drawing.Point(47, 16)
        Me.cbColor_Front.Name = "cbColor_Front"
        Me.cbColor_Front.Size = New System.Drawing.Size(60, 21)
        Me.cbColor_Front.TabIndex = 9
        '
        'cbColor_Back
        '
        Me.cbColor_Back.FormattingEnabled = True
        Me.cbColor_Back.Location = New System.Drawing.Point(155, 15)
        Me.cbColor_Back.Name = "cbColor_Back"
        Me.cbColor_Back.Size = New System.Drawing.Size(70, 21)
        Me.cbColor_Back.TabIndex = 10
        '
        'lblColor_Front
        '
        Me.lblColor_Front.AutoSize = True
        Me.lblColor_Front.Location = New System.Drawing.Point(10, 19)
        Me.lblColor_Front.Name = "lblColor_Front"
        Me.lblColor_Front.Size = New System.Drawing.Size(31, 13)
        Me.lblColor_Front.TabIndex = 50
        Me.lblColor_Front.Text = "Front"
        '
        'lblColor_Back
        '
        Me.lblColor_Back.AutoSize = True
        Me.lblColor_Back.Location = New System.Drawing.Point(122, 19)
        Me.lblColor_Back.Name = "lblColor_Back"
        Me.lblColor_Back.Size = New System.Drawing.Size(32, 13)
        Me.lblColor_Back.TabIndex = 51
        Me.lblColor_Back.Text = "Back"
        '
        'gbColor
        '
        Me.gbColor.Controls.Add(Me.lblColor_Back)
        Me.gbColor.Controls.Add(Me.lblColor_Front)
        Me.gbColor.Controls.Add(Me.cbColor_Back)
        Me.gbColor.Controls.Add(Me.cbColor_Front)
        Me.gbColor.Location = New System.Drawing.Point(368, 241)
        Me.gbColor.Name = "gbColor"
        Me.gbColor.Size = New System.Drawing.Size(238, 46)
        Me.gbColor.TabIndex = 52
        Me.gbColor.TabStop = False
        '
        'lblVisLimits
        '
        Me.lblVisLimits.AutoSize = True
        Me.lblVisLimits.Location = New System.Drawing.Point(46, 599)
        Me.lblVisLimits.Name = "lblVisLimits"
        Me.lblVisLimits.Size = New System.Drawing.Size(72, 13)
        Me.lblVisLimits.TabIndex = 62
        Me.lblVisLimits.Text = "Visibility Limits"
        '
        'tbRange
        '
        Me.tbRange.Location = New System.Drawing.Point(367, 16)
        Me.tbRange.Name = "tbRange"
        Me.tbRange.Size = New System.Drawing.Size(55, 20)
        Me.tbRange.TabIndex = 16
        '
        'lblSpread_H
        '
        Me.lblSpread_H.AutoSize = True
        Me.lblSpread_H.Location = New System.Drawing.Point(6, 19)
        Me.lblSpread_H.Name = "lblSpread_H"
        Me.lblSpread_H.Size = New System.Drawing.Size(150, 13)
        Me.lblSpread_H.TabIndex = 57
        Me.lblSpread_H.Text = "Light Spread - Horizontal (deg)"
        '
        'lblRange
        '
        Me.lblRange.AutoSize = True
        Me.lblRange.Location = New System.Drawing.Point(316, 19)
        Me.lblRange.Name = "lblRange"
        Me.lblRange.Size = New System.Drawing.Size(59, 13)
        Me.lblRange.TabIndex = 54
        Me.lblRange.Text = "Range (m.)"
        '
        'tbSpread_H
        '
        Me.tbSpread_H.Location = New System.Drawing.Point(165, 16)
        Me.tbSpread_H.Name = "tbSpread_H"
        Me.tbSpread_H.Size = New System.Drawing.Size(37, 20)
        Me.tbSpread_H.TabIndex = 14
        '
        'tbSpread_V
        '
        Me.tbSpread_V.Location = New System.Drawing.Point(268, 16)
        Me.tbSpread_V.Name = "tbSpread_V"
        Me.tbSpread_V.Size = New System.Drawing.Size(42, 20)
        Me.tbSpread_V.TabIndex = 15
        '
        'lblSpread_V
        '
        Me.lblSpread_V.AutoSize = True
        Me.lblSpread_V.Location = New System.Drawing.Point(217, 19)
        Me.lblSpread_V.Name = "lblSpread_V"
        Me.lblSpread_V.Size = New System.Drawing.Size(45, 13)
        Me.lblSpread_V.TabIndex = 61
        Me.lblSpread_V.Text = "Vertical "
        '
        'gbVisLimits
        '
        Me.gbVisLimits.Controls.Add(Me.lblSpread_V)
        Me.gbVisLimits.Controls.Add(Me.tbSpread_V)
        Me.gbVisLimits.Controls.Add(Me.tbSpread_H)
        Me.gbVisLimits.Controls.Add(Me.lblRange)
        Me.gbVisLimits.Controls.Add(Me.lblSpread_H)
        Me.gbVisLimits.Controls.Add(Me.tbRange)
        Me.gbVisLimits.Location = New System.Drawing.Point(144, 580)
        Me.gbVisLimits.Name = "gbVisLimits"
        Me.gbVisLimits.Size = New System.Drawing.Size(428, 46)
        Me.gbVisLimits.TabIndex = 63
        Me.gbVisLimits.TabStop = False
        '
        'lblColor
        '
        Me.lblColor.AutoSize = True
        Me.lblColor.Location = New System.Drawing.Point(328, 260)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(31, 13)
        Me.lblColor.TabIndex = 64
        Me.lblColor.Text = "Color"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(236, 687)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(151, 34)
        Me.btnGo.TabIndex = 22
        Me.btnGo.Text = "Create/Save Element"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'cbType_Light
        '
        Me.cbType_Light.FormattingEnabled = True
        Me.cbType_Light.Location = New System.Drawing.Point(151, 256)
        Me.cbType_Light.Name = "cbType_Light"
        Me.cbType_Light.Size = New System.Drawing.Size(149, 21)
        Me.cbType_Light.TabIndex = 5
        '
        'lblPCL
        '
        Me.lblPCL.AutoSize = True
        Me.lblPCL.Location = New System.Drawing.Point(73, 418)
        Me.lblPCL.Name = "lblPCL"
        Me.lblPCL.Size = New System.Drawing.Size(63, 13)
        Me.lblPCL.TabIndex = 80
        Me.lblPCL.Text = "Pilot Control"
        Me.lblPCL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPCL_Limit_Lower
        '
        Me.lblPCL_Limit_Lower.AutoSize = True
        Me.lblPCL_Limit_Lower.Location = New System.Drawing.Point(190, 19)
        Me.lblPCL_Limit_Lower.Name = "lblPCL_Limit_Lower"
        Me.lblPCL_Limit_Lower.Size = New System.Drawing.Size(71, 13)
        Me.lblPCL_Limit_Lower.TabIndex = 53
        Me.lblPCL_Limit_Lower.Text = "Limits - Lower"
        '
        'tbPCL_Limit_Lower
        '
        Me.tbPCL_Limit_Lower.Location = New System.Drawing.Point(276, 16)
        Me.tbPCL_Limit_Lower.Name = "tbPCL_Limit_Lower"
        Me.tbPCL_Limit_Lower.Size = New System.Drawing.Size(48, 20)
        Me.tbPCL_Limit_Lower.TabIndex = 18
        '
        'lblPCL_Limit_Upper
        '
        Me.lblPCL_Limit_Upper.AutoSize = True
        Me.lblPCL_Limit_Upper.Location = New System.Drawing.Point(337, 19)
        Me.lblPCL_Limit_Upper.Name = "lblPCL_Limit_Upper"
        Me.lblPCL_Limit_Upper.Size = New System.Drawing.Size(36, 13)
        Me.lblPCL_Limit_Upper.TabIndex = 82
        Me.lblPCL_Limit_Upper.Text = "Upper"
        '
        'lblPCL_Address
        '
        Me.lblPCL_Address.AutoSize = True
        Me.lblPCL_Address.Location = New System.Drawing.Point(8, 20)
        Me.lblPCL_Address.Name = "lblPCL_Address"
        Me.lblPCL_Address.Size = New System.Drawing.Size(45, 13)
        Me.lblPCL_Address.TabIndex = 83
        Me.lblPCL_Address.Text = "Variable"
        '
        'lblPCL_OperatingHours
        '
        Me.lblPCL_OperatingHours.AutoSize = True
        Me.lblPCL_OperatingHours.Location = New System.Drawing.Point(13, 76)
        Me.lblPCL_OperatingHours.Name = "lblPCL_OperatingHours"
        Me.lblPCL_OperatingHours.Size = New System.Drawing.Size(109, 13)
        Me.lblPCL_OperatingHours.TabIndex = 135
        Me.lblPCL_OperatingHours.Text = "Airport: Operates from"
        '
        'tbPCL_Airport_Opens
        '
        Me.tbPCL_Airport_Opens.Location = New System.Drawing.Point(126, 72)
        Me.tbPCL_Airport_Opens.Name = "tbPCL_Airport_Opens"
        Me.tbPCL_Airport_Opens.Size = New System.Drawing.Size(48, 20)
        Me.tbPCL_Airport_Opens.TabIndex = 133
        '
        'tbPCL_Limit_Upper
        '
        Me.tbPCL_Limit_Upper.Location = New System.Drawing.Point(379, 16)
        Me.tbPCL_Limit_Upper.Name = "tbPCL_Limit_Upper"
        Me.tbPCL_Limit_Upper.Size = New System.Drawing.Size(43, 20)
        Me.tbPCL_Limit_Upper.TabIndex = 19
        '
        'lblPCL_Airport_Closes
        '
        Me.lblPCL_Airport_Closes.AutoSize = True
        Me.lblPCL_Airport_Closes.Location = New System.Drawing.Point(180, 76)
        Me.lblPCL_Airport_Closes.Name = "lblPCL_Airport_Closes"
        Me.lblPCL_Airport_Closes.Size = New System.Drawing.Size(26, 13)
        Me.lblPCL_Airport_Closes.TabIndex = 136
        Me.lblPCL_Airport_Closes.Text = "until"
        '
        'cbPCL
        '
        Me.cbPCL.FormattingEnabled = True
        Me.cbPCL.Location = New System.Drawing.Point(59, 16)
        Me.cbPCL.Name = "cbPCL"
        Me.cbPCL.Size = New System.Drawing.Size(105, 21)
        Me.cbPCL.TabIndex = 131
        '
        'tbPCL_Airport_Closes
        '
        Me.tbPCL_Airport_Closes.Location = New System.Drawing.Point(222, 73)
        Me.tbPCL_Airport_Closes.Name = "tbPCL_Airport_Closes"
        Me.tbPCL_Airport_Closes.Size = New System.Drawing.Size(43, 20)
        Me.tbPCL_Airport_Closes.TabIndex = 134
        '
        'lblPCL_Airport_OffsetUTC
        '
        Me.lblPCL_Airport_OffsetUTC.AutoSize = True
        Me.lblPCL_Airport_OffsetUTC.Location = New System.Drawing.Point(291, 75)
        Me.lblPCL_Airport_OffsetUTC.Name = "lblPCL_Airport_OffsetUTC"
        Me.lblPCL_Airport_OffsetUTC.Size = New System.Drawing.Size(81, 13)
        Me.lblPCL_Airport_OffsetUTC.TabIndex = 138
        Me.lblPCL_Airport_OffsetUTC.Text = "UTC Offset (hr.)"
        '
        'lblPCL_AutoOff
        '
        Me.lblPCL_AutoOff.AutoSize = True
        Me.lblPCL_AutoOff.Location = New System.Drawing.Point(154, 43)
        Me.lblPCL_AutoOff.Name = "lblPCL_AutoOff"
        Me.lblPCL_AutoOff.Size = New System.Drawing.Size(74, 13)
        Me.lblPCL_AutoOff.TabIndex = 138
        Me.lblPCL_AutoOff.Text = "Auto-Off (min.)"
        '
        'tbPCL_Airport_OffsetUTC
        '
        Me.tbPCL_Airport_OffsetUTC.Location = New System.Drawing.Point(374, 72)
        Me.tbPCL_Airport_OffsetUTC.Name = "tbPCL_Airport_OffsetUTC"
        Me.tbPCL_Airport_OffsetUTC.Size = New System.Drawing.Size(43, 20)
        Me.tbPCL_Airport_OffsetUTC.TabIndex = 137
        '
        'tbPCL_AutoOff
        '
        Me.tbPCL_AutoOff.Location = New System.Drawing.Point(237, 40)
        Me.tbPCL_AutoOff.Name = "tbPCL_AutoOff"
        Me.tbPCL_AutoOff.Size = New System.Drawing.Size(43, 20)
        Me.tbPCL_AutoOff.TabIndex = 137
        '
        'gbPCL
        '
        Me.gbPCL.Controls.Add(Me.tbPCL_AutoOff)
        Me.gbPCL.Controls.Add(Me.tbPCL_Airport_OffsetUTC)
        Me.gbPCL.Controls.Add(Me.lblPCL_AutoOff)
        Me.gbPCL.Controls.Add(Me.lblPCL_Airport_OffsetUTC)
        Me.gbPCL.Controls.Add(Me.tbPCL_Airport_Closes)
        Me.gbPCL.Controls.Add(Me.cbPCL)
        Me.gbPCL.Controls.Add(Me.lblPCL_Airport_Closes)
        Me.gbPCL.Controls.Add(Me.tbPCL_Limit_Upper)
        Me.gbPCL.Controls.Add(Me.tbPCL_Airport_Opens)
        Me.gbPCL.Controls.Add(Me.lblPCL_OperatingHours)
        Me.gbPCL.Controls.Add(Me.lblPCL_Address)
        Me.gbPCL.Controls.Add(Me.lblPCL_Limit_Upper)
        Me.gbPCL.Controls.Add(Me.tbPCL_Limit_Lower)
        Me.gbPCL.Controls.Add(Me.lblPCL_Limit_Lower)
        Me.gbPCL.Location = New System.Drawing.Point(146, 399)
        Me.gbPCL.Name = "gbPCL"
        Me.gbPCL.Size = New System.Drawing.Size(440, 102)
        Me.gbPCL.TabIndex = 84
        Me.gbPCL.TabStop = False
        '
        'lblSlope
        '
        Me.lblSlope.AutoSize = True
        Me.lblSlope.Location = New System.Drawing.Point(252, 19)
        Me.lblSlope.Name = "lblSlope"
        Me.lblSlope.Size = New System.Drawing.Size(137, 13)
        Me.lblSlope.TabIndex = 45
        Me.lblSlope.Text = "Slope from Horizontal (deg.)"
        '
        'lblHeading
        '
        Me.lblHeading.AutoSize = True
        Me.lblHeading.Location = New System.Drawing.Point(9, 19)
        Me.lblHeading.Name = "lblHeading"
        Me.lblHeading.Size = New System.Drawing.Size(181, 13)
        Me.lblHeading.TabIndex = 24
        Me.lblHeading.Text = "Runway/User-Facing Heading (deg.)"
        '
        'tbHeading
        '
        Me.tbHeading.Location = New System.Drawing.Point(196, 16)
        Me.tbHeading.Name = "tbHeading"
        Me.tbHeading.Size = New System.Drawing.Size(38, 20)
        Me.tbHeading.TabIndex = 12
        '
        'tbSlope
        '
        Me.tbSlope.Location = New System.Drawing.Point(382, 16)
        Me.tbSlope.Name = "tbSlope"
        Me.tbSlope.Size = New System.Drawing.Size(38, 20)
        Me.tbSlope.TabIndex = 13
        '
        'gbOrientation
        '
        Me.gbOrientation.Controls.Add(Me.tbSlope)
        Me.gbOrientation.Controls.Add(Me.tbHeading)
        Me.gbOrientation.Controls.Add(Me.lblHeading)
        Me.gbOrientation.Controls.Add(Me.lblSlope)
        Me.gbOrientation.Location = New System.Drawing.Point(143, 527)
        Me.gbOrientation.Name = "gbOrientation"
        Me.gbOrientation.Size = New System.Drawing.Size(430, 46)
        Me.gbOrientation.TabIndex = 85
        Me.gbOrientation.TabStop = False
        '
        'lblOrientation
        '
        Me.lblOrientation.AutoSize = True
        Me.lblOrientation.Location = New System.Drawing.Point(72, 546)
        Me.lblOrientation.Name = "lblOrientation"
        Me.lblOrientation.Size = New System.Drawing.Size(58, 13)
        Me.lblOrientation.TabIndex = 86
        Me.lblOrientation.Text = "Orientation"
        '
        'lblSequence
        '
        Me.lblSequence.AutoSize = True
        Me.lblSequence.Location = New System.Drawing.Point(13, 14)
        Me.lblSequence.Name = "lblSequence"
        Me.lblSequence.Size = New System.Drawing.Size(56, 13)
        Me.lblSequence.TabIndex = 88
        Me.lblSequence.Text = "Sequence"
        '
        'cbSequence
        '
        Me.cbSequence.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSequence.FormattingEnabled = True
        Me.cbSequence.Location = New System.Drawing.Point(75, 11)
        Me.cbSequence.Name = "cbSequence"
        Me.cbSequence.Size = New System.Drawing.Size(42, 21)
        Me.cbSequence.TabIndex = 6
        '
        'rbStrobes_8
        '
        Me.rbStrobes_8.AutoSize = True
        Me.rbStrobes_8.Location = New System.Drawing.Point(152, 12)
        Me.rbStrobes_8.Name = "rbStrobes_8"
        Me.rbStrobes_8.Size = New System.Drawing.Size(31, 17)
        Me.rbStrobes_8.TabIndex = 7
        Me.rbStrobes_8.TabStop = True
        Me.rbStrobes_8.Text = "8"
        Me.rbStrobes_8.UseVisualStyleBackColor = True
        '
        'rbStrobes_16
        '
        Me.rbStrobes_16.AutoSize = True
        Me.rbStrobes_16.Location = New System.Drawing.Point(189, 12)
        Me.rbStrobes_16.Name = "rbStrobes_16"
        Me.rbStrobes_16.Size = New System.Drawing.Size(37, 17)
        Me.rbStrobes_16.TabIndex = 8
        Me.rbStrobes_16.TabStop = True
        Me.rbStrobes_16.Text = "16"
        Me.rbStrobes_16.UseVisualStyleBackColor = True
        '
        'gbStrobe
        '
        Me.gbStrobe.Controls.Add(Me.cbStrobe_Seed)
        Me.gbStrobe.Controls.Add(Me.lblStrobe_Seed)
        Me.gbStrobe.Controls.Add(Me.chkStrobe_LimitVis)
        Me.gbStrobe.Controls.Add(Me.rbStrobes_16)
        Me.gbStrobe.Controls.Add(Me.rbStrobes_8)
        Me.gbStrobe.Controls.Add(Me.cbSequence)
        Me.gbStrobe.Controls.Add(Me.lblSequence)
        Me.gbStrobe.Controls.Add(Me.lblSeq_Of)
        Me.gbStrobe.Location = New System.Drawing.Point(151, 297)
        Me.gbStrobe.Name = "gbStrobe"
        Me.gbStrobe.Size = New System.Drawing.Size(435, 38)
        Me.gbStrobe.TabIndex = 103
        Me.gbStrobe.TabStop = False
        '
        'cbStrobe_Seed
        '
        Me.cbStrobe_Seed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStrobe_Seed.FormattingEnabled = True
        Me.cbStrobe_Seed.Location = New System.Drawing.Point(289, 12)
        Me.cbStrobe_Seed.Name = "cbStrobe_Seed"
        Me.cbStrobe_Seed.Size = New System.Drawing.Size(30, 21)
        Me.cbStrobe_Seed.TabIndex = 147
        '
        'lblStrobe_Seed
        '
        Me.lblStrobe_Seed.AutoSize = True
        Me.lblStrobe_Seed.Location = New System.Drawing.Point(253, 16)
        Me.lblStrobe_Seed.Name = "lblStrobe_Seed"
        Me.lblStrobe_Seed.Size = New System.Drawing.Size(32, 13)
        Me.lblStrobe_Seed.TabIndex = 148
        Me.lblStrobe_Seed.Text = "Seed"
        '
        'chkStrobe_LimitVis
        '
        Me.chkStrobe_LimitVis.AutoSize = True
        Me.chkStrobe_LimitVis.Location = New System.Drawing.Point(342, 13)
        Me.chkStrobe_LimitVis.Name = "chkStrobe_LimitVis"
        Me.chkStrobe_LimitVis.Size = New System.Drawing.Size(86, 17)
        Me.chkStrobe_LimitVis.TabIndex = 146
        Me.chkStrobe_LimitVis.Text = "Limit Visibility"
        Me.chkStrobe_LimitVis.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkStrobe_LimitVis.UseVisualStyleBackColor = True
        '
        'lblSeq_Of
        '
        Me.lblSeq_Of.AutoSize = True
        Me.lblSeq_Of.Location = New System.Drawing.Point(123, 14)
        Me.lblSeq_Of.Name = "lblSeq_Of"
        Me.lblSeq_Of.Size = New System.Drawing.Size(16, 13)
        Me.lblSeq_Of.TabIndex = 115
        Me.lblSeq_Of.Text = "of"
        '
        'lblQtyBulbs
        '
        Me.lblQtyBulbs.AutoSize = True
        Me.lblQtyBulbs.Location = New System.Drawing.Point(482, 144)
        Me.lblQtyBulbs.Name = "lblQtyBulbs"
        Me.lblQtyBulbs.Size = New System.Drawing.Size(55, 13)
        Me.lblQtyBulbs.TabIndex = 130
        Me.lblQtyBulbs.Text = "No. Lights"
        '
        'tbQtyBulbs
        '
        Me.tbQtyBulbs.Location = New System.Drawing.Point(543, 141)
        Me.tbQtyBulbs.Name = "tbQtyBulbs"
        Me.tbQtyBulbs.Size = New System.Drawing.Size(24, 20)
        Me.tbQtyBulbs.TabIndex = 11
        '
        'lblElement
        '
        Me.lblElement.AutoSize = True
        Me.lblElement.Location = New System.Drawing.Point(265, 125)
        Me.lblElement.Name = "lblElement"
        Me.lblElement.Size = New System.Drawing.Size(45, 13)
        Me.lblElement.TabIndex = 144
        Me.lblElement.Text = "Element"
        '
        'btnSelect_BaseModel
        '
        Me.btnSelect_BaseModel.Location = New System.Drawing.Point(485, 632)
        Me.btnSelect_BaseModel.Name = "btnSelect_BaseModel"
        Me.btnSelect_BaseModel.Size = New System.Drawing.Size(91, 30)
        Me.btnSelect_BaseModel.TabIndex = 145
        Me.btnSelect_BaseModel.Text = "Select"
        Me.btnSelect_BaseModel.UseVisualStyleBackColor = True
        '
        'lblStrobe
        '
        Me.lblStrobe.AutoSize = True
        Me.lblStrobe.Location = New System.Drawing.Point(73, 311)
        Me.lblStrobe.Name = "lblStrobe"
        Me.lblStrobe.Size = New System.Drawing.Size(43, 13)
        Me.lblStrobe.TabIndex = 146
        Me.lblStrobe.Text = "Strobes"
        '
        'lblBeacon
        '
        Me.lblBeacon.AutoSize = True
        Me.lblBeacon.Location = New System.Drawing.Point(73, 355)
        Me.lblBeacon.Name = "lblBeacon"
        Me.lblBeacon.Size = New System.Drawing.Size(49, 13)
        Me.lblBeacon.TabIndex = 148
        Me.lblBeacon.Text = "Beacons"
        '
        'gbBeacon
        '
        Me.gbBeacon.Controls.Add(Me.tbBeacon_Period)
        Me.gbBeacon.Controls.Add(Me.tbBeacon_Strobes)
        Me.gbBeacon.Controls.Add(Me.lblBeacon_Strobes)
        Me.gbBeacon.Controls.Add(Me.tbBeacon_On_Sec)
        Me.gbBeacon.Controls.Add(Me.lblBeacon_On_Sec)
        Me.gbBeacon.Controls.Add(Me.lblBeacon_Period)
        Me.gbBeacon.Location = New System.Drawing.Point(151, 341)
        Me.gbBeacon.Name = "gbBeacon"
        Me.gbBeacon.Size = New System.Drawing.Size(435, 38)
        Me.gbBeacon.TabIndex = 147
        Me.gbBeacon.TabStop = False
        '
        'tbBeacon_Period
        '
        Me.tbBeacon_Period.Location = New System.Drawing.Point(75, 11)
        Me.tbBeacon_Period.Name = "tbBeacon_Period"
        Me.tbBeacon_Period.Size = New System.Drawing.Size(32, 20)
        Me.tbBeacon_Period.TabIndex = 153
        '
        'tbBeacon_Strobes
        '
        Me.tbBeacon_Strobes.Location = New System.Drawing.Point(385, 11)
        Me.tbBeacon_Strobes.Name = "tbBeacon_Strobes"
        Me.tbBeacon_Strobes.Size = New System.Drawing.Size(32, 20)
        Me.tbBeacon_Strobes.TabIndex = 152
        '
        'lblBeacon_Strobes
        '
        Me.lblBeacon_Strobes.AutoSize = True
        Me.lblBeacon_Strobes.Location = New System.Drawing.Point(242, 15)
        Me.lblBeacon_Strobes.Name = "lblBeacon_Strobes"
        Me.lblBeacon_Strobes.Size = New System.Drawing.Size(137, 13)
        Me.lblBeacon_Strobes.TabIndex = 151
        Me.lblBeacon_Strobes.Text = "Daytime strobe flashes/min."
        '
        'tbBeacon_On_Sec
        '
        Me.tbBeacon_On_Sec.Location = New System.Drawing.Point(207, 11)
        Me.tbBeacon_On_Sec.Name = "tbBeacon_On_Sec"
        Me.tbBeacon_On_Sec.Size = New System.Drawing.Size(29, 20)
        Me.tbBeacon_On_Sec.TabIndex = 147
        '
        'lblBeacon_On_Sec
        '
        Me.lblBeacon_On_Sec.AutoSize = True
        Me.lblBeacon_On_Sec.Location = New System.Drawing.Point(136, 15)
        Me.lblBeacon_On_Sec.Name = "lblBeacon_On_Sec"
        Me.lblBeacon_On_Sec.Size = New System.Drawing.Size(65, 13)
        Me.lblBeacon_On_Sec.TabIndex = 148
        Me.lblBeacon_On_Sec.Text = "On for (sec.)"
        '
        'lblBeacon_Period
        '
        Me.lblBeacon_Period.AutoSize = True
        Me.lblBeacon_Period.Location = New System.Drawing.Point(13, 14)
        Me.lblBeacon_Period.Name = "lblBeacon_Period"
        Me.lblBeacon_Period.Size = New System.Drawing.Size(66, 13)
        Me.lblBeacon_Period.TabIndex = 88
        Me.lblBeacon_Period.Text = "Period (sec.)"
        '
        'AF_Lights
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(630, 869)
        Me.Controls.Add(Me.lblBeacon)
        Me.Controls.Add(Me.gbBeacon)
        Me.Controls.Add(Me.lblStrobe)
        Me.Controls.Add(Me.btnSelect_BaseModel)
        Me.Controls.Add(Me.lblElement)
        Me.Controls.Add(Me.btnNewGuid)
        Me.Controls.Add(Me.btnElement_Edit)
        Me.Controls.Add(Me.chkLightOnly)
        Me.Controls.Add(Me.tbQtyBulbs)
        Me.Controls.Add(Me.lblQtyBulbs)
        Me.Controls.Add(Me.lblGuidFormat)
        Me.Controls.Add(Me.chkAllInOne)
        Me.Controls.Add(Me.lblGuid)
        Me.Controls.Add(Me.gbGuid)
        Me.Controls.Add(Me.tbGuid)
        Me.Controls.Add(Me.cbElement)
        Me.Controls.Add(Me.btnElement_New)
        Me.Controls.Add(Me.lblBaseModel)
        Me.Controls.Add(Me.tbBaseModel)
        Me.Controls.Add(Me.gbStrobe)
        Me.Controls.Add(Me.btnMakeArray)
        Me.Controls.Add(Me.btnMakeLibrary)
        Me.Controls.Add(Me.lblFolder_Library)
        Me.Controls.Add(Me.btnSelect_Library)
        Me.Controls.Add(Me.tbPath_Library)
        Me.Controls.Add(Me.lblOrientation)
        Me.Controls.Add(Me.gbOrientation)
        Me.Controls.Add(Me.gbPCL)
        Me.Controls.Add(Me.lblPCL)
        Me.Controls.Add(Me.cbType_Light)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lblColor)
        Me.Controls.Add(Me.gbVisLimits)
        Me.Controls.Add(Me.lblVisLimits)
        Me.Controls.Add(Me.gbColor)
        Me.Controls.Add(Me.chkKillShadow)
        Me.Controls.Add(Me.lblType_Light)
        Me.Name = "AF_Lights"
        Me.Text = "Form1"
        Me.gbGuid.ResumeLayout(False)
        Me.gbGuid.PerformLayout()
        Me.gbColor.ResumeLayout(False)
        Me.gbColor.PerformLayout()
        Me.gbVisLimits.ResumeLayout(False)
        Me.gbVisLimits.PerformLayout()
        Me.gbPCL.ResumeLayout(False)
        Me.gbPCL.PerformLayout()
        Me.gbOrientation.ResumeLayout(False)
        Me.gbOrientation.PerformLayout()
        Me.gbStrobe.ResumeLayout(False)
        Me.gbStrobe.PerformLayout()
        Me.gbBeacon.ResumeLayout(False)
        Me.gbBeacon.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
