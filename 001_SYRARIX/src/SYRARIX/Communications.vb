' Keeps a link to a running flight simulator, trying FSUIPC first and falling back to SimConnect
' when FSUIPC throws and a simulator window is found. A single timer drives the link: every 100 ms
' while connected it polls the aircraft position, and every 1 s while disconnected it retries
' OpenConnectionToSim. Positions from either link go through SimPositionUpdate. After
' SetUserACPosn moves the aircraft, that method holds back reports until the aircraft settles,
' re-sends the move when it drifts away, and can pause before passing the position to MainPanel.
' The bConnected and bSimConnect flags, shared with Communications_SimConnect, choose which link
' each call uses.
Option Strict Off
Option Explicit On

Imports LockheedMartin.Prepar3D.SimConnect
Imports System.Runtime.InteropServices

Namespace SYRARIX
Module Communications

    Friend sTitle_Communications As String
    Private sVersion As String

#Region "Communications to FSX and other sim"

    ''' <summary>
    ''' Target of the current move while bWaitingForStable is set; otherwise the last reported
    ''' position, which SimPositionUpdate forwards.
    ''' </summary>
    Private nPosn_Lat As Double
    Private nPosn_Lon As Double
    Private nLat_Prev As Double
    Private nLon_Prev As Double

    ''' <summary>
    ''' Distance and elevation from the previous report, compared with the new one to tell whether
    ''' the aircraft is still closing in or drifting away. SetUserACPosn seeds them with MaxValue
    ''' and MinValue so the first report can't count as drifting and, when elevation is measured,
    ''' can't count as steady.
    ''' </summary>
    Private nDist_Prev As Double
    Private nElev_Prev As Double
    Private nHdg_Prev As Double
    Private nAlt_Prev As Double

    Private Const WM_KEYDOWN As Integer = 256

    Private tmrComms As Timer = Nothing
    Friend bConnected As Boolean = False
    Friend bSimConnect As Boolean = False
    ''' <summary>
    ''' Set by SetUserACPosn when the caller wants elevation measured or a pause after the move;
    ''' while set, SimPositionUpdate withholds positions from MainPanel.
    ''' </summary>
    Private bWaitingForStable As Boolean = False
    Private bMeasureElev As Boolean = False
    Private bPauseAfterMove As Boolean = False
    Friend bPauseAfterSlew As Boolean = False
    ''' <summary>
    ''' Counts moves re-sent because the aircraft got further from its target; once it reaches 10,
    ''' the next drift is accepted as the end of the wait.
    ''' </summary>
    Private nRetries As Integer = 0

#Region "Communications to FSX through FSUIPC"
    ' Latitude is 90/(10001750*65536*65536) to degrees
    Private Const K_FSUIPC_LAT2DEG As Double = 90.0 / (10001750.0 * 65536.0 * 65536.0)
    ''' <summary>
    ''' A full 64-bit raw value spans 360 degrees, so a raw 2^62 converts to 90 degrees.
    ''' </summary>
    Private Const K_FSUIPC_LON2DEG As Double = 360.0 / (65536.0 * 65536.0 * 65536.0 * 65536.0)
    ' Metres x 256
    Private Const K_FSUIPC_ELEV2M As Double = 1.0 / 256.0
    ' Heading is /(65536*65536)*360 to degrees
    Private Const K_FSUIPC_HDG2DEG As Double = (360.0 / (65536.0 * 65536.0))
    ' Altitude is 65536*65536 to the metre
    Private Const K_FSUIPC_ALT2M As Double = 1.0 / (65536.0 * 65536.0)

    ''' <summary>
    ''' Values written to these offsets reach the simulator on the next FSUIPCConnection.Process
    ''' call, which also refreshes the values read from them.
    ''' </summary>
    Private fsuipcPause As New FSUIPC.Offset(Of Short)(610)
    Private fsuipcIsPaused As New FSUIPC.Offset(Of Short)(612)

    Private fsuipcLatitude As New FSUIPC.Offset(Of Long)(1376)
    Private fsuipcLongitude As New FSUIPC.Offset(Of Long)(1384)
    Private fsuipcElevation As New FSUIPC.Offset(Of Integer)(32)
    Private fsuipcHeading As New FSUIPC.Offset(Of Integer)(1408)
    Private fsuipcAltitude As New FSUIPC.Offset(Of Long)(1392)
    Private fsuipcNoSlew As New FSUIPC.Offset(Of Byte)(12555)
  
    ''' <summary>
    ''' Read once on connect to tell which simulator FSUIPC is attached to.
    ''' </summary>
    Private fsuipcFSVersion As New FSUIPC.Offset(Of Short)(13064)
    Private fsuipcFSControl As New FSUIPC.Offset(Of Integer)(12560)

