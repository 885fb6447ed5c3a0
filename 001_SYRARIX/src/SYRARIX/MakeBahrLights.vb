' Builds, in one byte array, a binary light model made of sets of three crossed, textured squares,
' one set per level of detail. MakeBahrLight_X drives the build. Make_VERT runs first because it
' fills the vertex buffer and listLOD, which Make_INDE and Make_LODT then read. nScenes must be
' set before the scene, animation-map and scene-graph sections are made. Each section is built in
' its own buffer with a four-character tag and a length slot at bytes 4 to 7, which is patched
' once the body is known before the section is copied into the output. The AddTo_ helpers append
' per-position entries to the TRAN, SCEN, AMAP and scene-graph buffers and keep the indexes
' between them in step.
Namespace SYRARIX
Module MakeBahrLights
    Private Const INCREMENTS As Integer = 25
    Private Const COUNT_LOD As Integer = 50

    Private iTEXT_Base As Integer
    Private iTEXT_DayGlo As Integer
    Private iMATL_Lens As Integer
    Private iTEXT_Wigwag As Integer
    Private iTEXT_Wigwag_On As Integer
    Private iMATL_Wigwag As Integer
    ''' <summary>
    ''' Module copy of the format version, separate from mr.fFSVer_Mdl; Make_INDE tests this field,
    ''' not the one on mr, to choose between 4-byte and 2-byte indices.
    ''' </summary>
    Private fFSVer_Mdl As Integer
    Private nInc_LOD As Integer
    ''' <summary>
    ''' Model being built; it is set at the start of MakeBahrLight_X, and the helpers read light
    ''' size, positions and material choice from it, so they must run only after that.
    ''' </summary>
    Private mr As ModelRef
    ''' <summary>
    ''' Six triangles, two per square, over the 12 vertices AddVertices writes: each group of four
    ''' (0-3, 4-7, 8-11) is one square split along its first two corners, e.g. (0,1,2) and (1,0,3).
    ''' </summary>
    Private aINDE() As Integer = {0, 1, 2, 1, 0, 3, 4, 5, 6, 5, 4, 7, 8, 9, 10, 9, 8, 11}
    ''' <summary>
    ''' One LOD value per vertex block, in the order the blocks were written; Make_VERT fills it
    ''' with decreasing values starting at 100, and its count sets how many index copies and LODE
    ''' entries follow.
    ''' </summary>
    Private listLOD As New List(Of Integer)
    ''' <summary>
    ''' Scene count read by Make_SCEN_X, Make_AMAP and InitSG; it has to be set before they run, as
    ''' MakeBahrLight_X does with 2.
    ''' </summary>
    Private nScenes As Integer = 0

    ''' <summary>
    ''' Writes the whole model into byLight section by section and always returns an empty string.
    ''' Setting mr.fFSVer_Mdl to 1 makes Make_VERT skip its extra count header and keeps Make_MATE_X
    ''' from producing the MAT3 form.
    ''' </summary>
    Friend Function MakeBahrLight_X(ByRef mr_ As ModelRef, ByRef byLight() As Byte, ByVal colorNdx As Integer, ByVal fFSVer As Integer) As String
        Dim iOffset As Integer
        Dim iOffset1 As Integer
        Dim listNames As New List(Of String)
        mr = mr_
        mr.fFSVer_Mdl = 1
        CopyBytes(GetBytesFromString_ASCII("CRAS"), byLight, 0, iOffset, 4) 'Copy IMG tag 
        CopyBytes(BitConverter.GetBytes(0), byLight, 0, iOffset, 4) 'Create blank length at start of file, and come back later. 
        ' Must come before Make_INDE and Make_LODT, since it clears and refills listLOD, which
        ' both read.
        Make_VERT(colorNdx)
        MakeBBOX_Nom(mr, byBBOX, NomBBOXSize(mr))
        MakeRADI(NomBBOXSize(mr))
        ' Flags And 3 keeps the intensity index within 0 to 3.
        Dim sName As String = "BahrLight_" & ColorName(colorNdx) & "_" & aIntensity(mr.p.Flags And 3)
        iOffset = MakeFSXHeader(byLight, mr.guid.ToString(), sName, byBBOX, byRADI, byCRAS)

        ' iOffset1 marks where the data starts whose byte count is later stored in the 4 bytes
        ' just before it.
        iOffset1 = iOffset
        Dim TempS As String = ""
        Make_TEXT_X()
        CopySection(byTEXT, byLight, 0, iOffset)

        Make_MATE_X(mr.fFSVer_Mdl)
        CopySection(byMATE, byLight, 0, iOffset)

        ' The vertex section is wrapped: a VERB tag and a length equal to the full VERT section
        ' length come before the VERT copy itself.
        CopyBytes(GetBytesFromString_ASCII("VERB"), byLight, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(SectionLength(byVERT, 0)), byLight, iOffset, 4)
        CopySection(byVERT, byLight, 0, iOffset)

        Make_INDE()
        Make_LODT()
        CopySection(byINDE, byLight, 0, iOffset)

        ' Two scenes: scene 0 uses the identity matrix and scene 1 the axis-swapping matrix from
        ' Make_TRAN_X.
        nScenes = 2
        Make_SCEN_X()
        Make_TRAN_X()
        Make_AMAP()

        ' VISL, and ANIP below, are written as bare tags with a zero length.
        CopyBytes(GetBytesFromString_ASCII("VISL"), byLight, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(0), byLight, 0, iOffset, 4)

        InitSG("SGAL", bySGAL)
        InitSG("SGVL", bySGVL)
        InitSG("SGJC", bySGJC)
        InitSG("SGBR", bySGBR)
        Init_ANIB()

        CopySection(byTRAN, byLight, 0, iOffset)
        CopyBytes(GetBytesFromString_ASCII("ANIP"), byLight, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(0), byLight, 0, iOffset, 4)
        CopySection(byAMAP, byLight, 0, iOffset)
        CopySection(bySCEN, byLight, 0, iOffset)
        CopySection(bySGAL, byLight, 0, iOffset)
        CopySection(bySGVL, byLight, 0, iOffset)
        CopySection(bySGJC, byLight, 0, iOffset)
        CopySection(bySGBR, byLight, 0, iOffset)
        CopySection(byLODT, byLight, 0, iOffset)
        CopySection(byANIB, byLight, 0, iOffset)

        ' Only the bytes from iOffset1 up to here are counted; SHAM is appended afterwards, so it
        ' lies outside this length.
        CopyBytes(BitConverter.GetBytes(iOffset - iOffset1), byLight, 0, iOffset1 - 4, 4) 'Insert file length to beginning of file. 

        MakeSHAD(mr, bySHAM, False)
        CopySection(bySHAM, byLight, 0, iOffset)
        ' The outer length at offset 4 counts everything after the leading 8 bytes of tag and
        ' length.
        CopyBytes(BitConverter.GetBytes(iOffset - 8), byLight, 0, 4, 4)
        Return ""
    End Function

    ''' <summary>
    ''' Writes two fixed 64-byte name slots, the base texture and then its light map, so the section
    ''' length comes to 128.
    ''' </summary>
    Private Sub Make_TEXT_X()
        Dim iOffset As Integer
        Dim sName As String

        sName = "TEXT"
        CopyBytes(GetBytesFromString_ASCII(sName), byTEXT, 0, 0, 4)
        iOffset = 8

        sName = "Lights_Bahr.bmp"
        CopyBytes(GetBytesFromString_ASCII(sName), byTEXT, iOffset, 64)
        sName = "Lights_Bahr_LM.bmp"
        CopyBytes(GetBytesFromString_ASCII(sName), byTEXT, iOffset, 64)

        CopyBytes(BitConverter.GetBytes(iOffset - 8), byTEXT, 4, 4)
    End Sub

    ''' <summary>
    ''' A material is written only when mr.lightSource is 4; for any other value MATE holds just its
    ''' tag and a zero length. With fFSVer 4 the Z bias is appended and the tag at offset 0 is
    ''' rewritten to MAT3.
    ''' </summary>
    Private Sub Make_MATE_X(fFSVer As Integer)
        Dim iOffset As Integer
        Dim mat As New Material
        Dim sName As String

        sName = "MATE"
        CopyBytes(GetBytesFromString_ASCII(sName), byMATE, 0, 0, 4)
        iOffset = 8

        If mr.lightSource = 4 Then
            mat.Flags = &H18608082
            mat.Flags2 = &H108
            mat.Scale_Detail = 0
            mat.Scale_Bump = 0
            mat.Scale_Reflection = 0
            mat.Scale_AmbientLight = 1
            mat.Scale_SpecularMapPower = 0
            mat.Source_Blend = 5
            mat.Destination_Blend = 6
            mat.AlphaTest_Mode = &H5
            mat.AlphaTest_Threshold = 1
            mat.RGBA_Diffuse = "128/128/128/255"
            mat.RGBA_Specular = "255/255/255/255"
            mat.ZBias_Offset = 0

            mat.Specular_Blooom_Floor = 0.9
            mat.SpecularPower = 50
            mat.FinalAlphaMultiply = 1

            ' Fields go out in a fixed order; the diffuse and ambient colours are written as
            ' literal floats, not taken from the RGBA strings set above.
            CopyBytes(BitConverter.GetBytes(mat.Flags), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.Flags2), byMATE, iOffset, 4)

            CopyBytes(BitConverter.GetBytes(0), byMATE, iOffset, 4) 'Pad the SimShade stuff 
            CopyBytes(BitConverter.GetBytes(0), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(0), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(0), byMATE, iOffset, 4)

            CopyBytes(BitConverter.GetBytes(1), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(0), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(0), byMATE, iOffset, 4)

            CopyBytes(BitConverter.GetBytes(0.5F), byMATE, iOffset, 4) 'diffuse
            CopyBytes(BitConverter.GetBytes(0.5F), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(0.5F), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(1.0F), byMATE, iOffset, 4) 'Alpha

            CopyBytes(BitConverter.GetBytes(1.0F), byMATE, iOffset, 4) 'Ambient 
            CopyBytes(BitConverter.GetBytes(1.0F), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(1.0F), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(1.0F), byMATE, iOffset, 4) 'Ambient A 
            CopyBytes(BitConverter.GetBytes(mat.SpecularPower), byMATE, iOffset, 4)

            CopyBytes(BitConverter.GetBytes(mat.Scale_Detail), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.Scale_Bump), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.Scale_Reflection), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.PrecipitationOffset), byMATE, iOffset, 4)

            CopyBytes(BitConverter.GetBytes(mat.Scale_SpecularMapPower), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.Specular_Blooom_Floor), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.Scale_AmbientLight), byMATE, iOffset, 4)

            CopyBytes(BitConverter.GetBytes(mat.Source_Blend), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.Destination_Blend), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.AlphaTest_Mode), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.AlphaTest_Threshold), byMATE, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(mat.FinalAlphaMultiply), byMATE, iOffset, 4)

            If fFSVer = 4 Then
                CopyBytes(BitConverter.GetBytes(mat.ZBias_Offset), byMATE, iOffset, 4)
                sName = "MAT3"
                CopyBytes(GetBytesFromString_ASCII(sName), byMATE, 0, 0, 4)
            End If
        End If

        CopyBytes(BitConverter.GetBytes(iOffset - 8), byMATE, 4, 4)
    End Sub

    ''' <summary>
    ''' Writes two 4x4 float matrices of 64 bytes each, where element index = byte offset / 4; the
    ''' first has 1 at offsets 0, 20, 40 and 60, the diagonal, making an identity.
    ''' </summary>
    Private Sub Make_TRAN_X()
        Dim iBase As Integer
        CopyBytes(GetBytesFromString_ASCII("TRAN"), byTRAN, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(0), byTRAN, 0, 8, 32 * 4) 'Make a blank translation for the base. 
        iBase = 8

        CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iBase + 0, 4)
        CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iBase + 20, 4)
        CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iBase + 40, 4)
        CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iBase + 60, 4)

        ' Second matrix: 1 at elements 0 and 15, 1 at element 6 and -1 at element 9, so it
        ' exchanges the Y and Z axes with one sign flipped.
        iBase += 64
        CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iBase + 0, 4)
        CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iBase + 24, 4)
        CopyBytes(BitConverter.GetBytes(-1.0F), byTRAN, 0, iBase + 36, 4)
        CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iBase + 60, 4)

        iBase += 64
        ' Length is 128, two matrices; AddTo_TRAN appends further matrices after this and copies
        ' from the second one.
        CopyBytes(BitConverter.GetBytes(iBase - 8), byTRAN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Each scene is 8 bytes of four shorts: the next scene index (-1 on the last), -1, iSCEN * 8
    ''' as the byte offset of its 8-byte AMAP entry, and 0. For nScenes 2 this gives (1,-1,0,0) and
    ''' (-1,-1,8,0), length 16.
    ''' </summary>
    Private Sub Make_SCEN_X()
        Dim iBase As Integer
        Dim iSCEN As Integer

        CopyBytes(GetBytesFromString_ASCII("SCEN"), bySCEN, 0, 0, 4)
        iBase = 8

        For iSCEN = 0 To nScenes - 1
            If iSCEN < nScenes - 1 Then
                CopyBytes(BitConverter.GetBytes(iSCEN + 1), bySCEN, 0, iBase, 2)
            Else
                CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iBase, 2)
            End If

            CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iBase, 2)
            CopyBytes(BitConverter.GetBytes(iSCEN * 8), bySCEN, 0, iBase, 2)
            CopyBytes(BitConverter.GetBytes(0), bySCEN, 0, iBase, 2)
        Next
        ' Ends the chain by giving the last entry -1 in both link fields.
        CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iBase - 8 + 0, 2)
        CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iBase - 8 + 2, 2)
        CopyBytes(BitConverter.GetBytes(iBase - 8), bySCEN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' One 8-byte entry per scene: type 1, then the matrix index, here equal to the scene number,
    ''' so scene 0 uses matrix 0 and scene 1 uses matrix 1. AddTo_TRAN later reads the index back
    ''' from bytes 4 and 5 of each entry.
    ''' </summary>
    Private Sub Make_AMAP()
        Dim iBase As Integer
        Dim iTYPE As Integer
        Dim iSCEN As Integer

        CopyBytes(GetBytesFromString_ASCII("AMAP"), byAMAP, 0, 0, 4)
        iBase = 8

        For iSCEN = 0 To nScenes - 1
            iTYPE = 1 'For each main shape 
            CopyBytes(BitConverter.GetBytes(iTYPE), byAMAP, 0, iBase, 4)
            CopyBytes(BitConverter.GetBytes(iSCEN), byAMAP, 0, iBase, 4)
        Next

        CopyBytes(BitConverter.GetBytes(iBase - 8), byAMAP, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Writes the tag, a length of nScenes * 2, and one 2-byte -1 per scene; for two scenes the
    ''' body is 4 bytes. AddTo_SG appends after this body using the stored length.
    ''' </summary>
    Private Sub InitSG(ByVal sName As String, ByRef data() As Byte)
        Dim iOffset As Integer
        Dim iScen As Integer

        iOffset = 0
        CopyBytes(GetBytesFromString_ASCII(sName), data, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(nScenes * 2), data, 0, iOffset, 4)
        For iScen = 0 To nScenes - 1
            CopyBytes(BitConverter.GetBytes(-1), data, 0, iOffset, 2)
        Next
    End Sub

    ''' <summary>
    ''' Builds ANIB around a RIFF chunk: the 4 bytes after the RIFF tag are skipped as its length
    ''' slot, then XANH, type 4 and version 9.2 follow. The RIFF length counts the 12 bytes after
    ''' that slot, and the ANIB length is 20.
    ''' </summary>
    Private Sub Init_ANIB()
        Dim iOffset As Integer
        Dim iOffset1 As Integer
        Dim sName As String

        sName = "ANIB"
        CopyBytes(GetBytesFromString_ASCII(sName), byANIB, 0, 0, 4)
        iOffset = 8

        sName = "RIFF"
        CopyBytes(GetBytesFromString_ASCII(sName), byANIB, 0, iOffset, 4)
        iOffset += 4
        iOffset1 = iOffset

        sName = "XANH"
        CopyBytes(GetBytesFromString_ASCII(sName), byANIB, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(4), byANIB, 0, iOffset, 4) 'Anim type = Visibility Wigwag 
        CopyBytes(BitConverter.GetBytes(9.2F), byANIB, 0, iOffset, 4) 'Version 
        CopyBytes(BitConverter.GetBytes(iOffset - iOffset1), byANIB, 0, iOffset1 - 4, 4)
        CopyBytes(BitConverter.GetBytes(iOffset - 8), byANIB, 0, 4, 4) 'Insert file length to beginning of file. 
    End Sub

    ''' <summary>
    ''' Repeats the same 18 local indices once per listLOD entry; they can stay 0 to 11 because each
    ''' PART gives its own vertex start. With 3 LODs and 2-byte INDE entries the body is 3 * 18 * 2
    ''' = 108 bytes.
    ''' </summary>
    Private Sub Make_INDE()
        Dim len As Integer
        Dim iOffset As Integer

        Dim sName As String
        If fFSVer_Mdl = 4 Then
            sName = "IND3"
            CopyBytes(GetBytesFromString_ASCII(sName), byINDE, 0, 0, 4)
            len = 4
        Else
            sName = "INDE"
            CopyBytes(GetBytesFromString_ASCII(sName), byINDE, 0, 0, 4)
            len = 2
        End If

        iOffset = 8
        For i As Integer = 0 To listLOD.Count - 1
            For j As Integer = 0 To aINDE.Count - 1
                CopyBytes(BitConverter.GetBytes(aINDE(j)), byINDE, iOffset, len)
            Next
        Next
        CopyBytes(BitConverter.GetBytes(CUInt(iOffset - 8)), byINDE, 4, 4)
    End Sub

    ''' <summary>
    ''' Emits one LODE per listLOD entry, each holding its LOD value and one PART per light
    ''' position. listLOD holds decreasing values, so walking it from the end writes the LODEs in
    ''' rising LOD order.
    ''' </summary>
    Private Sub Make_LODT()
        Dim len As Integer
        Dim iOffset As Integer
        Dim sName As String
        Dim iLOD As Integer
        Dim iOffset1 As Integer

        sName = "LODT"
        CopyBytes(GetBytesFromString_ASCII(sName), byLODT, 0, 0, 4)
        iOffset = 8

        iLOD = listLOD.Count - 1 'Descending order 
        ' Do...Loop Until runs the body at least once, so an empty listLOD still yields one LODE
        ' with zero length.
        Do
            sName = "LODE"
            CopyBytes(GetBytesFromString_ASCII(sName), byLODT, 0, iOffset, 4)
            iOffset = iOffset + 4
            ' The 4 bytes skipped before iOffset1 are the LODE length slot. Each body is 4 bytes
            ' of LOD value plus 44 bytes per PART, e.g. 48 for one position.
            iOffset1 = iOffset

            If iLOD >= 0 Then
                len = listLOD(iLOD)
                CopyBytes(BitConverter.GetBytes(CInt(len)), byLODT, iOffset, 4)
                AddPART(iLOD, iOffset)
            End If

            CopyBytes(BitConverter.GetBytes(iOffset - iOffset1), byLODT, iOffset1 - 4, 4)
            iLOD -= 1
        Loop Until iLOD < 0

        CopyBytes(BitConverter.GetBytes(iOffset - 8), byLODT, 4, 4)
    End Sub

    ''' <summary>
    ''' Appends one PART per entry in mr.light.Posn; all are identical: tag, length slot and nine
    ''' integers, giving a stored length of 36.
    ''' </summary>
    Private Sub AddPART(ByVal iLOD As Integer, ByRef iOffset As Integer)
        Dim iLODpart As Integer
        Dim iPosn As Integer
        Dim sName As String

        For iPosn = 0 To mr.light.Posn.Count - 1
            iLODpart = iOffset
            sName = "PART"
            CopyBytes(GetBytesFromString_ASCII(sName), byLODT, 0, iOffset, 4) 'Copy PART tag
            iOffset += 4
            CopyBytes(BitConverter.GetBytes(CInt(1)), byLODT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(CInt(1)), byLODT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(CInt(0)), byLODT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(CInt(0)), byLODT, iOffset, 4)
            ' Steps by 12 per LOD, the vertex count of one AddVertices call; the 18
            ' below matches the length of aINDE.
            CopyBytes(BitConverter.GetBytes(CInt(iLOD * 3 * 4)), byLODT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(CInt(12)), byLODT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(CInt(0)), byLODT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(CInt(18)), byLODT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(CInt(-1)), byLODT, iOffset, 4)
            'This converts iOffset to length to be stored in the earlier slot.
            CopyBytes(BitConverter.GetBytes(iOffset - iLODpart - 8), byLODT, iLODpart + 4, 4)
        Next
    End Sub

    ''' <summary>
    ''' Copies each named section out of an existing model into its buffer; BBOX, RADI, CRAS and
    ''' SHAM are looked up without an enclosing tag, and the rest are looked up with MDLD as the
    ''' enclosing tag.
    ''' </summary>
    Private Sub GetSections_X(ByRef byMdl() As Byte)
        Dim offset As Integer = 0

        CopySection(byMdl, byBBOX, "BBOX", 0)
        CopySection(byMdl, byRADI, "RADI", 0)
        CopySection(byMdl, byCRAS, "CRAS", 0)

        CopySection(byMdl, byTEXT, "TEXT", "MDLD", 0)
        CopySection(byMdl, byMATE, "MATE", "MDLD", 0)

        CopySection(byMdl, byINDE, "INDE", "MDLD", 0)
        CopySection(byMdl, byVERB, "VERB", "MDLD", 0)

        CopySection(byMdl, byANIB, "ANIB", "MDLD", 0)

        CopySection(byMdl, byTRAN, "TRAN", "MDLD", 0)

        CopySection(byMdl, byVISL, "VISL", "MDLD", 0)

        CopySection(byMdl, byAMAP, "AMAP", "MDLD", 0)
        CopySection(byMdl, bySCEN, "SCEN", "MDLD", 0)
        CopySection(byMdl, bySGAL, "SGAL", "MDLD", 0)
        CopySection(byMdl, bySGVL, "SGVL", "MDLD", 0)
        CopySection(byMdl, byLODT, "LODT", "MDLD", 0)

        CopySection(byMdl, bySGJC, "SGJC", "MDLD", 0)
        CopySection(byMdl, bySGBR, "SGBR", "MDLD", 0)
        CopySection(byMdl, byREFL, "REFL", "MDLD", 0)

        CopySection(byMdl, byATTO, "ATTO", "MDLD", 0)

        CopySection(byMdl, bySHAM, "SHAM", 0)
    End Sub

    ''' <summary>
    ''' Finds the highest matrix index already referenced in AMAP and appends one matrix per light
    ''' position from the next index on. It returns that first new index for AddTo_AMAP; with the
    ''' two base entries (0 and 1) it is 2, at byte 2 * 64 + 8 = 136.
    ''' </summary>
    Private Function AddTo_TRAN() As Integer
        Dim iTran As Integer
        Dim iOffset As Integer
        Dim iInsert As Integer

        iTran = 0

        For iOffset = 8 To SectionEnd(byAMAP, 0) Step 8
            If BitConverter.ToInt16(byAMAP, iOffset + 4) > iTran Then iTran = BitConverter.ToInt16(byAMAP, iOffset + 4) 'Figure out the highest TRAN index already existing 
        Next
        iTran += 1

        iInsert = iTran * 64 + 8

        For i As Integer = 0 To mr.light.Posn.Count - 1
            ' Each new matrix starts as a copy of base matrix 1 at offset 72 (8 + 64); the writes
            ' then set its cells with the signs of elements 6 and 9 swapped relative to that copy.
            CopyBytes(byTRAN, byTRAN, 72, iInsert + 0, 64)
            CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iInsert + 0, 4)
            CopyBytes(BitConverter.GetBytes(-1.0F), byTRAN, 0, iInsert + 24, 4)
            CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iInsert + 36, 4)
            CopyBytes(BitConverter.GetBytes(1.0F), byTRAN, 0, iInsert + 60, 4)

            ' Position goes in elements 12 to 14, with z stored negated.
            CopyBytes(BitConverter.GetBytes(mr.light.Posn(i).x), byTRAN, 0, iInsert + 48, 4)
            CopyBytes(BitConverter.GetBytes(mr.light.Posn(i).y), byTRAN, 0, iInsert + 52, 4)
            CopyBytes(BitConverter.GetBytes(-mr.light.Posn(i).z), byTRAN, 0, iInsert + 56, 4)
            iInsert += 64
        Next
        CopyBytes(BitConverter.GetBytes(iInsert - 8), byTRAN, 0, 4, 4)
        Return iTran
    End Function

    ''' <summary>
    ''' Appends one scene per light position and links them in: scene nSCEN's first field points to
    ''' the first new scene, each new scene's second field names the next, and the last is closed
    ''' with -1. For example, with 2 existing scenes and two positions, AddTo_SCEN(1) sets scene 1's
    ''' link to 2, appends (-1,3,16,0) and (-1,-1,24,0), and returns 2.
    ''' </summary>
    Private Function AddTo_SCEN(ByVal nSCEN As Integer) As Integer
        Dim iScen As Integer
        Dim iInsert As Integer

        iInsert = nSCEN * 8 + 8

        CopyBytes(BitConverter.GetBytes(SectionDataSize(bySCEN, 0) \ 8), bySCEN, 0, iInsert + 0, 2) '#blocks 
        iScen = BitConverter.ToInt32(bySCEN, 4) \ 8
        iInsert = BitConverter.ToInt32(bySCEN, 4) + 8

        ' The AMAP offset (iScen + i) * 8 holds only while AMAP has as many entries as SCEN and
        ' gains new ones in the same order, as AddTo_AMAP appends them.
        For i As Integer = 0 To mr.light.Posn.Count - 1
            CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iInsert, 2)
            CopyBytes(BitConverter.GetBytes(iScen + i + 1), bySCEN, 0, iInsert, 2)
            CopyBytes(BitConverter.GetBytes((iScen + i) * 8), bySCEN, 0, iInsert, 2)
            CopyBytes(BitConverter.GetBytes(0), bySCEN, 0, iInsert, 2)
        Next

        CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iInsert - 8 + 0, 2)
        CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iInsert - 8 + 2, 2)
        CopyBytes(BitConverter.GetBytes(iInsert - 8), bySCEN, 0, 4, 4)

        Return iScen
    End Function

    ''' <summary>
    ''' Appends one 8-byte entry per light position with consecutive matrix indices from nTran_New,
    ''' the value AddTo_TRAN returned, so entry i points at the matrix written for position i.
    ''' </summary>
    Private Sub AddTo_AMAP(ByVal nTran_New As Integer, ByVal fLightsource As Integer)
        Dim iType As Integer

        If fLightsource = 2 Then iType = 2 Else iType = 1 'SUBSHAPE if a wigwag, SHAPE_MAIN if not. 
        Dim iInsert As Integer = BitConverter.ToInt32(byAMAP, 4) + 8

        For iScen As Integer = 0 To mr.light.Posn.Count - 1
            CopyBytes(BitConverter.GetBytes(iType), byAMAP, 0, iInsert, 4)
            CopyBytes(BitConverter.GetBytes(nTran_New), byAMAP, 0, iInsert, 4)
            nTran_New += 1
        Next

        CopyBytes(BitConverter.GetBytes(iInsert - 8), byAMAP, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Appends one 2-byte entry per light position, the loop index 0, 1, ... when bEnable is set
    ''' and -1 otherwise, then rewrites the length; two enabled positions add 0 and 1 and grow it by
    ''' 4.
    ''' </summary>
    Private Sub AddTo_SG(ByRef data() As Byte, ByVal nSCEN_New As Integer, ByVal bEnable As Boolean)
        Dim iInsert As Integer = BitConverter.ToInt32(data, 4) + 8
        For iScen As Integer = 0 To mr.light.Posn.Count - 1
            If bEnable Then
                CopyBytes(BitConverter.GetBytes(CShort(iScen)), data, 0, iInsert, 2)
            Else
                CopyBytes(BitConverter.GetBytes(-1), data, 0, iInsert, 2)
            End If
        Next
        CopyBytes(BitConverter.GetBytes(iInsert - 8), data, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Writes one 12-vertex block per LOD into byVERT and records each block's LOD in listLOD; the
    ''' block half-width starts at the light size and grows toward a reach set by the range.
    ''' </summary>
    Private Function Make_VERT(colorNdx As Integer) As Double
        Dim nInc As Integer = 0
        Dim nSize As Single
        Dim ptr As Integer, iNum As Integer
        Dim distNextToCrest As Single
        Dim distFromLast As Single
        Dim distLast As Single

        listLOD.Clear()

        CopyBytes(GetBytesFromString_ASCII("VERT"), byVERT, 0, 0, 12)

        ptr = 8
        ' Only when mr.fFSVer_Mdl is 0 does the section get a 2-byte value, a 2-byte count slot at
        ' iNum and 4 zero bytes before the vertices, plus a closing 2-byte value and the count
        ' nInc (2 per block) after them.
        If mr.fFSVer_Mdl = 0 Then
            CopyBytes(BitConverter.GetBytes(CShort(&HB5)), byVERT, ptr, 2)
            iNum = ptr
            ptr += 2
            CopyBytes(BitConverter.GetBytes(0), byVERT, ptr, 4)
        End If

        nSize = CSng(mr.light.Size_Bahr * 2)

        ' Types other than 8 are scaled by the strip flags: 1 gives 3/4 and 3 gives 5/4, while 0
        ' and 2 leave the size as it is.
        If mr.light.TypeNdx <> 8 And mr.light.TypeNdx <> 8 Then 'OAPI_STROBE = 8 
            Select Case mr.strip.Flags And 3
                Case 1 : nSize *= 3 / 4
                Case 3 : nSize *= 5 / 4
            End Select
        End If

        nSize *= listColor(colorNdx).Light_Size_Mult

        ' dist is the largest half-width; e.g. nSize 2 and Range_NM 10 give 2 * 10 * 1.75 = 35.
        Dim dist As Single = CSng(nSize * mr.light.Range_NM * 1.75F)
        Dim LOD As Integer = 100
        Dim distStart As Single = CSng(nSize)
        distLast = distStart
        distNextToCrest = distLast
        ' Each pass writes a block at half-width distStart, then finds the next half-width. At
        ' most 100 blocks can be made, because LOD falls by at least one per pass.
        While LOD > 0 And distStart < dist
            AddVertices(distStart, ptr, colorNdx)
            nInc += 2
            listLOD.Add(LOD)

            distFromLast = 0
            ' Lowers LOD and sets the gap to sqrt((100 - LOD) / 100) * distStart until the next
            ' size is at least 5% above the current one. With nSize 2: from 2, LOD 99 gives a gap
            ' of 0.2, so the next size is 2.2; from 2.2, LOD 98 gives about 0.311, so the next is
            ' about 2.311.
            While distFromLast + nSize - distNextToCrest < distNextToCrest * 0.05F
                LOD -= 1

                ' Once LOD reaches 1 or the reach is passed, the gap makes distStart exactly dist,
                ' which ends the outer loop with no further block.
                If LOD <= 1 Or distStart + distFromLast > dist Then
                    distFromLast = dist - nSize
                    Exit While
                End If

                distFromLast = CSng((100 - LOD) / 100) 'Start with large gaps, smaller gaps towards the edge of visibility range. 
                distFromLast = CSng(Math.Sqrt(distFromLast))
                distFromLast *= distStart 'greater the distance, larger the increment. 
            End While

            distStart = distFromLast + nSize
            distNextToCrest = distStart

        End While

        If mr.fFSVer_Mdl = 0 Then
            CopyBytes(BitConverter.GetBytes(CShort(&H22)), byVERT, ptr, 2)
            CopyBytes(BitConverter.GetBytes(nInc), byVERT, iNum, 2)
        End If

        CopyBytes(BitConverter.GetBytes(ptr - 8), byVERT, 4, 4)
        Return mr.light.Range_NM * 6 / 2 - 1
    End Function

    ''' <summary>
    ''' Writes 12 vertices of eight floats each (position, normal, texture coordinate), 384 bytes in
    ''' all, forming three squares of half-width nSize centred on the origin in the YZ, XY and XZ
    ''' planes.
    ''' </summary>
    Private Sub AddVertices(ByVal nSize As Single, ByRef iOffset As Integer, ByVal iListColor As Integer)
        Dim x As Single, y As Single, z As Single 'vertex location 
        Dim vx As Single, vy As Single, vz As Single 'normal 
        Dim tx1 As Single, ty1 As Single 'Texture coordinates 
        Dim uMin As Single = listColor(iListColor).Umin
        Dim uMax As Single = listColor(iListColor).Umax
        Dim vMin As Single = listColor(iListColor).Vmin
        Dim vMax As Single = listColor(iListColor).Vmax

        For r As Integer = 0 To 11
            Dim vert As Integer = r Mod 4
            If vert = 0 Then
                Select Case r \ 4
                    Case 0 : x = 0 : y = nSize : z = -nSize : vx = -1 : vy = 0 : vz = 0
                    Case 1 : x = -nSize : y = nSize : z = 0 : vx = 0 : vy = 0 : vz = 1
                    Case 2 : x = -nSize : y = 0 : z = -nSize : vx = 0 : vy = 1 : vz = 0
                End Select
            End If

            ' Order matters here: cases 1 to 3 transform the values left by the previous vertex.
            ' The second corner negates the first, the third flips y (and z in the third square),
            ' and the fourth negates again, so corners 0 and 1 are opposite and get opposite
            ' corners of the colour's U/V rectangle.
            Select Case r Mod 4
                Case 0
                    tx1 = uMax : ty1 = vMax
                Case 1
                    x = -x : y = -y : z = -z
                    tx1 = uMin : ty1 = vMin
                Case 2
                    If r \ 4 = 2 Then z = -z
                    y = -y
                    tx1 = uMin : ty1 = vMax
                Case 3
                    x = -x : y = -y : z = -z
                    tx1 = uMax : ty1 = vMin
            End Select
            CopyBytes(BitConverter.GetBytes(x), byVERT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(y), byVERT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(z), byVERT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(vx), byVERT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(vy), byVERT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(vz), byVERT, iOffset, 4)

            CopyBytes(BitConverter.GetBytes(tx1), byVERT, iOffset, 4)
            CopyBytes(BitConverter.GetBytes(ty1), byVERT, iOffset, 4)
        Next
    End Sub
End Module
End Namespace
