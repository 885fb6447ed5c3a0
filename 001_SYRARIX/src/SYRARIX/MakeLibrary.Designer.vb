Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MakeLibrary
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
        Me.tbBaseFileName = New System.Windows.Forms.TextBox
        Me.lblBaseFileName = New System.Windows.Forms.Label
        Me.gbSave = New System.Windows.Forms.GroupBox
        Me.btnGo = New System.Windows.Forms.Button
        Me.lblSave = New System.Windows.Forms.Label
        Me.rbSource_Effects = New System.Windows.Forms.RadioButton
        Me.gbSource = New System.Windows.Forms.GroupBox
        Me.rbSource_Effects_Mipped = New System.Windows.Forms.RadioButton
        Me.rbSource_Bahr = New System.Windows.Forms.RadioButton
        Me.rbSource_BGL_LIGHTs = New System.Windows.Forms.RadioButton
        Me.lblSource = New System.Windows.Forms.Label
        Me.chkKillShadows = New System.Windows.Forms.CheckBox
        Me.gbPCL = New System.Windows.Forms.GroupBox
        Me.tbPCL_AutoOff = New System.Windows.Forms.TextBox
        Me.lblPCL_AutoOff = New System.Windows.Forms.Label
        Me.cbPCL_Trigger = New System.Windows.Forms.ComboBox
        Me.lblPCL_Trigger = New System.Windows.Forms.Label
        Me.tbPCL_Value = New System.Windows.Forms.TextBox
        Me.lblPCL_Value = New System.Windows.Forms.Label
        Me.lblPCL = New System.Windows.Forms.Label
        Me.gbOpHours = New System.Windows.Forms.GroupBox
        Me.chkOpHours_24 = New System.Windows.Forms.CheckBox
        Me.tbOpHours_UTCOffset = New System.Windows.Forms.TextBox
        Me.lblOpHours_UTCOffset = New System.Windows.Forms.Label
        Me.tbOpHours_To = New System.Windows.Forms.TextBox
        Me.lblOpHours_To = New System.Windows.Forms.Label
        Me.tbOpHours_From = New System.Windows.Forms.TextBox
        Me.lblOpHours_From = New System.Windows.Forms.Label
        Me.lblOpHours = New System.Windows.Forms.Label
        Me.lblPath_SceneryFolder = New System.Windows.Forms.Label
        Me.tbPath_SceneryFolder = New System.Windows.Forms.TextBox
        Me.divider_2 = New System.Windows.Forms.Label
        Me.divider_1 = New System.Windows.Forms.Label
        Me.chkLightsOnly = New System.Windows.Forms.CheckBox
        Me.gbSource.SuspendLayout()
        Me.gbPCL.SuspendLayout()
        Me.gbOpHours.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbBaseFileName
        '
        Me.tbBaseFileName.Location = New System.Drawing.Point(271, 367)
        Me.tbBaseFileName.Name = "tbBaseFileName"
        Me.tbBaseFileName.Size = New System.Drawing.Size(132, 20)
        Me.tbBaseFileName.TabIndex = 178
        '
        'lblBaseFileName
        '
        Me.lblBaseFileName.AutoSize = True
        Me.lblBaseFileName.Location = New System.Drawing.Point(130, 369)
        Me.lblBaseFileName.Name = "lblBaseFileName"
        Me.lblBaseFileName.Size = New System.Drawing.Size(135, 13)
        Me.lblBaseFileName.TabIndex = 177
        Me.lblBaseFileName.Text = "Base FileName for Libraries"
        '
        'gbSave
        '
        Me.gbSave.Location = New System.Drawing.Point(141, 30)
        Me.gbSave.Name = "gbSave"
        Me.gbSave.Size = New System.Drawing.Size(392, 42)
        Me.gbSave.TabIndex = 198
        Me.gbSave.TabStop = False
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(187, 501)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(175, 38)
        Me.btnGo.TabIndex = 190
        Me.btnGo.Text = "Create/Save Library"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'lblSave
        '
        Me.lblSave.AutoSize = True
        Me.lblSave.Location = New System.Drawing.Point(54, 46)
        Me.lblSave.Name = "lblSave"
        Me.lblSave.Size = New System.Drawing.Size(81, 13)
        Me.lblSave.TabIndex = 199
        Me.lblSave.Text = "Save Library for"
        '
        'rbSource_Effects
        '
        Me.rbSource_Effects.AutoSize = True
        Me.rbSource_Effects.Location = New System.Drawing.Point(102, 14)
        Me.rbSource_Effects.Name = "rbSource_Effects"
        Me.rbSource_Effects.Size = New System.Drawing.Size(104, 17)
        Me.rbSource_Effects.TabIndex = 2
        Me.rbSource_Effects.Text = "Standard Effects"
        Me.rbSource_Effects.UseVisualStyleBackColor = True
        '
        'gbSource
        '
        Me.gbSource.Controls.Add(Me.rbSource_Effects_Mipped)
        Me.gbSource.Controls.Add(Me.rbSource_Bahr)
        Me.gbSource.Controls.Add(Me.rbSource_Effects)
        Me.gbSource.Controls.Add(Me.rbSource_BGL_LIGHTs)
        Me.gbSource.Location = New System.Drawing.Point(73, 408)
        Me.gbSource.Name = "gbSource"
        Me.gbSource.Size = New System.Drawing.Size(493, 42)
        Me.gbSource.TabIndex = 203
        Me.gbSource.TabStop = False
        '
        'rbSource_Effects_Mipped
        '
        Me.rbSource_Effects_Mipped.AutoSize = True
        Me.rbSource_Effects_Mipped.Location = New System.Drawing.Point(219, 14)
        Me.rbSource_Effects_Mipped.Name = "rbSource_Effects_Mipped"
        Me.rbSource_Effects_Mipped.Size = New System.Drawing.Size(134, 17)
        Me.rbSource_Effects_Mipped.TabIndex = 206
        Me.rbSource_Effects_Mipped.Text = "Inverse-Mipped Effects"
        Me.rbSource_Effects_Mipped.UseVisualStyleBackColor = True
        '
        'rbSource_Bahr
        '
        Me.rbSource_Bahr.AutoSize = True
        Me.rbSource_Bahr.Location = New System.Drawing.Point(363, 14)
        Me.rbSource_Bahr.Name = "rbSource_Bahr"
        Me.rbSource_Bahr.Size = New System.Drawing.Size(111, 17)
        Me.rbSource_Bahr.TabIndex = 205
        Me.rbSource_Bahr.Text = "LOD-Variable Size"
        Me.rbSource_Bahr.UseVisualStyleBackColor = True
        '
        'rbSource_BGL_LIGHTs
        '
        Me.rbSource_BGL_LIGHTs.AutoSize = True
        Me.rbSource_BGL_LIGHTs.Location = New System.Drawing.Point(6, 14)
        Me.rbSource_BGL_LIGHTs.Name = "rbSource_BGL_LIGHTs"
        Me.rbSource_BGL_LIGHTs.Size = New System.Drawing.Size(89, 17)
        Me.rbSource_BGL_LIGHTs.TabIndex = 1
        Me.rbSource_BGL_LIGHTs.Text = "BGL_LIGHTs"
        Me.rbSource_BGL_LIGHTs.UseVisualStyleBackColor = True
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(1, 422)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(67, 13)
        Me.lblSource.TabIndex = 204
        Me.lblSource.Text = "Light Source"
        '
        'chkKillShadows
        '
        Me.chkKillShadows.AutoSize = True
        Me.chkKillShadows.Location = New System.Drawing.Point(143, 476)
        Me.chkKillShadows.Margin = New System.Windows.Forms.Padding(2)
        Me.chkKillShadows.Name = "chkKillShadows"
        Me.chkKillShadows.Size = New System.Drawing.Size(86, 17)
        Me.chkKillShadows.TabIndex = 205
        Me.chkKillShadows.Text = "Kill Shadows"
        Me.chkKillShadows.UseVisualStyleBackColor = True
        '
        'gbPCL
        '
        Me.gbPCL.Controls.Add(Me.tbPCL_AutoOff)
        Me.gbPCL.Controls.Add(Me.lblPCL_AutoOff)
        Me.gbPCL.Controls.Add(Me.cbPCL_Trigger)
        Me.gbPCL.Controls.Add(Me.lblPCL_Trigger)
        Me.gbPCL.Controls.Add(Me.tbPCL_Value)
        Me.gbPCL.Controls.Add(Me.lblPCL_Value)
        Me.gbPCL.Location = New System.Drawing.Point(93, 196)
        Me.gbPCL.Name = "gbPCL"
        Me.gbPCL.Size = New System.Drawing.Size(408, 52)
        Me.gbPCL.TabIndex = 209
        Me.gbPCL.TabStop = False
        '
        'tbPCL_AutoOff
        '
        Me.tbPCL_AutoOff.Location = New System.Drawing.Point(359, 16)
        Me.tbPCL_AutoOff.Name = "tbPCL_AutoOff"
        Me.tbPCL_AutoOff.Size = New System.Drawing.Size(27, 20)
        Me.tbPCL_AutoOff.TabIndex = 137
        '
        'lblPCL_AutoOff
        '
        Me.lblPCL_AutoOff.AutoSize = True
        Me.lblPCL_AutoOff.Location = New System.Drawing.Point(279, 20)
        Me.lblPCL_AutoOff.Name = "lblPCL_AutoOff"
        Me.lblPCL_AutoOff.Size = New System.Drawing.Size(74, 13)
        Me.lblPCL_AutoOff.TabIndex = 138
        Me.lblPCL_AutoOff.Text = "Auto-Off (min.)"
        '
        'cbPCL_Trigger
        '
        Me.cbPCL_Trigger.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbPCL_Trigger.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbPCL_Trigger.FormattingEnabled = True
        Me.cbPCL_Trigger.Location = New System.Drawing.Point(50, 16)
        Me.cbPCL_Trigger.Name = "cbPCL_Trigger"
        Me.cbPCL_Trigger.Size = New System.Drawing.Size(105, 21)
        Me.cbPCL_Trigger.TabIndex = 131
        '
        'lblPCL_Trigger
        '
        Me.lblPCL_Trigger.AutoSize = True
        Me.lblPCL_Trigger.Location = New System.Drawing.Point(6, 20)
        Me.lblPCL_Trigger.Name = "lblPCL_Trigger"
        Me.lblPCL_Trigger.Size = New System.Drawing.Size(40, 13)
        Me.lblPCL_Trigger.TabIndex = 83
        Me.lblPCL_Trigger.Text = "Control"
        '
        'tbPCL_Value
        '
        Me.tbPCL_Value.Location = New System.Drawing.Point(225, 17)
        Me.tbPCL_Value.Name = "tbPCL_Value"
        Me.tbPCL_Value.Size = New System.Drawing.Size(48, 20)
        Me.tbPCL_Value.TabIndex = 18
        '
        'lblPCL_Value
        '
        Me.lblPCL_Value.AutoSize = True
        Me.lblPCL_Value.Location = New System.Drawing.Point(161, 19)
        Me.lblPCL_Value.Name = "lblPCL_Value"
        Me.lblPCL_Value.Size = New System.Drawing.Size(61, 13)
        Me.lblPCL_Value.TabIndex = 53
        Me.lblPCL_Value.Text = "Freq./Code"
        '
        'lblPCL
        '
        Me.lblPCL.AutoSize = True
        Me.lblPCL.Location = New System.Drawing.Point(20, 215)
        Me.lblPCL.Name = "lblPCL"
        Me.lblPCL.Size = New System.Drawing.Size(63, 13)
        Me.lblPCL.TabIndex = 208
        Me.lblPCL.Text = "Pilot Control"
        Me.lblPCL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbOpHours
        '
        Me.gbOpHours.Controls.Add(Me.chkOpHours_24)
        Me.gbOpHours.Controls.Add(Me.tbOpHours_UTCOffset)
        Me.gbOpHours.Controls.Add(Me.lblOpHours_UTCOffset)
        Me.gbOpHours.Controls.Add(Me.tbOpHours_To)
        Me.gbOpHours.Controls.Add(Me.lblOpHours_To)
        Me.gbOpHours.Controls.Add(Me.tbOpHours_From)
        Me.gbOpHours.Controls.Add(Me.lblOpHours_From)
        Me.gbOpHours.Location = New System.Drawing.Point(89, 254)
        Me.gbOpHours.Name = "gbOpHours"
        Me.gbOpHours.Size = New System.Drawing.Size(468, 50)
        Me.gbOpHours.TabIndex = 207
        Me.gbOpHours.TabStop = False
        '
        'chkOpHours_24
        '
        Me.chkOpHours_24.AutoSize = True
        Me.chkOpHours_24.Location = New System.Drawing.Point(8, 18)
        Me.chkOpHours_24.Name = "chkOpHours_24"
        Me.chkOpHours_24.Size = New System.Drawing.Size(58, 17)
        Me.chkOpHours_24.TabIndex = 139
        Me.chkOpHours_24.Text = "24 hrs."
        Me.chkOpHours_24.UseVisualStyleBackColor = True
        '
        'tbOpHours_UTCOffset
        '
        Me.tbOpHours_UTCOffset.Location = New System.Drawing.Point(415, 18)
        Me.tbOpHours_UTCOffset.Name = "tbOpHours_UTCOffset"
        Me.tbOpHours_UTCOffset.Size = New System.Drawing.Size(43, 20)
        Me.tbOpHours_UTCOffset.TabIndex = 137
        '
        'lblOpHours_UTCOffset
        '
        Me.lblOpHours_UTCOffset.AutoSize = True
        Me.lblOpHours_UTCOffset.Location = New System.Drawing.Point(332, 21)
        Me.lblOpHours_UTCOffset.Name = "lblOpHours_UTCOffset"
        Me.lblOpHours_UTCOffset.Size = New System.Drawing.Size(81, 13)
        Me.lblOpHours_UTCOffset.TabIndex = 138
        Me.lblOpHours_UTCOffset.Text = "UTC Offset (hr.)"
        '
        'tbOpHours_To
        '
        Me.tbOpHours_To.Location = New System.Drawing.Point(263, 19)
        Me.tbOpHours_To.Name = "tbOpHours_To"
        Me.tbOpHours_To.Size = New System.Drawing.Size(43, 20)
        Me.tbOpHours_To.TabIndex = 134
        '
        'lblOpHours_To
        '
        Me.lblOpHours_To.AutoSize = True
        Me.lblOpHours_To.Location = New System.Drawing.Point(221, 22)
        Me.lblOpHours_To.Name = "lblOpHours_To"
        Me.lblOpHours_To.Size = New System.Drawing.Size(28, 13)
        Me.lblOpHours_To.TabIndex = 136
        Me.lblOpHours_To.Text = "Until"
        '
        'tbOpHours_From
        '
        Me.tbOpHours_From.Location = New System.Drawing.Point(167, 18)
        Me.tbOpHours_From.Name = "tbOpHours_From"
        Me.tbOpHours_From.Size = New System.Drawing.Size(48, 20)
        Me.tbOpHours_From.TabIndex = 133
        '
        'lblOpHours_From
        '
        Me.lblOpHours_From.AutoSize = True
        Me.lblOpHours_From.Location = New System.Drawing.Point(85, 20)
        Me.lblOpHours_From.Name = "lblOpHours_From"
        Me.lblOpHours_From.Size = New System.Drawing.Size(82, 13)
        Me.lblOpHours_From.TabIndex = 135
        Me.lblOpHours_From.Text = "-- OR --      From"
        '
        'lblOpHours
        '
        Me.lblOpHours.AutoSize = True
        Me.lblOpHours.Location = New System.Drawing.Point(-2, 273)
        Me.lblOpHours.Name = "lblOpHours"
        Me.lblOpHours.Size = New System.Drawing.Size(83, 13)
        Me.lblOpHours.TabIndex = 206
        Me.lblOpHours.Text = "Airport Operates"
        Me.lblOpHours.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPath_SceneryFolder
        '
        Me.lblPath_SceneryFolder.AutoSize = True
        Me.lblPath_SceneryFolder.Location = New System.Drawing.Point(160, 84)
        Me.lblPath_SceneryFolder.Name = "lblPath_SceneryFolder"
        Me.lblPath_SceneryFolder.Size = New System.Drawing.Size(271, 13)
        Me.lblPath_SceneryFolder.TabIndex = 213
        Me.lblPath_SceneryFolder.Text = "Scenery Folder Path (may be relative to Addon Scenery)"
        '
        'tbPath_SceneryFolder
        '
        Me.tbPath_SceneryFolder.Location = New System.Drawing.Point(87, 109)
        Me.tbPath_SceneryFolder.Name = "tbPath_SceneryFolder"
        Me.tbPath_SceneryFolder.Size = New System.Drawing.Size(599, 20)
        Me.tbPath_SceneryFolder.TabIndex = 212
        '
        'divider_2
        '
        Me.divider_2.AutoSize = True
        Me.divider_2.Location = New System.Drawing.Point(56, 304)
        Me.divider_2.Name = "divider_2"
        Me.divider_2.Size = New System.Drawing.Size(457, 13)
        Me.divider_2.TabIndex = 211
        Me.divider_2.Text = "___________________________________________________________________________"
        '
        'divider_1
        '
        Me.divider_1.AutoSize = True
        Me.divider_1.Location = New System.Drawing.Point(109, 171)
        Me.divider_1.Name = "divider_1"
        Me.divider_1.Size = New System.Drawing.Size(457, 13)
        Me.divider_1.TabIndex = 210
        Me.divider_1.Text = "___________________________________________________________________________"
        '
        'chkLightsOnly
        '
        Me.chkLightsOnly.AutoSize = True
        Me.chkLightsOnly.Location = New System.Drawing.Point(404, 476)
        Me.chkLightsOnly.Margin = New System.Windows.Forms.Padding(2)
        Me.chkLightsOnly.Name = "chkLightsOnly"
        Me.chkLightsOnly.Size = New System.Drawing.Size(78, 17)
        Me.chkLightsOnly.TabIndex = 214
        Me.chkLightsOnly.Text = "Lights Only"
        Me.chkLightsOnly.UseVisualStyleBackColor = True
        '
        'MakeLibrary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(715, 571)
        Me.Controls.Add(Me.chkLightsOnly)
        Me.Controls.Add(Me.lblPath_SceneryFolder)
        Me.Controls.Add(Me.tbPath_SceneryFolder)
        Me.Controls.Add(Me.divider_2)
        Me.Controls.Add(Me.divider_1)
        Me.Controls.Add(Me.gbPCL)
        Me.Controls.Add(Me.lblPCL)
        Me.Controls.Add(Me.gbOpHours)
        Me.Controls.Add(Me.lblOpHours)
        Me.Controls.Add(Me.chkKillShadows)
        Me.Controls.Add(Me.lblSource)
        Me.Controls.Add(Me.gbSource)
        Me.Controls.Add(Me.lblSave)
        Me.Controls.Add(Me.gbSave)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.tbBaseFileName)
        Me.Controls.Add(Me.lblBaseFileName)
        Me.Name = "MakeLibrary"
        Me.Text = "s"
        Me.gbSource.ResumeLayout(False)
        Me.gbSource.PerformLayout()
        Me.gbPCL.ResumeLayout(False)
        Me.gbPCL.PerformLayout()
        Me.gbOpHours.ResumeLayout(False)
        Me.gbOpHours.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbBaseFileName As System.Windows.Forms.TextBox
    Friend WithEvents lblBaseFileName As System.Windows.Forms.Label
    Friend WithEvents gbSave As System.Windows.Forms.GroupBox
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents lblSave As System.Windows.Forms.Label
    Friend WithEvents rbSource_Effects As System.Windows.Forms.RadioButton
    Friend WithEvents gbSource As System.Windows.Forms.GroupBox
    Friend WithEvents rbSource_BGL_LIGHTs As System.Windows.Forms.RadioButton
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents rbSource_Bahr As System.Windows.Forms.RadioButton
    Friend WithEvents chkKillShadows As System.Windows.Forms.CheckBox
    Friend WithEvents rbSource_Effects_Mipped As System.Windows.Forms.RadioButton
    Friend WithEvents gbPCL As System.Windows.Forms.GroupBox
    Friend WithEvents tbPCL_AutoOff As System.Windows.Forms.TextBox
    Friend WithEvents lblPCL_AutoOff As System.Windows.Forms.Label
    Friend WithEvents cbPCL_Trigger As System.Windows.Forms.ComboBox
    Friend WithEvents lblPCL_Trigger As System.Windows.Forms.Label
    Friend WithEvents tbPCL_Value As System.Windows.Forms.TextBox
    Friend WithEvents lblPCL_Value As System.Windows.Forms.Label
    Friend WithEvents lblPCL As System.Windows.Forms.Label
    Friend WithEvents gbOpHours As System.Windows.Forms.GroupBox
    Friend WithEvents chkOpHours_24 As System.Windows.Forms.CheckBox
    Friend WithEvents tbOpHours_UTCOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblOpHours_UTCOffset As System.Windows.Forms.Label
    Friend WithEvents tbOpHours_To As System.Windows.Forms.TextBox
    Friend WithEvents lblOpHours_To As System.Windows.Forms.Label
    Friend WithEvents tbOpHours_From As System.Windows.Forms.TextBox
    Friend WithEvents lblOpHours_From As System.Windows.Forms.Label
    Friend WithEvents lblOpHours As System.Windows.Forms.Label
    Friend WithEvents lblPath_SceneryFolder As System.Windows.Forms.Label
    Friend WithEvents tbPath_SceneryFolder As System.Windows.Forms.TextBox
    Friend WithEvents divider_2 As System.Windows.Forms.Label
    Friend WithEvents divider_1 As System.Windows.Forms.Label
    Friend WithEvents chkLightsOnly As System.Windows.Forms.CheckBox
End Class
End Namespace
