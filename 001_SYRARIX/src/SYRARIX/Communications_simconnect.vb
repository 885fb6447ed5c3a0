' Runs the SimConnect side of the simulator link and shares bConnected, bSimConnect, SetUpTimer,
' SimPositionUpdate and CloseConnection with Communications. OpenConnection creates the SimConnect
' object against MainPanel's window. InitSimConnectDataRequest then registers the receive
' handlers, a read definition, a write definition and three mapped events, and it must run before
' any request or move. Each timer tick asks for the user aircraft's data once, and the reply
' arrives through OnRecvSimobjectDataBytype when MessageForSimconnect dispatches received
' messages. CloseConnection_SimConnect disposes the object and clears it, so a later
' OpenConnection starts afresh.
Option Strict Off
Option Explicit On
Imports LockheedMartin.Prepar3D.SimConnect
Imports System.Runtime.InteropServices

Namespace SYRARIX
Partial Module Communications_SimConnect

    ''' <summary>
    ''' Datum indices matching the last argument of AddToDataDefinition; the set indices skip 2
    ''' because ground elevation is only read.
    ''' </summary>
    Private Const GET_LAT = 0
    Private Const GET_LON = 1
    Private Const GET_ELEV = 2
    Private Const GET_HDG = 3
    Private Const GET_ALT = 4

    Private Const SET_LAT = 0
    Private Const SET_LON = 1
    Private Const SET_HDG = 3
    Private Const SET_ALT = 4

    ''' <summary>
    ''' Nothing while disconnected; OpenConnection creates it only when it is Nothing.
    ''' </summary>
    Friend fsx_simconnect As SimConnect = Nothing

#Region "Connect to FSX through SimConnect"
    ''' <summary>
    ''' Returns True when a SimConnect object exists, whether just created or already open. Creating
    ''' it throws when no simulator accepts the connection; the error is shown only if the main
    ''' panel has focus.
    ''' </summary>
    Friend Function OpenConnection() As Boolean
        If fsx_simconnect Is Nothing Then

            Try
                ' SimConnect posts its notifications to MainPanel's window using the message
                ' number given here; they reach the handlers only when ReceiveMessage is called,
                ' as MessageForSimconnect does.
                fsx_simconnect = New SimConnect("Airfield Lights Toolbox", MainPanel.Handle, &H402, Nothing, 0)

                bSimConnect = True
                bConnected = True

                InitSimConnectDataRequest()

            Catch ex As Exception
                If MainPanel.Focused Then MsgBox("Unable to connect with FS" & vbNewLine & vbNewLine & ex.Message)
            End Try
        End If

        Return Not (fsx_simconnect Is Nothing)
    End Function

    ''' <summary>
    ''' Dispatches queued SimConnect messages to the handlers registered in
    ''' InitSimConnectDataRequest; errors are swallowed so a failed receive doesn't throw out to the
    ''' caller.
    ''' </summary>
    Friend Sub MessageForSimconnect()
        If fsx_simconnect Is Nothing Then Exit Sub

        Try
            fsx_simconnect.ReceiveMessage()
        Catch ex As Exception
        End Try
    End Sub

    Public Enum Group_ID
        GROUP_1 = 1
    End Enum

    ''' <summary>
    ''' Client event ids mapped to simulator events in InitSimConnectDataRequest; PAUSE_ON and
    ''' REFRESH_SCENERY take 2 and 3 by auto-increment.
    ''' </summary>
    Public Enum Event_ID
        PAUSE_OFF = 1
        PAUSE_ON
        REFRESH_SCENERY
    End Enum

#Region "Get Position"
    Public Enum DataRequests As UInt32
        Request_1 = 1
    End Enum
    Public Enum StructDefinitions As UInt32
        structGetPosn = 1
        structSetPosn = 2
    End Enum

    '   Structure Get Posn 
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure structGetPosn
        ''' <summary>
        ''' Field order and types must match the order of the structGetPosn AddToDataDefinition
        ''' calls, since the wrapper fills the returned doubles in sequence.
        ''' </summary>
        Dim Latitude As Double
        Dim Longitude As Double
        Dim GroundElevation As Double
        Dim Heading As Double
        Dim Altitude As Double
    End Structure
#End Region

#Region "Set Position"
    '   Structure Set Posn 
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure structSetPosn
        ''' <summary>
        ''' Field order must match the structSetPosn AddToDataDefinition calls: latitude, longitude,
        ''' heading, altitude.
        ''' </summary>
        Dim Latitude As Double
        Dim Longitude As Double
        Dim Heading As Double
        Dim Altitude As Double
    End Structure
#End Region

#Region "Define, Request and Retrieve data"
    ''' <summary>
    ''' Must run once for each new SimConnect object, before any request or set, because later calls
    ''' use the definition ids and event ids registered here.
    ''' </summary>
    Private Sub InitSimConnectDataRequest()

        ' get position
        ' listen to connect and quit msgs
        AddHandler fsx_simconnect.OnRecvOpen, AddressOf fsx_simconnect_OnRecvOpen
        AddHandler fsx_simconnect.OnRecvQuit, AddressOf fsx_simconnect_OnRecvQuit
        ' listen to exceptions
        AddHandler fsx_simconnect.OnRecvException, AddressOf fsx_simconnect_OnRecvException

        ' define a data structure
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structGetPosn, "Plane Latitude", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 0)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structGetPosn, "Plane Longitude", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 1)
        ' Ground elevation under the aircraft, in metres; SimPositionUpdate receives it as nElev.
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structGetPosn, "Ground Altitude", "meters", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 2)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structGetPosn, "Plane Heading Degrees True", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 3)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structGetPosn, "Indicated Altitude", "meters", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 4)

        ' IMPORTANT: register it with the simconnect managed wrapper marshaller
        ' if you skip this step, you will only receive a uint in the .dwData field.
        fsx_simconnect.RegisterDataDefineStruct(Of structGetPosn)(StructDefinitions.structGetPosn)

        ' listen to responses from simconnect
        AddHandler fsx_simconnect.OnRecvSimobjectDataBytype, AddressOf fsx_simconnect_OnRecvSimobjectDataBytype

        ' Set Posn 
        '  define a data structure
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structSetPosn, "Plane Latitude", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 0)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structSetPosn, "Plane Longitude", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 1)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structSetPosn, "Plane Heading Degrees True", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 3)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.structSetPosn, "Indicated Altitude", "meters", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 4)

        ' IMPORTANT: register it with the simconnect managed wrapper marshaller
        ' if you skip this step, you will only receive a uint in the .dwData field.
        fsx_simconnect.RegisterDataDefineStruct(Of structSetPosn)(StructDefinitions.structSetPosn)

        fsx_simconnect.MapClientEventToSimEvent(Event_ID.PAUSE_OFF, "pause_off")
        fsx_simconnect.MapClientEventToSimEvent(Event_ID.PAUSE_ON, "pause_on")
        fsx_simconnect.MapClientEventToSimEvent(Event_ID.REFRESH_SCENERY, "refresh_scenery")

    End Sub

    ''' <summary>
    ''' Fires when the simulator accepts the connection; SetUpTimer then switches the timer to 100
    ''' ms polling.
    ''' </summary>
    Private Sub fsx_simconnect_OnRecvOpen(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_OPEN)
        ' Connected to FSX successfully
        ' set a timer to start sending data requests to FSX
        bConnected = True
        bSimConnect = True
        SetUpTimer()
    End Sub

    Private Sub fsx_simconnect_OnRecvException(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EXCEPTION)
        ' Shows the SimConnect exception code the simulator reported.
        MsgBox("SimConnect exception """ & data.dwException.ToString() & """received")
    End Sub

    ''' <summary>
    ''' Simulator is shutting down: closes the link, which sends the timer back to reconnect
    ''' attempts.
    ''' </summary>
    Private Sub fsx_simconnect_OnRecvQuit(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV)
        CloseConnection("")
    End Sub

    Private Sub fsx_simconnect_OnRecvSimobjectDataBytype(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE)
        ' The answer to tmrComms_Tick_SimConnect's request: the user aircraft's position.
        If data.dwRequestID = DataRequests.Request_1 Then
            ' dwData(0) holds the structure because structGetPosn was registered with
            ' RegisterDataDefineStruct.
            Dim posn As structGetPosn = CType(data.dwData(0), structGetPosn)
            SimPositionUpdate(posn.Latitude, posn.Longitude, posn.GroundElevation, posn.Heading, posn.Altitude)
        End If
    End Sub
#End Region

    Friend Sub tmrComms_Tick_SimConnect()
        Try
            ' Radius 0 with the USER type asks only for the user aircraft; a throw here closes the
            ' link.
            fsx_simconnect.RequestDataOnSimObjectType(DataRequests.Request_1, StructDefinitions.structGetPosn, 0, SIMCONNECT_SIMOBJECT_TYPE.USER)
        Catch ex As Exception
            CloseConnection("FS not responding")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Sends pause off before writing the position, as the FSUIPC path does, then sets latitude,
    ''' longitude, heading and altitude through the structSetPosn definition. Exits quietly when no
    ''' SimConnect object exists.
    ''' </summary>
    Friend Sub MoveUserAC_SimConnect(nLat As Double, nLon As Double, nHdg As Double, nAlt As Double)
        Dim structUserNewPosn As New structSetPosn

        If fsx_simconnect Is Nothing Then Exit Sub

        fsx_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, Event_ID.PAUSE_OFF, 0, Group_ID.GROUP_1, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

        structUserNewPosn.Latitude = nLat
        structUserNewPosn.Longitude = nLon
        structUserNewPosn.Heading = nHdg
        structUserNewPosn.Altitude = nAlt

        fsx_simconnect.SetDataOnSimObject(StructDefinitions.structSetPosn, SimConnect.SIMCONNECT_OBJECT_ID_USER, 0, structUserNewPosn)
    End Sub

    ''' <summary>
    ''' Same flag rules as PauseUserAC_FSUIPC: 0 unpauses, positive pauses, and negative pauses only
    ''' with bPauseAfterSlew.
    ''' </summary>
    Friend Sub PauseUserAC_SimConnect(nPause As Integer)
        Dim nEvent As Event_ID

        If fsx_simconnect Is Nothing Then Exit Sub

        If nPause = 0 Then
            nEvent = Event_ID.PAUSE_OFF
        ElseIf nPause > 0 Or bPauseAfterSlew Then
            nEvent = Event_ID.PAUSE_ON
        Else
            Exit Sub
        End If

        fsx_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, nEvent, 0, Group_ID.GROUP_1, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

    End Sub

    Friend Sub RefreshScenery()
        ' Guarded by bConnected rather than a Nothing check on fsx_simconnect.
        If bConnected Then fsx_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, Event_ID.REFRESH_SCENERY, 0, Group_ID.GROUP_1, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
    End Sub

    ''' <summary>
    ''' Disposing closes the connection; clearing the field lets OpenConnection create a new one.
    ''' </summary>
    Friend Sub CloseConnection_SimConnect()
        If fsx_simconnect Is Nothing Then Exit Sub

        fsx_simconnect.Dispose()
        fsx_simconnect = Nothing
        bSimConnect = False
    End Sub

End Module
End Namespace
