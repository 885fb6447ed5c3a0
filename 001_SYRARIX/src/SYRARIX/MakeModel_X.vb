Namespace SYRARIX
''' <summary>
''' FSX/P3D (MDLX, MDLD layout) counterpart of MakeModel_9: adjusts a base model for one placement
''' and writes the model header. It shares the section buffers of MakeModels, so two builds must not
''' run at once.
''' </summary>
Module MakeModel_X

    Friend Function AdjustBaseModel(ByRef mr As ModelRef, ByRef byMdl() As Byte, ByRef byMdl_Adjusted() As Byte, _
            ByVal bConsolidate As Boolean, ByVal bAttPt As Boolean) As String
        Dim iHeader As Integer
        Dim iOffset As Integer
        Dim nSCEN_AttPt As Integer = -1
        Dim nTRAN_AttPt As Integer = -1
        Dim fBarLength As Single

        AdjustBaseModel = ""
        ' The caller has set fFSVer_Mdl from the model (1 FSX, 4 P3D).
        GetSections(byMdl)
        ' Consolidation is only done when the model has a non-empty REFL (attach point) section.
        bConsolidate = bConsolidate And SectionDataSize(byREFL, 0) > 0
        If bAttPt Or bConsolidate Then
            AdjustBaseModel = GetSceneForAttachpt_FSX(mr, nTRAN_AttPt, nSCEN_AttPt, byAMAP, bySCEN, byREFL)
        End If

        If AdjustBaseModel = "" Then
            'adjust model color
            AdjustColor(mr, byVERB)
            'make new BBOX and get the bar length
            fBarLength = MakeBBOX(mr, byBBOX, bConsolidate)
            MakeSHAD(mr, bySHAM, Not bConsolidate)

            ' Without consolidation the attach point of the base model is not kept, as in the FS9
            ' build, which drops ATTA and ATTO.
            If bConsolidate Then
                Consolidate(mr, fBarLength, nSCEN_AttPt, nTRAN_AttPt)
            Else
                ReDim byREFL(-1)
                ReDim byATTO(-1)
            End If

            ReDim byMdl_Adjusted(-1)
            iOffset = MakeFSXHeader(byMdl_Adjusted, mr.guid.ToString, mr.name, byBBOX, byRADI, byCRAS)
            iHeader = iOffset
            For Each by As Byte() In {byTEXT, byMATE, byINDE, byVERB, byTRAN, byAMAP, bySCEN, bySGAL, bySGVL, bySGJC, bySGBR, byVISL, byLODT, byANIB, byPLAL, byREFL, byATTO}
                CopySection(by, byMdl_Adjusted, 0, iOffset)    'an empty buffer adds nothing
            Next
            'update "MDLD" length; SHAM follows outside it, as MakeLight_Att_X writes it
            CopyBytes(BitConverter.GetBytes(iOffset - iHeader), byMdl_Adjusted, 0, iHeader - 4, 4)
            CopySection(bySHAM, byMdl_Adjusted, 0, iOffset)
            'update file length word
            CopyBytes(BitConverter.GetBytes(iOffset - 8), byMdl_Adjusted, 0, 4, 4)
        End If
    End Function

    Private Sub GetSections(ByRef byMdl() As Byte)
        ' A section the model lacks leaves its buffer empty, so nothing of an earlier model is
        ' carried over.
        CopySection(byMdl, byBBOX, "BBOX", "", 0)
        CopySection(byMdl, byRADI, "RADI", "", 0)
        CopySection(byMdl, byCRAS, "CRAS", "", 0)
        CopySection(byMdl, byTEXT, "TEXT", "MDLD", 0)
        CopySection(byMdl, byMATE, "MATE", "MDLD", 0)
        CopySection(byMdl, byINDE, "INDE", "MDLD", 0)
        CopySection(byMdl, byVERB, "VERB", "MDLD", 0)
        CopySection(byMdl, byTRAN, "TRAN", "MDLD", 0)
        CopySection(byMdl, byAMAP, "AMAP", "MDLD", 0)
        CopySection(byMdl, bySCEN, "SCEN", "MDLD", 0)
        CopySection(byMdl, bySGAL, "SGAL", "MDLD", 0)
        CopySection(byMdl, bySGVL, "SGVL", "MDLD", 0)
        CopySection(byMdl, bySGJC, "SGJC", "MDLD", 0)
        CopySection(byMdl, bySGBR, "SGBR", "MDLD", 0)
        CopySection(byMdl, byVISL, "VISL", "MDLD", 0)
        CopySection(byMdl, byLODT, "LODT", "MDLD", 0)
        CopySection(byMdl, byANIB, "ANIB", "MDLD", 0)
        CopySection(byMdl, byPLAL, "PLAL", "MDLD", 0)
        CopySection(byMdl, byREFL, "REFL", "MDLD", 0)
        CopySection(byMdl, byATTO, "ATTO", "MDLD", 0)
        CopySection(byMdl, bySHAM, "SHAM", "", 0)
    End Sub

    ''' <summary>
    ''' Writes the RIFF/MDLX header, MDLH, MDLG (guid), MDLN (name) and the given BBOX, RADI and CRAS
    ''' sections, then the MDLD tag. Returns the offset just past the MDLD length slot, where the
    ''' model data starts; the caller fills that slot and the RIFF length at offset 4.
    ''' </summary>
    Friend Function MakeFSXHeader(ByRef byMdl() As Byte, ByVal sGuid As String, ByVal sName As String, _
                                  ByRef byBBOX() As Byte, ByRef byRADI() As Byte, ByRef byCRAS() As Byte) As Integer
        Dim iOffset As Integer = 0
        Dim iName As Integer

        CopyBytes(GetBytesFromString_ASCII("RIFF"), byMdl, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(0), byMdl, 0, iOffset, 4)
        CopyBytes(GetBytesFromString_ASCII("MDLX"), byMdl, 0, iOffset, 4)
        ' MDLH: header size, then flags and reserved words left 0.
        CopyBytes(GetBytesFromString_ASCII("MDLH"), byMdl, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(8), byMdl, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(0), byMdl, 0, iOffset, 8)
        CopyBytes(GetBytesFromString_ASCII("MDLG"), byMdl, 0, iOffset, 4)
        CopyBytes(BitConverter.GetBytes(16), byMdl, 0, iOffset, 4)
        CopyBytes(New Guid(sGuid).ToByteArray, byMdl, 0, iOffset, 16)
        ' The name is null-terminated and padded to a 4-byte boundary.
        CopyBytes(GetBytesFromString_ASCII("MDLN"), byMdl, 0, iOffset, 4)
        iOffset += 4
        iName = iOffset
        CopyBytes(GetBytesFromString_ASCII(sName), byMdl, 0, iOffset, sName.Length)
        CopyBytes(BitConverter.GetBytes(0), byMdl, 0, iOffset, 4 - (sName.Length Mod 4))
        CopyBytes(BitConverter.GetBytes(iOffset - iName), byMdl, 0, iName - 4, 4)

        CopySection(byRADI, byMdl, 0, iOffset)
        CopySection(byBBOX, byMdl, 0, iOffset)
        CopySection(byCRAS, byMdl, 0, iOffset)

        CopyBytes(GetBytesFromString_ASCII("MDLD"), byMdl, 0, iOffset, 4)
        Return iOffset + 4
    End Function

    ''' <summary>
    ''' Gives the model one attach point per light offset (or, for type 4, per post and head). The
    ''' attach scene of the base model takes the first point; each further point gets a copy of its
    ''' TRAN matrix moved along x, an AMAP entry and a sibling scene. REFL and ATTO are rebuilt.
    ''' </summary>
    Private Sub Consolidate(ByRef mr As ModelRef, ByVal lenBar As Single, ByVal nSCEN_AttPt As Integer, ByVal nTRAN_AttPt As Integer)
        Dim listAttPt As New List(Of AttPt)
        Dim attpt As AttPt
        Dim nPosts As Integer = 0
        Dim post As ModelRef
        Dim iModel_Base As Integer, iModel_Head As Integer
        Dim iIndex As Integer
        Dim iTRAN As Integer, iAMAP As Integer, iSCEN As Integer, iREFL As Integer
        Dim iTRAN_Src As Integer, iSCEN_Rec As Integer, iOffset As Integer
        Dim nSCEN_First As Integer    'index of the first scene added
        Dim nSibling As Integer, nParent As Integer
        Dim sName As String

        If mr.light.TypeNdx = 4 Then
            SetSupportBarLength(lenBar)
            ' Posts every 2.5 m, then one head per light, as in the FS9 build.
            nPosts = CInt(Fix(lenBar / SPACING_POST)) + 1
            post = mr.DeepCopy
            post.name = mr.light.BaseModel & "_Post"
            iModel_Base = listModelRef.BinarySearch(post, New Compare_ModelRef)
            post.light.BaseModel = mr.light.BaseModel & "_Head"
            post.name = MakeModelName(post, False)
            iModel_Head = listModelRef.BinarySearch(post, New Compare_ModelRef)
            For iIndex = 0 To nPosts - 1
                attpt = New AttPt
                If iModel_Base >= 0 Then attpt.guid = listModelRef(iModel_Base).guid
                attpt.post = True
                attpt.Offset.x = -lenBar / 2 + lenBar / (nPosts * 2) * ((iIndex * 2) + 1)
                listAttPt.Add(attpt)
            Next
            For iIndex = 0 To Math.Min(mr.p.Qty_Lights, mr.listOffsets.Count) - 1
                attpt = New AttPt
                If iModel_Head >= 0 Then attpt.guid = listModelRef(iModel_Head).guid
                attpt.Offset = mr.listOffsets(iIndex)
                listAttPt.Add(attpt)
            Next
        Else
            For iIndex = 0 To mr.listOffsets.Count - 1
                ' Placements with flag &H1000 get no attach point.
                If iIndex >= mr.strip.Placements.Count OrElse (mr.strip.Placements(iIndex).Flags And &H1000) = 0 Then
                    attpt = New AttPt
                    attpt.guid = mr.guid_Att
                    attpt.Offset = mr.listOffsets(iIndex)
                    listAttPt.Add(attpt)
                End If
            Next
        End If
        If listAttPt.Count = 0 Then Return

        ' The matrix of the attach scene is the template; a scene with no matrix uses identity.
        iTRAN = SectionLength(byTRAN, 0)
        If iTRAN < 8 Then
            CopyBytes(GetBytesFromString_ASCII("TRAN"), byTRAN, 0, 0, 4)
            iTRAN = 8
        End If
        If nTRAN_AttPt < 0 Then
            nTRAN_AttPt = (iTRAN - 8) \ 64
            CopyBytes(BitConverter.GetBytes(0), byTRAN, 0, iTRAN, 64)
            For iIndex = 0 To 3
                CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iTRAN - 64 + iIndex * 20, 4)
            Next
        End If
        iTRAN_Src = 8 + nTRAN_AttPt * 64
        iSCEN_Rec = 8 + nSCEN_AttPt * 8
        nSibling = BitConverter.ToInt16(bySCEN, iSCEN_Rec + 2)
        nParent = BitConverter.ToInt16(bySCEN, iSCEN_Rec + 6)
        CopyBytes(BitConverter.GetBytes(listAttPt(0).Offset.x), byTRAN, 0, iTRAN_Src + 48, 4)

        iAMAP = SectionLength(byAMAP, 0)
        iSCEN = SectionLength(bySCEN, 0)
        nSCEN_First = (iSCEN - 8) \ 8
        For iIndex = 1 To listAttPt.Count - 1
            ' New matrix: copy of the attach matrix with this point's x.
            iOffset = iTRAN_Src
            CopyBytes(byTRAN, byTRAN, iOffset, iTRAN, 64)
            CopyBytes(BitConverter.GetBytes(listAttPt(iIndex).Offset.x), byTRAN, 0, iTRAN - 16, 4)
            ' AMAP entry: type 1 (shape) and the new matrix index.
            CopyBytes(BitConverter.GetBytes(1), byAMAP, 0, iAMAP, 4)
            CopyBytes(BitConverter.GetBytes((iTRAN - 8) \ 64 - 1), byAMAP, 0, iAMAP, 4)
            ' Scene: no child, linked in as the next sibling, same parent.
            CopyBytes(BitConverter.GetBytes(CShort(-1)), bySCEN, 0, iSCEN + 0, 2)
            If iIndex < listAttPt.Count - 1 Then
                CopyBytes(BitConverter.GetBytes(CShort((iSCEN - 8) \ 8 + 1)), bySCEN, 0, iSCEN + 2, 2)
            Else
                CopyBytes(BitConverter.GetBytes(CShort(nSibling)), bySCEN, 0, iSCEN + 2, 2)
            End If
            CopyBytes(BitConverter.GetBytes(CShort(iAMAP - 16)), bySCEN, 0, iSCEN + 4, 2)
            CopyBytes(BitConverter.GetBytes(CShort(nParent)), bySCEN, 0, iSCEN + 6, 2)
            If iIndex = 1 Then CopyBytes(BitConverter.GetBytes(CShort(nSCEN_First)), bySCEN, 0, iSCEN_Rec + 2, 2)
            iSCEN += 8
        Next
        CopyBytes(BitConverter.GetBytes(iTRAN - 8), byTRAN, 0, 4, 4)
        CopyBytes(BitConverter.GetBytes(iAMAP - 8), byAMAP, 0, 4, 4)
        CopyBytes(BitConverter.GetBytes(iSCEN - 8), bySCEN, 0, 4, 4)

        ' REFL and ATTO: one named point per attach point, posts first, as AddTo_ATTA names them.
        ReDim byREFL(-1)
        ReDim byATTO(-1)
        CopyBytes(GetBytesFromString_ASCII("REFL"), byREFL, 0, 0, 4)
        CopyBytes(GetBytesFromString_ASCII("ATTO"), byATTO, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(0), byATTO, 0, 4, 4)
        iREFL = 8
        For iIndex = 0 To listAttPt.Count - 1
            If iIndex < nPosts Then
                sName = "attachpt_Post_" & (iIndex + 1).ToString
            Else
                sName = "attachpt_Head_" & (iIndex - nPosts + 1).ToString
            End If
            iSCEN_Rec = If(iIndex = 0, nSCEN_AttPt, nSCEN_First + iIndex - 1)
            CopyBytes(GetBytesFromString_ASCII("REFP"), byREFL, 0, iREFL, 4)
            CopyBytes(BitConverter.GetBytes(8 + sName.Length + 1), byREFL, 0, iREFL, 4)
            CopyBytes(BitConverter.GetBytes(iSCEN_Rec), byREFL, 0, iREFL, 4)
            CopyBytes(BitConverter.GetBytes(sName.Length + 1), byREFL, 0, iREFL, 4)
            CopyBytes(GetBytesFromString_ASCII(sName), byREFL, 0, iREFL, -1)
            CopyBytes(BitConverter.GetBytes(0), byREFL, 0, iREFL, 1)
            If Not listAttPt(iIndex).guid.Equals(Guid.Empty) Then Make_ATTO_Base(sName, listAttPt(iIndex).guid, byATTO)
        Next
        CopyBytes(BitConverter.GetBytes(iREFL - 8), byREFL, 0, 4, 4)
    End Sub

    Private Sub SetSupportBarLength(ByVal lenBar As Single)
        Dim iBuffer As Integer = 8
        Dim iEnd As Integer
        Dim iVERB_End As Integer = SectionEnd(byVERB, 0)    'only x values change, not the length
        Dim fValue As Single = (lenBar / 2) + BAR_EXTENSION

        ' Every vertex x of each VERT buffer in VERB is set to plus or minus the half bar length,
        ' sign kept, as the FS9 build does with its single buffer.
        Do While iBuffer < iVERB_End
            If GetStringFromBytes(byVERB, iBuffer, 4).Equals("VERT") Then
                iEnd = SectionEnd(byVERB, iBuffer)
                For iOffset As Integer = iBuffer + 8 To iEnd - 31 Step 32
                    CopyBytes(BitConverter.GetBytes(fValue * Math.Sign(BitConverter.ToSingle(byVERB, iOffset))), byVERB, 0, iOffset, 4)
                Next
                iBuffer = iEnd
            End If
            iBuffer += 1
        Loop
    End Sub

End Module
End Namespace
