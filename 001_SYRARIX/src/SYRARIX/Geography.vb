Namespace SYRARIX
Module Geography
    'define and initialize any constants needed for conversion calculations

    Friend Const TWO_PI As Double = Math.PI * 2 '6.28318530718

    Friend Const DEG2RAD As Double = Math.PI / 180.0#           ' 0.0174532925199433
    Friend Const RAD2DEG As Double = 180.0# / Math.PI           ' 57.2957795130823

    Friend Const FT2M As Double = 0.304801
    Friend Const M2FT As Double = 3.28083

    ''' <summary>
    ''' 360 × 111130.556 = 40,007,000 m. The meter, foot and radian conversions below derive from
    ''' this value, giving RAD2M_Lat ≈ 6,367,312 m.
    ''' </summary>
    Friend Const DEG2M As Double = 111130.55555555556           ' Meters in degree
    Friend Const DEG2M_Lat As Double = 111130.55555555556       ' Meters in equatorial degree - Lat
    Friend Const DEG2M_Lon As Double = 111319.44444444444       ' Meters in equatorial degree - Lon
    Friend Const M2DEG As Double = 1.0# / DEG2M_Lat             ' Degrees in meter
    Friend Const RAD2M As Double = DEG2M * RAD2DEG
    Friend Const RAD2M_Lat As Double = DEG2M_Lat * RAD2DEG
    Friend Const RAD2M_Lon As Double = DEG2M_Lon * RAD2DEG
    Friend Const M2RAD As Double = 1.0# / RAD2M_Lat

    Friend Const DEG2FT As Double = DEG2M_Lat * M2FT
    Friend Const FT2DEG As Double = 1.0# / DEG2FT
    Friend Const RAD2FT As Double = DEG2FT * RAD2DEG
    Friend Const FT2RAD As Double = 1.0# / RAD2FT

    Friend Const DEG2NM As Double = 60.0#                              ' Arc minutes in degree
    Friend Const NM2DEG As Double = 1.0# / DEG2NM
    ''' <summary>
    ''' DEG2M_Lat / NM2M is exactly 60, so one arc minute of latitude is one nautical mile and
    ''' RAD2NM = 60 × RAD2DEG ≈ 3437.75.
    ''' </summary>
    Friend Const NM2M As Double = 1852.175925925926         ' Meters in nautical mile (Equatorial)
    Friend Const M2NM As Double = 1.0# / NM2M
    Friend Const NM2FT As Double = NM2M * M2FT
    Friend Const FT2NM As Double = 1.0# / NM2FT
    Friend Const RAD2NM As Double = RAD2M_Lat / NM2M
    Friend Const NM2RAD As Double = 1.0# / RAD2NM

    Friend Const NM2LAT As Double = 60.0# / 3600.0#                  ' 1 arc minute of latitude

    <Serializable>
    Friend Class LatLon
        ''' <summary>
        ''' Units depend on the caller: GreatCircle and CoarseDistance read radians, while
        ''' CalcDistAndHeading, CoarseDistance_Deg2M and PositionFromDistAndHeading read degrees.
        ''' </summary>
        Friend Lat As Double
        Friend Lon As Double

        Friend Sub New()
            Lat = 0.0
            Lon = 0.0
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
            Return DirectCast(Utilities.DeepCopy(Me), LatLon)
        End Function
    End Class

    ''' <summary>
    ''' Returned by convertUtmToLatLng in degrees; unlike LatLon it uses properties.
    ''' </summary>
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
            Return "Zone: " & ZoneNumber & ZoneLetter &
                "Easting:  " & Easting & " Northing: " & Northing
        End Function

    End Class
    ''' <summary>
    ''' convertLatLngToUtm sets these through setEllipsoid, and convertUtmToLatLng reads them
    ''' without setting them. The reverse conversion therefore uses whatever ellipsoid the last
    ''' forward conversion chose, and before any forward call WGS 84.
    ''' </summary>
    Dim a As Double = 6378137.0, eccSquared As Double = 0.00669438   'Parameters of reference ellipsoid

    'This Hack to get around a self assignment problem
    Dim GD_semiMajorAxis As Double = 6378137.0                ' this is the 'a' value for wgs-84
    ''' <summary>
    ''' b = a(1 − f): 6378137 × (1 − 0.003352810664) ≈ 6356752.314, so these three values must stay
    ''' consistent.
    ''' </summary>
    Dim GD_TranMercB As Double = 6356752.314245               ' 'b' value for Transverse Mercator
    Dim GD_geocentF As Double = 0.003352810664

    'used for conversion from Dwell word to lat/lon 
    Const KLAT As Double = 3.3527612686157227E-07     '= 0.0000003353
    Const KLON As Double = 4.470348358154297E-07      '= 0.0000004470

    '-----------------------------------------------------------------------------------
    'Name:    HdgDiff
    'Purpose: Gives the (shortest) heading difference starting from Hdg1 to Hdg2:
    'The sign of the difference is + if Hdg1 -> Hdg2 is clockwise, - otherwise.
    'Input:   Hdg1, Hdg2 - angles in compass heading degrees
    'Returns: Angle difference. If it is the interval -180 <= x <= 180.
    '-----------------------------------------------------------------------------------

    Friend Function HdgDiff(ByVal nHdg1 As Double, ByVal nHdg2 As Double) As Double
        Dim nDif As Double
        ' A single ±360 wrap, so the result stays in −180..180 only while the raw difference is
        ' within ±540, which holds for headings in 0..360. From 350 to 10: 10 − 350 = −340 → +20,
        ' clockwise.
        nDif = nHdg2 - nHdg1
        If nDif > 180.0 Then
            Return nDif - 360.0
        ElseIf nDif < -180.0 Then
            Return nDif + 360.0
        Else
            Return nDif
        End If
    End Function

    '-----------------------------------------------------------------------------------
    'This function is a variant of HdgDiff(),
    'using negative, as opposite to MS way,
    '-----------------------------------------------------------------------------------
    Friend Function SubtractHdg(ByVal nHdg1 As Double, ByVal nHdg2 As Double) As Double
        Const C180 As Double = 180.0
        ' Mod keeps the dividend's sign, so each heading lands in (−360, 180], and the difference
        ' is wrapped into −180..180 by HdgNormalize. 10 and 350 give 10 − (−10) = 20, while 170 and
        ' −170 give 340 → −20. The sign is the reverse of HdgDiff.
        nHdg1 = nHdg1 Mod 360.0
        nHdg2 = nHdg2 Mod 360.0
        If nHdg1 > C180 Then nHdg1 -= 360.0
        If nHdg2 > C180 Then nHdg2 -= 360.0
        Return HdgNormalize(nHdg1 - nHdg2)
    End Function

    ''' <summary>
    ''' Shifts by whole turns into −180..180, and both ends stay as they are: 541 → 181 → −179. NaN
    ''' is returned unchanged.
    ''' </summary>
    Friend Function HdgNormalize(ByVal nHdg As Double) As Double

        If nHdg > 180.0 Then
            Do
                nHdg -= 360.0
            Loop While nHdg > 180.0
        ElseIf nHdg < -180.0 Then
            Do
                nHdg += 360.0
            Loop While nHdg < -180.0
        End If
        Return nHdg
    End Function


    '-----------------------------------------------------------------------------------
    'Name:    HdgReverse()
    'Purpose: Given heading    Hdg
    ' Returns heading    Hdg + 180 mod 360
    '-----------------------------------------------------------------------------------

    Friend Function HdgReverse(ByVal nHdg As Double) As Double
        ' Mod keeps the dividend's sign: 200 → 20, but −270 → −90.
        Return (nHdg + 180) Mod 360.0
    End Function

    '-----------------------------------------------------------------------------------
    'Name:    GreatCircle
    'Purpose: Compute great circle distance and the heading
    'Input:   Lat_Orig, Lon_Orig - starting point coordinates, radians
    ' Lat_Dest, Lon_Dest - ending point coordinates, radians
    ' distance - Output: the (shortest) great circle distance, radians
    ' Heading  - Output: the bearing measured from orig to dest, radians
    ' If Lat_Orig = Lat_Dest and Lon_Orig = Lon_Dest,
    ' Distance  = 0 and Heading is undefined. In this case,
    ' Hdg is set to 0
    '-----------------------------------------------------------------------------------

    Friend Sub GreatCircle(ByVal posnOrig As LatLon, ByVal posnDest As LatLon, ByRef nDist As Double, ByRef nHdg As Double, ByVal bMakePos As Boolean)
        ' The last argument is passed on as bHeading, so it decides whether a heading is computed
        ' at all, not its sign.
        GreatCircle(posnOrig.Lat, posnOrig.Lon, posnDest.Lat, posnDest.Lon, nDist, nHdg, bMakePos)
    End Sub

    ''' <summary>
    ''' All angles in and out are radians, and the distance is a central angle; multiply by RAD2NM
    ''' or RAD2M_Lat for a length. When bHeading is False and the points differ, nHeading keeps the
    ''' caller's value, while coincident points always set it to 0.
    ''' </summary>
    Friend Sub GreatCircle(ByVal Lat_Orig As Double, ByVal Lon_Orig As Double, ByVal Lat_Dest As Double, ByVal Lon_Dest As Double, ByRef nDistance As Double, ByRef nHeading As Double, ByVal bHeading As Boolean)
        ' Set lon diff
        Dim dLon As Double = Lon_Dest - Lon_Orig

        ' Precalculate repeated values
        Dim Sin_Lat_Orig As Double = Math.Sin(Lat_Orig)
        Dim Sin_Lat_Dest As Double = Math.Sin(Lat_Dest)
        Dim Cos_Lat_Orig As Double = Math.Cos(Lat_Orig)
        Dim Cos_Lat_Dest As Double = Math.Cos(Lat_Dest)

        ' the great circle distance d will be in radians
        Dim nCos_d As Double = Sin_Lat_Orig * Sin_Lat_Dest _
                                            + Cos_Lat_Orig * Cos_Lat_Dest * Math.Cos(-dLon)
        ' Rounding can push the cosine just past ±1, where Math.Acos returns NaN. Clamping keeps
        ' nearly identical and antipodal points finite.
        If nCos_d > 1.0 Then
            nCos_d = 1.0
        ElseIf nCos_d < -1.0 Then
            nCos_d = -1.0

        End If
        nDistance = Math.Acos(nCos_d)
        ' Calculate initial headings
        If nDistance > 0.0 Then
            If bHeading Then
                ' only if heading calc is requested
                If Cos_Lat_Orig < 1.0E-5 Then
                    If Lat_Orig > 0.0 Then
                        'Standing on the north pole
                        nHeading = Math.PI
                    Else
                        ' Standing at south pole
                        nHeading = TWO_PI
                    End If
                Else
                    nCos_d = (Sin_Lat_Dest - Sin_Lat_Orig * Math.Cos(nDistance)) _
                              / (Math.Sin(nDistance) * Cos_Lat_Orig)
                    If nCos_d > 1.0 Then
                        nCos_d = 1.0
                    ElseIf nCos_d < -1.0 Then
                        nCos_d = -1.0
                    End If
                    nHeading = Math.Acos(nCos_d)
                    ' A dLon of 0 passes this test, so due north comes out as 2π rather than 0.
                    ' Headings lie in 0..2π.
                    If Math.Sin(-dLon) >= 0.0 Then nHeading = TWO_PI - nHeading
                End If
            End If
        Else
            ' Lat_Orig = Lat_Dest and Lon_Orig = Lon_Dest
            nHeading = 0

        End If

    End Sub

    Friend Function CoarseDistance_Deg2M(ByVal posn1 As LatLon, ByVal posn2 As LatLon) As Double
        Return CoarseDistance_Deg2M(posn1.Lat, posn1.Lon, posn2.Lat, posn2.Lon)
    End Function

    ''' <summary>
    ''' Degrees in, meters out; a flat estimate scaled by the cosine of the mean latitude. Both axes
    ''' use DEG2M_Lat, so 0.01° of latitude is 1111.3 m anywhere.
    ''' </summary>
    Friend Function CoarseDistance_Deg2M(ByVal nLat1 As Double, ByVal nLon1 As Double, ByVal nLat2 As Double, ByVal nLon2 As Double) As Double
        Dim nDLat As Double = (nLat2 - nLat1) * DEG2M_Lat
        Dim nDLon As Double = (nLon2 - nLon1) * DEG2M_Lat * Math.Cos((nLat1 + nLat2) / 2.0# * DEG2RAD)
        Return Math.Sqrt(nDLat * nDLat + nDLon * nDLon)
    End Function


    Friend Function CoarseDistance(ByVal posn1 As LatLon, ByVal posn2 As LatLon) As Double
        Return CoarseDistance(posn1.Lat, posn1.Lon, posn2.Lat, posn2.Lon)
    End Function

    ''' <summary>
    ''' Radians in, nautical miles out, so 1° of latitude is 60 NM.
    ''' </summary>
    Friend Function CoarseDistance(ByVal nLat1 As Double, ByVal nLon1 As Double, ByVal nLat2 As Double, ByVal nLon2 As Double) As Double
        Dim nDLat As Double
        Dim nDLon As Double
        nDLat = (nLat2 - nLat1) * RAD2NM
        nDLon = (nLon2 - nLon1) * RAD2NM * Math.Cos((nLat1 + nLat2) / 2.0#)
        Return Math.Sqrt(nDLat * nDLat + nDLon * nDLon)

    End Function

    '-----------------------------------------------------------------------------------
    'Name:    CalcDistAndHeading
    'Purpose: Compute great circle distance and the heading,
    'assuming the coordinates in lat-lon decimal degrees.
    'Input:   Lat_Orig, Lon_Orig - starting point coordinates, lat-lon decimal degrees
    ' Lat_Dest, Lon_Dest - ending point coordinates lat-lon decimal degrees
    ' distance - Output: the (shortest) great circle distance, meters
    ' Heading  - Output: the bearing measured from orig to dest,
    ' Heading is normalized to the range -180 to +180 degrees
    ' if bMakePos the Heading is made >= 0
    '-----------------------------------------------------------------------------------
    Friend Sub CalcDistAndHeading(ByVal posnOrig As LatLon, ByVal posnDest As LatLon, ByRef nDist As Double, ByRef nHdg As Double, ByVal bMakePos As Boolean)
        CalcDistAndHeading(posnOrig.Lat, posnOrig.Lon, posnDest.Lat, posnDest.Lon, nDist, nHdg, bMakePos)
    End Sub

    ''' <summary>
    ''' Degrees in. The distance is in meters on the sphere of RAD2M_Lat, and the heading is in
    ''' degrees, −180..180, or 0..360 with bMakePos.
    ''' </summary>
    Friend Sub CalcDistAndHeading(ByVal nLat_Orig As Double, ByVal nLon_Orig As Double, ByVal nLat_Dest As Double, ByVal nLon_Dest As Double, _
                            ByRef nDist As Double, ByRef nHdg As Double, ByVal bMakePos As Boolean)
        ' Both thresholds are compared with differences in radians. 1/60° is about 1 nm, and
        ' pairs closer than that in both directions use the flat approximation below.
        Const LAT_JUMP As Double = DEG2RAD / 60.0#
        Const DLAT_JUMP As Double = DEG2RAD / 60.0#
        Dim nHdgR As Double, nArcLen As Double ' Arc length in radian

        ' Convert to radians
        nLat_Orig = nLat_Orig * DEG2RAD
        nLon_Orig = nLon_Orig * DEG2RAD
        nLat_Dest = nLat_Dest * DEG2RAD
        nLon_Dest = nLon_Dest * DEG2RAD

        ' Set lon diff and lat diff
        Dim dLon As Double = nLon_Dest - nLon_Orig
        Dim dLat As Double = nLat_Dest - nLat_Orig

        ' Precalculate repeated values
        Dim Cos_Lat_Orig As Double = Math.Cos(nLat_Orig)

        Dim nCos_d, nSin_Lat_Orig, nSin_Lat_Dest, nMA, nMB As Double

        ' a bias that gives the preference to the full spherical model.
        ' In case the points are far enough apart,
        ' we will use the full spherical model:
        If Math.Abs(nLat_Orig - nLat_Dest) > LAT_JUMP OrElse
                Math.Abs(dLon) * Cos_Lat_Orig > DLAT_JUMP Then

            nSin_Lat_Orig = Math.Sin(nLat_Orig)
            nSin_Lat_Dest = Math.Sin(nLat_Dest) ' Precalculate repeated values
            nMB = Math.Cos(nLat_Dest)
            ' the great circle distance d will be in radians
            nCos_d = nSin_Lat_Orig * nSin_Lat_Dest _
                                + Cos_Lat_Orig * nMB * Math.Cos(-dLon)
            If nCos_d > 1 Then
                nCos_d = 1
            ElseIf nCos_d < -1 Then
                nCos_d = -1
            End If
            nArcLen = Math.Acos(nCos_d)

            ' Calculate initial heading
            If nArcLen > 0.0 Then
                If Cos_Lat_Orig < 1.0E-05 Then
                    If nLat_Orig > 0.0 Then
                        'Standing on the north pole
                        nHdgR = Math.PI
                    Else
                        ' Standing at south pole
                        nHdgR = TWO_PI
                    End If
                Else
                    nCos_d = (nSin_Lat_Dest - nSin_Lat_Orig * Math.Cos(nArcLen)) _
                        / (Math.Sin(nArcLen) * Cos_Lat_Orig)
                    If nCos_d > 1 Then nCos_d = 1 Else If nCos_d < -1 Then nCos_d = -1
                    nHdgR = Math.Acos(nCos_d)
                    ' A dLon of 0 passes this test, so a destination due north yields 2π here,
                    ' which HdgNormalize below turns into 0.
                    If Math.Sin(-dLon) >= 0 Then nHdgR = TWO_PI - nHdgR
                End If
            Else
                nHdgR = 0
            End If
        Else
            ' Flat approximation with dLon scaled by the cosine of the mean latitude. Atan gives
            ' −90..+90°, and adding π for a southward dLat covers the rest of the circle.
            ' Coincident points reach the dLat = 0 case and get 90°, not 0 as in the spherical
            ' branch.
            nMA = dLon * Math.Cos((nLat_Orig + nLat_Dest) / 2.0#)
            nArcLen = Math.Sqrt(dLat * dLat + nMA * nMA)
            If dLat <> 0.0 Then
                nHdgR = Math.Atan(nMA / dLat)
                If dLat < 0 Then nHdgR += Math.PI
            Else
                If nMA >= 0.0 Then
                    nHdgR = 0.5# * Math.PI
                Else
                    nHdgR = -0.5# * Math.PI

                End If
            End If
        End If

        nDist = nArcLen * RAD2M_Lat
        nHdg = HdgNormalize(nHdgR * RAD2DEG)

        If bMakePos AndAlso nHdg < 0.0 Then nHdg = nHdg + 360.0#
    End Sub


    '-----------------------------------------------------------------------------------
    'Name:    PositionFromDistAndHeading
    'Purpose: Extend the path from orig for nDist meters along the heading,
    'to determine position
    '-----------------------------------------------------------------------------------
    Friend Sub PositionFromDistAndHeading(ByVal posnOrig As LatLon, ByVal nDistance As Double, ByVal nHeading As Double, ByRef posnDest As LatLon)
        ' posnDest must be an existing LatLon. Its Lat and Lon fields are written in place through
        ' ByRef, and the reference itself is not replaced.
        PositionFromDistAndHeading(posnOrig.Lat, posnOrig.Lon, nDistance, nHeading, posnDest.Lat, posnDest.Lon)
    End Sub

    ''' <summary>
    ''' Positions and heading in degrees, distance in meters, results in degrees. Beyond DIST_JUMP
    ''' the spherical formulas are used, below it a flat step. A negative distance moves the
    ''' opposite way in both.
    ''' </summary>
    Friend Sub PositionFromDistAndHeading(ByVal nLat_Orig As Double, ByVal nLon_Orig As Double, ByVal nDistance As Double _
                                    , ByVal nHeading As Double, ByRef nLat_Dest As Double, ByRef nLon_Dest As Double)
        Const DIST_JUMP As Double = 1.5705214855349278E-05    ' 100 meters in radians
        Dim dLon, dLat, nCosLat As Double
        nLat_Orig = nLat_Orig * DEG2RAD
        nLon_Orig = nLon_Orig * DEG2RAD
        nHeading = nHeading * DEG2RAD
        nDistance = nDistance * M2RAD

        ' Calculate new pos
        If Math.Abs(nDistance) > DIST_JUMP Then
            Dim nSinLat = Math.Sin(nLat_Orig)
            Dim nCosLat_Orig = Math.Cos(nLat_Orig)
            Dim nSinD As Double = Math.Sin(nDistance)
            Dim nCosD As Double = Math.Cos(nDistance)

            ' Calculate latitude
            dLat = nSinLat * nCosD + nCosLat_Orig * nSinD * Math.Cos(nHeading)
            If dLat > 1.0 Then
                dLat = 1.0
            ElseIf dLat < -1.0 Then
                dLat = -1.0
            End If
            nLat_Dest = Math.Asin(dLat)

            ' Calculate longitude
            dLon = Math.Atan2(Math.Sin(nHeading) * nSinD * nCosLat_Orig, nCosD - nSinLat * Math.Sin(nLat_Dest))
            ' IEEERemainder returns a value in [−π, π], so after subtracting π the longitude lies
            ' in [−2π, 0]. The checks below raise the lower half by 2π, ending in [−π, π).
            nLon_Dest = Math.IEEERemainder(nLon_Orig + dLon + Math.PI, TWO_PI) - Math.PI

            ' Keep in range -180 to + 180 deg
            If nLon_Dest > Math.PI Then
                nLon_Dest = nLon_Dest - TWO_PI
            ElseIf nLon_Dest < -Math.PI Then
                nLon_Dest = nLon_Dest + TWO_PI
            End If
        Else
            'lat2 = lat1 + D * cos(tc)
            'Lon2 = Lon1 + D * sin(tc)/cos(avglat)

            nLat_Dest = nLat_Orig + nDistance * Math.Cos(nHeading)

            nCosLat = Math.Cos((nLat_Orig + nLat_Dest) / 2)
            If nCosLat <> 0 Then
                nLon_Dest = nLon_Orig + nDistance * Math.Sin(nHeading) / Math.Cos((nLat_Orig + nLat_Dest) / 2)
            Else
                nLon_Dest = RAD2DEG
            End If
        End If
        nLat_Dest = nLat_Dest * RAD2DEG
        nLon_Dest = nLon_Dest * RAD2DEG

    End Sub


    '-----------------------------------------------------------------------------------
    'Name:    DDMMmmToRadians
    'Purpose: Convert from DDMMmm format to decimal degrees and then to radians,
    'Arguments: position in string format, such as SDD*MM.mm'SS
    'Degrees in [--, 00...99]; minutes: [00..59]; SS: [00...59]
    '-----------------------------------------------------------------------------------
    Friend Function DDMMmmToRadians(ByVal sPos As String) As Double
        ' Reads the layout written by RadiansToDDMMmm and FormatPosForFile, for example "N47*
        ' 30.60000'" → 47 + 30.6/60 = 47.51°, returned in radians. The first character is always
        ' dropped as the hemisphere letter, and only S or W negate, so a leading "-" is lost
        ' without changing the sign. Nothing, or fewer than 3 characters, gives 0.
        Dim nDeg As Double = 0.0#
        Dim nPntr As Integer
        If sPos IsNot Nothing Then
            sPos = sPos.Trim
            If sPos.Length >= 3 Then
                Dim ss As String = sPos.Substring(1)
                ' Val reads the leading number and stops at "*", giving whole degrees here. It
                ' skips blanks and accepts only "." as the decimal point.
                nDeg = Val(sPos.Substring(1))

                'Is there Minutes?
                nPntr = sPos.IndexOf("*")
                If Not nPntr < 0 Then
                    nDeg = nDeg + Val((sPos & " ").Substring(nPntr + 1)) / DEG2NM

                    ' Is there Seconds?
                    nPntr = sPos.IndexOf("'")
                    ' The trailing ' written by the formatters leaves an empty string here, which
                    ' Val reads as 0.
                    If Not nPntr < 0 Then
                        nDeg = nDeg + Val((sPos & " ").Substring(nPntr + 1)) / 3600.0
                    End If
                End If
                If sPos(0) = "S" Or sPos(0) = "W" Then
                    nDeg = -nDeg
                End If
            End If
        End If
        Return nDeg * DEG2RAD
    End Function


    '-----------------------------------------------------------------------------------
    'Name:    RadiansToDDMMmm
    'Purpose: Convert from radians to decimal degrees and then to DDMMmm format
    'Arguments: position in radians, and bLat to indicate lat or lon 
    '-----------------------------------------------------------------------------------
    Friend Function RadiansToDDMMmm(ByVal nPos As Double, ByVal bLat As Boolean) As String
        ' Output such as "N47* 30.60000'": degrees padded to at least two digits ("#00" gives 05
        ' or 123), then decimal minutes. Zero counts as N or E.
        Dim sPrefix As String, nDeg As Double
        If bLat Then
            If nPos < 0.0 Then
                sPrefix = "S"
            Else
                sPrefix = "N"
            End If
        Else
            If nPos < 0.0 Then
                sPrefix = "W"

            Else
                sPrefix = "E"
            End If
        End If
        nPos = Math.Abs(nPos * RAD2DEG)
        nDeg = Int(nPos)
        Return sPrefix & nDeg.ToString("#00") & "* " & ((nPos - nDeg) * DEG2NM).ToString("00.00000") & "'"
    End Function


    ''' <summary>
    ''' Without "*", the first space becomes "*" and "'" is appended: "N47 30,5" → "N47*30.5'". With
    ''' no space, "N47" → "N47*'". Commas become decimal points in every case. sPos must not be
    ''' Nothing.
    ''' </summary>
    Friend Function PosToTToolsFormat(ByVal sPos As String) As String
        Dim nPnt As Integer
        If sPos.IndexOf("*") = -1 Then
            nPnt = (sPos & " ").IndexOf(" ")
            sPos = sPos.Substring(0, nPnt) & "*" & (sPos & " ").Substring(nPnt + 1) & "'"
        End If
        Return sPos.Replace(",", ".")
    End Function

    '-----------------------------------------------------------------------------------
    'Name:    FormatPos
    'Purpose: Formats a position as radians ("R"), decimal degrees ("D"),
    'degrees and minutes ("DM") or degrees, minutes and seconds
    '-----------------------------------------------------------------------------------
    Friend Function FormatPos(ByVal nPos As Double, ByVal sUnits As String, ByVal bLat As Boolean) As String
        ' nPos is in degrees; the "R" branch converts it to radians. sUnits is compared
        ' case-sensitively, and anything but "R", "D" or "DM" gives degrees, minutes and seconds.
        ' 47.51 with bLat: "DM" → "N47 30.600000", otherwise → "N47 30 36.0000". Numbers use the
        ' current culture's decimal separator.
        Dim sResult As String
        Dim dblDeg As Double
        If sUnits.Equals("R") Then
            sResult = (nPos * DEG2RAD).ToString("0.00000000")
        ElseIf sUnits.Equals("D") Then
            sResult = nPos.ToString("0.00000000")
        Else
            If nPos < 0.0 Then
                ' Change sign
                nPos = -nPos
                If bLat Then
                    sResult = "S"
                Else
                    sResult = "W"
                End If
            Else
                If bLat Then
                    sResult = "N"
                Else
                    sResult = "E"
                End If
            End If

            ' Add DD
            sResult = sResult & Math.Floor(nPos).ToString
            dblDeg = (nPos - Math.Floor(nPos)) * DEG2NM

            ' add MM.mmmm or MM.mm
            If sUnits.Equals("DM") Then
                sResult = sResult & " " & dblDeg.ToString("00.000000")
            Else
                ' add MM
                sResult = sResult & " " & Math.Floor(dblDeg).ToString("00") & " " &
                    ((dblDeg - Math.Floor(dblDeg)) * DEG2NM).ToString("00.0000")
            End If
        End If

        Return sResult
    End Function

    '-----------------------------------------------------------------------------------
    'Name:    GetNumericPos
    'Purpose: Parses a position string into a numeric value
    '-----------------------------------------------------------------------------------
    Friend Function GetNumericPos(ByVal sPos As String, ByVal bRadians As Boolean) As Double
        ' Returns degrees either way; bRadians only says the text holds radians. A leading -, S or
        ' W (any case) negates, a leading letter is dropped, and empty text gives
        ' 0. sPos must not be Nothing.
        Dim nPnt As Integer
        Dim slen As Integer
        Dim nRes As Double = 0.0
        Dim bNeg As Boolean = (sPos.StartsWith("-") = True Or sPos.StartsWith("S", StringComparison.OrdinalIgnoreCase) Or sPos.StartsWith("W", StringComparison.OrdinalIgnoreCase))

        If bNeg Or Char.IsLetter((sPos & " ").Chars(0)) Then
            sPos = (sPos & " ").Substring(1)
        End If

        If bRadians Then
            nRes = Val(sPos) * RAD2DEG
        Else
            slen = Len(sPos)
            ' Space-separated parts are folded from the right, each earlier part counting 60 times
            ' more. "N47 30 36" loses its N, then 36 → 36/60 + 30 = 30.6 → 30.6/60 + 47 = 47.51.
            For nPnt = slen - 1 To 0 Step -1
                If sPos(nPnt) = " " Or nPnt = 0 Then
                    nRes = nRes / DEG2NM + Val(sPos.Substring(nPnt, slen - nPnt))
                    slen = nPnt
                End If
            Next nPnt
        End If

        If bNeg Then
            nRes = -nRes
        End If
        Return nRes
    End Function


    ''' <summary>
    ''' Same layout as RadiansToDDMMmm, but nPos is already in degrees.
    ''' </summary>
    Friend Function FormatPosForFile(ByVal nPos As Double, ByVal bLat As Boolean) As String
        Dim sPrefix As String = GetPosPrefix(nPos, bLat)
        Dim nDeg As Double
        nPos = Math.Abs(nPos)
        nDeg = Int(nPos)
        Return sPrefix & nDeg.ToString("#00") & "* " & ((nPos - nDeg) * DEG2NM).ToString("00.00000") & "'"
    End Function
    '-----------------------------------------------------------------------------------
    'Name:    GetPosPrefix
    'Purpose: Returns the hemisphere letter for a position
    '-----------------------------------------------------------------------------------
    Friend Function GetPosPrefix(ByRef nPos As Double, ByVal bLat As Boolean) As String
        ' nPos is only read, despite ByRef.
        If bLat Then
            If nPos < 0.0 Then
                Return "S"
            Else
                Return "N"
            End If
        Else
            If nPos < 0.0 Then
                Return "W"
            Else
                Return "E"
            End If
        End If
    End Function



    '-----------------------------------------------------------------------------------------
    'Name:    IsValidPositionInput
    'Purpose: Checks if the entry is a valid for position.  Called from textchanged
    'event for each of the four txts for position.
    '-----------------------------------------------------------------------------------------
    Friend Function IsValidPositionInput(ByVal sInput As String, ByVal bPos As Boolean) As Boolean

        ' Only the first character is checked: a sign or digit, or with bPos a hemisphere letter
        ' in any case. A rejected entry shows a message box before returning False.
        If sInput = "" OrElse "+-0123456789".IndexOf(sInput(0)) >= 0 _
                OrElse (bPos AndAlso "NSEW".IndexOf(UCase(sInput(0))) >= 0) Then
            Return True
        Else
            MsgBox("Invalid input", MsgBoxStyle.Critical)
            Return False
        End If

    End Function

    '-----------------------------------------------------------------------------------
    'Name:    EvaluatePos
    'Purpose: Parses a position entry; returns True and the value if it is valid
    '-----------------------------------------------------------------------------------
    Friend Function EvaluatePos(ByVal sPos As String, ByRef nPosSave As Double, ByVal nMax As Integer, ByVal sLead As String, ByVal bRadians As Boolean) As Boolean

        ' Accepts degrees, degrees-minutes or degrees-minutes-seconds. Each part may be followed
        ' by *, ' or ", parts are separated by spaces, and commas count as decimal points. Degrees
        ' must be below nMax and minutes and seconds below 60; a fourth part fails. A leading
        ' letter must appear in sLead or be + or −, compared without case, and −, S and W negate.
        ' With nMax 90, "N47*30'36" → 47.51.
        Dim nIndex, nCnt, nLenstr, nItem As Integer
        Dim nPosCalc, nPosisItem As Double
        Dim sSign As String
        Dim bSign, bError As Boolean

        sPos = sPos.Trim.Replace(",", ".")
        If sPos = "" Then
            bError = True
        ElseIf bRadians Then
            bError = Not Double.TryParse(sPos, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, nPosCalc)
            nPosCalc *= RAD2DEG
        Else
            'sPos may be Dec.Degrees, Deg-Min, Deg-Min-Sec decimal point or 
            ' comma separators, and is space or *, ',",', separator

            nIndex = 0
            sSign = (sPos.Substring(0, 1)).ToUpper
            If Not IsNumeric(sSign) Then nIndex = nIndex + 1

            bError = True
            bSign = sSign = "-" Or sSign = "S" Or sSign = "W"

            If nIndex = 0 Or (sLead & "+-").IndexOf(sSign, StringComparison.OrdinalIgnoreCase) <> -1 Then
                ' The "|" sentinel stops the digit scan before it runs past the end. nLenstr
                ' excludes it, so reaching nLenstr means every character was used.
                sPos = sPos.Substring(nIndex).Trim & "|"

                nIndex = 0
                nLenstr = sPos.Length - 1
                nItem = 1

                While nIndex < nLenstr
                    'Collect string with numeric values
                    nCnt = 0
                    Do
                        sSign = sPos(nIndex + nCnt)
                        If "0123456789.".IndexOf(sSign, StringComparison.OrdinalIgnoreCase) = -1 Then
                            Exit Do
                        End If
                        nCnt += 1
                    Loop

                    If nCnt = 0 Then Exit While

                    'Extract value string and bump the index
                    nPosisItem = Val(sPos.Substring(nIndex, nCnt))
                    nIndex = nIndex + nCnt

                    Select Case nItem
                        Case 1
                            If nPosisItem >= nMax Then
                                Exit While
                            End If
                            nPosCalc = nPosisItem
                        Case 2
                            If nPosisItem >= 60.0 Then
                                Exit While
                            End If
                            nPosCalc = nPosCalc + nPosisItem / 60.0
                        Case 3
                            If nPosisItem >= 60.0 Then
                                Exit While
                            End If
                            nPosCalc = nPosCalc + nPosisItem / 3600.0
                        Case Else
                            Exit While
                    End Select

                    'Skip the separators, if there are any
                    If "*'""".IndexOf(sPos(nIndex)) >= 0 Then
                        nIndex = nIndex + 1
                    End If

                    ' This is the only success exit: the scan must end right after a value and its
                    ' optional separator.
                    If nIndex >= nLenstr Then
                        bError = False
                        Exit While
                    End If

                    'Search for the next item
                    nCnt = 0
                    Do While nIndex + nCnt < nLenstr
                        sSign = sPos.Substring(nIndex + nCnt, 1).ToUpper
                        If "0123456789.,ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(sSign) >= 0 Then Exit Do
                        nCnt = nCnt + 1
                    Loop

                    nIndex = nIndex + nCnt
                    ' A letter after a value ends the parse with bError still True.
                    If "0123456789.,*'""".IndexOf(sSign) = -1 Then
                        Exit While
                    End If

                    nItem = nItem + 1
                End While
            End If
        End If

        If Not bError Then
            If bSign Then
                nPosCalc = -nPosCalc
            End If
            nPosSave = nPosCalc
            Return True
        End If
        Return False
    End Function

    '------------------------------------------------------------- 
    ' Returns the sine of an angle of degrees. 
    '------------------------------------------------------------- 
    Friend Function MySin(ByVal theta As Double) As Double
        Return Math.Sin(theta * DEG2RAD)
    End Function

    '------------------------------------------------------------- 
    ' Returns the cosine of an angle of degrees. 
    '------------------------------------------------------------- 
    Friend Function MyCos(ByVal theta As Double) As Double
        Return Math.Cos(theta * DEG2RAD)

    End Function

    '------------------------------------------------------------- 
    ' Returns the tangent of an angle of degrees. 
    '------------------------------------------------------------- 
    Friend Function Mytan(ByVal theta As Double) As Double
        Return Math.Tan(theta * DEG2RAD)
    End Function


    'Compute the angle given a value from 0..65535
    '(used for simconnect Attitute data)
    Friend Function Angle16(ByVal theta As UInt32) As Single
        ' 0..65535 maps to 0..359.9945°, so 16384 → 90. Larger values are not wrapped, and the
        ' result is narrowed to Single.
        Return theta * 360L / 65536.0
    End Function

    ' Converts dwell-word latitude to decimal degrees 
    ' Expects int, returns signed  double  
    Friend Function dw2Lat(ByVal lat As Int32) As Double
        ' 0 gives 90°, and larger values move south; Lat2dw is the inverse.
        Return 90.0 - lat * KLAT
    End Function


    ' Converts dwell-word longitude to decimal degrees 
    ' Expects int, returns signed double  
    Friend Function dw2Lon(ByVal lon As Int32) As Double
        ' 0 gives −180°, and larger values move east; Lon2dw is the inverse.
        Return lon * KLON - 180.0
    End Function

    ''' <summary>
    ''' The Double result becomes Int32 by rounding to nearest with halves to even, and throws
    ''' OverflowException beyond the Int32 range.
    ''' </summary>
    Friend Function Lat2dw(ByVal lat As Double) As Int32
        Return (90.0 - lat) / KLAT
    End Function

    Friend Function Lon2dw(ByVal lon As Double) As Int32
        Return (lon + 180.0) / KLON
    End Function


    '-----------------------------------------------------------------------------------------
    'Name: Latitude_M_32
    'Purpose:   Given double Latitude value in radians, it returns
    'the distance from the equator in meters.
    '-----------------------------------------------------------------------------------------
    Friend Function Latitude_M_32(ByVal nRadians As Double) As Int32
        ' Meters north of the equator on this model, rounded to a whole meter; 90° gives about
        ' 10,001,750.
        Return nRadians * RAD2M_Lat
    End Function


    '-----------------------------------------------------------------------------------------
    'Name: Latitude_M_48
    'Purpose:   Given double Latitude value in radians, it returns the 48-bit value in hex.
    '-----------------------------------------------------------------------------------------
    Friend Function Latitude_M_48(ByVal nRadians As Double) As String
        ' Meters with 16 fractional bits, written as 16 hex digits. Digits 4–11 hold the upper 32
        ' of the 48 bits and 12–15 the fraction, so 1 m → 65536 → "000000001h, 00000h".
        Dim hex48 As String = CLng(nRadians * RAD2M_Lat * 65536.0).ToString("x16").ToUpper

        ' The leading 0 keeps each value starting with a digit before the h suffix.
        Return "0" & hex48.Substring(4, 8) & "h, 0" & hex48.Substring(12) & "h"
    End Function


    '-----------------------------------------------------------------------------------------
    ' Name: LatBand
    ' Returns 16-bit short value of the latitude band for a latitude in radians
    '-----------------------------------------------------------------------------------------
    Friend Function LatBand(ByVal nRadians As Double) As Int16
        ' Bands of 512 m, rounded. 90° gives 10,001,750/512 ≈ 19,535, within Int16.
        Return nRadians * RAD2M_Lat / 512.0
    End Function

    '-----------------------------------------------------------------------------------------
    ' Name: PseudoDeg_32
    ' Converts an angle in radians to a 32-bit pseudo degree value
    '-----------------------------------------------------------------------------------------
    Friend Function PseudoDeg_32(ByVal nRadians As Double) As Int32
        ' ±180° maps to ±(2^31 − 1). 90° gives 1073741823.5, which rounds to the even 1073741824.
        ' Beyond ±180° the conversion overflows Int32.
        Return nRadians * RAD2DEG / 180.0 * (2 ^ 31 - 1)
    End Function

    '-----------------------------------------------------------------------------------------
    ' Name: PseudoDeg_48
    ' Converts an angle in radians to a 48-bit pseudo degree value in hex
    '-----------------------------------------------------------------------------------------
    Friend Function PseudoDeg_48(ByVal nRadians As Double) As String
        ' Here 90° gives 2^62.
        Dim dw As Int64 = nRadians * RAD2DEG / 180.0 * 2 ^ 63

        ' The upper 32 bits come from the first shift and the next 16 from the others, 48 bits in
        ' all. ToUpper also makes the suffix H, so 90° → "040000000H, 00000H".
        Return ("0" & CInt(dw >> 32).ToString("x8") & "h, 0" & CShort((dw << 32) >> 48).ToString("x4") & "h").ToUpper
    End Function

    ''' <summary>
    ' This method returns x and y deltas (from a reference)
    ' given connected coords and the reference coords
    ' NOTE: The function result is relative to the projection center
    '       Point values are in METERS from the reference
    ' </summary>
    Friend Sub geodeticOffsetInv(ByVal refLat As Double, ByVal refLon As Double, _
                         ByVal lat As Double, ByVal lon As Double, ByRef xOffset As Single, ByRef yOffset As Single)
        ' Inputs in radians, with the ellipsoid taken from the GD_ fields rather than from
        ' setEllipsoid. The geodesic distance s is split along the initial bearing Alpha1 into x
        ' east and y north, in meters. Coincident points and pairs that do not converge within 100
        ' passes both give 0, 0.
        Dim a As Double ' semiMajorAxis,
        Dim b As Double ' tranMercB,
        Dim f As Double  ' geocentF.
        Dim l As Double
        Dim U1 As Double
        Dim U2 As Double
        Dim SinU1 As Double
        Dim CosU1 As Double
        Dim SinU2 As Double
        Dim CosU2 As Double
        Dim Lambda As Double
        Dim LambdaP As Double
        Dim iterLimit As Integer
        Dim SinLambda As Double
        Dim CosLambda As Double
        Dim SinSigma As Double
        Dim CosSigma As Double
        Dim Sigma As Double
        Dim SinAlpha As Double
        Dim CosSqAlpha As Double
        Dim CosSigmaM As Double
        Dim C As Double
        Dim uSq As Double
        Dim aa As Double
        Dim bb As Double
        Dim DeltaSigma As Double
        Dim s As Double
        Dim Alpha1 As Double

        a = GD_semiMajorAxis
        b = GD_TranMercB
        f = GD_geocentF
        l = lon - refLon
        U1 = Math.Atan((1.0 - f) * Math.Tan(refLat))
        U2 = Math.Atan((1.0 - f) * Math.Tan(lat))
        SinU1 = Math.Sin(U1)
        CosU1 = Math.Cos(U1)
        SinU2 = Math.Sin(U2)
        CosU2 = Math.Cos(U2)
        Lambda = l

        ' Iteration stops once lambda changes by at most 1e-12 rad, or after 100 passes.
        iterLimit = 100
        Do
            SinLambda = Math.Sin(Lambda)
            CosLambda = Math.Cos(Lambda)
            SinSigma = Math.Sqrt((CosU2 * SinLambda * (CosU2 * SinLambda)) + (CosU1 * SinU2 - SinU1 * CosU2 * CosLambda) * (CosU1 * SinU2 - SinU1 * CosU2 * CosLambda))
            If SinSigma = 0.0 Then
                xOffset = 0.0
                yOffset = 0.0
                Return ' # Co-incident points
            End If
            CosSigma = SinU1 * SinU2 + CosU1 * CosU2 * CosLambda
            Sigma = Math.Atan2(SinSigma, CosSigma)
            SinAlpha = CosU1 * CosU2 * SinLambda / SinSigma
            CosSqAlpha = 1.0 - SinAlpha * SinAlpha
            CosSigmaM = CosSigma - 2.0 * SinU1 * SinU2 / CosSqAlpha
            ' Only NaN differs from itself. On the equator SinU1, SinU2 and CosSqAlpha are all 0,
            ' so the division above gives 0/0.
            If Not (CosSigmaM = CosSigmaM) Then
                CosSigmaM = 0.0 ' # Equatorial line: cosSqAlpha=0
            End If
            C = f / 16.0 * CosSqAlpha * (4.0 + f * (4.0 - 3.0 * CosSqAlpha))
            LambdaP = Lambda
            Lambda = l + (1.0 - C) * f * SinAlpha * (Sigma + C * SinSigma * (CosSigmaM + C * CosSigma * (-1.0 + 2.0 * CosSigmaM * CosSigmaM)))

            iterLimit = iterLimit - 1
        Loop While Math.Abs(Lambda - LambdaP) > 0.000000000001 And iterLimit > 0

        If iterLimit = 0 Then
            xOffset = 0.0
            yOffset = 0.0
        Else
            uSq = CosSqAlpha * (a * a - b * b) / (b * b)
            aa = 1.0 + uSq / 16384.0 * (4096.0 + uSq * (-768.0 + uSq * (320.0 - 175.0 * uSq)))
            bb = uSq / 1024.0 * (256.0 + uSq * (-128.0 + uSq * (74.0 - 47.0 * uSq)))
            DeltaSigma = bb * SinSigma * (CosSigmaM + bb / 4.0 * (CosSigma * (-1.0 + 2.0 * CosSigmaM * CosSigmaM) - bb / 6.0 * CosSigmaM * (-3.0 + 4.0 * SinSigma * SinSigma) * (-3.0 + 4.0 * CosSigmaM * CosSigmaM)))
            s = b * aa * (Sigma - DeltaSigma)
            Alpha1 = Math.Atan2(CosU2 * SinLambda, CosU1 * SinU2 - SinU1 * CosU2 * CosLambda)

            xOffset = Math.Sin(Alpha1) * s
            yOffset = Math.Cos(Alpha1) * s
        End If
    End Sub

    ''' <summary>
    ''' Given arguments in degrees
    ''' Returns UTM values in Meters
    ''' </summary>
    Friend Function convertLatLngToUtm(ByVal lat As Double, ByVal lon As Double, ByVal datumNameIn As String) As UTM

        ' Degrees in, meters out. Besides returning the result, this sets the module ellipsoid
        ' fields. Datum names must match setEllipsoid exactly; an empty name means WGS 84, and an
        ' unknown one throws.
        Dim latUtm As Double
        Dim lonUtm As Double
        'Define and set up the ellipsoid on which the lat-lng pairs will be measured.
        If datumNameIn = "" Then
            datumNameIn = "WGS 84"
        End If

        setEllipsoid(datumNameIn)

        'First, some checking validations must be carried out.
        If (a = 0) Then
            Throw New Exception("No ecclipsoid data.  Unknown datum: " & datumNameIn)
        End If

        Dim zoneNumber As Integer

        'Special zone for Norway
        If ((lon >= 8 AndAlso lon <= 13) AndAlso (lat > 54.5 AndAlso lat < 58)) OrElse (lon >= 3 AndAlso lon < 12 AndAlso lat >= 56 AndAlso lat < 64) Then
            zoneNumber = 32
        Else
            ' Six-degree zones counted from 180°W. Lon 10.75 → 190.75/6 = 31.79 → zone 32, whose
            ' central meridian below is 31×6 − 180 + 3 = 9°.
            zoneNumber = Math.Truncate((lon + 180) / 6) + 1
            'Special zones for Svalbard
            If (lat >= 72 AndAlso lat < 84) Then
                If (lon >= 0 AndAlso lon < 9) Then
                    zoneNumber = 31
                ElseIf (lon >= 9 AndAlso lon < 21) Then
                    zoneNumber = 33
                ElseIf (lon >= 21 AndAlso lon < 33) Then
                    zoneNumber = 35
                ElseIf (lon >= 33 AndAlso lon < 42) Then
                    zoneNumber = 37
                End If
            End If
        End If

        'Central meridian of the zone
        Dim lonOrigin As Double = (zoneNumber - 1) * 6 - 180 + 3

        'Convert lat-long to radians
        lat = lat * DEG2RAD
        lon = lon * DEG2RAD
        lonOrigin = lonOrigin * DEG2RAD

        Dim eccPrimeSquare As Double
        Dim N, T, C, A1, M As Double

        eccPrimeSquare = eccSquared / (1 - eccSquared)
        N = a / Math.Sqrt(1 - eccSquared * Math.Sin(lat) * Math.Sin(lat))
        T = Math.Tan(lat) * Math.Tan(lat)
        C = eccPrimeSquare * Math.Cos(lat) * Math.Cos(lat)
        A1 = Math.Cos(lat) * (lon - lonOrigin)
        M = a * ((1 - eccSquared / 4 - 3 * eccSquared * eccSquared / 64 - 5 * eccSquared * eccSquared * eccSquared / 256) * lat - _
                 (3 * eccSquared / 8 + 3 * eccSquared * eccSquared / 32 + 45 * eccSquared * eccSquared * eccSquared / 1024) * Math.Sin(2 * lat) + _
                 (15 * eccSquared * eccSquared / 256 + 45 * eccSquared * eccSquared * eccSquared / 1024) * Math.Sin(4 * lat) - _
                 (35 * eccSquared * eccSquared * eccSquared / 3072) * Math.Sin(6 * lat))

        ' 0.9996 is the central-meridian scale factor and 500,000 m the false easting, so the
        ' central meridian has Easting 500,000.
        lonUtm = ((0.9996 * N * (A1 + (1 - T + C) * A1 * A1 * A1 / 6 + (5 - 18 * T + T * T + 72 * C - 58 * eccPrimeSquare) * A1 * A1 * A1 * A1 * A1 / 120)) + 500000.0)
        latUtm = (0.9996 * (M + N * Math.Tan(lat) * (A1 * A1 / 2 + (5 - T + 9 * C + 4 * C * C) * A1 * A1 * A1 * A1 / 24 + _
                 (61 - 58 * T + T * T + 600 * C - 330 * eccPrimeSquare) * A1 * A1 * A1 * A1 * A1 * A1 / 720)))

        If lat < 0 Then
            latUtm += 10000000.0 'Adjust latUtm to Southern Hemisphere
        End If

        ' lat is in radians by now, so it is turned back to degrees for the band letter.
        Return New UTM With {.Easting = lonUtm, .Northing = latUtm, .ZoneNumber = zoneNumber, .ZoneLetter = getUtmLetterDesignator(lat * RAD2DEG)}
    End Function

    '''
    ' * Returns a letter used to represent a UTM latitude band.
    ' * 
    ' * @param {latitude} latitude in degrees
    ' * @return C (south) to X (north, covering 8 degree bands) except I and O,
    ' * Z when outside the limits
    ' *  
    Private Function getUtmLetterDesignator(ByVal latitude As Double) As String
        ' Bands are 8° except X, which spans 72°–84° and includes 84 itself. Below −80° or above
        ' 84° the result is "Z".
        If (84 >= latitude AndAlso latitude >= 72) Then Return "X"
        If (72 > latitude AndAlso latitude >= 64) Then Return "W"
        If (64 > latitude AndAlso latitude >= 56) Then Return "V"
        If (56 > latitude AndAlso latitude >= 48) Then Return "U"
        If (48 > latitude AndAlso latitude >= 40) Then Return "T"
        If (40 > latitude AndAlso latitude >= 32) Then Return "S"
        If (32 > latitude AndAlso latitude >= 24) Then Return "R"
        If (24 > latitude AndAlso latitude >= 16) Then Return "Q"
        If (16 > latitude AndAlso latitude >= 8) Then Return "P"
        If (8 > latitude AndAlso latitude >= 0) Then Return "N"
        If (0 > latitude AndAlso latitude >= -8) Then Return "M"
        If (-8 > latitude AndAlso latitude >= -16) Then Return "L"
        If (-16 > latitude AndAlso latitude >= -24) Then Return "K"
        If (-24 > latitude AndAlso latitude >= -32) Then Return "J"
        If (-32 > latitude AndAlso latitude >= -40) Then Return "H"
        If (-40 > latitude AndAlso latitude >= -48) Then Return "G"
        If (-48 > latitude AndAlso latitude >= -56) Then Return "F"
        If (-56 > latitude AndAlso latitude >= -64) Then Return "E"
        If (-64 > latitude AndAlso latitude >= -72) Then Return "D"
        If (-72 > latitude AndAlso latitude >= -80) Then Return "C"

        'This is here as an error flag to show that the Latitude is
        'outside MGRS limits
        Return "Z"
    End Function

    ''' <summary>
    ' * Sets the ellipsoid parameters (semi-major axis and eccentricity squared)
    ' * for the given datum name. Unknown names set the axis to 0.
    ' </summary>
    Private Sub setEllipsoid(ByVal name As String)

        ' Names match exactly and case-sensitively. An unknown name sets only a to 0 and leaves
        ' eccSquared from the previous datum, so callers test a = 0.
        Select Case name
            Case "Airy"
                'Airy 1830
                a = 6377563.0
                eccSquared = 0.00667054

            Case "Australian National"
                ' Australian National Spheroid
                a = 6378160.0
                eccSquared = 0.006694542

            Case "Bessel 1841"
                ' Bessel 1841
                a = 6377397.0
                eccSquared = 0.006674372

            Case "Bessel 1841 Nambia"
                ' Bessel 1841 (Nambia variation)
                a = 6377484.0
                eccSquared = 0.006674372

            Case "Clarke 1866"
                'Clarke 1866
                a = 6378206.0
                eccSquared = 0.006768658

            Case "Clarke 1880"
                'Clarke 1880
                a = 6378249.0
                eccSquared = 0.006803511

            Case "Everest"
                'Everest Spheroid
                a = 6377276.0
                eccSquared = 0.006637847

            Case "Fischer 1960 Mercury"
                ' Fischer 1960 Mercury
                a = 6378166.0
                eccSquared = 0.006693422

            Case "Fischer 1968"
                ' Fischer 1968
                a = 6378150.0
                eccSquared = 0.006693422

            Case "GRS 1967"
                ' Geodetic Reference System (GRS 67)
                a = 6378160.0
                eccSquared = 0.006694605

            Case "GRS 1980"
                ' Geodetic Reference System (GRS 80)
                a = 6378137.0
                eccSquared = 0.00669438

            Case "Helmert 1906"
                'Helmert 1906
                a = 6378200.0
                eccSquared = 0.006693422

            Case "Hough"
                'Hough 1960
                a = 6378270.0
                eccSquared = 0.00672267

            Case "International"
                'International 1924
                a = 6378388.0
                eccSquared = 0.00672267

            Case "Krassovsky"
                'Krassovsky
                a = 6378245.0
                eccSquared = 0.006693422

            Case "Modified Airy"
                'Modified Airy
                a = 6377340.0
                eccSquared = 0.00667054

            Case "Modified Everest"
                'Modified Everest Spheroid
                a = 6377304.0
                eccSquared = 0.006637847

            Case "Modified Fischer 1960"
                'Modified Fischer 1960
                a = 6378155.0
                eccSquared = 0.006693422

            Case "South American 1969"
                'South American 1969
                a = 6378160.0
                eccSquared = 0.006694542

            Case "WGS 60"
                'WGS 60
                a = 6378165.0
                eccSquared = 0.006693422

            Case "WGS 66"
                'WGS 66
                a = 6378145.0
                eccSquared = 0.006694542

            Case "WGS 72"
                'WGS 72
                a = 6378135.0
                eccSquared = 0.006694318

            Case "ED50" 'International 1924
                a = 6378388.0
                eccSquared = 0.00672267

            Case "WGS 84", "EUREF89", "ETRS89" 'GRS 1980
                a = 6378137.0
                eccSquared = 0.00669438

            Case Else 'DEFAULT
                a = 0 'Error
        End Select
    End Sub

    Friend Function convertUtmToLatLng(ByVal Easting As Double, ByVal Northing As Double, ByVal ZoneNumber As Integer, ByVal ZoneLetter As String) As LatLng

        Dim e1 As Double =
        (1 - Math.Sqrt(1 - eccSquared)) / _
        (1 + Math.Sqrt(1 - eccSquared))
        Dim x As Double = Easting - 500000.0 'remove 500,000 meter offset for longitude
        Dim y As Double = Northing
        Dim ZoneNumberStart As Integer

        ' Only the band letters "N" to "X" keep Northing as is. Every other value, including an
        ' empty one, is taken as southern and has the 10,000,000 m offset removed.
        If ZoneLetter >= "N" AndAlso ZoneLetter <= "X" Then
            ZoneNumberStart = 1
        Else
            ZoneNumberStart = 0
            y = y - 10000000.0 'remove 10,000,000 meter offset used for southern hemisphere
        End If

        Dim lonOrigin As Integer = (ZoneNumber - 1) * 6 - 180 + 3  ' +3 puts origin in middle of zone

        Dim eccPrimeSquared As Double = (eccSquared) / (1 - eccSquared)

        ' Removes the 0.9996 scale factor to get meridian arc length. The result is in degrees,
        ' with lonOrigin as the zone's central meridian.
        Dim M As Double = y / 0.9996
        Dim mu As Double =
        M / (a *
        (1 - eccSquared / 4 - 3 * eccSquared * eccSquared / 64 -
        5 * eccSquared * eccSquared * eccSquared / 256))

        Dim phi1Rad As Double =
        mu + (3 * e1 / 2 - 27 * e1 * e1 * e1 / 32) * Math.Sin(2 * mu) + _
        (21 * e1 * e1 / 16 - 55 * e1 * e1 * e1 * e1 / 32) * Math.Sin(4 * mu) + _
        (151 * e1 * e1 * e1 / 96) * Math.Sin(6 * mu)

        Dim N1 As Double = a / Math.Sqrt(1 - eccSquared * Math.Sin(phi1Rad) * Math.Sin(phi1Rad))
        Dim T1 As Double = Math.Tan(phi1Rad) * Math.Tan(phi1Rad)
        Dim C1 As Double = eccPrimeSquared * Math.Cos(phi1Rad) * Math.Cos(phi1Rad)
        Dim R1 As Double =
        a * (1 - eccSquared) /
        Math.Pow(1 - eccSquared * Math.Sin(phi1Rad) * Math.Sin(phi1Rad), 1.5)
        Dim D As Double = x / (N1 * 0.9996)

        Dim latRad As Double =
        phi1Rad - (N1 * Math.Tan(phi1Rad) / R1) * _
        (D * D / 2 - _
          (5 + 3 * T1 + 10 * C1 - 4 * C1 * C1 - 9 * eccPrimeSquared) * D * D * D * D / 24 + _
          (61 + 90 * T1 + 298 * C1 + 45 * T1 * T1 - 252 * eccPrimeSquared - 3 * C1 * C1) * D * D * D * D * D * D / 720)

        Dim lonRad As Double =
        (D - _
        (1 + 2 * T1 + C1) * D * D * D / 6 + _
        (5 - 2 * C1 + 28 * T1 - 3 * C1 * C1 + 8 * eccPrimeSquared + 24 * T1 * T1) _
         * D * D * D * D * D / 120) / Math.Cos(phi1Rad)

        Dim lat As New LatLng
        lat.Lat = latRad * RAD2DEG
        lat.Lon = lonOrigin + lonRad * RAD2DEG

        Return lat
    End Function

End Module
End Namespace
