' Builds the binary model file for an attached light in one of two layouts: FS9 through
' MakeLight_Att_9 and FSX through MakeLight_Att_X. Each entry point stores the model reference in
' the module field mr and fills section buffers with the Make_ routines. It then appends those
' sections into byLight behind a header, with iTEXT tracking the write position, and finally
' patches the header length and the file length. The FS9 path compiles a generated light program
' into a BGL section and links to it through ANIP, ANIC and SCEN records, whose relative distances
' depend on the exact order in which the sections are appended. The FSX path starts from the
' Surface.mdl base model and adds TRAN, SCEN, AMAP, scene-group, ANIB and REFL data, with
' per-light records laid out light-major, then offset.
Namespace SYRARIX
Module MakeLight_Att
    Private Const INCREMENTS As Integer = 25
    Private Const COUNT_LOD As Integer = 50
    Dim listLOD As New List(Of Integer), listSize As New List(Of Single)
    Private nScenes As Integer = 0
    Dim iTEXT_Base, iTEXT_DayGlo, iMATL_Lens, iTEXT_Wigwag, iTEXT_Wigwag_On, iMATL_Wigwag, fFSVer_Mdl, nInc_LOD, nSCEN_AttPt As Integer
    ''' <summary>
    ''' Model being built; each entry point assigns it before any Make_ routine runs, and every
    ''' builder reads lights, offsets and flags from it, so a builder called on its own works on
    ''' whatever model was assigned last.
    ''' </summary>
    Dim mr As ModelRef
    ''' <summary>
    ''' listANIP is filled by Make_ANIP with each ANIP record's start for Make_ANIC; listANIC_Size
    ''' and listANIC_Offset are filled by Make_ANIC, one pair per ANIC record, for Make_SCEN_9; each
    ''' list is cleared by the routine that fills it.
    ''' </summary>
    Dim listANIP As New List(Of Integer), listANIC_Size As New List(Of Integer), listANIC_Offset As New List(Of Integer)

