Namespace FS_Airfield_Lights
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
        Me.btnGo = New System.Windows.Forms.Button()
        Me.lbModels_FS9 = New System.Windows.Forms.CheckedListBox()
        Me.lbModels_FSX = New System.Windows.Forms.CheckedListBox()
        Me.lblFS9 = New System.Windows.Forms.Label()
        Me.lblFSX = New System.Windows.Forms.Label()
        Me.btnUncheck = New System.Windows.Forms.Button()
        Me.lblPath_Save_Folders = New System.Windows.Forms.Label()
        Me.gbSave = New System.Windows.Forms.GroupBox()
        Me.rbSave_PV2 = New System.Windows.Forms.RadioButton()
        Me.rbSave_P3D = New System.Windows.Forms.RadioButton()
        Me.rbSave_FS9 = New System.Windows.Forms.RadioButton()
        Me.rbSave_FSX = New System.Windows.Forms.RadioButton()
        Me.btnSelect_Folder_Save_PV2 = New System.Windows.Forms.Button()
        Me.tbPath_Folder_Save_PV2 = New System.Windows.Forms.TextBox()
        Me.btnSelect_Folder_Save_FS9 = New System.Windows.Forms.Button()
        Me.tbPath_Folder_Save_FS9 = New System.Windows.Forms.TextBox()
        Me.btnSelect_Folder_Save_FSX = New System.Windows.Forms.Button()
        Me.tbPath_Folder_Save_FSX = New System.Windows.Forms.TextBox()
        Me.btnSelect_Folder_Save_P3D = New System.Windows.Forms.Button()
        Me.tbPath_Folder_Save_P3D = New System.Windows.Forms.TextBox()
        Me.lblPV2 = New System.Windows.Forms.Label()
        Me.lbModels_PV2 = New System.Windows.Forms.CheckedListBox()
        Me.btnCheckAll_FSX = New System.Windows.Forms.Button()
        Me.btnCheckAll_PV2 = New System.Windows.Forms.Button()
        Me.btnCheckAll_FS9 = New System.Windows.Forms.Button()
        Me.gbSave.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(256, 585)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(175, 40)
        Me.btnGo.TabIndex = 2
        Me.btnGo.Text = "Create/Save Library .bgl"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'lbModels_FS9
        '
        Me.lbModels_FS9.FormattingEnabled = True
        Me.lbModels_FS9.Location = New System.Drawing.Point(42, 53)
        Me.lbModels_FS9.Name = "lbModels_FS9"
        Me.lbModels_FS9.Size = New System.Drawing.Size(230, 274)
        Me.lbModels_FS9.TabIndex = 127
        '
        'lbModels_FSX
        '
        Me.lbModels_FSX.FormattingEnabled = True
        Me.lbModels_FSX.Location = New System.Drawing.Point(289, 53)
        Me.lbModels_FSX.Name = "lbModels_FSX"
        Me.lbModels_FSX.Size = New System.Drawing.Size(222, 274)
        Me.lbModels_FSX.TabIndex = 128
        '
        'lblFS9
        '
        Me.lblFS9.AutoSize = True
        Me.lblFS9.Location = New System.Drawing.Point(93, 27)
        Me.lblFS9.Name = "lblFS9"
        Me.lblFS9.Size = New System.Drawing.Size(63, 13)
        Me.lblFS9.TabIndex = 129
        Me.lblFS9.Text = "FS9 Models"
        '
        'lblFSX
        '
        Me.lblFSX.AutoSize = True
        Me.lblFSX.Location = New System.Drawing.Point(344, 27)
        Me.lblFSX.Name = "lblFSX"
        Me.lblFSX.Size = New System.Drawing.Size(64, 13)
        Me.lblFSX.TabIndex = 130
        Me.lblFSX.Text = "FSX Models"
        '
        'btnUncheck
        '
        Me.btnUncheck.Location = New System.Drawing.Point(337, 380)
        Me.btnUncheck.Name = "btnUncheck"
        Me.btnUncheck.Size = New System.Drawing.Size(94, 27)
        Me.btnUncheck.TabIndex = 131
        Me.btnUncheck.Text = "Uncheck All"
        Me.btnUncheck.UseVisualStyleBackColor = True
        '
        'lblPath_Save_Folders
        '
        Me.lblPath_Save_Folders.AutoSize = True
        Me.lblPath_Save_Folders.Location = New System.Drawing.Point(214, 433)
        Me.lblPath_Save_Folders.Name = "lblPath_Save_Folders"
        Me.lblPath_Save_Folders.Size = New System.Drawing.Size(103, 13)
        Me.lblPath_Save_Folders.TabIndex = 151
        Me.lblPath_Save_Folders.Text = "Library Save Folders"
        '
        'gbSave
        '
        Me.gbSave.Controls.Add(Me.rbSave_PV2)
        Me.gbSave.Controls.Add(Me.rbSave_P3D)
        Me.gbSave.Controls.Add(Me.rbSave_FS9)
        Me.gbSave.Controls.Add(Me.rbSave_FSX)
        Me.gbSave.Location = New System.Drawing.Point(25, 455)
        Me.gbSave.Name = "gbSave"
        Me.gbSave.Size = New System.Drawing.Size(66, 122)
        Me.gbSave.TabIndex = 171
        Me.gbSave.TabStop = False
        '
        'rbSave_PV2
        '
        Me.rbSave_PV2.AllowDrop = True
        Me.rbSave_PV2.AutoSize = True
        Me.rbSave_PV2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbSave_PV2.Location = New System.Drawing.Point(5, 101)
        Me.rbSave_PV2.Name = "rbSave_PV2"
        Me.rbSave_PV2.Size = New System.Drawing.Size(58, 17)
        Me.rbSave_PV2.TabIndex = 78
        Me.rbSave_PV2.Text = "P3Dv2"
        Me.rbSave_PV2.UseVisualStyleBackColor = True
        '
        'rbSave_P3D
        '
        Me.rbSave_P3D.AllowDrop = True
        Me.rbSave_P3D.AutoSize = True
        Me.rbSave_P3D.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbSave_P3D.Location = New System.Drawing.Point(4, 71)
        Me.rbSave_P3D.Name = "rbSave_P3D"
        Me.rbSave_P3D.Size = New System.Drawing.Size(46, 17)
        Me.rbSave_P3D.TabIndex = 77
        Me.rbSave_P3D.Text = "P3D"
        Me.rbSave_P3D.UseVisualStyleBackColor = True
        '
        'rbSave_FS9
        '
        Me.rbSave_FS9.AllowDrop = True
        Me.rbSave_FS9.AutoSize = True
        Me.rbSave_FS9.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbSave_FS9.Location = New System.Drawing.Point(6, 12)
        Me.rbSave_FS9.Name = "rbSave_FS9"
        Me.rbSave_FS9.Size = New System.Drawing.Size(44, 17)
        Me.rbSave_FS9.TabIndex = 76
        Me.rbSave_FS9.Text = "FS9"
        Me.rbSave_FS9.UseVisualStyleBackColor = True
        '
        'rbSave_FSX
        '
        Me.rbSave_FSX.AllowDrop = True
        Me.rbSave_FSX.AutoSize = True
        Me.rbSave_FSX.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbSave_FSX.Location = New System.Drawing.Point(5, 42)
        Me.rbSave_FSX.Name = "rbSave_FSX"
        Me.rbSave_FSX.Size = New System.Drawing.Size(45, 17)
        Me.rbSave_FSX.TabIndex = 75
        Me.rbSave_FSX.Text = "FSX"
        Me.rbSave_FSX.UseVisualStyleBackColor = True
        '
        'btnSelect_Folder_Save_PV2
        '
        Me.btnSelect_Folder_Save_PV2.Location = New System.Drawing.Point(584, 545)
        Me.btnSelect_Folder_Save_PV2.Name = "btnSelect_Folder_Save_PV2"
        Me.btnSelect_Folder_Save_PV2.Size = New System.Drawing.Size(84, 24)
        Me.btnSelect_Folder_Save_PV2.TabIndex = 170
        Me.btnSelect_Folder_Save_PV2.Text = "Select"
        Me.btnSelect_Folder_Save_PV2.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_PV2
        '
        Me.tbPath_Folder_Save_PV2.Location = New System.Drawing.Point(95, 550)
        Me.tbPath_Folder_Save_PV2.Name = "tbPath_Folder_Save_PV2"
        Me.tbPath_Folder_Save_PV2.Size = New System.Drawing.Size(472, 20)
        Me.tbPath_Folder_Save_PV2.TabIndex = 169
        '
        'btnSelect_Folder_Save_FS9
        '
        Me.btnSelect_Folder_Save_FS9.Location = New System.Drawing.Point(585, 455)
        Me.btnSelect_Folder_Save_FS9.Name = "btnSelect_Folder_Save_FS9"
        Me.btnSelect_Folder_Save_FS9.Size = New System.Drawing.Size(83, 24)
        Me.btnSelect_Folder_Save_FS9.TabIndex = 168
        Me.btnSelect_Folder_Save_FS9.Text = "Select"
        Me.btnSelect_Folder_Save_FS9.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_FS9
        '
        Me.tbPath_Folder_Save_FS9.Location = New System.Drawing.Point(97, 459)
        Me.tbPath_Folder_Save_FS9.Name = "tbPath_Folder_Save_FS9"
        Me.tbPath_Folder_Save_FS9.Size = New System.Drawing.Size(470, 20)
        Me.tbPath_Folder_Save_FS9.TabIndex = 167
        '
        'btnSelect_Folder_Save_FSX
        '
        Me.btnSelect_Folder_Save_FSX.Location = New System.Drawing.Point(584, 485)
        Me.btnSelect_Folder_Save_FSX.Name = "btnSelect_Folder_Save_FSX"
        Me.btnSelect_Folder_Save_FSX.Size = New System.Drawing.Size(84, 24)
        Me.btnSelect_Folder_Save_FSX.TabIndex = 166
        Me.btnSelect_Folder_Save_FSX.Text = "Select"
        Me.btnSelect_Folder_Save_FSX.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_FSX
        '
        Me.tbPath_Folder_Save_FSX.Location = New System.Drawing.Point(97, 490)
        Me.tbPath_Folder_Save_FSX.Name = "tbPath_Folder_Save_FSX"
        Me.tbPath_Folder_Save_FSX.Size = New System.Drawing.Size(470, 20)
        Me.tbPath_Folder_Save_FSX.TabIndex = 165
        '
        'btnSelect_Folder_Save_P3D
        '
        Me.btnSelect_Folder_Save_P3D.Location = New System.Drawing.Point(584, 515)
        Me.btnSelect_Folder_Save_P3D.Name = "btnSelect_Folder_Save_P3D"
        Me.btnSelect_Folder_Save_P3D.Size = New System.Drawing.Size(84, 22)
        Me.btnSelect_Folder_Save_P3D.TabIndex = 164
        Me.btnSelect_Folder_Save_P3D.Text = "Select"
        Me.btnSelect_Folder_Save_P3D.UseVisualStyleBackColor = True
        '
        'tbPath_Folder_Save_P3D
        '
        Me.tbPath_Folder_Save_P3D.Location = New System.Drawing.Point(97, 519)
        Me.tbPath_Folder_Save_P3D.Name = "tbPath_Folder_Save_P3D"
        Me.tbPath_Folder_Save_P3D.Size = New System.Drawing.Size(470, 20)
        Me.tbPath_Folder_Save_P3D.TabIndex = 163
        '
        'lblPV2
        '
        Me.lblPV2.AutoSize = True
        Me.lblPV2.Location = New System.Drawing.Point(592, 27)
        Me.lblPV2.Name = "lblPV2"
        Me.lblPV2.Size = New System.Drawing.Size(77, 13)
        Me.lblPV2.TabIndex = 173
        Me.lblPV2.Text = "P3Dv2 Models"
        '
        'lbModels_PV2
        '
        Me.lbModels_PV2.FormattingEnabled = True
        Me.lbModels_PV2.Location = New System.Drawing.Point(537, 53)
        Me.lbModels_PV2.Name = "lbModels_PV2"
        Me.lbModels_PV2.Size = New System.Drawing.Size(222, 274)
        Me.lbModels_PV2.TabIndex = 172
        '
        'btnCheckAll_FSX
        '
        Me.btnCheckAll_FSX.Location = New System.Drawing.Point(347, 333)
        Me.btnCheckAll_FSX.Name = "btnCheckAll_FSX"
        Me.btnCheckAll_FSX.Size = New System.Drawing.Size(72, 27)
        Me.btnCheckAll_FSX.TabIndex = 174
        Me.btnCheckAll_FSX.Text = "Check All"
        Me.btnCheckAll_FSX.UseVisualStyleBackColor = True
        '
        'btnCheckAll_PV2
        '
        Me.btnCheckAll_PV2.Location = New System.Drawing.Point(614, 333)
        Me.btnCheckAll_PV2.Name = "btnCheckAll_PV2"
        Me.btnCheckAll_PV2.Size = New System.Drawing.Size(73, 27)
        Me.btnCheckAll_PV2.TabIndex = 175
        Me.btnCheckAll_PV2.Text = "Check All"
        Me.btnCheckAll_PV2.UseVisualStyleBackColor = True
        '
        'btnCheckAll_FS9
        '
        Me.btnCheckAll_FS9.Location = New System.Drawing.Point(106, 333)
        Me.btnCheckAll_FS9.Name = "btnCheckAll_FS9"
        Me.btnCheckAll_FS9.Size = New System.Drawing.Size(71, 27)
        Me.btnCheckAll_FS9.TabIndex = 176
        Me.btnCheckAll_FS9.Text = "Check All"
        Me.btnCheckAll_FS9.UseVisualStyleBackColor = True
        '
        'MakeLibrary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(802, 638)
        Me.Controls.Add(Me.btnCheckAll_FS9)
        Me.Controls.Add(Me.btnCheckAll_PV2)
        Me.Controls.Add(Me.btnCheckAll_FSX)
        Me.Controls.Add(Me.lblPV2)
        Me.Controls.Add(Me.lbModels_PV2)
        Me.Controls.Add(Me.gbSave)
        Me.Controls.Add(Me.btnSelect_Folder_Save_PV2)
        Me.Controls.Add(Me.tbPath_Folder_Save_PV2)
        Me.Controls.Add(Me.btnSelect_Folder_Save_FS9)
        Me.Controls.Add(Me.tbPath_Folder_Save_FS9)
        Me.Controls.Add(Me.btnSelect_Folder_Save_FSX)
        Me.Controls.Add(Me.tbPath_Folder_Save_FSX)
        Me.Controls.Add(Me.btnSelect_Folder_Save_P3D)
        Me.Controls.Add(Me.tbPath_Folder_Save_P3D)
        Me.Controls.Add(Me.lblPath_Save_Folders)
        Me.Controls.Add(Me.btnUncheck)
        Me.Controls.Add(Me.lblFSX)
        Me.Controls.Add(Me.lblFS9)
        Me.Controls.Add(Me.lbModels_FSX)
        Me.Controls.Add(Me.lbModels_FS9)
        Me.Controls.Add(Me.btnGo)
        Me.Name = "MakeLibrary"
        Me.Text = "SAMM - Make Object Library"
        Me.gbSave.ResumeLayout(False)
        Me.gbSave.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents lbModels_FS9 As System.Windows.Forms.CheckedListBox
    Friend WithEvents lbModels_FSX As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblFS9 As System.Windows.Forms.Label
    Friend WithEvents lblFSX As System.Windows.Forms.Label
    Friend WithEvents btnUncheck As System.Windows.Forms.Button
    Friend WithEvents lblPath_Save_Folders As System.Windows.Forms.Label
    Friend WithEvents gbSave As System.Windows.Forms.GroupBox
    Friend WithEvents rbSave_PV2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSave_P3D As System.Windows.Forms.RadioButton
    Friend WithEvents rbSave_FS9 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSave_FSX As System.Windows.Forms.RadioButton
    Friend WithEvents btnSelect_Folder_Save_PV2 As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_PV2 As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Folder_Save_FS9 As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_FS9 As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Folder_Save_FSX As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_FSX As System.Windows.Forms.TextBox
    Friend WithEvents btnSelect_Folder_Save_P3D As System.Windows.Forms.Button
    Friend WithEvents tbPath_Folder_Save_P3D As System.Windows.Forms.TextBox
    Friend WithEvents lblPV2 As System.Windows.Forms.Label
    Friend WithEvents lbModels_PV2 As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnCheckAll_FSX As System.Windows.Forms.Button
    Friend WithEvents btnCheckAll_PV2 As System.Windows.Forms.Button
    Friend WithEvents btnCheckAll_FS9 As System.Windows.Forms.Button
End Class
End Namespace
