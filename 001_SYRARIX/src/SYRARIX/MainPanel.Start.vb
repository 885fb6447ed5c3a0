Namespace SYRARIX
Partial Public Class MainPanel

#Region "Form start, close, size"
    Private Const MAP_MARGIN_RIGHT As Integer = 173    'client width less the map's right edge, as designed
    Private Const MAP_MARGIN_BOTTOM As Integer = 40
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Program start: settings, lists, simulator versions, project, view, sim link
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        sDecSep = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        colorBG = pbData.BackColor
        lbFileSelect.Visible = False

        InitializeSystem()
        ShowViewTicks()    'the view and narrow width as read
        lblGroundElev_Units.Text = "   " & sUnits_Elev & "."
        If rectForm.Width > 0 And rectForm.Height > 0 Then Me.Bounds = rectForm
        ' the slew options as saved
        rbSlew_Fast.Checked = (nSlewDistInc = SLEW_FAST)
        rbSlew_Medium.Checked = (nSlewDistInc = SLEW_MEDIUM)
        rbSlew_Slow.Checked = (nSlewDistInc = SLEW_SLOW)
        rbSlew_Nudge.Checked = (nSlewDistInc = SLEW_NUDGE)
        rbHdgRef_AC.Checked = bSlewMode_Hdg
        rbHdgRef_Cardinal.Checked = Not bSlewMode_Hdg
        chkNoPauseAfterSlew.Checked = Not bPauseAfterSlew
        mnuOptions_RepositionAC.Checked = bPosnACatStartup

        sPath_Projects = Application.StartupPath & "\Projects"
        sPath_ProjectFolder = sPath_Projects & "\" & sProject_ID
        sPath_BaseModels = Application.StartupPath & "\BaseModels"
        sPath_BaseModels_FS9 = sPath_BaseModels & "\FS9"
        sPath_BaseModels_FSX = sPath_BaseModels & "\FSX"
        sPath_BaseModels_P3D = sPath_BaseModels & "\P3D"
        sPath_BaseModels_Textures = sPath_BaseModels & "\Textures"

        If Not MakeColorsList() Then MsgBox("Unable to read ""Colors.txt""")
        If Not MakeModelsList() Then MsgBox("Unable to read ""Lights.txt""")
        FillStripType()
        Initialize_OpCodes()
        FindFSVersions(True, True, True, True)

        sTitle = APP_NAME & " " & APP_VERSION
        Me.Text = sTitle
        ' the last project is opened as Select opens it: settings, airport and placed lights
        If sProject_ID <> "" AndAlso FolderExists(sPath_ProjectFolder) Then
            OpenProject(sProject_ID)
        Else
            If sProject_ID <> "" Then GetProjectINI()    'its "Can't read Project Data Folder"
            Init_DataView(True, False)
        End If

        OpenConnectionToSim()

        ' the update check runs once the window is up
        tmrStartup.Interval = 1000
        AddHandler tmrStartup.Tick, AddressOf tmrStartup_Tick
        tmrStartup.Start()
    End Sub

    Private Sub tmrStartup_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        tmrStartup.Stop()
        ' with the simulator's first positions in, a view without data is set around the user aircraft
        If bConnected Then Init_DataView(True, False)
        If bConnected And listSurfaces.Count > 0 Then PosnACatAirport()    'the airport loaded at start, now that the heading is known
        If bGenReleaseUpdates Or bDevelopmentUpdates Then CheckForUpdate(True, False, bGenReleaseUpdates, bDevelopmentUpdates)
        bStartup = False
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        tmrStartup.Stop()
        SaveSystemINI()
        If sProject_ID <> "" Then SaveProjectINI(False)
        If bConnected Then CloseConnection("")
        StopTimer()
        MakeLibrary.CloseDialog()
    End Sub

    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Minimized Then Exit Sub
        If Me.WindowState = FormWindowState.Normal Then rectForm = Me.Bounds

        ' the map takes up the change of size; the controls right of and below it move with the edges
        Dim dx As Integer = ClientSize.Width - MAP_MARGIN_RIGHT - pbData.Right
        Dim dy As Integer = ClientSize.Height - MAP_MARGIN_BOTTOM - pbData.Bottom
        If dx = 0 And dy = 0 Or pbData.Width + dx < 100 Or pbData.Height + dy < 100 Then Exit Sub
        ' which controls move is taken once, from the layout as designed, so a size always gives the same layout;
        ' the displayed area keeps its right edge (DisplayArea), so it moves with the map's right edge
        Static ctlsRight() As Control = Controls.Cast(Of Control).Where(Function(c) c.Left >= pbData.Right Or c Is lblDisplayedArea).ToArray
        Static ctlsBelow() As Control = Controls.Cast(Of Control).Where(Function(c) c.Bottom > pbData.Bottom).ToArray
        For Each c As Control In ctlsRight : c.Left += dx : Next
        For Each c As Control In ctlsBelow : c.Top += dy : Next
        pbData.Size = New Size(pbData.Width + dx, pbData.Height + dy)
        If nInc_Lat <> 0 Then CalcScalingFactors(True) : DisplayArea()
    End Sub

    Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Me.WindowState = FormWindowState.Normal Then rectForm = Me.Bounds
        If nInc_Lat <> 0 Then DrawData()
    End Sub