#Region "FS9"
    ''' <summary>
    ''' Returns an empty string when the model is built and "BGL compile failed" otherwise, with the
    ''' finished file in byLight. ANIC and SCEN store distances to the BGL on/off field and to ANIP
    ''' and ANIC records, so the sections must be appended exactly in this order with nothing
    ''' between them.
    ''' </summary>
    Friend Function MakeLight_Att_9(ByRef mr_ As ModelRef, ByRef byLight() As Byte, ByVal fFSVer As Integer) As String
        MakeLight_Att_9 = "" : Dim asmOut As New List(Of String), listASM As New List(Of String)
        Dim iTEXT, iVERT As Integer, iBGL_Offset_ONOFF As Integer, byMdl() As Byte = {}
        mr = mr_ : mr.fFSVer_Mdl = 0

        Make_TEXT_9()
        Make_MATE_9()

        ' VERT, TRAN, SCEN and AMAP are reset to a bare tag with zero length so nothing from a
        ' previous model carries over; Make_TRAN_9 sees length 0 and therefore writes its two base
        ' matrices first.
        Files_Binary.CopyBytes(GetBytesFromString_ASCII("VERT"), byVERT, 0, 0, 4) : Files_Binary.CopyBytes(BitConverter.GetBytes(0), byVERT, 0, 4, 4)
        Files_Binary.CopyBytes(GetBytesFromString_ASCII("TRAN"), byTRAN, 0, 0, 4) : Files_Binary.CopyBytes(BitConverter.GetBytes(0), byTRAN, 0, 4, 4)
        Files_Binary.CopyBytes(GetBytesFromString_ASCII("SCEN"), bySCEN, 0, 0, 4) : Files_Binary.CopyBytes(BitConverter.GetBytes(0), bySCEN, 0, 4, 4)
        Files_Binary.CopyBytes(GetBytesFromString_ASCII("AMAP"), byAMAP, 0, 0, 4) : Files_Binary.CopyBytes(BitConverter.GetBytes(0), byAMAP, 0, 4, 4)

        nSCEN_AttPt = 2
        ' Emptied before MakeBBOX_Nom so the bounding box is built fresh for this model.
        ReDim byBBOX(-1)
        MakeBBOX_Nom(mr, byBBOX, NomBBOXSize(mr))
        MakeSHAD(mr, bySHAD, False)
        ' MakeFS9Header returns the write position after the header; from here iTEXT is the
        ' running end of byLight as sections are appended, and iVERT keeps the header end for the
        ' final size patch.
        iTEXT = MakeFS9Header(mr, byLight, GetRadius(mr, 0), byBBOX, bySHAD, True)
        iVERT = iTEXT
        CopySection(byTEXT, byLight, 0, iTEXT)
        CopySection(byMATE, byLight, 0, iTEXT)
        CopySection(byVERT, byLight, 0, iTEXT)

        ' Adjust_BGL returns the on/off field's position inside byBGL. Adding iTEXT before
        ' CopySection(byBGL) turns it into a file position. On compile failure it returns -1 and
        ' the build stops with a message.
        iBGL_Offset_ONOFF = Adjust_BGL()
        If iBGL_Offset_ONOFF = -1 Then Return "BGL compile failed"
        iBGL_Offset_ONOFF += iTEXT

        CopySection(byBGL, byLight, 0, iTEXT)
        Make_TRAN_9()
        CopySection(byTRAN, byLight, 0, iTEXT)
        ' ANIP must be built and appended before Make_ANIC, which reads listANIP and the ANIP data
        ' size.
        Make_ANIP()
        CopySection(byANIP, byLight, 0, iTEXT)
        ' iTEXT is now the file position where ANIC will land, letting Make_ANIC turn the on/off
        ' field's file position into a distance from each of its records.
        Make_ANIC(iBGL_Offset_ONOFF, iTEXT)
        CopySection(byANIC, byLight, 0, iTEXT)
        ' Uses the ANIC record list built just above; bySCEN must follow byANIC directly, because
        ' each scene entry stores a distance measured across the end of ANIC.
        Make_SCEN_9()
        CopySection(bySCEN, byLight, 0, iTEXT)

        ' Attach-point sections are skipped when lightSource is 1. byATTO is emptied first because
        ' Make_ATTA adds one MakeATTO block per attach point into it.
        If Not mr.lightSource = 1 Then
            ReDim byATTO(-1) : Make_ATTA(fFSVer) : CopySection(byATTA, byLight, 0, iTEXT) : CopySection(byATTO, byLight, 0, iTEXT)
        End If
        ' The header length field sits four bytes before the header end iVERT and covers
        ' everything appended after it; a header ending at 100 with the file ending at 1100 gets
        ' 1000 written at 96.
        CopyBytes(BitConverter.GetBytes(iTEXT - iVERT), byLight, 0, iVERT - 4, 4)    'FS9 Header Size
        ' The total size at offset 4 excludes the 8-byte tag-and-length prefix.
        CopyBytes(BitConverter.GetBytes(iTEXT - 8), byLight, 0, 4, 4)                'Patch filesize
    End Function

    ''' <summary>
    ''' Splits a loaded FS9 model into the section buffers; BBOX is taken at a running offset and
    ''' every other section is looked up by tag inside the EXTE block.
    ''' </summary>
    Private Sub GetSections_9(ByRef byMdl() As Byte)
        Dim iOffset As Integer = 0
        CopySection(byMdl, byBBOX, "BBOX", iOffset)
        CopySection(byMdl, byTEXT, "TEXT", "EXTE", 0)
        CopySection(byMdl, byMATE, "MATE", "EXTE", 0)
        CopySection(byMdl, byVERT, "VERT", "EXTE", 0)
        CopySection(byMdl, byBGL, "BGL ", "EXTE", 0)
        CopySection(byMdl, byTRAN, "TRAN", "EXTE", 0)
        CopySection(byMdl, byANIP, "ANIP", "EXTE", 0)
        CopySection(byMdl, byANIC, "ANIC", "EXTE", 0)
        CopySection(byMdl, bySCEN, "SCEN", "EXTE", 0)
        CopySection(byMdl, byATTA, "ATTA", "EXTE", 0)
    End Sub

    ''' <summary>
    ''' Radius handed to the FS9 header; the model and version arguments are ignored and the result
    ''' is always 10.
    ''' </summary>
    Private Function GetRadius(ByRef mr As ModelRef, ByVal ffsver As Integer) As Integer
        Return 10
    End Function

    ''' <summary>
    ''' Writes a minimal TEXT section: tag, record 183, a two-byte slot reserved by the += 2, a zero
    ''' int and record 34. iSize_Rec remembers the slot, which is then filled with iTEXT, still 0,
    ''' and the section length becomes the write position minus the 8-byte prefix.
    ''' </summary>
    Private Sub Make_TEXT_9()
        Dim iSize_Rec As Integer, iTEXT_Size As Integer, iTEXT As Integer = 0

        CopyBytes(GetBytesFromString_ASCII("TEXT"), byTEXT, 0, 0, 4) : iTEXT_Size = 8
        CopyBytes(BitConverter.GetBytes(CShort(183)), byTEXT, iTEXT_Size, 2) : iSize_Rec = iTEXT_Size : iTEXT_Size += 2
        CopyBytes(BitConverter.GetBytes(0), byTEXT, iTEXT_Size, 4)
        CopyBytes(BitConverter.GetBytes(CShort(34)), byTEXT, iTEXT_Size, 2)
        CopyBytes(BitConverter.GetBytes(iTEXT), byTEXT, iSize_Rec, 2)
        CopyBytes(BitConverter.GetBytes(iTEXT_Size - 8), byTEXT, 4, 4)

    End Sub

    ''' <summary>
    ''' Same layout as Make_TEXT_9 under a MATE tag, opening with record 182; the reserved slot
    ''' again receives 0.
    ''' </summary>
    Private Sub Make_MATE_9()
        Dim iSize_Rec As Integer = 0, iTEXT_Size As Integer, iTEXT As Integer

        CopyBytes(GetBytesFromString_ASCII("MATE"), byMATE, 0, 0, 4) : iTEXT_Size = 8 : iTEXT = 0
        CopyBytes(BitConverter.GetBytes(CShort(182)), byMATE, iTEXT_Size, 2) : iSize_Rec = iTEXT_Size : iTEXT_Size += 2
        CopyBytes(BitConverter.GetBytes(0), byMATE, iTEXT_Size, 4)
        CopyBytes(BitConverter.GetBytes(CShort(34)), byMATE, iTEXT_Size, 2)
        CopyBytes(BitConverter.GetBytes(iTEXT), byMATE, iSize_Rec, 2)
        CopyBytes(BitConverter.GetBytes(iTEXT_Size - 8), byMATE, 4, 4)

    End Sub

    ''' <summary>
    ''' Produces the BGL section and returns the position of the on/off field inside byBGL, or -1
    ''' when writing, compiling or reading the temporary model fails. That position is fixed before
    ''' anything is compiled, at four bytes past the offset reached after the fixed prefix records.
    ''' </summary>
    Private Function Adjust_BGL(Optional ByVal fFSVer As Integer = 0) As Integer
        Dim asmOut As New List(Of String), listASM As New List(Of String)
        Dim sBGL As String = "", byMdl() As Byte = {}, iOffset As Integer = -1
        Dim iBGL_ONOFF As Integer, listBGL_Offset_ONOFF As New List(Of Integer)
        Dim sName As String, bFirst As Boolean = True

        Files_Binary.CopyBytes(GetBytesFromString_ASCII("BGL "), byBGL, 0, 0, 4) : iOffset = 8
        CopyBytes(BitConverter.GetBytes(CShort(138)), byBGL, iOffset, 2)
        CopyBytes(BitConverter.GetBytes(10), byBGL, iOffset, 4) : CopyBytes(BitConverter.GetBytes(CShort(189)), byBGL, iOffset, 2)
        CopyBytes(BitConverter.GetBytes(CShort(34)), byBGL, iOffset, 2)
        iBGL_ONOFF = iOffset + 4

        ' The assembly source opens with the model's local variable declarations.
        listASM.AddRange(LocalVars(mr))

        ' One SETWRD per light clears a word at j * 4 + 2; three lights give offsets 2, 6 and 10.
        ' Nothing is emitted when lightSource is 1.
        If mr.lightSource <> 1 Then
            For j As Integer = 0 To mr.light.Posn.Count - 1
                listASM.Add("    SETWRD " & (j * 4 + 2).ToString & ", 0")
            Next
        End If

        ' The control and operating-hours code is added only when strip flag bit 64 is clear and
        ' "Beacon" does not occur after the first character of the model name; a name starting
        ' with "Beacon" gives IndexOf 0 and still gets this code.
        If (mr.strip.Flags And 64) = 0 And Not mr.strip.ModelName.IndexOf("Beacon") > 0 Then
            listASM.AddRange(MakePCL_9(mr, fFSVer)) : listASM.AddRange(OperatingHours_9(mr))
            listASM.Add("    VAR_BASE_32 VAR_BASE_GLOBAL" & vbCrLf & "    IFIN1 lightsOff, tod, 2, 4     ; if Not daytime")
        End If
        ' The label marks where the drawing code produced by makeLightASM begins.
        listASM.Add(vbCrLf & "drawBGLLight label word")
        MakeLight_9.makeLightASM(mr, asmOut, fFSVer)
        listASM.AddRange(asmOut)
        listASM.Add("    VAR_BASE_32 VAR_BASE_GLOBAL")

        ' The source goes to temp.asm in the Work folder under the startup path, and the compiled
        ' result is read back from temp.mdl beside it.
        sName = Application.StartupPath & "\Work\temp."
        ' AndAlso short-circuits, so the compile runs only after the source was written and the
        ' output is read only after a successful compile; ReadDataFile must return a positive
        ' count.
        If WriteTextFile_List(sName & "asm", listASM) AndAlso CompileASM(sName & "asm", sBGL) AndAlso ReadDataFile(sName & "mdl", byMdl, 0, -1, True) > 0 Then
            ' The compiled bytes are appended after the prefix, followed by records 196 and 34,
            ' and the section length is then patched from the final offset.
            CopyBytes(byMdl, byBGL, 0, iOffset, -1)
            CopyBytes(BitConverter.GetBytes(CShort(196)), byBGL, iOffset, 2)
            CopyBytes(BitConverter.GetBytes(0), byBGL, iOffset, 2)
            CopyBytes(BitConverter.GetBytes(CShort(34)), byBGL, iOffset, 2)
            CopyBytes(BitConverter.GetBytes(iOffset - 8), byBGL, 4, 4)
            If mr.strip.ModelName = "AeroNav Beacon" Or mr.strip.ModelName.StartsWith("Strobe") Then
                sName = sName
            End If
        Else
            ' On failure any compiler text is shown in a message list, pending window messages are
            ' processed, and -1 tells the caller to stop the build.
            If sBGL <> "" Then FS_Airfield_Lights.MsgBox_List.MultiLineMsg(sBGL, "", "Errors/Compiler Output")
            Application.DoEvents()
            iBGL_ONOFF = -1
        End If
        Return iBGL_ONOFF
    End Function

    ''' <summary>
    ''' Builds TRAN as 64-byte matrices of 16 floats. An empty section first gets two base matrices:
    ''' diag(1, 1, -1, 1) at 8 and, at 72, one with 1 at element 0, -1 at element 6, 1 at element 9
    ''' and 1 at element 15.
    ''' </summary>
    Private Sub Make_TRAN_9()
        Dim iSize_Rec As Integer = BitConverter.ToInt32(byTRAN, 4) + 8, iTRAN As Single

        If iSize_Rec = 8 Then
            CopyBytes(BitConverter.GetBytes(0), byTRAN, 0, 8, 128)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 0, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 20, 4)
            CopyBytes(BitConverter.GetBytes(-1.0!), byTRAN, 0, iSize_Rec + 40, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 60, 4) : iSize_Rec += 64
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 0, 4)
            CopyBytes(BitConverter.GetBytes(-1.0!), byTRAN, 0, iSize_Rec + 24, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 36, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 60, 4) : iSize_Rec += 64
        End If

        ' Each light and offset gets a copy of the second base matrix with a translation in
        ' elements 12 to 14: x and y are offset plus light position, and z is the light height, or
        ' 0 when p.Flags bit 4096 is set. A light at (2, 3, 5) with offset (10, 0) gives (12, 3,
        ' 5).
        For j As Integer = 0 To mr.light.Posn.Count - 1
            If (mr.p.Flags And 4096) <> 0 Then iTRAN = 0 Else iTRAN = mr.light.Posn(j).z
            'Need a TRAN Scenery record for each Light and each Offset
            For k As Integer = 0 To mr.listOffsets.Count - 1
                CopyBytes(byTRAN, byTRAN, 72, iSize_Rec + 0, 64)
                CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 0, 4)
                CopyBytes(BitConverter.GetBytes(-1.0!), byTRAN, 0, iSize_Rec + 24, 4)
                CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 36, 4)
                CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 60, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.listOffsets(k).x + mr.light.Posn(j).x)), byTRAN, 0, iSize_Rec + 48, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.listOffsets(k).y + mr.light.Posn(j).y)), byTRAN, 0, iSize_Rec + 52, 4)
                CopyBytes(BitConverter.GetBytes(iTRAN), byTRAN, 0, iSize_Rec + 56, 4)
                iSize_Rec += 64
                ' With lightSource 1, only the first light with its first offset gets a record.
                If mr.lightSource = 1 Then Exit For
            Next
            If mr.lightSource = 1 Then Exit For
        Next
        ' The length excludes the 8-byte prefix; two base matrices plus three lights with one
        ' offset give 5 * 64 = 320.
        CopyBytes(BitConverter.GetBytes(CInt(iSize_Rec - 8)), byTRAN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Writes one 104-byte ANIP record per light and offset, light-major: a 72-byte block, a
    ''' 16-byte block ending in the radius and altitude values, and a 16-byte block holding 1, the
    ''' offset x and y, and -1. listANIP records each record's start relative to the section data,
    ''' so the second record is listed at 104.
    ''' </summary>
    Private Sub Make_ANIP()
        listANIP.Clear() : Dim iRec_Size As Integer, fRadius As Single, fAltitude As Single
        CopyBytes(GetBytesFromString_ASCII("ANIP"), byANIP, 0, 0, 4) : iRec_Size = 8

        For j As Integer = 0 To mr.light.Posn.Count - 1
            For k As Integer = 0 To mr.listOffsets.Count - 1
                listANIP.Add(iRec_Size - 8)
                CopyBytes(BitConverter.GetBytes(1), byANIP, 0, iRec_Size + 0, 2)
                CopyBytes(BitConverter.GetBytes(-1.0!), byANIP, 0, iRec_Size + 2, 4)
                CopyBytes(BitConverter.GetBytes(0), byANIP, 0, iRec_Size + 6, 64)
                CopyBytes(BitConverter.GetBytes(2), byANIP, 0, iRec_Size + 70, 2) : iRec_Size += 72
                If mr.light.Posn.Count > 1 Then
                    fRadius = 0.0! : fAltitude = -100.0!
                Else
                    fRadius = 0.0! : fAltitude = -100.0!
                End If
                CopyBytes(BitConverter.GetBytes(0), byANIP, 0, iRec_Size + 0, 4)
                CopyBytes(BitConverter.GetBytes(0), byANIP, 0, iRec_Size + 4, 4)
                CopyBytes(BitConverter.GetBytes(fRadius), byANIP, 0, iRec_Size + 8, 4)
                CopyBytes(BitConverter.GetBytes(fAltitude), byANIP, 0, iRec_Size + 12, 4) : iRec_Size += 16
                CopyBytes(BitConverter.GetBytes(CSng(1)), byANIP, 0, iRec_Size + 0, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.listOffsets(k).x)), byANIP, 0, iRec_Size + 4, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.listOffsets(k).y)), byANIP, 0, iRec_Size + 8, 4)
                CopyBytes(BitConverter.GetBytes(CSng(-1)), byANIP, 0, iRec_Size + 12, 4) : iRec_Size += 16
            Next
        Next
        CopyBytes(BitConverter.GetBytes(CInt(iRec_Size - 8)), byANIP, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' iBGL_Flag_ONOFF is the on/off field's file position and iANIC the file position where this
    ''' section will start, so each record can store a signed distance from itself. Two 6-byte
    ''' records with code 198 come first, carrying 0 and 1, then one 32-byte record with code 195
    ''' per light and offset.
    ''' </summary>
    Private Sub Make_ANIC(ByVal iBGL_Flag_ONOFF As Integer, ByVal iANIC As Integer)
        Dim iANICv As Integer, iANIP As Integer, iRec_Size As Integer, fAlt As Single

        CopyBytes(GetBytesFromString_ASCII("ANIC"), byANIC, 0, 0, 4)
        iRec_Size += 8
        'Used to turn off the .bgl GPU code.
        CopyBytes(BitConverter.GetBytes(CShort(198)), byANIC, 0, iRec_Size + 0, 2)
        CopyBytes(BitConverter.GetBytes(0), byANIC, 0, iRec_Size + 2, 2)
        CopyBytes(BitConverter.GetBytes(0), byANIC, 0, iRec_Size + 4, 2) : iRec_Size += 6

        'Used to turn on the .bgl GPU code.
        CopyBytes(BitConverter.GetBytes(CShort(198)), byANIC, 0, iRec_Size + 0, 2)
        CopyBytes(BitConverter.GetBytes(1), byANIC, 0, iRec_Size + 2, 2)
        CopyBytes(BitConverter.GetBytes(1), byANIC, 0, iRec_Size + 4, 2) : iRec_Size += 6

        iANICv = 0
        For j As Integer = 0 To mr.light.Posn.Count - 1
            If (mr.p.Flags And 4096) <> 0 Then fAlt = 0 Else fAlt = mr.light.Posn(j).z
            For k As Integer = 0 To mr.listOffsets.Count - 1
                CopyBytes(BitConverter.GetBytes(CShort(195)), byANIC, 0, iRec_Size + 0, 2)
                ' Example: an on/off field at 500, ANIC starting at 2000 and a record at 20 inside
                ' it give 500 - 2020 = -1520.
                CopyBytes(BitConverter.GetBytes(iBGL_Flag_ONOFF - (iANIC + iRec_Size)), byANIC, 0, iRec_Size + 2, 4) 'Distance to on_off field
                CopyBytes(BitConverter.GetBytes(CInt(j * 4)), byANIC, 0, iRec_Size + 6, 4)
                ' This is the distance back to the start of the ANIP data, valid only because ANIP
                ' is appended immediately before ANIC; listANIP then selects the matching ANIP
                ' record within that data.
                CopyBytes(BitConverter.GetBytes(CInt(0 - SectionDataSize(byANIP, 0) - iRec_Size)), byANIC, 0, iRec_Size + 10, 4)
                CopyBytes(BitConverter.GetBytes(CInt(listANIP.Item(iANICv))), byANIC, 0, iRec_Size + 14, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.light.Posn(j).x)), byANIC, 0, iRec_Size + 18, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.light.Posn(j).y)), byANIC, 0, iRec_Size + 22, 4)
                CopyBytes(BitConverter.GetBytes(CSng(fAlt)), byANIC, 0, iRec_Size + 26, 4)
                ' iANICv + 2 is this record's own index in the ANIC record list, after the two 198
                ' records, which is also the index Make_SCEN_9 gives its scene entry.
                CopyBytes(BitConverter.GetBytes(iANICv + 2), byANIC, 0, iRec_Size + 30, 2)
                iRec_Size += 32 : iANICv += 1
            Next
        Next
        CopyBytes(BitConverter.GetBytes(CInt(iRec_Size - 8)), byANIC, 0, 4, 4)

        ' Re-reads the records just written to list each one's offset and length for Make_SCEN_9.
        ' Step 0 leaves advancing to the j += iANIP in the body, which sizes each record by its
        ' code: 6 for 198 and 32 for 195.
        listANIC_Offset.Clear() : listANIC_Size.Clear()
        For j As Integer = 8 To SectionEnd(byANIC, 0) Step 0
            If BitConverter.ToInt16(byANIC, j) = 198 Then iANIP = 6 Else If BitConverter.ToInt16(byANIC, j) = 195 Then iANIP = 32
            listANIC_Size.Add(iANIP) : listANIC_Offset.Add(j) : j += iANIP
        Next
    End Sub

    ''' <summary>
    ''' Writes one 12-byte scene entry per ANIC record, starting at 10 after a two-byte count at 8.
    ''' Entry 0 links to 1 and entry 1 to 2 in the field at +2; entries from 2 on link to the next
    ''' one in the field at +4, and the last gets -1. With two lights and one offset, entries run 0
    ''' to 3, where entry 2 points to 3 and entry 3 ends the chain.
    ''' </summary>
    Private Sub Make_SCEN_9()
        Dim iCount, nTotalOffsets, iIE As Integer, iANIC As Integer = 10
        CopyBytes(GetBytesFromString_ASCII("SCEN"), bySCEN, 0, 0, 4)
        nTotalOffsets = mr.light.Posn.Count * mr.listOffsets.Count
        For iCount = 0 To nTotalOffsets + 1
            CopyBytes(BitConverter.GetBytes(iCount), bySCEN, 0, iANIC + 0, 2)
            If iCount = 0 Then
                CopyBytes(BitConverter.GetBytes(1), bySCEN, 0, iANIC + 2, 2)
                CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iANIC + 4, 2)
            Else
                If iCount = 1 Then iIE = iCount + 1 Else iIE = -1
                CopyBytes(BitConverter.GetBytes(iIE), bySCEN, 0, iANIC + 2, 2)
                If iCount > 1 And iCount <= nTotalOffsets Then iIE = iCount + 1 Else iIE = -1
                CopyBytes(BitConverter.GetBytes(iIE), bySCEN, 0, iANIC + 4, 2)
            End If
            CopyBytes(BitConverter.GetBytes(listANIC_Size.Item(iCount)), bySCEN, 0, iANIC + 6, 2)
            ' Distance from this entry to its ANIC record, relying on SCEN directly following
            ' ANIC: the record offset, minus the whole ANIC length, minus this entry's offset.
            CopyBytes(BitConverter.GetBytes(CInt(listANIC_Offset.Item(iCount) - SectionLength(byANIC, 0) - iANIC)), bySCEN, 0, iANIC + 8, 4)
            iANIC += 12
        Next
        ' After the loop, iCount is one past the last index, nTotalOffsets + 2, which is the
        ' number of entries written; the length is 10 + 12 * count - 8, so four entries give 50.
        CopyBytes(BitConverter.GetBytes(iCount), bySCEN, 0, 8, 2)

        CopyBytes(BitConverter.GetBytes(iANIC - 8), bySCEN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Writes the attach-point count at 8, then a table of four-byte entries, each holding the
    ''' point number plus 1 and the distance from the entry to its name. The null-terminated names
    ''' follow the table from i, reading attachpt_Model_n when lightSource is 0 and attachpt_Light_n
    ''' otherwise, with n counting from 1 light-major. Each point also gets an ATTO block colored
    ''' from its light's ColorIndex.
    ''' </summary>
    Private Sub Make_ATTA(ByVal fFSVer As Integer)
        Dim iRec_Size, i, iAttPt As Integer, sMsg As String
        CopyBytes(GetBytesFromString_ASCII("ATTA"), byATTA, 0, 0, 4) : iRec_Size = 8

        iAttPt = mr.light.Posn.Count * mr.listOffsets.Count
        CopyBytes(BitConverter.GetBytes(iAttPt), byATTA, 0, iRec_Size, 4) : i = iRec_Size + 4 * iAttPt

        iAttPt = 1
        For j As Integer = 0 To mr.light.Posn.Count - 1
            For k As Integer = 0 To mr.listOffsets.Count - 1
                CopyBytes(BitConverter.GetBytes(iAttPt + 1), byATTA, 0, iRec_Size + 0, 2)
                CopyBytes(BitConverter.GetBytes(i - iRec_Size), byATTA, 0, iRec_Size + 2, 2) : iRec_Size += 4
                If mr.lightSource <> 0 Then sMsg = "Light" Else sMsg = "Model"
                sMsg = "attachpt_" & sMsg & "_" & iAttPt.ToString
                CopyBytes(GetBytesFromString_ASCII(sMsg), byATTA, 0, i, -1)
                CopyBytes(BitConverter.GetBytes(0), byATTA, 0, i, 1)
                MakeATTO(mr, byATTO, mr.p.ColorIndex(j), sMsg, "", fFSVer)
                iAttPt += 1
            Next
        Next
        CopyBytes(BitConverter.GetBytes(CInt(i - 8)), byATTA, 0, 4, 4) 'Patch in filesize
    End Sub
