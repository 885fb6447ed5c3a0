Option Strict Off

Namespace SYRARIX
Partial Public Class MainPanel

    ' Placing, editing and deleting lights from the map's context menu; undo and redo.

    Private modePlace As PlaceMode = PlaceMode.NONE
    Private stripPlacing As Strip = Nothing                 'line being placed with the mouse
    Private listLineVertices As New List(Of Geography.LatLon)
    Private listStrips_Placing As List(Of Strip)            'listStrips before the line was started
    Private posnContext As New Geography.LatLon            'map position where the context menu opened
    Private iSurface_Context As Integer = -1               'surface, strip and light the menu was opened on
    Private iStrip_Context As Integer = -1
    Private iPlacement_Context As Integer = -1
    Private iSegment_Context As Integer = -1
    Private sModel_Last As String = ""
    Private sColor_Last As String = "White"

    '==========================================================================================================

    ' CONTEXT MENU
    ''''''''''''''

    '==========================================================================================================
    Private Sub cmnu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmnu.Opening

        ' A right click while a line is being placed ends the line.
        If modePlace = PlaceMode.NEW_LINE Then
            EndLine()
            e.Cancel = True
            Exit Sub
        End If

        Dim pt As Point = pbData.PointToClient(Control.MousePosition)
        posnContext = New Geography.LatLon(DisplayData.nLat_Orig - pt.Y / DisplayData.nInc_Lat, DisplayData.nLon_Orig + pt.X / DisplayData.nInc_Lon)

        ' What is under the cursor (captured by the mouse hover): a light, a strip, else a surface.
        iStrip_Context = If(iStrip_Captured < listStrips.Count, iStrip_Captured, -1)
        iPlacement_Context = If(iStrip_Context >= 0, iPlacement_Captured, -1)
        iSurface_Context = iSurface_Captured
        iSegment_Context = If(iSurface_Context >= 0, iSegment_Captured, -1)
        If iSurface_Context < 0 And iStrip_Context >= 0 Then iSurface_Context = SurfaceFromStrip(iStrip_Context)

        Dim strip As Strip = If(iStrip_Context >= 0, listStrips(iStrip_Context), Nothing)
        Dim bRwy As Boolean = iSurface_Context >= 0 AndAlso GetRunway(listSurfaces(iSurface_Context).Name) IsNot Nothing
        Dim bTwy As Boolean = Not bRwy AndAlso IsTwySurface(iSurface_Context)
        Dim bSurface As Boolean = strip Is Nothing And (bRwy Or bTwy)
        Dim bLight As Boolean = strip IsNot Nothing And iPlacement_Context >= 0

        cmnuEdge_CL.Visible = bSurface
        cmnuApproach.Visible = bSurface And bRwy
        cmnuPAPI_VASI.Visible = bSurface And bRwy
        cmnuLightBars.Visible = bSurface And bRwy
        cmnuPlaceLight.Visible = strip Is Nothing
        cmnuPlaceLine.Visible = strip Is Nothing
        cmnuEditLinkLighting.Visible = bSurface And bTwy
        cmnuEdit_Light.Visible = bLight
        Dim bLine As Boolean = strip IsNot Nothing AndAlso (strip.Type >= StripType.LINE_LO And strip.Type <= StripType.Line_HI)
        Dim bEnd As Boolean = strip IsNot Nothing AndAlso strip.Type = StripType.APP_THRESHOLD
        cmnuEdit_Line.Visible = bLine
        cmnuInsertLight.Visible = bLine
        cmnuEdit_RunwayEnd.Visible = bEnd
        cmnuEdit_PAPI_VASI.Visible = strip IsNot Nothing AndAlso IsPVStrip(strip)
        cmnuEdit_Edge_CL.Visible = strip IsNot Nothing AndAlso IsEdgeCLStrip(strip)
        cmnuEdit_Approach.Visible = strip IsNot Nothing AndAlso IsAppStrip(strip) AndAlso Not bEnd
        cmnuEdit_LightBar.Visible = strip IsNot Nothing AndAlso IsBarStrip(strip)

        cmnuDelete_Edge_CL.Visible = StripsOnSurface(Function(s) IsEdgeCLStrip(s)).Count > 0
        cmnuDelete_Approach.Visible = StripsOnSurface(Function(s) IsAppStrip(s)).Count > 0
        cmnuDelete_PAPI_VASI.Visible = StripsOnSurface(Function(s) IsPVStrip(s)).Count > 0
        cmnuDelete_LightBars.Visible = StripsOnSurface(Function(s) IsBarStrip(s)).Count > 0
        cmnuDelete_Light.Visible = bLight
        cmnuCenterOnAC.Visible = bConnected

        ' Items no handler serves are not offered.
        For Each item As ToolStripItem In {cmnuLineExtend, cmnuSep_Edit, cmnuJoin, cmnuPasteLight, cmnuAssign, cmnuCopyLight,
                                           cmnuDelete_LightBar, cmnuDeleteLine, cmnuSep_UseStock, cmnuUseStock, cmnuRecenterAtMouse, cmnuACtoMouse}
            item.Visible = False
        Next
        cmnuSep_Delete.Visible = cmnuDelete_Edge_CL.Available Or cmnuDelete_Approach.Available Or cmnuDelete_PAPI_VASI.Available Or cmnuDelete_LightBars.Available Or cmnuDelete_Light.Available
        cmnuSep_UserAC.Visible = cmnuCenterOnAC.Available

        ' Nothing fits: no menu.
        Dim nItems As Integer = 0
        For Each item As ToolStripItem In cmnu.Items
            If item.Available AndAlso TypeOf item Is ToolStripMenuItem Then nItems += 1
        Next
        e.Cancel = (nItems = 0)
    End Sub
    Private Function IsEdgeCLStrip(ByRef strip As Strip) As Boolean

        Return IsRwyStrip(strip) Or IsTwyStrip(strip)
    End Function
    ''' <summary>
    ''' Strips of one family on the surface the menu was opened on. With a strip of that family under
    ''' the cursor that has a runway end, only the strips of the same end are taken.
    ''' </summary>
    Private Function StripsOnSurface(isFamily As Func(Of Strip, Boolean)) As List(Of Strip)
        Dim list As New List(Of Strip)
        Dim nEnd As Integer = 0

        If iSurface_Context < 0 Then Return list
        If iStrip_Context >= 0 AndAlso isFamily(listStrips(iStrip_Context)) Then nEnd = listStrips(iStrip_Context).Flags And StripFlag.END_MASK
        For Each strip As Strip In listStrips
            If strip.SurfaceRef.Equals(listSurfaces(iSurface_Context).Name) AndAlso isFamily(strip) AndAlso
               (nEnd = 0 OrElse (strip.Flags And StripFlag.END_MASK) = nEnd) Then list.Add(strip)
        Next
        Return list
    End Function
    ''' <summary>
    ''' The light under the cursor as (strip, placement); when it is one of the selected lights
    ''' (click or selection box), all the selected lights.
    ''' </summary>
    Private Function SelectedPlacements() As List(Of KeyValuePair(Of Strip, Placement))
        Dim list As New List(Of KeyValuePair(Of Strip, Placement))

        If iStrip_Context < 0 OrElse iPlacement_Context < 0 OrElse iPlacement_Context >= listStrips(iStrip_Context).Placements.Count Then Return list
        Dim plcContext As Placement = listStrips(iStrip_Context).Placements(iPlacement_Context)
        For Each strip As Strip In listStrips
            For Each plc As Placement In strip.Placements
                If plc Is plcContext OrElse (plc.Selected And plcContext.Selected) Then list.Add(New KeyValuePair(Of Strip, Placement)(strip, plc))
            Next
        Next
        Return list
    End Function

    '==========================================================================================================

    ' RUNWAY, TAXIWAY, APPROACH AND PAPI/VASI LIGHTS (the Place forms)
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    '==========================================================================================================
    Private Sub cmnuEdge_CL_Click(sender As Object, e As EventArgs) Handles cmnuEdge_CL.Click, cmnuEdit_Edge_CL.Click
        Dim listOld As New List(Of Strip), listNew As New List(Of Strip)

        SelectContext(sender Is cmnuEdge_CL)
        If IsTwySurface(iSurface_Context) AndAlso GetRunway(listSurfaces(iSurface_Context).Name) Is Nothing Then
            Dim frm As New PlaceTwyLights
            frm.Open(listOld, listNew, False)
            frm.Dispose()
            If listNew.Count > 0 Then PlaceTwyStrips(iSurface_Context, listNew)
        Else
            Dim frm As New PlaceRwyLights
            frm.Open(listOld, listNew, False)
            frm.Dispose()
            ReplaceStrips(listOld, listNew)
        End If
    End Sub
    Private Sub cmnuApproach_Click(sender As Object, e As EventArgs) Handles cmnuApproach.Click, cmnuEdit_Approach.Click, cmnuEdit_RunwayEnd.Click
        Dim listOld As New List(Of Strip), listNew As New List(Of Strip)

        SelectContext(sender Is cmnuApproach)
        Dim frm As New PlaceAppLights
        frm.Open(listOld, listNew, False, If(sender Is cmnuApproach, -1, iStrip_Context))
        frm.Dispose()
        ReplaceStrips(listOld, listNew)
    End Sub
    Private Sub cmnuPAPI_VASI_Click(sender As Object, e As EventArgs) Handles cmnuPAPI_VASI.Click, cmnuEdit_PAPI_VASI.Click
        Dim listOld As New List(Of Strip), listNew As New List(Of Strip)

        SelectContext(sender Is cmnuPAPI_VASI)
        Dim frm As New PlacePAPI_VASI
        frm.Open(listOld, listNew, False, If(sender Is cmnuPAPI_VASI, -1, iStrip_Context))
        frm.Dispose()
        ReplaceStrips(listOld, listNew)
    End Sub
    Private Sub cmnuEditLinkLighting_Click(sender As Object, e As EventArgs) Handles cmnuEditLinkLighting.Click

        SelectContext(True)
        ' The form edits the selected links of the surface; with none, the one under the cursor.
        If iSegment_Context >= 0 AndAlso Not listSurfaces(iSurface_Selected).Segments.Exists(Function(sg) (sg.Flags And SegmentFlag.Selected) <> 0) Then
            listSurfaces(iSurface_Selected).Segments(iSegment_Context).Flags = listSurfaces(iSurface_Selected).Segments(iSegment_Context).Flags Or SegmentFlag.Selected
        End If
        Dim links As List(Of UndoRedo) = SurfaceLinks(iSurface_Selected)
        Dim frm As New EditLinkLights
        ' Open is True when this dialog saved an edit, so the step is made only when these links' lights changed.
        If frm.Open() AndAlso links.Exists(AddressOf LightsChanged) Then
            Dim snap As New List(Of Strip)(listStrips)
            GetTwyLights(listStrips, iSurface_Selected)
            RecordUndo(snap, links.FindAll(AddressOf LightsChanged))
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' The surface's links with their light flags as they are now, kept for an undo step.
    ''' </summary>
    Private Function SurfaceLinks(iSurface As Integer) As List(Of UndoRedo)
        Return listSurfaces(iSurface).Segments.ConvertAll(Function(sg) New UndoRedo(0, Nothing, Nothing) With {.Link = listTwyLinks(sg.Index), .LinkFlags = listTwyLinks(sg.Index).Flags})
    End Function
    Private Function LightsChanged(u As UndoRedo) As Boolean
        Return ((u.Link.Flags Xor u.LinkFlags) And LinkFlag.Lights_Mask) <> 0
    End Function
    ''' <summary>
    ''' The Place forms find their surface from iSurface_Selected, else from the selected strip.
    ''' </summary>
    Private Sub SelectContext(bSurface As Boolean)

        iSurface_Selected = If(bSurface Or iStrip_Context < 0, iSurface_Context, -1)
        iStrip_Selected = If(bSurface, -1, iStrip_Context)
    End Sub
    ''' <summary>
    ''' A Place form returns copies of the strips it replaces (listOld) and the strips it made
    ''' (listNew, empty when the form was closed without Go). The strips of listOld are taken out of
    ''' listStrips, those of listNew with lights go in, and the whole is one undo step.
    ''' </summary>
    Friend Sub ReplaceStrips(listOld As List(Of Strip), listNew As List(Of Strip))
        Dim snap As New List(Of Strip)(listStrips)

        If listNew.Count = 0 Then Exit Sub
        For Each stripOld As Strip In listOld
            Dim i As Integer = listStrips.FindIndex(Function(s) s.SurfaceRef.Equals(stripOld.SurfaceRef) AndAlso s.Type = stripOld.Type AndAlso
                                                               s.Flags = stripOld.Flags AndAlso s.Placements.Count = stripOld.Placements.Count)
            If i >= 0 Then listStrips.RemoveAt(i)
        Next
        For Each strip As Strip In listNew
            If strip.Placements.Count > 0 Then listStrips.Add(strip)
        Next
        RecordUndo(snap)
    End Sub
    ''' <summary>
    ''' PlaceTwyLights returns the rows (left, centre, right) and their parameters; the lights of
    ''' a taxiway are laid along its links by GetTwyLights, which reads the links' light flags and
    ''' the project's taxiway lighting values.
    ''' </summary>
    Friend Sub PlaceTwyStrips(iSurface As Integer, listNew As List(Of Strip))
        Dim snap As New List(Of Strip)(listStrips)
        Dim links As List(Of UndoRedo) = SurfaceLinks(iSurface)
        Dim fRows As Integer = 0

        For Each strip As Strip In listNew
            Select Case strip.Type
                Case StripType.TWY_EDGE_LEFT
                    fRows = fRows Or LinkFlag.Lights_L
                Case StripType.TWY_EDGE_RIGHT
                    fRows = fRows Or LinkFlag.Lights_R
                Case StripType.TWY_CTRLINE
                    fRows = fRows Or LinkFlag.Lights_C
                    sTwy_This_BaseModel_CL = strip.ModelName
                    nTwy_This_Nom_Spacing_CL = GetNumericString_Dist(strip.Spacing_Towers)
                    nTwy_This_Offset_CL = GetNumericString_Dist(strip.Offset_FromCL)
            End Select
            If strip.Type <> StripType.TWY_CTRLINE Then
                sTwy_This_BaseModel_Edge = strip.ModelName
                nTwy_This_Nom_Spacing_Edge = GetNumericString_Dist(strip.Spacing_Towers)
                nTwy_This_Offset_Edge = GetNumericString_Dist(strip.Offset_FromEdge)
            End If
        Next
        For Each segment As Segment In listSurfaces(iSurface).Segments
            listTwyLinks(segment.Index).Flags = (listTwyLinks(segment.Index).Flags And Not LinkFlag.Lights_Mask) Or fRows
        Next
        GetTwyLights(listStrips, iSurface)
        RecordUndo(snap, links.FindAll(AddressOf LightsChanged))
    End Sub

    '==========================================================================================================

    ' SINGLE LIGHTS, LINES AND LIGHT BARS
    '''''''''''''''''''''''''''''''''''''

    '==========================================================================================================
    Private Sub cmnuPlaceLight_Click(sender As Object, e As EventArgs) Handles cmnuPlaceLight.Click

        Dim plc As Placement = AskPlacement(Nothing)
        If plc IsNot Nothing Then PlaceLight(plc, posnContext)
    End Sub
    Friend Sub PlaceLight(plc As Placement, posn As Geography.LatLon)
        Dim snap As New List(Of Strip)(listStrips)
        Dim strip As New Strip

        strip.Type = StripType.LIGHT
        strip.ModelName = listLights(plc.ModelIndex).Name
        strip.Flags = strip.Flags Or (plc.Flags And StripFlag.INTENSITY_MASK)
        plc.Posn = posn.DeepCopy
        strip.Placements.Add(plc)
        MakePoints_Strip(strip)
        listStrips.Add(strip)
        RecordUndo(snap)
    End Sub
    Private Sub cmnuPlaceLine_Click(sender As Object, e As EventArgs) Handles cmnuPlaceLine.Click

        Dim plc As Placement = AskPlacement(Nothing)
        If plc Is Nothing Then Exit Sub
        Dim sSpacing As String = AskNumber("Spacing of the lights (" & sUnits_Dist & ")", (nTwy_This_Nom_Spacing_CL / k2M_Dist).ToString(sFormat_Dist))
        If sSpacing = "" Then Exit Sub
        StartLine(plc, posnContext, sSpacing)
        lblShowData.Text = "Click to add points to the line; right-click to end it."
    End Sub
    ''' <summary>
    ''' The line is shown while it is placed; each left click on the map adds a point
    ''' (pbData_MouseClick), a right click ends it (cmnu_Opening) and records it for undo.
    ''' </summary>
    Friend Sub StartLine(plc As Placement, posn As Geography.LatLon, sSpacing As String)

        listStrips_Placing = New List(Of Strip)(listStrips)
        stripPlacing = New Strip
        stripPlacing.Type = StripType.LINE
        stripPlacing.ModelName = listLights(plc.ModelIndex).Name
        stripPlacing.Flags = stripPlacing.Flags Or (plc.Flags And StripFlag.INTENSITY_MASK)
        stripPlacing.Spacing_Lights = sSpacing
        plc.Posn = posn.DeepCopy
        stripPlacing.Placements.Add(plc)
        listLineVertices.Clear()
        listLineVertices.Add(posn.DeepCopy)
        MakePoints_Strip(stripPlacing)
        listStrips.Add(stripPlacing)
        modePlace = PlaceMode.NEW_LINE
        RedrawLights()
    End Sub
    Friend Sub AddLinePoint(posn As Geography.LatLon)
        Dim plc As Placement = stripPlacing.Placements(0).DeepCopy

        listLineVertices.Add(posn.DeepCopy)
        stripPlacing.Placements.Clear()
        FillLine(stripPlacing, plc, listLineVertices, GetNumericString_Dist(stripPlacing.Spacing_Lights))
        MakePoints_Strip(stripPlacing)
        RedrawLights()
    End Sub
    Friend Sub EndLine()

        modePlace = PlaceMode.NONE
        lblShowData.Text = "Data:"
        stripPlacing = Nothing
        RecordUndo(listStrips_Placing)
    End Sub
    Private Sub pbData_MouseClick(sender As Object, e As MouseEventArgs) Handles pbData.MouseClick

        ' A click, not the end of a drag (the press was taken at nMouse_X, nMouse_Y).
        If modePlace = PlaceMode.NEW_LINE And e.Button = MouseButtons.Left AndAlso
           Math.Abs(e.X - nMouse_X) <= nMouseBreakout AndAlso Math.Abs(e.Y - nMouse_Y) <= nMouseBreakout Then
            AddLinePoint(New Geography.LatLon(DisplayData.nLat_Orig - e.Y / DisplayData.nInc_Lat, DisplayData.nLon_Orig + e.X / DisplayData.nInc_Lon))
        End If
    End Sub
    Private Sub cmnuInsertLight_Click(sender As Object, e As EventArgs) Handles cmnuInsertLight.Click

        InsertLight(iStrip_Context, posnContext)
    End Sub
    ''' <summary>
    ''' The new point goes between the two points of the line it lies closest to, and the line is
    ''' filled again at its spacing.
    ''' </summary>
    Friend Sub InsertLight(iStrip As Integer, posn As Geography.LatLon)
        Dim snap As New List(Of Strip)(listStrips)
        Dim strip As Strip = listStrips(iStrip).DeepCopy
        Dim iAfter As Integer = strip.Placements.Count - 1
        Dim dMin As Double = Double.MaxValue
        Dim d0, d1, d01, hdg As Double

        For i As Integer = 0 To strip.Placements.Count - 2
            Geography.CalcDistAndHeading(strip.Placements(i).Posn, posn, d0, hdg, True)
            Geography.CalcDistAndHeading(posn, strip.Placements(i + 1).Posn, d1, hdg, True)
            Geography.CalcDistAndHeading(strip.Placements(i).Posn, strip.Placements(i + 1).Posn, d01, hdg, True)
            If d0 + d1 - d01 < dMin Then dMin = d0 + d1 - d01 : iAfter = i
        Next
        Dim plc As Placement = strip.Placements(iAfter).DeepCopy
        plc.Flags = plc.Flags And Not PlacementFlag.AUTO_POINT
        plc.Posn = posn.DeepCopy
        strip.Placements.Insert(iAfter + 1, plc)
        FillLine(strip, GetNumericString_Dist(strip.Spacing_Lights))
        MakePoints_Strip(strip)
        listStrips(iStrip) = strip
        RecordUndo(snap)
    End Sub
    Private Sub cmnuEdit_Line_Click(sender As Object, e As EventArgs) Handles cmnuEdit_Line.Click

        Dim strip As Strip = listStrips(iStrip_Context)
        Dim plc As Placement = AskPlacement(strip.Placements(0))
        If plc Is Nothing Then Exit Sub
        Dim sSpacing As String = AskNumber("Spacing of the lights (" & sUnits_Dist & ")", strip.Spacing_Lights)
        If sSpacing <> "" Then EditLine(iStrip_Context, plc, sSpacing)
    End Sub
    ''' <summary>
    ''' Every light of the line takes the model, colour and intensity of plc, and the line is filled
    ''' again at the new spacing.
    ''' </summary>
    Friend Sub EditLine(iStrip As Integer, plc As Placement, sSpacing As String)
        Dim snap As New List(Of Strip)(listStrips)
        Dim strip As Strip = listStrips(iStrip).DeepCopy

        strip.ModelName = listLights(plc.ModelIndex).Name
        strip.Flags = (strip.Flags And Not StripFlag.INTENSITY_MASK) Or (plc.Flags And StripFlag.INTENSITY_MASK)
        strip.Spacing_Lights = sSpacing
        For Each p As Placement In strip.Placements
            TakeLook(p, plc)
        Next
        FillLine(strip, GetNumericString_Dist(sSpacing))
        MakePoints_Strip(strip)
        listStrips(iStrip) = strip
        RecordUndo(snap)
    End Sub
    ' p takes the model, intensity, omni setting and colours of plc
    Private Sub TakeLook(p As Placement, plc As Placement)
        p.ModelIndex = plc.ModelIndex
        p.Flags = (p.Flags And Not (PlacementFlag.INTENSITY_MASK Or PlacementFlag.OMNI)) Or (plc.Flags And (PlacementFlag.INTENSITY_MASK Or PlacementFlag.OMNI))
        p.ColorIndex = New List(Of Integer)(plc.ColorIndex)
    End Sub
    Private Sub cmnuEdit_Light_Click(sender As Object, e As EventArgs) Handles cmnuEdit_Light.Click

        Dim list As List(Of KeyValuePair(Of Strip, Placement)) = SelectedPlacements()
        If list.Count = 0 Then Exit Sub
        Dim plc As Placement = AskPlacement(list(0).Value)
        If plc Is Nothing Then Exit Sub
        Dim sHdg As String = AskNumber("Heading (deg True)", list(0).Value.Hdg.ToString(FORMAT_HDG), True)
        If sHdg <> "" Then plc.Hdg = GetNumericString(sHdg) : EditLights(list, plc)
    End Sub
    ''' <summary>
    ''' The lights take the model, colour, intensity and heading of plc; each strip changed is
    ''' replaced by an edited copy, so undo has the original.
    ''' </summary>
    Friend Sub EditLights(list As List(Of KeyValuePair(Of Strip, Placement)), plc As Placement)
        Dim snap As New List(Of Strip)(listStrips)

        For Each strip As Strip In listStrips.FindAll(Function(s) list.Exists(Function(kv) kv.Key Is s))
            Dim stripEdited As Strip = strip.DeepCopy
            For i As Integer = 0 To strip.Placements.Count - 1
                Dim p As Placement = strip.Placements(i)
                If list.Exists(Function(kv) kv.Value Is p) Then
                    TakeLook(stripEdited.Placements(i), plc)
                    stripEdited.Placements(i).Hdg = plc.Hdg
                End If
            Next
            If stripEdited.Type = StripType.LIGHT Then stripEdited.ModelName = listLights(plc.ModelIndex).Name
            MakePoints_Strip(stripEdited)
            listStrips(listStrips.IndexOf(strip)) = stripEdited
        Next
        RecordUndo(snap)
    End Sub
    Private Sub cmnuLightBars_Click(sender As Object, e As EventArgs) Handles cmnuLightBars.Click

        Dim plc As Placement = AskPlacement(Nothing)
        If plc Is Nothing Then Exit Sub
        Dim sQty As String = AskNumber("Lights per bar", "5")
        If sQty = "" Then Exit Sub
        Dim sSpacing As String = AskNumber("Spacing of the lights in a bar (" & sUnits_Dist & ")", (1.5 / k2M_Dist).ToString(sFormat_Dist))
        If sSpacing <> "" Then PlaceLightBars(iSurface_Context, posnContext, plc, sQty, sSpacing)
    End Sub
    ''' <summary>
    ''' Two bars across the runway at the point given, one out from each edge (BAR_OTHER, each bar
    ''' from its offset outward, lights spread at the spacing; offset and spacing in display units),
    ''' in place of stripOld when given (Edit Light Bars).
    ''' </summary>
    Friend Sub PlaceLightBars(iSurface As Integer, posn As Geography.LatLon, plc As Placement, sQty As String, sSpacing As String, Optional stripOld As Strip = Nothing)
        Dim snap As New List(Of Strip)(listStrips)
        Dim rwy As Runway = GetRunway(listSurfaces(iSurface).Name)
        Dim strip As New Strip
        Dim dist, hdg As Double
        Dim posnCL As New Geography.LatLon

        strip.Type = StripType.BAR_OTHER
        strip.SurfaceRef = listSurfaces(iSurface).Name
        strip.Config = listLights(plc.ModelIndex).BaseModel & "_" & Guid.NewGuid.ToString("N") ' Compile names the bars' models by it, so each pair has its own (lights, offsets, place)
        strip.ModelName = listLights(plc.ModelIndex).Name
        strip.Flags = strip.Flags Or (plc.Flags And StripFlag.INTENSITY_MASK) Or StripFlag.BAR_OFFSET_TO_OUTER Or StripFlag.BAR_SPREAD_SPACING
        strip.Offset_FromCL = ((rwy.Width / 2 + nRwy_This_Offset_Edge) / k2M_Dist).ToString(sFormat_Dist)
        strip.Qty_Lights = sQty
        strip.Spacing_Lights = sSpacing
        plc.Qty_Lights = GetIntegerString(sQty)
        plc.Spacing_Lights = GetNumericString_Dist(sSpacing)
        ' The point on the centre line abeam the cursor.
        Geography.CalcDistAndHeading(rwy.Posn_Ctr, posn, dist, hdg, True)
        Geography.PositionFromDistAndHeading(rwy.Posn_Ctr, dist * Geography.MyCos(hdg - rwy.Heading), rwy.Heading, posnCL)
        plc.Hdg = rwy.Heading
        ' One placement per light, in the order of the compile's offsets: outermost pair first,
        ' each pair left then right of the centre line.
        For i As Integer = plc.Qty_Lights - 1 To 0 Step -1
            For Each nSide As Double In {-90.0, 90.0}
                Dim p As Placement = plc.DeepCopy
                Geography.PositionFromDistAndHeading(posnCL, rwy.Width / 2 + nRwy_This_Offset_Edge + i * plc.Spacing_Lights, rwy.Heading + nSide, p.Posn)
                strip.Placements.Add(p)
            Next
        Next
        MakePoints_Strip(strip)
        listStrips.Remove(stripOld)
        listStrips.Add(strip)
        RecordUndo(snap)
    End Sub
    Private Sub cmnuEdit_LightBar_Click(sender As Object, e As EventArgs) Handles cmnuEdit_LightBar.Click
        Dim strip As Strip = listStrips(iStrip_Context)

        Dim sQty As String = AskNumber("Lights per bar", strip.Qty_Lights)
        If sQty = "" Then Exit Sub
        Dim sSpacing As String = AskNumber("Spacing of the lights in a bar (" & sUnits_Dist & ")", strip.Spacing_Lights)
        If sSpacing = "" Then Exit Sub
        ' placed anew (a placement per light) where the bars stand: the middle of their lights
        Dim posn As New Geography.LatLon(strip.Placements.Average(Function(p) p.Posn.Lat), strip.Placements.Average(Function(p) p.Posn.Lon))
        PlaceLightBars(listSurfaces.FindIndex(Function(sf) sf.Name = strip.SurfaceRef), posn, strip.Placements(0).DeepCopy, sQty, sSpacing, strip)
    End Sub
    ''' <summary>
    ''' Asks for model and colour, with those of plcFrom (or the last used) offered. Returns a
    ''' placement with them and the model's omni flag, or Nothing when cancelled or not known.
    ''' </summary>
    Private Function AskPlacement(plcFrom As Placement) As Placement
        Dim plc As Placement = If(plcFrom Is Nothing, New Placement, plcFrom.DeepCopy)
        Dim sModel As String = If(plcFrom IsNot Nothing AndAlso plcFrom.ModelIndex >= 0, listLights(plcFrom.ModelIndex).Name, sModel_Last)
        Dim sColor As String = If(plcFrom IsNot Nothing AndAlso plcFrom.ColorIndex.Count > 0, ColorName(plcFrom.ColorIndex(0)), sColor_Last)
        Dim list As New List(Of String)

        sModel = InputBox("Light model", "", sModel)
        If sModel = "" Then Return Nothing
        plc.ModelIndex = GetModelIndex(sModel)
        If plc.ModelIndex < 0 Then
            For Each light As Light In listLights
                list.Add(light.Name)
            Next
            FS_Airfield_Lights.MsgBox_List.Open(list, "", "Unknown light model """ & sModel & """. The models are:")
            Return Nothing
        End If
        sColor = InputBox("Colour", "", sColor)
        If sColor = "" Then Return Nothing
        If ColorIndex(sColor) = 0 Then
            For i As Integer = 1 To aColorName.Count - 1
                list.Add(aColorName(i))
            Next
            FS_Airfield_Lights.MsgBox_List.Open(list, "", "Unknown colour """ & sColor & """. The colours are:")
            Return Nothing
        End If
        sModel_Last = listLights(plc.ModelIndex).Name : sColor_Last = sColor
        plc.ColorIndex = New List(Of Integer)({ColorIndex(sColor)})
        If (plc.Flags And PlacementFlag.INTENSITY_MASK) = 0 Then plc.Flags = plc.Flags Or PlacementFlag.INTENSITY_MED Or PlacementFlag.AGL
        plc.Flags = (plc.Flags And Not PlacementFlag.OMNI) Or (CInt(listLights(plc.ModelIndex).Omni) And PlacementFlag.OMNI)
        Return plc
    End Function
    ''' <summary>
    ''' "" when cancelled; a value that is not a number above zero (with bZero: zero or more, as for a
    ''' heading) is refused and asked again.
    ''' </summary>
    Private Function AskNumber(sPrompt As String, sDefault As String, Optional bZero As Boolean = False) As String
        Dim f As Single

        Do
            sDefault = InputBox(sPrompt, "", sDefault)
            If sDefault = "" OrElse (Single.TryParse(sDefault, f) AndAlso (f > 0 Or bZero And f = 0)) Then Return sDefault
            MsgBox("Please enter a number " & If(bZero, "of zero or more.", "above zero."))
        Loop
    End Function

    '==========================================================================================================

    ' DELETE
    ''''''''

    '==========================================================================================================
    Private Sub cmnuDelete_Click(sender As Object, e As EventArgs) Handles cmnuDelete_Edge_CL.Click, cmnuDelete_Approach.Click, cmnuDelete_PAPI_VASI.Click, cmnuDelete_LightBars.Click
        Dim list As List(Of Strip)

        If sender Is cmnuDelete_Edge_CL Then
            list = StripsOnSurface(Function(s) IsEdgeCLStrip(s))
        ElseIf sender Is cmnuDelete_Approach Then
            list = StripsOnSurface(Function(s) IsAppStrip(s))
        ElseIf sender Is cmnuDelete_PAPI_VASI Then
            list = StripsOnSurface(Function(s) IsPVStrip(s))
        Else
            list = StripsOnSurface(Function(s) IsBarStrip(s))
        End If
        DeleteStrips(list)
    End Sub
    Friend Sub DeleteStrips(list As List(Of Strip))
        Dim snap As New List(Of Strip)(listStrips)

        For Each strip As Strip In list
            listStrips.Remove(strip)
        Next
        RecordUndo(snap)
    End Sub
    Private Sub cmnuDelete_Light_Click(sender As Object, e As EventArgs) Handles cmnuDelete_Light.Click

        DeleteLights(SelectedPlacements())
    End Sub
    ''' <summary>
    ''' Each strip loses the lights given (replaced by a copy without them); a strip left with no
    ''' lights goes.
    ''' </summary>
    Friend Sub DeleteLights(list As List(Of KeyValuePair(Of Strip, Placement)))
        Dim snap As New List(Of Strip)(listStrips)

        For Each strip As Strip In listStrips.FindAll(Function(s) list.Exists(Function(kv) kv.Key Is s))
            Dim stripEdited As Strip = strip.DeepCopy
            For i As Integer = strip.Placements.Count - 1 To 0 Step -1
                Dim p As Placement = strip.Placements(i)
                If list.Exists(Function(kv) kv.Value Is p) Then stripEdited.Placements.RemoveAt(i)
            Next
            If stripEdited.Placements.Count = 0 Then
                listStrips.Remove(strip)
            Else
                listStrips(listStrips.IndexOf(strip)) = stripEdited
            End If
        Next
        RecordUndo(snap)
    End Sub

    '==========================================================================================================

    ' UNDO AND REDO
    '''''''''''''''

    '==========================================================================================================
    ''' <summary>
    ''' One step is the strips taken out of listStrips (Strip_Old, at their index before) and put in
    ''' (Strip_New, at their index after), and the links whose light flags it changed (Link, with
    ''' LinkFlags as before), closed by an entry with Index -1. At most UNDO_MAX steps
    ''' are kept; a new step clears Redo.
    ''' </summary>
    Friend Sub RecordUndo(snap As List(Of Strip), Optional links As List(Of UndoRedo) = Nothing)
        Dim nEntries As Integer = listUndo.Count

        If links IsNot Nothing Then listUndo.AddRange(links)
        For i As Integer = 0 To snap.Count - 1
            If Not listStrips.Contains(snap(i)) Then listUndo.Add(New UndoRedo(i, Nothing, snap(i)))
        Next
        For i As Integer = 0 To listStrips.Count - 1
            If Not snap.Contains(listStrips(i)) Then listUndo.Add(New UndoRedo(i, listStrips(i), Nothing))
        Next
        If listUndo.Count > nEntries Then
            listUndo.Add(New UndoRedo(-1, Nothing, Nothing))
            listRedo.Clear()
            bChanges = True
            Do While listUndo.FindAll(Function(u) u.Index < 0).Count > UNDO_MAX
                listUndo.RemoveRange(0, listUndo.FindIndex(Function(u) u.Index < 0) + 1)
            Loop
        End If
        RedrawLights()
    End Sub
    Private Sub btnUndo_Click(sender As Object, e As EventArgs) Handles btnUndo.Click

        If modePlace = PlaceMode.NEW_LINE Then EndLine()
        UndoRedoStep(listUndo, listRedo, True)
    End Sub
    Private Sub btnRedo_Click(sender As Object, e As EventArgs) Handles btnRedo.Click

        UndoRedoStep(listRedo, listUndo, False)
    End Sub
    ''' <summary>
    ''' Takes the last step off listFrom and onto listTo. Undo takes out the strips the step put in
    ''' and puts back those it took out, each at its old index; Redo does the reverse. A link of the
    ''' step swaps its light flags with those the step kept.
    ''' </summary>
    Friend Sub UndoRedoStep(listFrom As List(Of UndoRedo), listTo As List(Of UndoRedo), bUndo As Boolean)

        If listFrom.Count = 0 Then Exit Sub
        Dim iLast As Integer = listFrom.Count - 1
        Dim iFirst As Integer = If(iLast > 0, listFrom.FindLastIndex(iLast - 1, Function(u) u.Index < 0) + 1, 0)
        Dim listStep As List(Of UndoRedo) = listFrom.GetRange(iFirst, iLast - iFirst)
        listFrom.RemoveRange(iFirst, iLast - iFirst + 1)

        For Each u As UndoRedo In listStep
            listStrips.Remove(If(bUndo, u.Strip_New, u.Strip_Old))
            If u.Link IsNot Nothing Then
                Dim nFlags As Integer = u.Link.Flags
                u.Link.Flags = u.LinkFlags : u.LinkFlags = nFlags
            End If
        Next
        For Each u As UndoRedo In listStep
            Dim strip As Strip = If(bUndo, u.Strip_Old, u.Strip_New)
            If strip IsNot Nothing Then MakePoints_Strip(strip) : listStrips.Insert(Math.Min(u.Index, listStrips.Count), strip)
        Next
        listTo.AddRange(listStep)
        listTo.Add(New UndoRedo(-1, Nothing, Nothing))
        bChanges = True
        RedrawLights()
    End Sub
    ''' <summary>
    ''' Indexes into listStrips no longer hold once it changed; the map is drawn again.
    ''' </summary>
    Private Sub RedrawLights()

        iStrip_Selected = -1 : iStrip_Captured = -1 : iPlacement_Selected = -1 : iPlacement_Captured = -1
        btnUndo.Enabled = listUndo.Count > 0
        btnRedo.Enabled = listRedo.Count > 0
        CreateBaseImage()
    End Sub

    '==========================================================================================================

    ' KEYS
    ''''''

    '==========================================================================================================
    Private Sub MainPanel_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Control And e.KeyCode = Keys.C And Not TypeOf ActiveControl Is TextBoxBase Then
            cmnuCenterOnAC_Click(sender, e)
            e.Handled = True
        End If
    End Sub
    Private Sub cmnuCenterOnAC_Click(sender As Object, e As EventArgs) Handles cmnuCenterOnAC.Click

        If bConnected Then NewDisplayCenter(nSim_Lat, nSim_Lon)
    End Sub

End Class
End Namespace
