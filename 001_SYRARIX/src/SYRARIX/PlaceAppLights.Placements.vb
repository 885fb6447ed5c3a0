Imports System.Math

Namespace SYRARIX
Partial Public Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This places two rows of touchdown zone lights, one each side of the centerline, running down
    ''' the runway from the threshold. They go up to 900 metres, or 3000 feet scaled in other units,
    ''' or half the runway, whichever is shorter.
    ''' </summary>
    Private Function ProcessTDZone(ByRef strip_ As Strip) As Boolean
        Dim bCancel As Boolean = False
        Dim newStrip As Strip
        Dim distfromThresholdLimit As Double ' maximum distance from the threshold
        Dim distCurrent As Double
        Dim distStart As Double ' distance from the runway CL to the first light
        Dim lightSpacing As Double
        Dim place As New Placement
        Dim placement1 As New LatLon
        Dim placement2 As New LatLon

        newStrip = strip_.DeepCopy

        newStrip.Type = StripType.TZDZone

        newStrip.Length = tbTDZone_Length.Text
        newStrip.Offset_FromCL = tbTDZone_Offset_FromCL.Text
        newStrip.Spacing_Towers = tbTDZone_Spacing_Towers.Text
        newStrip.Qty_Lights = tbTDZone_Qty_Lights.Text
        newStrip.Qty_Towers = "1"  ' irrelevant for side bars 
        newStrip.Spacing_Lights = tbTDZone_Spacing_Lights.Text
        newStrip.ModelName = cbTDZone_ModelName.Text
        place.ModelIndex = GetModelIndex(newStrip.ModelName)
        ' CInt(True) is -1, so the And keeps FlashInSimWhenOmnidirectional only for
        ' omnidirectional models, and False gives 0. FlashIndex and Fixed are copied from the
        ' strip, but other strip flags are not.
        place.Flags = place.Flags Or (newStrip.Flags And (Placement.enumFlags.FlashIndex Or Placement.enumFlags.Fixed)) Or  ' use flash group from strip
            (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional) Or ' add flash if omnidirectional
            Placement.enumFlags.ModelIsLight Or Placement.enumFlags.NotEditable ' indicates lights, not sign

        place.ColorIndex.Add(6)
        place.ColorIndex.Add(0)
        place.Hdg = rwyHeading
        place.Elev = 0
        place.Qty_Lights = newStrip.Qty_Lights
        If newStrip.Spacing_Lights <> "" Then
            place.Spacing_Lights = Double.Parse(newStrip.Spacing_Lights) * k2M_Dist
        End If
        lightSpacing = AirportSurfaces.RwyLightSpacing(rwy, newStrip.Spacing_Towers) ' calc actual spacing
        ' For example, an offset of 9 with a model 2 units wide starts each row 10 from the
        ' centerline.
        distStart = Double.Parse(newStrip.Offset_FromCL) * k2M_Dist + listLights(place.ModelIndex).Width / 2 ' start in from CL by half the width because that model has been normalized to the entire width of the terminal bar
        PositionFromDistAndHeading(rwyPosn_Threshold, distStart, place.Hdg - 90, placement1)
        PositionFromDistAndHeading(rwyPosn_Threshold, distStart, place.Hdg + 90, placement2)

        ' set maximum length of terminal bar
        If k2M_Dist = 1 Then
            distfromThresholdLimit = 900

        Else
            distfromThresholdLimit = 3000 * k2M_Dist

        End If
        ' Floor rounds down when snapping the limit to whole spacings. For example, 900 / 35
        ' = 25.7 becomes 25, for a limit of 875.
        distfromThresholdLimit = Floor(Min(rwyLength / 2, distfromThresholdLimit) / lightSpacing) * lightSpacing ' don't extend the bar past the runway centerline or 900 meters

        ' back half
        distCurrent = distfromThresholdLimit
        ' The loop stops once within 1 unit of the threshold, so no light is placed at the
        ' threshold itself.
        Do While distCurrent > 1
            PositionFromDistAndHeading(placement1, distCurrent, place.Hdg, place.Posn)
            newStrip.Placements.Add(place.DeepCopy)
            distCurrent -= lightSpacing
        Loop

        ' front half
        distCurrent += lightSpacing
        ' The left loop leaves distCurrent at the remainder, 0 when the limit is an exact
        ' multiple, and one spacing is added back. The placement2 row then uses the same
        ' distances, and the list runs far to near on one side, then near to far on the other.
        Do While distCurrent <= distfromThresholdLimit
            PositionFromDistAndHeading(placement2, distCurrent, place.Hdg, place.Posn)
            newStrip.Placements.Add(place.DeepCopy)
            distCurrent += lightSpacing
        Loop

        SaveStrip(newStrip, False)

        Return Not bCancel

    End Function

    ''' <summary>
    ''' This places the threshold bar across the runway, centred on the centerline and set back from
    ''' the threshold by Offset_FromEnd. The bar extends past each edge by the entered extension.
    ''' </summary>
    Private Function ProcessThreshold(ByRef strip_ As Strip) As Boolean
        Dim bCancel As Boolean = False
        Dim newStrip As Strip
        Dim distLimit As Double ' actual distance from runway to last light
        Dim distCurrent As Double
        Dim lightSpacing As Double
        Dim place As New Placement
        Dim placement1 As New LatLon
        Dim nLights As Integer ' count of lights

        newStrip = strip_.DeepCopy

        newStrip.Type = StripType.LeadingEdge
        newStrip.Offset_FromEnd = tbThreshold_Offset_FromEnd.Text
        newStrip.Spacing_Lights = tbThreshold_Spacing_Lights.Text
        newStrip.ModelName = cbThreshold_ModelName.Text
        newStrip.Qty_Towers = "1"  ' irrelevant for leading edge

        ' With no light spacing entered, nothing is placed or saved, and the function still
        ' returns True.
        If newStrip.Spacing_Lights <> "" Then
            lightSpacing = Double.Parse(newStrip.Spacing_Lights) * k2M_Dist
            ' calculate length of edge lights from number of lights and spacing

            Dim nOvershoot As Integer ' lights beyond the runway edge
            If tbThreshold_Extension.Text <> "" Then
                distLimit = Single.Parse(tbThreshold_Extension.Text) * k2M_Dist ' offset from runway end
                nOvershoot = distLimit / lightSpacing ' distance in whole number of lights
            Else
                distLimit = 0
                nOvershoot = 0

            End If

            ' distLimit already holds the extension, so this doubles it and adds the runway width.
            ' A width of 45 with an extension of 10 gives 65, the full line from one outer light
            ' to the other.
            distLimit += rwy.Width + distLimit ' start in from each side of runway CL to clear the runway

            ' This takes the nearest whole count of lights spanning distLimit. For example, 65
            ' with a spacing of 3 gives 68 / 3 = 22.67, so 23 lights.
            nLights = ((((distLimit + lightSpacing) / lightSpacing)))

            ' adjust the length to fit lights
            ' (taken before the center light widens the line: an edit reads the extension back from it)
            newStrip.Length = (distLimit / k2M_Dist).ToString(sFormat_Dist) ' reset length in case lights don't completely fit in distLimit

            ' add center light option
            If chkThreshold_Cntr.Checked Then
                newStrip.Flags = newStrip.Flags Or StripFlag.APP_THRESHOLD_CNTR
                If nLights Mod 2 = 0 Then
                    ' make the light line wider if the center light is specified as well
                    distLimit += lightSpacing
                    nLights += 1
                End If
            End If

            ' Mark the strip if the no surface flag is set
            If chkNoSurface.Enabled And chkNoSurface.Checked Then
                newStrip.Flags = newStrip.Flags Or StripFlag.APP_THRESHOLD_NOSURFACE
            End If


            newStrip.Qty_Lights = nLights

            place.ModelIndex = GetModelIndex(newStrip.ModelName)
            place.Flags = place.Flags Or (newStrip.Flags And (Placement.enumFlags.FlashIndex Or Placement.enumFlags.Fixed)) Or  ' use flash group from strip
                (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional) Or ' add flash if omnidirectional
                 Placement.enumFlags.ModelIsLight ' indicates lights, not sign

            place.ColorIndex.Add(4)
            place.ColorIndex.Add(0)
            place.Hdg = rwyHeading
            place.Elev = 0
            place.Qty_Lights = nLights

            ' generate placements
            lightSpacing = distLimit / (nLights - 1)
            ' Lights run across the runway from -distLimit/2 to +distLimit/2, so n lights have n -
            ' 1 gaps.
            distCurrent = -distLimit / 2 ' center on the runway centerline, being symmetric around the end of the runway
            PositionFromDistAndHeading(rwyPosn_Threshold, If(newStrip.Offset_FromEnd <> "", Double.Parse(newStrip.Offset_FromEnd), 0) * k2M_Dist, rwyHeading + 180, placement1)
            For iLight = 0 To nLights - 1
                place.Hdg = rwyHeading
                PositionFromDistAndHeading(placement1, distCurrent, rwyHeading + 90, place.Posn)
                newStrip.Placements.Add(place.DeepCopy)
                distCurrent += lightSpacing
            Next

            ' Don't mark end of run if there is no runway under the threshold. This is handled in SaveStrip.
            ' This prevent a "fake runway" from being generated to fake out AI aircraft and their controller.
            SaveStrip(newStrip, bDisplaced Or Not (chkNoSurface.Enabled And chkNoSurface.Checked))

        End If
        Return Not bCancel

    End Function

    ''' <summary>
    ''' This builds either three fixed Calvert centerline segments or one centerline of the entered
    ''' length, and each segment with lights is saved as its own strip.
    ''' </summary>
    Private Function ProcessCtrline(ByRef strip_ As Strip) As Boolean
        Dim bCancel As Boolean = False
        Dim newStrip As Strip
        Dim fDistBegin As Single
        Dim fDistEnd As Single

        newStrip = strip_.DeepCopy

        ' The Calvert layout has three fixed segments in entered units, and lenAppCL, in meters,
        ' ends at the 900 mark whichever segments have lights.
        If bCalvert Then ' three ctr lines
            For i = 1 To 3 ' near, middle, far
                Select Case i
                    Case 1
                        newStrip.Type = StripType.CLApproach1
                        newStrip.ModelName = cbCtrLine_0_300_ModelName.Text
                        newStrip.Qty_Lights = tbCtrLine_0_300_Qty_Lights.Text
                        newStrip.Spacing_Lights = tbCtrLine_0_300_Spacing_Lights.Text
                        fDistBegin = 0
                        fDistEnd = 300
                        lenAppCL = 300 * k2M_Dist
                    Case 2
                        newStrip.Type = StripType.CLApproach2
                        newStrip.ModelName = cbCtrLine_300_600_ModelName.Text
                        newStrip.Qty_Lights = tbCtrLine_300_600_Qty_Lights.Text
                        newStrip.Spacing_Lights = tbCtrLine_300_600_Spacing_Lights.Text
                        fDistBegin = 300
                        fDistEnd = 600
                        lenAppCL = 600 * k2M_Dist
                    Case 3
                        newStrip.Type = StripType.CLApproach3
                        newStrip.ModelName = cbCtrLine_600_900_ModelName.Text
                        newStrip.Qty_Lights = tbCtrLine_600_900_Qty_Lights.Text
                        newStrip.Spacing_Lights = tbCtrLine_600_900_Spacing_Lights.Text
                        fDistBegin = 600
                        fDistEnd = 900
                        lenAppCL = 900 * k2M_Dist
                End Select

                If newStrip.Qty_Lights <> "" Then
                    ' MakePlacements_CtrLine steps by this value, so each 300-unit segment gets
                    ' towers every 30 units, ten per segment.
                    newStrip.Spacing_Towers = "30" ' not relevant but needed for internal consistency
                    newStrip.Placements.Clear()
                    bCancel = Not MakePlacements_CtrLine(newStrip, rwy, fDistBegin, fDistEnd)
                    ' newStrip is reused for the next segment, so a copy is saved.
                    Call SaveStrip(newStrip.DeepCopy, True)

                End If
            Next
        Else ' one ctr line
            If tbCtrLine_Length.Text <> "" Then
                newStrip.Type = StripType.CLApproach
                newStrip.Length = tbCtrLine_Length.Text
                lenAppCL = Double.Parse(tbCtrLine_Length.Text) * k2M_Dist
                newStrip.Spacing_Towers = tbCtrLine_Spacing_Towers.Text
                newStrip.Qty_Lights = tbCtrline_Qty_Lights.Text
                newStrip.Qty_Towers = "1"  ' irrelevant for control line 
                newStrip.Spacing_Lights = tbCtrLine_Spacing_Lights.Text
                newStrip.ModelName = cbCtrLine_ModelName.Text
                If chkTermBars.Checked And rbTerm_TermBar.Checked Then
                    ' With a terminal bar, the centerline towers begin past the first 200 units.
                    fDistBegin = 200
                Else
                    fDistBegin = 0
                End If
                bCancel = Not MakePlacements_CtrLine(newStrip, rwy, fDistBegin, Double.Parse(newStrip.Length))
                SaveStrip(newStrip, True)

            End If
        End If
        Return Not bCancel

    End Function
    ''' <summary>
    ''' This adds centerline towers along the approach, away from the runway, between distBegin and
    ''' distEnd given in entered units.
    ''' </summary>
    Private Function MakePlacements_CtrLine(ByRef stripCL As Strip, ByRef rwy As Runway, ByVal distBegin As Double, ByVal distEnd As Double) As Boolean
        Dim bCancel As Boolean = False
        Dim distCurrent As Double
        Dim spacingTowers As Double

        spacingTowers = Double.Parse(stripCL.Spacing_Towers) * k2M_Dist

        ' The first tower sits one tower spacing beyond distBegin, and the last at or before
        ' distEnd. From 0 to 900 with spacing 30, towers stand at 30, 60 ... 900, thirty in all.
        distCurrent = distBegin * k2M_Dist + spacingTowers

        ' A zero or negative tower spacing never advances distCurrent, so the spacing must be
        ' positive.
        Do While distCurrent <= distEnd * k2M_Dist
            ' Each pass creates a fresh Placement, which is why it is added without DeepCopy.
            Dim place As New Placement
            place.Hdg = rwyHeading

            place.Elev = 2
            place.ModelIndex = GetModelIndex(stripCL.ModelName)
            PositionFromDistAndHeading(rwyPosn_Threshold, distCurrent, rwyHeading + 180, place.Posn)

            place.Flags = place.Flags Or (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional) Or (stripCL.Flags And (Placement.enumFlags.FlashIndex Or Placement.enumFlags.Fixed)) Or ' use flash group from strip
                 Placement.enumFlags.ModelIsLight ' indicates lights, not sign

            place.ColorIndex.Add(6)
            place.ColorIndex.Add(0)
            place.Qty_Lights = stripCL.Qty_Lights
            If stripCL.Spacing_Lights <> "" Then
                place.Spacing_Lights = Double.Parse(stripCL.Spacing_Lights) * k2M_Dist
            End If
            stripCL.Placements.Add(place)

            distCurrent += spacingTowers

        Loop

        Return Not bCancel
    End Function
    ''' <summary>
    ''' This builds either side bars along both sides of the approach or a single terminal crossbar,
    ''' optionally with a wing bar.
    ''' </summary>
    Private Function ProcessTermBars(ByRef strip_ As Strip, ByVal miCtrLine As Integer) As Boolean
        Dim newStrip As Strip
        Dim spanTerminal As Double ' half the span of the lights forming the terminal bar
        Dim bCancel As Boolean = False
        Dim halfCrossing As Double
        Dim lenHalf As Double
        Dim distCard As Double
        Dim LL As New LatLon
        Dim place As New Placement
        Dim placement1 As New LatLon
        Dim placement2 As New LatLon

        ' Sidebars with offset from centerline
        newStrip = strip_.DeepCopy

        newStrip.Offset_FromCL = tbSideBars_Offset_FromCL.Text
        newStrip.Qty_Lights = tbSideBars_Qty_Lights.Text
        newStrip.Spacing_Lights = tbSideBars_Spacing_Lights.Text
        newStrip.ModelName = cbSideBars_ModelName.Text

        place.ModelIndex = GetModelIndex(newStrip.ModelName)

        place.Flags = place.Flags Or (newStrip.Flags And (Placement.enumFlags.FlashIndex Or Placement.enumFlags.Fixed)) Or ' use flash group from strip
            (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional) Or
            Placement.enumFlags.ModelIsLight ' indicates lights, not sign

        place.ColorIndex.Add(5) ' Terminal lights
        place.ColorIndex.Add(0)
        place.Hdg = rwyHeading
        place.Elev = 2
        place.Qty_Lights = newStrip.Qty_Lights
        If newStrip.Spacing_Lights <> "" Then
            place.Spacing_Lights = Double.Parse(newStrip.Spacing_Lights) * k2M_Dist
        End If
        ' An offset of 10 with 5 lights at spacing 1 gives 10 + 2 = 12, the centre of each bar.
        spanTerminal = Double.Parse(newStrip.Offset_FromCL) * k2M_Dist + ((place.Qty_Lights - 1) * place.Spacing_Lights) / 2

        If k2M_Dist = 1 Then
            ' length of lights parallel to the terminal bar (distance between CL and side bars or CL lights)
            halfCrossing = 30 * k2M_Dist
            ' half CL lenCrosswise of sidebar
            If rbSideBars_Length_150.Checked Then
                lenHalf = 150  ' 300' lenCrosswise for CTOL
            Else
                lenHalf = 300  ' 600' lenCrosswise for CAT III
            End If
        Else
            ' length of lights parallel to the terminal bar (distance between CL and side bars or CL lights)
            halfCrossing = 100 * k2M_Dist
            ' half CL lenCrosswise of sidebar
            If rbSideBars_Length_150.Checked Then
                lenHalf = 500  ' 1500' lenCrosswise for CTOL
            Else
                lenHalf = 1000  ' 3000'  lenCrosswise for CAT III
            End If
        End If
        If rbTerm_Sidebars.Checked Then ' Sidebars to side-LL of the appropriate rwyHeading of the CL
            newStrip.Type = StripType.SideBars

            PositionFromDistAndHeading(rwyPosn_Threshold, spanTerminal, place.Hdg - 90, placement1)
            PositionFromDistAndHeading(rwyPosn_Threshold, spanTerminal, place.Hdg + 90, placement2)

            lenHalf *= k2M_Dist ' convert lenCrosswise to model units

            ' In metric CTOL, 150 - 30 = 120, so bars go at 120, 90, 60 and 30 on one side,
            ' stopping within 1 unit of the threshold, then at 30 to 120 on the other.
            lenHalf -= halfCrossing ' reduce lenCrosswise to align terminal and CL lights at this length
            distCard = lenHalf
            Do While distCard > 1
                PositionFromDistAndHeading(placement1, distCard, (rwyHeading + 180) Mod 360, place.Posn)
                newStrip.Placements.Add(place.DeepCopy)
                distCard -= halfCrossing
            Loop

            distCard += halfCrossing
            Do While distCard <= lenHalf
                PositionFromDistAndHeading(placement2, distCard, (rwyHeading + 180) Mod 360, place.Posn)
                newStrip.Placements.Add(place.DeepCopy)
                distCard += halfCrossing
            Loop


        Else
            newStrip.Type = StripType.CrossBar

            ' The terminal bar stands two crossing lengths out from the threshold, 60 in
            ' metric units.
            PositionFromDistAndHeading(rwyPosn_Threshold, halfCrossing * 2, rwyHeading + 180, LL)
            If miCtrLine >= 0 Then
                ' point 1, CL lights if present, center of crossbar if not
                Dim modelIndex As Integer
                modelIndex = place.ModelIndex

                place.ModelIndex = miCtrLine
                place.Posn = LL.DeepCopy
                newStrip.Placements.Add(place.DeepCopy)

                place.ModelIndex = modelIndex
            End If

            PositionFromDistAndHeading(LL, spanTerminal, rwyHeading - 90, place.Posn)
            ' Inserting at the front and appending at the end keep the list ordered left, centre,
            ' right. The wing bar pair below wraps the outside the same way.
            newStrip.Placements.Insert(0, place.DeepCopy)


            PositionFromDistAndHeading(LL, spanTerminal, rwyHeading + 90, place.Posn)
            newStrip.Placements.Add(place.DeepCopy)

            If chkTerm_WingBar.Checked Then
                newStrip.Flags = newStrip.Flags Or StripFlag.APP_TERM_WING_BAR

                ' point 2 CL alternates
                spanTerminal += place.Spacing_Lights

                PositionFromDistAndHeading(rwyPosn_Threshold, halfCrossing, place.Hdg - 180, LL)

                place.ModelIndex = miCtrLine
                place.Qty_Lights += 2  ' for wingbar (+/- one light into the bar)
                PositionFromDistAndHeading(LL, spanTerminal, rwyHeading - 90, place.Posn)
                newStrip.Placements.Insert(0, place.DeepCopy)

                PositionFromDistAndHeading(LL, spanTerminal, rwyHeading + 90, place.Posn)
                newStrip.Placements.Add(place.DeepCopy)

            End If

        End If
        SaveStrip(newStrip, True)
        Return Not bCancel

    End Function
    ''' <summary>
    ''' This builds one crossbar type from the given controls: Qty_Towers pairs of bars, with one
    ''' bar each side of the centerline.
    ''' </summary>
    Private Function ProcessCrossbar(ByRef strip_ As Strip, ByRef chk As CheckBox, ByVal type As StripType, ByRef tbOffset_FromEnd As TextBox, ByRef tbLength As TextBox, ByRef tbOffset_FromCL As TextBox, ByRef tbQty_Towers As TextBox, ByRef tbQty_Lights As TextBox, ByRef tbSpacing_Lights As TextBox, ByRef cbModelName As ComboBox) As Boolean
        Dim bCancel As Boolean = False
        Dim distCrossing As Double ' crossing length
        Dim halfCrossing As Double ' center of crossbar
        Dim newStrip As Strip
        Dim place As New Placement
        Dim LL As New LatLon

        ' Return if the checkbox is not checked
        If Not chk.Checked Then
            Return bCancel
        End If

        newStrip = strip_.DeepCopy

        newStrip.Type = type
        newStrip.Length = tbLength.Text
        newStrip.Offset_FromEnd = tbOffset_FromEnd.Text
        newStrip.Offset_FromCL = tbOffset_FromCL.Text

        newStrip.Qty_Towers = tbQty_Towers.Text
        newStrip.Qty_Lights = tbQty_Lights.Text
        newStrip.Spacing_Lights = tbSpacing_Lights.Text
        newStrip.ModelName = cbModelName.Text

        place.ModelIndex = GetModelIndex(newStrip.ModelName)
        place.Flags = place.Flags Or (newStrip.Flags And (Placement.enumFlags.FlashIndex Or Placement.enumFlags.Fixed)) Or ' use flash group from strip
            (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional) Or
            Placement.enumFlags.ModelIsLight ' indicates lights, not sign

        place.ColorIndex.Add(6)
        place.ColorIndex.Add(0)
        place.Hdg = rwyHeading
        place.Elev = 2 ' meters
        place.Qty_Lights = newStrip.Qty_Lights
        If newStrip.Spacing_Lights <> "" Then
            place.Spacing_Lights = Double.Parse(newStrip.Spacing_Lights) * k2M_Dist
        End If

        distCrossing = (place.Qty_Lights - 1) * place.Spacing_Lights ' used for either crossbar (file 8) or terminal bar (file 9)

        ' point 1 is current
        PositionFromDistAndHeading(rwyPosn_Threshold, Val(tbOffset_FromEnd.Text) * k2M_Dist, rwyHeading + 180, LL)

        halfCrossing = (Double.Parse(newStrip.Offset_FromCL) * k2M_Dist) + (distCrossing / 2)
        PositionFromDistAndHeading(LL, halfCrossing, rwyHeading - 90, place.Posn)
        newStrip.Placements.Insert(0, place.DeepCopy)

        ' center point is LL
        PositionFromDistAndHeading(LL, halfCrossing, rwyHeading + 90, place.Posn)
        ' Both first-pair lights are inserted at the front, so the list starts right then left,
        ' and later pairs are appended left then right.
        newStrip.Placements.Insert(0, place.DeepCopy)

        ' For example, a length of 100 with 5 towers gives 25 between tower centres.
        If place.Spacing_Lights = 0 Then distCrossing = Double.Parse(newStrip.Length) * k2M_Dist / (Double.Parse(newStrip.Qty_Towers) - 1)  ' spacing_Towers = 0 if from mnuTools_ConvertCustomApp

        ' With Qty_Towers of 1 or less, only the first pair is placed.
        For i = 2 To CInt(newStrip.Qty_Towers)
            ' Each further pair moves out by one bar width plus one light spacing, leaving a
            ' one-light gap between bars. With 5 lights at 1.5 and an offset of 10, centres fall
            ' at 13 and then 20.5, so the bars span 10–16 and 17.5–23.5.
            halfCrossing += (distCrossing + place.Spacing_Lights)
            PositionFromDistAndHeading(LL, halfCrossing, rwyHeading - 90, place.Posn)
            newStrip.Placements.Add(place.DeepCopy)

            PositionFromDistAndHeading(LL, halfCrossing, rwyHeading + 90, place.Posn)
            newStrip.Placements.Add(place.DeepCopy)
        Next

        SaveStrip(newStrip, True)

        Return bCancel


    End Function
    ''' <summary>
    ''' This places the approach strobe towers and, if chosen, a REIL pair at the threshold, all in
    ''' one strip.
    ''' </summary>
    Private Function ProcessStrobes(ByRef strip_ As Strip) As Boolean
        Dim bCancel As Boolean = False
        Dim distCurrent As Double
        Dim spacingTowers As Double
        Dim newStrip As Strip
        Dim LL As New LatLon
        Dim place As New Placement

        newStrip = strip_.DeepCopy
        newStrip.Type = StripType.Strobes
        newStrip.Offset_FromEnd = tbStrobes_Offset_FromEnd.Text
        newStrip.Qty_Towers = tbStrobes_Qty_Towers.Text
        newStrip.Spacing_Towers = tbStrobes_Spacing_Towers.Text
        newStrip.ModelName = cbStrobes_ModelName.Text

        ' REIL = a pair of strobes like a flash but bracketing the start of the runway
        newStrip.Offset_FromEnd_REIL = tbStrobes_Offset_FromEnd_REIL.Text
        newStrip.Offset_FromEdge_REIL = tbStrobes_Offset_FromEdge_REIL.Text
        newStrip.ModelName_REIL = cbStrobes_ModelName_REIL.Text

        ' The seed is stored zero-based from bit 21, so seed 3 adds 2 << 21 = 4194304. CInt(True)
        ' is -1 in VB, with all bits set, so the And keeps FlashREIL only when the box is checked.
        newStrip.Flags = (newStrip.Flags) Or
            ((CInt(udStrobes_Seed.Value - 1) << 21) +
            (CInt(chkStrobes_REIL.Checked) And Placement.enumFlags.FlashREIL))

        place.ModelIndex = GetModelIndex(newStrip.ModelName)
        If place.ModelIndex >= 0 Then
            place.Flags = place.Flags Or (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional)
        End If
        ' Strobes always set FlashIndex and Fixed themselves instead of copying them from the
        ' strip.
        place.Flags = place.Flags Or Placement.enumFlags.FlashIndex Or Placement.enumFlags.Fixed Or
            Placement.enumFlags.ModelIsLight ' indicates lights, not sign

        place.ColorIndex.Add(ColorIndex("STROBE"))
        place.Hdg = rwyHeading

        Dim iTerm As Integer
        Dim iTower As Integer
        Dim qty As Integer


        If newStrip.Qty_Towers <> "" Then
            qty = (newStrip.Qty_Towers)
        Else
            qty = 0
        End If
        place.Qty_Lights = qty
        If qty > 0 Then


            If newStrip.Offset_FromEnd <> "" Then
                distCurrent = Double.Parse(newStrip.Offset_FromEnd) * k2M_Dist ' k2M_Dist = 1 unless US units are used
            Else
                distCurrent = 0
            End If

            If newStrip.Spacing_Towers <> "" Then
                spacingTowers = Double.Parse(newStrip.Spacing_Towers) * k2M_Dist
            Else
                spacingTowers = 0
            End If
            ' With no usable tower spacing the towers are skipped, but the REIL pair below is
            ' still placed.
            If spacingTowers <= 0 Then GoTo reil
            ' Flash groups count down while distance grows, and each light is inserted at the
            ' front. The saved list therefore runs from the farthest tower (group 0) to the
            ' nearest (group qty - 1), and list position equals flash group.
            For iTower = qty - 1 To 0 Step -1
                place.Flags = (place.Flags And Not Placement.enumFlags.FlashGroup) Or ((iTower << 2) And Placement.enumFlags.FlashGroup)
                PositionFromDistAndHeading(rwyPosn_Threshold, distCurrent, rwyHeading + 180, place.Posn)


                place.ModelIndex = GetModelIndex(newStrip.ModelName)
                If place.ModelIndex >= 0 Then
                    place.Flags = place.Flags Or (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional)
                End If
                ' IndexOf returns -1 when "_T" is absent, and the > 0 tests below also ignore a
                ' name that starts with "_T".
                iTerm = newStrip.ModelName.IndexOf("_T")
                ' Towers within the centerline span, with 1 unit of tolerance, swap a "_T" model
                ' for its base name. Beyond the span a "_T" model keeps its name at elevation 2,
                ' and any other model sits at 0.5.
                If distCurrent <= lenAppCL + 1 Then
                    If iTerm > 0 Then ' Strobes_T 
                        ' This drops the two characters "_T", so "Strobes_T" becomes "Strobes".
                        place.ModelIndex = GetModelIndex(newStrip.ModelName.Substring(0, iTerm) & newStrip.ModelName.Substring(iTerm + 2)) ' truncate the _T
                        place.Elev = 2.914402961730957
                    End If
                ElseIf iTerm > 0 Then
                    place.Elev = 2
                Else
                    place.Elev = 0.5
                End If
                newStrip.Placements.Insert(0, place.DeepCopy)

                distCurrent += spacingTowers
            Next

reil:
            ' 2nd part REIL

        End If
        If chkStrobes_REIL.Checked Then
            ' determine the rwyHeading and position of the REIL based on the threshold
            If tbThreshold_Offset_FromEnd.Text <> "" Then
                distCurrent = Double.Parse(tbThreshold_Offset_FromEnd.Text) * k2M_Dist
            Else
                distCurrent = 0
            End If


            PositionFromDistAndHeading(rwyPosn_Threshold, distCurrent, rwyHeading + 180, LL)


            iTower = qty Mod 16

            If newStrip.Qty_Towers <> "" Then
                iTower = (newStrip.Qty_Towers)
            Else
                iTower = 0
            End If
            ' The REIL pair takes the group one past the last approach strobe. With 5 towers the
            ' strobes use groups 0 to 4 and the REIL uses 5.
            place.Flags = (place.Flags And Not Placement.enumFlags.FlashGroup) Or ((iTower << 2) And Placement.enumFlags.FlashGroup) Or Placement.enumFlags.ModelIsLight

            newStrip.ModelName = cbStrobes_ModelName_REIL.Text
            iTerm = newStrip.ModelName.IndexOf("_T")
            If iTerm > 0 Then ' Strobes_T 
                place.ModelIndex = GetModelIndex(newStrip.ModelName.Substring(0, iTerm) & newStrip.ModelName.Substring(iTerm + 2)) ' truncate the _T
                place.Elev = 2.914402961730957
            Else
                place.ModelIndex = GetModelIndex((newStrip.ModelName))
                place.Elev = 0.5
            End If

            If place.ModelIndex >= 0 Then
                place.Flags = place.Flags Or (CInt(listLights(place.ModelIndex).Omni) And Placement.enumFlags.FlashInSimWhenOmnidirectional)
            End If

            ' Each REIL unit stands 40 units outside the runway edge, so a width of 45 metres puts
            ' it 62.5 from the centerline.
            distCurrent = rwyWidth / 2 + 40 * k2M_Dist
            PositionFromDistAndHeading(LL, distCurrent, rwyHeading - 90, place.Posn)
            place.Hdg = (rwyHeading + 20) Mod 360
            newStrip.Placements.Add(place.DeepCopy)

            PositionFromDistAndHeading(LL, distCurrent, rwyHeading + 90, place.Posn)
            ' VB Mod keeps the sign of the left operand, so a runway heading below 20 gives a
            ' negative heading here; 10 becomes -10.
            place.Hdg = (rwyHeading - 20) Mod 360
            newStrip.Placements.Add(place.DeepCopy)

        End If

        ' The strip is saved even with no towers and REIL off, giving a strip with no placements.
        Call SaveStrip(newStrip, True)

        Return Not bCancel

    End Function

End Class
End Namespace
