' STAND-IN for SimConnect, not the simulator: answers data requests from the shared SimState, reports system events and quit, gives ids to created objects, keeps and logs what is set on them, and posts each reply as the window message the program passed.
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace LockheedMartin.Prepar3D.SimConnect

    ''' <summary>
    ''' State keys are the simulation variable names the programs ask for (e.g. "Ambient
    ''' Visibility=8000"), held in the units they ask in; "Active Eyepoint LLA" is "lat,lon,alt"
    ''' (degrees, feet). Frequencies and the transponder code are written plainly (122.80, 350.5,
    ''' 7000) and coded BCD on the way out. "Sim" (1 running), "Pause", "Ground Altitude" (metres)
    ''' and "SimObject Titles" (comma list; when given, other titles fail) drive the rest.
    ''' </summary>
    Public Class SimConnect
        Implements IDisposable

        Public Const SIMCONNECT_OBJECT_ID_USER As UInteger = 0

        Public Delegate Sub RecvOpenEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_OPEN)
        Public Delegate Sub RecvQuitEventHandler(sender As SimConnect, data As SIMCONNECT_RECV)
        Public Delegate Sub RecvExceptionEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EXCEPTION)
        Public Delegate Sub RecvSimobjectDataEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA)
        Public Delegate Sub RecvSimobjectDataBytypeEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE)
        Public Delegate Sub RecvAssignedObjectIdEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_ASSIGNED_OBJECT_ID)
        Public Delegate Sub RecvEventEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EVENT)
        Public Delegate Sub RecvGroundInfoEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_GROUND_INFO)

        Public Event OnRecvOpen As RecvOpenEventHandler
        Public Event OnRecvQuit As RecvQuitEventHandler
        Public Event OnRecvException As RecvExceptionEventHandler
        Public Event OnRecvSimobjectData As RecvSimobjectDataEventHandler
        Public Event OnRecvSimobjectDataBytype As RecvSimobjectDataBytypeEventHandler
        Public Event OnRecvAssignedObjectId As RecvAssignedObjectIdEventHandler
        Public Event OnRecvEvent As RecvEventEventHandler
        Public Event OnRecvGroundInfo As RecvGroundInfoEventHandler

        'Exception numbers of this stand-in (its own numbering)
        Private Const EXCEPTION_UNKNOWN_ID As UInteger = 1
        Private Const EXCEPTION_UNKNOWN_DEFINITION As UInteger = 2
        Private Const EXCEPTION_UNKNOWN_TITLE As UInteger = 3

        Private Const POLL_MS As Integer = 100                                  'One "visual frame"; SECOND is every 10th

        Private Class Datum
            Public Name, Units As String
            Public Type As SIMCONNECT_DATATYPE
        End Class

        Private Class Request
            Public RequestID, DefineID, ObjectID As UInteger
            Public EveryTicks As Integer
            Public bChanged, bByType As Boolean
            Public sLast As String
        End Class

        Private ReadOnly hWnd As IntPtr
        Private ReadOnly iMsg As Integer
        Private ReadOnly oLock As New Object
        Private Shared ReadOnly miWndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        Private ReadOnly queueReplies As New Queue(Of Action)
        Private ReadOnly dictDefs As New Dictionary(Of UInteger, List(Of Datum))
        Private ReadOnly dictStructs As New Dictionary(Of UInteger, Type)
        Private ReadOnly dictEvents As New Dictionary(Of UInteger, String)                'Client event -> sim event name
        Private ReadOnly dictSystem As New Dictionary(Of String, UInteger)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly dictObjects As New Dictionary(Of UInteger, Dictionary(Of String, Object))
        Private ReadOnly listRequests As New List(Of Request)
        Private nNextID As UInteger = 1
        Private nTicks As Integer
        Private sLastSim As String = ""                                         'Unknown, so the first poll reports the sim state
        Private sLastPause As String = ""
        Private sLastPosn As String
        Private tmrPoll As Timer

        ''' <summary>Connects to the simulator, i.e. fails as a real failed connect when there is no state file.</summary>
        Public Sub New(szName As String, hWnd As IntPtr, UserEventWin32 As UInteger, hEventHandle As Threading.WaitHandle, ConfigIndex As UInteger)
            If Not SimState.Running Then Throw New COMException("No simulator (SIMSTUB_STATE names no file)")
            Me.hWnd = hWnd
            iMsg = CInt(UserEventWin32)
            SimState.Log("OPEN " & szName.Trim)
            sLastPosn = Position()
            Post(Sub() RaiseEvent OnRecvOpen(Me, New SIMCONNECT_RECV_OPEN))
            tmrPoll = New Timer With {.Interval = POLL_MS}
            AddHandler tmrPoll.Tick, AddressOf Poll
            tmrPoll.Start()
        End Sub

        ' Queues a reply and signals the program's window on its own thread, as the library does.
        Private Sub Post(reply As Action)
            SyncLock oLock
                queueReplies.Enqueue(reply)
            End SyncLock
            ' Only a handle owned by a WinForms control of this process gets the reply, and that
            ' control's WndProc is called directly on its thread. The real library posts a Windows
            ' message to any window handle and can also signal hEventHandle, which this stub
            ' ignores.
            Dim ctl As Control = Control.FromHandle(hWnd)
            If ctl IsNot Nothing Then ctl.BeginInvoke(New Action(
                Sub() miWndProc.Invoke(ctl, New Object() {Message.Create(hWnd, iMsg, IntPtr.Zero, IntPtr.Zero)})))
        End Sub

        ''' <summary>Raises the event of the oldest waiting reply.</summary>
        Public Sub ReceiveMessage()
            Dim reply As Action = Nothing
            SyncLock oLock
                If queueReplies.Count > 0 Then reply = queueReplies.Dequeue()
            End SyncLock
            If reply IsNot Nothing Then reply()
        End Sub

        Private Shared Function Id(e As [Enum]) As UInteger
            Return Convert.ToUInt32(e)
        End Function

        Public Sub AddToDataDefinition(DefineID As [Enum], DatumName As String, UnitsName As String, DatumType As SIMCONNECT_DATATYPE, fEpsilon As Single, DatumID As UInteger)
            SyncLock oLock
                If Not dictDefs.ContainsKey(Id(DefineID)) Then dictDefs(Id(DefineID)) = New List(Of Datum)
                dictDefs(Id(DefineID)).Add(New Datum With {.Name = DatumName, .Units = UnitsName, .Type = DatumType})
            End SyncLock
        End Sub

        Public Sub RegisterDataDefineStruct(Of T)(dwID As [Enum])
            SyncLock oLock
                dictStructs(Id(dwID)) = GetType(T)
            End SyncLock
        End Sub

        Public Sub SubscribeToSystemEvent(EventID As [Enum], SystemEventName As String)
            SyncLock oLock
                dictSystem(SystemEventName) = Id(EventID)
            End SyncLock
        End Sub

        Public Sub MapClientEventToSimEvent(EventID As [Enum], EventName As String)
            SyncLock oLock
                dictEvents(Id(EventID)) = EventName
            End SyncLock
        End Sub

        Public Sub RequestDataOnSimObject(RequestID As [Enum], DefineID As [Enum], ObjectID As UInteger, Period As SIMCONNECT_PERIOD, Flags As SIMCONNECT_DATA_REQUEST_FLAG, origin As UInteger, interval As UInteger, limit As UInteger)
            ' origin, interval and limit are ignored, so every request is answered at once and
            ' then on each tick of its period, without end. The real library skips origin periods,
            ' waits interval periods between sends and stops after limit sends.
            AddRequest(New Request With {.RequestID = Id(RequestID), .DefineID = Id(DefineID), .ObjectID = ObjectID,
                       .EveryTicks = If(Period = SIMCONNECT_PERIOD.SECOND, 1000 \ POLL_MS, 1), .bChanged = (Flags = SIMCONNECT_DATA_REQUEST_FLAG.CHANGED)})
        End Sub

        ''' <summary>Answered once, for the user aircraft (the only object of a type the stand-in knows).</summary>
        Public Sub RequestDataOnSimObjectType(RequestID As [Enum], DefineID As [Enum], dwRadiusMeters As UInteger, type As SIMCONNECT_SIMOBJECT_TYPE)
            AddRequest(New Request With {.RequestID = Id(RequestID), .DefineID = Id(DefineID), .ObjectID = SIMCONNECT_OBJECT_ID_USER, .bByType = True})
        End Sub

        Private Sub AddRequest(r As Request)
            SyncLock oLock
                If Not dictDefs.ContainsKey(r.DefineID) Then
                    Fault(EXCEPTION_UNKNOWN_DEFINITION, 2)
                ElseIf Not Known(r.ObjectID) Then
                    Fault(EXCEPTION_UNKNOWN_ID, 3)
                Else
                    If Not r.bByType Then listRequests.Add(r)
                    Answer(r)
                End If
            End SyncLock
        End Sub

        ' Sends the data of a request, or with CHANGED only when it differs from what was sent last.
        Private Sub Answer(r As Request)
            If Not Known(r.ObjectID) Then Return
            Dim o As Object = MakeData(r.DefineID, r.ObjectID)
            Dim s As String = Text(o)
            ' CHANGED compares the whole answer as text, so any difference counts. The real
            ' library uses the fEpsilon given for each datum, which AddToDataDefinition drops.
            If r.bChanged AndAlso s = r.sLast Then Return
            r.sLast = s
            If r.bByType Then
                Post(Sub() RaiseEvent OnRecvSimobjectDataBytype(Me, New SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE With {.dwRequestID = r.RequestID, .dwData = {o}}))
            Else
                Post(Sub() RaiseEvent OnRecvSimobjectData(Me, New SIMCONNECT_RECV_SIMOBJECT_DATA With {.dwRequestID = r.RequestID, .dwData = {o}}))
            End If
        End Sub

        ' The registered structure with its fields filled in definition order, or the single value.
        Private Function MakeData(nDefine As UInteger, nObject As UInteger) As Object
            Dim defs As List(Of Datum) = dictDefs(nDefine)
            Dim t As Type = Nothing
            If Not dictStructs.TryGetValue(nDefine, t) Then Return GetDatum(nObject, defs(0))
            Dim o As ValueType = CType(Activator.CreateInstance(t), ValueType)     'Not Object: VB would set fields on a copy
            Dim fields As FieldInfo() = Fields_InOrder(t)
            For i As Integer = 0 To Math.Min(defs.Count, fields.Length) - 1
                Dim v As Object = GetDatum(nObject, defs(i))
                If Not fields(i).FieldType.IsInstanceOfType(v) Then v = Convert.ChangeType(v, fields(i).FieldType, CultureInfo.InvariantCulture)
                fields(i).SetValue(o, v)
            Next
            Return o
        End Function

        Private Shared Function Fields_InOrder(t As Type) As FieldInfo()
            Return t.GetFields(BindingFlags.Public Or BindingFlags.Instance).OrderBy(Function(f) f.MetadataToken).ToArray
        End Function

        ' One datum: for a created object what was set on it, for the user aircraft the state, coded
        ' in the units asked for.
        Private Function GetDatum(nObject As UInteger, d As Datum) As Object
            ' A created object reports only what SetDataOnSimObject stored on it, and 0 for
            ' anything else, since the stub simulates nothing. The real simulator reports the
            ' object's live values.
            If nObject <> SIMCONNECT_OBJECT_ID_USER Then
                Dim v As Object = Nothing
                dictObjects(nObject).TryGetValue(d.Name, v)
                Return If(v, 0)
            End If
            Dim s As String = SimState.GetValue(d.Name)
            If d.Type = SIMCONNECT_DATATYPE.LATLONALT Then
                Dim a As Double() = (s & ",0,0").Split(","c).Select(Function(x) Double.Parse(x, CultureInfo.InvariantCulture)).ToArray
                Return New SIMCONNECT_DATA_LATLONALT With {.Latitude = a(0), .Longitude = a(1), .Altitude = a(2)}
            End If
            ' Apart from the three BCD units, the stored number comes back unchanged whatever
            ' units were named, unlike the real library, which converts to the units requested.
            Dim n As Double = Double.Parse(s, CultureInfo.InvariantCulture)
            Select Case d.Units.ToUpperInvariant
                Case "FREQUENCY BCD16" : Return Bcd(Math.Round(n * 100) Mod 10000)   '122.80 MHz -> &H2280
                Case "FREQUENCY ADF BCD32" : Return Bcd(Math.Round(n * 1000))        '350.5 kHz -> &H350500
                Case "BCO16" : Return Bcd(n)                                          'Code 7000 -> &H7000
            End Select
            Return n
        End Function

        ' Each decimal digit in its own 4 bits.
        Private Shared Function Bcd(n As Double) As Long
            Return Convert.ToInt64(CLng(n).ToString(CultureInfo.InvariantCulture), 16)
        End Function

        Private Shared Function Text(o As Object) As String
            If o Is Nothing OrElse o.GetType.IsPrimitive OrElse TypeOf o Is String Then Return Convert.ToString(o, CultureInfo.InvariantCulture)
            Return String.Join(" ", Fields_InOrder(o.GetType).Select(Function(f) f.Name & "=" & Text(f.GetValue(o))))
        End Function

        Private Function Known(nObject As UInteger) As Boolean
            Return nObject = SIMCONNECT_OBJECT_ID_USER OrElse dictObjects.ContainsKey(nObject)
        End Function

        Private Function Title(nObject As UInteger) As String
            If nObject = SIMCONNECT_OBJECT_ID_USER Then Return "USER"
            Return """" & CStr(dictObjects(nObject)("Title")) & """"
        End Function

        Private Sub Fault(nException As UInteger, nIndex As UInteger)
            SimState.Log("EXCEPTION " & nException & " index " & nIndex)
            Post(Sub() RaiseEvent OnRecvException(Me, New SIMCONNECT_RECV_EXCEPTION With {.dwException = nException, .dwIndex = nIndex}))
        End Sub

        ''' <summary>Sets the data on the user aircraft (into the state) or on a created object.</summary>
        Public Sub SetDataOnSimObject(DefineID As [Enum], ObjectID As UInteger, Flags As UInteger, pDataSet As Object)
            SyncLock oLock
                Dim defs As List(Of Datum) = Nothing
                If Not dictDefs.TryGetValue(Id(DefineID), defs) Then
                    Fault(EXCEPTION_UNKNOWN_DEFINITION, 1)
                ElseIf Not Known(ObjectID) Then
                    Fault(EXCEPTION_UNKNOWN_ID, 2)
                Else
                    Dim values As New List(Of Object)
                    If pDataSet IsNot Nothing AndAlso dictStructs.ContainsKey(Id(DefineID)) AndAlso dictStructs(Id(DefineID)).IsInstanceOfType(pDataSet) Then
                        values.AddRange(Fields_InOrder(pDataSet.GetType).Select(Function(f) f.GetValue(pDataSet)))
                    Else
                        values.Add(pDataSet)
                    End If
                    For i As Integer = 0 To Math.Min(defs.Count, values.Count) - 1
                        If ObjectID = SIMCONNECT_OBJECT_ID_USER Then
                            SimState.SetValue(defs(i).Name, Text(values(i)))
                        Else
                            dictObjects(ObjectID)(defs(i).Name) = values(i)
                            SimState.Log("SET " & ObjectID & " " & Title(ObjectID) & " " & defs(i).Name & "=" & Text(values(i)))
                        End If
                    Next
                End If
            End SyncLock
        End Sub

        Public Sub TransmitClientEvent(ObjectID As UInteger, EventID As [Enum], dwData As UInteger, GroupID As [Enum], Flags As SIMCONNECT_EVENT_FLAG)
            SyncLock oLock
                Dim sEvent As String = Nothing
                If Not Known(ObjectID) Then
                    Fault(EXCEPTION_UNKNOWN_ID, 1)
                ElseIf Not dictEvents.TryGetValue(Id(EventID), sEvent) Then
                    Fault(EXCEPTION_UNKNOWN_ID, 2)
                Else
                    ' Only pause events act on the state. Every other mapped event is logged and
                    ' has no effect, whereas the real simulator carries it out; GroupID and Flags
                    ' are ignored.
                    SimState.Log("TRANSMIT " & ObjectID & " " & Title(ObjectID) & " " & sEvent & " " & dwData)
                    'The user's pause follows the pause events
                    If ObjectID = SIMCONNECT_OBJECT_ID_USER AndAlso sEvent.StartsWith("pause_", StringComparison.OrdinalIgnoreCase) Then
                        SimState.SetValue("Pause", If(sEvent.EndsWith("_on", StringComparison.OrdinalIgnoreCase), 1, 0))
                    End If
                End If
            End SyncLock
        End Sub

        ''' <summary>Creates the object unless "SimObject Titles" is given and lacks the title; the id follows as a reply.</summary>
        Public Sub AICreateSimulatedObject(szContainerTitle As String, InitPos As SIMCONNECT_DATA_INITPOSITION, RequestID As [Enum])
            SyncLock oLock
                Dim sTitles As String = SimState.GetValue("SimObject Titles", "")
                If sTitles <> "" AndAlso Not sTitles.Split(","c).Any(Function(s) s.Trim.Equals(szContainerTitle, StringComparison.OrdinalIgnoreCase)) Then
                    Fault(EXCEPTION_UNKNOWN_TITLE, 1)
                    Return
                End If
                Dim nObject As UInteger = nNextID
                Dim nRequest As UInteger = Id(RequestID)
                nNextID += 1UI
                dictObjects(nObject) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"Title", szContainerTitle}}
                SimState.Log("CREATE " & nObject & " " & Title(nObject) & " " & Text(InitPos))
                Post(Sub() RaiseEvent OnRecvAssignedObjectId(Me, New SIMCONNECT_RECV_ASSIGNED_OBJECT_ID With {.dwRequestID = nRequest, .dwObjectID = nObject}))
            End SyncLock
        End Sub

        Public Sub AIRemoveObject(ObjectID As UInteger, RequestID As [Enum])
            SyncLock oLock
                If ObjectID = SIMCONNECT_OBJECT_ID_USER OrElse Not Known(ObjectID) Then
                    Fault(EXCEPTION_UNKNOWN_ID, 1)
                Else
                    SimState.Log("REMOVE " & ObjectID & " " & Title(ObjectID))
                    dictObjects.Remove(ObjectID)
                End If
            End SyncLock
        End Sub

        Public Sub AISetGroundClamp(ObjectID As UInteger, bGroundClamp As Boolean)
            SyncLock oLock
                If Not Known(ObjectID) Then
                    Fault(EXCEPTION_UNKNOWN_ID, 1)
                Else
                    ' Only logged: the clamp is neither kept nor applied, while the real simulator
                    ' holds the object on the ground.
                    SimState.Log("CLAMP " & ObjectID & " " & Title(ObjectID) & " " & bGroundClamp)
                End If
            End SyncLock
        End Sub

        ''' <summary>The stand-in's ground is flat at "Ground Altitude" (metres); each grid point gets it in feet.</summary>
        Public Sub RequestGroundInfo(RequestID As [Enum], minLat As Double, minLon As Double, minAlt As Double, maxLat As Double, maxLon As Double, maxAlt As Double,
                                     dwGridWidth As UInteger, dwGridHeight As UInteger, eLatLonFormat As SIMCONNECT_GROUND_INFO_LATLON_FORMAT,
                                     eAltFormat As SIMCONNECT_GROUND_INFO_ALT_FORMAT, eSourceFlags As SIMCONNECT_GROUND_INFO_SOURCE_FLAG)
            Dim nRequest As UInteger = Id(RequestID)
            Dim rg(CInt(dwGridWidth * dwGridHeight) - 1) As Object
            SyncLock oLock
                Dim fAlt As Double = SimState.GetNumber("Ground Altitude") / 0.3048
                For i As Integer = 0 To rg.Length - 1
                    rg(i) = New SIMCONNECT_DATA_GROUND_INFO With {.fAlt = fAlt}
                Next
            End SyncLock
            Post(Sub() RaiseEvent OnRecvGroundInfo(Me, New SIMCONNECT_RECV_GROUND_INFO With {.dwRequestID = nRequest, .rgData = rg}))
        End Sub

        Private Function Position() As String
            Return SimState.GetValue("Active Eyepoint LLA") & "|" & SimState.GetValue("Plane Latitude") & "|" & SimState.GetValue("Plane Longitude")
        End Function

        Private Sub Notify(sSystemEvent As String, nData As UInteger)
            Dim nEvent As UInteger
            If dictSystem.TryGetValue(sSystemEvent, nEvent) Then
                SimState.Log("SYSTEM " & sSystemEvent & " " & nData)
                Post(Sub() RaiseEvent OnRecvEvent(Me, New SIMCONNECT_RECV_EVENT With {.uEventID = nEvent, .dwData = nData}))
            End If
        End Sub

        ' Every frame: the simulator's end, the periodic data, and the system events that follow the state.
        Private Sub Poll(sender As Object, e As EventArgs)
            SyncLock oLock
                If Not SimState.Running Then
                    tmrPoll.Stop()
                    SimState.Log("QUIT")
                    Post(Sub() RaiseEvent OnRecvQuit(Me, New SIMCONNECT_RECV))
                    Return
                End If
                nTicks += 1
                For Each r As Request In listRequests
                    If nTicks Mod r.EveryTicks = 0 Then Answer(r)
                Next
                Dim s As String = SimState.GetValue("Sim", "1")
                If s <> sLastSim Then
                    If s = "1" Then Notify("SimStart", 0)
                    Notify("Sim", CUInt(s))
                    sLastSim = s
                End If
                s = SimState.GetValue("Pause", "0")
                If s <> sLastPause Then
                    Notify("Pause", CUInt(s))
                    sLastPause = s
                End If
                ' Any change of eyepoint or plane position raises PositionChanged here, including
                ' ordinary flight. The real event is sent when the user moves the aircraft through
                ' a dialog.
                s = Position()
                If s <> sLastPosn Then
                    Notify("PositionChanged", 0)
                    sLastPosn = s
                End If
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock oLock
                If tmrPoll IsNot Nothing Then tmrPoll.Dispose()
                tmrPoll = Nothing
                queueReplies.Clear()
                listRequests.Clear()
            End SyncLock
            SimState.Log("CLOSE")
        End Sub

    End Class

End Namespace
