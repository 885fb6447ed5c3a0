' Declares the designer-managed half of a Windows Forms form: its disposal, its controls for
' strobe and beacon settings, and its per-instance state fields. The controls are wired by
' designer code and shared with the other half of the partial class. The fields carry state
' between the form's methods, and each starts at its default value until code assigns it.
Option Explicit On


Namespace FS_Airfield_Lights
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AF_Lights
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form release its own resources even if disposing the
        ' component container throws.
        Try
            ' Components are released only on an explicit Dispose call (disposing True), not
            ' during finalization; the container can be Nothing when no designer components exist.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind handlers to these controls, and assigning a new control
    ''' to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents rbStrobes_8 As System.Windows.Forms.RadioButton
    Friend WithEvents rbStrobes_16 As System.Windows.Forms.RadioButton
    Friend WithEvents gbStrobe As System.Windows.Forms.GroupBox
    Friend WithEvents lblSeq_Of As System.Windows.Forms.Label
    Friend WithEvents lblQtyBulbs As System.Windows.Forms.Label
    Friend WithEvents tbQtyBulbs As System.Windows.Forms.TextBox
    Friend WithEvents lblElement As System.Windows.Forms.Label
    Friend WithEvents btnSelect_BaseModel As System.Windows.Forms.Button
    Friend WithEvents chkStrobe_LimitVis As System.Windows.Forms.CheckBox
    Friend WithEvents lblStrobe As System.Windows.Forms.Label
    Friend WithEvents cbStrobe_Seed As System.Windows.Forms.ComboBox
    Friend WithEvents lblStrobe_Seed As System.Windows.Forms.Label
    Friend WithEvents lblBeacon As System.Windows.Forms.Label
    Friend WithEvents gbBeacon As System.Windows.Forms.GroupBox
    Friend WithEvents lblBeacon_Period As System.Windows.Forms.Label
    Friend WithEvents tbBeacon_On_Sec As System.Windows.Forms.TextBox
    Friend WithEvents lblBeacon_On_Sec As System.Windows.Forms.Label
    Friend WithEvents lblBeacon_Strobes As System.Windows.Forms.Label
    Friend WithEvents tbBeacon_Period As System.Windows.Forms.TextBox
    Friend WithEvents tbBeacon_Strobes As System.Windows.Forms.TextBox

#Region " Universal Declarations "

    ''' <summary>
    ''' Class-level Dim fields are Private to each form instance: strings start as Nothing, numbers
    ''' at 0 and Booleans at False until set.
    ''' </summary>
    Dim sName_Element As String
    Dim sName_BaseModel As String

    Dim sType_Light As String
    Dim sColor_Front As String
    Dim sColor_Back As String

    Dim sPath_Save_Base As String
    Dim bLightOnly As Boolean
    Dim bAllInOne As Boolean

    Dim nQtyBulbs As Integer
    Dim nSequence As Integer
    Dim nSeed As Integer
    Dim nStrobes As Integer

    Dim nSpread_H As Integer
    Dim nSpread_V As Integer
    Dim nRange_M As Integer
    Dim nBeacon_Period As Integer
    Dim nBeacon_Strobes As Integer

    Dim nHeading As Single
    Dim nSlope As Single
    Dim nBeacon_On_Sec As Single

    Dim bEnable_Color_Front As Boolean
    Dim bEnable_Color_Back As Boolean
    Dim bEnable_Heading As Boolean
    Dim bEnable_Slope As Boolean
    Dim bEnable_Strobe As Boolean
    Dim bEnable_Visibility As Boolean
    Dim bEnable_Range As Boolean
    Dim bEnable_Spread_H As Boolean
    Dim bEnable_Spread_V As Boolean

    Dim bDX9 As Boolean
    Dim bKillShadow As Boolean

    Dim bType_Omni As Boolean
    Dim bType_Split As Boolean
    Dim bType_Approach As Boolean
    Dim bType_Strobe As Boolean

    Dim bType_PAPI As Boolean
    Dim bType_VASI As Boolean
    Dim bType_Wigwag As Boolean
    Dim bType_Beacon As Boolean

    Dim sFolder_Bases_FS9 As String
    Dim sFolder_Bases_FSX As String
    Dim sFolder_Bases_PV2 As String

    Dim sGuid_Call As String
    Dim sGuid_Attach As String

    ''' <summary>
    ''' The byte array stays Nothing until it is assigned, so code that reads it before then gets a
    ''' null reference.
    ''' </summary>
    Dim dataBaseModel() As Byte
    Dim bModelIsFSX As Boolean
    Dim iLightType As Integer

    ''' <summary>
    ''' Without WithEvents, Handles clauses cannot bind to this timer, so its Tick handler must be
    ''' attached with AddHandler.
    ''' </summary>
    Dim tmrStartUp As System.Windows.Forms.Timer
    ''' <summary>
    ''' Size is a structure, so this field starts as 0 by 0 rather than Nothing.
    ''' </summary>
    Dim MeSize As Size

    Dim bNewElement As Boolean

#End Region

End Class
End Namespace
