Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Import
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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPath_Folder = New System.Windows.Forms.Label()
        Me.tbPath_Folder = New System.Windows.Forms.TextBox()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.btnPath_Folder = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblPath_Folder.AutoSize = True
        Me.lblPath_Folder.Location = New System.Drawing.Point(190, 27)
        Me.lblPath_Folder.Name = "lblPath_Folder"
        Me.lblPath_Folder.Size = New System.Drawing.Size(119, 13)
        Me.lblPath_Folder.TabIndex = 216
        Me.lblPath_Folder.Text = "Path to EVMEREX2/3 Folder"
        Me.tbPath_Folder.Location = New System.Drawing.Point(24, 43)
        Me.tbPath_Folder.Name = "tbPath_Folder"
        Me.tbPath_Folder.Size = New System.Drawing.Size(414, 20)
        Me.tbPath_Folder.TabIndex = 215
        Me.btnGo.Location = New System.Drawing.Point(268, 84)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(149, 38)
        Me.btnGo.TabIndex = 214
        Me.btnGo.Text = "Import File"
        Me.btnGo.UseVisualStyleBackColor = True
        Me.btnPath_Folder.Location = New System.Drawing.Point(455, 37)
        Me.btnPath_Folder.Name = "btnPath_Folder"
        Me.btnPath_Folder.Size = New System.Drawing.Size(107, 30)
        Me.btnPath_Folder.TabIndex = 217
        Me.btnPath_Folder.Text = "Select"
        Me.btnPath_Folder.UseVisualStyleBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 143)
        Me.Controls.Add(Me.btnPath_Folder)
        Me.Controls.Add(Me.lblPath_Folder)
        Me.Controls.Add(Me.tbPath_Folder)
        Me.Controls.Add(Me.btnGo)
        Me.Name = "Import"
        Me.Text = "Import"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblPath_Folder As Label
    Friend WithEvents tbPath_Folder As TextBox
    Friend WithEvents btnGo As Button
    Friend WithEvents btnPath_Folder As Button
End Class
End Namespace
