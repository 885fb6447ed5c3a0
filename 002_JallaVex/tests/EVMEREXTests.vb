Imports System.Windows.Forms
Imports JallaVex
Imports System.Linq

' One class: the program keeps its lights in module globals, so the tests run one after another.
Public Class EVMEREXTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temp folder named by a fresh GUID, so state and log files from
    ''' different runs never collide; Dispose deletes it.
    ''' </summary>
    Private ReadOnly sDir As String = Path.Combine(Path.GetTempPath(), "evmerex_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly sState As String = Path.Combine(sDir, "state.txt")
    ''' <summary>
    ''' Both paths sit in the application's startup folder, which every test shares, so New wipes
    ''' them before each test and Dispose removes them after.
    ''' </summary>
    Private ReadOnly sXmlDir As String = Application.StartupPath & "\XML"        'As the program names them
    Private ReadOnly sControl As String = Application.StartupPath & "\Control.xml"
    Private panel As MainPanel

    ' KTST lies 0.02 deg south of the eyepoint; FAR is out of range.
    Private Const SO_XML As String = "<SimObject><Runway ID=""{0}"" Use=""{1}""/><Placement Lat=""{2}"" Lon=""-75.0"" Alt=""{3}"" AGL=""{4}""/>" &
        "<Model SimTitle=""{5}"" Type=""{6}""><ConditionalVisibility PCL=""True""/></Model></SimObject>"

    ''' <summary>
    ''' Builds a known world before each test: an empty XML folder holding only the airports written
    ''' here, no Control.xml, a fresh state file, and cleared module lists.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(sDir)
        If Directory.Exists(sXmlDir) Then Directory.Delete(sXmlDir, True)
        Directory.CreateDirectory(sXmlDir)
        ' With no Control.xml, every runway keeps the all-True LightsOn defaults.
        File.Delete(sControl)
        ' Time of Day 3 is what the tests treat as night. Ground Altitude 30 is in metres, because
        ' the spawn test expects 30 / 0.3048 feet to be added to AGL lights.
        State("Active Eyepoint LLA=40.02,-75.0,1500", "Time of Day=3", "Ambient Visibility=20000", "Local Time=45000",
              "COM Active Frequency:1=121.50", "COM Active Frequency:2=121.50", "NAV Active Frequency:1=110.50", "NAV Active Frequency:2=111.00",
              "ADF Active Frequency:1=350.5", "ADF Active Frequency:2=400.0", "Transponder Code:1=7000", "Ground Altitude=30")
        ' The connection is pointed at these two files through environment variables. Tests then
        ' steer it by rewriting state.txt and check what it did by reading sim.log.
        Environment.SetEnvironmentVariable("SIMSTUB_STATE", sState)
        Environment.SetEnvironmentVariable("SIMSTUB_LOG", Path.Combine(sDir, "sim.log"))
        ' KTST has two edge lights, runway 09 (AGL, 10 ft up) and runway 27 (absolute, 0 ft). The
        ' PCL fires on COMM 122.8 with AutoOff 0, and the airport opens at 360 and closes at 1320
        ' minutes, i.e. 06:00 to 22:00.
        WriteAirport("KTST", "40.0", "<PCL Trigger=""COMM Frequency"" Tune=""122.8"" AutoOff=""0""/><OperatingHours Opens=""360"" Closes=""1320""/>",
                String.Format(SO_XML, "09", "edge", "40.0", "10F", "True", "Edge", "EDGE") &
                String.Format(SO_XML, "27", "edge", "40.001", "0F", "False", "Edge", "EDGE"))
        WriteAirport("FAR", "41.0", "", String.Format(SO_XML, "01", "edge", "41.0", "0F", "False", "Far", "EDGE"))
        ' listAirports is a module global that outlives each test, so it is emptied here.
        listAirports.Clear()
        nLocalTime = -1                                                         'Airports open at the first minute seen
        'Creations a closed window still waited for would count as missing (the program has one window a run)
        CType(GetType(MainPanel).GetField("listLaunched", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), List(Of Integer)).Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' SimQuit_ClosesTheWindow leaves the panel already disposed, so Close is only called on a
        ' live window.
        If panel IsNot Nothing AndAlso Not panel.IsDisposed Then panel.Close()
        'The window's 20 ms timer outlives it (the program ends with it); stop it before the next test
        If panel IsNot Nothing Then CType(GetType(MainPanel).GetField("tmr20ms", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(panel), Timers.Timer)?.Dispose()
        ' The connection and bSimRunning are shared globals, so resetting them lets the next
        ' test's window connect from scratch.
        If sc IsNot Nothing Then sc.Dispose()
        sc = Nothing
        MainPanel.bSimRunning = False
        Directory.Delete(sDir, True)
        Directory.Delete(sXmlDir, True)                                         'The test host's folder is shared
        File.Delete(sControl)
    End Sub

    ''' <summary>
    ''' Replaces the whole state file, dropping any keys set earlier.
    ''' </summary>
    Private Sub State(ParamArray lines As String())
        File.WriteAllLines(sState, lines)
    End Sub

    ''' <summary>
    ''' Drops every line for the key and appends the new pair. For example, SetState("Time of Day",
    ''' "1") removes "Time of Day=3" and adds "Time of Day=1" at the end, so each key appears once.
    ''' </summary>
    Private Sub SetState(sKey As String, sValue As String)
        File.WriteAllLines(sState, File.ReadAllLines(sState).Where(Function(s) Not s.StartsWith(sKey & "=")).Concat({sKey & "=" & sValue}))
    End Sub

    ''' <summary>
    ''' The Airport element and its SimObject elements are siblings under the EVMEREX root.
    ''' </summary>
    Private Sub WriteAirport(sIdent As String, sLat As String, sInner As String, sLights As String)
        File.WriteAllText(Path.Combine(sXmlDir, sIdent & ".xml"),
            "<EVMEREX><Airport ident=""" & sIdent & """ lat=""" & sLat & """ lon=""-75.0"">" & sInner & "</Airport>" & sLights & "</EVMEREX>")
    End Sub

    ' Runs the window's messages (the stand-in's replies, the 20 ms control) until the condition holds.
    Private Shared Function Pump(bDone As Func(Of Boolean)) As Boolean
        ' The 10 second deadline stops a hung test. The final bDone() result is returned so the
        ' caller's Assert fails on timeout.
        Dim dtEnd As Date = Date.Now.AddSeconds(10)
        While Not bDone() AndAlso Date.Now < dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return bDone()
    End Function

    ''' <summary>
    ''' First throws if no light matches, so a missing light fails the test at once.
    ''' </summary>
    Private Function Light(sTitle As String, sRunway As String) As SimObject
        Return listSimObjects.First(Function(so) so.Title = sTitle AndAlso so.Runway = sRunway)
    End Function

    Private Sub Start()
        panel = New MainPanel
        panel.Show()
        ' A nonzero ID on both KTST lights means the simulator has created them.
        Assert.True(Pump(Function() Light("Edge", "09").ID > 0 AndAlso Light("Edge", "27").ID > 0))
    End Sub

    <Fact>
    Public Sub Start_OpensMinimised_Connects_ReadsXmlAndControl()
        ' Control.xml is written before the window opens, so runway 27's edge light should load
        ' already Off.
        File.WriteAllText(sControl, "<Control><Airport name=""KTST""><Runway id=""27""><Lights edge=""OFF""/></Runway></Airport></Control>")
        panel = New MainPanel
        panel.Show()
        ' These checks run straight after Show with no Pump, so connecting and reading XML and
        ' Control.xml must all finish during Show.
        Assert.NotNull(sc)
        Assert.Equal({"FAR", "KTST"}, listAirports.Select(Function(a) a.Name).OrderBy(Function(s) s))
        ' Two KTST lights plus one at FAR.
        Assert.Equal(3, listSimObjects.Count)
        Assert.True(Light("Edge", "27").Off)
    End Sub

    <Fact>
    Public Sub Spawn_CreatesNearbyLights_AGLOnGround()
        WriteAirport("KGND", "40.0", "", String.Format(SO_XML, "18", "edge", "40.0", "0F", "True", "Ground", "EDGE"))
        Start()
        Assert.Equal(0UI, Light("Far", "01").ID)
        ' 10 ft plus 30 m of ground, 30 / 0.3048 = 98.43 ft, gives 108.43 ft, checked to 2 decimal
        ' places.
        Assert.Equal(10 + 30 / 0.3048, Light("Edge", "09").Alt_F, 2)          'AGL: ground elevation added
        Assert.True(Pump(Function() Light("Ground", "18").ID > 0))            'AGL 0: set on the ground
        ' The log must show the creation of that object's ID with its quoted title and OnGround=1.
        Assert.Contains(File.ReadAllLines(Path.Combine(sDir, "sim.log")), Function(s) s.StartsWith("CREATE " & Light("Ground", "18").ID & " ""Ground"" ") AndAlso s.Contains("OnGround=1"))
    End Sub

    <Fact>
    Public Sub Control_FollowsNightDayAndPCL()
        WriteAirport("BCN", "40.0", "", "<SimObject><Model SimTitle=""Tower"" Type=""BEACON""><ConditionalVisibility AlwaysOn=""True""/></Model></SimObject>" &
                String.Format(SO_XML, "09", "edge", "40.0", "0F", "False", "Beacon", "BEACON"))    'Tower, always on, is handled first
        Start()
        Assert.True(Pump(Function() Light("Edge", "09").LastValue = -1 AndAlso Light("Beacon", "09").LastValue = 1))   'Night, airport open
        ' Switching to day must turn off both the PCL edge light and the beacon.
        SetState("Time of Day", "1")
        Assert.True(Pump(Function() Light("Edge", "09").LastValue = 0 AndAlso Light("Beacon", "09").LastValue = 0))    'Day: PCL lights and beacon off
        SetState("COM Active Frequency:1", "122.80")
        ' Tuning COM1 to the trigger frequency and transmitting must switch the edge light back
        ' on.
        SetState("COM Transmit:1", "1")
        Assert.True(Pump(Function() Light("Edge", "09").LastValue = -1))       'Clicked on the tuned frequency
    End Sub

    <Fact>
    Public Sub Control_PAPIShowsEachUnitsSlope_EastAt51N()
        Const PAPI_XML As String = "<SimObject><Runway ID=""27""/><Placement Lat=""51.0"" Lon=""-75.0"" Alt=""0F""/><Model SimTitle=""{0}"" Type=""PAPI_VASI""><PAPI_VASI Slope=""{1}""/></Model></SimObject>"
        WriteAirport("PAP", "51.0", "<OperatingHours Opens=""360"" Closes=""1320""/>", String.Format(PAPI_XML, "Low", "2.5") & String.Format(PAPI_XML, "High", "3.5"))
        ' 0.01° of longitude at 51° N is about 364,566 ft × 0.01 × cos 51° ≈ 2294 ft. Then tan(3°)
        ' × 2294 ≈ 120 ft, so the eye sits between the 2.5° and 3.5° units.
        SetState("Active Eyepoint LLA", "51.0,-74.99,120")                     '2294 ft east, 120 ft up: 3 degrees
        panel = New MainPanel
        panel.Show()
        Assert.True(Pump(Function() Light("Low", "27").LastValue = 1 AndAlso Light("High", "27").LastValue = 2))   'Above 2.5, below 3.5
    End Sub

    <Fact>
    Public Sub ControlXml_SwitchesOneRunwayOff()
        Start()
        ' Control.xml is written after start, so the running window must notice the change.
        File.WriteAllText(sControl, "<Control><Airport name=""KTST""><Runway id=""09""><Lights edge=""OFF""/></Runway></Airport></Control>")
        ' Runway 09 is marked Off first while 27 stays on; its LastValue reaches 0 later.
        Assert.True(Pump(Function() Light("Edge", "09").Off AndAlso Light("Edge", "27").LastValue = -1))
        Assert.True(Pump(Function() Light("Edge", "09").LastValue = 0))
    End Sub

    <Fact>
    Public Sub Buttons_DisconnectRemovesAndConnectRespawns()
        Start()
        panel.btnDisconnect.PerformClick()
        Assert.Null(sc)
        Assert.True(listSimObjects.All(Function(so) so.ID = 0 AndAlso Not so.Active))
        Assert.True(panel.btnConnect.Enabled)
        panel.btnConnect.PerformClick()
        Assert.True(Pump(Function() Light("Edge", "27").ID > 0))
    End Sub

    <Fact>
    Public Sub SimQuit_ClosesTheWindow()
        Start()
        ' Deleting the state file ends the simulator session; the window must then dispose itself
        ' and clear sc.
        File.Delete(sState)
        Assert.True(Pump(Function() panel.IsDisposed))
        Assert.Null(sc)
    End Sub

    <Fact>
    Public Sub ProcessFreq_DecodesBCD_TriggersPCLOnlyWhenMatched()
        Dim apt As New Airport With {.PCL_Trigger = "COMM Frequency", .PCL_Tune = "122.8000", .PCL_AutoOff = 5}
        listAirports.Add(apt)
        bXmit_COM1 = False
        Dim f As New MainPanel
        ' Frequencies arrive as BCD with the leading 1 dropped: &H2280 gives "122.80", &H350500
        ' gives "350.500", and &H700 gives "0700". NAV1 is a plain Double, so 110.5 gives
        ' "110.50".
        f.Process_Freq(New OtherData With {.Freq_COM1 = &H2280, .Freq_COM2 = &H2150, .Freq_NAV1 = 110.5, .Freq_ADF1 = &H350500, .Freq_ADF2 = &H400000, .Code_Trans = &H700})
        Assert.Equal({"122.80", "121.50", "110.50", "350.500", "0700"}, {sFreq_COM1, sFreq_COM2, sFreq_NAV1, sFreq_ADF1, sCode_TRANS})
        Assert.Equal(-1, apt.PCL_On)                                           'Tuned but not transmitting
        bXmit_COM1 = True
        ' Same tuning with COM1 transmitting, so PCL_On takes AutoOff, 5.
        f.Process_Freq(New OtherData With {.Freq_COM1 = &H2280, .Freq_COM2 = &H2150, .Freq_ADF1 = &H350500, .Freq_ADF2 = &H400000})
        ' Reset because bXmit_COM1 is a global other tests read.
        bXmit_COM1 = False
        Assert.Equal(5, apt.PCL_On)
    End Sub

    <Fact>
    Public Sub ProcessLocalTime_OpensInclusive_PCLCountsDownToOff()
        ' PCL_On 1 means one minute of pilot-controlled lighting is left.
        Dim apt As New Airport With {.Opens = 360, .Closes = 1320, .PCL_On = 1}
        listAirports.Add(apt)
        Dim f As New MainPanel
        ' 1320 equals Closes, yet the airport stays open, so closing time is inclusive. The one
        ' remaining PCL minute runs out, leaving -1.
        f.Process_LocalTime(1320)
        Assert.True(apt.Open)
        Assert.Equal(-1, apt.PCL_On)
        f.Process_LocalTime(1321)
        Assert.False(apt.Open)
    End Sub

    <Fact>
    Public Sub GetSimObjects_GroupsByModelType()
        WriteAirport("GRP", "40.0", "", String.Format(SO_XML, "09", "approach", "40.0", "0F", "False", "Strobe", "STROBE_T") &
                String.Format(SO_XML, "09", "papi", "40.0", "0F", "False", "Unknown", "NOSUCH") &
                String.Format(SO_XML, "09", "approach", "40.0", "0F", "False", "App", "APPROACH"))
        ' Called without a window, so it reads every XML file present: KTST and FAR from the
        ' constructor plus GRP.
        GetSimObjects()
        ' 3 from the constructor plus 3 here, less the NOSUCH type, gives 5.
        Assert.Equal(5, listSimObjects.Count)                                  'NOSUCH dropped
        Assert.Equal("App", listSimObjects(iSimObjects_Approach_Start).Title)
        Assert.Equal(iSimObjects_Approach_Start, iSimObjects_Approach_End)
        Assert.Equal("Strobe", listSimObjects(iSimObjects_Strobe_Start).Title)
        ' The Omni range spans three entries: the three EDGE lights at KTST and FAR.
        Assert.Equal(iSimObjects_Omni_Start + 2, iSimObjects_Omni_End)
    End Sub

End Class
