' Builds the light-object tables from every *.xml file in the XML folder under the startup path.
' Each file's first Airport element is looked up in listAirports by ident, or added to it, and
' gets its position, operating hours and PCL settings from that element. Every SimObject element
' in the file is then parsed into a SimObject tied to that airport, and its runway is added to the
' airport's runway list if new. The objects are sorted into per-category lists by model type. When
' the scan ends, listSimObjects is rebuilt from those lists in a fixed order, the global start/end
' indexes of each category are recorded, and Control.GetLightChanges is called.
Imports System.Xml

Friend Module XML

    Friend Sub GetSimObjects()

        '****************************************************************************************
        '*  Scan XML folder for XML light files                                                 *
        '****************************************************************************************

        Dim rndFlash As New Random()
        ' xmlNodeList, xmlNode, apt, rw and i are reused across files and elements; each is
        ' reassigned before it is read in a new context.
        Dim xmlNodeList As XmlNodeList
        Dim xmldoc As New XmlDocument
        Dim apt As New Airport
        Dim so As SimObject
        Dim bLat, bLon As Boolean
        Dim i, index_AP As Integer
        Dim xmlNode, xmlNode_Model As XmlNode
        Dim rw As New Runway
        ' These buckets collect objects from all files and are only joined into listSimObjects
        ' after the scan, so each category ends up contiguous whatever the file order.
        Dim strobes As New List(Of SimObject)
        Dim approach As New List(Of SimObject)
        Dim papi_vasi As New List(Of SimObject)
        Dim splits As New List(Of SimObject)
        Dim wigwags As New List(Of SimObject)
        Dim beacons As New List(Of SimObject)
        Dim omni As New List(Of SimObject)

        ' With no resolver, loading does not fetch external DTDs or entities referenced by a file.
        xmldoc.XmlResolver = Nothing

        listSimObjects.Clear()

        '  iterate through XML folder
        For Each filespec As String In My.Computer.FileSystem.GetFiles(Application.StartupPath & "\XML", FileIO.SearchOption.SearchTopLevelOnly, "*.xml")
            ' bLat/bLon record, per file, whether the airport's latitude and longitude have been
            ' set, either by the Airport element or by the first Placement.
            bLat = False : bLon = False

            Try
                ' The same XmlDocument is reused; Load replaces whatever the previous file left in
                ' it.
                xmldoc.Load(filespec)

                ' The EVMEREX element must be the very first node of the file; a file whose
                ' FirstChild has another name is passed over without a message.
                If xmldoc.ChildNodes.Count > 0 AndAlso xmldoc.FirstChild.Name.Equals("EVMEREX", StringComparison.OrdinalIgnoreCase) Then
                    '*****************
                    ' EVMEREX SimObjects
                    '*****************

                    xmlNode = xmldoc.FirstChild.FirstChild
                    ' Stays -1 unless the first child is Airport with an ident, in which case the
                    ' file is reported as not an EVMEREX file.
                    index_AP = -1

                    ' Unlike most checks here, this name test is case-sensitive. An empty EVMEREX
                    ' element leaves xmlNode Nothing, so reading Name throws and the Catch below
                    ' ends the whole scan.
                    If xmlNode.Name.Equals("Airport") Then
                        ' get airport
                        For Each xmlRow As XmlAttribute In xmlNode.Attributes
                            If xmlRow.Name.Equals("ident", StringComparison.OrdinalIgnoreCase) Then
                                ' Searches listAirports from the end for a case-sensitive Name
                                ' match; the loop leaves index_AP at -1 when nothing matches.
                                index_AP = listAirports.Count - 1
                                While index_AP >= 0
                                    If listAirports(index_AP).Name.Equals(xmlRow.Value) Then
                                        Exit While
                                    End If
                                    index_AP -= 1
                                End While
                                If index_AP < 0 Then
                                    ' Count taken before Add is the new airport's index: with
                                    ' three airports and no match, index_AP becomes 3 and the new
                                    ' entry lands at 3.
                                    index_AP = listAirports.Count
                                    apt = New Airport
                                    apt.Name = xmlRow.Value
                                    listAirports.Add(apt)
                                End If
                            End If
                        Next

                        ' Lat/lon are read in a second pass so that they land on the resolved
                        ' airport whatever the attribute order.
                        If index_AP >= 0 Then
                            ' get airport lat/lon (if present)
                            For Each xmlRow As XmlAttribute In xmlNode.Attributes
                                If xmlRow.Name.Equals("lat", StringComparison.OrdinalIgnoreCase) Then
                                    ' Like every angle in this routine, the value is multiplied by
                                    ' DEG2RAD before it is stored.
                                    listAirports(index_AP).Lat = GetNumericPos(xmlRow.Value, False) * DEG2RAD
                                    bLat = True
                                ElseIf xmlRow.Name.Equals("lon", StringComparison.OrdinalIgnoreCase) Then
                                    listAirports(index_AP).Lon = GetNumericPos(xmlRow.Value, False) * DEG2RAD
                                    bLon = True
                                End If
                            Next
                        End If
                    End If

                    If index_AP >= 0 Then
                        apt = listAirports(index_AP)
                        ' PosnKnown only ever turns on, and only when this Airport element itself
                        ' gave both lat and lon; positions seeded from placements below never set
                        ' it.
                        apt.PosnKnown = apt.PosnKnown Or (bLat And bLon)

                        ' Only the Airport element's direct children are checked here, and the
                        ' names are matched case-sensitively.
                        For Each xmlElement As XmlNode In xmlNode
                            If xmlElement.Name.Equals("OperatingHours") Then
                                For Each xmlRow As XmlAttribute In xmlElement.Attributes
                                    If xmlRow.Name.Equals("Opens", StringComparison.OrdinalIgnoreCase) Then
                                        ' Integer.Parse throws on non-numeric text, which sends
                                        ' control to the Catch and stops the scan of all later
                                        ' files.
                                        apt.Opens = Integer.Parse(xmlRow.Value)
                                    ElseIf xmlRow.Name.Equals("Closes", StringComparison.OrdinalIgnoreCase) Then
                                        apt.Closes = Integer.Parse(xmlRow.Value)
                                    End If
                                Next
                            ElseIf xmlElement.Name.Equals("PCL") Then
                                For Each xmlRow As XmlAttribute In xmlElement.Attributes
                                    If xmlRow.Name.Equals("Trigger", StringComparison.OrdinalIgnoreCase) Then
                                        apt.PCL_Trigger = xmlRow.Value
                                    ElseIf xmlRow.Name.Equals("Tune", StringComparison.OrdinalIgnoreCase) Then
                                        ' Three zeros are appended to the text as given, e.g.
                                        ' "122.8" becomes "122.8000".
                                        apt.PCL_Tune = xmlRow.Value & "000"
                                    ElseIf xmlRow.Name.Equals("AutoOff", StringComparison.OrdinalIgnoreCase) Then
                                        apt.PCL_AutoOff = Integer.Parse(xmlRow.Value)
                                    End If
                                Next
                            End If
                        Next

                        ' get light models (can be placed in airport or standalone)
                        xmlNodeList = xmldoc.GetElementsByTagName("SimObject")
                        For Each xmlNode_Model In xmlNodeList
                            so = New SimObject
                            ' Reset per element so no value carries over from the previous
                            ' SimObject; Random stays 0 unless a Flash element gives Duration_Seq.
                            so.Index_AP = index_AP
                            so.ID = 0
                            so.Random = 0

                            For Each xmlRow As XmlAttribute In xmlNode_Model.Attributes
                                If xmlRow.Name.Equals("Name", StringComparison.OrdinalIgnoreCase) Then
                                    so.Name = xmlRow.Value
                                End If
                            Next

                            ' parse SimObject
                            For Each xmlNode In xmlNode_Model.ChildNodes

                                If xmlNode.Name.Equals("Runway", StringComparison.OrdinalIgnoreCase) Then
                                    ' get RW
                                    For Each xmlRow As XmlAttribute In xmlNode.Attributes
                                        If xmlRow.Name.Equals("ID", StringComparison.OrdinalIgnoreCase) Then
                                            so.Runway = xmlRow.Value
                                            ' An empty ID leaves so.Runway empty and adds nothing;
                                            ' otherwise a runway is appended to apt.listRunways
                                            ' only when no case-sensitive name match exists.
                                            If so.Runway <> "" Then
                                                i = apt.listRunways.Count - 1
                                                While i >= 0
                                                    If apt.listRunways(i).Name.Equals(so.Runway) Then
                                                        Exit While
                                                    End If
                                                    i -= 1
                                                End While
                                                If i < 0 Then
                                                    rw = New Runway
                                                    rw.Name = so.Runway
                                                    apt.listRunways.Add(rw)
                                                End If
                                            End If
                                        ElseIf xmlRow.Name.Equals("Use", StringComparison.OrdinalIgnoreCase) Then
                                            ' get use 
                                            i = aUse.Count - 1
                                            While i >= 0
                                                If aUse(i).Equals(xmlRow.Value, StringComparison.OrdinalIgnoreCase) Then
                                                    Exit While
                                                End If
                                                i -= 1
                                            End While
                                            ' Case-insensitive lookup in aUse; an unknown value
                                            ' leaves the index at -1.
                                            so.Use = i
                                        End If
                                    Next

                                ElseIf xmlNode.Name.Equals("Placement", StringComparison.OrdinalIgnoreCase) Then

                                    ' get position inc lat/lon/hdg
                                    For Each xmlRow As XmlAttribute In xmlNode.Attributes
                                        If xmlRow.Name.Equals("Lat", StringComparison.OrdinalIgnoreCase) Then
                                            so.Lat = GetNumericPos(xmlRow.Value, False) * DEG2RAD
                                            ' The first placement in a file seeds the airport
                                            ' position only when the airport's position is not
                                            ' already known. Because PosnKnown stays false, a
                                            ' later file can seed it again.
                                            If bLat = False AndAlso listAirports(index_AP).PosnKnown = False Then
                                                listAirports(index_AP).Lat = so.Lat
                                                bLat = True
                                            End If
                                        ElseIf xmlRow.Name.Equals("Lon", StringComparison.OrdinalIgnoreCase) Then
                                            so.Lon = GetNumericPos(xmlRow.Value, False) * DEG2RAD
                                            If bLon = False AndAlso listAirports(index_AP).PosnKnown = False Then
                                                listAirports(index_AP).Lon = so.Lon
                                                bLon = True
                                            End If
                                        ElseIf xmlRow.Name.Equals("Alt", StringComparison.OrdinalIgnoreCase) Then
                                            ' A trailing F means feet; a trailing M or no suffix
                                            ' means metres.
                                            Dim bFeet As Boolean = xmlRow.Value.EndsWith("F", StringComparison.OrdinalIgnoreCase)
                                            If bFeet Or xmlRow.Value.EndsWith("M", StringComparison.OrdinalIgnoreCase) Then
                                                ' The suffix is stripped from the attribute itself;
                                                ' the document is never saved, and the next Load
                                                ' replaces it.
                                                xmlRow.Value = xmlRow.Value.Substring(0, xmlRow.Value.Length - 1)
                                            End If
                                            Single.TryParse(xmlRow.Value, so.Alt_F)
                                            If bFeet = False Then
                                                ' Metres to feet: "30M" gives 30 * 3.28083 = 98.42,
                                                ' while "100F" stays 100. If TryParse fails, Alt_F
                                                ' is 0 either way.
                                                so.Alt_F *= 3.28083F
                                            End If
                                        ElseIf xmlRow.Name.Equals("AGL", StringComparison.OrdinalIgnoreCase) Then
                                            ' Only the text "True" (any case) yields True; every
                                            ' other value yields False.
                                            so.AGL = xmlRow.Value.Equals("True", StringComparison.OrdinalIgnoreCase)
                                        ElseIf xmlRow.Name.Equals("Hdg", StringComparison.OrdinalIgnoreCase) Then
                                            Single.TryParse(xmlRow.Value, so.Hdg)
                                            so.Hdg *= CSng(DEG2RAD)
                                        End If
                                    Next

                                ElseIf xmlNode.Name.Equals("Model", StringComparison.OrdinalIgnoreCase) Then

                                    ' get light model
                                    For Each xmlRow As XmlAttribute In xmlNode.Attributes
                                        If xmlRow.Name.Equals("SimTitle", StringComparison.OrdinalIgnoreCase) Then
                                            so.Title = xmlRow.Value
                                        ElseIf xmlRow.Name.Equals("Type", StringComparison.OrdinalIgnoreCase) Then
                                            ' Type becomes the case-insensitive index in
                                            ' aModelType, or -1 when the name is not listed; this
                                            ' index drives the bucket choice below.
                                            i = aModelType.Count - 1
                                            While i >= 0
                                                If xmlRow.Value.Equals(aModelType(i), StringComparison.OrdinalIgnoreCase) Then
                                                    Exit While
                                                End If
                                                i -= 1
                                            End While
                                            so.Type = i
                                        End If
                                    Next

                                    For Each xmlNode_Model_Prop As XmlNode In xmlNode.ChildNodes
                                        If xmlNode_Model_Prop.Name.Equals("ConditionalVisibility", StringComparison.OrdinalIgnoreCase) Then

                                            ' get visibility
                                            For Each xmlRow As XmlAttribute In xmlNode_Model_Prop.Attributes
                                                If xmlRow.Name.Equals("Heading", StringComparison.OrdinalIgnoreCase) Then
                                                    Single.TryParse(xmlRow.Value, so.Facing)
                                                    so.Facing *= CSng(DEG2RAD)
                                                    ' Wraps the scaled heading into the signed range,
                                                    ' e.g. a scaled value of 4.712 becomes 4.712 - 6.283
                                                    ' = -1.571.
                                                    If so.Facing > Math.PI Then
                                                        so.Facing -= CSng(TWO_PI)
                                                    End If
                                                ElseIf xmlRow.Name.Equals("Spread_H", StringComparison.OrdinalIgnoreCase) Then
                                                    Single.TryParse(xmlRow.Value, so.Spread_H)
                                                    so.Spread_H *= CSng(DEG2RAD)
                                                ElseIf xmlRow.Name.Equals("Spread_V", StringComparison.OrdinalIgnoreCase) Then
                                                    Single.TryParse(xmlRow.Value, so.Spread_V)
                                                    ' Spread_V is stored as a tangent rather than an
                                                    ' angle. The 90 test applies to the unscaled
                                                    ' attribute value, and anything at or above it is
                                                    ' stored as 1.0.
                                                    If so.Spread_V < 90 Then
                                                        so.Spread_V = Math.Tan(so.Spread_V * DEG2RAD)
                                                    Else
                                                        so.Spread_V = 1.0F
                                                    End If
                                                ElseIf xmlRow.Name.Equals("AlwaysOn", StringComparison.OrdinalIgnoreCase) Then
                                                    ' CBool throws on text it cannot convert, which
                                                    ' reaches the Catch and ends the scan.
                                                    so.AlwaysOn = CBool(xmlRow.Value)
                                                ElseIf xmlRow.Name.Equals("PCL", StringComparison.OrdinalIgnoreCase) Then
                                                    so.PCL = CBool(xmlRow.Value)
                                                End If
                                            Next

                                        ElseIf xmlNode_Model_Prop.Name.Equals("Flash", StringComparison.OrdinalIgnoreCase) Then

                                            ' get flash
                                            For Each xmlRow As XmlAttribute In xmlNode_Model_Prop.Attributes
                                                If xmlRow.Name.Equals("Duration_Seq", StringComparison.OrdinalIgnoreCase) Then
                                                    Integer.TryParse(xmlRow.Value, so.Duration_Seq)
                                                    ' Integer division by 1000 sets the bound: 2500
                                                    ' gives Next(2), so Random is 0 or 1. Values under
                                                    ' 1000 give Next(0), which returns 0. One Random
                                                    ' instance serves every object.
                                                    so.Random = rndFlash.Next(so.Duration_Seq \ 1000)
                                                ElseIf xmlRow.Name.Equals("Duration_Flash", StringComparison.OrdinalIgnoreCase) Then
                                                    Integer.TryParse(xmlRow.Value, so.Duration_Flash)
                                                ElseIf xmlRow.Name.Equals("Flashes", StringComparison.OrdinalIgnoreCase) Then
                                                    Integer.TryParse(xmlRow.Value, so.Flashes)
                                                ElseIf xmlRow.Name.Equals("SeqNum", StringComparison.OrdinalIgnoreCase) Then
                                                    Integer.TryParse(xmlRow.Value, so.SeqNum)
                                                ElseIf xmlRow.Name.Equals("Seed", StringComparison.OrdinalIgnoreCase) Then
                                                    Integer.TryParse(xmlRow.Value, so.Seed)
                                                ElseIf xmlRow.Name.Equals("Beacon_Strobes", StringComparison.OrdinalIgnoreCase) Then
                                                    Integer.TryParse(xmlRow.Value, so.Beacon_Strobe_Freq)
                                                End If
                                            Next

                                        ElseIf xmlNode_Model_Prop.Name.Equals("PAPI_VASI", StringComparison.OrdinalIgnoreCase) Then
                                            For Each xmlRow As XmlAttribute In xmlNode_Model_Prop.Attributes
                                                If xmlRow.Name.Equals("Slope", StringComparison.OrdinalIgnoreCase) Then
                                                    Single.TryParse(xmlRow.Value, so.GlideSlope)
                                                    so.GlideSlope *= CSng(DEG2RAD)
                                                ElseIf xmlRow.Name.Equals("Type", StringComparison.OrdinalIgnoreCase) Then
                                                    so.GSType = xmlRow.Value
                                                End If
                                                ' get GS1 tangent
                                                so.Tan_GS1 = Math.Tan(so.GlideSlope)
                                            Next

                                        End If
                                    Next

                                End If

                            Next

                            ' add sim object to correct list
                            If so.Title <> "" And so.Type <> 0 Then
                                ' Type indexes map to buckets: 1 omni, 2 splits, 3–4 approach, 5
                                ' PAPI/VASI, 6–7 strobes, 8 wigwags, 9–10 beacons.
                                Select Case so.Type
                                    Case 1
                                        omni.Add(so)
                                    Case 2
                                        splits.Add(so)
                                    Case 3, 4
                                        approach.Add(so)
                                    Case 6, 7
                                        strobes.Add(so)
                                    Case 5
                                        papi_vasi.Add(so)
                                    Case 8
                                        wigwags.Add(so)
                                    Case 9, 10
                                        beacons.Add(so)
                                End Select
                            End If
                        Next

                    Else
                        ' Reached when index_AP stayed -1, i.e. the first child is not Airport or
                        ' has no ident attribute; no SimObjects are read from such a file.
                        MsgBox(Chr(34) & filespec & Chr(34) & " does not appear to be an EVMEREX SimObjects XML file.")
                    End If
                End If

            Catch ex As Exception
                ' Load and parse errors land here, including Parse and CBool failures and a
                ' missing element.
                MsgBox("Unable to load " & filespec & vbNewLine & vbNewLine & ex.Message)
                ' The jump leaves the file loop, so later files are not scanned, but objects
                ' collected so far are still published below.
                GoTo LoadCompleted
            End Try
        Next

