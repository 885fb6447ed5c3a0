Module Geography

    Friend Const TWO_PI As Double = 2 * Math.PI
    Friend Const DEG2RAD As Double = Math.PI / 180     ' Multiply degrees to get radians
    Friend Const RAD2DEG As Double = 180 / Math.PI     ' Multiply radians to get degrees
    Friend Const FT2M As Double = 0.304801
    Friend Const M2FT As Double = 3.28083
    ''' <summary>
    ''' DEG2M_Lat is the base for the other length factors. RAD2M = 111,130.56 × 180/π ≈ 6,367,311.8
    ''' and NM2M = 111,130.56 / 60 ≈ 1,852.18, so changing it means recomputing the rest.
    ''' </summary>
    Friend Const DEG2M As Double = 111130.55555555556          ' very close for both lat and lon
    Friend Const DEG2M_Lat As Double = 111130.55555555556
    Friend Const DEG2M_Lon As Double = 111319.44444444444
    Friend Const M2DEG As Double = 8.998425275576774E-06
    Friend Const RAD2M As Double = 6367311.808277457
    Friend Const RAD2M_Lat As Double = 6367311.808277457
    Friend Const RAD2M_Lon As Double = 6378134.344407706
    Friend Const M2RAD As Double = 1.5705214855349278E-07
    Friend Const DEG2FT As Double = 364600.46058333333          ' Multiply degrees to get feet
    Friend Const FT2DEG As Double = 2.7427282960643416E-06      ' Multiply feet to get degrees
    Friend Const RAD2FT As Double = 20890067.59995093
    Friend Const FT2RAD As Double = 4.78696392539366E-08
    Friend Const DEG2NM As Double = 60                 '60 minutes
    Friend Const NM2DEG As Double = 1 / DEG2NM           '0.016666666666666666
    Friend Const NM2M As Double = 1852.175925925926
    Friend Const M2NM As Double = 0.0005399055165346063
    Friend Const NM2FT As Double = 6076.674343055556
    Friend Const FT2NM As Double = 0.00016456369776386047
    Friend Const RAD2NM As Double = 3437.746770784939
    Friend Const NM2RAD As Double = 0.0002908882086657216
    Friend Const NM2LAT As Double = 1 / 60
    ' Conversion const's for packing and unpacking lat/lons
    Private Const KLAT As Double = 90.0 / (2 ^ 28)
    Private Const KLON As Double = 4.470348358154297E-07
    ''' <summary>
    ''' Ellipsoid from the latest setEllipsoid call, shared by both UTM conversions; WGS 84 before
    ''' the first.
    ''' </summary>
    Private a As Double = 6378137
    Private eccSquared As Double = 0.00669438

    ' Ellipsoid model constants (actual values here are for WGS84)
    Private GD_semiMajorAxis As Double = 6378137.0
    Private GD_TranMercB As Double = 6356752.314245
    Private GD_geocentF As Double = 0.003352810664

    <Serializable>
    Friend Class LatLon                                ' same as LatLng

        ''' <summary>
        ''' Units are not recorded. The GreatCircle overloads take radians, while CalcDistAndHeading
        ''' and PositionFromDistAndHeading take degrees.
        ''' </summary>
        Friend Lat As Double
        Friend Lon As Double

        Friend Sub New()
            Lat = 0
            Lon = 0
        End Sub
        Friend Sub New(ByVal posn As LatLon)
            Lat = posn.Lat
            Lon = posn.Lon
        End Sub
        Friend Sub New(ByVal lat_ As Double, ByVal lon_ As Double)
            Lat = lat_
            Lon = lon_
        End Sub
        Friend Function DeepCopy() As LatLon
            Return CType(Utilities.DeepCopy(Me), LatLon)
        End Function

    End Class

    Public Class LatLng
        Public Property Lat As Double
        Public Property Lon As Double
    End Class

    Public Class UTM
        Public Property Easting As Double
        Public Property Northing As Double
        Public Property ZoneNumber As Integer
        Public Property ZoneLetter As String

        Public Overrides Function ToString() As String
            Return "Zone: " & ZoneNumber & ZoneLetter & "Easting:  " & Easting & " Northing: " & Northing
        End Function
    End Class

    ''' <summary>
    ''' Returns nHdg2 − nHdg1 folded once by 360, so it lands in [-180, 180] when both inputs are
    ''' within 0–360. Example: 350 to 10 gives -340 + 360 = 20.
    ''' </summary>
    Friend Function HdgDiff(ByVal nHdg1 As Double, ByVal nHdg2 As Double) As Double
        '-----------------------------------------------------------------------------------
        'Purpose:           Calc Hdg difference so that it is between -180 and 180
        'Inputs:            nHdg1,nHdg2 = 2 Hdgs to compare (deg)
        'Outputs:           Hdg Diff value (deg)
        '-----------------------------------------------------------------------------------

        Dim nHdgDiff As Double

        nHdgDiff = nHdg2 - nHdg1
        If nHdgDiff > 180 Then
            HdgDiff = nHdgDiff - 360
        ElseIf nHdgDiff < -180 Then
            HdgDiff = nHdgDiff + 360
        Else
            HdgDiff = nHdgDiff
        End If

    End Function

    ''' <summary>
    ''' Returns nHdg1 − nHdg2, the opposite order to HdgDiff. Mod keeps the dividend's sign, so only
    ''' headings above 180 are shifted. Example: 350 becomes -10, and 350 against 10 returns -20.
    ''' </summary>
    Friend Function SubtractHdg(ByVal nHdg1 As Double, ByVal nHdg2 As Double) As Double
        '-----------------------------------------------------------------------------------
        'Purpose:           Calc Hdg difference so that it is between -180 and 180
        '                   Slight change from HdgDiff to avoid rounding errors
        'Inputs:            nHdg1,nHdg2 = 2 Hdgs to compare (deg)
        'Outputs:           Hdg Diff value (deg)
        '
        'Updates:           V4.3.0  Added
        '
        '-----------------------------------------------------------------------------------

        nHdg1 = nHdg1 Mod 360
        nHdg2 = nHdg2 Mod 360

        If nHdg1 > 180 Then
            nHdg1 -= 360
        End If

        If nHdg2 > 180 Then
            nHdg2 -= 360
        End If

        SubtractHdg = HdgNormalize(nHdg1 - nHdg2)

    End Function

    ''' <summary>
    ''' Adds or removes whole turns until the value is in [-180, 180], and both ends are kept as
    ''' they are. Example: 540 gives 180, and -190 gives 170.
    ''' </summary>
    Friend Function HdgNormalize(ByVal nHdg As Double) As Double

        If nHdg > 180 Then
            Do
                nHdg -= 360
            Loop While nHdg > 180
        ElseIf nHdg < -180 Then
            Do
                nHdg += 360
            Loop While nHdg < -180
        End If
        Return nHdg

    End Function
    Friend Function HdgReverse(ByVal nHdg As Double) As Double

        ' For 0–360 input the result is in [0, 360), so 90 gives 270 and 270 gives 90. Mod keeps
        ' the sign, so inputs below -180 give negative results.
        Return (nHdg + 180) Mod 360

    End Function
    ''' <summary>
    ''' Angles in and out are radians. nDist is a central angle, so multiply by RAD2NM or RAD2M for
    ''' a length. Example: 0.01 rad × 3437.75 ≈ 34.4 nm.
    ''' </summary>
    Friend Sub GreatCircle(ByVal posnOrig As LatLon, ByVal posnDest As LatLon,
                           ByRef nDist As Double, ByRef nHdg As Double,
                           ByVal bMakePos As Boolean)
        '-----------------------------------------------------------------------------------
        'Purpose:           Calculates the great-circle flight distance & Heading from Position1 to Position2
        'Inputs:            posnOrig = position #1 (in radians)
        '                   posnDest = position #2 (in radians)
        '                   bMakePos = T/F calculate heading
        'Outputs:           nDist = calculated distance (rad) from point #1 to #2
        '                   nHdg = calculated heading from point #1 (in radians)
        '-----------------------------------------------------------------------------------
        GreatCircle(posnOrig.Lat, posnOrig.Lon,
                    posnDest.Lat, posnDest.Lon, nDist, nHdg, bMakePos)

    End Sub
    Friend Sub GreatCircle(ByVal Lat_Orig As Double, ByVal Lon_Orig As Double,
                           ByVal Lat_Dest As Double, ByVal Lon_Dest As Double,
                           ByRef nDistance As Double, ByRef nHeading As Double,
                           ByVal bHeading As Boolean)
        '-----------------------------------------------------------------------------------
        'Purpose:           Calculates the great-circle flight distance from Lat,Lon to Lat,Lon &
        '                   (optionally) Heading
        'Inputs:            Lat_Orig, Lon_Orig = Position #1 (in radians)
        '                   Lat_Dest, Lon_Dest = Position #2 (in radians)
        '                   bHeading = T/F calculate heading
        'Outputs:           nDistance = calculated distance (rad) from start point to end point
        '                   nHeading = calculated heading from start point (in radians)
        '-----------------------------------------------------------------------------------

        Dim nDelLongRad As Double
        Dim nSOrigLat As Double
        Dim nSDestLat As Double
        Dim nCOrigLat As Double
        Dim nCDestLat As Double
        Dim na As Double

        nDelLongRad = Lon_Dest - Lon_Orig                 'Calc delta Long
        nSOrigLat = Math.Sin(Lat_Orig)                            'Calc sin of Origin Lat
        nSDestLat = Math.Sin(Lat_Dest)                            'Calc sin of Destination Lat
        nCOrigLat = Math.Cos(Lat_Orig)                            'Calc cos of Origin Lat
        nCDestLat = Math.Cos(Lat_Dest)                            'Calc cos of Destination Lat
        na = nSOrigLat * nSDestLat + nCOrigLat * nCDestLat * Math.Cos(-nDelLongRad)   'Calc temp value
        If na > 1 Then
            na = 1
        ElseIf na < -1 Then
            na = -1
        End If
        nDistance = Math.Acos(na)                                     'Calc dist

        If nDistance > 0.0 Then                          'If 2 locations are not the same, then
            If bHeading Then
                If nCOrigLat < 0.00001 Then              'If the aircraft is at the 90 S or N POLE
                    If Lat_Orig > 0.0# Then
                        nHeading = Math.PI                    'Force HDG (meaning that course is to NORTH POLE), 180 deg
                    Else
                        nHeading = TWO_PI                   'Force HDG (meaning that course is to SOUTH POLE), 360 deg
                    End If
                Else
                    na = (nSDestLat - nSOrigLat * Math.Cos(nDistance)) / (Math.Sin(nDistance) * nCOrigLat)
                    If na > 1 Then
                        na = 1
                    ElseIf na < -1 Then
                        na = -1
                    End If
                    nHeading = Math.Acos(na)                  'Calc Gmht

                    ' Sin(-nDelLongRad) >= 0 when the destination lies west, so the heading is
                    ' mirrored into π..2π; eastward headings stay in 0..π.
                    If Math.Sin(-nDelLongRad) >= 0.0 Then  'If the ending position is EAST of the starting position, then
                        nHeading = TWO_PI - nHeading            'Make the GHT negative (meaning that the course is EAST)
                    End If
                End If
            End If
        Else
            ' Coincident points get heading 0. When bHeading is False and the points differ,
            ' nHeading is left as the caller passed it.
            nHeading = 0.0                                   'Always need a HDG value, set 0 = N
        End If

    End Sub
    Friend Function CoarseDistance_Deg2M(ByVal posn1 As LatLon, ByVal posn2 As LatLon) As Double
        'Compute a coarse distance using simple transformation from Deg to Meters
        'Purpose:           Translate deg lat and lon into meters and perform pythagorean calc to compute Coarse distance
        'Reference:         Draws heavily from https://www.movable-type.co.uk/scripts/latlong.html)
        'Inputs:            posn1 = position #1 (in degrees)
        '                   posn2 = position #2 (in degrees)
        'Outputs:           Function - Coarse distance (in meters) between Posn1 & Posn2)

        Return CoarseDistance_Deg2M(posn1.Lat, posn1.Lon,
                                    posn2.Lat, posn2.Lon)
    End Function
    Friend Function CoarseDistance_Deg2M(ByVal nLat1 As Double, ByVal nLon1 As Double,
                                         ByVal nLat2 As Double, ByVal nLon2 As Double) As Double
        'Compute a coarse distance using simple transformation from Deg to Meters
        'Purpose:           Translate deg lat and lon into meters and perform pythagorean calc to compute Coarse distance
        'Reference:         Draws heavily from https://www.movable-type.co.uk/scripts/latlong.html)
        'Inputs:            nLat1,nLon1 = position #1 (in degrees)
        '                   nLat2,nLon2 = position #2 (in degrees)
        'Outputs:           Function - Coarse distance (in meters) between Posn1 & Posn2)

        'Approximate distance from degrees latitude
        Dim Lat_Dif As Double = (nLat2 - nLat1) * DEG2M_Lat

        'Approximate distance from degrees longitude
        'this varies with the cosine of the latitude (hence the Math.Cos(a) "adjustment" factor)
        Dim Lon_Dif As Double = (nLon2 - nLon1) * DEG2M_Lat * Math.Cos(((nLat1 + nLat2) / 2) * DEG2RAD)

        'Pythagoran calc
        Return Math.Sqrt((Lat_Dif * Lat_Dif) + (Lon_Dif * Lon_Dif))

    End Function
    Friend Function CoarseDistance(ByVal posn1 As LatLon, ByVal posn2 As LatLon) As Double
        'Compute a coarse distance using simple transformation from Rad to NM
        'Purpose:           Translate rad lat and lon into Nmi and perform pythagorean calc to compute Coarse distance
        'Reference:         Draws heavily from https://www.movable-type.co.uk/scripts/latlong.html)
        'Inputs:            posn1 = position #1 (in radians)
        '                   posn2 = position #2 (in radians)
        'Outputs:           Function - Coarse distance (in nmi) between Posn1 & Posn2)

        Return CoarseDistance(posn1.Lat, posn1.Lon,
                              posn2.Lat, posn2.Lon)
    End Function
    ''' <summary>
    ''' Inputs are radians and the result is nautical miles. 0.01 rad of latitude alone gives 34.38
    ''' nm.
    ''' </summary>
    Friend Function CoarseDistance(ByVal nLat1 As Double, ByVal nLon1 As Double,
                                   ByVal nLat2 As Double, ByVal nLon2 As Double) As Double
        'Compute a coarse distance using simple transformation from Rad to NM
        'Purpose:           Translate rad lat and lon into Nmi and perform pythagorean calc to compute Coarse distance
        'Reference:         Draws heavily from https://www.movable-type.co.uk/scripts/latlong.html)
        'Inputs:            nLat1,nLon1 = position #1 (in radians)
        '                   nLat2,nLon2 = position #2 (in radians)
        'Outputs:           Function - Coarse distance (in nmi) between Posn1 & Posn2)

        'Approximate distance from radians latitude
        Dim Lat_Dif As Double = (nLat2 - nLat1) * RAD2NM

        'Approximate distance from radians longitude
        'this varies with the cosine of the latitude (hence the Math.Cos(a) "adjustment" factor)
        Dim Lon_Dif As Double = (nLon2 - nLon1) * RAD2NM * Math.Cos((nLat1 + nLat2) / 2)

        'Pythagoran calc
        Return Math.Sqrt((Lat_Dif * Lat_Dif) + (Lon_Dif * Lon_Dif))

    End Function
    Friend Sub CalcDistAndHeading(ByVal posnOrig As LatLon, ByVal posnDest As LatLon,
                           ByRef nDist As Double, ByRef nHdg As Double,
                           ByVal bMakePos As Boolean)
        '-----------------------------------------------------------------------------------
        'Purpose:           Calculates the straight flight distance & Heading from Position1 to Position2
        'Reference:         https://www.movable-type.co.uk/scripts/latlong.html
        'Inputs:            posnOrig = position #1 (in degrees)
        '                   posnDest = position #2 (in degrees)
        '                   bMakePos = T/F Pos (vs. Direction, i.e., adj to 180 deg (facing))
        'Outputs:           nDist = calculated distance (m) from point #1 to #2
        '                   nHdg = calculated heading from point #1 (in degrees)
        'Updates:           V4.2.0  Added Flat Earth calculations for performance
        '-----------------------------------------------------------------------------------
        CalcDistAndHeading(posnOrig.Lat, posnOrig.Lon,
                           posnDest.Lat, posnDest.Lon, nDist, nHdg, bMakePos)

    End Sub
    Friend Sub CalcDistAndHeading(ByVal nLat_Orig As Double, ByVal nLon_Orig As Double,
                                  ByVal nLat_Dest As Double, ByVal nLon_Dest As Double,
                                  ByRef nDist As Double, ByRef nHdg As Double, bMakePos As Boolean)

        'Purpose:           Distance & Heading calculations
        'Reference:         Spherical distance & initial bearing, or flat-earth estimate for short distances
        '                   derived from https://www.movable-type.co.uk/scripts/latlong.html
        'Inputs:            nLat_Orig, nLon_Orig = Position #1 (in degrees)
        '                   nLat_Dest, nLon_Dest = Position #2 (in degrees)
        '                   bMakePos = T/F Pos (vs. Direction, i.e., adj to 180 deg (facing))
        'Outputs:           nDist = calculated distance (m) from point #1 to #2
        '                   nHdg = calculated heading from point #1 (in degrees)
        'Updates:           V4.2.0  Added Flat Earth calculations for performance
        '-----------------------------------------------------------------------------------

        nLat_Orig *= DEG2RAD                  'LatRad1
        nLon_Orig *= DEG2RAD                  'LongRad1
        nLat_Dest *= DEG2RAD                  'LatRad2
        nLon_Dest *= DEG2RAD                  'LongRad2

        Dim dLo As Double = nLon_Dest - nLon_Orig                   ' delta longitude
        Dim Cos_La1 As Double = Math.Cos(nLat_Orig)                 ' cos Latitude Orig

        ' The test below compares radians, because the inputs were converted above. NM2DEG
        ' is scaled by DEG2RAD so the limit is 1/60 degree, about 1 nm. Pairs closer than that in both
        ' latitude and cos-scaled longitude take the flat-earth branch.
        Dim Hdg As Double                                       ' heading (rad)
        Dim nDistRad As Double                                  ' dist in Radians

        'Use a Rapid Coarse calc for dist when both Lat & Lon are less than .016666667
        'which is within .014833 nmi (or 27.474 m) ; see https://www.gpsvisualizer.com/calculators
        'Note that Lat is about +-.0005 nmi per degree lat, but Lon is +-.01 degrees per 1nmi
        If Math.Abs(nLat_Orig - nLat_Dest) > NM2DEG * DEG2RAD _
        OrElse Math.Abs(dLo) * (Cos_La1) > NM2DEG * DEG2RAD Then                          'If EITHER condition is violated, then use slower spherical calc
            '"Normal" spherical calc (slow, but handles all conditions)
            Dim Sin_La1 As Double = Math.Sin(nLat_Orig)              ' sin Latitude Orig
            Dim Sin_La2 As Double = Math.Sin(nLat_Dest)              ' sin Latitude Dest
            Dim Cos_La2 As Double = Math.Cos(nLat_Dest)              ' cos Latitude Dest
            ' This local a shadows the module-level ellipsoid field a, so writing it here leaves
            ' the UTM ellipsoid untouched.
            Dim a As Double = Sin_La1 * Sin_La2 + Cos_La1 * Cos_La2 * Math.Cos(-dLo)    ' temp value
            ' Rounding can push the cosine just past ±1 for nearly equal or antipodal points,
            ' where Math.Acos would return NaN. Clamping keeps the distance finite.
            If a > 1.0 Then
                a = 1.0
            ElseIf a < -1.0 Then
                a = -1.0
            End If
            nDistRad = Math.Acos(a)                              'Calculate the distance (rad)

            If nDistRad > 0.0 Then                               'If 2 locations are not the same, then
                ' Within 0.00001 rad of a pole Cos_La1 is near 0, and the bearing formula would
                ' divide by it. From the north pole every route leads south, giving π (180); from
                ' the south pole every route leads north, giving 2π (360, the same as 0).
                If Cos_La1 < 0.00001 Then                        'If the aircraft is at the 90 S or N POLE
                    If nLat_Orig > 0.0# Then
                        Hdg = Math.PI                            'Force Heading (meaning that bearing is to NORTH POLE), 180 deg
                    Else
                        Hdg = TWO_PI                             'Force Heading (meaning that bearing is to SOUTH POLE), 360 deg
                    End If
                Else
                    a = (Sin_La2 - Sin_La1 * Math.Cos(nDistRad)) / (Math.Sin(nDistRad) * Cos_La1)
                    If a > 1.0 Then
                        a = 1.0
                    ElseIf a < -1.0 Then
                        a = -1.0
                    End If
                    Hdg = Math.Acos(a)                           'Calculate the Heading

                    ' Sin(-dLo) >= 0 when the destination lies west (dLo between -π and 0, modulo
                    ' 2π), so the heading is mirrored into π..2π. Eastward results stay in 0..π
                    ' from Acos.
                    If Math.Sin(-dLo) >= 0.0 Then                'If the ending position is EAST of the starting position, then
                        Hdg = TWO_PI - Hdg                       'Make the Heading negative (meaning that the bearing is EAST)
                    End If
                End If
            Else
                Hdg = 0.0                                        'Always need a Heading value, set 0 = N
            End If

        Else                                                             'Use this quick/coarse flat earth estimate
            ' Flat-earth branch. Identical points arrive here and get distance 0 with heading 90
            ' degrees (the Lon_Dif >= 0 case), not the 0 that the spherical branch assigns.
            Dim Lat_Dif As Double = nLat_Dest - nLat_Orig
            Dim Lon_Dif As Double = dLo * Math.Cos((nLat_Orig + nLat_Dest) / 2)

            'Distance calculations
            nDistRad = Math.Sqrt(Lat_Dif * Lat_Dif + Lon_Dif * Lon_Dif) 'Distance (rad)

            'Heading calculations
            If Lat_Dif <> (0) Then
                ' Atan only spans ±π/2. Adding π when heading south extends the result to (-π/2,
                ' 3π/2), and HdgNormalize below folds that into ±180 degrees. Example: Lat_Dif -1,
                ' Lon_Dif 1 gives -45 + 180 = 135 degrees.
                Hdg = Math.Atan(Lon_Dif / Lat_Dif)
                If Lat_Dif < 0 Then Hdg += Math.PI
            Else
                If Lon_Dif >= 0 Then
                    Hdg = (0.5 * Math.PI)
                Else
                    Hdg = -(0.5 * Math.PI)
                End If
            End If
        End If

        ' At 6,367,311.8 m per radian, 0.001 rad is about 6,367 m.
        nDist = nDistRad * RAD2M                                      'Convert distance from Radians to meters
        nHdg = HdgNormalize(Hdg * RAD2DEG)                            'Convert direction and adjust

        ' Without bMakePos the heading stays in [-180, 180]. With it, negatives move up so the
        ' range is [0, 360); for example, -90 becomes 270.
        If bMakePos AndAlso nHdg < 0 Then
            nHdg += 360
        End If

    End Sub
    ''' <summary>
    ''' posnDest must already exist. Its Lat and Lon fields are passed ByRef and written in place.
    ''' </summary>
    Friend Sub PositionFromDistAndHeading(ByVal posnOrig As LatLon, ByVal nDistance As Double,
                           ByVal nHeading As Double, ByRef posnDest As LatLon)
        '-----------------------------------------------------------------------------------
        'Purpose:           Calculates position #2 from position #1, distance & heading
        'Reference:         https://www.movable-type.co.uk/scripts/latlong.html
        'Inputs:            posnOrig = position #1 (in degrees)
        '                   nDistance = input distance (M) from Point #1 to #2
        '                   nHeading = input heading (in degrees) from Point #1 to #2
        'Outputs:           posnDest = position #2 (in degrees)
        'Revised:           4.3.0           Optimize math via trig and algebra
        '-----------------------------------------------------------------------------------
        PositionFromDistAndHeading(posnOrig.Lat, posnOrig.Lon,
                                   nDistance, nHeading, posnDest.Lat, posnDest.Lon)

    End Sub

    Friend Sub PositionFromDistAndHeading(ByVal nLat_Orig As Double, ByVal nLon_Orig As Double,
                           ByVal nDistance As Double, ByVal nHeading As Double,
                           ByRef nLat_Dest As Double, ByRef nLon_Dest As Double)
        '-----------------------------------------------------------------------------------
        'Purpose:           Calculates lat & long of position given starting position, bearing & distance

        'Reference:         https://www.movable-type.co.uk/scripts/latlong.html
        'Inputs:            nLat_Orig, nLon_Orig = Position #1 (in degrees)
        '                   nDistance = input distance (M) from Point #1 to #2
        '                   nHeading = input heading (DEG) from Point #1 to #2
        'Outputs:           nLat_Dest, nLon_Dest = Position #2 (in degrees)
        'Revised:           4.3.0           Optimize math via trig and algebra
        '-----------------------------------------------------------------------------------

        Dim nSinLatDest As Double
        nLat_Orig *= DEG2RAD   'nLat_Orig is now in Rad
        nLon_Orig *= DEG2RAD   'nLon_Orig is now in Rad
        nHeading *= DEG2RAD   'nHeading is now in Rad
        nDistance *= M2RAD   'nDistance is now in Rad

        ' This limit is M2RAD × 100, so moves under 100 m take the short equirectangular step.
        If Math.Abs(nDistance) > 0.000015705214855349278 Then
            'Calc Lat Pos
            Dim nSinLatOrig As Double = Math.Sin(nLat_Orig)           'Calc sine of Lat Orig
            Dim nCosLatOrig As Double = Math.Cos(nLat_Orig)           'Calc cosine of Lat Orig

            Dim nSinDist As Double = Math.Sin(nDistance)              'Calc sine of dist
            Dim nCosDist As Double = Math.Cos(nDistance)              'Calc cosine of dist

            nSinLatDest = nSinLatOrig * nCosDist + nCosLatOrig * nSinDist * Math.Cos(nHeading)      'Calc sine of new Lat Pos
            'Deal with rounding errors
            If nSinLatDest > 1.0 Then
                nSinLatDest = 1.0
            ElseIf nSinLatDest < -1.0 Then
                nSinLatDest = -1.0
            End If
            nLat_Dest = Math.Asin(nSinLatDest)                             'Calculate the lat in rad

            'Calc long POS
            'Updated to fix rounding errors and abnormal term exceptions
            Dim y As Double = Math.Sin(nHeading) * nSinDist * nCosLatOrig
            Dim x As Double = nCosDist - (nSinLatOrig * Math.Sin(nLat_Dest))
            ' The remainder minus π lies in [-2π, 0], and the range checks that follow add 2π
            ' below -π, giving a final longitude in [-π, π]. Example: an origin at 0.1 rad with no
            ' longitude change maps to -6.18, then back to 0.1.
            nLon_Dest = Math.IEEERemainder(nLon_Orig + Math.Atan2(y, x) + Math.PI, TWO_PI) - Math.PI

            'Adjust longitude to be between -180 and 180
            If nLon_Dest > Math.PI Then
                nLon_Dest -= TWO_PI
            ElseIf nLon_Dest < -Math.PI Then
                nLon_Dest += TWO_PI
            End If
        Else
            nLat_Dest = nLat_Orig + nDistance * Math.Cos(nHeading)            'Calculate the lat in rad (no div0)
            ' nSinLatDest is reused to hold the cosine of the mean latitude, only to test it for
            ' zero. Dividing by that cosine makes the same eastward step span twice as many
            ' degrees at 60 degrees as at the equator.
            nSinLatDest = Math.Cos((nLat_Orig + nLat_Dest) / 2)
            If nSinLatDest <> 0.0 Then
                nLon_Dest = nLon_Orig + nDistance * Math.Sin(nHeading) / (Math.Cos((nLat_Orig + nLat_Dest) / 2))
            Else
                nLon_Dest = RAD2DEG
            End If
        End If
        nLat_Dest *= RAD2DEG                                   'Convert lat from Radians to degrees
        nLon_Dest *= RAD2DEG                                   'Convert lon from Radians to degrees

    End Sub
    ''' <summary>
    ''' Expects a hemisphere letter first, then degrees, "*", minutes, "'" and optional seconds. For
    ''' example, "N45* 30'" gives 45.5 degrees, or 0.79412 rad. The first character is always
    ''' dropped, only an uppercase S or W makes the value negative, and fewer than 3 characters give
    ''' 0.
    ''' </summary>
    Friend Function DDMMmmToRadians(ByVal sPos As String) As Double
        'Convert from DD* MM' mm to Radians/Decimal degrees
        Dim nPos As Double
        Dim nIdx As Integer

        nPos = 0.0
        If sPos IsNot Nothing Then
            sPos = sPos.Trim
            If sPos.Length >= 3 Then
                sPos.Substring(1)
                nPos = Val(sPos.Substring(1)) ' Get degrees
                nIdx = sPos.IndexOf("*")
                If nIdx >= 0 Then
                    ' The appended space keeps Substring in range when the marker is the last
                    ' character. Val skips blanks and stops at the next marker, so each field ends
                    ' there.
                    nPos += Val((sPos & " ").Substring(nIdx + 1)) / DEG2NM ' Get minutes
                    nIdx = sPos.IndexOf("'")
                    If nIdx >= 0 Then
                        nPos += Val((sPos & " ").Substring(nIdx + 1)) / 3600 ' Get seconds, converting subfield of Deg into decimal form
                    End If
                End If
                If (CStr(sPos.Chars(0)) = "S") Or (CStr(sPos.Chars(0)) = "W") Then
                    nPos = -nPos
                End If
            End If
        End If
        DDMMmmToRadians = nPos * DEG2RAD ' Convert to radians, per input/Vars assumptions
    End Function
    Friend Function RadiansToDDMMmm(ByVal nPos As Double, ByVal bLat As Boolean) As String
        'Convert from Radians to DD* MM' mm (Tower Form)
        'Updates:           V4.2.0  Standardize TT2000 string representations
        Dim sPos As String
        Dim nDeg As Double

        ' Set +/- in string
        If bLat Then
            If nPos < 0 Then
                sPos = "S"
            Else
                sPos = "N"
            End If
        Else
            If nPos < 0 Then
                sPos = "W"
            Else
                sPos = "E"
            End If
        End If
        ' DDD* MM'
        nPos = Math.Abs(nPos * RAD2DEG)
        nDeg = Int(nPos)
        ' #00 pads degrees to at least two digits, so 5.25 degrees gives "N05* 15.00000'". The
        ' number formats follow the current culture.
        RadiansToDDMMmm = sPos & nDeg.ToString("#00") & "* " & ((nPos - nDeg) * DEG2NM).ToString("00.00000") & "'"
    End Function
    Friend Function PosToTToolsFormat(ByVal sPos As String) As String 'Convert sim lat/long format to that used by TTools sim
        ' Text already holding "*" only has its commas changed. Otherwise the first space becomes
        ' "*" and "'" is appended, so "N45 30,5" becomes "N45*30.5 '" (the padding space stays
        ' before the quote).
        If sPos.IndexOf("*") = -1 Then
            Dim i As Integer = (sPos & " ").IndexOf(" ")
            sPos = sPos.Substring(0, i) & "*" & (sPos & " ").Substring(i + 1) & "'"
        End If
        Return sPos.Replace(",", ".")
    End Function
    ''' <summary>
    ''' nPos is in degrees. "R" converts to radians and "D" prints degrees; "DM" gives "N45
    ''' 30.000000", and any other unit string gives degrees, minutes and seconds such as "N45 30
    ''' 00.0000". Units are matched case-sensitively.
    ''' </summary>
    Friend Function FormatPos(ByVal nPos As Double, ByVal sUnits As String, ByVal bLat As Boolean) As String
        'Purpose:           Return the formatted pos or null
        'Inputs:            nPos as Double, may be Lat or Lon (+-)
        '                   sUnits(R/D/DM/DMS) for output
        '                   bLat T/F for N/S vs. E/W
        'Outputs:           FormatPos as String
        'Updates:           4.2.0           Simplify & Standardize
        '                   4.3.0           Fixed issue where abs() place before assignment of N/S
        Dim sPos As String
        Dim nRemain As Double

        If sUnits.Equals("R") Then
            ' Number formats follow the current culture, so the decimal mark may be a comma.
            sPos = (nPos * DEG2RAD).ToString("0.00000000")
        ElseIf sUnits.Equals("D") Then
            sPos = nPos.ToString("0.00000000")
        Else

            ' The letter is chosen before negating, so it reflects the original sign.
            If nPos < 0 Then
                nPos = -nPos
                If bLat Then
                    sPos = "S"
                Else
                    sPos = "W"
                End If
            Else
                If bLat Then
                    sPos = "N"
                Else
                    sPos = "E"
                End If
            End If
            sPos &= Math.Floor(nPos).ToString        ' Pull out degrees

            nRemain = (nPos - Math.Floor(nPos)) * DEG2NM

            ' Convert remainder to dec minutes
            If sUnits.Equals("DM") Then
                sPos &= " " & nRemain.ToString("00.000000")  ' Aircraft dec min
            Else
                sPos = sPos & " " & Math.Floor(nRemain).ToString("00") & " " & ((nRemain - Math.Floor(nRemain)) * DEG2NM).ToString("00.0000")  ' Pull out minutes & seconds
            End If
        End If
        FormatPos = sPos
    End Function
    Friend Function GetNumericPos(ByVal sPos As String, bRadians As Boolean) As Double
        'Purpose:           Converts various string forms (e.g., DDMMMMM) to a numeric value
        'Inputs:            pos as String in (+-)DDDMMM.mmm format
        'Outputs:           + or - Position in +-DDD.mmmm
        '                   If in Radians, will convert directly with no mins conversion
        '4.1.2              Update StartsWith calls
        '4.1.3              Change up Len function
        '4.3.0              Converted to straight VB code.

        Dim nDegs As Double
        Dim i As Integer
        Dim nLen As Integer
        Dim bNegative As Boolean

        nDegs = 0.0
        bNegative = (sPos.StartsWith("-") _
                     Or sPos.StartsWith("S", StringComparison.OrdinalIgnoreCase) _
                     Or sPos.StartsWith("W", StringComparison.OrdinalIgnoreCase))

        ' Input that carries a sign, or starts with a letter, loses its first character. That
        ' character is taken to be "-" or a hemisphere letter; the sign was already
        ' read above.
        If (bNegative Or Char.IsLetter((sPos & " ").Chars(0))) Then
            sPos = (sPos & " ").Substring(1)
        End If

        ' Radians input is read as a single number and returned as degrees.
        If bRadians Then
            nDegs = Val(sPos) * RAD2DEG
        Else
            nLen = Len(sPos)
            ' Fields split on spaces are folded from the right, each earlier field being 60 times
            ' the next. "45 30 15" gives 15, then 30 + 15/60 = 30.25, then 45 + 30.25/60 =
            ' 45.504167.
            For i = nLen - 1 To 0 Step -1
                ' Each extra space forms an empty field worth 0, shifting the fields to its left
                ' down by one factor of 60. "45  30" gives 45.008333.
                If (sPos(i) = " ") Or (i = 0) Then
                    nDegs = (nDegs / DEG2NM) + Val(sPos.Substring(i, nLen - i))
                    nLen = i
                End If
            Next
        End If

        If bNegative Then nDegs = -nDegs
        GetNumericPos = nDegs

    End Function

    Friend Function FormatPosForFile(ByVal nPos As Double, ByVal bLat As Boolean) As String
        'Purpose:           Convert position to N23* 00.00000' format, trimmed to 5 decimal places
        'Updates:           V4.2.0  Removed minutes & seconds; rounding causes errors in Ttools
        '                   V4.3.0  Added Abs(Pos)
        Dim sPos As String
        Dim nDeg As Double

        sPos = GetPosPrefix(nPos, bLat)
        ' The prefix is taken before Abs, so the hemisphere letter still reflects the sign.
        nPos = Math.Abs(nPos)
        ' DDD* MM'
        nDeg = Int(nPos)
        FormatPosForFile = sPos & nDeg.ToString("#00") & "* " & ((nPos - nDeg) * DEG2NM).ToString("00.00000") & "'"

    End Function
    ''' <summary>
    ''' nPos is ByRef but only read. Zero counts as N or E.
    ''' </summary>
    Friend Function GetPosPrefix(ByRef nPos As Double, ByVal bLat As Boolean) As String
        Dim sPos As String

        If bLat Then
            If nPos < 0 Then
                sPos = "S"
            Else
                sPos = "N"
            End If
        Else
            If nPos < 0 Then
                sPos = "W"
            Else
                sPos = "E"
            End If
        End If
        GetPosPrefix = sPos
    End Function
    ''' <summary>
    ''' Only the first character is checked, and an empty string is accepted. A rejected input also
    ''' shows a modal message box.
    ''' </summary>
    Friend Function IsValidPositionInput(sInput As String, bPos As Boolean) As Boolean
        'Purpose:           Validate an input string for a position (i.e., for valid chars)
        'Inputs:            Input string
        '                   bPos - Pos or Neg sign possible
        '4.1.2 x1           Clean up IONOPCs

        If (sInput = "") OrElse (("+-0123456789".IndexOf(sInput.Chars(0)) >= 0) _
                    Or (bPos And "NSEW".IndexOf(UCase(sInput.Chars(0))) >= 0)) Then
            IsValidPositionInput = True 'Valid
        Else
            MsgBox("Invalid input", vbCritical)
            IsValidPositionInput = False
        End If

    End Function
    ''' <summary>
    ''' Returns True only when the whole text parses, and nPosSave is written only then; on False it
    ''' keeps the caller's value. nMax bounds the first term (exclusive), the second and third terms
    ''' must be under 60, and a fourth term fails. Example: "S45*30'" with nMax 90 gives -45.5.
    ''' </summary>
    Friend Function EvaluatePos(ByVal sPos As String, ByRef nPosSave As Double,
                                ByVal nMax As Integer, ByVal sLead As String, bRadians As Boolean) As Boolean

        'Purpose:           Converts various string forms (e.g., DDMMMMM) to a numeric value
        'Inputs:            pos as String in (+-)DDDMMM.mmm format
        'Outputs:           +/- DDD.dddd
        '                   OK T/F (valid input)
        '4.1.2 x1          Clean up IONOPCs
        '4.3.0             Bad initialize of Points var, separated and made it =1

        'Ex. "18 N 800 30 10"
        Dim nPoints As Integer
        Dim i, nIdx As Integer
        Dim sC As String
        Dim nPosTemp, nVal As Double
        Dim bErr, bNeg As Boolean

        bErr = False
        sPos = sPos.Trim.Replace(",", ".")
        If sPos <> "" Then

            If Not bRadians Then
                nIdx = 0

                sC = sPos.Substring(0, 1).ToUpper
                'Is first char sLead (e.g., N-S)
                If Not IsNumeric(sC) Then nIdx += 1

                '4.3.0  Initialize to True to avoid prob with invalid input
                bErr = True
                ' bNeg reads the upper-cased first character, so "s" and "w" also count as
                ' negative. A non-digit lead is accepted below only if it appears in sLead & "+-".
                bNeg = ((sC = "-") Or (sC = "S") Or (sC = "W"))

                'Continue only if no lead or a valid lead is present
                If (nIdx = 0) Or Not ((sLead & "+-").IndexOf(sC, StringComparison.OrdinalIgnoreCase) = -1) Then

                    ' Trim the leading terms, etc.
                    sPos = sPos.Substring(nIdx).Trim & "|"
                    nIdx = 0
                    Dim nMax2 As Integer = sPos.Length - 1

                    ' NumChars parse, get 1-3 terms
                    nPoints = 1
                    Do While nIdx < nMax2
                        i = 0
                        Do
                            sC = sPos(nIdx + i)
                            If ("0123456789." _
                                    .IndexOf(sC, StringComparison.OrdinalIgnoreCase) = -1) Then Exit Do
                            i += 1
                        Loop
                        If i = 0 Then Exit Do

                        ' If a value found, then we are past the first char, handle middle and last terms
                        nVal = Val(sPos.Substring(nIdx, i))
                        nIdx += i

                        If nPoints = 1 Then
                            If nVal >= nMax Then Exit Do
                            nPosTemp = nVal
                        ElseIf nPoints = 2 Then
                            If nVal >= DEG2NM Then Exit Do
                            nPosTemp += nVal / DEG2NM  ' Convert term 2 (mins or center value) to decimal degrees
                        ElseIf nPoints = 3 Then  ' RARE
                            If nVal >= DEG2NM Then Exit Do ' Minutes rollover occurred, error
                            nPosTemp += nVal / 3600 ' Convert term 3 (secs) to decimal degrees
                        Else
                            Exit Do
                        End If

                        ' Get past the possible divider characters after a term
                        If "*'""".IndexOf(sPos.Chars(nIdx)) >= 0 Then nIdx += 1

                        ' Reaching the sentinel right after a term is the only path that clears
                        ' bErr.
                        If nIdx >= nMax2 Then
                            bErr = False
                            Exit Do
                        End If
                        i = 0
                        While nIdx + i < nMax2
                            sC = sPos.Substring(nIdx + i, 1).ToUpper
                            If ("0123456789.,ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(sC) >= 0) Then Exit While
                            i += 1
                        End While

                        nIdx += i
                        ' A letter between terms stops the parse with bErr still True.
                        If "0123456789.,*'""".IndexOf(sC) = -1 Then Exit Do
                        nPoints += 1
                    Loop
                End If
            Else
                bErr = Not Double.TryParse(sPos, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, nPosTemp)
                nPosTemp *= RAD2DEG
            End If
        Else
            bErr = True
        End If

        If Not bErr Then
            If bNeg Then nPosTemp = -nPosTemp
            nPosSave = nPosTemp
            EvaluatePos = True
        Else
            EvaluatePos = False
        End If

    End Function
    Friend Function MySin(ByVal theta As Double) As Double
        'Trig function with Degrees
        MySin = Math.Sin(theta * DEG2RAD)
    End Function

    Friend Function MyCos(ByVal theta As Double) As Double
        'Trig function with Degrees
        MyCos = Math.Cos(theta * DEG2RAD)
    End Function

    Friend Function Mytan(ByVal theta As Double) As Double
        'Trig function with Degrees
        Mytan = Math.Tan(theta * DEG2RAD)
    End Function

    ''' <summary>
    ''' 65536 units make a full turn, so 16384 is 90 degrees. Values above 65535 are not wrapped.
    ''' </summary>
    Friend Function Angle16(ByVal theta As UInt32) As Single
        'Compute an angle in degrees from a 16-bit angle value.  Basis for many vectoring functions
        Angle16 = theta * 360 / (2 ^ 16)
    End Function

    Friend Function dw2Lat(ByVal lat As Int32) As Double
        'Purpose:           Convert game terms into Lat/Long
        'Reference:         ATP / FSX terminology - not sure of origin
        dw2Lat = 90 - (lat * KLAT)
    End Function

    Friend Function dw2Lon(ByVal lon As Int32) As Double
        'Purpose:           Convert game terms into Lat/Long
        'Reference:         ATP / FSX terminology - not sure of origin
        dw2Lon = (lon * KLON) - 180
    End Function

    ''' <summary>
    ''' KLAT is 90 / 2^28, so 90 maps to 0, 0 maps to 268,435,456 and -90 maps to 536,870,912, all
    ''' inside Int32. CInt rounds .5 to even.
    ''' </summary>
    Friend Function Lat2dw(ByVal lat As Double) As Int32
        'Purpose:           Convert game terms from Lat/Long
        'Reference:         ATP / FSX terminology - not sure of origin
        Lat2dw = CInt((90 - lat) / KLAT)
    End Function

    Friend Function Lon2dw(ByVal lon As Double) As Int32
        'Purpose:           Convert game terms from Lat/Long
        'Reference:         ATP / FSX terminology - not sure of origin
        Lon2dw = CInt((lon + 180) / KLON)
    End Function

    ''' <summary>
    ''' Metres along the meridian at RAD2M per radian. ±π/2 gives about ±10,001,750 m, well inside
    ''' Integer.
    ''' </summary>
    Friend Function Latitude_M_32(ByVal nRadians As Double) As Integer
        'Convert Lat to communication form M ("Latitude_M_32" per LM SWDefinition XML)
        Latitude_M_32 = CInt(nRadians * RAD2M)
    End Function

    ''' <summary>
    ''' The value is in metres times 65536, as a 64-bit Long. Of the 16 hex digits, digits 4–11 hold
    ''' the whole metres (32 bits) and digits 12–15 hold the 1/65536 fraction; the top 16 bits are
    ''' dropped. Negative values appear in two's complement, and the leading 0 keeps each word
    ''' starting with a digit before the h suffix.
    ''' </summary>
    Friend Function Latitude_M_48(ByVal nRadians As Double) As String
        'Convert Lat to communication form M ("Latitude_M_48" per LM SWDefinition XML) used by LM PMDG DC-6 AI
        Dim sHex As String = CLng(nRadians * RAD2M * CDbl(65536)).ToString("x16").ToUpper
        Latitude_M_48 = "0" & sHex.Substring(4, 8) & "h, 0" & sHex.Substring(12) & "h"
    End Function

    ''' <summary>
    ''' Metres divided by 512. CShort holds up to 32,767, about 16.8 million m, so any latitude up
    ''' to ±π/2 fits.
    ''' </summary>
    Friend Function LatBand(ByVal nRadians As Double) As Short
        'Purpose:           Convert paramter from M (0-6,367,311) to M/512 ("Latitude_Band" per LM SWDefinition XML) 
        LatBand = CShort(nRadians * RAD2M / 512)
    End Function

    ''' <summary>
    ''' Maps ±180 degrees onto ±(2^31 − 1). 90 degrees gives 1,073,741,823.5, which CInt rounds to
    ''' even as 1,073,741,824. Input beyond ±π overflows CInt.
    ''' </summary>
    Friend Function PseudoDeg_32(ByVal nRadians As Double) As Integer
        'Convert Lon to communication form Psuedo Degree ("PseudoDegree_32" per LM SWDefinition XML)
        PseudoDeg_32 = CInt((nRadians * RAD2DEG) / 180 * (2 ^ 31 - 1))   'Returns +- Longword
    End Function

    Friend Function PseudoDeg_48(ByVal nRadians As Double) As String
        'Convert Lon to communication form Psuedo Degree ("PseudoDegree_48" per LM SWDefinition XML) used by LM PMDG DC-6 AI
        Dim tempDeg As Long = CLng((nRadians * RAD2DEG) / 180 * (2 ^ 63 - 1))
        ' (tempDeg << 32) >> 48 isolates bits 16–31 with a sign-extending shift, giving a 16-bit
        ' word below the 32-bit word taken from tempDeg >> 32.
        Return ("0" & CInt(tempDeg >> 32).ToString("x8") & "h, 0" _
            & CShort((tempDeg << 32) >> 48).ToString("x4") & "h").ToUpper
    End Function

    ''' <summary>
    ''' Iterative inverse geodesic on the ellipsoid held in the GD_ fields, with inputs in radians.
    ''' The geodesic length is split along the initial azimuth (x east, y north) and returned as
    ''' Single. Coincident points, and a run that does not settle within 100 passes, both return 0,
    ''' 0.
    ''' </summary>
    Friend Sub geodeticOffsetInv(ByVal refLat As Double,
                                 ByVal refLon As Double,
                                 ByVal lat As Double,
                                 ByVal lon As Double,
                                 ByRef xOffset As Single,
                                 ByRef yOffset As Single)
        '-----------------------------------------------------------------------------------
        'Purpose:           This computes (Geodetic) Offset of x-Offset and y-Offset
        'Reference:         Inverse Equations are derived from original forward equations
        '                   which were taken from ref:   IBII Phase I - CNI System TB08,
        '                   Prepared by Motorolla, Inc, REv. A.  Jan 1997  page 2-7
        'Inputs:            refLat, refLat/poistion always in Radians, up to 8 decmial places
        'Outputs:           xOffset / yOffset calculations in meters
        '-----------------------------------------------------------------------------------

        ' Parameters:
        '   refLat : Reference latitude.
        '   refLon : Reference longitude.
        '   lat : Position latitude.
        '   lon : Position longitude.
        '   xOffset : returned x-Offset of position from reference position.
        '   yOffset : returned y-Offset of position from reference position.
        '   GD_semiMajorAxis  = 6378137.0
        '   GD_TranMercB = 6356752.314245
        '   GD_geocentF = 0.003352810664

        ' The angle of the azimuth from the start position to
        ' the end position.

        Dim saz As Double

        ' Useful values computed from the ellipse factors
        ' and azimuth and length of geodesic.

        Dim s As Double
        Dim cosU1 As Double
        Dim cosU2 As Double
        Dim sinU1 As Double
        Dim sinU2 As Double
        Dim lam As Double
        Dim dlam As Double
        Dim dlamPrev As Double

        Dim uSqr As Double
        Dim eccTermA As Double
        Dim eccTermB As Double
        Dim sinAlpha As Double
        Dim cosSqrAlpha As Double
        Dim cos2SigmaM As Double
        Dim sinSigma As Double
        Dim cosSigma As Double
        Dim dSigma As Double
        Dim sigma As Double


        ' Firstly compute the azimuth and length of a geodesic line
        ' between start and end - use Vincenty's method (1975)

        ' Compute some ellipse factors
        Dim a As Double = GD_semiMajorAxis
        Dim b As Double = GD_TranMercB
        Dim f As Double = GD_geocentF

        lam = lon - refLon

        ' Reduced latitudes of the two positions
        Dim U1 As Double = Math.Atan((1 - f) * Math.Tan(refLat))
        Dim U2 As Double = Math.Atan((1 - f) * Math.Tan(lat))
        sinU1 = Math.Sin(U1)
        cosU1 = Math.Cos(U1)
        sinU2 = Math.Sin(U2)
        cosU2 = Math.Cos(U2)

        dlam = lam

        Dim iter As Integer = 100

        Dim sinDlam As Double
        Dim cosDlam As Double

        Do
            sinDlam = Math.Sin(dlam)
            cosDlam = Math.Cos(dlam)

            sinSigma = Math.Sqrt((cosU2 * sinDlam * (cosU2 * sinDlam)) +
                                 (cosU1 * sinU2 - sinU1 * cosU2 * cosDlam) * (cosU1 * sinU2 - sinU1 * cosU2 * cosDlam))

            ' Coincident points.
            If sinSigma = 0 Then
                xOffset = 0 ' meters
                yOffset = 0 '
                Exit Sub
            End If

            cosSigma = sinU1 * sinU2 + cosU1 * cosU2 * cosDlam

            ' Compute the angular distance between points.
            sigma = Math.Atan2(sinSigma, cosSigma)

            ' Compute the azimutuh.
            sinAlpha = cosU1 * cosU2 * sinDlam / sinSigma
            cosSqrAlpha = 1 - sinAlpha * sinAlpha

            cos2SigmaM = cosSigma - 2 * sinU1 * sinU2 / cosSqrAlpha

            ' Only NaN differs from itself. With both points on the equator, cosSqrAlpha and
            ' sinU1·sinU2 are both 0, which gives 0/0.
            If cos2SigmaM <> cos2SigmaM Then
                cos2SigmaM = 0
            End If

            Dim eccTermC As Double = f / 16 * cosSqrAlpha * (4 + f * (4 - 3 * cosSqrAlpha))

            dlamPrev = dlam

            dlam = lam + (1 - eccTermC) * f * sinAlpha * (sigma + eccTermC * sinSigma *
                                (cos2SigmaM + eccTermC * cosSigma * (-1 + 2 * cos2SigmaM * cos2SigmaM)))
            ' Convergence means lambda changed by less than 1e-12 rad between passes.
            iter -= 1
        Loop While ((Math.Abs(dlam - dlamPrev) > 0.000000000001) And (iter > 0))

        If (iter = 0) Then
            xOffset = 0
            yOffset = 0
            Exit Sub
        End If


        ' Return the radius, azimuths and arc length.

        uSqr = cosSqrAlpha * (a * a - b * b) / (b * b)
        eccTermA = 1 + uSqr / 16384 * (4096 + uSqr *
                                             (-768 + uSqr * (320 - 175 * uSqr)))
        eccTermB = uSqr / 1024 * (256 + uSqr * (-128 + uSqr * (74 - 47 * uSqr)))

        dSigma = eccTermB * sinSigma *
                 (cos2SigmaM + eccTermB / 4 * (cosSigma * (-1 + 2 * cos2SigmaM * cos2SigmaM) -
                      eccTermB / 6 * cos2SigmaM * (-3 + 4 * sinSigma * sinSigma) *
                                               (-3 + 4 * cos2SigmaM * cos2SigmaM)))

        s = b * eccTermA * (sigma - dSigma)

        saz = Math.Atan2((cosU2 * sinDlam), (cosU1 * sinU2 - sinU1 * cosU2 * cosDlam))

        ' Complete.

        xOffset = Math.Sin(saz) * s   ' meters
        yOffset = Math.Cos(saz) * s   '

    End Sub

    ''' <summary>
    ''' Sets the module ellipsoid (a, eccSquared) from datumNameIn on every call, and
    ''' convertUtmToLatLng later reads those same fields. Nothing or an empty name means WGS 84. Any
    ''' other name must match a Case in setEllipsoid exactly, or an exception is thrown.
    ''' </summary>
    Friend Function convertLatLngToUtm(lat As Double, lon As Double, datumNameIn As String) As UTM
        '-----------------------------------------------------------------------------------
        'Purpose:           This computes the UTM coordinates from Lat/Long
        'Reference:         References below for detailed information on UTM
        'Inputs:            Lat, Lon position in (Degrees), datumNameIn
        'Outputs:           utm variables
        'References:        1) USGS Bulletin 1532 -- Defining the UTM System
        '                   (Reference -   http://bulletin.mapinfo.com/article/using-utm-coordinates-in-mapinfo
        'Updates:           V4.2.0  Converted from JavaScript to VB
        '-----------------------------------------------------------------------------------


        If datumNameIn = "" Then
            datumNameIn = "WGS 84"
        End If

        setEllipsoid(datumNameIn)
        If (a = 0) Then
            Throw New Exception("No ecclipsoid data.  Unknown datum: " & datumNameIn)
        End If

        'Derive Zone from Long
        Dim ZoneNumber As Integer
        ' Exceptions to the 6-degree rule. The first test forces zone 32, and between 72 and 84
        ' degrees only zones 31, 33, 35 and 37 are used.
        If (lon >= 8 AndAlso lon <= 13 AndAlso lat > 54.5 AndAlso lat < 58) _
            OrElse (lon >= 3 AndAlso lon < 12 AndAlso lat >= 56 AndAlso lat < 64) Then
            ZoneNumber = 32
        Else
            ' Standard zones are 6 degrees wide starting from -180. Longitude 2.35 gives
            ' Fix(182.35 / 6) + 1 = 31, whose central meridian is 3 degrees.
            ZoneNumber = CInt(Fix((lon + 180) / 6)) + 1
            If (lat >= 72 AndAlso lat < 84) Then
                If (lon >= 0 AndAlso lon < 9) Then
                    ZoneNumber = 31
                ElseIf (lon >= 9 AndAlso lon < 21) Then
                    ZoneNumber = 33
                ElseIf (lon >= 21 AndAlso lon < 33) Then
                    ZoneNumber = 35
                ElseIf (lon >= 33 AndAlso lon < 42) Then
                    ZoneNumber = 37
                End If
            End If
        End If

        Dim lonOrigin As Double = (ZoneNumber - 1) * 6 - 180 + 3 ' +3 puts origin in middle of zone
        lat = lat * DEG2RAD
        lon = lon * DEG2RAD
        lonOrigin = lonOrigin * DEG2RAD
        Dim eccPrimeSquared As Double = (eccSquared) / (1 - eccSquared)

        Dim N As Double = a / Math.Sqrt(1 - eccSquared * Math.Sin(lat) * Math.Sin(lat))
        Dim T As Double = Math.Tan(lat) * Math.Tan(lat)
        Dim C As Double = eccPrimeSquared * Math.Cos(lat) * Math.Cos(lat)
        Dim AA As Double = Math.Cos(lat) * (lon - lonOrigin)
        Dim M As Double = a * ((1 - eccSquared / 4 - 3 * eccSquared * eccSquared / 64 - 5 * eccSquared * eccSquared * eccSquared / 256) * lat -
                               (3 * eccSquared / 8 + 3 * eccSquared * eccSquared / 32 + 45 * eccSquared * eccSquared * eccSquared / 1024) * Math.Sin(2 * lat) +
                               (15 * eccSquared * eccSquared / 256 + 45 * eccSquared * eccSquared * eccSquared / 1024) * Math.Sin(4 * lat) -
                               (35 * eccSquared * eccSquared * eccSquared / 3072) * Math.Sin(6 * lat))

        ' 0.9996 is the central-meridian scale factor. The 500,000 m false easting keeps points
        ' west of the central meridian positive.
        Dim UTMEasting As Double = 0.9996 * N * (AA + (1 - T + C) * AA * AA * AA / 6 +
                                                    (5 - 18 * T + T * T + 72 * C - 58 * eccPrimeSquared) * AA * AA * AA * AA * AA / 120) + 500000.0

        Dim UTMNorthing As Double = 0.9996 * (M + N * Math.Tan(lat) * (AA * AA / 2 +
                                                                      (5 - T + 9 * C + 4 * C * C) * AA * AA * AA * AA / 24 +
                                                                      (61 - 58 * T + T * T + 600 * C - 330 * eccPrimeSquared) * AA * AA *
                                                                      AA * AA * AA * AA / 720))

        If (lat < 0) Then
            UTMNorthing += 10000000.0 ' For points in the lower hemisphere, add 10,000,000m to the north value to ensure that all values are positive
        End If

        Dim utmL As New UTM
        utmL.Easting = UTMEasting       'x
        utmL.Northing = UTMNorthing     'y
        utmL.ZoneNumber = ZoneNumber
        utmL.ZoneLetter = getUtmLetterDesignator(lat * RAD2DEG)

        Return utmL

    End Function

    ''' <summary>
    ''' Expects degrees. Bands are 8 degrees wide from -80, except X, which spans 72 to 84.
    ''' </summary>
    Private Function getUtmLetterDesignator(latitude As Double) As String
        'This routine determines the correct UTM letter designator for the given latitude
        'returns 'Z' if latitude is outside the UTM limits of 84N to 80S

        Dim LetterDesignator As String

        If (84 >= latitude AndAlso latitude >= 72) Then
            LetterDesignator = "X"
        ElseIf (72 > latitude AndAlso latitude >= 64) Then
            LetterDesignator = "W"
        ElseIf (64 > latitude AndAlso latitude >= 56) Then
            LetterDesignator = "V"
        ElseIf (56 > latitude AndAlso latitude >= 48) Then
            LetterDesignator = "U"
        ElseIf (48 > latitude AndAlso latitude >= 40) Then
            LetterDesignator = "T"
        ElseIf (40 > latitude AndAlso latitude >= 32) Then
            LetterDesignator = "S"
        ElseIf (32 > latitude AndAlso latitude >= 24) Then
            LetterDesignator = "R"
        ElseIf (24 > latitude AndAlso latitude >= 16) Then
            LetterDesignator = "Q"
        ElseIf (16 > latitude AndAlso latitude >= 8) Then
            LetterDesignator = "P"
        ElseIf (8 > latitude AndAlso latitude >= 0) Then
            LetterDesignator = "N"
        ElseIf (0 > latitude AndAlso latitude >= -8) Then
            LetterDesignator = "M"
        ElseIf (-8 > latitude AndAlso latitude >= -16) Then
            LetterDesignator = "L"
        ElseIf (-16 > latitude AndAlso latitude >= -24) Then
            LetterDesignator = "K"
        ElseIf (-24 > latitude AndAlso latitude >= -32) Then
            LetterDesignator = "J"
        ElseIf (-32 > latitude AndAlso latitude >= -40) Then
            LetterDesignator = "H"
        ElseIf (-40 > latitude AndAlso latitude >= -48) Then
            LetterDesignator = "G"
        ElseIf (-48 > latitude AndAlso latitude >= -56) Then
            LetterDesignator = "F"
        ElseIf (-56 > latitude AndAlso latitude >= -64) Then
            LetterDesignator = "E"
        ElseIf (-64 > latitude AndAlso latitude >= -72) Then
            LetterDesignator = "D"
        ElseIf (-72 > latitude AndAlso latitude >= -80) Then
            LetterDesignator = "C"
        Else
            LetterDesignator = "Z"
        End If

        Return LetterDesignator

    End Function

    ''' <summary>
    ''' An unknown name sets only a to 0 and leaves eccSquared from the previous call, so callers
    ''' test a = 0 to detect it. Names are matched exactly and case-sensitively.
    ''' </summary>
    Private Sub setEllipsoid(name As String)
        'Datum is used for the std Ellipsoid (used by UTM)
        'Reference:
        '   WGS_84		WGS_84, = WGS 84
        '   https://support.microsoft.com/en-us/kb/828266#Ellipsoids        Microsoft PC gives this name

        '   Datum     	    Ellipsoid	    a	            1/f	            1+Es^2
        '   WGS84/GPS/WAAS	WGS84           6378137         298.257223563   1.00669438971
        '   NAD83	        GRS80 (US EPA)  6378137         298.257222101   1.00669438987
        '   NAD27	        Clarke66        6378206.4       294.9786982     1.00676866692
        '   ED50	        Hayford18 (Intl	6378388         297             1.0067226700223332
        '   (a = semi-major axis, 1/f = inv flattening,  1+Es^2 = squared eccentricity)

        Select Case name
            Case ("Airy")
                a = 6377563
                eccSquared = 0.00667054

            Case ("Australian National")
                a = 6378160
                eccSquared = 0.006694542

            Case ("Bessel 1841")
                a = 6377397
                eccSquared = 0.006674372

            Case ("Bessel 1841 Nambia")
                a = 6377484
                eccSquared = 0.006674372

            Case ("Clarke 1866")
                a = 6378206
                eccSquared = 0.006768658

            Case ("Clarke 1880")
                a = 6378249
                eccSquared = 0.006803511

            Case ("Everest")
                a = 6377276
                eccSquared = 0.006637847

            Case ("Fischer 1960 Mercury")
                a = 6378166
                eccSquared = 0.006693422

            Case ("Fischer 1968")
                a = 6378150
                eccSquared = 0.006693422

            Case ("GRS 1967")
                a = 6378160
                eccSquared = 0.006694605

            Case ("GRS 1980")
                a = 6378137
                eccSquared = 0.00669438

            Case ("Helmert 1906")
                a = 6378200
                eccSquared = 0.006693422


            Case ("Hough")
                a = 6378270
                eccSquared = 0.00672267

            Case ("International")
                a = 6378388
                eccSquared = 0.00672267


            Case ("Krassovsky")
                a = 6378245
                eccSquared = 0.006693422

            Case ("Modified Airy")
                a = 6377340
                eccSquared = 0.00667054

            Case ("Modified Everest")
                a = 6377304
                eccSquared = 0.006637847


            Case ("Modified Fischer 1960")
                a = 6378155
                eccSquared = 0.006693422

            Case ("South American 1969")
                a = 6378160
                eccSquared = 0.006694542

            Case ("WGS 60")
                a = 6378165
                eccSquared = 0.006693422

            Case ("WGS 66")
                a = 6378145
                eccSquared = 0.006694542

            Case ("WGS 72")
                a = 6378135
                eccSquared = 0.006694318

            Case ("ED50")
                a = 6378388
                eccSquared = 0.00672267

            Case "WGS 84", "EUREF89", "ETRS89"
                a = 6378137
                eccSquared = 0.00669438

            Case Else
                a = 0
        End Select

    End Sub

    ''' <summary>
    ''' Reads the ellipsoid fields a and eccSquared left by the latest convertLatLngToUtm call and
    ''' never sets them itself. Before any such call they hold WGS 84.
    ''' </summary>
    Friend Function convertUtmToLatLng(Easting As Double, Northing As Double, ZoneNumber As Integer, ZoneLetter As String) As LatLng
        '-----------------------------------------------------------------------------------
        'Purpose:           This computes the Lat/Long from UTM coordinates
        'Reference:         References below for detailed information on UTM
        'Inputs:            utm variables
        'Outputs:           Lat/Lng
        'References:        1) USGS Bulletin 1532 -- Defining the UTM System
        '                   (Reference - http://bulletin.mapinfo.com/article/using-utm-coordinates-in-mapinfo)
        'Updates:           V4.2.0  Converted from JavaScript to VB
        '-----------------------------------------------------------------------------------

        Dim e1 As Double = (1 - Math.Sqrt(1 - eccSquared)) / (1 + Math.Sqrt(1 - eccSquared))
        Dim x As Double = Easting - 500000
        Dim y As Double = Northing

        ' ZoneLetter is the latitude band. Letters before "N" are southern and
        ' remove the 10,000,000 m southern false northing.
        If ("N" > ZoneLetter) Then
            y -= 10000000
        End If

        Dim longOrigin As Integer = (ZoneNumber - 1) * 6 - 180 + 3  '+3 puts origin in middle of zone
        Dim eccPrimeSquared As Double = (eccSquared) / (1 - eccSquared)
        ' Dividing out the scale factor gives the meridian arc length. mu and phi1Rad then give
        ' the footpoint latitude that the series below correct.
        Dim M As Double = y / 0.9996
        Dim mu As Double = M / (a * (1 - eccSquared / 4 - 3 * eccSquared * eccSquared / 64 - 5 * eccSquared * eccSquared * eccSquared / 256))
        Dim phi1Rad As Double = mu + (3 * e1 / 2 - 27 * e1 * e1 * e1 / 32) * Math.Sin(2 * mu) + (21 * e1 * e1 / 16 - 55 * e1 * e1 * e1 * e1 / 32) * Math.Sin(4 * mu) +
                                (151 * e1 * e1 * e1 / 96) * Math.Sin(6 * mu)

        Dim N1 As Double = a / Math.Sqrt(1 - eccSquared * Math.Sin(phi1Rad) * Math.Sin(phi1Rad))
        Dim T1 As Double = Math.Tan(phi1Rad) * Math.Tan(phi1Rad)
        Dim C1 As Double = eccPrimeSquared * Math.Cos(phi1Rad) * Math.Cos(phi1Rad)
        Dim R1 As Double = a * (1 - eccSquared) / Math.Pow(1 - eccSquared * Math.Sin(phi1Rad) * Math.Sin(phi1Rad), 1.5)
        Dim D As Double = x / (N1 * 0.9996)

        Dim latL = phi1Rad - (N1 * Math.Tan(phi1Rad) / R1) * (D * D / 2 - (5 + 3 * T1 + 10 * C1 - 4 * C1 * C1 - 9 * eccPrimeSquared) * D * D * D * D / 24 +
                                                             (61 + 90 * T1 + 298 * C1 + 45 * T1 * T1 - 252 * eccPrimeSquared - 3 * C1 * C1) * D * D * D * D * D * D / 720)
        Dim lonL = (D - (1 + 2 * T1 + C1) * D * D * D / 6 + (5 - 2 * C1 + 28 * T1 - 3 * C1 * C1 + 8 * eccPrimeSquared + 24 * T1 * T1) *
                    D * D * D * D * D / 120) / Math.Cos(phi1Rad)

        Dim llL = New LatLng

        llL.Lat = latL * RAD2DEG
        ' longOrigin is the zone's central meridian in whole degrees, and lonL is the offset from
        ' it.
        llL.Lon = longOrigin + lonL * RAD2DEG

        Return llL

    End Function

End Module
