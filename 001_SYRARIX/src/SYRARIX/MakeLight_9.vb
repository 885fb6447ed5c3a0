Namespace SYRARIX
''' <summary>
''' FS9 light code as BGLC_9 assembler source: the local variables, pilot-controlled lighting,
''' operating hours and the BGL_LIGHT drawing code that MakeLight_Att_9 and MakeModel_9 compile.
''' Labels shared with the callers: drawBGLLight (written by the callers) and lightsOff (written
''' last by makeLightASM).
''' </summary>
Module MakeLight_9
    ' BGL_TICK18 counts per second: 18 in FS9, 27 in FSX and later.
    Private Const TICKS_FS9 As Integer = 18
    Private Const TICKS_FSX As Integer = 27

    ''' <summary>
    ''' Opens the code with a 4-byte jump over the local variables, so the variables start 4 bytes
    ''' into the compiled code, where MakeLight_Att_9 points the ANIC records. Each light has two
    ''' words (j * 4 and j * 4 + 2, the on/off word); the PCL switch, flag and counter follow.
    ''' </summary>
    Friend Function LocalVars(ByRef mr As ModelRef) As List(Of String)
        Dim code As New List(Of String)

        code.Add("    JUMP startCode" & vbCrLf & _
                 "localVars label word")
        For j As Integer = 0 To mr.light.Posn.Count - 1
            code.Add("    dw 0, 0    ; light " & j.ToString)
        Next
        code.Add("    dw 0    ; pcl switch" & vbCrLf & _
                 "    dw 0    ; pcl flag" & vbCrLf & _
                 "    dw 0    ; pcl counter" & vbCrLf & _
                 "pclTimerAddOne label word" & vbCrLf & _
                 "    dw 2" & vbCrLf & _
                 "    dw 0, 1, 999, 1000" & vbCrLf & _
                 "startCode label BGLCODE" & vbCrLf & _
                 "    LOCAL_BASE_32 localVars")
        Return code
    End Function

    ''' <summary>
    ''' Lights on while the chosen radio is tuned to the PCL value: jumps to drawBGLLight, and with
    ''' an auto-off time keeps them on until the counter runs out. Otherwise it falls through to
    ''' the code that follows. Returns no code unless the strip is ON4PCL and PCL is set on the
    ''' MakeLibrary form.
    ''' </summary>
    Friend Function MakePCL_9(ByRef mr As ModelRef, ByVal fFSVer As Integer) As List(Of String)
        Dim code As New List(Of String)
        Dim sVar As String = ""
        Dim sValue As String = ""
        Dim nBase As Integer = mr.light.Posn.Count * 4
        Dim nTicks As Integer

        If Not MakeLibrary.bPCL Or (mr.strip.Flags And StripFlag.ON4PCL) = 0 Then Return code
        If Not GetPCL_9(sVar, sValue) Then Return code

        If fFSVer = 0 Then nTicks = TICKS_FS9 Else nTicks = TICKS_FSX
        code.Add("    VAR_BASE_32 VAR_BASE_GLOBAL" & vbCrLf & _
                 "    IFIN1 pclOff, " & sVar & ", " & sValue & ", " & sValue & "  ; radio tuned to the PCL value")
        If nPCL_AutoOff > 0 Then
            ' The counter adds one each time tick bit 10h turns on (every 32 ticks), and the lights
            ' stay on until it reaches the auto-off time.
            code.Add("    VAR_BASE_32 VAR_BASE_LOCAL" & vbCrLf & _
                     "    SETWRD " & (nBase).ToString & "h, 1                    ; turn the switch on" & vbCrLf & _
                     "    SETWRD " & (nBase + 2).ToString & "h, 0                    ; reset the flag" & vbCrLf & _
                     "    SETWRD " & (nBase + 4).ToString & "h, 0                    ; reset the counter" & vbCrLf & _
                     "    JUMP drawBGLLight" & vbCrLf & _
                     "pclOff label BGLCODE" & vbCrLf & _
                     "    VAR_BASE_32 VAR_BASE_LOCAL" & vbCrLf & _
                     "    IFIN1 pclEnd, " & nBase.ToString & "h, 1, 1        ; switch on?" & vbCrLf & _
                     "    VAR_BASE_OVERRIDE VAR_BASE_GLOBAL" & vbCrLf & _
                     "    IFMSK pclHold, BGL_TICK18, 0010h" & vbCrLf & _
                     "    IFIN1 pclSkip, " & (nBase + 2).ToString & "h, 0, 0" & vbCrLf & _
                     "    BGL_INTERPOLATE VAR_BASE_LOCAL, " & (nBase + 4).ToString & "h, VAR_BASE_LOCAL, " & (nBase + 4).ToString & "h, VAR_BASE_LOCAL, (offset pclTimerAddOne - localVars)" & vbCrLf & _
                     "    SETWRD " & (nBase + 2).ToString & "h, 1" & vbCrLf & _
                     "pclSkip label BGLCODE" & vbCrLf & _
                     "    IFIN1 drawBGLLight, " & (nBase + 4).ToString & "h, 0, " & CInt(nPCL_AutoOff * 60 * nTicks / 32).ToString & vbCrLf & _
                     "    SETWRD " & nBase.ToString & "h, 0                    ; time out: switch off" & vbCrLf & _
                     "    JUMP pclEnd" & vbCrLf & _
                     "pclHold label BGLCODE" & vbCrLf & _
                     "    SETWRD " & (nBase + 2).ToString & "h, 0" & vbCrLf & _
                     "    JUMP drawBGLLight" & vbCrLf & _
                     "pclEnd label BGLCODE" & vbCrLf & _
                     "    VAR_BASE_32 VAR_BASE_GLOBAL")
        Else
            code.Add("    JUMP drawBGLLight" & vbCrLf & _
                     "pclOff label BGLCODE")
        End If
        Return code
    End Function

    ''' <summary>
    ''' The PCL trigger as a BGL variable and the value as the radio's BCD word, e.g. COMM 118.5
    ''' gives 1850h, NAV 110.3 gives 1030h, ADF 350 gives 0350h and transponder 1200 gives 1200h. A
    ''' pilot-defined trigger is taken as a hexadecimal variable offset with a hexadecimal value. A
    ''' bad value is reported once per save and gives no PCL code.
    ''' </summary>
    Private Function GetPCL_9(ByRef sVar As String, ByRef sValue As String) As Boolean
        Dim nValue As Integer
        Dim sTune As String = sPCL_Value.Trim.Replace(",", ".")

        Try
            Select Case sPCL_Trigger
                Case "ADF Frequency", "Transponder Code"
                    If sPCL_Trigger.StartsWith("ADF") Then sVar = "ADF1_FREQ" Else sVar = "XPNDR_CODE"
                    nValue = Integer.Parse(CInt(Double.Parse(sTune, Globalization.CultureInfo.InvariantCulture)).ToString, Globalization.NumberStyles.HexNumber)
                Case "COMM Frequency", "NAV1 Frequency", "NAV2 Frequency"
                    sVar = sPCL_Trigger.Substring(0, 4).Replace("COMM", "COM1") & "_FREQ"
                    ' 118.5 MHz becomes 11850, less the leading 1, read as BCD digits.
                    nValue = Integer.Parse((CInt(Double.Parse(sTune, Globalization.CultureInfo.InvariantCulture) * 100) - 10000).ToString, Globalization.NumberStyles.HexNumber)
                Case Else
                    sVar = Integer.Parse(sPCL_Trigger.TrimEnd("h"c, "H"c), Globalization.NumberStyles.HexNumber).ToString("x4") & "h"
                    nValue = Integer.Parse(sTune.TrimEnd("h"c, "H"c), Globalization.NumberStyles.HexNumber)
            End Select
            sValue = "0" & nValue.ToString("x4") & "h"
            Return True
        Catch ex As Exception
            If Not bPCL_ErrorMsg_Issued Then MsgBox("Invalid PCL setting """ & sPCL_Trigger & " " & sPCL_Value & """.  PCL will not be enabled.")
            bPCL_ErrorMsg_Issued = True
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Outside the airport's operating hours the code jumps to lightsOff. Times are the local
    ''' minutes from the form, moved to UTC by the offset and checked to the hour on BGL_ZULU_HOUR,
    ''' e.g. 07:00 to 22:00 at UTC-5 is open 12 to 2 UTC. A 24-hour airport, or equal times, gives
    ''' no code.
    ''' </summary>
    Friend Function OperatingHours_9(ByRef mr As ModelRef) As List(Of String)
        Dim code As New List(Of String)
        Dim nOpen As Integer, nClose As Integer

        If bAirport_24Hr Or nAirport_Opens < 0 Or nAirport_Closes < 0 Or nAirport_Opens = nAirport_Closes Then Return code

        ' First and last UTC hour in which the airport is open.
        nOpen = ((nAirport_Opens - nAirport_OffsetUTC + 1440) Mod 1440) \ 60
        nClose = (((nAirport_Closes - nAirport_OffsetUTC + 1440) Mod 1440 + 59) \ 60 + 23) Mod 24
        code.Add("    VAR_BASE_32 VAR_BASE_GLOBAL")
        If nOpen <= nClose Then
            code.Add("    IFIN1 lightsOff, BGL_ZULU_HOUR, " & nOpen.ToString & ", " & nClose.ToString & "  ; operating hours (UTC)")
        Else
            ' Open across UTC midnight.
            code.Add("    IFIN1 chkMorningHours, BGL_ZULU_HOUR, " & nOpen.ToString & ", 23" & vbCrLf & _
                     "    JUMP insideOperatingHours" & vbCrLf & _
                     "chkMorningHours label BGLCODE" & vbCrLf & _
                     "    IFIN1 lightsOff, BGL_ZULU_HOUR, 0, " & nClose.ToString & vbCrLf & _
                     "insideOperatingHours label BGLCODE")
        End If
        Return code
    End Function

    ''' <summary>
    ''' The drawing code for the model's lights, in model coordinates, one light per light
    ''' position and offset: steady (edge, approach), split front/back, PAPI/VASI rows, flashing
    ''' (strobe, wigwag, obstruction, beacon). Ends with the lightsOff label.
    ''' </summary>
    Friend Sub makeLightASM(ByRef mr As ModelRef, ByRef listASM As List(Of String), ByVal fFSVer As Integer)
        Dim sColorF As String, sColorB As String
        Dim fSlope As Double
        Dim nTicks As Integer
        Dim nMask As Integer

        listASM.Clear()
        sColorF = LightColor(mr, 0)
        sColorB = LightColor(mr, 1)
        If fFSVer = 0 Then nTicks = TICKS_FS9 Else nTicks = TICKS_FSX

        Select Case mr.light.TypeNdx
            Case 2 ' Split: the front color ahead of the light, the back color behind it.
                listASM.Add(SeparationPlane("backLight", 0, 90))
                listASM.AddRange(BGL_Lights(mr, -1, sColorF))
                listASM.Add("    JUMP lightsOff" & vbCrLf & "backLight label BGLCODE")
                listASM.AddRange(BGL_Lights(mr, -1, sColorB))
            Case 5 ' PAPI/VASI: each light white above its plane, red below; PAPI planes 1/3 degree apart.
                fSlope = mr.p.Slope * 180 / Math.PI
                If fSlope <= 0 Then fSlope = 3.0
                If mr.light.Posn.Count > 2 Then fSlope -= 0.5
                For j As Integer = 0 To mr.light.Posn.Count - 1
                    listASM.Add("pv_" & j.ToString & " label BGLCODE" & vbCrLf & SeparationPlane("pvBelow_" & j.ToString, 180, fSlope))
                    listASM.AddRange(BGL_Lights(mr, j, GetColorARGB(ColorIndex("PAPI-White"), 1.0)))
                    listASM.Add("    JUMP pvNext_" & j.ToString & vbCrLf & "pvBelow_" & j.ToString & " label BGLCODE")
                    listASM.AddRange(BGL_Lights(mr, j, GetColorARGB(ColorIndex("PAPI-Red"), 1.0)))
                    listASM.Add("pvNext_" & j.ToString & " label BGLCODE")
                    If mr.light.Posn.Count > 2 Then fSlope += 1.0 / 3.0
                Next
            Case 6, 7, 9, 10 ' Flashing: on while the tick bit chosen from the period is set.
                nMask = FlashMask(mr, nTicks)
                If nMask > 0 Then listASM.Add("    VAR_BASE_32 VAR_BASE_GLOBAL" & vbCrLf & "    IFMSK lightsOff, BGL_TICK18, " & nMask.ToString("x4") & "h")
                listASM.AddRange(BGL_Lights(mr, -1, sColorF))
            Case 8 ' Wigwag: the lights at even positions, then odd, alternating on tick bit 8h.
                listASM.Add("    VAR_BASE_32 VAR_BASE_GLOBAL" & vbCrLf & "    IFMSK wigwagOdd, BGL_TICK18, 0008h")
                For j As Integer = 0 To mr.light.Posn.Count - 1 Step 2
                    listASM.AddRange(BGL_Lights(mr, j, sColorF))
                Next
                listASM.Add("    JUMP lightsOff" & vbCrLf & "wigwagOdd label BGLCODE")
                For j As Integer = 1 To mr.light.Posn.Count - 1 Step 2
                    listASM.AddRange(BGL_Lights(mr, j, sColorF))
                Next
            Case Else ' Edge, approach and others: steady, limited by the light's spread.
                If Not mr.light.Omni Then
                    If mr.light.Spread_H > 0 And mr.light.Spread_H < 180 Then
                        listASM.Add(SeparationPlane("lightsOff", 90 - mr.light.Spread_H / 2, 90))
                        listASM.Add(SeparationPlane("lightsOff", -90 + mr.light.Spread_H / 2, 90))
                    ElseIf mr.light.Spread_H = 180 Then
                        listASM.Add(SeparationPlane("lightsOff", 0, 90))
                    End If
                    If mr.light.Spread_V > 0 And mr.light.Spread_V < 90 Then listASM.Add(SeparationPlane("lightsOff", 0, mr.light.Spread_V))
                End If
                listASM.AddRange(BGL_Lights(mr, -1, sColorF))
        End Select
        listASM.Add("lightsOff label BGLCODE")
    End Sub

    ''' <summary>
    ''' BGL_LIGHT lines for light position j (all positions for -1) at each offset of the model,
    ''' repeated once per intensity step (Lo 1, Med 2, Hi 3). Coordinates are x, height, y.
    ''' </summary>
    Private Function BGL_Lights(ByRef mr As ModelRef, ByVal j As Integer, ByVal sColor As String) As List(Of String)
        Dim code As New List(Of String)
        Dim iFrom As Integer = Math.Max(j, 0)
        Dim iTo As Integer = mr.light.Posn.Count - 1
        Dim sLine As String
        Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        If j >= 0 Then iTo = j
        For i As Integer = iFrom To iTo
            For Each ofs As OffsetXYZ In mr.listOffsets
                sLine = "    BGL_LIGHT BGL_LIGHT_TYPE_SMALL_HALO, " & (ofs.x + mr.light.Posn(i).x).ToString("0.0##", ci) & ", " & _
                        (ofs.z + mr.light.Posn(i).z).ToString("0.0##", ci) & ", " & (ofs.y + mr.light.Posn(i).y).ToString("0.0##", ci) & _
                        ", 0, 0.0, 0.0, " & sColor & ", 0.0, 0.0, 0.0"
                For n As Integer = 1 To Math.Max(1, mr.p.Flags And 3)
                    code.Add(sLine)
                Next
            Next
        Next
        Return code
    End Function

    ''' <summary>
    ''' Color n of the placement (front 0, back 1) as 0ffRRGGBBh; white when the placement has
    ''' none, and the back color falls back to the front one.
    ''' </summary>
    Private Function LightColor(ByRef mr As ModelRef, ByVal n As Integer) As String
        Dim ndx As Integer
        If mr.p.ColorIndex.Count > n Then
            ndx = mr.p.ColorIndex(n)
        ElseIf mr.p.ColorIndex.Count > 0 Then
            ndx = mr.p.ColorIndex(0)
        Else
            ndx = ColorIndex("White")
        End If
        If ndx <= 0 Then ndx = ColorIndex("White")
        Return GetColorARGB(ndx, 1.0)
    End Function

    ''' <summary>
    ''' A plane through the light with its normal at heading nHdg (model degrees, 0 ahead) tilted
    ''' nSlope degrees from vertical; points behind it jump to sLabel_Fail. The normal is scaled to
    ''' 32768, e.g. heading 0, slope 90 gives 0, 0, 32768.
    ''' </summary>
    Private Function SeparationPlane(ByVal sLabel_Fail As String, ByVal nHdg As Double, ByVal nSlope As Double) As String
        nHdg = nHdg * Math.PI / 180
        nSlope = nSlope * Math.PI / 180
        Return "    SEPARATION_PLANE " & sLabel_Fail & ", " & _
               CInt(Math.Sin(nHdg) * Math.Sin(nSlope) * 32767.0).ToString & ", " & _
               CInt(Math.Cos(nSlope) * 32767.0).ToString & ", " & _
               CInt(Math.Cos(nHdg) * Math.Sin(nSlope) * 32767.0).ToString & ", 32767"
    End Function

    ''' <summary>
    ''' The BGL_TICK18 bit whose half period comes closest to the light's on time: strobes flash
    ''' twice a second, obstruction lights and beacons use the strip's OnFor seconds (Period, when
    ''' OnFor is not given). Returns 0 (steady) when no time is set.
    ''' </summary>
    Private Function FlashMask(ByRef mr As ModelRef, ByVal nTicks As Integer) As Integer
        Dim fSec As Single = 0
        Dim nMask As Integer = 1

        If mr.light.TypeNdx = 6 Or mr.light.TypeNdx = 7 Then
            fSec = 0.25
        ElseIf Not Single.TryParse(mr.strip.OnFor, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fSec) OrElse fSec <= 0 Then
            Single.TryParse(mr.strip.Period, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fSec)
            fSec /= 2
        End If
        If fSec <= 0 Then Return 0
        Do While nMask < &H4000 And nMask * 2 <= fSec * nTicks
            nMask *= 2
        Loop
        Return nMask
    End Function

End Module
End Namespace
