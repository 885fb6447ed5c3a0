Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlaceRwyLights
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
        Me.gbIntensity = New System.Windows.Forms.GroupBox()
        Me.rbIntensity_Hi = New System.Windows.Forms.RadioButton()
        Me.rbIntensity_Med = New System.Windows.Forms.RadioButton()
        Me.rbIntensity_Lo = New System.Windows.Forms.RadioButton()
        Me.lblIntensity = New System.Windows.Forms.Label()
        Me.lblModelName_Edge = New System.Windows.Forms.Label()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.tbSpacing_Edge = New System.Windows.Forms.TextBox()
        Me.lblSpacing_Edge = New System.Windows.Forms.Label()
        Me.tbOffset_Edge = New System.Windows.Forms.TextBox()
        Me.lblOffset_Edge = New System.Windows.Forms.Label()
        Me.cbModelName_Edge = New System.Windows.Forms.ComboBox()
        Me.chkCaution_Edge = New System.Windows.Forms.CheckBox()
        Me.chkCaution_CL = New System.Windows.Forms.CheckBox()
        Me.tbOffset_CL = New System.Windows.Forms.TextBox()
        Me.lblOffset_CL = New System.Windows.Forms.Label()
        Me.gbOffset_CL = New System.Windows.Forms.GroupBox()
        Me.rbOffset_CL_R = New System.Windows.Forms.RadioButton()
        Me.rbOffset_CL_L = New System.Windows.Forms.RadioButton()
        Me.lblModelName_Split = New System.Windows.Forms.Label()
        Me.cbModelName_Split = New System.Windows.Forms.ComboBox()
        Me.chkCL = New System.Windows.Forms.CheckBox()
        Me.chkFillGaps = New System.Windows.Forms.CheckBox()
        Me.chkDisplaced_White = New System.Windows.Forms.CheckBox()
        Me.lblEdge = New System.Windows.Forms.Label()
        Me.lblModelNames = New System.Windows.Forms.Label()
        Me.tbSpacing_CL = New System.Windows.Forms.TextBox()
        Me.lblSpacing_CL = New System.Windows.Forms.Label()
        Me.chkFirstLight = New System.Windows.Forms.CheckBox()
        Me.tbCautionLen = New System.Windows.Forms.TextBox()
        Me.lblCautionLen = New System.Windows.Forms.Label()
        Me.cbComplexity = New System.Windows.Forms.ComboBox()
        Me.lblComplexity = New System.Windows.Forms.Label()
        Me.gbIntensity.SuspendLayout()
        Me.gbOffset_CL.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbIntensity
        '
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Hi)
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Med)
        Me.gbIntensity.Controls.Add(Me.rbIntensity_Lo)
        Me.gbIntensity.Location = New System.Drawing.Point(188, 133)
        Me.gbIntensity.Margin = New System.Windows.Forms.Padding(4)
        Me.gbIntensity.Name = "gbIntensity"
        Me.gbIntensity.Padding = New System.Windows.Forms.Padding(4)
        Me.gbIntensity.Size = New System.Drawing.Size(249, 48)
        Me.gbIntensity.TabIndex = 51
        Me.gbIntensity.TabStop = False
        '
        'rbIntensity_Hi
        '
        Me.rbIntensity_Hi.AutoSize = True
        Me.rbIntensity_Hi.Location = New System.Drawing.Point(176, 20)
        Me.rbIntensity_Hi.Margin = New System.Windows.Forms.Padding(4)
        Me.rbIntensity_Hi.Name = "rbIntensity_Hi"
        Me.rbIntensity_Hi.Size = New System.Drawing.Size(58, 21)
        Me.rbIntensity_Hi.TabIndex = 2
        Me.rbIntensity_Hi.TabStop = True
        Me.rbIntensity_Hi.Text = "High"
        Me.rbIntensity_Hi.UseVisualStyleBackColor = True
        '
        'rbIntensity_Med
        '
        Me.rbIntensity_Med.AutoSize = True
        Me.rbIntensity_Med.Location = New System.Drawing.Point(73, 20)
        Me.rbIntensity_Med.Margin = New System.Windows.Forms.Padding(4)
        Me.rbIntensity_Med.Name = "rbIntensity_Med"
        Me.rbIntensity_Med.Size = New System.Drawing.Size(78, 21)
        Me.rbIntensity_Med.TabIndex = 1
        Me.rbIntensity_Med.TabStop = True
        Me.rbIntensity_Med.Text = "Medium"
        Me.rbIntensity_Med.UseVisualStyleBackColor = True
        '
        'rbIntensity_Lo
        '
        Me.rbIntensity_Lo.AutoSize = True
        Me.rbIntensity_Lo.Location = New System.Drawing.Point(8, 20)
        Me.rbIntensity_Lo.Margin = New System.Windows.Forms.Padding(4)
        Me.rbIntensity_Lo.Name = "rbIntensity_Lo"
        Me.rbIntensity_Lo.Size = New System.Drawing.Size(54, 21)
        Me.rbIntensity_Lo.TabIndex = 0
        Me.rbIntensity_Lo.TabStop = True
        Me.rbIntensity_Lo.Text = "Low"
        Me.rbIntensity_Lo.UseVisualStyleBackColor = True
        '
        'lblIntensity
        '
        Me.lblIntensity.AutoSize = True
        Me.lblIntensity.Location = New System.Drawing.Point(111, 153)
        Me.lblIntensity.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblIntensity.Name = "lblIntensity"
        Me.lblIntensity.Size = New System.Drawing.Size(60, 17)
        Me.lblIntensity.TabIndex = 50
        Me.lblIntensity.Text = "Intensity"
        '
        'lblModelName_Edge
        '
        Me.lblModelName_Edge.AutoSize = True
        Me.lblModelName_Edge.Location = New System.Drawing.Point(21, 70)
        Me.lblModelName_Edge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModelName_Edge.Name = "lblModelName_Edge"
        Me.lblModelName_Edge.Size = New System.Drawing.Size(41, 17)
        Me.lblModelName_Edge.TabIndex = 43
        Me.lblModelName_Edge.Text = "Edge"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(188, 569)
        Me.btnGo.Margin = New System.Windows.Forms.Padding(4)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(140, 47)
        Me.btnGo.TabIndex = 42
        Me.btnGo.Text = "Place Lights"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'tbSpacing_Edge
        '
        Me.tbSpacing_Edge.Location = New System.Drawing.Point(185, 247)
        Me.tbSpacing_Edge.Margin = New System.Windows.Forms.Padding(4)
        Me.tbSpacing_Edge.Name = "tbSpacing_Edge"
        Me.tbSpacing_Edge.Size = New System.Drawing.Size(64, 22)
        Me.tbSpacing_Edge.TabIndex = 41
        '
        'lblSpacing_Edge
        '
        Me.lblSpacing_Edge.AutoSize = True
        Me.lblSpacing_Edge.Location = New System.Drawing.Point(115, 251)
        Me.lblSpacing_Edge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSpacing_Edge.Name = "lblSpacing_Edge"
        Me.lblSpacing_Edge.Size = New System.Drawing.Size(59, 17)
        Me.lblSpacing_Edge.TabIndex = 40
        Me.lblSpacing_Edge.Text = "Spacing"
        '
        'tbOffset_Edge
        '
        Me.tbOffset_Edge.Location = New System.Drawing.Point(413, 247)
        Me.tbOffset_Edge.Margin = New System.Windows.Forms.Padding(4)
        Me.tbOffset_Edge.Name = "tbOffset_Edge"
        Me.tbOffset_Edge.Size = New System.Drawing.Size(49, 22)
        Me.tbOffset_Edge.TabIndex = 39
        '
        'lblOffset_Edge
        '
        Me.lblOffset_Edge.AutoSize = True
        Me.lblOffset_Edge.Location = New System.Drawing.Point(286, 251)
        Me.lblOffset_Edge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOffset_Edge.Name = "lblOffset_Edge"
        Me.lblOffset_Edge.Size = New System.Drawing.Size(119, 17)
        Me.lblOffset_Edge.TabIndex = 38
        Me.lblOffset_Edge.Text = "Offset From Edge"
        '
        'cbModelName_Edge
        '
        Me.cbModelName_Edge.FormattingEnabled = True
        Me.cbModelName_Edge.Location = New System.Drawing.Point(179, 66)
        Me.cbModelName_Edge.Margin = New System.Windows.Forms.Padding(4)
        Me.cbModelName_Edge.Name = "cbModelName_Edge"
        Me.cbModelName_Edge.Size = New System.Drawing.Size(249, 24)
        Me.cbModelName_Edge.TabIndex = 37
        '
        'chkCaution_Edge
        '
        Me.chkCaution_Edge.AutoSize = True
        Me.chkCaution_Edge.Location = New System.Drawing.Point(185, 279)
        Me.chkCaution_Edge.Margin = New System.Windows.Forms.Padding(4)
        Me.chkCaution_Edge.Name = "chkCaution_Edge"
        Me.chkCaution_Edge.Size = New System.Drawing.Size(115, 21)
        Me.chkCaution_Edge.TabIndex = 52
        Me.chkCaution_Edge.Text = "Caution Zone"
        Me.chkCaution_Edge.UseVisualStyleBackColor = True
        '
        'chkCaution_CL
        '
        Me.chkCaution_CL.AutoSize = True
        Me.chkCaution_CL.Location = New System.Drawing.Point(177, 542)
        Me.chkCaution_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.chkCaution_CL.Name = "chkCaution_CL"
        Me.chkCaution_CL.Size = New System.Drawing.Size(115, 21)
        Me.chkCaution_CL.TabIndex = 59
        Me.chkCaution_CL.Text = "Caution Zone"
        Me.chkCaution_CL.UseVisualStyleBackColor = True
        '
        'tbOffset_CL
        '
        Me.tbOffset_CL.Location = New System.Drawing.Point(195, 500)
        Me.tbOffset_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.tbOffset_CL.Name = "tbOffset_CL"
        Me.tbOffset_CL.Size = New System.Drawing.Size(49, 22)
        Me.tbOffset_CL.TabIndex = 61
        '
        'lblOffset_CL
        '
        Me.lblOffset_CL.AutoSize = True
        Me.lblOffset_CL.Location = New System.Drawing.Point(111, 504)
        Me.lblOffset_CL.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOffset_CL.Name = "lblOffset_CL"
        Me.lblOffset_CL.Size = New System.Drawing.Size(77, 17)
        Me.lblOffset_CL.TabIndex = 60
        Me.lblOffset_CL.Text = "Offset (Pri)"
        '
        'gbOffset_CL
        '
        Me.gbOffset_CL.Controls.Add(Me.rbOffset_CL_R)
        Me.gbOffset_CL.Controls.Add(Me.rbOffset_CL_L)
        Me.gbOffset_CL.Location = New System.Drawing.Point(277, 494)
        Me.gbOffset_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.gbOffset_CL.Name = "gbOffset_CL"
        Me.gbOffset_CL.Padding = New System.Windows.Forms.Padding(4)
        Me.gbOffset_CL.Size = New System.Drawing.Size(105, 48)
        Me.gbOffset_CL.TabIndex = 62
        Me.gbOffset_CL.TabStop = False
        '
        'rbOffset_CL_R
        '
        Me.rbOffset_CL_R.AutoSize = True
        Me.rbOffset_CL_R.Location = New System.Drawing.Point(57, 20)
        Me.rbOffset_CL_R.Margin = New System.Windows.Forms.Padding(4)
        Me.rbOffset_CL_R.Name = "rbOffset_CL_R"
        Me.rbOffset_CL_R.Size = New System.Drawing.Size(39, 21)
        Me.rbOffset_CL_R.TabIndex = 1
        Me.rbOffset_CL_R.TabStop = True
        Me.rbOffset_CL_R.Text = "R"
        Me.rbOffset_CL_R.UseVisualStyleBackColor = True
        '
        'rbOffset_CL_L
        '
        Me.rbOffset_CL_L.AutoSize = True
        Me.rbOffset_CL_L.Location = New System.Drawing.Point(8, 20)
        Me.rbOffset_CL_L.Margin = New System.Windows.Forms.Padding(4)
        Me.rbOffset_CL_L.Name = "rbOffset_CL_L"
        Me.rbOffset_CL_L.Size = New System.Drawing.Size(37, 21)
        Me.rbOffset_CL_L.TabIndex = 0
        Me.rbOffset_CL_L.TabStop = True
        Me.rbOffset_CL_L.Text = "L"
        Me.rbOffset_CL_L.UseVisualStyleBackColor = True
        '
        'lblModelName_Split
        '
        Me.lblModelName_Split.AutoSize = True
        Me.lblModelName_Split.Location = New System.Drawing.Point(21, 103)
        Me.lblModelName_Split.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModelName_Split.Name = "lblModelName_Split"
        Me.lblModelName_Split.Size = New System.Drawing.Size(35, 17)
        Me.lblModelName_Split.TabIndex = 64
        Me.lblModelName_Split.Text = "Split"
        '
        'cbModelName_Split
        '
        Me.cbModelName_Split.FormattingEnabled = True
        Me.cbModelName_Split.Location = New System.Drawing.Point(179, 100)
        Me.cbModelName_Split.Margin = New System.Windows.Forms.Padding(4)
        Me.cbModelName_Split.Name = "cbModelName_Split"
        Me.cbModelName_Split.Size = New System.Drawing.Size(249, 24)
        Me.cbModelName_Split.TabIndex = 63
        '
        'chkCL
        '
        Me.chkCL.AutoSize = True
        Me.chkCL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCL.Location = New System.Drawing.Point(215, 423)
        Me.chkCL.Margin = New System.Windows.Forms.Padding(4)
        Me.chkCL.Name = "chkCL"
        Me.chkCL.Size = New System.Drawing.Size(153, 21)
        Me.chkCL.TabIndex = 65
        Me.chkCL.Text = "Centerline Lights"
        Me.chkCL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCL.UseVisualStyleBackColor = True
        '
        'chkFillGaps
        '
        Me.chkFillGaps.AutoSize = True
        Me.chkFillGaps.Location = New System.Drawing.Point(185, 307)
        Me.chkFillGaps.Margin = New System.Windows.Forms.Padding(4)
        Me.chkFillGaps.Name = "chkFillGaps"
        Me.chkFillGaps.Size = New System.Drawing.Size(185, 21)
        Me.chkFillGaps.TabIndex = 67
        Me.chkFillGaps.Text = "Fill Gaps at Intersections"
        Me.chkFillGaps.UseVisualStyleBackColor = True
        '
        'chkDisplaced_White
        '
        Me.chkDisplaced_White.AutoSize = True
        Me.chkDisplaced_White.Location = New System.Drawing.Point(185, 335)
        Me.chkDisplaced_White.Margin = New System.Windows.Forms.Padding(4)
        Me.chkDisplaced_White.Name = "chkDisplaced_White"
        Me.chkDisplaced_White.Size = New System.Drawing.Size(279, 21)
        Me.chkDisplaced_White.TabIndex = 69
        Me.chkDisplaced_White.Text = "White Displaced Threshold Edge Lights"
        Me.chkDisplaced_White.UseVisualStyleBackColor = True
        '
        'lblEdge
        '
        Me.lblEdge.AutoSize = True
        Me.lblEdge.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEdge.Location = New System.Drawing.Point(258, 226)
        Me.lblEdge.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEdge.Name = "lblEdge"
        Me.lblEdge.Size = New System.Drawing.Size(94, 17)
        Me.lblEdge.TabIndex = 73
        Me.lblEdge.Text = "Edge Lights"
        '
        'lblModelNames
        '
        Me.lblModelNames.AutoSize = True
        Me.lblModelNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelNames.Location = New System.Drawing.Point(213, 25)
        Me.lblModelNames.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModelNames.Name = "lblModelNames"
        Me.lblModelNames.Size = New System.Drawing.Size(59, 17)
        Me.lblModelNames.TabIndex = 96
        Me.lblModelNames.Text = "Models"
        '
        'tbSpacing_CL
        '
        Me.tbSpacing_CL.Location = New System.Drawing.Point(194, 455)
        Me.tbSpacing_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.tbSpacing_CL.Name = "tbSpacing_CL"
        Me.tbSpacing_CL.Size = New System.Drawing.Size(64, 22)
        Me.tbSpacing_CL.TabIndex = 101
        '
        'lblSpacing_CL
        '
        Me.lblSpacing_CL.AutoSize = True
        Me.lblSpacing_CL.Location = New System.Drawing.Point(125, 459)
        Me.lblSpacing_CL.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSpacing_CL.Name = "lblSpacing_CL"
        Me.lblSpacing_CL.Size = New System.Drawing.Size(59, 17)
        Me.lblSpacing_CL.TabIndex = 100
        Me.lblSpacing_CL.Text = "Spacing"
        '
        'chkFirstLight
        '
        Me.chkFirstLight.AutoSize = True
        Me.chkFirstLight.Location = New System.Drawing.Point(185, 364)
        Me.chkFirstLight.Margin = New System.Windows.Forms.Padding(4)
        Me.chkFirstLight.Name = "chkFirstLight"
        Me.chkFirstLight.Size = New System.Drawing.Size(192, 21)
        Me.chkFirstLight.TabIndex = 102
        Me.chkFirstLight.Text = "First Light at Half Spacing"
        Me.chkFirstLight.UseVisualStyleBackColor = True
        '
        'tbCautionLen
        '
        Me.tbCautionLen.Location = New System.Drawing.Point(398, 279)
        Me.tbCautionLen.Margin = New System.Windows.Forms.Padding(4)
        Me.tbCautionLen.Name = "tbCautionLen"
        Me.tbCautionLen.Size = New System.Drawing.Size(64, 22)
        Me.tbCautionLen.TabIndex = 104
        '
        'lblCautionLen
        '
        Me.lblCautionLen.AutoSize = True
        Me.lblCautionLen.Location = New System.Drawing.Point(329, 283)
        Me.lblCautionLen.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCautionLen.Name = "lblCautionLen"
        Me.lblCautionLen.Size = New System.Drawing.Size(59, 17)
        Me.lblCautionLen.TabIndex = 103
        Me.lblCautionLen.Text = "Spacing"
        '
        'cbComplexity
        '
        Me.cbComplexity.FormattingEnabled = True
        Me.cbComplexity.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity.Location = New System.Drawing.Point(188, 189)
        Me.cbComplexity.Margin = New System.Windows.Forms.Padding(4)
        Me.cbComplexity.Name = "cbComplexity"
        Me.cbComplexity.Size = New System.Drawing.Size(167, 24)
        Me.cbComplexity.TabIndex = 126
        Me.cbComplexity.Text = "NORMAL"
        '
        'lblComplexity
        '
        Me.lblComplexity.AutoSize = True
        Me.lblComplexity.Location = New System.Drawing.Point(104, 193)
        Me.lblComplexity.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblComplexity.Name = "lblComplexity"
        Me.lblComplexity.Size = New System.Drawing.Size(75, 17)
        Me.lblComplexity.TabIndex = 125
        Me.lblComplexity.Text = "Complexity"
        '
        'PlaceRwyLights
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(559, 649)
        Me.Controls.Add(Me.cbComplexity)
        Me.Controls.Add(Me.lblComplexity)
        Me.Controls.Add(Me.tbCautionLen)
        Me.Controls.Add(Me.lblCautionLen)
        Me.Controls.Add(Me.chkFirstLight)
        Me.Controls.Add(Me.tbSpacing_CL)
        Me.Controls.Add(Me.lblSpacing_CL)
        Me.Controls.Add(Me.lblModelNames)
        Me.Controls.Add(Me.lblEdge)
        Me.Controls.Add(Me.chkDisplaced_White)
        Me.Controls.Add(Me.chkFillGaps)
        Me.Controls.Add(Me.chkCL)
        Me.Controls.Add(Me.lblModelName_Split)
        Me.Controls.Add(Me.cbModelName_Split)
        Me.Controls.Add(Me.gbOffset_CL)
        Me.Controls.Add(Me.tbOffset_CL)
        Me.Controls.Add(Me.lblOffset_CL)
        Me.Controls.Add(Me.chkCaution_CL)
        Me.Controls.Add(Me.chkCaution_Edge)
        Me.Controls.Add(Me.gbIntensity)
        Me.Controls.Add(Me.lblIntensity)
        Me.Controls.Add(Me.lblModelName_Edge)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.tbSpacing_Edge)
        Me.Controls.Add(Me.lblSpacing_Edge)
        Me.Controls.Add(Me.tbOffset_Edge)
        Me.Controls.Add(Me.lblOffset_Edge)
        Me.Controls.Add(Me.cbModelName_Edge)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "PlaceRwyLights"
        Me.Text = "PlaceRwyLights"
        Me.gbIntensity.ResumeLayout(False)
        Me.gbIntensity.PerformLayout()
        Me.gbOffset_CL.ResumeLayout(False)
        Me.gbOffset_CL.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbIntensity As System.Windows.Forms.GroupBox
    Friend WithEvents rbIntensity_Hi As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntensity_Med As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntensity_Lo As System.Windows.Forms.RadioButton
    Friend WithEvents lblIntensity As System.Windows.Forms.Label
    Friend WithEvents lblModelName_Edge As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents tbSpacing_Edge As System.Windows.Forms.TextBox
    Friend WithEvents lblSpacing_Edge As System.Windows.Forms.Label
    Friend WithEvents tbOffset_Edge As System.Windows.Forms.TextBox
    Friend WithEvents lblOffset_Edge As System.Windows.Forms.Label
    Friend WithEvents cbModelName_Edge As System.Windows.Forms.ComboBox
    Friend WithEvents chkCaution_Edge As System.Windows.Forms.CheckBox
    Friend WithEvents chkCaution_CL As System.Windows.Forms.CheckBox
    Friend WithEvents tbOffset_CL As System.Windows.Forms.TextBox
    Friend WithEvents lblOffset_CL As System.Windows.Forms.Label
    Friend WithEvents gbOffset_CL As System.Windows.Forms.GroupBox
    Friend WithEvents rbOffset_CL_R As System.Windows.Forms.RadioButton
    Friend WithEvents rbOffset_CL_L As System.Windows.Forms.RadioButton
    Friend WithEvents lblModelName_Split As System.Windows.Forms.Label
    Friend WithEvents cbModelName_Split As System.Windows.Forms.ComboBox
    Friend WithEvents chkCL As System.Windows.Forms.CheckBox
    Friend WithEvents chkFillGaps As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplaced_White As System.Windows.Forms.CheckBox
    Friend WithEvents lblEdge As System.Windows.Forms.Label
    Friend WithEvents lblModelNames As System.Windows.Forms.Label
    Friend WithEvents tbSpacing_CL As System.Windows.Forms.TextBox
    Friend WithEvents lblSpacing_CL As System.Windows.Forms.Label
    Friend WithEvents chkFirstLight As System.Windows.Forms.CheckBox
    Friend WithEvents tbCautionLen As System.Windows.Forms.TextBox
    Friend WithEvents lblCautionLen As System.Windows.Forms.Label
    Friend WithEvents cbComplexity As System.Windows.Forms.ComboBox
    Friend WithEvents lblComplexity As System.Windows.Forms.Label
End Class
End Namespace