#End Region

#Region "FSX"
    ''' <summary>
    ''' Loads the FSX Surface.mdl base model and returns the error from loading or from
    ''' GetSceneForAttachpt_FSX; only an empty message lets the sections be built and appended.
    ''' nTRAN and nSCEN from that call are the indexes where the attach-point TRAN and SCEN entries
    ''' start.
    ''' </summary>
    Friend Function MakeLight_Att_X(ByRef mr_ As ModelRef, ByRef byLight() As Byte, ByVal fFSVer As Integer) As String
        Dim nSCEN, nTRAN, iTEXT, iHeader As Integer, sMsg As String
        Dim listASM As New List(Of String)
        mr = mr_
        sMsg = ""
        If GetMdlFile(sPath_BaseModels_FSX & "\Surface.mdl", byLight, True) > 0 Then
            GetSections_X(byLight)
            Make_TEXT_X()
            CopySection(byINDE, byLight, 0, iTEXT)
            CopySection(byVERB, byLight, 0, iTEXT)
            sMsg = GetSceneForAttachpt_FSX(mr, nTRAN, nSCEN, byAMAP, bySCEN, byREFL)
        Else
            sMsg = "Cannot read " & sPath_BaseModels_FSX & "\Surface.mdl"
        End If

        If sMsg = "" Then
            Make_TRAN_X()
            ' SCEN must be finished before Make_AMAP and InitSG, which size themselves from
            ' bySCEN's length; Make_SCEN_X also sets nSCEN to 2 when the base SCEN was empty.
            Make_SCEN_X(nSCEN)
            Make_AMAP(nTRAN, nSCEN)
            ' Each scene-group section gets one 16-bit value per scene entry; only SGAL, with
            ' bEnable True, receives values other than -1.
            InitSG("SGAL", bySGAL, nSCEN, True)
            InitSG("SGVL", bySGVL, nSCEN, True)
            InitSG("SGJC", bySGJC, nSCEN, False)
            InitSG("SGBR", bySGBR, nSCEN, False)
            Make_ANIB(mr.needsControl)
            MakeBBOX_Nom(mr, byBBOX, NomBBOXSize(mr))
            MakeRADI_Max(mr)
            ' iTEXT becomes the running end of byLight after the header, and iHeader keeps the
            ' header end for the size patch.
            iTEXT = MakeFSXHeader(byLight, mr.guid.ToString, mr.name, byBBOX, byRADI, byCRAS)
            iHeader = iTEXT
            CopySection(byTEXT, byLight, 0, iTEXT)
            CopySection(byMATE, byLight, 0, iTEXT)
            CopySection(byTRAN, byLight, 0, iTEXT)
            CopySection(byINDE, byLight, 0, iTEXT)
            CopySection(byVERB, byLight, 0, iTEXT)
            ' An empty ANIP section, tag plus zero length, is written in place.
            CopyBytes(GetBytesFromString_ASCII("ANIP"), byLight, 0, iTEXT, 4)
            CopyBytes(BitConverter.GetBytes(0), byLight, 0, iTEXT, 4)
            CopySection(byVISL, byLight, 0, iTEXT)
            CopySection(byAMAP, byLight, 0, iTEXT)
            CopySection(bySCEN, byLight, 0, iTEXT)
            CopySection(bySGAL, byLight, 0, iTEXT)
            CopySection(bySGVL, byLight, 0, iTEXT)
            CopySection(bySGJC, byLight, 0, iTEXT)
            CopySection(bySGBR, byLight, 0, iTEXT)
            CopySection(byLODT, byLight, 0, iTEXT)
            CopySection(byANIB, byLight, 0, iTEXT)
            ' Make_REFL rebuilds byATTO, so it has to run before byATTO is appended.
            Make_REFL(nSCEN, fFSVer)
            CopySection(byREFL, byLight, 0, iTEXT)
            CopySection(byATTO, byLight, 0, iTEXT)
            ' The header length covers everything up to ATTO; SHAM, appended next, lies outside it
            ' but inside the file size patched last.
            CopyBytes(BitConverter.GetBytes(iTEXT - iHeader), byLight, 0, iHeader - 4, 4)
            MakeSHAD(mr, bySHAM, False)
            CopySection(bySHAM, byLight, 0, iTEXT)
            CopyBytes(BitConverter.GetBytes(iTEXT - 8), byLight, 0, 4, 4)              'Patch filesize
        End If
        Return sMsg
    End Function

    ''' <summary>
    ''' Splits the base model: BBOX is looked up inside RIFF, and every other section inside MDLD.
    ''' </summary>
    Private Sub GetSections_X(ByRef byMdl() As Byte)
        Dim iOffset As Integer = 0
        CopySection(byMdl, byBBOX, "BBOX", "RIFF", 0)
        CopySection(byMdl, byTEXT, "TEXT", "MDLD", 0)
        CopySection(byMdl, byMATE, "MATE", "MDLD", 0)
        CopySection(byMdl, byINDE, "INDE", "MDLD", 0)
        CopySection(byMdl, byVERB, "VERB", "MDLD", 0)
        CopySection(byMdl, byTRAN, "TRAN", "MDLD", 0)
        CopySection(byMdl, byAMAP, "AMAP", "MDLD", 0)
        CopySection(byMdl, bySCEN, "SCEN", "MDLD", 0)
        CopySection(byMdl, byLODT, "LODT", "MDLD", 0)
        CopySection(byMdl, byREFL, "REFL", "MDLD", 0)
    End Sub

    ''' <summary>
    ''' Replaces TEXT with an empty section.
    ''' </summary>
    Private Sub Make_TEXT_X()
        CopyBytes(GetBytesFromString_ASCII("TEXT"), byTEXT, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(0), byTEXT, 4, 4)
    End Sub

    ''' <summary>
    ''' Empty material section, tagged MAT3 when mr.fFSVer_Mdl is 4 and MATE otherwise.
    ''' </summary>
    Private Sub Make_MATE_X(ByVal fFSVer As Integer)
        Dim sName As String
        If mr.fFSVer_Mdl = 4 Then sName = "MAT3" Else sName = "MATE"
        CopyBytes(GetBytesFromString_ASCII(sName), byMATE, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(0), byMATE, 4, 4)
    End Sub

    ''' <summary>
    ''' Same matrices as Make_TRAN_9, but iSize_Rec is forced to 8, so the base model's TRAN content
    ''' is overwritten by the two base matrices. There is also a record for every light and offset
    ''' whatever lightSource is.
    ''' </summary>
    Private Sub Make_TRAN_X()
        Dim iSize_Rec As Integer = BitConverter.ToInt32(byTRAN, 4) + 8
        iSize_Rec = 8
        Dim iTRAN As Single

        If iSize_Rec = 8 Then
            CopyBytes(BitConverter.GetBytes(0), byTRAN, 0, 8, 128)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 0, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 20, 4)
            CopyBytes(BitConverter.GetBytes(-1.0!), byTRAN, 0, iSize_Rec + 40, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 60, 4) : iSize_Rec += 64
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 0, 4)
            CopyBytes(BitConverter.GetBytes(-1.0!), byTRAN, 0, iSize_Rec + 24, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 36, 4)
            CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 60, 4) : iSize_Rec += 64
        End If

        For j As Integer = 0 To mr.light.Posn.Count - 1
            If (mr.p.Flags And 4096) <> 0 Then iTRAN = 0 Else iTRAN = mr.light.Posn(j).z
            For k As Integer = 0 To mr.listOffsets.Count - 1
                CopyBytes(byTRAN, byTRAN, 72, iSize_Rec + 0, 64)
                CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 0, 4)
                CopyBytes(BitConverter.GetBytes(-1.0!), byTRAN, 0, iSize_Rec + 24, 4)
                CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 36, 4)
                CopyBytes(BitConverter.GetBytes(1.0!), byTRAN, 0, iSize_Rec + 60, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.listOffsets(k).x + mr.light.Posn(j).x)), byTRAN, 0, iSize_Rec + 48, 4)
                CopyBytes(BitConverter.GetBytes(CSng(mr.listOffsets(k).y + mr.light.Posn(j).y)), byTRAN, 0, iSize_Rec + 52, 4)
                CopyBytes(BitConverter.GetBytes(iTRAN), byTRAN, 0, iSize_Rec + 56, 4)
                iSize_Rec += 64
            Next
        Next
        CopyBytes(BitConverter.GetBytes(CInt(iSize_Rec - 8)), byTRAN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Appends 8-byte scene entries whose field at +4 equals the entry's own index times 8. An
    ''' empty SCEN first gets entries 0 and 1, and nSCEN_AttPt, passed by reference, is set to 2;
    ''' otherwise iSize_Rec steps back one entry, so the first attach entry is written over the last
    ''' existing one.
    ''' </summary>
    Private Sub Make_SCEN_X(ByRef nSCEN_AttPt As Integer)
        Dim iSize_Rec As Integer = BitConverter.ToInt32(bySCEN, 4) + 8

        If iSize_Rec = 8 Then
            CopyBytes(BitConverter.GetBytes(1), bySCEN, 0, iSize_Rec + 0, 2)
            CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iSize_Rec + 2, 2)
            CopyBytes(BitConverter.GetBytes(0), bySCEN, 0, iSize_Rec + 4, 2)
            CopyBytes(BitConverter.GetBytes(0), bySCEN, 0, iSize_Rec + 6, 2) : iSize_Rec += 8
            CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iSize_Rec + 0, 2)
            CopyBytes(BitConverter.GetBytes(2), bySCEN, 0, iSize_Rec + 2, 2)
            CopyBytes(BitConverter.GetBytes(8), bySCEN, 0, iSize_Rec + 4, 2)
            CopyBytes(BitConverter.GetBytes(0), bySCEN, 0, iSize_Rec + 6, 2) : iSize_Rec += 8
            nSCEN_AttPt = 2
        Else
            iSize_Rec -= 8
        End If

        ' Attach entry j sits at index j + nSCEN_AttPt and links to the next index at +2. Starting
        ' empty with two lights and one offset: entry 2 = (-1, 3, 16, 0) and entry 3 = (-1, 4, 24,
        ' 0) before the final link is cleared.
        For j As Integer = 0 To mr.light.Posn.Count * mr.listOffsets.Count - 1
            CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iSize_Rec + 0, 2)
            CopyBytes(BitConverter.GetBytes(j + nSCEN_AttPt + 1), bySCEN, 0, iSize_Rec + 2, 2)
            CopyBytes(BitConverter.GetBytes((j + nSCEN_AttPt) * 8), bySCEN, 0, iSize_Rec + 4, 2)
            CopyBytes(BitConverter.GetBytes(0), bySCEN, 0, iSize_Rec + 6, 2) : iSize_Rec += 8
        Next
        ' The last entry's link becomes -1 to end the chain; the length is the end offset minus 8,
        ' which is 32 for the four entries above.
        CopyBytes(BitConverter.GetBytes(-1), bySCEN, 0, iSize_Rec - 8 + 2, 2)
        CopyBytes(BitConverter.GetBytes(iSize_Rec - 8), bySCEN, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Maps scene entries to TRAN entries with 8-byte (flag, index) pairs after two fixed pairs,
    ''' (1, 0) and (flag, 1); that flag is 1 for several lights and 2 for one, and the per-entry
    ''' flag is the reverse. Scene entries from index 2 to the last map to nTRAN_AttPt + (iSCEN -
    ''' nSCEN_AttPt), so with both at 2, entry 3 maps to TRAN 3.
    ''' </summary>
    Private Sub Make_AMAP(ByVal nTRAN_AttPt As Integer, ByVal nSCEN_AttPt As Integer)
        Dim iSCEN, iTRAN, iFlag As Integer, iSize_Rec As Integer = 8

        CopyBytes(BitConverter.GetBytes(1), byAMAP, 0, iSize_Rec, 4)
        CopyBytes(BitConverter.GetBytes(0), byAMAP, 0, iSize_Rec, 4)
        If mr.light.Posn.Count > 1 Then iFlag = 1 Else iFlag = 2
        CopyBytes(BitConverter.GetBytes(iFlag), byAMAP, 0, iSize_Rec, 4)
        CopyBytes(BitConverter.GetBytes(1), byAMAP, 0, iSize_Rec, 4)

        iSCEN = 2
        For iSCEN = iSCEN To BitConverter.ToInt32(bySCEN, 4) \ 8 - 1
            If iSCEN = nSCEN_AttPt Then iTRAN = nTRAN_AttPt Else iTRAN = nTRAN_AttPt + (iSCEN - nSCEN_AttPt)
            If mr.light.Posn.Count > 1 Then iFlag = 2 Else iFlag = 1
            CopyBytes(BitConverter.GetBytes(iFlag), byAMAP, 0, iSize_Rec, 4)
            CopyBytes(BitConverter.GetBytes(iTRAN), byAMAP, 0, iSize_Rec, 4)
        Next
        CopyBytes(BitConverter.GetBytes(iSize_Rec - 8), byAMAP, 0, 4, 4)
    End Sub

    ''' <summary>
    ''' Rebuilds byATTO and writes one REFP subsection per light and offset: scene index nSCEN +
    ''' iIndex, the name length including its null, and the name Light_iIndex, where iIndex = j *
    ''' offsets + k. With two offsets, light 1 at offset 0 gives iIndex 2, name Light_2 of length 8,
    ''' and scene nSCEN + 2.
    ''' </summary>
    Private Sub Make_REFL(ByVal nSCEN As Integer, ByVal fFSVer As Integer)
        Dim sName As String, iSize_Rec, iREFP, iIndex As Integer
        Dim sType As String = "Light"
        ReDim byATTO(-1)

        CopyBytes(GetBytesFromString_ASCII("REFL"), byREFL, 0, 0, 4) : iSize_Rec = 8
        For j As Integer = 0 To mr.light.Posn.Count - 1
            For k As Integer = 0 To mr.listOffsets.Count - 1
                iIndex = j * mr.listOffsets.Count + k
                ' The += 4 after the tag leaves room for the subsection length, which is patched
                ' at iREFP - 4 once the name is written.
                CopyBytes(GetBytesFromString_ASCII("REFP"), byREFL, 0, iSize_Rec, 4) : iSize_Rec += 4 : iREFP = iSize_Rec
                CopyBytes(BitConverter.GetBytes(nSCEN + iIndex), byREFL, 0, iSize_Rec, 4)
                sName = sType & "_" & iIndex.ToString
                CopyBytes(BitConverter.GetBytes(sName.Length + 1), byREFL, 0, iSize_Rec, 4)
                CopyBytes(GetBytesFromString_ASCII(sName), byREFL, 0, iSize_Rec, -1)
                CopyBytes(BitConverter.GetBytes(0), byREFL, 0, iSize_Rec, 1)
                CopyBytes(BitConverter.GetBytes(iSize_Rec - iREFP), byREFL, 0, iREFP - 4, 4)
                ' The ATTO block carries the same name as its REFP entry and is colored from the
                ' light's ColorIndex.
                MakeATTO(mr, byATTO, mr.p.ColorIndex(j), sName, "", fFSVer)
            Next
        Next
        CopyBytes(BitConverter.GetBytes(iSize_Rec - 8), byREFL, 0, 4, 4) 'Patch in filesize
    End Sub

    ''' <summary>
    ''' Writes an empty index section: IND3 with a 4-byte stride when the module field fFSVer_Mdl is
    ''' 4, INDE with a 2-byte stride otherwise.
    ''' </summary>
    Private Sub Make_INDE(ByVal fFSVer As Integer)
        Dim listIndex() As Integer = {0, 1, 2, 1, 0, 3, 4, 5, 6, 5, 4, 7, 8, 9, 10, 9, 8, 11}
        Dim iSize_Rec, iStride As Integer

        If fFSVer_Mdl = 4 Then
            CopyBytes(GetBytesFromString_ASCII("IND3"), byINDE, 0, 0, 4)
            iStride = 4
        Else
            CopyBytes(GetBytesFromString_ASCII("INDE"), byINDE, 0, 0, 4)
            iStride = 2
        End If
        iSize_Rec = 8
        CopyBytes(BitConverter.GetBytes(CUInt(iSize_Rec - 8)), byINDE, 4, 4)
    End Sub

    ''' <summary>
    ''' Empty LODT section, tag plus zero length.
    ''' </summary>
    Private Sub Make_LODT()
        CopyBytes(GetBytesFromString_ASCII("LODT"), byLODT, 0, 0, 4)
        CopyBytes(BitConverter.GetBytes(0), byLODT, 4, 4)
    End Sub

    ''' <summary>
    ''' Writes the tag, then nSCEN * 2 as the length, then one 16-bit value per scene entry, where
    ''' nSCEN is bySCEN's data length divided by 8.
    ''' </summary>
    Private Sub InitSG(ByVal sName As String, ByRef data() As Byte, ByVal nSCEN_AttPt As Integer, ByVal bEnable As Boolean)
        Dim i, iValue As Integer
        Dim nSCEN As Integer = BitConverter.ToInt32(bySCEN, 4) \ 8, iSize_Rec As Integer = 0

        CopyBytes(GetBytesFromString_ASCII(sName), data, 0, iSize_Rec, 4)
        CopyBytes(BitConverter.GetBytes(nSCEN * 2), data, 0, iSize_Rec, 4)
        For i = 0 To nSCEN - 1
            ' data Is bySGAL compares references, so only the SGAL buffer gets values. With
            ' several lights, entry i maps to light (i - 2) \ offsets, so with two offsets entries
            ' 2 and 3 give 0 and entries 4 and 5 give 1; with one light, only entry 1 gets 0.
            ' Every other entry gets -1.
            If data Is bySGAL And bEnable Then
                If mr.light.Posn.Count > 1 Then
                    If i < 2 Then iValue = -1 Else iValue = (i - 2) \ mr.listOffsets.Count
                Else
                    If i = 1 Then iValue = 0 Else iValue = -1
                End If
            Else
                iValue = -1
            End If
            CopyBytes(BitConverter.GetBytes(iValue), data, 0, iSize_Rec, 2)
        Next
    End Sub

    ''' <summary>
    ''' Builds ANIB as nested tagged chunks, each with a length slot patched once its contents are
    ''' known: RIFF holds XANH and XANL, and XANL holds one XANI per light with a new GUID, "Sim",
    ''' "AutoPlay", an XAPC expression, an XANS and two XANK keys.
    ''' </summary>
    Private Sub Make_ANIB(ByVal bNeedsControl As Boolean)
        Dim iSize_Rec, iXANL, iXANI, iXAPC, iXANS, iXANK, iRIFF, iBit As Integer
        Dim sExpr, sName As String
        Dim fX, fY As Single

        CopyBytes(GetBytesFromString_ASCII("ANIB"), byANIB, 0, 0, 4) : iSize_Rec = 8
        CopyBytes(GetBytesFromString_ASCII("RIFF"), byANIB, 0, iSize_Rec, 4) : iSize_Rec += 4 : iRIFF = iSize_Rec
        CopyBytes(GetBytesFromString_ASCII("XANH"), byANIB, 0, iSize_Rec, 4)
        CopyBytes(BitConverter.GetBytes(4), byANIB, 0, iSize_Rec, 4)
        CopyBytes(BitConverter.GetBytes(9.2!), byANIB, 0, iSize_Rec, 4)
        CopyBytes(GetBytesFromString_ASCII("XANL"), byANIB, 0, iSize_Rec, 4) : iSize_Rec += 4 : iXANL = iSize_Rec

        iBit = 1
        For j As Integer = 0 To mr.light.Posn.Count - 1
            CopyBytes(GetBytesFromString_ASCII("XANI"), byANIB, 0, iSize_Rec, 4) : iSize_Rec += 4 : iXANI = iSize_Rec
            CopyBytes(Guid.NewGuid.ToByteArray, byANIB, 0, iSize_Rec + 0, 16)
            CopyBytes(GetBytesFromString_ASCII("Sim"), byANIB, 0, iSize_Rec + 20, 16)
            sName = "AutoPlay"
            iSize_Rec += 36
            CopyBytes(GetBytesFromString_ASCII(sName), byANIB, 0, iSize_Rec, sName.Length + 1)
            ' 50 is written back into the XANI header at +16 after the name is appended.
            CopyBytes(BitConverter.GetBytes(50.0!), byANIB, 0, iXANI + 16, 4)

            iXAPC = iSize_Rec
            CopyBytes(GetBytesFromString_ASCII("XAPC"), byANIB, 0, iSize_Rec, 4) : iSize_Rec += 4
            CopyBytes(GetBytesFromString_ASCII(vbCrLf & "".PadRight(12)), byANIB, 0, iSize_Rec, -1)
            If bNeedsControl Then
                ' With bNeedsControl, each light tests its own bit, doubling per light as 0x01,
                ' 0x02, 0x04, so the third light reads 0x04. Otherwise every light uses the
                ' time-of-day expression, giving 0 when the enum is 1 and 50 otherwise.
                sExpr = "(A:VELOCITY BODY Z, number) near 0x" & iBit.ToString("x2") & " & if{ 50 } els{ 0 }"
                iBit += iBit
            Else
                sExpr = "(E:TIME OF DAY, Enum) 1 == if{ 0 } els{ 50 }"
            End If
            CopyBytes(GetBytesFromString_ASCII(sExpr), byANIB, 0, iSize_Rec, sExpr.Length)
            CopyBytes(GetBytesFromString_ASCII(vbCrLf & vbTab & vbTab & vbTab & "".PadRight(4)), byANIB, 0, iSize_Rec, 10)
            CopyBytes(BitConverter.GetBytes(iSize_Rec - iXAPC - 8), byANIB, 0, iXAPC + 4, 4)

            CopyBytes(GetBytesFromString_ASCII("XANS"), byANIB, 0, iSize_Rec, 4) : iSize_Rec += 4 : iXANS = iSize_Rec
            ' XANS holds 2, the light index j and 50.
            CopyBytes(BitConverter.GetBytes(2), byANIB, 0, iSize_Rec + 0, 4)
            CopyBytes(BitConverter.GetBytes(j), byANIB, 0, iSize_Rec + 4, 4)
            CopyBytes(BitConverter.GetBytes(50.0!), byANIB, 0, iSize_Rec + 8, 4) : iSize_Rec += 12

            CopyBytes(GetBytesFromString_ASCII("XANK"), byANIB, 0, iSize_Rec, 4) : iSize_Rec += 4 : iXANK = iSize_Rec
            ' The first key stores the byte 3, a 0, then 0, fX and fY, where (fX, fY) is (0, -100)
            ' with several lights and (-100, 0) with one; the second key stores 3, 50 and zeros.
            CopyBytes(BitConverter.GetBytes(3), byANIB, 0, iSize_Rec + 0, 1)
            CopyBytes(BitConverter.GetBytes(0), byANIB, 0, iSize_Rec + 1, 4) : iSize_Rec += 5
            If mr.light.Posn.Count > 1 Then
                fX = 0.0! : fY = -100.0!
            Else
                fX = -100.0! : fY = 0.0!
            End If
            CopyBytes(BitConverter.GetBytes(0), byANIB, 0, iSize_Rec, 4)
            CopyBytes(BitConverter.GetBytes(fX), byANIB, 0, iSize_Rec, 4)
            CopyBytes(BitConverter.GetBytes(fY), byANIB, 0, iSize_Rec, 4)
            CopyBytes(BitConverter.GetBytes(iSize_Rec - iXANK), byANIB, 0, iXANK - 4, 4)

            CopyBytes(GetBytesFromString_ASCII("XANK"), byANIB, 0, iSize_Rec, 4) : iSize_Rec += 4 : iXANK = iSize_Rec
            CopyBytes(BitConverter.GetBytes(3), byANIB, 0, iSize_Rec + 0, 1)
            CopyBytes(BitConverter.GetBytes(50.0!), byANIB, 0, iSize_Rec + 1, 4) : iSize_Rec += 5
            CopyBytes(BitConverter.GetBytes(0), byANIB, 0, iSize_Rec, 4)
            CopyBytes(BitConverter.GetBytes(0), byANIB, 0, iSize_Rec, 4)
            CopyBytes(BitConverter.GetBytes(0), byANIB, 0, iSize_Rec, 4)
            CopyBytes(BitConverter.GetBytes(iSize_Rec - iXANK), byANIB, 0, iXANK - 4, 4)

            ' Lengths are closed from inner to outer, XANS and XANI per light, then XANL, RIFF and
            ' the section; each is measured from just after its own length slot.
            CopyBytes(BitConverter.GetBytes(iSize_Rec - iXANS), byANIB, 0, iXANS - 4, 4)
            CopyBytes(BitConverter.GetBytes(iSize_Rec - iXANI), byANIB, 0, iXANI - 4, 4)
        Next
        CopyBytes(BitConverter.GetBytes(iSize_Rec - iXANL), byANIB, 0, iXANL - 4, 4)
        CopyBytes(BitConverter.GetBytes(iSize_Rec - iRIFF), byANIB, 0, iRIFF - 4, 4)
        CopyBytes(BitConverter.GetBytes(iSize_Rec - 8), byANIB, 0, 4, 4) 'Patch in filesize
    End Sub

    ''' <summary>
    ''' Writes a VERT section. For fFSVer 0 it holds record 181, a reserved two-byte slot filled
    ''' with iVERT (0), a zero int and record 34, laid out as in Make_TEXT_9. The returned message
    ''' is always empty.
    ''' </summary>
    Private Function Make_VERT(ByVal fFSVer As Integer) As String
        Dim iVERT, iSize_Rec, iSize_Pos As Integer, sMsg As String = ""
        iVERT = 0
        listLOD.Clear()

        CopyBytes(GetBytesFromString_ASCII("VERT"), byVERT, 0, 0, 12) : iSize_Rec = 8
        If fFSVer = 0 Then
            CopyBytes(BitConverter.GetBytes(CShort(181)), byVERT, iSize_Rec, 2) : iSize_Pos = iSize_Rec : iSize_Rec += 2
            CopyBytes(BitConverter.GetBytes(0), byVERT, iSize_Rec, 4)
        End If
        If fFSVer = 0 Then
            CopyBytes(BitConverter.GetBytes(CShort(34)), byVERT, iSize_Rec, 2)
            CopyBytes(BitConverter.GetBytes(iVERT), byVERT, iSize_Pos, 2)
        End If
        CopyBytes(BitConverter.GetBytes(iSize_Rec - 8), byVERT, 4, 4)
        Return sMsg
    End Function
#End Region
End Module
End Namespace
