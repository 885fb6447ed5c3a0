Imports System.Drawing
Imports System.Windows.Forms
Imports SYRARIX

''' <summary>
''' The map of the main window (MainPanel.Map.vb) on the made-up airport data/XTST.xml: runway 18
''' at 47.5 N 122.3 W, taxiway A east of it with spur B (18 m wide) to the apron.
''' </summary>
<Collection("SYRARIX")>
Public Class MapTests

    ''' <summary>
    ''' Climbs three folders up from the directory the test assembly runs in, then into data.
    ''' GetFullPath folds the ".." parts, so the same absolute path is both loaded and stored as the
    ''' airport reference.
    ''' </summary>
    Private Shared ReadOnly sXTST As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "XTST.xml"))

    ' The started program with XTST loaded and drawn: runways and wide links shown, the rest off.
    Private Shared Function LoadAirport() As MainPanel
        ' Everything that touches the form or the shared Common settings runs on the UI thread
        ' through TestEnv.OnUI. The view flags are set before ShowViewTicks, so the menu ticks
        ' start in line with them. A narrow width of 3 leaves spur B (18 m) among the wide links,
        ' which are shown.
        Dim frm As MainPanel = TestEnv.MainPanel()
        TestEnv.OnUI(Sub()
                         Common.bView_Runways = True : Common.bView_Links_Wide = True : Common.bView_Links_Narrow = False
                         Common.bView_Links_Blank = False : Common.bView_Links_Closed = False : Common.bView_Aprons = False
                         Common.bView_DarKBG = False : Common.bView_On4PCL = False
                         Common.nTwy_Width_Narrow = 3
                         frm.ShowViewTicks()
                         ' Asserting the load makes a missing or unreadable XTST.xml fail here,
                         ' not in a later pixel or selection check.
                         Assert.True(AirportSurfaces.GetAirportOutlines(sXTST, "XTST"))
                         Common.sPath_Airport_Ref = sXTST
                         DisplayData.Init_DataView(True, True)
                     End Sub)
        Return frm
    End Function

    ''' <summary>
    ''' Converts latitude and longitude to a pixel in pbData. x grows east from nLon_Orig and y
    ''' grows south from nLat_Orig. For example, a point 1/nInc_Lon degrees east of the origin and
    ''' at its latitude gives (1, 0).
    ''' </summary>
    Private Shared Function Px(nLat As Double, nLon As Double) As Point
        Return New Point(CInt((nLon - DisplayData.nLon_Orig) * DisplayData.nInc_Lon), CInt((DisplayData.nLat_Orig - nLat) * DisplayData.nInc_Lat))
    End Function

    ''' <summary>
    ''' A left-button press with a click count of 1 and no wheel delta, at the given pixel.
    ''' </summary>
    Private Shared Function Mouse(x As Integer, y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    <Fact>
    Public Sub ViewToggles_RedrawTheMap()
        Dim frm As MainPanel = LoadAirport()
        TestEnv.OnUI(Sub()
                         ' -122.29325 lies east of the runway at -122.3, on the apron. Aprons
                         ' start hidden, so this pixel first shows the background colour.
                         Dim ptApron As Point = Px(47.5, -122.29325)
                         ' The background bitmap is read again on each call, so every check sees
                         ' the image redrawn by the latest click.
                         Dim pixel As Func(Of Point, Integer) = Function(pt) CType(frm.pbData.BackgroundImage, Bitmap).GetPixel(pt.X, pt.Y).ToArgb
                         Assert.Equal(Common.colorBG.ToArgb, pixel(ptApron))
                         frm.mnuView_Aprons.PerformClick()
                         Assert.True(Common.bView_Aprons)
                         Assert.Equal(DisplayData.colorApron.ToArgb, pixel(ptApron))
                         frm.mnuView_DarkBG.PerformClick()
                         ' Pixel (2, 2) samples the background. It is black with the dark
                         ' background on, and the picture box's BackColor once that is toggled off
                         ' again.
                         Assert.Equal(Color.Black.ToArgb, pixel(New Point(2, 2)))
                         Assert.Equal(DisplayData.colorApron_Dark.ToArgb, pixel(ptApron))
                         frm.mnuView_DarkBG.PerformClick()
                         Assert.Equal(frm.pbData.BackColor.ToArgb, pixel(New Point(2, 2)))
                     End Sub)
    End Sub

    <Fact>
    Public Sub ViewTicks_FollowAndSaveProjectIni()
        Dim frm As MainPanel = LoadAirport()
        ' A throwaway project folder under the program's startup path, holding only the two view
        ' keys written below.
        Dim sDir As String = Path.Combine(TestEnv.StartupPath, "Projects", "MAPTEST")
        Directory.CreateDirectory(sDir)
        ' The file turns taxiways off even though LoadAirport turned wide links on. So the
        ' unticked wide-links item proves the ticks follow the ini.
        File.WriteAllLines(Path.Combine(sDir, "Project.ini"), {"View Taxiway On=False", "View Aprons On=True"})
        Try
            TestEnv.OnUI(Sub()
                             Common.sProject_ID = "MAPTEST"
                             Assert.True(Initialization.GetProjectINI())
                             Assert.False(frm.mnuView_Links_Wide.Checked)
                             Assert.True(frm.mnuView_Aprons.Checked)
                             ' The click turns wide links back on. Saving must then write "View
                             ' Taxiway On=True" over the False read from the file.
                             frm.mnuView_Links_Wide.PerformClick()
                             Initialization.SaveProjectINI(True)
                         End Sub)
            Assert.Contains("View Taxiway On=True", File.ReadAllLines(Path.Combine(sDir, "Project.ini")))
        Finally
            ' Clears the project ID on the UI thread before the folder it names is deleted.
            TestEnv.OnUI(Sub() Common.sProject_ID = "")
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub NarrowWidth_RebuildsTaxiways_RefusesNonNumber()
        Dim frm As MainPanel = LoadAirport()
        ' not a number: a message, the width and the box stay as they were
        frm.BeginInvoke(Sub()
                            ' BeginInvoke is used instead of OnUI because the refusal shows a
                            ' modal box that would block until answered.
                            frm.tbSetNarrow.Text = "abc"
                            Raise(frm.tbSetNarrow, "OnLostFocus", EventArgs.Empty)
                        End Sub)
        ' Polls OpenForms for any form other than the main window, every 100 ms, for up to 100
        ' tries (10 s). OnUI still runs while the modal box pumps messages.
        Dim msg As Form = Nothing
        For i As Integer = 1 To 100
            TestEnv.OnUI(Sub() msg = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot frm))
            If msg IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.NotNull(msg)
        TestEnv.OnUI(Sub() msg.Close())
        TestEnv.OnUI(Sub()
                         Assert.Equal(3.0, Common.nTwy_Width_Narrow)
                         Assert.Equal("3", frm.tbSetNarrow.Text)
                         ' 20 m: spur B (18 m) is rebuilt as a narrow link
                         frm.tbSetNarrow.Text = "20"
                         ' Applying the width through the drop-down's closing and through the
                         ' box's lost focus are two separate paths. This test drives both.
                         Raise(frm.mnuView_SetNarrow, "OnDropDownClosed", EventArgs.Empty)    ' as under Mono
                         Assert.Equal(20.0, Common.nTwy_Width_Narrow)
                         ' At 20 m, spur B's 18 m is below the narrow width, so exactly one
                         ' surface is rebuilt as TAXI_NARROW. Back at 3 m, none is.
                         Assert.Equal(1, Common.listSurfaces.Where(Function(s) s.Type = Definitions.SurfaceType.TAXI_NARROW).Count)
                         ' drawn from its corners, at the path width, with Links - Narrow on
                         DisplayData.Zoom(True, 3, False)
                         frm.mnuView_Links_Narrow.PerformClick()
                         ' -122.29615 lies between the runway (-122.3) and the apron (-122.29325),
                         ' on spur B. It is sampled only after Links - Narrow is ticked.
                         Dim pt As Point = Px(47.5, -122.29615)
                         Assert.Equal(DisplayData.colorSurface.ToArgb, CType(frm.pbData.BackgroundImage, Bitmap).GetPixel(pt.X, pt.Y).ToArgb)
                         frm.tbSetNarrow.Text = "3"
                         Raise(frm.tbSetNarrow, "OnLostFocus", EventArgs.Empty)
                         Assert.Equal(0, Common.listSurfaces.Where(Function(s) s.Type = Definitions.SurfaceType.TAXI_NARROW).Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ZoomButtons_RepeatWhileHeld_InThenOutSameScale()
        Dim frm As MainPanel = LoadAirport()
        ' The starting nInc_Lat is kept, to prove that zooming out the same number of steps
        ' restores the exact scale.
        Dim nInc As Double, nCount As Integer
        TestEnv.OnUI(Sub()
                         nInc = DisplayData.nInc_Lat
                         Raise(frm.btnZoomIn, "OnMouseDown", Mouse(5, 5))
                     End Sub)
        ' 800 ms of holding lets the repeat timer fire more than once. nTimedZoomCount reports how
        ' many steps it took.
        Threading.Thread.Sleep(800)     ' held: tmrZoom repeats
        TestEnv.OnUI(Sub()
                         Raise(frm.btnZoomIn, "OnMouseUp", Mouse(5, 5))
                         nCount = frm.nTimedZoomCount
                         Assert.True(nCount > 1)
                         ' Each step multiplies the zoom by 1.5, so 3 steps give 3.375. The loop
                         ' below presses and releases Zoom Out once per step, back to 1.
                         Assert.Equal(1.5 ^ nCount, DisplayData.nZoom, 6)
                         For i As Integer = 1 To nCount
                             Raise(frm.btnZoomOut, "OnMouseDown", Mouse(5, 5))
                             Raise(frm.btnZoomOut, "OnMouseUp", Mouse(5, 5))
                         Next
                         Assert.Equal(1.0, DisplayData.nZoom, 9)
                         Assert.Equal(nInc, DisplayData.nInc_Lat, 6)
                     End Sub)
    End Sub

    <Fact>
    Public Sub MapClick_SelectsRunway_NotWhenHidden()
        Dim frm As MainPanel = LoadAirport()
        TestEnv.OnUI(Sub()
                         ' The runway's own position, 47.5 N 122.3 W.
                         Dim pt As Point = Px(47.5, -122.3)
                         Dim iRwy As Integer = Common.listSurfaces.FindIndex(Function(s) s.Type = Definitions.SurfaceType.RUNWAY)
                         Raise(frm.pbData, "OnMouseDown", Mouse(pt.X, pt.Y))
                         Raise(frm.pbData, "OnMouseUp", Mouse(pt.X, pt.Y))
                         ' A selection shows both as the surface index in iSurface_Selected and as
                         ' the Selected bit on the runway's first segment.
                         Assert.Equal(iRwy, Common.iSurface_Selected)
                         Assert.True((Common.listSurfaces(iRwy).Segments(0).Flags And Definitions.SegmentFlag.Selected) <> 0)
                         ' runways hidden: the same click selects nothing
                         frm.mnuView_Runways.PerformClick()
                         Raise(frm.pbData, "OnMouseDown", Mouse(pt.X, pt.Y))
                         Raise(frm.pbData, "OnMouseUp", Mouse(pt.X, pt.Y))
                         Assert.Equal(-1, Common.iSurface_Selected)
                         Assert.Equal(0, Common.listSurfaces(iRwy).Segments(0).Flags And Definitions.SegmentFlag.Selected)
                     End Sub)
    End Sub

    <Fact>
    Public Sub MapDrag_PansPastBreakout_CursorReadout()
        Dim frm As MainPanel = LoadAirport()
        TestEnv.OnUI(Sub()
                         Dim nLat As Double = DisplayData.nLat_Ctr, nLon As Double = DisplayData.nLon_Ctr
                         Raise(frm.pbData, "OnMouseMove", Mouse(300, 200))
                         ' With no button held, a move only updates the readout. Pixel row 200
                         ' lies 200/nInc_Lat degrees south of nLat_Orig.
                         Assert.Contains(Geography.FormatPos(DisplayData.nLat_Orig - 200 / DisplayData.nInc_Lat, Common.sUnits_Posn, True), frm.lblCursor.Text)
                         Raise(frm.pbData, "OnMouseDown", Mouse(300, 200))
                         ' A 2-pixel move in each direction stays inside the breakout, so no pan
                         ' starts yet.
                         Raise(frm.pbData, "OnMouseMove", Mouse(302, 202))      ' within the breakout: a click
                         ' MouseButtons.None stands for a button released while another window
                         ' held the mouse. The move must not pan.
                         Raise(frm.pbData, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 200, 250, 0))  ' no button held (a message box took the mouse-up): no pan
                         Assert.Equal(nLon, DisplayData.nLon_Ctr)
                         ' The drag from (300, 200) to (200, 250) is 100 px left and 50 px down.
                         ' The centre moves 100/nInc_Lon degrees east and 50/nInc_Lat degrees
                         ' north, opposite to the mouse.
                         Raise(frm.pbData, "OnMouseMove", Mouse(200, 250))
                         Raise(frm.pbData, "OnMouseUp", Mouse(200, 250))
                         Assert.Equal(nLon + 100 / DisplayData.nInc_Lon, DisplayData.nLon_Ctr, 9)
                         Assert.Equal(nLat + 50 / DisplayData.nInc_Lat, DisplayData.nLat_Ctr, 9)
                         Assert.False(frm.bDrag)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Resize_MapTakesTheChange_SameSizeSameLayout()
        ' Only the layout is checked here, so no airport is loaded.
        Dim frm As MainPanel = TestEnv.MainPanel()
        TestEnv.OnUI(Sub()
                         ' right and bottom edges: the displayed area's text (and width) follows the view
                         Dim layout As Func(Of Point()) = Function() frm.Controls.Cast(Of Control).Select(Function(c) New Point(c.Right, c.Bottom)).ToArray
                         Dim sz As Size = frm.Size, before As Point() = layout()
                         ' Shrinks the window by 102 × 73 px. The displayed-area label must still
                         ' end left of the Undo button.
                         frm.Size = New Size(sz.Width - 102, sz.Height - 73)
                         Assert.True(frm.lblDisplayedArea.Right < frm.btnUndo.Left)
                         frm.Size = sz
                         ' Assert.Equal compares the arrays element by element, so every control
                         ' must return to exactly where it was.
                         Assert.Equal(before, layout())
                     End Sub)
    End Sub

    <Fact>
    Public Sub ScrollBar_PansTheMap()
        Dim frm As MainPanel = LoadAirport()
        TestEnv.OnUI(Sub()
                         ' Zooming in makes the map larger than the view, so the vertical bar is
                         ' shown, as a child of pbData.
                         DisplayData.Zoom(True, 3, False)
                         Assert.Same(frm.pbData, frm.sb_V.Parent)
                         Assert.True(frm.sb_V.Visible)
                         Dim nLat As Double = DisplayData.nLat_Ctr
                         ' A 10-step increment moves the centre 10/nInc_Lat degrees south.
                         ' EndScroll at the current value must leave it there.
                         Raise(frm.sb_V, "OnScroll", New ScrollEventArgs(ScrollEventType.SmallIncrement, frm.sb_V.Value + 10))
                         Assert.Equal(nLat - 10 / DisplayData.nInc_Lat, DisplayData.nLat_Ctr, 9)
                         Raise(frm.sb_V, "OnScroll", New ScrollEventArgs(ScrollEventType.EndScroll, frm.sb_V.Value))
                         Assert.Equal(nLat - 10 / DisplayData.nInc_Lat, DisplayData.nLat_Ctr, 9)
                     End Sub)
    End Sub

End Class
