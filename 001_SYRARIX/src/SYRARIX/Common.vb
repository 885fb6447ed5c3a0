' Holds the application's shared state and the helpers that work on it. It keeps constants, paths,
' unit factors and formats, selection indexes, and the loaded airport lists that every other
' module reads and writes. A table of model opcodes and their byte sizes drives FindOpCode, which
' walks the code in a binary model's "BGL " section and follows jumps, calls and branches to find
' an opcode. Initialize_OpCodes must run before that walk. Text-to-number helpers parse and format
' values using the current unit factor and format fields. Point-in-polygon and segment tests let
' callers drop or flag placements that lie on runways or taxiways, and the FillLine overloads
' insert evenly spaced placements between vertices.
Namespace SYRARIX
Module Common
    'Asserts
    Friend Const APP_VERSION As String = "4.3.04(g)"
    Friend Const APP_NAME As String = "Airfield Lights Toolbox"
    Friend Const APP_ABRV As String = "EVMEREX"
    Friend Const COMMERCIAL As Boolean = False

    Friend Const AFLTforP3D As String = "EVMEREX for P3D"

    'Lights
    Friend Const INVALID_ELEV As Integer = -9999
    ''' <summary>
    ''' NONE comes first, so a PlaceMode variable that was never assigned reads as NONE.
    ''' </summary>
    Friend Enum PlaceMode
        NONE
        NEW_LIGHT
        NEW_LINE
        EDIT_LIGHT
        EDIT_LINE
    End Enum

    'Aircraft
    Friend Const MOUSE_BREAKOUT As Integer = 3    'off aircraft this distance (pixels) before light can be (re-)captured.
    Friend Const SELECTSIZEIN As Integer = 5

    Friend Const FORMAT_HDG As String = "0.0#"      'allows for variable width heading display
    Friend Const FORMAT As String = "0.00"          'typical elevation display
    Friend Const FORMAT_FT As String = "0.0"        'before conversion to meters

    ''' <summary>
    ''' The four slew steps fall by a factor of ten each, from 30 down to 0.03.
    ''' </summary>
    Friend Const SLEW_FAST As Single = 30
    Friend Const SLEW_MEDIUM As Single = 3
    Friend Const SLEW_SLOW As Single = 0.3
    Friend Const SLEW_NUDGE As Single = 0.03
    'Animation
    Friend Const BEACON_PERIODIN As Integer = 4 '4 gives approx 2 flashes in real time. Increments the beacon's flasher every nth cycle. Flasher is 1-32 and x 0.125 s. per "tick"

    Friend Const LIGHT_ON As String = "3f80h"

    'Scenarios
    Friend Const SCEN_ATTPT As Integer = 2                     'Tick Int value starts at 0. give time for gui to draw initially.

    'Transitions
    Friend Const TRAN_ATTPT As Integer = 2                     'Tick Int value starts at 0
    Friend Const PCL_TRIGGER_ADF As String = "ADF Frequency"
    Friend Const PCL_TRIGGER_COMM As String = "COMM Frequency"
    Friend Const PCL_TRIGGER_NAV1 As String = "NAV1 Frequency"
    Friend Const PCL_TRIGGER_NAV2 As String = "NAV2 Frequency"
    Friend Const PCL_TRIGGER_TRANSPONDER As String = "Transponder Code"

    'Placement Dialog Defaults
    Friend Const DEFAULT_SPREAD_H As Integer = 180
    Friend Const DEFAULT_SPREAD_V As Integer = 90                   'Vertical ranges in deg well above highest runway DH
    Friend Const DEFAULT_TILT As Single = 3.0!                   'Need constant, as .Tilt only amplifies by + or - 3 from default
    Friend Const DEFAULT_BEACON_PERIOD As Integer = 2                      '2=Always ON
    Friend Const DEFAULT_BEACON_ON As Integer = 1
    Friend Const STROBE_FLASHES As Integer = 16
    'Model sizing default dimensions
    Friend Const SIZE_DEFAULT As Double = 0.001                   'Matches Model's default sizing
    Friend Const DEG_OUTLINE_SPLIT As Integer = 5                         'when placing outline of multiple lights, this degree increment between the center and outline lights

    Friend Const MAX_INTERSECT_LEN As Integer = 45              'max length of a line outline which can be intersected by a taxiway while drawing

    Friend Const sFilename_Lights_XML As String = "lib_Lights.xml"
    Friend Const sFilename_Bases_XML_FS9 As String = "lib_Bases_FS9.xml"
    Friend Const sFilename_Bases_XML_FSX As String = "lib_Bases_FSX.xml"
    Friend Const sFilename_Bases_XML_PV2 As String = "lib_Bases_P3Dv2.xml"

    Friend sPath_Projects As String
    Friend sPath_ProjectFolder As String
    Friend sDecSep As String
    Friend nPCL_AutoOff As Integer
    Friend sPath_P3D_Save As String

    Friend rectAC As Rectangle
    Friend rectSelect As Rectangle
    Friend nLat_MouseDown As Double
    Friend nLon_MouseDown As Double
    Friend nMouse_X As Integer
    Friend nMouse_Y As Integer
    Friend nCaptured_Mouse_X As Integer
    Friend nCaptured_Mouse_Y As Integer
    Friend colorBG As System.Drawing.Color

    Friend bTwyLt_Omni As Boolean     'this IS used
    Friend nRwy_This_Nom_Spacing As Single
    Friend nRwy_This_Offset_Edge As Single
    Friend nRwy_This_Complexity As Integer
    Friend sTwy_This_BaseModel_Edge As String
    Friend sTwy_This_BaseModel_CL As String
    Friend sTwy_This_Color_Edge As String
    Friend sTwy_This_Color_CL_F As String
    Friend sTwy_This_Color_CL_B As String
    Friend nTwy_This_Nom_Spacing_Edge As Single
    Friend nTwy_This_Min_Spacing_Edge As Single
    Friend nTwy_This_Nom_Spacing_CL As Single
    Friend nTwy_This_Min_Spacing_CL As Single
    Friend nTwy_This_Offset_Edge As Single
    Friend nTwy_This_Offset_CL As Single
    Friend nTwy_This_Intensity As Integer
    Friend nTwy_This_Complexity As Integer
    Friend nTwy_This_Deg_Turn As Single
    Friend nTwy_This_Deg_Interval As Integer
    Friend bTwy_This_Omni As Boolean     'this IS used

    Friend ARP_Lat As Double
    Friend ARP_Lon As Double
    Friend nLat_Max_AP As Double
    Friend nLat_Min_AP As Double
    Friend nLon_Max_AP As Double
    Friend nLon_Min_AP As Double
    Friend nLat_Max_Data As Double
    Friend nLat_Min_Data As Double
    Friend nLon_Max_Data As Double
    Friend nLon_Min_Data As Double
    Friend cosARP_Lat As Double
    Friend ARP_Elev As Double

    Friend Const BGL_TICK18 As Short = &H5FC
    Friend Const USRVAR As Short = &H312
    Friend Const USRVR2 As Short = &H314
    Friend Const VAR_BASE_LOCAL As Short = &H1
    Friend Const VAR_BASE_GLOBAL As Short = &H0

    Friend Const BGL_ERROR As String = "!*"
    Friend bAbort As Boolean = False

    Friend sProject_ID As String = ""
    Friend sPath_Airport_Ref As String = ""
    Friend sProject_ICAO As String = ""

    Friend bCreate As Boolean = False
    Friend sPCL_Trigger As String = ""
    Friend sPCL_Value As String = ""
    Friend bPCL_ErrorMsg_Issued As Boolean = False
    Friend bAirport_24Hr As Boolean = True
    Friend nAirport_Opens As Integer = 0
    Friend nAirport_Closes As Integer = 0
    Friend nAirport_OffsetUTC As Integer = 0

    Friend sPath_BaseModels As String = ""
    Friend sPath_BaseModels_FS9 As String = ""
    Friend sPath_BaseModels_FSX As String = ""
    Friend sPath_BaseModels_P3D As String = ""
    Friend sPath_BaseModels_Textures As String = ""
    Friend sPath_Mdls As String = ""

    Friend nSim_Lat As Double = 0
    Friend nSim_Lon As Double = 0
    Friend nSim_X As Integer = 0
    Friend nSim_Y As Integer = 0
    ''' <summary>
    ''' Starts at the INVALID_ELEV sentinel (-9999) rather than 0, so a ground elevation that has
    ''' not been set yet cannot pass for sea level.
    ''' </summary>
    Friend nSim_GroundElev As Double = INVALID_ELEV
    Friend nSim_Hdg As Double = 0
    Friend nSim_Alt As Double = 0
    Friend nPrev_Lat As Double = 0
    Friend nPrev_Lon As Double = 0
    Friend nPrev_Hdg As Double = 0

    Friend bSelectBox As Boolean = False
    Friend bMouseDown As Boolean = False

    Friend nRow_SelDist As Single = 0
    ''' <summary>
    ''' GetNumericString_Dist multiplies every parsed distance by this factor. The start value of 1
    ''' leaves entered numbers unchanged.
    ''' </summary>
    Friend k2M_Dist As Double = 1
    Friend k2M_Elev As Double = 1
    ''' <summary>
    ''' FormatNumericString_Dist and DistValueUnchanged read this field at call time, so reassigning
    ''' it changes how every later distance is shown and compared.
    ''' </summary>
    Friend sFormat_Dist As String = FORMAT_FT
    Friend sFormat_Elev As String = FORMAT
    Friend sUnits_Posn As String = "D"
    Friend sUnits_Elev As String = "Ft"
    Friend sUnits_Dist As String = "Ft"

    Friend listMRU_Placements As New List(Of String)
    Friend listMRU_Airports As New List(Of String)

    'View Toggles
    Friend listStrips_Stock As New List(Of Definitions.Strip)
    Friend listStrips_Data As New List(Of Definitions.Strip)
    ''' <summary>
    ''' This is a reference to the same list object as listStrips_Data, not a copy. Until it is
    ''' reassigned, adding to or removing from either name changes both.
    ''' </summary>
    Friend listStrips As List(Of Definitions.Strip) = listStrips_Data

    Friend bAC_Selected As Boolean = False
    Friend bAC_Captured As Boolean = False
    ''' <summary>
    ''' These indexes start at -1, which matches no list position. For example, OnTwySurface given
    ''' -1 as its skip index skips no surface.
    ''' </summary>
    Friend iSurface_Selected As Integer = -1
    Friend iSurface_Captured As Integer = -1
    Friend iSegment_Captured As Integer = -1
    Friend iStrip_Selected As Integer = -1
    Friend iStrip_Captured As Integer = -1
    Friend iStrip_LastSelected As Integer = -1
    Friend iPlacement_Selected As Integer = -1
    Friend iPlacement_Captured As Integer = -1
    Friend iPlacement_LastSelected As Integer = -1

    Friend bView_Runways As Boolean = False
    Friend bView_Links_Wide As Boolean = False
    Friend bView_Links_Narrow As Boolean = False
    Friend bView_Links_Closed As Boolean = False
    Friend bView_TaxiPaths As Boolean = False
    Friend bView_Links_Blank As Boolean = False
    Friend bView_VehiclePaths As Boolean = False
    Friend bView_Aprons As Boolean = False
    Friend bView_FailedTwys As Boolean = False
    Friend bView_StockData As Boolean = False
    Friend bView_DarKBG As Boolean = False
    Friend bView_On4PCL As Boolean = False

    Friend bReDrawing As Boolean = False
    Friend bOption_NoPurge As Boolean = False
    Friend nTwy_Width_Narrow As Double = 3
    Friend nPathWidth As Double = 3
    Friend nInc_LightSize As Integer = 0
    Friend bChanges As Boolean = False
    Friend bDefaultsChanged As Boolean = False
    Friend bDims_Dist_M As Boolean = False
    Friend bDims_Elev_M As Boolean = False
    ''' <summary>
    ''' The spacing and offset defaults are kept as separate metric and feet values rather than
    ''' being converted from one another.
    ''' </summary>
    Friend nRwyLt_Nom_Spacing_M As Single = 60              '(in meters)
    Friend nRwyLt_Offset_Edge_M As Single = 1.5!
    Friend nRwyLt_Nom_Spacing_Ft As Single = 200            '(in feet)
    Friend nRwyLt_Offset_Edge_Ft As Single = 5!
    Friend nRwyLt_Complexity As Integer = 2
    Friend sTwyLt_BaseModel_Edge As String = "Edge"
    Friend sTwyLt_BaseModel_CL As String = "Edge"
    Friend sTwyLt_Color_Edge As String = "Blue"
    Friend sTwyLt_Color_CL_F As String = "Green"
    Friend sTwyLt_Color_CL_B As String = "Green"
    Friend nTwyLt_Nom_Spacing_Edge_M As Single = 60
    Friend nTwyLt_Min_Spacing_Edge_M As Single = 10
    Friend nTwyLt_Nom_Spacing_CL_M As Single = 15           '(in meters)
    Friend nTwyLt_Min_Spacing_CL_M As Single = 10!
    Friend nTwyLt_Offset_Edge_M As Single = 1.5!
    Friend nTwyLt_Offset_CL_M As Single = 0!
    Friend nTwyLt_Nom_Spacing_Edge_Ft As Single = 200
    Friend nTwyLt_Min_Spacing_Edge_Ft As Single = 25
    Friend nTwyLt_Nom_Spacing_CL_Ft As Single = 50               '(in feet)
    Friend nTwyLt_Min_Spacing_CL_Ft As Single = 25!
    Friend nTwyLt_Offset_Edge_Ft As Single = 5!
    Friend nTwyLt_Offset_CL_Ft As Single = 0!
    Friend nTwyLt_Intensity As Integer = 1
    Friend nTwyLt_Complexity As Integer = 2
    Friend nTwyLt_Deg_Turn As Single = 5
    Friend nTwyLt_Deg_Interval As Integer = 30
    Friend listColor As New List(Of Definitions.ColorDef)                 'passed to define menu options for colors
    ''' <summary>
    ''' GetModelNames fills its combo boxes from this list, filtering on BaseModel and Omni and
    ''' showing Name.
    ''' </summary>
    Friend listLights As New List(Of Definitions.Light)          'Attributes of supplied Lights for display, placement, save

    Friend listUndo As New List(Of Definitions.UndoRedo)
    Friend listRedo As New List(Of Definitions.UndoRedo)

    Friend sAirport_ICAO As String = ""

    'Airport Surfaces data objects in the world offsets for P3D
    Friend listSurfaces As New List(Of Definitions.Surface)
    Friend listRunways As New List(Of Definitions.Runway)

    Friend listParking As New List(Of Definitions.Parking)
    Friend listTwyLinks As New List(Of Definitions.TwyLink)           'Taxiway Links
    Friend listTwyPts As New List(Of Definitions.TwyPt)
    Friend listTwyNames As New List(Of String)
    Friend listAprons As New List(Of Definitions.Apron)
    Friend listApronEdgeLights As New List(Of Definitions.ApronEdgeLights)

    ''' <summary>
    ''' A table slot that Initialize_OpCodes never fills keeps the default structure, with Name
    ''' Nothing and Size 0. OpCodeSize then returns 0 for that opcode.
    ''' </summary>
    Public Structure SOPCODE
        Dim Name As String
        Dim Size As Short ' up to 32,767 bytes, negative if varies with model tab count

        Friend Sub New(sName As String, nSize As Short)
            Name = sName
            Size = nSize
        End Sub

    End Structure

    ''' <summary>
    ''' Has 256 slots, indexed directly by opcode value. OpCodeSize returns -1 for any code above
    ''' 255, because such a code has no slot here.
    ''' </summary>
    Friend aOpCodes(255) As SOPCODE

    ''' <summary>
    ''' Fills aOpCodes. It must run before OpCodeSize or FindOpCode, because otherwise every slot
    ''' has Size 0 and every opcode the walk meets is handled as unknown. Each entry sized -1 here
    ''' has its own formula in OpCodeSize.
    ''' </summary>
    Friend Sub Initialize_OpCodes()
        'opcode, name, num of bytes

        aOpCodes(&HAD) = New SOPCODE("BGL_ANIMATE", 30)
        aOpCodes(&HC3) = New SOPCODE("BGL_ANIMATE_INDIRECT", 32)
        aOpCodes(&HBC) = New SOPCODE("BGL_BEGIN", 6)
        aOpCodes(&H23) = New SOPCODE("BGL_CALL", 4)
        aOpCodes(&H8A) = New SOPCODE("BGL_CALL32", 6)
        aOpCodes(&H38) = New SOPCODE("BGL_CONCAVE", 2)
        aOpCodes(&H96) = New SOPCODE("BGL_CRASH_START", -1)
        aOpCodes(&HBA) = New SOPCODE("DRAW_LINE_LIST", -1)
        aOpCodes(&HBB) = New SOPCODE("DRAW_POINT_LIST", -1)
        aOpCodes(&HB9) = New SOPCODE("DRAW_TRIANGLE_LIST", -1)
        aOpCodes(&HBD) = New SOPCODE("BGL_END", 2)
        aOpCodes(&H24) = New SOPCODE("BGL_IFIN1", 10)
        aOpCodes(&H1C) = New SOPCODE("BGL_IFIN2", 16)
        aOpCodes(&HB3) = New SOPCODE("BGL_IFINF1", 16)
        aOpCodes(&H39) = New SOPCODE("BGL_IFMSK", 8)
        aOpCodes(&H5F) = New SOPCODE("BGL_IFSIZEV", 8)
        aOpCodes(&H9E) = New SOPCODE("BGL_INTERPOLATE", 20)
        aOpCodes(&HD) = New SOPCODE("BGL_JUMP", 4)
        aOpCodes(&H88) = New SOPCODE("BGL_JUMP32", 6)
        aOpCodes(&H2E) = New SOPCODE("BGL_LCOLOR24", 6)
        aOpCodes(&HB2) = New SOPCODE("BGL_LIGHT", 44)
        aOpCodes(&HB6) = New SOPCODE("BGL_MATERIAL_LIST", -1)
        aOpCodes(&HC2) = New SOPCODE("BGL_MODWORD", 26)
        aOpCodes(&HBF) = New SOPCODE("BGL_MOUSERECT_LIST", -1)
        aOpCodes(&H2) = New SOPCODE("BGL_NOOP", 2)
        aOpCodes(&H9F) = New SOPCODE("BGL_OVERRIDE", 6)
        aOpCodes(&H46) = New SOPCODE("BGL_POINT_VICALL", 22)
        aOpCodes(&H83) = New SOPCODE("BGL_RESCALE", 12)
        aOpCodes(&H22) = New SOPCODE("BGL_RETURN", 2)
        aOpCodes(&H26) = New SOPCODE("BGL_SETWRD", 6)
        aOpCodes(&HB8) = New SOPCODE("BGL_SET_MATERIAL", 6)
        aOpCodes(&HC1) = New SOPCODE("BGL_SET_MATERIAL_ANIMATE", 16)
        aOpCodes(&HC4) = New SOPCODE("BGL_SET_MATRIX_INDIRECT", 4)
        aOpCodes(&HC0) = New SOPCODE("BGL_SET_MOUSERECT", 4)
        aOpCodes(&H41) = New SOPCODE("BGL_SHADOW_VICALL", 6)
        aOpCodes(&H40) = New SOPCODE("BGL_SHADOW_VPOSITION", 4)
        aOpCodes(&H34) = New SOPCODE("BGL_SUPER_SCALE", 10)
        aOpCodes(&HB7) = New SOPCODE("BGL_TEXT_LIST", -1)
        aOpCodes(&HB1) = New SOPCODE("BGL_TAG", 22)
        aOpCodes(&HB4) = New SOPCODE("BGL_TEXT_SIZE", 6)
        aOpCodes(&HAE) = New SOPCODE("BGL_TRANSFORM_END", 2)
        aOpCodes(&HC6) = New SOPCODE("BGL_TRANSFORM_INDIRECT", 6)
        aOpCodes(&HAF) = New SOPCODE("BGL_TRANSFORM_MATRIX", 50)
        aOpCodes(&H89) = New SOPCODE("BGL_VAR_BASE32", 6)
        aOpCodes(&HB5) = New SOPCODE("BGL_VERT_LIST", -1)
        aOpCodes(&H3A) = New SOPCODE("BGL_VPOSITION", 12)
        aOpCodes(&H8E) = New SOPCODE("BGL_VFILE_MARKER", 4)
        aOpCodes(&H3B) = New SOPCODE("BGL_VINSTANCE", 6)
        aOpCodes(&H4C) = New SOPCODE("BGL_VSCALE", 16)
        aOpCodes(&HAC) = New SOPCODE("BGL_ZBIAS", 4)

    End Sub
    ''' <summary>
    ''' Returns the total byte length of the opcode found at iOffset in data. The result is -1 for a
    ''' code outside the table and 0 for an unassigned slot. A fixed size is returned as listed. For
    ''' a -1 entry, the size is computed from a count word stored inside the opcode itself.
    ''' </summary>
    Friend Function OpCodeSize(nOpCode As Integer, ByRef data() As Byte, iOffset As Integer) As Integer
        OpCodeSize = -1

        If nOpCode >= 0 And nOpCode <= aOpCodes.GetUpperBound(0) Then
            OpCodeSize = aOpCodes(nOpCode).Size
            If OpCodeSize < 0 Then        '2 possible case variable sizes; without and with a "num points" uint16 at byte 6
                If nOpCode = &HBB Or nOpCode = &HBA Or nOpCode = &HB9 Then
                    ' The three DRAW_* list opcodes use 2 bytes per counted item plus 8. For
                    ' example, a DRAW_POINT_LIST holding 10 at byte 6 gives 2*10+8 = 28 bytes.
                    OpCodeSize = 2 * BitConverter.ToUInt16(data, iOffset + 6) + 8
                Else
                    Dim nOffset As Integer = 8        'Typical offset of op-code inherent data from 0. Some exceptions
                    ' Each case sets a per-item size, which is multiplied by the unsigned count
                    ' word at byte 2. The case may also change the fixed overhead that is added
                    ' after the multiplication.
                    Select Case nOpCode
                        Case &HB6   'BGL_MATERIAL_LIST
                            OpCodeSize = 68
                        Case &HB7   'BGL_TEXT_LIST
                            OpCodeSize = 80
                        Case &HB5   'BGL_VERT_LIST
                            OpCodeSize = 32
                        Case &HBF   'BGL_MOUSERECT_LIST
                            OpCodeSize = 44
                            nOffset = 4
                        Case &H96   'BGL_CRASH_START
                            OpCodeSize = 1
                            nOffset = 0
                        Case Else
                            ' A variable-size opcode with no case here raises a critical message
                            ' box. It is then sized as 2 bytes per counted item with no overhead,
                            ' so the walk can still continue.
                            MsgBox("Need OpCodeSize calculation For &H" & nOpCode.ToString("x2"), MsgBoxStyle.Critical)
                            OpCodeSize = 2      '(+nOffset) minimum
                            nOffset = 0
                    End Select

                    ' Worked examples: a VERT_LIST with count 3 gives 32*3+8 = 104 bytes, and a
                    ' MOUSERECT_LIST with count 2 gives 44*2+4 = 92 bytes. For CRASH_START the
                    ' result is 1*n+0, so the word at byte 2 is its whole length.
                    OpCodeSize = OpCodeSize * BitConverter.ToUInt16(data, iOffset + 2) + nOffset
                End If
            End If

        End If

    End Function
    ''' <summary>
    ''' Searches the model's "BGL " section for opcode by following control flow rather than reading
    ''' the bytes in file order. Jumps redirect the walk, calls push a return address, and
    ''' conditional opcodes queue their skip target as a separate branch. Matches are counted in
    ''' visit order. The function returns the offset of the nOccurrence-th match (1-based), or -1 if
    ''' there is none.
    ''' </summary>
    Friend Function FindOpCode(opcode As UInt16, ByRef data() As Byte, nOccurrence As Integer) As Integer
        Dim bHasOpCodeSize_UnknownAsk As Boolean = False
        Dim aUnknownOpCodeOffsets As New List(Of Integer)

        Dim nCode As UInt16
        Dim aCallOffsets As New List(Of Integer)

        Dim aOffsets_Next As New List(Of Integer)
        ' Later resized to one flag per byte offset up to the section end. Marking each opcode
        ' offset as visited stops loops and merging branches from being walked twice.
        Dim aProcessed(-1) As Boolean

        Dim nOffset_Process As Integer
        Dim nBGL_End As Integer
        Dim nOffset_Next As Integer
        Dim nOccurrence_This As Integer = 0
        Dim iFindOpCode As Integer = -1

        ' If no "BGL " section is found (result 0 or less), the walk is skipped and the function
        ' returns -1.
        nOffset_Process = Files_Binary.FindSectionInRIFF(data, 0, "BGL ", "", 1)                                                 'find the "Base" section "BGL "
        If nOffset_Process > 0 Then
            nBGL_End = Files_Binary.SectionEnd(data, nOffset_Process)
            ReDim aProcessed(nBGL_End)

            ' The first opcode sits 8 bytes past the section start, after the id and the 4-byte
            ' size. AlignToWord reads the same layout.
            aOffsets_Next.Add(nOffset_Process + 8)
            Do While aOffsets_Next.Count > 0                        'continue processing until branches have been completed
                ' Branches are taken in the order they were queued, starting from index 0.
                nOffset_Process = aOffsets_Next(0)
                aOffsets_Next.RemoveAt(0)

                Do While nOffset_Process < nBGL_End                                                       'then while not the end of this section,

                    nCode = BitConverter.ToUInt16(data, nOffset_Process)
                    ' Reaching an offset that was already visited ends only the current branch.
                    ' Queued branches still run.
                    If aProcessed(nOffset_Process) Then Exit Do           'make sure we break loop if already processed
                    aProcessed(nOffset_Process) = True
                    ' A match counts once even if several paths reach it, because it is marked as
                    ' visited on the first visit.
                    If nCode = opcode Then
                        nOccurrence_This += 1
                        If nOccurrence_This = nOccurrence Then
                            iFindOpCode = nOffset_Process
                            Exit Do
                        End If
                    End If

                    nOffset_Next = nOffset_Process + OpCodeSize(nCode, data, nOffset_Process)
                    ' A size above 0 means the opcode is known. Both 0 (an unassigned slot) and -1
                    ' (a code outside the table) fall through to the unknown handling below.
                    If nOffset_Next > nOffset_Process Then                'known opcode size
                        bHasOpCodeSize_UnknownAsk = False
                        Select Case nCode
                            ' A return resumes at the most recently pushed call's return address.
                            ' If no call is pending, the branch ends by jumping to the section
                            ' end.
                            Case &H22   'BGL_Return
                                If aCallOffsets.Count > 0 Then
                                    nOffset_Next = aCallOffsets(aCallOffsets.Count - 1)
                                    aCallOffsets.RemoveAt(aCallOffsets.Count - 1)
                                Else
                                    nOffset_Next = nBGL_End
                                End If
                            ' These conditional opcodes hold a signed 16-bit displacement,
                            ' measured from the opcode start, at byte 2. The skip target is queued
                            ' as a new branch while the walk falls through. For example, a
                            ' BGL_IFIN1 at 200h with displacement 40h queues 240h and continues at
                            ' 20Ah.
                            Case &H1C, &H24, &H39, &H5F 'BGL_IFIN2 etc
                                aOffsets_Next.Add(nOffset_Process + BitConverter.ToInt16(data, nOffset_Process + 2))
                            Case &HB3   'BGL_IFINF1
                                ' This conditional works the same way but reads a 32-bit
                                ' displacement.
                                aOffsets_Next.Add(nOffset_Process + BitConverter.ToInt32(data, nOffset_Process + 2))
                            Case &HD    'BGL_Jump
                                ' An unconditional jump replaces the fall-through offset, so the
                                ' bytes between the jump and its target are never walked along
                                ' this path.
                                nOffset_Next = nOffset_Process + BitConverter.ToInt16(data, nOffset_Process + 2)
                            Case &H88   'BGL_JUMP32
                                nOffset_Next = nOffset_Process + BitConverter.ToInt32(data, nOffset_Process + 2)
                            Case &H23, &H3B, &H46   'BGL_Call etc
                                ' The return address is the offset just past the call. For
                                ' example, a BGL_CALL at 300h with displacement 100h pushes 304h
                                ' and continues at 400h.
                                aCallOffsets.Add(nOffset_Process + OpCodeSize(nCode, data, nOffset_Process))             'to allow for a later return jump from a BGL_return
                                nOffset_Next = nOffset_Process + BitConverter.ToInt16(data, nOffset_Process + 2)
                            Case &H8A   'BGL_Call32
                                aCallOffsets.Add(nOffset_Process + OpCodeSize(nCode, data, nOffset_Process))             'to allow for a later return jump from a BGL_return
                                nOffset_Next = nOffset_Process + BitConverter.ToInt32(data, nOffset_Process + 2)
                        End Select
                    ElseIf Not aUnknownOpCodeOffsets.Contains(nOffset_Process) Then
                        aUnknownOpCodeOffsets.Add(nOffset_Process)
                        If Not bHasOpCodeSize_UnknownAsk Then
                            If MsgBox("Unknown opcode (""" & nCode.ToString("x2") & """) at address 0h" & nOffset_Process.ToString("x8") & ".",
                               MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                                End
                            Else
                                bHasOpCodeSize_UnknownAsk = True    'don't repeatedly nag during this operation
                            End If
                        End If
                    Else
                        nOffset_Next = nOffset_Next + 2
                    End If    'if opcodesize > 0, else unknown

                    nOffset_Process = nOffset_Next
                Loop
            Loop    'continue while branches have been completed
        End If

        Return iFindOpCode     '-1 if the requested occurrence was not found

    End Function
    ''' <summary>
    ''' Turns empty text into 0. Other text goes through Single.Parse with the current culture,
    ''' which throws on non-numeric input. VB string comparison treats Nothing as equal to "", so
    ''' Nothing also gives 0.
    ''' </summary>
    Friend Function GetNumericString(sNumber As String) As Single
        If sNumber <> "" Then
            Return Single.Parse(sNumber)
        Else
            Return 0
        End If
    End Function
    Friend Function GetNumericString_Dist(sNumber As String) As Single
        If sNumber <> "" Then
            ' Applies the module-wide distance factor. For example, "10" with k2M_Dist at 0.5
            ' returns 5, and empty text still returns 0 without scaling.
            Return Single.Parse(sNumber) * CSng(k2M_Dist)
        Else
            Return 0
        End If
    End Function
    Friend Function GetIntegerString(sNumber As String) As Integer
        If sNumber <> "" Then
            ' Integer.Parse rejects fractional text such as "2.5", so such input throws instead of
            ' being rounded.
            Return Integer.Parse(sNumber)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Reformats numeric text, for example "3.14159" with "0.00" gives "3.14". Empty text stays
    ''' empty rather than becoming a formatted zero.
    ''' </summary>
    Friend Function FormatNumericString(sNumber As String, sFormat As String) As String
        If sNumber <> "" Then
            Return Single.Parse(sNumber).ToString(sFormat)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Both wrappers read sFormat_Dist or sFormat_Elev when called, so their output follows the
    ''' current unit settings.
    ''' </summary>
    Friend Function FormatNumericString_Dist(sNumber As String) As String
        Return FormatNumericString(sNumber, sFormat_Dist)
    End Function
    Friend Function FormatNumericString_Elev(sNumber As String) As String
        Return FormatNumericString(sNumber, sFormat_Elev)
    End Function
    ''' <summary>
    ''' Compares a stored distance against a text box using the current distance format, through
    ''' TextValueUnchanged.
    ''' </summary>
    Friend Function DistValueUnchanged(sValue As String, tb As TextBox) As Boolean
        Return TextValueUnchanged(sValue, sFormat_Dist, tb)
    End Function
    Friend Function ElevValueUnchanged(sValue As String, tb As TextBox) As Boolean
        Return TextValueUnchanged(sValue, sFormat_Elev, tb)
    End Function
    ''' <summary>
    ''' Decides whether a text box still shows its stored value by formatting that value the same
    ''' way and comparing the two strings exactly. The comparison is on text, not on numbers.
    ''' </summary>
    Friend Function TextValueUnchanged(sValue As String, sFormat As String, tb As TextBox) As Boolean
        'Find whether text edit has changed from  stored VALUE and FORMATTED TEXT value
        If sValue = "" Then
            If tb.Text = "" Then
                TextValueUnchanged = True
            Else
                ' An empty stored value also matches a box that shows zero in the given format.
                ' For example, "0.00" with FORMAT counts as unchanged.
                TextValueUnchanged = 0.ToString(sFormat).Equals(tb.Text)
            End If
        Else
            ' For example, a stored "7.5" with format "0.00" expects "7.50". A box reading "7.5"
            ' therefore counts as changed.
            TextValueUnchanged = Single.Parse(sValue).ToString(sFormat).Equals(tb.Text)
        End If
    End Function
    ''' <summary>
    ''' Reads the 4-byte size at iStart + 4 and returns iStart + 8 + size, the offset just past that
    ''' section. If that is odd, a zero byte is written there, and CopyBytes moves the offset past it,
    ''' so the size takes the pad too: iStart 100 with size 21 gives 130 and size 22. An empty array
    ''' returns 0.
    ''' </summary>
    Friend Function AlignToWord(ByRef data() As Byte, iStart As Integer) As Integer
        If data.Length > 0 Then
            AlignToWord = iStart + BitConverter.ToInt32(data, iStart + 4) + 8
            If (AlignToWord And &H1) > 0 Then
                ' BitConverter.GetBytes(0) yields four zero bytes, and the count of 1 copies only
                ' one of them as the pad.
                Files_Binary.CopyBytes(BitConverter.GetBytes(0), data, 0, AlignToWord, 1)
                Files_Binary.CopyBytes(BitConverter.GetBytes(AlignToWord - iStart - 8), data, 0, iStart + 4, 4)     'size of iStart now includes the pad
            End If
        End If

    End Function

    'Solitary strips check
    Friend Sub CheckOnSurface(strip As Definitions.Strip, bReplace As Boolean, iSurface As Integer)
        ' Tests each placement in the strip against every runway and against the taxiway surfaces
        ' other than iSurface. A hit is either flagged or removed. The loop runs backwards so that
        ' RemoveAt never shifts a placement that has not been visited yet.
        For i As Integer = strip.Placements.Count - 1 To 0 Step -1
            If OnRunway(strip.Placements(i).Posn) OrElse OnTwySurface(strip.Placements(i).Posn, iSurface) Then
                If bReplace Then
                    ' Clearing &H1000 and then OR-ing it back in simply leaves that bit set,
                    ' whatever its previous state.
                    strip.Placements(i).Flags = (strip.Placements(i).Flags And Not &H1000) Or &H1000
                Else
                    strip.Placements.RemoveAt(i)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Checks the placements against runways only. In replace mode a hit gets flags &amp;H2000 and
    ''' &amp;H1000 and its Elev is set to 0; otherwise it is removed, again walking backwards.
    ''' </summary>
    Friend Sub CheckOnRunway(strip As Definitions.Strip, bReplace As Boolean)

        For i As Integer = strip.Placements.Count - 1 To 0 Step -1
            If OnRunway(strip.Placements(i).Posn) Then
                If bReplace Then
                    strip.Placements(i).Flags = strip.Placements(i).Flags Or &H2000 Or &H1000
                    strip.Placements(i).Elev = 0
                Else
                    strip.Placements.RemoveAt(i)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Tests posn against each runway surface, from last to first. The four threshold corners form
    ''' a polygon, and an even-odd crossing test treats Lon as x and Lat as y. The loop stops at the
    ''' first runway that contains the point.
    ''' </summary>
    Private Function OnRunway(posn As Geography.LatLon) As Boolean
        Dim inside As Boolean = False
        Dim corners(3) As Geography.LatLon

        Dim runway As Definitions.Runway
        For iSurface As Integer = listSurfaces.Count - 1 To 0 Step -1                'for each runway bounding box
            If listSurfaces(iSurface).Type = Definitions.SurfaceType.Runway Then
                ' Only the first segment of a runway surface is read, and its Index selects the
                ' runway in listRunways.
                runway = listRunways(listSurfaces(iSurface).Segments(0).Index)
                corners = {runway.Posn_Threshold_Pri(0), runway.Posn_Threshold_Pri(1),
                           runway.Posn_Threshold_Sec(0), runway.Posn_Threshold_Sec(1)}

                Dim i, j As Integer       'input of position edges of each strip (4 corners)
                j = 3
                For i = 0 To 3 Step 1       'point in polygon test
                    ' The flag toggles for each edge that straddles posn's latitude and crosses it
                    ' east of posn. An edge whose two corners share a latitude fails the first
                    ' condition, so the division never has a zero divisor.
                    If (corners(i).Lat > posn.Lat) <> (corners(j).Lat > posn.Lat) AndAlso
                       posn.Lon < (corners(j).Lon - corners(i).Lon) * (posn.Lat - corners(i).Lat) / (corners(j).Lat - corners(i).Lat) + corners(i).Lon Then
                        inside = Not inside
                    End If
                    j = i
                Next
            End If
            If inside Then Exit For
        Next

        Return inside

    End Function
    ''' <summary>
    ''' Returns True when posnTest lies inside the four-corner outline of any taxiway link belonging
    ''' to any taxiway surface other than iSurface. If no links have been loaded, every surface is
    ''' skipped and the result is False.
    ''' </summary>
    Friend Function OnTwySurface(posnTest As Geography.LatLon, iSurface As Integer) As Boolean
        Dim i, k As Integer
        Dim polygon As List(Of Geography.LatLon)
        Dim corners() As Geography.LatLon

        For i = 0 To listSurfaces.Count - 1
            ' Skipping iSurface keeps a surface from being tested against itself. Passing -1 skips
            ' nothing.
            If i <> iSurface Then
                ' Only taxiway surfaces are tested here; their segment indexes point into listTwyLinks.
                If listTwyLinks.Count > 0 AndAlso                                       'check if Links have been loaded
                   IsTwySurface(i) Then
                    For k = listSurfaces(i).Segments.Count - 1 To 0 Step -1
                        corners = listTwyLinks(listSurfaces(i).Segments(k).Index).Corners

                        'order the corners around the link's outline
                        polygon = New List(Of Geography.LatLon)
                        polygon.Add(corners(0))
                        polygon.Add(corners(1))
                        polygon.Add(corners(3))
                        polygon.Add(corners(2))
                        If PtInPoly(posnTest, polygon) Then Exit For
                    Next
                    ' After an inner For loop that runs to completion, k is -1. A value of 0 or
                    ' more means a link matched, so the outer loop also stops early.
                    If k >= 0 Then Exit For
                End If    'looking for Links to check
            End If    'skip this surface
        Next i

        ' i stays below the count only when the outer loop exited early on a match.
        Return i < listSurfaces.Count
    End Function

    ''' <summary>
    ''' Builds a line from a sample placement and a list of vertices. For each pair of vertices it
    ''' adds a copy at the first vertex and inserts interims up to the next one. A final copy is
    ''' then added at the last vertex.
    ''' </summary>
    Friend Sub FillLine(ByRef strip As Definitions.Strip,
                        pSample As Definitions.Placement, vertices As List(Of Geography.LatLon), spacing As Double)
        Dim distHead, heading As Double
        Dim plc As Definitions.Placement = pSample.DeepCopy

        'Supports multiple vertices.
        For i As Integer = 1 To vertices.Count - 1
            plc.Posn = vertices(i - 1)
            strip.Placements.Add(plc.DeepCopy)
            Geography.CalcDistAndHeading(vertices(i - 1), vertices(i), distHead, heading, True)
            ' Strip.Placements.Count - 1 is the copy just added, so interims are inserted after it
            ' and before the next vertex's copy.
            FillLine(strip, strip.Placements.Count - 1, distHead, heading, spacing)
        Next

        ' With no vertices the loop does not run, and one copy of pSample is added at its own
        ' position. With a single vertex, one placement is added at that vertex.
        If vertices.Count > 0 Then
            plc.Posn = vertices(vertices.Count - 1)
        End If
        strip.Placements.Add(plc.DeepCopy)
    End Sub


    ''' <summary>
    ''' Refills an existing strip at a new spacing. It keeps the vertices, drops the interims made
    ''' by earlier fills, and fills every gap again.
    ''' </summary>
    Friend Sub FillLine(ByRef strip As Definitions.Strip, spacing As Double)
        Dim vertices As New List(Of Definitions.Placement)

        'find all vertices, skipping previously filled interims
        For i As Integer = 0 To strip.Placements.Count - 1
            ' The first and last placements are always kept. Interior placements carrying the
            ' &H8000 interim mark are dropped.
            If i = 0 Or i = strip.Placements.Count - 1 Or (strip.Placements(i).Flags And &H8000) = 0 Then
                vertices.Add(strip.Placements(i))
                ' The mark is cleared on every kept placement, so an end that had been an interim
                ' becomes a real vertex on later refills.
                vertices(vertices.Count - 1).Flags = vertices(vertices.Count - 1).Flags And Not &H8000
            End If
        Next

        'Rebuild Filled Light Placement List
        strip.Placements.Clear()
        ' Needs at least one placement. If the strip is empty, vertices(0) throws.
        strip.Placements.Add(vertices(0).DeepCopy)

        'Add the Vertices and Fill the in between Intervals
        For i As Integer = 1 To vertices.Count - 1
            ' Each gap is filled from the previous vertex, which is always the last item in the
            ' list at that point. Only then is the next vertex appended.
            FillLine(strip, strip.Placements.Count - 1, vertices(i).Posn, spacing)
            strip.Placements.Add(vertices(i).DeepCopy)
        Next

        'Assures a Strobe flashes in sync despite any camera POV toggles
        If strip.ModelName.StartsWith("Strobe", StringComparison.OrdinalIgnoreCase) Then
            For i As Integer = 0 To strip.Placements.Count - 1
                ' Bits 2 to 6 (&H7C) receive the placement index modulo 32. Index 5 gives 5<<2 =
                ' 20 (&H14), and index 33 gives 132 And &H7C = 4, the same as index 1.
                strip.Placements(i).Flags = (strip.Placements(i).Flags And Not &H7C) Or
                                            (i << 2 And &H7C)
            Next
        End If

        ' The final vertex is added without a fill call after it, so it gets its own MakePoint
        ' here.
        DisplayData.MakePoint(strip, strip.Placements.Count - 1)
    End Sub

    ''' <summary>
    ''' Inserts interims after the placement at iPlacement_Start toward PosnEnd, but does not add a
    ''' placement at PosnEnd; the caller must add it. The strobe renumbering covers the start
    ''' placement and everything after it.
    ''' </summary>
    Friend Sub FillLine(ByRef strip As Definitions.Strip, iPlacement_Start As Integer, PosnEnd As Geography.LatLon, spacing As Double)
        Dim distHead, heading As Double

        Geography.CalcDistAndHeading(strip.Placements(iPlacement_Start).Posn, PosnEnd, distHead, heading, True)
        FillLine(strip, iPlacement_Start, distHead, heading, spacing)

        'Assures a Strobe flashes in sync despite any camera POV toggles
        If strip.ModelName.StartsWith("Strobe", StringComparison.OrdinalIgnoreCase) Then
            For i As Integer = iPlacement_Start To strip.Placements.Count - 1
                strip.Placements(i).Flags = (strip.Placements(i).Flags And Not &H7C) Or
                                            (i << 2 And &H7C)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Core fill routine. It inserts evenly spaced copies of the start placement along hdg,
    ''' directly after iPlacement_Start, so that no gap exceeds spacing_max. The end vertex is never
    ''' added here.
    ''' </summary>
    Private Sub FillLine(ByRef strip As Definitions.Strip,
                        iPlacement_Start As Integer, length As Double, hdg As Double, spacing_max As Double)

        Dim plcData As Definitions.Placement = strip.Placements(iPlacement_Start).DeepCopy        'use only to get line model, posn, offset, etc; not heading
        Dim posn_Vertex As Geography.LatLon = plcData.Posn.DeepCopy                     'define the interval start vertex in the loop

        ' A length equal to spacing_max, or shorter, inserts nothing, but the strip's points are
        ' still rebuilt below.
        If length > spacing_max Then                'we need interims
            ' The mark is set on the working copy, so every inserted interim carries &H8000 and
            ' the refill overload can strip them later.
            plcData.Flags = plcData.Flags Or &H8000

            ' Example: length 100 and spacing 30 give Fix(3.3323)+1 = 4 segments of 25.001 and 3
            ' interims. For length 60, subtracting the margin gives Fix(1.999)+1 = 2 segments, not
            ' 3.
            Dim nSegmentCount As Integer = CInt(Fix(length / spacing_max - SIZE_DEFAULT)) + 1      'this many segments to break the line
            Dim distSegment As Double = length / nSegmentCount + SIZE_DEFAULT                            'break up the line at equal interims
            Dim distFromStart As Double = distSegment
            Dim i As Integer = iPlacement_Start             'assure first Placement is inserted after this one

            'only Place interims, not terminal vertices here
            Do
                ' Each interim is inserted right after the previous one, which keeps the list in
                ' order along the line.
                i += 1
                ' Every interim is positioned from the saved start vertex at its cumulative
                ' distance, not chained from the previous interim.
                Geography.PositionFromDistAndHeading(posn_Vertex, distFromStart, hdg, plcData.Posn)
                strip.Placements.Insert(i, plcData.DeepCopy)

                distFromStart += distSegment
                nSegmentCount -= 1
            Loop While nSegmentCount > 1
        End If
        ' The strip's display points are rebuilt after every call, including calls that insert
        ' nothing.
        DisplayData.MakePoints_Strip(strip)
    End Sub

    ''' <summary>
    ''' Parses a length that may carry a unit suffix. "12F" becomes 12*0.304801 = 3.657612, "5M"
    ''' becomes 5, and "5" becomes 5.
    ''' </summary>
    Friend Function MFtoM(s As String) As Single
        Dim IsFeet As Boolean = s.EndsWith("F")
        Dim VarOut As Single

        ' Only the uppercase suffixes F and M are stripped. "12f" keeps its suffix and parses to
        ' 0.
        If IsFeet Or s.EndsWith("M") Then s = s.Substring(0, s.Length - 1)           'strip the feet or meters suffix
        ' If TryParse fails, VarOut keeps its default of 0, so bad or empty text returns 0 instead
        ' of throwing.
        Single.TryParse(s, VarOut)
        If IsFeet Then
            VarOut *= 0.304801F
        End If

        Return VarOut
    End Function
    ''' <summary>
    ''' Fills cb with the names of lights from listLights whose BaseModel starts with one of the
    ''' prefixes, ignoring case. Names already listed are skipped, and with bOnlyOmni only omni
    ''' lights are listed. The box widens to fit the names.
    ''' </summary>
    Friend Sub GetModelNames(cb As ComboBox, sPrefix() As String, bOnlyOmni As Boolean)   'include partial matches if String array has >1 substring
        Dim match_index As Integer            'accomodates String prefix array search

        If cb IsNot Nothing Then
            cb.Items.Clear()
            cb.Sorted = True
            Using g As Graphics = cb.CreateGraphics
                For Each light As Definitions.Light In listLights
                    ' An empty prefix array accepts every light.
                    If sPrefix.GetUpperBound(0) >= 0 Then
                        ' If no prefix matches, the loop leaves match_index at -1 and the light is
                        ' rejected below.
                        For match_index = sPrefix.GetUpperBound(0) To 0 Step -1
                            If light.BaseModel.StartsWith(sPrefix(match_index), StringComparison.OrdinalIgnoreCase) Then Exit For
                        Next match_index
                    Else
                        match_index = 0
                    End If
                    ' The prefix, duplicate and omni tests are joined with And, so all three are
                    ' evaluated for each light.
                    If match_index >= 0 And cb.FindStringExact(light.Name) < 0 And (Not bOnlyOmni Or light.Omni) Then
                        cb.Items.Add(light.Name)
                        ' Each added name widens the box to its measured text width plus four font
                        ' heights. The box is never narrowed.
                        cb.Width = Math.Max(cb.Width, CInt(g.MeasureString(light.Name, cb.Font).Width) + cb.Font.Height * 4)
                    End If
                Next
            End Using

            ' A list with one entry is auto-selected, but only when the box has no text yet.
            If cb.Items.Count = 1 And cb.Text = "" Then cb.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Lists model names from the three base-model folders. For each prefix, a folder contributes
    ''' only when it holds at least one _Bar, one _Post and one _Head .mdl file matching that
    ''' prefix. Names come from the _Bar files. With an empty prefix array nothing is listed.
    ''' </summary>
    Friend Sub GetModelNames_App_T(cb As ComboBox, sPrefix() As String) 'lists models found in all three model base directories
        Dim match_index As Integer
        Dim sFile As String
        Dim d_P3D, d_FSX, d_FS9 As Collections.ObjectModel.ReadOnlyCollection(Of String)

        If cb IsNot Nothing Then
            cb.Items.Clear()
            cb.Sorted = True
            If sPrefix.GetUpperBound(0) >= 0 Then
                For match_index = sPrefix.GetUpperBound(0) To 0 Step -1
                    ' The three collections are reset to empty for every prefix, so a folder that
                    ' fails the check adds nothing for that prefix.
                    d_P3D = New Collections.ObjectModel.ReadOnlyCollection(Of String)(New List(Of String))                 'this doesn't assume any base folders exist
                    d_FSX = New Collections.ObjectModel.ReadOnlyCollection(Of String)(New List(Of String))
                    d_FS9 = New Collections.ObjectModel.ReadOnlyCollection(Of String)(New List(Of String))

                    ' The three pattern checks are independent. They prove that each kind of file
                    ' exists for the prefix, not that every model has all three files.
                    If My.Computer.FileSystem.GetFiles(sPath_BaseModels_P3D, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Bar.mdl").Count > 0 AndAlso
                       My.Computer.FileSystem.GetFiles(sPath_BaseModels_P3D, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Post.mdl").Count > 0 AndAlso
                       My.Computer.FileSystem.GetFiles(sPath_BaseModels_P3D, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Head.mdl").Count > 0 Then
                        d_P3D = My.Computer.FileSystem.GetFiles(sPath_BaseModels_P3D, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Bar.mdl")
                    End If

                    If My.Computer.FileSystem.GetFiles(sPath_BaseModels_FSX, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Bar.mdl").Count > 0 AndAlso
                       My.Computer.FileSystem.GetFiles(sPath_BaseModels_FSX, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Post.mdl").Count > 0 AndAlso
                       My.Computer.FileSystem.GetFiles(sPath_BaseModels_FSX, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Head.mdl").Count > 0 Then
                        d_FSX = My.Computer.FileSystem.GetFiles(sPath_BaseModels_FSX, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Bar.mdl")
                    End If

                    If My.Computer.FileSystem.GetFiles(sPath_BaseModels_FS9, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Bar.mdl").Count > 0 AndAlso
                       My.Computer.FileSystem.GetFiles(sPath_BaseModels_FS9, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Post.mdl").Count > 0 AndAlso
                       My.Computer.FileSystem.GetFiles(sPath_BaseModels_FS9, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Head.mdl").Count > 0 Then
                        d_FS9 = My.Computer.FileSystem.GetFiles(sPath_BaseModels_FS9, FileIO.SearchOption.SearchTopLevelOnly, sPrefix(match_index) & "*_Bar.mdl")
                    End If

                    ' Names from the first folder are added without a duplicate check. The other
                    ' two folders skip names that are already listed.
                    For Each sMdlFile As String In d_P3D
                        sFile = IO.Path.GetFileNameWithoutExtension(sMdlFile)
                        ' "_Bar" is four characters, so "Edge_Bar.mdl" lists as "Edge".
                        sFile = sFile.Substring(0, sFile.Length - 4)                            'remove "_Bar" on end
                        cb.Items.Add(sFile)
                    Next

                    For Each sMdlFile As String In d_FSX
                        sFile = IO.Path.GetFileNameWithoutExtension(sMdlFile)
                        sFile = sFile.Substring(0, sFile.Length - 4)                            'remove "_Bar" on end
                        If cb.FindStringExact(sFile) < 0 Then
                            cb.Items.Add(sFile)
                        End If
                    Next

                    For Each sMdlFile As String In d_FS9
                        sFile = IO.Path.GetFileNameWithoutExtension(sMdlFile)
                        sFile = sFile.Substring(0, sFile.Length - 4)                            'remove "_Bar" on end
                        If cb.FindStringExact(sFile) < 0 Then
                            cb.Items.Add(sFile)
                        End If
                    Next
                Next
                ' The width is measured once, after all prefixes have been collected, using the
                ' same rule as GetModelNames.
                Using g As Graphics = cb.CreateGraphics                'get the max required width for the prospective list of models
                    For Each item As Object In cb.Items
                        cb.Width = Math.Max(cb.Width, CInt(g.MeasureString(item.ToString, cb.Font).Width) + cb.Font.Height * 4)
                    Next
                End Using
            End If

            If cb.Items.Count = 1 And cb.Text = "" Then cb.SelectedIndex = 0
        End If    'cb IsNot Nothing

    End Sub
    ''' <summary>
    ''' Intersects segment v1-v2 with segment v3-v4, treating Lon as x and Lat as y. On a crossing
    ''' it returns 0 and sets v; otherwise it returns -1 with v Nothing. Example: with (Lat,Lon)
    ''' v1=(0,0), v2=(2,2), v3=(0,2), v4=(2,0), t=8 and both ratios=4, so the crossing is at 4/8
    ''' along the first segment, at (1,1).
    ''' </summary>
    Friend Function LinesIntersect(v1 As Geography.LatLon, v2 As Geography.LatLon,
                                   v3 As Geography.LatLon, v4 As Geography.LatLon,
                                   ByRef v As Geography.LatLon) As Integer
        Dim t As Double
        Dim ratio As Double
        Dim ix As Double, iy As Double
        Dim x1, x2, x3, x4 As Double
        Dim y1, y2, y3, y4 As Double

        LinesIntersect = -1
        x1 = v1.Lon : y1 = v1.Lat
        x2 = v2.Lon : y2 = v2.Lat
        x3 = v3.Lon : y3 = v3.Lat
        x4 = v4.Lon : y4 = v4.Lat

        v = Nothing

        Dim Ay As Double, Ax As Double
        Dim bx As Double, by As Double
        Dim cx As Double, cy As Double
        Ax = x2 - x1 : Ay = y2 - y1
        bx = x4 - x3 : by = y4 - y3
        cx = x1 - x3 : cy = y1 - y3

        ' t is the cross product of the two direction vectors. It is 0 for parallel or collinear
        ' segments, which are never reported.
        t = -bx * Ay + Ax * by
        If t <> 0 Then
            ' This ratio is t times the fraction along the second segment. It must lie between 0
            ' and t inclusive, for either sign of t.
            ratio = -Ay * cx + Ax * cy
            If (ratio <= 0 And t < 0 And ratio >= t) OrElse
               (ratio >= 0 And t > 0 And ratio <= t) Then
                ' This ratio is t times the fraction along the first segment. It is tested
                ' exclusively, so a touch at v1 or v2 is rejected.
                ratio = bx * cy - by * cx
                If (ratio <= 0 And t < 0 And ratio > t) OrElse
                   (ratio >= 0 And t > 0 And ratio < t) Then
                    ratio = ratio / t
                    iy = y1 + ratio * Ay
                    ix = x1 + ratio * Ax
                    ' The point must also lie strictly between both segments' endpoints in
                    ' latitude or in longitude. A crossing that lands on an endpoint in both axes
                    ' is rejected.
                    If (Math.Min(y1, y2) < iy AndAlso iy < Math.Max(y1, y2) AndAlso
                        Math.Min(y3, y4) < iy AndAlso iy < Math.Max(y3, y4)) OrElse
                       (Math.Min(x1, x2) < ix AndAlso ix < Math.Max(x1, x2) AndAlso
                        Math.Min(x3, x4) < ix AndAlso ix < Math.Max(x3, x4)) Then
                        v = New Geography.LatLon(iy, ix)
                        LinesIntersect = 0
                    End If
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Even-odd test on screen points. Each polygon edge that straddles pt's Y and crosses east of
    ''' pt toggles the result. A Nothing polygon returns False, and any exception is swallowed,
    ''' returning whatever the toggle held at that moment.
    ''' </summary>
    Friend Function PtInPoly(pt As Point, ByRef poly() As Point) As Boolean
        Dim WhichSide As Boolean = False
        Dim jj As Int32

        Try
            If poly IsNot Nothing Then
                'point in polygon test
                jj = poly.GetUpperBound(0)
                For ii As Integer = 0 To poly.GetUpperBound(0)
                    If (poly(ii).Y > pt.Y) <> (poly(jj).Y > pt.Y) AndAlso
                         (pt.X < (poly(jj).X - poly(ii).X) * (pt.Y - poly(ii).Y) /
                                     (poly(jj).Y - poly(ii).Y) + poly(ii).X) Then
                        WhichSide = Not WhichSide
                    End If

                    jj = ii
                Next ii
            End If

        Catch ex As Exception

        End Try

        Return WhichSide

    End Function
    ''' <summary>
    ''' The same even-odd test for geographic points, with Lon as x and Lat as y. OnTwySurface uses
    ''' it for each link's four-corner outline. A Nothing list returns False.
    ''' </summary>
    Friend Function PtInPoly(pt As Geography.LatLon, ByRef poly As List(Of Geography.LatLon)) As Boolean
        Dim WhichSide As Boolean = False
        Dim jj As Int32

        Try
            If poly IsNot Nothing Then
                'point in polygon test
                jj = poly.Count - 1
                For ii As Integer = 0 To poly.Count - 1
                    If (poly(ii).Lat > pt.Lat) <> (poly(jj).Lat > pt.Lat) AndAlso
                         (pt.Lon < (poly(jj).Lon - poly(ii).Lon) * (pt.Lat - poly(ii).Lat) /
                                     (poly(jj).Lat - poly(ii).Lat) + poly(ii).Lon) Then
                        WhichSide = Not WhichSide
                    End If

                    jj = ii
                Next ii
            End If

        Catch ex As Exception

        End Try

        Return WhichSide

    End Function

End Module
End Namespace