#End Region

#Region "Members the modules call"
    Friend ReadOnly Property Minimized As Boolean
        Get
            Return Me.WindowState = FormWindowState.Minimized
        End Get
    End Property

    ''' <summary>
    ''' Shows the size of the area in view, in the distance units.
    ''' </summary>
    Friend Sub DisplayArea()
        If nInc_X = 0 Or nInc_Y = 0 Then Exit Sub
        Dim nRight As Integer = lblDisplayedArea.Right    'the label grows to the left
        lblDisplayedArea.Text = "Displayed Area: " & (pbData.Width / nInc_X / k2M_Dist).ToString("#,0") & " x " &
            (pbData.Height / nInc_Y / k2M_Dist).ToString("#,0") & " " & sUnits_Dist
        lblDisplayedArea.Left = nRight - lblDisplayedArea.Width
    End Sub

    ''' <summary>
    ''' Shows the position under the cursor (ptCursor, in map pixels).
    ''' </summary>
    Friend Sub CursorPos()
        If nInc_Lat = 0 Or nInc_Lon = 0 Then Exit Sub
        lblCursor.Text = "Cursor Pos'n: " & FormatPos(nLat_Orig - ptCursor.Y / nInc_Lat, sUnits_Posn, True) & "  " &
            FormatPos(nLon_Orig + ptCursor.X / nInc_Lon, sUnits_Posn, False)
    End Sub

    ''' <summary>
    ''' The slew, heading and elevation controls work only with a simulator connected.
    ''' </summary>
    Friend Sub EnableControls_Sim()
        For Each c As Control In {btnSlewN, btnSlewS, btnSlewE, btnSlewW, gbSlewSpeed, gbHdgRef, chkNoPauseAfterSlew, lblSlew, tbGroundElev, lblGroundElev, lblGroundElev_Units}
            c.Enabled = bConnected
        Next
        cmnuCenterOnAC.Enabled = bConnected
        cmnuACtoMouse.Enabled = bConnected
    End Sub

    ''' <summary>
    ''' The user aircraft's position from the simulator: kept, shown and drawn on the map.
    ''' </summary>
    Friend Sub SimPositionUpdate(nLat As Double, nLon As Double, nElev As Double, nHdg As Double, nAlt As Double)
        nSim_Lat = nLat
        nSim_Lon = nLon
        nSim_GroundElev = nElev
        nSim_Hdg = nHdg
        nSim_Alt = nAlt
        tbGroundElev.Text = (nElev / k2M_Elev).ToString("0")
        ' redrawn when the aircraft moves on the map, also when the view has moved under it
        Dim nX As Integer = CInt((nLon - nLon_Orig) * nInc_Lon)
        Dim nY As Integer = CInt((nLat_Orig - nLat) * nInc_Lat)
        If nX = nSim_X And nY = nSim_Y And nHdg = nPrev_Hdg Then Exit Sub
        nPrev_Hdg = nHdg
        nSim_X = nX
        nSim_Y = nY
        If nInc_Lat <> 0 Then DrawData()
    End Sub

    Friend Sub MakeTitle_Sim()
        Me.Text = sTitle & "  [" & Communications.sTitle_Communications & "]"   'set by the sim link
    End Sub

    Friend Sub LostConnection()
        Communications.sTitle_Communications = "FlightSim not running"
        MakeTitle_Sim()
        nPrev_Hdg = -1    'no heading: the aircraft is drawn again as soon as the simulator is back
        If nInc_Lat <> 0 Then DrawData()
    End Sub
#End Region

End Class
End Namespace
