' Rewrites a compiled model buffer into a new RIFF model image: it splits the input into section
' buffers, edits them in place, and writes them back out in a fixed order behind a freshly built
' header. AdjustBaseModel drives the whole process. It can optionally add a "day-glo" texture
' together with assembled lens code (AddDayGlo, ScanBGLSection, WigwagLens, GetTexture,
' AddBGLSection), and it can optionally consolidate attach points into extra ANIC, TRAN, SCEN,
' ATTA and ATTO entries (Consolidate and the AddTo_ helpers). The module-level fields carry
' texture and material indexes, the generated texture code and the ANIC record table from one step
' to the next, so the calls must run in the order AdjustBaseModel uses.
Namespace SYRARIX
Module MakeModel_9
    ''' <summary>
    ''' Index of the base-model texture that the day-glo texture is cloned from; AddDayGlo sets it,
    ''' and -1 means none was found.
    ''' </summary>
    Private iTEXT_Base As Integer
    ''' <summary>
    ''' Material index read from the matching material opcode in ScanBGLSection, then reused by
    ''' GetTexture and WigwagLens.
    ''' </summary>
    Private iMATL_Lens As Integer
    ''' <summary>
    ''' Index of the appended day-glo texture record, equal to the old texture count; -1 means no
    ''' texture was added, and ScanBGLSection then leaves material opcodes untouched.
    ''' </summary>
    Private iTEXT_DayGlo As Integer
    Private mr As ModelRef
    Dim byHeader() As Byte = {}
    ''' <summary>
    ''' Generated BGL block that ScanBGLSection or WigwagLens fills; AddBGLSection inserts it, and
    ''' AdjustBaseModel clears it at the start of each call.
    ''' </summary>
    Dim byGetTexture() As Byte = {}
    ''' <summary>
    ''' AddTo_ANIC rebuilds this list and the next one in step: the byte size and the section offset
    ''' of every ANIC record, indexed by record number, which AddTo_TRAN and AddTo_SCEN then read.
    ''' </summary>
    Private listANIC_Size As List(Of Integer) = New List(Of Integer)
    Private listANIC_Offset As List(Of Integer) = New List(Of Integer)


    ''' <summary>
    ''' Returns "" on success and an error message otherwise; byMdl_Adjusted is written only when no
    ''' error occurred. Flow: split sections, optionally inject day-glo/ASM code into the BGL
    ''' section, then recolour, rebuild BBOX/SHAD, write the header and copy sections back in order.
    ''' </summary>
    Friend Function AdjustBaseModel(ByRef mr_ As ModelRef, ByRef byMdl() As Byte, ByRef byMdl_Adjusted() As Byte, _
            ByVal bConsolidate As Boolean, ByVal bAttPt As Boolean) As String
        Dim nOffset_FS9_Header As Integer
        Dim iDataStart As Integer
        Dim iBGL As Integer
        Dim iNode As Integer
        Dim byASM() As Byte = {}
        Dim sASM As String
        Dim sASM_List As List(Of String) = New List(Of String)
        Dim listComment As List(Of String) = New List(Of String)
        Dim listAdjust As List(Of Integer) = New List(Of Integer)
        Dim listAttPt As List(Of AttPt) = New List(Of AttPt)
        Dim iSCEN_AttPt As Integer

        'copy model defintions
        mr = mr_

        ' mr is a module copy shared by the helpers, so its model-version field is reset on every
        ' call before any helper reads it.
        mr.fFSVer_Mdl = 0
        byGetTexture = {}
        AdjustBaseModel = ""
        GetSections(byMdl)
        ' Consolidation is skipped when the model has no attach-point data, even if the caller
        ' asked for it.
        bConsolidate = bConsolidate And SectionDataSize(byATTA, 0) > 0
        ' A non-empty result from the attach-point lookup is treated as an error and skips every
        ' later step.
        If bAttPt Then
            AdjustBaseModel = GetSceneForAttachpt_FS9(mr, iSCEN_AttPt, byATTA)
        End If

        'if adding a "day-glo" texture, do that here
        If AdjustBaseModel = "" Then
            ' Reset first so that, when bPCL is off, ScanBGLSection-style code sees "no day-glo"
            ' and later steps do not reuse a previous call's index.
            iTEXT_DayGlo = -1
            If MakeLibrary.bPCL Then
                If AddDayGlo(mr) Then
                    iBGL = ScanBGLSection(mr, byBGL, listAdjust)
                    ' ScanBGLSection returns the offset of the light-set opcode, or -1 when it
                    ' found none or when wigwag code failed to compile; anything not above zero is
                    ' reported as an unreadable model.
                    If iBGL > 0 Then
                        ' The node argument becomes 1 only when texture code was generated during
                        ' the scan.
                        If byGetTexture.Length > 0 Then
                            iNode = 1
                        Else
                            iNode = 0
                        End If
                        makeLightASM(mr, listComment, iNode)
                        sASM_List.AddRange(LocalVars(mr))
                        If iTEXT_DayGlo >= 0 Then
                            sASM_List.Add("    SETWRD 2, 0")
                        End If
                        ' Bit 32 (&H20) of the strip flags decides whether MakePCL_9 code is
                        ' appended to the assembly.
                        If (mr.strip.Flags And 32) <> 0 Then
                            sASM_List.AddRange(MakePCL_9(mr, 0))
                        End If
                        ' The label is added last so it follows all generated code in the assembly
                        ' listing.
                        sASM_List.Add(vbCrLf & "drawBGLLight" & " label word")

                        'compile ASM file
                        sASM = Application.StartupPath & "\Work\temp"
                        ' Short-circuit order matters: the .mdl is read only after writing and
                        ' compiling succeeded, and a read of zero bytes also counts as failure;
                        ' any compiler text left in AdjustBaseModel is shown before the generic
                        ' message replaces it.
                        If Not (WriteTextFile_List(sASM & ".asm", sASM_List) AndAlso CompileASM(sASM & ".asm", AdjustBaseModel)) OrElse _
                                ReadDataFile(sASM & ".mdl", byASM, 0L, -1, True) <= 0 Then
                            If AdjustBaseModel <> "" Then
                                FS_Airfield_Lights.MsgBox_List.MultiLineMsg(AdjustBaseModel, "", "Errors/Compiler Output")
                            End If
                            AdjustBaseModel = "Unable to add ""day-glo"" or other ASM code"
                        End If
                    Else
                        AdjustBaseModel = "Unable to interpret .mdl file"
                    End If
                Else
                    AdjustBaseModel = "Unable to add ""day-glo"" texture"
                End If
            End If
        End If

        ' Everything below runs only when no earlier step failed, so byMdl_Adjusted is left
        ' untouched on error.
        If AdjustBaseModel = "" Then
            'adjust model color
            AdjustColor(mr, byVERT)
            'make new BBOx and get radius
            Dim BboxRadius As Single = MakeBBOX(mr, byBBOX, bConsolidate)
            MakeSHAD(mr, bySHAD, Not bConsolidate)
            ' MakeFS9Header returns the offset just past the EXTE tag and its 4-byte length slot;
            ' that offset is kept in nOffset_FS9_Header so the slot can be filled once the total
            ' data size is known.
            iDataStart = MakeFS9Header(mr, byMdl_Adjusted, GetMdlRadius(byMdl), byBBOX, bySHAD, False)

            nOffset_FS9_Header = iDataStart

            CopySection(byTEXT, byMdl_Adjusted, 0, iDataStart)
            CopySection(byMATE, byMdl_Adjusted, 0, iDataStart)
            ' The value MakeBBOX returned is passed to Consolidate as the support-bar length, and
            ' Consolidate may rewrite byVERT, so it must run before VERT is copied out.
            If bConsolidate Then
                Consolidate(mr, BboxRadius, iSCEN_AttPt)
            ElseIf bAttPt Then
                EliminateSceneForAttachpt(iSCEN_AttPt)
            End If
            ' Section order after MATE is fixed; each CopySection call appends at iDataStart,
            ' which the following calls continue from.
            CopySection(byVERT, byMdl_Adjusted, 0, iDataStart)
            ' The output start offset is passed as AddBGLSection's section start and the scanned
            ' light-set offset as its insertion point; the returned value is the new end of data.
            iDataStart = AddBGLSection(mr, byBGL, byMdl_Adjusted, iDataStart, iBGL, byASM, listAdjust)
            CopySection(byTRAN, byMdl_Adjusted, 0, iDataStart)
            CopySection(byANIP, byMdl_Adjusted, 0, iDataStart)
            ' ANIC is written immediately before SCEN because AddTo_SCEN stores each scene's ANIC
            ' link as a distance that assumes this adjacency.
            CopySection(byANIC, byMdl_Adjusted, 0, iDataStart)
            CopySection(bySCEN, byMdl_Adjusted, 0, iDataStart)
            ' ATTA and ATTO are written only when consolidating, so without consolidation the
            ' output carries no attach-point sections.
            If bConsolidate Then
                CopySection(byATTA, byMdl_Adjusted, 0, iDataStart)
                CopySection(byATTO, byMdl_Adjusted, 0, iDataStart)
            End If
            'update "DATA" section header
            CopyBytes(System.BitConverter.GetBytes(iDataStart - nOffset_FS9_Header), byMdl_Adjusted, 0, nOffset_FS9_Header - 4, 4)
            'udpate file length word
            CopyBytes(System.BitConverter.GetBytes(iDataStart - 8), byMdl_Adjusted, 0, 4, 4)
        End If
    End Function

    ''' <summary>
    ''' Splits the model into the section buffers that the rest of this module edits; all sections
    ''' except BBOX and SHAD are searched under the EXTE section.
    ''' </summary>
    Private Sub GetSections(ByRef byMdl() As Byte)
        CopySection(byMdl, byBBOX, "BBOX", 0)
        CopySection(byMdl, byTEXT, "TEXT", "EXTE", 0)
        CopySection(byMdl, byMATE, "MATE", "EXTE", 0)
        CopySection(byMdl, byVERT, "VERT", "EXTE", 0)
        CopySection(byMdl, byBGL, "BGL ", "EXTE", 0)
        CopySection(byMdl, byTRAN, "TRAN", "EXTE", 0)
        CopySection(byMdl, byANIP, "ANIP", "EXTE", 0)
        CopySection(byMdl, byANIC, "ANIC", "EXTE", 0)
        CopySection(byMdl, bySCEN, "SCEN", "EXTE", 0)
        CopySection(byMdl, byATTA, "ATTA", "EXTE", 0)
        CopySection(byMdl, bySHAD, "SHAD", 0)
    End Sub

    ''' <summary>
    ''' Unlinks scene nSCEN from the scene chain: it reads the scene's own next word (offset +4) and
    ''' redirects the first record whose +4 or +2 word points at nSCEN to that next scene. Scene
    ''' records are 12 bytes starting at offset 10.
    ''' </summary>
    Private Sub EliminateSceneForAttachpt(ByVal nSCEN As Integer)
        Dim iOffset As Integer
        Dim iSCEN_Keep As Integer
        Dim iSCEN_Change As Integer
        Dim nSCEN_num As Integer

        'find scene containing attachpt and set scene to elimintate
        nSCEN_num = SectionEnd(bySCEN, 0)
        ' The first loop only finds the target record; it must finish before the second loop uses
        ' iSCEN_Keep.
        For iOffset = 10 To nSCEN_num Step 12
            If System.BitConverter.ToInt16(bySCEN, iOffset + 0) = nSCEN Then
                iSCEN_Keep = System.BitConverter.ToInt16(bySCEN, iOffset + 4)
                iSCEN_Change = iOffset
                Exit For
            End If
        Next

        'update any "next" words to delete scene
        For iOffset = 10 To nSCEN_num Step 12
            ' Only the first referencing record is changed, and a +4 match is checked before a +2
            ' match within the same record.
            If System.BitConverter.ToInt16(bySCEN, iOffset + 4) = nSCEN Then
                CopyBytes(System.BitConverter.GetBytes(iSCEN_Keep), bySCEN, 0, iOffset + 4, 2)
                Exit For
            ElseIf System.BitConverter.ToInt16(bySCEN, iOffset + 2) = nSCEN Then
                CopyBytes(System.BitConverter.GetBytes(iSCEN_Keep), bySCEN, 0, iOffset + 2, 2)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the RIFF header, an MDLH chunk with the given radius, and an ISFT chunk holding the
    ''' model name, then copies BBOX and SHAD and opens the EXTE section. Consecutive writes share
    ''' iOffset, so the layout relies on CopyBytes moving it forward past each field.
    ''' </summary>
    Friend Function MakeFS9Header(ByRef mr As ModelRef, ByRef byMdl() As Byte, _
                            ByVal nRadius As Integer, ByRef byBBOX() As Byte, ByRef bySHAD() As Byte, ByVal bAddLightToName As Boolean) As Integer
        Dim iName As Integer
        Dim sModelName As String
        Dim iOffset As Integer

        'make FS9 header
        CopyBytes(GetBytesFromString_ASCII("RIFF"), byMdl, 0, 0, 4)
        ' Bytes 4 to 7 are left for the RIFF size, which AdjustBaseModel fills as total length
        ' minus 8.
        iOffset = 8
        CopyBytes(GetBytesFromString_ASCII("MDL9"), byMdl, 0, iOffset, 4)
        CopyBytes(GetBytesFromString_ASCII("MDLH"), byMdl, 0, iOffset, 4)
        CopyBytes(System.BitConverter.GetBytes(36), byMdl, 0, iOffset, 4)
        CopyBytes(System.BitConverter.GetBytes(32), byMdl, 0, iOffset, 4)
        CopyBytes(System.BitConverter.GetBytes(0), byMdl, 0, iOffset, 8)
        CopyBytes(System.BitConverter.GetBytes(nRadius), byMdl, 0, iOffset, 4)
        CopyBytes(System.BitConverter.GetBytes(0), byMdl, 0, iOffset, 8)
        CopyBytes(System.BitConverter.GetBytes(152), byMdl, 0, iOffset, 4)
        CopyBytes(GetBytesFromString_ASCII("FS80"), byMdl, 0, iOffset, 4)
        CopyBytes(System.BitConverter.GetBytes(&H900), byMdl, 0, iOffset, 4)
        CopyBytes(GetBytesFromString_ASCII("ISFT"), byMdl, 0, iOffset, 4)
        ' Skips the 4-byte ISFT length slot; its value is written below once the name and any pad
        ' byte have been placed.
        iOffset += 4
        iName = iOffset
        sModelName = mr.name
        ' AdjustBaseModel passes False, so the suffix is added only for other callers; lightSource
        ' 1 gives "_BGL LIGHT" and any other value gives "_Effect".
        If bAddLightToName Then
            If mr.lightSource = 1 Then
                sModelName += "_BGL LIGHT"
            Else
                sModelName += "_Effect"
            End If
        End If
        CopyBytes(GetBytesFromString_ASCII(sModelName), byMdl, 0, iOffset, sModelName.Length)
        ' RIFF chunks are word aligned, so an odd end gets one zero pad byte, which is counted in
        ' the ISFT length.
        If (iOffset And 1) > 0 Then
            CopyBytes(System.BitConverter.GetBytes(0), byMdl, 0, iOffset, 1)
        End If
        'reset data section length (different now)
        CopyBytes(System.BitConverter.GetBytes(iOffset - iName), byMdl, 0, iName - 4, 4)

        'end FS9 section
        Call CopySection(byBBOX, byMdl, 0, iOffset)
        Call CopySection(bySHAD, byMdl, 0, iOffset)
        CopyBytes(GetBytesFromString_ASCII("EXTE"), byMdl, 0, iOffset, 4)
        ' Adds 4 to skip the EXTE length slot, which the caller fills at the returned value minus
        ' 4.
        Return iOffset + 4
    End Function

    ''' <summary>
    ''' Moves every vertex x to plus or minus half the bar length plus 0.15 while keeping its sign;
    ''' for example lenBar 6 gives 3.15, so x = -1 becomes -3.15, and x = 0 stays 0 because
    ''' Math.Sign gives 0. Vertex records are 32 bytes starting at offset 16.
    ''' </summary>
    Private Sub SetSupportBarLength(ByVal lenBar As Single)
        Dim iOffset As Integer
        Dim fValue As Single

        fValue = (lenBar / 2) + 0.15F
        For iOffset = 16 To SectionEnd(byVERT, 0) - 8 Step 32
            CopyBytes(System.BitConverter.GetBytes(fValue * Math.Sign(System.BitConverter.ToSingle(byVERT, iOffset + 0))), byVERT, 0, iOffset + 0, 4)
        Next
    End Sub

    ''' <summary>
    ''' Builds the attach-point list and then extends ANIC, TRAN, SCEN and ATTA/ATTO for it. For
    ''' light type 4 the list holds evenly spaced posts followed by one head per light; otherwise it
    ''' holds one entry per placement that lacks flag &amp;H1000.
    ''' </summary>
    Private Sub Consolidate(ByRef mr As ModelRef, ByVal lenbar As Single, ByVal nSCEN_AttPt As Integer)
        Dim listAttPt As List(Of AttPt) = New List(Of AttPt)
        Dim attpt As AttPt
        Dim iIndex As Integer
        Dim nPosts As Integer
        Dim iModel_Base As Integer, iModel_Head As Integer
        Dim post As ModelRef
        Dim nSCEN_Next As Integer, nTRAN_Next As Integer

        'add attachpts
        If mr.light.TypeNdx = 4 Then
            'adjust support bar length
            SetSupportBarLength(lenbar)

            'add posts
            nPosts = CInt(Fix(lenbar / 2.5F)) + 1
            ' The deep copy lets the post and head lookups change the name and base model without
            ' altering mr.
            post = mr.DeepCopy
            post.light.TypeNdx = 4
            post.name = mr.light.BaseModel & "_Post"
            ' BinarySearch needs listModelRef to be sorted by Compare_ModelRef; the returned
            ' indexes are used directly, so both the _Post and the _Head models must be present.
            iModel_Base = listModelRef.BinarySearch(post, New Compare_ModelRef)
            post.light.BaseModel = mr.light.BaseModel & "_Head"
            post.name = MakeModelName(post, False)
            iModel_Head = listModelRef.BinarySearch(post, New Compare_ModelRef)
            ' Posts sit at the centres of equal slots: lenbar 6 gives nPosts = Fix(2.4) + 1 = 3
            ' and dx = 1, so x = -3 + 1, 3 and 5, which are -2, 0 and 2.
            Dim dx_posts As Single = lenbar / (nPosts * 2)
            Dim xfirst As Single = -lenbar / 2
            For iIndex = 0 To nPosts - 1
                attpt = New AttPt
                attpt.guid = listModelRef(iModel_Base).guid
                attpt.post = True
                attpt.Offset.x = xfirst + dx_posts * ((iIndex * 2) + 1)
                listAttPt.Add(attpt)
            Next
            ' Heads follow the posts so that AddTo_ATTA can name entries below nPosts as posts and
            ' the rest as heads.
            For iIndex = 0 To mr.p.Qty_Lights - 1
                attpt = New AttPt
                attpt.guid = listModelRef(iModel_Head).guid
                attpt.post = False
                attpt.Offset = mr.listOffsets(iIndex)
                listAttPt.Add(attpt)
            Next
        Else
            ' nPosts stays 0 on this path, so every ATTA name becomes a "Head" entry.
            For iIndex = 0 To mr.listOffsets.Count - 1
                If (mr.strip.Placements(iIndex).Flags And &H1000) = 0 Then
                    attpt = New AttPt
                    attpt.guid = mr.guid_Att
                    attpt.post = False
                    attpt.Offset = mr.listOffsets(iIndex)
                    listAttPt.Add(attpt)
                End If
            Next
        End If

        'add animations and scenery
        nSCEN_Next = System.BitConverter.ToInt16(bySCEN, 8)
        ' The count at SCEN offset 8 is the first free scene number, and the highest existing
        ' transform index plus one is the first free TRAN index.
        nTRAN_Next = GetHighestTRAN() + 1
        ' Order matters: AddTo_ANIC rebuilds the ANIC offset and size lists that AddTo_TRAN and
        ' AddTo_SCEN read.
        AddTo_ANIC(listAttPt, nTRAN_Next)
        AddTo_TRAN(listAttPt, nSCEN_AttPt)
        AddTo_SCEN(listAttPt, nSCEN_AttPt, nSCEN_Next)

        'add attachpts
        byATTO = {}
        ' byATTO is emptied just before AddTo_ATTA so that each attach point's ATTO entry is
        ' appended to a fresh buffer.
        AddTo_ATTA(listAttPt, nSCEN_AttPt, nSCEN_Next, nPosts)
    End Sub

    ''' <summary>
    ''' Scans 6-byte ANIC records from offset 8 while the first byte is &amp;HC6 and returns the
    ''' largest of their two index words; it stops at the first other record and returns 0 when
    ''' there are none.
    ''' </summary>
    Private Function GetHighestTRAN() As Integer
        Dim iOffset As Integer

        GetHighestTRAN = 0
        For iOffset = 8 To SectionEnd(byANIC, 0) Step 6
            If byANIC(iOffset) = &HC6 Then
                If System.BitConverter.ToInt16(byANIC, iOffset + 2) > GetHighestTRAN Then
                    GetHighestTRAN = System.BitConverter.ToInt16(byANIC, iOffset + 2)
                End If
                If System.BitConverter.ToInt16(byANIC, iOffset + 4) > GetHighestTRAN Then
                    GetHighestTRAN = System.BitConverter.ToInt16(byANIC, iOffset + 4)
                End If
            Else
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Appends one 6-byte record per extra attach point (Count - 1 records, because the first
    ''' attach point reuses the existing scene), each naming transform nTRAN_Next + i twice, and
    ''' then updates the section length.
    ''' </summary>
    Private Sub AddTo_ANIC(ByVal listAttPt As List(Of AttPt), ByVal nTRAN_Next As Integer)
        Dim nBytes As Integer
        Dim iSize As Integer
        Dim iOffset As Integer
        Dim iIndex As Integer

        'update operaions
        nBytes = SectionLength(byANIC, 0)
        ' Example: three attach points with nTRAN_Next 5 append records for transforms 5 and 6.
        For iIndex = 0 To listAttPt.Count - 2
            CopyBytes(System.BitConverter.GetBytes(CShort(&HC6)), byANIC, 0, nBytes + 0, 2)
            CopyBytes(System.BitConverter.GetBytes(nTRAN_Next + iIndex), byANIC, 0, nBytes + 2, 2)
            CopyBytes(System.BitConverter.GetBytes(nTRAN_Next + iIndex), byANIC, 0, nBytes + 4, 2)
            nBytes += 6
        Next
        ' SectionLength is the whole section including the 8-byte header, so the stored length is
        ' the end offset minus 8.
        CopyBytes(System.BitConverter.GetBytes(CInt(nBytes - 8)), byANIC, 0, 4, 4)

        'figure offsets to each ANIC operation
        listANIC_Offset.Clear()
        listANIC_Size.Clear()
        ' Step 0 turns off automatic stepping; the loop advances by each record's size, 6 for &HC6
        ' records and 32 for &HC3 records.
        For iOffset = 8 To SectionEnd(byANIC, 0) Step 0
            If System.BitConverter.ToInt16(byANIC, iOffset) = &HC6 Then
                iSize = 6
            ElseIf System.BitConverter.ToInt16(byANIC, iOffset) = &HC3 Then
                iSize = 32
            End If
            listANIC_Size.Add(iSize)
            listANIC_Offset.Add(iOffset)
            iOffset = iOffset + iSize
        Next
    End Sub

    ''' <summary>
    ''' Sets the attach point's own transform to the first offset's x and appends one 64-byte
    ''' transform per extra attach point, with the same y/z translation and its own x.
    ''' </summary>
    Private Sub AddTo_TRAN(ByVal listAttPt As List(Of AttPt), ByVal nSCEN_AttPt As Integer)
        Dim nANIC_AttPt As Integer
        Dim iOffset As Integer
        Dim x0 As Single, y0 As Single
        Dim iIndex As Integer

        'get ANIC index for attachpt
        nANIC_AttPt = System.BitConverter.ToInt16(byANIC, listANIC_Offset(nSCEN_AttPt) + 2)
        ' The ANIC record for the attach-point scene holds the transform index at +2; transforms
        ' are 64 bytes after the 8-byte header, and the translation floats sit at +48, +52 and
        ' +56.
        iOffset = 8 + (64 * nANIC_AttPt)

        'get first offset
        CopyBytes(System.BitConverter.GetBytes(listAttPt(0).Offset.x), byTRAN, 0, iOffset + 48, 4)
        ' y0 is stored negated and written unchanged into each new record's +56 slot.
        x0 = System.BitConverter.ToSingle(byTRAN, iOffset + 52)
        y0 = -System.BitConverter.ToSingle(byTRAN, iOffset + 56)

        'setup spare offsets - initialize to model origin
        iOffset = SectionLength(byTRAN, 0)
        ' New records are written at the current section end, which is the value SectionLength
        ' returns.
        CopyBytes(System.BitConverter.GetBytes(CInt(0)), byTRAN, iOffset + 0, 64 * listAttPt.Count - 1)
        For iIndex = 1 To listAttPt.Count - 1
            ' Each new record gets the constants 1, -1, 1 and 1 at floats 0, 6, 9 and 15, plus the
            ' translation.
            CopyBytes(System.BitConverter.GetBytes(CSng(1)), byTRAN, 0, iOffset + 0, 4)
            CopyBytes(System.BitConverter.GetBytes(CSng(-1)), byTRAN, 0, iOffset + 24, 4)
            CopyBytes(System.BitConverter.GetBytes(CSng(1)), byTRAN, 0, iOffset + 36, 4)
            CopyBytes(System.BitConverter.GetBytes(CSng(1)), byTRAN, 0, iOffset + 60, 4)
            CopyBytes(System.BitConverter.GetBytes(listAttPt(iIndex).Offset.x), byTRAN, 0, iOffset + 48, 4)
            CopyBytes(System.BitConverter.GetBytes(CSng(x0)), byTRAN, 0, iOffset + 52, 4)
            CopyBytes(System.BitConverter.GetBytes(CSng(y0)), byTRAN, 0, iOffset + 56, 4)
            iOffset = iOffset + 64
        Next

        'update length
        CopyBytes(System.BitConverter.GetBytes(CInt(iOffset - 8)), byTRAN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Splices the new scenes into the chain right after the attach-point scene and rewrites the
    ''' size and ANIC link of every scene from the rebuilt ANIC tables.
    ''' </summary>
    Private Sub AddTo_SCEN(ByVal listAttPt As List(Of AttPt), ByVal nSCEN_Attpt As Integer, ByVal nSCEN_Next As Integer)
        Dim iOffset As Integer
        Dim iIndex As Integer
        Dim nSCEN_Temp As Integer
        Dim nSCEN_Max As Integer
        Dim nSCEN_Last As Integer

        'update original next
        iOffset = 10 + (nSCEN_Attpt * 12)
        ' The attach-point scene's old next value is saved so the last new scene can link back to
        ' it, which keeps the rest of the chain intact.
        nSCEN_Last = System.BitConverter.ToInt16(bySCEN, iOffset + 4)
        CopyBytes(System.BitConverter.GetBytes(nSCEN_Next), bySCEN, 0, iOffset + 4, 2)

        'add new scenery
        nSCEN_Max = nSCEN_Next + (listAttPt.Count) - 1
        ' Example: nSCEN_Next 5 with three attach points gives nSCEN_Max 7; scenes 5 and 6 are
        ' new, 5 links to 6, and 6 links to the saved next.
        CopyBytes(System.BitConverter.GetBytes(nSCEN_Max), bySCEN, 0, 8, 2)
        iOffset = 10
        ' Every scene record, old and new, is rewritten at +6 and +8, so the ANIC lists must have
        ' one entry per scene.
        For iIndex = 0 To nSCEN_Max - 1
            If iIndex >= nSCEN_Next Then
                CopyBytes(System.BitConverter.GetBytes(iIndex), bySCEN, 0, iOffset + 0, 2)
                CopyBytes(System.BitConverter.GetBytes(-1), bySCEN, 0, iOffset + 2, 2)
                If iIndex = nSCEN_Max - 1 Then
                    nSCEN_Temp = nSCEN_Last
                Else
                    nSCEN_Temp = iIndex + 1
                End If
                CopyBytes(System.BitConverter.GetBytes(nSCEN_Temp), bySCEN, 0, iOffset + 4, 2)
            End If
            CopyBytes(System.BitConverter.GetBytes(listANIC_Size(iIndex)), bySCEN, 0, iOffset + 6, 2)
            nSCEN_Temp = listANIC_Offset(iIndex) - SectionLength(byANIC, 0) - iOffset
            ' The link is the signed distance from this scene record back to its ANIC record, and
            ' it is valid only because ANIC is written directly before SCEN in the output.
            CopyBytes(System.BitConverter.GetBytes(CInt(listANIC_Offset(iIndex) - SectionLength(byANIC, 0) - iOffset)), bySCEN, 0, iOffset + 8, 4)
            iOffset += 12
        Next

        'update scenery length
        CopyBytes(System.BitConverter.GetBytes(CInt(iOffset - 8)), bySCEN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Writes the ATTA header and count, a 4-byte entry per attach point (scene number, then the
    ''' distance from the entry to its name), and the names after the table, and adds one ATTO entry
    ''' per point.
    ''' </summary>
    Private Sub AddTo_ATTA(ByVal listAttPt As List(Of AttPt), ByVal nSCEN_Attpt As Integer, ByVal nSCEN_Next As Integer, ByVal nPosts As Integer)
        Dim iIndex As Integer
        Dim iSCEN As Integer
        Dim iOffset As Integer
        Dim iPt As Integer
        Dim sName As String
        Dim iSize As Integer

        'init ATTO
        CopyBytes(GetBytesFromString_ASCII("ATTO"), byATTO, 0, 0, 4)
        CopyBytes(System.BitConverter.GetBytes(CInt(0)), byATTO, 0, 4, 4)

        'init ATTA section and set quanity of attachpts
        CopyBytes(GetBytesFromString_ASCII("ATTA"), byATTA, 0, 0, 4)
        iPt = 8
        CopyBytes(System.BitConverter.GetBytes(CInt(listAttPt.Count)), byATTA, 0, iPt, 4)
        ' Names start right after the table of count entries of 4 bytes each; iSize tracks where
        ' the next name is written.
        iSize = iPt + (4 * listAttPt.Count)
        ' The first attach point keeps the original attach-point scene; each later one uses the
        ' new scenes in order from nSCEN_Next.
        For iIndex = 0 To listAttPt.Count - 1
            'figure scenery
            If iIndex = 0 Then
                iSCEN = nSCEN_Attpt
            Else
                iSCEN = nSCEN_Next + iIndex - 1
            End If
            CopyBytes(System.BitConverter.GetBytes(iSCEN), byATTA, 0, iPt + 0, 2)

            'figure offset to next ATTA
            CopyBytes(System.BitConverter.GetBytes(iSize - iPt), byATTA, 0, iPt + 2, 2)
            ' The stored distance is measured from the entry start, before iPt moves on to the
            ' next entry.
            iPt += 4

            'ATTA name
            sName = "attachpt_"
            ' Example with nPosts 3 and five points: attachpt_Post_1 to attachpt_Post_3, then
            ' attachpt_Head_1 and attachpt_Head_2.
            If iIndex < nPosts Then
                sName += "Post"
                iOffset = iIndex + 1
            Else
                sName += "Head"
                iOffset = iIndex - nPosts + 1
            End If
            sName += "_" & iOffset.ToString
            CopyBytes(GetBytesFromString_ASCII(sName), byATTA, 0, iSize, -1)
            CopyBytes(System.BitConverter.GetBytes(0), byATTA, 0, iSize, 1)

            'make new ATTO
            Make_ATTO_Base(sName, listAttPt(iIndex).guid, byATTO)
        Next

        'update length of ATTA
        CopyBytes(System.BitConverter.GetBytes(CInt(iSize - 8)), byATTA, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Returns False only when a day-glo texture was wanted, none was found, and the user declined
    ''' to continue; "*" marks the cases where processing should go on. When a texture is added, its
    ''' record is a copy of the base record with a new name, appended as index nTextures.
    ''' </summary>
    Private Function AddDayGlo(ByRef mr As ModelRef) As Boolean
        Dim iBase As Integer
        Dim iDayGlo As Integer
        Dim iTo As Integer
        Dim sTexture As String
        Dim sFile As String
        Dim nTextures As Integer
        Dim sDayGlo As String
        Dim bSpecular As Boolean

        'check for texture section
        If byTEXT.Count > 0 Then

            sDayGlo = ""
            iTEXT_Base = -1
            iTEXT_DayGlo = -1

            'get quantity of textures
            nTextures = System.BitConverter.ToInt16(byTEXT, 10)

            'look for associated "WigwagLens"
            If mr.light.TypeNdx = 8 Then
                sTexture = ""

                'look for WigwagLens
                For iBase = 16 To SectionEnd(byTEXT, 0) Step 80
                    ' Texture records are 80 bytes starting at offset 16, with the file name at
                    ' +16.
                    sTexture = GetStringFromBytes(byTEXT, iBase + &H10, -1)
                    If sTexture.EndsWith("_WigwagLens.bmp", StringComparison.OrdinalIgnoreCase) Then
                        ' The base lens is accepted only when a file with the same stem exists in
                        ' the base-model texture folder; the stem then becomes
                        ' "..._WigwagLens_ON".
                        If My.Computer.FileSystem.GetFiles(sPath_BaseModels_Textures, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sTexture.Substring(0, sTexture.Length - 3) & "*").Count > 0 Then
                            iTEXT_Base = (iBase - 16) \ 80
                            sTexture = sTexture.Substring(0, sTexture.Length - 4) + "_ON"
                            Exit For
                        End If
                    End If
                Next

                'if found look for associated "_DayGlo"
                If iTEXT_Base >= 0 Then
                    ' The prefix search also matches other files whose names start with the "_ON"
                    ' stem.
                    If My.Computer.FileSystem.GetFiles(sPath_BaseModels_Textures, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sTexture & "*").Count > 0 Then

                        'found both WigwagLens_On and WigwagLens_DayGlo
                        sDayGlo = sTexture & ".BMP"
                        iTEXT_DayGlo = nTextures
                        iBase = 16 + (iTEXT_Base * 80)
                        iDayGlo = 16 + (iTEXT_DayGlo * 80)
                        ' iTo keeps the new record's start for the name write that follows the
                        ' copy.
                        iTo = iDayGlo
                        CopyBytes(byTEXT, byTEXT, iBase, iDayGlo, 80)
                        CopyBytes(GetBytesFromString_ASCII(sDayGlo), byTEXT, 0, iTo + 16, 64)
                        CopyBytes(System.BitConverter.GetBytes(CShort(34)), byTEXT, 0, iDayGlo, 2)

                        'update chunk length
                        CopyBytes(System.BitConverter.GetBytes(CInt(iDayGlo - 8)), byTEXT, 0, 4, 4)

                        'update TEXT section
                        CopyBytes(System.BitConverter.GetBytes(nTextures + 1), byTEXT, 0, 10, 2)
                    End If
                End If

                'if all constant textures, look for one that will work
            ElseIf (mr.light.TypeNdx = 3 Or _
                    mr.light.TypeNdx = 1 Or
                    mr.light.TypeNdx = 2 Or
                    mr.light.TypeNdx = 8) And _
                    mr.p.ColorIndex(0) <> 0 And _
                    nTextures > 0 Then

                ' Tries each *_DayGlo.bmp or .dds file and stops at the first one whose base name,
                ' minus the 7-character "_DayGlo" suffix plus ".bmp", is already a texture in the
                ' model.
                For Each sFile In My.Computer.FileSystem.GetFiles(sPath_BaseModels_Textures, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*_DayGlo.*")
                    'find DayGlo texture
                    sTexture = System.IO.Path.GetExtension(sFile).ToLower
                    If sTexture.Equals(".bmp") Or sTexture.Equals(".dds") Then

                        'found a DayGlo texture, check if exists in base model
                        sDayGlo = System.IO.Path.GetFileNameWithoutExtension(sFile).ToLower
                        iTEXT_Base = 0
                        ' Example: "Lens_DayGlo.dds" gives sDayGlo "lens_dayglo" and searches for
                        ' "lens.bmp".
                        sTexture = sDayGlo.Substring(0, sDayGlo.Length - 7) & ".bmp"
                        For iBase = 16 To SectionEnd(byTEXT, 0) Step 80
                            'compare names
                            If GetStringFromBytes(byTEXT, iBase + &H10, -1).Equals(sTexture, StringComparison.OrdinalIgnoreCase) Then
                                Exit For
                            End If
                            iTEXT_Base += 1
                        Next
                        If iTEXT_Base <= nTextures Then
                            Exit For
                        End If
                        iTEXT_Base = -1
                    End If
                Next

                'check if valid results
                If iTEXT_Base >= 0 Then
                    'add the "Day-Glo" texture at end of textures
                    iTEXT_DayGlo = nTextures
                    iBase = 16 + (iTEXT_Base * 80)
                    iDayGlo = 16 + (iTEXT_DayGlo * 80)
                    iTo = iDayGlo
                    CopyBytes(byTEXT, byTEXT, iBase, iDayGlo, 80)
                    CopyBytes(GetBytesFromString_ASCII(sDayGlo & ".bmp"), byTEXT, 0, iTo + 16, 64)
                    nTextures = nTextures + 1

                    'if needed, add "day-glo" specular  (must immdiately follow the day-glow texture)
                    sTexture = sPath_BaseModels_Textures & "\" & sDayGlo
                    ' A specular copy is added only when the base record's first Int32 is 256 and
                    ' a _LM file exists in .bmp or .dds form; it is written directly after the
                    ' day-glo record.
                    If System.BitConverter.ToInt32(byTEXT, iBase + 0) = 256 Then
                        If Not (FileExists(sTexture & "_LM.bmp", False)) Then
                            bSpecular = FileExists(sTexture & "_LM.dds", False)
                        Else
                            bSpecular = True
                        End If
                    Else
                        bSpecular = False
                    End If
                    'add the "Day-Glo" specular at end of textures
                    If bSpecular Then
                        iTo = iDayGlo
                        CopyBytes(byTEXT, byTEXT, iBase, iDayGlo, 80)
                        CopyBytes(GetBytesFromString_ASCII(sDayGlo & "_LM.bmp"), byTEXT, 0, iTo + 16, 64)
                        nTextures = nTextures + 1
                    End If

                    CopyBytes(System.BitConverter.GetBytes(CShort(34)), byTEXT, 0, iDayGlo, 2)

                    'update TEXT section length
                    CopyBytes(System.BitConverter.GetBytes(CInt(iDayGlo - 8)), byTEXT, 0, 4, 4)

                    'update number of textures
                    CopyBytes(System.BitConverter.GetBytes(nTextures), byTEXT, 0, 10, 2)
                End If
            Else
                ' Other light types, or no colour index or no textures, leave the model unchanged
                ' without treating that as a failure.
                sDayGlo = "*"
            End If
            If sDayGlo = "" Then
                ' Asks the user before continuing without a day-glo texture; "No" makes the
                ' function return False.
                If MsgBox("No DayGo/On texture found For base model """ & mr.light.BaseModel & """.  Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    sDayGlo = "*"
                End If
            End If
        Else
            ' A model without a TEXT section is passed through unchanged.
            sDayGlo = "*"
        End If
        Return sDayGlo <> ""
    End Function

    ''' <summary>
    ''' Builds a fixed BGL block that selects the lens material with the base texture and then with
    ''' the day-glo texture. The Int32 0 after the leading 159 is a placeholder that AddBGLSection
    ''' fills with a distance.
    ''' </summary>
    Private Sub GetTexture(ByRef by() As Byte)
        Dim iOffset As Integer

        'make header
        iOffset = 0
        ' Each write advances iOffset, and the final ReDim trims the buffer to exactly the bytes
        ' written.
        CopyBytes(System.BitConverter.GetBytes(CShort(159)), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(CInt(0)), by, 0, iOffset, 4)
        CopyBytes(System.BitConverter.GetBytes(CShort(36)), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(20), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(2), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(0), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(0), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(CShort(184)), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(iMATL_Lens), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(iTEXT_Base), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(CShort(13)), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(10), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(CShort(184)), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(iMATL_Lens), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(iTEXT_DayGlo), by, 0, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(CShort(34)), by, 0, iOffset, 2)

        'size code vector to actual length
        ReDim Preserve by(iOffset - 1)
    End Sub

    ''' <summary>
    ''' Walks the BGL code as a control-flow graph from offset 8 and rewrites lens material and draw
    ''' opcodes when a day-glo texture was added. It returns the offset of the light-set opcode, or
    ''' -1 when none was found or the wigwag code failed to compile.
    ''' </summary>
    Friend Function ScanBGLSection(ByVal mr As ModelRef, ByRef byBGL() As Byte, ByRef listAdjust As List(Of Integer)) As Integer
        Dim listBlocks As List(Of Integer) = New List(Of Integer)
        Dim listGoSubs As List(Of Integer) = New List(Of Integer)
        Dim opCode As UInt16
        Dim i As Integer, iStart As Integer, iEnd As Integer
        Dim nSize As Integer, iNext As Integer
        Dim iMark As Integer, jMark As Integer
        Dim iBGL As Integer
        Dim ok As Boolean

        'init
        iBGL = -1
        iMARK = -1
        iEnd = SectionEnd(byBGL, 0)
        ' One flag per byte offset stops the walk from revisiting code reached by several
        ' branches, so loops in the BGL code end.
        Dim bScanned(iEnd) As Boolean

        'setup block scan
        iStart = 8
        listBlocks.Add(iStart)
        ' Each queued branch target starts a new linear walk, and a walk ends at the section end,
        ' at a visited offset, or at a return with no pending call.
        Do While listBlocks.Count > 0
            iStart = listBlocks(0)
            listBlocks.RemoveAt(0)

            Do While iStart < iEnd
                'check for opcode already scanned
                If bScanned(iStart) Then
                    Exit Do
                End If
                bScanned(iStart) = True

                'handle opcode
                opCode = System.BitConverter.ToUInt16(byBGL, iStart)
                ' A size of at least 2 guarantees forward progress even for opcodes that
                ' OpCodeSize does not size.
                nSize = Math.Max(2, OpCodeSize(opCode, byBGL, iStart))
                iNext = iStart + nSize
                Select Case opCode
                    ' The last light-set opcode reached is the insertion point that AddBGLSection
                    ' uses for the new code.
                    Case 189
                        iBGL = iStart
                    ' Call-style opcodes push the return offset and continue at the target, which
                    ' is relative to the opcode start (16-bit for 70, 32-bit for 138).
                    Case 70
                        'save return address
                        listGoSubs.Add(iNext)

                        'adjust to jump to destination
                        iNext = iStart + System.BitConverter.ToInt16(byBGL, iStart + 2)
                    Case 138
                        'save return address
                        listGoSubs.Add(iNext)

                        'adjust to jump to destination
                        iNext = iStart + System.BitConverter.ToInt32(byBGL, iStart + 2)
                    ' Conditional opcodes queue their relative target as a new block and continue
                    ' with the next opcode.
                    Case 28, 36, 57, 95
                        'save destination address
                        listBlocks.Add(iStart + System.BitConverter.ToInt16(byBGL, iStart + 2))
                    Case 179
                        'save destination address
                        listBlocks.Add(iStart + System.BitConverter.ToInt32(byBGL, iStart + 2))
                    ' These opcodes continue at their relative target, so the bytes they skip are
                    ' not scanned.
                    Case 13, 59
                        'adjust to skip rest of block
                        iNext = iStart + System.BitConverter.ToInt16(byBGL, iStart + 2)
                    Case 136
                        'adjust to skip rest of block
                        iNext = iStart + System.BitConverter.ToInt32(byBGL, iStart + 2)
                    ' A return pops the latest call return offset, or ends this walk when no call
                    ' is pending.
                    Case 34

                        'check if returning from Gosub
                        If listGoSubs.Count > 0 Then
                            'get returm address and adjust list
                            iNext = listGoSubs(listGoSubs.Count - 1)
                            listGoSubs.RemoveAt(listGoSubs.Count - 1)
                        Else
                            iNext = iEnd
                        End If
                    ' Matches a material opcode whose texture word equals the base lens texture,
                    ' but only when a day-glo texture was added; ok carries the result to the
                    ' following draw opcode.
                    Case 184

                        'check if "green" material
                        If iTEXT_DayGlo >= 0 And System.BitConverter.ToInt16(byBGL, iStart + 4) = iTEXT_Base Then
                            iMATL_Lens = System.BitConverter.ToInt16(byBGL, iStart + 2)
                            ' For type 8, the material opcode's words are overwritten with 2s and
                            ' the following draw opcode is rebuilt; for other types, the material
                            ' opcode itself becomes a call into the texture block.
                            ok = mr.light.TypeNdx = 8
                            If ok Then
                                iMARK = System.BitConverter.ToInt16(byBGL, iStart + 2)
                                For i = 0 To (OpCodeSize(opCode, byBGL, iStart) \ 2) - 1
                                    CopyBytes(System.BitConverter.GetBytes(CShort(2)), byBGL, 0, iStart, 2)
                                Next
                            Else
                                'make new "green" material
                                CopyBytes(System.BitConverter.GetBytes(CShort(138)), byBGL, 0, iStart, 2)

                                'save offset of GoSub value
                                listADJUST.Add(iStart)
                                ' The operand temporarily holds its own offset; AddBGLSection
                                ' later overwrites it with the real distance using listAdjust.
                                CopyBytes(System.BitConverter.GetBytes(iStart), byBGL, 0, iStart, 4)
                                If iTEXT_DayGlo >= 0 Then
                                    iMARK = System.BitConverter.ToInt16(byBGL, iStart + 2)
                                    GetTexture(byGetTexture)
                                End If
                            End If
                        Else
                            ok = False
                        End If
                    ' Only a draw opcode that follows a matched type-8 material is rewritten: it
                    ' becomes a call to the compiled wigwag code, then a skip opcode over the rest
                    ' of the old draw data, padded with 2s.
                    Case 185

                        'change "green" to DayGlow
                        If ok Then
                            jMark = OpCodeSize(opCode, byBGL, iStart)
                            byGetTexture = {}
                            ' The caller must see an empty buffer if compilation fails, which is
                            ' why it is cleared first; an empty result aborts the scan with -1.
                            WigwagLens(iStart, byGetTexture)
                            If byGetTexture.Length = 0 Then
                                Return -1
                            End If

                            'change to GoSub
                            CopyBytes(System.BitConverter.GetBytes(CShort(138)), byBGL, 0, iStart, 2)

                            'save offset of GoSub value
                            listADJUST.Add(iStart)
                            iStart = iStart + 4

                            ' jMark - 6 is the skip distance measured from the 13 opcode to the
                            ' end of the original draw opcode, which starts 4 bytes earlier.
                            CopyBytes(System.BitConverter.GetBytes(CShort(13)), byBGL, 0, iStart, 2)
                            CopyBytes(System.BitConverter.GetBytes(jMark - 6), byBGL, 0, iStart, 2)
                            For i = 0 To ((jMark - 10) \ 2) - 1
                                CopyBytes(System.BitConverter.GetBytes(CShort(2)), byBGL, 0, iStart, 2)
                            Next
                        End If

                End Select

                'goto next opcode
                iStart = iNext
            Loop
        Loop
        Return iBGL
    End Function

    ''' <summary>
    ''' Builds a minimal BGL section: a call to a light-set block, followed by a material
    ''' placeholder and a return. The call's operand is back-patched once the light-set block's end
    ''' is known.
    ''' </summary>
    Private Sub Make_BGL(ByRef mr As ModelRef)
        Dim iOffset As Integer
        Dim iStart As Integer

        'init - make header
        CopyBytes(GetBytesFromString_ASCII("BGL "), byBGL, 0, 0, 4)
        iOffset = 8

        'make GoSub to light section
        CopyBytes(System.BitConverter.GetBytes(CShort(138)), byBGL, iOffset, 2)
        iStart = iOffset
        iOffset = iOffset + 4

        'make LightSet
        CopyBytes(System.BitConverter.GetBytes(CShort(189)), byBGL, iOffset, 2)

        'make skip over light set code
        CopyBytes(System.BitConverter.GetBytes(CShort(34)), byBGL, iOffset, 2)
        ' The distance is computed after the light set and its return are written, so the call
        ' lands just past them.
        CopyBytes(System.BitConverter.GetBytes(CInt(iOffset - iStart + 2)), byBGL, iStart, 4)

        'make placeholder to adjust material
        CopyBytes(System.BitConverter.GetBytes(CShort(196)), byBGL, iOffset, 2)
        CopyBytes(System.BitConverter.GetBytes(0), byBGL, iOffset, 2)

        CopyBytes(System.BitConverter.GetBytes(CShort(34)), byBGL, iOffset, 2)

        'update length
        CopyBytes(System.BitConverter.GetBytes(CInt(iOffset - 8)), byBGL, 4, 4)
    End Sub

    ''' <summary>
    ''' Copies byBGL into byMdl at iBGL, inserting the texture block and the compiled ASM right
    ''' after the light-set opcode at iBGL_End. It then patches every recorded call operand, pads to
    ''' an even length, updates the chunk length, and returns the new end offset.
    ''' </summary>
    Friend Function AddBGLSection(ByRef mr As ModelRef, ByVal byBGL() As Byte, ByRef byMdl() As Byte, ByVal iBGL As Integer, ByVal iBGL_End As Integer, ByRef byASM() As Byte, ByRef listAdjust As List(Of Integer)) As Integer
        Dim iOffset As Integer, nBytesAdded As Integer, iNew As Integer
        Dim iChunk As Integer, nSize As Integer

        'copy original BGL section
        iOffset = iBGL
        ' Copies through the 4-byte light-set opcode, so inserted code follows it directly.
        CopyBytes(byBGL, byMdl, 0, iOffset, iBGL_End + 4)

        'add texture
        iNew = iOffset
        If byGetTexture.Length > 0 Then
            ' The 4 bytes just before the light-set opcode receive the texture block length plus
            ' 10.
            CopyBytes(System.BitConverter.GetBytes(CInt(byGetTexture.Length + 10)), byMdl, 0, iOffset - 8, 4)
            CopyBytes(byGetTexture, byMdl, 0, iOffset, -1)
        End If

        'change "green" material
        iChunk = iOffset + 4
        If byGetTexture.Length > 0 Then
            ' Only a block from GetTexture starts with 159; its placeholder becomes the distance
            ' from the block start to 4 bytes past its end.
            If System.BitConverter.ToInt16(byGetTexture, 0) = &H9F Then
                CopyBytes(System.BitConverter.GetBytes(CInt(iOffset + 4 - iNew)), byMdl, 0, iNew + 2, 4)
            End If
        End If

        'add new ASM code
        CopyBytes(byASM, byMdl, 0, iOffset, -1)
        nSize = iBGL_End + 4
        ' nBytesAdded is measured before the rest of the section is copied, so it counts only the
        ' inserted texture and ASM bytes.
        nBytesAdded = iOffset - iNew
        CopyBytes(byBGL, byMdl, nSize, iOffset, System.BitConverter.ToInt32(byBGL, 4) + 8 - nSize)
        For Each i As Integer In listAdjust
            ' Each listAdjust entry is a call operand offset within byBGL; the operand moves by
            ' iBGL + nBytesAdded in the output, and the written distance runs from its opcode
            ' (operand - 2) to the start of the inserted code.
            CopyBytes(System.BitConverter.GetBytes(CInt(iNew - (iBGL + i - 2 + nBytesAdded))), byMdl, 0, iBGL + i + nBytesAdded, 4)
        Next

        'align on word boundary. if needed add byte
        If (iOffset And 1) > 0 Then
            ' Pads odd lengths with one zero byte before the chunk length is written, so the pad
            ' is included in it.
            CopyBytes(System.BitConverter.GetBytes(0), byMdl, 0, iOffset, 1)
        End If

        'update chunk length
        CopyBytes(System.BitConverter.GetBytes(CInt(iOffset - iBGL - 8)), byMdl, 0, iBGL + 4, 4)

        'exit with updated gfofset (new end of section)
        Return iOffset
    End Function

    ''' <summary>
    ''' Rebuilds one draw opcode as assembly that draws the left-lens and right-lens triangles
    ''' separately and chooses which half gets the day-glo texture from a mask test. The compiled
    ''' bytes go into by, which stays as the caller left it when compilation fails.
    ''' </summary>
    Private Sub WigwagLens(ByVal iDrawTri As Integer, ByRef by() As Byte)
        Dim listASM As List(Of String) = New List(Of String)
        Dim listWigwags_Left As List(Of String) = New List(Of String)
        Dim listWigwags_Right As List(Of String) = New List(Of String)
        Dim v1 As Integer, v2 As Integer, v3 As Integer
        Dim maxV As Integer = 0
        Dim iFirst As Integer
        Dim iIndex As Integer
        Dim sTri As String
        Dim sFile As String

        'sort tris for wigwags by direction
        iFirst = System.BitConverter.ToUInt16(byBGL, iDrawTri + 2)
        ' Triangle indices start at +8 and number the word at +6; the loop walks them 6 bytes (one
        ' triangle) at a time, so a count of 6 covers two triangles, at +8 and +14.
        For iIndex = iDrawTri + 8 To iDrawTri + 8 + (System.BitConverter.ToUInt16(byBGL, iDrawTri + 6) * 2) - 1 Step 6
            v1 = System.BitConverter.ToInt16(byBGL, iIndex)
            v2 = System.BitConverter.ToInt16(byBGL, iIndex + 2)
            v3 = System.BitConverter.ToInt16(byBGL, iIndex + 4)
            sTri = "    DRAW_TRI " & v1.ToString & ", " & v2.ToString & ", " & v3.ToString
            maxV = Math.Max(v1, Math.Max(v2, Math.Max(v3, maxV)))
            ' A triangle is placed by the x of its first vertex only, read from the 32-byte VERT
            ' record at iFirst + v1; a negative x counts as left.
            If System.BitConverter.ToSingle(byVERT, ((iFirst + v1) * 32) + 16) < 0 Then
                listWigwags_Left.Add(sTri)
            Else
                listWigwags_Right.Add(sTri)
            End If
        Next

        'make ASM code
        maxV = maxV + 1
        ' maxV is one past the highest index used, so it gives the vertex count that the
        ' DRAW_TRI_BEGIN lines need.
        listASM.Add("    MATERIAL  " & iMATL_Lens.ToString & ", " & iTEXT_Base.ToString & vbCrLf & _
                    "    IFMSK leftLensOn, 05fch, 8h" & vbCrLf & _
                    "rightLensOn label BGLCODE " & vbCrLf & _
                    "    BGL_CALL rightLens" & vbCrLf & _
                    "    MATERIAL  0, " & iTEXT_DayGlo.ToString & vbCrLf & _
                    "    BGL_CALL leftLens" & vbCrLf & _
                    "    JUMP endWigwag" & vbCrLf & _
                    "leftLensOn label BGLCODE " & vbCrLf & _
                    "    BGL_CALL leftLens" & vbCrLf & _
                    "    MATERIAL  0, " & iTEXT_DayGlo.ToString & vbCrLf & _
                    "    BGL_CALL rightLens" & vbCrLf & _
                    "    JUMP endWigwag" & vbCrLf & _
                    "leftLens label BGLCODE " & vbCrLf & _
                    "    DRAW_TRI_BEGIN " & iFirst.ToString & ", " & maxV.ToString)
        listASM.AddRange(listWigwags_Left)
        listASM.Add("    DRAW_TRI_END" & vbCrLf & _
                    "    BGL_RETURN" & vbCrLf & _
                    "rightLens label BGLCODE " & vbCrLf & _
                    "    DRAW_TRI_BEGIN " & iFirst.ToString & ", " & maxV.ToString)
        listASM.AddRange(listWigwags_Right)
        listASM.Add("    DRAW_TRI_END" & vbCrLf & _
                    "endWigwag label BGLCODE " & vbCrLf & _
                    "    BGL_RETURN")

        'compile ASM file
        sTri = ""
        sFile = Application.StartupPath & "\Work\Temp."
        ' sTri is reused to hold compiler output; it is shown only when compilation fails and
        ' produced text.
        If WriteTextFile_List(sFile & "asm", listASM) AndAlso CompileASM(sFile & "asm", sTri) Then
            ReadDataFile(sFile & "mdl", by, 0L, -1, True)
        ElseIf sTri <> "" Then
            'print compiler error
            FS_Airfield_Lights.MsgBox_List.MultiLineMsg(sTri, "", "Errors/Compiler Output")
            sTri = "*"
        End If
    End Sub
End Module
End Namespace
