Namespace FS_Airfield_Lights
Partial Class AF_Lights
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkKillShadow As System.Windows.Forms.CheckBox
    Friend WithEvents lblFolder_Library As System.Windows.Forms.Label
    Friend WithEvents btnSelect_Library As System.Windows.Forms.Button
    Friend WithEvents tbPath_Library As System.Windows.Forms.TextBox
    Friend WithEvents btnMakeArray As System.Windows.Forms.Button
    Friend WithEvents btnMakeLibrary As System.Windows.Forms.Button
    Friend WithEvents tbBaseModel As System.Windows.Forms.TextBox
    Friend WithEvents lblBaseModel As System.Windows.Forms.Label
    Friend WithEvents btnElement_New As System.Windows.Forms.Button
    Friend WithEvents cbElement As System.Windows.Forms.ComboBox
    Friend WithEvents tbGuid As System.Windows.Forms.TextBox
    Friend WithEvents gbGuid As System.Windows.Forms.GroupBox
    Friend WithEvents rbGuid_FS9 As System.Windows.Forms.RadioButton
    Friend WithEvents rbGuid_Std As System.Windows.Forms.RadioButton
    Friend WithEvents lblGuid As System.Windows.Forms.Label
    Friend WithEvents chkAllInOne As System.Windows.Forms.CheckBox
    Friend WithEvents lblGuidFormat As System.Windows.Forms.Label
    Friend WithEvents chkLightOnly As System.Windows.Forms.CheckBox
    Friend WithEvents btnElement_Edit As System.Windows.Forms.Button
    Friend WithEvents btnNewGuid As System.Windows.Forms.Button
    Friend WithEvents lblType_Light As System.Windows.Forms.Label
    Friend WithEvents cbColor_Front As System.Windows.Forms.ComboBox
    Friend WithEvents cbColor_Back As System.Windows.Forms.ComboBox
    Friend WithEvents lblColor_Front As System.Windows.Forms.Label
    Friend WithEvents lblColor_Back As System.Windows.Forms.Label

    Friend WithEvents gbColor As System.Windows.Forms.GroupBox
    Friend WithEvents lblVisLimits As System.Windows.Forms.Label
    Friend WithEvents tbRange As System.Windows.Forms.TextBox
    Friend WithEvents lblSpread_H As System.Windows.Forms.Label
    Friend WithEvents lblRange As System.Windows.Forms.Label
    Friend WithEvents tbSpread_H As System.Windows.Forms.TextBox
    Friend WithEvents tbSpread_V As System.Windows.Forms.TextBox
    Friend WithEvents lblSpread_V As System.Windows.Forms.Label
    Friend WithEvents gbVisLimits As System.Windows.Forms.GroupBox
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents cbType_Light As System.Windows.Forms.ComboBox
    Friend WithEvents lblPCL As System.Windows.Forms.Label
    Friend WithEvents lblPCL_Limit_Lower As System.Windows.Forms.Label
    Friend WithEvents tbPCL_Limit_Lower As System.Windows.Forms.TextBox
    Friend WithEvents lblPCL_Limit_Upper As System.Windows.Forms.Label
    Friend WithEvents lblPCL_Address As System.Windows.Forms.Label
    Friend WithEvents lblPCL_OperatingHours As System.Windows.Forms.Label
    Friend WithEvents tbPCL_Airport_Opens As System.Windows.Forms.TextBox
    Friend WithEvents tbPCL_Limit_Upper As System.Windows.Forms.TextBox
    Friend WithEvents lblPCL_Airport_Closes As System.Windows.Forms.Label
    Friend WithEvents cbPCL As System.Windows.Forms.ComboBox
    Friend WithEvents tbPCL_Airport_Closes As System.Windows.Forms.TextBox
    Friend WithEvents lblPCL_Airport_OffsetUTC As System.Windows.Forms.Label
    Friend WithEvents lblPCL_AutoOff As System.Windows.Forms.Label
    Friend WithEvents tbPCL_Airport_OffsetUTC As System.Windows.Forms.TextBox
    Friend WithEvents tbPCL_AutoOff As System.Windows.Forms.TextBox
    Friend WithEvents gbPCL As System.Windows.Forms.GroupBox
    Friend WithEvents lblSlope As System.Windows.Forms.Label
    Friend WithEvents lblHeading As System.Windows.Forms.Label
    Friend WithEvents tbHeading As System.Windows.Forms.TextBox
    Friend WithEvents tbSlope As System.Windows.Forms.TextBox
    Friend WithEvents gbOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents lblOrientation As System.Windows.Forms.Label
    Friend WithEvents lblSequence As System.Windows.Forms.Label
    Friend WithEvents cbSequence As System.Windows.Forms.ComboBox
End Class
End Namespace
