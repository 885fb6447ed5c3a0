Namespace SYRARIX
Partial Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbCtrLine_0_300_Qty_Lights As TextBox
    Friend WithEvents chkAlternate As CheckBox
    Friend WithEvents tbCtrLine_300_600_Qty_Lights As TextBox
    Friend WithEvents cbCtrLine_300_600_ModelName As ComboBox
    Friend WithEvents lblCtrLine_300_600 As Label
    Friend WithEvents tbCtrLine_600_900_Qty_Lights As TextBox
    Friend WithEvents cbCtrLine_600_900_ModelName As ComboBox
    Friend WithEvents lblCtrLine_600_900 As Label
    Friend WithEvents lblTDZone_ModelName As Label
    Friend WithEvents cbTDZone_ModelName As ComboBox
    Friend WithEvents gbTerm As GroupBox
    Friend WithEvents rbTerm_TermBar As RadioButton
    Friend WithEvents rbTerm_Sidebars As RadioButton
    Friend WithEvents chkTerm_WingBar As CheckBox

    Friend WithEvents chkCtrLine As CheckBox
    Friend WithEvents tbStrobes_Spacing_Towers As TextBox
    Friend WithEvents lblStrobes_Spacing_Towers As Label
    Friend WithEvents tbStrobes_Offset_FromEnd_REIL As TextBox
    Friend WithEvents lblStrobes_Offset_FromEnd_REIL As Label
    Friend WithEvents tbStrobes_Offset_FromEdge_REIL As TextBox
    Friend WithEvents lblStrobes_Offset_FromEdge_REIL As Label
    Friend WithEvents lblStrobes_ModelName_REIL As Label
    Friend WithEvents cbStrobes_ModelName_REIL As ComboBox
    Friend WithEvents tbTDZone_Spacing_Lights As TextBox
    Friend WithEvents lblTDZone_Spacing_Lights As Label
    Friend WithEvents tbCtrLine_Spacing_Lights As TextBox
    Friend WithEvents lblCtrLine_Spacing_Lights As Label
    Friend WithEvents tbCtrLine_0_300_Spacing_Lights As TextBox
    Friend WithEvents tbCtrLine_300_600_Spacing_Lights As TextBox
    Friend WithEvents tbCtrLine_600_900_Spacing_Lights As TextBox
    Friend WithEvents tbSideBars_Spacing_Lights As TextBox
    Friend WithEvents lblSideBars_Spacing_Lights As Label
    Friend WithEvents lblCross_Qty_Towers As Label
    Friend WithEvents lblCross_Spacing_Lights As Label
    Friend WithEvents tbCross300_Qty_Towers As TextBox
    Friend WithEvents tbCross450_Qty_Towers As TextBox
    Friend WithEvents tbCross600_Qty_Towers As TextBox
    Friend WithEvents tbCross750_Qty_Towers As TextBox
    Friend WithEvents tbCross150_Qty_Towers As TextBox
    Friend WithEvents chkCrossBars As CheckBox
    Friend WithEvents gbEnd As GroupBox
    Friend WithEvents rbEnd_Sec As RadioButton
    Friend WithEvents rbEnd_Pri As RadioButton
    Friend WithEvents cbComplexity As ComboBox
    Friend WithEvents lblComplexity As Label
    Friend WithEvents tbTDZone_Length As TextBox
    Friend WithEvents lblTDZone_Length As Label
    Friend WithEvents tbCross150_Offset_fromEnd As TextBox
    Friend WithEvents tbCross300_Offset_fromEnd As TextBox
    Friend WithEvents tbCross450_Offset_fromEnd As TextBox
    Friend WithEvents tbCross600_Offset_fromEnd As TextBox
    Friend WithEvents tbCross750_Offset_fromEnd As TextBox
    Friend WithEvents lblCross_Offset_fromEnd As Label
    Friend WithEvents chkNoSurface As CheckBox
End Class
End Namespace
