' Holds the shared constants, global state, data classes and helper routines for a tool that
' builds airfield light models for several simulator versions. It defines settings key names, file
' names and folder paths. It defines byte offsets and record sizes for MDL model files and a table
' of BGL opcodes. It also has simple serializable classes for textures, libraries, lights, models
' and colors, each with a comparer. The helpers turn a version flag (FSVER_*) into radio button
' states, strings, folder paths and compiler paths, find and copy RIFF sections, walk BGL code to
' find an opcode, run the external BGL compiler, and write settings text and library XML.
' Initialize_OpCodes must run before OpCodeSize or FindOpCode, because until then every aOpCodes
' entry has size 0 and each opcode is treated as unknown.
Namespace FS_Airfield_Lights
Module Common

    'Constants
    Friend Const APP_VERSION As String = "1.0.00"
    Friend Const APP_NAME As String = "Airfield Lights Toolkit"
    Friend Const APP_ABRV As String = "EVMEREX"

    ''' <summary>
    ''' Version flags used by every version helper below: -1 means no version, and 0 to 3 each
    ''' select one target. FSVerIsFSXBased groups 1, 2 and 3 together and leaves FSVER_FS9 on its
    ''' own.
    ''' </summary>
    Friend Const FSVER_NONE As Integer = -1
    Friend Const FSVER_FS9 As Integer = 0
    Friend Const FSVER_FSX As Integer = 1
    Friend Const FSVER_P3D As Integer = 2
    Friend Const FSVER_PV2 As Integer = 3

    Friend Const Beacon_Period_MIN As Integer = 4

    Friend Const TYPE_OMNI As String = "OMNI"
    Friend Const TYPE_SPLIT As String = "SPLIT"
    Friend Const TYPE_APPROACH As String = "APPROACH"
    Friend Const TYPE_PAPI As String = "PAPI"
    Friend Const TYPE_VASI As String = "VASI"
    Friend Const TYPE_STROBE As String = "STROBE"
    Friend Const TYPE_WIGWAG As String = "WIGWAG"
    Friend Const TYPE_BEACON As String = "BEACON"
    Friend Const TYPE_BEACON_S As String = "BEACON_S"
    ''' <summary>
    ''' The order here differs from the declarations above: APPROACH comes before SPLIT and WIGWAG
    ''' comes before STROBE. Any code that turns an index into a type name through this array
    ''' depends on this order, so reordering it changes what stored indexes mean.
    ''' </summary>
    Friend aType() As String = {TYPE_OMNI, TYPE_APPROACH, TYPE_SPLIT, TYPE_PAPI, TYPE_VASI, TYPE_WIGWAG, TYPE_STROBE, TYPE_BEACON, TYPE_BEACON_S}

    'Files
    Friend Const INI_START As String = "*** Parameters Start ***"
    Friend Const INI_END As String = "*** Parameters End ***"
    Friend Const INI_WIDTH As String = "Dialog Width"
    Friend Const INI_PATH_LIBRARY As String = "Library Folder"
    Friend Const INI_PATH_ELEMENT As String = "Light Model"
    Friend Const INI_ALL_IN_ONE As String = "All in One"
    Friend Const INI_GUID_CALL As String = "Guid to Call"
    Friend Const INI_GUID_ATTACH As String = "Guid to Attach"
    Friend Const INI_STROBE_SEQUENCE As String = "Strobe Firing Sequence"
    Friend Const INI_STROBE_FLASHES As String = "Total Strobe Flashes"
    Friend Const INI_STROBE_SEED As String = "Strobe Seed"
    Friend Const INI_BEACON_PERIOD As String = "Beacon Period (sec.)"
    Friend Const INI_BEACON_ON_SEC As String = "Beacon On (sec.)"
    Friend Const INI_BEACON_STROBES As String = "Beacon Strobes/min."
    Friend Const INI_KILL_SHADOW As String = "Kill Shadow"
    Friend Const INI_BASEMODEL As String = "Base Model Name"
    Friend Const INI_HEADING As String = "Heading (deg.)"
    Friend Const INI_TILT As String = "Slope (deg.)"
    Friend Const INI_TYPE As String = "Type"
    Friend Const INI_PCL_ADDRESS As String = "PCL Control Variable Address"
    Friend Const INI_PCL_LIMIT_LOWER As String = "PCL Variable Lower Limit"
    Friend Const INI_PCL_LIMIT_UPPER As String = "PCL Variable Upper Limit"
    Friend Const INI_PCL_AIRPORT_OPENS As String = "PCL - Airport Opens"
    Friend Const INI_PCL_AIRPORT_CLOSES As String = "PCL - Airport Closes"
    Friend Const INI_PCL_AIRPORT_UTC_OFFSET As String = "PCL - UTC Offset"
    Friend Const INI_PCL_AUTO_OFF As String = "PCL Auto-Off"
    Friend Const INI_COLOR_FRONT As String = "Color_Front"
    Friend Const INI_COLOR_BACK As String = "Color_Back"
    Friend Const INI_QTY_BULBS As String = "No. Bulbs"
    Friend Const INI_SPREAD_H As String = "Horizontal Spread (deg.)"
    Friend Const INI_SPREAD_V As String = "Vertical Spread (deg.)"
    Friend Const INI_RANGE As String = "Visibility_Dist (m.)"
    Friend Const INI_PATH_ARRAY_DEFS As String = "Array Definition"
    Friend Const INI_SAVE_ARRAY_FS9 As String = "Save Array to FS9"
    Friend Const INI_SAVE_ARRAY_FSX As String = "Save Array to FSX"
    Friend Const INI_SAVE_ARRAY_P3D As String = "Save Array to P3D"
    Friend Const INI_SAVE_ARRAY_PV2 As String = "Save Array to P3Dv2"
    Friend Const INI_PATH_SCENERY_SAVE_FS9 As String = "Scenery Save Folder - FS9"
    Friend Const INI_PATH_SCENERY_SAVE_FSX As String = "Scenery Save Folder - FSX"
    Friend Const INI_PATH_SCENERY_SAVE_P3D As String = "Scenery Save Folder - P3D"
    Friend Const INI_PATH_SCENERY_SAVE_PV2 As String = "Scenery Save Folder - PV2"
    Friend Const INI_FSVER_ARRAY As String = "FS Version (Arrays)"
    Friend Const INI_ARRAY_COMPLEXITY As String = "Array Display Complexity"
    Friend Const INI_LIGHT_ONLY As String = "Light Only"
    Friend Const INI_NO_CHECK_FOR_UPDATE As String = "No Check For Update"

    'Files and Paths
    Friend Const sFilename_Lights_XML As String = "lib_Lights.xml"
    Friend Const sFilename_Bases_XML_FS9 As String = "lib_Bases_FS9.xml"
    Friend Const sFilename_Bases_XML_FSX As String = "lib_Bases_FSX.xml"
    Friend Const sFilename_Bases_XML_PV2 As String = "lib_Bases_P3Dv2.xml"

    Friend sPath_BaseModels As String
    Friend sPath_BaseModels_FS9 As String
    Friend sPath_BaseModels_FSX As String
    Friend sPath_BaseModels_PV2 As String
    Friend sPath_BaseModels_Textures As String
    Friend sPath_Lights_INI As String
    Friend sPath_Lights As String
    Friend sPath_Bases_FS9 As String
    Friend sPath_Bases_FSX As String
    Friend sPath_Bases_PV2 As String

    'PCL Parameters
    Friend bPCL_AutoOff As Boolean
    Friend bAbort As Boolean

    Friend nPCL_Address As Integer
    Friend nPCL_Limit_Lower As Integer
    Friend nPCL_Limit_Upper As Integer
    Friend nPCL_Airport_Opens As Integer
    Friend nPCL_Airport_Closes As Integer
    Friend nPCL_Airport_OffsetUTC As Integer
    Friend nPCL_AutoOff As Integer

    'FSX/P3D Arrays
    Friend sPath_Arrays As String
    Friend sPath_Array_Def As String
    Friend sArrayComplexity As String
    Friend sPath_Scenery_Save_FS9 As String
    Friend sPath_Scenery_Save_FSX As String
    Friend sPath_Scenery_Save_P3D As String
    Friend sPath_Scenery_Save_PV2 As String
    Friend bSaveArray_FS9 As Boolean
    Friend bSaveArray_FSX As Boolean
    Friend bSaveArray_P3D As Boolean
    Friend bSaveArray_PV2 As Boolean

    'MDL Stuff
    'MDL Header
    Friend Const OFFSET_RADIUS_AC As Integer = &H1C
    Friend Const OFFSET_RADIUS_STATIC As Integer = &H20

    Friend Const PARBLOCK_LENGTH_OFFSET_AC As Integer = &H28
    Friend Const PRODUCT_CODE_OFFSET_AC As Integer = &H30

    ''' <summary>
    ''' The two header sizes are equal, both &amp;H20 (32 bytes).
    ''' </summary>
    Friend Const SIZE_HDR_FS8 As Integer = &H20
    Friend Const SIZE_HDR_FS9 As Integer = &H20

    'Bounding Box
    Friend Const BBOX_REC_SIZE As Integer = &H18
    Friend Const BBOX_Xmin As Integer = &H0
    Friend Const BBOX_Ymin As Integer = &H4
    Friend Const BBOX_Zmin As Integer = &H8
    Friend Const BBOX_Xmax As Integer = &HC
    Friend Const BBOX_Ymax As Integer = &H10
    Friend Const BBOX_Zmax As Integer = &H14

    'Materials (= Surfaces in MDLDEscription file)
    Friend Const SIZE_MOUSERECT As Integer = &H2C 'Guessing

    'Transformations
    Friend Const TRAN_REC_SIZE As Integer = &H40

    ''' <summary>
    ''' OpCodeSize multiplies MATE_REC_SIZE (&amp;H44, 68 bytes) by the entry count to size an
    ''' OPCODE_BGL_MATERIAL_LIST.
    ''' </summary>
    Friend Const MATE_REC_SIZE As Integer = &H44
    Friend Const MATE_REC_SIZE_X As Integer = &H78
    Friend Const MATE_REC_COUNT As Integer = 10
    Friend Const MATE_FLAGS As Integer = &H0

    ''' <summary>
    ''' Dictionary record: type, offset and length at 4-byte steps, then the GUID from &amp;HC to
    ''' the end. &amp;H1C - &amp;HC = 16 bytes, which is the size of a GUID.
    ''' </summary>
    Friend Const DICT_REC_SIZE As Integer = &H1C
    Friend Const DICT_TYPE As Integer = &H0
    Friend Const DICT_OFFSET As Integer = &H4
    Friend Const DICT_LENGTH As Integer = &H8
    Friend Const DICT_GUID As Integer = &HC

    Friend Const TANS_REC_SIZE As Integer = &H18

    ''' <summary>
    ''' Vertex record: eight 4-byte Singles in the same order as the Vertex class fields (position,
    ''' normal, texture U and V), giving 8 * 4 = 32 bytes. OpCodeSize uses this size per entry for
    ''' OPCODE_BGL_VERT_LIST.
    ''' </summary>
    Friend Const VERT_REC_SIZE As Integer = &H20 '32
    Friend Const VERT_X As Integer = &H0
    Friend Const VERT_Y As Integer = &H4
    Friend Const VERT_Z As Integer = &H8
    Friend Const VERT_nX As Integer = &HC
    Friend Const VERT_nY As Integer = &H10
    Friend Const VERT_nZ As Integer = &H14
    Friend Const VERT_tU As Integer = &H18
    Friend Const VERT_tV As Integer = &H1C

    Friend Const VERT_COUNT As Integer = 10

    ''' <summary>
    ''' The text record size equals the name offset plus the name length: &amp;H10 + &amp;H40 =
    ''' &amp;H50, so the name field fills the rest of the record.
    ''' </summary>
    Friend Const TEXT_REC_SIZE As Integer = &H50
    Friend Const TEXT_REC_SIZE_X As Integer = &H40

    ''' <summary>
    ''' The plain category values fit in the low byte, and the CAT2 values (&amp;H100 to &amp;H400)
    ''' sit in the high byte, which &amp;HFF00 covers. The negative CATX values form a separate
    ''' numbering that cannot clash with either byte.
    ''' </summary>
    Friend Const TEXT_CATEGORY As Integer = &H0
    Friend Const TEXT_CAT_AIRCRAFT As Integer = &H1
    Friend Const TEXT_CAT_BUILDING As Integer = &H6
    Friend Const TEXT_CAT_DAMAGE As Integer = &H8
    Friend Const TEXT_CAT2_NIGHT As Integer = &H100
    Friend Const TEXT_CAT2_REFLECT As Integer = &H200
    Friend Const TEXT_CAT2_LIGHTMAP As Integer = &H300
    Friend Const TEXT_CAT2_LIGHTMAP_A As Integer = &H400
    Friend Const TEXT_CAT2_FF00 As Integer = &HFF00
    Friend Const TEXT_CAT_NONE As Integer = &H0
    Friend Const TEXT_CATX_DIFFUSE As Integer = -1
    Friend Const TEXT_CATX_DETAIL As Integer = -2
    Friend Const TEXT_CATX_BUMPMAP As Integer = -3
    Friend Const TEXT_CATX_SPECULAR As Integer = -4
    Friend Const TEXT_CATX_EMISSIVE As Integer = -5
    Friend Const TEXT_CATX_REFLECTION As Integer = -6
    Friend Const TEXT_CATX_RAMP As Integer = -7     'What is it for?

    ''' <summary>
    ''' Field offsets inside a text record of TEXT_REC_SIZE bytes.
    ''' </summary>
    Friend Const TEXT_FALLBACK As Integer = &H4
    Friend Const TEXT_ALPHA As Integer = &H7
    Friend Const TEXT_USE As Integer = &H8
    Friend Const TEXT_SIZE As Integer = &HC
    Friend Const TEXT_NAME As Integer = &H10
    Friend Const TEXT_NAME_SIZE As Integer = &H40

    Friend Const TEXT_COUNT As Integer = 10

    ''' <summary>
    ''' Animation record of 6 bytes holding two 2-byte transform fields, at offsets 2 and 4.
    ''' </summary>
    Friend Const ANIC_REC_SIZE As Integer = &H6
    Friend Const ANIC_TRAN_IN As Integer = &H2
    Friend Const ANIC_TRAN_OUT As Integer = &H4

    ''' <summary>
    ''' Scene header (record count, then length), followed by two record layouts: 12-byte records
    ''' with child, peer and animation fields, and 8-byte _X records with child, peer and AMAP
    ''' fields, all 2 bytes each.
    ''' </summary>
    Friend Const SCEN_NUMRECS As Integer = &H0
    Friend Const SCEN_LENGTH As Integer = &H2

    Friend Const SCEN_REC_NO As Integer = &H0
    Friend Const SCEN_REC_SIZE As Integer = &HC
    Friend Const SCEN_CHILD As Integer = &H2
    Friend Const SCEN_PEER As Integer = &H4
    Friend Const SCEN_ANIC_SIZE As Integer = &H6
    Friend Const SCEN_ANIC_OFFSET As Integer = &H8
    Friend Const SCEN_REC_SIZE_X As Integer = &H8
    Friend Const SCEN_CHILD_X As Integer = &H0
    Friend Const SCEN_PEER_X As Integer = &H2
    Friend Const SCEN_AMAP_X As Integer = &H4
    Friend Const SCEN_UNKN_X As Integer = &H6

    ''' <summary>
    ''' AMAP record of 8 bytes, with the transform field in its second 4-byte slot.
    ''' </summary>
    Friend Const AMAP_REC_SIZE As Integer = &H8
    Friend Const AMAP_UNKNOWN As Integer = &H0
    Friend Const AMAP_TRAN As Integer = &H4

    ''' <summary>
    ''' Index and related records are each a single 2-byte value.
    ''' </summary>
    Friend Const INDE_REC_SIZE As Integer = &H2
    Friend Const SGAL_REC_SIZE As Integer = &H2
    Friend Const SGVL_REC_SIZE As Integer = &H2
    Friend Const SGJC_REC_SIZE As Integer = &H2
    Friend Const SGBR_REC_SIZE As Integer = &H2
    ''' <summary>
    ''' Part record of nine 4-byte fields from &amp;H0 to &amp;H20, for &amp;H24 = 36 bytes in
    ''' total.
    ''' </summary>
    Friend Const PART_REC_SIZE As Integer = &H24
    Friend Const PART_TYPE As Integer = &H0
    Friend Const PART_SCEN As Integer = &H4
    Friend Const PART_MATE As Integer = &H8
    Friend Const PART_VERB As Integer = &HC
    Friend Const PART_VERT As Integer = &H10
    Friend Const PART_COUNT_VERT As Integer = &H14
    Friend Const PART_INDE As Integer = &H18
    Friend Const PART_COUNT_INDE As Integer = &H1C
    Friend Const PART_MOUSE As Integer = &H20

    ''' <summary>
    ''' Values of the PART_TYPE field: list, fan or strip primitives.
    ''' </summary>
    Friend Const PART_TYPE_LIST As Integer = &H1
    Friend Const PART_TYPE_FAN As Integer = &H2
    Friend Const PART_TYPE_STRIP As Integer = &H3

    ''' <summary>
    ''' LODE section layout.
    ''' </summary>
    Friend Const LODE_LENGTH As Integer = &H4
    Friend Const LODE_LOD As Integer = &H0

    ''' <summary>
    ''' XANI layout: a 16-byte GUID at offset 0, which is why the length field starts at &amp;H10.
    ''' </summary>
    Friend Const XANI_GUID As Integer = &H0
    Friend Const XANI_LENGTH As Integer = &H10
    Friend Const XANI_TYPE As Integer = &H14
    Friend Const XANI_PARAM As Integer = &H24

    ''' <summary>
    ''' XANS track header and XANK key layouts. The XANS and XANK type codes for translate and
    ''' rotate use different numbers, so the two sets cannot be swapped.
    ''' </summary>
    Friend Const XANS_TYPE As Integer = &H0
    Friend Const XANS_ID As Integer = &H4
    Friend Const XANS_LENGTH As Integer = &H8
    Friend Const XANS_TYPE_TRANSLATE As Integer = &H2
    Friend Const XANS_TYPE_ROTATE As Integer = &H0
    Friend Const XANS_REC_SIZE As Integer = &HC

    Friend Const XANK_TYPE As Integer = &H0
    Friend Const XANK_TIME As Integer = &H1
    Friend Const XANK_DATA As Integer = &H5
    Friend Const XANK_TYPE_TRANSLATE As Integer = &H3
    Friend Const XANK_TYPE_ROTATE As Integer = &H4

    ''' <summary>
    ''' PLAT record fields, followed by the surface codes that run from &amp;H0 to &amp;H18 (25
    ''' values).
    ''' </summary>
    Friend Const PLAT_SURFACE As Integer = &H0
    Friend Const PLAT_SCEN As Integer = &H4
    Friend Const PLAT_VERT_COUNT As Integer = &H8
    Friend Const PLAT_SURFACE_CONCRETE As Integer = &H0
    Friend Const PLAT_SURFACE_GRASS As Integer = &H1
    Friend Const PLAT_SURFACE_WATER As Integer = &H2
    Friend Const PLAT_SURFACE_GRASS_BUMPY As Integer = &H3
    Friend Const PLAT_SURFACE_ASPHALT As Integer = &H4
    Friend Const PLAT_SURFACE_SHORT_GRASS As Integer = &H5
    Friend Const PLAT_SURFACE_LONG_GRASS As Integer = &H6
    Friend Const PLAT_SURFACE_HARD_TURF As Integer = &H7
    Friend Const PLAT_SURFACE_SNOW As Integer = &H8
    Friend Const PLAT_SURFACE_ICE As Integer = &H9
    Friend Const PLAT_SURFACE_URBAN As Integer = &HA
    Friend Const PLAT_SURFACE_FOREST As Integer = &HB
    Friend Const PLAT_SURFACE_DIRT As Integer = &HC
    Friend Const PLAT_SURFACE_CORAL As Integer = &HD
    Friend Const PLAT_SURFACE_GRAVEL As Integer = &HE
    Friend Const PLAT_SURFACE_OIL_TREATED As Integer = &HF
    Friend Const PLAT_SURFACE_STEEL_MATS As Integer = &H10
    Friend Const PLAT_SURFACE_BITUMINUS As Integer = &H11
    Friend Const PLAT_SURFACE_BRICK As Integer = &H12
    Friend Const PLAT_SURFACE_MACADAM As Integer = &H13
    Friend Const PLAT_SURFACE_PLANKS As Integer = &H14
    Friend Const PLAT_SURFACE_SAND As Integer = &H15
    Friend Const PLAT_SURFACE_SHALE As Integer = &H16
    Friend Const PLAT_SURFACE_TARMAC As Integer = &H17
    Friend Const PLAT_SURFACE_WRIGHT_FLYER_TRACK As Integer = &H18

    ''' <summary>
    ''' REFP record: the scene index, then the name's length, then the name itself.
    ''' </summary>
    Friend Const REFP_SCEN As Integer = &H0
    Friend Const REFP_NAME_LENGTH As Integer = &H4
    Friend Const REFP_NAME As Integer = &H8

    ''' <summary>
    ''' ATTA and ATTO field offsets.
    ''' </summary>
    Friend Const ATTA_QTY As Integer = &H0
    Friend Const ATTA_SCEN As Integer = &H0
    Friend Const ATTA_OFFSET_NAME As Integer = &H2
    Friend Const ATTA_RECSIZE As Integer = &H4

    Friend Const ATTO_UNKNOWN As Integer = &H0
    Friend Const ATTO_TYPE As Integer = &H0
    Friend Const ATTO_LENGTH As Integer = &H2
    Friend Const ATTO_OFFSET_NAME As Integer = &H4
    ''' <summary>
    ''' ATTO_TYPE selects how bytes from &amp;H18 onward are read: an effect name, or an object
    ''' GUID. For an object, 16 GUID bytes from &amp;H18 end at &amp;H28 where the scale sits, and
    ''' the name follows 4 bytes later at &amp;H2C.
    ''' </summary>
    Friend Const ATTO_TYPE_OBJECT As Int16 = &H2
    Friend Const ATTO_TYPE_EFFECT As Int16 = &H4
    Friend Const ATTO_EFFECT_NAME As Int16 = &H18
    Friend Const ATTO_OBJECT_GUID As Int16 = &H18
    Friend Const ATTO_OBJECT_SCALE As Int16 = &H28
    Friend Const ATTO_OBJECT_NAME As Int16 = &H2C

    Friend Const ANIM_TRANS As Int16 = &H1
    Friend Const ANIM_QUAT As Int16 = &H3

    'MDL Material Templates
    Friend Const TEMPLATE_MDL As String = "MDL Files (*.mdl)|*.mdl"

    'System and References
    Friend Const DUMMY_XML As String = "_dummy.xml"

    'BGL Op Codes
    Friend Const OPCODE_BGL_ANIMATE As Int16 = &HAD         '173
    Friend Const OPCODE_BGL_ANIMATE_INDIRECT As Int16 = &HC3        '195
    Friend Const OPCODE_BGL_BEGIN As Int16 = &HBC           '188
    Friend Const OPCODE_BGL_CALL As Int16 = 35              '0x23
    Friend Const OPCODE_BGL_CALL32 As Int16 = &H8A          '138
    Friend Const OPCODE_BGL_CONCAVE As Int16 = 56           '0x38
    Friend Const OPCODE_BGL_CRASH_START As Int16 = &H96        '150
    Friend Const OPCODE_BGL_DRAW_LINE_LIST As Int16 = &HBA     '186
    Friend Const OPCODE_BGL_DRAW_POINT_LIST As Int16 = &HBB    '187
    Friend Const OPCODE_BGL_DRAW_TRIANGLE_LIST As Int16 = &HB9 '185
    Friend Const OPCODE_BGL_END As Int16 = &HBD                 '189
    Friend Const OPCODE_BGL_IFIN1 As Int16 = &H24           '36
    Friend Const OPCODE_BGL_IFIN2 As Int16 = &H1C           '28
    Friend Const OPCODE_BGL_IFINF1 As Int16 = &HB3          '179
    Friend Const OPCODE_BGL_IFMSK As Int16 = &H39           '57
    Friend Const OPCODE_BGL_IFSIZEV As Int16 = &H5F        '95
    Friend Const OPCODE_BGL_INTERPOLATE As Int16 = &H9E    '158
    Friend Const OPCODE_BGL_JUMP As Int16 = &HD             '13
    Friend Const OPCODE_BGL_JUMP32 As Int16 = &H88          '136
    Friend Const OPCODE_BGL_LCOLOR24 As Int16 = 46      '0x2e
    Friend Const OPCODE_BGL_LIGHT As Int16 = &HB2           '178
    Friend Const OPCODE_BGL_MATERIAL_LIST As Int16 = &HB6   '182
    Friend Const OPCODE_BGL_MODWORD As Int16 = &HC2         '194
    Friend Const OPCODE_BGL_NOOP As Int16 = &H2
    Friend Const OPCODE_BGL_OVERRIDE As Int16 = &H9F        '159
    Friend Const OPCODE_BGL_POINT_VICALL As Int16 = 70      '0x46'
    Friend Const OPCODE_BGL_RESCALE As Int16 = &H83         '131
    Friend Const OPCODE_BGL_RETURN As Int16 = 34 '0x22
    Friend Const OPCODE_BGL_SET_MATERIAL As Int16 = &HB8   '184
    Friend Const OPCODE_BGL_SET_MATERIAL_ANIMATE As Int16 = &HC1       '193
    Friend Const OPCODE_BGL_SET_MATRIX_INDIRECT As Int16 = &HC4 '196
    Friend Const OPCODE_BGL_SHADOW_VICALL As Int16 = 65      '0x41
    Friend Const OPCODE_BGL_SHADOW_VPOSITION As Int16 = 64
    Friend Const OPCODE_BGL_SUPER_SCALE As Int16 = &H34     '52
    Friend Const OPCODE_BGL_TAG As Int16 = &HB1             '177
    Friend Const OPCODE_BGL_TEXT_LIST As Int16 = &HB7
    Friend Const OPCODE_BGL_TEXT_SIZE As Int16 = &HB4
    Friend Const OPCODE_BGL_TRANSFORM_END As Int16 = &HAE   '174
    Friend Const OPCODE_BGL_TRANSFORM_INDIRECT As Int16 = &HC6     '198
    Friend Const OPCODE_BGL_TRANSFORM_MATRIX As Int16 = &HAF
    Friend Const OPCODE_BGL_VAR_BASE32 As Int16 = &H89      '137
    Friend Const OPCODE_BGL_VERT_LIST As Int16 = &HB5
    Friend Const OPCODE_BGL_VPOSITION As Int16 = &H3A       '58
    Friend Const OPCODE_BGL_VFILE_MARKER As Int16 = &H8E    '142
    Friend Const OPCODE_BGL_VINSTANCE As Int16 = 59
    Friend Const OPCODE_BGL_VSCALE As Int16 = 76            '0x4c
    Friend Const OPCODE_BGL_ZBIAS As Int16 = &HAC           '172
    Friend Const OPCODE_BGL_MOUSERECT_LIST As Int16 = &HBF      '191
    Friend Const OPCODE_BGL_SET_MOUSERECT As Int16 = &HC0       '192
    Friend Const OPCODE_BGL_SETWRD As Int16 = 38

    Friend Const OPCODE_BGL_DEFRES As Int16 = &HE

    Friend Const BGL_ERROR As String = "!*"

    ''' <summary>
    ''' One opcode table entry. A negative Size marks a variable-length opcode whose length
    ''' OpCodeSize works out from the bytes that follow it.
    ''' </summary>
    Structure SOPCODE

        Public Name As String
        Public Size As Int16

        Friend Sub New(ByVal sName As String, ByVal nSize As Int16)

            Name = sName
            Size = nSize
        End Sub
    End Structure

    'BGL OPCODE Table
    Friend aOpCodes(0 To &HFF) As SOPCODE
    ''' <summary>
    ''' Fills the SYRARIX.Common table first, then copies each name and size into a new SOPCODE
    ''' here, so this module has its own array of 256 entries.
    ''' </summary>
    Friend Sub Initialize_OpCodes()   'the same table as SYRARIX
        SYRARIX.Common.Initialize_OpCodes()
        For i As Integer = 0 To &HFF : aOpCodes(i) = New SOPCODE(SYRARIX.Common.aOpCodes(i).Name, SYRARIX.Common.aOpCodes(i).Size) : Next
    End Sub

    'FS Folder References
    Friend sPath_FS9 As String = ""
    Friend sPath_FSX As String = ""
    Friend sPath_P3D As String = ""
    Friend sPath_PV2 As String = ""
    Friend sPath_SDK_FSX As String = ""
    Friend sPath_SDK_P3D As String = ""
    Friend sPath_SDK_PV2 As String = ""
    Friend sPath_BGLComp_FSX As String = ""
    Friend sPath_BGLComp_P3D As String = ""
    Friend sPath_BGLComp_PV2 As String = ""
    Friend sPath_Library As String = ""

    'Colors
    Friend listColor As New List(Of Color)

    'Lights
    Friend listLights As New List(Of Light)

    'Options
    Friend bNoCheckForUpdate As Boolean = False

    'Misc.
    Friend listZipsChecked As New List(Of String)


    'MDL Vertice

    Friend Class Vertex

        ''' <summary>
        ''' Fields follow the VERT_ offsets in the same order: position, normal, then texture
        ''' coordinates.
        ''' </summary>
        Friend X As Single
        Friend Y As Single
        Friend Z As Single
        Friend nX As Single
        Friend nY As Single
        Friend nZ As Single
        Friend tU As Single
        Friend tV As Single
    End Class

    ''' <summary>
    ''' Orders textures by Name with String.CompareTo, which is culture-sensitive. A Name of Nothing
    ''' on x throws; Texture starts Name as "".
    ''' </summary>
    Friend Class Compare_Texture
        Implements IComparer(Of Texture)

        Public Function Compare(ByVal x As Texture, ByVal y As Texture) As Integer Implements System.Collections.Generic.IComparer(Of Common.Texture).Compare

            Return x.Name.CompareTo(y.Name)
        End Function

    End Class

    ''' <summary>
    ''' Default values worth noting: Mipmaps starts at -1 and Resize at 1, while the flags start
    ''' False and the sizes start at 0.
    ''' </summary>
    <Serializable()> _
    Friend Class Texture

        Public Name As String = ""
        Public Location As String = ""
        Public ToBeSuppressed As Boolean = False
        Public DoNotUse As Boolean = False
        Public Night As Boolean = False
        Public Decal As Boolean = False
        Public Category As Integer = 0
        Public FallBack As UInt32 = 0
        Public Size_M As Single = 0
        Public MatRef As Boolean = False
        Public FallBack_Edited As Boolean = False
        Public InAllFolder As Boolean = False
        Public Mipmaps As Integer = -1
        Public Resize As Integer = 1
        Public Path As String = ""
        Public Width As Integer = 0
        Public Height As Integer = 0

        ''' <summary>
        ''' Returns the result of Utilities.DeepCopy on this instance, cast back to Texture.
        ''' </summary>
        Public Function DeepCopy() As Texture

            Return CType(Utilities.DeepCopy(Me), Common.Texture)
        End Function

    End Class

    ''' <summary>
    ''' Orders libraries by Path using culture-sensitive comparison.
    ''' </summary>
    Friend Class Compare_Library
        Implements IComparer(Of Library)

        Friend Function Compare(ByVal x As Library, ByVal y As Library) As Integer Implements System.Collections.Generic.IComparer(Of Library).Compare
            Return x.Path.CompareTo(y.Path)
        End Function
    End Class

    ''' <summary>
    ''' One model library entry. SaveListLibrary leaves out the name attribute when Guid is "", and
    ''' MakeListLibrary fills Guid from that attribute and Path from sourceFile.
    ''' </summary>
    <Serializable()> _
    Friend Class Library

        Friend Path As String = ""
        Friend Guid As String = ""

        Friend Sub New()

        End Sub

        Friend Function DeepCopy() As Library
            Return CType(Utilities.DeepCopy(Me), Library)
        End Function
    End Class

    ''' <summary>
    ''' Orders lights by Name using culture-sensitive comparison.
    ''' </summary>
    Friend Class Compare_Light
        Implements IComparer(Of Light)

        Friend Function Compare(ByVal x As Light, ByVal y As Light) As Integer Implements System.Collections.Generic.IComparer(Of Light).Compare

            Return x.Name.CompareTo(y.Name)
        End Function
    End Class

    ''' <summary>
    ''' Spreads and range are kept as strings here, whereas Model keeps them as Integer. MakeList
    ''' joins these strings unchanged into its text.
    ''' </summary>
    <Serializable()> _
    Friend Class Light

        Friend Name As String = ""
        Friend Style As String = ""
        Friend Spread_H As String = ""
        Friend Spread_V As String = ""
        Friend Range_M As String = ""
        Friend PCL As Boolean = False
        Friend Dims_M As Boolean = False
        Friend Posn As New List(Of String)
        Friend BaseModel As String = ""
        Friend Qty_Bulbs As Integer = 1

        Friend Sub New()

        End Sub

        Friend Sub New(ByVal name_ As String)

            Me.Name = name_
        End Sub

        Friend Function DeepCopy() As Light
            Return CType(Utilities.DeepCopy(Me), Light)
        End Function
    End Class

    ''' <summary>
    ''' Sequence and Flashes start at -1.
    ''' </summary>
    <Serializable()> _
    Friend Class ArrayDef

        Friend BaseElement As String = ""
        Friend LightOnly As Boolean = False
        Friend X As Single = 0
        Friend Y As Single = 0
        Friend Z As Single = 0
        Friend Color_Front As String = ""
        Friend Color_Back As String = ""
        Friend Sequence As Integer = -1
        Friend Flashes As Integer = -1

        Friend Function DeepCopy() As ArrayDef
            Return CType(Utilities.DeepCopy(Me), ArrayDef)
        End Function
    End Class

    ''' <summary>
    ''' The default values decide what MakeModelIni writes. A Heading of -1 and a Strobe_Sequence of
    ''' -1 leave their lines out, and zero spreads, range and beacon values are also left out.
    ''' LightTypeIndex starts at -1 and must be set to a valid listLights index before MakeModelIni
    ''' is called.
    ''' </summary>
    <Serializable()> _
    Friend Class Model

        Friend ElementName As String = ""
        Friend BaseModel As String = ""
        Friend KillShadow As Boolean = True
        Friend LightTypeIndex As Integer = -1
        Friend LightOnly As Boolean = False
        Friend AllInOne As Boolean = False
        Friend Color_Front As String = ""
        Friend Color_Back As String = ""
        Friend QtyBulbs As Integer = 1
        Friend Strobe_Sequence As Integer = -1
        Friend Strobe_Flashes As Integer = 0
        Friend Strobe_Seed As Integer = 1
        Friend Heading As Single = -1
        Friend Slope As Single = 0
        Friend Spread_H As Integer = 0
        Friend Spread_V As Integer = 0
        Friend Range_M As Integer = 0
        Friend Guid_Call As String = ""
        Friend Guid_Attach As String = ""
        Friend Beacon_Period As Integer = 0
        Friend Beacon_On_Sec As Single = 0
        Friend Beacon_Strobes As Integer = 0

        Friend Sub New()

        End Sub

        Friend Function DeepCopy() As Model
            Return CType(Utilities.DeepCopy(Me), Model)
        End Function


    End Class

    ''' <summary>
    ''' Case-insensitive ordering by Name, done by upper-casing both names before the
    ''' culture-sensitive CompareTo.
    ''' </summary>
    Friend Class Compare_Color
        Implements IComparer(Of Color)

        Friend Function Compare(ByVal x As Color, ByVal y As Color) As Integer Implements System.Collections.Generic.IComparer(Of Color).Compare

            Return x.Name.ToUpper.CompareTo(y.Name.ToUpper)
        End Function
    End Class

    ''' <summary>
    ''' A named color whose RGB value is kept as text.
    ''' </summary>
    <Serializable()> _
    Friend Class Color

        Friend Name As String = ""
        Friend RGB As String = ""

        Friend Sub New()

        End Sub

        Friend Sub New(ByVal name_ As String, ByVal rgb_ As String)
            Me.Name = name_
            Me.RGB = rgb_
        End Sub

        Friend Function DeepCopy() As Color
            Return CType(Utilities.DeepCopy(Me), Color)
        End Function
    End Class

#Region "Methods"

    ''' <summary>
    ''' Updates up to four version radio buttons, skipping any that are Nothing. When bEnable is
    ''' True, a button is enabled only if its folder path is non-empty. When bEnable is False, the
    ''' enabled states are left as they are. Only the button matching fFSVer gets checked. For
    ''' example, with sPath_FSX = "" and fFSVer = FSVER_FSX, rbFSX ends up disabled but checked, and
    ''' MakeFSVerFlag then ignores it.
    ''' </summary>
    Friend Sub SetFSVerRBs(ByRef rbFS9 As RadioButton,
                           ByRef rbFSX As RadioButton,
                           ByRef rbP3D As RadioButton,
                           ByRef rbPV2 As RadioButton,
                           ByVal fFSVer As Integer,
                           ByVal bEnable As Boolean)

        If bEnable Then
            If rbFS9 IsNot Nothing Then rbFS9.Enabled = (sPath_FS9 <> "")
            If rbFSX IsNot Nothing Then rbFSX.Enabled = (sPath_FSX <> "")
            If rbP3D IsNot Nothing Then rbP3D.Enabled = (sPath_P3D <> "")
            If rbPV2 IsNot Nothing Then rbPV2.Enabled = (sPath_PV2 <> "")
        End If

        ' FSVER_NONE, or any value outside 0 to 3, leaves all checked states unchanged.
        If fFSVer <> FSVER_NONE Then
            If fFSVer = FSVER_FS9 And rbFS9 IsNot Nothing Then
                rbFS9.Checked = True
            ElseIf fFSVer = FSVER_FSX And rbFSX IsNot Nothing Then
                rbFSX.Checked = True
            ElseIf fFSVer = FSVER_P3D And rbP3D IsNot Nothing Then
                rbP3D.Checked = True
            ElseIf fFSVer = FSVER_PV2 And rbPV2 IsNot Nothing Then
                rbPV2.Checked = True
            End If
        End If

        ' Lets pending window messages run so the changed buttons are redrawn before the caller
        ' carries on.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Display text for a version flag. FSVER_PV2 gives "P3Dv2", and any unknown flag gives "".
    ''' </summary>
    Friend Function MakeFSVerString(ByVal fFSVer As Integer) As String

        If fFSVer = FSVER_FS9 Then
            Return "FS9"
        ElseIf fFSVer = FSVER_FSX Then
            Return "FSX"
        ElseIf fFSVer = FSVER_P3D Then
            Return "P3D"
        ElseIf fFSVer = FSVER_PV2 Then
            Return "P3Dv2"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns the flag for the first button, taken in the order FS9, FSX, P3D, PV2, that is both
    ''' enabled and checked. A checked button that is disabled does not count. When no button
    ''' qualifies, or all are Nothing, the result is FSVER_NONE.
    ''' </summary>
    Friend Function MakeFSVerFlag(ByRef rbFS9 As RadioButton, ByRef rbFSX As RadioButton,
                          ByRef rbP3D As RadioButton, ByRef rbPV2 As RadioButton) As Integer

        If rbFS9 IsNot Nothing AndAlso (rbFS9.Enabled And rbFS9.Checked) Then Return FSVER_FS9
        If rbFSX IsNot Nothing AndAlso (rbFSX.Enabled And rbFSX.Checked) Then Return FSVER_FSX
        If rbP3D IsNot Nothing AndAlso (rbP3D.Enabled And rbP3D.Checked) Then Return FSVER_P3D
        If rbPV2 IsNot Nothing AndAlso (rbPV2.Enabled And rbPV2.Checked) Then Return FSVER_PV2

        Return FSVER_NONE
    End Function

    ''' <summary>
    ''' Maps a flag to its simulator folder. The result is "" for an unknown flag or for a folder
    ''' that was never set.
    ''' </summary>
    Friend Function GetFSVerPath(ByVal fFSver As Integer) As String

        If fFSver = FSVER_FS9 Then
            Return sPath_FS9
        ElseIf fFSver = FSVER_FSX Then
            Return sPath_FSX
        ElseIf fFSver = FSVER_P3D Then
            Return sPath_P3D
        ElseIf fFSver = FSVER_PV2 Then
            Return sPath_PV2
        Else
            Return ""
        End If

    End Function

    Friend Function FSVerIsFSXBased(ByVal fsver As Integer) As Boolean

        Return (fsver = FSVER_FSX Or fsver = FSVER_P3D Or fsver = FSVER_PV2)
    End Function

    ''' <summary>
    ''' Builds the compiler path from the SDK folder for the chosen version. PV2 uses the
    ''' "Environment SDK" subfolder, while FSX and P3D use "Environment Kit". FS9 and FSVER_NONE
    ''' leave the path "". For example, with sPath_SDK_FSX = "C:\SDK", the candidate is
    ''' "C:\SDK\Environment Kit\BGL Compiler SDK\bglcomp.exe".
    ''' </summary>
    Friend Function GetFSXCompiler(ByVal fFSVer As Integer) As String
        Dim sPath As String = ""

        If fFSVer = FSVER_PV2 Then
            If sPath_SDK_PV2 <> "" Then
                sPath = sPath_SDK_PV2 & "\Environment SDK\BGL Compiler SDK\bglcomp.exe"
            End If
        Else
            If fFSVer = FSVER_FSX Then
                sPath = sPath_SDK_FSX
            ElseIf fFSVer = FSVER_P3D Then
                sPath = sPath_SDK_P3D
            End If
            If sPath <> "" Then sPath &= "\Environment Kit\BGL Compiler SDK\bglcomp.exe"
        End If
        ' Whatever the version, the result is "" unless the built file exists, so callers only
        ' need to test for "".
        If Not Utilities.FileExists(sPath, False) Then sPath = ""
        Return sPath

    End Function

    ''' <summary>
    ''' Reads the four-character form type at offset 8, which follows the "RIFF" tag and the 4-byte
    ''' size. MDL8 and MDL9 both map to FSVER_FS9, MDLX maps to FSVER_FSX and PV20 maps to
    ''' FSVER_PV2. Any other tag gives FSVER_NONE, and no tag maps to FSVER_P3D.
    ''' </summary>
    Friend Function GetMdlFSVer(ByRef data() As Byte) As Integer
        Dim fsver As Integer = Common.FSVER_NONE
        Dim sMdlType As String = Utilities.GetStringFromBytes(data, &H8, 4)

        If sMdlType.Equals("MDL8", StringComparison.OrdinalIgnoreCase) Or sMdlType.Equals("MDL9", StringComparison.OrdinalIgnoreCase) Then
            fsver = Common.FSVER_FS9
        ElseIf sMdlType.Equals("MDLX", StringComparison.OrdinalIgnoreCase) Then
            fsver = FSVER_FSX
        ElseIf sMdlType.Equals("PV20", StringComparison.OrdinalIgnoreCase) Then
            fsver = FSVER_PV2
        End If
        Return fsver
    End Function

#Region "BGLComp"

    ''' <summary>
    ''' Returns the full length in bytes of the opcode at iOffset, so that adding it to iOffset
    ''' gives the next opcode. Fixed sizes come straight from aOpCodes, a negative table size means
    ''' the length is read from the data, and an opcode beyond &amp;HFF gives -1.
    ''' </summary>
    Friend Function OpCodeSize(ByVal nOpCode As Integer, ByRef data() As Byte, ByVal iOffset As Integer) As Integer
        Dim nSize As Integer
        Dim nMultiple As Integer

        If nOpCode >= 0 And nOpCode <= aOpCodes.GetUpperBound(0) Then
            nSize = aOpCodes(nOpCode).Size
            If nSize < 0 Then
                ' The three draw-list opcodes use a 16-bit count at offset +6, two bytes per entry
                ' and an 8-byte header. For example, a count of 3 gives 2 * 3 + 8 = 14 bytes.
                If nOpCode = OPCODE_BGL_DRAW_POINT_LIST Or nOpCode = OPCODE_BGL_DRAW_LINE_LIST Or nOpCode = OPCODE_BGL_DRAW_TRIANGLE_LIST Then
                    Return 2 * BitConverter.ToUInt16(data, iOffset + &H6) + &H8
                End If
                ' The other list opcodes use a 16-bit count at offset +2 times the record size,
                ' plus a fixed header of nMultiple bytes. The header is 8 by default, 4 for mouse
                ' rectangles and 0 for crash start.
                nMultiple = &H8
                Select Case nOpCode
                    Case OPCODE_BGL_MATERIAL_LIST
                        nSize = MATE_REC_SIZE
                    Case OPCODE_BGL_TEXT_LIST
                        nSize = TEXT_REC_SIZE
                    Case OPCODE_BGL_VERT_LIST
                        nSize = VERT_REC_SIZE
                    Case OPCODE_BGL_MOUSERECT_LIST
                        nSize = SIZE_MOUSERECT
                        nMultiple = &H4
                    Case OPCODE_BGL_CRASH_START
                        ' With a record size of 1 and no header, the 16-bit value at +2 is itself
                        ' the total length of the crash-start block.
                        nSize = 1
                        nMultiple = 0
                    Case Else
                        ' Any other variable-length opcode shows an error and falls back to two
                        ' bytes per counted entry, so the caller can still move forward.
                        MsgBox("Need OpCodeSize calculation for &H" & Format(nOpCode, "x2"), MsgBoxStyle.Critical)
                        nSize = &H2
                        nMultiple = 0
                End Select
                ' Worked example: a vertex list with a count of 4 gives &H20 * 4 + 8 = 136 bytes.
                nSize = nSize * BitConverter.ToUInt16(data, iOffset + 2) + nMultiple
            End If
        Else
            nSize = -1
        End If
        Return nSize
    End Function

    ''' <summary>
    ''' Finds the byte offset of the nOccurrence-th (1-based) instance of an opcode in the "BGL "
    ''' section by following control flow, not by scanning bytes. iOffsetReturn is a queue of branch
    ''' targets still to walk. iOffset_Return is a stack of addresses to go back to after calls. The
    ''' result is -1 when that occurrence is never reached, and 0 (Nothing for an Integer) when
    ''' there is no "BGL " section.
    ''' </summary>
    Friend Function FindOpCode(ByVal opcode As UInt16, ByRef data() As Byte,
                               ByVal nOccurrence As Integer) As Integer

        Dim nArraySize As Integer
        Dim warningGiven As Boolean = False
        Dim iOffset_Op As Integer
        Dim iOffset_In1 As Integer
        Dim iOffset_Unknown As New List(Of Integer)
        Dim iOffset_Return As List(Of Integer)
        Dim iOffsetReturn As List(Of Integer)
        Dim aPositionVisited() As Boolean
        Dim nOp As UInt16
        Dim nOccurrenceCount As Integer = 0
        Dim iOffsetReturn_Found As Integer = -1

        iOffset_Return = New List(Of Integer)
        iOffsetReturn = New List(Of Integer)

        ' Searches the RIFF data at offset 0. FindSectionInRIFF gives -1 on failure, and 0 would
        ' be the RIFF header itself, so only a positive result counts.
        iOffset_Op = FindSectionInRIFF(data, 0, "BGL ", "", 1)
        If iOffset_Op > 0 Then

            ' nArraySize is the offset of the section's last byte, not a length. Every walk stops
            ' before reaching it.
            nArraySize = SectionEnd(data, iOffset_Op)

            ' One visited flag per byte offset up to the section end, so each instruction start is
            ' walked at most once across all paths.
            ReDim aPositionVisited(0 To nArraySize)

            ' The walk begins just past the section's 4-byte ID and 4-byte length.
            iOffsetReturn.Add(iOffset_Op + 8)
            ' Branch targets are taken first-in first-out. Each one walks straight-line code until
            ' it hits the section end, code already visited, or the match.
            While iOffsetReturn.Count > 0

                iOffset_Op = iOffsetReturn(0)
                iOffsetReturn.RemoveAt(0)

                While iOffset_Op < nArraySize

                    'Find
                    nOp = BitConverter.ToUInt16(data, iOffset_Op)

                    ' The visited test runs before the occurrence test. Marking each offset stops
                    ' loops made by jumps and calls that lead back to code already walked.
                    If aPositionVisited(iOffset_Op) Then Exit While
                    aPositionVisited(iOffset_Op) = True

                    ' The count goes up only on the first visit to an offset, so an opcode reached
                    ' by two paths counts once.
                    If nOp = opcode Then
                        nOccurrenceCount += 1
                        If nOccurrenceCount = nOccurrence Then
                            iOffsetReturn_Found = iOffset_Op
                            Exit While
                        End If
                    End If

                    ' A size of zero or less means the opcode is unknown. It is handled in the
                    ' Else branch instead of being followed.
                    iOffset_In1 = iOffset_Op + OpCodeSize(nOp, data, iOffset_Op)
                    If iOffset_In1 > iOffset_Op Then
                        warningGiven = False

                        Select Case nOp
                            ' A return goes back to the most recently pushed call site. With no
                            ' call pending, the path jumps to nArraySize, which ends this walk.
                            Case OPCODE_BGL_RETURN
                                If iOffset_Return.Count > 0 Then
                                    iOffset_In1 = iOffset_Return(iOffset_Return.Count - 1)
                                    iOffset_Return.RemoveAt(iOffset_Return.Count - 1)
                                Else
                                    iOffset_In1 = nArraySize
                                End If
                            ' For conditional opcodes the walk carries on with the fall-through
                            ' code and queues the other target. That target is the opcode's own
                            ' offset plus the signed 16-bit displacement at +2. For example, an
                            ' IFIN1 at &H100 with displacement &H20 queues &H120.
                            Case OPCODE_BGL_IFIN1, OPCODE_BGL_IFIN2, OPCODE_BGL_IFMSK, OPCODE_BGL_IFSIZEV
                                iOffsetReturn.Add(iOffset_Op + BitConverter.ToInt16(data, iOffset_Op + 2))
                            ' Same as the conditionals above, but with a 32-bit displacement.
                            Case OPCODE_BGL_IFINF1
                                iOffsetReturn.Add(iOffset_Op + BitConverter.ToInt32(data, iOffset_Op + 2))
                            ' An unconditional jump replaces the next offset, and nothing is
                            ' queued.
                            Case OPCODE_BGL_JUMP
                                iOffset_In1 = iOffset_Op + BitConverter.ToInt16(data, iOffset_Op + 2)
                            ' A call pushes the address of the next opcode for the matching
                            ' return, then continues at the 16-bit relative target.
                            Case OPCODE_BGL_CALL, OPCODE_BGL_POINT_VICALL
                                'points to the function call or the subroutine
                                iOffset_Return.Add(iOffset_Op + OpCodeSize(nOp, data, iOffset_Op))
                                iOffset_In1 = iOffset_Op + BitConverter.ToInt16(data, iOffset_Op + 2)
                            Case OPCODE_BGL_JUMP32
                                iOffset_In1 = iOffset_Op + BitConverter.ToInt32(data, iOffset_Op + 2)
                            Case OPCODE_BGL_VINSTANCE
                                iOffset_Return.Add(iOffset_Op + OpCodeSize(nOp, data, iOffset_Op))
                                iOffset_In1 = iOffset_Op + BitConverter.ToInt16(data, iOffset_Op + 2)
                            ' Same as CALL, but with a 32-bit displacement.
                            Case OPCODE_BGL_CALL32
                                iOffset_Return.Add(iOffset_Op + OpCodeSize(nOp, data, iOffset_Op))
                                iOffset_In1 = iOffset_Op + BitConverter.ToInt32(data, iOffset_Op + 2)
                        End Select
                    Else

                        ' Each unknown offset is recorded so the prompt appears once per offset.
                        ' When the size was zero, iOffset_In1 equals the current offset, so after
                        ' OK the visited test ends this path on the next pass.
                        If Not iOffset_Unknown.Contains(iOffset_Op) Then
                            iOffset_Unknown.Add(iOffset_Op)

                            If Not warningGiven Then
                                ' Choosing Cancel runs the End statement, which stops the whole
                                ' application at once without any further cleanup by the caller.
                                If MsgBox("Unknown opcode (""" & nOp.ToString("x2") & """) at address 0h" & iOffset_Op.ToString("x8") & ".", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                                    End
                                    Continue While
                                End If
                                warningGiven = True
                            End If
                        Else
                            iOffset_In1 = iOffset_In1 + &H2
                        End If
                    End If
                    ' Move on to the fall-through offset, or to the jump, call or return target
                    ' chosen above.
                    iOffset_Op = iOffset_In1
                End While
            End While

            Return iOffsetReturn_Found
        Else
            Return Nothing
        End If

    End Function

#End Region

#Region "MDL"


    ''' <summary>
    ''' Short overloads: search every parent (sInSection = "") and return the first instance.
    ''' </summary>
    Friend Function FindSectionInRIFF(ByRef data() As Byte,
                                      ByVal iOffset_RIFF As Integer,
                                      ByVal sLookFor As String) As Integer

        Return FindSectionInRIFF(data, iOffset_RIFF, sLookFor, "", 1)
    End Function

    Friend Function FindSectionInRIFF(ByRef data() As Byte,
                                      ByVal iOffset_RIFF As Integer,
                                      ByVal sLookFor As String,
                                      ByVal sInSection As String) As Integer

        Return FindSectionInRIFF(data, iOffset_RIFF, sLookFor, sInSection, 1)
    End Function

    ''' <summary>
    ''' Returns the offset of a section's 4-character ID inside the RIFF chunk at iOffset_RIFF, or
    ''' -1 if it is not found. Fixed hierarchy tables give the chain of parent sections for
    ''' sLookFor. The code then descends through the data one level at a time, skipping sibling
    ''' sections by their lengths. sInSection picks a parent when an ID appears under more than one.
    ''' nInstance counts siblings only inside the parent chosen.
    ''' </summary>
    Friend Function FindSectionInRIFF(ByRef data() As Byte,
                                      ByVal iOffset_RIFF As Integer,
                                      ByVal sLookFor As String,
                                      ByVal sInSection As String,
                                      ByVal nInstance As Integer) As Integer

        Dim iOffset_End_Section As Integer
        Dim iOffset As Integer
        Dim nIndex As Integer
        Dim sSection As String
        Dim sSectionType As String
        ' Each "PARENT_CHILD" entry records one nesting link. The MDL8 and MDL9 top-level tables
        ' list bare top-level IDs, and deeper tables give the levels below. The trailing space in
        ' "BGL " is part of the 4-character ID.
        Dim aHierarchyMDL8() As String = {"MDLH", "DICT", "BGL "}
        Dim aHierarchyMDL9() As String = {"MDLH", "DICT", "ISFT", "BBOX", "CRAS", "EXTE", "SHAD"}
        Dim aSubHierarchyEXTE() As String = {"EXTE_TEXT", "EXTE_MATE", "EXTE_VERT", "EXTE_BGL ", "EXTE_TRAN", "EXTE_SCEN",
                                             "EXTE_ANIP", "EXTE_ANIC", "EXTE_ATTA", "EXTE_ATTO", "EXTE_PLAT",
                                             "SHAD_MATE", "SHAD_VERT", "SHAD_BGL ", "SHAD_TRAN", "SHAD_ANIP", "SHAD_ANIC", "SHAD_SCEN"}
        Dim aHierarchyMDLX_0() As String = {"MDLH", "MDLG", "MDLN", "SMAP", "PARA", "RADI", "BBOX", "CRAS", "MDLD"}
        Dim aHierarchyMDLX_1() As String = {"MDLD_TEXT", "MDLD_MATE", "MDLD_INDE", "MDLD_VERB", "MDLD_TRAN", "MDLD_AMAP",
                                            "MDLD_SCEN", "MDLD_SGAL", "MDLD_SGVL", "MDLD_SGJC", "MDLD_SGBR", "MDLD_VISL",
                                            "MDLD_LODT", "MDLD_ANIB", "MDLD_PLAL", "MDLD_REFL", "MDLD_ATTO", "MDLD_SHAM"}
        Dim aHierarchyMDLX_2() As String = {"VERB_VERT", "VERB_TANS", "VERB_BMAP", "VERB_SKIN", "ANIB_RIFF", "LODT_LODE",
                                            "VISL_VISS", "VISL_VINS", "VISL_VISC", "VISL_VINC", "PLAL_PLAT", "REFL_REFP",
                                            "SHAM_MATE", "SHAM_INDE", "SHAM_VERB", "SHAM_LODT", "SHAM_TRAN", "SHAM_AMAP", "SHAM_SCEN"}
        Dim aHierarchyMDLX_3() As String = {"LODE_PART", "VISL_VISS", "VISL_VINS", "VISL_VISC", "VISL_VINC", "RIFF_XANH", "RIFF_XANL"} 'Note: this is only partial
        Dim aHierarchy_XANL() As String = {"XANL_XANI"}
        Dim aHierarchy_XANI() As String = {"XANI_XAPC", "XANI_XANS"}
        Dim aHierarchy_XANS() As String = {"XANS_XANK"}

        ' The chain from the top level (index 0) down to sLookFor. The first "" entry marks where
        ' the chain ends.
        Dim aBranchSections(0 To 7) As String
        Dim sNewSectionType As String

        aBranchSections(0) = ""
        aBranchSections(1) = ""
        aBranchSections(2) = ""
        aBranchSections(3) = ""
        aBranchSections(4) = ""
        aBranchSections(5) = ""
        aBranchSections(6) = ""
        aBranchSections(7) = ""

        ' Requires a 4-character ID, an offset inside the array and a "RIFF" tag at that offset.
        ' Anything else gives -1.
        If sLookFor.Length = 4 AndAlso iOffset_RIFF >= 0 AndAlso iOffset_RIFF < data.GetUpperBound(0) AndAlso
            Utilities.GetStringFromBytes(data, iOffset_RIFF, 4).Equals("RIFF", StringComparison.OrdinalIgnoreCase) Then

            sSectionType = Utilities.GetStringFromBytes(data, iOffset_RIFF + 8, 4)


            If sSectionType.Equals("MDL8", StringComparison.OrdinalIgnoreCase) Then
                ' MDL8 has a single level, so a path exists only if sLookFor is itself a top-level
                ' ID.
                sNewSectionType = GetSection(aHierarchyMDL8, aBranchSections(0), "", sLookFor, sInSection)
            ElseIf sSectionType.Equals("MDL9", StringComparison.OrdinalIgnoreCase) Then


                ' Tables are searched from the bottom up, and each call's returned parent ID
                ' becomes the sNextSection for the level above. For example, with sLookFor "VERT"
                ' and sInSection "SHAD", the child table matches "SHAD_VERT", setting level 1 to
                ' "VERT" and returning "SHAD". The top table then sets level 0 to "SHAD".
                sNewSectionType = GetSection(aSubHierarchyEXTE, aBranchSections(1), "", sLookFor, sInSection)
                sNewSectionType = GetSection(aHierarchyMDL9, aBranchSections(0), sNewSectionType, sLookFor, sInSection)
            Else

                ' Any other form type uses the deeper tables. For example, "PART" matches
                ' "LODE_PART" (level 3), then "LODT_LODE" (level 2), then "MDLD_LODT" (level 1),
                ' and finally "MDLD" at level 0. The path is MDLD, LODT, LODE, PART.
                sNewSectionType = GetSection(aHierarchy_XANI, aBranchSections(5), "", sLookFor, sInSection)
                sNewSectionType = GetSection(aHierarchy_XANL, aBranchSections(4), sNewSectionType, sLookFor, sInSection)
                sNewSectionType = GetSection(aHierarchyMDLX_3, aBranchSections(3), sNewSectionType, sLookFor, sInSection)
                sNewSectionType = GetSection(aHierarchyMDLX_2, aBranchSections(2), sNewSectionType, sLookFor, sInSection)
                sNewSectionType = GetSection(aHierarchyMDLX_1, aBranchSections(1), sNewSectionType, sLookFor, sInSection)
                sNewSectionType = GetSection(aHierarchyMDLX_0, aBranchSections(0), sNewSectionType, sLookFor, sInSection)
            End If

            If aBranchSections(0) <> "" Then

                ' The search limit starts as the end of the whole RIFF chunk. The stored size
                ' counts from offset +8, so this limit sits 8 bytes short of the chunk's true end.
                iOffset_End_Section = iOffset_RIFF + BitConverter.ToInt32(data, iOffset_RIFF + &H4)
                ' The first child section starts after the RIFF tag, size and form type (12
                ' bytes).
                iOffset = iOffset_RIFF + &HC
                nIndex = 0

                While iOffset < iOffset_End_Section AndAlso iOffset > 0
                    sSection = Utilities.GetStringFromBytes(data, iOffset, 4)
                    ' IDs are compared case-sensitively here, unlike the "RIFF" test above.
                    If sSection.Equals(aBranchSections(nIndex)) Then
                        If sSection = sLookFor Then
                            ' Earlier matching siblings are skipped by their length plus the
                            ' 8-byte header until the requested instance is reached.
                            If nInstance = 1 Then
                                Exit While
                            Else
                                nInstance -= 1
                                iOffset += BitConverter.ToInt32(data, iOffset + 4) + 8
                                Continue While
                            End If
                        ElseIf aBranchSections(nIndex + 1) <> "" Then
                            ' Step into the matching parent: move past its 8-byte header, and
                            ' limit the search to its last byte so that siblings outside it are
                            ' never examined.
                            iOffset += 8
                            iOffset_End_Section = iOffset + BitConverter.ToInt32(data, iOffset - 4) - 1
                            nIndex += 1
                        Else
                            ' The chain ends before reaching sLookFor. Setting the limit to 0
                            ' makes the check below return -1.
                            iOffset_End_Section = 0
                            Exit While
                        End If
                    Else
                        ' Not on the path: skip the whole section, header included.
                        iOffset += BitConverter.ToInt32(data, iOffset + 4) + 8
                    End If
                End While
                ' Leaving the loop without a match puts iOffset past the limit. A negative offset
                ' can come from a corrupt length. Both give -1.
                If iOffset > iOffset_End_Section Or iOffset < 0 Then iOffset = -1

            Else
                iOffset = -1
            End If


        Else
            iOffset = -1
        End If

        Return iOffset
    End Function

    ''' <summary>
    ''' Scans a table in order and stops at the first entry that ends with sLookfor (and starts with
    ''' sInSection when one is given), or else ends with sNextSection. It writes the matched child
    ''' ID into the ByRef slot and returns that entry's first four characters as the parent ID. With
    ''' no match it returns "" and leaves the slot as it was, so the next table up can only match
    ''' sLookfor itself.
    ''' </summary>
    Private Function GetSection(ByRef aSections() As String,
                                ByRef sSection As String, ByVal sNextSection As String,
                                ByVal sLookfor As String,
                                ByVal sInSection As String) As String

        Dim sNewSectionType As String = ""

        For iBranchLevel As Integer = 0 To aSections.GetUpperBound(0)
            If aSections(iBranchLevel).EndsWith(sLookfor) And (sInSection = "" Or aSections(iBranchLevel).StartsWith(sInSection)) Then
                sSection = sLookfor
                sNewSectionType = aSections(iBranchLevel).Substring(0, 4)
                Exit For
            ElseIf sNextSection <> "" And aSections(iBranchLevel).EndsWith(sNextSection) Then
                sSection = sNextSection
                sNewSectionType = aSections(iBranchLevel).Substring(0, 4)
                Exit For
            End If
        Next
        Return sNewSectionType
    End Function

    ''' <summary>
    ''' Total section length including the 8-byte header: a stored data size of 100 gives 108. Empty
    ''' data or a negative offset gives 0.
    ''' </summary>
    Friend Function SectionLength(ByRef data() As Byte,
                                  ByVal iOffset As Integer) As Integer

        If data.Length > 0 AndAlso iOffset >= 0 Then
            Return CType(BitConverter.ToUInt32(data, iOffset + &H4) + 8, Integer)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' The stored data size alone, read as signed and without the header. A negative offset gives
    ''' 0.
    ''' </summary>
    Friend Function SectionDataSize(ByRef data() As Byte,
                                    ByVal iOffset As Integer) As Integer

        If iOffset >= 0 Then
            Return BitConverter.ToInt32(data, iOffset + &H4)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Offset of the section's last byte. For example, a section at offset 12 with a stored size of
    ''' 100 ends at 12 + 108 - 1 = 119. Returns -1 when the offset lies outside data.
    ''' </summary>
    Friend Function SectionEnd(ByRef data() As Byte,
                               ByVal iOffset As Integer) As Integer

        If iOffset >= 0 And data.Length > iOffset Then
            Return iOffset + SectionLength(data, iOffset) - 1
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Finds the named section from the start of data_Source and copies it, header included, to
    ''' iOffset_Dest. iOffset_Dest is not moved forward, so callers must add SectionLength
    ''' themselves before copying the next section.
    ''' </summary>
    Friend Function CopySection(ByRef data_Source() As Byte,
                                ByRef data_Dest() As Byte,
                                ByVal sName As String,
                                ByRef iOffset_Dest As Integer) As Boolean
        Dim bOK As Boolean
        Dim iOffset_Source As Integer

        iOffset_Source = FindSectionInRIFF(data_Source, 0, sName)
        bOK = (iOffset_Source > 0)

        If bOK AndAlso Not CopySection(data_Source, data_Dest, iOffset_Source, iOffset_Dest) Then Return False
        Return bOK
    End Function

    ''' <summary>
    ''' Same as above, but the section is looked up only under the parent sSection.
    ''' </summary>
    Friend Function CopySection(ByRef data_Source() As Byte,
                                ByRef data_Dest() As Byte,
                                ByVal sName As String,
                                ByVal sSection As String,
                                ByRef iOffset_Dest As Integer) As Boolean
        Dim bOK As Boolean
        Dim iOffset_Source As Integer

        iOffset_Source = FindSectionInRIFF(data_Source, 0, sName, sSection)
        bOK = (iOffset_Source > 0)

        If bOK AndAlso Not CopySection(data_Source, data_Dest, iOffset_Source, iOffset_Dest) Then Return False
        Return bOK
    End Function

    ''' <summary>
    ''' Copies SectionLength bytes from iOffset_Source. If data_Dest is too short, it is grown with
    ''' ReDim Preserve to an upper bound of iOffset_Dest + nLen, keeping the existing bytes. Only
    ''' the start of the source is checked against the array bounds.
    ''' </summary>
    Friend Function CopySection(ByRef data_Source() As Byte,
                                ByRef data_Dest() As Byte,
                                ByVal iOffset_Source As Integer,
                                ByRef iOffset_Dest As Integer) As Boolean
        Dim nLen As Integer


        If iOffset_Source <= data_Source.GetUpperBound(0) Then

            nLen = SectionLength(data_Source, iOffset_Source)

            If data_Dest.GetUpperBound(0) < iOffset_Dest + nLen - 1 Then
                ReDim Preserve data_Dest(0 To iOffset_Dest + nLen)
            End If
            Utilities.CopyBytes(data_Source, data_Dest, iOffset_Source, iOffset_Dest, nLen)

            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Runs the BGL compiler on an XML file and returns True only when it ran and its output has no
    ''' "ERROR". FS9 uses a compiler under the application folder, FSX uses sPath_BGLComp_FSX, and
    ''' every other flag uses sPath_BGLComp_PV2. For all except FS9, a missing file leads the user
    ''' to browse for one.
    ''' </summary>
    Friend Function CompileBGL(ByVal sPath_XML As String, ByVal fFSVer As Integer) As Boolean
        Dim ofd As New OpenFileDialog
        Dim pCompile As Process = Nothing
        Dim sOut As String = ""
        Dim tmp As String

        pCompile = New Process
        If fFSVer = FSVER_FS9 Then
            pCompile.StartInfo.FileName = Application.StartupPath & "\FS9 Compilers\bglcomp.exe"
        Else
            If fFSVer = FSVER_FSX Then
                pCompile.StartInfo.FileName = Common.sPath_BGLComp_FSX
            Else
                pCompile.StartInfo.FileName = Common.sPath_BGLComp_PV2
            End If

            With pCompile.StartInfo
                If Not Utilities.FileExists(.FileName, False) Then
                    pCompile.StartInfo.FileName = ""

                    ' The message names the version chosen by fFSVer, and the file dialog's
                    ' CheckFileExists is turned off.
                    MsgBox("""bglcomp"" for " & MakeFSVerString(fFSVer) & " is not in its usual location.  Please locate it.")
                    ofd.CheckFileExists = False
                    ofd.Filter = "EXE Files (*.exe)|*.exe|All files (*.*)|*.*"
                    If ofd.ShowDialog() = DialogResult.OK Then
                        pCompile.StartInfo.FileName = ofd.FileName

                    End If
                    ofd.Dispose()
                    ' The path picked in the dialog is stored for later calls only when it ends in
                    ' bglcomp.exe.
                    If pCompile.StartInfo.FileName.EndsWith("bglcomp.exe", StringComparison.OrdinalIgnoreCase) Then
                        ' Any non-FSX flag stores the chosen path in sPath_BGLComp_PV2, the same
                        ' field the lookup above read.
                        If fFSVer = Common.FSVER_FSX Then
                            sPath_BGLComp_FSX = pCompile.StartInfo.FileName
                        Else
                            sPath_BGLComp_PV2 = pCompile.StartInfo.FileName
                        End If

                    End If

                End If
            End With
        End If

        If pCompile.StartInfo.FileName <> "" Then

            ' The path is quoted so that folders with spaces reach the compiler as one argument.
            pCompile.StartInfo.Arguments = """" & sPath_XML & """"
            ' Redirecting standard output needs UseShellExecute set to False.
            pCompile.StartInfo.UseShellExecute = False
            pCompile.StartInfo.RedirectStandardOutput = True

            Try
                pCompile.Start()
                ' All output is read before WaitForExit, which avoids blocking when the child
                ' fills the pipe buffer.
                sOut = pCompile.StandardOutput.ReadToEnd

                pCompile.WaitForExit()
                ' The test is case-sensitive, so any output without an upper-case "ERROR" counts
                ' as success.
                If sOut.IndexOf("ERROR") < 0 Then
                    tmp = ""
                Else
                    tmp = sOut
                End If
            Catch e As Exception
                ' A failure to start, such as a missing FS9 compiler, ends up here and is reported
                ' as a compile failure.
                tmp = "Unable to compile """ & IO.Path.GetFileNameWithoutExtension(sPath_XML) & """." & vbNewLine & vbNewLine & e.Message & vbNewLine & vbNewLine
            Finally
                pCompile.Dispose()
            End Try
            If tmp <> "" Then
                ' Output with a blank line after its first four characters, or longer than 256
                ' characters, goes to the multi-line list dialog. Shorter output goes to a plain
                ' message box.
                If tmp.Substring(4).IndexOf(vbNewLine & vbNewLine) >= 0 OrElse tmp.Length > 256 Then
                    MsgBox_List.MultiLineMsg(tmp, "", "Compiler Error Output")
                Else
                    MsgBox(tmp, MsgBoxStyle.Critical)
                End If
            End If
        Else
            ' "*" makes the result False when no compiler was chosen, without a further message.
            tmp = "*"
        End If

        Return (tmp = "")
    End Function

#Region "Make"

    ''' <summary>
    ''' Builds "Key=Value" lines for one model. Type, GUIDs, Light Only, All in One and No. Bulbs
    ''' are always written. Optional lines appear only when a value counts as set. Both spreads are
    ''' written as a pair when either is positive, and Slope is written whenever it is zero or more,
    ''' including its default of 0. The final Kill Shadow line has no trailing newline. Booleans
    ''' come out as "True"/"False", and Singles follow the current culture's number format.
    ''' </summary>
    Friend Function MakeModelIni(ByVal model As Common.Model) As String

        Dim alist As New List(Of String)

        ' The Type line uses the light at LightTypeIndex, so the default of -1, or any index past
        ' the end of listLights, throws here.
        MakeModelIni = "Type=" & listLights.Item(model.LightTypeIndex).Name & vbNewLine &
            "Guid to Call=" & model.Guid_Call & vbNewLine &
            "Guid to Attach=" & model.Guid_Attach & vbNewLine &
             "Light Only=" & model.LightOnly.ToString & vbNewLine &
             "All in One=" & model.AllInOne.ToString & vbNewLine &
            "No. Bulbs=" & model.QtyBulbs.ToString & vbNewLine

        ' The three strobe lines are written together, and only when a sequence is set (0 or
        ' more).
        If model.Strobe_Sequence >= 0 Then
            MakeModelIni = MakeModelIni & "Strobe Firing Sequence=" & model.Strobe_Sequence.ToString & vbNewLine &
                "Total Strobe Flashes=" & model.Strobe_Flashes.ToString & vbNewLine &
                "Strobe Seed=" & model.Strobe_Seed.ToString & vbNewLine
        End If
        If model.Color_Front <> "" Then MakeModelIni = MakeModelIni & "Color_Front=" & model.Color_Front & vbNewLine

        If model.Color_Back <> "" Then MakeModelIni = MakeModelIni & "Color_Back=" & model.Color_Back & vbNewLine

        ' A Heading of -1 (the default) leaves the line out, while a Heading of 0 is written.
        If model.Heading >= 0 Then MakeModelIni = MakeModelIni & "Heading (deg.)=" & model.Heading.ToString & vbNewLine
        If model.Slope >= 0 Then MakeModelIni = MakeModelIni & "Slope (deg.)=" & model.Slope.ToString & vbNewLine
        If model.Spread_H > 0 Or model.Spread_V > 0 Then
            MakeModelIni = MakeModelIni & "Horizontal Spread (deg.)=" & model.Spread_H.ToString & vbNewLine &
                "Vertical Spread (deg.)=" & model.Spread_V.ToString & vbNewLine
        End If

        If model.Range_M > 0 Then MakeModelIni = MakeModelIni & "Visibility_Dist (m.)=" & model.Range_M.ToString & vbNewLine

        If model.Beacon_Period > 0 Then MakeModelIni = MakeModelIni & "Beacon Period (sec.)=" & model.Beacon_Period.ToString & vbNewLine

        If model.Beacon_On_Sec > 0 Then MakeModelIni = MakeModelIni & "Beacon On (sec.)=" & model.Beacon_On_Sec.ToString & vbNewLine
        If model.Beacon_Strobes > 0 Then MakeModelIni = MakeModelIni & "Beacon Strobes/min.=" & model.Beacon_Strobes.ToString & vbNewLine

        MakeModelIni = MakeModelIni &
            "Base Model Name=" & model.BaseModel & vbNewLine &
            "Kill Shadow=" & model.KillShadow.ToString

        Return MakeModelIni
    End Function

    ''' <summary>
    ''' Reads ModelData elements into listLibrary: the "name" attribute (matched case-insensitively)
    ''' becomes Guid and "sourceFile" becomes Path. The list is cleared only when the file exists,
    ''' so a missing file leaves the caller's list as it was. A read error shows a message and keeps
    ''' the entries read so far.
    ''' </summary>
    Friend Sub MakeListLibrary(ByVal sFile_Library As String, ByRef listLibrary As List(Of Library))
        Dim xrLib As Xml.XmlReader
        Dim nt As New Xml.NameTable
        Dim nsName As Object
        Dim nsFile As Object
        Dim nsType As Object
        Dim nsData As Object
        Dim xs As New Xml.XmlReaderSettings
        Dim library As Library

        ' Adding names to the NameTable gives atomized strings, so the Attribute branch below can
        ' test names with reference equality.
        nsData = nt.Add("ModelData")
        nsName = nt.Add("name")
        nsFile = nt.Add("sourceFile")
        xs.NameTable = nt
        xrLib = Nothing
        library = New Library

        If Utilities.FileExists(sFile_Library, False) Then
            listLibrary.Clear()

            Try
                xrLib = Xml.XmlReader.Create(sFile_Library, xs)

                While xrLib.Read
                    If xrLib.NodeType = Xml.XmlNodeType.Element Then
                        nsType = xrLib.LocalName
                        If xrLib.Name.Equals("modeldata", StringComparison.OrdinalIgnoreCase) Then
                            library = New Library
                            ' Attributes are read from the element itself, and each ModelData is
                            ' added even if neither attribute is present.
                            While xrLib.MoveToNextAttribute
                                If xrLib.Name.Equals("name", StringComparison.OrdinalIgnoreCase) Then
                                    library.Guid = xrLib.Value
                                ElseIf xrLib.Name.Equals(nsFile) Then
                                    library.Path = xrLib.Value
                                End If
                            End While
                            listLibrary.Add(library)
                        End If
                    ElseIf xrLib.NodeType = Xml.XmlNodeType.Attribute Then
                        nsType = xrLib.LocalName
                        If nsName Is nsType Then
                            library.Guid = xrLib.Value
                        ElseIf nsFile Is nsType Then
                            library.Path = xrLib.Value
                        End If
                    End If
                End While
            Catch e As Exception
                MsgBox("Unable to read """ & sFile_Library & """.")
            Finally
                If xrLib IsNot Nothing Then xrLib.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes an FSData root with a schema reference, then one self-closing ModelData per library,
    ''' in list order. Returns the result of Utilities.WriteTextFile_List.
    ''' </summary>
    Friend Function SaveListLibrary(ByVal sFile_LibraryXML As String, ByRef listLibrary As List(Of Library)) As Boolean

        Dim listXML As New List(Of String)

        listXML.Add("<FSData version=""9.0""" & vbNewLine &
                        "xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance'" & vbNewLine &
                        "xsi:noNamespaceSchemaLocation=""bglcomp.xsd"">")

        For Each ll As Library In listLibrary
            ' Values are XML-escaped. An empty Guid leaves out the name attribute, so reading the
            ' file back with MakeListLibrary gives a Guid of "".
            listXML.Add("<ModelData " & IIf(ll.Guid <> "", "name=""" & System.Security.SecurityElement.Escape(ll.Guid) & """ ", "").ToString & "sourceFile=""" & System.Security.SecurityElement.Escape(ll.Path) & """ />")
        Next

        listXML.Add("</FSData>")

        Return Utilities.WriteTextFile_List(sFile_LibraryXML, listXML)
    End Function

    ''' <summary>
    ''' Shows one pipe-separated line per light in the multi-line dialog, with Booleans as
    ''' "True"/"False". Posn and Qty_Bulbs are not included.
    ''' </summary>
    Friend Sub MakeList(ByVal listLight As List(Of Light))

        Dim sList As String = ""
        For Each l As Light In listLight
            sList &= l.Name & "|" & l.Style & "|" & l.Spread_H & "|" & l.Spread_V & "|" & l.Range_M & "|" & l.PCL & "|" & l.Dims_M & "|" & l.BaseModel & vbNewLine
        Next

        MsgBox_List.MultiLineMsg(sList, "", "")
    End Sub

#End Region

#End Region


End Module
End Namespace
