Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Preferences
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
        Me.gbPosn = New System.Windows.Forms.GroupBox()
        Me.gbElev = New System.Windows.Forms.GroupBox()
        Me.gbDist = New System.Windows.Forms.GroupBox()
        Me.rbPosn_R = New System.Windows.Forms.RadioButton()
        Me.rbPosn_D = New System.Windows.Forms.RadioButton()
        Me.rbPosn_DM = New System.Windows.Forms.RadioButton()
        Me.rbPosn_DMS = New System.Windows.Forms.RadioButton()
        Me.rbElev_Ft = New System.Windows.Forms.RadioButton()
        Me.rbElev_M = New System.Windows.Forms.RadioButton()
        Me.rbDist_Ft = New System.Windows.Forms.RadioButton()
        Me.rbDist_M = New System.Windows.Forms.RadioButton()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.gbPosn.SuspendLayout()
        Me.gbElev.SuspendLayout()
        Me.gbDist.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbPosn
        '
        Me.gbPosn.Controls.Add(Me.rbPosn_R)
        Me.gbPosn.Controls.Add(Me.rbPosn_D)
        Me.gbPosn.Controls.Add(Me.rbPosn_DM)
        Me.gbPosn.Controls.Add(Me.rbPosn_DMS)
        Me.gbPosn.Location = New System.Drawing.Point(12, 12)
        Me.gbPosn.Name = "gbPosn"
        Me.gbPosn.Size = New System.Drawing.Size(160, 118)
        Me.gbPosn.TabIndex = 0
        Me.gbPosn.TabStop = False
        Me.gbPosn.Text = "Position"
        '
        'rbPosn_R
        '
        Me.rbPosn_R.AutoSize = True
        Me.rbPosn_R.Location = New System.Drawing.Point(12, 20)
        Me.rbPosn_R.Name = "rbPosn_R"
        Me.rbPosn_R.Size = New System.Drawing.Size(120, 17)
        Me.rbPosn_R.TabIndex = 0
        Me.rbPosn_R.TabStop = True
        Me.rbPosn_R.Text = "Radians"
        Me.rbPosn_R.UseVisualStyleBackColor = True
        '
        'rbPosn_D
        '
        Me.rbPosn_D.AutoSize = True
        Me.rbPosn_D.Location = New System.Drawing.Point(12, 43)
        Me.rbPosn_D.Name = "rbPosn_D"
        Me.rbPosn_D.Size = New System.Drawing.Size(120, 17)
        Me.rbPosn_D.TabIndex = 1
        Me.rbPosn_D.TabStop = True
        Me.rbPosn_D.Text = "Decimal Degrees"
        Me.rbPosn_D.UseVisualStyleBackColor = True
        '
        'rbPosn_DM
        '
        Me.rbPosn_DM.AutoSize = True
        Me.rbPosn_DM.Location = New System.Drawing.Point(12, 66)
        Me.rbPosn_DM.Name = "rbPosn_DM"
        Me.rbPosn_DM.Size = New System.Drawing.Size(120, 17)
        Me.rbPosn_DM.TabIndex = 2
        Me.rbPosn_DM.TabStop = True
        Me.rbPosn_DM.Text = "Deg Min.mm"
        Me.rbPosn_DM.UseVisualStyleBackColor = True
        '
        'rbPosn_DMS
        '
        Me.rbPosn_DMS.AutoSize = True
        Me.rbPosn_DMS.Location = New System.Drawing.Point(12, 89)
        Me.rbPosn_DMS.Name = "rbPosn_DMS"
        Me.rbPosn_DMS.Size = New System.Drawing.Size(120, 17)
        Me.rbPosn_DMS.TabIndex = 3
        Me.rbPosn_DMS.TabStop = True
        Me.rbPosn_DMS.Text = "Deg Min Sec.ss"
        Me.rbPosn_DMS.UseVisualStyleBackColor = True
        '
        'gbElev
        '
        Me.gbElev.Controls.Add(Me.rbElev_Ft)
        Me.gbElev.Controls.Add(Me.rbElev_M)
        Me.gbElev.Location = New System.Drawing.Point(184, 12)
        Me.gbElev.Name = "gbElev"
        Me.gbElev.Size = New System.Drawing.Size(130, 70)
        Me.gbElev.TabIndex = 1
        Me.gbElev.TabStop = False
        Me.gbElev.Text = "Elevation"
        '
        'rbElev_Ft
        '
        Me.rbElev_Ft.AutoSize = True
        Me.rbElev_Ft.Location = New System.Drawing.Point(12, 20)
        Me.rbElev_Ft.Name = "rbElev_Ft"
        Me.rbElev_Ft.Size = New System.Drawing.Size(120, 17)
        Me.rbElev_Ft.TabIndex = 0
        Me.rbElev_Ft.TabStop = True
        Me.rbElev_Ft.Text = "Feet"
        Me.rbElev_Ft.UseVisualStyleBackColor = True
        '
        'rbElev_M
        '
        Me.rbElev_M.AutoSize = True
        Me.rbElev_M.Location = New System.Drawing.Point(12, 43)
        Me.rbElev_M.Name = "rbElev_M"
        Me.rbElev_M.Size = New System.Drawing.Size(120, 17)
        Me.rbElev_M.TabIndex = 1
        Me.rbElev_M.TabStop = True
        Me.rbElev_M.Text = "Metres"
        Me.rbElev_M.UseVisualStyleBackColor = True
        '
        'gbDist
        '
        Me.gbDist.Controls.Add(Me.rbDist_Ft)
        Me.gbDist.Controls.Add(Me.rbDist_M)
        Me.gbDist.Location = New System.Drawing.Point(326, 12)
        Me.gbDist.Name = "gbDist"
        Me.gbDist.Size = New System.Drawing.Size(130, 70)
        Me.gbDist.TabIndex = 2
        Me.gbDist.TabStop = False
        Me.gbDist.Text = "Distance"
        '
        'rbDist_Ft
        '
        Me.rbDist_Ft.AutoSize = True
        Me.rbDist_Ft.Location = New System.Drawing.Point(12, 20)
        Me.rbDist_Ft.Name = "rbDist_Ft"
        Me.rbDist_Ft.Size = New System.Drawing.Size(120, 17)
        Me.rbDist_Ft.TabIndex = 0
        Me.rbDist_Ft.TabStop = True
        Me.rbDist_Ft.Text = "Feet"
        Me.rbDist_Ft.UseVisualStyleBackColor = True
        '
        'rbDist_M
        '
        Me.rbDist_M.AutoSize = True
        Me.rbDist_M.Location = New System.Drawing.Point(12, 43)
        Me.rbDist_M.Name = "rbDist_M"
        Me.rbDist_M.Size = New System.Drawing.Size(120, 17)
        Me.rbDist_M.TabIndex = 1
        Me.rbDist_M.TabStop = True
        Me.rbDist_M.Text = "Metres"
        Me.rbDist_M.UseVisualStyleBackColor = True
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(264, 140)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(90, 30)
        Me.btnGo.TabIndex = 3
        Me.btnGo.Text = "OK"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(360, 140)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 30)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Preferences
        '
        Me.AcceptButton = Me.btnGo
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(468, 182)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.gbDist)
        Me.Controls.Add(Me.gbElev)
        Me.Controls.Add(Me.gbPosn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Preferences"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Preferences"
        Me.gbPosn.ResumeLayout(False)
        Me.gbPosn.PerformLayout()
        Me.gbElev.ResumeLayout(False)
        Me.gbElev.PerformLayout()
        Me.gbDist.ResumeLayout(False)
        Me.gbDist.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbPosn As System.Windows.Forms.GroupBox
    Friend WithEvents gbElev As System.Windows.Forms.GroupBox
    Friend WithEvents gbDist As System.Windows.Forms.GroupBox
    Friend WithEvents rbPosn_R As System.Windows.Forms.RadioButton
    Friend WithEvents rbPosn_D As System.Windows.Forms.RadioButton
    Friend WithEvents rbPosn_DM As System.Windows.Forms.RadioButton
    Friend WithEvents rbPosn_DMS As System.Windows.Forms.RadioButton
    Friend WithEvents rbElev_Ft As System.Windows.Forms.RadioButton
    Friend WithEvents rbElev_M As System.Windows.Forms.RadioButton
    Friend WithEvents rbDist_Ft As System.Windows.Forms.RadioButton
    Friend WithEvents rbDist_M As System.Windows.Forms.RadioButton
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
End Namespace