#End Region

    ''' <summary>
    ''' Connects by FSUIPC first; a thrown FSUIPCException falls through to a window-title search
    ''' that decides whether SimConnect is worth trying. Every path except the FS9 message box ends
    ''' in SetUpTimer, so a failed attempt is retried on a later tick.
    ''' </summary>
    Friend Sub OpenConnectionToSim()
        Dim hDLL As IntPtr
        Dim pDllHandle As IntPtr = 0
        Dim sSim As String

        bMeasureElev = False

        sTitle_Communications = "FlightSim not running"

        Try
            ' Open is skipped when already connected, so a repeated call only re-reads the version
            ' offset.
            If Not bConnected Then FSUIPC.FSUIPCConnection.Open()
            bConnected = True
            FSUIPC.FSUIPCConnection.Process()

            ' 7 maps to FS9, 8 to FSX, and any other value to P3D.
            If fsuipcFSVersion.Value = 7 Then
                sSim = "FS9"
            ElseIf fsuipcFSVersion.Value = 8 Then
                sSim = "FSX"
            Else
                sSim = "P3D"
            End If
            sTitle_Communications = "Connected to " & sSim & " via FSUIPC."
        Catch ex As FSUIPC.FSUIPCException
            ' Cleared so the enumeration below starts with no simulator found; EnumWindowsProc_FS
            ' fills it from the first matching window title.
            sVersion = ""

            ' FSX?
            Dim ewp As New NativeMethods.EnumWindowsProc(AddressOf EnumWindowsProc_FS)
            NativeMethods.EnumWindows(ewp, 0)

            If sVersion.Equals("FS9") Then
                ' FS9 has no SimConnect path here, so it needs FSUIPC. The message appears only
                ' when the main panel has focus and the error isn't the no-simulator one, and
                ' returning here skips SetUpTimer.
                If MainPanel.Focused And ex.FSUIPCErrorCode <> FSUIPC.FSUIPCError.FSUIPC_ERR_NOFS Then MsgBox("FSUIPC is required to work with FS9.  It is either not available or unable to communicate with FS9") : Exit Sub
            ElseIf sVersion <> "" Then
                ' Loading and freeing the SimConnect DLL only checks that it can be found; a zero
                ' handle means it couldn't, and SimConnect isn't tried.
                hDLL = NativeMethods.LoadLibrary("Microsoft.FlightSimulator.Simconnect.dll")
                NativeMethods.FreeLibrary(hDLL)
                ' Cleared so OpenConnection builds a new SimConnect object instead of returning
                ' the existing one.
                fsx_simconnect = Nothing

                If hDLL <> pDllHandle Then
                    If OpenConnection() Then
                        bConnected = True
                        sTitle_Communications = "Connected to " & sVersion & " via SimConnect."
                    End If
                End If
            End If
        End Try

        SetUpTimer()

    End Sub

    ''' <summary>
    ''' Callback for EnumWindows. It returns True to keep enumerating and False once a window title
    ''' starting with one of the three known simulator titles has set sVersion.
    ''' </summary>
    Private Function EnumWindowsProc_FS(ByVal hWnd As IntPtr, ByVal lParam As Int32) As Boolean
        Dim sName As String = ""
        Dim ptrName As IntPtr

        ptrName = Marshal.AllocHGlobal(256)

        ' Padded one past the title length to leave room for the terminating null the API writes.
        sName = sName.PadRight(NativeMethods.GetWindowTextLength(hWnd) + 1)
        ' Windows with no title are skipped and enumeration continues.
        If NativeMethods.GetWindowText(hWnd, sName, sName.Length) = 0 Then Marshal.FreeHGlobal(ptrName) : Return True

        NativeMethods.GetWindowText(hWnd, sName, 254)

        If sName.StartsWith("Microsoft Flight Simulator 2004", StringComparison.OrdinalIgnoreCase) Then                            ' FS9
            sVersion = "FS9"
        ElseIf sName.StartsWith("Microsoft Flight Simulator X", StringComparison.OrdinalIgnoreCase) Then                            ' FSX
            sVersion = "FSX"
        ElseIf sName.StartsWith("Lockheed Martin" & Chr(174).ToString & " Prepar3D", StringComparison.OrdinalIgnoreCase) Then       ' P3D
            sVersion = "P3D"
        End If

        Marshal.FreeHGlobal(ptrName)
        Return (sVersion = "")

    End Function

    ''' <summary>
    ''' Creates the timer and wires its handler only on first use, so repeated calls just retune it:
    ''' 100 ms polling when connected, 1 s reconnect attempts when not. It also tells MainPanel to
    ''' update its simulator controls.
    ''' </summary>
    Friend Sub SetUpTimer()

        If tmrComms Is Nothing Then
            tmrComms = New Timer()
            AddHandler tmrComms.Tick, AddressOf tmrComms_Tick
        End If

        If bConnected Then
            tmrComms.Interval = 100
        Else
            tmrComms.Interval = 1000
        End If

        tmrComms.Enabled = True
        tmrComms.Start()

        MainPanel.EnableControls_Sim()

    End Sub

    ''' <summary>
    ''' Stops the link's timer when the main window closes: a tick after that would make the window
    ''' anew through its default instance.
    ''' </summary>
    Friend Sub StopTimer()
        Utilities.ClearTimer(tmrComms)
    End Sub

    ''' <summary>
    ''' Starts a move of the user aircraft; bElev or bPause make SimPositionUpdate wait for the
    ''' aircraft to settle before reporting. Does nothing when not connected.
    ''' </summary>
    Friend Sub SetUserACPosn(nLat As Double, nLon As Double, nHdg As Double, nAlt As Double, bElev As Boolean, bPause As Boolean)

        If bConnected Then


            bMeasureElev = bElev
            bPauseAfterMove = bPause

            bWaitingForStable = (bElev Or bPause)
            nRetries = 0
            nDist_Prev = Double.MaxValue
            nElev_Prev = Double.MinValue

            nPosn_Lat = nLat
            nPosn_Lon = nLon

            If bSimConnect Then
                MoveUserAC_SimConnect(nLat, nLon, nHdg, nAlt)
            Else
                MoveUserAC_FSUIPC(nLat, nLon, nHdg, nAlt)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles every position report from either link. While waiting after a move, the wait ends
    ''' once the aircraft is within 0.01 of the target (and, if elevation is measured, the elevation
    ''' changed by under 0.01 since the last report), or when the distance grew and 10 retries are
    ''' used up. For example, reports at distance 0.5, then 0.2, then 0.005 with steady elevation
    ''' finish on the third.
    ''' </summary>
    Friend Sub SimPositionUpdate(nLat As Double, nLon As Double, nElev As Double, nHdg As Double, nAlt As Double)
        Dim nDistance As Double
        Dim nDist_Headg As Double
        Dim bDone As Boolean


        If (bWaitingForStable) Then
            CalcDistAndHeading(nLat, nLon, nPosn_Lat, nPosn_Lon, nDistance, nDist_Headg, True)

            bDone = (nDistance < 0.01 And (Not bMeasureElev Or Math.Abs(nElev - nElev_Prev) < 0.01)) Or (nDistance > nDist_Prev And nRetries >= 10)

            If Not bDone Then
                ' A growing distance means the aircraft drifted off target, so the move is re-sent
                ' with the reported heading and altitude.
                If nDistance > nDist_Prev Then
                    nRetries += 1
                    If bSimConnect Then
                        MoveUserAC_SimConnect(nPosn_Lat, nPosn_Lon, nHdg, nAlt)
                    Else
                        MoveUserAC_FSUIPC(nPosn_Lat, nPosn_Lon, nHdg, nAlt)
                    End If
                End If

                ' Saved only while still waiting, so the next report compares against this one.
                nDist_Prev = nDistance
                nElev_Prev = nElev
            End If
        Else
            bDone = True
            ' Not waiting, so the reported position becomes current.
            nPosn_Lat = nLat
            nPosn_Lon = nLon
        End If

        If bDone Then
            bWaitingForStable = False
            If bPauseAfterMove Then
                If bSimConnect Then
                    ' -1 pauses only when bPauseAfterSlew is set; see PauseUserAC_FSUIPC.
                    PauseUserAC_SimConnect(-1)
                Else
                    PauseUserAC_FSUIPC(-1)
                End If
                bPauseAfterMove = False
            End If
            ' After a move, nPosn_Lat and nPosn_Lon still hold the target, so MainPanel receives
            ' the requested coordinates together with the measured elevation.
            MainPanel.SimPositionUpdate(nPosn_Lat, nPosn_Lon, nElev, nHdg, nAlt)
        ElseIf (nRetries > 10) Then
            MsgBox("Terrain Sculptor is unable to complete this profile.  Please try again")
        End If

    End Sub

    ''' <summary>
    ''' Polls position when connected and retries the connection otherwise, then refreshes the
    ''' window title either way.
    ''' </summary>
    Private Sub tmrComms_Tick(sender As Object, e As EventArgs)

        If bConnected Then
            If bSimConnect Then
                tmrComms_Tick_SimConnect()
            ElseIf bConnected Then
                tmrComms_Tick_FSUIPC()
            End If
        Else
            OpenConnectionToSim()
        End If

        MainPanel.MakeTitle_Sim()

    End Sub

    ''' <summary>
    ''' fFlag 0 unpauses, a positive value pauses, and a negative value pauses only when
    ''' bPauseAfterSlew is set. DoEvents lets pending window messages run straight after the
    ''' request.
    ''' </summary>
    Friend Sub PauseUserAC(fFlag As Integer)
        If bSimConnect Then
            PauseUserAC_SimConnect(fFlag)
        Else
            PauseUserAC_FSUIPC(fFlag)
        End If
        Application.DoEvents()
    End Sub

    Friend Sub RefreshScenery()

        If bConnected Then
            If bSimConnect Then
                Communications_SimConnect.RefreshScenery()
            Else
                ' Reaches the simulator on the next Process call, which the next timer tick makes.
                fsuipcFSControl.Value = &H1041A
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closes whichever link is active, resets both flags, tells MainPanel, and retunes the timer
    ''' to 1 s so OpenConnectionToSim is retried on each tick.
    ''' </summary>
    Friend Sub CloseConnection(sMsg As String)

        bConnected = False

        If bSimConnect Then
            CloseConnection_SimConnect()
        Else
            CloseConnection_FSUIPC()
        End If
        bSimConnect = False

        MainPanel.LostConnection()

        SetUpTimer()

    End Sub

