Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports SYRARIX

''' <summary>
''' The link to the simulator, through the simulator stand-ins' state file (SIMSTUB_STATE).
''' </summary>
<Collection("SYRARIX")>
Public Class SimLinkTests
    Implements IDisposable

    ''' <summary>
    ''' These are the state-file lines, joined by "|" (SetState splits them). The aircraft starts at
    ''' 47.45, -122.31, heading 0, with indicated altitude equal to ground altitude, and not paused.
    ''' Tests make variants with Replace, for example "True=0" → "True=90" to turn the aircraft
    ''' east.
    ''' </summary>
    Private Const STATE As String = "Simulator=P3D|Plane Latitude=47.45|Plane Longitude=-122.31|Plane Heading Degrees True=0|Indicated Altitude=130|Ground Altitude=130|Pause=0"

    Private ReadOnly StateFile As String = Path.Combine(Path.GetTempPath(), "syrarix_simlink_state.txt")

    ' The simulator is there from now on. The state is replaced in one step (rename), as the running
    ' program reads it every 100 ms.
    Private Sub SetState(sLines As String)
        ' One key=value pair goes on each line of a .new file, which is then swapped in.
        File.WriteAllLines(StateFile & ".new", sLines.Split("|"c))
        ' File.Replace needs the target to exist, so the first write renames the file with Move
        ' instead. No backup file is kept.
        If File.Exists(StateFile) Then File.Replace(StateFile & ".new", StateFile, Nothing) Else File.Move(StateFile & ".new", StateFile)
        ' The variable is set only after the file is in place.
        Environment.SetEnvironmentVariable("SIMSTUB_STATE", StateFile)
    End Sub

    ''' <summary>
    ''' The variables are cleared after each test, so a later test starts with no simulator and no
    ''' log unless it sets them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("SIMSTUB_STATE", Nothing)
        Environment.SetEnvironmentVariable("SIMSTUB_LOG", Nothing)
    End Sub

    ''' <summary>
    ''' This reads the state file as it stands, including positions the program has written into it
    ''' after a slew. The invariant culture makes "47.45" parse the same under any locale. A missing
    ''' key gives NaN, which Near never accepts, so a WaitFor on it keeps waiting.
    ''' </summary>
    Private Function StateValue(sKey As String) As Double
        For Each s As String In File.ReadAllLines(StateFile)
            If s.StartsWith(sKey & "=") Then Return Double.Parse(s.Substring(sKey.Length + 1), CultureInfo.InvariantCulture)
        Next
        Return Double.NaN
    End Function

    ''' <summary>
    ''' 1e-7° of latitude is about 1.1 cm (1e-7 × 111195 m).
    ''' </summary>
    Private Shared Function Near(a As Double, b As Double) As Boolean
        Return Math.Abs(a - b) < 0.0000001
    End Function

    ''' <summary>
    ''' The condition is tried up to 100 times, 100 ms apart (about 10 s). It is evaluated on the UI
    ''' thread, where the program updates Common and the controls. False is returned rather than
    ''' thrown, so the caller's Assert.True reports the failure.
    ''' </summary>
    Private Function WaitFor(cond As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 100
            Dim b As Boolean
            TestEnv.OnUI(Sub() b = cond())
            If b Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Closing and then asking for MainPanel starts a new window on a new thread. Its start-up
    ''' reads SIMSTUB_STATE afresh.
    ''' </summary>
    Private Sub Restart()
        TestEnv.CloseMainPanel()
        TestEnv.MainPanel()
    End Sub

    ' A mouse press on a slew button, as the control raises it.
    Private Sub PressSlew(btn As Button)
        ' The position is taken before the press. Waiting for it to change makes each press take
        ' effect before the next one.
        Dim nLat As Double = Common.nSim_Lat, nLon As Double = Common.nSim_Lon
        TestEnv.OnUI(Sub() TestEnv.Raise(btn, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)))
        Assert.True(WaitFor(Function() Common.nSim_Lat <> nLat Or Common.nSim_Lon <> nLon))
    End Sub

    <Fact>
    Public Sub Start_ConnectsAndDrawsUserAC()
        SetState(STATE)
        Restart()
        Dim frm As MainPanel = TestEnv.MainPanel()
        Assert.True(WaitFor(Function() Near(Common.nSim_Lat, 47.45) And Near(Common.nSim_Lon, -122.31) And frm.Text.EndsWith("[Connected to P3D via FSUIPC.]")))
        ' after the first second the view is around the aircraft, which is drawn inside the map
        Assert.True(WaitFor(Function() Common.nSim_X > 0 And Common.nSim_X < frm.pbData.Width And Common.nSim_Y > 0 And Common.nSim_Y < frm.pbData.Height))
        TestEnv.OnUI(Sub() Assert.True(frm.btnSlewN.Enabled And frm.gbSlewSpeed.Enabled))
    End Sub

    <Fact>
    Public Sub NoSimulator_StartSaysSo_LostSimulator_ClosesAndReconnects()
        ' With no state file named, the restarted program finds no simulator.
        Environment.SetEnvironmentVariable("SIMSTUB_STATE", Nothing)
        Restart()
        Dim frm As MainPanel = TestEnv.MainPanel()
        Assert.True(WaitFor(Function() frm.Text.EndsWith("[FlightSim not running]") And Not frm.btnSlewN.Enabled))
        Assert.False(Communications.bConnected)

        ' the simulator comes, then goes mid-run
        SetState(STATE)
        Assert.True(WaitFor(Function() Communications.bConnected And frm.btnSlewN.Enabled))
        ' Deleting the state file is the simulator going away mid-run.
        File.Delete(StateFile)
        Assert.True(WaitFor(Function() frm.Text.EndsWith("[FlightSim not running]") And Not frm.btnSlewN.Enabled))
    End Sub

    <Fact>
    Public Sub SlewNorth_ThreeMediumSteps_MovesAndPauses()
        SetState(STATE)
        Dim frm As MainPanel = TestEnv.MainPanel()
        Assert.True(WaitFor(Function() Near(Common.nSim_Lat, 47.45) And Communications.bConnected))
        TestEnv.OnUI(Sub()
                         frm.rbSlew_Medium.PerformClick()
                         frm.rbHdgRef_Cardinal.PerformClick()
                         ' Raising the click on the ticked box unticks it, so every slew here ends
                         ' paused.
                         If frm.chkNoPauseAfterSlew.Checked Then TestEnv.Raise(frm.chkNoPauseAfterSlew, "OnClick", EventArgs.Empty)
                     End Sub)
        For i As Integer = 1 To 3
            PressSlew(frm.btnSlewN)
        Next
        ' 3 x 3 m north (on a 6371 km earth), same longitude, paused
        Assert.Equal(9.0, (StateValue("Plane Latitude") - 47.45) * Math.PI / 180.0 * 6371000.0, 1)
        Assert.Equal(-122.31, StateValue("Plane Longitude"), 7)
        Assert.Equal(1.0, StateValue("Pause"))
    End Sub

    <Fact>
    Public Sub SlewRelativeToHeading_NoPause()
        SetState(STATE.Replace("True=0", "True=90"))
        Dim frm As MainPanel = TestEnv.MainPanel()
        ' The heading of 90 must be read before the slew, since the relative slew is based on it.
        Assert.True(WaitFor(Function() Near(Common.nSim_Hdg, 90) And Near(Common.nSim_Lat, 47.45) And Communications.bConnected))
        TestEnv.OnUI(Sub()
                         frm.rbSlew_Fast.PerformClick()
                         frm.rbHdgRef_AC.PerformClick()
                         ' Raising the click on the unticked box ticks it, so this slew does not
                         ' pause.
                         If Not frm.chkNoPauseAfterSlew.Checked Then TestEnv.Raise(frm.chkNoPauseAfterSlew, "OnClick", EventArgs.Empty)
                     End Sub)
        PressSlew(frm.btnSlewN)
        ' "N" with the aircraft heading 90 is 30 m east
        Assert.Equal(47.45, StateValue("Plane Latitude"), 6)
        ' East motion shrinks by cos(lat): 30 m at 47.45° is Δlon ≈ 30 / (111195 × 0.676) ≈
        ' 3.99e-4°.
        Assert.Equal(30.0, (StateValue("Plane Longitude") + 122.31) * Math.PI / 180.0 * 6371000.0 * Math.Cos(47.45 * Math.PI / 180.0), 1)
        Assert.Equal(0.0, StateValue("Pause"))
    End Sub

    <Fact>
    Public Sub RepositionAC_SavedInIni_MovesACToAirportWhenLoaded()
        ' The ini is copied aside and restored in Finally, because every close of the window
        ' writes it.
        Dim sIni As String = Path.Combine(TestEnv.StartupPath, "EVMEREX.ini")
        Dim sFolder As String = Path.Combine(TestEnv.StartupPath, "Projects", "SL_POSN1")
        Dim frm As MainPanel = TestEnv.MainPanel()
        File.Copy(sIni, sIni & ".keep", True)
        Directory.CreateDirectory(sFolder)
        Try
            ' ticked, with a last project on the tests' airport (reference point 47.5, -122.3 at 100 m)
            TestEnv.OnUI(Sub()
                             ' A ticked item is clicked twice and an unticked one once, so the
                             ' option always ends ticked.
                             If frm.mnuOptions_RepositionAC.Checked Then frm.mnuOptions_RepositionAC.PerformClick()
                             frm.mnuOptions_RepositionAC.PerformClick()
                             ' The restart's close writes these values to the ini, so the new
                             ' start opens SL_POSN1 on XTST.
                             Common.sProject_ID = "SL_POSN1"
                             Common.sPath_Airport_Ref = ProjectTests.AirportFile()
                             Common.sProject_ICAO = "XTST"
                         End Sub)
            SetState(STATE)
            Restart()
            Assert.Contains("Reposition A/C when Data Loaded=True", File.ReadAllLines(sIni))
            TestEnv.OnUI(Sub() Assert.True(TestEnv.MainPanel().mnuOptions_RepositionAC.Checked And TestEnv.MainPanel().bPosnACatStartup))
            ' at start the aircraft goes to the airport
            Assert.True(WaitFor(Function() Near(StateValue("Plane Latitude"), 47.5) And Near(StateValue("Plane Longitude"), -122.3)))
            ' The aircraft is placed at the reference point's 100 m.
            Assert.Equal(100.0, StateValue("Indicated Altitude"), 3)
            ' and again, its heading kept, when the airport file is typed into the Project menu
            SetState(STATE.Replace("True=0", "True=90"))
            Assert.True(WaitFor(Function() Near(Common.nSim_Hdg, 90)))
            TestEnv.OnUI(Sub()
                             TestEnv.Raise(TestEnv.MainPanel().mnuProject_GetAirportData, "OnMouseEnter", EventArgs.Empty)
                             TestEnv.MainPanel().tbFileAP.Text = ""    'the box shows this same file: typed anew
                             TestEnv.MainPanel().tbFileAP.Text = ProjectTests.AirportFile()
                         End Sub)
            ' There is no WaitFor here. The move must already be written to the state file when
            ' the text-change UI call returns.
            Assert.True(Near(StateValue("Plane Latitude"), 47.5) And Near(StateValue("Plane Longitude"), -122.3))
            Assert.Equal(90.0, StateValue("Plane Heading Degrees True"), 3)
        Finally
            ' The window is closed before the ini is put back. A later close would otherwise write
            ' over the restored file.
            TestEnv.CloseMainPanel()
            File.Copy(sIni & ".keep", sIni, True) : File.Delete(sIni & ".keep")
            Directory.Delete(sFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub SimConnectPath_PositionByWindowMessage_ClosedAtEnd()
        Dim sLog As String = Path.Combine(Path.GetTempPath(), "syrarix_tests_simlog.txt")
        ' The log is emptied, so only this run's lines are in it.
        File.WriteAllText(sLog, "")
        Environment.SetEnvironmentVariable("SIMSTUB_LOG", sLog)
        ' a simulator without FSUIPC, found by its window title
        SetState(STATE & "|FSUIPC=0|Window=Lockheed Martin" & ChrW(174) & " Prepar3D" & ChrW(174) & " v4")
        Restart()
        Dim frm As MainPanel = TestEnv.MainPanel()
        Assert.True(WaitFor(Function() Near(Common.nSim_Lat, 47.45) And frm.Text.EndsWith("[Connected to P3D via SimConnect.]")))
        TestEnv.CloseMainPanel()
        ' Closing the window must write CLOSE to the log, showing that the connection is closed at
        ' the end.
        Assert.Contains("CLOSE", File.ReadAllLines(sLog))
    End Sub

End Class
