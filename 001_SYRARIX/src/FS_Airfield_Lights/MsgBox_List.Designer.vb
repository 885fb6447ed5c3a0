Namespace FS_Airfield_Lights
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MsgBox_List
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblQuestion = New System.Windows.Forms.Label()
        Me.lbList = New System.Windows.Forms.ListBox()
        Me.btn1 = New System.Windows.Forms.Button()
        Me.btn2 = New System.Windows.Forms.Button()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnDump = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(153, 24)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(23, 13)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "title"
        '
        'lblQuestion
        '
        Me.lblQuestion.AutoSize = True
        Me.lblQuestion.Location = New System.Drawing.Point(142, 287)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(47, 13)
        Me.lblQuestion.TabIndex = 1
        Me.lblQuestion.Text = "question"
        '
        'lbList
        '
        Me.lbList.FormattingEnabled = True
        Me.lbList.HorizontalScrollbar = True
        Me.lbList.Location = New System.Drawing.Point(30, 60)
        Me.lbList.Name = "lbList"
        Me.lbList.Size = New System.Drawing.Size(289, 173)
        Me.lbList.TabIndex = 2
        '
        'btn1
        '
        Me.btn1.Location = New System.Drawing.Point(51, 307)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(59, 27)
        Me.btn1.TabIndex = 3
        Me.btn1.Text = "Button1"
        Me.btn1.UseVisualStyleBackColor = True
        '
        'btn2
        '
        Me.btn2.Location = New System.Drawing.Point(145, 307)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(59, 27)
        Me.btn2.TabIndex = 4
        Me.btn2.Text = "Button2"
        Me.btn2.UseVisualStyleBackColor = True
        '
        'btn3
        '
        Me.btn3.Location = New System.Drawing.Point(244, 307)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(59, 27)
        Me.btn3.TabIndex = 5
        Me.btn3.Text = "Button3"
        Me.btn3.UseVisualStyleBackColor = True
        '
        'PrintDocument1
        '
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(290, 12)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(59, 27)
        Me.btnPrint.TabIndex = 6
        Me.btnPrint.Text = "Print"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnDump
        '
        Me.btnDump.Location = New System.Drawing.Point(12, 17)
        Me.btnDump.Name = "btnDump"
        Me.btnDump.Size = New System.Drawing.Size(107, 27)
        Me.btnDump.TabIndex = 7
        Me.btnDump.Text = "Dump to Notepad"
        Me.btnDump.UseVisualStyleBackColor = True
        '
        'MsgBox_List
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(361, 382)
        Me.Controls.Add(Me.btnDump)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btn3)
        Me.Controls.Add(Me.btn2)
        Me.Controls.Add(Me.btn1)
        Me.Controls.Add(Me.lbList)
        Me.Controls.Add(Me.lblQuestion)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "MsgBox_List"
        Me.Text = "MsgBox_List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblQuestion As System.Windows.Forms.Label
    Friend WithEvents lbList As System.Windows.Forms.ListBox
    Friend WithEvents btn1 As System.Windows.Forms.Button
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnDump As System.Windows.Forms.Button
End Class
End Namespace
