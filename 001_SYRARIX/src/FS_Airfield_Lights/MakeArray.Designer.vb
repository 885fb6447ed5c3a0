Namespace FS_Airfield_Lights
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MakeArray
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
        Me.tbPath_Def = New System.Windows.Forms.TextBox
        Me.btnSelect_Def = New System.Windows.Forms.Button
        Me.btnGo = New System.Windows.Forms.Button
        Me.lblPath_Def = New System.Windows.Forms.Label
        Me.cbComplexity = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnSelect_Folder_Save_PV2 = New System.Windows.Forms.Button
        Me.tbPath_Folder_Save_PV2 = New System.Windows.Forms.TextBox
        Me.btnSelect_Folder_Save_FS9 = New System.Windows.Forms.Button
        Me.tbPath_Folder_Save_FS9 = New System.Windows.Forms.TextBox
        Me.btnSelect_Folder_Save_FSX = New System.Windows.Forms.Button
        Me.tbPath_Folder_Save_FSX = New System.Windows.Forms.TextBox
        Me.btnSelect_Folder_Save_P3D = New System.Windows.Forms.Button
        Me.tbPath_Folder_Save_P3D = New System.Windows.Forms.TextBox
        Me.chkSave_FS9 = New System.Windows.Forms.CheckBox
        Me.chkSave_PV2 = New System.Windows.Forms.CheckBox
        Me.chkSave_P3D = New System.Windows.Forms.CheckBox
        Me.chkSave_FSX = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'tbPath_Def
        '
        Me.tbPath_Def.Location = New System.Drawing.Point(25, 31)
        Me.tbPath_Def.Name = "tbPath_Def"
        Me.tbPath_Def.Size = New System.Drawing.Size(536, 20)
        Me.tbPath_Def.TabIndex = 0
        '
        'btnSelect_Def
        '
        Me.btnSelect_Def.Location = New System.Drawing.Point(578, 26)
        Me.btnSelect_Def.Name = "btnSelect_Def"
        Me.btnSelect_Def.Size = New System.Drawing.Size(84, 29)
        Me.btnSelect_Def.TabIndex = 1
        Me.btnSelect_Def.Text = "Select"
        Me.btnSelect_Def.UseVisualStyleBackColor = True
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(294, 252)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(100, 36)
        Me.btnGo.TabIndex = 2
        Me.btnGo.Text = "Make Array"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'lblPath_Def
        '
        Me.lblPath_Def.AutoSize = True
        Me.lblPath_Def.Location = New System.Drawing.Point(222, 15)
        Me.lblPath_Def.Name = "lblPath_Def"
        Me.lblPath_Def.Size = New System.Drawing.Size(100, 13)
        Me.lblPath_Def.TabIndex = 3
        Me.lblPath_Def.Text = "Array Definition File "
        '
        'cbComplexity
        '
        Me.cbComplexity.FormattingEnabled = True
        Me.cbComplexity.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity.Location = New System.Drawing.Point(268, 70)
        Me.cbComplexity.Name = "cbComplexity"
        Me.cbComplexity.Size = New System.Drawing.Size(126, 21)
        Me.cbComplexity.TabIndex = 124
        Me.cbComplexity.Text = "NORMAL"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(205, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 123
        Me.Label2.Text = "Complexity"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(255, 105)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 13)
        Me.Label1.TabIndex = 161
        Me.Label1.Text = "Scenery Save Folders"
        '
        'btnSelect_Folder_Save_PV2
        '
        Me.btnSelect_Folder_Save_PV2.Location = New System.Drawing.Point(578, 213)
        Me.btnSelect_Folder_Save_PV2.Name = "btnSelect_Folder_Save_PV2"
        Me.btnSelect_Folder_Save_PV2.Size = New System.Drawing.Size(84, 24)
        Me.btnSelect_Folder_Save_PV2.TabIndex = 160
        Me.btnSelect_Folder_Save_PV2.Text = "Select"
        Me.btnSelect_Folder_Save_PV2.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_PV2
        '
        Me.tbPath_Folder_Save_PV2.Location = New System.Drawing.Point(89, 218)
        Me.tbPath_Folder_Save_PV2.Name = "tbPath_Folder_Save_PV2"
        Me.tbPath_Folder_Save_PV2.Size = New System.Drawing.Size(472, 20)
        Me.tbPath_Folder_Save_PV2.TabIndex = 159
        '
        'btnSelect_Folder_Save_FS9
        '
        Me.btnSelect_Folder_Save_FS9.Location = New System.Drawing.Point(579, 123)
        Me.btnSelect_Folder_Save_FS9.Name = "btnSelect_Folder_Save_FS9"
        Me.btnSelect_Folder_Save_FS9.Size = New System.Drawing.Size(83, 24)
        Me.btnSelect_Folder_Save_FS9.TabIndex = 158
        Me.btnSelect_Folder_Save_FS9.Text = "Select"
        Me.btnSelect_Folder_Save_FS9.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_FS9
        '
        Me.tbPath_Folder_Save_FS9.Location = New System.Drawing.Point(91, 130)
        Me.tbPath_Folder_Save_FS9.Name = "tbPath_Folder_Save_FS9"
        Me.tbPath_Folder_Save_FS9.Size = New System.Drawing.Size(470, 20)
        Me.tbPath_Folder_Save_FS9.TabIndex = 157
        '
        'btnSelect_Folder_Save_FSX
        '
        Me.btnSelect_Folder_Save_FSX.Location = New System.Drawing.Point(578, 153)
        Me.btnSelect_Folder_Save_FSX.Name = "btnSelect_Folder_Save_FSX"
        Me.btnSelect_Folder_Save_FSX.Size = New System.Drawing.Size(84, 24)
        Me.btnSelect_Folder_Save_FSX.TabIndex = 156
        Me.btnSelect_Folder_Save_FSX.Text = "Select"
        Me.btnSelect_Folder_Save_FSX.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_FSX
        '
        Me.tbPath_Folder_Save_FSX.Location = New System.Drawing.Point(91, 158)
        Me.tbPath_Folder_Save_FSX.Name = "tbPath_Folder_Save_FSX"
        Me.tbPath_Folder_Save_FSX.Size = New System.Drawing.Size(470, 20)
        Me.tbPath_Folder_Save_FSX.TabIndex = 155
        '
        'btnSelect_Folder_Save_P3D
        '
        Me.btnSelect_Folder_Save_P3D.Location = New System.Drawing.Point(578, 183)
        Me.btnSelect_Folder_Save_P3D.Name = "btnSelect_Folder_Save_P3D"
        Me.btnSelect_Folder_Save_P3D.Size = New System.Drawing.Size(84, 22)
        Me.btnSelect_Folder_Save_P3D.TabIndex = 154
        Me.btnSelect_Folder_Save_P3D.Text = "Select"
        Me.btnSelect_Folder_Save_P3D.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_P3D
        '
        Me.tbPath_Folder_Save_P3D.Location = New System.Drawing.Point(91, 187)
        Me.tbPath_Folder_Save_P3D.Name = "tbPath_Folder_Save_P3D"
        Me.tbPath_Folder_Save_P3D.Size = New System.Drawing.Size(470, 20)
        Me.tbPath_Folder_Save_P3D.TabIndex = 153
        '
        'chkSave_FS9
        '
        Me.chkSave_FS9.AutoSize = True
        Me.chkSave_FS9.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSave_FS9.Location = New System.Drawing.Point(32, 132)
        Me.chkSave_FS9.Name = "chkSave_FS9"
        Me.chkSave_FS9.Size = New System.Drawing.Size(45, 17)
        Me.chkSave_FS9.TabIndex = 162
        Me.chkSave_FS9.Text = "FS9"
        Me.chkSave_FS9.UseVisualStyleBackColor = True
        '
        'chkSave_PV2
        '
        Me.chkSave_PV2.AutoSize = True
        Me.chkSave_PV2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSave_PV2.Location = New System.Drawing.Point(20, 218)
        Me.chkSave_PV2.Name = "chkSave_PV2"
        Me.chkSave_PV2.Size = New System.Drawing.Size(59, 17)
        Me.chkSave_PV2.TabIndex = 163
        Me.chkSave_PV2.Text = "P3Dv2"
        Me.chkSave_PV2.UseVisualStyleBackColor = True
        '
        'chkSave_P3D
        '
        Me.chkSave_P3D.AutoSize = True
        Me.chkSave_P3D.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSave_P3D.Location = New System.Drawing.Point(32, 187)
        Me.chkSave_P3D.Name = "chkSave_P3D"
        Me.chkSave_P3D.Size = New System.Drawing.Size(47, 17)
        Me.chkSave_P3D.TabIndex = 164
        Me.chkSave_P3D.Text = "P3D"
        Me.chkSave_P3D.UseVisualStyleBackColor = True
        '
        'chkSave_FSX
        '
        Me.chkSave_FSX.AutoSize = True
        Me.chkSave_FSX.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSave_FSX.Location = New System.Drawing.Point(32, 158)
        Me.chkSave_FSX.Name = "chkSave_FSX"
        Me.chkSave_FSX.Size = New System.Drawing.Size(46, 17)
        Me.chkSave_FSX.TabIndex = 165
        Me.chkSave_FSX.Text = "FSX"
        Me.chkSave_FSX.UseVisualStyleBackColor = True
        '
        'MakeArray
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(686, 310)
        Me.Controls.Add(Me.chkSave_FSX)
        Me.Controls.Add(Me.chkSave_P3D)
        Me.Controls.Add(Me.chkSave_PV2)
        Me.Controls.Add(Me.chkSave_FS9)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSelect_Folder_Save_PV2)
        Me.Controls.Add(Me.tbPath_Folder_Save_PV2)
        Me.Controls.Add(Me.btnSelect_Folder_Save_FS9)
        Me.Controls.Add(Me.tbPath_Folder_Save_FS9)
        Me.Controls.Add(Me.btnSelect_Folder_Save_FSX)
        Me.Controls.Add(Me.tbPath_Folder_Save_FSX)
        Me.Controls.Add(Me.btnSelect_Folder_Save_P3D)
        Me.Controls.Add(Me.tbPath_Folder_Save_P3D)
        Me.Controls.Add(Me.cbComplexity)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblPath_Def)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.btnSelect_Def)
        Me.Controls.Add(Me.tbPath_Def)
        Me.Name = "MakeArray"
        Me.Text = "MakeArray"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbPath_Def As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Def As System.Windows.Forms.Button
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents lblPath_Def As System.Windows.Forms.Label
    Friend WithEvents cbComplexity As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSelect_Folder_Save_PV2 As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_PV2 As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Folder_Save_FS9 As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_FS9 As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Folder_Save_FSX As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_FSX As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Folder_Save_P3D As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_P3D As System.Windows.Forms.TextBox
    Friend WithEvents chkSave_FS9 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSave_PV2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSave_P3D As System.Windows.Forms.CheckBox
    Friend WithEvents chkSave_FSX As System.Windows.Forms.CheckBox
End Class
End Namespace
