Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditLinkLights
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
        Me.lblInstruct = New System.Windows.Forms.Label()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.chkLights_L = New System.Windows.Forms.CheckBox()
        Me.chkLights_C = New System.Windows.Forms.CheckBox()
        Me.chkLights_R = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lblInstruct
        '
        Me.lblInstruct.AutoSize = True
        Me.lblInstruct.Location = New System.Drawing.Point(37, 23)
        Me.lblInstruct.Name = "lblInstruct"
        Me.lblInstruct.Size = New System.Drawing.Size(247, 13)
        Me.lblInstruct.TabIndex = 5
        Me.lblInstruct.Text = "Please specify the  lighting arrangement for this link"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(89, 114)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(127, 34)
        Me.btnGo.TabIndex = 4
        Me.btnGo.Text = "Place Lights"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'chkLights_L
        '
        Me.chkLights_L.AutoSize = True
        Me.chkLights_L.Location = New System.Drawing.Point(29, 58)
        Me.chkLights_L.Name = "chkLights_L"
        Me.chkLights_L.Size = New System.Drawing.Size(72, 17)
        Me.chkLights_L.TabIndex = 6
        Me.chkLights_L.Text = "Left Edge"
        Me.chkLights_L.UseVisualStyleBackColor = True
        '
        'chkLights_C
        '
        Me.chkLights_C.AutoSize = True
        Me.chkLights_C.Location = New System.Drawing.Point(116, 58)
        Me.chkLights_C.Name = "chkLights_C"
        Me.chkLights_C.Size = New System.Drawing.Size(73, 17)
        Me.chkLights_C.TabIndex = 7
        Me.chkLights_C.Text = "Centerline"
        Me.chkLights_C.UseVisualStyleBackColor = True
        '
        'chkLights_R
        '
        Me.chkLights_R.AutoSize = True
        Me.chkLights_R.Location = New System.Drawing.Point(215, 58)
        Me.chkLights_R.Name = "chkLights_R"
        Me.chkLights_R.Size = New System.Drawing.Size(79, 17)
        Me.chkLights_R.TabIndex = 8
        Me.chkLights_R.Text = "Right Edge"
        Me.chkLights_R.UseVisualStyleBackColor = True
        '
        'EditLinkLights
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(318, 165)
        Me.Controls.Add(Me.chkLights_R)
        Me.Controls.Add(Me.chkLights_C)
        Me.Controls.Add(Me.chkLights_L)
        Me.Controls.Add(Me.lblInstruct)
        Me.Controls.Add(Me.btnGo)
        Me.Name = "EditLinkLights"
        Me.Text = "EditLinkLights"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInstruct As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents chkLights_L As System.Windows.Forms.CheckBox
    Friend WithEvents chkLights_C As System.Windows.Forms.CheckBox
    Friend WithEvents chkLights_R As System.Windows.Forms.CheckBox
End Class
End Namespace
