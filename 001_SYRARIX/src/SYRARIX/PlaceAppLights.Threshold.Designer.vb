Namespace SYRARIX
Partial Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbCross300_Spacing_Lights As System.Windows.Forms.TextBox
    Friend WithEvents tbCross150_Spacing_Lights As System.Windows.Forms.TextBox
    Friend WithEvents lblSideBars_ModelName As System.Windows.Forms.Label
    Friend WithEvents cbSideBars_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents tbSideBars_Offset_FromCL As System.Windows.Forms.TextBox
    Friend WithEvents lblSideBars_Offset_FromCL As System.Windows.Forms.Label
    Friend WithEvents gbSideBars_Length As System.Windows.Forms.GroupBox
    Friend WithEvents rbSideBars_Length_300 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSideBars_Length_150 As System.Windows.Forms.RadioButton
    Friend WithEvents lblThreshold_ModelName As System.Windows.Forms.Label
    Friend WithEvents cbThreshold_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents tbThreshold_Spacing_Lights As System.Windows.Forms.TextBox
    Friend WithEvents lblThreshold_Spacing_Lights As System.Windows.Forms.Label
    Friend WithEvents tbThreshold_Extension As System.Windows.Forms.TextBox
    Friend WithEvents lblThreshold_Extension As System.Windows.Forms.Label
    Friend WithEvents chkThreshold_Cntr As System.Windows.Forms.CheckBox
    Friend WithEvents lblStrobes_ModelName As System.Windows.Forms.Label
    Friend WithEvents cbStrobes_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents chkStrobes_REIL As System.Windows.Forms.CheckBox
    Friend WithEvents chkThreshold As System.Windows.Forms.CheckBox
    Friend WithEvents tbTDZone_Offset_FromCL As System.Windows.Forms.TextBox
    Friend WithEvents lblTDZone_Offset_FromCL As System.Windows.Forms.Label
    Friend WithEvents chkTDZone As System.Windows.Forms.CheckBox
    Friend WithEvents tbTDZone_Spacing_Towers As System.Windows.Forms.TextBox
    Friend WithEvents lblTDZone_Spacing_Towers As System.Windows.Forms.Label
    Friend WithEvents tbCtrLine_Spacing_Towers As System.Windows.Forms.TextBox
    Friend WithEvents lblCtrLine_Spacing_Towers As System.Windows.Forms.Label
    Friend WithEvents tbThreshold_Offset_FromEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblThreshold_Offset_FromEnd As System.Windows.Forms.Label
    Friend WithEvents tbCross150_Offset_FromCL As System.Windows.Forms.TextBox
    Friend WithEvents tbCross300_Offset_FromCL As System.Windows.Forms.TextBox
    Friend WithEvents tbCross450_Offset_FromCL As System.Windows.Forms.TextBox
    Friend WithEvents tbCross600_Offset_FromCL As System.Windows.Forms.TextBox
    Friend WithEvents tbCross750_Offset_FromCL As System.Windows.Forms.TextBox
    Friend WithEvents lblCross_Offset_FromCL As System.Windows.Forms.Label
    Friend WithEvents tbTDZone_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents lblTDZone_Qty_Lights As System.Windows.Forms.Label
    Friend WithEvents tbCtrline_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents lblCtrLine_Qty_Lights As System.Windows.Forms.Label
    Friend WithEvents tbSideBars_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents lblSideBars_Qty_Lights As System.Windows.Forms.Label
    Friend WithEvents tbStrobes_Qty_Towers As System.Windows.Forms.TextBox
    Friend WithEvents lblCtrLine_0_300 As System.Windows.Forms.Label
    Friend WithEvents cbCtrLine_0_300_ModelName As System.Windows.Forms.ComboBox
End Class
End Namespace
