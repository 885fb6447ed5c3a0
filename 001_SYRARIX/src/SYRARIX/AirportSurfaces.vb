Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Math
Imports System.Xml

Namespace SYRARIX

Module AirportSurfaces

    Private fFSver As Integer ' source version No. of BGL file
    ''' <summary>
    ''' Main process to extract surface definitions from airport database
    ''' </summary>
    ''' <param name="sPath_File">Path name for data file</param>
    ''' <param name="sICAO">Airport ICAO code</param>
    ''' <returns>Success flag; False if airport not found</returns>
    ''' <remarks></remarks>
  Friend Function GetAirportOutlines(ByVal sPath_File As String, ByVal sICAO As String) As Boolean
    ' Kept for the not-found message, because sICAO is overwritten below.
    Dim sSaveICAO As String = sICAO

    'initialise
    ClearAllAirportData()

    'extract airport from database
    If Path.GetExtension(sPath_File).ToUpper.Equals(".XML") Then ' xml file
      sICAO = ExtractAirport_xml(sPath_File, sICAO)

    Else ' bgl file
      If sICAO = "" Then sICAO = GetAirportICAOinFile(sPath_File) ' But NB can't be a .bgl file from PMDGNavData
      ' A result of zero or less from GetAirportData means the airport was not found.
      If GetAirportData(sPath_File, sICAO, AddressOf ExtractAirport_bgl, Nothing, Nothing, Nothing) <= 0 _
      Then sICAO = "" 'not found
    End If

    If sICAO <> "" Then 'we have found the selected airport in the specified file
      ' Takes the ident the file produced, which may differ from the one requested.
      sAirport_ICAO = sICAO ' sICAO may have been blanked/disambiguated

      ' The airport needs at least one runway or apron, or at least two taxiway links; otherwise
      ' it is treated as empty.
      If listRunways.Count > 0 Or listAprons.Count > 0 Or listTwyLinks.Count > 1 Then ' no toilet seats or other rubbish
        'and we have data
        MakeApronSurfaces()
        MakeRwySurfaces()
        MakeTaxiways(False)

      Else
        MsgBox($"File ""{sPath_File}"" appears to contain no useable data for ICAO code ""{sICAO}"".")
        sICAO = ""
      End If

    Else
      MsgBox($"ICAO code ""{sSaveICAO}"" not found in file ""{sPath_File}"".")
    End If

    GetAirportOutlines = (sICAO <> "") '<-> Airport found(True)
  End Function
  ''' <summary>
  ''' Clear all data
  ''' </summary>
  ''' <remarks></remarks>
  Friend Sub ClearAllAirportData()

    listSurfaces.Clear()

    listRunways.Clear()
    listParking.Clear()
    listTwyLinks.Clear()
    listTwyNames.Clear()
    listTwyPts.Clear()
    listAprons.Clear()
    listApronEdgeLights.Clear()

    ' Extremes start inverted so that the first value passed to UpdateSurfaceMaxMins replaces
    ' them.
    nLat_Max_AP = Double.MinValue
    nLat_Min_AP = Double.MaxValue
    nLon_Max_AP = Double.MinValue
    nLon_Min_AP = Double.MaxValue
  End Sub
  Friend Function MakeRwySurfaceName(ByRef rwy As Runway) As String

    Return $"{rwy.Name_Pri}/{rwy.Name_Sec}"
  End Function
  ''' <summary>
  ''' Construct surface objects for runways
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub MakeRwySurfaces()
    Dim rwy As Runway
    Dim Surface As Surface
    Dim pos As LatLon = New LatLon
    For r = 0 To listRunways.Count - 1
      Surface = New Surface
      Surface.Type = SurfaceType.rwy
      Surface.Name = MakeRwySurfaceName(listRunways(r))
      ' CtrLine, Edge_L and Edge_R are appended to, so the indexes 0 and 1 used below assume they
      ' start empty for each runway.
      rwy = listRunways(r)

      'define centreline positions
      PositionFromDistAndHeading(rwy.Posn_Ctr, -rwy.Length / 2, rwy.Heading, pos)
      ' DeepCopy is needed because pos is reused for every computed position.
      rwy.CtrLine.Add(pos.DeepCopy) 'Pri threshold
      PositionFromDistAndHeading(rwy.Posn_Ctr, rwy.Length / 2, rwy.Heading, pos)
      rwy.CtrLine.Add(pos.DeepCopy) 'Sec threshold

      'define end postions
      PositionFromDistAndHeading(rwy.CtrLine(0), rwy.Width / 2, rwy.Heading - 90, rwy.Posn_Threshold_Pri(0))
      PositionFromDistAndHeading(rwy.CtrLine(0), rwy.Width / 2, rwy.Heading + 90, rwy.Posn_Threshold_Pri(1))
      PositionFromDistAndHeading(rwy.CtrLine(1), rwy.Width / 2, rwy.Heading + 90, rwy.Posn_Threshold_Sec(0))
      PositionFromDistAndHeading(rwy.CtrLine(1), rwy.Width / 2, rwy.Heading - 90, rwy.Posn_Threshold_Sec(1))

      ' Corners are ordered Heading-90 side Pri then Sec, followed by the Heading+90 side Pri then
      ' Sec.
      rwy.Corners(0) = rwy.Posn_Threshold_Pri(0)
      rwy.Corners(1) = rwy.Posn_Threshold_Sec(1)
      rwy.Corners(2) = rwy.Posn_Threshold_Pri(1)
      rwy.Corners(3) = rwy.Posn_Threshold_Sec(0)

      'define centreline chevron point positions
      PositionFromDistAndHeading(rwy.CtrLine(0), rwy.Width * 0.75, rwy.Heading, rwy.Posn_Chevron(1))
      PositionFromDistAndHeading(rwy.Posn_Chevron(1), rwy.Width / 2, rwy.Heading + 135, rwy.Posn_Chevron(0))
      PositionFromDistAndHeading(rwy.Posn_Chevron(0), rwy.Width * 0.707, rwy.Heading - 90, rwy.Posn_Chevron(2))

      'displaced thresholds
      If rwy.Displaced_Length_Pri > 0 Then
        ' Each displaced threshold is measured inward from its end: along Heading for Pri and
        ' along Heading+180 for Sec.
        PositionFromDistAndHeading(rwy.Posn_Threshold_Pri(0), rwy.Displaced_Length_Pri, rwy.Heading, rwy.Posn_Displaced_Pri(0))
        PositionFromDistAndHeading(rwy.Posn_Threshold_Pri(1), rwy.Displaced_Length_Pri, rwy.Heading, rwy.Posn_Displaced_Pri(1))
      End If
      If rwy.Displaced_Length_Sec > 0 Then
        PositionFromDistAndHeading(rwy.Posn_Threshold_Sec(0), rwy.Displaced_Length_Sec, rwy.Heading + 180, rwy.Posn_Displaced_Sec(0))
        PositionFromDistAndHeading(rwy.Posn_Threshold_Sec(1), rwy.Displaced_Length_Sec, rwy.Heading + 180, rwy.Posn_Displaced_Sec(1))
      End If

      'create rwy outline: left edge
      rwy.Edge_L.Add(rwy.Posn_Threshold_Pri(0).DeepCopy)
      rwy.Edge_L.Add(rwy.Posn_Threshold_Sec(1).DeepCopy)
      rwy.Edge_R.Add(rwy.Posn_Threshold_Pri(1).DeepCopy)
      rwy.Edge_R.Add(rwy.Posn_Threshold_Sec(0).DeepCopy)

      'overruns
      If rwy.Overrun_Length_Pri > 0 Then AddRwyOverrun(rwy, True)
      If rwy.Overrun_Length_Sec > 0 Then AddRwyOverrun(rwy, False)

      Edges2Outline(rwy.Edge_L, rwy.Edge_R, rwy.Outline)

      ' The segment index is the runway index; GetRunway and GetSurfaceBounds_Rwy rely on it.
      Surface.Segments.Add(New Segment(r))
      GetSurfaceBounds_Rwy(Surface)
      listSurfaces.Add(Surface)
      ' DoEvents lets other UI handlers run while the runways are still being built.
      Application.DoEvents()
    Next
  End Sub
  Private Sub AddRwyOverrun(ByRef rwy As Runway, ByVal bPri As Boolean)
    Dim tdx As Integer, ndx As Integer, hdg As Double
    Dim Length As Double, Width As Double
    Dim lp1 As LatLon = New LatLon
    Dim lp2 As LatLon = New LatLon
    Dim lp3 As LatLon = New LatLon

    ' The Pri overrun starts from CtrLine(1) and runs along Heading. The Sec overrun starts from
    ' CtrLine(0) and runs along Heading+180.
    If bPri Then
      tdx = 3 : ndx = 1
      hdg = rwy.Heading
      Length = rwy.Overrun_Length_Pri
      Width = rwy.Overrun_Width_Pri
    Else
      tdx = 1 : ndx = 0
      hdg = rwy.Heading + 180
      Length = rwy.Overrun_Length_Sec
      Width = rwy.Overrun_Width_Sec
    End If

    'left
    PositionFromDistAndHeading(rwy.CtrLine(ndx), Width / 2, rwy.Heading - 90, lp1)
    PositionFromDistAndHeading(lp1, Length, hdg, lp2)
    If bPri Then
      rwy.Edge_L.Add(lp1.DeepCopy)
      rwy.Edge_L.Add(lp2.DeepCopy)
    Else
      ' Inserting lp1 and then lp2 at index 0 leaves lp2, lp1 at the front, so the edge runs from
      ' the far end towards the runway.
      rwy.Edge_L.Insert(0, lp1.DeepCopy)
      rwy.Edge_L.Insert(0, lp2.DeepCopy)
    End If
    'right
    PositionFromDistAndHeading(rwy.CtrLine(ndx), Width / 2, rwy.Heading + 90, lp1)
    PositionFromDistAndHeading(lp1, Length, hdg, lp2)
    If bPri Then
      rwy.Edge_R.Add(lp1.DeepCopy)
      rwy.Edge_R.Add(lp2.DeepCopy)
    Else
      rwy.Edge_R.Insert(0, lp1.DeepCopy)
      rwy.Edge_R.Insert(0, lp2.DeepCopy)
    End If

  End Sub
  ''' <summary>
  ''' Get runway for a surface name
  ''' </summary>
  ''' <param name="surfaceRef">Surface name</param>
  ''' <returns>Runway</returns>
  Friend Function GetRunway(ByVal surfaceRef As String) As Runway

    For Each surface In listSurfaces 'each surface
      If surface.Type = SurfaceType.rwy AndAlso surface.Name.Equals(surfaceRef) _
      Then
        ' Segments(0).Index holds the runway index set in MakeRwySurfaces.
        Return listRunways(surface.Segments(0).Index)
      End If
    Next ' each surface

    Return Nothing
  End Function
  ''' <summary>
  ''' Get the runway that a taxiway link is linking to or from
  ''' </summary>
  ''' <param name="link">Twy link</param>
  ''' <returns>Runway</returns>
  Friend Function RunwayForLink(ByRef link As TwyLink) As Runway
    Dim rx As Integer
    Dim id As String = link.Name
    For rx = listRunways.Count - 1 To 0 Step -1
      If listRunways.Item(rx).Name_Pri.Equals(id) _
      Or listRunways(rx).Name_Sec.Equals(id) Then
        Exit For
      End If
    Next

    ' A Step -1 loop that finishes without Exit For leaves rx at -1. Searching backward, the
    ' highest-index runway whose either end matches wins.
    If rx >= 0 Then
      Return listRunways.Item(rx)
    End If

    Return Nothing
  End Function
  ''' <summary>
  ''' Return the centre point of a threshold
  ''' </summary>
  ''' <param name="rwy">Runway</param>
  ''' <returns>Threshold centre position</returns>
  Friend Function ThresholdPosn_C(rwy As Runway, ByVal bPri As Boolean) _
  As LatLon
    If bPri Then
      Return New LatLon((rwy.Posn_Threshold_Pri(0).Lat + rwy.Posn_Threshold_Pri(1).Lat) / 2, _
               (rwy.Posn_Threshold_Pri(0).Lon + rwy.Posn_Threshold_Pri(1).Lon) / 2)
    Else
      Return New LatLon((rwy.Posn_Threshold_Sec(0).Lat + rwy.Posn_Threshold_Sec(1).Lat) / 2, _
               (rwy.Posn_Threshold_Sec(0).Lon + rwy.Posn_Threshold_Sec(1).Lon) / 2)
    End If

  End Function
  ''' <summary>
  '''  Construct surface objects for aprons
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub MakeApronSurfaces()
    Dim surface As New Surface
    surface.Type = SurfaceType.apr
    surface.Name = "Aprons"

    For r = 0 To listAprons.Count - 1
      surface.Segments.Add(New Segment(r))
      Application.DoEvents()
    Next
    GetSurfaceBounds_Aprons(surface)
    listSurfaces.Add(surface)
  End Sub
  ''' <summary>
  ''' Check if strip is for runway
  ''' </summary>
  ''' <param name="strip">Definition of strip</param>
  ''' <returns>Result</returns>
  ''' <remarks></remarks>
  Friend Function IsRwyStrip(ByRef strip As Strip) As Boolean
    ' These range tests rely on StripType values lying contiguously in the order shown; inserting
    ' an enum member inside a range changes the result.
    Return (strip.Type >= StripType.Rwy_Ctr_Hd And strip.Type <= StripType.Rwy_Ctr_Mkd)
  End Function
  ''' <summary>
  ''' Check if strip is for barrier
  ''' </summary>
  ''' <param name="strip">Definition of strip</param>
  ''' <returns>Result</returns>
  ''' <remarks></remarks>
  Friend Function IsBarStrip(ByRef strip As Strip) As Boolean
    Return (strip.Type >= StripType.Bar_Debrief And strip.Type <= StripType.Bar_Visual)
  End Function
  ''' <summary>
  ''' Check if strip is for PAPI or VASI
  ''' </summary>
  ''' <param name="strip">Definition of strip</param>
  ''' <returns>Result</returns>
  ''' <remarks></remarks>
  Friend Function IsPVStrip(ByRef strip As Strip) As Boolean
    Return (strip.Type = StripType.PAPI)
  End Function
  ''' <summary>
  ''' Check if strip is for approach
  ''' </summary>
  ''' <param name="strip">Definition of strip</param>
  ''' <returns>Result</returns>
  ''' <remarks></remarks>
  Friend Function IsAppStrip(ByRef strip As Strip) As Boolean
    Return (strip.Type >= StripType.Alignment_Bars And strip.Type <= StripType.Sequence_Flashers)
  End Function
  ''' <summary>
  ''' Check if strip is curved etc
  ''' </summary>
  ''' <param name="strip">Definition of strip</param>
  ''' <returns>Result</returns>
  ''' <remarks></remarks>
  Friend Function IsLineStrip(ByRef strip As Strip) As Boolean
    ' Every type from Twy_Ctr_Mkd onward counts.
    Return (strip.Type >= StripType.Twy_Ctr_Mkd)
  End Function
  ''' <summary>
  ''' Check if strip is for taxiway
  ''' </summary>
  ''' <param name="strip">Definition of strip</param>
  ''' <returns>Result</returns>
  ''' <remarks></remarks>
  Friend Function IsTwyStrip(ByRef strip As Strip) As Boolean
    Return (strip.Type >= StripType.Twy_Hd_Mkd And strip.Type <= StripType.Twy_Angle_Mkd)
  End Function
  ''' <summary>
  ''' Get the strip's surface index
  ''' </summary>
  ''' <param name="iStrip">Strip index</param>
  ''' <returns>Surface index</returns>
  ''' <remarks></remarks>
  Friend Function SurfaceFromStrip(ByVal iStrip As Integer) As Integer
    Dim surfaceRef As String = listStrips(iStrip).SurfaceRef
    Dim sx As Integer
    For sx = listSurfaces.Count - 1 To 0 Step -1
      If listSurfaces(sx).Name.Equals(surfaceRef) Then Exit For
    Next

    ' Returns -1 when no surface has that name.
    Return sx
  End Function
  Friend Function IsTwySurface(ByVal iSurface As Integer) As Boolean
    ' -1 from SurfaceFromStrip means not found and is never treated as a taxiway.
    If iSurface < 0 Then Return False
    Return Not (listSurfaces(iSurface).Type = SurfaceType.rwy _
            Or listSurfaces(iSurface).Type = SurfaceType.RwyEnds _
            Or listSurfaces(iSurface).Type = SurfaceType.apr _
            Or listSurfaces(iSurface).Type = SurfaceType.park)
  End Function
  Friend Function TwySurfaceName(ByRef surface As Surface) As String
    If surface.Type = SurfaceType.RwyEnds Then
      Return listTwyLinks(surface.Segments(0).Index).Name
    Else
      ' Named from the first segment's start point to the last segment's end point, for example
      ' "12->47".
      Return _
      listTwyLinks(surface.Segments(0).Index).ID_Start.ToString &
         "->" &
         listTwyLinks(surface.Segments(surface.Segments.Count - 1).Index).ID_End.ToString

    End If
  End Function
  ''' <summary>
  ''' Change strip/surface for taxiway from Strip/Surface to Edited
  ''' </summary>
  ''' <param name="istrip">Strip index</param>
  ''' <remarks></remarks>
  Friend Sub MakeEditedTwy(ByVal istrip As Integer)
    Dim strip As Strip = listStrips(istrip)
    Dim flagbits As Integer
    Dim isurface As Integer
    Dim segment As Segment

    'set bitflag to indicate edited
    If strip.Type = StripType.Twy_Angle_unMkd Then
      flagbits = TwyLinkFlags.rev
    ElseIf strip.Type = StripType.Twy_Hold_unMkd Then
      flagbits = TwyLinkFlags.bar
    Else
      flagbits = TwyLinkFlags.edited
    End If

    ' The chosen bit is cleared, not set, on every link of the strip's surface. The strip type is
    ' changed even when no surface is found.
    isurface = SurfaceFromStrip(istrip) 'Find surface
    If isurface >= 0 Then
      For Each segment In listSurfaces(isurface).Segments
        listTwyLinks(segment.Index).Flags = listTwyLinks(segment.Index).Flags And Not (flagbits)
      Next segment
    End If

    strip.Type = StripType.Twy_TW_Edited

  End Sub
  ''' <summary>
  ''' Find the max and min extremities for a runway surface
  ''' </summary>
  ''' <param name="surface">Runway surface definition</param>
  ''' <remarks></remarks>
  Private Sub GetSurfaceBounds_Rwy(ByRef surface As Surface)
    Dim segment As Segment = surface.Segments(0)
    Dim rwy As Runway = listRunways(segment.Index)

    ' Only the four threshold corners are taken, not the overrun points in the outline.
    segment.Lat_Max = Math.Max(rwy.Posn_Threshold_Pri(0).Lat, _
           Math.Max(rwy.Posn_Threshold_Pri(1).Lat, _
              Math.Max(rwy.Posn_Threshold_Sec(0).Lat, rwy.Posn_Threshold_Sec(1).Lat)))
    segment.Lat_Min = Math.Min(rwy.Posn_Threshold_Pri(0).Lat, _
           Math.Min(rwy.Posn_Threshold_Pri(1).Lat, _
              Math.Min(rwy.Posn_Threshold_Sec(0).Lat, rwy.Posn_Threshold_Sec(1).Lat)))
    segment.Lon_Max = Math.Max(rwy.Posn_Threshold_Pri(0).Lon, _
           Math.Max(rwy.Posn_Threshold_Pri(1).Lon, _
              Math.Max(rwy.Posn_Threshold_Sec(0).Lon, rwy.Posn_Threshold_Sec(1).Lon)))
    segment.Lon_Min = Math.Min(rwy.Posn_Threshold_Pri(0).Lon, _
           Math.Min(rwy.Posn_Threshold_Pri(1).Lon, _
              Math.Min(rwy.Posn_Threshold_Sec(0).Lon, rwy.Posn_Threshold_Sec(1).Lon)))

    UpdateSurfaceMaxMins(surface, segment)

  End Sub
  ''' <summary>
  ''' Find the max and min extremities for a taxiway surface
  ''' </summary>
  ''' <param name="surface">Taxiway surface definition</param>
  ''' <remarks></remarks>
  Friend Sub GetSurfaceBounds_Twy(ByRef surface As Surface)

    Dim link As TwyLink
    For Each segment In surface.Segments
      link = listTwyLinks(segment.Index)
      segment.Lat_Max = Math.Max(link.Corners(0).Lat, _
             Math.Max(link.Corners(1).Lat, _
                Math.Max(link.Corners(2).Lat, link.Corners(3).Lat)))
      segment.Lat_Min = Math.Min(link.Corners(0).Lat, _
             Math.Min(link.Corners(1).Lat, _
                Math.Min(link.Corners(2).Lat, link.Corners(3).Lat)))
      segment.Lon_Max = Math.Max(link.Corners(0).Lon, _
             Math.Max(link.Corners(1).Lon, _
                Math.Max(link.Corners(2).Lon, link.Corners(3).Lon)))
      segment.Lon_Min = Math.Min(link.Corners(0).Lon, _
             Math.Min(link.Corners(1).Lon, _
                Math.Min(link.Corners(2).Lon, link.Corners(3).Lon)))

      If segment.Lat_Min = 0 Then link = link

      UpdateSurfaceMaxMins(surface, segment)
    Next
  End Sub
  ''' <summary>
  ''' Find the max and min extremities for an apron surface
  ''' </summary>
  ''' <param name="surface">Apron surface definition</param>
  ''' <remarks></remarks>
  Private Sub GetSurfaceBounds_Aprons(ByRef surface As Surface)
    Dim outline As List(Of LatLon)

    For Each segment In surface.Segments
      outline = listAprons(segment.Index).Outline
      For Each pos In outline
        If pos.Lat > segment.Lat_Max Then segment.Lat_Max = pos.Lat
        If pos.Lat < segment.Lat_Min Then segment.Lat_Min = pos.Lat
        If pos.Lon > segment.Lon_Max Then segment.Lon_Max = pos.Lon
        If pos.Lon < segment.Lon_Min Then segment.Lon_Min = pos.Lon
      Next
      UpdateSurfaceMaxMins(surface, segment)
    Next
  End Sub
  ''' <summary>
  ''' Maintain running maximum/minimum extents
  ''' </summary>
  ''' <param name="surface">Surface definition</param>
  ''' <param name="segment">Current segment</param>
  ''' <remarks></remarks>
    Friend Sub UpdateSurfaceMaxMins(ByRef surface As Surface, ByRef segment As Segment)

        If segment.Lat_Max > surface.Lat_Max Then
            surface.Lat_Max = segment.Lat_Max
            ' Airport extents are checked only when a surface extent grows. Since the airport
            ' extent always contains every surface extent, no value is missed.
            If segment.Lat_Max > nLat_Max_AP Then nLat_Max_AP = segment.Lat_Max
        End If
        If segment.Lat_Min < surface.Lat_Min Then
            surface.Lat_Min = segment.Lat_Min
            If segment.Lat_Min < nLat_Min_AP Then nLat_Min_AP = segment.Lat_Min
        End If
        If segment.Lon_Max > surface.Lon_Max Then
            surface.Lon_Max = segment.Lon_Max
            If segment.Lon_Max > nLon_Max_AP Then nLon_Max_AP = segment.Lon_Max
        End If
        If segment.Lon_Min < surface.Lon_Min Then
            surface.Lon_Min = segment.Lon_Min
            If segment.Lon_Min < nLon_Min_AP Then nLon_Min_AP = segment.Lon_Min
        End If

    End Sub
    ''' <summary>
    ''' Find the bounding box for all placements in the strips after make-up
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub GetDataBounds()
        ' With no placements at all, each maximum stays below its minimum.
        nLat_Max_Data = -90
        nLat_Min_Data = 90
        nLon_Max_Data = -180
        nLon_Min_Data = 180
        For Each strip In listStrips
            For Each placement In strip.Placements
                If placement.Posn.Lat > nLat_Max_Data Then nLat_Max_Data = placement.Posn.Lat
                If placement.Posn.Lat < nLat_Min_Data Then nLat_Min_Data = placement.Posn.Lat
                If placement.Posn.Lon > nLon_Max_Data Then nLon_Max_Data = placement.Posn.Lon
                If placement.Posn.Lon < nLon_Min_Data Then nLon_Min_Data = placement.Posn.Lon
            Next
        Next


    End Sub
  ''' <summary>
  ''' Return test for position inside runway
  ''' </summary>
  ''' <param name="pt">Test point</param>
  ''' <param name="iRwy">rway index</param>
  ''' <returns>True if in rway</returns>
  ''' <remarks></remarks>
  Friend Function PtOnRunway(ByVal pt As LatLon, ByVal iRwy As Integer) As Boolean
    Return PtInPoly(pt, listRunways(iRwy).Outline)
  End Function
  ''' <summary>
  ''' Check for position on any runway
  ''' </summary>
  ''' <param name="pt">Test point</param>
  ''' <returns>Runway index (-1 if not on any runway)</returns>
  ''' <remarks></remarks>
  Friend Function PtOnAnyRunway(ByVal pt As LatLon) As Integer
    Dim rwy As Integer
    For rwy = listRunways.Count - 1 To 0 Step -1
      If PtOnRunway(pt, rwy) Then Exit For
    Next
    ' A completed Step -1 loop leaves rwy at -1, meaning no runway was found.
    Return rwy
  End Function
  ''' <summary>
  ''' Test position for proximity
  ''' </summary>
  ''' <param name="v">Test point</param>
  ''' <returns>True if close</returns>
  ''' <remarks></remarks>
  Private Function InRange(ByVal v As LatLon) As Boolean
    ' Used to discard runways whose centre has a CoarseDistance of 10000 or more from the ARP.
    Return CoarseDistance(v, New LatLon(ARP_Lat, ARP_Lon)) < 10000
  End Function
  ''' <summary>
  ''' Make a closed outline from the edges
  ''' </summary>
  ''' <param name="edge_L">List of vertices on left edge</param>
  ''' <param name="edge_R">List of vertices on right edge</param>
  ''' <param name="outline">List of vertices for outline</param>
  ''' <remarks></remarks>
  Private Sub Edges2Outline(ByRef edge_L As List(Of LatLon), ByRef edge_R As List(Of LatLon), ByRef outline As List(Of LatLon))
    outline.Clear()
    For Each pos In edge_L
      outline.Add(New LatLon(pos))
    Next
    ' Left edge forward, then right edge backward, gives a closed ring that does not cross itself:
    ' L=[a,b] and R=[c,d] give [a,b,d,c].
    For x = edge_R.Count - 1 To 0 Step -1
      outline.Add(New LatLon(edge_R(x)))
    Next
  End Sub
  ''' <summary>
  ''' Return the revised, discrete runway light spacing calculated according to the length of the runway
  ''' </summary>
  ''' <param name="rwy">Runway definition</param>
  ''' <param name="sSpacing_Nom">Nominal spacing as string</param>
  ''' <returns>Revised spacing</returns>
  ''' <remarks></remarks>
  Friend Function RwyLightSpacing(ByRef rwy As Runway, ByVal sSpacing_Nom As String) As Double
    Dim nSpacing As Double = Double.Parse(sSpacing_Nom)

    ' This gives a whole number of intervals at no more than the nominal spacing. A 3000 m runway
    ' with a nominal 70 m gives Ceiling(42.86) = 43 intervals of 69.77 m.
    Return rwy.Length / Ceiling(rwy.Length / (nSpacing * k2M_Dist))
  End Function
  ''' <summary>
  ''' Get data for a section of the BGL file LM + taxiways and stuff
  ''' </summary>
  ''' <param name="data">The BGL file data block</param>
  ''' <param name="iRec">Start index for the record </param>
  ''' <param name="iNameData">Start index for the name data (N/A)</param>
  ''' <param name="param1">Additional parameters</param>
  ''' <param name="param2">Additional parameters</param>
  ''' <param name="param3">Additional parameters</param>
  ''' <returns>True if this is the right area</returns>
  ''' <remarks>For parking:
  ''' flags:
  '''    bit 32 = set if CustomName; else unset
  '''    bits 31->25 unused? 
  '''    bits 24->17 no of indexes in the optional standard name array
  '''    bits 16->13 unused?
  '''    bits 12->1 name 
  '''    bits 6-1 default name from PARKING_TYPE array; bits 12->7 index no for the name 
  '''                  (eg "E parking 2" etc)
  ''' </remarks>
  Private Function ExtractAirport_bgl(ByRef data As Byte(), ByVal iRec As Integer, ByVal iNameData As Integer _
                                      , ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object) _
  As Boolean
    Dim FSLightStrings_bgl() As String = {"None", "Left", "Right", "Center", "Water", "A", "B"}
    Dim e, g, k, m, n, o, p, q, r, s, t, z, iRecEnd As Integer
    Dim u As UInteger
    Dim sName_R As String
    Dim pos As LatLon
    Dim ps As LatLon = New LatLon
    Dim rwy As Runway
    Dim VASI As VASI
    Dim AppLights As ApproachLights
    Dim link As TwyLink
    Dim Apron As Apron
    Dim ApronEdgeLight As ApronEdgeLights = New ApronEdgeLights
    Dim parking As New Parking
    Dim bEOK As Boolean = False
    Dim bPrimary As Boolean

    ' Every record starts with an Int16 id at +0 and an Int32 size at +2, with the size counted
    ' from the record start.
    o = BitConverter.ToInt16(data, iRec)
    If o = 3 Or o = 60 Then ' Airport header
      ' Header id 3 marks FS98_Western and id 60 marks FSX. The runway loop can raise this later.
      If o = 3 Then fFSver = SourceVersion.FS98_Western Else fFSver = SourceVersion.FSX
      ClearAllAirportData()
      ARP_Lat = dw2Lat(BitConverter.ToInt32(data, iRec + 16))
      ARP_Lon = dw2Lon(BitConverter.ToInt32(data, iRec + 12))
      ' Elevation is stored in thousandths: 152400 gives 152.4.
      ARP_Elev = BitConverter.ToInt32(data, iRec + 20) / 1000.0
      cosARP_Lat = Cos(ARP_Lat * Deg2Rad)

      ' Index of the last byte of the airport record. The nested records below are walked only
      ' within it.
      iRecEnd = iRec + BitConverter.ToInt32(data, iRec + 2) - 1 ' end of record index
      ' Skips the airport header: 56 bytes for id 60 and 52 bytes for id 3.
      If o = 60 Then iRec += 56 Else iRec += 52 'bgl rec size 
      While iRec < iRecEnd - 1 'loop thru records until end-of-record
        o = BitConverter.ToInt16(data, iRec) 'record id
        If o = 4 Or o = 62 Then ' Runway
          p = iRec + BitConverter.ToInt32(data, iRec + 2) - 1 'start of next record index
          rwy = New Runway
          'rwy id's are the CRs, hdg dirs are Left => +ve cw from north
          'NB scenery library docn says the de facto 360 - hdg_dir doesn't apply to v.short rwys
          'but the limiting length is not known, neither units, and they've taken into account
          'magvar: the airport hdg is magnetic.
          'However given the figures I have seen, I don't want to attempt to model them

          'rwy labelling: Magvar + 360 + hdg-sfc is the label pri, 180 degrees more is label2
          'However, MS doesn't seem to be coherent: copying their XML produces different labels
          'Given below to get what I see (cf lacking, eg, SX 56R 15C)

          z = data(iRec + 9)
          ' Only codes 0-4 give a side; 5 and 6 (A and B) are left off the runway name. The same
          ' applies to the secondary end below.
          If z <= 4 Then
            sName_R = FSLightStrings_bgl(z)
          Else : sName_R = ""
          End If
          'the label depends only on the CR, not the no_of_rwys on the site
          rwy.Name_Pri = MakeRunwayName(data(iRec + 8), sName_R)

          z = data(iRec + 11) 'Secondary
          'As far as I can tell, only Microsoft uses 5+
          If z <= 4 Then
            sName_R = FSLightStrings_bgl(z)
          Else : sName_R = ""
          End If
          rwy.Name_Sec = MakeRunwayName(data(iRec + 10), sName_R)

          'runway centreline and width
          rwy.Posn_Ctr = New LatLon(dw2Lat(BitConverter.ToInt32(data, iRec + 24)), dw2Lon(BitConverter.ToInt32(data, iRec + 20)))
          ' The GoTo still reaches Loop_End, so the record is stepped over by its own size and the
          ' runway is not added.
          If Not InRange(rwy.Posn_Ctr) Then GoTo Loop_End 'apply a limit to very distant runways will reject runways that extend to close

          rwy.Length = BitConverter.ToSingle(data, iRec + 32)
          rwy.Width = BitConverter.ToSingle(data, iRec + 36)
          rwy.Heading = BitConverter.ToSingle(data, iRec + 40)

          'lights
          rwy.Lights_Edge = data(iRec + 50) And 3
          rwy.Lights_CL = (data(iRec + 50) And 12) >> 2
          rwy.Lights_CL_Red = ((data(iRec + 50) And 16) <> 0)

          'add subrecords
          If o = 62 Then
            q = iRec + 68 'xh11 => sub-rec start
            ' A runway record with id 62 sets fFSver to FS9_Steam. This changes which approach
            ' systems are accepted for this runway and every later one in the airport.
            fFSver = SourceVersion.FS9_Steam
          Else
            q = iRec + 52
          End If
          While q < p
            m = BitConverter.ToInt16(data, q + 0) 'subrecord id
            If m >= 5 And m <= 6 Then ' Displaced threshold
              If m = 5 Then
                rwy.Displaced_Length_Pri = BitConverter.ToSingle(data, q + 8)
                rwy.Displaced_Width_Pri = BitConverter.ToSingle(data, q + 12)
              Else
                rwy.Displaced_Length_Sec = BitConverter.ToSingle(data, q + 8)
                rwy.Displaced_Width_Sec = BitConverter.ToSingle(data, q + 12)
              End If

            ElseIf m >= 9 And m <= 10 Then ' Overrun
              If m = 9 Then
                rwy.Overrun_Length_Pri = BitConverter.ToSingle(data, q + 8)
                rwy.Overrun_Width_Pri = BitConverter.ToSingle(data, q + 12)
              Else
                rwy.Overrun_Length_Sec = BitConverter.ToSingle(data, q + 8)
                rwy.Overrun_Width_Sec = BitConverter.ToSingle(data, q + 12)
              End If

            ElseIf m >= 11 And m <= 14 Then ' VASI
              bPrimary = (m <= 12)
              VASI = New VASI
              VASI.Side_Left = (m = 11 Or m = 13)
              VASI.Type = data(q + 6)
              VASI.Bias_X = BitConverter.ToSingle(data, q + 8)
              VASI.Bias_Z = BitConverter.ToSingle(data, q + 12)
              VASI.Spacing = BitConverter.ToSingle(data, q + 16)
              VASI.Glideslope = BitConverter.ToSingle(data, q + 20)
              If bPrimary Then
                rwy.VASI_Pri = VASI
              Else
                rwy.VASI_Sec = VASI
              End If

            ElseIf m >= 15 And m <= 16 Then ' app lights
              AppLights = New ApproachLights
              AppLights.System = data(q + 6) And &H1FS
              ' Systems above 14 are zeroed for every version. 11 and 14 are zeroed only for
              ' FS98_Western, and 13 for any version below FSX. The last test relies on
              ' SourceVersion being ordered.
              If AppLights.System > 14 _
              Or (fFSver = SourceVersion.FS98_Western And (AppLights.System = 11 Or AppLights.System = 14)) _
              Or (fFSver < SourceVersion.FSX And AppLights.System = 13) Then AppLights.System = 0

              AppLights.EndLights = ((data(q + 6) And &H20) <> 0)

              AppLights.REIL = ((data(q + 6) And &H40) <> 0)
              AppLights.Touchdown = ((data(q + 6) And &H80) <> 0)
              AppLights.Strobes = data(q + 7)
              If m = 15 Then
                rwy.Approach_Pri = AppLights
              Else
                rwy.Approach_Sec = AppLights
              End If
            End If

            'end of subrecord processing
            n = BitConverter.ToInt32(data, q + 2)
            ' A size of zero or less would never advance q; stopping here prevents an endless
            ' loop.
            If n <= 0 Then Exit While
            q += n
          End While

          listRunways.Add(rwy)

        ElseIf o = 55 Then ' Apron
          Apron = New Apron
          m = BitConverter.ToInt16(data, iRec + 7) ' no of vertices
          e = iRec + 9 'start of vertices array
          ' Each vertex is 8 bytes, longitude Int32 then latitude Int32. The vertex count is read
          ' at the odd offset +7.
          For t = e To e + m * 8 - 1 Step 8 '  each vertex
            pos = New LatLon(dw2Lat(BitConverter.ToInt32(data, t + 4)) _
                     , dw2Lon(BitConverter.ToInt32(data, t)))
            Apron.Outline.Add(New LatLon(pos))
          Next
          listAprons.Add(Apron)

        ElseIf o = 49 Then '  Apron edge light
          z = BitConverter.ToInt16(data, iRec + 8) 'no of vertices
          e = iRec + 24 'start of vertices array
          n = BitConverter.ToInt16(data, iRec + 10) 'no of line segments
          p = -1
          m = 0
          q = e + z * 8 'start of segments array
          While m < n '  each segment
            ' Each segment is 8 bytes: spacing Single at +0, from-vertex Int16 at +4, to-vertex
            ' Int16 at +6. The vertices themselves are 8 bytes each, longitude then latitude.
            t = BitConverter.ToInt16(data, q + 4) 'from vertex
            ' A new light run starts whenever a segment does not begin at the vertex where the
            ' previous one ended. p starts at -1, so the first segment opens a run without adding
            ' an empty one.
            If t <> p Then 'segment is not contiguous
              If p >= 0 Then listApronEdgeLights.Add(ApronEdgeLight)
              ApronEdgeLight = New ApronEdgeLights
              ApronEdgeLight.ARGB = BitConverter.ToInt32(data, iRec + 12) 'color
              ApronEdgeLight.Spacing = BitConverter.ToSingle(data, q + 0) 'spacing
              ApronEdgeLight.Vertices = New List(Of LatLon)
              k = e + t * 8 'add 1st vertex
              ApronEdgeLight.Vertices.Add(New LatLon(dw2Lat(BitConverter.ToInt32(data, k + 4)) _
                                          , dw2Lon(BitConverter.ToInt32(data, k + 0))))
            End If
            p = BitConverter.ToInt16(data, q + 6) 'to vertex
            k = e + p * 8
            ApronEdgeLight.Vertices.Add(New LatLon(dw2Lat(BitConverter.ToInt32(data, k + 4)) _
                                      , dw2Lon(BitConverter.ToInt32(data, k + 0))))

            q += 8
            m += 1
          End While
          ' Adds the run still open when the segments run out.
          listApronEdgeLights.Add(ApronEdgeLight)

        ElseIf o = 27 Or o = 61 Then '  Parking
          'Most parking names are exactly as indicated below, with numbers attached where there are multiple
          'FS also has a list of 70 or so "standard" names that parking can be given (eg pizzerias, crop dusting...)
          'Such names (from gmc, say) may be modified by MSFS to take numeric tags if there are multiples
          'Such names include, I have seen, both numbers (above) and letters.
          'Display algorithm should check the prefix for a string then look in the FS name strings for runway-formatted
          'names
          m = BitConverter.ToInt16(data, iRec + 6) 'no of parking positions
          e = iRec + 8
          While m > 0
            parking = New Parking
            If o = 27 Then ' Parking v1
              parking.Posn = New LatLon(dw2Lat(BitConverter.ToInt32(data, e + 16)) _
                                        , dw2Lon(BitConverter.ToInt32(data, e + 12)))
              r = 20
            Else ' Parking (v2)
              parking.Posn = New LatLon(dw2Lat(BitConverter.ToInt32(data, e + 32)) _
                                        , dw2Lon(BitConverter.ToInt32(data, e + 28)))
              r = 36
            End If

            u = BitConverter.ToUInt32(data, e)
            ' Only the low 6 bits choose the name prefix. The number comes from bits 12-23 below.
            s = CInt(u And &H3F) ' id
            Select Case s
              Case 0
                sName_R = ""
              Case 1 '"Parking"
                sName_R = "Parking"
              Case 2
                sName_R = "N Parking"
              Case 3
                sName_R = "NE Parking"
              Case 4
                sName_R = "E Parking"
              Case 5
                sName_R = "SE Parking"
              Case 6
                sName_R = "S Parking"
              Case 7
                sName_R = "SW Parking"
              Case 8
                sName_R = "W Parking"
              Case 9
                sName_R = "NW Parking"
              Case 10
                sName_R = "Gate"
              Case 11
                sName_R = "Dock"
              Case 12 To 37
                sName_R = "Gate " & Chr(&H41 + s - 12)
              Case Else
                'Department of Irrelevant Parking Details. Inc Moorings
                sName_R = ""
            End Select
            ' Type 13 with number 5 gives "Gate B 5". Type 0 leaves a leading space that Trim
            ' removes, giving just "5".
            parking.Name = (sName_R & " " & CInt((u >> 12) And &HFFF)).Trim
            parking.Radius = BitConverter.ToSingle(data, e + 4)
            listParking.Add(parking)
            ' Each parking entry is r bytes plus 4 bytes per index in the name-array count held in
            ' bits 24-31. A v2 entry with 3 such indexes is 36 + 12 = 48 bytes.
            e += r + 4 * CInt((u >> 24) And &HFF) 'next parking loc
            m -= 1
          End While

        ElseIf o = 26 Then '  TwyPt array
          m = BitConverter.ToInt16(data, iRec + 6) 'no pts
          e = iRec + 8
          ' Each point is 12 bytes, with longitude at +4 and latitude at +8.
          For t = e To e + m * 12 - 1 Step 12
            listTwyPts.Add(New TwyPt(New LatLon(dw2Lat(BitConverter.ToInt32(data, t + 8)) _
                        , dw2Lon(BitConverter.ToInt32(data, t + 4)))))
          Next

        ElseIf o = 29 Then '  TwyName array
          m = BitConverter.ToInt16(data, iRec + 6) 'no of names
          e = iRec + 8
          ' Each name occupies a fixed 8-byte slot.
          For t = e To e + m * 8 - 1 Step 8
            listTwyNames.Add(GetStringFromBytes(data, t, -1))
          Next

        ElseIf o = 28 Or o = 64 Then '  TwyLink (v1 or fsx aircraft path)
          'NB v2 twy has 4*5 bytes of extra data which we ignore - Turnoff height, speed, airworthiness and an assoc list of unknown data-type
          'Whence link.width is always valid in either version
          link = New TwyLink
          m = BitConverter.ToInt16(data, iRec + 6) 'no of links
          e = iRec + 8
          ' 36-byte records for id 64 and 20-byte records for id 28. Only fields at offsets shared
          ' by both sizes are read.
          If o = 64 Then s = 36 Else s = 20 'record size
          For t = e To e + m * s - 1 Step s
            ' VB evaluates the For bounds once on entry, so reusing m here for the link type does
            ' not change how many links are read.
            m = data(t + 4) And &H7 'link type index
            link = New TwyLink
            link.TypeNdx = m
            link.ID_Start = BitConverter.ToInt16(data, t)
            ' Only the low 12 bits of this word are the end index. The high 4 bits pick the
            ' designator from FSLightStrings_bgl for Name.
            link.ID_End = BitConverter.ToInt16(data, t + 2) And &HFFF

            link.ID_Name = data(t + 5)
            link.Name = MakeRunwayName(link.ID_Name, FSLightStrings_bgl((BitConverter.ToInt16(data, t + 2) And &HF000) >> 12))
            ' An unnamed hold link gets a negative ID_Name made from its end point, so each hold
            ' stays distinct. ID_End 7 gives -8, and the +1 keeps end point 0 from giving 0, which
            ' is the unnamed value.
            If link.ID_Name = 0 And link.TypeNdx = LinkType.hold Then link.ID_Name = -(link.ID_End + 1)

            link.Width = BitConverter.ToSingle(data, t + 8)
            ' CBool then CInt turns a set bit into -1, with every bit on, so And with each flag
            ' yields that flag or 0. The three flags are separate bits, so adding them gives the
            ' same result as Or-ing them.
            link.Flags = (CInt(CBool(data(t + 6) And 16)) And TwyLinkFlags.leftedgelighted) _
                + (CInt(CBool(data(t + 6) And 2)) And TwyLinkFlags.centrelinelighted) _
                + (CInt(CBool(data(t + 6) And 128)) And TwyLinkFlags.rightedgelighted)
            ' Links that start and end at the same point are dropped.
            If link.ID_Start <> link.ID_End Then listTwyLinks.Add(link)

          Next

        End If

Loop_End:
        z = BitConverter.ToInt32(data, iRec + 2)
        ' Same guard as for subrecords: a non-positive size ends the walk rather than looping in
        ' place.
        If z <= 0 Then Exit While
        iRec += z 'next record

      End While

      bEOK = True

    End If 'large section of FS2000 Extract

    Return bEOK

  End Function
  ''' <summary>
  ''' Load the data from surface-related elements of a file from a FSX XML file
  ''' </summary>
  ''' <param name="sPath_File">Path name for data file</param>
  ''' <param name="sICAO_Ref">Selected ICAO code; empty string allowed</param>
  ''' <returns>ICAO code (possibly modified if original selection error). 
  ''' Empty string means airport not found</returns>
  ''' <remarks></remarks>
  Private Function ExtractAirport_xml(ByVal sPath_File As String, ByVal sICAO_Ref As String) As String
    Dim buffer() As Byte = {}

    Dim xmlDoc As XmlDocument = New XmlDocument()
    Dim rwyNames As List(Of String) = New List(Of String)

    Dim bEOK, isPri As Boolean

    Dim runway As Runway
    Dim twyLink As TwyLink
    Dim lp As LatLon
    Dim parking As Parking

    Dim rwyNum As Integer, d As Integer
    Dim designator, priPrefix, secPrefix, name As String
    Dim fsVASI As VASI = New VASI
    Dim fsALight As ApproachLights
    Dim par As XmlAttribute
    Dim apron As Apron
    Dim apronEL As ApronEdgeLights
    Dim currAirportIdent As String = ""

    'obtain node data
    If FileExists(sPath_File, True) Then
      xmlDoc.Load(sPath_File)
      'read elements of xml
      ClearAllAirportData()
      Try
        For Each outerNode As XmlNode In xmlDoc.ChildNodes
          'only read if its <FSData>
          If outerNode.Name.Equals("FSData") Then
            For Each node As XmlNode In outerNode.ChildNodes
              If node.Name.Equals("Airport") Then
                'see if selected airpot
                For Each par In node.Attributes
                  Select Case par.Name

                    Case "lat"
                      ' A comma decimal separator is turned into a point before parsing. Only the
                      ' airport's own lat and lon get this treatment.
                      ARP_Lat = GetNumericPos(par.Value.Replace(",", "."), False)
                      cosARP_Lat = Cos(ARP_Lat * Deg2Rad)
                    Case "lon"
                      ARP_Lon = GetNumericPos(par.Value.Replace(",", "."), False)
                    Case "alt"
                      ARP_Elev = MFtoM(par.Value)
                    Case "ident"
                      currAirportIdent = par.Value
                      ' With no ICAO requested, the first Airport with a non-empty ident is taken.
                      ' Otherwise the ident must match exactly; String.Equals is ordinal whatever
                      ' Option Compare says.
                      bEOK = (sICAO_Ref = "" And currAirportIdent <> "" _
                          Or sICAO_Ref <> "" And currAirportIdent.Equals(sICAO_Ref))
                      ' Exit For stops reading attributes at ident, so lat, lon and alt are taken
                      ' only if they come before ident in the element.
                      Exit For
                  End Select
                Next

                If Not bEOK Then Continue For 'airport specified and not found

                'get all of the runways, taxiways, aprons, etc for this airport
                For Each stuff As XmlNode In node.ChildNodes
                  If stuff.Name.Equals("Runway") Then
                    'Collect runway data
                    runway = New Runway
                    designator = ""
                    priPrefix = ""
                    secPrefix = ""
                    For Each par In stuff.Attributes
                      Select Case par.Name
                        Case "lat" : runway.Posn_Ctr.Lat = GetNumericPos(par.Value, False)
                        Case "lon" : runway.Posn_Ctr.Lon = GetNumericPos(par.Value, False)
                        Case "heading" : Double.TryParse(par.Value, runway.Heading)
                        Case "length" : runway.Length = MFtoM(par.Value)
                        Case "width" : runway.Width = MFtoM(par.Value)
                        Case "number" : Integer.TryParse(par.Value, rwyNum)
                        Case "designator" : designator = par.Value
                        Case "primaryDesignator" : priPrefix = par.Value
                        Case "secondaryDesignator" : secPrefix = par.Value
                      End Select
                    Next

                    ' Runways whose centre fails InRange are skipped together with all of their
                    ' child details.
                    If InRange(runway.Posn_Ctr) Then 'MS file include thousands of runways!
                      MakeRunwayNames(runway, rwyNum, priPrefix, secPrefix)

                      ' runway details
                      For Each dets As XmlNode In stuff.ChildNodes

                        ' displaced thresholds
                        If dets.Name.Equals("OffsetThreshold") Then
                          For Each par In dets.Attributes
                            Select Case par.Name
                              Case "end" : isPri = par.Value.Equals("PRIMARY")
                              Case "length" : If isPri Then runway.Displaced_Length_Pri = MFtoM(par.Value) _
                                                    Else runway.Displaced_Length_Sec = MFtoM(par.Value)
                              Case "width" : If isPri Then runway.Displaced_Width_Pri = MFtoM(par.Value) _
                                                   Else runway.Displaced_Width_Sec = MFtoM(par.Value)
                            End Select
                          Next
                          ' overruns
                        ElseIf dets.Name.Equals("Overrun") Then
                          For Each par In dets.Attributes
                            Select Case par.Name
                              Case "end" : isPri = par.Value.Equals("PRIMARY")
                              Case "length" : If isPri Then runway.Overrun_Length_Pri = MFtoM(par.Value) _
                                                    Else runway.Overrun_Length_Sec = MFtoM(par.Value)
                              Case "width" : If isPri Then runway.Overrun_Width_Pri = MFtoM(par.Value) _
                                                   Else runway.Overrun_Width_Sec = MFtoM(par.Value)
                            End Select
                          Next
                          'Rwy centre/edge lights
                        ElseIf dets.Name.Equals("Lights") Then
                          For Each par In dets.Attributes
                            Select Case par.Name
                                'NB variable "d" declared as integer
                              Case "center"
                                ' The search runs down to 1. With no match the loop leaves d at 0,
                                ' so an unknown value maps to index 0. The same holds for the
                                ' edge, system, VASI type and link type searches.
                                For d = aRwyLightsIntensity.Count - 1 To 1 Step -1
                                  If par.Value.Equals(aRwyLightsIntensity(d)) Then Exit For
                                Next
                                runway.Lights_CL = d
                              Case "edge"
                                For d = aRwyLightsIntensity.Count - 1 To 1 Step -1
                                  If par.Value.Equals(aRwyLightsIntensity(d)) Then Exit For
                                Next
                                runway.Lights_Edge = d
                              Case "centerRed"
                                runway.Lights_CL_Red = par.Value.Equals("True")
                            End Select
                          Next

                          'Rwy approach lights
                        ElseIf dets.Name.Equals("ApproachLights") Then
                          fsALight = New ApproachLights
                          For Each par In dets.Attributes
                            Select Case par.Name
                              Case "end" : isPri = (par.Value.Equals("PRIMARY"))
                              Case "system" ' NB variable "d" declared as integer
                                For d = aAppLightSystem.Count - 1 To 1 Step -1
                                  If par.Value.Equals(aAppLightSystem(d)) Then Exit For
                                Next
                                fsALight.System = d
                              Case "strobes" : Integer.TryParse(par.Value, fsALight.Strobes)
                              Case "reil" : fsALight.REIL = (par.Value.Equals("True"))
                              Case "touchdown" : fsALight.Touchdown = (par.Value.Equals("True"))
                              Case "endLights" : fsALight.EndLights = (par.Value.Equals("True"))
                            End Select
                          Next
                          If isPri Then runway.Approach_Pri = fsALight Else runway.Approach_Sec = fsALight

                          ' VASI
                        ElseIf dets.Name.Equals("VASI") Then
                          fsVASI = New VASI
                          For Each par In dets.Attributes
                            Select Case par.Name
                              Case "end" : isPri = (par.Value.Equals("PRIMARY"))
                              Case "type" ' NB variable "d" declared as integer
                                For d = aVASIType.Count - 1 To 1 Step -1
                                  If par.Value.Equals(aVASIType(d)) Then Exit For
                                Next
                                fsVASI.Type = d
                              Case "side" : fsVASI.Side_Left = (par.Value.Equals("LEFT"))
                              Case "biasX" : fsVASI.Bias_X = MFtoM(par.Value)
                              Case "biasZ" : fsVASI.Bias_Z = MFtoM(par.Value)
                              Case "spacing" : fsVASI.Spacing = MFtoM(par.Value)
                              Case "pitch" : Double.TryParse(par.Value, fsVASI.Glideslope)
                            End Select
                            If isPri Then runway.VASI_Pri = fsVASI Else runway.VASI_Sec = fsVASI
                          Next
                        End If
                      Next ' inner for each

                      'add updated runway to runway list for airport
                      listRunways.Add(runway)
                    End If


                    'process taxiway parking
                  ElseIf stuff.Name.Equals("TaxiwayParking") Then
                    parking = New Parking
                    For Each par In stuff.Attributes
                      Select Case par.Name.ToLower
                        Case "index"
                          Integer.TryParse(par.Value, d)
                          ' An index at or beyond the airport's child-node count throws. The Catch
                          ' below reports it, and the function then returns an empty ICAO.
                          If d >= node.ChildNodes.Count Then Throw New ArgumentOutOfRangeException("index")
                          ' The list is padded with blank entries so that indexes may arrive in
                          ' any order and still be assigned directly.
                          While d > listParking.Count - 1 : listParking.Add(New Parking) : End While
                        Case "lat" : parking.Posn.Lat = GetNumericPos(par.Value, False)
                        Case "lon" : parking.Posn.Lon = GetNumericPos(par.Value, False)
                        ' lat and biasZ both write Lat, and lon and biasX both write Lon, so
                        ' whichever attribute comes later wins. The longitude offset is divided by
                        ' cosARP_Lat, so the same distance spans more longitude at higher
                        ' latitudes.
                        Case "biasX" : parking.Posn.Lon = ARP_Lon + MFtoM(par.Value) * 8.998425275576774E-06 / cosARP_Lat
                        Case "biasZ" : parking.Posn.Lat = ARP_Lat + MFtoM(par.Value) * 8.998425275576774E-06
                        ' name goes in front and number goes behind, so "GATE" and "12" give "GATE
                        ' 12" in either attribute order.
                        Case "name" : parking.Name = (par.Value & " " + parking.Name).Trim
                        Case "number" : parking.Name = (parking.Name & " " + par.Value).Trim
                        Case "radius" : parking.Radius = MFtoM(par.Value)
                      End Select
                    Next
                    listParking(d) = parking

                    'process taxiway nodes (TwyPt)
                  ElseIf stuff.Name.Equals("TaxiwayPoint") Then
                    lp = New LatLon
                    For Each par In stuff.Attributes
                      Select Case par.Name
                        Case "index"
                          Integer.TryParse(par.Value, d)
                          If d >= node.ChildNodes.Count Then Throw New ArgumentOutOfRangeException("index")
                          ' Padding lets points arrive out of index order.
                          While d > listTwyPts.Count - 1 : listTwyPts.Add(New TwyPt) : End While
                        Case "lat" : lp.Lat = GetNumericPos(par.Value, False)
                        Case "lon" : lp.Lon = GetNumericPos(par.Value, False)
                        Case "biasX" : lp.Lon = ARP_Lon + MFtoM(par.Value) * 8.998425275576774E-06 / cosARP_Lat
                        Case "biasZ" : lp.Lat = ARP_Lat + MFtoM(par.Value) * 8.998425275576774E-06
                      End Select
                    Next
                    listTwyPts(d).Posn = lp
                    'process taxiway name nodes
                  ElseIf stuff.Name.Equals("TaxiName") Then
                    name = ""
                    For Each par In stuff.Attributes
                      Select Case par.Name.ToLower
                        Case "index" : Integer.TryParse(par.Value, d)
                          If d >= node.ChildNodes.Count Then Throw New ArgumentOutOfRangeException("index")
                          ' Padding lets names arrive out of index order.
                          While d > listTwyNames.Count - 1 : listTwyNames.Add("") : End While
                        Case "name" : name = par.Value
                      End Select
                    Next
                    listTwyNames(d) = name
                    'process taxiway details 
                  ElseIf stuff.Name.Equals("TaxiwayPath") Then
                    twyLink = New TwyLink
                    twyLink.ID_Start = -1 'ID Start < 0 indicates not set.
                    For Each par In stuff.Attributes
                      Select Case par.Name
                        Case "type"
                          For d = aLinkType.Count - 1 To 1 Step -1
                            If par.Value.Equals(aLinkType(d), StringComparison.OrdinalIgnoreCase) Then Exit For
                          Next
                          twyLink.TypeNdx = d
                        ' CInt throws on a non-numeric value; the Catch turns that into an empty
                        ' result.
                        Case "start" : twyLink.ID_Start = CInt(par.Value)
                        Case "end" : twyLink.ID_End = CInt(par.Value)
                        Case "name" : twyLink.ID_Name = CInt(par.Value)
                        Case "number" : twyLink.Name = par.Value
                        Case "width" : twyLink.Width = MFtoM(par.Value)
                        ' CInt of True is -1, so And keeps the whole flag mask; False gives 0 and
                        ' leaves Flags unchanged. The same holds for the two lines below.
                        Case "leftEdgeLighted" : twyLink.Flags = twyLink.Flags Or (CInt(par.Value.Equals("TRUE")) And TwyLinkFlags.leftedgelighted)
                        Case "centerLineLighted" : twyLink.Flags = twyLink.Flags Or (CInt(par.Value.Equals("TRUE")) And TwyLinkFlags.centrelinelighted)
                        Case "rightEdgeLighted" : twyLink.Flags = twyLink.Flags Or (CInt(par.Value.Equals("TRUE")) And TwyLinkFlags.rightedgelighted)
                      End Select
                    Next
                    ' Same rule as the BGL path: an unnamed hold gets -(ID_End + 1), so end point
                    ' 0 gives -1 and not the unnamed value 0.
                    If twyLink.ID_Name = 0 And twyLink.TypeNdx = LinkType.hold Then twyLink.ID_Name = -(twyLink.ID_End + 1)
                    ' Links that start and end at the same point are dropped, as in the BGL path.
                    If twyLink.ID_Start <> twyLink.ID_End Then listTwyLinks.Add(twyLink)

                    'Process aprons 
                  ElseIf stuff.Name.Equals("Aprons") Then
                    For Each node2 As XmlNode In stuff.ChildNodes
                      If node2.Name.Equals("Apron") Then
                        apron = New Apron
                        For Each node3 As XmlNode In node2.ChildNodes
                          If node3.Name.Equals("Vertex") Then
                            apron.Outline.Add(New LatLon(makeVertex(node3)))
                          End If
                        Next
                        listAprons.Add(apron)
                      End If
                    Next
                    'Process aprons edge lights 
                  ElseIf stuff.Name.Equals("ApronEdgeLights") Then
                    For Each node2 As XmlNode In stuff.ChildNodes
                      If node2.Name.Equals("EdgeLights") Then
                        apronEL = New ApronEdgeLights
                        apronEL.ARGB = listColor(DisplayColor.apr).ARGB
                        ' XML edge lights take the apron display colour and a fixed 60 m spacing.
                        ' The BGL path reads both from the file.
                        apronEL.Spacing = 60 'm
                        For Each node3 As XmlNode In node2.ChildNodes
                          If node3.Name.Equals("Vertex") Then
                            apronEL.Vertices.Add(makeVertex(node3))
                          End If
                        Next
                        listApronEdgeLights.Add(apronEL)
                      End If
                    Next
                  End If
                Next ' each runway, taxiway, aproon, level, etc
                Exit For 'selected airport processed

              End If
            Next ' each airport
          End If ' FsData xml component
          ' Once the selected airport's children have been read, the remaining top-level nodes are
          ' skipped.
          If bEOK Then Exit For 'airports and all data processed
        Next ' FsData xml file

        If Not bEOK And sICAO_Ref <> "" Then MsgBox($"Airport ""{sICAO_Ref} not found.")

      Catch ex As Exception
        MsgBox("EVMEREX has encountered an invalid item in the airport XML:" & vbCrLf & vbCrLf & ex.Message)
        ' bEOK may already be True at this point, so blanking the ident is what makes the result
        ' empty.
        currAirportIdent = ""
      End Try

    End If

    ExtractAirport_xml = If(bEOK, currAirportIdent, "")

  End Function
  ''' <summary>
  ''' Extract positional data from an xml node
  ''' </summary>
  ''' <param name="node">Node</param>
  ''' <returns>Position</returns>
  ''' <remarks></remarks>
  Private Function makeVertex(ByVal node As XmlNode) As LatLon
    Dim vertex As LatLon = New LatLon
    For Each par As XmlNode In node.Attributes
      Select Case par.Name
        Case "lat" : vertex.Lat = GetNumericPos(par.Value, False)
        Case "lon" : vertex.Lon = GetNumericPos(par.Value, False)
        ' Bias values are offsets from the ARP. The longitude offset is divided by cosARP_Lat, as
        ' for parking.
        Case "biasX" : vertex.Lon = ARP_Lon + GetNumericPos(par.Value, False) / cosARP_Lat * 8.998425275576774E-06
        Case "biasZ" : vertex.Lat = ARP_Lat + GetNumericPos(par.Value, False) * 8.998425275576774E-06
      End Select
    Next
    Return vertex
  End Function

  ''' <summary>
  ''' Calculate the runway name and the reciprocal runway name
  ''' </summary>
  ''' <param name="rwy">Runway definition</param>
  ''' <param name="number">Runway number</param>
  ''' <param name="priDesignator">Pri-end designator letters</param>
  ''' <param name="secDesignator">Sec-end designator letters</param>
  ''' <remarks></remarks>
  Friend Sub MakeRunwayNames(ByRef rwy As Runway, ByVal number As Integer,
                           ByVal priDesignator As String, ByVal secDesignator As String)
    rwy.Name_Pri = MakeRunwayName(number, priDesignator)

    ' L and R, and Left and Right, are swapped for the reciprocal end. Any other designator, such
    ' as C, keeps the secDesignator passed in.
    If priDesignator <> "" Then
      'get reciprocal designator
      If priDesignator.Equals("L") Then
        secDesignator = "R"
      ElseIf priDesignator.Equals("Left") Then
        secDesignator = "Right"
      ElseIf priDesignator.Equals("R") Then
        secDesignator = "L"
      ElseIf priDesignator.Equals("Right") Then
        secDesignator = "Left"
      End If
    End If

    ' The reciprocal number is 18 away, so runway 9 gives 27 and runway 27 gives 9.
    rwy.Name_Sec = MakeRunwayName(If(number > 18 And number <= 36, number - 18, number + 18), secDesignator)

  End Sub
  ''' <summary>
  ''' Make up the runway name with the reciprocal runway name
  ''' </summary>
  ''' <param name="number">Runway number</param>
  ''' <param name="designator">Designator</param>
  ''' <returns>Runway name</returns>
  ''' <remarks></remarks>
  Friend Function MakeRunwayName(ByVal number As Integer, ByVal designator As String) As String

    Dim rwyNum_str As String

    Dim sGeogDesignator() As String = {"North", "Northeast", "East", "Southeast", "South", "Southwest", "West", "Northwest"}
    ' 0-36 become two digits and 37-44 become compass names; any other number gives an empty
    ' string. So 9 gives "09" and 38 gives "Northeast".
    If number <= 36 Then
      rwyNum_str = number.ToString("00")
    ElseIf number <= 44 Then
      rwyNum_str = sGeogDesignator(number - 37)
    Else
      rwyNum_str = ""
    End If

    ' Only the first letter of the designator is used, and "None" in any case adds nothing. For
    ' example, 9 with "Left" gives "09L".
    If designator <> "" AndAlso Not designator.Equals("None", StringComparison.OrdinalIgnoreCase) _
    Then rwyNum_str = rwyNum_str & designator.Substring(0, 1)

    Return rwyNum_str

  End Function
  ''' <summary>
  ''' Create the airport map image
  ''' </summary>
  ''' <param name="bmpAPImage">Background image</param>
  ''' <param name="nLat_Orig">Top left lat</param>
  ''' <param name="nLon_Orig">Top left lon</param>
  ''' <param name="nInc_Lat">lat to pix factor</param>
  ''' <param name="nInc_Lon">lon to pix factor</param>
  ''' <remarks></remarks>
    Friend Sub MakeAirportImage(ByRef bmpAPImage As Bitmap, _
             ByVal nLat_Orig As Double, ByVal nLon_Orig As Double, _
             ByVal nInc_Lat As Double, ByVal nInc_Lon As Double)

        Dim brush As SolidBrush = New SolidBrush(colorSurface)

        Dim index, ndx As Integer
        Dim vertices As List(Of LatLon) = New List(Of LatLon)
        Dim vertex As LatLon = New LatLon

        Dim segment As Segment
        Dim surface As Surface
        Dim link As TwyLink
        Dim P(6) As Point

        ' Nothing is drawn while the panel is minimized.
        If MainPanel.Minimized Then brush.Dispose() : Exit Sub

        Using g As Graphics = Graphics.FromImage(bmpAPImage)
            Try
                For index = 0 To listSurfaces.Count - 1
                    surface = listSurfaces(index)
                    For Each segment In surface.Segments
                        ' Reset for every segment because the apron branch changes the colour.
                        If bView_DarKBG Then brush.Color = colorSurface_Dark Else brush.Color = colorSurface
                        vertices = New List(Of LatLon)
                        'get surface outline vertices
                        If bView_Aprons AndAlso surface.Type = SurfaceType.apr Then
                            vertices = listAprons(segment.Index).Outline
                            If bView_DarKBG Then brush.Color = colorApron_Dark Else brush.Color = colorApron
                        ElseIf bView_Runways AndAlso surface.Type = SurfaceType.rwy Then
                            vertices = listRunways(segment.Index).Outline
                        ElseIf (Not bView_Runways And surface.Type = SurfaceType.RwyEnds) _
            OrElse (bView_TaxiPaths AndAlso (surface.Type = SurfaceType.TxyCL Or surface.Type = SurfaceType.TxyEdge)) _
            OrElse (bView_Links_Wide AndAlso surface.Type = SurfaceType.wide) _
            OrElse (bView_Links_Narrow AndAlso surface.Type = SurfaceType.narrow) _
            OrElse (bView_Links_Closed AndAlso surface.Type = SurfaceType.closed) _
            OrElse (bView_Links_Blank AndAlso surface.Type = SurfaceType.blank) _
            OrElse (bView_VehiclePaths AndAlso surface.Type = SurfaceType.veh) _
                     Then
                            'make up twy outline
                            link = listTwyLinks(segment.Index)

                            ' Five points, with the last repeating the first to close the quad.
                            ReDim segment.Outline(4)
                            ' Corners are taken in the order 0,1,3,2 so that the quad is walked
                            ' around its perimeter rather than across it.
                            segment.Outline(0) = New Point((link.Corners(0).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - link.Corners(0).Lat) * nInc_Lat)
                            segment.Outline(1) = New Point((link.Corners(1).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - link.Corners(1).Lat) * nInc_Lat)
                            segment.Outline(2) = New Point((link.Corners(3).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - link.Corners(3).Lat) * nInc_Lat)
                            segment.Outline(3) = New Point((link.Corners(2).Lon - nLon_Orig) * nInc_Lon, (nLat_Orig - link.Corners(2).Lat) * nInc_Lat)
                            segment.Outline(4) = segment.Outline(0)

                            ' True for TxyCL, TxyEdge, hold and RwyEnds, which are drawn from the
                            ' four link corners. All other types are traced along their side
                            ' lines.
                            If Not (surface.Type <> SurfaceType.TxyCL _
                             AndAlso surface.Type <> SurfaceType.TxyEdge _
                             AndAlso surface.Type <> SurfaceType.hold) _
                             OrElse surface.Type = SurfaceType.RwyEnds Then
                                vertices.Add(New LatLon(link.Corners(0)))
                                vertices.Add(New LatLon(link.Corners(1)))
                                vertices.Add(New LatLon(link.Corners(3)))
                                vertices.Add(New LatLon(link.Corners(2)))

                            Else
                                ' The outline runs from the first start point through every
                                ' segment's Line(0), then from the last end point back through
                                ' Line(2) reversed. Lines with one point or fewer are skipped.
                                vertices.Add(New LatLon(listTwyPts(listTwyLinks(surface.Segments(0).Index).ID_Start).Posn))
                                For ndx = 0 To surface.Segments.Count - 1
                                    If surface.Segments(ndx).Line(0).Count > 1 Then
                                        vertices.Add(New LatLon(surface.Segments(ndx).Line(0)(0)))
                                        For n = 1 To surface.Segments(ndx).Line(0).Count - 1
                                            vertices.Add(New LatLon(surface.Segments(ndx).Line(0)(n)))
                                        Next
                                    End If
                                Next
                                vertices.Add(New LatLon(listTwyPts(listTwyLinks(surface.Segments(surface.Segments.Count - 1).Index).ID_End).Posn))
                                For ndx = surface.Segments.Count - 1 To 0 Step -1
                                    If surface.Segments(ndx).Line(2).Count > 1 Then
                                        vertices.Add(New LatLon(surface.Segments(ndx).Line(2)(surface.Segments(ndx).Line(2).Count - 1)))
                                        For n = surface.Segments(ndx).Line(2).Count - 2 To 0 Step -1
                                            vertices.Add(New LatLon(surface.Segments(ndx).Line(2)(n)))
                                        Next
                                    End If
                                Next
                            End If

                        End If 'surface type test

                        'have we made up any kind of outline?
                        If vertices.Count > 0 Then
                            ' Count + 1 slots, so there is room to repeat the first point.
                            ReDim surface.Outline(vertices.Count)
                            'make up image points - ie invert scale
                            For ndx = 0 To vertices.Count - 1
                                surface.Outline(ndx) = _
                                   New Point((vertices(ndx).Lon - nLon_Orig) * nInc_Lon, _
                                        (nLat_Orig - vertices(ndx).Lat) * nInc_Lat)
                            Next
                            ' After the loop ndx equals vertices.Count, so for 4 vertices
                            ' Outline(4) = Outline(0), closing the polygon.
                            surface.Outline(ndx) = surface.Outline(0)

                            'draw the surface in the GIS image bitmap
                            g.FillPolygon(brush, surface.Outline)

                            'narrow runways
                            If surface.Type = SurfaceType.rwy Then segment.Outline = surface.Outline

                        End If


                    Next 'each segment

                Next 'each surface

            Catch f As OverflowException
                ' Converting a far-off coordinate to Point's Integer overflows at high zoom; the
                ' zoom is limited instead of drawing.
                LimitZoom()

            Catch ex As Exception
                ExMessage("Unable to create airport image.", "", ex.Message, True)
            End Try
        End Using
        brush.Dispose()

    End Sub
  Private Function GetBGColor(ByVal color As Color) As Color
    'Generates a highly contrasted color
    If bView_DarKBG Then
      ' On a dark background the RGB is inverted and the alpha is forced to FF: &HFF102030 gives
      ' &HFFEFDFCF.
      Return Color.FromArgb(&HFF000000 Or Not (color.ToArgb And &HFFFFFF))
    Else
      Return color
    End If
  End Function

End Module

End Namespace
