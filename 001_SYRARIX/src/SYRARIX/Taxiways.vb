' Builds left, center and right edge polylines for airport taxiway surfaces from a graph of taxi
' points and links held in shared lists such as listTwyPts, listTwyLinks, listSurfaces and
' listRunways. MakeTaxiways runs a fixed pipeline. First it derives per-link and per-point data.
' Then it chains wide links of one type into surfaces, computes each link's four corners, and
' names each surface and picks its leader links. MakeEdge then walks each surface's link list:
' GetLinksAndNodes slides a prev/this/next window over module fields, and TwyCorner appends
' rounded corner points to the segments' Line lists. Each stage reads values the previous one
' wrote, and all edge work shares module-level state, so the calls must run in this order and one
' at a time.
Option Compare Text
Option Strict On

Namespace SYRARIX
Module Taxiways

    ''' <summary>
    ''' Set by GetLinksAndNodes and read by TwyCorner: when True, the span to the neighbouring
    ''' corner is halved, so two corners on one link each use at most half of it. They are False
    ''' where ExtendLink finds a straight, equal-width continuation.
    ''' </summary>
    Dim bSplitPrev As Boolean, bSplitNext As Boolean

    Private iSurface As Integer
    ''' <summary>
    ''' The link window around the corner being built; GetLinksAndNodes fills these through GetLink
    ''' and may reverse them so each one flows into the next, and TwyCorner reads their widths and
    ''' types.
    ''' </summary>
    Dim linkPrev As New Definitions.TwyLink
    Dim linkThis As New Definitions.TwyLink
    Dim linkNext As New Definitions.TwyLink
    ''' <summary>
    ''' Set by GetIntersection when the neighbouring end link had to be reversed to join this
    ''' surface's direction; GetLinksAndNodes then searches that neighbour's own surface the
    ''' opposite way and uses its opposite leader slot.
    ''' </summary>
    Dim bRev_First As Boolean, bRev_Last As Boolean

    Dim thetaSplit As Integer   'angle subtended by successive points
    Dim edgeFlag As Integer     'left, center, right,
    ''' <summary>
    ''' Mirror of edgeFlag, computed as 2 - edgeFlag (0 and 2 swap, 1 stays), used when a
    ''' neighbouring surface is traversed backwards so that its left edge corresponds to this edge's
    ''' right.
    ''' </summary>
    Dim edgeflag_Other As Integer
    Dim thetaCurve As Single    'angle between links at which curve fitting is introduced
    ''' <summary>
    ''' Position in listlinks of the link GetLinksAndNodes treats as current; MakeEdge's loop
    ''' advances it, and GetLinksAndNodes may set it to listlinks.Count to end the walk early.
    ''' </summary>
    Dim iListLinks As Integer
    ''' <summary>
    ''' Index of the surface segment whose Line receives the points of the current corner.
    ''' </summary>
    Dim isegment As Integer
    Dim vPrev As Geography.LatLon   'end of previous link
    Dim vThis As Geography.LatLon   'start of this link
    Dim vNext As Geography.LatLon   'end of this link

    Dim linkFirst As Definitions.TwyLink    ' last link before this segment
    Dim linkLast As Definitions.TwyLink   'next link after this segment

    Dim surface As Definitions.Surface
    ''' <summary>
    ''' Holds the list object MakeEdge receives, so GetIntersection's edits to it are seen by the
    ''' caller as well.
    ''' </summary>
    Dim listlinks As List(Of Integer)

    ''' <summary>
    ''' Work lists for GetIntersection: the links of a neighbouring surface ordered outward from the
    ''' shared link, and this surface's own links ordered inward from that end.
    ''' </summary>
    Dim listLinks_InOut As New List(Of Integer)
    Dim listLinks_Line As New List(Of Integer)

    ''' <summary>
    ''' Runs the whole pipeline once; bIncPaths is passed only to PreProcessPoints, where it lets
    ''' path and parking links count toward a point's connection total.
    ''' </summary>
    Friend Sub MakeTaxiways(bIncPaths As Boolean)

        Dim listEdgeLinks As New List(Of Integer)
        Dim listSegments As New List(Of Integer)

        'preprocess links
        PreProcessLinks()
        PreProcessPoints(bIncPaths)

        ' ConnectLinks must follow point preprocessing because it stops chains at points flagged
        ' EndPt, and PostProcessLinks needs the SurfaceNdx that only ConnectLinks sets.
        ConnectLinks()
        PostProcessLinks()
        PostProcessSurfaces()

        'make left, center, right for each surface
        Dim surface As Definitions.Surface
        For iSurf As Integer = 0 To listSurfaces.Count - 1
            iSurface = iSurf
            surface = listSurfaces(iSurf)

            ' Only surface types 2, 4, 5 and 9 get edge lines; type 8 surfaces are named and given
            ' leaders in PostProcessSurfaces but are skipped here.
            If surface.Type <> 2 AndAlso surface.Type <> 5 AndAlso surface.Type <> 4 AndAlso surface.Type <> 9 Then Continue For

            'make segment list
            listSegments.Clear()
            For Each seg As Definitions.Segment In surface.Segments
                listSegments.Add(seg.Index)
            Next

            'make left, center, right for each surface
            For edgeFlag = 0 To 2
                listEdgeLinks.Clear()                               'construct list so that first and last links do not start or end in middle of link
                listEdgeLinks.Add(surface.NdxLink_Prev(edgeFlag))
                ' The list is leader, segment links in order, trailer; e.g. segments 12 and 15
                ' with leaders 7 and -1 give [7, 12, 15, -1], where -1 means LeaderLink found no
                ' link at that end.
                listEdgeLinks.AddRange(listSegments)
                listEdgeLinks.Add(surface.NdxLink_Next(edgeFlag))    'similarly for end
                ' MakeEdge writes its results into the segments' Line(edgeFlag) lists and may
                ' rewrite listEdgeLinks in place.
                MakeEdge(surface, listEdgeLinks, nTwyLt_Deg_Turn, 5, edgeFlag)
            Next
        Next

    End Sub

    ''' <summary>
    ''' One pass over listTwyLinks fills self index, parking end point, point usage, length,
    ''' heading, runway width, the placed-in-surface flag for runway links, and the display name.
    ''' </summary>
    Private Sub PreProcessLinks()

        Dim link As Definitions.TwyLink,
            runway As Definitions.Runway,
            iRunway As Integer,
            distExt As Double

        For iLink As Integer = 0 To listTwyLinks.Count - 1
            link = listTwyLinks(iLink)
            link.SelfNdx = iLink
            ' For parking links ID_End starts as an index into listParking; a new taxi point is
            ' created at that parking position and ID_End is repointed to it, so afterwards both
            ' ends index listTwyPts.
            If listTwyLinks(iLink).TypeNdx = 3 Then
                'Parking
                listTwyPts.Add(New Definitions.TwyPt(listParking(link.ID_End).Posn))
                link.ID_End = listTwyPts.Count - 1
            End If
            ' UsedInLink on each point is how PreProcessPoints, LeaderLink, ProcessEnd and
            ' AdjustEndLink find the links meeting at that point.
            listTwyPts(link.ID_Start).UsedInLink.Add(iLink) 'mark point as being used by this link
            listTwyPts(link.ID_End).UsedInLink.Add(iLink)   'mark point as being used by this link
            ' CalcDistAndHeading writes the distance into distExt and the heading into
            ' link.Heading through its ByRef arguments.
            CalcDistAndHeading(listTwyPts(link.ID_Start).Posn, listTwyPts(link.ID_End).Posn, distExt, link.Heading, True)
            link.Length = distExt
            ' RunwayFromLink returns -1 when no runway name matches, and the link then keeps its
            ' own width.
            If link.TypeNdx = 2 Then
                iRunway = RunwayFromLink(link)
                If iRunway >= 0 Then
                    runway = listRunways(iRunway)
                    link.Width = runway.Width
                End If
            End If

            ' Flag 8 marks a link as already placed in a surface; setting it on runway links keeps
            ' ConnectLinks from chaining them into another surface, while their TypeNdx still
            ' gives each one its own surface there.
            If link.TypeNdx = 2 Then
                link.Flags = link.Flags Or 8
            Else
                ' An in-range non-negative ID_Name indexes listTwyNames; otherwise it is read as a
                ' negative parking code, so ID_Name -1 gives listParking(0) and -3 gives
                ' listParking(2).
                If link.ID_Name >= 0 And link.ID_Name < listTwyNames.Count Then     'if named taxiway
                    link.Name = listTwyNames(link.ID_Name).Trim
                Else
                    link.Name = listParking(-link.ID_Name - 1).Name.Trim
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Marks as EndPt every point where the number of counted links is not exactly two, leaving
    ''' only simple pass-through points unmarked, and sets flag 1024 on every link touching such a
    ''' point.
    ''' </summary>
    Private Sub PreProcessPoints(bIncPaths As Boolean)

        Dim count As Integer,
            link As Definitions.TwyLink

        For Each vPt As Definitions.TwyPt In listTwyPts

            count = 0 'count links at this point
            For i As Integer = vPt.UsedInLink.Count - 1 To 0 Step -1
                ' AndAlso binds tighter than OrElse, so parking and path links (types 3 and 4)
                ' count only when bIncPaths is set and one of flag bits 1, 2 or 4 is set, while
                ' types 1, 2, 5 and 6 always count. A dead end (1), a junction (3 or more) or a
                ' point with no counted links (0) all become end points.
                If bIncPaths AndAlso (listTwyLinks(vPt.UsedInLink(i)).TypeNdx = 4 OrElse listTwyLinks(vPt.UsedInLink(i)).TypeNdx = 3) AndAlso (listTwyLinks(vPt.UsedInLink(i)).Flags And 7) <> 0 _
                        OrElse listTwyLinks(vPt.UsedInLink(i)).TypeNdx = 1 _
                        OrElse listTwyLinks(vPt.UsedInLink(i)).TypeNdx = 5 _
                        OrElse listTwyLinks(vPt.UsedInLink(i)).TypeNdx = 6 _
                        OrElse listTwyLinks(vPt.UsedInLink(i)).TypeNdx = 2 Then count += 1
            Next
            If count <> 2 Then vPt.EndPt = True

            'if end point, mark ends of attached links
            For Each ndxlink As Integer In vPt.UsedInLink
                link = listTwyLinks(ndxlink)
                If vPt.EndPt Then
                    link.Flags = link.Flags Or 1024
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Groups links into surfaces. Each runway link, and each link not yet flagged 8, starts a new
    ''' surface. If its type is not 7 or 8 and it is wider than nTwy_Width_Narrow, the surface is
    ''' grown at both ends by repeatedly adopting an unassigned link of the same TypeNdx and
    ''' sufficient width that touches an open end.
    ''' </summary>
    Private Sub ConnectLinks()

        Dim link As Definitions.TwyLink,
            link1 As Definitions.TwyLink,
            surface As Definitions.Surface

        For iLink As Integer = 0 To listTwyLinks.Count - 1

            link = listTwyLinks(iLink)

            If link.TypeNdx = 2 OrElse (link.Flags And 8) = 0 Then

                surface = New Definitions.Surface
                surface.Name = link.Name
                If link.TypeNdx = 2 Then
                    surface.Type = 8
                Else
                    surface.Type = GetSurfaceType(link)
                End If
                surface.Segments.Add(New Definitions.Segment(iLink))
                link.Flags = link.Flags Or 8
                ' listSurfaces.Count is the index this surface receives when it is added at the
                ' end of this iteration.
                link.SurfaceNdx = listSurfaces.Count
                link.SegmentNdx = 0

                If surface.Type <> 8 AndAlso surface.Type <> 7 AndAlso link.Width > nTwy_Width_Narrow Then

                    Dim ndxPt_Start As Integer
                    ' An open end holds the point index where growth may continue; -1 means that
                    ' end is closed because the point is an end point.
                    If listTwyPts(link.ID_Start).EndPt Then ndxPt_Start = -1 Else ndxPt_Start = link.ID_Start
                    Dim ndxPt_End As Integer
                    If listTwyPts(link.ID_End).EndPt Then ndxPt_End = -1 Else ndxPt_End = link.ID_End
                    Dim iLink1 As Integer
                    ' Each For pass scans all links from the last one; after a match, Exit For
                    ' restarts the scan from the new ends. If a scan finds nothing, iLink1
                    ' finishes at -1 and the Do ends.
                    Do
                        For iLink1 = listTwyLinks.Count - 1 To 0 Step -1

                            link1 = listTwyLinks(iLink1)

                            If (link1.Flags And 8) <> 0 OrElse Not link1.TypeNdx = link.TypeNdx OrElse link1.Width <= nTwy_Width_Narrow Then
                                Continue For
                            End If

                            'see if link matches start of surface
                            If ndxPt_Start >= 0 Then

                                If link1.ID_Start = ndxPt_Start OrElse link1.ID_End = ndxPt_Start Then
                                    ' The adopted link is reversed if needed so it ends at the
                                    ' surface start, keeping every segment pointing the same way
                                    ' along the surface.
                                    If link1.ID_End <> ndxPt_Start Then ReverseLink(link1)
                                    surface.Segments.Insert(0, New Definitions.Segment(iLink1))
                                    ' The shared point is not an end point, so flag 1024 here
                                    ' means the link's far end is one, and the surface start is
                                    ' closed; otherwise the far end becomes the new open start.
                                    If (link1.Flags And 1024) <> 0 Then
                                        ndxPt_Start = -1
                                    Else
                                        ndxPt_Start = link1.ID_Start
                                    End If
                                    link1.Flags = link1.Flags Or 8
                                    link1.SurfaceNdx = link.SurfaceNdx
                                    link1.SegmentNdx = surface.Segments.Count - 1
                                    Exit For

                                End If

                            End If

                            'see if link matches end of surface
                            If ndxPt_End >= 0 Then

                                If link1.ID_Start = ndxPt_End OrElse link1.ID_End = ndxPt_End Then
                                    ' Mirror of the start case: the link is reversed if needed so
                                    ' it starts at the surface end, then appended.
                                    If link1.ID_Start <> ndxPt_End Then ReverseLink(link1)
                                    surface.Segments.Add(New Definitions.Segment(iLink1))
                                    If (link1.Flags And 1024) <> 0 Then
                                        ndxPt_End = -1
                                    Else
                                        ndxPt_End = link1.ID_End
                                    End If
                                    link1.Flags = link1.Flags Or 8
                                    link1.SurfaceNdx = link.SurfaceNdx
                                    link1.SegmentNdx = surface.Segments.Count - 1
                                    Exit For

                                End If

                            End If
                            ' Ends the whole search once both ends are closed.
                            If ndxPt_Start < 0 AndAlso ndxPt_End < 0 Then Exit Do
                        Next
                        If iLink1 < 0 Then Exit Do
                    Loop

                    ' Extends dead-end tips of the finished chain by half the link width.
                    ProcessEnd(surface, False)
                    ProcessEnd(surface, True)
                End If
                listSurfaces.Add(surface)
                ' Lets the UI process pending messages during long runs.
                Application.DoEvents()

            End If

        Next

    End Sub

    ''' <summary>
    ''' Stretches one end of a surface outward when that end's point is used by a single link: the
    ''' point moves half the link width along the outgoing direction and the length grows by the
    ''' same amount, e.g. a 20-wide link gains 10. bEnd selects the last segment's end point,
    ''' otherwise the first segment's start point.
    ''' </summary>
    Private Sub ProcessEnd(ByRef surface As Definitions.Surface, bEnd As Boolean)

        Dim link As Definitions.TwyLink,
            iLink As Integer,
            iPt As Integer,
            hdg As Double = 0.0

        If bEnd Then
            iLink = surface.Segments(surface.Segments.Count - 1).Index
            link = listTwyLinks(iLink)
            iPt = link.ID_End
        Else
            iLink = surface.Segments(0).Index
            link = listTwyLinks(iLink)
            iPt = link.ID_Start
        End If

        If listTwyPts(iPt).UsedInLink.Count = 1 Then
            'if this is a single link taxiway
            If bEnd Then
                hdg = link.Heading
            Else
                ' At the start, outward is the reverse heading, e.g. heading 30 gives 210 and
                ' heading 270 gives 90.
                hdg = (link.Heading + 180) Mod 360
            End If
            ' The stored point's Posn is both input and output, so the point itself is moved and
            ' later corner and edge code sees the new position.
            PositionFromDistAndHeading(listTwyPts(iPt).Posn, link.Width / 2, hdg, listTwyPts(iPt).Posn)
            link.Length += link.Width / 2
        End If

    End Sub

    ''' <summary>
    ''' SetLinkCorners looks up each link's surface through SurfaceNdx, so this has to run after
    ''' ConnectLinks.
    ''' </summary>
    Private Sub PostProcessLinks()
        For Each link As Definitions.TwyLink In listTwyLinks
            SetLinkCorners(link)
        Next
    End Sub

    Private Sub PostProcessSurfaces()

        Dim ndxLink As Integer

        For Each surface In listSurfaces

            ' Types 2, 4, 5, 8 and 9 are processed here; other surface types keep their link name
            ' and get no leader links.
            If surface.Type <> 2 AndAlso surface.Type <> 5 AndAlso surface.Type <> 4 AndAlso surface.Type <> 9 AndAlso surface.Type <> 8 Then Continue For

            surface.Name = AirportSurfaces.TwySurfaceName(surface)
            ' Multi-segment surfaces get their segment count appended, e.g. three segments give a
            ' name ending in " (3)".
            If surface.Segments.Count > 1 Then surface.Name &= " (" & CStr(surface.Segments.Count) & ")"
            AirportSurfaces.GetSurfaceBounds_Twy(surface)

            'set NdxLink_Prev and NdxLink_Next for Left, Center, Right
            ndxLink = surface.Segments(0).Index
            ' Only the left (0) and right (2) slots are filled. Prev uses the links at the first
            ' segment's start, Next the links at the last segment's end; the left slot takes the
            ' candidate with the smallest turn angle and the right slot the largest, storing -1
            ' where no candidate exists.
            surface.NdxLink_Prev(0) = LeaderLink(ndxLink, True, True, True)
            surface.NdxLink_Prev(2) = LeaderLink(ndxLink, False, True, True)
            ndxLink = surface.Segments(surface.Segments.Count - 1).Index
            surface.NdxLink_Next(0) = LeaderLink(ndxLink, True, False, True)
            surface.NdxLink_Next(2) = LeaderLink(ndxLink, False, False, True)

        Next

    End Sub

    ''' <summary>
    ''' Picks, among the other links at one end of iLink, the one with the extreme turn angle: for
    ''' bLeft the smallest angle from HdgDiff, otherwise the largest. Starting from 180 and -180
    ''' lets any candidate replace the initial value, and -1 is returned when no link qualifies.
    ''' </summary>
    Private Function LeaderLink(iLink As Integer, bLeft As Boolean, bLeadin As Boolean, bNoPaths As Boolean) As Integer

        Dim link As Definitions.TwyLink = listTwyLinks(iLink),
            iPt As Integer      ' index of point to check for attached links
        Dim link1 As Definitions.TwyLink,
            iLink1 As Integer,
            hdg1 As Double,
            angleToBest As Double,
            angleToTest As Double,
            ndxBest As Integer

        If bLeadin Then iPt = link.ID_Start Else iPt = link.ID_End
        If bLeft Then angleToBest = 180.0 Else angleToBest = -180.0
        ndxBest = -1
        For Each iLink1 In listTwyPts(iPt).UsedInLink
            If iLink1 = iLink Then Continue For
            link1 = listTwyLinks(iLink1)
            ' AndAlso binds tighter than OrElse: parking and path links are skipped only when
            ' bNoPaths is set, vehicle links (type 6) always.
            If bNoPaths AndAlso (link1.TypeNdx = 4 OrElse link1.TypeNdx = 3) OrElse link1.TypeNdx = 6 Then Continue For
            ' Orients the candidate along the direction of travel: at a lead-in it must flow into
            ' the link's start, at a lead-out away from its end; otherwise its heading is
            ' reversed, e.g. 45 becomes 225.
            If bLeadin AndAlso link1.ID_End = link.ID_Start OrElse Not bLeadin AndAlso link1.ID_Start = link.ID_End Then
                hdg1 = link1.Heading
            Else
                hdg1 = (link1.Heading + 180.0) Mod 360.0
            End If
            angleToTest = HdgDiff(link.Heading, hdg1)
            ' The sign is flipped for lead-ins so that the same left/right comparison applies at
            ' both ends.
            If bLeadin Then angleToTest = -angleToTest
            If bLeft AndAlso angleToTest < angleToBest OrElse Not bLeft AndAlso angleToTest > angleToBest Then
                angleToBest = angleToTest
                ndxBest = iLink1
            End If
        Next
        Return ndxBest

    End Function

    ''' <summary>
    ''' Places four corners at half width either side of the link's centre line: Corners(0) and (1)
    ''' at heading - 90 from the start and end points, Corners(2) and (3) at heading + 90. GetEnd
    ''' and GetLinkEnds treat 0/1 as the left edge and 2/3 as the right.
    ''' </summary>
    Private Sub SetLinkCorners(ByRef link As Definitions.TwyLink)

        Dim posnStart As Geography.LatLon
        Dim posnEnd As Geography.LatLon
        Dim wid As Double
        Dim surface As Definitions.Surface = listSurfaces(link.SurfaceNdx)
        Dim runway As Definitions.Runway
        Dim typNdx_RwyLink As Boolean

        posnStart = listTwyPts(link.ID_Start).Posn
        posnEnd = listTwyPts(link.ID_End).Posn
        typNdx_RwyLink = link.TypeNdx = 2   ' LINK_TYPE_RWY

        ' A runway link with a matching runway uses half the runway width and may have one end
        ' snapped to a runway centre line end; without a runway it falls through to the general
        ' widths.
        If typNdx_RwyLink Then
            runway = AirportSurfaces.RunwayForLink(link)
            If runway IsNot Nothing Then
                'if runway exit link
                AdjustEndLink(link, posnStart, posnEnd)
                wid = runway.Width / 2
            Else
                typNdx_RwyLink = False
            End If
        End If
        If Not typNdx_RwyLink Then
            ' Path-type surfaces use the fixed nPathWidth; each corner then lies wid from its end
            ' point, e.g. wid 10 puts the corners 10 to either side.
            If surface.Type = 7 Or surface.Type = 6 Or surface.Type = 3 Then    'SURFACE_VEHICLEPATH or SURFACE_TAXIPATH or SURFACE_PARKINGPATH 
                wid = nPathWidth / 2
            Else
                wid = link.Width / 2
            End If
        End If
        PositionFromDistAndHeading(posnStart, wid, link.Heading - 90, link.Corners(0))
        PositionFromDistAndHeading(posnEnd, wid, link.Heading - 90, link.Corners(1))
        PositionFromDistAndHeading(posnStart, wid, link.Heading + 90, link.Corners(2))
        PositionFromDistAndHeading(posnEnd, wid, link.Heading + 90, link.Corners(3))

    End Sub

    ''' <summary>
    ''' Order matters: parking, path and vehicle types are decided by TypeNdx first. After that, any
    ''' link narrower than nTwy_Width_Narrow is narrow even if closed or unnamed; then closed, then
    ''' blank-named, and anything else is wide.
    ''' </summary>
    Private Function GetSurfaceType(ByRef link As Definitions.TwyLink) As Definitions.SurfaceType

        If link.TypeNdx = 2 Then
            Return Definitions.SurfaceType.RWY_LINK
        ElseIf link.TypeNdx = 6 Then
            Return Definitions.SurfaceType.VEHICLE_PATH
        ElseIf link.TypeNdx = 3 Then
            Return Definitions.SurfaceType.PARKINGPATH
        ElseIf link.TypeNdx = 4 Then
            Return Definitions.SurfaceType.TAXIPATH
        ElseIf link.Width < nTwy_Width_Narrow Then
            Return Definitions.SurfaceType.TAXI_NARROW
        ElseIf link.TypeNdx = 5 Then
            Return Definitions.SurfaceType.TAXI_CLOSED
        ElseIf listTwyNames(link.ID_Name).Trim = "" Then
            Return Definitions.SurfaceType.TAXI_BLANK
        Else
            Return Definitions.SurfaceType.TAXI_WIDE
        End If

    End Function

    ''' <summary>
    ''' Snaps one end of a runway link to the nearer runway centre line end. The count at a point
    ''' includes the link itself, so ctStartOther = 1 means no other runway-type link meets at the
    ''' start, and then the start is replaced. Only when the start is shared is the end tested the
    ''' same way; counting stops at 2 because only exactly one matters.
    ''' </summary>
    Private Sub AdjustEndLink(ByRef link As Definitions.TwyLink, ByRef posnStart As Geography.LatLon, ByRef posnEnd As Geography.LatLon)

        Dim ctStartOther As Integer, ctEndOther As Integer,
            runway As Definitions.Runway = Nothing,
            iLink_Other As Integer,
            link_Other As Definitions.TwyLink,
            ListLinksAtStart As List(Of Integer),
            ListLinksAtEnd As List(Of Integer),
            i As Integer

        If link.TypeNdx = 2 Then
            'rwy link
            runway = AirportSurfaces.RunwayForLink(link)
            ListLinksAtStart = listTwyPts(link.ID_Start).UsedInLink
            ctStartOther = 0
            For i = 0 To ListLinksAtStart.Count - 1
                iLink_Other = ListLinksAtStart(i)
                link_Other = listTwyLinks(iLink_Other)
                If link_Other.TypeNdx = 2 Then ctStartOther += 1 'link type = LL_RWY
                If ctStartOther > 1 Then Exit For
            Next
            If ctStartOther = 1 Then
                posnStart = ClosestRwyEnd(link, runway, posnStart, posnEnd)
            Else
                ListLinksAtEnd = listTwyPts(link.ID_End).UsedInLink
                ctEndOther = 0
                For i = 0 To ListLinksAtEnd.Count - 1
                    iLink_Other = ListLinksAtEnd(i)
                    link_Other = listTwyLinks(iLink_Other)
                    If link_Other.TypeNdx = 2 Then ctEndOther += 1
                    If ctEndOther > 1 Then Exit For
                Next
                If ctEndOther = 1 Then posnEnd = ClosestRwyEnd(link, runway, posnStart, posnEnd)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the runway's first or last centre line point, whichever is closer by
    ''' CoarseDistance_Deg2M to one of the link's stored end points: the start point when the link
    ''' heads within 90 of the runway heading, otherwise the end point.
    ''' </summary>
    Private Function ClosestRwyEnd(ByRef link As Definitions.TwyLink, ByRef rwy As Definitions.Runway, ByRef posnStart As Geography.LatLon, ByRef posnEnd As Geography.LatLon) As Geography.LatLon
        If Math.Abs(HdgDiff(link.Heading, rwy.Heading)) < 90.0 Then
            If CoarseDistance_Deg2M(listTwyPts(link.ID_Start).Posn, rwy.CtrLine(0)) < CoarseDistance_Deg2M(listTwyPts(link.ID_Start).Posn, rwy.CtrLine(rwy.CtrLine.Count - 1)) Then
                Return rwy.CtrLine(0)
            Else
                Return rwy.CtrLine(rwy.CtrLine.Count - 1)
            End If
        Else
            If CoarseDistance_Deg2M(listTwyPts(link.ID_End).Posn, rwy.CtrLine(0)) < CoarseDistance_Deg2M(listTwyPts(link.ID_End).Posn, rwy.CtrLine(rwy.CtrLine.Count - 1)) Then
                Return rwy.CtrLine(0)
            Else
                Return rwy.CtrLine(rwy.CtrLine.Count - 1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Reverses a link in place: swaps its end point indices and reverses its heading. It also
    ''' swaps corners 0↔3 and 1↔2 so left and right stay correct for the new direction; for example,
    ''' the old start-right corner becomes the new end-left.
    ''' </summary>
    Private Sub ReverseLink(ByRef link As Definitions.TwyLink)

        Dim iY As Integer,
            posn As Geography.LatLon,
            lf As Integer

        iY = link.ID_Start
        link.ID_Start = link.ID_End
        link.ID_End = iY

        link.Heading = HdgReverse(link.Heading)

        posn = New Geography.LatLon(link.Corners(0)).DeepCopy
        link.Corners(0) = link.Corners(3).DeepCopy
        link.Corners(3) = posn.DeepCopy

        posn = New Geography.LatLon(link.Corners(1)).DeepCopy
        link.Corners(1) = link.Corners(2).DeepCopy
        link.Corners(2) = posn.DeepCopy

        ' Swaps flag bits 1 and 4 and sets 4096, clearing the old 1 and 4 first; CInt(True) is -1,
        ' so And 4 yields 4. Example: Flags 1 gives lf = 4 Or 4096, then (1 And Not 5) Or lf =
        ' 4100; Flags 5 gives 4101.
        lf = (CInt(CBool(link.Flags And 1)) And 4) Or (CInt(CBool(link.Flags And 4)) And 1) Or 4096
        link.Flags = (link.Flags And Not 5) Or lf

    End Sub

    ''' <summary>
    ''' Reverses the entry stored in listTwyLinks at iLink.
    ''' </summary>
    Private Sub ReverseLink(iLink As Integer)
        ReverseLink(listTwyLinks(iLink))
    End Sub


    ''' <summary>
    ''' Reverses a surface's direction by swapping segment indices pairwise from the ends inward and
    ''' then reversing every link. The bound (Count - 1) \ 2 covers all pairs: 4 segments swap 0↔3
    ''' and 1↔2, and 3 segments swap 0↔2 and then 1 with itself.
    ''' </summary>
    Private Sub ReverseSegments(surface As Definitions.Surface)

        Dim iSt As Integer,
            iSeg As Integer

        For iSp = 0 To (surface.Segments.Count - 1) \ 2
            iSt = surface.Segments(iSp).Index
            surface.Segments(iSp).Index = surface.Segments(surface.Segments.Count - 1 - iSp).Index
            surface.Segments(surface.Segments.Count - 1 - iSp).Index = iSt
        Next

        For iSeg = 0 To surface.Segments.Count - 1
            ReverseLink(surface.Segments(iSeg).Index)
        Next

    End Sub

    ''' <summary>
    ''' Finds the runway whose primary or secondary name equals the link name, searching from the
    ''' end of listRunways. When nothing matches, the For loop leaves i at -1, which is returned.
    ''' </summary>
    Private Function RunwayFromLink(ByRef link As Definitions.TwyLink) As Integer

        Dim i As Integer

        For i = listRunways.Count - 1 To 0 Step -1
            If link.Name.Equals(listRunways(i).Name_Pri) OrElse link.Name.Equals(listRunways(i).Name_Sec) Then
                Return i
            End If
        Next
        Return i

    End Function


    ''' <summary>
    ''' Builds one edge (edgeFlag 0, 1 or 2) of a surface into its segments' Line lists from a list
    ''' of leader, segment links and trailer. Side edges first let GetFirstintersection and
    ''' GetLastIntersection rewrite that list so its ends are the links where this edge meets the
    ''' neighbouring surfaces. The first corner then starts segment 0's line, each middle corner
    ''' ends one segment and starts the next, and the last corner or end point finishes the final
    ''' segment.
    ''' </summary>
    Friend Function MakeEdge(ByRef Surface_ As Definitions.Surface, ByRef listLinks_ As List(Of Integer),
                             thetaCurve_ As Single, thetaSplit_ As Integer, edgeFlag_ As Integer) As List(Of Geography.LatLon)

        Dim line As List(Of Geography.LatLon),
            line_new As List(Of Geography.LatLon),
            linecopy As New List(Of Geography.LatLon)

        ' The arguments are stored in module fields because GetLinksAndNodes, GetApex, GetEnd and
        ' TwyCorner read them from there.
        surface = Surface_
        listlinks = listLinks_
        thetaCurve = thetaCurve_
        thetaSplit = thetaSplit_
        edgeFlag = edgeFlag_
        edgeflag_Other = -(edgeFlag - 2)

        ' The center line skips the intersection search, so its leader and trailer entries stay as
        ' passed in.
        If edgeFlag <> 1 Then

            'get first link of original taxiway
            GetFirstintersection()
            'get last link of original taxiway
            GetLastIntersection()

        End If

        'get the intersecting links and corner positions
        iListLinks = 0
        ' Only segment 0's line is cleared here; the walk below appends to the lines of later
        ' segments.
        line = surface.Segments(0).Line(edgeFlag)
        line.Clear()

        If listlinks.Count > 0 Then

            If GetLinksAndNodes() Then

                isegment = 0

                Dim listGet As List(Of Geography.LatLon)
                ' Without a leading link, the edge starts at this link's own start point on this
                ' edge.
                If linkPrev Is Nothing Then
                    line.Add(vThis.DeepCopy)
                Else
                    ' After a runway link, both halves of the corner curve go into this segment's
                    ' line; otherwise the half lying on the leading link goes to the scratch list
                    ' linecopy and is dropped.
                    If linkPrev.TypeNdx = 2 Then      'LINK_TYPE_RWY
                        listGet = line
                    Else
                        listGet = linecopy
                    End If

                    TwyCorner(LineIn:=listGet, LineOut:=line)

                End If
                ' ndxMid records the index of the last point added so far to the segment's line.
                surface.Segments(isegment).ndxMid(edgeFlag) = line.Count - 1

                ' The counter is left at the limit plus one step, so afterwards iListLinks is
                ' listlinks.Count - 2 in the normal case; e.g. with 5 entries it runs 1 to 2 and
                ' ends at 3. If GetLinksAndNodes has set iListLinks to listlinks.Count, both this
                ' loop and the final block are skipped.
                For iListLinks = iListLinks + 1 To listlinks.Count - 3 Step 1
                    GetLinksAndNodes()
                    line = surface.Segments(isegment).Line(edgeFlag)
                    surface.Segments(isegment).ndxMid(edgeFlag) = line.Count - 1
                    line_new = surface.Segments(isegment + 1).Line(edgeFlag)
                    ' Points before the corner's middle end segment isegment, the middle point is
                    ' shared, and the remaining points start segment isegment + 1.
                    TwyCorner(LineIn:=line, LineOut:=line_new)
                    isegment += 1
                    Application.DoEvents()
                Next

                ' Final corner of the last segment, where it meets the trailing link.
                If iListLinks = listlinks.Count - 2 Then
                    line = surface.Segments(isegment).Line(edgeFlag)
                    surface.Segments(isegment).ndxMid(edgeFlag) = line.Count - 1
                    If GetLinksAndNodes() Then
                        ' The center line simply ends at the last own link's end point.
                        If edgeFlag = 1 Then
                            If linkPrev IsNot Nothing Then
                                line.Add(listTwyPts(linkPrev.ID_End).Posn.DeepCopy)
                            End If
                            If isegment < surface.Segments.Count Then surface.Segments(isegment).ndxMid(edgeFlag) = line.Count - 1
                        Else
                            If linkThis IsNot Nothing Then
                                If linkThis.TypeNdx = 2 Then
                                    listGet = line
                                Else
                                    listGet = linecopy
                                End If
                                ' The segment's own line is LineIn here, so the approach half of
                                ' the last corner is always kept. The other half is kept only for
                                ' a runway trailer, when both arguments are the same list and the
                                ' middle point is not added twice.
                                TwyCorner(line, listGet)
                            Else
                                line.Add(vThis.DeepCopy)
                            End If
                        End If
                    End If
                End If

            End If

        End If
        ' Returns whichever segment line was filled last, not the whole edge.
        Return line

    End Function


    ''' <summary>
    ''' Loads the result of DeepCopy on the indexed link into the ByRef argument, widened to at
    ''' least nPathWidth; a negative index, as used for missing leaders, yields Nothing.
    ''' </summary>
    Private Sub GetLink(iLink As Integer, ByRef link As Definitions.TwyLink)
        If iLink >= 0 Then
            link = listTwyLinks(iLink).DeepCopy
            link.Width = Math.Max(link.Width, nPathWidth)   'not sure why this is needed, but for some airports it is
        Else
            link = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Prepares GetIntersection for the leading end. listLinks_InOut gets the leader's surface
    ''' ordered from the leader outward, which takes the leader to be that surface's first or last
    ''' segment. listLinks_Line gets this surface's own links in forward order, and nothing is done
    ''' when there is no leader.
    ''' </summary>
    Private Sub GetFirstintersection()

        Dim surface As Definitions.Surface

        If listlinks(0) < 0 Then Return

        'create list "listLinks_InOut" consisting of links in surface of first link
        'create list "listLinks_Line" of connecting links, working forward toward current segment
        listLinks_InOut.Clear()
        listLinks_Line.Clear()
        surface = listSurfaces(listTwyLinks(listlinks(0)).SurfaceNdx)   'surface for first link
        If listlinks(0) = surface.Segments(0).Index Then
            For i As Integer = 0 To surface.Segments.Count - 1
                listLinks_InOut.Add(surface.Segments(i).Index)
            Next
        Else
            For i As Integer = surface.Segments.Count - 1 To 0 Step -1
                listLinks_InOut.Add(surface.Segments(i).Index)
            Next
        End If

        For i As Integer = 1 To listlinks.Count - 2
            listLinks_Line.Add(listlinks(i))
        Next

        'search  for nearest corner
        GetIntersection(False) 'bLast:=False

    End Sub

    ''' <summary>
    ''' Same preparation for the trailing end: the trailer's surface is ordered from the trailer
    ''' outward, and this surface's own links are listed backward from the last one inward.
    ''' </summary>
    Private Sub GetLastIntersection()

        Dim iLink As Integer,
            surface As Definitions.Surface

        If listlinks.Count = 0 Then Return
        iLink = listlinks(listlinks.Count - 1)

        If iLink < 0 Then Return

        'create list "listLinks_InOut" consisting of links in surface of last link
        'create list "listLinks_Line" of connecting links, working backward toward current segment
        listLinks_InOut.Clear()
        listLinks_Line.Clear()
        surface = listSurfaces(listTwyLinks(listlinks(listlinks.Count - 1)).SurfaceNdx)   'surface for last link
        If listlinks(listlinks.Count - 1) = surface.Segments(0).Index Then
            For i As Integer = 0 To surface.Segments.Count - 1
                listLinks_InOut.Add(surface.Segments(i).Index)
            Next
        Else
            For i As Integer = surface.Segments.Count - 1 To 0 Step -1
                listLinks_InOut.Add(surface.Segments(i).Index)
            Next
        End If
        For i As Integer = listlinks.Count - 2 To 1 Step -1
            listLinks_Line.Add(listlinks(i))
        Next

        'search backwards for nearest corner
        GetIntersection(True) 'bLast:=True

    End Sub

    ''' <summary>
    ''' Walks inward from the junction of two surfaces until this edge of one list's head meets this
    ''' edge of the other's, testing GetApex each round. When a test fails, the head of the narrower
    ''' link's list is dropped; with equal widths the lower index goes first and the lists alternate
    ''' afterwards. On success listlinks is rebuilt from the surviving heads; on failure the leading
    ''' entry becomes -1, and a trailing search leaves the list alone.
    ''' </summary>
    Private Sub GetIntersection(bLast As Boolean)

        Dim link_InOut As Definitions.TwyLink,
            link_Line As Definitions.TwyLink,
            listWinner As List(Of Integer) = Nothing,
            v As New Geography.LatLon,
            i As Integer,
            bReverse As Boolean

        ' True when the neighbour's head neither ends where this surface's head starts nor starts
        ' where it ends; the saved neighbour link is then reversed to run in this surface's
        ' direction.
        bReverse = listTwyLinks(listLinks_InOut(0)).ID_End <> listTwyLinks(listLinks_Line(0)).ID_Start AndAlso listTwyLinks(listLinks_InOut(0)).ID_Start <> listTwyLinks(listLinks_Line(0)).ID_End

        ' The loop also stops at negative entries, so a missing link (-1) is never looked up.
        Do While listLinks_InOut.Count >= 1 AndAlso listLinks_Line.Count >= 1 AndAlso listLinks_InOut(0) >= 0 AndAlso listLinks_Line(0) >= 0

            link_InOut = listTwyLinks(listLinks_InOut(0)) 'this is the first link in the surface
            link_Line = listTwyLinks(listLinks_Line(0))   'this is link immediately after first link
            ' A wider neighbour drops this surface's head and a narrower one drops its own, so the
            ' search moves along the narrower side.
            If link_InOut.Width > link_Line.Width Then
                listWinner = listLinks_Line
            ElseIf link_InOut.Width < link_Line.Width Then
                listWinner = listLinks_InOut
            ElseIf listWinner Is Nothing Then 'width of link_InOut = width of link_Line
                'see which comes first
                If listLinks_InOut(0) <= listLinks_Line(0) Then
                    listWinner = listLinks_InOut
                Else
                    listWinner = listLinks_Line
                End If
            ElseIf listWinner Is listLinks_InOut Then
                listWinner = listLinks_Line
            Else
                listWinner = listLinks_InOut
            End If

            If bLast Then       'If backsearch, save last link in original surface
                ' Taken from the current neighbour head every round, so after the loop linkLast or
                ' linkFirst holds the neighbour link that met.
                linkLast = listTwyLinks(listLinks_InOut(0)).DeepCopy
                bRev_Last = bReverse
                If bReverse Then ReverseLink(linkLast)
            Else                ' or save first link in original surface
                linkFirst = listTwyLinks(listLinks_InOut(0)).DeepCopy
                bRev_First = bReverse
                If bReverse Then ReverseLink(linkFirst)
            End If

            If bLast Then       'If backsearch, save vector to first point on original surface
                v = GetApex(listTwyLinks(listLinks_Line(0)), linkLast)  'As vertex for segment
            Else                ' or save first link in original surface
                v = GetApex(linkFirst, listTwyLinks(listLinks_Line(0)))  'As vertex for segment
            End If
            ' A found apex ends the search, with both list heads as the meeting pair.
            If v IsNot Nothing Then Exit Do

            listWinner.RemoveAt(0)  ' now remove first link in the winning surface
            If listWinner.Count = 0 Then Exit Do

        Loop

        If v Is Nothing Then
            If bLast Then Return
            listlinks(0) = -1
            Return
        End If

        If Not bLast Then
            ' Rebuilds the list as neighbour head, remaining own links, old trailer; e.g. [7, 12,
            ' 15, 20, 9] with 12 dropped from listLinks_Line becomes [n, 15, 20, 9], where n is
            ' listLinks_InOut's current head.
            listlinks.RemoveRange(0, listlinks.Count - 1)
            listlinks.InsertRange(0, listLinks_Line)
            listlinks.Insert(0, listLinks_InOut(0))
        Else
            ' Keeps only the leader entry, appends the own links back in forward order because
            ' listLinks_Line was built backward, then adds the neighbour head; e.g. [7, 12, 15,
            ' 20, 9] with 20 dropped becomes [7, 12, 15, m].
            listlinks.RemoveRange(1, listlinks.Count - 1)
            For i = listLinks_Line.Count - 1 To 0 Step -1
                listlinks.Add(listLinks_Line(i))
            Next
            listlinks.Add(listLinks_InOut(0))
        End If

    End Sub

    ''' <summary>
    ''' Sets linkPrev, linkThis and linkNext plus the corner inputs vPrev, vThis and vNext for the
    ''' current position, and returns whether the corner point vThis was found. The first call
    ''' (iListLinks 0) sets up the first corner from the leader. Later calls shift the window one
    ''' link forward, with vThis taking the old vNext, and the call at listlinks.Count - 2 handles
    ''' the last corner against the trailer.
    ''' </summary>
    Private Function GetLinksAndNodes() As Boolean

        Dim link1 As New Definitions.TwyLink,
            iSeg As Integer,
            surface_link1 As Definitions.Surface

        If iListLinks = 0 Then

            vPrev = Nothing
            vThis = Nothing
            vNext = Nothing

            GetLink(listlinks(1), linkThis)
            GetLink(listlinks(2), linkNext)

            ' With a leading link, the first corner is where the leader's edge meets the first own
            ' link's edge.
            If listlinks(0) >= 0 Then

                vThis = GetApex(linkFirst, linkThis)
                If vThis IsNot Nothing Then
                    surface_link1 = listSurfaces(linkFirst.SurfaceNdx)
                    ' link1 is the link behind linkFirst in its own surface, found by locating
                    ' linkFirst among that surface's segments and stepping away from this surface;
                    ' their meeting point becomes vPrev.
                    If surface_link1.Segments.Count > 1 Then
                        'there are more links in this surface
                        If bRev_First Then
                            'reverse search
                            For iSeg = 0 To surface_link1.Segments.Count - 1
                                If surface_link1.Segments(iSeg).Index = linkFirst.SelfNdx Then Exit For
                            Next
                            If iSeg < surface_link1.Segments.Count - 1 Then
                                GetLink(surface_link1.Segments(iSeg + 1).Index, link1)
                            Else
                                link1 = Nothing
                            End If
                        Else
                            'forward search
                            For iSeg = surface_link1.Segments.Count - 1 To 0 Step -1
                                If surface_link1.Segments(iSeg).Index = linkFirst.SelfNdx Then Exit For
                            Next
                            If iSeg > 0 Then
                                GetLink(surface_link1.Segments(iSeg - 1).Index, link1)
                            Else
                                link1 = Nothing
                            End If
                        End If
                        If bRev_First And link1 IsNot Nothing Then ReverseLink(link1)
                        ' A straight, equal-width continuation needs no split, so TwyCorner may
                        ' use the leader's full span.
                        bSplitPrev = Not ExtendLink(linkFirst, link1)   'split at intersections if not transition link
                    Else
                        'no additional links in surface
                        Dim ndxLink1 As Integer
                        ' A one-link neighbour surface supplies its leader slot instead; when it
                        ' is traversed backwards, its Next slot for the mirrored edge is the one
                        ' facing away from this surface.
                        If bRev_First Then
                            ndxLink1 = surface_link1.NdxLink_Next(edgeflag_Other)
                        Else
                            ndxLink1 = surface_link1.NdxLink_Prev(edgeFlag)
                        End If
                        GetLink(ndxLink1, link1)
                        If link1 IsNot Nothing Then
                            ' Reversed if needed so link1 ends where linkFirst starts, keeping
                            ' travel direction continuous.
                            If linkFirst.ID_Start <> link1.ID_End Then ReverseLink(link1)
                        End If
                        bSplitPrev = link1 IsNot Nothing
                    End If

                    GetLink(listlinks(iListLinks + 2), linkNext)
                    If linkNext IsNot Nothing Then vNext = GetApex(linkThis, linkNext)
                    If link1 IsNot Nothing Then
                        vPrev = GetApex(link1, linkFirst)
                        ' If the two links do not meet on this edge, the leader's own start point
                        ' on the edge is used.
                        If vPrev Is Nothing Then vPrev = GetEnd(linkFirst, False)
                    Else
                        vPrev = GetEnd(linkFirst, False)
                    End If
                    linkPrev = linkFirst
                End If
            Else
                ' No leader: the edge starts at the first own link's start on this edge, and there
                ' is no previous link to round.
                linkPrev = Nothing
                vThis = GetEnd(linkThis, False)
            End If

            If vThis IsNot Nothing Then

                If linkNext IsNot Nothing Then
                    ' Reversed if needed so linkNext starts where linkThis ends, as GetApex
                    ' expects.
                    If linkThis.ID_End <> linkNext.ID_Start Then ReverseLink(linkNext)
                    vNext = GetApex(linkThis, linkNext)
                End If
                bSplitNext = linkNext IsNot Nothing AndAlso Not ExtendLink(linkThis, linkNext)  'split at intersections if not transition link
                If linkThis IsNot Nothing Then
                    If vThis Is Nothing Then vThis = GetEnd(linkThis, False)
                    If vNext Is Nothing Then vNext = GetEnd(linkThis, True)
                End If
            Else
                ' The leader exists but does not meet the first link on this edge, so the leader
                ' itself becomes linkThis with its two ends as the span. iListLinks is set past
                ' the end so MakeEdge skips the remaining corners.
                GetLink(listlinks(iListLinks), linkThis)
                GetLink(listlinks(iListLinks + 1), linkNext)
                vThis = GetEnd(linkThis, False)
                vNext = GetEnd(linkThis, True)
                iListLinks = listlinks.Count
            End If

        Else ' not first time through
            ' Without a vNext from the previous call nothing is updated, and the previous vThis is
            ' returned again.
            If vNext IsNot Nothing Then
                GetLink(listlinks(iListLinks), linkPrev)
                vPrev = vThis.DeepCopy
                GetLink(listlinks(iListLinks + 1), linkThis)
                vThis = vNext.DeepCopy

                ' A next link is read only while it lies among the own links, or when it is a
                ' present trailer at position Count - 1.
                If iListLinks < listlinks.Count - 3 OrElse iListLinks = listlinks.Count - 3 AndAlso listlinks(iListLinks + 2) >= 0 Then
                    GetLink(listlinks(iListLinks + 2), linkNext)
                    vNext = GetApex(linkThis, linkNext)
                Else
                    vNext = Nothing
                End If

                ' Middle corner: with no apex, the edge runs to linkThis's far end; otherwise
                ' linkNext is fetched again, oriented to follow linkThis and intersected anew. A
                ' corner of linkNext is used when links of different width still fail to meet.
                If iListLinks < listlinks.Count - 2 Then
                    If vNext Is Nothing Then
                        vNext = GetEnd(linkThis, True)
                    Else
                        GetLink(listlinks(iListLinks + 2), linkNext)
                        If linkNext IsNot Nothing Then
                            If linkNext.ID_Start <> linkThis.ID_End Then ReverseLink(linkNext)
                            vNext = GetApex(linkThis, linkNext)
                            If vNext Is Nothing AndAlso linkThis.Width <> linkNext.Width AndAlso linkThis.TypeNdx <> 2 AndAlso linkNext.TypeNdx <> 2 Then
                                If edgeFlag = 0 Then 'LEFT Then
                                    vNext = linkNext.Corners(0)
                                ElseIf edgeFlag = 2 Then 'RIGHT Then
                                    vNext = linkNext.Corners(3)
                                Else
                                    vNext = listTwyPts(linkNext.ID_End).Posn
                                End If
                            End If
                        End If
                    End If
                    ' The split state moves with the window: the previous side of this corner is
                    ' the next side of the last one.
                    bSplitPrev = bSplitNext
                    bSplitNext = Not ExtendLink(linkNext, linkThis)  'split at intersections except for transition link
                Else
                    ' Last corner: with a trailer, vThis is where the last own link meets it, and
                    ' vNext is found on the trailer's far side, mirroring the first-corner logic.
                    If listlinks(listlinks.Count - 1) >= 0 Then
                        vThis = GetApex(linkPrev, linkLast)
                        surface_link1 = listSurfaces(listTwyLinks(listlinks(listlinks.Count - 1)).SurfaceNdx)
                        If surface_link1.Segments.Count > 1 Then
                            'there are more links in this surface
                            If bRev_Last Then
                                'reverse search
                                For iSeg = surface_link1.Segments.Count - 1 To 0 Step -1
                                    If surface_link1.Segments(iSeg).Index = linkLast.SelfNdx Then Exit For
                                Next
                                If iSeg > 0 Then
                                    GetLink(surface_link1.Segments(iSeg - 1).Index, link1)
                                Else
                                    link1 = Nothing
                                End If
                            Else
                                'forward search
                                For iSeg = 0 To surface_link1.Segments.Count - 1
                                    If surface_link1.Segments(iSeg).Index = linkLast.SelfNdx Then Exit For
                                Next
                                If iSeg < surface_link1.Segments.Count - 1 Then
                                    GetLink(surface_link1.Segments(iSeg + 1).Index, link1)
                                Else
                                    link1 = Nothing
                                End If
                            End If
                            If bRev_Last And link1 IsNot Nothing Then ReverseLink(link1)
                            bSplitNext = Not ExtendLink(linkLast, link1)   'split at intersections if not transition link
                        Else
                            'no additional links in surface
                            Dim ndxLink1 As Integer
                            If bRev_Last Then
                                ndxLink1 = surface_link1.NdxLink_Prev(edgeflag_Other)
                            Else
                                ndxLink1 = surface_link1.NdxLink_Next(edgeFlag)
                            End If
                            GetLink(ndxLink1, link1)
                            If link1 IsNot Nothing Then
                                If link1.ID_Start <> linkLast.ID_End Then ReverseLink(link1)
                            End If
                            bSplitNext = link1 IsNot Nothing
                        End If
                        If link1 IsNot Nothing Then
                            vNext = GetApex(linkLast, link1)
                        Else
                            vNext = GetEnd(linkLast, True)
                        End If
                        ' When the entry before linkPrev is a missing leader, a split is used only
                        ' if linkPrev's start point belongs to a single link.
                        If listlinks(listlinks.Count - 3) < 0 Then
                            bSplitPrev = listlinks(listlinks.Count - 2) >= 0 AndAlso listTwyPts(listTwyLinks(listlinks(listlinks.Count - 2)).ID_Start).UsedInLink.Count = 1
                        Else
                            bSplitPrev = Not ExtendLink(listTwyLinks(listlinks(listlinks.Count - 3)), linkPrev) 'split at intersections if not transition link
                        End If
                        If vThis Is Nothing Then
                            vThis = GetEnd(linkLast, True)
                        End If
                    Else
                        ' Without a trailer the edge ends at the last own link's end on this edge;
                        ' vNext is Nothing, so TwyCorner adds just that point.
                        vThis = GetEnd(listTwyLinks(listlinks(listlinks.Count - 2)), True)  'from last link - start of previous link
                        linkNext = Nothing
                        vNext = Nothing
                    End If
                End If
            End If
        End If

        Return vThis IsNot Nothing

    End Function


    ''' <summary>
    ''' Returns True only when both links exist, their widths are equal, and their headings differ
    ''' by under 1 degree either way or are within 1 degree of opposite, e.g. 90 and 90.5. Callers
    ''' treat True as a straight continuation that needs no split.
    ''' </summary>
    Private Function ExtendLink(ByRef link1 As Definitions.TwyLink, ByRef link2 As Definitions.TwyLink) As Boolean
        Dim deltaheading As Double
        Dim bExtend As Boolean = False
        If link1 Is Nothing OrElse link2 Is Nothing Then
            Return bExtend
        Else    'If same width and heading
            deltaheading = Math.Abs(HdgDiff(link1.Heading, link2.Heading))
            If deltaheading < 1 OrElse 180 - deltaheading < 1 Then
                bExtend = link1.Width = link2.Width
            End If
        End If
        Return bExtend
    End Function

    ''' <summary>
    ''' Finds where this edge of link1, running into the junction, meets this edge of link2, leaving
    ''' it, and returns Nothing when no point is found. The centre edge uses the links' end points.
    ''' Side edges use corners from GetLinkEnds, with link1 extended 100 past its end and link2
    ''' extended 100 back past its start so that the lines can cross beyond the corners.
    ''' </summary>
    Private Function GetApex(link1 As Definitions.TwyLink, link2 As Definitions.TwyLink) As Geography.LatLon
        Dim posn As Geography.LatLon = Nothing,
            l1a As New Geography.LatLon,
            l2a As New Geography.LatLon,
            l1b As New Geography.LatLon,
            l2b As New Geography.LatLon,
            p1 As New Geography.LatLon,
            p2 As New Geography.LatLon,
            p2a As New Geography.LatLon,
            hdg1 As Double,
            hdgComplement As Double

        If edgeFlag = 1 Then '1 = Center line
            l1a = listTwyPts(link1.ID_Start).Posn.DeepCopy
            l1b = listTwyPts(link1.ID_End).Posn.DeepCopy
            p2a = l1b
            l2a = listTwyPts(link2.ID_End).Posn.DeepCopy
            l2b = listTwyPts(link2.ID_Start).Posn.DeepCopy
            p2 = l2b
            hdg1 = link1.Heading
            hdgComplement = link2.Heading + 180.0
        Else
            GetLinkEnds(link1, l1a, l1b, p2a, False)
            GetLinkEnds(link2, l2a, l2b, p2, True)
        End If
        ' End points closer than 1.0 by CoarseDistance_Deg2M are treated as one point: their
        ' midpoint.
        If CoarseDistance_Deg2M(l1b, l2b) < 1.0 Then
            posn = PosnAverage(l1b, l2b)
        ElseIf link1.TypeNdx = 2 AndAlso link2.TypeNdx = 2 AndAlso link1.Name.Equals(link2.Name) Then
            posn = l1b
        Else
            LinesIntersect(l1a, p2a, l2a, p2, posn)
            If posn Is Nothing Then
                ' Parallel edges of different width have no crossing; within 2 degrees the step is
                ' placed at link2's corner on this edge.
                If link1.Width <> link2.Width AndAlso Math.Abs(HdgNormalize(link2.Heading - link1.Heading)) < 2 Then

                    If edgeFlag = 0 Then 'LEFT Then
                        posn = link2.Corners(0)
                    ElseIf edgeFlag = 2 Then 'RIGHT Then
                        posn = link2.Corners(3)
                    Else
                        posn = listTwyPts(link2.ID_End).Posn
                    End If
                End If
            End If
        End If

        Return posn

    End Function

    ''' <summary>
    ''' Returns the corners of one side edge in travel order, swapped when bReverse, plus a point
    ''' 100 beyond vEnd along that edge; edgeFlag 0 uses corners 0/1 and any other value 2/3.
    ''' Nothing is written when SurfaceNdx is negative.
    ''' </summary>
    Private Sub GetLinkEnds(ByRef link As Definitions.TwyLink, ByRef vStart As Geography.LatLon, ByRef vEnd As Geography.LatLon, ByRef vEnd_Ext As Geography.LatLon, bReverse As Boolean)

        'returns start point of edge
        Dim dist As Double,
            bearing As Double,
            bReturns_opposite_ends As Boolean = False

        If Not bReturns_opposite_ends And link.SurfaceNdx >= 0 Then
            If edgeFlag = 0 Then    'LEFT
                If bReverse Then
                    vStart = link.Corners(1)
                    vEnd = link.Corners(0)
                Else
                    vStart = link.Corners(0)
                    vEnd = link.Corners(1)
                End If
            Else 'RIGHT
                If bReverse Then
                    vStart = link.Corners(3)
                    vEnd = link.Corners(2)
                Else
                    vStart = link.Corners(2)
                    vEnd = link.Corners(3)
                End If
            End If
            CalcDistAndHeading(vStart, vEnd, dist, bearing, False)
            PositionFromDistAndHeading(vStart, dist + 100.0, bearing, vEnd_Ext)
        End If

    End Sub

    ''' <summary>
    ''' Returns the runway corners for this edge, ordered to match the link's direction: corners 0→1
    ''' for left or 2→3 for right when the link heads within 90 of the runway heading, otherwise
    ''' reversed. The arguments are left unchanged when no runway is found.
    ''' </summary>
    Private Sub GetRwyEnds(ByRef link As Definitions.TwyLink, bPri As Boolean, ByRef vstart As Geography.LatLon, ByRef vEnd As Geography.LatLon)

        Dim rwy As Definitions.Runway

        rwy = AirportSurfaces.RunwayForLink(link)
        If rwy IsNot Nothing Then

            If edgeFlag = 0 Then 'LEFT Then

                If Math.Abs(HdgDiff(link.Heading, rwy.Heading)) < 90.0 Then
                    vstart = rwy.Corners(0)
                    vEnd = rwy.Corners(1)
                Else
                    vstart = rwy.Corners(1)
                    vEnd = rwy.Corners(0)
                End If

            Else    'RIGHT

                If Math.Abs(HdgDiff(link.Heading, rwy.Heading)) < 90.0 Then
                    vstart = rwy.Corners(2)
                    vEnd = rwy.Corners(3)
                Else
                    vstart = rwy.Corners(3)
                    vEnd = rwy.Corners(2)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns this edge's point at the link's end (bLast) or start: the left or right corner, or
    ''' the centre line point for edgeFlag 1.
    ''' </summary>
    Private Function GetEnd(ByRef link As Definitions.TwyLink, bLast As Boolean) As Geography.LatLon

        Dim v As Geography.LatLon = Nothing

        If bLast Then
            If edgeFlag = 0 Then 'Point 1 == LEFT Then
                v = link.Corners(1)
            ElseIf edgeFlag = 2 Then 'RIGHT Then
                v = link.Corners(3)
            Else
                v = listTwyPts(link.ID_End).Posn
            End If
        Else
            If edgeFlag = 0 Then 'LEFT Then
                v = link.Corners(0)
            ElseIf edgeFlag = 2 Then 'RIGHT Then
                v = link.Corners(2)
            Else
                v = listTwyPts(link.ID_Start).Posn
            End If
        End If
        Return v

    End Function

    ''' <summary>
    ''' Plain arithmetic mean of latitude and longitude, used by GetApex for end points less than
    ''' 1.0 apart.
    ''' </summary>
    Private Function PosnAverage(v1 As Geography.LatLon, v2 As Geography.LatLon) As Geography.LatLon
        Return New Geography.LatLon((v1.Lat + v2.Lat) / 2, (v1.Lon + v2.Lon) / 2)
    End Function

    ''' <summary>
    ''' Rounds the corner at vThis between the incoming span vPrev→vThis and the outgoing span
    ''' vThis→vNext. Points before the corner's middle go to LineIn and points after it to LineOut;
    ''' the middle point goes to both unless they are the same list. If vPrev or vNext is missing,
    ''' only vThis is added to LineIn.
    ''' </summary>
    Private Sub TwyCorner(ByRef LineIn As List(Of Geography.LatLon), ByRef LineOut As List(Of Geography.LatLon))

        Dim theta As Double,
            thetaOut As Double,
            distO As Double,
            headingO As Double,
            distI As Double,
            headingI As Double,
            a As Double,
            b As Double,
            c As Double,
            theta1 As Double,
            distLineCntr As Double,
            distToSecant As Double,
            distToApex As Double,
            distToV1 As Double,
            thetaLineCntr As Double,
            thetaSecant As Double,
            thetaToApexRad As Double,
            x As Double,
            y As Double,
            u As Double,
            v As Double,
            pvThetaCalc As Double,
            pvApexAlphaCalc As Double,
            sinApexAlphaCalc As Double,
            cosApexAlphaCalc As Double,
            pvTheta As Double,
            vThis1 As New Geography.LatLon,
            v0 As New Geography.LatLon,
            v1 As New Geography.LatLon,
            v2 As New Geography.LatLon,
            vApex As New Geography.LatLon
        Dim ctSegments As Integer
        Dim iSeg_A As Integer,
            iSeg_B As Integer,
            bCurveFit As Boolean = False,
            bAdjust As Boolean 'If True, then one link is transition link must increase THeta by adjust-end factor

        If vPrev Is Nothing OrElse vThis Is Nothing OrElse vNext Is Nothing Then
            If vThis IsNot Nothing Then LineIn.Add(vThis)
            Return
        End If

        ' The curve may start at most distI back along the incoming span. That span is halved when
        ' the link is split between two corners, capped at linkPrev's width and at 45 on runway
        ' links, then shortened by the smaller of 0.5 and a third; e.g. 30 split on a 23-wide link
        ' gives 15 then 14.5, and 1.2 gives 0.8.
        CalcDistAndHeading(vPrev, vThis, distI, headingI, True)
        If bSplitPrev Then distI /= 2
        distI = Math.Min(distI, linkPrev.Width)

        If linkPrev.TypeNdx = 2 AndAlso distI > 45 Then distI = 45
        distI -= Math.Min(0.5, distI / 3)

        CalcDistAndHeading(vThis, vNext, distO, headingO, True)
        If bSplitNext Then distO /= 2
        distO = Math.Min(distO, linkThis.Width)
        If linkThis.TypeNdx = 2 AndAlso distO > 45 Then distO = 45
        distO -= Math.Min(0.5, distO / 3)
        ' theta is the signed turn from the incoming to the outgoing heading; thetaOut first holds
        ' its supplement with the opposite sign, e.g. theta 60 gives -120 and theta -60 gives 120.
        theta = HdgNormalize(headingO - headingI)
        If theta < 0 Then
            thetaOut = 180 + theta
        Else
            thetaOut = theta - 180
        End If
        ' Below thetaCurve the corner stays sharp, with vThis as its only point.
        bCurveFit = Math.Abs(theta) >= thetaCurve
        ctSegments = 0

        If bCurveFit Then 'if not bCurveFit, then no curve fitting, so skip all transition pt calculations

            'find true intersection
            thetaLineCntr = HdgNormalize(headingI - 180) + HdgNormalize(thetaOut) / 2
            ' v1 and v2 are where the curve leaves the two spans; the secant between them gives
            ' its length in distToApex and its bearing in thetaSecant.
            PositionFromDistAndHeading(vThis, distI, headingI + 180, v1)
            PositionFromDistAndHeading(vThis, distO, headingO, v2)
            CalcDistAndHeading(v1, v2, distToApex, thetaSecant, True)

            ' theta1 is perpendicular to the secant, turned toward the side given by the sign of
            ' theta.
            theta1 = thetaSecant + 90 * Math.Sign(theta)

            thetaOut = Math.Abs(HdgDiff(headingO, headingI + 180))
            ' thetaOut now holds the interior angle; bAdjust is set when the bisector and the
            ' secant's perpendicular differ by more than half of it, and the apex is then placed
            ' along the bisector instead of the perpendicular.
            bAdjust = Math.Abs(HdgDiff(thetaLineCntr, theta1)) > Math.Abs(HdgDiff(headingO, headingI + 180)) * 0.5

            distToSecant = 0.0
            If bAdjust Then
                PositionFromDistAndHeading(vThis, 100, thetaLineCntr, vThis1)
                ' v0 is where the bisector from vThis crosses the secant, and the apex sits
                ' halfway from vThis to v0. distToSecant and distLineCntr then become v1's offset
                ' across the bisector and its position along it relative to the apex.
                LinesIntersect(v1, v2, vThis, vThis1, v0)
                If v0 IsNot Nothing Then
                    pvThetaCalc = thetaLineCntr - thetaSecant
                    sinApexAlphaCalc = Math.Abs(MySin(pvThetaCalc))
                    cosApexAlphaCalc = MyCos(pvThetaCalc)
                    distLineCntr = CoarseDistance_Deg2M(v0, vThis) / 2

                    PositionFromDistAndHeading(vThis, distLineCntr, thetaLineCntr, vApex)

                    distToV1 = CoarseDistance_Deg2M(v0, v1)
                    distToSecant = distToV1 * sinApexAlphaCalc
                    distLineCntr -= distToV1 * cosApexAlphaCalc
                    thetaToApexRad = thetaLineCntr
                End If
            Else

                ' Here the apex is halfway from vThis toward the secant along theta1, distToSecant
                ' is the distance from v0 to v1, and distLineCntr is scaled by the cosine of the
                ' angle between theta1 and the bisector.
                PositionFromDistAndHeading(vThis, 100, theta1, vThis1)
                LinesIntersect(v1, v2, vThis, vThis1, v0)
                If v0 IsNot Nothing Then
                    pvThetaCalc = thetaSecant - headingI
                    pvApexAlphaCalc = theta1 - thetaLineCntr
                    distLineCntr = CoarseDistance_Deg2M(v0, vThis) / 2
                    PositionFromDistAndHeading(vThis, distLineCntr, theta1, vApex)

                    distLineCntr *= MyCos(pvApexAlphaCalc)
                    distToSecant = CoarseDistance_Deg2M(v0, v1)
                    thetaToApexRad = theta1
                End If
            End If
            ' a makes the parabola pass distLineCntr from the apex at a lateral offset of
            ' distToSecant, and b starts at -distToSecant. ctSegments is half the turn over
            ' thetaSplit rounded by CInt; e.g. a 90 turn with thetaSplit 5 gives 9, so the loop
            ' runs from -9 to 9 and emits 19 points. If distToSecant is not positive, ctSegments
            ' stays 0 and nothing is added.
            If distToSecant > 0.0 Then
                a = distLineCntr / (distToSecant * distToSecant)
                b = -distToSecant
                ctSegments = CInt(Math.Abs(theta) / 2 / thetaSplit)
            End If

            If ctSegments = 0 Then
                iSeg_A = 0
                iSeg_B = 0
            Else
                iSeg_A = -ctSegments
                iSeg_B = ctSegments
            End If

        Else
            ' No curve fitting: a single pass with iSeg_A and iSeg_B at their default 0 adds
            ' vThis.
            ctSegments = 1
        End If

        If ctSegments > 0 Then

            ' v is the cosine of the apex latitude for scaling longitude; u and pvTheta are the
            ' sine and cosine of the apex direction, used to rotate each (b, c) parabola point
            ' into place around the apex.
            v = MyCos(vApex.Lat)
            u = MySin(thetaToApexRad)
            pvTheta = MyCos(thetaToApexRad)
            For iSeg = iSeg_A To iSeg_B

                If bCurveFit Then

                    'Curve fit method
                    If iSeg = 0 Then
                        If bAdjust Then
                            distToSecant = (distToApex - distToV1) * sinApexAlphaCalc
                            distLineCntr += distToApex * cosApexAlphaCalc
                        Else
                            distToSecant = distToApex - distToSecant
                        End If
                        a = distLineCntr / (distToSecant * distToSecant)
                        b = 0.0
                    End If
                    ' c = a·b² is the parabola's offset along the apex direction; for positive
                    ' theta, b is negated while rotating so the curve is mirrored, then restored.
                    c = a * (b * b)
                    If theta > 0 Then b = -b
                    x = b * pvTheta + c * u
                    y = c * pvTheta - b * u

                    ' The local offsets are scaled by the fixed factor into latitude and longitude
                    ' changes from the apex, with longitude also divided by v.
                    vThis1.Lat = vApex.Lat + y * 8.998425275576774E-06
                    vThis1.Lon = vApex.Lon + x * 8.998425275576774E-06 / v
                    If theta > 0 Then b = -b
                    ' Each step moves b by distToSecant / ctSegments, so b runs from -distToSecant
                    ' toward 0 in the first half and from 0 to the new distToSecant in the second.
                    b += distToSecant / ctSegments

                Else
                    vThis1 = vThis
                End If

                ' Points up to the middle go to LineIn and points from the middle on go to
                ' LineOut; the middle point goes to both only when they are different lists, so a
                ' shared list receives it once.
                If iSeg <= 0 Then LineIn.Add(New Geography.LatLon(vThis1))
                If iSeg = 0 AndAlso Not LineIn Is LineOut Then LineOut.Add(New Geography.LatLon(vThis1))
                If iSeg > 0 Then LineOut.Add(New Geography.LatLon(vThis1))
            Next

        End If

    End Sub

End Module

End Namespace
