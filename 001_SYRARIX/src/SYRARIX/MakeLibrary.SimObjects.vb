Namespace SYRARIX
Partial Public Class MakeLibrary

    ''' <summary>
    ''' Adds the SimObject entry of one P3D light to XML\&lt;project&gt;.xml, in the layout EVMEREX
    ''' reads: Runway (ID, Use), Placement (Lat, Lon, Alt in metres, AGL, Hdg in degrees) and Model,
    ''' whose SimTitle is the sim.cfg title SaveSimObject writes for the light's mdl and whose Type
    ''' is the light type name, with ConditionalVisibility, Flash and PAPI_VASI children.
    ''' </summary>
    Private Sub MakeXML_SimObjects(ByRef mr As ModelRef)
        Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim sXML As String
        Dim sType As String = ""
        Dim fSlope As Single
        Dim nFreq As Integer
        Dim nSeqNum As Integer
        Dim sHdg As String = ((mr.p.Hdg + 360.0) Mod 360.0).ToString("0.###", ci)
        Dim nSeed As Integer = If(mr.light.TypeNdx = 6 Or mr.light.TypeNdx = 7, (mr.strip.Flags And StripFlag.APP_STROBES_SEED_MASK) >> StripFlag.APP_STROBES_SEED_SHIFT, (mr.strip.Flags And StripFlag.IND_STROBE_SEED_MASK) >> StripFlag.IND_STROBE_SEED_SHIFT)

        If mr.light.TypeNdx > 0 And mr.light.TypeNdx < aModelType.Count Then sType = aModelType(mr.light.TypeNdx)

        sXML = "  <SimObject Name=""" & sProject_ID & "_" & nID_SO.ToString & """>" & vbCrLf & _
               "      <Runway ID=""" & GetRunwayID_SO(mr.strip) & """ Use=""" & GetUse_SO(mr.strip) & """/>" & vbCrLf & _
               "      <Placement Lat=""" & mr.p.Posn.Lat.ToString("G", ci) & """ Lon=""" & mr.p.Posn.Lon.ToString("G", ci) & _
               """ Alt=""" & mr.p.Elev.ToString("0.00", ci) & "M"" AGL=""" & ((mr.p.Flags And 8192) <> 0).ToString & _
               """ Hdg=""" & sHdg & """/>" & vbCrLf & _
               "      <Model SimTitle=""" & sProject_ID & "_" & mr.name & """ Type=""" & sType & """>" & vbCrLf
        nID_SO += 1

        ' An omni light has no horizontal limit (Spread_H 0 is read as none).
        sXML &= "          <ConditionalVisibility Heading=""" & sHdg & _
                """ Spread_H=""" & If(mr.light.Omni, 0, mr.light.Spread_H).ToString & """ Spread_V=""" & mr.light.Spread_V.ToString & _
                """ AlwaysOn=""" & ((mr.strip.Flags And StripFlag.ON24HRS) <> 0).ToString & _
                """ PCL=""" & (bPCL And (mr.strip.Flags And StripFlag.ON4PCL) <> 0).ToString & """/>" & vbCrLf

        Select Case mr.light.TypeNdx
            Case 5
                ' Glide slope in degrees: the unit's own, else the strip's.
                fSlope = CSng(mr.p.Slope)
                If fSlope <= 0 Then Single.TryParse(mr.strip.GlideSlope, Globalization.NumberStyles.Float, ci, fSlope)
                sXML &= "          <PAPI_VASI Slope=""" & fSlope.ToString("0.##", ci) & """ Type=""" & _
                        aPVType(Math.Min((mr.strip.Flags And StripFlag.PV_TYPE_MASK) >> StripFlag.PV_TYPE_SHIFT, aPVType.Count - 1)) & """/>" & vbCrLf
            Case 6, 7, 9, 10
                ' Strobes take their place in the strip's sequence (0 to 23, after the seed);
                ' beacons and flashing obstruction lights their period and on time in
                ' milliseconds.
                nSeqNum = (mr.strip.Placements.IndexOf(mr.p) + nSeed) Mod 24
                If nSeqNum < 0 Then nSeqNum = 0
                nFreq = (mr.strip.Flags And StripFlag.IND_STROBE_FREQ_MASK) >> StripFlag.IND_STROBE_FREQ_SHIFT
                sXML &= "          <Flash Duration_Seq=""" & SecondsToMs(mr.strip.Period) & """ Duration_Flash=""" & SecondsToMs(mr.strip.OnFor) & _
                        """ Flashes=""" & mr.strip.Placements.Count.ToString & """ SeqNum=""" & nSeqNum.ToString & _
                        """ Seed=""" & nSeed.ToString & _
                        """ Beacon_Strobes=""" & If(mr.light.TypeNdx = 10 And (mr.strip.Flags And StripFlag.IND_STROBE) <> 0, nFreq, 0).ToString & """/>" & vbCrLf
        End Select

        sXML &= "      </Model>" & vbCrLf & "  </SimObject>"
        listXML_Lights_SO.Add(sXML)
    End Sub

    Private Function SecondsToMs(ByVal sSeconds As String) As String
        Dim fSec As Single
        If Single.TryParse(sSeconds, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fSec) Then
            Return CInt(fSec * 1000).ToString
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' The runway a runway, approach or PAPI/VASI strip belongs to (its SurfaceRef); "" for
    ''' other strips.
    ''' </summary>
    Private Function GetRunwayID_SO(ByRef strip As Strip) As String
        If IsRwyStrip(strip) Or IsAppStrip(strip) Or IsPVStrip(strip) Or IsBarStrip(strip) Then
            Return strip.SurfaceRef
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The runway light use EVMEREX switches by (edge, ctrline, threshold, papi_vasi, approach,
    ''' tdzone); "" for lights that are not runway lights.
    ''' </summary>
    Private Function GetUse_SO(ByRef strip As Strip) As String
        Select Case strip.Type
            Case StripType.RWY_EDGE_LEFT, StripType.RWY_EDGE_RIGHT : Return "edge"
            Case StripType.RWY_CTRLINE : Return "ctrline"
            Case StripType.APP_THRESHOLD, StripType.BAR_RWYEND, StripType.BAR_DISPLACED : Return "threshold"
            Case StripType.PV : Return "papi_vasi"
            Case StripType.APP_TDZONE : Return "tdzone"
            Case StripType.APP_LO To StripType.APP_HI : Return "approach"
            Case Else : Return ""
        End Select
    End Function

End Class
End Namespace
