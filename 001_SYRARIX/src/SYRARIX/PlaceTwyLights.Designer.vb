Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlaceTwyLights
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
        Me.lblOffset_Edge = New System.Windows.Forms.Label()
        Me.tbOffset_Edge = New System.Windows.Forms.TextBox()
        Me.tbSpacing_Edge = New System.Windows.Forms.TextBox()
        Me.lblSpacing_Edge = New System.Windows.Forms.Label()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.tbMaxLightInterval = New System.Windows.Forms.TextBox()
        Me.lblMaxLightInterval = New System.Windows.Forms.Label()
        Me.lblMaxLightInterval_Deg = New System.Windows.Forms.Label()
        Me.gbIntensity = New System.Windows.Forms.GroupBox()
        Me.rbIntensity_Med = New System.Windows.Forms.RadioButton()
        Me.rbIntensity_Lo = New System.Windows.Forms.RadioButton()
        Me.lblIntensity = New System.Windows.Forms.Label()
        Me.lblModelName_Edge = New System.Windows.Forms.Label()
        Me.cbModelName_Edge = New System.Windows.Forms.ComboBox()
        Me.chkEdge_Left = New System.Windows.Forms.CheckBox()
        Me.chkEdge_Right = New System.Windows.Forms.CheckBox()
        Me.lblSpacing_CL = New System.Windows.Forms.Label()
        Me.tbSpacing_CL = New System.Windows.Forms.TextBox()
        Me.lblEdge = New System.Windows.Forms.Label()
        Me.lblModelName_CL = New System.Windows.Forms.Label()
        Me.cbModelName_CL = New System.Windows.Forms.ComboBox()
        Me.tbOffset_CL = New System.Windows.Forms.TextBox()
        Me.lblOffset_CL = New System.Windows.Forms.Label()
        Me.gbOffset_CL = New System.Windows.Forms.GroupBox()
        Me.rbOffset_CL_R = New System.Windows.Forms.RadioButton()
        Me.rbOffset_CL_L = New System.Windows.Forms.RadioButton()
        Me.lblCorner_deg = New System.Windows.Forms.Label()
        Me.tbCorner = New System.Windows.Forms.TextBox()
        Me.lblCorner = New System.Windows.Forms.Label()
        Me.lblSection_Edge = New System.Windows.Forms.Label()
        Me.chkCL = New System.Windows.Forms.CheckBox()
        Me.lblTurn = New System.Windows.Forms.Label()
        Me.lblColor_Front = New System.Windows.Forms.Label()
        Me.cbColor_Front = New System.Windows.Forms.ComboBox()
        Me.lblColor_Back = New System.Windows.Forms.Label()
        Me.cbColor_Back = New System.Windows.Forms.ComboBox()
        Me.cbComplexity = New System.Windows.Forms.ComboBox()
        Me.lblComplexity = New System.Windows.Forms.Label()
        Me.gbIntensity.SuspendLayout
        Me.gbOffset_CL.SuspendLayout
        Me.SuspendLayout
        '
        'lblOffset_Edge
        '
        Me.lblOffset_Edge.AutoSize = true
        Me.lblOffset_Edge.Location = New System.Drawing.Point(81, 236)
        Me.lblOffset_Edge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOffset_Edge.Name = "lblOffset_Edge"
        Me.lblOffset_Edge.Size = New System.Drawing.Size(119, 17)
        Me.lblOffset_Edge.TabIndex = 5
        Me.lblOffset_Edge.Text = "Offset From Edge"
        '
        'tbOffset_Edge
        '
        Me.tbOffset_Edge.Location = New System.Drawing.Point(220, 233)
        Me.tbOffset_Edge.Margin = New System.Windows.Forms.Padding(4)
        Me.tbOffset_Edge.Name = "tbOffset_Edge"
        Me.tbOffset_Edge.Size = New System.Drawing.Size(87, 22)
        Me.tbOffset_Edge.TabIndex = 6
        '
        'tbSpacing_Edge
        '
        Me.tbSpacing_Edge.Location = New System.Drawing.Point(220, 203)
        Me.tbSpacing_Edge.Margin = New System.Windows.Forms.Padding(4)
        Me.tbSpacing_Edge.Name = "tbSpacing_Edge"
        Me.tbSpacing_Edge.Size = New System.Drawing.Size(87, 22)
        Me.tbSpacing_Edge.TabIndex = 8
        '
        'lblSpacing_Edge
        '
        Me.lblSpacing_Edge.AutoSize = true
        Me.lblSpacing_Edge.Location = New System.Drawing.Point(128, 208)
        Me.lblSpacing_Edge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSpacing_Edge.Name = "lblSpacing_Edge"
        Me.lblSpacing_Edge.Size = New System.Drawing.Size(59, 17)
        Me.lblSpacing_Edge.TabIndex = 7
        Me.lblSpacing_Edge.Text = "Spacing"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(231, 661)
        Me.btnGo.Margin = New System.Windows.Forms.Padding(4)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(140, 47)
        Me.btnGo.TabIndex = 9
        Me.btnGo.Text = "Place Lights"
        Me.btnGo.UseVisualStyleBackColor = true
        '
        'tbMaxLightInterval
        '
        Me.tbMaxLightInterval.Location = New System.Drawing.Point(233, 614)
        Me.tbMaxLightInterval.Margin = New System.Windows.Forms.Padding(4)
        Me.tbMaxLightInterval.Name = "tbMaxLightInterval"
        Me.tbMaxLightInterval.Size = New System.Drawing.Size(56, 22)
        Me.tbMaxLightInterval.TabIndex = 32
        '
        'lblMaxLightInterval
        '
        Me.lblMaxLightInterval.AutoSize = true
        Me.lblMaxLightInterval.Location = New System.Drawing.Point(67, 614)
        Me.lblMaxLightInterval.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMaxLightInterval.Name = "lblMaxLightInterval"
        Me.lblMaxLightInterval.Size = New System.Drawing.Size(156, 17)
        Me.lblMaxLightInterval.TabIndex = 31
        Me.lblMaxLightInterval.Text = "Corner Light Interval <="
        '
        'lblMaxLightInterval_Deg
        '
        Me.lblMaxLightInterval_Deg.AutoSize = true
        Me.lblMaxLightInterval_Deg.Location = New System.Drawing.Point(325, 614)
        Me.lblMaxLightInterval_Deg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMaxLightInterval_Deg.Name = "lblMaxLightInterval_Deg"
        Me.lblMaxLightInterval_Deg.Size = New System.Drawing.Size(36, 17)
        Me.lblMaxLightInterval_Deg.TabIndex = 33
        Me.lblMaxLightInterval_Deg.Text = "deg."
        '
        'gbIntensity
        '
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Med)
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Lo)
        Me.gbIntensity.Location = New System.Drawing.Point(225, 87)
        Me.gbIntensity.Margin = New System.Windows.Forms.Padding(4)
        Me.gbIntensity.Name = "gbIntensity"
        Me.gbIntensity.Padding = New System.Windows.Forms.Padding(4)
        Me.gbIntensity.Size = New System.Drawing.Size(165, 48)
        Me.gbIntensity.TabIndex = 75
        Me.gbIntensity.TabStop = false
        '
        'rbIntensity_Med
        '
        Me.rbIntensity_Med.AutoSize = true
        Me.rbIntensity_Med.Location = New System.Drawing.Point(73, 20)
        Me.rbIntensity_Med.Margin = New System.Windows.Forms.Padding(4)
        Me.rbIntensity_Med.Name = "rbIntensity_Med"
        Me.rbIntensity_Med.Size = New System.Drawing.Size(78, 21)
        Me.rbIntensity_Med.TabIndex = 1
        Me.rbIntensity_Med.TabStop = true
        Me.rbIntensity_Med.Text = "Medium"
        Me.rbIntensity_Med.UseVisualStyleBackColor = true
        '
        'rbIntensity_Lo
        '
        Me.rbIntensity_Lo.AutoSize = true
        Me.rbIntensity_Lo.Location = New System.Drawing.Point(8, 20)
        Me.rbIntensity_Lo.Margin = New System.Windows.Forms.Padding(4)
        Me.rbIntensity_Lo.Name = "rbIntensity_Lo"
        Me.rbIntensity_Lo.Size = New System.Drawing.Size(54, 21)
        Me.rbIntensity_Lo.TabIndex = 0
        Me.rbIntensity_Lo.TabStop = true
        Me.rbIntensity_Lo.Text = "Low"
        Me.rbIntensity_Lo.UseVisualStyleBackColor = true
        '
        'lblIntensity
        '
        Me.lblIntensity.AutoSize = true
        Me.lblIntensity.Location = New System.Drawing.Point(147, 107)
        Me.lblIntensity.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblIntensity.Name = "lblIntensity"
        Me.lblIntensity.Size = New System.Drawing.Size(60, 17)
        Me.lblIntensity.TabIndex = 74
        Me.lblIntensity.Text = "Intensity"
        '
        'lblModelName_Edge
        '
        Me.lblModelName_Edge.AutoSize = true
        Me.lblModelName_Edge.Location = New System.Drawing.Point(128, 59)
        Me.lblModelName_Edge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModelName_Edge.Name = "lblModelName_Edge"
        Me.lblModelName_Edge.Size = New System.Drawing.Size(87, 17)
        Me.lblModelName_Edge.TabIndex = 73
        Me.lblModelName_Edge.Text = "Model Name"
        '
        'cbModelName_Edge
        '
        Me.cbModelName_Edge.FormattingEnabled = true
        Me.cbModelName_Edge.Location = New System.Drawing.Point(225, 55)
        Me.cbModelName_Edge.Margin = New System.Windows.Forms.Padding(4)
        Me.cbModelName_Edge.Name = "cbModelName_Edge"
        Me.cbModelName_Edge.Size = New System.Drawing.Size(249, 24)
        Me.cbModelName_Edge.TabIndex = 72
        '
        'chkEdge_Left
        '
        Me.chkEdge_Left.AutoSize = true
        Me.chkEdge_Left.Location = New System.Drawing.Point(216, 172)
        Me.chkEdge_Left.Margin = New System.Windows.Forms.Padding(4)
        Me.chkEdge_Left.Name = "chkEdge_Left"
        Me.chkEdge_Left.Size = New System.Drawing.Size(54, 21)
        Me.chkEdge_Left.TabIndex = 81
        Me.chkEdge_Left.Text = "Left"
        Me.chkEdge_Left.UseVisualStyleBackColor = true
        '
        'chkEdge_Right
        '
        Me.chkEdge_Right.AutoSize = true
        Me.chkEdge_Right.Location = New System.Drawing.Point(313, 172)
        Me.chkEdge_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.chkEdge_Right.Name = "chkEdge_Right"
        Me.chkEdge_Right.Size = New System.Drawing.Size(63, 21)
        Me.chkEdge_Right.TabIndex = 82
        Me.chkEdge_Right.Text = "Right"
        Me.chkEdge_Right.UseVisualStyleBackColor = true
        '
        'lblSpacing_CL
        '
        Me.lblSpacing_CL.AutoSize = true
        Me.lblSpacing_CL.Location = New System.Drawing.Point(137, 465)
        Me.lblSpacing_CL.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSpacing_CL.Name = "lblSpacing_CL"
        Me.lblSpacing_CL.Size = New System.Drawing.Size(59, 17)
        Me.lblSpacing_CL.TabIndex = 83
        Me.lblSpacing_CL.Text = "Spacing"
        '
        'tbSpacing_CL
        '
        Me.tbSpacing_CL.Location = New System.Drawing.Point(223, 462)
        Me.tbSpacing_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.tbSpacing_CL.Name = "tbSpacing_CL"
        Me.tbSpacing_CL.Size = New System.Drawing.Size(87, 22)
        Me.tbSpacing_CL.TabIndex = 85
        '
        'lblEdge
        '
        Me.lblEdge.AutoSize = true
        Me.lblEdge.Location = New System.Drawing.Point(112, 172)
        Me.lblEdge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEdge.Name = "lblEdge"
        Me.lblEdge.Size = New System.Drawing.Size(58, 17)
        Me.lblEdge.TabIndex = 80
        Me.lblEdge.Text = "Edge(s)"
        '
        'lblModelName_CL
        '
        Me.lblModelName_CL.AutoSize = true
        Me.lblModelName_CL.Location = New System.Drawing.Point(113, 374)
        Me.lblModelName_CL.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModelName_CL.Name = "lblModelName_CL"
        Me.lblModelName_CL.Size = New System.Drawing.Size(87, 17)
        Me.lblModelName_CL.TabIndex = 89
        Me.lblModelName_CL.Text = "Model Name"
        '
        'cbModelName_CL
        '
        Me.cbModelName_CL.FormattingEnabled = true
        Me.cbModelName_CL.Location = New System.Drawing.Point(219, 367)
        Me.cbModelName_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.cbModelName_CL.Name = "cbModelName_CL"
        Me.cbModelName_CL.Size = New System.Drawing.Size(215, 24)
        Me.cbModelName_CL.TabIndex = 88
        '
        'tbOffset_CL
        '
        Me.tbOffset_CL.Location = New System.Drawing.Point(223, 495)
        Me.tbOffset_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.tbOffset_CL.Name = "tbOffset_CL"
        Me.tbOffset_CL.Size = New System.Drawing.Size(87, 22)
        Me.tbOffset_CL.TabIndex = 91
        '
        'lblOffset_CL
        '
        Me.lblOffset_CL.AutoSize = true
        Me.lblOffset_CL.Location = New System.Drawing.Point(84, 500)
        Me.lblOffset_CL.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOffset_CL.Name = "lblOffset_CL"
        Me.lblOffset_CL.Size = New System.Drawing.Size(107, 17)
        Me.lblOffset_CL.TabIndex = 90
        Me.lblOffset_CL.Text = "Offset From C/L"
        '
        'gbOffset_CL
        '
        Me.gbOffset_CL.Controls.Add(Me.rbOffset_CL_R)
        Me.gbOffset_CL.Controls.Add(Me.rbOffset_CL_L)
        Me.gbOffset_CL.Location = New System.Drawing.Point(329, 484)
        Me.gbOffset_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.gbOffset_CL.Name = "gbOffset_CL"
        Me.gbOffset_CL.Padding = New System.Windows.Forms.Padding(4)
        Me.gbOffset_CL.Size = New System.Drawing.Size(105, 48)
        Me.gbOffset_CL.TabIndex = 101
        Me.gbOffset_CL.TabStop = false
        '
        'rbOffset_CL_R
        '
        Me.rbOffset_CL_R.AutoSize = true
        Me.rbOffset_CL_R.Location = New System.Drawing.Point(57, 20)
        Me.rbOffset_CL_R.Margin = New System.Windows.Forms.Padding(4)
        Me.rbOffset_CL_R.Name = "rbOffset_CL_R"
        Me.rbOffset_CL_R.Size = New System.Drawing.Size(39, 21)
        Me.rbOffset_CL_R.TabIndex = 1
        Me.rbOffset_CL_R.TabStop = true
        Me.rbOffset_CL_R.Text = "R"
        Me.rbOffset_CL_R.UseVisualStyleBackColor = true
        '
        'rbOffset_CL_L
        '
        Me.rbOffset_CL_L.AutoSize = true
        Me.rbOffset_CL_L.Location = New System.Drawing.Point(8, 20)
        Me.rbOffset_CL_L.Margin = New System.Windows.Forms.Padding(4)
        Me.rbOffset_CL_L.Name = "rbOffset_CL_L"
        Me.rbOffset_CL_L.Size = New System.Drawing.Size(37, 21)
        Me.rbOffset_CL_L.TabIndex = 0
        Me.rbOffset_CL_L.TabStop = true
        Me.rbOffset_CL_L.Text = "L"
        Me.rbOffset_CL_L.UseVisualStyleBackColor = true
        '
        'lblCorner_deg
        '
        Me.lblCorner_deg.AutoSize = true
        Me.lblCorner_deg.Location = New System.Drawing.Point(325, 583)
        Me.lblCorner_deg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCorner_deg.Name = "lblCorner_deg"
        Me.lblCorner_deg.Size = New System.Drawing.Size(36, 17)
        Me.lblCorner_deg.TabIndex = 104
        Me.lblCorner_deg.Text = "deg."
        '
        'tbCorner
        '
        Me.tbCorner.Location = New System.Drawing.Point(233, 583)
        Me.tbCorner.Margin = New System.Windows.Forms.Padding(4)
        Me.tbCorner.Name = "tbCorner"
        Me.tbCorner.Size = New System.Drawing.Size(56, 22)
        Me.tbCorner.TabIndex = 103
        '
        'lblCorner
        '
        Me.lblCorner.AutoSize = true
        Me.lblCorner.Location = New System.Drawing.Point(67, 583)
        Me.lblCorner.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCorner.Name = "lblCorner"
        Me.lblCorner.Size = New System.Drawing.Size(119, 17)
        Me.lblCorner.TabIndex = 102
        Me.lblCorner.Text = "Corner is Turn >="
        '
        'lblSection_Edge
        '
        Me.lblSection_Edge.AutoSize = true
        Me.lblSection_Edge.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblSection_Edge.Location = New System.Drawing.Point(205, 22)
        Me.lblSection_Edge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSection_Edge.Name = "lblSection_Edge"
        Me.lblSection_Edge.Size = New System.Drawing.Size(94, 17)
        Me.lblSection_Edge.TabIndex = 105
        Me.lblSection_Edge.Text = "Edge Lights"
        '
        'chkCL
        '
        Me.chkCL.AutoSize = true
        Me.chkCL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkCL.Location = New System.Drawing.Point(196, 287)
        Me.chkCL.Margin = New System.Windows.Forms.Padding(4)
        Me.chkCL.Name = "chkCL"
        Me.chkCL.Size = New System.Drawing.Size(153, 21)
        Me.chkCL.TabIndex = 106
        Me.chkCL.Text = "Centerline Lights"
        Me.chkCL.UseVisualStyleBackColor = true
        '
        'lblTurn
        '
        Me.lblTurn.AutoSize = true
        Me.lblTurn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblTurn.Location = New System.Drawing.Point(201, 550)
        Me.lblTurn.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTurn.Name = "lblTurn"
        Me.lblTurn.Size = New System.Drawing.Size(155, 17)
        Me.lblTurn.TabIndex = 107
        Me.lblTurn.Text = "Turn Characteristics"
        '
        'lblColor_Front
        '
        Me.lblColor_Front.AutoSize = true
        Me.lblColor_Front.Location = New System.Drawing.Point(91, 420)
        Me.lblColor_Front.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblColor_Front.Name = "lblColor_Front"
        Me.lblColor_Front.Size = New System.Drawing.Size(82, 17)
        Me.lblColor_Front.TabIndex = 109
        Me.lblColor_Front.Text = "Color: Front"
        '
        'cbColor_Front
        '
        Me.cbColor_Front.FormattingEnabled = true
        Me.cbColor_Front.Location = New System.Drawing.Point(196, 412)
        Me.cbColor_Front.Margin = New System.Windows.Forms.Padding(4)
        Me.cbColor_Front.Name = "cbColor_Front"
        Me.cbColor_Front.Size = New System.Drawing.Size(103, 24)
        Me.cbColor_Front.TabIndex = 108
        '
        'lblColor_Back
        '
        Me.lblColor_Back.AutoSize = true
        Me.lblColor_Back.Location = New System.Drawing.Point(325, 420)
        Me.lblColor_Back.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblColor_Back.Name = "lblColor_Back"
        Me.lblColor_Back.Size = New System.Drawing.Size(39, 17)
        Me.lblColor_Back.TabIndex = 110
        Me.lblColor_Back.Text = "Back"
        '
        'cbColor_Back
        '
        Me.cbColor_Back.FormattingEnabled = true
        Me.cbColor_Back.Location = New System.Drawing.Point(387, 416)
        Me.cbColor_Back.Margin = New System.Windows.Forms.Padding(4)
        Me.cbColor_Back.Name = "cbColor_Back"
        Me.cbColor_Back.Size = New System.Drawing.Size(103, 24)
        Me.cbColor_Back.TabIndex = 111
        '
        'cbComplexity
        '
        Me.cbComplexity.FormattingEnabled = true
        Me.cbComplexity.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity.Location = New System.Drawing.Point(225, 140)
        Me.cbComplexity.Margin = New System.Windows.Forms.Padding(4)
        Me.cbComplexity.Name = "cbComplexity"
        Me.cbComplexity.Size = New System.Drawing.Size(167, 24)
        Me.cbComplexity.TabIndex = 126
        Me.cbComplexity.Text = "NORMAL"
        '
        'lblComplexity
        '
        Me.lblComplexity.AutoSize = True
        Me.lblComplexity.Location = New System.Drawing.Point(141, 144)
        Me.lblComplexity.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblComplexity.Name = "lblComplexity"
        Me.lblComplexity.Size = New System.Drawing.Size(75, 17)
        Me.lblComplexity.TabIndex = 125
        Me.lblComplexity.Text = "Complexity"
        '
        'PlaceTwyLights
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8!, 16!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(565, 768)
        Me.Controls.Add(Me.cbComplexity)
        Me.Controls.Add(Me.lblComplexity)
        Me.Controls.Add(Me.cbColor_Back)
        Me.Controls.Add(Me.lblColor_Back)
        Me.Controls.Add(Me.lblColor_Front)
        Me.Controls.Add(Me.cbColor_Front)
        Me.Controls.Add(Me.lblTurn)
        Me.Controls.Add(Me.chkCL)
        Me.Controls.Add(Me.lblSection_Edge)
        Me.Controls.Add(Me.lblCorner_deg)
        Me.Controls.Add(Me.tbCorner)
        Me.Controls.Add(Me.lblCorner)
        Me.Controls.Add(Me.gbOffset_CL)
        Me.Controls.Add(Me.tbOffset_CL)
        Me.Controls.Add(Me.lblOffset_CL)
        Me.Controls.Add(Me.lblModelName_CL)
        Me.Controls.Add(Me.cbModelName_CL)
        Me.Controls.Add(Me.tbSpacing_CL)
        Me.Controls.Add(Me.lblSpacing_CL)
        Me.Controls.Add(Me.chkEdge_Right)
        Me.Controls.Add(Me.chkEdge_Left)
        Me.Controls.Add(Me.lblEdge)
        Me.Controls.Add(Me.gbIntensity)
        Me.Controls.Add(Me.lblIntensity)
        Me.Controls.Add(Me.lblModelName_Edge)
        Me.Controls.Add(Me.cbModelName_Edge)
        Me.Controls.Add(Me.lblMaxLightInterval_Deg)
        Me.Controls.Add(Me.tbMaxLightInterval)
        Me.Controls.Add(Me.lblMaxLightInterval)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.tbSpacing_Edge)
        Me.Controls.Add(Me.lblSpacing_Edge)
        Me.Controls.Add(Me.tbOffset_Edge)
        Me.Controls.Add(Me.lblOffset_Edge)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "PlaceTwyLights"
        Me.Text = "Taxiway Lights"
        Me.gbIntensity.ResumeLayout(false)
        Me.gbIntensity.PerformLayout
        Me.gbOffset_CL.ResumeLayout(false)
        Me.gbOffset_CL.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents lblOffset_Edge As System.Windows.Forms.Label
    Friend WithEvents tbOffset_Edge As System.Windows.Forms.TextBox
    Friend WithEvents tbSpacing_Edge As System.Windows.Forms.TextBox
    Friend WithEvents lblSpacing_Edge As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents tbMaxLightInterval As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxLightInterval As System.Windows.Forms.Label
    Friend WithEvents lblMaxLightInterval_Deg As System.Windows.Forms.Label
    Friend WithEvents gbIntensity As System.Windows.Forms.GroupBox
    Friend WithEvents rbIntensity_Med As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntensity_Lo As System.Windows.Forms.RadioButton
    Friend WithEvents lblIntensity As System.Windows.Forms.Label
    Friend WithEvents lblModelName_Edge As System.Windows.Forms.Label
    Friend WithEvents cbModelName_Edge As System.Windows.Forms.ComboBox
    Friend WithEvents chkEdge_Left As System.Windows.Forms.CheckBox
    Friend WithEvents chkEdge_Right As System.Windows.Forms.CheckBox
    Friend WithEvents lblSpacing_CL As System.Windows.Forms.Label
    Friend WithEvents tbSpacing_CL As System.Windows.Forms.TextBox
    Friend WithEvents lblEdge As System.Windows.Forms.Label
    Friend WithEvents lblModelName_CL As System.Windows.Forms.Label
    Friend WithEvents cbModelName_CL As System.Windows.Forms.ComboBox
    Friend WithEvents tbOffset_CL As System.Windows.Forms.TextBox
    Friend WithEvents lblOffset_CL As System.Windows.Forms.Label
    Friend WithEvents gbOffset_CL As System.Windows.Forms.GroupBox
    Friend WithEvents rbOffset_CL_R As System.Windows.Forms.RadioButton
    Friend WithEvents rbOffset_CL_L As System.Windows.Forms.RadioButton
    Friend WithEvents lblCorner_deg As System.Windows.Forms.Label
    Friend WithEvents tbCorner As System.Windows.Forms.TextBox
    Friend WithEvents lblCorner As System.Windows.Forms.Label
    Friend WithEvents lblSection_Edge As System.Windows.Forms.Label
    Friend WithEvents chkCL As System.Windows.Forms.CheckBox
    Friend WithEvents lblTurn As System.Windows.Forms.Label
    Friend WithEvents lblColor_Front As System.Windows.Forms.Label
    Friend WithEvents cbColor_Front As System.Windows.Forms.ComboBox
    Friend WithEvents lblColor_Back As System.Windows.Forms.Label
    Friend WithEvents cbColor_Back As System.Windows.Forms.ComboBox
    Friend WithEvents cbComplexity As System.Windows.Forms.ComboBox
    Friend WithEvents lblComplexity As System.Windows.Forms.Label
End Class
End Namespace
