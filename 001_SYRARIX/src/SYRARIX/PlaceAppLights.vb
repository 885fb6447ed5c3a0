Option Strict Off

Imports System.Math
Imports System.ComponentModel
Imports System.Collections.Generic
Imports Microsoft.FlightSimulator.SimConnect
Imports CT6

Namespace SYRARIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' This format always shows one decimal and shows a second only when it is not zero. For
    ''' example, 12 shows as "12.0", 12.5 as "12.5", 12.25 as "12.25", and 12.256 rounds to "12.26".
    ''' </summary>
    Const FORMAT_SPACING = "0.0#"
    ''' <summary>
    ''' This has the same pattern as FORMAT_SPACING but is a separate constant, so changing one
    ''' leaves the other as it is.
    ''' </summary>
    Const FORMAT_OFFSET = "0.0#"
    ''' <summary>
    ''' This always shows exactly one decimal. For example, 1200 shows as "1200.0" and 1234.56
    ''' rounds to "1234.6".
    ''' </summary>
    Const FORMAT_LENGTH = "0.0"
    ''' <summary>
    ''' This is an Integer, so the start is always a whole multiple of the tower spacing. For
    ''' example, a spacing of 30 with this value of 2 gives a start of 60.
    ''' </summary>
    Const HEIGHT_APP_TOWER As Integer = 2      'Lights will start at this nmbr * _SPACING_TOWERS
    ''' <summary>
    ''' This is kept separate from HEIGHT_APP_TOWER, so strobe towers can change without moving the
    ''' approach towers.
    ''' </summary>
    Const HEIGHT_STROBE_TOWER As Integer = 2   '...same but for strobes
    Const HEIGHT_STROBE As Single = 0.5F          ' 1/2 meter above + beyond threshold (or 1/3 of the width of the strobe)
    ''' <summary>
    ''' This is a Single in metres, the same unit HEIGHT_STROBE uses, so the two can be added or
    ''' compared directly.
    ''' </summary>
    Const HEIGHT_STROBE_APP As Single = 0.914403F ' 3 feet is the height above approach lights above threshold

    Dim frmMe As PlaceAppLights
    Dim listStrips_Old As List(Of Definitions.Strip)
    Dim listStrips_New As List(Of Definitions.Strip)
    Dim bGetStock As Boolean
    Dim fFlags As Int32

    Dim sSurfaceRef As String
    Dim iSurfaceRef As Int32
    Dim iStripEdit As Int32

    Dim rwy As Definitions.Runway


    ''' <summary>
    ''' These nine strips are Shared, so a single copy serves every instance of this form. Whatever
    ''' one window leaves in them is still there when the next window is created, so code that reads
    ''' them cannot assume they start empty.
    ''' </summary>
    Shared stripTDZone As Definitions.Strip
    Shared stripThreshold As Definitions.Strip
    Shared stripCtrline As Definitions.Strip
    Shared stripCtrLine_0_300 As Definitions.Strip     'Used by Russian lights
    Shared stripCtrLine_300_600 As Definitions.Strip   '  "
    Shared stripCtrLine_600_900 As Definitions.Strip   '  "
    Shared stripSideBars As Definitions.Strip
    Shared stripTermBars As Definitions.Strip
    Shared stripWingBars As Definitions.Strip        '(Calvert/Abbey/custom start only)

    ''' <summary>
    ''' Unlike the strips above, the five crossbar strips belong to each instance. They start at
    ''' their default value every time the form is created.
    ''' </summary>
    Dim stripCrossBar_150 As Definitions.Strip
    Dim stripCrossBar_300 As Definitions.Strip
    Dim stripCrossBar_450 As Definitions.Strip
    Dim stripCrossBar_600 As Definitions.Strip
    Dim stripCrossBar_750 As Definitions.Strip

    ''' <summary>
    ''' Like the crossbar strips, the strobe strip belongs to each instance and does not carry over
    ''' between windows.
    ''' </summary>
    Dim stripStrobes As Definitions.Strip
    Dim bCalvert As Boolean
    Dim bCustom As Boolean
    Dim sThreshold_Extension As String

    ''' <summary>
    ''' These Doubles are 0 when the form is created and remain 0 until assigned.
    ''' </summary>
    Dim rwyHeading, rwyWidth, rwyLength, lenAppCL As Double
    Dim rwyPosn_Ctr As Geography.LatLon, rwyPosn_Threshold As New Geography.LatLon
    Dim bDisplaced As Boolean

End Class
End Namespace
