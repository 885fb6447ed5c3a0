' Builds the tagged binary sections (a 4-character tag, an Int32 length, then data) of light
' models, using the module-level byte arrays as the working buffers. Each section builder branches
' on mr.fFSVer_Mdl: 0 selects the FS9 tags and base-model path, 1 the FSX path, and any other
' value the P3D path. GetOffsets_XY fills mr.listOffsets with one X/Y/Z offset per light, and
' MakeBBOX reads that list when asked to consolidate, so the offsets must be built first. MakeATTO
' either looks up a guid in the sorted listModelRef (through MakeBahrName) or calls MakeEffect,
' which writes a .fx file once per name, tracked in listEffects_Processed.
Namespace SYRARIX
Module MakeModels
    '2.5 = cube width
    '0.5 = post width
    '0.7 MDLs
    '1.0 = effect
    Friend Const SPACING_POST As Single = 2.5
    ''' <summary>
    ''' Extra X padding that MakeBBOX puts on each side of the box for lights with TypeNdx 4, in
    ''' place of the default 1.0.
    ''' </summary>
    Friend Const BAR_EXTENSION As Single = 0.15

    Friend Const INTENSITY_SIZE_ADJUST As Single = 0.25
    Friend Const K_SIZE_BAHR As Single = 2
    Friend Const K_RANGE_BAHR As Single = 1.75
    ''' <summary>
    ''' MakeEffect multiplies light.Size_Effect by this for non-mipped effects, and Size_Mipped by
    ''' K_SIZE_MIPPED for mipped ones.
    ''' </summary>
    Friend Const K_SIZE_EFFECT As Single = 3
    Friend Const K_SIZE_MIPPED As Single = 25
    ''' <summary>
    ''' MakeATTO looks models up here with BinarySearch and Compare_ModelRef, so the list must stay
    ''' sorted by that comparer or lookups can miss.
    ''' </summary>
    Friend listModelRef As List(Of ModelRef)

    ''' <summary>
    ''' Palette coordinates for the colour texture. AdjustUV moves a vertex by the difference
    ''' between the target colour's offset and the white offset, so geometry drawn on the white row
    ''' lands on the chosen colour's row. For example, red shifts v by 0.4 - 0.8 = -0.4, so v = 0.85
    ''' becomes 0.45.
    ''' </summary>
    Private Const OFFSET_COLOR_BASE_U_FRONT As Single = 0.8
    Private Const OFFSET_COLOR_BASE_U_BACK As Single = 0.6
    Private Const OFFSET_COLOR_BASE_V As Single = 0.8
    Private Const OFFSET_COLOR_WHITE As Single = 0.8
    Private Const OFFSET_COLOR_BLUE As Single = 0.6
    Private Const OFFSET_COLOR_RED As Single = 0.4
    Private Const OFFSET_COLOR_AMBER As Single = 0.2
    Private Const OFFSET_COLOR_GREEN As Single = 0
    ''' <summary>
    ''' Dark colours move u rather than v: AdjustUV adds 0.6 - 0.8 = -0.2 to u.
    ''' </summary>
    Private Const OFFSET_DARK_U As Single = 0.6
    Private Const OFFSET_DARK_V As Single = 0.8

    ''' <summary>
    ''' Each array holds one section of the model being built, named after its tag. They start empty
    ''' and are filled and rewritten by the builders, often passed ByRef.
    ''' </summary>
    Friend byBBOX() As Byte = {}
    Friend byRADI() As Byte = {}
    Friend byCRAS() As Byte = {}
    Friend byTEXT() As Byte = {}
    Friend byMATE() As Byte = {}
    Friend byVERT() As Byte = {}
    Friend byBGL() As Byte = {}
    Friend byVISL() As Byte = {}
    Friend byTRAN() As Byte = {}
    Friend bySCEN() As Byte = {} : Friend byINDE() As Byte = {} : Friend byVERB() As Byte = {}
    Friend byLODT() As Byte = {} : Friend byAMAP() As Byte = {}
    Friend byANIB() As Byte = {} : Friend byANIP() As Byte = {} : Friend byANIC() As Byte = {}
    Friend byREFL() As Byte = {}
    Friend byATTA() As Byte = {} : Friend byATTO() As Byte = {}
    Friend bySGAL() As Byte = {} : Friend bySGVL() As Byte = {}
    Friend bySGJC() As Byte = {} : Friend bySGBR() As Byte = {}
    Friend bySHAD() As Byte = {} : Friend bySHAM() As Byte = {}
    Friend byMDLH() As Byte = {}
    Friend byMDLG() As Byte = {}
    Friend bySMAP() As Byte = {}
    Friend byPARA() As Byte = {} : Friend byPLAL() As Byte = {}

    ''' <summary>
    ''' Effect file names that MakeEffect has already handled. A name is added after the first
    ''' attempt, whether or not the template could be read, so each name is tried once while the
    ''' module lives.
    ''' </summary>
    Friend listEffects_Processed As New List(Of String)
    Friend sPath_lib_Lights As String

    ''' <summary>
    ''' Reads the X, Y, Z offset of TRAN entry nTRAN. Entries are 64 bytes (16 singles) after the
    ''' 8-byte section header, and the offset comes from the singles at bytes 48, 52 and 56 of the
    ''' entry. For example, nTRAN = 2 gives base 8 + 128 = 136, so X is read at 184. A negative
    ''' nTRAN leaves all three outputs as the caller passed them.
    ''' </summary>
    Friend Sub GetOffsets_XYZ(ByRef byTRAN() As Byte, ByVal nTRAN As Int32, ByRef offset_X As Single, ByRef offset_Y As Single, ByRef offset_Z As Single)

        If nTRAN >= 0 Then
            Dim nFloat As Int32 = 8 + (nTRAN * 64)
            offset_X = BitConverter.ToSingle(byTRAN, nFloat + 48)
            offset_Y = BitConverter.ToSingle(byTRAN, nFloat + 52)
            offset_Z = BitConverter.ToSingle(byTRAN, nFloat + 56)
        End If

    End Sub
    ''' <summary>
    ''' Produces the shadow section in bySHAD, tagged SHAD for FS9 and SHAM otherwise. It writes an
    ''' empty section when shadows are off, copies the body of a "&lt;BaseModel&gt;_Shad.mdl" model
    ''' when one exists, and otherwise patches an existing FS9 shadow's texture records in place.
    ''' </summary>
    Friend Sub MakeSHAD(ByRef mr As ModelRef, ByRef bySHAD() As Byte, ByVal bShadow As Boolean)

        Dim yMDL() As Byte = {}
        Dim iSection As Int32
        Dim iSectionEnd As Int32
        Dim sTypeFS9 As String
        Dim sTypeFS9_Shadows As String
        Dim sPath As String

        If mr.fFSVer_Mdl = 0 Then
            sTypeFS9 = "EXTE"
            sTypeFS9_Shadows = "SHAD"
            sPath = sPath_BaseModels_FS9
        Else
            sTypeFS9 = "MDLD"
            sTypeFS9_Shadows = "SHAM"
            If mr.fFSVer_Mdl = 1 Then
                sPath = sPath_BaseModels_FSX
            Else
                sPath = sPath_BaseModels_P3D
            End If
        End If

        ' Shadows are suppressed when the caller passes False, when the model's killShadows is
        ' set, or when the placement carries the Wires flag. In each of these cases only a header
        ' is written.
        If (Not bShadow) Or mr.killShadows Or (mr.p.Flags And FlagsPlacement.Wires) Then

            'If a shadow section shouldn't be included, simply generate the correct header.
            CopyBytes(GetBytesFromString_ASCII(sTypeFS9_Shadows), bySHAD, 0, 0, 4)
            ' The section end sits just past the 8-byte header, so the length stored at offset 4
            ' below is iSectionEnd - 8.
            iSectionEnd = 8
            If mr.fFSVer_Mdl = 0 Then
                CopyBytes(BitConverter.GetBytes(CShort(189)), bySHAD, 0, iSectionEnd, 2)
                CopyBytes(BitConverter.GetBytes(CShort(34)), bySHAD, 0, iSectionEnd, 2)
                'FS9 MDLH data length MUST equal 34, not zero.
            End If
            CopyBytes(BitConverter.GetBytes(iSectionEnd - 8), bySHAD, 0, 4, 4)

        ElseIf GetMdlFile(sPath & "\" & mr.light.BaseModel & "_Shad.mdl", yMDL, False) > 0 _
            Then 'There is a shadow mdl file available:

            ' Finds the EXTE (FS9) or MDLD section of the shadow model and copies it under the
            ' shadow tag. Copying starts at the source's length field, so only the tag changes. If
            ' the section is not found, bySHAD is left untouched.
            iSection = FindSectionInRIFF(yMDL, 0, sTypeFS9, "")
            If iSection > 0 Then
                iSectionEnd = SectionEnd(yMDL, iSection)
                CopyBytes(GetBytesFromString_ASCII(sTypeFS9_Shadows), bySHAD, 0, 0, 4)
                CopyBytes(yMDL, bySHAD, iSection + 4, 4, iSectionEnd - iSection - 3)
            End If

        ElseIf bySHAD.Length > 0 Then

            If mr.fFSVer_Mdl = 0 Then
                iSection = FindSectionInRIFF(bySHAD, 0, "TEXT", sTypeFS9_Shadows)
                If iSection > 0 Then
                    iSectionEnd = SectionEnd(bySHAD, iSection)
                    ' Texture records begin 16 bytes into TEXT and are 80 bytes apiece. Any record
                    ' whose first Int32 is 768 gets 6 written there instead.
                    iSection += 16
                    For iSection = iSection To iSectionEnd Step 80
                        If BitConverter.ToInt32(bySHAD, iSection + 0) = 768 Then
                            CopyBytes(BitConverter.GetBytes(CInt(6)), bySHAD, 0, iSection + 0, 4)
                        End If
                    Next
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Recolours vertex UVs only for light TypeNdx 1 to 4. FS9 keeps one vertex buffer starting 16
    ''' bytes into the VERT section. Newer formats nest several VERT subsections, which are located
    ''' by scanning byte by byte for the tag.
    ''' </summary>
    Friend Sub AdjustColor(ByRef mr As ModelRef, ByRef byVERT() As Byte)

        Dim iBuffer As Int32
        Dim iBufferEnd As Int32

        If mr.light.TypeNdx = 3 Or mr.light.TypeNdx = 4 _
            Or mr.light.TypeNdx = 1 Or mr.light.TypeNdx = 2 Then

            iBufferEnd = SectionEnd(byVERT, 0)

            If mr.fFSVer_Mdl = 0 Then
                AdjustColorinBuffer(mr, byVERT, 16, iBufferEnd - 2)
            Else
                iBuffer = 8
                Do While iBuffer < iBufferEnd
                    If GetStringFromBytes(byVERT, iBuffer, 4).Equals("VERT") Then
                        Dim iEnd As Int32 = SectionEnd(byVERT, iBuffer)
                        ' A nested buffer's vertices start 8 bytes after its tag. Scanning resumes
                        ' just past its end, so bytes inside one buffer are never mistaken for
                        ' another tag.
                        AdjustColorinBuffer(mr, byVERT, iBuffer + 8, iEnd)
                        iBuffer = iEnd
                    End If
                    iBuffer += 1
                Loop
            End If
        End If

    End Sub
    ''' <summary>
    ''' Vertices are 32 bytes each, with the UV pair as singles at +24 and +28. Only vertices with
    ''' 0.8 &lt; v &lt; 0.99 and u &lt; 0.99 (the white palette row) change. When u &gt; 0.8 the
    ''' vertex takes ColorIndex(0). When 0.6 &lt; u &lt;= 0.8 it takes ColorIndex(1), but only if
    ''' the placement has two colour indexes.
    ''' </summary>
    Private Sub AdjustColorinBuffer(ByRef mr As ModelRef, ByRef byVERT() As Byte, ByVal iBuffer As Int32, ByVal iBuffer_End As Int32)

        Dim u As Single, v As Single

        Do While iBuffer < iBuffer_End
            u = BitConverter.ToSingle(byVERT, iBuffer + 24)
            v = BitConverter.ToSingle(byVERT, iBuffer + 28)
            If v > 0.8! And v < 0.99 And u < 0.99 Then
                If u > 0.8! Then
                    'Base color:
                    AdjustUV(u, v, mr.p.ColorIndex(0))
                    CopyBytes(BitConverter.GetBytes(u), byVERT, 0, iBuffer + 24, 4)
                    CopyBytes(BitConverter.GetBytes(v), byVERT, 0, iBuffer + 28, 4)
                ElseIf mr.p.ColorIndex.Count > 1 Then
                    If u > 0.6! Then
                        'Secondary color:
                        u += OFFSET_COLOR_BASE_U_FRONT - OFFSET_COLOR_BASE_U_BACK
                        AdjustUV(u, v, mr.p.ColorIndex(1))
                        CopyBytes(BitConverter.GetBytes(u), byVERT, 0, iBuffer + 24, 4)
                        CopyBytes(BitConverter.GetBytes(v), byVERT, 0, iBuffer + 28, 4)
                    End If
                End If
            End If
            iBuffer += 32
        Loop
    End Sub
    ''' <summary>
    ''' Chooses the palette shift from the colour's name. The first match in the order White, Blue,
    ''' Red, Amber, Green wins, so "Dark Blue" gets only the blue v shift. A "Dark" prefix counts
    ''' only when no colour word matched, and it shifts u instead. White and names that match
    ''' nothing leave u and v unchanged.
    ''' </summary>
    Private Sub AdjustUV(ByRef u As Single, ByRef v As Single, ByVal iColorIndex As Int32)

        Dim sColorName As String = aColorName(iColorIndex)

        If sColorName.IndexOf("White", StringComparison.OrdinalIgnoreCase) >= 0 Then
            v += OFFSET_COLOR_WHITE - OFFSET_COLOR_WHITE
        ElseIf sColorName.IndexOf("Blue", StringComparison.OrdinalIgnoreCase) >= 0 Then
            v += OFFSET_COLOR_BLUE - OFFSET_COLOR_WHITE
        ElseIf sColorName.IndexOf("Red", StringComparison.OrdinalIgnoreCase) >= 0 Then
            v += OFFSET_COLOR_RED - OFFSET_COLOR_WHITE
        ElseIf sColorName.IndexOf("Amber", StringComparison.OrdinalIgnoreCase) >= 0 Then
            v += OFFSET_COLOR_AMBER - OFFSET_COLOR_WHITE
        ElseIf sColorName.IndexOf("Green", StringComparison.OrdinalIgnoreCase) >= 0 Then
            v += OFFSET_COLOR_GREEN - OFFSET_COLOR_WHITE

        ElseIf sColorName.StartsWith("Dark", StringComparison.OrdinalIgnoreCase) Then
            u += OFFSET_DARK_U - OFFSET_COLOR_BASE_U_FRONT
        End If

    End Sub

    ''' <summary>
    ''' Returns an empty string on success, or an error message. ATTA holds its length at 4, the
    ''' attach-point count at 8, and the first entry's Int16 scene index at 12. nSCEN is not reset
    ''' here, so when ATTA is empty or its count is zero, the caller's value decides whether an
    ''' error is reported.
    ''' </summary>
    Friend Function GetSceneForAttachpt_FS9(ByRef mr As ModelRef, ByRef nSCEN As Int32, ByVal byATTA() As Byte) As String

        Dim sMsg As String = ""
        '0-               Number of Attachment Points (listed in this ATTA section)
        '1- SHRT     = 1 The only entry in our ATTA section.
        '2-          +4
        '3-            +8
        '4-             +12
        If byATTA.Length > 0 Then
            If BitConverter.ToInt32(byATTA, 4) > 0 Then
                If BitConverter.ToInt32(byATTA, 8) = 1 Then
                    nSCEN = BitConverter.ToInt16(byATTA, 12)
                Else
                    ' The text is deliberately unfinished; the " in FS9 base model" suffix below
                    ' completes the sentence.
                    sMsg = "Only a single attachpoint supported.  Multiple attachpoints"
                End If
            End If
        End If
        If nSCEN < 0 Then
            If sMsg = "" Then sMsg = "Attachpoint not found"
            sMsg += " in FS9 base model """ & mr.light.BaseModel & ".mdl""" 'this error message should not occur.
        End If

        Return sMsg

    End Function
    ''' <summary>
    ''' Finds the scene of the model's single attach point in REFL, then the TRAN index for that
    ''' scene through SCEN and AMAP. It returns "" on success and an error message otherwise. Both
    ''' outputs start at -1.
    ''' </summary>
    Friend Function GetSceneForAttachpt_FSX(ByRef mr As ModelRef, _
                                            ByRef nTRAN As Int32, ByRef nSCEN As Int32, _
                                            ByRef byAMAP() As Byte, _
                                            ByRef bySCEN() As Byte, _
                                            ByRef byREFL() As Byte) As String

        Dim iREFP As Int32, nREFP As Int32 = 0
        Dim iScen_Name As Int32
        Dim sMsg As String = ""
        '0- REFL
        '1-      UINT32    Section length
        '2- REFP           Start of 1st reference point
        '3-      ....      Section length of REFP section (varies with length of associated string).
        '4-        .UINT32 Index as referenced in the SCEN section
        '5-        .STRING Name associated with this index
        '          TERM    0x00 terminates the name string, section is padded out in increments of 16 bytes using 0x00.
        '6- REFP         Start of 2nd reference point
        '7-      ...     Section length of REFP section (varies with length of associated string).
        '8-        . .   Index as referenced in the SCEN section
        '9-        . .   Name associated with this index
        '          TERM

        nSCEN = -1
        nTRAN = -1
        If byREFL.Length > 0 Then
            If BitConverter.ToInt32(byREFL, 4) > 0 Then
                nREFP = 0
                iREFP = 8
                ' Counts REFP records; each one advances by 16 plus the length field stored 4
                ' bytes into the record.
                Do While GetStringFromBytes(byREFL, iREFP, 4).Equals("REFP")
                    nREFP += 1
                    iREFP += 16 + BitConverter.ToInt32(byREFL, iREFP + 4)
                Loop
                If nSCEN < 0 And nREFP = 1 Then
                    ' With exactly one record, its scene index is the first data Int32 at offset
                    ' 16 (8-byte REFL header plus 8-byte REFP header).
                    nSCEN = BitConverter.ToInt32(byREFL, 16)
                ElseIf nREFP > 1 Then
                    sMsg = "Only a single attachpoint supported.  Multiple attachpoints"
                End If
            End If
        End If

        If nSCEN >= 0 Then
            ' SCEN entries are 8 bytes after the 8-byte header, and the Int16 at +4 is an offset
            ' into AMAP. For example, nSCEN = 2 reads the Int16 at 28. An offset of 0 leaves nTRAN
            ' at -1, which GetOffsets_XYZ then ignores.
            iREFP = 8 + (nSCEN * 8)
            iScen_Name = BitConverter.ToInt16(bySCEN, iREFP + 4)
            If iScen_Name <> 0 Then
                nTRAN = BitConverter.ToInt32(byAMAP, 8 + iScen_Name + 4)
            End If
        Else
            If sMsg = "" Then sMsg = "Attachpoint not found"
            sMsg += " in FSX base model """ & mr.light.BaseModel & ".mdl"""
        End If

        Return sMsg

    End Function
    ''' <summary>
    ''' Appends one attach record (header, 18 zero bytes, guid, scale 1.0, name) at the position
    ''' SectionLength returns, then rewrites the record length and section length.
    ''' </summary>
    Friend Sub Make_ATTO_Base(ByVal sAttachptName As String, ByVal guid As Guid, ByRef byATTO() As Byte)

        Dim nSectionLength As Int32
        Dim lStrNdx As Int32

        '0- ATTO           Section name
        '1- 2.6 ext Int32  Section length
        '2- Int16 =2       First / only ATTO record
        '3-       =44      ATTO record length
        '4-       0x00     18 byte fill-in
        '5-
        '6-
        '7-          +4
        '8-           +8
        '9-            +12
        '0-             +16
        '1-              +18
        '2-               +20
        '3-                +22 (Last 2 bytes of guid)
        '4- SINGLE =1.0    Scale factor
        '5- STRING this..0 Effect name / attach name.
        '6-         ....0
        '7-         .... 0  Padded out to next 4 byte boundary

        nSectionLength = SectionLength(byATTO, 0)
        CopyBytes(BitConverter.GetBytes(&H41000), byATTO, 0, nSectionLength, 4)
        CopyBytes(BitConverter.GetBytes(CShort(2)), byATTO, 0, nSectionLength + 0, 2)
        CopyBytes(BitConverter.GetBytes(CShort(44)), byATTO, 0, nSectionLength + 4, 2)
        CopyBytes(BitConverter.GetBytes(0), byATTO, 0, nSectionLength + 4 + 2, 18)
        ' The guid occupies the record's 16 bytes at +24, followed by the scale factor at +40 and
        ' the name from +44, matching the layout listed above.
        CopyBytes(guid.ToByteArray, byATTO, 0, nSectionLength + 24, 16)
        CopyBytes(BitConverter.GetBytes(1.0!), byATTO, 0, nSectionLength + 40, 4)
        lStrNdx = nSectionLength + 44
        CopyBytes(GetBytesFromString_ASCII(sAttachptName), byATTO, 0, lStrNdx, sAttachptName.Length + 1)
        CopyBytes(BitConverter.GetBytes(lStrNdx - nSectionLength), byATTO, 0, nSectionLength + 2, 2)
        CopyBytes(BitConverter.GetBytes(&H41001), byATTO, 0, lStrNdx, 4)
        ' The section length excludes the 8-byte tag-and-length header.
        CopyBytes(BitConverter.GetBytes(lStrNdx - 8), byATTO, 0, 4, 4)

    End Sub
    ''' <summary>
    ''' Appends one attach record to byATTO, starting the section when the array is empty. Bahr and
    ''' Mesh lights get a guid record with header value 2. Strip effect lights get a record with
    ''' header value 4 holding the effect name MakeEffect returns, followed by sEffectParameters.
    ''' Any other light source adds nothing, so the section length written at the end stays as it
    ''' was.
    ''' </summary>
    Friend Sub MakeATTO(ByRef mr As ModelRef, ByRef byATTO() As Byte, ByVal colorNdx As Int32, ByVal sAttachptName As String, ByVal sEffectParameters As String, ByVal fFSver As Int32)

        Dim nSectionLength As Int32
        Dim lStrStart As Int32
        Dim sGuid As String = ""
        Dim mr2 As New ModelRef
        Dim lStrNdx As Int32

        '0- ATTO           Section name
        '1- 2.6 ext Int32  Section length
        '2- Int16 =2       First / only ATTO record
        '3-       =44      ATTO record length
        '4-       0x00     18 byte fill-in
        '5-
        '6-
        '7-          +4
        '8-           +8
        '9-            +12
        '0-             +16
        '1-              +18
        '2-               +20
        '3-                +22 (Last 2 bytes of guid)
        '4- SINGLE =1.0    Scale factor
        '5- STRING this..0 Effect name / attach name.
        '6-         ....0
        '7-         .... 0  Padded out to next 4 byte boundary

        If byATTO.Length = 0 Then
            CopyBytes(GetBytesFromString_ASCII("ATTO"), byATTO, 0, 0, 4)
            nSectionLength = 8
        Else
            ' An existing section is extended after its stored length plus the 8-byte header.
            nSectionLength = BitConverter.ToInt32(byATTO, 4) + 8
        End If
        CopyBytes(BitConverter.GetBytes(&H41000), byATTO, 0, nSectionLength, 4)

        lStrStart = nSectionLength

        If mr.lightSource = ModelRef.TypeLightSource.Bahr Then
            ' A deep copy is renamed so that mr.name is not overwritten by MakeBahrName. The guid
            ' comes from the matching entry of the sorted listModelRef, and no record is written
            ' when the search finds nothing.
            mr2 = mr.DeepCopy
            MakeBahrName(mr2, colorNdx)
            lStrNdx = listModelRef.BinarySearch(mr2, New Compare_ModelRef)
            If lStrNdx >= 0 Then sGuid = listModelRef(lStrNdx).guid.ToString
        ElseIf mr.lightSource = ModelRef.TypeLightSource.Mesh Then
            If Not mr.guid_Att.Equals(Guid.Empty) Then
                sGuid = mr.guid_Att.ToString
            End If
        End If
        If sGuid <> "" Then
            CopyBytes(BitConverter.GetBytes(CShort(2)), byATTO, 0, nSectionLength, 2)
            nSectionLength += 4
            CopyBytes(BitConverter.GetBytes(CInt(0)), byATTO, 0, nSectionLength, 18)
            ' FS9 models store the guid text in a different order, so it is converted before being
            ' parsed and written as bytes.
            If mr.fFSVer_Mdl = 0 Then sGuid = GuidToFS9Format(sGuid)
            CopyBytes(New Guid(sGuid).ToByteArray, byATTO, 0, nSectionLength, 16)
            CopyBytes(BitConverter.GetBytes(1.0!), byATTO, 0, nSectionLength, 4)
        ElseIf mr.lightSource = ModelRef.TypeLightSource.Strip_Effect Or mr.lightSource = ModelRef.TypeLightSource.Strip_EffectwLight Then
            ' MakeEffect can return "" when the colour has no RGB value. The record header and
            ' fields are still written here, but the closing block below is skipped.
            sGuid = MakeEffect(mr, colorNdx, fFSver)
            CopyBytes(BitConverter.GetBytes(CShort(4)), byATTO, 0, nSectionLength, 2)
            nSectionLength += 4
            CopyBytes(BitConverter.GetBytes(CInt(0)), byATTO, 0, nSectionLength, 18)
            CopyBytes(GetBytesFromString_ASCII(sGuid), byATTO, 0, nSectionLength, 80)
            CopyBytes(GetBytesFromString_ASCII(sEffectParameters), byATTO, 0, nSectionLength, sEffectParameters.Length + 1)
        End If

        If sGuid <> "" Then
            ' The record length is the distance from the record start to the current write
            ' position.
            CopyBytes(BitConverter.GetBytes(CInt(nSectionLength - lStrStart)), byATTO, 0, lStrStart + 4, 2)
            CopyBytes(GetBytesFromString_ASCII(sAttachptName), byATTO, 0, nSectionLength, sAttachptName.Length + 1)
            CopyBytes(BitConverter.GetBytes(CInt(nSectionLength - lStrStart)), byATTO, 0, lStrStart + 2, 2)
            CopyBytes(BitConverter.GetBytes(&H41001), byATTO, 0, nSectionLength, 4)
        End If

        ' The section length field always counts everything after the 8-byte header.
        CopyBytes(BitConverter.GetBytes(CInt(nSectionLength - 8)), byATTO, 0, 4, 4)

    End Sub
    ''' <summary>
    ''' Returns the effect name for a strip light's colour, or "" when GetColorRGB gives nothing. A
    ''' colour with its own Effect_Name returns it unchanged. Otherwise a generated file is written
    ''' once, from Effects\BaseEffect.fx under the startup folder, with the display name, type,
    ''' facing, colour, scale, texture and UVs filled in.
    ''' </summary>
    Friend Function MakeEffect(ByRef mr As ModelRef, ByVal colorNdx As Int32, ByVal fFSVer As Int32) As String

        Dim listEffect As New List(Of String)
        Dim sBaseModel As String, sPath_Effects As String = "", sEffect_Filename As String = ""
        Dim sLabel As String
        Dim iR As Int32, iG As Int32, iB As Int32, j As Int32
        Dim bLight As Boolean = mr.lightSource = ModelRef.TypeLightSource.Strip_EffectwLight
        Dim bBar As Boolean = mr.strip.Type > 31 And mr.strip.Type < 45
        Dim sName As String = "", sValue As String = ""
        Dim fEffect_Size_X As Single, fEffect_Size_Y As Single
        Dim colorDef As Definitions.ColorDef
        Dim iLightIntensity As Int32

        With mr
            colorDef = listColor(colorNdx)
            ' Keeps only the two strip intensity bits. Zero adds no intensity suffix and no size
            ' scaling.
            iLightIntensity = .strip.Flags And (FlagsStrip.Intensity1 Or FlagsStrip.Intensity2)
            sValue = GetColorRGB(colorNdx)
            If sValue <> "" Then
                sEffect_Filename = colorDef.Effect_Name
                ' A colour with its own Effect_Name reuses that effect as it is. Only generated
                ' names such as "fx_SYRARIX_Red_<intensity>" get a file written.
                If sEffect_Filename = "" Then
                    sEffect_Filename = "fx_SYRARIX_" & colorDef.Name
                    If iLightIntensity > 0 Then sEffect_Filename &= "_" & aIntensity(iLightIntensity)
                    If bLight Then
                        ' Base size: mipped effects use Size_Mipped × 25, others Size_Effect × 3,
                        ' both then scaled by the colour's Light_Size_Mult. TypeNdx 5 is twice as
                        ' wide as it is tall. Other types scale by 0.75 at Intensity1 and 1.25 at
                        ' the Intensity3 value. For example, Size_Effect 1, a multiplier of 1 and
                        ' Intensity3 give 3.75, written as "3.75, 3.75".
                        fEffect_Size_X = .light.Size_Mipped * K_SIZE_MIPPED 'mipped texture is 64x64 vs 8x8 with no mipping
                    Else
                        fEffect_Size_X = .light.Size_Effect * K_SIZE_EFFECT
                    End If
                    fEffect_Size_X *= colorDef.Light_Size_Mult
                    If .light.TypeNdx = 5 Then
                        fEffect_Size_Y = fEffect_Size_X / 2
                    ElseIf .light.TypeNdx = 8 Or .light.TypeNdx = 8 Then
                        fEffect_Size_Y = fEffect_Size_X
                    Else
                        If iLightIntensity = FlagsStrip.Intensity1 Then
                            fEffect_Size_X *= 0.75!
                        ElseIf iLightIntensity = FlagsStrip.Intensity3 Then
                            fEffect_Size_X *= 1.25!
                        End If
                        fEffect_Size_Y = fEffect_Size_X
                    End If
                    If listEffects_Processed.IndexOf(sEffect_Filename) < 0 And sValue <> "" Then
                        ' A version of 4 saves under the P3D save path; every other version uses
                        ' the path FSControls_GetFSPath returns for that version.
                        If fFSVer <> 4 Then
                            sPath_Effects = FSVersion.FSControls_GetFSPath(fFSVer)
                        Else
                            sPath_Effects = Common.sPath_P3D_Save
                        End If
                        sPath_Effects &= "\Effects"
                        sBaseModel = sPath_Effects & "\" & sEffect_Filename & ".fx"
                        ' Drops the last character, then reads the final six as hex RR, GG, BB.
                        ' For example, a value ending "FF8000" gives 255, 128, 0. A pair that
                        ' fails to parse leaves that channel at 0.
                        sValue = sValue.Substring(0, sValue.Length - 1)
                        Integer.TryParse(sValue.Substring(sValue.Length - 6, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.CurrentCulture, iR)
                        Integer.TryParse(sValue.Substring(sValue.Length - 4, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.CurrentCulture, iG)
                        Integer.TryParse(sValue.Substring(sValue.Length - 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.CurrentCulture, iB)
                        If ReadTextFile_List(Application.StartupPath & "\Effects\BaseEffect.fx", listEffect) > 0 Then
                            ' Each template line is matched by its key from GetCfgVarName and
                            ' rewritten, and lines with other keys are kept. Counting down to 0
                            ' leaves j at -1 after the loop, while a failed read sets j to 0. The
                            ' j < 0 test below uses this to tell success from failure.
                            For j = listEffect.Count - 1 To 0 Step -1
                                sValue = ""
                                sLabel = GetCfgVarName(listEffect(j))
                                If sLabel.Equals("Display Name", StringComparison.OrdinalIgnoreCase) Then
                                    listEffect(j) = sLabel & "=" & sEffect_Filename
                                ElseIf sLabel.Equals("Type", StringComparison.OrdinalIgnoreCase) Then
                                    ' The effect type number and facing depend on whether the
                                    ' target is version 4. On version 4, Omni lights get "0, 1, 1"
                                    ' and others "0, 0, 0"; all other versions use "1, 1, 1".
                                    If fFSVer = 4 Then
                                        sValue = "25"
                                    Else
                                        sValue = "19"
                                    End If
                                    listEffect(j) = sLabel & "=" & sValue
                                ElseIf sLabel.Equals("Face", StringComparison.OrdinalIgnoreCase) Then
                                    If fFSVer = 4 Then
                                        If .light.Omni Then
                                            sValue = "0, 1, 1"
                                        Else
                                            sValue = "0, 0, 0"
                                        End If
                                    Else
                                        sValue = "1, 1, 1"
                                    End If
                                    listEffect(j) = sLabel & "=" & sValue
                                ElseIf sLabel.Equals("Color Start", StringComparison.OrdinalIgnoreCase) _
                                    Or sLabel.Equals("Color End", StringComparison.OrdinalIgnoreCase) Then
                                    listEffect(j) = sLabel & "=" & iR & ", " & iG & ", " & iB & ", 255"
                                ElseIf sLabel.Equals("X Scale", StringComparison.OrdinalIgnoreCase) Then
                                    listEffect(j) = sLabel & "=" & fEffect_Size_X.ToString("0.00") & ", " & fEffect_Size_X.ToString("0.00")
                                ElseIf sLabel.Equals("Y Scale", StringComparison.OrdinalIgnoreCase) Then
                                    listEffect(j) = sLabel & "=" & fEffect_Size_Y.ToString("0.00") & ", " & fEffect_Size_Y.ToString("0.00")
                                ElseIf sLabel.Equals("Texture", StringComparison.OrdinalIgnoreCase) Then
                                    ' Mipped effects use the EVMEREX_Mipped texture with uv2 of
                                    ' 1.0. The others use fx_2 with uv2 of 0.5.
                                    If bLight Then sValue = "=EVMEREX_Mipped" Else sValue = "=fx_2"
                                    listEffect(j) = sLabel & sValue & ".bmp"
                                ElseIf sLabel.Equals("uv1", StringComparison.OrdinalIgnoreCase) Then
                                    listEffect(j) = sLabel & "=0.0, 0.0"
                                ElseIf sLabel.Equals("uv2", StringComparison.OrdinalIgnoreCase) Then
                                    If bLight Then sValue = "=1.0, 1.0" Else sValue = "=0.5, 0.5"
                                    listEffect(j) = sLabel & sValue
                                End If
                            Next
                        Else
                            j = 0
                        End If
                        listEffects_Processed.Add(sEffect_Filename)
                        If j < 0 Then
                            WriteTextFile_List(sBaseModel, listEffect)
                            If bLight Then
                                If fFSVer = 4 Then
                                    sValue = "\texture\EVMEREX_Mipped.bmp.P3D"
                                Else
                                    sValue = "\texture\EVMEREX_Mipped.bmp"
                                End If
                                ' The mipped texture is copied into the effects texture folder
                                ' only when it is not already there, and the copy overwrites if it
                                ' exists.
                                If Not FileExists(sPath_Effects & sValue) Then
                                    ' For P3D the source file carries a .P3D suffix, but the copy
                                    ' is always saved as EVMEREX_Mipped.bmp.
                                    CopyFile(Application.StartupPath & "\Effects\" & sValue, sPath_Effects & "\texture\EVMEREX_Mipped.bmp", True)
                                End If
                            End If
                        Else
                            MsgBox("Unable to access/update color in effect """ & sEffect_Filename & ".")
                        End If
                    End If
                End If
            End If
        End With

        Return sEffect_Filename

    End Function
    ''' <summary>
    ''' Returns the attach-point name for scene nScen, or for the first entry when nScen &lt; 0,
    ''' from either an ATTA or a REFL section. It returns "" when nothing matches, and shows a
    ''' message box when the data is empty.
    ''' </summary>
    Friend Function GetAttachPointName_Scen(ByRef mr As ModelRef, ByRef byATTA_REFL() As Byte, ByVal nScen As Int32) As String

        Dim iBuf As Int32, nStringNdx As Int32 = -1
        Dim iBufEnd As Int32, iSectionEnd As Int32

        If byATTA_REFL.Count > 0 Then
            If (GetStringFromBytes(byATTA_REFL, 0, 4).Equals("ATTA")) Then
                ' ATTA entries are 4 bytes from offset 12, with the count at 8: an Int16 scene,
                ' then an Int16 name offset relative to the entry. For example, a count of 2 gives
                ' entries at 12 and 16 and a last byte at 19.
                iBufEnd = 12 + (BitConverter.ToInt32(byATTA_REFL, 8) * 4) - 1
                iBuf = 12
                Do While iBuf <= iBufEnd
                    If BitConverter.ToInt16(byATTA_REFL, iBuf + 0) = nScen Or nScen < 0 Then
                        nStringNdx = iBuf + BitConverter.ToInt16(byATTA_REFL, iBuf + 2)
                        Exit Do
                    End If
                    iBuf += 4
                Loop
            ElseIf (GetStringFromBytes(byATTA_REFL, 0, 4).Equals("REFL")) Then
                iBuf = 8
                iSectionEnd = SectionEnd(byATTA_REFL, 0)
                Do While iBuf < iSectionEnd
                    ' REFL records step as in GetSceneForAttachpt_FSX. The scene index is 8 bytes
                    ' into a record and the name 16 bytes in.
                    If BitConverter.ToInt32(byATTA_REFL, iBuf + 8 + 0) = nScen Or nScen < 0 Then
                        nStringNdx = iBuf + 8 + 8
                        Exit Do
                    End If
                    iBuf += 16 + BitConverter.ToInt32(byATTA_REFL, iBuf + 4)
                Loop
            End If
        Else
            MsgBox("Invalid or incomplete attachpoint data in base model """ & mr.light.BaseModel & """.")
        End If

        If nStringNdx > 0 Then
            Return GetStringFromBytes(byATTA_REFL, nStringNdx, -1)
        Else
            Return ""
        End If

    End Function
    Friend Function NomBBOXSize(ByRef mr As ModelRef) As Single
        ' Nominal box half-size is three times the light's range value.
        Return mr.light.Range_NM * 3
    End Function
    ''' <summary>
    ''' Fills the module-level byRADI with an 8-byte header (the length is always 4) followed by the
    ''' radius as a single.
    ''' </summary>
    Friend Sub MakeRADI(ByVal nRad As Single)

        Dim ss As String

        '0- RADI
        '1-      Effect radius (always 4)
        '2-     +4 Radius value

        ss = "RADI" : CopyBytes(GetBytesFromString_ASCII(ss), byRADI, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(4), byRADI, 0, 4, 4)
        CopyBytes(BitConverter.GetBytes(nRad), byRADI, 8, 4)

    End Sub
    Friend Sub MakeRADI_Max(ByRef mr As ModelRef)

        Dim f As Single
        Dim ss As String

        ' The maximum radius is Range_NM scaled by 1670.
        f = mr.light.Range_NM * 1670

        '0- RADI
        '1-       Effect radius (always 4)
        '2-      +4 Radius value

        ss = "RADI" : CopyBytes(GetBytesFromString_ASCII(ss), byRADI, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(4), byRADI, 0, 4, 4)
        CopyBytes(BitConverter.GetBytes(f), byRADI, 8, 4)

    End Sub
    ''' <summary>
    ''' Box layout: min X, Y, Z at 8, 12, 16 and max X, Y, Z at 20, 24, 28. This nominal box spans
    ''' ±nSize in X and Z, and 0 to 2 × nSize in Y.
    ''' </summary>
    Friend Sub MakeBBOX_Nom(ByRef mr As ModelRef, ByRef byBBOX() As Byte, ByVal nSize As Single)

        Dim ss As String

        ss = "BBOX" : CopyBytes(GetBytesFromString_ASCII(ss), byBBOX, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(24), byBBOX, 0, 4, 4)
        CopyBytes(BitConverter.GetBytes(-nSize), byBBOX, 8, 4)
        CopyBytes(BitConverter.GetBytes(0), byBBOX, 12, 4)
        CopyBytes(BitConverter.GetBytes(-nSize), byBBOX, 16, 4)
        CopyBytes(BitConverter.GetBytes(nSize), byBBOX, 20, 4)
        CopyBytes(BitConverter.GetBytes(nSize + nSize), byBBOX, 24, 4)
        CopyBytes(BitConverter.GetBytes(nSize), byBBOX, 28, 4)

    End Sub
    ''' <summary>
    ''' Grows the bounding box to cover every light offset when bConsolidate is set, pads it, and
    ''' returns the X span of the offsets, or 0 without consolidation. A box that already has all 32
    ''' bytes is the starting point; otherwise the box starts at the origin.
    ''' </summary>
    Friend Function MakeBBOX(ByRef mr As ModelRef, ByRef byBBOX() As Byte, ByVal bConsolidate As Boolean) As Single

        Dim nXdelta As Single
        Dim nXmin As Single, nXmax As Single, nYmin As Single, nYmax As Single, nZmax As Single
        Dim nZmin As Single, nOffset_Start As Single
        Dim nLights As Int32

        If byBBOX.GetUpperBound(0) >= 31 Then
            nXmin = BitConverter.ToSingle(byBBOX, 8)
            'Came across rounding error where a correctly placed point didn't have it's effect show up until fairly close to aircraft.
            'Corrected by rounding down adjustments that were placing the points further right than intended.
            nYmin = Math.Max(0, BitConverter.ToSingle(byBBOX, 12))
            nZmin = BitConverter.ToSingle(byBBOX, 16)
            nXmax = BitConverter.ToSingle(byBBOX, 20)
            nYmax = BitConverter.ToSingle(byBBOX, 24)
            nZmax = BitConverter.ToSingle(byBBOX, 28)
        Else
            nXmax = 0.0
            nXmin = 0.0
            nYmax = 0.0
            nYmin = 0.0
            nZmax = 0.0
            nZmin = 0.0
        End If

        ' Offsets widen X and Y in both directions, but Z only upward. For example, lights at x =
        ' -3 and 3 return 6.
        If bConsolidate Then
            For nLights = 0 To mr.listOffsets.Count - 1
                If mr.listOffsets(nLights).x < nXmin Then
                    nXmin = mr.listOffsets(nLights).x
                End If
                If mr.listOffsets(nLights).x > nXmax Then
                    nXmax = mr.listOffsets(nLights).x
                End If
                If mr.listOffsets(nLights).y < nYmin Then
                    nYmin = mr.listOffsets(nLights).y
                End If
                If mr.listOffsets(nLights).y > nYmax Then
                    nYmax = mr.listOffsets(nLights).y
                End If
                If mr.listOffsets(nLights).z > nZmax Then
                    nZmax = mr.listOffsets(nLights).z
                End If
            Next
            nXdelta = nXmax - nXmin
        Else
            nXdelta = 0
        End If
        ' X padding per side: 0.15 for TypeNdx 4, the first placement's Elev for TypeNdx 10, and
        ' 1.0 otherwise. Names ending "_Light" (see MakeModelName) always use 1.0.
        If Not mr.name.EndsWith("_Light") Then
            If mr.light.TypeNdx = 4 Then
                nOffset_Start = BAR_EXTENSION
            ElseIf mr.light.TypeNdx = 10 Then
                nOffset_Start = mr.strip.Placements(0).Elev
            Else
                nOffset_Start = 1.0
            End If
        Else
            nOffset_Start = 1.0
        End If

        CopyBytes(GetBytesFromString_ASCII("BBOX"), byBBOX, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(24), byBBOX, 0, 4, 4)
        CopyBytes(BitConverter.GetBytes(nXmin - nOffset_Start), byBBOX, 8, 4)
        ' Y and Z are forced to reach at least from -1 to 1, so a flat row of lights still has a
        ' non-zero box.
        CopyBytes(BitConverter.GetBytes(Math.Min(-1.0!, nYmin)), byBBOX, 12, 4)
        CopyBytes(BitConverter.GetBytes(Math.Min(-1.0!, nZmin)), byBBOX, 16, 4)
        CopyBytes(BitConverter.GetBytes(nXmax + nOffset_Start), byBBOX, 20, 4)
        CopyBytes(BitConverter.GetBytes(Math.Max(1.0!, nYmax)), byBBOX, 24, 4)
        CopyBytes(BitConverter.GetBytes(Math.Max(1.0!, nZmax)), byBBOX, 28, 4)

        Return nXdelta

    End Function
    ''' <summary>
    ''' Rebuilds mr.listOffsets along X and returns "" or an error message. Any parse failure of the
    ''' strip's text fields is caught and turned into the message. Values in feet are converted with
    ''' 0.304801 per foot. The placement's own spacing wins over the strip's text spacing.
    ''' </summary>
    Friend Function GetOffsets_XY(ByRef mr As ModelRef) As String

        Dim fX_Start As Single, fSpace As Single, fLength As Single, nOffset As Single, fSpacing_Conv As Single
        Dim iLight As Int32
        Dim nLights As Int32, bFirst As Boolean = True, sError As String = ""
        Dim llaMidpt As New Geography.LatLon, lat As Double, lon As Double
        Dim listLL As New List(Of Geography.LatLon)

        Try

            mr.listOffsets.Clear()
            If mr.strip.Flags And FlagsStrip.UnitsFeet Then
                fSpacing_Conv = 0.304801
            Else
                fSpacing_Conv = 1.0
            End If
            fSpace = mr.p.Spacing_Lights
            If fSpace = 0 And mr.strip.Spacing_Lights <> "" Then fSpace = Single.Parse(mr.strip.Spacing_Lights) * fSpacing_Conv
            If mr.strip.Qty_Lights <> "" Then nLights = Integer.Parse(mr.strip.Qty_Lights) Else nLights = 1

            If mr.light.TypeNdx = 4 Then
                'Bahr_Blue
                fX_Start = -fSpace * (mr.p.Qty_Lights - 1) / 2
                For iLight = 0 To mr.p.Qty_Lights - 1
                    mr.listOffsets.Add(New OffsetXYZ(fX_Start, 0, 0))
                    fX_Start += fSpace
                Next
                mr.strip.RefPosn = mr.p.Posn
            ElseIf IsBarStrip(mr.strip) Then
                lat = 0 : lon = 0
                For Each plc As Placement In mr.strip.Placements
                    lat += plc.Posn.Lat
                    lon += plc.Posn.Lon
                Next
                ' A bar strip's reference position is the mean latitude and longitude of its
                ' placements.
                mr.strip.RefPosn = New Geography.LatLon(lat / mr.strip.Placements.Count, lon / mr.strip.Placements.Count)
                If mr.light.TypeNdx = 3 And mr.strip.Qty_Lights <> "" Then
                    fLength = Single.Parse(mr.strip.Length) * fSpacing_Conv
                    ' TypeNdx 3 with a light count spreads the lights evenly over the strip
                    ' length. For example, length 8 with 5 lights gives -4, -2, 0, 2, 4.
                    fSpace = fLength / (nLights - 1)
                    fX_Start = -fLength / 2
                    For iLight = 0 To nLights - 1
                        mr.listOffsets.Add(New OffsetXYZ(fX_Start, 0, 0))
                        fX_Start += fSpace
                    Next
                Else
                    If mr.strip.Flags And FlagsStrip.Layout_2xN Then
                        fLength = fSpace * (nLights - 1)
                        fX_Start = -fLength / 2
                        For iLight = 0 To nLights - 1
                            mr.listOffsets.Add(New OffsetXYZ(fX_Start, 0, 0))
                            fX_Start += fSpace
                        Next
                    Else
                        ' Mirrored pairs: with LayoutXN the value is the pitch, otherwise it is
                        ' the total length split into nLights - 1 gaps. The start is the
                        ' centreline offset, plus half the length for JustificationL or the full
                        ' length for JustificationR. For example, centred, offset 10, pitch 2 and
                        ' 3 lights give ±10, ±8, ±6.
                        If mr.strip.Flags And FlagsStrip.LayoutXN Then
                            fLength = fSpace * (nLights - 1)
                        Else
                            fLength = fSpace
                            fSpace = fSpace / (nLights - 1)
                        End If
                        nOffset = Single.Parse(mr.strip.Offset_FromCL) * fSpacing_Conv
                        If mr.strip.Flags And FlagsStrip.JustificationL Then
                            fLength = nOffset + (fLength / 2)
                        ElseIf mr.strip.Flags And FlagsStrip.JustificationR Then
                            fLength = nOffset + fLength
                        Else
                            fLength = nOffset
                        End If
                        fX_Start = -fLength
                        For iLight = 0 To nLights * 2 - 1 Step 2
                            mr.listOffsets.Add(New OffsetXYZ(fX_Start, 0, 0))
                            mr.listOffsets.Add(New OffsetXYZ(-fX_Start, 0, 0))
                            fX_Start += fSpace
                        Next
                    End If
                End If
            Else
                ' Any other light gets one offset at the origin.
                mr.listOffsets.Add(New OffsetXYZ())
            End If

        Catch ex As Exception
            sError = "Invalid spacing parameter encountered for base model """ & mr.light.BaseModel & """"
        End Try

        Return sError

    End Function
    ''' <summary>
    ''' Builds the model name from the strip, base model, colours and placement data. Light variants
    ''' end in "_Light", preceded by "_Surface" for Wires placements, and MakeBBOX keys on that
    ''' suffix.
    ''' </summary>
    Friend Function MakeModelName(ByRef mr As ModelRef, ByVal bLight As Boolean) As String

        Dim sColor As String, sIntensity As String, sSurface As String
        Dim sAppend As String
        Dim sBaseModel As String
        Dim n As Int32
        Dim sConfig As String

        sConfig = mr.strip.SurfaceRef
        ' A "/" after the first character splits SurfaceRef. ThresholdParentFirst keeps the part
        ' before it; otherwise the part after it is kept.
        n = sConfig.IndexOf("/")
        If n > 0 Then
            If mr.strip.Flags And FlagsStrip.ThresholdParentFirst Then
                sConfig = sConfig.Substring(0, n)
            Else
                sConfig = sConfig.Substring(n + 1)
            End If
        End If
        sSurface = sConfig

        If mr.strip.Type = 31 Then
            sBaseModel = "AppThreshold_" & sSurface
        ElseIf IsBarStrip(mr.strip) Then
            sBaseModel = mr.strip.Config
        Else

            sBaseModel = mr.light.BaseModel
            If sBaseModel.StartsWith("STROBE", StringComparison.OrdinalIgnoreCase) Then
                sBaseModel = mr.strip.ModelName
            ElseIf mr.strip.Type >= 5 And mr.strip.Type <= 6 Then
                sBaseModel = "LineOf_" & sBaseModel
            End If
            sColor = "_" & aColorName(mr.colorNdxF)
            ' The intensity index comes from the placement's low two flag bits, and only light
            ' variants carry it.
            If bLight Then sIntensity = "_" & aIntensity(mr.p.Flags And 3) Else sIntensity = ""

            Select Case mr.light.TypeNdx
                Case 1
                    sBaseModel &= sColor & sIntensity
                Case 2
                    sBaseModel &= sColor & sIntensity & "_" & aColorName(mr.colorNdxB) & sIntensity
                Case 3, 4
                    sBaseModel &= sColor & sIntensity
                    If Not sBaseModel.EndsWith("Post", StringComparison.OrdinalIgnoreCase) Then
                        ' Row models not ending in "Post" record count, spacing and heading. For
                        ' example, "Bar", Red, 5 lights, 1.5 spacing and heading 90 (non-light)
                        ' give "Bar_Red_5_x_1.50_(090)".
                        sBaseModel &= "_" & CStr(mr.p.Qty_Lights) & "_x_" & mr.p.Spacing_Lights.ToString("0.00") & _
                                              "_(" & CInt(mr.p.Hdg).ToString("000") & ")"
                    End If
                Case 5
                    ' TypeNdx 5 discards the base-model name entirely in favour of the strip
                    ' configuration and surface.
                    sBaseModel = mr.strip.Config & "_" & sSurface
                Case 6, 7
                    If Not mr.light.Omni Then sBaseModel &= "_(" & CInt(mr.p.Hdg).ToString("000") & ")"
                    ' The strip's slope bits are shifted down by 21 to form the suffix.
                    sBaseModel &= "_" & CStr((mr.strip.Flags And FlagsStrip.Slope1) >> 21)
                Case 9
                    If mr.strip.Flags And FlagsStrip.CF_Noise Then
                        sBaseModel &= "_" & mr.strip.Period & "_" & mr.strip.OnFor
                    End If
                Case 10
                    sBaseModel &= "_" & mr.strip.Period & "_" & mr.strip.OnFor
                    If mr.strip.Flags And (FlagsStrip.PulseCluster1 Or FlagsStrip.PulseCluster2 Or FlagsStrip.PulseCluster3 Or FlagsStrip.PulseCluster4 Or FlagsStrip.PulseCluster5) Then
                        sBaseModel &= "_" & CStr((mr.strip.Flags And FlagsStrip.ClusterFrequency) >> 17) & "_" & CStr((mr.strip.Flags And FlagsStrip.ClusterOffTime) >> 24)
                    End If


            End Select
            If bLight Then
                sAppend = ""
                Select Case mr.light.TypeNdx
                    Case 5
                        sAppend &= "_" & CStr(mr.p.Slope)
                    Case 6, 7
                        ' The placement's slope bits are shifted down by 2 and reduced mod 16.
                        sAppend &= "_" & CStr(((mr.p.Flags And (FlagsPlacement.Slope1 Or FlagsPlacement.Slope2)) >> 2) Mod 16)
                End Select
                sBaseModel &= sAppend
            End If

        End If

        If bLight Then

            If (mr.p.Flags And FlagsPlacement.Wires) Then sBaseModel &= "_Surface"
            sBaseModel &= "_Light"

        End If

        Return sBaseModel

    End Function
    ''' <summary>
    ''' Sets mr.name to the Bahr model name that MakeATTO searches for in listModelRef. Colour
    ''' indexes 10 and 12 to 15 take no intensity suffix. Indexes 0 and 3 yield an empty name. Every
    ''' other index gets the placement's intensity name appended.
    ''' </summary>
    Friend Sub MakeBahrName(ByRef mr As ModelRef, ByVal nColorNdx As Int32)

        Dim s As String

        s = "Bahr_" & ColorName(nColorNdx)

        Select Case nColorNdx
            Case 10, 12, 13, 14, 15
            Case 0, 3
                s = ""
            Case Else
                s &= "_" & aIntensity(mr.p.Flags And (FlagsPlacement.Intensity1 Or FlagsPlacement.Intensity2))
        End Select
        mr.name = s

    End Sub

End Module
End Namespace
