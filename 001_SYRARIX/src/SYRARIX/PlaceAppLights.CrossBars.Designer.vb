Namespace SYRARIX
Partial Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents cbConfig As System.Windows.Forms.ComboBox
    Friend WithEvents tbCtrLine_Length As System.Windows.Forms.TextBox
    Friend WithEvents lblCtrLine_Length As System.Windows.Forms.Label
    Friend WithEvents lblStrobes_Seed As System.Windows.Forms.Label
    Friend WithEvents udStrobes_Seed As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblStrobes_Qty_Towers As System.Windows.Forms.Label
    Friend WithEvents lblConfig As System.Windows.Forms.Label
    Friend WithEvents gbIntensity As System.Windows.Forms.GroupBox
    Friend WithEvents rbIntensity_Hi As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntensity_Med As System.Windows.Forms.RadioButton
    Friend WithEvents rbIntensity_Lo As System.Windows.Forms.RadioButton
    Friend WithEvents lblIntensity As System.Windows.Forms.Label
    Friend WithEvents tbStrobes_Offset_FromEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblStrobes_Offset_FromEnd As System.Windows.Forms.Label
    Friend WithEvents chkStrobes As System.Windows.Forms.CheckBox
    Friend WithEvents chkTermBars As System.Windows.Forms.CheckBox
    Friend WithEvents lblCtrLine_ModelName As System.Windows.Forms.Label
    Friend WithEvents cbCtrLine_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents lblCross_ModelName As System.Windows.Forms.Label
    Friend WithEvents cbCross150_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents tbCross150_Width As System.Windows.Forms.TextBox
    Friend WithEvents cbCross300_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents tbCross300_Width As System.Windows.Forms.TextBox
    Friend WithEvents cbCross750_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents tbCross750_Width As System.Windows.Forms.TextBox
    Friend WithEvents cbCross600_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents tbCross600_Width As System.Windows.Forms.TextBox
    Friend WithEvents cbCross450_ModelName As System.Windows.Forms.ComboBox
    Friend WithEvents tbCross450_Width As System.Windows.Forms.TextBox
    Friend WithEvents chkCross150 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCross750 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCross600 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCross450 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCross300 As System.Windows.Forms.CheckBox
    Friend WithEvents tbCross150_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents tbCross750_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents tbCross600_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents tbCross450_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents tbCross300_Qty_Lights As System.Windows.Forms.TextBox
    Friend WithEvents lblCross_Width As System.Windows.Forms.Label
    Friend WithEvents lblCross_Qty_Lights As System.Windows.Forms.Label
    Friend WithEvents tbCross750_Spacing_Lights As System.Windows.Forms.TextBox
    Friend WithEvents tbCross600_Spacing_Lights As System.Windows.Forms.TextBox
    Friend WithEvents tbCross450_Spacing_Lights As System.Windows.Forms.TextBox
End Class
End Namespace
