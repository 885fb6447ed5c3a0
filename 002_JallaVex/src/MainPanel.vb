Imports LockheedMartin.Prepar3D.SimConnect

Partial Public Class MainPanel

    Friend APP_NAME As String = "EVMEREX (SimObjects)"
    Friend APP_ABRV As String = "EVMEREX"
    Friend APP_VERSION As String = "1.0.01"
    Friend Const WM_USER_SIMCONNECT As Integer = &H402
    Friend Shared bSimRunning As Boolean

    Private tmr20ms As Timers.Timer = Nothing
    Private nTmr_AddDelete As Integer = 0

    Private hWnd As IntPtr = New IntPtr()
    Private stOtherData As OtherData

    Private Shared listLaunched As New List(Of Integer)
    Private Shared iSimObjects_Last As Integer = 0
    Private Shared listMissing As New List(Of String)

    Public Sub New()
        InitializeComponent()
        sc = Nothing
    End Sub

    Private Sub EVMEREX_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = APP_NAME & " - Version " & APP_VERSION

        'Collapse the window - the user has no need to click within the window. It just needs to be there to receive the Simconnect messages 
        WindowState = FormWindowState.Minimized

        bStarted = False

        GetSimObjects()
        GetLightChanges()
        OpenConnection()

    End Sub

    Private Sub SetButtons(bConnect As Boolean, bDisconnect As Boolean)
        btnConnect.Enabled = bConnect
        btnDisconnect.Enabled = bDisconnect
    End Sub

    Private Sub ButtonConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        ' I only connect here once
        If (sc Is Nothing) Then
            Try
                OpenConnection()
            Catch ex As Exception
                MsgBox("Failed to connect" & vbCrLf & vbCrLf & ex.Message)
            End Try
        Else
            closeConnection("Error - try again")
        End If
    End Sub

    Private Sub OpenConnection()

        Try
            ' the constructor of the SimConnect object will establish communication with the Simulator.
            ' If successful, a simconnect message will be sent as a windows message to a message queue
            ' associated with the supplied hWnd.
            sc = New SimConnect(" VB Managed Data Request", Me.Handle, WM_USER_SIMCONNECT, Nothing, 0)

            initDataRequest()

            SetButtons(False, True)

        Catch ex As Exception
            MsgBox("Unable to establish a connection to Prepar 3D via SimConnect")
        End Try

    End Sub

    Private Sub ButtonDisconnect_Click(sender As Object, e As EventArgs) Handles btnDisconnect.Click
        ' Objects are removed while sc still exists; closeConnection sets it to Nothing.
        ClearSimObjects()

        closeConnection("")

        'Enable the appropriate buttons
        SetButtons(True, False)
    End Sub

    'This method defines each NET struct to be populated from Simconnect
    'and registers it using sc.RegisterDataDefineStruct(Of StructName)(Struct_ID.StructName).
    Private Sub initDataRequest()
        AddHandler sc.OnRecvOpen, New SimConnect.RecvOpenEventHandler(AddressOf sc_OnRecvOpen)
        AddHandler sc.OnRecvQuit, New SimConnect.RecvQuitEventHandler(AddressOf sc_OnRecvQuit)
        AddHandler sc.OnRecvException, New SimConnect.RecvExceptionEventHandler(AddressOf sc_OnRecvException)

        ' Note that if the data is not present it will not be
        ' overwritten in the structure 

        'Request user aircraft data.
        sc.AddToDataDefinition(Struct_ID.UserAC, "Active Eyepoint LLA", "", SIMCONNECT_DATATYPE.LATLONALT, 0.0F, 0)
        sc.AddToDataDefinition(Struct_ID.UserAC, "COM Transmit:1", "Bool", SIMCONNECT_DATATYPE.INT32, 0.0F, 1)
        sc.AddToDataDefinition(Struct_ID.UserAC, "COM Transmit:2", "Bool", SIMCONNECT_DATATYPE.INT32, 0.0F, 2)
        sc.RegisterDataDefineStruct(Of UserAC)(Struct_ID.UserAC)

        'Other data values: visibility, time of day, radio frequencies and transponder code.
        sc.AddToDataDefinition(Struct_ID.Other, "Ambient Visibility", "meters", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 0)
        sc.AddToDataDefinition(Struct_ID.Other, "Time of Day", "enum", SIMCONNECT_DATATYPE.INT32, 0.0F, 1)
        sc.AddToDataDefinition(Struct_ID.Other, "COM Active Frequency:1", "Frequency BCD16", SIMCONNECT_DATATYPE.INT32, 0.0F, 2)
        sc.AddToDataDefinition(Struct_ID.Other, "COM Active Frequency:2", "Frequency BCD16", SIMCONNECT_DATATYPE.INT32, 0.0F, 3)
        sc.AddToDataDefinition(Struct_ID.Other, "NAV Active Frequency:1", "Mhz", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 4)
        sc.AddToDataDefinition(Struct_ID.Other, "NAV Active Frequency:2", "Mhz", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 5)
        sc.AddToDataDefinition(Struct_ID.Other, "ADF Active Frequency:1", "Frequency ADF BCD32", SIMCONNECT_DATATYPE.INT64, 0.0F, 6)
        sc.AddToDataDefinition(Struct_ID.Other, "ADF Active Frequency:2", "Frequency ADF BCD32", SIMCONNECT_DATATYPE.INT64, 0.0F, 7)
        sc.AddToDataDefinition(Struct_ID.Other, "Transponder Code:1", "BCO16", SIMCONNECT_DATATYPE.INT32, 0.0F, 8)
        sc.RegisterDataDefineStruct(Of OtherData)(Struct_ID.Other)

        sc.AddToDataDefinition(Struct_ID.LocalTime, "Local Time", "seconds", SIMCONNECT_DATATYPE.INT32, 0.0F, 0)
        sc.RegisterDataDefineStruct(Of LocalTime)(Struct_ID.LocalTime)

        sc.AddToDataDefinition(Struct_ID.Flags, "Velocity Body Z", "number", SIMCONNECT_DATATYPE.INT64, 0.0F, 0)
        sc.RegisterDataDefineStruct(Of Flags)(Struct_ID.Flags)

        sc.SubscribeToSystemEvent(Event_ID.Pause, "Pause")
        sc.SubscribeToSystemEvent(Event_ID.Sim, "Sim")
        sc.SubscribeToSystemEvent(Event_ID.SimStart, "SimStart")
        sc.SubscribeToSystemEvent(Event_ID.PositionChanged, "PositionChanged")

        ' Catch a response for information sent to Prepar3D.
        AddHandler sc.OnRecvSimobjectData, New SimConnect.RecvSimobjectDataEventHandler(AddressOf sc_OnRecvSimobjectData)
        AddHandler sc.OnRecvAssignedObjectId, New SimConnect.RecvAssignedObjectIdEventHandler(AddressOf sc_OnRecvAssignedObjectId)
        AddHandler sc.OnRecvEvent, New SimConnect.RecvEventEventHandler(AddressOf sc_OnRecvEvent)
        AddHandler sc.OnRecvGroundInfo, New SimConnect.RecvGroundInfoEventHandler(AddressOf sc_OnRecvGroundInfo)

        'Local events for this module
        sc.MapClientEventToSimEvent(Event_ID.Freeze_LatLon, "FREEZE_LATITUDE_LONGITUDE_SET")
        sc.MapClientEventToSimEvent(Event_ID.Freeze_Alt, "FREEZE_ALTITUDE_SET")
        sc.MapClientEventToSimEvent(Event_ID.Refresh_Scenery, "REFRESH_SCENERY")
        sc.MapClientEventToSimEvent(Event_ID.Reset, "SITUATION_RESET")

    End Sub

    ' Occurs when the connection to the simulator is opened. Starts the timer and
    ' requests the user aircraft, other and local time data.
    Private Sub sc_OnRecvOpen(sender As SimConnect, data As SIMCONNECT_RECV_OPEN)
        ' The timer is created once and kept across reconnects. Timers.Timer raises Elapsed on a
        ' thread-pool thread, not the UI thread.
        If tmr20ms Is Nothing Then
            tmr20ms = New Timers.Timer
            AddHandler tmr20ms.Elapsed, AddressOf tmr20ms_Tick
            tmr20ms.Interval = 20.0
            tmr20ms.AutoReset = True
            tmr20ms.Enabled = True
        End If
        nTmr_AddDelete = 900

        ' With CHANGED, data is sent only when a value differs. LocalTime uses DEFAULT, so it
        ' arrives every second.
        sc.RequestDataOnSimObject(Request_ID.UserAC, Struct_ID.UserAC, SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_PERIOD.VISUAL_FRAME, SIMCONNECT_DATA_REQUEST_FLAG.CHANGED, 0, 0, 0)
        sc.RequestDataOnSimObject(Request_ID.Other, Struct_ID.Other, SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_PERIOD.SECOND, SIMCONNECT_DATA_REQUEST_FLAG.CHANGED, 0, 0, 0)

        sc.RequestDataOnSimObject(Request_ID.LocalTime, Struct_ID.LocalTime, SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_PERIOD.SECOND, SIMCONNECT_DATA_REQUEST_FLAG.DEFAULT, 0, 0, 0)

        ' Note that at this point the simulation, for example, may not be active.
        '
        ' If the simulation is active then we can create the simobjects. Note that if there are a number of these or the scenery 
        ' is complicated, then the program may start to run slow
        If bSimRunning Then
            SpawnSimObjects(True)
            SetButtons(False, True)
        End If

    End Sub

    ' Sim reports 1 while the simulation runs and 0 when it stops. Once it runs, the objects of
    ' airports near the eyepoint are spawned; a position change rescans and removes those left
    ' out of range.
    Private Sub sc_OnRecvEvent(sender As SimConnect, data As SIMCONNECT_RECV_EVENT)
        Select Case data.uEventID
            Case Event_ID.Sim
                bSimRunning = (data.dwData = 1)
                If bSimRunning Then SpawnSimObjects(True)
            Case Event_ID.PositionChanged
                If bSimRunning Then SpawnSimObjects(False)
        End Select
    End Sub

    Private Sub sc_OnRecvException(sender As SimConnect, data As SIMCONNECT_RECV_EXCEPTION)
        Dim sEx As String = ""
        ' Exception code 22 is ignored without a message. The index is added only when it is above
        ' 0.
        If data.dwException <> 22 Then
            sEx = "SimConnect exception """ & data.dwException.ToString & """ received"
            If data.dwIndex > 0 Then
                sEx &= " (Index: " & data.dwIndex.ToString & ") "
            End If
        End If

        If sEx <> "" Then
            MsgBox(sEx)
        End If

    End Sub

    Private Sub sc_OnRecvQuit(sender As SimConnect, data As SIMCONNECT_RECV)
        ' The connection is disposed before the form closes.
        closeConnection("")
        Me.Close()
    End Sub

    Private Sub closeConnection(sMsg As String)
        If Not sc Is Nothing Then
            If sMsg <> "" Then MsgBox(sMsg)
            If Not sc Is Nothing Then
                sc.Dispose()
                sc = Nothing
            End If
        End If
    End Sub

    Private Sub ClearSimObjects()
        For i As Integer = 0 To listSimObjects.Count - 1
            ' ID is reset to 0 and Active to False so that the next spawn creates the object
            ' again.
            If listSimObjects(i).Active And listSimObjects(i).ID > 0 Then
                sc.AIRemoveObject(listSimObjects(i).ID, Request_ID.Release)
                listSimObjects(i).Active = False
                listSimObjects(i).ID = 0
                listSimObjects(i).LastValue = 0
            End If
        Next

        For i As Integer = 0 To listAirports.Count - 1
            ' Airports go inactive until the next distance scan.
            listAirports(i).Active = False
            listAirports(i).PosnKnown = False
        Next
    End Sub

    ' This event handler is called when the simulator returns data that was requested.

    Private Sub sc_OnRecvSimobjectData(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA)

        Try

            Select Case data.dwRequestID

                Case Request_ID.UserAC
                    Dim st As UserAC = (CType(data.dwData(0), UserAC))
                    ' Positions are kept in radians, and CreateSimulatedObject converts back to
                    ' degrees.
                    nEyepoint_Lat = st.EyePoint.Latitude * DEG2RAD
                    nEyepoint_Lon = st.EyePoint.Longitude * DEG2RAD
                    ' A 0,0 eyepoint is treated as no position, and the previous values are kept.
                    If nEyepoint_Lat <> 0 OrElse nEyepoint_Lon <> 0 Then
                        nCos_Eyepoint_Lat = Math.Cos(nEyepoint_Lat)
                        nEyepoint_Alt_F = st.EyePoint.Altitude

                        ' A change of transmit state re-checks triggers at once. Frequency changes
                        ' arrive only with the once-a-second Other data.
                        If st.Xmit_COM1 <> bXmit_COM1 OrElse st.Xmit_COM2 <> bXmit_COM2 Then
                            bXmit_COM1 = st.Xmit_COM1
                            bXmit_COM2 = st.Xmit_COM2
                            Trigger_PCL()
                        End If
                    End If

                Case Request_ID.LocalTime
                    Dim st As LocalTime = (CType(data.dwData(0), LocalTime))
                    ' Seconds become whole minutes, for example 45030 becomes 750. Processing runs
                    ' only when the minute changes.
                    Dim d As Integer = st.d \ 60
                    If d <> nLocalTime Then Process_LocalTime(d)
                    nLocalTime = d

                Case Request_ID.Other
                    Dim st As OtherData = (CType(data.dwData(0), OtherData))
                    Process_Visibility(st.Visibility_M)
                    Process_TOD(st.ToD)
                    Process_Freq(st)
                    stOtherData = st

                Case Else
                    ' The Flags reply is read but not otherwise used here.
                    If (data.dwRequestID - 100000UI) <= listSimObjects.Count Then
                        Dim st As Flags = (CType(data.dwData(0), Flags))
                    Else
                        MsgBox("Unknown request ID: " & data.dwRequestID.ToString)
                    End If

            End Select

        Catch ex As Exception
            MsgBox("Exception processing request ID: " & data.dwRequestID.ToString)
        End Try

    End Sub

    Private Sub tmr20ms_Tick(sender As Object, e As EventArgs)

        ' The counter wraps to 0 instead of overflowing Integer.
        If nTicks_20ms = Integer.MaxValue Then
            nTicks_20ms = 0
        Else
            nTicks_20ms += 1
        End If

        Control.Control()

    End Sub

    Friend Sub Process_TOD(tod As Integer)

        'ToD
        '0: Night
        '1: Civil_twilight, or can be treated as twilight in general. For some aircraft, it is dedicated to dawn before sunrise.
        '2: Sunrise,
        '3: Day
        '4: Sunset, or usually same as dusk
        '5: Civil_twilight, or can be treated as dusk or twilight in general. For some aircraft, it is dedicated to dusk after sunset.

        fTOD = tod

    End Sub

    Friend Sub Process_Visibility(vis As Double)
        ' Visibility is capped at 10000 m, and CInt rounds to the nearest meter.
        nVisibility_M = CInt(Math.Min(vis, 10000))
    End Sub

    Friend Sub Process_LocalTime(time As Integer)
        nTimeNow = time

        'Set whether any airports are open
        'Start any countdowns
        For Each Apt As Airport In listAirports
            ' Opens and Closes are minutes since midnight, both inclusive. With Opens greater than
            ' Closes no minute qualifies.
            Apt.Open = (Apt.Opens <= time And Apt.Closes >= time)
            ' PCL_On is minutes remaining when positive and -1 when off. It falls once per
            ' simulated minute and goes straight to -1 on reaching 0.
            If Apt.PCL_On > 0 Then
                Apt.PCL_On -= 1
                If Apt.PCL_On = 0 Then Apt.PCL_On = -1
            End If
        Next

    End Sub

    Friend Sub Process_Freq(St As OtherData)


        Dim s As String

        'First process the COMM frequencies

        s = Convert.ToString(St.Freq_COM1, 16)
        ' BCD16 holds one decimal digit per hex digit, so the hex text reads as the frequency. For
        ' example, &H2280 gives "2280", which becomes "122.80". Fewer than four hex digits makes
        ' Substring throw, and the catch in the data handler reports it.
        sFreq_COM1 = "1" & s.Substring(0, 2) & "." & s.Substring(2, 2)     'Convert to HEX so the decimal part can be read

        s = Convert.ToString(St.Freq_COM2, 16)
        sFreq_COM2 = "1" & s.Substring(0, 2) & "." & s.Substring(2, 2)     'Convert to HEX so the decimal part can be read

        ' For example, 110.5 becomes "110.50".
        sFreq_NAV1 = St.Freq_NAV1.ToString("0.00")
        sFreq_NAV2 = St.Freq_NAV2.ToString("0.00")

        s = Convert.ToString(St.Freq_ADF1, 16)
        ' This needs at least six hex digits. For example, "350500" becomes "350.500".
        sFreq_ADF1 = s.Substring(0, 3) & "." & s.Substring(3, 3)   'Convert to HEX so the decimal part can be read
        s = Convert.ToString(St.Freq_ADF2, 16)
        sFreq_ADF2 = s.Substring(0, 3) & "." & s.Substring(3, 3)   'Convert to HEX so the decimal part can be read

        ' BCO16 holds one octal digit per nibble. Padding with "0" keeps four digits, so &H700
        ' becomes "0700".
        sCode_TRANS = Convert.ToString(St.Code_Trans, 16).PadLeft(4, Chr(48))   'Convert to HEX so the decimal part can be read

        'See if PCL Triggers have been identified for Comm /Nav / ADF /Transponder
        Trigger_PCL()

    End Sub

    Private Sub Trigger_PCL()
        Try

            For Each Apt As Airport In listAirports
                ' The match is by prefix of PCL_Tune, so a tune of "122.800" matches "122.80". COM
                ' triggers count only on a radio that is transmitting.
                If Apt.PCL_Trigger <> "" AndAlso
                (
                 (Apt.PCL_Trigger.Equals("COMM Frequency") AndAlso
                  (
                   (Apt.PCL_Tune.StartsWith(sFreq_COM1) AndAlso bXmit_COM1) OrElse
                   (Apt.PCL_Tune.StartsWith(sFreq_COM2) AndAlso bXmit_COM2)
                  )
                 ) OrElse
                 (Apt.PCL_Trigger.Equals("NAV1 Frequency") AndAlso
                  Apt.PCL_Tune.StartsWith(sFreq_NAV1)) OrElse
                 (Apt.PCL_Trigger.Equals("NAV2 Frequency") AndAlso
                  Apt.PCL_Tune.StartsWith(sFreq_NAV2)) OrElse
                 (Apt.PCL_Trigger.Equals("ADF Frequency") AndAlso
                  (
                   Apt.PCL_Tune.StartsWith(sFreq_ADF1) OrElse
                   Apt.PCL_Tune.StartsWith(sFreq_ADF2)
                  )
                 ) OrElse
                 (Apt.PCL_Trigger.Equals("Transponder Code") AndAlso
                  Apt.PCL_Tune.StartsWith(sCode_TRANS))
                ) Then
                    ' The countdown starts only from the off state, so a repeated match does not
                    ' restart it. With PCL_AutoOff = 0 it is set to 0, which never counts down and
                    ' stays on while the tune matches.
                    If Apt.PCL_On < 0 Then Apt.PCL_On = Apt.PCL_AutoOff
                ElseIf Apt.PCL_AutoOff = 0 Then
                    ' Lights with no auto-off switch off as soon as no trigger matches.
                    Apt.PCL_On = -1     'Set countdown to off
                End If

            Next

        Catch ex As Exception
            MsgBox("Exception when processing: Trigger_PCL")
        End Try

    End Sub

    Friend Sub SpawnSimObjects(bSpawnOnly As Boolean)

        Dim dDelta_Lat, dDelta_Lon, dDistSq As Double
        Dim iSimObjects As Integer = 0  'Number of sim objects
        'Initial object scan
        If (Not sc Is Nothing) _
        AndAlso ((listAirports.Count > 0) And (listSimObjects.Count > 0)) Then

            For i As Integer = 0 To listAirports.Count - 1      'Check if each Airport is near the user aircraft
                dDelta_Lat = nEyepoint_Lat - listAirports(i).Lat
                ' Longitude difference is scaled by the cosine of the eyepoint latitude so that
                ' east-west and north-south radians count equally. Airport positions must
                ' therefore be held in radians.
                dDelta_Lon = (nEyepoint_Lon - listAirports(i).Lon) * Math.Cos(nEyepoint_Lat)
                dDistSq = dDelta_Lat * dDelta_Lat + dDelta_Lon * dDelta_Lon
                ' The sum is a squared angle in radians, so the threshold is a radius of about
                ' 0.00407 rad (the square root of 1.658E-05). An airport is active only while the
                ' eyepoint is strictly inside that radius.
                listAirports(i).Active = (dDistSq < 1.6584726188387468E-05)
            Next

            For i As Integer = 0 To listSimObjects.Count - 1        'Spawn any required objects
                If listAirports(listSimObjects(i).Index_AP).Active And (Not listSimObjects(i).Off) Then
                    If Not listSimObjects(i).Active Then

                        If (listSimObjects(i).AGL) Then 'Scan the ground height to place the SimObject
                            ' Request IDs are 100000 plus the list index. Both reply handlers
                            ' subtract the same offset, so listSimObjects must not be reordered
                            ' while requests are outstanding. The ground is sampled at a single
                            ' point (a 1 by 1 grid) between -1000 and 100000 feet.
                            sc.RequestGroundInfo(CType((100000 + i), Request_ID) _
                            , listSimObjects(i).Lat _
                            , listSimObjects(i).Lon _
                            , -1000 _
                            , listSimObjects(i).Lat _
                            , listSimObjects(i).Lon _
                            , 100000 _
                            , 1 _
                            , 1 _
                            , SIMCONNECT_GROUND_INFO_LATLON_FORMAT.RADIANS _
                            , SIMCONNECT_GROUND_INFO_ALT_FORMAT.FEET _
                            , CType(&H10000, SIMCONNECT_GROUND_INFO_SOURCE_FLAG))
                            iSimObjects += 1
                        Else
                            CreateSimulatedObject(i)    'Create the simulated object
                            iSimObjects += 1
                        End If

                        ' The object is marked active as soon as it is requested, before any reply
                        ' arrives, so the next scan does not request it again.
                        listSimObjects(i).Active = True     'If it has been created then set flag and increment count
                    End If
                Else 'not close to an airport or is turned off
                    If Not bSpawnOnly Then
                        ' Removal of out-of-range objects is skipped when bSpawnOnly is True.
                        If listSimObjects(i).ID > 0 Then sc.AIRemoveObject(listSimObjects(i).ID, Request_ID.Create)
                        listSimObjects(i).Active = False
                        listSimObjects(i).LastValue = 0
                        listSimObjects(i).ID = 0
                    End If
                End If
                ' This pumps window messages, so SimConnect replies for objects already requested
                ' can be handled before this loop finishes.
                Application.DoEvents()
            Next
            bStarted = True
        End If

    End Sub


    Private Sub sc_OnRecvGroundInfo(sender As SimConnect, data As SIMCONNECT_RECV_GROUND_INFO)
        Dim n As Integer = CInt(data.dwRequestID - 100000UI)  'Calculate which array item this is for
        If n >= 0 And n < listSimObjects.Count Then
            Dim dAlt_Feet As Single = CSng(CType(data.rgData(0), SIMCONNECT_DATA_GROUND_INFO).fAlt)     'Ground elevation in feet
            If listSimObjects(n).AGL AndAlso listSimObjects(n).Alt_F <> 0 Then    'If to AGL then need to add to ground elevation
                ' AGL is cleared after the ground elevation is added once, so Alt_F becomes
                ' absolute. Later respawns then skip the ground request and do not add the
                ' elevation again. A zero AGL altitude keeps AGL, so the object is set on the ground.
                listSimObjects(n).Alt_F += dAlt_Feet
                listSimObjects(n).AGL = False
            End If
            CreateSimulatedObject(n)    'Create the simulated object
        Else
            MsgBox("Unknown request ID: " & data.dwRequestID.ToString)
        End If

    End Sub

    Private Sub CreateSimulatedObject(iSimObject As Integer)
        Dim stInitPosition As New SIMCONNECT_DATA_INITPOSITION

        stInitPosition.Latitude = listSimObjects(iSimObject).Lat * RAD2DEG     'Convert to degrees
        stInitPosition.Longitude = listSimObjects(iSimObject).Lon * RAD2DEG    'Convert to degrees
        stInitPosition.Altitude = listSimObjects(iSimObject).Alt_F
        stInitPosition.Heading = listSimObjects(iSimObject).Hdg * RAD2DEG      'Convert to degrees

        'Prevent floating objects by setting on the ground if altitude is set to zero
        If (listSimObjects(iSimObject).Alt_F = 0 AndAlso listSimObjects(iSimObject).AGL) Then
            stInitPosition.OnGround = 1
        End If

        sc.AICreateSimulatedObject(listSimObjects(iSimObject).Title, stInitPosition, CType((100000 + iSimObject), Request_ID))
        listLaunched.Add(iSimObject)
    End Sub

    Private Sub sc_OnRecvAssignedObjectId(sender As SimConnect, data As SIMCONNECT_RECV_ASSIGNED_OBJECT_ID)
        Dim iSimObject As Integer = CInt(data.dwRequestID - 100000UI)
        ' listLaunched holds indices in creation order, and replies are expected in that order.
        ' Indices queued ahead of the replying one are taken as failed and reported once each,
        ' since listMissing keys on the message text. They are then dropped, and the matching
        ' entry is removed after the loop.
        While listLaunched.Count > 1
            If listLaunched(0) <> iSimObject Then
                Dim s As String = listSimObjects(listLaunched(0)).Title & ", ID=" & listLaunched(0).ToString
                If Not listMissing.Contains(s) Then
                    listMissing.Add(s)
                    MsgBox("Simobject """ & s & """ missing.") 'The list works through from first to last so if an object is the last one on the list and missing, then this would not be detected.
                End If
                listLaunched.RemoveAt(0)
            Else : Exit While
            End If
        End While
        listLaunched.RemoveAt(0)

        If (iSimObject >= 0) And (iSimObject < listSimObjects.Count) Then
            listSimObjects(iSimObject).ID = data.dwObjectID

            ' Ground clamping is turned off and position and altitude are frozen, so the object
            ' stays exactly where it was placed.
            sc.AISetGroundClamp(data.dwObjectID, False)

            sc.TransmitClientEvent(data.dwObjectID, Event_ID.Freeze_LatLon, 0, Group_ID.GROUP_1, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            sc.TransmitClientEvent(data.dwObjectID, Event_ID.Freeze_Alt, 0, Group_ID.GROUP_1, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

        Else
            MsgBox("Unknown request ID: " & data.dwRequestID.ToString)
        End If

    End Sub

    ' Simconnect client will send a win32 message when there is 
    ' a packet to process. ReceiveMessage must be called to
    ' trigger the events. This model keeps simconnect processing on the main thread.

    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)

        Select Case m.Msg
            Case WM_USER_SIMCONNECT
                Try
                    ' Exceptions raised from ReceiveMessage or its handlers are reported here.
                    If Not sc Is Nothing Then
                        sc.ReceiveMessage()
                    End If

                Catch ex As Exception
                    MsgBox("Exception processing SimConnect message" & vbCrLf & vbCrLf & ex.Message)
                End Try

            Case Else
                MyBase.DefWndProc(m)
        End Select
    End Sub

End Class
