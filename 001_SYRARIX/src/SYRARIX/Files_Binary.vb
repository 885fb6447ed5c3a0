' Reads, walks and writes RIFF-structured model files and BGL files, with helpers for converting
' bytes, strings and GUIDs. Model lookups go through FindSectionInRIFF: GetSection first builds a
' nesting path for a four-character chunk id from per-format tables, then the function walks chunk
' headers with NextSectionOffset. The GetMdl* readers and CopySection are built on top of it. BGL
' access starts with ReadBGL; GetBglData or GetAirportData then walk the section-pointer and
' subsection tables and pass each matching record to a caller-supplied delegate, together with
' three pass-through parameters. All file I/O goes through ReadBinaryFile and WriteBinaryFile, and
' since buffers are passed ByRef and may be reallocated, callers must keep using the array they
' get back.
Imports System.IO

Namespace SYRARIX
Module Files_Binary

    ''' <summary>
    ''' BGL opcode values, kept as named constants for code that emits or parses BGL instruction
    ''' streams. The two ATTACHED_OBJECT values are Integer rather than Short because they do not
    ''' fit the same range as the rest.
    ''' </summary>
    Friend Const OPCODE_BGL_ANIMATE As Short = 173
    Friend Const OPCODE_BGL_ANIMATE_INDIRECT As Short = 195
    Friend Const OPCODE_BGL_SCENERY_OBJECT_ATTACHED_OBJECT_START As Integer = 4096
    Friend Const OPCODE_BGL_SCENERY_OBJECT_ATTACHED_OBJECT_END As Integer = 4097
    Friend Const OPCODE_BGL_BEGIN As Short = 188
    Friend Const OPCODE_BGL_CALL As Short = 35
    Friend Const OPCODE_BGL_CALL32 As Short = 138
    Friend Const OPCODE_BGL_CONCAVE As Short = 56
    Friend Const OPCODE_BGL_CRASH_START As Short = 150
    Friend Const OPCODE_BGL_DEFRES As Short = 14
    Friend Const OPCODE_BGL_DRAW_LINE_LIST As Short = 186
    Friend Const OPCODE_BGL_DRAW_POINT_LIST As Short = 187
    Friend Const OPCODE_BGL_DRAW_TRIANGLE_LIST As Short = 185
    Friend Const OPCODE_BGL_EFFECT As Short = 160
    Friend Const OPCODE_BGL_END As Short = 189
    Friend Const OPCODE_BGL_IFIN1 As Short = 36
    Friend Const OPCODE_BGL_IFIN2 As Short = 28
    Friend Const OPCODE_BGL_IFINF1 As Short = 179
    Friend Const OPCODE_BGL_IFMSK As Short = 57
    Friend Const OPCODE_BGL_IFSIZEV As Short = 95
    Friend Const OPCODE_BGL_INTERPOLATE As Short = 158
    Friend Const OPCODE_BGL_JUMP As Short = 13
    Friend Const OPCODE_BGL_JUMP32 As Short = 136
    Friend Const OPCODE_BGL_LCOLOR24 As Short = 46
    Friend Const OPCODE_BGL_LIGHT As Short = 178
    Friend Const OPCODE_BGL_LOW64K2VAR As Short = 78
    Friend Const OPCODE_BGL_MATERIAL_LIST As Short = 182
    Friend Const OPCODE_BGL_MODWORD As Short = 194
    Friend Const OPCODE_BGL_MOUSERECT_LIST As Short = 191
    Friend Const OPCODE_BGL_NOOP As Short = 2
    Friend Const OPCODE_BGL_OVERRIDE As Short = 159
    Friend Const OPCODE_BGL_POINT_VICALL As Short = 70
    Friend Const OPCODE_BGL_RESCALE As Short = 131
    Friend Const OPCODE_BGL_RETURN As Short = 34
    Friend Const OPCODE_BGL_SEPARATION_PLANE As Short = 37
    Friend Const OPCODE_BGL_SET_MATERIAL As Short = 184
    Friend Const OPCODE_BGL_SET_MATERIAL_ANIMATE As Short = 193
    Friend Const OPCODE_BGL_SET_MATRIX_INDIRECT As Short = 196
    Friend Const OPCODE_BGL_SET_MOUSERECT As Short = 192
    Friend Const OPCODE_BGL_SETWRD As Short = 38
    Friend Const OPCODE_BGL_SHADOW_VICALL As Short = 65
    Friend Const OPCODE_BGL_SHADOW_VPOSITION As Short = 64
    Friend Const OPCODE_BGL_SUPER_SCALE As Short = 52
    Friend Const OPCODE_BGL_TAG As Short = 177
    Friend Const OPCODE_BGL_TEXT_LIST As Short = 183
    Friend Const OPCODE_BGL_TEXT_SIZE As Short = 180
    Friend Const OPCODE_BGL_TRANSFORM_END As Short = 174
    Friend Const OPCODE_BGL_TRANSFORM_INDIRECT As Short = 198
    Friend Const OPCODE_BGL_TRANSFORM_MATRIX As Short = 175
    Friend Const OPCODE_BGL_VAR_BASE32 As Short = 137
    Friend Const OPCODE_BGL_VERT_LIST As Short = 181
    Friend Const OPCODE_BGL_VPOSITION As Short = 58
    Friend Const OPCODE_BGL_VFILE_MARKER As Short = 142
    Friend Const OPCODE_BGL_VINSTANCE As Short = 59
    Friend Const OPCODE_BGL_VSCALE As Short = 76
    Friend Const OPCODE_BGL_ZBIAS As Short = 172
    ''' <summary>
    ''' Marker string for BGL errors. Only its declaration appears here; this module does not read
    ''' it.
    ''' </summary>
    Friend Const BGL_ERROR As String = "!*"
    ''' <summary>
    ''' Radius offsets. GetMdlRadius reads OFFSET_RADIUS_STATIC as an absolute file offset for
    ''' MDL8/MDL9 models.
    ''' </summary>
    Friend Const OFFSET_RADIUS As Integer = 28
    Friend Const OFFSET_RADIUS_STATIC As Integer = 32
    Friend Const PARBLOCK_LENGTH_OFFSET_AC As Integer = 40
    Friend Const PRODUCT_CODE_OFFSET_AC As Integer = 48
    Friend Const SIZE_HDR_FS8 As Integer = 32
    Friend Const SIZE_HDR_FS9 As Integer = 32
    ''' <summary>
    ''' Byte offsets of the six 4-byte bounding-box values inside a 24-byte record.
    ''' </summary>
    Friend Const BBOX_REC_SIZE As Integer = 24
    Friend Const BBOX_Xmin As Integer = 0
    Friend Const BBOX_Ymin As Integer = 4
    Friend Const BBOX_Zmin As Integer = 8
    Friend Const BBOX_Xmax As Integer = 12
    Friend Const BBOX_Ymax As Integer = 16
    Friend Const BBOX_Zmax As Integer = 20
    Friend Const SIZE_MOUSERECT As Integer = 44
    Friend Const TRAN_REC_SIZE As Integer = 64
    Friend Const MATE_REC_SIZE_9 As Integer = 68
    Friend Const MATE_REC_SIZE_X As Integer = 120
    Friend Const MAT3_REC_SIZE As Integer = 124
    Friend Const MATE_REC_COUNT As Integer = 10
    Friend Const MATE_FLAGS As Integer = 0
    ''' <summary>
    ''' Dictionary record layout: the type, offset and length fields are 4 bytes apart, and the GUID
    ''' follows at 12 within a 28-byte record.
    ''' </summary>
    Friend Const DICT_REC_SIZE As Integer = 28
    Friend Const DICT_TYPE As Integer = 0
    Friend Const DICT_OFFSET As Integer = 4
    Friend Const DICT_LENGTH As Integer = 8
    Friend Const DICT_GUID As Integer = 12
    Friend Const TANS_REC_SIZE As Integer = 24
    ''' <summary>
    ''' Vertex record layout: eight 4-byte fields at offsets 0 through 28, filling a 32-byte record.
    ''' </summary>
    Friend Const VERT_REC_SIZE As Integer = 32
    Friend Const VERT_X As Integer = 0
    Friend Const VERT_Y As Integer = 4
    Friend Const VERT_Z As Integer = 8
    Friend Const VERT_nX As Integer = 12
    Friend Const VERT_nY As Integer = 16
    Friend Const VERT_nZ As Integer = 20
    Friend Const VERT_tU As Integer = 24
    Friend Const VERT_tV As Integer = 28
    Friend Const VERT_COUNT As Integer = 10
    Friend Const VERT_OFFSET_VERTICES As Integer = 16
    ''' <summary>
    ''' Texture record sizes and field offsets. GetMdlTextures steps by TEXT_REC_SIZE_9 for format 0
    ''' files and by TEXT_NAME_SIZE for the others.
    ''' </summary>
    Friend Const TEXT_REC_SIZE_9 As Integer = 80
    Friend Const TEXT_REC_SIZE_X As Integer = 64
    Friend Const TEXT_CATEGORY As Integer = 0
    Friend Const TEXT_CAT_AIRCRAFT As Integer = 1
    Friend Const TEXT_CAT_BUILDING As Integer = 6
    Friend Const TEXT_CAT_DAMAGE As Integer = 8
    ''' <summary>
    ''' The CAT2 values sit in the high byte of the category (the FF00 mask), while the CATX values
    ''' are negative so they cannot collide with either the low-byte or the high-byte categories.
    ''' </summary>
    Friend Const TEXT_CAT2_NIGHT As Integer = 256
    Friend Const TEXT_CAT2_REFLECT As Integer = 512
    Friend Const TEXT_CAT2_LIGHTMAP As Integer = 768
    Friend Const TEXT_CAT2_LIGHTMAP_A As Integer = 1024
    Friend Const TEXT_CAT2_FF00 As Integer = &HFF00
    Friend Const TEXT_CAT_NONE As Integer = 0
    Friend Const TEXT_CATX_DIFFUSE As Integer = -1
    Friend Const TEXT_CATX_DETAIL As Integer = -2
    Friend Const TEXT_CATX_BUMPMAP As Integer = -3
    Friend Const TEXT_CATX_SPECULAR As Integer = -4
    Friend Const TEXT_CATX_EMISSIVE As Integer = -5
    Friend Const TEXT_CATX_REFLECTION As Integer = -6
    Friend Const TEXT_CATX_RAMP As Integer = -7
    Friend Const TEXT_FALLBACK As Integer = 4
    Friend Const TEXT_ALPHA As Integer = 7
    Friend Const TEXT_USE As Integer = 8
    Friend Const TEXT_SIZE As Integer = 12
    Friend Const TEXT_NAME_9 As Integer = 16
    Friend Const TEXT_NAME_X As Integer = 16
    Friend Const TEXT_NAME_SIZE As Integer = 64
    Friend Const TEXT_COUNT As Integer = 10
    Friend Const TEXT_OFFSET_TEXTURES As Integer = 16
    ''' <summary>
    ''' Suffixes that name the secondary texture files belonging to a base texture.
    ''' </summary>
    Friend Const TEXTURE_EXT_EMISSIVE As String = "_LM"
    Friend Const TEXTURE_EXT_DETAIL As String = "_Detail"
    Friend Const TEXTURE_EXT_BUMP As String = "_Bump"
    Friend Const TEXTURE_EXT_SPECULAR As String = "_Specular"
    Friend Const TEXTURE_EXT_REFLECT As String = "_Reflect"
    Friend Const TEXTURE_EXT_FRESNEL As String = "_Ramp"
    ''' <summary>
    ''' Byte offsets inside animation-control and animation-parameter records. ANIP_FRAME_* describe
    ''' 16-byte keyframe records.
    ''' </summary>
    Friend Const ANIC_REC_SIZE_TRAN As Integer = 6
    Friend Const ANIC_TRAN_IN As Integer = 2
    Friend Const ANIC_TRAN_OUT As Integer = 4
    Friend Const ANIC_REC_SIZE_ANIM As Integer = 32
    Friend Const ANIC_LOCAL_TABLE As Integer = 2
    Friend Const ANIC_LOCAL_OFFSET As Integer = 6
    Friend Const ANIC_ANIM_TABLE As Integer = 10
    Friend Const ANIC_ANIM_OFFSET As Integer = 14
    Friend Const ANIC_ANIM_X As Integer = 18
    Friend Const ANIC_ANIM_y As Integer = 22
    Friend Const ANIC_ANIM_Z As Integer = 26
    Friend Const ANIC_ANIM_TRAN As Integer = 30
    Friend Const ANIP_TYPE As Integer = 0
    Friend Const ANIP_TYPE_TRANSLATE As Integer = 1
    Friend Const ANIP_TYPE_ROTATE As Integer = 3
    Friend Const ANIP_PANIM_KEY As Integer = 2
    Friend Const ANIP_PANIM_TRAN As Integer = 6
    Friend Const ANIP_FRAME_QTY As Integer = 70
    Friend Const ANIP_FRAME_KEY As Integer = 0
    Friend Const ANIP_FRAME_X As Integer = 4
    Friend Const ANIP_FRAME_Y As Integer = 8
    Friend Const ANIP_FRAME_Z As Integer = 12
    Friend Const ANIP_FRAME_RECSIZE As Integer = 16
    ''' <summary>
    ''' Scene-graph record layouts for the older form (12-byte records) and the _X form (8-byte
    ''' records), each with a child index and a peer index.
    ''' </summary>
    Friend Const SCEN_NUMRECS As Integer = 0
    Friend Const SCEN_LENGTH As Integer = 2
    Friend Const SCEN_REC_NO As Integer = 0
    Friend Const SCEN_REC_SIZE As Integer = 12
    Friend Const SCEN_CHILD As Integer = 2
    Friend Const SCEN_PEER As Integer = 4
    Friend Const SCEN_ANIC_SIZE As Integer = 6
    Friend Const SCEN_ANIC_OFFSET As Integer = 8
    Friend Const SCEN_REC_SIZE_X As Integer = 8
    Friend Const SCEN_CHILD_X As Integer = 0
    Friend Const SCEN_PEER_X As Integer = 2
    Friend Const SCEN_AMAP_OFFSET_X As Integer = 4
    Friend Const SCEN_AMAP_X As Integer = 4
    Friend Const SCEN_UNKN_X As Integer = 6
    Friend Const AMAP_REC_SIZE As Integer = 8
    Friend Const AMAP_UNKNOWN As Integer = 0
    Friend Const AMAP_TRAN As Integer = 4
    Friend Const INDE_REC_SIZE As Integer = 2
    Friend Const IND3_REC_SIZE As Integer = 4
    Friend Const SGAL_REC_SIZE As Integer = 2
    Friend Const SGVL_REC_SIZE As Integer = 2
    Friend Const SGJC_REC_SIZE As Integer = 2
    Friend Const SGBR_REC_SIZE As Integer = 2
    ''' <summary>
    ''' Part record: nine 4-byte fields in 36 bytes. PART_TYPE takes one of the three primitive
    ''' codes below.
    ''' </summary>
    Friend Const PART_REC_SIZE As Integer = 36
    Friend Const PART_TYPE As Integer = 0
    Friend Const PART_SCEN As Integer = 4
    Friend Const PART_MATE As Integer = 8
    Friend Const PART_VERB As Integer = 12
    Friend Const PART_VERT As Integer = 16
    Friend Const PART_COUNT_VERT As Integer = 20
    Friend Const PART_INDE As Integer = 24
    Friend Const PART_COUNT_INDE As Integer = 28
    Friend Const PART_MOUSE As Integer = 32
    Friend Const PART_TYPE_LIST As Integer = 1
    Friend Const PART_TYPE_FAN As Integer = 2
    Friend Const PART_TYPE_STRIP As Integer = 3
    Friend Const LODE_LENGTH As Integer = 4
    Friend Const LODE_LOD As Integer = 0
    Friend Const XANI_GUID As Integer = 0
    Friend Const XANI_LENGTH As Integer = 16
    Friend Const XANI_TYPE As Integer = 20
    Friend Const XANI_PARAM As Integer = 36
    Friend Const XANS_TYPE As Integer = 0
    Friend Const XANS_ID As Integer = 4
    Friend Const XANS_LENGTH As Integer = 8
    Friend Const XANS_TYPE_TRANSLATE As Integer = 2
    Friend Const XANS_TYPE_ROTATE As Integer = 0
    Friend Const XANS_REC_SIZE As Integer = 12
    Friend Const ANIM_TRANS As Short = 1
    Friend Const ANIM_QUAT As Short = 3
    Friend Const XANK_TYPE As Integer = 0
    Friend Const XANK_TIME As Integer = 1
    Friend Const XANK_DATA As Integer = 5
    Friend Const XANK_TYPE_TRANSLATE As Integer = 3
    Friend Const XANK_TYPE_ROTATE As Integer = 4
    ''' <summary>
    ''' Platform record offsets and the surface-type code table.
    ''' </summary>
    Friend Const PLAT_SURFACE As Integer = 0
    Friend Const PLAT_SCEN As Integer = 4
    Friend Const PLAT_VERT_COUNT As Integer = 8
    Friend Const PLAT_SURFACE_CONCRETE As Integer = 0
    Friend Const PLAT_SURFACE_GRASS As Integer = 1
    Friend Const PLAT_SURFACE_WATER As Integer = 2
    Friend Const PLAT_SURFACE_GRASS_BUMPY As Integer = 3
    Friend Const PLAT_SURFACE_ASPHALT As Integer = 4
    Friend Const PLAT_SURFACE_SHORT_GRASS As Integer = 5
    Friend Const PLAT_SURFACE_LONG_GRASS As Integer = 6
    Friend Const PLAT_SURFACE_HARD_TURF As Integer = 7
    Friend Const PLAT_SURFACE_SNOW As Integer = 8
    Friend Const PLAT_SURFACE_ICE As Integer = 9
    Friend Const PLAT_SURFACE_URBAN As Integer = 10
    Friend Const PLAT_SURFACE_FOREST As Integer = 11
    Friend Const PLAT_SURFACE_DIRT As Integer = 12
    Friend Const PLAT_SURFACE_CORAL As Integer = 13
    Friend Const PLAT_SURFACE_GRAVEL As Integer = 14
    Friend Const PLAT_SURFACE_OIL_TREATED As Integer = 15
    Friend Const PLAT_SURFACE_STEEL_MATS As Integer = 16
    Friend Const PLAT_SURFACE_BITUMINUS As Integer = 17
    Friend Const PLAT_SURFACE_BRICK As Integer = 18
    Friend Const PLAT_SURFACE_MACADAM As Integer = 19
    Friend Const PLAT_SURFACE_PLANKS As Integer = 20
    Friend Const PLAT_SURFACE_SAND As Integer = 21
    Friend Const PLAT_SURFACE_SHALE As Integer = 22
    Friend Const PLAT_SURFACE_TARMAC As Integer = 23
    Friend Const PLAT_SURFACE_WRIGHT_FLYER_TRACK As Integer = 24
    Friend Const REFP_SCEN As Integer = 0
    Friend Const REFP_NAME_LENGTH As Integer = 4
    Friend Const REFP_NAME As Integer = 8
    ''' <summary>
    ''' Attachment record layouts. ATTO_* offsets are relative to each attached-object record.
    ''' </summary>
    Friend Const ATTA_QTY As Integer = 8
    Friend Const ATTA_START As Integer = 12
    Friend Const ATTA_START_X As Integer = 8
    Friend Const ATTA_SCEN As Integer = 0
    Friend Const ATTA_OFFSET_NAME As Integer = 2
    Friend Const ATTA_RECSIZE As Integer = 4
    Friend Const ATTO_UNKNOWN As Integer = 0
    Friend Const ATTO_START As Integer = 8
    Friend Const ATTO_ATTACHED_OBJECT_START As Integer = 266240
    Friend Const ATTO_TYPE As Integer = 0
    Friend Const ATTO_LENGTH As Integer = 2
    Friend Const ATTO_OFFSET_NAME As Integer = 4
    Friend Const ATTO_DATA As Integer = 24
    Friend Const ATTO_TYPE_OBJECT As Short = 2
    Friend Const ATTO_TYPE_EFFECT As Short = 4
    Friend Const ATTO_EFFECT_NAME As Short = 24
    Friend Const ATTO_EFFECT_PMTRS As Short = 104
    Friend Const ATTO_OBJECT_GUID As Short = 24
    Friend Const ATTO_OBJECT_SCALE As Short = 40
    Friend Const ATTO_ATTPT_NAME As Short = 44
    Friend Const ATTO_ATTACHED_OBJECT_END As Integer = 266241
    ''' <summary>
    ''' BGL file header layout. The header is 56 bytes, holds the count of section pointers at
    ''' offset 20, and is followed by 20-byte section pointer records that each carry an id, a
    ''' subsection table offset and the byte size of that table.
    ''' </summary>
    Friend Const BGLHEADER_SIZE As Integer = 56
    Friend Const BGLHEADER_QTY_SECTPTR As Integer = 20
    Friend Const SECTPTR_OFFSET As Integer = 56
    Friend Const SECTPTR_ID As Integer = 0
    Friend Const SECTPTR_SIZE As Integer = 20
    Friend Const SECTPTR_OFFSET_SUBSECTPTRS As Integer = 12
    Friend Const SECTPTR_QTY_SUBSECT As Integer = 8
    Friend Const SECT_SIZE_SUBSECTPTR As Integer = 16
    ''' <summary>
    ''' Subsection header layout: 16-byte entries with a record count at +4 and the data offset at
    ''' +8. GetBglData and GetAirportData read the fields through SUBSECT_QTY_REC and
    ''' SUBSECT_OFFSET_SECT.
    ''' </summary>
    Friend Const SUBSECT_HDR_SIZE As Integer = 16
    Friend Const SUBSECT_HDR_QTY As Integer = 4
    Friend Const SUBSECT_HDR_OFFSET As Integer = 8
    Friend Const SUBSECT_HDR_SUBSECT_SIZE As Integer = 12
    Friend Const SUBSECT_OFFSET_SECT As Integer = 8
    Friend Const SUBSECT_SIZE As Integer = 12
    Friend Const SUBSECT_QTY_REC As Integer = 4
    ''' <summary>
    ''' Section ids matched against the id field of a section pointer. GetAirportData relies on
    ''' SECTPTR_ID_AIRPORT and SECTPTR_ID_NAMES.
    ''' </summary>
    Friend Const SECTPTR_ID_AIRPORT As Integer = 3
    Friend Const AIRPORT_ID_FS9 As Integer = 3
    Friend Const AIRPORT_ID_FSX As Integer = 60
    Friend Const AIRPORT_ID_PV3 As Integer = 0
    ''' <summary>
    ''' Offset of the packed ICAO code inside an airport record, and the base (38) used to pack and
    ''' unpack ICAO characters in GetAirportData and GetAirportData_ICAOs.
    ''' </summary>
    Friend Const AIRPORT_ICAO As Integer = 40
    Friend Const ICAOCODE_MULT As Integer = 38
    Friend Const AIRPORT_SIZE_REC As Integer = 2
    Friend Const SECTPTR_ID_SCENERY As Integer = 37
    Friend Const LIBRARYOBJECT_ID_FS9 As Integer = 2
    Friend Const LIBRARYOBJECT_ID_FSX As Integer = 11
    Friend Const LIBRARYOBJECT_ID_P3D As Integer = 0
    Friend Const LIBRARYOBJECT_SIZE As Integer = 2
    Friend Const SECTPTR_ID_MDLDATA As Integer = 43
    Friend Const MDLDATA_GUID As Integer = 0
    Friend Const MDLDATA_OFFSET As Integer = 16
    Friend Const MDLDATA_FILELEN As Integer = 20
    Friend Const SECTPTR_ID_VORILS As Integer = 19
    Friend Const SECTPTR_ID_NDB As Integer = 23
    Friend Const SECTPTR_ID_MARKER As Integer = 24
    Friend Const SECTPTR_ID_BOUNDARY As Integer = 32
    Friend Const SECTPTR_ID_WAYPOINT As Integer = 34
    Friend Const SECTPTR_ID_GEOPOL As Integer = 35
    Friend Const SECTPTR_ID_NAMES As Integer = 39
    ''' <summary>
    ''' Record ids inside an airport section.
    ''' </summary>
    Friend Const AP_ID_RUNWAY As Integer = 4
    Friend Const AP_ID_RUNWAY_P3D As Integer = 62
    Friend Const AP_ID_PARKING As Integer = 27
    Friend Const AP_ID_PARKING_x As Integer = 61
    Friend Const AP_ID_TAXIWAY As Integer = 28
    Friend Const AP_ID_TAXIWAY_P3D As Integer = 64
    Friend Const AP_ID_TWYPOINT As Integer = 26
    Friend Const AP_ID_TWYNAME As Integer = 29
    Friend Const AP_ID_APRON As Integer = 55
    Friend Const AP_ID_APRONEDGELIGHTS As Integer = 49

    ''' <summary>
    ''' Pairs of (section id, record size) used by GetBglData to step from one record to the next. A
    ''' positive size is a fixed stride; -1 means each record carries its own size as an Int16 at
    ''' +2. An id missing from this table aborts GetBglData with -1.
    ''' </summary>
    Friend SUBSECTSIZE(,) As Integer = {{3, 56}, {19, -1}, {23, -1}, {24, 28}, {32, -1}, {34, -1}, {35, -1}, {37, -1}, {43, 24}, {44, 50}, {46, 20}, {60, 56}}

    ''' <summary>
    ''' Callback for GetAirportData: receives the whole file buffer, the offset of the airport
    ''' record, and the data offset of the names section (or -1). Returning True makes
    ''' GetAirportData report 1.
    ''' </summary>
    Public Delegate Function Process_GetAirportData(ByRef data As Byte(), iRec As Integer, iNameData As Integer, ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object) As Boolean
    ''' <summary>
    ''' Callback for GetBglData: receives the file buffer and a record offset. Its result sets the
    ''' return value to 1 or 0 for that record.
    ''' </summary>
    Public Delegate Function Process_GetBglData(ByRef data As Byte(), iRec As Integer, ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object) As Boolean

    ''' <summary>
    ''' Finds the first instance of a chunk id at any depth the format tables allow.
    ''' </summary>
    Friend Function FindSectionInRIFF(ByRef data() As Byte, iOffset_RIFF As Integer, sLookFor As String) As Integer
        Return FindSectionInRIFF(data, iOffset_RIFF, sLookFor, "", 1)
    End Function

    ''' <summary>
    ''' Same as above, but restricts table entries to those starting with sInSection, such as "SHAM"
    ''' as opposed to "MDLD".
    ''' </summary>
    Friend Function FindSectionInRIFF(ByRef data() As Byte, iOffset_RIFF As Integer, sLookFor As String, sInSection As String) As Integer
        Return FindSectionInRIFF(data, iOffset_RIFF, sLookFor, sInSection, 1)
    End Function

    ''' <summary>
    ''' Returns the offset of the header (id and length) of the nInstance-th chunk named sLookFor
    ''' inside the RIFF that starts at iOffset_RIFF, or -1. sLookFor must be exactly four
    ''' characters. GetSection first fills sSections with the chain of parent chunk ids leading to
    ''' it; the loop then descends that chain. For example, with "TEXT" in a non-MDL8/9 file, the
    ''' chain comes out as {"MDLD","TEXT"}, so the loop finds MDLD at the top level, enters it and
    ''' returns the TEXT header inside it.
    ''' </summary>
    Friend Function FindSectionInRIFF(ByRef data() As Byte, iOffset_RIFF As Integer, sLookFor As String, sInSection As String, nInstance As Integer) As Integer
        Dim iLim1 As Integer
        Dim iLim2 As Integer
        Dim nSection As Integer
        Dim sSection As String

        Dim sSections_F8 As String()
        Dim sSections_F9 As String()
        Dim sSections_P3D As String()
        Dim sSections_F9_MDL As String()
        Dim sSections_P3D_MDL As String()
        Dim sSections_P3DSHAM_MDL As String()
        Dim sSections_P3DLODT_MDL As String()
        Dim sSections_P3DPARTS_MDL As String()
        Dim sSections_P3D_XAN As String()
        Dim sSections_P3D_XAS As String()
        Dim sSections As String()

        sSections_F8 = New String() {"MDLH", "DICT", "BGL "}
        sSections_F9 = New String() {"MDLH", "DICT", "ISFT", "BBOX", "CRAS", "EXTE", "SHAD"}
        ' Parent_child pairs. Only the part before the underscore (the parent) and the last four
        ' characters (the child) matter to GetSection.
        sSections_P3D = New String() {"EXTE_TEXT", "EXTE_MATE", "EXTE_VERT", "EXTE_BGL ", "EXTE_TRAN", "EXTE_SCEN", "EXTE_ANIP", "EXTE_ANIC", "EXTE_ATTA", "EXTE_ATTO", "EXTE_PLAT", "SHAD_MATE", "SHAD_VERT", "SHAD_BGL ", "SHAD_TRAN", "SHAD_ANIP", "SHAD_ANIC", "SHAD_SCEN"}
        sSections_F9_MDL = New String() {"MDLH", "MDLG", "MDLN", "SMAP", "PARA", "RADI", "BBOX", "CRAS", "MDLD"}
        sSections_P3D_MDL = New String() {"MDLD_TEXT", "MDLD_MATE", "MDLD_INDE", "MDLD_VERB", "MDLD_TRAN", "MDLD_AMAP", "MDLD_SCEN", "MDLD_SGAL",
                                          "MDLD_SGVL", "MDLD_SGJC", "MDLD_SGBR", "MDLD_VISL", "MDLD_LODT", "MDLD_ANIB", "MDLD_PLAL", "MDLD_REFL",
                                          "MDLD_ATTO", "MDLD_SHAM", "MDLD_MAT3", "MDLD_IND3"}
        sSections_P3DSHAM_MDL = New String() {"VERB_VERT", "VERB_TANS", "VERB_BMAP", "VERB_SKIN", "ANIB_RIFF", "LODT_LODE", "VISL_VISS", "VISL_VINS",
                                              "VISL_VISC", "VISL_VINC", "PLAL_PLAT", "REFL_REFP", "SHAM_MATE", "SHAM_INDE", "SHAM_VERB", "SHAM_LODT",
                                              "SHAM_TRAN", "SHAM_AMAP", "SHAM_SCEN", "SHAM_MAT3", "SHAM_IND3"}
        sSections_P3DLODT_MDL = New String() {"LODE_PART", "VISL_VISS", "VISL_VINS", "VISL_VISC", "VISL_VINC", "RIFF_XANH", "RIFF_XANL"}
        sSections_P3DPARTS_MDL = New String() {"XANL_XANI"}
        sSections_P3D_XAN = New String() {"XANI_XAPC", "XANI_XANS"}
        sSections_P3D_XAS = New String() {"XANS_XANK"}

        '   RIFF nesting
        '
        '   MDL8
        '           |--- MDLH - MDL header
        '           |--- DICT - Dictionary
        '           |--- BGL  - BGL Data
        '   MDL9
        '           |--- MDLH - MDL header
        '           |--- DICT - Dictionary
        '           |--- ISFT - Model Name
        '           |--- BBOX - Bounding Box
        '           |--- CRAS - Crash
        '           |--- EXTE - Exterior
        '                       |--- EXTE_TEXT - Textures
        '                       |--- EXTE_MATE - Materials
        '                       |--- EXTE_VERT - Vertices
        '                       |--- EXTE_BGL  - BGL Data
        '                       |--- EXTE_TRAN - Transformations
        '                       |--- EXTE_SCEN - Scene
        '                       |--- EXTE_ANIP - Animation Parameters
        '                       |--- EXTE_ANIC - Animation Control
        '                       |--- EXTE_ATTA
        '                       |--- EXTE_ATTO
        '                       |--- EXTE_PLAT
        '           |--- SHAD - Shadow data
        '   FSX / P3D
        '           |--- MDLH - MDL header
        '           |--- MDLG - Model GUID
        '           |--- MDLN - Model Name
        '           |--- SMAP
        '           |--- PARA - Parameters
        '           |--- RADI - Radius
        '           |--- BBOX - Bounding Box
        '           |--- CRAS - Crash
        '           |--- MDLD - Model Data
        '                       |--- MDLD_TEXT - Textures
        '                       |--- MDLD_MATE - Materials
        '                       |--- MDLD_INDE - Indexes
        '                       |--- MDLD_VERB - Vertices
        '                       |--- MDLD_TRAN - Transformations
        '                       |--- MDLD_AMAP - Animation Mapping
        '                       |--- MDLD_SCEN - Scene - Parents/children
        '                       |--- MDLD_LODT - LOD Data
        '                                   |--- LODT_LODE
        '                                               |--- LODE_PART - Parts at particular LOD
        '                       |--- MDLD_VISL
        '                       |--- MDLD_PLAL - Platforms
        '                       |--- MDLD_REFL - References
        '                       |--- MDLD_SHAM - Shadow Model Data
        '                       |--- MDLD_MAT3
        '                       |--- MDLD_IND3
        '           |--- RIFF_XANL - Animations
        '                       |--- XANL_XANI
        '                                   |--- XANI_XAPC
        '                                   |--- XANI_XANS - Animation Section
        '                                               |--- XANS_XANK - Animation Key

        sSections = New String() {"", "", "", "", "", "", "", ""}

        ' The form type at offset 8 selects which nesting tables apply. A table is consulted only
        ' if its tail entry matches sLookFor or the parent found in the level below it.
        If sLookFor.Length = 4 AndAlso (iOffset_RIFF >= 0 AndAlso iOffset_RIFF < data.GetUpperBound(0)) AndAlso (GetStringFromBytes(data, iOffset_RIFF, 4).Equals("RIFF", StringComparison.OrdinalIgnoreCase)) Then
            '   Valid Input Data - RIFF and position in string
            sSection = GetStringFromBytes(data, iOffset_RIFF + 8, 4)
            ' Each GetSection call writes one slot of sSections through ByRef array-element
            ' passing: slot 0 is the top-level chunk, and deeper slots follow toward the target.
            If sSection.Equals("MDL8", StringComparison.OrdinalIgnoreCase) Then
                '   Get nesting for F8
                sSection = GetSection(sSections_F8, sSections(0), "", sLookFor, sInSection)

            ElseIf sSection.Equals("MDL9", StringComparison.OrdinalIgnoreCase) Then
                '   Get nesting for F9
                sSection = GetSection(sSections_P3D, sSections(1), "", sLookFor, sInSection)
                ' For MDL9 the EXTE/SHAD level is resolved first, and its parent name becomes the
                ' next section searched for among the top-level chunks.
                sSection = GetSection(sSections_F9, sSections(0), sSection, sLookFor, sInSection)

            Else
                '   Get nesting for FSX / P3D
                sSection = GetSection(sSections_P3D_XAN, sSections(5), "", sLookFor, sInSection)
                sSection = GetSection(sSections_P3DPARTS_MDL, sSections(4), sSection, sLookFor, sInSection)
                sSection = GetSection(sSections_P3DLODT_MDL, sSections(3), sSection, sLookFor, sInSection)
                sSection = GetSection(sSections_P3DSHAM_MDL, sSections(2), sSection, sLookFor, sInSection)
                sSection = GetSection(sSections_P3D_MDL, sSections(1), sSection, sLookFor, sInSection)
                sSection = GetSection(sSections_F9_MDL, sSections(0), sSection, sLookFor, sInSection)
            End If

            ' An empty slot 0 means the id does not occur in any table for this form, so the
            ' search is not attempted.
            If sSections(0) <> "" Then
                ' iLim2 is the end of the RIFF payload and iLim1 starts at the first child chunk,
                ' which sits after the 4-byte "RIFF" id, the 4-byte length and the 4-byte form
                ' type.
                iLim2 = iOffset_RIFF + BitConverter.ToInt32(data, iOffset_RIFF + 4)
                iLim1 = iOffset_RIFF + 8 + 4
                nSection = 0

                ' The loop stops on an invalid offset (NextSectionOffset returns -1) or when fewer
                ' than 8 bytes remain for a chunk header.
                While iLim1 < iLim2 AndAlso iLim1 > 0 AndAlso iLim1 <= data.Length - 8

                    sSection = GetStringFromBytes(data, iLim1, 4)

                    ' The comparison is case-sensitive, unlike the RIFF and form checks above.
                    If sSection.Equals(sSections(nSection)) Then

                        '   We are within the current section
                        If sSection = sLookFor Then

                            '   We have found the data
                            If nInstance = 1 Then

                                '   We have located the correct instance of a section, so STOP.
                                Exit While
                            Else

                                '   We have NOT yet located the correct instance of a given section.
                                '   Adjust the instance, and keep looking.
                                nInstance -= 1
                                ' Earlier instances are skipped as whole chunks, so with nInstance
                                ' = 3 the third same-level occurrence is returned.
                                iLim1 = NextSectionOffset(data, iLim1)

                            End If
                        Else

                            ' The descent stops once the next slot is empty or the chain would
                            ' exceed the eight available slots.
                            If sSections(nSection + 1) <> "" AndAlso nSection + 2 <= sSections.GetUpperBound(0) Then

                                '   We have located a section which contains the currently selected sub-nested section.  Enter it...
                                iLim1 += 4 + 4
                                ' Moves past this chunk's header and limits the search to its
                                ' payload. iLim2 becomes the last byte inside it, so chunks after
                                ' it at the outer level are no longer visited.
                                iLim2 = iLim1 + BitConverter.ToInt32(data, iLim1 - 4) - 1
                                nSection += 1

                            Else
                                '   We have NOT located the data we are looking for, and there are no more sub-nested sections.  STOP
                                iLim2 = 0
                                Exit While
                            End If
                        End If
                    Else
                        ' Siblings that are not on the path are skipped by their declared length.
                        iLim1 = NextSectionOffset(data, iLim1)
                    End If
                End While
                ' Running past the end of the current container, or hitting an invalid length, is
                ' reported as -1 rather than as a partial offset.
                If iLim1 >= iLim2 Or iLim1 < 0 Then
                    iLim1 = -1
                End If
            Else
                iLim1 = -1
            End If
        Else
            iLim1 = -1
        End If

        Return iLim1
    End Function

    ''' <summary>
    ''' Returns the offset of the chunk after the one at iOffset (header of 8 bytes plus its payload
    ''' length), or -1 if the length is negative or runs past the end of the buffer.
    ''' </summary>
    Private Function NextSectionOffset(ByRef data() As Byte, iOffset As Integer) As Integer
        Dim nLength As Integer = BitConverter.ToInt32(data, iOffset + 4)
        If nLength < 0 OrElse nLength > data.Length - iOffset - 8 Then Return -1
        Return iOffset + nLength + 8
    End Function

    ''' <summary>
    ''' Scans one nesting table. An entry ending with sLookfor (and, if sInSection is given,
    ''' starting with it) has priority over an entry ending with sNextSection. The matched child id
    ''' is written to sSection and the parent id is returned; with no match the slot stays untouched
    ''' and "" is returned, which ends the chain above it.
    ''' </summary>
    Private Function GetSection(ByRef aSections() As String, ByRef sSection As String, sNextSection As String, sLookfor As String, sInSection As String) As String
        Dim n As Integer
        Dim sFound As String

        sFound = ""
        For n = 0 To aSections.GetUpperBound(0)

            '   Note:  If the last 4 characters of these sections match our text then this is one of the sections we were looking for....
            If (aSections(n).EndsWith(sLookfor)) And (sInSection = "" Or aSections(n).StartsWith(sInSection)) Then

                '   We found the LOWEST RIFF content block
                sSection = sLookfor
                ' The first four characters are the parent chunk that the caller must look for at
                ' the next level up.
                sFound = aSections(n).Substring(0, 4)
                Exit For

            ElseIf sNextSection <> "" And aSections(n).EndsWith(sNextSection) Then

                '   We have found the next RIFF content block.
                sSection = sNextSection
                sFound = aSections(n).Substring(0, 4)
                Exit For

            End If
        Next

        Return sFound
    End Function

    ''' <summary>
    ''' Total chunk size including the 8-byte header. For example, a payload of 20 gives 28. Returns
    ''' 0 for a negative offset or a buffer too short for the id.
    ''' </summary>
    Friend Function SectionLength(ByRef data() As Byte, iOffset As Integer) As Integer
        If iOffset >= 0 And data.Length >= iOffset + 4 Then
            Return BitConverter.ToUInt32(data, iOffset + 4) + 8
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Payload size only, read from the 4-byte length after the id.
    ''' </summary>
    Friend Function SectionDataSize(ByRef data() As Byte, iOffset As Integer) As Integer
        If iOffset >= 0 And data.Length >= iOffset + 4 Then
            Return BitConverter.ToInt32(data, iOffset + 4)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Index of the chunk's last byte. A chunk at 100 with a 20-byte payload ends at 127.
    ''' </summary>
    Friend Function SectionEnd(ByRef data() As Byte, iOffset As Integer) As Integer
        If iOffset >= 0 And data.Length >= iOffset + 4 Then
            Return iOffset + SectionLength(data, iOffset) - 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Finds the named chunk anywhere in the source and appends it whole to data_Dest. An offset of
    ''' 0 is treated as not found, along with -1.
    ''' </summary>
    Friend Function CopySection(ByRef data_Source() As Byte, ByRef data_Dest() As Byte, sName As String, ByRef iOffset_Dest As Integer) As Boolean
        Dim iOffset_Source As Integer

        iOffset_Source = FindSectionInRIFF(data_Source, 0, sName)

        If iOffset_Source > 0 Then
            Return CopySection(data_Source, data_Dest, iOffset_Source, iOffset_Dest)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Copies a complete chunk, header included. The destination grows when it is too small, and
    ''' iOffset_Dest comes back advanced by the chunk's total length, so repeated calls append one
    ''' chunk after another.
    ''' </summary>
    Friend Function CopySection(ByRef data_Source() As Byte, ByRef data_Dest() As Byte, iOffset_Source As Integer, ByRef iOffset_Dest As Integer) As Boolean
        Dim iSectionLength As Integer

        If iOffset_Source <= data_Source.GetUpperBound(0) Then

            iSectionLength = SectionLength(data_Source, iOffset_Source)
            ' ReDim Preserve keeps the bytes already written, so earlier appended chunks survive.
            If data_Dest.GetUpperBound(0) < iOffset_Dest + iSectionLength - 1 Then
                ReDim Preserve data_Dest(iOffset_Dest + iSectionLength)
            End If
            CopyBytes(data_Source, data_Dest, iOffset_Source, iOffset_Dest, iSectionLength)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same as the name-based copy, but the search is limited to sSection. On failure, a copy that
    ''' has not started yet (iOffset_Dest = 0) leaves the destination as an empty array.
    ''' </summary>
    Friend Function CopySection(ByRef data_Source() As Byte, ByRef data_Dest() As Byte, sName As String, sSection As String, ByRef iOffset_Dest As Integer) As Boolean

        Dim iOffset_Source As Integer

        iOffset_Source = FindSectionInRIFF(data_Source, 0, sName, sSection)

        If iOffset_Source > 0 Then
            Return CopySection(data_Source, data_Dest, iOffset_Source, iOffset_Dest)
        Else
            If iOffset_Dest = 0 Then ReDim data_Dest(-1)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Maps the RIFF form type at offset 8 to "FS9" for MDL8/MDL9, "FSX" for MDLX, or "P3D" for any
    ''' form beginning with "PV". Anything else, or a buffer of 12 bytes or fewer, yields "".
    ''' </summary>
    Friend Function ModelVersion(ByRef data() As Byte) As String
        Dim sVer As String
        Dim sRet As String

        sVer = ""
        sRet = ""
        If data.GetUpperBound(0) > 11 Then
            sVer = GetStringFromBytes(data, 8, 4)
        End If

        If sVer.Equals("MDL8", StringComparison.OrdinalIgnoreCase) Or sVer.Equals("MDL9", StringComparison.OrdinalIgnoreCase) Then
            sRet = "FS9"
        ElseIf sVer.Equals("MDLX", StringComparison.OrdinalIgnoreCase) Then
            sRet = "FSX"
        ElseIf sVer.StartsWith("PV", StringComparison.OrdinalIgnoreCase) Then
            sRet = "P3D"
        Else
            sRet = ""
        End If

        Return sRet
    End Function

    Friend Function GetMdlFSVer(ByRef data() As Byte) As Integer
        Return GetMdlFSVer(data, 0)
    End Function

    ''' <summary>
    ''' Numeric form of ModelVersion for a RIFF at iOffset: 0 for MDL8/MDL9, 1 for MDLX, 4 for "PV"
    ''' forms, and -1 when the "RIFF" id (checked case-sensitively) or the form is not recognised.
    ''' </summary>
    Friend Function GetMdlFSVer(ByRef data() As Byte, iOffset As Integer) As Integer
        Dim sVer As String
        Dim nRet As Integer

        sVer = ""
        nRet = -1
        If GetStringFromBytes(data, iOffset, 4).Equals("RIFF") AndAlso data.GetUpperBound(0) > iOffset + 11 Then
            sVer = GetStringFromBytes(data, iOffset + 8, 4)
            If sVer.Equals("MDL8", StringComparison.OrdinalIgnoreCase) Or sVer.Equals("MDL9", StringComparison.OrdinalIgnoreCase) Then
                nRet = 0
            ElseIf sVer.Equals("MDLX", StringComparison.OrdinalIgnoreCase) Then
                nRet = 1
            ElseIf sVer.StartsWith("PV", StringComparison.OrdinalIgnoreCase) Then
                nRet = 4
            End If
        End If

        Return nRet
    End Function

    ''' <summary>
    ''' MDL8/MDL9 models keep the radius at a fixed file offset. Other forms read the first Int32 of
    ''' the RADI chunk's payload. Returns -1 when the buffer is not a RIFF of more than 40 bytes or
    ''' has no RADI chunk.
    ''' </summary>
    Friend Function GetMdlRadius(ByRef datadl() As Byte) As Integer
        Dim nRadius As Integer
        Dim nOffset_RADI As Integer
        Dim sVer As String

        nRadius = -1
        If datadl.Length > 40 AndAlso GetStringFromBytes(datadl, 0, 4).Equals("RIFF") Then

            sVer = GetStringFromBytes(datadl, 8, 4)

            If (sVer.Equals("MDL8", StringComparison.OrdinalIgnoreCase) Or sVer.Equals("MDL9", StringComparison.OrdinalIgnoreCase)) Then

                '   FS8, FS9
                nRadius = BitConverter.ToInt32(datadl, OFFSET_RADIUS_STATIC)
            Else

                '   FSX, P3D
                nOffset_RADI = FindSectionInRIFF(datadl, 0, "RADI")
                If nOffset_RADI > 0 Then
                    nRadius = BitConverter.ToInt32(datadl, nOffset_RADI + 8)
                End If

            End If

        End If

        Return nRadius

    End Function

    ''' <summary>
    ''' The MDLG payload's first 16 bytes become a Guid. An absent chunk returns "" rather than an
    ''' empty GUID.
    ''' </summary>
    Friend Function GetMdlGuid(ByRef datadl() As Byte) As String
        Dim nMDLG As Integer
        Dim sGuid As String = ""

        nMDLG = FindSectionInRIFF(datadl, 0, "MDLG")
        If nMDLG <> -1 Then sGuid = MakeGuidFromBytes(datadl, nMDLG + 8).ToString()

        Return sGuid
    End Function

    Friend Function GetMdlName(ByRef datadl() As Byte) As String
        Dim nMDLN As Integer
        Dim sSect As String
        Dim sName As String

        sName = ""

        '   Determine Model Name Location
        If GetMdlFSVer(datadl) = 0 Then
            ' Form 0 files (MDL8/MDL9) store the name in ISFT; all other forms use MDLN.
            sSect = "ISFT"
        Else
            sSect = "MDLN"
        End If

        '   Locate the name within the binary
        nMDLN = FindSectionInRIFF(datadl, 0, sSect)

        '   If we have a valid name, convert it from binary and return it.
        If nMDLN > 0 Then sName = GetStringFromBytes(datadl, nMDLN + 8, -1)

        Return sName
    End Function

    ''' <summary>
    ''' Appends texture names in file order to listtextures, without clearing it first. fFSVer uses
    ''' the GetMdlFSVer codes, and only 0 selects the 80-byte record layout.
    ''' </summary>
    Friend Sub GetMdlTextures(datadl() As Byte, fFSVer As Integer, ByRef listtextures As List(Of String))
        Dim nTEXT As Integer
        Dim nRec As Integer
        Dim nLimit As Integer

        '   Locate Text entries if any exist
        nTEXT = FindSectionInRIFF(datadl, 0, "TEXT")

        If nTEXT > 0 Then

            If fFSVer = 0 Then
                '   FS8/FS9 Textures
                nRec = nTEXT + 16
                ' nLimit is derived from the payload length, and each record is read if its start
                ' offset has not passed that limit.
                nLimit = nTEXT + BitConverter.ToInt32(datadl, nTEXT + 4) - 1

                While nRec <= nLimit
                    listtextures.Add(GetStringFromBytes(datadl, nRec + 16, 64).Trim)
                    nRec += TEXT_REC_SIZE_9
                End While
            Else
                '   FSX/P3D Textures
                nRec = nTEXT + 8
                nLimit = nTEXT + BitConverter.ToInt32(datadl, nTEXT + 4) - 1

                While nRec <= nLimit
                    ' Each slot ends at the first zero byte, and Trim removes padding spaces.
                    listtextures.Add(GetStringFromBytes(datadl, nRec, TEXT_NAME_SIZE).Trim)
                    nRec += TEXT_NAME_SIZE
                End While

            End If
        End If

    End Sub

#Region "BGL Functions"
    ''' <summary>
    ''' Reads a BGL into data and returns the byte count, or 0 if the file is shorter than 8 bytes
    ''' or lacks the expected header signature and 56-byte header size. An empty data array makes
    ''' ReadBinaryFile read the whole file; a preallocated array reads only that many leading bytes.
    ''' </summary>
    Friend Function ReadBGL(sPath As String, ByRef data() As Byte) As Integer
        Dim buffer As FileStream = Nothing

        ReadBGL = ReadDataFile(sPath, data, 0, data.Length, False)

        If ReadBGL > 0 Then
            ' The 56 compared here is the same value as BGLHEADER_SIZE.
            If (data.Count < 8) OrElse ((Not BitConverter.ToInt32(data, 0) = &H19920201) OrElse Not BitConverter.ToInt16(data, 4) = 56) Then ReadBGL = 0
        End If

    End Function

    ''' <summary>
    ''' Calls pProcessBGLData for each record of every subsection whose section id equals iID,
    ''' stepping through records using SUBSECTSIZE. Returns 1 or 0 according to the last record
    ''' processed (1 when no callback is given), -1 for an id missing from SUBSECTSIZE, and 0 if
    ''' nothing matched or the file could not be read.
    ''' </summary>
    Friend Function GetBglData(sPath As String, iID As Integer, pProcessBGLData As Process_GetBglData, ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object) As Integer
        Dim iLim1 As Integer
        Dim iLim2 As Integer
        Dim iSectionStart As Integer
        Dim iRec As Integer
        Dim iSubsect As Integer
        Dim iRecSubsect As Integer
        Dim data As Byte()
        Dim nRet As Integer
        Dim iRecSize As Integer

        Dim iPtr As Integer

        ReDim data(-1)
        nRet = ReadBGL(sPath, data)

        If nRet > 0 Then

            ' Last byte index of the section pointer table. With 3 pointers it is 56 + 60 - 1 =
            ' 115.
            iLim2 = BGLHEADER_SIZE + CInt(BitConverter.ToUInt32(data, BGLHEADER_QTY_SECTPTR)) * SECTPTR_SIZE - 1

            nRet = 0
            If data.Count > iLim2 Then
                For iRec = BGLHEADER_SIZE To iLim2 Step SECTPTR_SIZE

                    iSectionStart = BitConverter.ToInt32(data, iRec + SECTPTR_OFFSET_SUBSECTPTRS)

                    ' The For bounds are evaluated once, so reusing iSectionStart below as the
                    ' SUBSECTSIZE index does not disturb this loop. Sections with other ids still
                    ' have their subsection headers visited; they just do nothing.
                    For iSubsect = iSectionStart To iSectionStart + BitConverter.ToInt32(data, iRec + SECT_SIZE_SUBSECTPTR) - 1 Step SUBSECT_HDR_SIZE

                        If BitConverter.ToInt32(data, iRec + SECTPTR_ID) = iID Then

                            iPtr = BitConverter.ToInt32(data, iSubsect + SUBSECT_OFFSET_SECT)

                            '   We found the type of data we are looking for.
                            '   We need to find the subtable Number of entries and location within.
                            iLim1 = iPtr

                            ' The loop runs once per record count in the subsection header. iLim1
                            ' holds the current record offset and is advanced at the bottom of the
                            ' loop.
                            For iRecSubsect = 1 To BitConverter.ToInt32(data, iSubsect + SUBSECT_QTY_REC)

                                ' Stops if the stepping has gone negative (a bad variable size) or
                                ' too close to the end of the buffer.
                                If iLim1 < 0 OrElse iLim1 > data.Length - 4 Then Exit For

                                If pProcessBGLData IsNot Nothing Then

                                    '   We found a subtable which matches what we are looking for. Do something with it...
                                    If pProcessBGLData(data, iLim1, param1, param2, param3) Then
                                        nRet = 1
                                    Else
                                        nRet = 0
                                    End If
                                Else

                                    '   We found something without processing a record.
                                    nRet = 1

                                End If

                                ' Looks up the stride for iID. Id 24 advances a fixed 28 bytes,
                                ' while id 19 reads each record's own Int16 size at +2.
                                For iSectionStart = SUBSECTSIZE.GetUpperBound(0) To 0 Step -1
                                    If SUBSECTSIZE(iSectionStart, 0) = iID Then
                                        If SUBSECTSIZE(iSectionStart, 1) > 0 Then
                                            iLim1 += SUBSECTSIZE(iSectionStart, 1)
                                        Else
                                            iRecSize = BitConverter.ToInt16(data, iLim1 + 2)
                                            If iRecSize <= 0 Then iLim1 = -1 Else iLim1 += iRecSize
                                        End If
                                        Exit For
                                    End If
                                Next

                                ' A For loop with Step -1 that finishes without Exit For leaves
                                ' the index at -1, which is how an unknown id is detected.
                                If iSectionStart < 0 Then
                                    MsgBox("Unknown Subsection ID encountered.")
                                    nRet = -1
                                    Exit For
                                End If
                            Next

                            If nRet < 0 Then Exit For

                        End If

                    Next

                    If nRet < 0 Then Exit For
                Next
            End If
        End If

        ' Releases the whole-file buffer before returning, and DoEvents keeps the UI responsive
        ' between long scans.
        ReDim data(-1)

        Application.DoEvents()
        Return nRet

    End Function

    ''' <summary>
    ''' Returns 1 if the file's airport section has at least one record, 0 otherwise. No callback is
    ''' run.
    ''' </summary>
    Friend Function FileContainsAirportData(ByRef sPath As String) As Integer
        Return GetAirportData(sPath, "", Nothing, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns one ICAO code from the file. With several codes the sorted list is shown so the user
    ''' can pick one, and cancelling returns "". A file without airport data shows a message, and a
    ''' read failure returns "" silently.
    ''' </summary>
    Friend Function GetAirportICAOinFile(sPath_File As String) As String
        Dim sList As New List(Of String)
        Dim nSelect As New List(Of Integer)
        Dim sICAO As String = ""
        Dim nRes As Integer

        If sPath_File <> "" Then
            ' Passing "" makes GetAirportData stop after the first airport record. When a names
            ' section exists, the callback itself lists every airport code in it, which is how
            ' more than one code can come back.
            nRes = GetAirportData(sPath_File, "", AddressOf GetAirportData_ICAOs, sList, Nothing, Nothing)
            If nRes > 0 Then
                If sList.Count > 1 Then
                    sList.Sort()
                    FS_Airfield_Lights.MsgBox_List.Open(sList, "", "Please select desired airport (or none to cancel)", nSelect, False)
                    If nSelect.Count > 0 Then
                        sICAO = sList(nSelect(0))
                    Else
                        sICAO = ""
                    End If
                Else
                    sICAO = sList(0)
                End If
            ElseIf nRes = 0 Then
                MsgBox("This file does not contain any airport data.")
            End If
        End If

        Return sICAO

    End Function

    ''' <summary>
    ''' Decodes packed ICAO codes into the List(Of String) passed in param1. Each entry is 20 bytes
    ''' with the code as an Int32 at +8; the low 5 bits are dropped and the rest is read as base-38
    ''' digits. Returns True once at least one code has been added.
    ''' </summary>
    Private Function GetAirportData_ICAOs(ByRef data() As Byte, iRec As Integer, iNameData As Integer, ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object) As Boolean
        Dim iOffset As Integer
        Dim nAirports As Integer
        Dim i As Integer
        Dim iTemp As Integer
        Dim nCode As Integer
        Dim fRet As Boolean
        Dim sICAO As String
        Dim nVals(4) As Integer

        fRet = False
        sICAO = ""

        Try
            If iNameData < 0 Then
                ' Without a names section, the single code is read from the airport record itself.
                iOffset = iRec + AIRPORT_ICAO - 8
                nAirports = 1
            Else
                ' The names table's start is stored as a relative offset at +38 of the names data,
                ' and its entry count as an Int16 at +16.
                iOffset = iNameData + BitConverter.ToInt32(data, iNameData + 38)
                nAirports = BitConverter.ToInt16(data, iNameData + 16)
            End If
            iTemp = iOffset + nAirports * 20 - 1
            For iOffset = iOffset To iTemp Step 20

                nCode = BitConverter.ToInt32(data, iOffset + 8)
                nCode >>= 5

                ' Peels base-38 digits from least significant upward, at most four. On an early
                ' exit, i is the index of the most significant digit. For 848: 848 mod 38 = 12,
                ' then 22, so i = 1.
                For i = 0 To 3
                    nVals(i) = nCode Mod ICAOCODE_MULT
                    nCode = (nCode - nVals(i)) \ ICAOCODE_MULT
                    If nCode = 0 Then Exit For
                Next

                sICAO = ""
                ' Emits digits from most significant down, skipping zero padding. Values 2 to 11
                ' become '0' to '9' and 12 to 37 become 'A' to 'Z', so 848 decodes to "KA". Slot 4
                ' is never assigned and stays 0, so the i = 4 left by a full loop adds nothing.
                While i >= 0
                    If nVals(i) > 0 Then
                        If nVals(i) < 12 Then
                            sICAO &= Chr(48 + nVals(i) - 2)
                        Else
                            sICAO &= Chr(65 + nVals(i) - 12)
                        End If
                    End If
                    i -= 1
                End While

                CType(param1, List(Of String)).Add(sICAO)

                fRet = True
            Next

        Catch ex As Exception
            MsgBox("Invalid file data.  (Name data extends past end of file.)")

        End Try

        Return fRet
    End Function

    ''' <summary>
    ''' Finds airport records and passes each to pProcessAirportData. sICAO "" handles only the
    ''' first record, "*" handles all of them, and a specific code stops at its first match. Returns
    ''' 1 or 0 according to the last callback (1 with no callback), and 0 when the file is
    ''' unreadable or has no airport section.
    ''' </summary>
    Friend Function GetAirportData(sPath As String, sICAO As String, pProcessAirportData As Process_GetAirportData, ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object) As Integer
        Dim iLim1 As Integer
        Dim iRec As Integer
        Dim iLim2 As Integer
        Dim iTablePtr As Integer
        Dim iRecSubsect As Integer
        Dim iPtr As Integer
        Dim nRet As Integer
        Dim nIcao As Integer
        Dim data(-1) As Byte

        Dim i As Integer
        Dim iLen As Integer
        Dim iRecSize As Integer
        Dim s As String

        Dim iNameType As Integer = -1

        Try
            ' Reads only the first 1001 bytes at first, so files without an airport section
            ' pointer can be rejected without loading them whole.
            ReDim data(1000)

            '   Read in first portion of the file
            nRet = ReadBGL(sPath, data)

            ' More than 24 bytes guarantees the section pointer count at offset 20 can be read.
            If nRet > 24 Then

                '   Determine where the end of the section pointers is.  Increase Buffer Size if needed...
                iLen = BGLHEADER_SIZE + CInt(BitConverter.ToUInt32(data, BGLHEADER_QTY_SECTPTR)) * SECTPTR_SIZE

                If data.Length < iLen Then
                    ' If the section pointer table extends past the first read, a larger prefix is
                    ' read; a short read means the table is incomplete.
                    ReDim data(iLen - 1)

                    If ReadBGL(sPath, data) < iLen Then nRet = 0
                End If

                If nRet > 0 Then

                    '   Find the airport section pointer
                    For iLim1 = BGLHEADER_SIZE To iLen - 1 Step SECTPTR_SIZE
                        ' Only the low byte of each pointer's id is compared here. The full Int32
                        ' comparison happens further down.
                        If data(iLim1) = SECTPTR_ID_AIRPORT Then
                            Exit For
                        End If
                    Next

                    '   If we found an airport section, proceed...
                    If iLim1 < iLen Then
                        '   Read in the whole file
                        ReDim data(-1)
                        ' data was emptied first, so this read loads the complete file.
                        If ReadBGL(sPath, data) > 0 Then

                            '   Encode the ICAO code
                            nIcao = 0
                            ' Packs the code the same way GetAirportData_ICAOs unpacks it: letters
                            ' map to their character code minus 53 ('A' = 12) and other characters
                            ' to their code minus 46 ('0' = 2), in base 38. "KA" gives 22 * 38 +
                            ' 12 = 848.
                            If sICAO <> "" Then
                                s = sICAO.ToUpper
                                Do While s.Length > 0
                                    i = Asc(s(0))
                                    If i > 0 Then
                                        If Not i < 65 Then i -= 53 Else i -= 46
                                        nIcao = nIcao * ICAOCODE_MULT + i
                                        s = s.Substring(1)
                                    End If
                                Loop
                            End If

                            iLim2 = BGLHEADER_SIZE + CInt(BitConverter.ToUInt32(data, BGLHEADER_QTY_SECTPTR)) * SECTPTR_SIZE - 1

                            nRet = 0

                            '   Make sure we have enough data...
                            If data.Count > iLim2 Then

                                ' iNameType is the data offset of the names section's first
                                ' subsection, or -1. It is passed to the callback as iNameData.
                                iNameType = -1

                                '   Locate the names section
                                For iRec = BGLHEADER_SIZE To iLim2 Step SECTPTR_SIZE
                                    If BitConverter.ToInt32(data, iRec + SECTPTR_ID) = SECTPTR_ID_NAMES Then

                                        iTablePtr = BitConverter.ToInt32(data, iRec + SECTPTR_OFFSET_SUBSECTPTRS)
                                        iNameType = BitConverter.ToInt32(data, iTablePtr + SUBSECT_OFFSET_SECT)
                                        Exit For

                                    End If
                                Next

                                For iRec = BGLHEADER_SIZE To iLim2 Step SECTPTR_SIZE

                                    '   Locate the subsection pointers.
                                    iLim1 = BitConverter.ToInt32(data, iRec + SECTPTR_OFFSET_SUBSECTPTRS)

                                    ' Only subsections of the airport section do any work; the id
                                    ' is checked inside the loop, so other sections just run
                                    ' through their headers.
                                    For iTablePtr = iLim1 To iLim1 + BitConverter.ToInt32(data, iRec + SECT_SIZE_SUBSECTPTR) - 1 Step SUBSECT_HDR_SIZE

                                        If BitConverter.ToInt32(data, iRec + SECTPTR_ID) = SECTPTR_ID_AIRPORT Then

                                            '   Retrieve the location of the airport records
                                            iPtr = BitConverter.ToInt32(data, iTablePtr + SUBSECT_OFFSET_SECT)

                                            For iRecSubsect = 1 To CInt(BitConverter.ToUInt32(data, iTablePtr + SUBSECT_QTY_REC))

                                                If iPtr < 0 OrElse iPtr > data.Length - (AIRPORT_ICAO + 4) Then Exit For

                                                ' The stored code is compared after dropping its low
                                                ' 5 bits. After a match, a specific code is cleared
                                                ' so that both it and "" leave the record loop after
                                                ' one hit, while "*" keeps going.
                                                If sICAO = "" Or sICAO = "*" Or nIcao = CInt(BitConverter.ToUInt32(data, iPtr + AIRPORT_ICAO) \ 32) Then

                                                    If pProcessAirportData IsNot Nothing Then

                                                        '   We found a record which matches what we are looking for. Do something with it...
                                                        If pProcessAirportData(data, iPtr, iNameType, param1, param2, param3) Then
                                                            nRet = 1
                                                        Else
                                                            nRet = 0
                                                        End If
                                                    Else

                                                        '   We found something without processing a record.
                                                        nRet = 1

                                                    End If

                                                    '   ONLY Get One AP at this point
                                                    If sICAO <> "" And sICAO <> "*" Then sICAO = ""

                                                    '   Stop searching for AP
                                                    If sICAO = "" Then Exit For
                                                End If

                                                '   Go on to the next airport record.
                                                iRecSize = CInt(BitConverter.ToUInt32(data, iPtr + 2))
                                                ' A zero, negative or oversized length stops the
                                                ' walk so it cannot loop in place or run past the
                                                ' buffer.
                                                If iRecSize <= 0 OrElse iRecSize > data.Length - iPtr Then Exit For
                                                iPtr += iRecSize

                                            Next

                                        End If

                                        ' Once a single-airport search is finished, these two
                                        ' checks leave the subsection loop and then the section
                                        ' loop. "*" searches continue through every airport
                                        ' subsection.
                                        If sICAO = "" AndAlso BitConverter.ToInt32(data, iRec + SECTPTR_ID) = SECTPTR_ID_AIRPORT Then Exit For

                                    Next

                                    If sICAO = "" AndAlso BitConverter.ToInt32(data, iRec + SECTPTR_ID) = SECTPTR_ID_AIRPORT Then Exit For

                                Next
                            End If
                        Else
                            nRet = 0
                        End If
                    Else
                        nRet = 0
                    End If
                End If
            Else
                nRet = 0
            End If

        Catch oExp As OverflowException
            ' CInt on a stored UInt32 above Integer.MaxValue raises OverflowException, which is
            ' reported here as a non-standard file. Other exception types are not caught.
            MsgBox("Airport """ & sICAO & """ included in the file """ & sPath & """ appears to be in a non-standard format")

        End Try

        ReDim data(-1)

        Application.DoEvents()
        Return nRet
    End Function

#End Region

#Region "Read, Write, Backup Files"

    ''' <summary>
    ''' Runs the bundled compiler from the application folder's "FS9 Compilers" subfolder on the
    ''' given source file and returns True when sMsg is left empty. sMsg gets the compiler output or
    ''' the exception text.
    ''' </summary>
    Friend Function CompileASM(sPath_asm As String, ByRef sMsg As String) As Boolean
        Dim data_Temp As String
        Dim oProcess As Process
        sMsg = ""
        data_Temp = ""
        oProcess = Nothing

        oProcess = New Process
        Try
            oProcess.StartInfo.FileName = Application.StartupPath & "\FS9 Compilers\BGLC_9.exe"
            oProcess.StartInfo.Arguments = "/MDL " & Chr(34) & sPath_asm & Chr(34)
            oProcess.StartInfo.UseShellExecute = False
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            oProcess.StartInfo.RedirectStandardOutput = True
            oProcess.Start()
            ' Standard output is read to the end before WaitForExit, so the child process cannot
            ' stall on a full output pipe while this process waits.
            data_Temp = oProcess.StandardOutput.ReadToEnd
            oProcess.WaitForExit()
            ' Success is judged from the text only: any "error" makes the whole output the
            ' message.
            If data_Temp.IndexOf("error", StringComparison.OrdinalIgnoreCase) >= 0 Then
                sMsg = data_Temp
            End If
        Catch ex As Exception
            sMsg = "Unable to compile " & sPath_asm & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf
        Finally
            oProcess.Dispose()
        End Try
        Return (sMsg = "")

    End Function

    ''' <summary>
    ''' Reads the whole file (a non-positive count means the entire length). The buffer grows if
    ''' needed but is not shrunk, so it may be longer than the file.
    ''' </summary>
    Friend Function GetMdlFile(sPath As String, ByRef buffer() As Byte, bMsg As Boolean) As Integer
        Return ReadBinaryFile(sPath, buffer, 0, -1, bMsg)
    End Function

    Friend Function SaveMdlFile(sPath As String, ByRef buffer() As Byte, bBackup As Boolean) As Boolean
        Dim nLength As Integer

        ' Writes only the RIFF total (payload length at +4 plus the 8-byte header), so any
        ' over-allocated tail left by CopyBytes or GetMdlFile is not saved.
        nLength = BitConverter.ToInt32(buffer, 4) + 8

        Return WriteBinaryFile(sPath, buffer, 0, nLength, bBackup)

    End Function

    Friend Function ReadDataFile(sPath As String, ByRef buffer() As Byte, nOffset As Long, nBytesToRead As Integer, bMsg As Boolean) As Integer
        Return ReadBinaryFile(sPath, buffer, nOffset, nBytesToRead, bMsg)
    End Function

    ''' <summary>
    ''' Reads nBytesToRead bytes from file position nOffset into buffer starting at index 0,
    ''' enlarging buffer when it is too small. A non-positive count means the whole file, provided
    ''' its length fits in an Integer.
    ''' </summary>
    Private Function ReadBinaryFile(sPath As String, ByRef buffer() As Byte, nOffset As Long, nBytesToRead As Integer, bMsg As Boolean) As Integer
        Dim oFile As FileStream = Nothing
        Dim iResult As Integer

        iResult = -1
        Try
            If sPath <> "" Then
                If System.IO.File.Exists(sPath) Then
                    oFile = File.OpenRead(sPath)

                    If nBytesToRead <= 0 And oFile.Length < Integer.MaxValue Then nBytesToRead = oFile.Length
                    If buffer.GetUpperBound(0) < nBytesToRead - 1 Then ReDim buffer(nBytesToRead - 1)
                    ' If the seek does not land on nOffset, nothing is read and the result stays
                    ' -1.
                    If nOffset = 0 OrElse oFile.Seek(nOffset, SeekOrigin.Begin) = nOffset Then
                        ' Returns the number of bytes actually read. The result is 0 for a
                        ' missing path or file and -1 for an exception.
                        iResult = oFile.Read(buffer, 0, nBytesToRead)
                    End If
                ElseIf bMsg Then
                    MsgBox("File """ & sPath & """ does not exist.")
                    iResult = 0
                Else
                    iResult = 0
                End If
            Else
                iResult = 0
            End If

        Catch ex As System.Exception
            MsgBox("Unable to access """ & sPath & """." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            iResult = -1
        Finally
            If oFile IsNot Nothing Then
                oFile.Close()
            End If
        End Try

        Return iResult

    End Function

    Friend Function WriteDataFile(sPath As String, ByRef buffer() As Byte, nOffset As Long, nBytesToWrite As Integer, bBackup As Boolean) As Boolean
        Return WriteBinaryFile(sPath, buffer, nOffset, nBytesToWrite, bBackup)
    End Function

    ''' <summary>
    ''' Writes nBytesToWrite bytes taken from buffer index nOffset to file position nOffset, so the
    ''' buffer and the file share the same offset. If a backup is requested and BackupFile returns a
    ''' negative value, nothing is written and False is returned.
    ''' </summary>
    Private Function WriteBinaryFile(sPath As String, buffer() As Byte, nOffset As Long, nBytesToWrite As Integer, ByRef bBackup As Boolean) As Boolean
        Dim oFile As FileStream
        Dim fRet As Boolean

        oFile = Nothing
        fRet = False

        If sPath <> "" And (Not bBackup OrElse BackupFile(sPath) >= 0) Then
            Try
                Dim dir As String = GetFolder(sPath)
                ' Creates a missing target folder first, so writing to a new path does not fail on
                ' the folder.
                If Not My.Computer.FileSystem.DirectoryExists(dir) Then My.Computer.FileSystem.CreateDirectory(dir)

                oFile = File.OpenWrite(sPath)

                If oFile IsNot Nothing AndAlso (nOffset = 0 OrElse oFile.Seek(nOffset, SeekOrigin.Begin) = nOffset) Then
                    oFile.Write(buffer, CInt(nOffset), nBytesToWrite)
                    ' Success means the stream position moved past nOffset, which covers a write
                    ' of at least one byte.
                    fRet = oFile.Position > nOffset
                End If

            Catch ex As Exception
                Call ExMessage("Unable to write", sPath, ex.Message, True)
            Finally
                If oFile IsNot Nothing Then
                    oFile.Close()
                End If
            End Try
        End If

        Return fRet

    End Function

#End Region

#Region "Convert Between Data Types"

    ''' <summary>
    ''' Parses hexadecimal text without a prefix, so "FF" gives 255. An empty string gives 0;
    ''' unparseable text shows a message and gives -1.
    ''' </summary>
    Friend Function HexStrToInt(sOffset As String) As Integer
        Dim nRes As Integer

        Try
            If sOffset = "" Then
                nRes = 0
            Else
                nRes = Integer.Parse(sOffset, Globalization.NumberStyles.HexNumber)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            nRes = -1
        End Try

        Return nRes

    End Function

    ''' <summary>
    ''' Uses Encoding.Default, so the bytes follow the platform's default encoding rather than
    ''' strict 7-bit ASCII.
    ''' </summary>
    Friend Function GetBytesFromString_ASCII(ByRef sString As String) As Byte()
        Dim aRes As Byte()
        Dim ascii As System.Text.Encoding
        ascii = System.Text.Encoding.Default
        aRes = ascii.GetBytes(sString)
        Return aRes
    End Function

    ''' <summary>
    ''' Reads at most nChr bytes starting at iChr and stops at the first zero byte or the end of the
    ''' array. A negative nChr never counts down to 0, so the read ends only at a zero byte or the
    ''' end of the array.
    ''' </summary>
    Friend Function GetStringFromBytes(ByRef aByte() As Byte, iChr As Integer, nChr As Integer) As String
        Dim sRes As String

        sRes = ""
        Do Until (iChr > UBound(aByte)) OrElse aByte(iChr) = 0 Or nChr = 0
            sRes &= Chr(aByte(iChr))
            nChr -= 1
            iChr += 1
        Loop

        Return sRes

    End Function

    ''' <summary>
    ''' With bPairs, bytes come out in order as "01 02 " (with a trailing space). Without it, each
    ''' byte is prepended, so bytes 01 02 give "0201", the little-endian value read as one hex
    ''' number.
    ''' </summary>
    Friend Function GetHexStringFromBytes(ByRef aByte() As Byte, iChr As Integer, nChr As Integer, bUpper As Boolean, bPairs As Boolean) As String
        Dim sRes As String
        Dim sFormat As String
        Dim iMax As Integer

        sRes = ""
        iMax = UBound(aByte)
        If bUpper Then
            sFormat = "X2"
        Else
            sFormat = "x2"
        End If

        Do Until (iChr > iMax) OrElse (nChr <= 0)
            If bPairs Then
                sRes &= (aByte(iChr).ToString(sFormat) & " ")
            Else
                sRes = aByte(iChr).ToString(sFormat) & sRes
            End If
            nChr -= 1
            iChr += 1
        Loop

        Return sRes

    End Function

    ''' <summary>
    ''' Turns nInts consecutive Singles into scaled integers. CInt rounds the product, so 1.5 with
    ''' nMul 100 gives 150. Each value is padded to the digit width of nMul, bMinus adds a leading
    ''' space to non-negative values so they line up with negative ones, and the final separator is
    ''' removed.
    ''' </summary>
    Friend Function GetIntsFromSinglesFromBytes(ByRef aByte() As Byte, iStart As Integer, nInts As Integer, nMul As Integer, bMinus As Boolean) As String
        Dim sTmp As String
        Dim sRes As String
        Dim iMax As Integer

        iMax = UBound(aByte)
        sRes = ""
        Do Until (iStart > iMax) OrElse (nInts <= 0)
            sTmp = CInt(BitConverter.ToSingle(aByte, iStart) * nMul).ToString
            If bMinus And Not sTmp.StartsWith("-") Then sTmp = " " & sTmp
            sRes &= sTmp.PadLeft(nMul.ToString.Length) & " "
            nInts -= 1
            iStart += 4
        Loop
        Return sRes.Substring(0, sRes.Length - 1)
    End Function

    Friend Function GetSinglesFromBytes(ByRef aByte() As Byte, iStart As Integer, nSingles As Integer, sFormat As String, sSep As String, bMinus As Boolean) As String
        Dim sTmp As String
        Dim sRes As String
        Dim iMax As Integer

        iMax = UBound(aByte)
        sRes = ""
        Do Until (iStart > iMax) OrElse (nSingles <= 0)
            sTmp = BitConverter.ToSingle(aByte, iStart).ToString(sFormat)
            If bMinus And Not sTmp.StartsWith("-") Then sTmp = " " & sTmp
            ' The pad width is the format string's length without '#' characters: "0.00" pads to
            ' 4.
            sRes &= sTmp.PadLeft(sFormat.Replace("#", "").Length) & sSep
            nSingles -= 1
            iStart += 4
        Loop

        Return sRes.Substring(0, sRes.Length - sSep.Length)

    End Function

#End Region

#Region "Copy, Convert, Compare Bytes, GUIDS"

    ''' <summary>
    ''' Copies from the start of bSource. The 0 is passed to a ByRef parameter as a temporary, so no
    ''' caller variable changes.
    ''' </summary>
    Friend Sub CopyBytes(bSource() As Byte, ByRef bDest() As Byte, ByRef iOffset_Dest As Integer, nBytes As Integer)
        CopyBytes(bSource, bDest, 0, iOffset_Dest, nBytes)
    End Sub

    ''' <summary>
    ''' Copies nBytes (all of bSource if negative) and zero-fills whatever the source cannot supply.
    ''' Both offsets are ByRef: on return iOffset_Dest is exactly nBytes past where it started,
    ''' which lets callers append one block after another. Exceptions are swallowed.
    ''' </summary>
    Friend Sub CopyBytes(bSource() As Byte, ByRef bDest() As Byte, ByRef iOffset_Source As Integer, ByRef iOffset_Dest As Integer, nBytes As Integer)
        Dim nFrom As Integer
        Try
            If nBytes < 0 Then nBytes = bSource.Length
            ' Growth adds extra room of half the current size, or nBytes if that is larger, to
            ' reduce reallocations. An empty array copied into at 0 with 16 bytes becomes 33 bytes
            ' long, so callers that need an exact size must trim it afterwards.
            If UBound(bDest) < iOffset_Dest + nBytes - 1 Then ReDim Preserve bDest(iOffset_Dest + nBytes + Math.Max(UBound(bDest) \ 2, nBytes))
            nFrom = iOffset_Dest
            For iOffset_Source = iOffset_Source To Math.Min(iOffset_Source + nBytes, bSource.Length) - 1
                bDest(iOffset_Dest) = bSource(iOffset_Source)
                iOffset_Dest += 1
            Next
            ' If the source ran short, this loop fills the rest with zeros. If not, it does not
            ' run, and iOffset_Dest keeps the advanced value from the copy loop.
            For iOffset_Dest = iOffset_Dest To nFrom + nBytes - 1
                bDest(iOffset_Dest) = 0
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new nBytes-long array copied from iOffset (the whole source if nBytes is negative)
    ''' and advances the caller's iOffset by the number of bytes actually copied.
    ''' </summary>
    Friend Function GetBytes(bSource() As Byte, ByRef iOffset As Integer, nBytes As Integer) As Byte()
        Dim bRes As Byte()
        Dim i As Integer

        If nBytes < 0 Then nBytes = bSource.Length
        ReDim bRes(nBytes - 1)

        For i = 0 To Math.Min(nBytes, bSource.Length - iOffset) - 1
            bRes(i) = bSource(iOffset)
            iOffset += 1
        Next
        For i = i To nBytes - i - 1
            bRes(i) = 0
        Next

        Return bRes

    End Function

    ''' <summary>
    ''' Accepts a standard GUID string, with or without braces, or the 32-hex-digit dashless form,
    ''' which is converted first. An empty string gives the default Guid; malformed input gives
    ''' Guid.Empty.
    ''' </summary>
    Friend Function MakeGuidFromString(sGuid As String) As Guid
        Dim oRes As Guid

        Try
            If sGuid = "" Then
                oRes = Nothing
            Else
                If sGuid.IndexOf("-") < 0 Then
                    '   FS9 format
                    sGuid = GuidFromFS9Format(sGuid)
                    If sGuid = "" Then
                        oRes = Guid.Empty
                        Return oRes
                    End If
                End If
                oRes = New Guid(sGuid)
            End If

        Catch ex As Exception
            oRes = Guid.Empty

        End Try

        Return oRes

    End Function

    ''' <summary>
    ''' Builds a Guid from the 16 bytes at iOffset, using the byte-array Guid constructor's layout.
    ''' Bytes missing at the end of data are zero-filled by CopyBytes.
    ''' </summary>
    Friend Function MakeGuidFromBytes(ByRef data() As Byte, iOffset As Integer) As Guid
        Dim oRed As Guid
        Dim gdata(-1) As Byte

        CopyBytes(data, gdata, iOffset, 0, 16)

        Try
            ' CopyBytes over-allocates, and the byte-array Guid constructor needs exactly 16
            ' bytes, so the array is trimmed back.
            ReDim Preserve gdata(15)
            oRed = New Guid(gdata)
        Catch ex As Exception
            oRed = Guid.Empty
        End Try

        Return oRed

    End Function

    ''' <summary>
    ''' Converts a standard GUID string (braces optional) to a 32-hex-digit form. The first group
    ''' stays as it is, the second and third groups swap places, and the bytes of the fourth group
    ''' plus the first two bytes of the fifth group are reversed, followed by the last four bytes
    ''' reversed. "00112233-4455-6677-8899-AABBCCDDEEFF" becomes "0011223366774455BBAA9988FFEEDDCC".
    ''' Malformed input returns "".
    ''' </summary>
    Friend Function GuidToFS9Format(sGuid As String) As String
        Dim i As Integer

        If sGuid.StartsWith("{") Then sGuid = sGuid.Substring(1, sGuid.Length - 2)

        If sGuid.Length = 36 Then
            For i = sGuid.Length - 1 To 0 Step -1
                If sGuid(i) = "-" Then
                    If Not (i = 8 Or i = 13 Or i = 18 Or i = 23) Then
                        Return ""
                    End If
                ElseIf "1234567890ABCDEFabcdef".IndexOf(sGuid(i)) < 0 Then
                    Return ""
                End If
            Next
            Return sGuid.Substring(0, 8) &
                   sGuid.Substring(14, 4) &
                   sGuid.Substring(9, 4) &
                   sGuid.Substring(26, 2) &
                   sGuid.Substring(24, 2) &
                   sGuid.Substring(21, 2) &
                   sGuid.Substring(19, 2) &
                   sGuid.Substring(34, 2) &
                   sGuid.Substring(32, 2) &
                   sGuid.Substring(30, 2) &
                   sGuid.Substring(28, 2)

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Exact inverse of GuidToFS9Format: "0011223366774455BBAA9988FFEEDDCC" returns to
    ''' "00112233-4455-6677-8899-AABBCCDDEEFF". Anything other than 32 hexadecimal characters
    ''' returns "".
    ''' </summary>
    Friend Function GuidFromFS9Format(sGuid As String) As String
        Dim i As Integer

        '   Note - This changes an FS9 GUID (without {} and dash separators) to the standard GUID format.
        If sGuid.Length = 32 Then
            For i = 0 To sGuid.Length - 1
                If "1234567890ABCDEFabcdef".IndexOf(sGuid(i)) < 0 Then
                    Return ""
                End If
            Next
            Return sGuid.Substring(0, 8) & "-" &
                   sGuid.Substring(12, 4) & "-" &
                   sGuid.Substring(8, 4) & "-" &
                   sGuid.Substring(22, 2) &
                   sGuid.Substring(20, 2) & "-" &
                   sGuid.Substring(18, 2) &
                   sGuid.Substring(16, 2) &
                   sGuid.Substring(30, 2) &
                   sGuid.Substring(28, 2) &
                   sGuid.Substring(26, 2) &
                   sGuid.Substring(24, 2)

        Else
            Return ""
        End If

    End Function

#End Region

End Module
End Namespace
