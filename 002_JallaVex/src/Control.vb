Module Control
    ''' <summary>
    ''' Compared with nVisibility_M. Below 300 the PCL gate is lifted, so PCL lights follow opening
    ''' hours like non-PCL lights.
    ''' </summary>
    Private Const MIN_VISIBILITY = 300
    ''' <summary>
    ''' Starts as Nothing, so the first stamp seen counts as a change.
    ''' </summary>
    Private dtControl As Date = Nothing                                     'Date and time of last Control.xml file access

    'Calculate which objects should be on/off/flashing/extinguishing. Only called if we have a valid sc 
    Friend Sub Control()
        ' One exception abandons every object after the failing one for this tick. LastValue keeps
        ' what was already sent, so the next pass sends only the differences.
        Try                                                                 'Make our best attempt to update a Simobject, if we fail we'll update it soon enough
            If sc Is Nothing Then Exit Sub                                  'No sc if QuicktLoad flag is set, so don't do any of the complicated init
            ' At 20 ms per tick, every 50 ticks is once a second. The file is only parsed when its
            ' time stamp changes.
            If (nTicks_20ms Mod 50) = 0 Then GetLightChanges()              'Check for likely manual intervention to toggle runway lights every second, for testing
            Dim Value As Long
            Dim iAP As Integer
            Dim iStep_Wigwag As Integer
            Dim bOnOff As Boolean
            Dim Strobe_Ticks As Integer

            '-------------------------------------------------------------------------------------------------------
            'First, setup the various On/Off/Flash variables to be used in the main control loops below
            'Strobes operate on a 1.2 second cycle of 0.05 on 0.05 off, repeat, 0.05 on 0.05 off, pause
            '   That's 24 ticks (db Strobe cycles), operated within a "7" rotational bit-for-bit shift
            '   So first blink is "7" (3 on, 21 off), then "14" (2 on, 22 off), then "28" (1 on, 23 off)
            '   After 3 blink cycles of 3 off, there's a 9 second delay of 27 off, then repeat the 3 blinks
            'PAPI operates every 4 ticks
            'Omni, Split (Departure) and Approach are updated once every 32 ticks, each at its own offset
            'Wigwag operates at 25 ticks, since they need to wiggle at ~1.2Hz (lights on/off, half cycle), use modulo 0-24
            'Strobe: Controlled per light via the strobe sequence number within the Strobe cycle
            '   Sequence number is the start offset position of the blink in the db Strobe cycle (multiply out to find)
            '   (NOTE: >24, 29, 48, 53, or 72 within the cycle would not result in any displayed blinks)
            'Approach, Beacon, others Flash: "Duration_Seq", the duration of on/off cycle in 50ms units, and Duration_Flash, the length of on in 50ms units

            '-------------------------------------------------------------------------------------------------------
            'Next, loop through the various simulation object classes, set their on/off state (or leave alone)

            'Omni: Straight on/off, updated every 32 ticks, only for active airports
            '   PCL Only if AlwaysOn is false and fTOD is "Day"
            ''s' are lighting sets; i_' are index #s
            If (nTicks_20ms And 31) = 8 Then
                ' Offsets 8, 16 and 24 within the 32-tick cycle keep Omni, Split and Approach on
                ' separate ticks. PAPI, running every 4th tick, still shares these ticks.
                For s = iSimObjects_Omni_Start To iSimObjects_Omni_End
                    If listSimObjects(s).ID > 0 Then
                        iAP = listSimObjects(s).Index_AP
                        If listAirports(iAP).Active Then
                            '------------------------------------------------------------------------
                            'Are we open for business, or PCL lights on? sc
                            Value = CLng(Not listSimObjects(s).Off AndAlso
                                ((Not listSimObjects(s).PCL OrElse listSimObjects(s).AlwaysOn OrElse fTOD <> 1 OrElse nVisibility_M < MIN_VISIBILITY) AndAlso listAirports(iAP).Open OrElse listAirports(iAP).PCL_On >= 0))
                            ' AndAlso binds tighter than OrElse, so the light is on when it is not
                            ' Off and either the airport is Open with the PCL gate passed, or
                            ' PCL_On >= 0, even while the airport is closed. CLng(True) is -1, so
                            ' Omni sends -1 for on, not 1.
                            If Value <> listSimObjects(s).LastValue Then
                                listSimObjects(s).LastValue = Value
                                ' Only changes are sent; LastValue holds what the sim last
                                ' received for this object.
                                sc.SetDataOnSimObject(Struct_ID.Flags, listSimObjects(s).ID, 0, Value)
                            End If
                        End If
                    End If
                Next s
            End If

            'Split: Updated every 32 ticks
            '   Also: If Always_On is false, operate in the same manner as Omni
            '   Also: If fTOD is day, connsider this to be PCL
            If (nTicks_20ms And 31) = 16 Then
                For s = iSimObjects_Split_Start To iSimObjects_Split_End
                    If listSimObjects(s).ID > 0 Then
                        iAP = listSimObjects(s).Index_AP                        'Need this for Always_On test
                        '------------------------------------------------------------------------
                        'Are we open for business, or PCL lights on? sc
                        If Not listSimObjects(s).Off AndAlso
                             ((listSimObjects(s).AlwaysOn OrElse fTOD <> 1 OrElse Not listSimObjects(s).PCL OrElse nVisibility_M < MIN_VISIBILITY) AndAlso listAirports(iAP).Open OrElse listAirports(iAP).PCL_On >= 0) Then
                            ' Same gate as Omni. If the gate passes and the eyepoint is inside the
                            ' spread, 1 is sent; if it passes but the eyepoint is outside, 2; if
                            ' it fails, 0.
                            If SeparationPlanes(listSimObjects(s)) Then
                                Value = 1                                       'Aircraft lights should be operating in wigwag sequence
                            Else
                                Value = 2
                            End If
                        Else
                            Value = 0

                        End If
                        If Value <> listSimObjects(s).LastValue Then
                            listSimObjects(s).LastValue = Value
                            sc.SetDataOnSimObject(Struct_ID.Flags, listSimObjects(s).ID, 0, Value)
                        End If
                    End If
                Next s
            End If

            'Approach: Straight on/off, updated every 32 ticks
            '   PCL only if fTOD is day [never turns off - AlwaysOn is set]
            If (nTicks_20ms And 31) = 24 Then
                For s = iSimObjects_Approach_Start To iSimObjects_Approach_End
                    If listSimObjects(s).ID > 0 Then
                        iAP = listSimObjects(s).Index_AP
                        '------------------------------------------------------------------------
                        'Are we open for business, or PCL lights on? sc
                        If Not listSimObjects(s).Off AndAlso
                             ((Not listSimObjects(s).PCL OrElse listSimObjects(s).AlwaysOn OrElse fTOD <> 1 OrElse nVisibility_M < MIN_VISIBILITY) AndAlso listAirports(iAP).Open OrElse listAirports(iAP).PCL_On >= 0) Then
                            ' Same gate as Omni; being on also requires the eyepoint inside the
                            ' light's spread.
                            bOnOff = SeparationPlanes(listSimObjects(s))
                        Else
                            bOnOff = False
                        End If
                        Value = CInt(bOnOff) And &HFF                       'Returns -1 or 0, change to 255 or 0 for bitwise and below (1 byte to all 4)
                        If Value <> listSimObjects(s).LastValue Then
                            listSimObjects(s).LastValue = Value
                            sc.SetDataOnSimObject(Struct_ID.Flags, listSimObjects(s).ID, 0, Value)
                        End If
                    End If
                Next s
            End If

            'PAPI/VASI: flip on/off every 4 ticks
            '   PCL only if AlwaysOn is false and fTOD is "Day"
            If (nTicks_20ms And 3) = 0 Then
                For s = iSimObjects_PAPI_Start To iSimObjects_PAPI_End
                    If listSimObjects(s).ID > 0 Then
                        iAP = listSimObjects(s).Index_AP
                        '------------------------------------------------------------------------
                        'Are we open for business, or PCL lights on? sc
                        If Not listSimObjects(s).Off AndAlso
                            (listSimObjects(s).AlwaysOn OrElse fTOD <> 1) AndAlso
                            listAirports(iAP).Open AndAlso SeparationPlanes(listSimObjects(s)) Then
                            ' PAPI has no PCL_On override and ignores visibility. It needs Open,
                            ' either AlwaysOn or fTOD <> 1, and the eyepoint inside the spread.
                            Value = Control_PAPI_VASI(listSimObjects(s))
                        Else
                            Value = 0                                           'Aircraft lights should be OFF
                        End If
                        If Value <> listSimObjects(s).LastValue Then
                            listSimObjects(s).LastValue = Value
                            sc.SetDataOnSimObject(Struct_ID.Flags, listSimObjects(s).ID, 0, Value)
                        End If
                    End If
                Next s
            End If

            'Wigwag/Rapid_FLash: flip on/off every 25 ticks (update once when counter = 0 or 25)
            '   PCL only if AlwaysOn is false and fTOD is "Day"
            If nTicks_20ms Mod 25 = 0 Then
                ' Only ticks where mod 25 = 0 reach here, so tick mod 50 is 0 or 25, giving step 1
                ' or 2. Example: tick 50 gives 1 and tick 75 gives 2.
                iStep_Wigwag = (nTicks_20ms Mod 50) \ 25 + 1
                For s = iSimObjects_Wigwag_Start To iSimObjects_Wigwag_End
                    If listSimObjects(s).ID > 0 Then
                        iAP = listSimObjects(s).Index_AP
                        '------------------------------------------------------------------------
                        'Are we open for business, or PCL lights on? sc
                        If Not listSimObjects(s).Off AndAlso
                             ((Not listSimObjects(s).PCL OrElse listSimObjects(s).AlwaysOn OrElse fTOD <> 1 OrElse nVisibility_M < MIN_VISIBILITY) AndAlso listAirports(iAP).Open OrElse listAirports(iAP).PCL_On >= 0) Then
                            bOnOff = SeparationPlanes(listSimObjects(s))
                        Else
                            bOnOff = False
                        End If
                        ' CInt(True) is -1 with all bits set, so And keeps iStep_Wigwag. While on,
                        ' Value alternates between 1 and 2 every 25 ticks (500 ms); when off it is
                        ' 0.
                        Value = CInt(bOnOff) And iStep_Wigwag
                        If Value <> listSimObjects(s).LastValue Then
                            listSimObjects(s).LastValue = Value
                            sc.SetDataOnSimObject(Struct_ID.Flags, listSimObjects(s).ID, 0, Value)
                        End If
                    End If
                Next s
            End If

            ' Puts three set bits at positions n, n+1 and n+2, where n = tick mod 24. Example:
            ' tick 5 gives bits 5 to 7 (&HE0).
            Strobe_Ticks = 7 << (nTicks_20ms Mod 24)
            ' Bits 24 and 25, which run past the 24-bit cycle, are copied down to bits 0 and 1,
            ' making a 24-tick rotation. Example: tick 23 sets bits 23, 24 and 25, so bits 0 and 1
            ' are added. Bits 24 and 25 also stay set.
            Strobe_Ticks = Strobe_Ticks Or ((Strobe_Ticks And &H3000000) >> 24)

            'Strobe: flash per the strobe sequence number within the strobe cycle
            '   Beacon/Alarm: These can flash with a less than 50% duty cycle (pause, then blink (or other)
            '   PCL only if AlwaysOn is false and fTOD is "Day"
            For s = iSimObjects_Strobe_Start To iSimObjects_Strobe_End
                If listSimObjects(s).ID > 0 Then
                    iAP = listSimObjects(s).Index_AP
                    '------------------------------------------------------------------------
                    'Are we open for business, or PCL lights on? sc
                    If Not listSimObjects(s).Off AndAlso
                             ((Not listSimObjects(s).PCL OrElse listSimObjects(s).AlwaysOn OrElse fTOD <> 1 OrElse nVisibility_M < MIN_VISIBILITY) AndAlso listAirports(iAP).Open OrElse listAirports(iAP).PCL_On >= 0) AndAlso
                            SeparationPlanes(listSimObjects(s)) Then
                        ' Bit SeqNum is set for ticks SeqNum-2 to SeqNum (mod 24), so each strobe
                        ' is on for 3 of every 24 ticks (60 ms of 480 ms). Example: SeqNum 10
                        ' lights at ticks 8, 9 and 10, and SeqNum 0 lights at ticks 22, 23 and 0.
                        Value = (Strobe_Ticks >> listSimObjects(s).SeqNum) And 1
                    Else
                        Value = 0
                    End If
                    If Value <> listSimObjects(s).LastValue Then
                        listSimObjects(s).LastValue = Value
                        sc.SetDataOnSimObject(Struct_ID.Flags, listSimObjects(s).ID, 0, Value)
                    End If
                End If
            Next s

            For s = iSimObjects_Beacon_Start To iSimObjects_Beacon_End
                If listSimObjects(s).ID > 0 Then
                    ' When fTOD = 1, a beacon with Beacon_Strobe_Freq > 0 follows the strobe
                    ' rotation but tests bit SeqNum+1, so it lights one tick later than a strobe
                    ' with the same SeqNum, and the value sent is 2, not 1. This branch skips the
                    ' Off, Open and spread checks.
                    If (listSimObjects(s).Beacon_Strobe_Freq > 0) And (fTOD = 1) Then
                        '------------------------------------------------------------------------
                        'From ahis beacon light is associated with a Strobe. It's on; use the strobe frequency as a basis
                        'This beacon light may or may not be bright, depending on fTOD
                        Value = (Strobe_Ticks >> listSimObjects(s).SeqNum) And 2
                    Else
                        '-----------------------------------------------------------------------
                        'Beacon, not part of a strobe, or a daytime beacon not associated with a strobe
                        'Are we open for business, or PCL lights on? sc
                        If listSimObjects(s).AlwaysOn OrElse fTOD <> 1 Then
                            '------------------------------------------------------------------------
                            'Only turn this light on if there's not a PCL in effect at night
                            If listSimObjects(s).Duration_Flash = 0 Then
                                ' A Duration_Flash of 0 means steady on, and it also keeps
                                ' Duration_Seq out of the Mod below.
                                bOnOff = True
                            Else
                                ' nTicks_20ms * 20 is elapsed milliseconds, and Random shifts each
                                ' beacon's phase. Example: Duration_Seq 1000 with Duration_Flash
                                ' 100 is on for the first 100 ms of each second.
                                bOnOff = ((nTicks_20ms * 20 + listSimObjects(s).Random) Mod listSimObjects(s).Duration_Seq) < listSimObjects(s).Duration_Flash
                            End If
                            ' True becomes 1 here, unlike the -1 sent for Omni.
                            Value = CInt(bOnOff) And 1
                        Else
                            Value = 0
                        End If
                    End If
                    If Value <> listSimObjects(s).LastValue Then
                        listSimObjects(s).LastValue = Value
                        sc.SetDataOnSimObject(Struct_ID.Flags, listSimObjects(s).ID, 0, Value)
                    End If
                End If
            Next s

        Catch ex As Exception                                               'Errors here aren't catastrophic, run again in the next execution
            ' Errors are reported only while the sim is running.
            If MainPanel.bSimRunning Then ExMessage("", "", ex.Message, True)
        End Try             'Try/Catch needs to encircle entire Sub
    End Sub

    'True if the eyepoint is within the vertical and horizontal spread of the light
    Private Function SeparationPlanes(ByRef simobject As SimObject) As Boolean
        ' Lat and Lon are in radians: the factor 20890067.6 is the Earth radius in feet, and dLon
        ' is scaled by cos(lat) for a flat-earth distance near the eyepoint.
        Dim angleDiff As Double
        Dim distance As Double
        Dim dLat As Double = simobject.Lat - nEyepoint_Lat
        Dim dLon As Double = (simobject.Lon - nEyepoint_Lon) * nCos_Eyepoint_Lat
        Dim bearing As Double
        Dim dAlt As Single = nEyepoint_Alt_F - simobject.Alt_F

        If simobject.Spread_V > 0 Then
            distance = Math.Sqrt(dLat * dLat + dLon * dLon) * RAD2FT     'Distance in feet
            ' Spread_V is the tangent of the highest elevation angle above the light. Only the top
            ' is limited, so a low eyepoint always passes. At distance 0 the Double division gives
            ' Infinity for a positive dAlt (rejected) and NaN for zero (accepted).
            If simobject.Spread_V > 0 AndAlso dAlt / distance > simobject.Spread_V Then
                Return False                                                'Eyepoint is above the vertical spread
            End If
        End If
        If simobject.Spread_H > 0 Then
            ' dLat = 0 is handled on its own so Atan never divides by zero. Due east or west gives
            ' plus or minus pi/2, and an eyepoint exactly on the light counts as east.
            If dLat <> 0 Then
                bearing = Math.Atan(dLon / dLat)
                ' Atan covers only -pi/2 to pi/2. Adding pi for a light to the south gives a
                ' bearing from the eyepoint to the light, clockwise from north, in the range -pi/2
                ' to 3pi/2.
                If dLat < 0 Then
                    bearing += Math.PI
                End If
            ElseIf dLon >= 0 Then
                bearing = Math.PI / 2
            Else
                bearing = -Math.PI / 2
            End If
            angleDiff = bearing - simobject.Facing
            ' A single 2pi correction brings the difference into -pi to pi only if Facing lies
            ' within one turn of the bearing range.
            If angleDiff > Math.PI Then
                angleDiff -= TWO_PI
            ElseIf angleDiff < -Math.PI Then
                angleDiff += TWO_PI
            End If
            ' Spread_H is the full width, split evenly on each side. Example: Spread_H = pi/2
            ' shows the light within 45 degrees either side of Facing.
            SeparationPlanes = Math.Abs(angleDiff) < simobject.Spread_H / 2
        Else
            ' A Spread_H of 0 or less means no horizontal limit.
            SeparationPlanes = True
        End If
    End Function

    'Returns 0 = off, 1 = above glide slope, 2 = on or below glide slope
    Private Function Control_PAPI_VASI(ByRef simobject As SimObject) As Integer
        Dim slope As Double
        Dim distance As Double
        Dim dLon As Double
        Dim dAlt As Single
        Dim iResult As Integer = 0
        Dim dLat As Double = nEyepoint_Lat - simobject.Lat

        dLon = (nEyepoint_Lon - simobject.Lon) * nCos_Eyepoint_Lat
        dAlt = nEyepoint_Alt_F - simobject.Alt_F
        distance = Math.Sqrt(dLat * dLat + dLon * dLon) * RAD2FT
        ' Zero distance returns off instead of dividing by zero.
        If distance = 0 Then
            Control_PAPI_VASI = 0
        Else
            slope = dAlt / distance
            ' A Spread_V of 0 means no upper cut-off; at or above the cut-off the light is off.
            If simobject.Spread_V = 0 OrElse slope < simobject.Spread_V Then
                ' Tan_GS1 is compared as a tangent. Slopes at or below it, including an eyepoint
                ' below the light, give 2.
                If slope > simobject.Tan_GS1 Then
                    iResult = 1
                Else
                    iResult = 2
                End If
            Else
                iResult = 0
            End If
            Control_PAPI_VASI = iResult
        End If
    End Function

    'True if light is "on", based upon a template of On and Off durations and a Sequence Number
    Private Function Flash(simobject As SimObject,
                            durationSeq As Integer, durationFlash As Integer) As Boolean
        Dim nSeqTotal As Integer = durationSeq * 50                 'All time is in milliseconds
        Dim flashStart As Integer = (nSeqTotal Mod 8) * simobject.SeqNum
        nSeqTotal = nTicks_20ms Mod nSeqTotal
        Flash = nSeqTotal >= flashStart AndAlso nSeqTotal <= (flashStart + durationFlash)
    End Function

    'For runways listed in Control.xml, toggle On/Off status of lights
    Friend Sub GetLightChanges()
        'Get date and time of last Control.xml file access
        Dim newControlDtTm As Date                                          'Date and time of Control.xml file
        Dim sAp_Long As String
        Dim sRwy_Id As String
        Dim s As String = ""                                                'If msgbox needed, this is the string content value that went wild
        Dim sPath_Control As String
        Dim i As Integer
        Dim iRwy As Integer
        Dim apTmp As Airport
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim bOn As Boolean

        sPath_Control = Application.StartupPath & "\Control.xml"
        If FileExists(sPath_Control, False) Then
            newControlDtTm = DateTimeStamp(sPath_Control)
            ' dtControl is updated before parsing, so a malformed file is parsed once and not
            ' again until its stamp changes. A stamp equal to Nothing is not treated as a change.
            If Not newControlDtTm.Equals(Nothing) AndAlso Not newControlDtTm.Equals(dtControl) Then
                dtControl = newControlDtTm                                  'Update our last date and time stamp
                Try
                    xmlDoc.Load(sPath_Control)

                    ' Expected layout: the root, then one child per airport with a name attribute,
                    ' Runway children with an id attribute, and a Lights child whose attributes
                    ' hold ON, or any other value for off.
                    For Each parent As System.Xml.XmlNode In xmlDoc.DocumentElement.ChildNodes
                        For Each attrib As System.Xml.XmlAttribute In parent.Attributes
                            ' Any other attribute on an airport element puts its name in s, stops
                            ' all parsing and raises the message below.
                            If attrib.Name.Equals("name", StringComparison.OrdinalIgnoreCase) Then          'So far so good
                                sAp_Long = attrib.Value
                                ' The backward search leaves i at -1 when no airport matches; with
                                ' duplicate names the last entry wins. An unknown airport is
                                ' skipped without a message.
                                For i = (listAirports.Count - 1) To 0 Step -1
                                    If listAirports(i).Name.Equals(sAp_Long, StringComparison.OrdinalIgnoreCase) Then Exit For
                                Next
                                If i < 0 Then Continue For
                                apTmp = listAirports(i)
                                For Each eChild As System.Xml.XmlElement In parent.ChildNodes
                                    If eChild.Name.Equals("Runway", StringComparison.OrdinalIgnoreCase) Then
                                        For Each attribC As System.Xml.XmlAttribute In eChild.Attributes
                                            If attribC.Name.Equals("id", StringComparison.OrdinalIgnoreCase) Then
                                                sRwy_Id = attribC.Value
                                                ' Same backward search; an unknown runway id is
                                                ' skipped without a message.
                                                For iRwy = apTmp.listRunways.Count - 1 To 0 Step -1
                                                    If apTmp.listRunways(iRwy).Name.Equals(sRwy_Id, StringComparison.OrdinalIgnoreCase) Then Exit For
                                                Next
                                                If iRwy >= 0 Then                        'Success for runway
                                                    For Each parentC As System.Xml.XmlNode In eChild.ChildNodes
                                                        If parentC.Name.Equals("Lights", StringComparison.OrdinalIgnoreCase) Then
                                                            For Each attribCP As System.Xml.XmlAttribute In parentC.Attributes
                                                                ' Any value other than ON, in any letter case, means
                                                                ' off.
                                                                bOn = attribCP.Value.Equals("ON", StringComparison.OrdinalIgnoreCase)                  'T or F
                                                                ' ToggleLightsOnOff flips rather than sets, so it is
                                                                ' only called when the wanted state differs. Calling
                                                                ' it every time would invert lights already in the
                                                                ' wanted state. Unknown Lights attribute names are
                                                                ' ignored.
                                                                If attribCP.Name.Equals("approach", StringComparison.OrdinalIgnoreCase) AndAlso bOn <> apTmp.listRunways(iRwy).LightsOn(5) Then
                                                                    ToggleLightsOnOff(i, iRwy, 5)   '5 = Approach
                                                                ElseIf attribCP.Name.Equals("edge", StringComparison.OrdinalIgnoreCase) AndAlso bOn <> apTmp.listRunways(iRwy).LightsOn(1) Then
                                                                    ToggleLightsOnOff(i, iRwy, 1)   '1 = Runway Edge
                                                                ElseIf attribCP.Name.Equals("ctrline", StringComparison.OrdinalIgnoreCase) AndAlso bOn <> apTmp.listRunways(iRwy).LightsOn(2) Then
                                                                    ToggleLightsOnOff(i, iRwy, 2)   '2 = Runway Center Line
                                                                ElseIf attribCP.Name.Equals("threshold", StringComparison.OrdinalIgnoreCase) AndAlso bOn <> apTmp.listRunways(iRwy).LightsOn(3) Then
                                                                    ToggleLightsOnOff(i, iRwy, 3)   '3 = Runway Threshold
                                                                ElseIf attribCP.Name.Equals("tdzone", StringComparison.OrdinalIgnoreCase) AndAlso bOn <> apTmp.listRunways(iRwy).LightsOn(6) Then
                                                                    ToggleLightsOnOff(i, iRwy, 6)   '6 = Touchdown Zone
                                                                ElseIf (attribCP.Name.Equals("papi_vasi", StringComparison.OrdinalIgnoreCase) _
                                                                      Or attribCP.Name.Equals("papi", StringComparison.OrdinalIgnoreCase) _
                                                                      Or attribCP.Name.Equals("vasi", StringComparison.OrdinalIgnoreCase)) AndAlso bOn <> apTmp.listRunways(iRwy).LightsOn(4) Then
                                                                    ToggleLightsOnOff(i, iRwy, 4)   '4 = PAPI, VASI
                                                                End If
                                                            Next
                                                        Else
                                                            s = parentC.Name
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    Else
                                        s = eChild.Name
                                        Exit For
                                    End If
                                Next
                            Else
                                s = attrib.Name
                                Exit For
                            End If
                            ' Once s holds a bad name, these checks leave the outer loops. Changes
                            ' applied before the bad node stay applied.
                            If s <> "" Then Exit For
                        Next
                        If s <> "" Then Exit For
                    Next
                Catch ex As Exception                                               'Errors here aren't catastrophic, run again in the next execution
                    ExMessage("Invalid data/format in", sPath_Control, ex.Message, True)
                End Try
            End If
            ' MsgBox is modal, so this tick waits until it is dismissed.
            If s <> "" Then MsgBox("String """ & s & """ not valid where found in ""Control.xml""")
        End If
    End Sub

    ''' <summary>
    ''' Flips the runway's flag for one light use, then sets (not toggles) Off on every matching
    ''' object, so each one ends up equal to Not LightsOn. Runway names are matched with exact case
    ''' here.
    ''' </summary>
    Private Sub ToggleLightsOnOff(iAP As Integer, iRunway As Integer, iUse As Integer)
        listAirports(iAP).listRunways(iRunway).LightsOn(iUse) = Not listAirports(iAP).listRunways(iRunway).LightsOn(iUse)
        For Each so As SimObject In listSimObjects                          'Find and toggle applicable lights
            If so.Index_AP = iAP AndAlso so.Runway.Equals(listAirports(iAP).listRunways(iRunway).Name) AndAlso so.Use = iUse Then
                so.Off = Not listAirports(iAP).listRunways(iRunway).LightsOn(iUse)
            End If
        Next
    End Sub
End Module
