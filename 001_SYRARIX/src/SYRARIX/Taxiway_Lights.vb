' Builds taxiway light placements by walking each taxiway surface's segments in order and
' collecting left edge, centerline and right edge points into running point lists. Each run
' becomes evenly spaced lights on one of three strips: index 0 for the left edge, 1 for the
' centerline and 2 for the right edge. GetTwyLights clears earlier results, calls InitBaseStrips
' once, then calls PlaceLights for each surface. The module-level fields carry the current
' surface, segment and per-side state through BuildLine, the partition helpers,
' MakePlacements_Edge and SpreadLights, so those calls must happen inside one PlaceLights pass.
' Segment flag bits 1, 2 and 4 mark left, centerline and right lights as done, and later runs read
' them to decide whether to place their own end light.
Namespace SYRARIX
Module Taxiway_Lights
    ''' <summary>
    ''' One point of a run. Hdg and Len describe the piece arriving at this point from the previous
    ''' one. dHdg_Prev and dHdg_Next are the absolute heading changes at its two ends. NdxSegment is
    ''' the surface segment the point came from, and is used later to read or set that segment's
    ''' done flags.
    ''' </summary>
    Friend Class EdgeData
        Friend Hdg As Double = 0
        Friend Len As Double = 0
        Friend dHdg_Prev As Double = 0
        Friend dHdg_Next As Double = 0
        Friend Posn As New LatLon
        Friend NdxSegment As Integer
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal posn_ As LatLon, ByVal iSegment As Integer)
            Posn = posn_
            NdxSegment = iSegment
        End Sub
    End Class


    ''' <summary>
    ''' Per side, a code for the run being collected: 0 is a straight middle run, -1 an ordinary
    ''' curved run, -2 a curve at the start of the first segment that joins a previous link, and 2 a
    ''' curve at the end of the last segment that joins a next link. It decides when BuildLine
    ''' flushes and which spacing mode SpreadLights uses.
    ''' </summary>
    Dim fCurve(2) As Integer
    ''' <summary>
    ''' Working strips for the current surface, indexed like every per-side array here (0 left edge,
    ''' 1 centerline, 2 right edge); each is a deep copy of one of the two base strips.
    ''' </summary>
    Dim strip(2) As Strip
    Dim stripBase_Edge As Strip
    Dim stripBase_CL As Strip
    Dim colorEdge As String
    Dim colorCL_F As String
    Dim colorCL_B As String
    Dim lightFlags As Integer
    Dim intervalCnrLights As Integer
    Dim spacingEdge As Double
    Dim spacingCL As Double
    Dim offsetEdge As Double
    Dim offsetCL As Double
    Dim spacingEdge_Min As Double
    Dim spacingCL_Min As Double
    ''' <summary>
    ''' Sideways distance passed to MakePlacement; side 0 gets the negated edge offset, so its
    ''' lights fall on the opposite side of the heading from side 2's.
    ''' </summary>
    Dim offset(2) As Double

    Dim z As Integer

    Dim surface As Surface
    Dim segment As Segment
    Dim iSurface As Integer
    Dim isegment As Integer
    Dim bGetFirst As Boolean


    ''' <summary>
    ''' listEdge holds the run being accumulated per side, across segments. The In, Mid and Out
    ''' lists hold only the current segment's points, split around ndxMid by PartitionLines.
    ''' </summary>
    Dim listEdge(2) As List(Of EdgeData)
    Dim listLine_In(2) As List(Of LatLon)
    Dim listline_Mid(2) As List(Of LatLon)
    Dim listLine_Out(2) As List(Of LatLon)

    ''' <summary>
    ''' True when a neighbour already carries a light at the run's start (lfPrev) or end (lfLast);
    ''' SpreadLights then leaves out that end light.
    ''' </summary>
    Dim lfPrev(2) As Boolean
    Dim lfNext(2) As Boolean

    Dim ndxLinkPrev(2) As Integer
    Dim ndxLinkNext(2) As Integer
    Dim hdgPrev(2) As Double
    Dim hdgMid(2) As Double
    Dim hdgNext(2) As Double

    Dim lfLast(2) As Boolean
    Dim link As TwyLink
    Dim fInner_In As Integer
    Dim fInner_Out As Integer
    ''' <summary>
    ''' Extra corner points computed by ExtraNode for the start (In) and end (Out) of the segment;
    ''' fInner_In and fInner_Out say which side they belong to.
    ''' </summary>
    Dim vInsert_In As New LatLon
    Dim vInsert_Out As New LatLon
    ''' <summary>
    ''' Set per segment to 0.75 of the link width; a shorter gap after the mid node makes Lights_In
    ''' take the whole line as one curve.
    ''' </summary>
    Dim nCurveLimit As Double
    ''' <summary>
    ''' Limits the missing-model message to one per InitBaseStrips call.
    ''' </summary>
    Dim bModelMissingShown As Boolean

    ''' <summary>
    ''' Rebuilds taxiway light strips in liststrips for one surface, or for all surfaces when
    ''' iSurface is negative. Both loops skip surfaces that IsTwySurface rejects.
    ''' </summary>
    Friend Sub GetTwyLights(ByRef liststrips As List(Of Strip), ByVal iSurface As Integer)

        Dim isegment As Integer
        Dim n As Integer
        Dim k As Integer
        Dim kStart As Integer
        Dim kEnd As Integer
        Dim ndxSurface As Integer
        Dim thisSurface As Surface

        If iSurface >= 0 Then
            kStart = iSurface
            kEnd = iSurface
        Else
            kStart = 0
            kEnd = listSurfaces.Count - 1
        End If


        For ndxSurface = kStart To kEnd
            If IsTwySurface(ndxSurface) Then
                For Each segment In listSurfaces(ndxSurface).Segments
                    ' Clearing bit 8192 on the links and bits 0-2 on the segments drops the done
                    ' flags from earlier runs, so they cannot suppress end lights in this pass.
                    listTwyLinks(segment.Index).Flags = listTwyLinks(segment.Index).Flags And Not 8192
                    segment.Flags = segment.Flags And Not 7
                Next

                Dim thisname As String = listSurfaces(ndxSurface).Name
                ' Iterates backwards so that RemoveAt does not shift unvisited entries and skip
                ' one.
                For isegment = liststrips.Count - 1 To 0 Step -1
                    If liststrips(isegment).SurfaceRef.Equals(thisname) AndAlso IsTwyStrip(liststrips(isegment)) Then
                        liststrips.RemoveAt(isegment)
                    End If
                Next
            End If
        Next

        ' Base strips are built once, after all removals; only their SurfaceRef changes per
        ' surface.
        InitBaseStrips()

        For ndxSurface = kStart To kEnd
            If IsTwySurface(ndxSurface) Then
                thisSurface = listSurfaces(ndxSurface)
                stripBase_Edge.SurfaceRef = thisSurface.Name
                stripBase_CL.SurfaceRef = thisSurface.Name

                PlaceLights(ndxSurface)

                For Each segment In thisSurface.Segments
                    ' Bit 8192 on a link marks that its surface has been lit; it is cleared again
                    ' at the start of the next rebuild.
                    listTwyLinks(segment.Index).Flags = listTwyLinks(segment.Index).Flags Or 8192
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds a strip only if it has at least one placement, generating its points first; a Nothing
    ''' or empty strip is dropped.
    ''' </summary>
    Private Sub SaveStrip(ByVal strip As Strip, ByRef liststrips As List(Of Strip))

        If Not strip Is Nothing Then
            If strip.Placements.Count > 0 Then
                MakePoints_Strip(strip)
                liststrips.Add(strip)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the two template strips and the module-wide colors, spacings and offsets from the
    ''' current taxiway settings.
    ''' </summary>
    Private Sub InitBaseStrips()

        bModelMissingShown = False
        stripBase_Edge = New Strip
        stripBase_Edge.Corner_Deg = nTwyLt_Deg_Turn.ToString
        stripBase_Edge.MaxLightInterval_Deg = nTwyLt_Deg_Interval.ToString
        ' In VB True is -1, so 16 And (k2M_Dist <> 1) gives 16 only when k2M_Dist is not 1.
        ' Intensity takes bits 0-1, and the complexity index plus one bits 8-10.
        stripBase_Edge.Flags = (16 And (k2M_Dist <> 1)) Or 32 Or (nTwyLt_Intensity And 3) Or ((nTwyLt_Complexity + 1) << 8)

        ' Copied before the edge-only model and offset fields are set, so the centerline strip
        ' shares the corner and flag settings but gets its own model, type and offset.
        stripBase_CL = stripBase_Edge.DeepCopy
        colorEdge = sTwy_This_Color_Edge
        colorCL_F = sTwy_This_Color_CL_F
        colorCL_B = sTwy_This_Color_CL_B
        intervalCnrLights = nTwyLt_Deg_Interval
        spacingEdge = nTwy_This_Nom_Spacing_Edge
        spacingEdge_Min = nTwy_This_Min_Spacing_Edge
        offsetEdge = nTwy_This_Offset_Edge
        spacingCL = nTwy_This_Nom_Spacing_CL
        spacingCL_Min = nTwy_This_Nom_Spacing_CL
        offsetCL = nTwy_This_Offset_CL

        stripBase_CL.ModelName = sTwy_This_BaseModel_CL
        Dim flag As Integer
        ' Bit 65536 marks omnidirectional centerline lights and bit 131072 directional ones;
        ' exactly one of the two is set.
        If bTwyLt_Omni Then
            flag = 65536
        Else
            flag = 131072
        End If
        stripBase_CL.Flags = stripBase_CL.Flags Or flag
        stripBase_CL.Type = 22

        ' Settings are in meters and are divided by k2M_Dist before being stored as text on the
        ' strip.
        stripBase_CL.Offset_FromCL = (offsetCL / k2M_Dist).ToString
        stripBase_CL.Spacing_Towers = (spacingCL / k2M_Dist).ToString

        stripBase_Edge.ModelName = sTwy_This_BaseModel_Edge
        stripBase_Edge.Offset_FromEdge = (offsetEdge / k2M_Dist).ToString
        stripBase_Edge.Spacing_Towers = (spacingEdge / k2M_Dist).ToString
    End Sub

    ''' <summary>
    ''' Places lights for one surface. Consecutive lit segments join one run per side, a run is
    ''' flushed whenever its kind changes, and the three strips are saved at the end.
    ''' </summary>
    Private Sub PlaceLights(ByVal iSurface_ As Integer)

        iSurface = iSurface_
        surface = listSurfaces(iSurface)

        Dim ndx As Integer
        Dim n As Integer
        Dim flagLinkTypeCurrent As Integer
        Dim lfLeft As Boolean
        Dim lfRight As Boolean
        Dim lfCL As Boolean
        Dim lfLeftPrev As Boolean
        Dim lfRightPrev As Boolean
        ' Scans back for any segment whose link has a light bit (1 left, 2 centerline, 4 right).
        ' With none, the sub exits before any strip is created, so nothing is saved.
        ndx = surface.Segments.Count - 1
        While (ndx >= 0)
            If (listTwyLinks(surface.Segments(ndx).Index).Flags And 7) <> 0 Then
                Exit While
            Else
                ndx = ndx - 1
            End If
        End While
        If ndx < 0 Then Exit Sub

        n = 0
        ' Visits sides in the order 0, 2, 1, resetting each side's run state and giving it its
        ' strip type (20, 21, 22) and offset.
        Do
            lfPrev(n) = False
            lfLast(n) = False
            listEdge(n) = New List(Of EdgeData)
            ndxLinkPrev(n) = surface.NdxLink_Prev(n)
            ndxLinkNext(n) = surface.NdxLink_Next(n)
            If n = 1 Then
                strip(n) = stripBase_CL.DeepCopy
            Else
                strip(n) = stripBase_Edge.DeepCopy
            End If
            If n = 0 Then
                strip(n) = stripBase_Edge.DeepCopy
                strip(n).Type = 20
                offset(n) = -offsetEdge
                n = 2
            ElseIf n = 2 Then
                strip(n) = stripBase_Edge.DeepCopy
                strip(n).Type = 21
                offset(n) = offsetEdge
                n = 1
            Else
                strip(n) = stripBase_CL.DeepCopy
                strip(n).Type = 22
                offset(n) = offsetCL
                Exit Do
            End If
        Loop

        Dim bLeftPrevLast As Boolean = False
        Dim bRightPrevLast As Boolean = False
        lfPrev(0) = False
        lfPrev(2) = False

        fCurve(0) = 0
        fCurve(2) = 0
        fCurve(1) = 0

        For isegment = 0 To surface.Segments.Count - 1
            segment = surface.Segments(isegment)
            segment.Flags = segment.Flags And Not 16
            flagLinkTypeCurrent = (listTwyLinks(segment.Index).Flags And 7)
            ' A lit segment whose mid indices are negative or leave no following node cannot be
            ' partitioned, so it is treated as unlit and marked with bit 16.
            If flagLinkTypeCurrent <> 0 AndAlso ((segment.ndxMid(0) < 0 OrElse segment.ndxMid(2) < 0) OrElse (segment.ndxMid(0) >= segment.Line(0).Count - 1) OrElse (segment.ndxMid(2) >= segment.Line(2).Count - 1)) Then
                flagLinkTypeCurrent = 0
                segment.Flags = segment.Flags Or 16
            End If


            lfLeft = ((flagLinkTypeCurrent And 1) <> 0)
            lfRight = ((flagLinkTypeCurrent And 4) <> 0)
            lfCL = ((flagLinkTypeCurrent And 2) <> 0)

            ' When the set of lit edges changes between segments, the open edge runs on both sides
            ' are flushed so that no run spans the change.
            If (lfLeft <> bLeftPrevLast) OrElse (lfRight <> bRightPrevLast) Then
                MakePlacements_Edge(0, False)
                MakePlacements_Edge(2, False)
            End If
            bLeftPrevLast = lfLeft
            bRightPrevLast = lfRight

            ' Headings must be gathered before PartitionLines, because BuildLine and SpreadLights
            ' read hdgPrev, hdgMid and hdgNext.
            If flagLinkTypeCurrent <> 0 Then
                GetSegmentData(isegment, 0)
                GetSegmentData(isegment, 2)
                PartitionLines()
                If lfLeft Then BuildLine(0)
                If lfRight Then BuildLine(2)
                lfPrev(0) = False
                lfPrev(2) = False
            End If

            If lfCL Then
                ' At the start of a centerline run, checks whether a neighbouring link at the
                ' start point already has centerline lights, so the first light can be left out.
                If listEdge(1).Count = 0 Then
                    lfPrev(1) = SegmentEndLight_CL(segment.Index, True)
                End If
                For n = 0 To segment.Line(1).Count - 1
                    listEdge(1).Add(New EdgeData(segment.Line(1)(n), isegment))
                Next
                segment.Flags = segment.Flags Or 2
            End If

            ' A centerline run ends at the first segment without centerline lights or at the last
            ' segment. lfLast is taken from the end point of the segment that supplied the run's
            ' last point.
            If (Not lfCL) OrElse (isegment = surface.Segments.Count - 1) Then
                If listEdge(1).Count > 0 Then lfLast(1) = SegmentEndLight_CL(surface.Segments(listEdge(1)(listEdge(1).Count - 1).NdxSegment).Index, False)
                SpreadLights(1, spacingCL, Not lfPrev(1), Not lfLast(1))
                If Not lfCL Then listEdge(1) = New List(Of EdgeData)
            End If

        Next

        ' Flushes edge runs still open after the last segment before the strips are saved.
        MakePlacements_Edge(0, False)
        MakePlacements_Edge(2, False)
        SaveStrip(strip(0), listStrips)
        SaveStrip(strip(2), listStrips)
        SaveStrip(strip(1), listStrips)
        ' Lets the UI process pending messages between surfaces.
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Appends the current segment's In, Mid and Out points to the side's run. It flushes first
    ''' whenever the run would switch between curved and straight, so each run is spaced under a
    ''' single fCurve mode.
    ''' </summary>
    Private Sub BuildLine(ByVal edgeflag As Integer)

        ' The In part is added as a curve. A run already open in straight or outgoing-curve mode
        ' is flushed first. A new run is marked -2 only when it starts the first segment and a
        ' previous link exists.
        If listLine_In(edgeflag).Count > 1 Then
            If fCurve(edgeflag) >= 0 Then
                MakePlacements_Edge(edgeflag, False)
                lfPrev(edgeflag) = False
            End If
            If listEdge(edgeflag).Count = 0 Then
                If (isegment = 0) And (surface.NdxLink_Prev(edgeflag) >= 0) Then
                    fCurve(edgeflag) = -2
                Else
                    fCurve(edgeflag) = -1
                End If
                listEdge(edgeflag).Add(New EdgeData(listLine_In(edgeflag)(0).DeepCopy, isegment))
            End If
            Dim n As Integer
            For n = 1 To listLine_In(edgeflag).Count - 1
                listEdge(edgeflag).Add(New EdgeData(listLine_In(edgeflag)(n).DeepCopy, isegment))
            Next
        End If

        ' The Mid part is straight. It starts from the last In point, or from node 0 when the mid
        ' index is 0 and there are no In points.
        If listline_Mid(edgeflag).Count > 0 Then
            If fCurve(edgeflag) <> 0 Then
                MakePlacements_Edge(edgeflag, True)
                lfPrev(edgeflag) = False
            End If
            If (segment.ndxMid(edgeflag) = 0) And (listLine_In(edgeflag).Count = 0) Then
                listEdge(edgeflag).Add(New EdgeData(segment.Line(edgeflag)(0).DeepCopy, isegment))
            Else
                listEdge(edgeflag).Add(New EdgeData(listLine_In(edgeflag)(listLine_In(edgeflag).Count - 1).DeepCopy, isegment))
            End If
            Dim n As Integer
            For n = 0 To listline_Mid(edgeflag).Count - 1
                listEdge(edgeflag).Add(New EdgeData(listline_Mid(edgeflag)(n).DeepCopy, isegment))
            Next
            fCurve(edgeflag) = 0
        End If


        ' Out is filled only after Mid has received a point, so the last Mid point exists here and
        ' becomes the curve's first point.
        If listLine_Out(edgeflag).Count > 0 Then
            If fCurve(edgeflag) <= 0 Then MakePlacements_Edge(edgeflag, True)
            listEdge(edgeflag).Add(New EdgeData(listline_Mid(edgeflag)(listline_Mid(edgeflag).Count - 1), isegment))
            If listEdge(edgeflag).Count > 0 Then
                ' The first Out point is skipped when it lies within 1 m of the run's last point,
                ' which avoids a near-zero piece.
                If CoarseDistance_Deg2M(listEdge(edgeflag)(listEdge(edgeflag).Count - 1).Posn, listLine_Out(edgeflag)(0)) > 1 Then
                    listEdge(edgeflag).Add(New EdgeData(listLine_Out(edgeflag)(0).DeepCopy, isegment))
                End If
            End If
            Dim n As Integer
            For n = 1 To listLine_Out(edgeflag).Count - 1
                listEdge(edgeflag).Add(New EdgeData(listLine_Out(edgeflag)(n).DeepCopy, isegment))
            Next
            ' The outgoing curve is marked 2 only on the last segment with a next link, which
            ' gives it the half-step spacing in SpreadLights.
            If (isegment = surface.Segments.Count - 1) And (surface.NdxLink_Next(edgeflag) >= 0) Then
                fCurve(edgeflag) = 2
            Else
                fCurve(edgeflag) = -1
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True when another link using the given start or end taxiway point belongs to a
    ''' segment already flagged with centerline lights (bit 2). The For loop exits early on a match,
    ''' so n stays at 0 or above; after a full scan n is -1, which gives False.
    ''' </summary>
    Private Function SegmentEndLight_CL(ByVal iLink As Integer, ByVal bstart As Boolean) As Boolean
        Dim n As Integer
        Dim ntwypt As Integer
        Dim nlink As Integer
        Dim tl As TwyLink
        Dim tp As TwyPt
        If bstart Then
            tp = listTwyPts(listTwyLinks(iLink).ID_Start)
        Else
            tp = listTwyPts(listTwyLinks(iLink).ID_End)
        End If
        For n = tp.UsedInLink.Count - 1 To 0 Step -1
            nlink = tp.UsedInLink(n)
            If nlink <> iLink Then
                tl = listTwyLinks(nlink)
                If (listSurfaces(tl.SurfaceNdx).Segments(tl.SegmentNdx).Flags And 2) <> 0 Then
                    Exit For
                End If
            End If
        Next n

        Return (n >= 0)

    End Function
    ''' <summary>
    ''' Fills hdgPrev, hdgMid and hdgNext for a side. Segments inside the surface use the
    ''' neighbouring segments' link headings. At the surface ends it uses the linked neighbour link,
    ''' or the segment's own heading when there is none.
    ''' </summary>
    Private Sub GetSegmentData(ByVal isegment As Integer, ByVal edgeflag As Integer)
        If isegment = 0 Then
            link = listTwyLinks(surface.Segments(0).Index)
            If ndxLinkPrev(edgeflag) >= 0 Then
                hdgPrev(edgeflag) = listTwyLinks(ndxLinkPrev(edgeflag)).Heading
                ' A neighbour link not joined end to start points the other way, so its heading is
                ' reversed to follow this surface's direction.
                If listTwyLinks(ndxLinkPrev(edgeflag)).ID_End <> link.ID_Start Then
                    hdgPrev(edgeflag) = HdgReverse(hdgPrev(edgeflag))
                End If
            Else
                hdgPrev(edgeflag) = link.Heading
            End If
        Else
            hdgPrev(edgeflag) = listTwyLinks(surface.Segments(isegment - 1).Index).Heading
        End If
        hdgMid(edgeflag) = listTwyLinks(segment.Index).Heading
        If isegment = surface.Segments.Count - 1 Then
            link = listTwyLinks(surface.Segments(surface.Segments.Count - 1).Index)
            If ndxLinkNext(edgeflag) >= 0 Then
                hdgNext(edgeflag) = listTwyLinks(ndxLinkNext(edgeflag)).Heading
                If listTwyLinks(ndxLinkNext(edgeflag)).ID_Start <> link.ID_End Then
                    hdgNext(edgeflag) = HdgReverse(hdgNext(edgeflag))
                End If
            Else
                hdgNext(edgeflag) = link.Heading
            End If
        Else
            hdgNext(edgeflag) = listTwyLinks(surface.Segments(isegment + 1).Index).Heading
        End If
    End Sub


    ''' <summary>
    ''' Splits the current segment's side lines into In (up to the mid node), Mid and Out lists,
    ''' inserting ExtraNode corner points where the two sides' mid nodes are staggered.
    ''' </summary>
    Private Sub PartitionLines()
        Dim n As Integer
        listLine_In(0) = New List(Of LatLon)
        listLine_In(2) = New List(Of LatLon)
        listline_Mid(0) = New List(Of LatLon)
        listline_Mid(2) = New List(Of LatLon)
        listLine_Out(0) = New List(Of LatLon)
        listLine_Out(2) = New List(Of LatLon)

        ' With too few points for the mid index, the lists stay empty and BuildLine adds nothing
        ' for this segment.
        If segment.Line(0).Count <= segment.ndxMid(0) OrElse segment.Line(2).Count <= segment.ndxMid(2) Then Exit Sub

        fInner_In = -1
        fInner_Out = -1

        ' For a 20 m wide link the limit is 15 m.
        nCurveLimit = listTwyLinks(segment.Index).Width * 0.75

        Dim nIn_0 As Integer = 0
        Dim nIn_2 As Integer = 0


        ' fInner_In and vInsert_In must be set before Lights_In reads them, and fInner_Out before
        ' Lights_Mid.
        fInner_In = ExtraNode(False, vInsert_In)
        nIn_0 = Lights_In(0)
        nIn_2 = Lights_In(2)

        fInner_Out = ExtraNode(True, vInsert_Out)

        ' Lights_In returns the mid index unless it took the whole line; in that case the return
        ' exceeds ndxMid and Mid and Out are skipped.
        If nIn_0 <= segment.ndxMid(0) Then Lights_Mid(0)
        If nIn_2 <= segment.ndxMid(2) Then Lights_Mid(2)

        ' Out is built only when at least two nodes follow the mid node.
        If (nIn_0 = segment.ndxMid(0)) And (segment.Line(0).Count > segment.ndxMid(0) + 2) Then Lights_Out(0)
        If (nIn_2 = segment.ndxMid(2)) And (segment.Line(2).Count > segment.ndxMid(2) + 2) Then Lights_Out(2)
    End Sub

    ''' <summary>
    ''' Compares distances from the link's start point (or end point when bAFter) to the two sides'
    ''' nodes at the mid index, or at the node after it. It returns the side whose node is farther,
    ''' with vInsert set one link width across from that node toward the other side. It returns -1
    ''' when the two distances are level. Callers add the point only to the side that was not
    ''' returned.
    ''' </summary>
    Private Function ExtraNode(ByVal bAFter As Boolean, ByVal vInsert As LatLon) As Integer

        Dim v0 As LatLon
        Dim v2 As LatLon
        Dim vn As LatLon
        Dim tl As TwyLink
        Dim dIn As Double
        Dim ndxEdge As Integer

        If segment.ndxMid(0) < 0 Then Return -1
        If segment.ndxMid(2) < 0 Then Return -1

        tl = listTwyLinks(segment.Index)

        If bAFter Then
            v0 = segment.Line(0)(segment.ndxMid(0) + 1)
            v2 = segment.Line(2)(segment.ndxMid(2) + 1)
            vn = listTwyPts(tl.ID_End).Posn
        Else
            v0 = segment.Line(0)(segment.ndxMid(0))
            v2 = segment.Line(2)(segment.ndxMid(2))
            vn = listTwyPts(tl.ID_Start).Posn
        End If

        ' For example, 30 m to the side 2 node and 42 m to the side 0 node give -12, so side 0 is
        ' returned and the point is set off from v0 at heading+90.
        dIn = CoarseDistance_Deg2M(vn, v2) - CoarseDistance_Deg2M(vn, v0)
        ndxEdge = Math.Sign(dIn)
        If Math.Abs(dIn) < 0.01 Then
            ndxEdge = 0
        End If

        If ndxEdge < 0 Then
            PositionFromDistAndHeading(v0, tl.Width, tl.Heading + 90, vInsert)
            ndxEdge = 0
        ElseIf ndxEdge > 0 Then
            PositionFromDistAndHeading(v2, tl.Width, tl.Heading - 90, vInsert)
            ndxEdge = 2
        Else
            vInsert = Nothing
            ndxEdge = -1
        End If

        Return ndxEdge

    End Function

    ''' <summary>
    ''' The function name doubles as the loop variable, so the return value is the index where
    ''' collection stopped. It adds nodes before the mid node to listLine_In.
    ''' </summary>
    Private Function Lights_In(ByVal edgeFlag As Integer) As Integer
        For Lights_In = 0 To segment.ndxMid(edgeFlag) - 1
            listLine_In(edgeFlag).Add(segment.Line(edgeFlag)(Lights_In))
        Next

        ' With ndxMid 3, seven nodes and a 5 m gap from node 3 to node 4 against a 15 m limit,
        ' nodes 3 to 6 are also taken and 7 is returned. Otherwise the mid node, and possibly the
        ' corner point, ends the In list and 3 is returned.
        If ((Lights_In > 0) Or (fCurve(edgeFlag) < 0)) And (segment.Line(edgeFlag).Count > (segment.ndxMid(edgeFlag) + 2)) AndAlso CoarseDistance_Deg2M(segment.Line(edgeFlag)(Lights_In), segment.Line(edgeFlag)(Lights_In + 1)) < nCurveLimit Then
            For Lights_In = Lights_In To segment.Line(edgeFlag).Count - 1
                listLine_In(edgeFlag).Add(segment.Line(edgeFlag)(Lights_In))
            Next
        ElseIf (Lights_In > 0) Or (segment.Line(edgeFlag).Count = 2) Then
            listLine_In(edgeFlag).Add(segment.Line(edgeFlag)(Lights_In))
            If listLine_In(edgeFlag).Count > 0 AndAlso fInner_In >= 0 AndAlso fInner_In <> edgeFlag Then
                listLine_In(edgeFlag).Add(vInsert_In.DeepCopy)
            End If
        End If
    End Function
    ''' <summary>
    ''' Adds the node after the mid node. When the end corner point belongs to this side, that point
    ''' is used as Mid instead, and the node moves to the start of Out.
    ''' </summary>
    Private Sub Lights_Mid(ByVal edgeFlag As Integer)
        If (fInner_Out >= 0) AndAlso (fInner_Out <> edgeFlag) Then
            listline_Mid(edgeFlag).Add(vInsert_Out.DeepCopy)
            listLine_Out(edgeFlag).Add(segment.Line(edgeFlag)(segment.ndxMid(edgeFlag) + 1))

        Else
            listline_Mid(edgeFlag).Add(segment.Line(edgeFlag)(segment.ndxMid(edgeFlag) + 1))
        End If
    End Sub

    ''' <summary>
    ''' Starts one node later when Lights_Mid already put the mid+1 node into Out, so it is not
    ''' added twice.
    ''' </summary>
    Private Sub Lights_Out(ByVal edgeFlag As Integer)
        Dim n As Integer
        Dim ndx As Integer
        If listLine_Out(edgeFlag).Count > 0 Then
            n = 2
        Else
            n = 1
        End If
        For ndx = segment.ndxMid(edgeFlag) + n To segment.Line(edgeFlag).Count - 1
            listLine_Out(edgeFlag).Add(segment.Line(edgeFlag)(ndx))
        Next
    End Sub


    ''' <summary>
    ''' Spreads the side's run into edge lights and works out whether either end light should be
    ''' left out. bMore means more of the same segment follows, so the end is not treated as meeting
    ''' the next link.
    ''' </summary>
    Private Sub MakePlacements_Edge(ByVal edgeflag As Integer, ByVal bMore As Boolean)

        If listEdge(edgeflag).Count <= 1 Then Exit Sub

        Dim flags_NextSeg As Integer
        Dim flags_PrevSeg As Integer
        Dim lf_Next As Boolean
        Dim lf_Prev As Boolean
        Dim n As Integer
        ' Only a run ending in the last segment can meet the next link; there the next link's
        ' segment flags decide whether its light is already placed.
        If listEdge(edgeflag)(listEdge(edgeflag).Count - 1).NdxSegment = surface.Segments.Count - 1 Then
            If ndxLinkNext(edgeflag) >= 0 Then
                link = listTwyLinks(ndxLinkNext(edgeflag))
                flags_NextSeg = listSurfaces(link.SurfaceNdx).Segments(link.SegmentNdx).Flags
            Else
                flags_NextSeg = 0
            End If
            lf_Next = ((flags_NextSeg And SegmentLightsDone(edgeflag)) <> 0) And Not bMore
        Else
            lf_Next = False
        End If
        ' If the run's first segment is already flagged for this side, an earlier flush in the
        ' same segment placed the shared light. Otherwise the previous segment, or the previous
        ' link's segment, is checked.
        If (surface.Segments(listEdge(edgeflag)(0).NdxSegment).Flags And SegmentLightsDone(edgeflag)) = 0 Then
            If listEdge(edgeflag)(0).NdxSegment = 0 Then
                If ndxLinkPrev(edgeflag) >= 0 Then
                    link = listTwyLinks(ndxLinkPrev(edgeflag))
                    flags_PrevSeg = listSurfaces(link.SurfaceNdx).Segments(link.SegmentNdx).Flags
                Else
                    flags_PrevSeg = 0
                End If
            Else
                flags_PrevSeg = surface.Segments(listEdge(edgeflag)(0).NdxSegment - 1).Flags
            End If
            lf_Prev = ((flags_PrevSeg And SegmentLightsDone(edgeflag)) <> 0)
        Else
            lf_Prev = True
        End If
        SpreadLights(edgeflag, spacingEdge, Not lf_Prev, Not lf_Next)


        ' Removes any of this strip's placements that lie on the taxiway surface, scanning
        ' backwards so RemoveAt does not skip entries.
        For n = strip(edgeflag).Placements.Count - 1 To 0 Step -1
            If OnTwySurface(strip(edgeflag).Placements(n).Posn, iSurface) Then
                strip(edgeflag).Placements.RemoveAt(n)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Places lights along one side's run. It measures each piece, trims curve ends that join
    ''' curved links, chooses a spacing from the total length and the turning, then walks the pieces
    ''' placing lights. Afterwards it flags the run's end segments as done and empties the run.
    ''' </summary>
    Private Sub SpreadLights(ByVal edgeFlag As Integer, ByVal spacingNom As Double, ByVal bFirst As Boolean, ByVal bLast As Boolean)

        Dim distToNext As Double
        Dim dHdg As Double
        Dim dHdgCnr As Double
        Dim dist As Double
        Dim edge As EdgeData
        Dim dLen As Double
        Dim dCnr As Double
        Dim spacing As Double
        Dim deltaSpacing As Double
        Dim distToPrev As Double
        Dim ndx0 As Integer
        Dim flags As Integer
        Dim hdgLast As Double
        Dim dc As Double
        Dim ndxFirst As Integer
        Dim ndxLast As Integer
        Dim n As Integer
        Dim ncorners As Double
        Dim nHalfCorners As Double
        Dim nLights As Integer

        Dim ndx As Integer
        Dim p As New LatLon

        If listEdge(edgeFlag).Count <= 1 Then Exit Sub

        ' The first point takes the heading of the first piece and the segment of the second
        ' point.
        CalcDistAndHeading(listEdge(edgeFlag)(0).Posn, listEdge(edgeFlag)(1).Posn, distToNext, listEdge(edgeFlag)(0).Hdg, False)
        listEdge(edgeFlag)(0).NdxSegment = listEdge(edgeFlag)(1).NdxSegment

        If listEdge(edgeFlag).Count <= 0 Then Exit Sub

        ' Each piece ending at ndx gets its length, heading and absolute heading change from the
        ' previous piece, which is also stored as dHdg_Next on the previous point.
        For ndx = 1 To listEdge(edgeFlag).Count - 1
            edge = listEdge(edgeFlag)(ndx)
            If (ndx = 0) Then
                If (fCurve(edgeFlag) < 0) Then
                    edge.Hdg = hdgPrev(edgeFlag)
                Else
                    n = surface.Segments(edge.NdxSegment).ndxMid(edgeFlag)
                    If (n > 0) AndAlso (n < segment.Line(edgeFlag).Count - 1) Then
                        If fCurve(edgeFlag) > 0 Then n = n + 1
                        CalcDistAndHeading(segment.Line(edgeFlag)(n - 1), segment.Line(edgeFlag)(n), distToNext, edge.Hdg, False)
                    Else
                        edge.Hdg = listTwyLinks(segment.Index).Heading
                    End If
                End If
            Else
                CalcDistAndHeading(listEdge(edgeFlag)(ndx - 1).Posn, listEdge(edgeFlag)(ndx).Posn, edge.Len, edge.Hdg, False)
                edge.dHdg_Prev = Math.Abs(HdgDiff(edge.Hdg, listEdge(edgeFlag)(ndx - 1).Hdg))
                listEdge(edgeFlag)(ndx - 1).dHdg_Next = edge.dHdg_Prev
            End If
        Next

        ' A zero-length end point is appended so that the last real point has a following element;
        ' its heading is hdgNext only for outgoing curves.
        edge = New EdgeData
        If fCurve(edgeFlag) > 0 Then
            edge.Hdg = hdgNext(edgeFlag)
        Else
            edge.Hdg = listTwyLinks(segment.Index).Heading
        End If


        edge.dHdg_Prev = listEdge(edgeFlag)(ndx - 1).dHdg_Next
        edge.NdxSegment = listEdge(edgeFlag)(ndx - 1).NdxSegment
        listEdge(edgeFlag).Add(edge)


        ' When the run starts or ends in the first or last segment next to a link whose TypeNdx is
        ' 2, the curved ends near that link are trimmed.
        Dim bCurvePrev_InFirstSeg As Boolean = (listEdge(edgeFlag)(0).NdxSegment = 0 AndAlso (surface.NdxLink_Prev(edgeFlag) >= 0)) AndAlso listTwyLinks(surface.NdxLink_Prev(edgeFlag)).TypeNdx = 2
        Dim bCurveNext_InLastSeg As Boolean = (edge.NdxSegment = surface.Segments.Count - 1 AndAlso (surface.NdxLink_Next(edgeFlag) >= 0)) AndAlso listTwyLinks(surface.NdxLink_Next(edgeFlag)).TypeNdx = 2
        ndxFirst = 0

        ' Zeroes lengths while the summed turn stays within three times nTwyLt_Deg_Turn. With a 10
        ' degree limit and turns of 8, 9 and 15, two pieces are zeroed and ndxFirst becomes 2.
        If bCurvePrev_InFirstSeg Then
            dc = 0
            For ndx = 1 To listEdge(edgeFlag).Count - 2
                dc = dc + listEdge(edgeFlag)(ndx).dHdg_Prev
                If (dc > nTwyLt_Deg_Turn * 3) Then
                    Exit For
                End If
                listEdge(edgeFlag)(ndx - 1).Len = 0
                ndxFirst = ndxFirst + 1
            Next
        End If

        ndxLast = listEdge(edgeFlag).Count - 1
        If bCurveNext_InLastSeg Then
            dc = 0
            For ndx = listEdge(edgeFlag).Count - 2 To 2 Step -1
                dc = dc + listEdge(edgeFlag)(ndx).dHdg_Prev
                If (dc > nTwyLt_Deg_Turn * 3) Then
                    Exit For
                End If
                listEdge(edgeFlag)(ndx + 1).Len = 0
                ndxLast = ndxLast - 1
            Next
        End If

        ' dist is the usable length and dCnr the total turning in degrees over the untrimmed
        ' range.
        dist = 0
        dCnr = 0
        For ndx = ndxFirst To ndxLast
            dist = dist + listEdge(edgeFlag)(ndx).Len
            dCnr = dCnr + listEdge(edgeFlag)(ndx).dHdg_Prev
        Next

        If edgeFlag = 1 Then
            spacing = spacingCL
        Else
            spacing = spacingEdge
        End If
        ' Rounds the count up so the spacing never exceeds nominal: 95 m at 30 m gives 4 lights
        ' and 23.75 m spacing.
        nLights = CInt(Fix(dist / spacing) + 1)
        spacing = dist / nLights

        ' For -1 and 1 curves, enough turning shortens the spacing to give one light per interval
        ' of turn, but not below the minimum edge spacing. With 90 degrees at 15 per interval
        ' there are 6 corners, so the spacing becomes 95/7, about 13.6 m.
        If fCurve(edgeFlag) <> 0 Then
            If (fCurve(edgeFlag) = -1) Or (fCurve(edgeFlag) = 1) Then
                ncorners = dCnr / nTwy_This_Deg_Interval
                If ncorners > nLights Then
                    spacing = Math.Max(dist / (Fix(ncorners) + 1), nTwy_This_Min_Spacing_Edge)
                End If
                distToNext = spacing
            Else
                ' For -2 and 2 curves the spacing is a half step with at least two per light. 90
                ' degrees at a 15 degree interval gives CInt(12)+1 = 13 half steps of about 7.3 m.
                ' An odd count offsets the start and drops the light at the link end.
                nHalfCorners = CInt(dCnr / (nTwyLt_Deg_Interval / 2)) + 1
                If nHalfCorners <= nLights * 2 Then nHalfCorners = nLights * 2
                spacing = dist / nHalfCorners
                If nHalfCorners Mod 2 <> 0 Then
                    If fCurve(edgeFlag) < 0 Then
                        distToNext = spacing
                        bFirst = False
                    Else
                        distToNext = spacing * 2
                        bLast = False
                    End If
                Else
                    distToNext = spacing * 2
                End If
            End If
        Else
            distToNext = spacing
        End If


        If spacing > 0 Then

            hdgLast = listEdge(edgeFlag)(0).Hdg
            ' The optional first light sits on the first untrimmed point, facing along the
            ' following piece.
            If bFirst Then MakePlacement(edgeFlag, listEdge(edgeFlag)(ndxFirst).Posn, listEdge(edgeFlag)(ndxFirst + 1).Hdg)


            ' distToNext is the distance still to go to the next light, measured from the start of
            ' the piece ending at ndx.
            For ndx = ndxFirst + 1 To ndxLast - 1
                If (distToNext < dist) Then
                    ' distToNext is the distance still to go to the next light, measured from the
                    ' start of the current piece; whole pieces it overshoots are passed over.
                    While (ndx < ndxLast) AndAlso (distToNext > listEdge(edgeFlag)(ndx).Len)
                        distToNext = distToNext - listEdge(edgeFlag)(ndx).Len
                        ndx = ndx + 1
                    End While
                Else
                    ndx = ndxLast
                End If
                edge = listEdge(edgeFlag)(ndx)
                ' Stops when the next light would fall past the last piece.
                If (distToNext = 0) OrElse (distToNext > edge.Len) Then Exit For


                If distToNext = 0 Then Exit For
                ' The 1 m margin keeps lights off the piece's end point, where the next piece or
                ' the last light takes over.
                While distToNext <= edge.Len - 1
                    PositionFromDistAndHeading(listEdge(edgeFlag)(ndx - 1).Posn, distToNext, edge.Hdg, p)

                    ' Half-step curves place every second step and skip a light that would land
                    ' closer than the minimum edge spacing to the previous placement, or to the
                    ' run start when there is none.
                    If (fCurve(edgeFlag) = -2) OrElse (fCurve(edgeFlag) = 2) Then
                        If strip(edgeFlag).Placements.Count > 0 Then
                            distToPrev = CoarseDistance_Deg2M(p, strip(edgeFlag).Placements(strip(edgeFlag).Placements.Count - 1).Posn)
                        Else
                            distToPrev = CoarseDistance_Deg2M(p, listEdge(edgeFlag)(0).Posn)
                        End If
                        If distToPrev < nTwy_This_Min_Spacing_Edge Then
                            distToNext = distToNext + edge.Len
                            Exit While
                        Else
                            MakePlacement(edgeFlag, p, edge.Hdg)
                            distToNext = distToNext + spacing * 2
                        End If
                    Else
                        MakePlacement(edgeFlag, p, edge.Hdg)
                        distToNext = distToNext + spacing
                    End If
                End While
                ' Carries the leftover distance into the next piece.
                distToNext = distToNext - edge.Len

            Next

            ' The last light sits on the last real point, the one before the appended end point.
            If bLast Then
                MakePlacement(edgeFlag, listEdge(edgeFlag)(ndxLast - 1).Posn, listEdge(edgeFlag)(ndxLast - 1).Hdg)
            End If

        End If

        ' Maps the side to its done bit (0 to 1, 2 to 4, 1 to 2) and sets it on the segments of
        ' the run's first and last points only.
        ndx0 = 0
        If edgeFlag = 0 Then
            ndx0 = ndx0 + 1
        ElseIf edgeFlag = 2 Then
            ndx0 = ndx0 + 4
        Else
            ndx0 = ndx0 + 2
        End If
        If ndx0 <> 0 Then
            surface.Segments(listEdge(edgeFlag)(0).NdxSegment).Flags = surface.Segments(listEdge(edgeFlag)(0).NdxSegment).Flags Or ndx0
            surface.Segments(listEdge(edgeFlag)(listEdge(edgeFlag).Count - 1).NdxSegment).Flags = surface.Segments(listEdge(edgeFlag)(listEdge(edgeFlag).Count - 1).NdxSegment).Flags Or ndx0
        End If
        ' Emptying the run means the next BuildLine call starts a new run.
        listEdge(edgeFlag).Clear()

    End Sub

    ''' <summary>
    ''' Adds one light to the side's strip, set off sideways from v by the side's offset and facing
    ''' hdg. No light is added when the strip's model is not found.
    ''' </summary>
    Private Sub MakePlacement(ByVal edgeFlag As Integer, ByVal v As LatLon, ByVal hdg As Double)

        Dim p As New Placement

        p.ColorIndex.Clear()
        p.Hdg = hdg
        ' The position is moved at hdg+90 by a signed offset, so a negative offset places the
        ' light on the other side.
        PositionFromDistAndHeading(v, offset(edgeFlag), hdg + 90, p.Posn)
        p.ModelIndex = GetModelIndex(strip(edgeFlag).ModelName)
        If p.ModelIndex >= 0 Then
            ' The flags combine the strip's intensity bits, 4096 for a centerline light, 16384
            ' when the model is omnidirectional, and always 8192.
            p.Flags = (strip(edgeFlag).Flags And 3) Or (If(edgeFlag = 1, 4096, 0)) Or (If(listLights(p.ModelIndex).Omni, 16384, 0)) Or 8192
        Else
            If Not bModelMissingShown Then
                MsgBox("Base model """ & strip(edgeFlag).ModelName & """ not found.")
                bModelMissingShown = True
            End If
            Exit Sub
        End If

        p.ColorIndex.Clear()
        ' Centerline lights get a front and a back color; edge lights get the single edge color.
        If edgeFlag = 1 Then
            p.ColorIndex.Add(ColorIndex(colorCL_F))
            p.ColorIndex.Add(ColorIndex(colorCL_B))
        Else
            p.ColorIndex.Add(ColorIndex(colorEdge))

        End If
        strip(edgeFlag).Placements.Add(p)

    End Sub

End Module
End Namespace
