' Declares the designer-generated part of the MainPanel form: its menu and context-menu item
' fields, assembly-wide sentinel and window-message constants, and form-level state for mouse
' dragging, file selection and zooming. Because a Partial class compiles into one type, the form's
' other partial code reads and writes these fields directly. Each field holds its language default
' (0, False or Nothing) until that code assigns it.
Option Explicit On
Imports System.Drawing.Drawing2D 'for CustomLineCap(), etc.
Imports System.Math
Imports System.IO
Imports System.Reflection 'for version
Imports System.Threading.Thread
Imports LockheedMartin.Prepar3D.SimConnect 'required for linking to SimConnect
Imports FSUIPC
Imports Geography
Imports Copier
Imports SYRARIX.XMLData

Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainPanel
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets any method with a Handles clause on one of these items receive its events,
    ''' and assigning a new object to the field moves those handlers onto it.
    ''' </summary>
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuView_TaxiPaths As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_PathWidth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbPathWidth As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuView_StockData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_StripArport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuLineExtend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProject_Import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblShowData As Label
    Friend WithEvents cmnuDeleteLine As ToolStripMenuItem
    Friend WithEvents cmnuSep_Edit As ToolStripSeparator
    Friend WithEvents cmnuJoin As ToolStripMenuItem
    Friend WithEvents cmnuPasteLight As ToolStripMenuItem
    Friend WithEvents cmnuAssign As ToolStripMenuItem
    Friend WithEvents cmnuCopyLight As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents mnuView_LightSize_Increase As ToolStripMenuItem
    Friend WithEvents mnuView_LightSize_Decrease As ToolStripMenuItem
    Friend WithEvents mnuView_LightSize_Auto As ToolStripMenuItem
    Friend WithEvents cmnuEdit_RunwayEnd As ToolStripMenuItem
    Friend WithEvents cmnuEdit_PAPI_VASI As ToolStripMenuItem
    Friend WithEvents cmnuEdit_Edge_CL As ToolStripMenuItem
    Friend WithEvents cmnuEdit_Approach As ToolStripMenuItem
    Friend WithEvents mnuOptions_TaxiwayLighting As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents cmnuEditLinkLighting As ToolStripMenuItem
    Friend WithEvents cmnuSep_UserAC As ToolStripSeparator
    Friend WithEvents cmnuCenterOnAC As ToolStripMenuItem
    Friend WithEvents mnuView_VehiclePaths As ToolStripMenuItem
    Friend WithEvents cmnuRecenterAtMouse As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents mnuView_FailedTaxiways As ToolStripMenuItem
    Friend WithEvents mnuOptions_NoPurge As ToolStripMenuItem
    Friend WithEvents cmnuACtoMouse As ToolStripMenuItem

    ''' <summary>
    ''' Both sentinels are Friend Integer constants, so code anywhere in the assembly can test a
    ''' value against them.
    ''' </summary>
    Friend Const INVALID_ELEV As Integer = -9999 'ft, must be lower than lowest point on Earth
    Friend Const INVALID_POSN As Integer = 500    'Deg, must be outside valid lat/lon range (90/180)

    ''' <summary>
    ''' &amp;H402 is 1026, which is WM_USER (&amp;H400) plus 2, so it falls in the Win32 range set
    ''' aside for application-defined window messages.
    ''' </summary>
    Friend Const WM_USER_SIMCONNECT As Int32 = &H402

    Private btnMouseOver As Button 'set in control MouseEnter() to enable hovering between buttons
    Private nCaptured_MouseOffset_X As Integer
    Private nCaptured_MouseOffset_Y As Integer

    Const MAX_PREVIEW_SIZE As Integer = 256 'pixels

    Private iFileSelect As Integer  'index selected from filename listing
    Private tbFileSelect As ToolStripTextBox

    Private bCheckFileExists As Boolean 'flag to check filename against current path/files

    Private stripCopied As Definitions.Strip

    Private bDisssimilar_Msg_Issued As Boolean   'flag indicating user was presented with a warning message (avoids repeated msgs for same operation)

    Private bFwdBck As Boolean

    ''' <summary>
    ''' Because this field is Shared, every MainPanel instance uses one drag reference position,
    ''' unlike the per-instance capture fields around it.
    ''' </summary>
    Private Shared posnDrag_Ref As LatLon
    Private nCaptured_Prev As Integer

    ''' <summary>
    ''' A Const with no access modifier is Private in a VB class, so this constant and
    ''' MAX_PREVIEW_SIZE are visible only inside MainPanel.
    ''' </summary>
    Const ZOOM_AMOUNT As Single = 0.5
    ''' <summary>
    ''' Unlike the constant above, this count is Friend, so other types in the assembly can read or
    ''' change it, and it starts at 0.
    ''' </summary>
    Friend nTimedZoomCount As Integer

End Class

End Namespace
