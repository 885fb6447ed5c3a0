' Defines the shared vocabulary of a light-placing program for airport scenery: enumerations, the
' display-name arrays that go with them, bit-flag layouts, and plain data classes for surfaces,
' taxi links, runways, strips, placements, lights, models, colors and materials. Most enumerations
' start at 1 or 0 and double as indexes into a string array whose positions must stay in step, and
' small lookup functions turn text back into those indexes. Integer Flags fields on strips,
' placements, links and segments pack several bit fields each, and many StripFlag bits from
' &H10000 up mean different things depending on the strip type. Alias enumerations give other
' names for the same values. aStripType holds nothing until FillStripType has run, so that call
' has to come before any read of the array.
Option Strict On

Imports System.Math

Namespace SYRARIX
  ''' <summary>
  ''' Members of a Module are shared and can be reached anywhere in the namespace without naming the
  ''' module, which is how the enums and arrays below are used unqualified; Definitions.LightSource
  ''' is qualified only where a nested name would otherwise hide it.
  ''' </summary>
  Module Definitions

    ''' <summary>
    ''' Each value doubles as an index into aModelType, with NONE = 0 lining up with the empty first
    ''' entry, so a new type must get its name at the same position in the array.
    ''' </summary>
    Friend Enum ModelType_Ndx
      NONE
      EDGE
      SPLIT
      APPROACH
      APPROACH_T
      PAPI_VASI
      STROBE
      STROBE_T
      WIGWAG
      OBSTRUCTION
      BEACON

    End Enum
    ''' <summary>
    ''' The names are kept upper case because GetModelTypeNdx upper-cases only its input before
    ''' comparing, for example "edge" becomes "EDGE" and matches index 1.
    ''' </summary>
    Friend aModelType() As String = {"", "EDGE", "SPLIT", "APPROACH", "APPROACH_T", "PAPI_VASI", "STROBE", "STROBE_T", "WIGWAG", "OBSTRUCTION", "BEACON"}
    ''' <summary>
    ''' Walks the array from the last entry down to index 1 and returns the first exact match. Index
    ''' 0 is never tested, so an empty or unknown string falls out of the loop and the function
    ''' returns the Integer default 0, which is NONE. A Nothing argument throws on ToUpper.
    ''' </summary>
    Friend Function GetModelTypeNdx(ByVal s As String) As Integer
      For i = aModelType.Count - 1 To 1 Step -1
        If s.ToUpper.Equals(aModelType(i)) Then Return i
      Next
    End Function

    ''' <summary>
    ''' Lo starts at 1 so that 0 can mean "not set", matching the blank aIntensity(0).
    ''' </summary>
    Friend Enum Intensity
      Lo = 1
      Med
      Hi
    End Enum
    Friend aIntensity() As String = {"", "Lo", "Med", "Hi"}
    ''' <summary>
    ''' Upper-cases both sides, so the match ignores case: "HI" gives 3 and "med" gives 2. As in
    ''' GetModelTypeNdx, index 0 is skipped and no match returns 0.
    ''' </summary>
    Friend Function GetIntensity(ByVal s As String) As Integer
      For i = aIntensity.Count - 1 To 1 Step -1
        If s.ToUpper.Equals(aIntensity(i).ToUpper) Then Return i
      Next
    End Function

    ''' <summary>
    ''' top names the last real value so loops can run from 1 to top. aPVType must keep the same
    ''' order even where its display text differs from the enum name, for example TVASI = 3 shows as
    ''' "T-VASI".
    ''' </summary>
    Friend Enum PVType_Ndx
      None = 0
      PAPI
      VASI
      TVASI
      PVASI
      VASI_TRI
      top = VASI_TRI
    End Enum
    Friend aPVType() As String = {"", "PAPI", "VASI", "T-VASI", "P-VASI", "VASI-Tricolor"}

    ''' <summary>
    ''' aPVConfig has 14 entries, 0 to 13, one per value from None to VASI_TRI, and its text is the
    ''' label shown for each value, e.g. VASI_6_2 = 6 shows as "VASI-6 (2 rows)".
    ''' </summary>
    Friend Enum PVConfig_Ndx
      None = 0
      PAPI_2
      PAPI_4
      VASI_2
      VASI_3
      VASI_4
      VASI_6_2
      VASI_6_3
      VASI_8
      TVASI_8
      TVASI_10
      TVASI_ABRV
      PVASI
      VASI_TRI
      top = VASI_TRI
    End Enum
    Friend aPVConfig() As String = {"", "PAPI-2", "PAPI-4", "VASI-2", "VASI-3", "VASI-4", "VASI-6 (2 rows)", "VASI-6 (3 rows)", "VASI-8", "T-VASI-8", "T-VASI-10", "T-VASI (Abrv.)", "P-VASI", "VASI-Tricolor"}

    ''' <summary>
    ''' aVASIType names all 15 values by position and uses "None" at index 0 instead of an empty
    ''' string. MAX equals TVASI (11), while BALL, APAP and PANELS take the values 12 to 14.
    ''' </summary>
    Friend Enum VASIType
      None = 0
      VASI21
      VASI31
      VASI22
      VASI32
      VASI23
      VASI33
      PAPI2
      PAPI4
      TRICOLOR
      PVASI
      TVASI
      BALL
      APAP
      PANELS
      MAX = TVASI
    End Enum
    Friend aVASIType() As String = {"None", "VASI21", "VASI31", "VASI22", "VASI32", "VASI23", "VASI33", "PAPI2", "PAPI4", "TRICOLOR", "PVASI", "TVASI", "BALL", "APAP", "PANELS"}

    ''' <summary>
    ''' aRwyLightsIntensity names the four values by position, 0 to 3.
    ''' </summary>
    Friend Enum RwyLightsIntensity
      None = 0
      Low
      Medium
      High
    End Enum
    Friend aRwyLightsIntensity() As String = {"None", "Low", "Medium", "High"}

    ''' <summary>
    ''' Each name in the second group is an alias with the same value as a member above it, so
    ''' Helipad, Combo, Strip and rwy all equal RUNWAY (1). A stored value cannot tell aliases
    ''' apart.
    ''' </summary>
    Friend Enum SurfaceType
      NONE
      RUNWAY
      TAXI_WIDE
      TAXI_NARROW
      TAXI_CLOSED
      TAXI_BLANK
      TAXIPATH
      PARKINGPATH
      RWY_LINK
      VEHICLE_PATH
      APRON
      'names used by AirportSurfaces and Common
      rwy = RUNWAY
      Helipad = RUNWAY
      Combo = RUNWAY
      Strip = RUNWAY
      RwyEnds = RWY_LINK
      apr = APRON
      wide = TAXI_WIDE
      narrow = TAXI_NARROW
      closed = TAXI_CLOSED
      blank = TAXI_BLANK
      TxyCL = TAXIPATH
      TxyEdge = PARKINGPATH
      hold = TAXI_NARROW
      park = PARKINGPATH
      veh = VEHICLE_PATH
      UNKNOWN = NONE
    End Enum

    ''' <summary>
    ''' Numbering starts at 1 so a TypeNdx of 0, as set by the TwyLink constructor, names no type.
    ''' aLinkType(TypeNdx) gives the display text, e.g. PARKING = 3 gives "Parking". The array has
    ''' entries for indexes 1 to 6, TAXI through VEHICLE.
    ''' </summary>
    Friend Enum LinkTypeNdx
      TAXI = 1
      RUNWAY
      PARKING
      PATH
      CLOSED
      VEHICLE
      PARKING_REV
    End Enum
    Friend aLinkType() As String = {"", "Taxi", "Runway", "Parking", "Path", "Closed", "Vehicle"}

    ''' <summary>
    ''' LinkLightFlag(i) gives the LinkFlag light bit for position i: 0 gives Lights_L = 1, 1 gives
    ''' Lights_C = 2 and 2 gives Lights_R = 4, in the same order as Surface.Edge L, C, R.
    ''' </summary>
    Friend LinkLightFlag() As Integer = {1, 2, 4}
    ''' <summary>
    ''' The low three bits say which of left, centre and right carry lights and are read with Flags
    ''' And Lights_Mask. The other bits are separate states in the same Integer, so setting a bit
    ''' should use Or and clearing one should use And Not to leave the others alone.
    ''' </summary>
    Friend Enum LinkFlag
      Lights_L = 1
      Lights_C = 2
      Lights_R = 4
      Lights_Mask = &H7
      Used = &H8
      EndLink = &H400
      Selected = &H800
      Reversed = &H1000
      LightsPlaced = &H2000
    End Enum


    Friend Enum AppLightSystem
      None = 0
      ODALS
      MALSF
      MALSR
      SSALF
      SSALR
      ALSF1
      ALSF2
      RAIL
      CALVERT
      CALVERT2
      MALS
      SALS
      SALSF
      SSALS
      MAX = SSALS
    End Enum
    Friend aAppLightSystem() As String = {"", "ODALS", "MALSF", "MALSR", "SSALF", "SSALR", "ALSF1", "ALSF2", "RAIL", "CALVERT", "CALVERT2", "MALS", "SALS", "SALSF", "SSALS"}


    ''' <summary>
    ''' These values go into the StripFlag complexity field shifted left by COMPLEXITY_SHIFT (8),
    ''' e.g. NORMAL = 3 is stored as &amp;H300, which fits inside COMPLEXITY_MASK &amp;H700.
    ''' </summary>
    Friend Enum ComplexityNdx
      VERY_SPARSE = 1
      SPARSE
      NORMAL
      DENSE
      VERY_DENSE
      EXTREMELY_DENSE
    End Enum
    Friend aComplexity() As String = {"", "VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE", "EXTREMELY_DENSE"}

    ''' <summary>
    ''' ModelRef.lightSource holds one of these values, and ModelRef.TypeLightSource gives the same
    ''' numbers other names.
    ''' </summary>
    Friend Enum LightSource
      NONE
      BGL_LIGHTS
      EFFECTS
      EFFECTS_MIPPED
      BAHR
    End Enum

    ''' <summary>
    ''' Surface.Flags uses &amp;H10 for Used, while LinkFlag.Used is &amp;H8, so the two constants
    ''' cannot stand in for each other.
    ''' </summary>
    Friend Enum SurfaceFlag
      Used = &H10
    End Enum


    ''' <summary>
    ''' Same 1, 2, 4 layout as LinkLightFlag, but for the SegmentFlag done bits.
    ''' </summary>
    Friend SegmentLightsDone() As Integer = {1, 2, 4}
    ''' <summary>
    ''' The done bits mirror the LinkFlag light bits (1, 2, 4, mask 7), but Selected is &amp;H8 here
    ''' while LinkFlag.Selected is &amp;H800.
    ''' </summary>
    Friend Enum SegmentFlag
      LightsDone_L = 1
      LightsDone_C = 2
      LightsDone_R = 4
      LightsDone_Mask = &H7
      Selected = &H8
      LightsFail = &H10
    End Enum
    '
    '   Other names for the flag and type values above, as the drawing, model and import code uses them
    Friend Enum Flags_Segment
      cSegment_Selected = SegmentFlag.Selected
      cSegment_LightsFailed = SegmentFlag.LightsFail
    End Enum
    ''' <summary>
    ''' cRwy and cHeli both equal RUNWAY (1), and cPvmt and cShld both equal APRON (10), so each
    ''' pair cannot be told apart once stored.
    ''' </summary>
    Friend Enum Surface_Type
      cRwy = SurfaceType.RUNWAY
      cHeli = SurfaceType.RUNWAY
      cPvmt = SurfaceType.APRON
      cShld = SurfaceType.APRON
    End Enum
    ''' <summary>
    ''' bar maps to LinkFlag.Used (&amp;H8) and edited maps to LinkFlag.LightsPlaced (&amp;H2000);
    ''' rev is the Reversed bit &amp;H1000.
    ''' </summary>
    Friend Enum TwyLinkFlags
      leftedgelighted = LinkFlag.Lights_L
      centrelinelighted = LinkFlag.Lights_C
      rightedgelighted = LinkFlag.Lights_R
      rev = LinkFlag.Reversed
      bar = LinkFlag.Used
      edited = LinkFlag.LightsPlaced
    End Enum
    Friend Enum LinkType
      hold = LinkTypeNdx.PARKING   'a parking link is named by the parking at its end
    End Enum
    ''' <summary>
    ''' The values rise as FS98_Western = 0, FS9_Steam = 1, FSX = 2, so a test such as v &gt;=
    ''' FS9_Steam picks the newer two.
    ''' </summary>
    Friend Enum SourceVersion     'ordered: older sources first
      FS98_Western
      FS9_Steam
      FSX
    End Enum
    ''' <summary>
    ''' apr evaluates to ColorNdx.BLUE, which is 2.
    ''' </summary>
    Friend Enum DisplayColor
      apr = ColorNdx.BLUE
    End Enum
    Friend Enum Flags_Strip
      cStrip_On4PCL = StripFlag.ON4PCL
    End Enum
    ''' <summary>
    ''' cRwy_Edge maps to PlacementFlag.SURFACE (&amp;H1000), and cApchLightsOpposite maps to
    ''' PV_LEFT (&amp;H80).
    ''' </summary>
    Friend Enum Flags_Placement
      cOmni = PlacementFlag.OMNI
      cRwy_Edge = PlacementFlag.SURFACE
      cApchLightsOpposite = PlacementFlag.PV_LEFT
    End Enum
    ''' <summary>
    ''' Intensity1 and Intensity2 are values of the two-bit intensity field (1 and 2), not separate
    ''' bits. Slope1 and Slope2 are both the whole strobe-sequence mask &amp;H7C.
    ''' </summary>
    Friend Enum FlagsPlacement
      Intensity1 = PlacementFlag.INTENSITY_LO
      Intensity2 = PlacementFlag.INTENSITY_MED
      Slope1 = PlacementFlag.STROBE_SEQ_MASK
      Slope2 = PlacementFlag.STROBE_SEQ_MASK
      Wires = PlacementFlag.SURFACE
    End Enum
    ''' <summary>
    ''' PulseCluster1 to PulseCluster5 all equal IND_STROBE (&amp;H10000). Several names here point
    ''' at bits whose meaning StripFlag ties to one family of strip types, e.g. JustificationL is
    ''' the bar offset-to-centre bit &amp;H20000.
    ''' </summary>
    Friend Enum FlagsStrip
      Intensity1 = StripFlag.INTENSITY_LO
      Intensity2 = StripFlag.INTENSITY_MED
      Intensity3 = StripFlag.INTENSITY_HI
      UnitsFeet = StripFlag.DIM_FT
      ThresholdParentFirst = StripFlag.END_PRIMARY
      Layout_2xN = StripFlag.BAR_STYLE_SINGLE
      LayoutXN = StripFlag.BAR_SPREAD_SPACING
      JustificationL = StripFlag.BAR_OFFSET_TO_CENTER
      JustificationR = StripFlag.BAR_OFFSET_TO_OUTER
      Slope1 = StripFlag.APP_STROBES_SEED_MASK
      CF_Noise = StripFlag.IND_OBS_FLASH
      PulseCluster1 = StripFlag.IND_STROBE
      PulseCluster2 = StripFlag.IND_STROBE
      PulseCluster3 = StripFlag.IND_STROBE
      PulseCluster4 = StripFlag.IND_STROBE
      PulseCluster5 = StripFlag.IND_STROBE
      ClusterFrequency = StripFlag.IND_STROBE_FREQ_MASK
      ClusterOffTime = StripFlag.IND_STROBE_SEED_MASK
    End Enum
    ''' <summary>
    ''' The bounding box starts inverted, with each Max at Double.MinValue and each Min at
    ''' Double.MaxValue, so taking the larger or smaller of a bound and any real coordinate replaces
    ''' it the first time. While no point has been taken in, Max &lt; Min.
    ''' </summary>
    <Serializable()> _
    Friend Class Surface
      ''' <summary>
      ''' L = 0, C = 1, R = 2 follows the same order as LinkLightFlag, SegmentLightsDone and the
      ''' three-entry arrays in Surface and Segment.
      ''' </summary>
      Enum Edge
        L
        C
        R
      End Enum

      Friend Type As Integer = 0
      Friend Name As String = ""
      Friend Lat_Max As Double = Double.MinValue
      Friend Lat_Min As Double = Double.MaxValue
      Friend Lon_Max As Double = Double.MinValue
      Friend Lon_Min As Double = Double.MaxValue
      Friend Segments As New List(Of Segment)
      Friend Flags As Integer = 0
      Friend Outline() As Point = {}
      Friend Curve As New List(Of Integer)
      ''' <summary>
      ''' Each of the three slots holds -1 until a link index is stored.
      ''' </summary>
      Friend NdxLink_Prev() As Integer = {-1, -1, -1}   'these are for a tadpole to mark the beginning of a surface
      Friend NdxLink_Next() As Integer = {-1, -1, -1}   'these are for a tadpole to mark the beginning of a surface
    End Class
    ''' <summary>
    ''' Index keeps the link index given to the constructor. Line and ndxMid each hold three
    ''' entries, and the bounds start inverted as in Surface.
    ''' </summary>
    <Serializable()> _
    Friend Class Segment

      ''' <summary>
      ''' The constructor has to create the three lists because Line(2) only declares array slots,
      ''' which hold Nothing until filled. Setting ndxMid to 0 repeats the Integer default.
      ''' </summary>
      Friend Sub New(ByVal iLink As Integer)
        Index = iLink

        Line(0) = New List(Of Geography.LatLon)
        Line(1) = New List(Of Geography.LatLon)
        Line(2) = New List(Of Geography.LatLon)
        ndxMid(0) = 0
        ndxMid(1) = 0
        ndxMid(2) = 0
      End Sub
      ''' <summary>
      ''' Utilities.DeepCopy returns an Object, and under Option Strict it needs the explicit CType
      ''' back to Segment. The same pattern is used by every DeepCopy and Clone in this module.
      ''' </summary>
      Friend Function DeepCopy() As Segment
        Return CType(Utilities.DeepCopy(Me), Segment)
      End Function
      Friend Index As Integer
      Friend Lat_Max As Double = Double.MinValue
      Friend Lat_Min As Double = Double.MaxValue
      Friend Lon_Max As Double = Double.MinValue
      Friend Lon_Min As Double = Double.MaxValue
      Friend Flags As Integer = 0
      Friend Outline() As Point = {}
      ''' <summary>
      ''' In Visual Basic, (2) is the upper bound, so this array has three elements, 0 to 2.
      ''' </summary>
      Friend Line(2) As List(Of Geography.LatLon)
      Friend ndxMid(2) As Integer
    End Class
    ''' <summary>
    ''' Vertices and Outline are separate lists, each created per instance by its field initializer.
    ''' </summary>
    <Serializable()> _
    Friend Class Apron
      Friend Vertices As New List(Of Geography.LatLon)
      Friend Outline As New List(Of Geography.LatLon)
      Friend Function DeepCopy() As Apron
        Return CType(Utilities.DeepCopy(Me), Apron)
      End Function
    End Class
    Friend Class ApronLightEdge
      Friend V_Start As Integer
      Friend V_End As Integer
    End Class
    <Serializable()> _
    Friend Class ApronEdgeLights
      ''' <summary>
      ''' The literal reads as bytes A, R, G, B: FF alpha, 00 red, 00 green, FF blue. Because the
      ''' alpha byte fills bit 31, the stored Integer is negative.
      ''' </summary>
      Friend ARGB As Integer = CInt(&HFF0000FF)   'solid blue
      Friend Spacing As Double = 0.0           'M
      Friend Vertices As New List(Of Geography.LatLon)
      Friend Function DeepCopy() As ApronEdgeLights
        Return CType(Utilities.DeepCopy(Me), ApronEdgeLights)
      End Function
    End Class
    ''' <summary>
    ''' The constructor sets the same empty name that the field initializer gives, and sets a fresh
    ''' position and a zero radius in metres.
    ''' </summary>
    <Serializable()> _
    Friend Class Parking
      Sub New()
        Name = ""
        Posn = New Geography.LatLon
        Radius = 0.0      'M
      End Sub
      Friend Name As String = ""
      Friend Posn As Geography.LatLon
      Friend Radius As Double
    End Class

    ''' <summary>
    ''' UsedInLink collects the indexes of the links that use this point. The Clear calls find the
    ''' list already empty, because field initializers run before the constructor body.
    ''' </summary>
    Friend Class TwyPt
      Friend UsedInLink As New List(Of Integer)
      Friend Sub New()
        Posn = New Geography.LatLon
        EndPt = False
        UsedInLink.Clear()
      End Sub
      Friend Sub New(posn_ As Geography.LatLon)
        Posn = posn_
        EndPt = False
        UsedInLink.Clear()
      End Sub
      Friend Function DeepCopy() As TwyPt
        Return CType(Utilities.DeepCopy(Me), TwyPt)
      End Function
      Friend Posn As Geography.LatLon
      Friend EndPt As Boolean     'pt at end of a segment
    End Class

    ''' <summary>
    ''' The constructor sets every index field to -1, meaning "none yet", and TypeNdx to 0, which
    ''' names no LinkTypeNdx value. Length is not assigned there and keeps the Double default 0.
    ''' </summary>
    <Serializable()> _
  Friend Class TwyLink
      Sub New()
        ID_Start = -1
        ID_End = -1
        ID_Name = -1
        Name = ""
        Width = 0.0
        Heading = 0.0
        TypeNdx = 0
        Flags = 0
        ' Each of the four corners gets its own new LatLon, so no two corners share an object.
        Corners = {New Geography.LatLon, New Geography.LatLon, New Geography.LatLon, New Geography.LatLon}
        QtyCL = 0
        SurfaceNdx = -1
        SegmentNdx = -1
        SelfNdx = -1
      End Sub
      Friend Function DeepCopy() As TwyLink
        Return CType(Utilities.DeepCopy(Me), TwyLink)
      End Function
      Friend ID_Start As Integer     'index of TwyPt where segment starts
      Friend ID_End As Integer       'index of TwyPt where segment ends
      Friend ID_Name As Integer      'index of TwyPt needed to orient name
      Friend Name As String
      Friend Width As Double        'M
      Friend Heading As Double      'rad True
      Friend Length As Double       'M
      Friend TypeNdx As Integer
      Friend Flags As Integer
      Friend Corners() As Geography.LatLon      'in same order as Link
      Friend QtyCL As Integer
      Friend SurfaceNdx As Integer    'index of surface containing this link
      Friend SegmentNdx As Integer    'index of link in surface containing this link
      Friend SelfNdx As Integer       'self index into list
    End Class


    ''' <summary>
    ''' l and Ctrline are separate point lists for one surface. The bounds start inverted as in
    ''' Surface.
    ''' </summary>
    Friend Class Outline
      Friend Index_Surface As Integer    'index of surface containg this point
      Friend l As New List(Of Geography.LatLon)
      Friend Ctrline As New List(Of Geography.LatLon)
      Friend Lat_Max As Double = Double.MinValue
      Friend Lat_Min As Double = Double.MaxValue
      Friend Lon_Max As Double = Double.MinValue
      Friend Lon_Min As Double = Double.MaxValue

    End Class

    ''' <summary>
    ''' Each runway gets its own ApproachLights and VASI objects for each end, created by the field
    ''' initializers, so changing one end's settings leaves the other end's alone.
    ''' </summary>
    Friend Class Runway

      Friend Posn_Ctr As New Geography.LatLon     'by definition lower number end, ie 20 vs 02

      Friend Posn_Threshold_Pri() As Geography.LatLon = {New Geography.LatLon, New Geography.LatLon}   'Threshold of primary end (threshold 0 is first)
      Friend Posn_Threshold_Sec() As Geography.LatLon = {New Geography.LatLon, New Geography.LatLon}   'Threshold of secondary end
      Friend Posn_Displaced_Pri() As Geography.LatLon = {New Geography.LatLon, New Geography.LatLon}  'for displaced threshold  
      Friend Posn_Displaced_Sec() As Geography.LatLon = {New Geography.LatLon, New Geography.LatLon}
      ''' <summary>
      ''' Three chevron points, each created as a separate LatLon.
      ''' </summary>
      Friend Posn_Chevron() As Geography.LatLon = {New Geography.LatLon, New Geography.LatLon, New Geography.LatLon}

      ''' <summary>
      ''' All three names in this declaration are Double and start at 0.
      ''' </summary>
      Friend Length, Width, Heading As Double
      Friend Name_Pri, Name_Sec As String

      Friend Displaced_Length_Pri, Displaced_Width_Pri As Double
      Friend Displaced_Length_Sec, Displaced_Width_Sec As Double
      Friend Overrun_Length_Pri, Overrun_Width_Pri As Double
      Friend Overrun_Length_Sec, Overrun_Width_Sec As Double
      Friend Lights_Edge As Integer
      Friend Lights_CL As Integer
      Friend Lights_CL_Red As Boolean
      Friend Approach_Pri As New ApproachLights
      Friend Approach_Sec As New ApproachLights
      Friend VASI_Pri As New VASI
      Friend VASI_Sec As New VASI
      Friend Edge_L As New List(Of Geography.LatLon)
      Friend Edge_R As New List(Of Geography.LatLon)
      Friend Outline As New List(Of Geography.LatLon)
      Friend CtrLine As New List(Of Geography.LatLon)
      Friend Corners() As Geography.LatLon = {New Geography.LatLon, New Geography.LatLon, New Geography.LatLon, New Geography.LatLon}


    End Class
    '
    Friend Class VASI
      Friend Type As Integer
      Friend Side_Left As Boolean
      Friend Bias_X, Bias_Z, Spacing As Double
      Friend Glideslope As Double


    End Class
    '
    Friend Class ApproachLights
      Friend System As Integer
      Friend Strobes As Integer
      Friend REIL As Boolean
      Friend Touchdown, EndLights As Boolean
    End Class

    ''' <summary>
    ''' Flags and ID are plain Integers, both 0 until assigned.
    ''' </summary>
    <Serializable()> _
  Friend Class LinkLights
      Friend Flags As Integer
      Friend ID As Integer

    End Class
    '
    Friend Enum PlacementFlag
      INTENSITY_LO = 1
      INTENSITY_MED = 2
      INTENSITY_HI = 3
      INTENSITY_MASK = 3
      STROBE_SEQ_MASK = &H7C
      STROBE_SEQ_SHIFT = 2
      PV_LEFT = &H80
      SURFACE = &H1000
      AGL = &H2000
      OMNI = &H4000
      AUTO_POINT = &H8000
    End Enum
    ''' <summary>
    ''' A new placement starts with no model (ModelIndex -1), one light, its own empty color list,
    ''' and zero elevation, heading, slope and spacing. Point is not set by the constructor.
    ''' </summary>
    <Serializable()> _
    Friend Class Placement
      Sub New()
        ModelIndex = -1
        Flags = 0
        Posn = New Geography.LatLon
        ColorIndex = New List(Of Integer)
        Elev = 0.0    'M
        Hdg = 0.0    'radians True
        Slope = 0.0    'radians
        Qty_Lights = 1
        Spacing_Lights = 0.0 'M
        Selected = False
      End Sub
      Friend Function DeepCopy() As Placement
        Return CType(Utilities.DeepCopy(Me), Placement)
      End Function
      Friend ModelIndex As Integer
      Friend Flags As Integer
      Friend Posn As Geography.LatLon
      Friend ColorIndex As List(Of Integer)   'up to 3
      Friend Elev As Double      'M
      Friend Hdg As Double       'rad True
      Friend Slope As Double     'rad
      Friend Qty_Lights As Integer
      Friend Spacing_Lights As Double  'M
      Friend Point As Point
      Friend Selected As Boolean
      ''' <summary>
      ''' The PlacementFlag and StripFlag bits under the names the approach placing uses. FlashIndex,
      ''' Fixed, ModelIsLight and NotEditable have no bit of their own and nothing reads them.
      ''' </summary>
      Friend Enum enumFlags
        FlashGroup = PlacementFlag.STROBE_SEQ_MASK
        FlashIndex = 0
        FlashInSimWhenOmnidirectional = PlacementFlag.OMNI
        FlashREIL = StripFlag.APP_STROBES_REIL
        Fixed = 0
        ModelIsLight = 0
        NotEditable = 0
      End Enum
    End Class
    '
    <Serializable()> _
  Public Class Strip   'srings are in form for Edit Form
      Friend SurfaceRef As String = ""
      Friend SegmentIndex As Integer = -1
      Friend Type As Integer = 0          'See StripType
      Friend Flags As Integer = 0          'See StripFlag
      Friend Config As String = ""
      Friend ModelNames(1) As String         'hi/lo
      ''' <summary>
      ''' ModelName and ModelName_Rwy_Edge both read and write ModelNames(0), while
      ''' ModelName_Rwy_Split and ModelName_REIL both use ModelNames(1). Which name applies depends
      ''' on the strip type, and writing one changes the other.
      ''' </summary>
      Public Property ModelName() As String
        Get
          Return ModelNames(0)
        End Get
        Set(ByVal value As String)
          ModelNames(0) = value
        End Set
      End Property
      Public Property ModelName_Rwy_Edge() As String
        Get
          Return ModelNames(0)
        End Get
        Set(ByVal value As String)
          ModelNames(0) = value
        End Set
      End Property
      Public Property ModelName_Rwy_Split() As String
        Get
          Return ModelNames(1)
        End Get
        Set(ByVal value As String)
          ModelNames(1) = value
        End Set
      End Property
      Public Property ModelName_REIL() As String
        Get
          Return ModelNames(1)
        End Get
        Set(ByVal value As String)
          ModelNames(1) = value
        End Set
      End Property
      Friend Qty_Towers As String = ""
      Friend Qty_Lights As String = ""
      Friend Spacing_Towers As String = ""   'M
      Friend Spacing_Lights As String = ""    'M
      Friend Offset_FromEnd As String = ""
      ''' <summary>
      ''' Extra(0) lies behind Offset_FromEnd_REIL, Offset_Across, Corner_Deg, GlideSlope and
      ''' Period. Extra(1) lies behind Offset_FromEdge_REIL, Offset_Along, MaxLightInterval_Deg and
      ''' OnFor. These properties are different names for just two stored strings.
      ''' </summary>
      Public Property Offset_FromEnd_REIL() As String
        Get
          Return Extra(0)
        End Get
        Set(ByVal value As String)
          Extra(0) = value
        End Set
      End Property
      Friend Offset_FromEdge As String = ""    'M
      Public Property Offset_FromEdge_REIL() As String
        Get
          Return Extra(1)
        End Get
        Set(ByVal value As String)
          Extra(1) = value
        End Set
      End Property
      Friend Offset_FromCL As String = ""     'M
      Public Property Offset_Across() As String
        Get
          Return Extra(0)
        End Get
        Set(ByVal value As String)
          Extra(0) = value
        End Set
      End Property
      Public Property Offset_Along() As String
        Get
          Return Extra(1)
        End Get
        Set(ByVal value As String)
          Extra(1) = value
        End Set
      End Property
      Friend Length As String = ""    'M
      Public Property Corner_Deg() As String
        Get
          Return Extra(0)
        End Get
        Set(ByVal value As String)
          Extra(0) = value
        End Set
      End Property
      Public Property MaxLightInterval_Deg() As String
        Get
          Return Extra(1)
        End Get
        Set(ByVal value As String)
          Extra(1) = value
        End Set
      End Property
      Public Property GlideSlope() As String
        Get
          Return Extra(0)
        End Get
        Set(ByVal value As String)
          Extra(0) = value
        End Set
      End Property
      Public Property Period() As String
        Get
          Return Extra(0)
        End Get
        Set(ByVal value As String)
          Extra(0) = value
        End Set
      End Property
      Public Property OnFor() As String
        Get
          Return Extra(1)
        End Get
        Set(ByVal value As String)
          Extra(1) = value
        End Set
      End Property
      ''' <summary>
      ''' Two slots, indexes 0 and 1. The constructor sets both to "" so that the shared getters
      ''' never return Nothing.
      ''' </summary>
      Friend Extra(1) As String
      Friend Placements As New List(Of Placement)
      Friend RefPosn As Geography.LatLon
      Friend Function DeepCopy() As Strip
        Return CType(Utilities.DeepCopy(Me), Strip)
      End Function
      Sub New()
        Dim i As Integer

        'Set defaults
        Flags = (Flags And Not StripFlag.DIM_FT) Or (CInt(k2M_Dist <> 1) And StripFlag.DIM_FT)
        ' The slots of a String array start as Nothing and are set to "" here.
        For i = 0 To ModelNames.GetUpperBound(0)
          ModelNames(i) = ""
        Next
        For i = 0 To Extra.GetUpperBound(0)
          Extra(i) = ""
        Next
      End Sub
    End Class
    ''' <summary>
    ''' Bits 0 and 1 hold intensity, bits 2 and 3 the runway end, bit 4 the units, bits 5 to 7
    ''' on/surface switches and bits 8 to 10 complexity. From bit 16 up the bits are reused per
    ''' strip family: &amp;H10000 is RWY_EDGE_CAUTION, TWY_CL_OMNI, APP_THRESHOLD_CNTR,
    ''' BAR_OFFSET_TO_INNER and IND_STROBE at once, so those bits mean something only together with
    ''' Strip.Type.
    ''' </summary>
    <Serializable()> _
  Enum StripFlag
      INTENSITY_LO = 1
      INTENSITY_MED = 2
      INTENSITY_HI = 3
      INTENSITY_MASK = INTENSITY_LO Or INTENSITY_MED Or INTENSITY_HI
      END_PRIMARY = &H4   'rwy ends, primary to L (by definition <180 heading)
      END_SECONDARY = &H8
      END_MASK = END_PRIMARY Or END_SECONDARY
      DIM_FT = &H10                       'Distance unites 0=M, 1=Ft
      ON4PCL = &H20                       'Lights ON for PhaseOfLight
      ON24HRS = &H40                      'Lights ON for 24 hours
      SURFACE = &H80                      'Lights on surface
      ''' <summary>
      ''' Read the field as (Flags And &amp;H700) &gt;&gt; 8; SPARSE = 2 is stored as &amp;H200.
      ''' </summary>
      COMPLEXITY_MASK = &H700             'complexity of strip, VERY_SPARSE = 1 ... EXTREMELY_DENSE = 6
      COMPLEXITY_SHIFT = 8
      RWY_EDGE_CAUTION = &H10000
      RWY_EDGE_FILLGAPS = &H20000
      RWY_EDGE_DISPLACED_WHITE = &H40000
      RWY_EDGE_FIRST_LIGHT = &H80000
      RWY_CL_LIGHTS = &H100000
      RWY_CL_CAUTION = &H200000
      TWY_CL_OMNI = &H10000
      TWY_CL_SPLIT = &H20000
      TWY_INC_CLOSED = &H40000
      APP_THRESHOLD_CNTR = &H10000
      APP_SIDEBAR_LENGTH_1000 = &H20000
      APP_TERMINATING_BAR = &H40000
      APP_TERM_WING_BAR = &H80000
      APP_STROBES_REIL = &H100000
      ''' <summary>
      ''' Bits 21 to 23 hold a seed from 0 to 7, read as (Flags And &amp;HE00000) &gt;&gt; 21.
      ''' </summary>
      APP_STROBES_SEED_MASK = &HE00000
      APP_STROBES_SEED_SHIFT = 21
      APP_EFFECT = &H1000000
      APP_THRESHOLD_NOSURFACE = &H2000000
      ''' <summary>
      ''' Bits 16 to 18 hold a PVType_Ndx from 0 to 7; VASI = 2 is stored as 2 &lt;&lt; 16 =
      ''' &amp;H20000.
      ''' </summary>
      PV_TYPE_MASK = &H70000
      PV_TYPE_SHIFT = 16
      PV_LEFT = &H100000         'PAPI/VASI is to L
      PV_RIGHT = &H200000        'PAPI/VASI is to R
      PV_TVASI_RED = &H400000    'Last row for T-VASI is red
      PV_NOSTRIP = &H800000      'No Strips for this row
      ''' <summary>
      ''' The three offset choices take bits 16 to 18 and are picked out with BAR_OFFSET_MASK
      ''' (&amp;H70000). The spread choices take bits 19 to 21 and the single style takes bit 22.
      ''' </summary>
      BAR_OFFSET_TO_INNER = &H10000  'Default
      BAR_OFFSET_TO_CENTER = &H20000
      BAR_OFFSET_TO_OUTER = &H40000
      BAR_OFFSET_MASK = BAR_OFFSET_TO_INNER Or BAR_OFFSET_TO_CENTER Or BAR_OFFSET_TO_OUTER
      BAR_SPREAD_SPACING = &H80000       'default
      BAR_SPREAD_WIDTH = &H100000
      BAR_SPREAD_UNIFORM = &H200000
      BAR_STYLE_SINGLE = &H400000
      ''' <summary>
      ''' Bit 16 switches the strobe on, bits 17 to 23 hold a frequency from 0 to 127 and bits 24 to
      ''' 26 a seed from 0 to 7; a frequency of 10 is stored as 10 &lt;&lt; 17 = &amp;H140000. Bit
      ''' 27 is the obstruction flash.
      ''' </summary>
      IND_STROBE = &H10000
      IND_STROBE_FREQ_MASK = &HFE0000     '7 bits
      IND_STROBE_FREQ_SHIFT = 17
      IND_STROBE_SEED_MASK = &H7000000    '3 bits
      IND_STROBE_SEED_SHIFT = 24
      IND_OBS_FLASH = &H8000000
    End Enum
    ''' <summary>
    ''' Each _LO and _HI pair bounds one family: runway 10 to 12, taxiway 20 to 22, approach 30 to
    ''' 45, PAPI/VASI 60 and bars 70 to 72. Test membership with Type &gt;= X_LO AndAlso Type &lt;=
    ''' X_HI. Many names share a value, e.g. LINE_LO and LINE are both 5.
    ''' </summary>
    <Serializable()> _
  Enum StripType
      LIGHT = 1
      LINE_LO = 5
      LINE = 5
      EDITED_TWY = 6
      Line_HI = 6
      RWY_LO = 10
      RWY_EDGE_LEFT = 10
      RWY_EDGE_RIGHT = 11
      RWY_CTRLINE = 12
      RWY_HI = 12
      TWY_LO = 20
      TWY_EDGE_LEFT = 20
      TWY_EDGE_RIGHT = 21
      TWY_CTRLINE = 22
      TWY_HI = 22
      APP_LO = 30
      APP_TDZONE = 30
      APP_THRESHOLD = 31
      APP_CTRLINE = 32
      APP_CTRLINE_0_300 = 33
      APP_CTRLINE_300_600 = 34
      APP_CTRLINE_600_900 = 35
      APP_CROSS_150 = 36
      APP_CROSS_300 = 37
      APP_CROSS_450 = 38
      APP_CROSS_600 = 39
      APP_CROSS_750 = 40
      APP_CROSS_900 = 41
      APP_SIDEBARS = 42
      APP_TERMBARS = 43
      APP_WINGBARS = 44
      APP_STROBES = 45
      APP_HI = 45
      PV_LO = 60
      PV = 60
      PV_HI = 60
      BAR_LO = 70
      BAR_RWYEND = 70
      BAR_DISPLACED = 71
      BAR_OTHER = 72
      BAR_HI = 72
      STRIPTYPE_MAX = 72
      'names used by AirportSurfaces and PlaceAppLights
      Rwy_Ctr_Hd = RWY_LO
      Rwy_Ctr_Mkd = RWY_HI
      Twy_Ctr_Mkd = LINE_LO
      Twy_Hd_Mkd = TWY_LO
      Twy_Angle_Mkd = TWY_HI
      Twy_Angle_unMkd = TWY_EDGE_LEFT
      Twy_Hold_unMkd = TWY_EDGE_RIGHT
      Twy_TW_Edited = EDITED_TWY
      Alignment_Bars = APP_LO
      Sequence_Flashers = APP_HI
      TZDZone = APP_TDZONE
      LeadingEdge = APP_THRESHOLD
      CLApproach = APP_CTRLINE
      CLApproach1 = APP_CTRLINE_0_300
      CLApproach2 = APP_CTRLINE_300_600
      CLApproach3 = APP_CTRLINE_600_900
      SideBars = APP_SIDEBARS
      CrossBar = APP_TERMBARS
      Strobes = APP_STROBES
      PAPI = PV
      Bar_Debrief = BAR_LO
      Bar_Visual = BAR_HI
    End Enum
    'must match aStripType below
    Friend aStripType(72) As String
    ''' <summary>
    ''' Gives one label to every distinct StripType value. Aliases share an index with the member
    ''' they equal, so they get the same label. This must run before aStripType is read.
    ''' </summary>
    Friend Sub FillStripType()
      aStripType(StripType.LIGHT) = "Single Light"
      aStripType(StripType.LINE) = "Line of Lights"
      aStripType(StripType.EDITED_TWY) = "Edited Taxiway"
      aStripType(StripType.RWY_EDGE_LEFT) = "Rwy Edge (Left)"
      aStripType(StripType.RWY_EDGE_RIGHT) = "Rwy Edge (Right)"
      aStripType(StripType.RWY_CTRLINE) = "Rwy CtrLine"
      aStripType(StripType.TWY_EDGE_LEFT) = "Twy Edge (Left)"
      aStripType(StripType.TWY_EDGE_RIGHT) = "Twy Edge (Right)"
      aStripType(StripType.TWY_CTRLINE) = "Twy CtrLine"
      aStripType(StripType.APP_TDZONE) = "Approach - TD Zone"
      aStripType(StripType.APP_THRESHOLD) = "Approach - Threshold"
      aStripType(StripType.APP_CTRLINE) = "Approach - CtrLine"
      aStripType(StripType.APP_CTRLINE_0_300) = "Approach - CtrLine - 0-300"
      aStripType(StripType.APP_CTRLINE_300_600) = "Approach - CtrLine - 300-600"
      aStripType(StripType.APP_CTRLINE_600_900) = "Approach - Ctrline - 600-900"
      aStripType(StripType.APP_CROSS_150) = "Approach - Crossbar 150"
      aStripType(StripType.APP_CROSS_300) = "Approach - Crossbar 300"
      aStripType(StripType.APP_CROSS_450) = "Approach - Crossbar 450"
      aStripType(StripType.APP_CROSS_600) = "Approach - Crossbar 600"
      aStripType(StripType.APP_CROSS_750) = "Approach - Crossbar 750"
      aStripType(StripType.APP_CROSS_900) = "Approach - Crossbar 900"
      aStripType(StripType.APP_SIDEBARS) = "Approach - Side Bars"
      aStripType(StripType.APP_TERMBARS) = "Approach - Termination Bars"
      aStripType(StripType.APP_WINGBARS) = "Approach - Wing Bars"
      aStripType(StripType.APP_STROBES) = "Approach - Strobes"
      aStripType(StripType.PV_LO) = "PAPI/VASI(s)"
      aStripType(StripType.BAR_RWYEND) = "Runway End"
      aStripType(StripType.BAR_DISPLACED) = "Runway End - Displaced"
      aStripType(StripType.BAR_OTHER) = "Light Bars"

    End Sub
    '
    Friend Class Compare_Light
      Implements IComparer(Of Light)
      Friend Function Compare(x As Light, y As Light) As Integer Implements IComparer(Of Light).Compare
        ' String.Compare puts a Nothing name before any string instead of throwing.
        Return String.Compare(x.Name, y.Name, True)
      End Function
    End Class
    ''' <summary>
    ''' Posn(0) is a one-element array whose only slot holds Nothing until an OffsetXYZ is stored in
    ''' it.
    ''' </summary>
    <Serializable()> _
    Friend Class Light   'srings are in form for Edit Form
      Friend Name As String = ""
      Friend TypeNdx As Integer = -1  'See LightType
      Friend Spread_H As Integer = 0
      Friend Spread_V As Integer = 0
      Friend Size_Bahr As Single = 0.0F
      Friend Size_Mipped As Single = 0.0F
      Friend Size_Effect As Single = 0.0F
      Friend Range_NM As Single = 0.0F
      Friend Omni As Boolean = False
      Friend Posn(0) As OffsetXYZ
      Friend BaseModel As String = ""
      Friend Qty_Lights As Integer = 0
      Friend Spacing As Single = 0.0F  'M
      Friend Width As Single = 0.0F
      Friend Function DeepCopy() As Light
        Return CType(Utilities.DeepCopy(Me), Light)
      End Function
    End Class

    <Serializable()> _
    Friend Class AttPt
      Friend guid As Guid
      Friend post As Boolean
      Friend Offset As New OffsetXYZ
    End Class
    ''
    <Serializable()> _
  Friend Class OffsetXYZ   'in M
      Friend x, y, z As Single
      Sub New()
        x = 0.0
        y = 0.0
        z = 0.0
      End Sub
      Friend Sub New(ByVal x_ As Single, ByVal y_ As Single, ByVal z_ As Single)
        x = x_
        y = y_
        z = z_
      End Sub
      Friend Function DeepCopy() As OffsetXYZ
        Return CType(Utilities.DeepCopy(Me), OffsetXYZ)
      End Function
    End Class
    '
    <Serializable()> _
    Friend Class ModelRef   'references for one model
      Sub New()
      End Sub
      Friend name As String
      Friend guid As Guid = Guid.Empty
      Friend guid_Att As Guid = Guid.Empty
      Friend strip As Strip
      Friend p As Placement
      Friend light As Light
      Friend colorNdxF As Integer
      Friend colorNdxB As Integer
      Friend needsControl As Boolean
      Friend lightSource As Integer   'BGL, Effect
      ''' <summary>
      ''' The four names map to LightSource values 1 to 4; LightSource.NONE (0) has no name here.
      ''' </summary>
      Friend Enum TypeLightSource   'values of lightSource, as in LightSource
        Mesh = Definitions.LightSource.BGL_LIGHTS
        Strip_Effect = Definitions.LightSource.EFFECTS
        Strip_EffectwLight = Definitions.LightSource.EFFECTS_MIPPED
        Bahr = Definitions.LightSource.BAHR
      End Enum
      Friend killShadows As Boolean
      Friend fFSVer_Mdl As Integer
      Friend listOffsets As New List(Of OffsetXYZ)
      Friend lightBar As Boolean
      Friend Function DeepCopy() As ModelRef
        Return CType(Utilities.DeepCopy(Me), ModelRef)
      End Function
    End Class
    '
    Friend Class Compare_ModelRef
      Implements IComparer(Of ModelRef)
      ''' <summary>
      ''' Orders model references by name with the case ignored, as Compare_Light does for lights.
      ''' </summary>
      Friend Function Compare(x As ModelRef, y As ModelRef) As Integer Implements IComparer(Of ModelRef).Compare
        Return String.Compare(x.name, y.name, True)
      End Function
    End Class
    '
    ' Holds color definitions for reading effects.cfg and effects file !effectList.txt
    ' 
    Friend Class Compare_Color
      Implements IComparer(Of ColorDef)
      Friend Function Compare(x As ColorDef, y As ColorDef) As Integer Implements IComparer(Of ColorDef).Compare
        ' Unlike the other two comparers, CompareTo uses culture rules and respects case, and it
        ' throws if x.Name is Nothing.
        Return x.Name.CompareTo(y.Name)
      End Function
    End Class
    ''' <summary>
    ''' Umin, Umax, Vmin and Vmax use -1 to mean "no texture range". RGB_Adjust starts at 100 and
    ''' Light_Size_Mult at 1.
    ''' </summary>
    Friend Class ColorDef
      Friend Function DeepCopy() As ColorDef
        Return CType(Utilities.DeepCopy(Me), ColorDef)
      End Function
      Friend Name As String = ""
      Friend ARGB As Integer = 0          'alpha may be 0, copy from .m1 file if full opaque delecation
      Friend Umin As Single = -1.0F   'texture definition; -1 if undefined
      Friend Umax As Single = -1.0F
      Friend Vmin As Single = -1.0F
      Friend Vmax As Single = -1.0F
      Friend RGB_Adjust As Integer = 100
      Friend Light_Size_Mult As Single = 1.0F   'scale of size to create effect file
      Friend Effect_Name As String = ""
      Friend UserColor As Boolean = False         'true if the user modified the color here
    End Class

    ''
    '   Properties from FS2004 SDK; materials_guide.doc, Chapter 1, material.doc
    <Serializable()> _
      Public Class Material : Implements IDisposable
      Public Name As String
      Public Flags As Integer
      Public Flags2 As Integer
      Public RGBA_Diffuse As String
      Public RGBA_Specular As String
      Public Color_Diffuse_Red As Single
      Public Color_Diffuse_Green As Single
      Public Color_Diffuse_Blue As Single
      Public Color_Diffuse_Alpha As Single
      Public Color_Specular_Red As Single
      Public Color_Specular_Green As Single
      Public Color_Specular_Blue As Single
      Public Color_Specular_Alpha As Single
      Public SpecularPower As Single
      Public Scale_Detail As Single
      Public Scale_Bump As Single
      Public Scale_Reflection As Single
      Public PrecipitationOffset As Single
      Public Scale_SpecularMapPower As Single
      Public Specular_Blooom_Floor As Single
      Public Scale_AmbientLight As Single
      Public Source_Blend As Integer
      Public Destination_Blend As Integer
      Public AlphaTest_Mode As Integer
      Public AlphaTest_Threshold As Single
      Public FinalAlphaMultiply As Single
      Public ZBias_Offset As Single

      Friend Const Flag_IsSpecular As Integer = &H1
      Friend Const Flag_HasDiffuseTexture As Integer = &H2
      Friend Const Flag_HasBumpMap As Integer = &H4
      Friend Const Flag_HasSpecularMap As Integer = &H8
      Friend Const Flag_HasDetailMap As Integer = &H10
      Friend Const Flag_HasReflectMap As Integer = &H20
      Friend Const Flag_UseGlobalEnvironmentMap As Integer = &H40
      Friend Const Flag_HasEmissiveMap As Integer = &H80
      Friend Const Flag_UseFresnel_Reflection As Integer = &H100
      Friend Const Flag_UseFresnel_Diffuse As Integer = &H200
      Friend Const Flag_UseFresnel_Specular As Integer = &H400
      Friend Const Flag_PrecipitationOffset As Integer = &H800
      Friend Const Flag_ShowPrecipitation As Integer = &H1000
      Friend Const Flag_BlendEnv_InvDiffuseAlpha As Integer = &H2000
      Friend Const Flag_BlendEnv_SpecularAlpha As Integer = &H4000
      Friend Const Flag_AssumeVerticalNormal As Integer = &H8000
      Friend Const Flag_ZWriteAlpha As Integer = &H10000
      Friend Const Flag_NoZWrite As Integer = &H20000
      Friend Const Flag_Bloom_Copy As Integer = &H40000
      Friend Const Flag_Bloom_ModWithAlpha As Integer = &H80000
      Friend Const Flag_VolumeShadow As Integer = &H100000
      Friend Const Flag_NoShadow As Integer = &H200000
      Friend Const Flag_ZTestAlpha As Integer = &H400000
      Friend Const Flag_EMode_Blend As Integer = &H800000
      Friend Const Flag_FinalAlphaAtRender As Integer = &H1000000
      Friend Const Flag_Unallocated As Integer = &H2000000
      Friend Const Flag_SkinnedMesh As Integer = &H4000000
      Friend Const Flag_AllowBloom As Integer = &H8000000
      Friend Const Flag_AllowEmissiveBloom As Integer = &H10000000
      Friend Const Flag_BlendDiffuseByDiffuseAlpha As Integer = &H20000000
      Friend Const Flag_BlendDiffuseByInvSpecularAlpha As Integer = &H40000000
      Friend Const Flag_PrelitVertices As Integer = &H80000000I

      Friend Const Flag2_BlendConstant As Integer = &H1
      Friend Const Flag2_ForceWrap As Integer = &H2
      Friend Const Flag2_ForceClamp As Integer = &H4
      Friend Const Flag2_DoubleSided As Integer = &H8
      Friend Const Flag2_EMode_AdditiveNightOnlyUserControlled As Integer = &H10
      Friend Const Flag2_EMode_BlendUserControlled As Integer = &H20
      Friend Const Flag2_EMode_Multiply As Integer = &H40
      Friend Const Flag2_EMode_MultiplyUserControlled As Integer = &H80
      Friend Const Flag2_EMode_Additive As Integer = &H100
      Friend Const Flag2_EMode_AdditiveUserControlled As Integer = &H200

      Friend Const EmissiveMode_Additive As String = "Additive"
      Friend Const EmissiveMode_Additive_NightOnly As String = "Additive-Night Only"
      Friend Const EmissiveMode_Additive_UserControlled As String = "Additive-UserControlled"
      Friend Const EmissiveMode_Additive_NightOnly_UserControlled As String = "Additive-Night Only-UserControlled"
      Friend Const EmissiveMode_Blend As String = "Blend"
      Friend Const EmissiveMode_Blend_UserControlled As String = "Blend-UserControlled"
      Friend Const EmissiveMode_Multiply As String = "Multiply"
      Friend Const EmissiveMode_Multiply_UserControlled As String = "Multiply-UserControlled"

      ''' <summary>
      ''' The blend indexes run from 1 to 9 and pair, in the same order, with the text names below;
      ''' 0 is not one of them.
      ''' </summary>
      Friend Const Blend_Zero_Index As Integer = 1
      Friend Const Blend_One_Index As Integer = 2
      Friend Const Blend_SrcColor_Index As Integer = 3
      Friend Const Blend_InvSrcColor_Index As Integer = 4
      Friend Const Blend_SrcAlpha_Index As Integer = 5
      Friend Const Blend_InvSrcAlpha_Index As Integer = 6
      Friend Const Blend_DestAlpha_Index As Integer = 7
      Friend Const Blend_InvDestAlpha_Index As Integer = 8
      Friend Const Blend_DestColor_Index As Integer = 9
      'versions for user control
      Friend Const Blend_Zero As String = "Zero"
      Friend Const Blend_One As String = "One"
      Friend Const Blend_SrcColor As String = "srcColor"
      Friend Const Blend_InvSrcColor As String = "invSrcColor"
      Friend Const Blend_SrcAlpha As String = "srcAlpha"
      Friend Const Blend_InvSrcAlpha As String = "invSrcAlpha"
      Friend Const Blend_DestAlpha As String = "destAlpha"
      Friend Const Blend_InvDestAlpha As String = "invDestAlpha"
      Friend Const Blend_DestColor As String = "destColor"

      ''' <summary>
      ''' The alpha-test indexes run from 1 to 8, in the same order as the text names below.
      ''' </summary>
      Friend Const AlphaTest_Never_Index As Integer = 1
      Friend Const AlphaTest_Less_Index As Integer = 2
      Friend Const AlphaTest_Equal_Index As Integer = 3
      Friend Const AlphaTest_LessEqual_Index As Integer = 4
      Friend Const AlphaTest_Greater_Index As Integer = 5
      Friend Const AlphaTest_NotEqual_Index As Integer = 6
      Friend Const AlphaTest_GreaterEqual_Index As Integer = 7
      Friend Const AlphaTest_Always_Index As Integer = 8
      'versions for user control
      Friend Const AlphaTest_Never As String = "Never"
      Friend Const AlphaTest_Less As String = "Less Than"
      Friend Const AlphaTest_Equal As String = "Equal"
      Friend Const AlphaTest_LessEqual As String = "Less Than/Equal"
      Friend Const AlphaTest_Greater As String = "Greater"
      Friend Const AlphaTest_NotEqual As String = "Not Equal"
      Friend Const AlphaTest_GreaterEqual As String = "Greater/Equal"
      Friend Const AlphaTest_Always As String = "Always"
      ''' <summary>
      ''' Returns a Material built by Utilities.DeepCopy and cast back, as the DeepCopy methods of
      ''' the other classes do.
      ''' </summary>
      Friend Function Clone() As Material
        Return CType(Utilities.DeepCopy(Me), Material)
      End Function
      ''' <summary>
      ''' Only calls GC.SuppressFinalize; the class holds value fields and strings and releases
      ''' nothing here.
      ''' </summary>
      Friend Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
      End Sub

    End Class   'Note material in FS9 is slightly different appearance than in FSX  (esp in the RW)
    '   So, our FSX implementation is adjusted a bit from FS9 here
    '

    ''
    '   Definitions for drop downs in UI.
    '
    Friend Enum DataTypeNdx
      RWY
      PV
      BAR
      APP
      TWY
      LINE
      Surface
      Strip
      AllChecked_LO = RWY
      AllChecked_Hi = LINE
    End Enum
    Friend Class DataType
      ''' <summary>
      ''' The arguments come in the order text, low type, high type. InStock and InData start False,
      ''' and Checkbox stays Nothing until assigned.
      ''' </summary>
      Sub New(ByVal text_ As String, ByVal typeLo_ As Integer, ByVal typeHi_ As Integer)
        Text = text_
        InStock = False
        InData = False
        TypeHi = typeHi_
        TypeLo = typeLo_
      End Sub
      Friend Checkbox As CheckBox = Nothing
      Friend Text As String
      Friend InStock As Boolean
      Friend InData As Boolean
      Friend TypeHi As Integer
      Friend TypeLo As Integer
    End Class

    ''
    '   Definitions for .ini file handling
    <Serializable()> _
    Friend Class INI
      Friend guid As Guid
      Friend pathINI As String
    End Class

    ''
    <Serializable()> _
    Friend Class xRef  'reference name for import/exports
      Friend type As String          'old name in BGLC compile.cfg
      Friend listLights_Ndx As Integer   'where is a ref in listLights
      Friend ModelType_Ndx As Integer    'Model type (EDGE, SPLIT etc)
      Friend qty As Integer
      Friend spacing As Single
      Friend Function DeepCopy() As xRef
        Return CType(Utilities.DeepCopy(Me), xRef)
      End Function
    End Class
    ''
    '   Definitions for conversion of old EVMEREX colors (mostly named) to xml list
    <Serializable()> _
    Friend Enum ColorNdx As Byte   'references list name, so do not change those
      NONE
      AMBER
      BLUE
      DARK
      GREEN
      RED
      WHITE
      CUSTOM_1
      CUSTOM_2
      CUSTOM_3
      BEACON
      OBSTRUCTION
      PAPI_RED
      PAPI_WHITE
      STROBE
      WIGWAG
    End Enum
    Friend aColorName() As String = {"", "Amber", "Blue", "Dark", "Green", "Red", "White", "Custom1", "Custom2", "Custom3", "Beacon", "Obstruction", "PAPI-Red", "PAPI-White", "Strobe", "Wigwag"}

    ''
    '   Old color definitions for import
    <Serializable()> _
    Friend Class OldColor
      Friend old As String  'old colorDef name
      Friend newNdx As Integer   'new listColors index
    End Class

    ''
    '   Definitions for No-import types
    <Serializable()> _
    Friend Class NoImport  'don't import those lights from FSX bgl
      Friend type As String 'old name in BGLC compile.cfg
      Friend posn As Geography.LatLon
      Sub New(type_ As String, ByVal posn_ As Geography.LatLon)
        type = type_
        posn = posn_.DeepCopy
      End Sub
    End Class

    ''
    '   Definitions for Undo-Redo
    Friend Class UndoRedo  'for undo/redo processing
      ''' <summary>
      ''' ByRef only lets the constructor see the caller's variables. The fields keep the references
      ''' they held at that moment, so reassigning the caller's variables later does not change this
      ''' step.
      ''' </summary>
      Sub New(ByVal index_ As Integer, ByRef stripNew As Strip, ByRef stripOld As Strip)
        Index = index_
        Strip_New = stripNew
        Strip_Old = stripOld
      End Sub
      Public Index As Integer
      Friend Strip_New As Strip
      Friend Strip_Old As Strip
      Friend Link As TwyLink        'a link whose light flags the step changed; LinkFlags holds those it had on the other side of the step
      ''' <summary>
      ''' LinkFlags is 0 until set, and Link stays Nothing for steps that touched no link.
      ''' </summary>
      Friend LinkFlags As Integer

    End Class

  End Module
End Namespace
