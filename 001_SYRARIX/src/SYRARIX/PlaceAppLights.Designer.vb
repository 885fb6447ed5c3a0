Namespace SYRARIX
Partial Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.cbConfig = New System.Windows.Forms.ComboBox()
        Me.tbCtrLine_Length = New System.Windows.Forms.TextBox()
        Me.lblCtrLine_Length = New System.Windows.Forms.Label()
        Me.lblStrobes_Seed = New System.Windows.Forms.Label()
        Me.udStrobes_Seed = New System.Windows.Forms.NumericUpDown()
        Me.lblStrobes_Qty_Towers = New System.Windows.Forms.Label()
        Me.lblConfig = New System.Windows.Forms.Label()
        Me.gbIntensity = New System.Windows.Forms.GroupBox()
        Me.rbIntensity_Hi = New System.Windows.Forms.RadioButton()
        Me.rbIntensity_Med = New System.Windows.Forms.RadioButton()
        Me.rbIntensity_Lo = New System.Windows.Forms.RadioButton()
        Me.lblIntensity = New System.Windows.Forms.Label()
        Me.tbStrobes_Offset_FromEnd = New System.Windows.Forms.TextBox()
        Me.lblStrobes_Offset_FromEnd = New System.Windows.Forms.Label()
        Me.chkStrobes = New System.Windows.Forms.CheckBox()
        Me.chkTermBars = New System.Windows.Forms.CheckBox()
        Me.lblCtrLine_ModelName = New System.Windows.Forms.Label()
        Me.cbCtrLine_ModelName = New System.Windows.Forms.ComboBox()
        Me.lblCross_ModelName = New System.Windows.Forms.Label()
        Me.cbCross150_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbCross150_Width = New System.Windows.Forms.TextBox()
        Me.cbCross300_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbCross300_Width = New System.Windows.Forms.TextBox()
        Me.cbCross750_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbCross750_Width = New System.Windows.Forms.TextBox()
        Me.cbCross600_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbCross600_Width = New System.Windows.Forms.TextBox()
        Me.cbCross450_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbCross450_Width = New System.Windows.Forms.TextBox()
        Me.chkCross150 = New System.Windows.Forms.CheckBox()
        Me.chkCross750 = New System.Windows.Forms.CheckBox()
        Me.chkCross600 = New System.Windows.Forms.CheckBox()
        Me.chkCross450 = New System.Windows.Forms.CheckBox()
        Me.chkCross300 = New System.Windows.Forms.CheckBox()
        Me.tbCross150_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross750_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross600_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross450_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross300_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.lblCross_Width = New System.Windows.Forms.Label()
        Me.lblCross_Qty_Lights = New System.Windows.Forms.Label()
        Me.tbCross750_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross600_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross450_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross300_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.tbCross150_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.lblSideBars_ModelName = New System.Windows.Forms.Label()
        Me.cbSideBars_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbSideBars_Offset_FromCL = New System.Windows.Forms.TextBox()
        Me.lblSideBars_Offset_FromCL = New System.Windows.Forms.Label()
        Me.gbSideBars_Length = New System.Windows.Forms.GroupBox()
        Me.rbSideBars_Length_300 = New System.Windows.Forms.RadioButton()
        Me.rbSideBars_Length_150 = New System.Windows.Forms.RadioButton()
        Me.lblThreshold_ModelName = New System.Windows.Forms.Label()
        Me.cbThreshold_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbThreshold_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.lblThreshold_Spacing_Lights = New System.Windows.Forms.Label()
        Me.tbThreshold_Extension = New System.Windows.Forms.TextBox()
        Me.lblThreshold_Extension = New System.Windows.Forms.Label()
        Me.chkThreshold_Cntr = New System.Windows.Forms.CheckBox()
        Me.lblStrobes_ModelName = New System.Windows.Forms.Label()
        Me.cbStrobes_ModelName = New System.Windows.Forms.ComboBox()
        Me.chkStrobes_REIL = New System.Windows.Forms.CheckBox()
        Me.chkThreshold = New System.Windows.Forms.CheckBox()
        Me.tbTDZone_Offset_FromCL = New System.Windows.Forms.TextBox()
        Me.lblTDZone_Offset_FromCL = New System.Windows.Forms.Label()
        Me.chkTDZone = New System.Windows.Forms.CheckBox()
        Me.tbTDZone_Spacing_Towers = New System.Windows.Forms.TextBox()
        Me.lblTDZone_Spacing_Towers = New System.Windows.Forms.Label()
        Me.tbCtrLine_Spacing_Towers = New System.Windows.Forms.TextBox()
        Me.lblCtrLine_Spacing_Towers = New System.Windows.Forms.Label()
        Me.tbThreshold_Offset_FromEnd = New System.Windows.Forms.TextBox()
        Me.lblThreshold_Offset_FromEnd = New System.Windows.Forms.Label()
        Me.tbCross150_Offset_FromCL = New System.Windows.Forms.TextBox()
        Me.tbCross300_Offset_FromCL = New System.Windows.Forms.TextBox()
        Me.tbCross450_Offset_FromCL = New System.Windows.Forms.TextBox()
        Me.tbCross600_Offset_FromCL = New System.Windows.Forms.TextBox()
        Me.tbCross750_Offset_FromCL = New System.Windows.Forms.TextBox()
        Me.lblCross_Offset_FromCL = New System.Windows.Forms.Label()
        Me.tbTDZone_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.lblTDZone_Qty_Lights = New System.Windows.Forms.Label()
        Me.tbCtrline_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.lblCtrLine_Qty_Lights = New System.Windows.Forms.Label()
        Me.tbSideBars_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.lblSideBars_Qty_Lights = New System.Windows.Forms.Label()
        Me.tbStrobes_Qty_Towers = New System.Windows.Forms.TextBox()
        Me.lblCtrLine_0_300 = New System.Windows.Forms.Label()
        Me.cbCtrLine_0_300_ModelName = New System.Windows.Forms.ComboBox()
        Me.tbCtrLine_0_300_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.chkAlternate = New System.Windows.Forms.CheckBox()
        Me.tbCtrLine_300_600_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.cbCtrLine_300_600_ModelName = New System.Windows.Forms.ComboBox()
        Me.lblCtrLine_300_600 = New System.Windows.Forms.Label()
        Me.tbCtrLine_600_900_Qty_Lights = New System.Windows.Forms.TextBox()
        Me.cbCtrLine_600_900_ModelName = New System.Windows.Forms.ComboBox()
        Me.lblCtrLine_600_900 = New System.Windows.Forms.Label()
        Me.lblTDZone_ModelName = New System.Windows.Forms.Label()
        Me.cbTDZone_ModelName = New System.Windows.Forms.ComboBox()
        Me.gbTerm = New System.Windows.Forms.GroupBox()
        Me.rbTerm_TermBar = New System.Windows.Forms.RadioButton()
        Me.rbTerm_Sidebars = New System.Windows.Forms.RadioButton()
        Me.chkTerm_WingBar = New System.Windows.Forms.CheckBox()
        Me.chkCtrLine = New System.Windows.Forms.CheckBox()
        Me.tbStrobes_Spacing_Towers = New System.Windows.Forms.TextBox()
        Me.lblStrobes_Spacing_Towers = New System.Windows.Forms.Label()
        Me.tbStrobes_Offset_FromEnd_REIL = New System.Windows.Forms.TextBox()
        Me.lblStrobes_Offset_FromEnd_REIL = New System.Windows.Forms.Label()
        Me.tbStrobes_Offset_FromEdge_REIL = New System.Windows.Forms.TextBox()
        Me.lblStrobes_Offset_FromEdge_REIL = New System.Windows.Forms.Label()
        Me.lblStrobes_ModelName_REIL = New System.Windows.Forms.Label()
        Me.cbStrobes_ModelName_REIL = New System.Windows.Forms.ComboBox()
        Me.tbTDZone_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.lblTDZone_Spacing_Lights = New System.Windows.Forms.Label()
        Me.tbCtrLine_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.lblCtrLine_Spacing_Lights = New System.Windows.Forms.Label()
        Me.tbCtrLine_0_300_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.tbCtrLine_300_600_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.tbCtrLine_600_900_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.tbSideBars_Spacing_Lights = New System.Windows.Forms.TextBox()
        Me.lblSideBars_Spacing_Lights = New System.Windows.Forms.Label()
        Me.lblCross_Qty_Towers = New System.Windows.Forms.Label()
        Me.lblCross_Spacing_Lights = New System.Windows.Forms.Label()
        Me.tbCross300_Qty_Towers = New System.Windows.Forms.TextBox()
        Me.tbCross450_Qty_Towers = New System.Windows.Forms.TextBox()
        Me.tbCross600_Qty_Towers = New System.Windows.Forms.TextBox()
        Me.tbCross750_Qty_Towers = New System.Windows.Forms.TextBox()
        Me.tbCross150_Qty_Towers = New System.Windows.Forms.TextBox()
        Me.chkCrossBars = New System.Windows.Forms.CheckBox()
        Me.gbEnd = New System.Windows.Forms.GroupBox()
        Me.rbEnd_Sec = New System.Windows.Forms.RadioButton()
        Me.rbEnd_Pri = New System.Windows.Forms.RadioButton()
        Me.cbComplexity = New System.Windows.Forms.ComboBox()
        Me.lblComplexity = New System.Windows.Forms.Label()
        Me.tbTDZone_Length = New System.Windows.Forms.TextBox()
        Me.lblTDZone_Length = New System.Windows.Forms.Label()
        Me.tbCross150_Offset_fromEnd = New System.Windows.Forms.TextBox()
        Me.tbCross300_Offset_fromEnd = New System.Windows.Forms.TextBox()
        Me.tbCross450_Offset_fromEnd = New System.Windows.Forms.TextBox()
        Me.tbCross600_Offset_fromEnd = New System.Windows.Forms.TextBox()
        Me.tbCross750_Offset_fromEnd = New System.Windows.Forms.TextBox()
        Me.lblCross_Offset_fromEnd = New System.Windows.Forms.Label()
        Me.chkNoSurface = New System.Windows.Forms.CheckBox()
        CType(Me.udStrobes_Seed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbIntensity.SuspendLayout()
        Me.gbSideBars_Length.SuspendLayout()
        Me.gbTerm.SuspendLayout()
        Me.gbEnd.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(360, 859)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(141, 30)
        Me.btnGo.TabIndex = 32
        Me.btnGo.Text = "Place Lights"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'lblEnd
        '
        Me.lblEnd.AutoSize = True
        Me.lblEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnd.Location = New System.Drawing.Point(29, 21)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Size = New System.Drawing.Size(29, 13)
        Me.lblEnd.TabIndex = 19
        Me.lblEnd.Text = "End"
        '
        'cbConfig
        '
        Me.cbConfig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfig.FormattingEnabled = True
        Me.cbConfig.Location = New System.Drawing.Point(333, 18)
        Me.cbConfig.Name = "cbConfig"
        Me.cbConfig.Size = New System.Drawing.Size(190, 21)
        Me.cbConfig.TabIndex = 18
        '
        'tbCtrLine_Length
        '
        Me.tbCtrLine_Length.Location = New System.Drawing.Point(82, 242)
        Me.tbCtrLine_Length.Name = "tbCtrLine_Length"
        Me.tbCtrLine_Length.Size = New System.Drawing.Size(64, 20)
        Me.tbCtrLine_Length.TabIndex = 39
        '
        'lblCtrLine_Length
        '
        Me.lblCtrLine_Length.AutoSize = True
        Me.lblCtrLine_Length.Location = New System.Drawing.Point(36, 245)
        Me.lblCtrLine_Length.Name = "lblCtrLine_Length"
        Me.lblCtrLine_Length.Size = New System.Drawing.Size(40, 13)
        Me.lblCtrLine_Length.TabIndex = 38
        Me.lblCtrLine_Length.Text = "Length"
        '
        'lblStrobes_Seed
        '
        Me.lblStrobes_Seed.AutoSize = True
        Me.lblStrobes_Seed.Location = New System.Drawing.Point(11, 782)
        Me.lblStrobes_Seed.Name = "lblStrobes_Seed"
        Me.lblStrobes_Seed.Size = New System.Drawing.Size(32, 13)
        Me.lblStrobes_Seed.TabIndex = 41
        Me.lblStrobes_Seed.Text = "Seed"
        '
        'udStrobes_Seed
        '
        Me.udStrobes_Seed.Location = New System.Drawing.Point(47, 780)
        Me.udStrobes_Seed.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.udStrobes_Seed.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udStrobes_Seed.Name = "udStrobes_Seed"
        Me.udStrobes_Seed.Size = New System.Drawing.Size(29, 20)
        Me.udStrobes_Seed.TabIndex = 44
        Me.udStrobes_Seed.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblStrobes_Qty_Towers
        '
        Me.lblStrobes_Qty_Towers.AutoSize = True
        Me.lblStrobes_Qty_Towers.Location = New System.Drawing.Point(92, 783)
        Me.lblStrobes_Qty_Towers.Name = "lblStrobes_Qty_Towers"
        Me.lblStrobes_Qty_Towers.Size = New System.Drawing.Size(75, 13)
        Me.lblStrobes_Qty_Towers.TabIndex = 45
        Me.lblStrobes_Qty_Towers.Text = "No. of Strobes"
        '
        'lblConfig
        '
        Me.lblConfig.AutoSize = True
        Me.lblConfig.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConfig.Location = New System.Drawing.Point(245, 21)
        Me.lblConfig.Name = "lblConfig"
        Me.lblConfig.Size = New System.Drawing.Size(82, 13)
        Me.lblConfig.TabIndex = 47
        Me.lblConfig.Text = "Configuration"
        '
        'gbIntensity
        '
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Hi)
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Med)
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Lo)
        Me.gbIntensity.Location = New System.Drawing.Point(619, 6)
        Me.gbIntensity.Name = "gbIntensity"
        Me.gbIntensity.Size = New System.Drawing.Size(187, 39)
        Me.gbIntensity.TabIndex = 49
        Me.gbIntensity.TabStop = False
        '
        'rbIntensity_Hi
        '
        Me.rbIntensity_Hi.AutoSize = True
        Me.rbIntensity_Hi.Location = New System.Drawing.Point(132, 16)
        Me.rbIntensity_Hi.Name = "rbIntensity_Hi"
        Me.rbIntensity_Hi.Size = New System.Drawing.Size(47, 17)
        Me.rbIntensity_Hi.TabIndex = 2
        Me.rbIntensity_Hi.TabStop = True
        Me.rbIntensity_Hi.Text = "High"
        Me.rbIntensity_Hi.UseVisualStyleBackColor = True
        '
        'rbIntensity_Med
        '
        Me.rbIntensity_Med.AutoSize = True
        Me.rbIntensity_Med.Location = New System.Drawing.Point(55, 16)
        Me.rbIntensity_Med.Name = "rbIntensity_Med"
        Me.rbIntensity_Med.Size = New System.Drawing.Size(62, 17)
        Me.rbIntensity_Med.TabIndex = 1
        Me.rbIntensity_Med.TabStop = True
        Me.rbIntensity_Med.Text = "Medium"
        Me.rbIntensity_Med.UseVisualStyleBackColor = True
        '
        'rbIntensity_Lo
        '
        Me.rbIntensity_Lo.AutoSize = True
        Me.rbIntensity_Lo.Location = New System.Drawing.Point(6, 16)
        Me.rbIntensity_Lo.Name = "rbIntensity_Lo"
        Me.rbIntensity_Lo.Size = New System.Drawing.Size(45, 17)
        Me.rbIntensity_Lo.TabIndex = 0
        Me.rbIntensity_Lo.TabStop = True
        Me.rbIntensity_Lo.Text = "Low"
        Me.rbIntensity_Lo.UseVisualStyleBackColor = True
        '
        'lblIntensity
        '
        Me.lblIntensity.AutoSize = True
        Me.lblIntensity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIntensity.Location = New System.Drawing.Point(558, 24)
        Me.lblIntensity.Name = "lblIntensity"
        Me.lblIntensity.Size = New System.Drawing.Size(55, 13)
        Me.lblIntensity.TabIndex = 48
        Me.lblIntensity.Text = "Intensity"
        '
        'tbStrobes_Offset_FromEnd
        '
        Me.tbStrobes_Offset_FromEnd.Location = New System.Drawing.Point(497, 780)
        Me.tbStrobes_Offset_FromEnd.Name = "tbStrobes_Offset_FromEnd"
        Me.tbStrobes_Offset_FromEnd.Size = New System.Drawing.Size(64, 20)
        Me.tbStrobes_Offset_FromEnd.TabIndex = 51
        '
        'lblStrobes_Offset_FromEnd
        '
        Me.lblStrobes_Offset_FromEnd.AutoSize = True
        Me.lblStrobes_Offset_FromEnd.Location = New System.Drawing.Point(383, 787)
        Me.lblStrobes_Offset_FromEnd.Name = "lblStrobes_Offset_FromEnd"
        Me.lblStrobes_Offset_FromEnd.Size = New System.Drawing.Size(108, 13)
        Me.lblStrobes_Offset_FromEnd.TabIndex = 50
        Me.lblStrobes_Offset_FromEnd.Text = "Offset from Threshold"
        '
        'chkStrobes
        '
        Me.chkStrobes.AutoSize = True
        Me.chkStrobes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkStrobes.Location = New System.Drawing.Point(410, 751)
        Me.chkStrobes.Name = "chkStrobes"
        Me.chkStrobes.Size = New System.Drawing.Size(69, 17)
        Me.chkStrobes.TabIndex = 52
        Me.chkStrobes.Text = "Strobes"
        Me.chkStrobes.UseVisualStyleBackColor = True
        '
        'chkTermBars
        '
        Me.chkTermBars.AutoSize = True
        Me.chkTermBars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTermBars.Location = New System.Drawing.Point(380, 379)
        Me.chkTermBars.Name = "chkTermBars"
        Me.chkTermBars.Size = New System.Drawing.Size(121, 17)
        Me.chkTermBars.TabIndex = 53
        Me.chkTermBars.Text = "Terminating Bars"
        Me.chkTermBars.UseVisualStyleBackColor = True
        '
        'lblCtrLine_ModelName
        '
        Me.lblCtrLine_ModelName.AutoSize = True
        Me.lblCtrLine_ModelName.Location = New System.Drawing.Point(679, 242)
        Me.lblCtrLine_ModelName.Name = "lblCtrLine_ModelName"
        Me.lblCtrLine_ModelName.Size = New System.Drawing.Size(67, 13)
        Me.lblCtrLine_ModelName.TabIndex = 56
        Me.lblCtrLine_ModelName.Text = "Model Name"
        '
        'cbCtrLine_ModelName
        '
        Me.cbCtrLine_ModelName.FormattingEnabled = True
        Me.cbCtrLine_ModelName.Location = New System.Drawing.Point(760, 239)
        Me.cbCtrLine_ModelName.Name = "cbCtrLine_ModelName"
        Me.cbCtrLine_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCtrLine_ModelName.TabIndex = 55
        '
        'lblCross_ModelName
        '
        Me.lblCross_ModelName.AutoSize = True
        Me.lblCross_ModelName.Location = New System.Drawing.Point(645, 561)
        Me.lblCross_ModelName.Name = "lblCross_ModelName"
        Me.lblCross_ModelName.Size = New System.Drawing.Size(67, 13)
        Me.lblCross_ModelName.TabIndex = 61
        Me.lblCross_ModelName.Text = "Model Name"
        '
        'cbCross150_ModelName
        '
        Me.cbCross150_ModelName.FormattingEnabled = True
        Me.cbCross150_ModelName.Location = New System.Drawing.Point(610, 593)
        Me.cbCross150_ModelName.Name = "cbCross150_ModelName"
        Me.cbCross150_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCross150_ModelName.TabIndex = 60
        '
        'tbCross150_Width
        '
        Me.tbCross150_Width.Location = New System.Drawing.Point(228, 598)
        Me.tbCross150_Width.Name = "tbCross150_Width"
        Me.tbCross150_Width.Size = New System.Drawing.Size(64, 20)
        Me.tbCross150_Width.TabIndex = 59
        '
        'cbCross300_ModelName
        '
        Me.cbCross300_ModelName.FormattingEnabled = True
        Me.cbCross300_ModelName.Location = New System.Drawing.Point(610, 622)
        Me.cbCross300_ModelName.Name = "cbCross300_ModelName"
        Me.cbCross300_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCross300_ModelName.TabIndex = 64
        '
        'tbCross300_Width
        '
        Me.tbCross300_Width.Location = New System.Drawing.Point(229, 624)
        Me.tbCross300_Width.Name = "tbCross300_Width"
        Me.tbCross300_Width.Size = New System.Drawing.Size(64, 20)
        Me.tbCross300_Width.TabIndex = 63
        '
        'cbCross750_ModelName
        '
        Me.cbCross750_ModelName.FormattingEnabled = True
        Me.cbCross750_ModelName.Location = New System.Drawing.Point(610, 703)
        Me.cbCross750_ModelName.Name = "cbCross750_ModelName"
        Me.cbCross750_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCross750_ModelName.TabIndex = 68
        '
        'tbCross750_Width
        '
        Me.tbCross750_Width.Location = New System.Drawing.Point(230, 704)
        Me.tbCross750_Width.Name = "tbCross750_Width"
        Me.tbCross750_Width.Size = New System.Drawing.Size(64, 20)
        Me.tbCross750_Width.TabIndex = 67
        '
        'cbCross600_ModelName
        '
        Me.cbCross600_ModelName.FormattingEnabled = True
        Me.cbCross600_ModelName.Location = New System.Drawing.Point(610, 676)
        Me.cbCross600_ModelName.Name = "cbCross600_ModelName"
        Me.cbCross600_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCross600_ModelName.TabIndex = 72
        '
        'tbCross600_Width
        '
        Me.tbCross600_Width.Location = New System.Drawing.Point(230, 678)
        Me.tbCross600_Width.Name = "tbCross600_Width"
        Me.tbCross600_Width.Size = New System.Drawing.Size(64, 20)
        Me.tbCross600_Width.TabIndex = 71
        '
        'cbCross450_ModelName
        '
        Me.cbCross450_ModelName.FormattingEnabled = True
        Me.cbCross450_ModelName.Location = New System.Drawing.Point(610, 649)
        Me.cbCross450_ModelName.Name = "cbCross450_ModelName"
        Me.cbCross450_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCross450_ModelName.TabIndex = 76
        '
        'tbCross450_Width
        '
        Me.tbCross450_Width.Location = New System.Drawing.Point(230, 651)
        Me.tbCross450_Width.Name = "tbCross450_Width"
        Me.tbCross450_Width.Size = New System.Drawing.Size(64, 20)
        Me.tbCross450_Width.TabIndex = 75
        '
        'chkCross150
        '
        Me.chkCross150.AutoSize = True
        Me.chkCross150.Location = New System.Drawing.Point(47, 599)
        Me.chkCross150.Name = "chkCross150"
        Me.chkCross150.Size = New System.Drawing.Size(15, 14)
        Me.chkCross150.TabIndex = 82
        Me.chkCross150.UseVisualStyleBackColor = True
        '
        'chkCross750
        '
        Me.chkCross750.AutoSize = True
        Me.chkCross750.Location = New System.Drawing.Point(47, 703)
        Me.chkCross750.Name = "chkCross750"
        Me.chkCross750.Size = New System.Drawing.Size(15, 14)
        Me.chkCross750.TabIndex = 84
        Me.chkCross750.UseVisualStyleBackColor = True
        '
        'chkCross600
        '
        Me.chkCross600.AutoSize = True
        Me.chkCross600.Location = New System.Drawing.Point(47, 676)
        Me.chkCross600.Name = "chkCross600"
        Me.chkCross600.Size = New System.Drawing.Size(15, 14)
        Me.chkCross600.TabIndex = 85
        Me.chkCross600.UseVisualStyleBackColor = True
        '
        'chkCross450
        '
        Me.chkCross450.AutoSize = True
        Me.chkCross450.Location = New System.Drawing.Point(47, 650)
        Me.chkCross450.Name = "chkCross450"
        Me.chkCross450.Size = New System.Drawing.Size(15, 14)
        Me.chkCross450.TabIndex = 86
        Me.chkCross450.UseVisualStyleBackColor = True
        '
        'chkCross300
        '
        Me.chkCross300.AutoSize = True
        Me.chkCross300.Location = New System.Drawing.Point(47, 624)
        Me.chkCross300.Name = "chkCross300"
        Me.chkCross300.Size = New System.Drawing.Size(15, 14)
        Me.chkCross300.TabIndex = 87
        Me.chkCross300.UseVisualStyleBackColor = True
        '
        'tbCross150_Qty_Lights
        '
        Me.tbCross150_Qty_Lights.Location = New System.Drawing.Point(460, 598)
        Me.tbCross150_Qty_Lights.Name = "tbCross150_Qty_Lights"
        Me.tbCross150_Qty_Lights.Size = New System.Drawing.Size(25, 20)
        Me.tbCross150_Qty_Lights.TabIndex = 91
        '
        'tbCross750_Qty_Lights
        '
        Me.tbCross750_Qty_Lights.Location = New System.Drawing.Point(460, 707)
        Me.tbCross750_Qty_Lights.Name = "tbCross750_Qty_Lights"
        Me.tbCross750_Qty_Lights.Size = New System.Drawing.Size(25, 20)
        Me.tbCross750_Qty_Lights.TabIndex = 93
        '
        'tbCross600_Qty_Lights
        '
        Me.tbCross600_Qty_Lights.Location = New System.Drawing.Point(460, 680)
        Me.tbCross600_Qty_Lights.Name = "tbCross600_Qty_Lights"
        Me.tbCross600_Qty_Lights.Size = New System.Drawing.Size(25, 20)
        Me.tbCross600_Qty_Lights.TabIndex = 94
        '
        'tbCross450_Qty_Lights
        '
        Me.tbCross450_Qty_Lights.Location = New System.Drawing.Point(460, 654)
        Me.tbCross450_Qty_Lights.Name = "tbCross450_Qty_Lights"
        Me.tbCross450_Qty_Lights.Size = New System.Drawing.Size(25, 20)
        Me.tbCross450_Qty_Lights.TabIndex = 95
        '
        'tbCross300_Qty_Lights
        '
        Me.tbCross300_Qty_Lights.Location = New System.Drawing.Point(460, 628)
        Me.tbCross300_Qty_Lights.Name = "tbCross300_Qty_Lights"
        Me.tbCross300_Qty_Lights.Size = New System.Drawing.Size(25, 20)
        Me.tbCross300_Qty_Lights.TabIndex = 96
        '
        'lblCross_Width
        '
        Me.lblCross_Width.AutoSize = True
        Me.lblCross_Width.Location = New System.Drawing.Point(247, 561)
        Me.lblCross_Width.Name = "lblCross_Width"
        Me.lblCross_Width.Size = New System.Drawing.Size(35, 13)
        Me.lblCross_Width.TabIndex = 97
        Me.lblCross_Width.Text = "Width"
        '
        'lblCross_Qty_Lights
        '
        Me.lblCross_Qty_Lights.AutoSize = True
        Me.lblCross_Qty_Lights.Location = New System.Drawing.Point(449, 561)
        Me.lblCross_Qty_Lights.Name = "lblCross_Qty_Lights"
        Me.lblCross_Qty_Lights.Size = New System.Drawing.Size(40, 26)
        Me.lblCross_Qty_Lights.TabIndex = 99
        Me.lblCross_Qty_Lights.Text = "Lights/" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Tower"
        Me.lblCross_Qty_Lights.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbCross750_Spacing_Lights
        '
        Me.tbCross750_Spacing_Lights.Location = New System.Drawing.Point(526, 707)
        Me.tbCross750_Spacing_Lights.Name = "tbCross750_Spacing_Lights"
        Me.tbCross750_Spacing_Lights.Size = New System.Drawing.Size(52, 20)
        Me.tbCross750_Spacing_Lights.TabIndex = 101
        '
        'tbCross600_Spacing_Lights
        '
        Me.tbCross600_Spacing_Lights.Location = New System.Drawing.Point(526, 680)
        Me.tbCross600_Spacing_Lights.Name = "tbCross600_Spacing_Lights"
        Me.tbCross600_Spacing_Lights.Size = New System.Drawing.Size(52, 20)
        Me.tbCross600_Spacing_Lights.TabIndex = 102
        '
        'tbCross450_Spacing_Lights
        '
        Me.tbCross450_Spacing_Lights.Location = New System.Drawing.Point(526, 654)
        Me.tbCross450_Spacing_Lights.Name = "tbCross450_Spacing_Lights"
        Me.tbCross450_Spacing_Lights.Size = New System.Drawing.Size(52, 20)
        Me.tbCross450_Spacing_Lights.TabIndex = 103
        '
        'tbCross300_Spacing_Lights
        '
        Me.tbCross300_Spacing_Lights.Location = New System.Drawing.Point(526, 628)
        Me.tbCross300_Spacing_Lights.Name = "tbCross300_Spacing_Lights"
        Me.tbCross300_Spacing_Lights.Size = New System.Drawing.Size(52, 20)
        Me.tbCross300_Spacing_Lights.TabIndex = 104
        '
        'tbCross150_Spacing_Lights
        '
        Me.tbCross150_Spacing_Lights.Location = New System.Drawing.Point(526, 598)
        Me.tbCross150_Spacing_Lights.Name = "tbCross150_Spacing_Lights"
        Me.tbCross150_Spacing_Lights.Size = New System.Drawing.Size(52, 20)
        Me.tbCross150_Spacing_Lights.TabIndex = 105
        '
        'lblSideBars_ModelName
        '
        Me.lblSideBars_ModelName.AutoSize = True
        Me.lblSideBars_ModelName.Location = New System.Drawing.Point(610, 491)
        Me.lblSideBars_ModelName.Name = "lblSideBars_ModelName"
        Me.lblSideBars_ModelName.Size = New System.Drawing.Size(67, 13)
        Me.lblSideBars_ModelName.TabIndex = 109
        Me.lblSideBars_ModelName.Text = "Model Name"
        '
        'cbSideBars_ModelName
        '
        Me.cbSideBars_ModelName.FormattingEnabled = True
        Me.cbSideBars_ModelName.Location = New System.Drawing.Point(684, 488)
        Me.cbSideBars_ModelName.Name = "cbSideBars_ModelName"
        Me.cbSideBars_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbSideBars_ModelName.TabIndex = 108
        '
        'tbSideBars_Offset_FromCL
        '
        Me.tbSideBars_Offset_FromCL.Location = New System.Drawing.Point(181, 489)
        Me.tbSideBars_Offset_FromCL.Name = "tbSideBars_Offset_FromCL"
        Me.tbSideBars_Offset_FromCL.Size = New System.Drawing.Size(64, 20)
        Me.tbSideBars_Offset_FromCL.TabIndex = 107
        '
        'lblSideBars_Offset_FromCL
        '
        Me.lblSideBars_Offset_FromCL.AutoSize = True
        Me.lblSideBars_Offset_FromCL.Location = New System.Drawing.Point(89, 492)
        Me.lblSideBars_Offset_FromCL.Name = "lblSideBars_Offset_FromCL"
        Me.lblSideBars_Offset_FromCL.Size = New System.Drawing.Size(79, 13)
        Me.lblSideBars_Offset_FromCL.TabIndex = 106
        Me.lblSideBars_Offset_FromCL.Text = "Offset from C/L"
        '
        'gbSideBars_Length
        '
        Me.gbSideBars_Length.Controls.Add(Me.rbSideBars_Length_300)
        Me.gbSideBars_Length.Controls.Add(Me.rbSideBars_Length_150)
        Me.gbSideBars_Length.Location = New System.Drawing.Point(432, 402)
        Me.gbSideBars_Length.Name = "gbSideBars_Length"
        Me.gbSideBars_Length.Size = New System.Drawing.Size(176, 39)
        Me.gbSideBars_Length.TabIndex = 110
        Me.gbSideBars_Length.TabStop = False
        '
        'rbSideBars_Length_300
        '
        Me.rbSideBars_Length_300.AutoSize = True
        Me.rbSideBars_Length_300.Location = New System.Drawing.Point(94, 16)
        Me.rbSideBars_Length_300.Name = "rbSideBars_Length_300"
        Me.rbSideBars_Length_300.Size = New System.Drawing.Size(82, 17)
        Me.rbSideBars_Length_300.TabIndex = 1
        Me.rbSideBars_Length_300.TabStop = True
        Me.rbSideBars_Length_300.Text = "1000'/300m"
        Me.rbSideBars_Length_300.UseVisualStyleBackColor = True
        '
        'rbSideBars_Length_150
        '
        Me.rbSideBars_Length_150.AutoSize = True
        Me.rbSideBars_Length_150.Location = New System.Drawing.Point(6, 16)
        Me.rbSideBars_Length_150.Name = "rbSideBars_Length_150"
        Me.rbSideBars_Length_150.Size = New System.Drawing.Size(76, 17)
        Me.rbSideBars_Length_150.TabIndex = 0
        Me.rbSideBars_Length_150.TabStop = True
        Me.rbSideBars_Length_150.Text = "500'/150m"
        Me.rbSideBars_Length_150.UseVisualStyleBackColor = True
        '
        'lblThreshold_ModelName
        '
        Me.lblThreshold_ModelName.AutoSize = True
        Me.lblThreshold_ModelName.Location = New System.Drawing.Point(531, 163)
        Me.lblThreshold_ModelName.Name = "lblThreshold_ModelName"
        Me.lblThreshold_ModelName.Size = New System.Drawing.Size(67, 13)
        Me.lblThreshold_ModelName.TabIndex = 123
        Me.lblThreshold_ModelName.Text = "Model Name"
        '
        'cbThreshold_ModelName
        '
        Me.cbThreshold_ModelName.FormattingEnabled = True
        Me.cbThreshold_ModelName.Location = New System.Drawing.Point(604, 160)
        Me.cbThreshold_ModelName.Name = "cbThreshold_ModelName"
        Me.cbThreshold_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbThreshold_ModelName.TabIndex = 122
        '
        'tbThreshold_Spacing_Lights
        '
        Me.tbThreshold_Spacing_Lights.Location = New System.Drawing.Point(256, 158)
        Me.tbThreshold_Spacing_Lights.Name = "tbThreshold_Spacing_Lights"
        Me.tbThreshold_Spacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbThreshold_Spacing_Lights.TabIndex = 120
        '
        'lblThreshold_Spacing_Lights
        '
        Me.lblThreshold_Spacing_Lights.AutoSize = True
        Me.lblThreshold_Spacing_Lights.Location = New System.Drawing.Point(181, 162)
        Me.lblThreshold_Spacing_Lights.Name = "lblThreshold_Spacing_Lights"
        Me.lblThreshold_Spacing_Lights.Size = New System.Drawing.Size(72, 13)
        Me.lblThreshold_Spacing_Lights.TabIndex = 119
        Me.lblThreshold_Spacing_Lights.Text = "Light Spacing"
        '
        'tbThreshold_Extension
        '
        Me.tbThreshold_Extension.Location = New System.Drawing.Point(130, 159)
        Me.tbThreshold_Extension.Name = "tbThreshold_Extension"
        Me.tbThreshold_Extension.Size = New System.Drawing.Size(37, 20)
        Me.tbThreshold_Extension.TabIndex = 125
        '
        'lblThreshold_Extension
        '
        Me.lblThreshold_Extension.AutoSize = True
        Me.lblThreshold_Extension.Location = New System.Drawing.Point(23, 161)
        Me.lblThreshold_Extension.Name = "lblThreshold_Extension"
        Me.lblThreshold_Extension.Size = New System.Drawing.Size(101, 13)
        Me.lblThreshold_Extension.TabIndex = 124
        Me.lblThreshold_Extension.Text = "Length of Extension"
        '
        'chkThreshold_Cntr
        '
        Me.chkThreshold_Cntr.AutoSize = True
        Me.chkThreshold_Cntr.Location = New System.Drawing.Point(780, 148)
        Me.chkThreshold_Cntr.Name = "chkThreshold_Cntr"
        Me.chkThreshold_Cntr.Size = New System.Drawing.Size(114, 17)
        Me.chkThreshold_Cntr.TabIndex = 126
        Me.chkThreshold_Cntr.Text = "Light on Centerline"
        Me.chkThreshold_Cntr.UseVisualStyleBackColor = True
        '
        'lblStrobes_ModelName
        '
        Me.lblStrobes_ModelName.AutoSize = True
        Me.lblStrobes_ModelName.Location = New System.Drawing.Point(567, 782)
        Me.lblStrobes_ModelName.Name = "lblStrobes_ModelName"
        Me.lblStrobes_ModelName.Size = New System.Drawing.Size(67, 13)
        Me.lblStrobes_ModelName.TabIndex = 128
        Me.lblStrobes_ModelName.Text = "Model Name"
        '
        'cbStrobes_ModelName
        '
        Me.cbStrobes_ModelName.FormattingEnabled = True
        Me.cbStrobes_ModelName.Location = New System.Drawing.Point(648, 775)
        Me.cbStrobes_ModelName.Name = "cbStrobes_ModelName"
        Me.cbStrobes_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbStrobes_ModelName.TabIndex = 127
        '
        'chkStrobes_REIL
        '
        Me.chkStrobes_REIL.AutoSize = True
        Me.chkStrobes_REIL.Location = New System.Drawing.Point(77, 823)
        Me.chkStrobes_REIL.Name = "chkStrobes_REIL"
        Me.chkStrobes_REIL.Size = New System.Drawing.Size(50, 17)
        Me.chkStrobes_REIL.TabIndex = 129
        Me.chkStrobes_REIL.Text = "REIL"
        Me.chkStrobes_REIL.UseVisualStyleBackColor = True
        '
        'chkThreshold
        '
        Me.chkThreshold.AutoSize = True
        Me.chkThreshold.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkThreshold.Location = New System.Drawing.Point(366, 134)
        Me.chkThreshold.Name = "chkThreshold"
        Me.chkThreshold.Size = New System.Drawing.Size(82, 17)
        Me.chkThreshold.TabIndex = 130
        Me.chkThreshold.Text = "Threshold"
        Me.chkThreshold.UseVisualStyleBackColor = True
        '
        'tbTDZone_Offset_FromCL
        '
        Me.tbTDZone_Offset_FromCL.Location = New System.Drawing.Point(185, 86)
        Me.tbTDZone_Offset_FromCL.Name = "tbTDZone_Offset_FromCL"
        Me.tbTDZone_Offset_FromCL.Size = New System.Drawing.Size(64, 20)
        Me.tbTDZone_Offset_FromCL.TabIndex = 137
        '
        'lblTDZone_Offset_FromCL
        '
        Me.lblTDZone_Offset_FromCL.AutoSize = True
        Me.lblTDZone_Offset_FromCL.Location = New System.Drawing.Point(106, 89)
        Me.lblTDZone_Offset_FromCL.Name = "lblTDZone_Offset_FromCL"
        Me.lblTDZone_Offset_FromCL.Size = New System.Drawing.Size(79, 13)
        Me.lblTDZone_Offset_FromCL.TabIndex = 136
        Me.lblTDZone_Offset_FromCL.Text = "Offset from C/L"
        '
        'chkTDZone
        '
        Me.chkTDZone.AutoSize = True
        Me.chkTDZone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTDZone.Location = New System.Drawing.Point(350, 61)
        Me.chkTDZone.Name = "chkTDZone"
        Me.chkTDZone.Size = New System.Drawing.Size(125, 17)
        Me.chkTDZone.TabIndex = 138
        Me.chkTDZone.Text = "Touchdown Zone"
        Me.chkTDZone.UseVisualStyleBackColor = True
        '
        'tbTDZone_Spacing_Towers
        '
        Me.tbTDZone_Spacing_Towers.Location = New System.Drawing.Point(350, 86)
        Me.tbTDZone_Spacing_Towers.Name = "tbTDZone_Spacing_Towers"
        Me.tbTDZone_Spacing_Towers.Size = New System.Drawing.Size(64, 20)
        Me.tbTDZone_Spacing_Towers.TabIndex = 140
        '
        'lblTDZone_Spacing_Towers
        '
        Me.lblTDZone_Spacing_Towers.AutoSize = True
        Me.lblTDZone_Spacing_Towers.Location = New System.Drawing.Point(272, 89)
        Me.lblTDZone_Spacing_Towers.Name = "lblTDZone_Spacing_Towers"
        Me.lblTDZone_Spacing_Towers.Size = New System.Drawing.Size(73, 13)
        Me.lblTDZone_Spacing_Towers.TabIndex = 139
        Me.lblTDZone_Spacing_Towers.Text = "Array Spacing"
        '
        'tbCtrLine_Spacing_Towers
        '
        Me.tbCtrLine_Spacing_Towers.Location = New System.Drawing.Point(292, 240)
        Me.tbCtrLine_Spacing_Towers.Name = "tbCtrLine_Spacing_Towers"
        Me.tbCtrLine_Spacing_Towers.Size = New System.Drawing.Size(64, 20)
        Me.tbCtrLine_Spacing_Towers.TabIndex = 142
        '
        'lblCtrLine_Spacing_Towers
        '
        Me.lblCtrLine_Spacing_Towers.AutoSize = True
        Me.lblCtrLine_Spacing_Towers.Location = New System.Drawing.Point(176, 243)
        Me.lblCtrLine_Spacing_Towers.Name = "lblCtrLine_Spacing_Towers"
        Me.lblCtrLine_Spacing_Towers.Size = New System.Drawing.Size(79, 13)
        Me.lblCtrLine_Spacing_Towers.TabIndex = 141
        Me.lblCtrLine_Spacing_Towers.Text = "Tower Spacing"
        '
        'tbThreshold_Offset_FromEnd
        '
        Me.tbThreshold_Offset_FromEnd.Location = New System.Drawing.Point(445, 161)
        Me.tbThreshold_Offset_FromEnd.Name = "tbThreshold_Offset_FromEnd"
        Me.tbThreshold_Offset_FromEnd.Size = New System.Drawing.Size(64, 20)
        Me.tbThreshold_Offset_FromEnd.TabIndex = 144
        '
        'lblThreshold_Offset_FromEnd
        '
        Me.lblThreshold_Offset_FromEnd.AutoSize = True
        Me.lblThreshold_Offset_FromEnd.Location = New System.Drawing.Point(324, 164)
        Me.lblThreshold_Offset_FromEnd.Name = "lblThreshold_Offset_FromEnd"
        Me.lblThreshold_Offset_FromEnd.Size = New System.Drawing.Size(116, 13)
        Me.lblThreshold_Offset_FromEnd.TabIndex = 143
        Me.lblThreshold_Offset_FromEnd.Text = "Offset from runway end"
        '
        'tbCross150_Offset_FromCL
        '
        Me.tbCross150_Offset_FromCL.Location = New System.Drawing.Point(320, 598)
        Me.tbCross150_Offset_FromCL.Name = "tbCross150_Offset_FromCL"
        Me.tbCross150_Offset_FromCL.Size = New System.Drawing.Size(52, 20)
        Me.tbCross150_Offset_FromCL.TabIndex = 154
        '
        'tbCross300_Offset_FromCL
        '
        Me.tbCross300_Offset_FromCL.Location = New System.Drawing.Point(320, 628)
        Me.tbCross300_Offset_FromCL.Name = "tbCross300_Offset_FromCL"
        Me.tbCross300_Offset_FromCL.Size = New System.Drawing.Size(52, 20)
        Me.tbCross300_Offset_FromCL.TabIndex = 153
        '
        'tbCross450_Offset_FromCL
        '
        Me.tbCross450_Offset_FromCL.Location = New System.Drawing.Point(320, 654)
        Me.tbCross450_Offset_FromCL.Name = "tbCross450_Offset_FromCL"
        Me.tbCross450_Offset_FromCL.Size = New System.Drawing.Size(52, 20)
        Me.tbCross450_Offset_FromCL.TabIndex = 152
        '
        'tbCross600_Offset_FromCL
        '
        Me.tbCross600_Offset_FromCL.Location = New System.Drawing.Point(320, 680)
        Me.tbCross600_Offset_FromCL.Name = "tbCross600_Offset_FromCL"
        Me.tbCross600_Offset_FromCL.Size = New System.Drawing.Size(52, 20)
        Me.tbCross600_Offset_FromCL.TabIndex = 151
        '
        'tbCross750_Offset_FromCL
        '
        Me.tbCross750_Offset_FromCL.Location = New System.Drawing.Point(320, 707)
        Me.tbCross750_Offset_FromCL.Name = "tbCross750_Offset_FromCL"
        Me.tbCross750_Offset_FromCL.Size = New System.Drawing.Size(52, 20)
        Me.tbCross750_Offset_FromCL.TabIndex = 150
        '
        'lblCross_Offset_FromCL
        '
        Me.lblCross_Offset_FromCL.AutoSize = True
        Me.lblCross_Offset_FromCL.Location = New System.Drawing.Point(323, 561)
        Me.lblCross_Offset_FromCL.Name = "lblCross_Offset_FromCL"
        Me.lblCross_Offset_FromCL.Size = New System.Drawing.Size(48, 26)
        Me.lblCross_Offset_FromCL.TabIndex = 148
        Me.lblCross_Offset_FromCL.Text = "Offset" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "from C/L"
        Me.lblCross_Offset_FromCL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbTDZone_Qty_Lights
        '
        Me.tbTDZone_Qty_Lights.Location = New System.Drawing.Point(493, 86)
        Me.tbTDZone_Qty_Lights.Name = "tbTDZone_Qty_Lights"
        Me.tbTDZone_Qty_Lights.Size = New System.Drawing.Size(30, 20)
        Me.tbTDZone_Qty_Lights.TabIndex = 156
        '
        'lblTDZone_Qty_Lights
        '
        Me.lblTDZone_Qty_Lights.AutoSize = True
        Me.lblTDZone_Qty_Lights.Location = New System.Drawing.Point(436, 90)
        Me.lblTDZone_Qty_Lights.Name = "lblTDZone_Qty_Lights"
        Me.lblTDZone_Qty_Lights.Size = New System.Drawing.Size(56, 13)
        Me.lblTDZone_Qty_Lights.TabIndex = 155
        Me.lblTDZone_Qty_Lights.Text = "Lights/Bar"
        '
        'tbCtrline_Qty_Lights
        '
        Me.tbCtrline_Qty_Lights.Location = New System.Drawing.Point(440, 241)
        Me.tbCtrline_Qty_Lights.Name = "tbCtrline_Qty_Lights"
        Me.tbCtrline_Qty_Lights.Size = New System.Drawing.Size(29, 20)
        Me.tbCtrline_Qty_Lights.TabIndex = 158
        '
        'lblCtrLine_Qty_Lights
        '
        Me.lblCtrLine_Qty_Lights.AutoSize = True
        Me.lblCtrLine_Qty_Lights.Location = New System.Drawing.Point(381, 245)
        Me.lblCtrLine_Qty_Lights.Name = "lblCtrLine_Qty_Lights"
        Me.lblCtrLine_Qty_Lights.Size = New System.Drawing.Size(56, 13)
        Me.lblCtrLine_Qty_Lights.TabIndex = 157
        Me.lblCtrLine_Qty_Lights.Text = "Lights/Bar"
        '
        'tbSideBars_Qty_Lights
        '
        Me.tbSideBars_Qty_Lights.Location = New System.Drawing.Point(374, 489)
        Me.tbSideBars_Qty_Lights.Name = "tbSideBars_Qty_Lights"
        Me.tbSideBars_Qty_Lights.Size = New System.Drawing.Size(37, 20)
        Me.tbSideBars_Qty_Lights.TabIndex = 164
        '
        'lblSideBars_Qty_Lights
        '
        Me.lblSideBars_Qty_Lights.AutoSize = True
        Me.lblSideBars_Qty_Lights.Location = New System.Drawing.Point(283, 493)
        Me.lblSideBars_Qty_Lights.Name = "lblSideBars_Qty_Lights"
        Me.lblSideBars_Qty_Lights.Size = New System.Drawing.Size(56, 13)
        Me.lblSideBars_Qty_Lights.TabIndex = 163
        Me.lblSideBars_Qty_Lights.Text = "Lights/Bar"
        '
        'tbStrobes_Qty_Towers
        '
        Me.tbStrobes_Qty_Towers.Location = New System.Drawing.Point(169, 781)
        Me.tbStrobes_Qty_Towers.Name = "tbStrobes_Qty_Towers"
        Me.tbStrobes_Qty_Towers.Size = New System.Drawing.Size(38, 20)
        Me.tbStrobes_Qty_Towers.TabIndex = 165
        '
        'lblCtrLine_0_300
        '
        Me.lblCtrLine_0_300.AutoSize = True
        Me.lblCtrLine_0_300.Location = New System.Drawing.Point(245, 281)
        Me.lblCtrLine_0_300.Name = "lblCtrLine_0_300"
        Me.lblCtrLine_0_300.Size = New System.Drawing.Size(42, 13)
        Me.lblCtrLine_0_300.TabIndex = 168
        Me.lblCtrLine_0_300.Text = "0-300m"
        '
        'cbCtrLine_0_300_ModelName
        '
        Me.cbCtrLine_0_300_ModelName.FormattingEnabled = True
        Me.cbCtrLine_0_300_ModelName.Location = New System.Drawing.Point(520, 276)
        Me.cbCtrLine_0_300_ModelName.Name = "cbCtrLine_0_300_ModelName"
        Me.cbCtrLine_0_300_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCtrLine_0_300_ModelName.TabIndex = 169
        '
        'tbCtrLine_0_300_Qty_Lights
        '
        Me.tbCtrLine_0_300_Qty_Lights.Location = New System.Drawing.Point(298, 277)
        Me.tbCtrLine_0_300_Qty_Lights.Name = "tbCtrLine_0_300_Qty_Lights"
        Me.tbCtrLine_0_300_Qty_Lights.Size = New System.Drawing.Size(28, 20)
        Me.tbCtrLine_0_300_Qty_Lights.TabIndex = 172
        '
        'chkAlternate
        '
        Me.chkAlternate.AutoSize = True
        Me.chkAlternate.Location = New System.Drawing.Point(684, 279)
        Me.chkAlternate.Name = "chkAlternate"
        Me.chkAlternate.Size = New System.Drawing.Size(122, 17)
        Me.chkAlternate.TabIndex = 173
        Me.chkAlternate.Text = "Alternate with Single"
        Me.chkAlternate.UseVisualStyleBackColor = True
        '
        'tbCtrLine_300_600_Qty_Lights
        '
        Me.tbCtrLine_300_600_Qty_Lights.Location = New System.Drawing.Point(298, 304)
        Me.tbCtrLine_300_600_Qty_Lights.Name = "tbCtrLine_300_600_Qty_Lights"
        Me.tbCtrLine_300_600_Qty_Lights.Size = New System.Drawing.Size(28, 20)
        Me.tbCtrLine_300_600_Qty_Lights.TabIndex = 176
        '
        'cbCtrLine_300_600_ModelName
        '
        Me.cbCtrLine_300_600_ModelName.FormattingEnabled = True
        Me.cbCtrLine_300_600_ModelName.Location = New System.Drawing.Point(520, 303)
        Me.cbCtrLine_300_600_ModelName.Name = "cbCtrLine_300_600_ModelName"
        Me.cbCtrLine_300_600_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCtrLine_300_600_ModelName.TabIndex = 175
        '
        'lblCtrLine_300_600
        '
        Me.lblCtrLine_300_600.AutoSize = True
        Me.lblCtrLine_300_600.Location = New System.Drawing.Point(237, 307)
        Me.lblCtrLine_300_600.Name = "lblCtrLine_300_600"
        Me.lblCtrLine_300_600.Size = New System.Drawing.Size(54, 13)
        Me.lblCtrLine_300_600.TabIndex = 174
        Me.lblCtrLine_300_600.Text = "300-600m"
        '
        'tbCtrLine_600_900_Qty_Lights
        '
        Me.tbCtrLine_600_900_Qty_Lights.Location = New System.Drawing.Point(298, 331)
        Me.tbCtrLine_600_900_Qty_Lights.Name = "tbCtrLine_600_900_Qty_Lights"
        Me.tbCtrLine_600_900_Qty_Lights.Size = New System.Drawing.Size(28, 20)
        Me.tbCtrLine_600_900_Qty_Lights.TabIndex = 180
        '
        'cbCtrLine_600_900_ModelName
        '
        Me.cbCtrLine_600_900_ModelName.FormattingEnabled = True
        Me.cbCtrLine_600_900_ModelName.Location = New System.Drawing.Point(520, 330)
        Me.cbCtrLine_600_900_ModelName.Name = "cbCtrLine_600_900_ModelName"
        Me.cbCtrLine_600_900_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbCtrLine_600_900_ModelName.TabIndex = 179
        '
        'lblCtrLine_600_900
        '
        Me.lblCtrLine_600_900.AutoSize = True
        Me.lblCtrLine_600_900.Location = New System.Drawing.Point(236, 334)
        Me.lblCtrLine_600_900.Name = "lblCtrLine_600_900"
        Me.lblCtrLine_600_900.Size = New System.Drawing.Size(54, 13)
        Me.lblCtrLine_600_900.TabIndex = 178
        Me.lblCtrLine_600_900.Text = "600-900m"
        '
        'lblTDZone_ModelName
        '
        Me.lblTDZone_ModelName.AutoSize = True
        Me.lblTDZone_ModelName.Location = New System.Drawing.Point(715, 88)
        Me.lblTDZone_ModelName.Name = "lblTDZone_ModelName"
        Me.lblTDZone_ModelName.Size = New System.Drawing.Size(67, 13)
        Me.lblTDZone_ModelName.TabIndex = 182
        Me.lblTDZone_ModelName.Text = "Model Name"
        '
        'cbTDZone_ModelName
        '
        Me.cbTDZone_ModelName.FormattingEnabled = True
        Me.cbTDZone_ModelName.Location = New System.Drawing.Point(790, 84)
        Me.cbTDZone_ModelName.Name = "cbTDZone_ModelName"
        Me.cbTDZone_ModelName.Size = New System.Drawing.Size(152, 21)
        Me.cbTDZone_ModelName.TabIndex = 181
        '
        'gbTerm
        '
        Me.gbTerm.Controls.Add(Me.rbTerm_TermBar)
        Me.gbTerm.Controls.Add(Me.rbTerm_Sidebars)
        Me.gbTerm.Location = New System.Drawing.Point(284, 402)
        Me.gbTerm.Name = "gbTerm"
        Me.gbTerm.Size = New System.Drawing.Size(126, 73)
        Me.gbTerm.TabIndex = 183
        Me.gbTerm.TabStop = False
        '
        'rbTerm_TermBar
        '
        Me.rbTerm_TermBar.AutoSize = True
        Me.rbTerm_TermBar.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbTerm_TermBar.Location = New System.Drawing.Point(6, 45)
        Me.rbTerm_TermBar.Name = "rbTerm_TermBar"
        Me.rbTerm_TermBar.Size = New System.Drawing.Size(99, 17)
        Me.rbTerm_TermBar.TabIndex = 1
        Me.rbTerm_TermBar.TabStop = True
        Me.rbTerm_TermBar.Text = "Termination Bar"
        Me.rbTerm_TermBar.UseVisualStyleBackColor = True
        '
        'rbTerm_Sidebars
        '
        Me.rbTerm_Sidebars.AutoSize = True
        Me.rbTerm_Sidebars.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbTerm_Sidebars.Location = New System.Drawing.Point(40, 16)
        Me.rbTerm_Sidebars.Name = "rbTerm_Sidebars"
        Me.rbTerm_Sidebars.Size = New System.Drawing.Size(70, 17)
        Me.rbTerm_Sidebars.TabIndex = 0
        Me.rbTerm_Sidebars.TabStop = True
        Me.rbTerm_Sidebars.Text = "Side Bars"
        Me.rbTerm_Sidebars.UseVisualStyleBackColor = True
        '
        'chkTerm_WingBar
        '
        Me.chkTerm_WingBar.AutoSize = True
        Me.chkTerm_WingBar.Location = New System.Drawing.Point(438, 447)
        Me.chkTerm_WingBar.Name = "chkTerm_WingBar"
        Me.chkTerm_WingBar.Size = New System.Drawing.Size(70, 17)
        Me.chkTerm_WingBar.TabIndex = 184
        Me.chkTerm_WingBar.Text = "Wing Bar"
        Me.chkTerm_WingBar.UseVisualStyleBackColor = True
        '
        'chkCtrLine
        '
        Me.chkCtrLine.AutoSize = True
        Me.chkCtrLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCtrLine.Location = New System.Drawing.Point(384, 218)
        Me.chkCtrLine.Name = "chkCtrLine"
        Me.chkCtrLine.Size = New System.Drawing.Size(91, 17)
        Me.chkCtrLine.TabIndex = 185
        Me.chkCtrLine.Text = "Center Line"
        Me.chkCtrLine.UseVisualStyleBackColor = True
        '
        'tbStrobes_Spacing_Towers
        '
        Me.tbStrobes_Spacing_Towers.Location = New System.Drawing.Point(308, 782)
        Me.tbStrobes_Spacing_Towers.Name = "tbStrobes_Spacing_Towers"
        Me.tbStrobes_Spacing_Towers.Size = New System.Drawing.Size(64, 20)
        Me.tbStrobes_Spacing_Towers.TabIndex = 187
        '
        'lblStrobes_Spacing_Towers
        '
        Me.lblStrobes_Spacing_Towers.AutoSize = True
        Me.lblStrobes_Spacing_Towers.Location = New System.Drawing.Point(223, 783)
        Me.lblStrobes_Spacing_Towers.Name = "lblStrobes_Spacing_Towers"
        Me.lblStrobes_Spacing_Towers.Size = New System.Drawing.Size(79, 13)
        Me.lblStrobes_Spacing_Towers.TabIndex = 186
        Me.lblStrobes_Spacing_Towers.Text = "Tower Spacing"
        '
        'tbStrobes_Offset_FromEnd_REIL
        '
        Me.tbStrobes_Offset_FromEnd_REIL.Location = New System.Drawing.Point(260, 816)
        Me.tbStrobes_Offset_FromEnd_REIL.Name = "tbStrobes_Offset_FromEnd_REIL"
        Me.tbStrobes_Offset_FromEnd_REIL.Size = New System.Drawing.Size(64, 20)
        Me.tbStrobes_Offset_FromEnd_REIL.TabIndex = 189
        '
        'lblStrobes_Offset_FromEnd_REIL
        '
        Me.lblStrobes_Offset_FromEnd_REIL.AutoSize = True
        Me.lblStrobes_Offset_FromEnd_REIL.Location = New System.Drawing.Point(146, 823)
        Me.lblStrobes_Offset_FromEnd_REIL.Name = "lblStrobes_Offset_FromEnd_REIL"
        Me.lblStrobes_Offset_FromEnd_REIL.Size = New System.Drawing.Size(108, 13)
        Me.lblStrobes_Offset_FromEnd_REIL.TabIndex = 188
        Me.lblStrobes_Offset_FromEnd_REIL.Text = "Offset from Threshold"
        '
        'tbStrobes_Offset_FromEdge_REIL
        '
        Me.tbStrobes_Offset_FromEdge_REIL.Location = New System.Drawing.Point(467, 816)
        Me.tbStrobes_Offset_FromEdge_REIL.Name = "tbStrobes_Offset_FromEdge_REIL"
        Me.tbStrobes_Offset_FromEdge_REIL.Size = New System.Drawing.Size(64, 20)
        Me.tbStrobes_Offset_FromEdge_REIL.TabIndex = 191
        '
        'lblStrobes_Offset_FromEdge_REIL
        '
        Me.lblStrobes_Offset_FromEdge_REIL.AutoSize = True
        Me.lblStrobes_Offset_FromEdge_REIL.Location = New System.Drawing.Point(353, 823)
        Me.lblStrobes_Offset_FromEdge_REIL.Name = "lblStrobes_Offset_FromEdge_REIL"
        Me.lblStrobes_Offset_FromEdge_REIL.Size = New System.Drawing.Size(110, 13)
        Me.lblStrobes_Offset_FromEdge_REIL.TabIndex = 190
        Me.lblStrobes_Offset_FromEdge_REIL.Text = "Offset from Rwy Edge"
        '
        'lblStrobes_ModelName_REIL
        '
        Me.lblStrobes_ModelName_REIL.AutoSize = True
        Me.lblStrobes_ModelName_REIL.Location = New System.Drawing.Point(567, 822)
        Me.lblStrobes_ModelName_REIL.Name = "lblStrobes_ModelName_REIL"
        Me.lblStrobes_ModelName_REIL.Size = New System.Drawing.Size(67, 13)
        Me.lblStrobes_ModelName_REIL.TabIndex = 193
        Me.lblStrobes_ModelName_REIL.Text = "Model Name"
        '
        'cbStrobes_ModelName_REIL
        '
        Me.cbStrobes_ModelName_REIL.FormattingEnabled = True
        Me.cbStrobes_ModelName_REIL.Location = New System.Drawing.Point(648, 815)
        Me.cbStrobes_ModelName_REIL.Name = "cbStrobes_ModelName_REIL"
        Me.cbStrobes_ModelName_REIL.Size = New System.Drawing.Size(152, 21)
        Me.cbStrobes_ModelName_REIL.TabIndex = 192
        '
        'tbTDZone_Spacing_Lights
        '
        Me.tbTDZone_Spacing_Lights.Location = New System.Drawing.Point(628, 84)
        Me.tbTDZone_Spacing_Lights.Name = "tbTDZone_Spacing_Lights"
        Me.tbTDZone_Spacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbTDZone_Spacing_Lights.TabIndex = 195
        '
        'lblTDZone_Spacing_Lights
        '
        Me.lblTDZone_Spacing_Lights.AutoSize = True
        Me.lblTDZone_Spacing_Lights.Location = New System.Drawing.Point(542, 89)
        Me.lblTDZone_Spacing_Lights.Name = "lblTDZone_Spacing_Lights"
        Me.lblTDZone_Spacing_Lights.Size = New System.Drawing.Size(72, 13)
        Me.lblTDZone_Spacing_Lights.TabIndex = 194
        Me.lblTDZone_Spacing_Lights.Text = "Light Spacing"
        '
        'tbCtrLine_Spacing_Lights
        '
        Me.tbCtrLine_Spacing_Lights.Location = New System.Drawing.Point(598, 242)
        Me.tbCtrLine_Spacing_Lights.Name = "tbCtrLine_Spacing_Lights"
        Me.tbCtrLine_Spacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbCtrLine_Spacing_Lights.TabIndex = 197
        '
        'lblCtrLine_Spacing_Lights
        '
        Me.lblCtrLine_Spacing_Lights.AutoSize = True
        Me.lblCtrLine_Spacing_Lights.Location = New System.Drawing.Point(520, 245)
        Me.lblCtrLine_Spacing_Lights.Name = "lblCtrLine_Spacing_Lights"
        Me.lblCtrLine_Spacing_Lights.Size = New System.Drawing.Size(72, 13)
        Me.lblCtrLine_Spacing_Lights.TabIndex = 196
        Me.lblCtrLine_Spacing_Lights.Text = "Light Spacing"
        '
        'tbCtrLine_0_300_Spacing_Lights
        '
        Me.tbCtrLine_0_300_Spacing_Lights.Location = New System.Drawing.Point(427, 276)
        Me.tbCtrLine_0_300_Spacing_Lights.Name = "tbCtrLine_0_300_Spacing_Lights"
        Me.tbCtrLine_0_300_Spacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbCtrLine_0_300_Spacing_Lights.TabIndex = 199
        '
        'tbCtrLine_300_600_Spacing_Lights
        '
        Me.tbCtrLine_300_600_Spacing_Lights.Location = New System.Drawing.Point(427, 304)
        Me.tbCtrLine_300_600_Spacing_Lights.Name = "tbCtrLine_300_600_Spacing_Lights"
        Me.tbCtrLine_300_600_Spacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbCtrLine_300_600_Spacing_Lights.TabIndex = 200
        '
        'tbCtrLine_600_900_Spacing_Lights
        '
        Me.tbCtrLine_600_900_Spacing_Lights.Location = New System.Drawing.Point(427, 334)
        Me.tbCtrLine_600_900_Spacing_Lights.Name = "tbCtrLine_600_900_Spacing_Lights"
        Me.tbCtrLine_600_900_Spacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbCtrLine_600_900_Spacing_Lights.TabIndex = 201
        '
        'tbSideBars_Spacing_Lights
        '
        Me.tbSideBars_Spacing_Lights.Location = New System.Drawing.Point(520, 488)
        Me.tbSideBars_Spacing_Lights.Name = "tbSideBars_Spacing_Lights"
        Me.tbSideBars_Spacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbSideBars_Spacing_Lights.TabIndex = 203
        '
        'lblSideBars_Spacing_Lights
        '
        Me.lblSideBars_Spacing_Lights.AutoSize = True
        Me.lblSideBars_Spacing_Lights.Location = New System.Drawing.Point(442, 493)
        Me.lblSideBars_Spacing_Lights.Name = "lblSideBars_Spacing_Lights"
        Me.lblSideBars_Spacing_Lights.Size = New System.Drawing.Size(72, 13)
        Me.lblSideBars_Spacing_Lights.TabIndex = 202
        Me.lblSideBars_Spacing_Lights.Text = "Light Spacing"
        '
        'lblCross_Qty_Towers
        '
        Me.lblCross_Qty_Towers.AutoSize = True
        Me.lblCross_Qty_Towers.Location = New System.Drawing.Point(395, 564)
        Me.lblCross_Qty_Towers.Name = "lblCross_Qty_Towers"
        Me.lblCross_Qty_Towers.Size = New System.Drawing.Size(42, 13)
        Me.lblCross_Qty_Towers.TabIndex = 204
        Me.lblCross_Qty_Towers.Text = "Towers"
        Me.lblCross_Qty_Towers.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCross_Spacing_Lights
        '
        Me.lblCross_Spacing_Lights.AutoSize = True
        Me.lblCross_Spacing_Lights.Location = New System.Drawing.Point(538, 564)
        Me.lblCross_Spacing_Lights.Name = "lblCross_Spacing_Lights"
        Me.lblCross_Spacing_Lights.Size = New System.Drawing.Size(72, 13)
        Me.lblCross_Spacing_Lights.TabIndex = 205
        Me.lblCross_Spacing_Lights.Text = "Light Spacing"
        '
        'tbCross300_Qty_Towers
        '
        Me.tbCross300_Qty_Towers.Location = New System.Drawing.Point(400, 628)
        Me.tbCross300_Qty_Towers.Name = "tbCross300_Qty_Towers"
        Me.tbCross300_Qty_Towers.Size = New System.Drawing.Size(25, 20)
        Me.tbCross300_Qty_Towers.TabIndex = 210
        '
        'tbCross450_Qty_Towers
        '
        Me.tbCross450_Qty_Towers.Location = New System.Drawing.Point(400, 654)
        Me.tbCross450_Qty_Towers.Name = "tbCross450_Qty_Towers"
        Me.tbCross450_Qty_Towers.Size = New System.Drawing.Size(25, 20)
        Me.tbCross450_Qty_Towers.TabIndex = 209
        '
        'tbCross600_Qty_Towers
        '
        Me.tbCross600_Qty_Towers.Location = New System.Drawing.Point(400, 678)
        Me.tbCross600_Qty_Towers.Name = "tbCross600_Qty_Towers"
        Me.tbCross600_Qty_Towers.Size = New System.Drawing.Size(25, 20)
        Me.tbCross600_Qty_Towers.TabIndex = 208
        '
        'tbCross750_Qty_Towers
        '
        Me.tbCross750_Qty_Towers.Location = New System.Drawing.Point(400, 707)
        Me.tbCross750_Qty_Towers.Name = "tbCross750_Qty_Towers"
        Me.tbCross750_Qty_Towers.Size = New System.Drawing.Size(25, 20)
        Me.tbCross750_Qty_Towers.TabIndex = 207
        '
        'tbCross150_Qty_Towers
        '
        Me.tbCross150_Qty_Towers.Location = New System.Drawing.Point(400, 598)
        Me.tbCross150_Qty_Towers.Name = "tbCross150_Qty_Towers"
        Me.tbCross150_Qty_Towers.Size = New System.Drawing.Size(25, 20)
        Me.tbCross150_Qty_Towers.TabIndex = 206
        '
        'chkCrossBars
        '
        Me.chkCrossBars.AutoSize = True
        Me.chkCrossBars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCrossBars.Location = New System.Drawing.Point(380, 531)
        Me.chkCrossBars.Name = "chkCrossBars"
        Me.chkCrossBars.Size = New System.Drawing.Size(141, 17)
        Me.chkCrossBars.TabIndex = 211
        Me.chkCrossBars.Text = "Cross/Decision Bars"
        Me.chkCrossBars.UseVisualStyleBackColor = True
        '
        'gbEnd
        '
        Me.gbEnd.Controls.Add(Me.rbEnd_Sec)
        Me.gbEnd.Controls.Add(Me.rbEnd_Pri)
        Me.gbEnd.Location = New System.Drawing.Point(63, 6)
        Me.gbEnd.Name = "gbEnd"
        Me.gbEnd.Size = New System.Drawing.Size(154, 39)
        Me.gbEnd.TabIndex = 212
        Me.gbEnd.TabStop = False
        '
        'rbEnd_Sec
        '
        Me.rbEnd_Sec.AutoSize = True
        Me.rbEnd_Sec.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbEnd_Sec.Location = New System.Drawing.Point(71, 16)
        Me.rbEnd_Sec.Name = "rbEnd_Sec"
        Me.rbEnd_Sec.Size = New System.Drawing.Size(76, 17)
        Me.rbEnd_Sec.TabIndex = 1
        Me.rbEnd_Sec.Text = "Secondary"
        Me.rbEnd_Sec.UseVisualStyleBackColor = True
        '
        'rbEnd_Pri
        '
        Me.rbEnd_Pri.AutoSize = True
        Me.rbEnd_Pri.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbEnd_Pri.Location = New System.Drawing.Point(6, 16)
        Me.rbEnd_Pri.Name = "rbEnd_Pri"
        Me.rbEnd_Pri.Size = New System.Drawing.Size(59, 17)
        Me.rbEnd_Pri.TabIndex = 0
        Me.rbEnd_Pri.Text = "Primary"
        Me.rbEnd_Pri.UseVisualStyleBackColor = True
        '
        'cbComplexity
        '
        Me.cbComplexity.FormattingEnabled = True
        Me.cbComplexity.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity.Location = New System.Drawing.Point(635, 51)
        Me.cbComplexity.Name = "cbComplexity"
        Me.cbComplexity.Size = New System.Drawing.Size(126, 21)
        Me.cbComplexity.TabIndex = 214
        Me.cbComplexity.Text = "NORMAL"
        '
        'lblComplexity
        '
        Me.lblComplexity.AutoSize = True
        Me.lblComplexity.Location = New System.Drawing.Point(572, 54)
        Me.lblComplexity.Name = "lblComplexity"
        Me.lblComplexity.Size = New System.Drawing.Size(57, 13)
        Me.lblComplexity.TabIndex = 213
        Me.lblComplexity.Text = "Complexity"
        '
        'tbTDZone_Length
        '
        Me.tbTDZone_Length.Location = New System.Drawing.Point(63, 87)
        Me.tbTDZone_Length.Name = "tbTDZone_Length"
        Me.tbTDZone_Length.Size = New System.Drawing.Size(30, 20)
        Me.tbTDZone_Length.TabIndex = 216
        '
        'lblTDZone_Length
        '
        Me.lblTDZone_Length.AutoSize = True
        Me.lblTDZone_Length.Location = New System.Drawing.Point(6, 91)
        Me.lblTDZone_Length.Name = "lblTDZone_Length"
        Me.lblTDZone_Length.Size = New System.Drawing.Size(40, 13)
        Me.lblTDZone_Length.TabIndex = 215
        Me.lblTDZone_Length.Text = "Length"
        '
        'tbCross150_Offset_fromEnd
        '
        Me.tbCross150_Offset_fromEnd.Location = New System.Drawing.Point(148, 598)
        Me.tbCross150_Offset_fromEnd.Name = "tbCross150_Offset_fromEnd"
        Me.tbCross150_Offset_fromEnd.Size = New System.Drawing.Size(52, 20)
        Me.tbCross150_Offset_fromEnd.TabIndex = 221
        '
        'tbCross300_Offset_fromEnd
        '
        Me.tbCross300_Offset_fromEnd.Location = New System.Drawing.Point(148, 628)
        Me.tbCross300_Offset_fromEnd.Name = "tbCross300_Offset_fromEnd"
        Me.tbCross300_Offset_fromEnd.Size = New System.Drawing.Size(52, 20)
        Me.tbCross300_Offset_fromEnd.TabIndex = 220
        '
        'tbCross450_Offset_fromEnd
        '
        Me.tbCross450_Offset_fromEnd.Location = New System.Drawing.Point(148, 654)
        Me.tbCross450_Offset_fromEnd.Name = "tbCross450_Offset_fromEnd"
        Me.tbCross450_Offset_fromEnd.Size = New System.Drawing.Size(52, 20)
        Me.tbCross450_Offset_fromEnd.TabIndex = 219
        '
        'tbCross600_Offset_fromEnd
        '
        Me.tbCross600_Offset_fromEnd.Location = New System.Drawing.Point(148, 680)
        Me.tbCross600_Offset_fromEnd.Name = "tbCross600_Offset_fromEnd"
        Me.tbCross600_Offset_fromEnd.Size = New System.Drawing.Size(52, 20)
        Me.tbCross600_Offset_fromEnd.TabIndex = 218
        '
        'tbCross750_Offset_fromEnd
        '
        Me.tbCross750_Offset_fromEnd.Location = New System.Drawing.Point(148, 707)
        Me.tbCross750_Offset_fromEnd.Name = "tbCross750_Offset_fromEnd"
        Me.tbCross750_Offset_fromEnd.Size = New System.Drawing.Size(52, 20)
        Me.tbCross750_Offset_fromEnd.TabIndex = 217
        '
        'lblCross_Offset_fromEnd
        '
        Me.lblCross_Offset_fromEnd.AutoSize = True
        Me.lblCross_Offset_fromEnd.Location = New System.Drawing.Point(158, 564)
        Me.lblCross_Offset_fromEnd.Name = "lblCross_Offset_fromEnd"
        Me.lblCross_Offset_fromEnd.Size = New System.Drawing.Size(28, 13)
        Me.lblCross_Offset_fromEnd.TabIndex = 222
        Me.lblCross_Offset_fromEnd.Text = "Dist."
        '
        'chkNoSurface
        '
        Me.chkNoSurface.AutoSize = True
        Me.chkNoSurface.Location = New System.Drawing.Point(780, 171)
        Me.chkNoSurface.Name = "chkNoSurface"
        Me.chkNoSurface.Size = New System.Drawing.Size(134, 17)
        Me.chkNoSurface.TabIndex = 223
        Me.chkNoSurface.Text = "3D Models on Runway"
        Me.chkNoSurface.UseVisualStyleBackColor = True
        '
        'PlaceAppLights
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(962, 857)
        Me.Controls.Add(Me.chkNoSurface)
        Me.Controls.Add(Me.lblCross_Offset_fromEnd)
        Me.Controls.Add(Me.tbCross150_Offset_fromEnd)
        Me.Controls.Add(Me.tbCross300_Offset_fromEnd)
        Me.Controls.Add(Me.tbCross450_Offset_fromEnd)
        Me.Controls.Add(Me.tbCross600_Offset_fromEnd)
        Me.Controls.Add(Me.tbCross750_Offset_fromEnd)
        Me.Controls.Add(Me.tbTDZone_Length)
        Me.Controls.Add(Me.lblTDZone_Length)
        Me.Controls.Add(Me.cbComplexity)
        Me.Controls.Add(Me.lblComplexity)
        Me.Controls.Add(Me.gbEnd)
        Me.Controls.Add(Me.chkCrossBars)
        Me.Controls.Add(Me.tbCross300_Qty_Towers)
        Me.Controls.Add(Me.tbCross450_Qty_Towers)
        Me.Controls.Add(Me.tbCross600_Qty_Towers)
        Me.Controls.Add(Me.tbCross750_Qty_Towers)
        Me.Controls.Add(Me.tbCross150_Qty_Towers)
        Me.Controls.Add(Me.lblCross_Spacing_Lights)
        Me.Controls.Add(Me.lblCross_Qty_Towers)
        Me.Controls.Add(Me.tbSideBars_Spacing_Lights)
        Me.Controls.Add(Me.lblSideBars_Spacing_Lights)
        Me.Controls.Add(Me.tbCtrLine_600_900_Spacing_Lights)
        Me.Controls.Add(Me.tbCtrLine_300_600_Spacing_Lights)
        Me.Controls.Add(Me.tbCtrLine_0_300_Spacing_Lights)
        Me.Controls.Add(Me.tbCtrLine_Spacing_Lights)
        Me.Controls.Add(Me.lblCtrLine_Spacing_Lights)
        Me.Controls.Add(Me.tbTDZone_Spacing_Lights)
        Me.Controls.Add(Me.lblTDZone_Spacing_Lights)
        Me.Controls.Add(Me.lblStrobes_ModelName_REIL)
        Me.Controls.Add(Me.cbStrobes_ModelName_REIL)
        Me.Controls.Add(Me.tbStrobes_Offset_FromEdge_REIL)
        Me.Controls.Add(Me.lblStrobes_Offset_FromEdge_REIL)
        Me.Controls.Add(Me.tbStrobes_Offset_FromEnd_REIL)
        Me.Controls.Add(Me.lblStrobes_Offset_FromEnd_REIL)
        Me.Controls.Add(Me.tbStrobes_Spacing_Towers)
        Me.Controls.Add(Me.lblStrobes_Spacing_Towers)
        Me.Controls.Add(Me.chkCtrLine)
        Me.Controls.Add(Me.chkTerm_WingBar)
        Me.Controls.Add(Me.gbTerm)
        Me.Controls.Add(Me.lblTDZone_ModelName)
        Me.Controls.Add(Me.cbTDZone_ModelName)
        Me.Controls.Add(Me.tbCtrLine_600_900_Qty_Lights)
        Me.Controls.Add(Me.cbCtrLine_600_900_ModelName)
        Me.Controls.Add(Me.lblCtrLine_600_900)
        Me.Controls.Add(Me.tbCtrLine_300_600_Qty_Lights)
        Me.Controls.Add(Me.cbCtrLine_300_600_ModelName)
        Me.Controls.Add(Me.lblCtrLine_300_600)
        Me.Controls.Add(Me.chkAlternate)
        Me.Controls.Add(Me.tbCtrLine_0_300_Qty_Lights)
        Me.Controls.Add(Me.cbCtrLine_0_300_ModelName)
        Me.Controls.Add(Me.lblCtrLine_0_300)
        Me.Controls.Add(Me.tbStrobes_Qty_Towers)
        Me.Controls.Add(Me.tbSideBars_Qty_Lights)
        Me.Controls.Add(Me.lblSideBars_Qty_Lights)
        Me.Controls.Add(Me.tbCtrline_Qty_Lights)
        Me.Controls.Add(Me.lblCtrLine_Qty_Lights)
        Me.Controls.Add(Me.tbTDZone_Qty_Lights)
        Me.Controls.Add(Me.lblTDZone_Qty_Lights)
        Me.Controls.Add(Me.tbCross150_Offset_FromCL)
        Me.Controls.Add(Me.tbCross300_Offset_FromCL)
        Me.Controls.Add(Me.tbCross450_Offset_FromCL)
        Me.Controls.Add(Me.tbCross600_Offset_FromCL)
        Me.Controls.Add(Me.tbCross750_Offset_FromCL)
        Me.Controls.Add(Me.lblCross_Offset_FromCL)
        Me.Controls.Add(Me.tbThreshold_Offset_FromEnd)
        Me.Controls.Add(Me.lblThreshold_Offset_FromEnd)
        Me.Controls.Add(Me.tbCtrLine_Spacing_Towers)
        Me.Controls.Add(Me.lblCtrLine_Spacing_Towers)
        Me.Controls.Add(Me.tbTDZone_Spacing_Towers)
        Me.Controls.Add(Me.lblTDZone_Spacing_Towers)
        Me.Controls.Add(Me.chkTDZone)
        Me.Controls.Add(Me.tbTDZone_Offset_FromCL)
        Me.Controls.Add(Me.lblTDZone_Offset_FromCL)
        Me.Controls.Add(Me.chkThreshold)
        Me.Controls.Add(Me.chkStrobes_REIL)
        Me.Controls.Add(Me.lblStrobes_ModelName)
        Me.Controls.Add(Me.cbStrobes_ModelName)
        Me.Controls.Add(Me.chkThreshold_Cntr)
        Me.Controls.Add(Me.tbThreshold_Extension)
        Me.Controls.Add(Me.lblThreshold_Extension)
        Me.Controls.Add(Me.lblThreshold_ModelName)
        Me.Controls.Add(Me.cbThreshold_ModelName)
        Me.Controls.Add(Me.tbThreshold_Spacing_Lights)
        Me.Controls.Add(Me.lblThreshold_Spacing_Lights)
        Me.Controls.Add(Me.gbSideBars_Length)
        Me.Controls.Add(Me.lblSideBars_ModelName)
        Me.Controls.Add(Me.cbSideBars_ModelName)
        Me.Controls.Add(Me.tbSideBars_Offset_FromCL)
        Me.Controls.Add(Me.lblSideBars_Offset_FromCL)
        Me.Controls.Add(Me.tbCross150_Spacing_Lights)
        Me.Controls.Add(Me.tbCross300_Spacing_Lights)
        Me.Controls.Add(Me.tbCross450_Spacing_Lights)
        Me.Controls.Add(Me.tbCross600_Spacing_Lights)
        Me.Controls.Add(Me.tbCross750_Spacing_Lights)
        Me.Controls.Add(Me.lblCross_Qty_Lights)
        Me.Controls.Add(Me.lblCross_Width)
        Me.Controls.Add(Me.tbCross300_Qty_Lights)
        Me.Controls.Add(Me.tbCross450_Qty_Lights)
        Me.Controls.Add(Me.tbCross600_Qty_Lights)
        Me.Controls.Add(Me.tbCross750_Qty_Lights)
        Me.Controls.Add(Me.tbCross150_Qty_Lights)
        Me.Controls.Add(Me.chkCross300)
        Me.Controls.Add(Me.chkCross450)
        Me.Controls.Add(Me.chkCross600)
        Me.Controls.Add(Me.chkCross750)
        Me.Controls.Add(Me.chkCross150)
        Me.Controls.Add(Me.cbCross450_ModelName)
        Me.Controls.Add(Me.tbCross450_Width)
        Me.Controls.Add(Me.cbCross600_ModelName)
        Me.Controls.Add(Me.tbCross600_Width)
        Me.Controls.Add(Me.cbCross750_ModelName)
        Me.Controls.Add(Me.tbCross750_Width)
        Me.Controls.Add(Me.cbCross300_ModelName)
        Me.Controls.Add(Me.tbCross300_Width)
        Me.Controls.Add(Me.lblCross_ModelName)
        Me.Controls.Add(Me.cbCross150_ModelName)
        Me.Controls.Add(Me.tbCross150_Width)
        Me.Controls.Add(Me.lblCtrLine_ModelName)
        Me.Controls.Add(Me.cbCtrLine_ModelName)
        Me.Controls.Add(Me.chkTermBars)
        Me.Controls.Add(Me.chkStrobes)
        Me.Controls.Add(Me.tbStrobes_Offset_FromEnd)
        Me.Controls.Add(Me.lblStrobes_Offset_FromEnd)
        Me.Controls.Add(Me.gbIntensity)
        Me.Controls.Add(Me.lblIntensity)
        Me.Controls.Add(Me.lblConfig)
        Me.Controls.Add(Me.lblStrobes_Qty_Towers)
        Me.Controls.Add(Me.udStrobes_Seed)
        Me.Controls.Add(Me.lblStrobes_Seed)
        Me.Controls.Add(Me.tbCtrLine_Length)
        Me.Controls.Add(Me.lblCtrLine_Length)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lblEnd)
        Me.Controls.Add(Me.cbConfig)
        Me.Name = "PlaceAppLights"
        Me.Text = "Place Approach Lights"
        CType(Me.udStrobes_Seed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbIntensity.ResumeLayout(False)
        Me.gbIntensity.PerformLayout()
        Me.gbSideBars_Length.ResumeLayout(False)
        Me.gbSideBars_Length.PerformLayout()
        Me.gbTerm.ResumeLayout(False)
        Me.gbTerm.PerformLayout()
        Me.gbEnd.ResumeLayout(False)
        Me.gbEnd.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
