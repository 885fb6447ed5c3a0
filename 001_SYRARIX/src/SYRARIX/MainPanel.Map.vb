Imports SYRARIX.Geography

Namespace SYRARIX
Partial Public Class MainPanel

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Map set-up: scroll bars on the map, zoom repeat timer, view ticks
    ' CALLED BY:  Form_Load()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub MainPanel_Map_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The scroll bars lie along the bottom and right edges of the map; DisplayData shows them
        ' only while the data reaches beyond the view.
        sb_H.Visible = False
        sb_V.Visible = False
        sb_H.Dock = DockStyle.Bottom
        sb_V.Dock = DockStyle.Right
        pbData.Controls.Add(sb_H)
        pbData.Controls.Add(sb_V)
        SetScrollPages()

        tmrZoom.Interval = 300
        AddHandler tmrZoom.Tick, AddressOf tmrZoom_Tick

    End Sub

    ''' <summary>
    ''' Sets the View menu ticks, the background colour and the narrow width box from the view
    ''' settings (read from the INI_VIEW_* keys).
    ''' </summary>
    Friend Sub ShowViewTicks()

        mnuView_Runways.Checked = bView_Runways
        mnuView_Links_Wide.Checked = bView_Links_Wide
        mnuView_Links_Narrow.Checked = bView_Links_Narrow
        mnuView_Links_Blank.Checked = bView_Links_Blank
        mnuView_Links_Closed.Checked = bView_Links_Closed
        mnuView_Aprons.Checked = bView_Aprons
        mnuView_DarkBG.Checked = bView_DarKBG
        mnuView_PCL.Checked = bView_On4PCL
        If bView_DarKBG Then colorBG = Color.Black Else colorBG = pbData.BackColor
        tbSetNarrow.Text = nTwy_Width_Narrow.ToString

    End Sub

    ' One scroll page is the visible map.
    Private Sub SetScrollPages() Handles pbData.SizeChanged
        sb_H.LargeChange = Math.Max(1, pbData.Width)
        sb_V.LargeChange = Math.Max(1, pbData.Height)
    End Sub

    Private Sub mnuView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles mnuView_Runways.CheckedChanged, mnuView_Links_Wide.CheckedChanged, mnuView_Links_Narrow.CheckedChanged,
                mnuView_Links_Blank.CheckedChanged, mnuView_Links_Closed.CheckedChanged, mnuView_Aprons.CheckedChanged

        Dim mnuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        If mnuItem Is mnuView_Runways Then
            bView_Runways = mnuItem.Checked
        ElseIf mnuItem Is mnuView_Links_Wide Then
            bView_Links_Wide = mnuItem.Checked
        ElseIf mnuItem Is mnuView_Links_Narrow Then
            bView_Links_Narrow = mnuItem.Checked
        ElseIf mnuItem Is mnuView_Links_Blank Then
            bView_Links_Blank = mnuItem.Checked
        ElseIf mnuItem Is mnuView_Links_Closed Then
            bView_Links_Closed = mnuItem.Checked
        ElseIf mnuItem Is mnuView_Aprons Then
            bView_Aprons = mnuItem.Checked
        End If

        ' Outlines are pixel positions of what was last drawn; a surface now hidden keeps none,
        ' so it can be neither hovered nor clicked.
        For Each surface As Definitions.Surface In listSurfaces
            surface.Outline = {}
            For Each segment As Definitions.Segment In surface.Segments
                segment.Outline = {}
            Next
        Next

        CreateBaseImage()

    End Sub

    Private Sub mnuView_DarkBG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_DarkBG.Click
        bView_DarKBG = mnuView_DarkBG.Checked
        If bView_DarKBG Then colorBG = Color.Black Else colorBG = pbData.BackColor
        CreateBaseImage()
    End Sub

    Private Sub mnuView_PCL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_PCL.Click
        ' only the strips switched on for pilot-controlled lighting are shown
        bView_On4PCL = mnuView_PCL.Checked
        CreateBaseImage()
    End Sub

    ' Mono gives a text box in a menu no LostFocus: there the closing submenu applies the width
    Private Sub tbSetNarrow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbSetNarrow.LostFocus, mnuView_SetNarrow.DropDownClosed

        Dim nWidth As Double

        Try
            nWidth = Double.Parse(tbSetNarrow.Text)
        Catch ex As Exception
            ' The kept width goes back first: the message closes the menu, which comes here again
            tbSetNarrow.Text = nTwy_Width_Narrow.ToString
            MsgBox("Must be a number")
            Exit Sub
        End Try

        If nWidth = nTwy_Width_Narrow Then Exit Sub
        nTwy_Width_Narrow = nWidth

        ' The taxiways are built once from a freshly read airport, so they are rebuilt by reading
        ' it again (GetAirportOutlines calls MakeTaxiways).
        If listSurfaces.Count > 0 AndAlso sPath_Airport_Ref <> "" Then
            iSurface_Selected = -1
            iSurface_Captured = -1
            iSegment_Captured = -1
            GetAirportOutlines(sPath_Airport_Ref, sAirport_ICAO)
        End If
        CreateBaseImage()

    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' Zoom buttons; held down, the zoom repeats with tmrZoom. The sign of nTimedZoomCount
    ' gives the direction, its size the number of zoom steps.
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub btnZoom_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnZoomIn.MouseDown, btnZoomOut.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        If sender Is btnZoomIn Then nTimedZoomCount = 1 Else nTimedZoomCount = -1
        Zoom(nTimedZoomCount > 0, ZOOM_AMOUNT, False)
        DisplayArea()
        tmrZoom.Start()
    End Sub

    Private Sub btnZoom_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnZoomIn.MouseUp, btnZoomOut.MouseUp
        tmrZoom.Stop()
    End Sub

    Private Sub tmrZoom_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        Zoom(nTimedZoomCount > 0, ZOOM_AMOUNT, False)
        nTimedZoomCount += Math.Sign(nTimedZoomCount)
        DisplayArea()
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' Mouse on the map: hover captures, a left click selects, a left drag pans the map
    ' (with Shift held it draws a select box); the right button opens cmnu.
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub pbData_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbData.MouseDown

        If e.Button <> MouseButtons.Left OrElse nInc_Lat = 0 OrElse nInc_Lon = 0 Then Exit Sub

        bMouseDown = True
        nMouse_X = e.X
        nMouse_Y = e.Y
        nLat_MouseDown = nLat_Orig - e.Y / nInc_Lat
        nLon_MouseDown = nLon_Orig + e.X / nInc_Lon
        posnDrag_Ref = New LatLon(nLat_MouseDown, nLon_MouseDown)

        SelectAt(e.Location)

    End Sub

    Private Sub pbData_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbData.MouseMove

        If nInc_Lat = 0 OrElse nInc_Lon = 0 Then Exit Sub

        ptCursor = e.Location
        nMouse_Lat = nLat_Orig - e.Y / nInc_Lat
        nMouse_Lon = nLon_Orig + e.X / nInc_Lon

        ' a message box that took the mouse-up leaves bMouseDown set with no button held
        If bMouseDown And e.Button = MouseButtons.Left Then
            ' a move beyond the breakout distance turns the click into a drag
            If Not bDrag AndAlso Not bSelectBox AndAlso
               (Math.Abs(e.X - nMouse_X) > nMouseBreakout OrElse Math.Abs(e.Y - nMouse_Y) > nMouseBreakout) Then
                If (ModifierKeys And Keys.Shift) = Keys.Shift Then bSelectBox = True Else bDrag = True
            End If

            If bDrag Then
                ' move the centre so the point taken at mouse down lies under the mouse again
                NewDisplayCenter(nLat_Ctr + posnDrag_Ref.Lat - nMouse_Lat, nLon_Ctr + posnDrag_Ref.Lon - nMouse_Lon)
                nMouse_Lat = posnDrag_Ref.Lat
                nMouse_Lon = posnDrag_Ref.Lon
            ElseIf bSelectBox Then
                rectSelect = Rectangle.FromLTRB(Math.Min(nMouse_X, e.X), Math.Min(nMouse_Y, e.Y), Math.Max(nMouse_X, e.X), Math.Max(nMouse_Y, e.Y))
                DrawData()
            End If
        Else
            CaptureAt(e.Location)
        End If

        CursorPos()

    End Sub

    Private Sub pbData_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbData.MouseUp

        If Not bMouseDown Then Exit Sub

        If bSelectBox Then
            ' the lights inside the box become the selection
            For Each strip As Definitions.Strip In listStrips
                For Each placement As Definitions.Placement In strip.Placements
                    placement.Selected = rectSelect.Contains(placement.Point)
                Next
            Next
        End If

        bMouseDown = False
        bDrag = False
        bSelectBox = False
        CreateBaseImage()

    End Sub

    Private Sub sb_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles sb_H.Scroll, sb_V.Scroll

        Dim nValue As Integer

        If nInc_Lat = 0 OrElse nInc_Lon = 0 Then Exit Sub

        ' The value counts pixels from the top/left of the scroll range to the view's edge, as
        ' CalcScalingFactors sets it for the view now shown.
        If sender Is sb_V Then
            nValue = CInt((Math.Max(nLat_Max, nLat_Orig) - nLat_Orig) * nInc_Lat)
            If e.NewValue <> nValue Then NewDisplayCenter(nLat_Ctr - (e.NewValue - nValue) / nInc_Lat, nLon_Ctr)
        Else
            nValue = CInt((nLon_Orig - Math.Min(nLon_Min, nLon_Orig)) * nInc_Lon)
            If e.NewValue <> nValue Then NewDisplayCenter(nLat_Ctr, nLon_Ctr + (e.NewValue - nValue) / nInc_Lon)
        End If
        ' the range may have grown with the view
        e.NewValue = CType(sender, ScrollBar).Value

    End Sub

    ' Hover: marks the light, strip or surface segment under the mouse as captured.
    Private Sub CaptureAt(pt As Point)

        Dim iStrip As Integer, iPlacement As Integer, iSurface As Integer, iSegment As Integer

        FindAt(pt, iStrip, iPlacement, iSurface, iSegment)
        bMouseOverBG = iStrip < 0 AndAlso iSurface < 0

        If iStrip <> iStrip_Captured OrElse iPlacement <> iPlacement_Captured OrElse
           iSurface <> iSurface_Captured OrElse iSegment <> iSegment_Captured Then
            iStrip_Captured = iStrip
            iPlacement_Captured = iPlacement
            iSurface_Captured = iSurface
            iSegment_Captured = iSegment
            CreateBaseImage()
        End If

    End Sub

    ' Click: the light, strip or surface segment under the mouse becomes the only selection.
    Private Sub SelectAt(pt As Point)

        Dim iStrip As Integer, iPlacement As Integer, iSurface As Integer, iSegment As Integer

        FindAt(pt, iStrip, iPlacement, iSurface, iSegment)

        For Each strip As Definitions.Strip In listStrips
            For Each placement As Definitions.Placement In strip.Placements
                placement.Selected = False
            Next
        Next
        For Each surface As Definitions.Surface In listSurfaces
            For Each segment As Definitions.Segment In surface.Segments
                segment.Flags = segment.Flags And Not Definitions.SegmentFlag.Selected
            Next
        Next

        iStrip_Selected = iStrip
        iPlacement_Selected = iPlacement
        iSurface_Selected = iSurface
        If iPlacement >= 0 Then listStrips(iStrip).Placements(iPlacement).Selected = True
        If iSegment >= 0 Then
            listSurfaces(iSurface).Segments(iSegment).Flags = listSurfaces(iSurface).Segments(iSegment).Flags Or Definitions.SegmentFlag.Selected
        End If

        CreateBaseImage()

    End Sub

    ''' <summary>
    ''' Finds what lies under pt on the map: first a light within nSelectBdr pixels (strip and
    ''' placement), then a strip line within nSelectBdr (placement -1), then a drawn surface
    ''' segment. Whatever is not found is -1.
    ''' </summary>
    Private Sub FindAt(pt As Point, ByRef iStrip As Integer, ByRef iPlacement As Integer, ByRef iSurface As Integer, ByRef iSegment As Integer)

        Dim i As Integer, j As Integer, placements As List(Of Definitions.Placement)

        iStrip = -1
        iPlacement = -1
        iSurface = -1
        iSegment = -1

        ' lights, then strip lines; the last drawn lies on top
        For i = listStrips.Count - 1 To 0 Step -1
            If bView_On4PCL AndAlso (listStrips(i).Flags And Flags_Strip.cStrip_On4PCL) = 0 Then Continue For
            placements = listStrips(i).Placements
            For j = 0 To placements.Count - 1
                If Math.Abs(placements(j).Point.X - pt.X) <= nSelectBdr AndAlso Math.Abs(placements(j).Point.Y - pt.Y) <= nSelectBdr Then
                    iStrip = i
                    iPlacement = j
                    Exit Sub
                End If
            Next
        Next
        For i = listStrips.Count - 1 To 0 Step -1
            If bView_On4PCL AndAlso (listStrips(i).Flags And Flags_Strip.cStrip_On4PCL) = 0 Then Continue For
            placements = listStrips(i).Placements
            For j = 0 To placements.Count - 2
                If DistToLine(pt, placements(j).Point, placements(j + 1).Point) <= nSelectBdr Then
                    iStrip = i
                    Exit Sub
                End If
            Next
        Next

        For i = listSurfaces.Count - 1 To 0 Step -1
            For j = 0 To listSurfaces(i).Segments.Count - 1
                If listSurfaces(i).Segments(j).Outline.Length > 0 AndAlso PtInPoly(pt, listSurfaces(i).Segments(j).Outline) Then
                    iSurface = i
                    iSegment = j
                    Exit Sub
                End If
            Next
        Next

    End Sub

    ' Pixel distance from pt to the line p1-p2
    Private Function DistToLine(pt As Point, p1 As Point, p2 As Point) As Double

        Dim dx As Double = p2.X - p1.X, dy As Double = p2.Y - p1.Y
        Dim t As Double = 0

        If dx <> 0 OrElse dy <> 0 Then t = Math.Max(0, Math.Min(1, ((pt.X - p1.X) * dx + (pt.Y - p1.Y) * dy) / (dx * dx + dy * dy)))
        Return Math.Sqrt((p1.X + t * dx - pt.X) ^ 2 + (p1.Y + t * dy - pt.Y) ^ 2)

    End Function

End Class
End Namespace
