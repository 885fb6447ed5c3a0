Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TwyLighting
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblComplexity_Twy = New System.Windows.Forms.Label()
        Me.tbTwy_Spacing_Edge_Ft = New System.Windows.Forms.TextBox()
        Me.cbBaseModel_CL = New System.Windows.Forms.ComboBox()
        Me.cbColorCL_F = New System.Windows.Forms.ComboBox()
        Me.cbColor_Edge = New System.Windows.Forms.ComboBox()
        Me.lblColor_Twy = New System.Windows.Forms.Label()
        Me.cbColorCL_B = New System.Windows.Forms.ComboBox()
        Me.lblColorCL_B = New System.Windows.Forms.Label()
        Me.lblTwy_Spacing = New System.Windows.Forms.Label()
        Me.tbTwy_Spacing_CL_Ft = New System.Windows.Forms.TextBox()
        Me.tbtwy_Offset_CL_Ft = New System.Windows.Forms.TextBox()
        Me.lblTwy_Offset = New System.Windows.Forms.Label()
        Me.tbtwy_Offset_Edge_Ft = New System.Windows.Forms.TextBox()
        Me.lblIntensity_Twy = New System.Windows.Forms.Label()
        Me.lblColorCL_F = New System.Windows.Forms.Label()
        Me.gbIntensity_Twy = New System.Windows.Forms.GroupBox()
        Me.rbIntensity_Twy_Hi = New System.Windows.Forms.RadioButton()
        Me.rbIntensity_Twy_Med = New System.Windows.Forms.RadioButton()
        Me.rbIntensity_Twy_Lo = New System.Windows.Forms.RadioButton()
        Me.lblTurn = New System.Windows.Forms.Label()
        Me.tbTurn = New System.Windows.Forms.TextBox()
        Me.lblInterval = New System.Windows.Forms.Label()
        Me.tbInterval = New System.Windows.Forms.TextBox()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.cbBaseModel_Edge = New System.Windows.Forms.ComboBox()
        Me.lblBaseModel_Twy = New System.Windows.Forms.Label()
        Me.lblEdge = New System.Windows.Forms.Label()
        Me.lblCL = New System.Windows.Forms.Label()
        Me.lblTurn_Deg = New System.Windows.Forms.Label()
        Me.lblInterval_Deg = New System.Windows.Forms.Label()
        Me.cbComplexity_Twy = New System.Windows.Forms.ComboBox()
        Me.lblOffset_CL = New System.Windows.Forms.Label()
        Me.lblRunways = New System.Windows.Forms.Label()
        Me.lblTaxiways = New System.Windows.Forms.Label()
        Me.lblRwy_Spacing = New System.Windows.Forms.Label()
        Me.lblRwy_Offset = New System.Windows.Forms.Label()
        Me.tbRwy_Spacing_Ft = New System.Windows.Forms.TextBox()
        Me.tbRwy_Offset_Ft = New System.Windows.Forms.TextBox()
        Me.cbComplexity_Rwy = New System.Windows.Forms.ComboBox()
        Me.lblComplexity_Rwy = New System.Windows.Forms.Label()
        Me.tbTwy_Spacing_Min_CL_Ft = New System.Windows.Forms.TextBox()
        Me.lblTwy_Spacing_Min = New System.Windows.Forms.Label()
        Me.tbTwy_Spacing_Min_Edge_Ft = New System.Windows.Forms.TextBox()
        Me.tbRwy_Offset_M = New System.Windows.Forms.TextBox()
        Me.tbRwy_Spacing_M = New System.Windows.Forms.TextBox()
        Me.lblRwy_Ft = New System.Windows.Forms.Label()
        Me.lblRwy_M = New System.Windows.Forms.Label()
        Me.lblTwy_Edge_M = New System.Windows.Forms.Label()
        Me.lblTwy_Edge_Ft = New System.Windows.Forms.Label()
        Me.lblTwy_CL_M = New System.Windows.Forms.Label()
        Me.lblTwy_CL_Ft = New System.Windows.Forms.Label()
        Me.tbTwy_Spacing_Min_Edge_M = New System.Windows.Forms.TextBox()
        Me.tbtwy_Offset_Edge_M = New System.Windows.Forms.TextBox()
        Me.tbTwy_Spacing_Edge_M = New System.Windows.Forms.TextBox()
        Me.tbTwy_Spacing_Min_CL_M = New System.Windows.Forms.TextBox()
        Me.tbtwy_Offset_CL_M = New System.Windows.Forms.TextBox()
        Me.tbTwy_Spacing_CL_M = New System.Windows.Forms.TextBox()
        Me.gbIntensity_Twy.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblComplexity_Twy
        '
        Me.lblComplexity_Twy.AutoSize = True
        Me.lblComplexity_Twy.Location = New System.Drawing.Point(108, 539)
        Me.lblComplexity_Twy.Name = "lblComplexity_Twy"
        Me.lblComplexity_Twy.Size = New System.Drawing.Size(57, 13)
        Me.lblComplexity_Twy.TabIndex = 0
        Me.lblComplexity_Twy.Text = "Complexity"
        '
        'tbTwy_Spacing_Edge_Ft
        '
        Me.tbTwy_Spacing_Edge_Ft.Location = New System.Drawing.Point(179, 395)
        Me.tbTwy_Spacing_Edge_Ft.Name = "tbTwy_Spacing_Edge_Ft"
        Me.tbTwy_Spacing_Edge_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_Edge_Ft.TabIndex = 1
        '
        'cbBaseModel_CL
        '
        Me.cbBaseModel_CL.FormattingEnabled = True
        Me.cbBaseModel_CL.Location = New System.Drawing.Point(322, 288)
        Me.cbBaseModel_CL.Name = "cbBaseModel_CL"
        Me.cbBaseModel_CL.Size = New System.Drawing.Size(66, 21)
        Me.cbBaseModel_CL.TabIndex = 4
        '
        'cbColorCL_F
        '
        Me.cbColorCL_F.FormattingEnabled = True
        Me.cbColorCL_F.Location = New System.Drawing.Point(322, 326)
        Me.cbColorCL_F.Name = "cbColorCL_F"
        Me.cbColorCL_F.Size = New System.Drawing.Size(66, 21)
        Me.cbColorCL_F.TabIndex = 8
        '
        'cbColor_Edge
        '
        Me.cbColor_Edge.FormattingEnabled = True
        Me.cbColor_Edge.Location = New System.Drawing.Point(178, 331)
        Me.cbColor_Edge.Name = "cbColor_Edge"
        Me.cbColor_Edge.Size = New System.Drawing.Size(66, 21)
        Me.cbColor_Edge.TabIndex = 6
        '
        'lblColor_Twy
        '
        Me.lblColor_Twy.AutoSize = True
        Me.lblColor_Twy.Location = New System.Drawing.Point(97, 334)
        Me.lblColor_Twy.Name = "lblColor_Twy"
        Me.lblColor_Twy.Size = New System.Drawing.Size(31, 13)
        Me.lblColor_Twy.TabIndex = 5
        Me.lblColor_Twy.Text = "Color"
        '
        'cbColorCL_B
        '
        Me.cbColorCL_B.FormattingEnabled = True
        Me.cbColorCL_B.Location = New System.Drawing.Point(444, 252)
        Me.cbColorCL_B.Name = "cbColorCL_B"
        Me.cbColorCL_B.Size = New System.Drawing.Size(66, 21)
        Me.cbColorCL_B.TabIndex = 10
        '
        'lblColorCL_B
        '
        Me.lblColorCL_B.AutoSize = True
        Me.lblColorCL_B.Location = New System.Drawing.Point(402, 329)
        Me.lblColorCL_B.Name = "lblColorCL_B"
        Me.lblColorCL_B.Size = New System.Drawing.Size(32, 13)
        Me.lblColorCL_B.TabIndex = 9
        Me.lblColorCL_B.Text = "Back"
        '
        'lblTwy_Spacing
        '
        Me.lblTwy_Spacing.AutoSize = True
        Me.lblTwy_Spacing.Location = New System.Drawing.Point(98, 395)
        Me.lblTwy_Spacing.Name = "lblTwy_Spacing"
        Me.lblTwy_Spacing.Size = New System.Drawing.Size(46, 13)
        Me.lblTwy_Spacing.TabIndex = 11
        Me.lblTwy_Spacing.Text = "Spacing"
        '
        'tbTwy_Spacing_CL_Ft
        '
        Me.tbTwy_Spacing_CL_Ft.Location = New System.Drawing.Point(331, 388)
        Me.tbTwy_Spacing_CL_Ft.Name = "tbTwy_Spacing_CL_Ft"
        Me.tbTwy_Spacing_CL_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_CL_Ft.TabIndex = 12
        '
        'tbtwy_Offset_CL_Ft
        '
        Me.tbtwy_Offset_CL_Ft.Location = New System.Drawing.Point(331, 450)
        Me.tbtwy_Offset_CL_Ft.Name = "tbtwy_Offset_CL_Ft"
        Me.tbtwy_Offset_CL_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbtwy_Offset_CL_Ft.TabIndex = 16
        '
        'lblTwy_Offset
        '
        Me.lblTwy_Offset.AutoSize = True
        Me.lblTwy_Offset.Location = New System.Drawing.Point(98, 457)
        Me.lblTwy_Offset.Name = "lblTwy_Offset"
        Me.lblTwy_Offset.Size = New System.Drawing.Size(35, 13)
        Me.lblTwy_Offset.TabIndex = 15
        Me.lblTwy_Offset.Text = "Offset"
        '
        'tbtwy_Offset_Edge_Ft
        '
        Me.tbtwy_Offset_Edge_Ft.Location = New System.Drawing.Point(179, 450)
        Me.tbtwy_Offset_Edge_Ft.Name = "tbtwy_Offset_Edge_Ft"
        Me.tbtwy_Offset_Edge_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbtwy_Offset_Edge_Ft.TabIndex = 14
        '
        'lblIntensity_Twy
        '
        Me.lblIntensity_Twy.AutoSize = True
        Me.lblIntensity_Twy.Location = New System.Drawing.Point(98, 495)
        Me.lblIntensity_Twy.Name = "lblIntensity_Twy"
        Me.lblIntensity_Twy.Size = New System.Drawing.Size(46, 13)
        Me.lblIntensity_Twy.TabIndex = 18
        Me.lblIntensity_Twy.Text = "Intensity"
        '
        'lblColorCL_F
        '
        Me.lblColorCL_F.AutoSize = True
        Me.lblColorCL_F.Location = New System.Drawing.Point(285, 329)
        Me.lblColorCL_F.Name = "lblColorCL_F"
        Me.lblColorCL_F.Size = New System.Drawing.Size(31, 13)
        Me.lblColorCL_F.TabIndex = 7
        Me.lblColorCL_F.Text = "Front"
        '
        'gbIntensity_Twy
        '
        Me.gbIntensity_Twy.Controls.Add(Me.rbIntensity_Twy_Hi)
        Me.gbIntensity_Twy.Controls.Add(Me.rbIntensity_Twy_Med)
        Me.gbIntensity_Twy.Controls.Add(Me.rbIntensity_Twy_Lo)
        Me.gbIntensity_Twy.Location = New System.Drawing.Point(153, 479)
        Me.gbIntensity_Twy.Name = "gbIntensity_Twy"
        Me.gbIntensity_Twy.Size = New System.Drawing.Size(217, 51)
        Me.gbIntensity_Twy.TabIndex = 20
        Me.gbIntensity_Twy.TabStop = False
        '
        'rbIntensity_Twy_Hi
        '
        Me.rbIntensity_Twy_Hi.AutoSize = True
        Me.rbIntensity_Twy_Hi.Location = New System.Drawing.Point(161, 19)
        Me.rbIntensity_Twy_Hi.Name = "rbIntensity_Twy_Hi"
        Me.rbIntensity_Twy_Hi.Size = New System.Drawing.Size(47, 17)
        Me.rbIntensity_Twy_Hi.TabIndex = 2
        Me.rbIntensity_Twy_Hi.TabStop = True
        Me.rbIntensity_Twy_Hi.Text = "High"
        Me.rbIntensity_Twy_Hi.UseVisualStyleBackColor = True
        '
        'rbIntensity_Twy_Med
        '
        Me.rbIntensity_Twy_Med.AutoSize = True
        Me.rbIntensity_Twy_Med.Location = New System.Drawing.Point(91, 19)
        Me.rbIntensity_Twy_Med.Name = "rbIntensity_Twy_Med"
        Me.rbIntensity_Twy_Med.Size = New System.Drawing.Size(62, 17)
        Me.rbIntensity_Twy_Med.TabIndex = 1
        Me.rbIntensity_Twy_Med.TabStop = True
        Me.rbIntensity_Twy_Med.Text = "Medium"
        Me.rbIntensity_Twy_Med.UseVisualStyleBackColor = True
        '
        'rbIntensity_Twy_Lo
        '
        Me.rbIntensity_Twy_Lo.AutoSize = True
        Me.rbIntensity_Twy_Lo.Location = New System.Drawing.Point(26, 19)
        Me.rbIntensity_Twy_Lo.Name = "rbIntensity_Twy_Lo"
        Me.rbIntensity_Twy_Lo.Size = New System.Drawing.Size(45, 17)
        Me.rbIntensity_Twy_Lo.TabIndex = 0
        Me.rbIntensity_Twy_Lo.TabStop = True
        Me.rbIntensity_Twy_Lo.Text = "Low"
        Me.rbIntensity_Twy_Lo.UseVisualStyleBackColor = True
        '
        'lblTurn
        '
        Me.lblTurn.AutoSize = True
        Me.lblTurn.Location = New System.Drawing.Point(108, 586)
        Me.lblTurn.Name = "lblTurn"
        Me.lblTurn.Size = New System.Drawing.Size(44, 13)
        Me.lblTurn.TabIndex = 22
        Me.lblTurn.Text = "Turn >="
        '
        'tbTurn
        '
        Me.tbTurn.Location = New System.Drawing.Point(191, 579)
        Me.tbTurn.Name = "tbTurn"
        Me.tbTurn.Size = New System.Drawing.Size(40, 20)
        Me.tbTurn.TabIndex = 21
        '
        'lblInterval
        '
        Me.lblInterval.AutoSize = True
        Me.lblInterval.Location = New System.Drawing.Point(108, 627)
        Me.lblInterval.Name = "lblInterval"
        Me.lblInterval.Size = New System.Drawing.Size(95, 13)
        Me.lblInterval.TabIndex = 24
        Me.lblInterval.Text = "Corner Spacing <="
        '
        'tbInterval
        '
        Me.tbInterval.Location = New System.Drawing.Point(221, 624)
        Me.tbInterval.Name = "tbInterval"
        Me.tbInterval.Size = New System.Drawing.Size(40, 20)
        Me.tbInterval.TabIndex = 23
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(286, 651)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(102, 35)
        Me.btnGo.TabIndex = 25
        Me.btnGo.Text = "Save"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'cbBaseModel_Edge
        '
        Me.cbBaseModel_Edge.FormattingEnabled = True
        Me.cbBaseModel_Edge.Location = New System.Drawing.Point(211, 288)
        Me.cbBaseModel_Edge.Name = "cbBaseModel_Edge"
        Me.cbBaseModel_Edge.Size = New System.Drawing.Size(66, 21)
        Me.cbBaseModel_Edge.TabIndex = 27
        '
        'lblBaseModel_Twy
        '
        Me.lblBaseModel_Twy.AutoSize = True
        Me.lblBaseModel_Twy.Location = New System.Drawing.Point(107, 291)
        Me.lblBaseModel_Twy.Name = "lblBaseModel_Twy"
        Me.lblBaseModel_Twy.Size = New System.Drawing.Size(63, 13)
        Me.lblBaseModel_Twy.TabIndex = 26
        Me.lblBaseModel_Twy.Text = "Base Model"
        '
        'lblEdge
        '
        Me.lblEdge.AutoSize = True
        Me.lblEdge.Location = New System.Drawing.Point(212, 261)
        Me.lblEdge.Name = "lblEdge"
        Me.lblEdge.Size = New System.Drawing.Size(32, 13)
        Me.lblEdge.TabIndex = 28
        Me.lblEdge.Text = "Edge"
        '
        'lblCL
        '
        Me.lblCL.AutoSize = True
        Me.lblCL.Location = New System.Drawing.Point(335, 261)
        Me.lblCL.Name = "lblCL"
        Me.lblCL.Size = New System.Drawing.Size(54, 13)
        Me.lblCL.TabIndex = 29
        Me.lblCL.Text = "Centerline"
        '
        'lblTurn_Deg
        '
        Me.lblTurn_Deg.AutoSize = True
        Me.lblTurn_Deg.Location = New System.Drawing.Point(311, 586)
        Me.lblTurn_Deg.Name = "lblTurn_Deg"
        Me.lblTurn_Deg.Size = New System.Drawing.Size(28, 13)
        Me.lblTurn_Deg.TabIndex = 30
        Me.lblTurn_Deg.Text = "deg."
        '
        'lblInterval_Deg
        '
        Me.lblInterval_Deg.AutoSize = True
        Me.lblInterval_Deg.Location = New System.Drawing.Point(311, 620)
        Me.lblInterval_Deg.Name = "lblInterval_Deg"
        Me.lblInterval_Deg.Size = New System.Drawing.Size(28, 13)
        Me.lblInterval_Deg.TabIndex = 31
        Me.lblInterval_Deg.Text = "deg."
        '
        'cbComplexity_Twy
        '
        Me.cbComplexity_Twy.FormattingEnabled = True
        Me.cbComplexity_Twy.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity_Twy.Location = New System.Drawing.Point(179, 539)
        Me.cbComplexity_Twy.Name = "cbComplexity_Twy"
        Me.cbComplexity_Twy.Size = New System.Drawing.Size(126, 21)
        Me.cbComplexity_Twy.TabIndex = 127
        Me.cbComplexity_Twy.Text = "NORMAL"
        '
        'lblOffset_CL
        '
        Me.lblOffset_CL.AutoSize = True
        Me.lblOffset_CL.Location = New System.Drawing.Point(427, 305)
        Me.lblOffset_CL.Name = "lblOffset_CL"
        Me.lblOffset_CL.Size = New System.Drawing.Size(58, 13)
        Me.lblOffset_CL.TabIndex = 128
        Me.lblOffset_CL.Text = "(-)ve = Left"
        '
        'lblRunways
        '
        Me.lblRunways.AutoSize = True
        Me.lblRunways.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunways.Location = New System.Drawing.Point(215, 34)
        Me.lblRunways.Name = "lblRunways"
        Me.lblRunways.Size = New System.Drawing.Size(168, 13)
        Me.lblRunways.TabIndex = 129
        Me.lblRunways.Text = "* * * * *  RUNWAYS  * * * * *"
        '
        'lblTaxiways
        '
        Me.lblTaxiways.AutoSize = True
        Me.lblTaxiways.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaxiways.Location = New System.Drawing.Point(191, 248)
        Me.lblTaxiways.Name = "lblTaxiways"
        Me.lblTaxiways.Size = New System.Drawing.Size(169, 13)
        Me.lblTaxiways.TabIndex = 130
        Me.lblTaxiways.Text = "* * * * *  TAXIWAYS  * * * * *"
        '
        'lblRwy_Spacing
        '
        Me.lblRwy_Spacing.AutoSize = True
        Me.lblRwy_Spacing.Location = New System.Drawing.Point(109, 107)
        Me.lblRwy_Spacing.Name = "lblRwy_Spacing"
        Me.lblRwy_Spacing.Size = New System.Drawing.Size(46, 13)
        Me.lblRwy_Spacing.TabIndex = 131
        Me.lblRwy_Spacing.Text = "Spacing"
        '
        'lblRwy_Offset
        '
        Me.lblRwy_Offset.AutoSize = True
        Me.lblRwy_Offset.Location = New System.Drawing.Point(109, 129)
        Me.lblRwy_Offset.Name = "lblRwy_Offset"
        Me.lblRwy_Offset.Size = New System.Drawing.Size(86, 13)
        Me.lblRwy_Offset.TabIndex = 132
        Me.lblRwy_Offset.Text = "Offset from Edge"
        '
        'tbRwy_Spacing_Ft
        '
        Me.tbRwy_Spacing_Ft.Location = New System.Drawing.Point(222, 100)
        Me.tbRwy_Spacing_Ft.Name = "tbRwy_Spacing_Ft"
        Me.tbRwy_Spacing_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbRwy_Spacing_Ft.TabIndex = 133
        '
        'tbRwy_Offset_Ft
        '
        Me.tbRwy_Offset_Ft.Location = New System.Drawing.Point(222, 126)
        Me.tbRwy_Offset_Ft.Name = "tbRwy_Offset_Ft"
        Me.tbRwy_Offset_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbRwy_Offset_Ft.TabIndex = 134
        '
        'cbComplexity_Rwy
        '
        Me.cbComplexity_Rwy.FormattingEnabled = True
        Me.cbComplexity_Rwy.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity_Rwy.Location = New System.Drawing.Point(248, 212)
        Me.cbComplexity_Rwy.Name = "cbComplexity_Rwy"
        Me.cbComplexity_Rwy.Size = New System.Drawing.Size(126, 21)
        Me.cbComplexity_Rwy.TabIndex = 138
        Me.cbComplexity_Rwy.Text = "NORMAL"
        '
        'lblComplexity_Rwy
        '
        Me.lblComplexity_Rwy.AutoSize = True
        Me.lblComplexity_Rwy.Location = New System.Drawing.Point(177, 212)
        Me.lblComplexity_Rwy.Name = "lblComplexity_Rwy"
        Me.lblComplexity_Rwy.Size = New System.Drawing.Size(57, 13)
        Me.lblComplexity_Rwy.TabIndex = 135
        Me.lblComplexity_Rwy.Text = "Complexity"
        '
        'tbTwy_Spacing_Min_CL_Ft
        '
        Me.tbTwy_Spacing_Min_CL_Ft.Location = New System.Drawing.Point(333, 414)
        Me.tbTwy_Spacing_Min_CL_Ft.Name = "tbTwy_Spacing_Min_CL_Ft"
        Me.tbTwy_Spacing_Min_CL_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_Min_CL_Ft.TabIndex = 141
        '
        'lblTwy_Spacing_Min
        '
        Me.lblTwy_Spacing_Min.AutoSize = True
        Me.lblTwy_Spacing_Min.Location = New System.Drawing.Point(100, 421)
        Me.lblTwy_Spacing_Min.Name = "lblTwy_Spacing_Min"
        Me.lblTwy_Spacing_Min.Size = New System.Drawing.Size(69, 13)
        Me.lblTwy_Spacing_Min.TabIndex = 140
        Me.lblTwy_Spacing_Min.Text = "Min. Spacing"
        '
        'tbTwy_Spacing_Min_Edge_Ft
        '
        Me.tbTwy_Spacing_Min_Edge_Ft.Location = New System.Drawing.Point(181, 421)
        Me.tbTwy_Spacing_Min_Edge_Ft.Name = "tbTwy_Spacing_Min_Edge_Ft"
        Me.tbTwy_Spacing_Min_Edge_Ft.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_Min_Edge_Ft.TabIndex = 139
        '
        'tbRwy_Offset_M
        '
        Me.tbRwy_Offset_M.Location = New System.Drawing.Point(298, 126)
        Me.tbRwy_Offset_M.Name = "tbRwy_Offset_M"
        Me.tbRwy_Offset_M.Size = New System.Drawing.Size(50, 20)
        Me.tbRwy_Offset_M.TabIndex = 143
        '
        'tbRwy_Spacing_M
        '
        Me.tbRwy_Spacing_M.Location = New System.Drawing.Point(298, 100)
        Me.tbRwy_Spacing_M.Name = "tbRwy_Spacing_M"
        Me.tbRwy_Spacing_M.Size = New System.Drawing.Size(50, 20)
        Me.tbRwy_Spacing_M.TabIndex = 142
        '
        'lblRwy_Ft
        '
        Me.lblRwy_Ft.AutoSize = True
        Me.lblRwy_Ft.Location = New System.Drawing.Point(219, 68)
        Me.lblRwy_Ft.Name = "lblRwy_Ft"
        Me.lblRwy_Ft.Size = New System.Drawing.Size(19, 13)
        Me.lblRwy_Ft.TabIndex = 144
        Me.lblRwy_Ft.Text = "Ft."
        '
        'lblRwy_M
        '
        Me.lblRwy_M.AutoSize = True
        Me.lblRwy_M.Location = New System.Drawing.Point(293, 68)
        Me.lblRwy_M.Name = "lblRwy_M"
        Me.lblRwy_M.Size = New System.Drawing.Size(19, 13)
        Me.lblRwy_M.TabIndex = 145
        Me.lblRwy_M.Text = "M."
        '
        'lblTwy_Edge_M
        '
        Me.lblTwy_Edge_M.AutoSize = True
        Me.lblTwy_Edge_M.Location = New System.Drawing.Point(262, 368)
        Me.lblTwy_Edge_M.Name = "lblTwy_Edge_M"
        Me.lblTwy_Edge_M.Size = New System.Drawing.Size(19, 13)
        Me.lblTwy_Edge_M.TabIndex = 147
        Me.lblTwy_Edge_M.Text = "M."
        '
        'lblTwy_Edge_Ft
        '
        Me.lblTwy_Edge_Ft.AutoSize = True
        Me.lblTwy_Edge_Ft.Location = New System.Drawing.Point(188, 368)
        Me.lblTwy_Edge_Ft.Name = "lblTwy_Edge_Ft"
        Me.lblTwy_Edge_Ft.Size = New System.Drawing.Size(19, 13)
        Me.lblTwy_Edge_Ft.TabIndex = 146
        Me.lblTwy_Edge_Ft.Text = "Ft."
        '
        'lblTwy_CL_M
        '
        Me.lblTwy_CL_M.AutoSize = True
        Me.lblTwy_CL_M.Location = New System.Drawing.Point(402, 368)
        Me.lblTwy_CL_M.Name = "lblTwy_CL_M"
        Me.lblTwy_CL_M.Size = New System.Drawing.Size(19, 13)
        Me.lblTwy_CL_M.TabIndex = 149
        Me.lblTwy_CL_M.Text = "M."
        '
        'lblTwy_CL_Ft
        '
        Me.lblTwy_CL_Ft.AutoSize = True
        Me.lblTwy_CL_Ft.Location = New System.Drawing.Point(328, 368)
        Me.lblTwy_CL_Ft.Name = "lblTwy_CL_Ft"
        Me.lblTwy_CL_Ft.Size = New System.Drawing.Size(19, 13)
        Me.lblTwy_CL_Ft.TabIndex = 148
        Me.lblTwy_CL_Ft.Text = "Ft."
        '
        'tbTwy_Spacing_Min_Edge_M
        '
        Me.tbTwy_Spacing_Min_Edge_M.Location = New System.Drawing.Point(246, 421)
        Me.tbTwy_Spacing_Min_Edge_M.Name = "tbTwy_Spacing_Min_Edge_M"
        Me.tbTwy_Spacing_Min_Edge_M.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_Min_Edge_M.TabIndex = 152
        '
        'tbtwy_Offset_Edge_M
        '
        Me.tbtwy_Offset_Edge_M.Location = New System.Drawing.Point(244, 450)
        Me.tbtwy_Offset_Edge_M.Name = "tbtwy_Offset_Edge_M"
        Me.tbtwy_Offset_Edge_M.Size = New System.Drawing.Size(50, 20)
        Me.tbtwy_Offset_Edge_M.TabIndex = 151
        '
        'tbTwy_Spacing_Edge_M
        '
        Me.tbTwy_Spacing_Edge_M.Location = New System.Drawing.Point(244, 395)
        Me.tbTwy_Spacing_Edge_M.Name = "tbTwy_Spacing_Edge_M"
        Me.tbTwy_Spacing_Edge_M.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_Edge_M.TabIndex = 150
        '
        'tbTwy_Spacing_Min_CL_M
        '
        Me.tbTwy_Spacing_Min_CL_M.Location = New System.Drawing.Point(407, 421)
        Me.tbTwy_Spacing_Min_CL_M.Name = "tbTwy_Spacing_Min_CL_M"
        Me.tbTwy_Spacing_Min_CL_M.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_Min_CL_M.TabIndex = 155
        '
        'tbtwy_Offset_CL_M
        '
        Me.tbtwy_Offset_CL_M.Location = New System.Drawing.Point(405, 450)
        Me.tbtwy_Offset_CL_M.Name = "tbtwy_Offset_CL_M"
        Me.tbtwy_Offset_CL_M.Size = New System.Drawing.Size(50, 20)
        Me.tbtwy_Offset_CL_M.TabIndex = 154
        '
        'tbTwy_Spacing_CL_M
        '
        Me.tbTwy_Spacing_CL_M.Location = New System.Drawing.Point(405, 395)
        Me.tbTwy_Spacing_CL_M.Name = "tbTwy_Spacing_CL_M"
        Me.tbTwy_Spacing_CL_M.Size = New System.Drawing.Size(50, 20)
        Me.tbTwy_Spacing_CL_M.TabIndex = 153
        '
        'TwyLighting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(548, 698)
        Me.Controls.Add(Me.tbTwy_Spacing_Min_CL_M)
        Me.Controls.Add(Me.tbtwy_Offset_CL_M)
        Me.Controls.Add(Me.tbTwy_Spacing_CL_M)
        Me.Controls.Add(Me.tbTwy_Spacing_Min_Edge_M)
        Me.Controls.Add(Me.tbtwy_Offset_Edge_M)
        Me.Controls.Add(Me.tbTwy_Spacing_Edge_M)
        Me.Controls.Add(Me.lblTwy_CL_M)
        Me.Controls.Add(Me.lblTwy_CL_Ft)
        Me.Controls.Add(Me.lblTwy_Edge_M)
        Me.Controls.Add(Me.lblTwy_Edge_Ft)
        Me.Controls.Add(Me.lblRwy_M)
        Me.Controls.Add(Me.lblRwy_Ft)
        Me.Controls.Add(Me.tbRwy_Offset_M)
        Me.Controls.Add(Me.tbRwy_Spacing_M)
        Me.Controls.Add(Me.tbTwy_Spacing_Min_CL_Ft)
        Me.Controls.Add(Me.lblTwy_Spacing_Min)
        Me.Controls.Add(Me.tbTwy_Spacing_Min_Edge_Ft)
        Me.Controls.Add(Me.cbComplexity_Rwy)
        Me.Controls.Add(Me.lblComplexity_Rwy)
        Me.Controls.Add(Me.tbRwy_Offset_Ft)
        Me.Controls.Add(Me.tbRwy_Spacing_Ft)
        Me.Controls.Add(Me.lblRwy_Offset)
        Me.Controls.Add(Me.lblRwy_Spacing)
        Me.Controls.Add(Me.lblTaxiways)
        Me.Controls.Add(Me.lblRunways)
        Me.Controls.Add(Me.lblOffset_CL)
        Me.Controls.Add(Me.cbComplexity_Twy)
        Me.Controls.Add(Me.lblInterval_Deg)
        Me.Controls.Add(Me.lblTurn_Deg)
        Me.Controls.Add(Me.lblCL)
        Me.Controls.Add(Me.lblEdge)
        Me.Controls.Add(Me.cbBaseModel_Edge)
        Me.Controls.Add(Me.lblBaseModel_Twy)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lblInterval)
        Me.Controls.Add(Me.tbInterval)
        Me.Controls.Add(Me.lblTurn)
        Me.Controls.Add(Me.tbTurn)
        Me.Controls.Add(Me.gbIntensity_Twy)
        Me.Controls.Add(Me.lblIntensity_Twy)
        Me.Controls.Add(Me.tbtwy_Offset_CL_Ft)
        Me.Controls.Add(Me.lblTwy_Offset)
        Me.Controls.Add(Me.tbtwy_Offset_Edge_Ft)
        Me.Controls.Add(Me.tbTwy_Spacing_CL_Ft)
        Me.Controls.Add(Me.lblTwy_Spacing)
        Me.Controls.Add(Me.cbColorCL_B)
        Me.Controls.Add(Me.lblColorCL_B)
        Me.Controls.Add(Me.cbColorCL_F)
        Me.Controls.Add(Me.lblColorCL_F)
        Me.Controls.Add(Me.cbColor_Edge)
        Me.Controls.Add(Me.lblColor_Twy)
        Me.Controls.Add(Me.cbBaseModel_CL)
        Me.Controls.Add(Me.tbTwy_Spacing_Edge_Ft)
        Me.Controls.Add(Me.lblComplexity_Twy)
        Me.Name = "TwyLighting"
        Me.Text = "Taxiway Lighting Parameters"
        Me.gbIntensity_Twy.ResumeLayout(False)
        Me.gbIntensity_Twy.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblComplexity_Twy As System.Windows.Forms.Label
    Friend WithEvents tbTwy_Spacing_Edge_Ft As System.Windows.Forms.TextBox
    Friend WithEvents cbBaseModel_CL As System.Windows.Forms.ComboBox
    Friend WithEvents cbColorCL_F As System.Windows.Forms.ComboBox
    Friend WithEvents cbColor_Edge As System.Windows.Forms.ComboBox
    Friend WithEvents lblColor_Twy As System.Windows.Forms.Label
    Friend WithEvents cbColorCL_B As System.Windows.Forms.ComboBox
    Friend WithEvents lblColorCL_B As System.Windows.Forms.Label
    Friend WithEvents lblTwy_Spacing As System.Windows.Forms.Label
    Friend WithEvents tbTwy_Spacing_CL_Ft As System.Windows.Forms.TextBox
    Friend WithEvents tbtwy_Offset_CL_Ft As System.Windows.Forms.TextBox
    Friend WithEvents lblTwy_Offset As System.Windows.Forms.Label
    Friend WithEvents tbtwy_Offset_Edge_Ft As System.Windows.Forms.TextBox
    Friend WithEvents lblIntensity_Twy As System.Windows.Forms.Label
    Friend WithEvents lblColorCL_F As System.Windows.Forms.Label
    Friend WithEvents gbIntensity_Twy As System.Windows.Forms.GroupBox
    Friend WithEvents rbIntensity_Twy_Hi As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntensity_Twy_Med As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntensity_Twy_Lo As System.Windows.Forms.RadioButton
    Friend WithEvents lblTurn As System.Windows.Forms.Label
    Friend WithEvents tbTurn As System.Windows.Forms.TextBox
    Friend WithEvents lblInterval As System.Windows.Forms.Label
    Friend WithEvents tbInterval As System.Windows.Forms.TextBox
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents cbBaseModel_Edge As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaseModel_Twy As System.Windows.Forms.Label
    Friend WithEvents lblEdge As System.Windows.Forms.Label
    Friend WithEvents lblCL As System.Windows.Forms.Label
    Friend WithEvents lblTurn_Deg As System.Windows.Forms.Label
    Friend WithEvents lblInterval_Deg As System.Windows.Forms.Label
    Friend WithEvents cbComplexity_Twy As System.Windows.Forms.ComboBox
    Friend WithEvents lblOffset_CL As System.Windows.Forms.Label
    Friend WithEvents lblRunways As System.Windows.Forms.Label
    Friend WithEvents lblTaxiways As System.Windows.Forms.Label
    Friend WithEvents lblRwy_Spacing As System.Windows.Forms.Label
    Friend WithEvents lblRwy_Offset As System.Windows.Forms.Label
    Friend WithEvents tbRwy_Spacing_Ft As System.Windows.Forms.TextBox
    Friend WithEvents tbRwy_Offset_Ft As System.Windows.Forms.TextBox
    Friend WithEvents cbComplexity_Rwy As System.Windows.Forms.ComboBox
    Friend WithEvents lblComplexity_Rwy As System.Windows.Forms.Label
    Friend WithEvents tbTwy_Spacing_Min_CL_Ft As System.Windows.Forms.TextBox
    Friend WithEvents lblTwy_Spacing_Min As System.Windows.Forms.Label
    Friend WithEvents tbTwy_Spacing_Min_Edge_Ft As System.Windows.Forms.TextBox
    Friend WithEvents tbRwy_Offset_M As System.Windows.Forms.TextBox
    Friend WithEvents tbRwy_Spacing_M As System.Windows.Forms.TextBox
    Friend WithEvents lblRwy_Ft As System.Windows.Forms.Label
    Friend WithEvents lblRwy_M As System.Windows.Forms.Label
    Friend WithEvents lblTwy_Edge_M As System.Windows.Forms.Label
    Friend WithEvents lblTwy_Edge_Ft As System.Windows.Forms.Label
    Friend WithEvents lblTwy_CL_M As System.Windows.Forms.Label
    Friend WithEvents lblTwy_CL_Ft As System.Windows.Forms.Label
    Friend WithEvents tbTwy_Spacing_Min_Edge_M As System.Windows.Forms.TextBox
    Friend WithEvents tbtwy_Offset_Edge_M As System.Windows.Forms.TextBox
    Friend WithEvents tbTwy_Spacing_Edge_M As System.Windows.Forms.TextBox
    Friend WithEvents tbTwy_Spacing_Min_CL_M As System.Windows.Forms.TextBox
    Friend WithEvents tbtwy_Offset_CL_M As System.Windows.Forms.TextBox
    Friend WithEvents tbTwy_Spacing_CL_M As System.Windows.Forms.TextBox
End Class
End Namespace