#Region "Timer event and Comms with FSUIPC"

    ''' <summary>
    ''' One Process call refreshes all the read offsets; each raw value is scaled to degrees or
    ''' metres and handed to SimPositionUpdate. A send-message failure closes the link without text,
    ''' and other failures pass the error text.
    ''' </summary>
    Private Sub tmrComms_Tick_FSUIPC()
        Try
            FSUIPC.FSUIPCConnection.Process()

            Dim nLat As Double = fsuipcLatitude.Value * K_FSUIPC_LAT2DEG
            Dim nLon As Double = fsuipcLongitude.Value * K_FSUIPC_LON2DEG
            Dim nElev As Double = fsuipcElevation.Value * K_FSUIPC_ELEV2M
            Dim nHdg As Double = fsuipcHeading.Value * K_FSUIPC_HDG2DEG
            Dim nAlt As Double = fsuipcAltitude.Value * K_FSUIPC_ALT2M

            SimPositionUpdate(nLat, nLon, nElev, nHdg, nAlt)

        Catch ex As FSUIPC.FSUIPCException
            If ex.FSUIPCErrorCode = FSUIPC.FSUIPCError.FSUIPC_ERR_SENDMSG Then
                CloseConnection("")
            Else
                CloseConnection("FSUIPC processing problem.  Connection to FlightSim closed" & vbNewLine & ex.Message)
            End If
        Catch ex As Exception
            CloseConnection("FSUIPC processing problem." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the pause in its own Process call before writing the position, so the simulator is
    ''' running when the new position arrives.
    ''' </summary>
    Private Sub MoveUserAC_FSUIPC(nLat As Double, nLon As Double, nHdg As Double, nAlt As Double)

        If bConnected Then
            fsuipcPause.Value = CShort(0)

            FSUIPC.FSUIPCConnection.Process()

            fsuipcLatitude.Value = CLng(nLat / K_FSUIPC_LAT2DEG)
            fsuipcLongitude.Value = CLng(nLon / K_FSUIPC_LON2DEG)
            ' Exactly 180 degrees gives a raw value of 2^31, one past the Int32 range, so the
            ' largest Int32 is written instead.
            If nHdg <> 180.0 Then
                fsuipcHeading.Value = CInt(nHdg / K_FSUIPC_HDG2DEG)
            Else
                fsuipcHeading.Value = CInt(2.0 ^ 31 - 1)
            End If
            ' An altitude of 100 m becomes the raw value 100 × 2^32.
            fsuipcAltitude.Value = CLng(nAlt / K_FSUIPC_ALT2M)

            FSUIPC.FSUIPCConnection.Process()

        End If

    End Sub

    ''' <summary>
    ''' 0 writes 0 to the pause offset and a positive value writes 1. A negative value writes 1 only
    ''' when bPauseAfterSlew is set; otherwise nothing is sent.
    ''' </summary>
    Friend Sub PauseUserAC_FSUIPC(nPause As Integer)
        If bConnected Then
            If nPause = 0 Then
                fsuipcPause.Value = 0
            ElseIf nPause > 0 Or bPauseAfterSlew Then
                fsuipcPause.Value = 1
            Else
                Exit Sub
            End If
            FSUIPC.FSUIPCConnection.Process()
        End If

    End Sub


    Friend Sub CloseConnection_FSUIPC()
        FSUIPC.FSUIPCConnection.Close()
    End Sub

#End Region

#End Region

#Region "User32 functions to allow us to find and list apps providing COM services"

    ''' <summary>
    ''' P/Invoke declarations for window enumeration and DLL probing; the private constructor keeps
    ''' the class from being instantiated.
    ''' </summary>
    Friend NotInheritable Class NativeMethods
        <DllImport("user32.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Friend Shared Function EnumWindows(ByVal lpEnumFunction As EnumWindowsProc, ByRef lParam As Int32) As Boolean
        End Function

        ''' <summary>
        ''' The ANSI entry point with VBByRefStr fills the pre-padded string passed by reference.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetWindowTextA", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Friend Shared Function GetWindowText(ByVal hWnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, ByVal nMaxChars As Int32) As Int32
        End Function

        <DllImport("user32.dll", EntryPoint:="GetWindowTextLengthA", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Friend Shared Function GetWindowTextLength(ByVal hWnd As IntPtr) As Int32
        End Function

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)> _
        Friend Shared Function LoadLibrary(ByVal lpFileName As String) As IntPtr
        End Function

        <DllImport("kernel32.dll", SetLastError:=True)> _
        Friend Shared Function FreeLibrary(ByVal hModule As IntPtr) As Integer
        End Function

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Signature EnumWindows calls back for each top-level window.
        ''' </summary>
        Friend Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As Int32) As Boolean
    End Class


#End Region

End Module
End Namespace