LoadCompleted:
        ' Cleared again so the list holds only this scan's objects, laid out as consecutive
        ' category blocks.
        listSimObjects.Clear()

        iSimObjects_Split_Start = 0
        listSimObjects.AddRange(splits)
        ' Each End is Count - 1 after its AddRange, so an empty category has End = Start - 1. For
        ' example, with 3 splits and no approach objects, the split range is 0..2 and the approach
        ' range has Start 3 and End 2.
        iSimObjects_Split_End = listSimObjects.Count - 1

        ' The block order here (splits, approach, strobes, PAPI, wigwags, beacons, omni) differs
        ' from the type numbering. Code that indexes listSimObjects relies on these Start/End
        ' globals rather than on the type numbers.
        iSimObjects_Approach_Start = listSimObjects.Count
        listSimObjects.AddRange(approach)
        iSimObjects_Approach_End = listSimObjects.Count - 1

        iSimObjects_Strobe_Start = listSimObjects.Count
        listSimObjects.AddRange(strobes)
        iSimObjects_Strobe_End = listSimObjects.Count - 1

        iSimObjects_PAPI_Start = listSimObjects.Count
        listSimObjects.AddRange(papi_vasi)
        iSimObjects_PAPI_End = listSimObjects.Count - 1

        iSimObjects_Wigwag_Start = listSimObjects.Count
        listSimObjects.AddRange(wigwags)
        iSimObjects_Wigwag_End = listSimObjects.Count - 1

        iSimObjects_Beacon_Start = listSimObjects.Count
        listSimObjects.AddRange(beacons)
        iSimObjects_Beacon_End = listSimObjects.Count - 1

        iSimObjects_Omni_Start = listSimObjects.Count
        listSimObjects.AddRange(omni)
        iSimObjects_Omni_End = listSimObjects.Count - 1

        ' Called last, after every category range index has been assigned.
        Control.GetLightChanges()

    End Sub

End Module
