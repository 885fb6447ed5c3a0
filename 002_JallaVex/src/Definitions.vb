Imports LockheedMartin.Prepar3D.SimConnect
Imports System.Runtime.InteropServices

Module Definitions

    Friend sc As SimConnect = Nothing
    Friend bStarted As Boolean

    Friend Enum Struct_ID
        UserAC = 1
        Other
        LocalTime
        Flags
    End Enum

    ''' <summary>
    ''' Per-object requests use 100000 plus the index in listSimObjects, so these stay below it.
    ''' </summary>
    Friend Enum Request_ID
        UserAC = 1
        Other
        LocalTime
        Create
        Release
    End Enum

    Friend Enum Event_ID
        Pause = 1
        Sim
        SimStart
        PositionChanged
        Freeze_LatLon
        Freeze_Alt
        Refresh_Scenery
        Reset
    End Enum

    Friend Enum Group_ID
        GROUP_1 = 1
    End Enum

    'Fields in the order of their AddToDataDefinition calls
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Friend Structure UserAC
        Dim EyePoint As SIMCONNECT_DATA_LATLONALT
        Dim Xmit_COM1 As Boolean
        Dim Xmit_COM2 As Boolean
    End Structure

    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Friend Structure OtherData
        Dim Visibility_M As Double
        Dim ToD As Integer
        Dim Freq_COM1 As Integer
        Dim Freq_COM2 As Integer
        Dim Freq_NAV1 As Double
        Dim Freq_NAV2 As Double
        Dim Freq_ADF1 As Long
        Dim Freq_ADF2 As Long
        Dim Code_Trans As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Friend Structure LocalTime
        Dim d As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Friend Structure Flags
        Dim Value As Long
    End Structure

    ''' <summary>
    ''' Model types as written by the Toolbox (same order as its ModelType_Ndx); the index is the
    ''' SimObject's Type.
    ''' </summary>
    Friend aModelType() As String = {"", "EDGE", "SPLIT", "APPROACH", "APPROACH_T", "PAPI_VASI", "STROBE", "STROBE_T", "WIGWAG", "OBSTRUCTION", "BEACON"}
    ''' <summary>
    ''' Runway light uses, named as in Control.xml; the index is the SimObject's Use and the
    ''' Runway's LightsOn index (1 = Edge ... 6 = Touchdown Zone).
    ''' </summary>
    Friend aUse() As String = {"", "edge", "ctrline", "threshold", "papi_vasi", "approach", "tdzone"}

    Friend Class Runway
        Friend Name As String = ""
        ''' <summary>Lights are on until Control.xml turns them off.</summary>
        Friend LightsOn() As Boolean = {True, True, True, True, True, True, True}
    End Class

    Friend Class Airport
        Friend Name As String = ""
        Friend Lat, Lon As Double                                           'Radians
        Friend PosnKnown, Active, Open As Boolean
        Friend Opens, Closes As Integer                                     'Minutes since midnight
        Friend PCL_Trigger As String = ""
        Friend PCL_Tune As String = ""
        Friend PCL_AutoOff As Integer
        Friend PCL_On As Integer = -1                                       'Minutes left, -1 when off
        Friend listRunways As New List(Of Runway)
    End Class

    Friend Class SimObject
        Friend Name As String = ""
        Friend Title As String = ""
        Friend Runway As String = ""
        Friend Index_AP, Type, Use As Integer
        Friend ID As UInteger
        Friend Active, Off, AGL, AlwaysOn, PCL As Boolean
        Friend LastValue As Long
        Friend Lat, Lon As Double                                           'Radians
        Friend Alt_F, Hdg, Facing, Spread_H, Spread_V, GlideSlope As Single
        Friend Tan_GS1 As Double
        Friend GSType As String = ""
        Friend Duration_Seq, Duration_Flash, Flashes, SeqNum, Seed, Random, Beacon_Strobe_Freq As Integer
    End Class

    Friend listAirports As New List(Of Airport)
    Friend listSimObjects As New List(Of SimObject)

    'Index ranges of each light group within listSimObjects (set by GetSimObjects)
    Friend iSimObjects_Omni_Start, iSimObjects_Split_Start, iSimObjects_Approach_Start, iSimObjects_Strobe_Start As Integer
    Friend iSimObjects_PAPI_Start, iSimObjects_Wigwag_Start, iSimObjects_Beacon_Start As Integer
    Friend iSimObjects_Omni_End As Integer = -1, iSimObjects_Split_End As Integer = -1, iSimObjects_Approach_End As Integer = -1
    Friend iSimObjects_Strobe_End As Integer = -1, iSimObjects_PAPI_End As Integer = -1, iSimObjects_Wigwag_End As Integer = -1
    Friend iSimObjects_Beacon_End As Integer = -1

    Friend nEyepoint_Lat, nEyepoint_Lon, nCos_Eyepoint_Lat As Double       'Radians
    Friend nEyepoint_Alt_F As Double
    Friend fTOD As Integer
    Friend nVisibility_M As Integer
    Friend nTicks_20ms As Integer
    Friend nLocalTime, nTimeNow As Integer                                  'Minutes since midnight
    Friend sFreq_COM1 As String = "", sFreq_COM2 As String = "", sFreq_NAV1 As String = "", sFreq_NAV2 As String = ""
    Friend sFreq_ADF1 As String = "", sFreq_ADF2 As String = "", sCode_TRANS As String = ""
    Friend bXmit_COM1, bXmit_COM2 As Boolean

End Module
