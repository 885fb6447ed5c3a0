' Converts between latitude/longitude and picture-box pixels, and paints an airport map as two
' layered bitmaps: a base image (background fill, surfaces, runway markings, parking spots and
' light strips) set as the picture box background, and an overlay (aircraft symbol and selection
' box) set as its foreground image. Init_DataView fits the view to the data extents, then
' CalcScalingFactors derives origin and scale, sets the scrollbars, refreshes cached light pixel
' points and rebuilds the base image, which ends by calling DrawData for the overlay. Zoom
' rescales the pixels-per-degree increments, optionally keeping the point under the mouse fixed,
' and reruns that chain. The module fields are the shared viewport state, and an OverflowException
' while drawing or zooming goes to LimitZoom.
Imports SYRARIX.Geography
Imports SYRARIX.Definitions
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace SYRARIX
Module DisplayData
    Private Const SB_HEIGHT As Integer = 16
    Private Const SB_WIDTH As Integer = 16
    Private Const SB_PAD As Integer = 72

    Const SEL_PROFILE As Integer = 5
    Const DPY_POST As Integer = 5
    ''' <summary>
    ''' Light symbol sizing in ShowLights: a symbol is never smaller than SYMBOL_SIZE_BASE, and the
    ''' effective zoom is capped at SYMBOL_SIZE_MAX before the user light-size increment is added.
    ''' LINE_WIDTH_MAX caps the parking outline width.
    ''' </summary>
    Const SYMBOL_SIZE_BASE As Integer = 3
    Const SYMBOL_SIZE_MAX As Integer = 24
    Const LINE_WIDTH_MAX As Integer = 3

    ''' <summary>
    ''' bmpImage is rebuilt by every DrawData call. bmpBaseImage is rebuilt by CreateBaseImage and
    ''' assigned back as the background at the end of DrawData.
    ''' </summary>
    Private bmpImage As Bitmap
    Private bmpBaseImage As Bitmap

    ''' <summary>
    ''' Geographic position under the mouse. Zoom uses it as the fixed anchor point when the zoom
    ''' comes from the wheel.
    ''' </summary>
    Friend nMouse_Lat As Double
    Friend nMouse_Lon As Double
    ''' <summary>
    ''' Set by ShowLights to half the light symbol size in pixels.
    ''' </summary>
    Friend nSize_Light_Dpy As Integer
    Friend bMouseOverBG As Boolean = False

    ' Scaling factors -- independent of screen size
    Friend nLat_Min As Double = -0.001
    ''' <summary>
    ''' With nLat_Min and the longitude pair, these are the data extents in degrees. They start as a
    ''' 0.002-degree box around 0,0, so the spans used as divisors are never zero before data
    ''' arrives.
    ''' </summary>
    Friend nLat_Max As Double = 0.001
    Friend nLon_Min As Double = -0.001
    Friend nLon_Max As Double = 0.001
    ''' <summary>
    ''' Cosine of the center latitude. A degree of longitude covers this fraction of the ground
    ''' distance of a degree of latitude.
    ''' </summary>
    Friend nLat_Cos As Double
    Friend nLat_Ctr As Double
    Friend nLon_Ctr As Double
    ''' <summary>
    ''' Geographic position of the picture box's top-left pixel. Every conversion uses x = (lon -
    ''' nLon_Orig) * nInc_Lon and y = (nLat_Orig - lat) * nInc_Lat, so y grows southward.
    ''' </summary>
    Friend nLat_Orig As Double
    Friend nLon_Orig As Double
    ''' <summary>
    ''' Geographic position of the bottom-right corner, used by the lat/lon overload of IsOnScreen.
    ''' </summary>
    Friend nLat_Bottom As Double
    Friend nLon_Right As Double
    ''' <summary>
    ''' Pixels per degree of latitude and of longitude. These are the scale for every conversion and
    ''' are multiplied by Zoom.
    ''' </summary>
    Friend nInc_Lat As Double
    Friend nInc_Lon As Double
    ''' <summary>
    ''' Pixels per unit of ground distance, derived in CalcScalingFactors. A value of 0 means no
    ''' scale has been computed yet, and DrawData draws nothing in that case.
    ''' </summary>
    Friend nInc_X As Double = 0
    Friend nInc_Y As Double = 0
    ''' <summary>
    ''' Working extents. GetDisplayBounds fills them, Init_DataView copies them back into nLat_Max
    ''' etc. after its aspect expansion, and a wheel Zoom shifts them along with the view.
    ''' </summary>
    Private nLat_Hi As Double
    Private nLat_Lo As Double
    Private nLon_Hi As Double
    Private nLon_Lo As Double

    ''' <summary>
    ''' Cumulative zoom relative to the fit made by Init_DataView, which resets it to 1. nZoom_Old
    ''' keeps the value from before the last Zoom so LimitZoom can restore it.
    ''' </summary>
    Friend nZoom As Double = 1
    Private nZoom_Old As Double = 1
    ''' <summary>
    ''' Set by LimitZoom while its message box is open. While it is set, DrawData exits at once and
    ''' Zoom ignores any call whose nChange is zero or positive.
    ''' </summary>
    Private bMaximumZoom As Boolean = False

    Friend colorAC As Color = Color.Blue
    Friend colorSelected As Color = Color.Red
    Friend colorHover As Color = Color.Orange
    Friend colorLightsFail As Color = Color.Yellow
    Friend colorSurface As Color = Color.Gray
    Friend colorSurface_Dark As Color = Color.FromArgb(-9408400)
    Friend colorSelectedAP As Color = Color.Red
    Friend colorSelectBox As Color = Color.Black
    Friend colorLight As Color = Color.White
    Friend colorLine As Color = Color.DarkGray
    Friend colorApron As Color = Color.Silver
    Friend colorApron_Dark As Color = Color.FromArgb(-12566464)

    ''' <summary>
    ''' Dash styles for surface outlines, parking outlines and the selection rectangle.
    ''' </summary>
    Private Const LINE_SOLID As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
    Private Const LINE_DASHED As Drawing2D.DashStyle = Drawing2D.DashStyle.Dash
    Private Const LINE_SELECTBOX As Drawing2D.DashStyle = Drawing2D.DashStyle.Dot

    ' Variables used to calculate symbol drawing points
    Private offsetRect As Integer, offset707 As Integer, rectDraw As Rectangle, rectFlashing As Rectangle
    ''' <summary>
    ''' Graphics on the base bitmap, created and disposed by ShowLights. DrawFlashing,
    ''' DrawApproachTower and DrawPAPI_VASI draw through it, together with offsetRect, offset707,
    ''' rectDraw and rectFlashing, so they are only valid while ShowLights is looping.
    ''' </summary>
    Private g As Graphics
    ''' <summary>
    ''' Set in ShowLights to pixels per unit of ground distance, so that light spacings can be
    ''' turned into pixel offsets.
    ''' </summary>
    Private kInc As Double

    ' Variables for drawing
    Private penDraw As New Pen(Color.Black)
    ''' <summary>
    ''' Shared pen and brush. Each light case sets their colour before calling a helper, and a
    ''' helper uses whatever was set last.
    ''' </summary>
    Private brushDraw As New SolidBrush(Color.LightGray)

    Friend iSelected_Surface_Prev As Integer = -1

    ''' <summary>
    ''' Omni flag of the placement being drawn. ShowLights sets it and DrawFlashing reads it.
    ''' </summary>
    Private bOmni As Boolean


    ''' <summary>
    ''' Moves the view center without changing the scale. CalcScalingFactors rebuilds the origin,
    ''' scrollbars, light points and images around the new center.
    ''' </summary>
    Friend Sub NewDisplayCenter(nLat As Double, nLon As Double)

        nLat_Ctr = nLat
        nLon_Ctr = nLon
        CalcScalingFactors(True)

    End Sub

    ''' <summary>
    ''' Fits the view to the extents so that a nautical mile covers the same number of pixels both
    ''' ways. The extents are padded, then the shorter axis is widened. Example: lon span 0.010 plus
    ''' 0.002 gives 0.012, lat span 0.003 plus 0.002 gives 0.005, cos 0.8, height 400, width 800.
    ''' The first target is 0.012*0.8*400/800 = 0.0048, below 0.005, so latitude stays. The second
    ''' is 0.005/0.8*800/400 = 0.0125, so longitude widens by 0.00025 on each side.
    ''' </summary>
    Friend Sub Init_DataView(bRecalc As Boolean, bAP As Boolean)

        Dim nTgt As Double, nEx_Lat As Double, nEx_Lon As Double, nHeight As Integer
        Dim nTgt_Height As Double, nTgt_Width As Double

        bMaximumZoom = False
        ' The Y position of the cursor label is used as the usable drawing height, not the picture
        ' box height.
        nHeight = MainPanel.lblCursor.Location.Y

        ' Without a recalculation the current extents are copied into the Hi/Lo fields, so the
        ' restore near the end leaves them unchanged.
        If bRecalc Then
            GetDisplayBounds(bAP)
        Else
            ' if maximum zoom already exceeded and can't re-center...
            nLat_Hi = nLat_Max
            nLat_Lo = nLat_Min
            nLon_Hi = nLon_Max
            nLon_Lo = nLon_Min
        End If

        ' for centering...
        nLat_Ctr = (nLat_Max + nLat_Min) / 2
        nLon_Ctr = (nLon_Max + nLon_Min) / 2
        ' The factor is pi/180, which turns degrees into radians for Math.Cos.
        nLat_Cos = Math.Cos(nLat_Ctr * 0.017453292519943295)

        ' calc vertical extents in degrees
        nTgt_Height = nLat_Max - nLat_Min + 0.002   ' .002 = 'pad' with 1000' margin
        ' calc horizontal extents in degrees
        nTgt_Width = nLon_Max - nLon_Min + 0.002

        ' need to adjust so 1nm in lon is same pixels as 1nm in lat
        nTgt = Math.Max(0.001, (nTgt_Width * nLat_Cos * nHeight) / MainPanel.pbData.Size.Width)
        ' Height in degrees needed to match the padded width at the panel's aspect ratio. The
        ' 0.001 floor keeps the view from collapsing when the width span is tiny.
        If nTgt_Height < nTgt Then
            ' expand LAT extents
            nEx_Lat = (nTgt - nTgt_Height) / 2
            nLat_Max += nEx_Lat
            nLat_Min -= nEx_Lat
            nTgt_Height = nTgt_Height + (nEx_Lat * 2)
        End If

        ' Width in degrees needed to match the (possibly widened) height. Longitude is widened
        ' only if it falls short.
        nTgt = (nTgt_Height / nLat_Cos * MainPanel.pbData.Size.Width) / nHeight
        If nTgt_Width < nTgt Then
            ' expand LON extents
            nEx_Lon = (nTgt - nTgt_Width) / 2
            nLon_Max += nEx_Lon
            nLon_Min -= nEx_Lon
            nTgt_Width = nEx_Lon * 2
        End If

        ' Increments are pixels per degree over the widened extents, so the whole padded area just
        ' fits at zoom 1.
        nZoom = 1D
        nInc_Lat = nHeight / (nLat_Max - nLat_Min)
        nInc_Lon = MainPanel.pbData.Width / (nLon_Max - nLon_Min)

        ' Origin and corners depend on nLat_Ctr/nLon_Ctr and the new increments. This call also
        ' rebuilds the points and images.
        CalcScalingFactors(True)

        ' preserve extents for maximum zoom situations
        nLat_Max = nLat_Hi
        ' The aspect widening is discarded, so nLat_Max etc. again hold the data bounds plus
        ' margin. CalcScalingFactors uses these for scrollbar ranges on later calls.
        nLat_Min = nLat_Lo
        nLon_Max = nLon_Hi
        nLon_Min = nLon_Lo

        MainPanel.DisplayArea()
        MainPanel.CursorPos()

    End Sub

    ''' <summary>
    ''' Surface extents come first. Strip extents are merged in unless bAPOnly is set, or used alone
    ''' when there are no surfaces. With no data but a live connection, the box collapses to the
    ''' aircraft position. With no data and no connection, the Hi/Lo values from before are kept. A
    ''' 0.001-degree margin is then added on every side, so a single aircraft point gives a
    ''' 0.002-degree square.
    ''' </summary>
    Friend Sub GetDisplayBounds(bAPOnly As Boolean)

        ' establish the display bounds
        ' returns extents (+/- 1000ft margin) needed to display all Airport Surfaces and Light Strips (AP Surfaces optionally)
        ' nLat_Hi, nLat_Lo, nLon_Hi, nLon_Lo are returned as the display bounds
        Dim nLat_Excess As Double, nLon_Excess As Double

        If listSurfaces.Count > 0 Then
            nLat_Hi = nLat_Max_AP
            nLat_Lo = nLat_Min_AP
            nLon_Hi = nLon_Max_AP
            nLon_Lo = nLon_Min_AP
        End If

        If Not bAPOnly And listStrips.Count > 0 Then
            If listSurfaces.Count > 0 Then
                nLat_Hi = Math.Max(nLat_Hi, nLat_Max_Data)
                nLat_Lo = Math.Min(nLat_Lo, nLat_Min_Data)
                nLon_Hi = Math.Max(nLon_Hi, nLon_Max_Data)
                nLon_Lo = Math.Min(nLon_Lo, nLon_Min_Data)
            Else
                nLat_Hi = nLat_Max_Data
                nLat_Lo = nLat_Min_Data
                nLon_Hi = nLon_Max_Data
                nLon_Lo = nLon_Min_Data
            End If
        End If
        If listSurfaces.Count = 0 And listStrips.Count = 0 And bConnected Then
            nLat_Hi = nSim_Lat
            nLat_Lo = nSim_Lat
            nLon_Hi = nSim_Lon
            nLon_Lo = nSim_Lon
        End If

        nLat_Excess = 0.001
        nLon_Excess = 0.001
        nLat_Hi += nLat_Excess
        nLat_Lo -= nLat_Excess
        nLon_Hi += nLon_Excess
        nLon_Lo -= nLon_Excess

        ' Keeps both sets of extent fields equal on return.
        nLat_Max = nLat_Hi
        nLat_Min = nLat_Lo
        nLon_Max = nLon_Hi
        nLon_Min = nLon_Lo

    End Sub

    ''' <summary>
    ''' Sets the corners from the center and increments. It then updates scrollbars, recomputes
    ''' every light's pixel point and rebuilds the base image and overlay. Any change of scale or
    ''' center has to end here for the drawing to match.
    ''' </summary>
    Friend Sub CalcScalingFactors(bCalcScroll As Boolean)
        ' Sets scaling factors and origin for uniform conversion between LatLon and pixel positions
        ' Scaling must be uniform to avoid distortion and symbol jitters
        ' Sets scrollbar positions and sizes

        Dim nTgt_Max_Lat As Double, nTgt_Min_Lon As Double, nLat_Hgt As Integer, nLon_Wid As Integer

        nLat_Cos = Math.Cos(nLat_Ctr * 0.017453292519943295)
        ' Pixels per degree divided by ground units per degree gives pixels per ground unit. The
        ' latitude factor equals 60 times the longitude factor, and longitude also carries the
        ' cosine.
        nInc_X = nInc_Lon / (nLat_Cos * 60 * 1852.175925925926)
        nInc_Y = nInc_Lat / 111130.55555555556

        Dim nHeight As Double = MainPanel.pbData.Height
        Dim nWidth As Double = MainPanel.pbData.Width

        ' convert to half-screen width in lat degrees
        Dim nLat_Adj As Double = (nHeight / nInc_Lat) / 2
        ' Half the box size in degrees. Example: height 400 px at 40000 px/degree gives 0.005
        ' degrees above and below the center.
        Dim nLon_Adj As Double = (nWidth / nInc_Lon) / 2

        nLon_Orig = nLon_Ctr - nLon_Adj
        ' Latitude is added for the top edge because pixel y grows downward.
        nLat_Orig = nLat_Ctr + nLat_Adj
        nLon_Right = nLon_Ctr + nLon_Adj
        nLat_Bottom = nLat_Ctr - nLat_Adj

        ' Set scrollbars
        Dim bData As Boolean = listSurfaces.Count > 0 Or listStrips.Count > 0
        ' The scrollbar range is the union of the data extents and the current view, in pixels. A
        ' bar is shown only when that union is larger than the box.
        If bData And bCalcScroll Then
            nTgt_Max_Lat = Math.Max(nLat_Max, nLat_Ctr + nLat_Adj)

            nLat_Hgt = CInt((nTgt_Max_Lat - Math.Min(nLat_Min, nLat_Ctr - nLat_Adj)) * nInc_Lat)

            MainPanel.sb_V.Visible = nLat_Hgt > MainPanel.pbData.Height And bData
            MainPanel.sb_V.Maximum = nLat_Hgt
            ' Scroll value is the pixel distance from the top (or left) of the union to the view's
            ' top (or left) edge.
            MainPanel.sb_V.Value = (nTgt_Max_Lat - nLat_Orig) * nInc_Lat
            nTgt_Min_Lon = Math.Min(nLon_Min, nLon_Ctr - nLon_Adj)
            nLon_Wid = CInt((Math.Max(nLon_Max, nLon_Ctr + nLon_Adj) - nTgt_Min_Lon) * nInc_Lon)
            MainPanel.sb_H.Visible = nLon_Wid > MainPanel.pbData.Width And bData
            MainPanel.sb_H.Maximum = nLon_Wid
            MainPanel.sb_H.Value = (nLon_Orig - nTgt_Min_Lon) * nInc_Lon
        End If

        ' Must run before CreateBaseImage, because ShowLights draws from the cached
        ' Placement.Point values that depend on the new origin and scale.
        MakePoints(listStrips)

        CreateBaseImage()

    End Sub

    ''' <summary>
    ''' Builds the overlay bitmap with the aircraft symbol and selection box, then swaps it into the
    ''' picture box.
    ''' </summary>
    Friend Sub DrawData()

        Dim outline As Pen = Nothing, penColor As Color

        ' Nothing is drawn while minimized, before a scale exists, or while the maximum-zoom
        ' message is pending.
        If MainPanel.Minimized() Or nInc_X = 0 Or nInc_Y = 0 Or bMaximumZoom Then Exit Sub

        ' The overlay only makes sense over a base image. CreateBaseImage leaves the background
        ' empty while minimized.
        If IsNothing(MainPanel.pbData.BackgroundImage) Then Exit Sub

        ' A new bitmap starts transparent, so the background image shows through everywhere except
        ' the symbols.
        bmpImage = New Bitmap(MainPanel.pbData.Width, MainPanel.pbData.Height)

        outline = New Pen(penColor)

        Using gfx As Graphics = Graphics.FromImage(bmpImage)

            Try

                If bConnected Then

                    If IsOnScreen(nSim_X, nSim_Y) Then
                        ' draw the aircraft symbol
                        If Not IsNothing(outline) Then outline.Dispose()
                        ' Translate then rotate, so the symbol is drawn around the local origin
                        ' with up along the heading. RotateTransform takes degrees clockwise.
                        gfx.TranslateTransform(nSim_X, nSim_Y)
                        gfx.RotateTransform(nSim_Hdg)

                        outline = New Pen(colorAC)
                        ' Selected colour takes priority over the captured (hover) colour.
                        If bAC_Selected Then
                            outline.Color = colorSelected
                        ElseIf bAC_Captured Then
                            outline.Color = colorHover
                        End If
                        outline.Width = 2

                        ' The arrow cap sits on the start point (0,-20), which is the nose after
                        ' rotation. The fuselage spans 35 px and the wings 30 px.
                        outline.StartCap = LineCap.ArrowAnchor
                        gfx.DrawLine(outline, 0, -20, 0, 15)
                        outline.StartCap = LineCap.NoAnchor
                        gfx.DrawLine(outline, -15, 0, 15, 0)
                        ' The transform is reset so that the selection box below is drawn in plain
                        ' screen pixels.
                        gfx.ResetTransform()

                        ' A 40 by 40 pixel square centered on the aircraft, kept in rectAC.
                        rectAC = New Rectangle(nSim_X - 20, nSim_Y - 20, 40, 40)

                    End If
                End If


                ' Select box draw if any
                If bSelectBox Then
                    ' The same pen is reused here, recoloured and dotted.
                    outline.Color = colorSelectBox
                    outline.DashStyle = LINE_SELECTBOX
                    gfx.DrawRectangle(outline, rectSelect)
                End If

                outline.Dispose()

            Catch ex As OverflowException
                ' Coordinates too large for the drawing calls end up here, and LimitZoom backs the
                ' zoom out.
                LimitZoom()
            End Try

        End Using

        ' Replace image with the new overlay image
        If Not IsNothing(MainPanel.pbData.Image) Then MainPanel.pbData.Image.Dispose()
        ' The old overlay is disposed before it is replaced.
        MainPanel.pbData.Image = bmpImage

        ' Replace background image with new Data base image
        MainPanel.pbData.BackgroundImage = bmpBaseImage

    End Sub

    ''' <summary>
    ''' Strict comparisons, so points exactly on an edge count as off screen.
    ''' </summary>
    Private Function IsOnScreen(nLat As Double, nLon As Double) As Boolean
        IsOnScreen = nLat < nLat_Orig AndAlso nLat > nLat_Bottom AndAlso nLon > nLon_Orig AndAlso nLon < nLon_Right
    End Function
    ''' <summary>
    ''' Pixel-space version. Row and column 0 and the far edges are excluded.
    ''' </summary>
    Private Function IsOnScreen(x As Integer, y As Integer) As Boolean
        IsOnScreen = x > 0 AndAlso x < MainPanel.pbData.Width AndAlso y > 0 AndAlso y < MainPanel.pbData.Height
    End Function
    ''' <summary>
    ''' Disposes the previous background, paints a fresh bitmap with colorBG, and then adds surfaces
    ''' and lights if there are any surfaces. It then calls DrawData, which assigns this bitmap as
    ''' the background again.
    ''' </summary>
    Friend Sub CreateBaseImage()

        Dim brushBG As New SolidBrush(colorBG)

        ' this paints the picturebox background
        If Not IsNothing(MainPanel.pbData.BackgroundImage) Then
            MainPanel.pbData.BackgroundImage.Dispose()
            MainPanel.pbData.BackgroundImage = Nothing
        End If

        Using _g As Graphics = MainPanel.pbData.CreateGraphics()

            ' While minimized no bitmap is made, and the empty background makes DrawData exit at
            ' its guard.
            If Not MainPanel.Minimized() Then

                bmpBaseImage = New Bitmap(MainPanel.pbData.Width, MainPanel.pbData.Height)
                Dim gfx As Graphics = Graphics.FromImage(bmpBaseImage)

                gfx.FillRectangle(brushBG, MainPanel.pbData.DisplayRectangle)
                gfx.Dispose()

                ' Lights are drawn only when surfaces exist, even if strips are loaded.
                If listSurfaces.Count > 0 Then
                    MakeAirportImage(bmpBaseImage, nLat_Orig, nLon_Orig, nInc_Lat, nInc_Lon)
                    ShowAirport(bmpBaseImage)
                    ShowLights(bmpBaseImage)
                End If

                ' Replace background image with new Data base image
                MainPanel.pbData.BackgroundImage = bmpBaseImage

            End If

        End Using
        brushBG.Dispose()

        ' The overlay has to be rebuilt whenever the base changes, so the pair always matches.
        DrawData()

    End Sub

    ''' <summary>
    ''' For each surface segment with a non-empty outline, the fill is chosen in this order: the
    ''' segment's selected flag, then the captured surface (and segment), then failed lights when
    ''' that view is on. Runway markings are then added. Parking spots are drawn last when taxi
    ''' paths are shown.
    ''' </summary>
    Private Sub ShowAirport(ByRef bmpAPImage As Bitmap)
        ' draw the APT layout 

        Dim i As Integer, j As Integer, cx As Integer, cy As Integer, nSize_X As Integer, nSize_Y As Integer
        Dim ActualRunway As Runway
        Dim pos3 As LatLon = New LatLon
        Dim outline As Pen
        Dim fillColor As New SolidBrush(Color.Black)
        Dim fillColor2 As New SolidBrush(Color.Black)
        Dim Selected As Boolean
        Dim surfSegment As Segment
        Dim ptsLine() As Point
        Dim bDrawSurfaces As Boolean, dottedline As Pen

        Try

            Using gfx As Graphics = Graphics.FromImage(bmpAPImage)

                ' full airport...
                outline = New Pen(Color.Black)
                ' taxiway centerlines and edges
                outline.DashStyle = LINE_SOLID
                outline.Width = 3
                ' Draw "rope"
                For i = 0 To listSurfaces.Count - 1
                    For j = 0 To listSurfaces(i).Segments.Count - 1
                        Selected = False
                        surfSegment = listSurfaces(i).Segments(j)

                        ' draw surface polygon if nonblank
                        bDrawSurfaces = surfSegment.Outline.Count() > 0

                        If bDrawSurfaces Then
                            ' A non-zero result of the flag test counts as True.
                            If surfSegment.Flags And Flags_Segment.cSegment_Selected Then
                                fillColor.Color = colorSelectedAP
                                gfx.FillPolygon(fillColor, surfSegment.Outline)
                                Selected = True

                            ElseIf i = iSurface_Captured Then
                                fillColor.Color = colorHover
                                If j = iSegment_Captured Then
                                    If listSurfaces(iSurface_Captured).Type = Surface_Type.cRwy OrElse listSurfaces(iSurface_Captured).Type = Surface_Type.cHeli Then
                                        gfx.FillPolygon(fillColor, surfSegment.Outline)
                                        Selected = True
                                    Else
                                        ' finish White If twy selected
                                        gfx.FillPolygon(fillColor, surfSegment.Outline)

                                        If listSurfaces(iSurface_Captured).Type <> Surface_Type.cPvmt And listSurfaces(iSurface_Captured).Type <> Surface_Type.cShld Then
                                            With listTwyLinks(surfSegment.Index)
                                                ptsLine = New Point(2) {}
                                                ' Centerline from corner 0, through a point half the
                                                ' link width from the start point along the heading,
                                                ' to corner 2. Each point is converted with the
                                                ' usual origin/increment formula.
                                                ptsLine(0) = New Point((.Corners(0).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - .Corners(0).Lat) * nInc_Lat)

                                                Geography.PositionFromDistAndHeading(listTwyPts(.ID_Start).Posn, .Width / 2, .Heading, pos3)

                                                ptsLine(1) = New Point((pos3.Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - pos3.Lat) * nInc_Lat)

                                                ptsLine(2) = New Point((.Corners(2).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - .Corners(2).Lat) * nInc_Lat)
                                                ' This width stays on the shared outline pen, so
                                                ' later chevron and threshold lines in this method
                                                ' are drawn 2 px wide.
                                                outline.Width = 2
                                                gfx.DrawLines(outline, ptsLine)
                                            End With
                                        End If
                                        Selected = True
                                    End If
                                ElseIf iSegment_Captured < 0 And listSurfaces(i).Outline.Count() > 0 Then
                                    gfx.FillPolygon(fillColor, listSurfaces(i).Outline)
                                    Selected = True
                                End If

                            ElseIf bView_FailedTwys AndAlso CBool(surfSegment.Flags And Flags_Segment.cSegment_LightsFailed) Then
                                fillColor.Color = colorLightsFail
                                gfx.FillPolygon(fillColor, surfSegment.Outline)
                                Selected = True
                            End If


                            ' A new dotted pen is made for each drawable segment and disposed at
                            ' the end of that segment.
                            dottedline = New Pen(Color.Black)
                            dottedline.DashStyle = DashStyle.Dot
                            dottedline.Width = 3
                            ' The segment's Index selects its runway in listRunways.
                            If listSurfaces(i).Type = Surface_Type.cRwy AndAlso bView_Runways Then
                                ' Runway chevron triangle
                                ActualRunway = listRunways(surfSegment.Index)

                                ' The chevron is drawn only when this segment was highlighted
                                ' above.
                                If Selected Then
                                    ptsLine = New Point(2) {}
                                    ptsLine(0) = New Point((ActualRunway.Posn_Chevron(0).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Chevron(0).Lat) * nInc_Lat)
                                    ptsLine(1) = New Point((ActualRunway.Posn_Chevron(1).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Chevron(1).Lat) * nInc_Lat)
                                    ptsLine(2) = New Point((ActualRunway.Posn_Chevron(2).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Chevron(2).Lat) * nInc_Lat)
                                    gfx.DrawLines(outline, ptsLine)
                                End If

                                ' Threshold lines
                                ptsLine = New Point(1) {}
                                ' Solid lines across both thresholds, reusing one two-point array.
                                ptsLine(0) = New Point((ActualRunway.Posn_Threshold_Pri(0).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Threshold_Pri(0).Lat) * nInc_Lat)
                                ptsLine(1) = New Point((ActualRunway.Posn_Threshold_Pri(1).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Threshold_Pri(1).Lat) * nInc_Lat)
                                gfx.DrawLines(outline, ptsLine)
                                ptsLine(0) = New Point((ActualRunway.Posn_Threshold_Sec(0).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Threshold_Sec(0).Lat) * nInc_Lat)
                                ptsLine(1) = New Point((ActualRunway.Posn_Threshold_Sec(1).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Threshold_Sec(1).Lat) * nInc_Lat)
                                gfx.DrawLines(outline, ptsLine)

                                ' Displaced thresholds
                                If ActualRunway.Displaced_Length_Pri > 0 Then
                                    ptsLine(0) = New Point((ActualRunway.Posn_Displaced_Pri(0).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Displaced_Pri(0).Lat) * nInc_Lat)
                                    ptsLine(1) = New Point((ActualRunway.Posn_Displaced_Pri(1).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Displaced_Pri(1).Lat) * nInc_Lat)
                                    gfx.DrawLines(dottedline, ptsLine)
                                End If
                                If ActualRunway.Displaced_Length_Sec > 0 Then
                                    ptsLine(0) = New Point((ActualRunway.Posn_Displaced_Sec(0).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Displaced_Sec(0).Lat) * nInc_Lat)
                                    ptsLine(1) = New Point((ActualRunway.Posn_Displaced_Sec(1).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ActualRunway.Posn_Displaced_Sec(1).Lat) * nInc_Lat)
                                    gfx.DrawLines(dottedline, ptsLine)
                                End If
                            End If
                            dottedline.Dispose()
                        End If
                        ' NEXT j (SEGMENTS)
                    Next
                    ' NEXT (SURFACES)

                Next

                If bView_TaxiPaths Then
                    'Parking centerlines and edges
                    outline.Dispose()
                    outline = New Pen(colorLine)
                    outline.DashStyle = LINE_SOLID
                    ' Line width is nZoom/3, rounded and clamped to 1..LINE_WIDTH_MAX. Example:
                    ' nZoom 4 gives 1 and nZoom 9 gives 3.
                    outline.Width = Math.Min(Math.Max(1, CInt(nZoom / 3)), LINE_WIDTH_MAX)
                    fillColor.Color = colorLine
                    For i = 0 To listParking.Count - 1
                        cx = (listParking(i).Posn.Lon - nLon_Orig) * nInc_Lon
                        cy = (nLat_Orig - listParking(i).Posn.Lat) * nInc_Lat
                        ' Radius is turned into degrees by the reciprocal of the per-degree factor
                        ' used in CalcScalingFactors. Longitude divides by cosARP_Lat, so the
                        ' circle keeps its true ground shape. Example: cos 0.8 makes nSize_X 1.25
                        ' times nSize_Y when both increments are equal.
                        nSize_Y = CInt(listParking(i).Radius * 8.998425275576774E-06 * nInc_Lat)
                        nSize_X = CInt(listParking(i).Radius * 8.998425275576774E-06 / cosARP_Lat * nInc_Lon)
                        gfx.DrawEllipse(outline, cx - nSize_X, cy - nSize_Y, nSize_X + nSize_X, nSize_Y + nSize_Y)

                        ' The center dot uses the latitude scale on both axes.
                        nSize_X = CInt(nPathWidth * 8.998425275576774E-06 * nInc_Lat)
                        gfx.FillEllipse(fillColor, cx - nSize_X, cy - nSize_X, nSize_X + nSize_X, nSize_X + nSize_X)

                    Next
                End If
                outline.Dispose()
                fillColor.Dispose()
                fillColor2.Dispose()

            End Using

        Catch ex As OverflowException
            ' Same rollback as in DrawData when a drawing call overflows.
            LimitZoom()
        End Try

    End Sub

    ''' <summary>
    ''' Draws every strip as a polyline with a symbol per light. Sizes come from the scale. Example:
    ''' nInc_Lat 40000 gives 3*CInt(2) = 6, clamped to 4..24, and with a light-size increment of 0
    ''' nEffZoom is 6. Then nSize is max(3, 18\4) = 4, nSize2 is 1, offsetRect is 3, nSize3 is 2,
    ''' offset707 is 2 and nMin is 8.
    ''' </summary>
    Private Sub ShowLights(ByRef bmpImage As Bitmap)

        ' Paint the light strips to 'bmpImage'

        Dim markerpen As Pen, greenpen As Pen
        Dim redPen As Pen, yellowpen As Pen
        Dim colorPL As Color, colorSL As Color = Nothing
        Dim i As Integer, j As Integer, pt As Point, nMin As Integer
        Dim lightStrip As Strip, lightPlacement As Placement
        Dim nSize As Integer, nEffZoom As Integer, nSize2 As Integer, nSize3 As Integer

        kInc = (nInc_X + nInc_Y) / 2

        nEffZoom = Math.Min(Math.Max(4, 3 * CInt(nInc_Lat / 20000)), SYMBOL_SIZE_MAX) + nInc_LightSize
        nSize = Math.Max(SYMBOL_SIZE_BASE, nEffZoom * SYMBOL_SIZE_BASE \ 4)
        nSize2 = nEffZoom \ 6
        offsetRect = nEffZoom \ 2
        nSize3 = nSize \ 2
        nSize_Light_Dpy = nSize3
        offset707 = CInt(offsetRect * 0.707)
        nMin = nEffZoom + 2

        ' Rectangle that bounds the light 'base'

        rectDraw = New Rectangle(-nSize3, -nSize3, nSize, nSize)

        ' Rectangles that bound the RWY edge lighting "moving-edge"
        Dim nFlash As Integer = Math.Max(2, CInt(nSize * 0.75))
        ' The flashing-symbol rectangle is three quarters of the light size, at least 2 px,
        ' centered on the origin.
        rectFlashing = New Rectangle(-nFlash \ 2, -nFlash \ 2, nFlash, nFlash)

        ' preset pen colors/thickness ( because color & width are single-shot transcient)
        yellowpen = New Pen(colorLine, 1)
        ' Unselected strips use colorLine at 1 px. A selected strip uses colorSelected at 2 px and
        ' a captured strip uses colorHover at 2 px.
        redpen = New Pen(colorSelected, 2)
        greenpen = New Pen(colorHover, 2)
        ' Shared with the helper Subs and disposed at the end, so they can only be called from
        ' inside this loop.
        g = Graphics.FromImage(bmpImage)
        ' Pixels per ground unit, which turns placement spacings into pixel distances in the
        ' approach and PAPI helpers.
        kInc = nInc_Lat / 111130.55555555556

        For i = 0 To listStrips.Count - 1
            lightStrip = listStrips(i)

            ' With the On4PCL view on, strips without that flag are skipped entirely.
            If bView_On4PCL Then
                If (lightStrip.Flags And Flags_Strip.cStrip_On4PCL) = 0 Then
                    Continue For
                End If
            End If

            ' OK, we have a valid light strip; now draw each light in the strip
            If i = iStrip_Selected AndAlso iPlacement_Selected < 0 Then
                markerpen = redPen
            ElseIf i = iStrip_Captured AndAlso iPlacement_Captured < 0 Then
                markerpen = greenpen
            Else
                markerpen = yellowpen
            End If
            For j = 0 To lightStrip.Placements.Count - 1
                lightPlacement = lightStrip.Placements(j)

                ' Joins each placement to the next one before the model check, so placements
                ' without a model still form part of the line.
                If j < lightStrip.Placements.Count - 1 Then
                    g.DrawLine(markerpen, lightPlacement.Point.X, lightPlacement.Point.Y,
                               lightStrip.Placements(j + 1).Point.X, lightStrip.Placements(j + 1).Point.Y)
                End If

                ' A negative model index means only the connecting line, no symbol.
                If lightPlacement.ModelIndex < 0 Then Continue For

                ' Any non-zero bit result counts as True.
                bOmni = lightPlacement.Flags And Flags_Placement.cOmni

                colorPL = Color.FromArgb(listColor(lightPlacement.ColorIndex(0)).ARGB)
                ' colorSL is replaced only when a second colour index exists. Otherwise it keeps
                ' its previous value.
                If lightPlacement.ColorIndex.Count > 1 Then colorSL = Color.FromArgb(listColor(lightPlacement.ColorIndex(1)).ARGB)

                ' The symbol is drawn around the origin at the light's heading. A FillPie from 0
                ' to 180 degrees fills the half below the local x axis, which is turned by the
                ' heading.
                g.TranslateTransform(lightPlacement.Point.X, lightPlacement.Point.Y)
                g.RotateTransform(lightPlacement.Hdg)

                ' Draw the marker based on strip LightType 
                Select Case listLights(lightPlacement.ModelIndex).TypeNdx

                    ' Edge lights are a full disk when omni, otherwise a half disk.
                    Case 1          ' Edge 
                        brushDraw.Color = colorPL
                        If bOmni Then
                            g.FillEllipse(brushDraw, rectDraw)
                        Else
                            g.FillPie(brushDraw, rectDraw, 0, 180)        '  side to CL
                        End If

                    ' Centerline lights are two half disks: secondary colour on one side, primary
                    ' on the other.
                    Case 2          ' Centerline
                        brushDraw.Color = colorSL
                        g.FillPie(brushDraw, rectDraw, 180, 180)        '  CL to side
                        brushDraw.Color = colorPL
                        g.FillPie(brushDraw, rectDraw, 0, 180)        '  side to CL

                    Case 3          ' Stopbar
                        penDraw.Color = Color.Black
                        penDraw.Width = 2
                        brushDraw.Color = colorPL
                        g.FillPie(brushDraw, rectDraw, 0, 180)        '  side to CL

                    ' DrawApproachTower draws its bar with penDraw, so the colour and width are
                    ' set here first.
                    Case 4          ' Approach & Tower
                        penDraw.Color = Color.Black
                        penDraw.Width = 2
                        brushDraw.Color = colorPL
                        DrawApproachTower(lightPlacement)

                    Case 5          ' PAPI/VASI
                        DrawPAPI_VASI(lightStrip, lightPlacement)

                    ' DrawFlashing uses penDraw as last set by a stopbar or approach light, and
                    ' brushDraw as set here.
                    Case 6, 7       ' TDZL and CDNL
                        ' yellow
                        brushDraw.Color = Color.FromArgb(listColor(14).ARGB)
                        DrawFlashing()

                    Case 8          ' RBGL
                        ' green
                        brushDraw.Color = Color.FromArgb(listColor(15).ARGB)
                        DrawFlashing()

                    Case 10          ' MALSF
                        ' white
                        brushDraw.Color = Color.FromArgb(listColor(10).ARGB)
                        DrawFlashing()

                    Case 9          ' RABL -- actually flashing but implement as fixed color
                        ' RED
                        brushDraw.Color = Color.Red
                        g.FillEllipse(brushDraw, rectDraw)

                End Select

                ' Then draw the black spoke marker to differentiate (at >=zoom 2) unless RWY edge
                If nZoom > 1 And ((lightPlacement.Flags And Flags_Placement.cRwy_Edge) = 0 AndAlso Not listLights(lightPlacement.ModelIndex).TypeNdx = 5) Then
                    brushDraw.Color = Color.Black
                    g.FillEllipse(brushDraw, -nSize2 \ 2, -nSize2 \ 2, nSize2, nSize2)
                End If

                ' The selection circles use screen pixels, so the transform must be cleared first.
                g.ResetTransform()
                ' A circle of diameter nMin around the selected or captured placement.
                If lightPlacement.Selected Then
                    pt = listStrips(i).Placements(j).Point
                    g.DrawEllipse(redPen, New Rectangle(pt.X - nMin \ 2, pt.Y - nMin \ 2, nMin, nMin))
                ElseIf i = iStrip_Captured AndAlso j = iPlacement_Captured Then
                    pt = listStrips(i).Placements(j).Point
                    g.DrawEllipse(greenPen, New Rectangle(pt.X - nMin \ 2, pt.Y - nMin \ 2, nMin, nMin))
                End If

            Next
            ' NEXT j (LIGHTS)

        Next
        ' NEXT STRIPS
        yellowpen.Dispose()
        ' The pens and g are disposed here. The helpers must not be called after this.
        redPen.Dispose()
        greenpen.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Omni: four spokes through the center (horizontal, vertical and two diagonals) and a full
    ''' disk. offset707 is offsetRect times cos 45, so the diagonals match the straight spokes in
    ''' length. Directional: a horizontal bar, three spokes into the lower half and a half disk.
    ''' </summary>
    Private Sub DrawFlashing()
        If bOmni Then
            ' Draw flashing xenon omni bar
            g.DrawLine(penDraw, New Point(-offsetRect, 0), New Point(offsetRect, 0))
            g.DrawLine(penDraw, New Point(0, offsetRect), New Point(0, -offsetRect))
            g.DrawLine(penDraw, New Point(-offset707, offset707), New Point(offset707, -offset707))
            g.DrawLine(penDraw, New Point(offset707, offset707), New Point(-offset707, -offset707))
            g.FillEllipse(brushDraw, rectFlashing)
        Else
            'Draw flashing xenon bar
            g.DrawLine(penDraw, New Point(-offsetRect, 0), New Point(offsetRect, 0))
            g.DrawLine(penDraw, New Point(0, offsetRect), New Point(0, 0))
            g.DrawLine(penDraw, New Point(-offset707, offset707), New Point(0, 0))
            g.DrawLine(penDraw, New Point(offset707, offset707), New Point(0, 0))
            g.FillPie(brushDraw, rectFlashing, 0, 180)
        End If
    End Sub

    ''' <summary>
    ''' Draws a bar of lights when the spread is wide enough. Example: 5 lights, spacing 10, kInc
    ''' 0.5 give nSpacing 5 and nHalf CInt(4*5/2) = 10. The bar runs past both ends by half a
    ''' symbol, and half disks sit at offsets 10, 5, 0, -5 and -10. If nHalf is 5 or less, a single
    ''' half disk is drawn.
    ''' </summary>
    Private Sub DrawApproachTower(ByRef p As Placement)

        Dim nHalf As Double
        Dim nSpacing As Double = p.Spacing_Lights * kInc

        If p.Qty_Lights > 1 Then
            nHalf = CInt((p.Qty_Lights - 1) * nSpacing / 2)
        Else
            nHalf = 0
        End If

        If nHalf > 5 Then
            ' Draw the bar with each light along it
            Dim rectLight As Rectangle = rectDraw
            g.DrawLine(penDraw, New Point(CInt(-nHalf) - rectDraw.Width \ 2, 0), New Point(CInt(nHalf) + rectDraw.Width \ 2, 0))
            For iLight As Integer = 1 To p.Qty_Lights
                ' Adding rectDraw.X (minus half the symbol) centers each half disk on its offset.
                rectLight.X = CInt(nHalf + rectDraw.X)
                g.FillPie(brushDraw, rectLight, 0, 180)
                nHalf -= nSpacing
            Next
        Else
            g.FillPie(brushDraw, rectDraw, 0, 180)
        End If

    End Sub

    ''' <summary>
    ''' Picks the layout from the type bits in strip.Flags. pos is never assigned, so it is (0,0),
    ''' which is the light position under the transform set in ShowLights.
    ''' </summary>
    Private Sub DrawPAPI_VASI(ByRef strip As Strip, ByRef p As Placement)

        Dim pts(2) As Point
        Dim pos As Point
        Dim sp As Double, sp2 As Double, n As Integer, bSpecial As Boolean
        Dim nConfig As Integer

        ' Draw VASI wings or luminaires

        nConfig = (strip.Flags And StripFlag.PV_TYPE_MASK) >> StripFlag.PV_TYPE_SHIFT
        ' Type 5: three triangles with their apex at the origin and a base at y = offsetRect split
        ' into thirds, coloured listColor(1), green and red from left to right.
        If nConfig = 5 Then
            ' VASI PAR 96 (single 3-bar visual display)
            brushDraw.Color = Color.FromArgb(listColor(1).ARGB)
            pts = {pos, New Point(pos.X - offsetRect, pos.Y + offsetRect), New Point(pos.X - offsetRect \ 3, pos.Y + offsetRect)}
            g.FillPolygon(brushDraw, pts)
            brushDraw.Color = Color.Green
            pts = {pos, New Point(pos.X - offsetRect \ 3, pos.Y + offsetRect), New Point(pos.X + offsetRect \ 3, pos.Y + offsetRect)}
            g.FillPolygon(brushDraw, pts)
            brushDraw.Color = Color.Red
            pts = {pos, New Point(pos.X + offsetRect \ 3, pos.Y + offsetRect), New Point(pos.X + offsetRect, pos.Y + offsetRect)}
            g.FillPolygon(brushDraw, pts)
            Exit Sub
        End If

        ' Qty_Lights and Spacing_Towers are strings here. Parse throws on non-numeric text, and
        ' ShowLights has no handler for that.
        n = Integer.Parse(strip.Qty_Lights)
        sp = p.Spacing_Lights * kInc
        ' The opposite-side flag reverses the spacing direction.
        If (p.Flags And Flags_Placement.cApchLightsOpposite) <> 0 Then sp = -sp
        ' @Towers
        If strip.Spacing_Towers <> "" Then
            sp2 = Double.Parse(strip.Spacing_Towers) * k2M_Dist * kInc
        Else
            sp2 = 0
        End If

        ' Type 3: bSpecial is one bit of strip.Flags. From the third-last light on (8 or more
        ' lights), or the second-last (fewer), the brush turns red when it is set. Example: 8
        ' lights set red at indices 5, 6 and 7.
        If nConfig = 3 Then
            ' VASI PAR 66 (dual bar visual display)

            bSpecial = (strip.Flags And 4194304) <> 0
            brushDraw.Color = Color.White
            For iLight As Integer = 0 To p.Qty_Lights - 1
                ' highlight 1 or 2 lights at the end of a bar if wrong slope
                If p.Qty_Lights >= 8 Then
                    If iLight >= p.Qty_Lights - 3 AndAlso bSpecial Then brushDraw.Color = Color.Red
                Else
                    If iLight >= p.Qty_Lights - 2 AndAlso bSpecial Then brushDraw.Color = Color.Red
                End If
                ' right-triangle light
                pts = {pos, New Point(pos.X - offsetRect, pos.Y + offsetRect), New Point(pos.X + offsetRect, pos.Y + offsetRect)}
                g.FillPolygon(brushDraw, pts)
            Next
        Else
            ' PAPI 2 or 4 bar

            ' PAPI Standard colors (White on L.Side, Red on right side)
            brushDraw.Color = Color.White
            pts = {pos, New Point(pos.X - offsetRect, pos.Y + offsetRect), New Point(pos.X, pos.Y + offsetRect)}
            g.FillPolygon(brushDraw, pts)

            brushDraw.Color = Color.Red
            pts = {pos, New Point(pos.X, pos.Y + offsetRect), New Point(pos.X + offsetRect, pos.Y + offsetRect)}
            g.FillPolygon(brushDraw, pts)
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the cached pixel point of every placement in every strip for the current origin
    ''' and scale.
    ''' </summary>
    Friend Sub MakePoints(ByRef listData As List(Of Strip))

        Dim i As Strip
        For Each i In listData
            MakePoints_Strip(i)
        Next i

    End Sub

    ''' <summary>
    ''' Same conversion as elsewhere. Example: lon 0.001 degrees east of nLon_Orig at 40000
    ''' px/degree gives x = 40. Loop order has no effect.
    ''' </summary>
    Friend Sub MakePoints_Strip(ByRef strip As Strip)
        ' Sets the display point for the lightsources of the given strip

        Dim q As New List(Of LatLon), j As Integer

        For j = strip.Placements.Count - 1 To 0 Step -1
            strip.Placements(j).Point = New Point((strip.Placements(j).Posn.Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - strip.Placements(j).Posn.Lat) * nInc_Lat)
        Next

    End Sub

    ''' <summary>
    ''' Recomputes a single placement's point, so one edited light can be updated without redoing
    ''' every strip.
    ''' </summary>
    Friend Sub MakePoint(ByRef listData As List(Of Strip), istrip As Integer, iPlacement As Integer)
        ' Sets the display point for the (1) lightsource of the given strip & index

        Dim ls As Placement

        ls = listData(istrip).Placements(iPlacement)
        ls.Point = New Point((ls.Posn.Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - ls.Posn.Lat) * nInc_Lat)

    End Sub

    ''' <summary>
    ''' The same as the overload above, but takes the strip directly.
    ''' </summary>
    Friend Sub MakePoint(ByRef strip As Strip, iPlacement As Integer)
        ' Sets the display point for the (1) lightsource of the given strip & index

        Dim pl As Placement

        pl = strip.Placements(iPlacement)
        pl.Point = New Point((pl.Posn.Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - pl.Posn.Lat) * nInc_Lat)

    End Sub

    ''' <summary>
    ''' Zooms out by 1/1.5 about the mouse and raises the maximum-zoom flag while the modal message
    ''' is open. Once it is closed the flag clears. An overflow while the flag is already set only
    ''' restores nZoom.
    ''' </summary>
    Friend Sub LimitZoom()

        ' ROLLBACK
        ' When already at maximum, only nZoom is rolled back.
        If bMaximumZoom Then
            nZoom = nZoom_Old
            Exit Sub
        End If

        ' Zoom(False, 0.5) gives a factor of 1/1.5. nZoom becomes about 0.667 of its value and the
        ' increments about 0.816 of theirs.
        Zoom(False, 0.5, True)
        bMaximumZoom = True

        If MsgBox("Maximum zoom exceeded", vbOKOnly) = MsgBoxResult.Ok Then bMaximumZoom = False

    End Sub

    ''' <summary>
    ''' Multiplies nZoom by the full factor, 1+nChange to zoom in or its reciprocal to zoom out, but
    ''' multiplies the pixel increments by its square root. Example: nChange 0.25 in gives nZoom
    ''' times 1.25 and increments times 1.118.
    ''' </summary>
    Friend Sub Zoom(bZoomIn As Boolean, nChange As Double, bWheel As Boolean)

        Dim nLat_Delta As Double, nLon_Delta As Double

        Dim ZoomMin As Double = 0

        Try

            If bMaximumZoom AndAlso nChange >= 0 Then Return

            Dim nInc As Double = nInc_Lat
            Dim nInc_Lon_Old As Double = nInc_Lon
            Dim inc As Double

            nZoom_Old = nZoom

            ' compute the new zoom factor
            If bZoomIn Then
                ZoomMin = 1 + nChange
            Else
                ZoomMin = 1 / (1 + nChange)
            End If

            nZoom = nZoom * ZoomMin

            inc = Math.Sqrt(ZoomMin)
            nInc_Lat *= inc
            nInc_Lon *= inc


            If bWheel Then
                ' Shifting the center by (mouse - center) * (1 - old/new) keeps the mouse point on
                ' the same pixel. Example: mouse 0.001 degrees north, scale times 1.118, old/new
                ' 0.894, shift 0.000106.
                nLat_Delta = (nMouse_Lat - nLat_Ctr) * (1 - nInc / nInc_Lat)
                nLon_Delta = (nMouse_Lon - nLon_Ctr) * (1 - nInc_Lon_Old / nInc_Lon)

                ' Align the screen 
                nLat_Hi += nLat_Delta
                ' Every latitude field is moved by the same delta, so extents, origin and center
                ' stay consistent. CalcScalingFactors recomputes the origin from the center
                ' anyway.
                nLat_Lo += nLat_Delta
                nLat_Min += nLat_Delta
                nLat_Max += nLat_Delta
                nLat_Orig += nLat_Delta
                nLat_Bottom += nLat_Delta
                nLat_Ctr += nLat_Delta
                nLat_Cos = Math.Cos(nLat_Ctr * 0.017453292519943295)

                nLon_Hi += nLon_Delta
                nLon_Lo += nLon_Delta
                nLon_Min += nLon_Delta
                nLon_Max += nLon_Delta
                nLon_Orig += nLon_Delta
                nLon_Right += nLon_Delta
                nLon_Ctr += nLon_Delta

            End If

            ' Rebuilds origin, scrollbars, light points and both images at the new scale.
            CalcScalingFactors(True)

        Catch ex As OverflowException
            ' Overflow during the rebuild rolls back through LimitZoom.
            LimitZoom()
        End Try

    End Sub

End Module
End Namespace
