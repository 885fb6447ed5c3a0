Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlacePAPI_VASI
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
        Me.btnGo = New System.Windows.Forms.Button
        Me.cbConfig = New System.Windows.Forms.ComboBox
        Me.tbOffset_FromEnd = New System.Windows.Forms.TextBox
        Me.lblOffset_FromEnd = New System.Windows.Forms.Label
        Me.tbOffset_FromEdge = New System.Windows.Forms.TextBox
        Me.lblOffset_FromEdge = New System.Windows.Forms.Label
        Me.tbSpacing_Rows = New System.Windows.Forms.TextBox
        Me.lblSpacing_Rows = New System.Windows.Forms.Label
        Me.tbSpacing_Lights = New System.Windows.Forms.TextBox
        Me.lblSpacing_Lights = New System.Windows.Forms.Label
        Me.tbGlideslope = New System.Windows.Forms.TextBox
        Me.lblGlideslope = New System.Windows.Forms.Label
        Me.chkRight = New System.Windows.Forms.CheckBox
        Me.chkLeft = New System.Windows.Forms.CheckBox
        Me.lblConfig = New System.Windows.Forms.Label
        Me.btnCursor = New System.Windows.Forms.Button
        Me.btnAC = New System.Windows.Forms.Button
        Me.lblSide = New System.Windows.Forms.Label
        Me.lblPositionAt = New System.Windows.Forms.Label
        Me.lblOr = New System.Windows.Forms.Label
        Me.chkTVASI_Red = New System.Windows.Forms.CheckBox
        Me.lblEnd = New System.Windows.Forms.Label
        Me.gbEnd = New System.Windows.Forms.GroupBox
        Me.rbEnd_Sec = New System.Windows.Forms.RadioButton
        Me.rbEnd_Pri = New System.Windows.Forms.RadioButton
        Me.cbComplexity = New System.Windows.Forms.ComboBox
        Me.lblComplexity = New System.Windows.Forms.Label
        Me.gbEnd.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(170, 321)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(141, 30)
        Me.btnGo.TabIndex = 32
        Me.btnGo.Text = "Place Lights"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'cbConfig
        '
        Me.cbConfig.FormattingEnabled = True
        Me.cbConfig.Location = New System.Drawing.Point(151, 83)
        Me.cbConfig.Name = "cbConfig"
        Me.cbConfig.Size = New System.Drawing.Size(177, 21)
        Me.cbConfig.TabIndex = 212
        '
        'tbOffset_FromEnd
        '
        Me.tbOffset_FromEnd.Location = New System.Drawing.Point(297, 202)
        Me.tbOffset_FromEnd.Name = "tbOffset_FromEnd"
        Me.tbOffset_FromEnd.Size = New System.Drawing.Size(64, 20)
        Me.tbOffset_FromEnd.TabIndex = 221
        '
        'lblOffset_FromEnd
        '
        Me.lblOffset_FromEnd.AutoSize = True
        Me.lblOffset_FromEnd.Location = New System.Drawing.Point(212, 206)
        Me.lblOffset_FromEnd.Name = "lblOffset_FromEnd"
        Me.lblOffset_FromEnd.Size = New System.Drawing.Size(47, 13)
        Me.lblOffset_FromEnd.TabIndex = 220
        Me.lblOffset_FromEnd.Text = "and End"
        '
        'tbOffset_FromEdge
        '
        Me.tbOffset_FromEdge.Location = New System.Drawing.Point(165, 202)
        Me.tbOffset_FromEdge.Name = "tbOffset_FromEdge"
        Me.tbOffset_FromEdge.Size = New System.Drawing.Size(30, 20)
        Me.tbOffset_FromEdge.TabIndex = 219
        '
        'lblOffset_FromEdge
        '
        Me.lblOffset_FromEdge.AutoSize = True
        Me.lblOffset_FromEdge.Location = New System.Drawing.Point(66, 204)
        Me.lblOffset_FromEdge.Name = "lblOffset_FromEdge"
        Me.lblOffset_FromEdge.Size = New System.Drawing.Size(86, 13)
        Me.lblOffset_FromEdge.TabIndex = 218
        Me.lblOffset_FromEdge.Text = "Offset from Edge"
        '
        'tbSpacing_Rows
        '
        Me.tbSpacing_Rows.Location = New System.Drawing.Point(290, 254)
        Me.tbSpacing_Rows.Name = "tbSpacing_Rows"
        Me.tbSpacing_Rows.Size = New System.Drawing.Size(64, 20)
        Me.tbSpacing_Rows.TabIndex = 217
        '
        'lblSpacing_Rows
        '
        Me.lblSpacing_Rows.AutoSize = True
        Me.lblSpacing_Rows.Location = New System.Drawing.Point(234, 258)
        Me.lblSpacing_Rows.Name = "lblSpacing_Rows"
        Me.lblSpacing_Rows.Size = New System.Drawing.Size(49, 13)
        Me.lblSpacing_Rows.TabIndex = 216
        Me.lblSpacing_Rows.Text = "and Bars"
        '
        'tbSpacing_Lights
        '
        Me.tbSpacing_Lights.Location = New System.Drawing.Point(153, 254)
        Me.tbSpacing_Lights.Name = "tbSpacing_Lights"
        Me.tbSpacing_Lights.Size = New System.Drawing.Size(64, 20)
        Me.tbSpacing_Lights.TabIndex = 215
        '
        'lblSpacing_Lights
        '
        Me.lblSpacing_Lights.AutoSize = True
        Me.lblSpacing_Lights.Location = New System.Drawing.Point(74, 258)
        Me.lblSpacing_Lights.Name = "lblSpacing_Lights"
        Me.lblSpacing_Lights.Size = New System.Drawing.Size(83, 13)
        Me.lblSpacing_Lights.TabIndex = 214
        Me.lblSpacing_Lights.Text = "Spacing - Lights"
        '
        'tbGlideslope
        '
        Me.tbGlideslope.Location = New System.Drawing.Point(152, 288)
        Me.tbGlideslope.Name = "tbGlideslope"
        Me.tbGlideslope.Size = New System.Drawing.Size(64, 20)
        Me.tbGlideslope.TabIndex = 225
        '
        'lblGlideslope
        '
        Me.lblGlideslope.AutoSize = True
        Me.lblGlideslope.Location = New System.Drawing.Point(66, 292)
        Me.lblGlideslope.Name = "lblGlideslope"
        Me.lblGlideslope.Size = New System.Drawing.Size(83, 13)
        Me.lblGlideslope.TabIndex = 224
        Me.lblGlideslope.Text = "Glideslope (deg)"
        '
        'chkRight
        '
        Me.chkRight.AutoSize = True
        Me.chkRight.Location = New System.Drawing.Point(217, 115)
        Me.chkRight.Name = "chkRight"
        Me.chkRight.Size = New System.Drawing.Size(51, 17)
        Me.chkRight.TabIndex = 227
        Me.chkRight.Text = "Right"
        Me.chkRight.UseVisualStyleBackColor = True
        '
        'chkLeft
        '
        Me.chkLeft.AutoSize = True
        Me.chkLeft.Location = New System.Drawing.Point(148, 115)
        Me.chkLeft.Name = "chkLeft"
        Me.chkLeft.Size = New System.Drawing.Size(44, 17)
        Me.chkLeft.TabIndex = 226
        Me.chkLeft.Text = "Left"
        Me.chkLeft.UseVisualStyleBackColor = True
        '
        'lblConfig
        '
        Me.lblConfig.AutoSize = True
        Me.lblConfig.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConfig.Location = New System.Drawing.Point(56, 91)
        Me.lblConfig.Name = "lblConfig"
        Me.lblConfig.Size = New System.Drawing.Size(69, 13)
        Me.lblConfig.TabIndex = 228
        Me.lblConfig.Text = "Configuration"
        '
        'btnCursor
        '
        Me.btnCursor.Location = New System.Drawing.Point(146, 146)
        Me.btnCursor.Name = "btnCursor"
        Me.btnCursor.Size = New System.Drawing.Size(82, 22)
        Me.btnCursor.TabIndex = 229
        Me.btnCursor.Text = "Cursor"
        Me.btnCursor.UseVisualStyleBackColor = True
        '
        'btnAC
        '
        Me.btnAC.Location = New System.Drawing.Point(249, 146)
        Me.btnAC.Name = "btnAC"
        Me.btnAC.Size = New System.Drawing.Size(91, 22)
        Me.btnAC.TabIndex = 230
        Me.btnAC.Text = "User A/C"
        Me.btnAC.UseVisualStyleBackColor = True
        '
        'lblSide
        '
        Me.lblSide.AutoSize = True
        Me.lblSide.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSide.Location = New System.Drawing.Point(97, 115)
        Me.lblSide.Name = "lblSide"
        Me.lblSide.Size = New System.Drawing.Size(28, 13)
        Me.lblSide.TabIndex = 231
        Me.lblSide.Text = "Side"
        '
        'lblPositionAt
        '
        Me.lblPositionAt.AutoSize = True
        Me.lblPositionAt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPositionAt.Location = New System.Drawing.Point(78, 155)
        Me.lblPositionAt.Name = "lblPositionAt"
        Me.lblPositionAt.Size = New System.Drawing.Size(56, 13)
        Me.lblPositionAt.TabIndex = 232
        Me.lblPositionAt.Text = "Position at"
        '
        'lblOr
        '
        Me.lblOr.AutoSize = True
        Me.lblOr.Location = New System.Drawing.Point(214, 176)
        Me.lblOr.Name = "lblOr"
        Me.lblOr.Size = New System.Drawing.Size(28, 13)
        Me.lblOr.TabIndex = 233
        Me.lblOr.Text = "- or -"
        '
        'chkTVASI_Red
        '
        Me.chkTVASI_Red.AutoSize = True
        Me.chkTVASI_Red.Location = New System.Drawing.Point(237, 288)
        Me.chkTVASI_Red.Name = "chkTVASI_Red"
        Me.chkTVASI_Red.Size = New System.Drawing.Size(113, 17)
        Me.chkTVASI_Red.TabIndex = 234
        Me.chkTVASI_Red.Text = "TVASI shows Red"
        Me.chkTVASI_Red.UseVisualStyleBackColor = True
        '
        'lblEnd
        '
        Me.lblEnd.AutoSize = True
        Me.lblEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnd.Location = New System.Drawing.Point(121, 19)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Size = New System.Drawing.Size(29, 13)
        Me.lblEnd.TabIndex = 19
        Me.lblEnd.Text = "End:"
        '
        'gbEnd
        '
        Me.gbEnd.Controls.Add(Me.rbEnd_Sec)
        Me.gbEnd.Controls.Add(Me.rbEnd_Pri)
        Me.gbEnd.Location = New System.Drawing.Point(157, 3)
        Me.gbEnd.Name = "gbEnd"
        Me.gbEnd.Size = New System.Drawing.Size(154, 39)
        Me.gbEnd.TabIndex = 235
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
        Me.rbEnd_Sec.TabStop = True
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
        Me.rbEnd_Pri.TabStop = True
        Me.rbEnd_Pri.Text = "Primary"
        Me.rbEnd_Pri.UseVisualStyleBackColor = True
        '
        'cbComplexity
        '
        Me.cbComplexity.FormattingEnabled = True
        Me.cbComplexity.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity.Location = New System.Drawing.Point(159, 50)
        Me.cbComplexity.Name = "cbComplexity"
        Me.cbComplexity.Size = New System.Drawing.Size(126, 21)
        Me.cbComplexity.TabIndex = 237
        Me.cbComplexity.Text = "NORMAL"
        '
        'lblComplexity
        '
        Me.lblComplexity.AutoSize = True
        Me.lblComplexity.Location = New System.Drawing.Point(97, 56)
        Me.lblComplexity.Name = "lblComplexity"
        Me.lblComplexity.Size = New System.Drawing.Size(57, 13)
        Me.lblComplexity.TabIndex = 236
        Me.lblComplexity.Text = "Complexity"
        '
        'PlacePAPI_VASI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 362)
        Me.Controls.Add(Me.cbComplexity)
        Me.Controls.Add(Me.lblComplexity)
        Me.Controls.Add(Me.gbEnd)
        Me.Controls.Add(Me.chkTVASI_Red)
        Me.Controls.Add(Me.lblOr)
        Me.Controls.Add(Me.lblPositionAt)
        Me.Controls.Add(Me.lblSide)
        Me.Controls.Add(Me.btnAC)
        Me.Controls.Add(Me.btnCursor)
        Me.Controls.Add(Me.lblConfig)
        Me.Controls.Add(Me.chkRight)
        Me.Controls.Add(Me.chkLeft)
        Me.Controls.Add(Me.tbGlideslope)
        Me.Controls.Add(Me.lblGlideslope)
        Me.Controls.Add(Me.tbOffset_FromEnd)
        Me.Controls.Add(Me.lblOffset_FromEnd)
        Me.Controls.Add(Me.tbOffset_FromEdge)
        Me.Controls.Add(Me.lblOffset_FromEdge)
        Me.Controls.Add(Me.tbSpacing_Rows)
        Me.Controls.Add(Me.lblSpacing_Rows)
        Me.Controls.Add(Me.tbSpacing_Lights)
        Me.Controls.Add(Me.lblSpacing_Lights)
        Me.Controls.Add(Me.cbConfig)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lblEnd)
        Me.Name = "PlacePAPI_VASI"
        Me.Text = "Place PAPI/VASI"
        Me.gbEnd.ResumeLayout(False)
        Me.gbEnd.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents cbConfig As System.Windows.Forms.ComboBox
    Friend WithEvents tbOffset_FromEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblOffset_FromEnd As System.Windows.Forms.Label
    Friend WithEvents tbOffset_FromEdge As System.Windows.Forms.TextBox
    Friend WithEvents lblOffset_FromEdge As System.Windows.Forms.Label
    Friend WithEvents tbSpacing_Rows As System.Windows.Forms.TextBox
    Friend WithEvents lblSpacing_Rows As System.Windows.Forms.Label
    Friend WithEvents tbSpacing_Lights As System.Windows.Forms.TextBox
    Friend WithEvents lblSpacing_Lights As System.Windows.Forms.Label
    Friend WithEvents tbGlideslope As System.Windows.Forms.TextBox
    Friend WithEvents lblGlideslope As System.Windows.Forms.Label
    Friend WithEvents chkRight As System.Windows.Forms.CheckBox
    Friend WithEvents chkLeft As System.Windows.Forms.CheckBox
    Friend WithEvents lblConfig As System.Windows.Forms.Label
    Friend WithEvents btnCursor As System.Windows.Forms.Button
    Friend WithEvents btnAC As System.Windows.Forms.Button
    Friend WithEvents lblSide As System.Windows.Forms.Label
    Friend WithEvents lblPositionAt As System.Windows.Forms.Label
    Friend WithEvents lblOr As System.Windows.Forms.Label
    Friend WithEvents chkTVASI_Red As System.Windows.Forms.CheckBox
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents gbEnd As System.Windows.Forms.GroupBox
    Friend WithEvents rbEnd_Sec As System.Windows.Forms.RadioButton
    Friend WithEvents rbEnd_Pri As System.Windows.Forms.RadioButton
    Friend WithEvents cbComplexity As System.Windows.Forms.ComboBox
    Friend WithEvents lblComplexity As System.Windows.Forms.Label
End Class
End Namespace
