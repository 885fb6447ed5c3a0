Imports System.Linq
Imports System.Windows.Forms
Imports SYRARIX

' Placing, editing and deleting lights from the map's context menu; undo and redo.
' Everything runs on the started program's UI thread (TestEnv) on the test airport XTST.
<Collection("SYRARIX")>
Public Class LightsTests
    Implements IDisposable
    ''' <summary>
    ''' The program's main form, fetched once per instance; every test drives its context menu
    ''' items, its Undo and Redo buttons and its placing methods through it.
    ''' </summary>
    Private ReadOnly frm As MainPanel
    ''' <summary>
    ''' Holds the three base model folder settings, in the order FS9, FSX, P3D, as they were before
    ''' the constructor pointed them at the temp folder, so Dispose can put each one back.
    ''' </summary>
    Private sPaths() As String
    ''' <summary>
    ''' Fixed reference point: single lights and most lines start here, and Posn measures every
    ''' other test position from it.
    ''' </summary>
    Private ReadOnly posn0 As New Geography.LatLon(47.5, -122.29)

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so this set-up runs before every test and Dispose
    ''' after it; each test therefore starts with no strips, no undo or redo steps and nothing
    ''' captured.
    ''' </summary>
    Public Sub New()
        frm = TestEnv.MainPanel()
        TestEnv.OnUI(Sub()
                         ' Climbs three folders above the test output folder to reach the data
                         ' folder; if the airport fails to load, Assert.True stops the test here.
                         Dim sAirport As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "XTST.xml")
                         Assert.True(GetAirportOutlines(Path.GetFullPath(sAirport), "XTST"))
                         ' as a project's start does: the lighting values, the view on the airport
                         Call New TwyLighting().ExtractParams()
                         Init_DataView(True, True)
                         ' the approach form lists the models found in the base model folders
                         sPaths = {sPath_BaseModels_FS9, sPath_BaseModels_FSX, sPath_BaseModels_P3D}
                         ' These must be set after sPaths has taken the old values; swapping the
                         ' two lines would make Dispose restore the temp path.
                         sPath_BaseModels_FS9 = Path.GetTempPath() : sPath_BaseModels_FSX = Path.GetTempPath() : sPath_BaseModels_P3D = Path.GetTempPath()
                         ' Counts and indexes in the tests, such as listStrips(0) or
                         ' Assert.Empty(listRedo), rely on these lists starting empty.
                         listStrips.Clear() : listUndo.Clear() : listRedo.Clear()
                         ' Nothing under the cursor: the first test's empty-ground case checks the
                         ' menu straight after this.
                         Capture(-1, -1, -1)
                     End Sub)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after each test, restoring the folders from sPaths and emptying the
    ''' lists again so no strip or undo step carries over.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        TestEnv.OnUI(Sub()
                         sPath_BaseModels_FS9 = sPaths(0) : sPath_BaseModels_FSX = sPaths(1) : sPath_BaseModels_P3D = sPaths(2)
                         listStrips.Clear() : listUndo.Clear() : listRedo.Clear()
                     End Sub)
    End Sub

    ''' <summary>Empties tb and leaves it (as a refused entry leaves it), tells whether go is still on, and puts the text back.</summary>
    Private Shared Function GoWhenEmptied(tb As TextBox, go As Button) As Boolean
        ' The text is kept so it can be put back; the caller clicks Go afterwards with the entry
        ' it had.
        Dim sText As String = tb.Text
        ' Raising OnLostFocus makes the form react as if the user had left the empty box, which is
        ' what the Go check below reads.
        tb.Text = "" : TestEnv.Raise(tb, "OnLostFocus", EventArgs.Empty)
        GoWhenEmptied = go.Enabled
        ' Without this restore, Go would stay disabled, and a disabled button's PerformClick does
        ' nothing, so the caller's placing would silently not happen.
        tb.Text = sText : TestEnv.Raise(tb, "OnLostFocus", EventArgs.Empty)
    End Function
    ''' <summary>
    ''' Returns the lowest listSurfaces index for which isWanted holds; First throws if none does,
    ''' so an airport without such a surface fails the test at this call.
    ''' </summary>
    Private Function Surface(isWanted As Func(Of Integer, Boolean)) As Integer
        Return Enumerable.Range(0, listSurfaces.Count).First(isWanted)
    End Function
    Private Function Runway() As Integer
        ' The first surface whose name GetRunway resolves to a runway.
        Return Surface(Function(i) GetRunway(listSurfaces(i).Name) IsNot Nothing)
    End Function
    Private Function Taxiway() As Integer
        ' The runway check makes this disjoint from Runway(): a surface GetRunway resolves is
        ' never returned here, even if IsTwySurface accepts it.
        Return Surface(Function(i) IsTwySurface(i) AndAlso GetRunway(listSurfaces(i).Name) Is Nothing)
    End Function
    Private Function Plc(sModel As String) As Placement
        ' A template placement for the named model; the placing and editing methods take their
        ' model, flags and colour from it.
        Dim p As New Placement With {.ModelIndex = GetModelIndex(sModel), .Flags = 2}
        p.ColorIndex.Add(ColorIndex("White"))
        Return p
    End Function
    Private Function Posn(dist As Double, hdg As Double) As Geography.LatLon
        Dim p As New Geography.LatLon
        ' PositionFromDistAndHeading writes the result into p; for example Posn(100, 90) is the
        ' point 100 along heading 90, due east of posn0.
        Geography.PositionFromDistAndHeading(posn0, dist, hdg, p)
        Return p
    End Function
    Private Function Types() As StripType()
        ' Sorted ascending, so assertions do not depend on the order strips were added; expected
        ' arrays must list the types in the enum's own order.
        Return listStrips.Select(Function(s) CType(s.Type, StripType)).OrderBy(Function(n) n).ToArray
    End Function

    <Fact>
    Public Sub ContextMenu_FitsWhatIsUnderTheCursor()
        TestEnv.OnUI(Sub()
                         ' empty ground: only what needs no selection
                         Assert.True(frm.cmnuPlaceLight.Available And frm.cmnuPlaceLine.Available)
                         ' Available, not Visible, is tested, as it tells whether the item takes
                         ' part in the menu shown.
                         For Each item As ToolStripMenuItem In {frm.cmnuEdge_CL, frm.cmnuApproach, frm.cmnuPAPI_VASI, frm.cmnuEdit_Light, frm.cmnuEdit_Line,
                                                                frm.cmnuInsertLight, frm.cmnuDelete_Light, frm.cmnuDelete_Edge_CL, frm.cmnuEditLinkLighting}
                             Assert.False(item.Available, item.Text)
                         Next
                         ' A runway surface under the cursor: runway-only items appear and the
                         ' link lighting item stays hidden.
                         Capture(Runway(), -1, -1)
                         Assert.True(frm.cmnuEdge_CL.Available And frm.cmnuApproach.Available And frm.cmnuPAPI_VASI.Available And frm.cmnuLightBars.Available)
                         Assert.False(frm.cmnuEditLinkLighting.Available)
                         ' A taxiway surface: link lighting appears and the runway-only approach
                         ' item does not.
                         Capture(Taxiway(), -1, -1)
                         Assert.True(frm.cmnuEdge_CL.Available And frm.cmnuEditLinkLighting.Available)
                         Assert.False(frm.cmnuApproach.Available)
                         ' a light of a line
                         frm.StartLine(Plc("Edge"), posn0, "10") : frm.AddLinePoint(Posn(30, 90)) : frm.EndLine()
                         ' Light 1 of strip 0, the line just drawn, is under the cursor: its edit,
                         ' delete and insert items appear, and placing a new light does not.
                         Capture(-1, 0, 1)
                         Assert.True(frm.cmnuEdit_Light.Available And frm.cmnuDelete_Light.Available And frm.cmnuEdit_Line.Available And frm.cmnuInsertLight.Available)
                         Assert.False(frm.cmnuPlaceLight.Available)
                     End Sub)
    End Sub

    <Fact>
    Public Sub RunwayForm_PlacesEdgeAndCentreLine_AgainReplaces_UndoRedo()
        TestEnv.OnUI(Sub()
                         Capture(Runway(), -1, -1)
                         ' Starts True, so if the dialog callback never ran, the Assert.False
                         ' below fails rather than passing by default.
                         Dim bGoEmpty As Boolean = True
                         ClickWithDialog(Of PlaceRwyLights)(frm.cmnuEdge_CL, Sub(d)
                                                                                 d.rbIntensity_Hi.Checked = True : d.chkCL.Checked = True : d.chkCaution_Edge.Checked = True
                                                                                 ' a centre-line spacing or caution length left empty (as a refused entry leaves it): Place Lights goes off
                                                                                 bGoEmpty = GoWhenEmptied(d.tbSpacing_CL, d.btnGo) Or GoWhenEmptied(d.tbCautionLen, d.btnGo)
                                                                                 d.btnGo.PerformClick()
                                                                             End Sub)
                         Assert.False(bGoEmpty)
                         Assert.Equal({StripType.RWY_EDGE_LEFT, StripType.RWY_EDGE_RIGHT, StripType.RWY_CTRLINE}, Types())
                         ' Each strip must hold more than 10 lights and name the runway surface as
                         ' its SurfaceRef.
                         Assert.All(listStrips, Sub(s) Assert.True(s.Placements.Count > 10 And s.SurfaceRef = listSurfaces(Runway()).Name))
                         ' the preferences' complexity, stored one-based
                         Assert.All(listStrips, Sub(s) Assert.Equal((nRwyLt_Complexity + 1) << 8, s.Flags And StripFlag.COMPLEXITY_MASK))
                         ' no edge light where either connector (XTST's taxiway points 0 and 4) meets the runway, as Fill Gaps is off
                         For Each fLat As Double In {47.494, 47.506}
                             ' Only edge strips are looked at; 0.0001 degrees of latitude is
                             ' roughly 11 m either side of each connector.
                             Assert.DoesNotContain(listStrips.Where(Function(s) s.Type <> StripType.RWY_CTRLINE).SelectMany(Function(s) s.Placements), Function(p) Math.Abs(p.Posn.Lat - fLat) < 0.0001 And p.Posn.Lon > -122.3)
                         Next
                         ' the centre line runs end to end at one spacing, across the centre too
                         Dim cl As List(Of Placement) = listStrips.Single(Function(s) s.Type = StripType.RWY_CTRLINE).Placements, dist, hdg, dist0 As Double
                         ' The first gap sets the spacing; every later gap must match it when both
                         ' are rounded to one decimal place.
                         Geography.CalcDistAndHeading(cl(0).Posn, cl(1).Posn, dist0, hdg, True)
                         For i As Integer = 2 To cl.Count - 1
                             Geography.CalcDistAndHeading(cl(i - 1).Posn, cl(i).Posn, dist, hdg, True)
                             Assert.Equal(dist0, dist, 1)
                         Next
                         ' A copy of the list, so the replacing placement below cannot change what
                         ' first holds.
                         Dim first As List(Of Strip) = listStrips.ToList

                         Capture(Runway(), -1, -1)
                         ClickWithDialog(Of PlaceRwyLights)(frm.cmnuEdge_CL, Sub(d) d.btnGo.PerformClick())
                         Assert.Equal({StripType.RWY_EDGE_LEFT, StripType.RWY_EDGE_RIGHT, StripType.RWY_CTRLINE}, Types())
                         ' No strip of the first placing remains: placing again replaced them all
                         ' rather than adding to them.
                         Assert.Empty(listStrips.Intersect(first))

                         frm.btnUndo.PerformClick()
                         ' The first Undo takes back the replacing placing only; Assert.Equal
                         ' compares element by element, so the restored strips are back in their
                         ' order.
                         Assert.Equal(first, listStrips)
                         frm.btnUndo.PerformClick()
                         Assert.Empty(listStrips)
                         ' With both placings undone no step is left, so Undo goes off.
                         Assert.False(frm.btnUndo.Enabled)
                         frm.btnRedo.PerformClick()
                         Assert.Equal(first, listStrips)
                     End Sub)
    End Sub

    <Fact>
    Public Sub TaxiwayForm_LightsTheRowsChosen()
        TestEnv.OnUI(Sub()
                         ' The link under the taxiway's first segment and its flags as loaded, so
                         ' the end of the test can check that Undo restores them.
                         Dim link As TwyLink = listTwyLinks(listSurfaces(Taxiway()).Segments(0).Index), nFlags As Integer = link.Flags
                         Capture(Taxiway(), -1, -1)
                         ClickWithDialog(Of PlaceTwyLights)(frm.cmnuEdge_CL, Sub(d)
                                                                                 d.chkEdge_Left.Checked = True : d.chkCL.Checked = True
                                                                                 d.tbOffset_CL.Text = "3" : d.rbOffset_CL_L.Checked = True
                                                                                 d.btnGo.PerformClick()
                                                                             End Sub)
                         Assert.Equal({StripType.TWY_EDGE_LEFT, StripType.TWY_CTRLINE}, Types())
                         Assert.All(listStrips, Sub(s) Assert.True(s.Placements.Count > 0 And s.SurfaceRef = listSurfaces(Taxiway()).Name))
                         Assert.All(listStrips, Sub(s) Assert.Equal((nTwyLt_Complexity + 1) << 8, s.Flags And StripFlag.COMPLEXITY_MASK))
                         ' the form opened on the left centre line and placed again: still 3 to the left
                         Capture(Taxiway(), -1, -1)
                         ClickWithDialog(Of PlaceTwyLights)(frm.cmnuEdge_CL, Sub(d)
                                                                                 d.chkEdge_Left.Checked = True : d.chkCL.Checked = True
                                                                                 d.btnGo.PerformClick()
                                                                             End Sub)
                         ' Offset_FromCL is kept as a string; left is negative, compared to three
                         ' decimal places.
                         Assert.Equal(-3.0, GetNumericString(listStrips.Single(Function(s) s.Type = StripType.TWY_CTRLINE).Offset_FromCL), 3)
                         ' This Undo takes back the second placing; the next takes back the first.
                         frm.btnUndo.PerformClick()
                         ' Undo takes back the links' rows with the lights
                         frm.btnUndo.PerformClick()
                         Assert.Empty(listStrips)
                         Assert.Equal(nFlags, link.Flags)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ApproachAndPapiForms_PlaceForTheEnd_DeleteTakesThem_UndoBringsBack()
        TestEnv.OnUI(Sub()
                         ' Collects over every dialog opened below, so a single Go left on after
                         ' emptying fails the final check.
                         Dim bGoEmpty As Boolean = False
                         Dim placeApproach As Action(Of String) = Sub(sConfig)
                                                                      Capture(Runway(), -1, -1)
                                                                      ClickWithDialog(Of PlaceAppLights)(frm.cmnuApproach, Sub(d)
                                                                                                                               d.rbEnd_Pri.Checked = True
                                                                                                                               d.cbConfig.SelectedIndex = d.cbConfig.Items.IndexOf(sConfig)
                                                                                                                               ' a threshold spacing left empty (as a refused entry leaves it): Place Lights goes off
                                                                                                                               bGoEmpty = bGoEmpty Or (d.chkThreshold.Checked And GoWhenEmptied(d.tbThreshold_Spacing_Lights, d.btnGo))
                                                                                                                               ' so too for a width in a crossbar row in use
                                                                                                                               bGoEmpty = bGoEmpty Or (d.chkCrossBars.Checked And d.chkCross300.Checked And GoWhenEmptied(d.tbCross300_Width, d.btnGo))
                                                                                                                               d.btnGo.PerformClick()
                                                                                                                           End Sub)
                                                                  End Sub
                         Dim placePapi As Action(Of Boolean) = Sub(bRight)
                                                                   Capture(Runway(), -1, -1)
                                                                   ClickWithDialog(Of PlacePAPI_VASI)(frm.cmnuPAPI_VASI, Sub(d)
                                                                                                                             d.rbEnd_Pri.Checked = True
                                                                                                                             d.cbConfig.SelectedIndex = d.cbConfig.Items.IndexOf("PAPI-4")
                                                                                                                             d.chkLeft.Checked = True : d.chkRight.Checked = bRight
                                                                                                                             ' so too for an end distance left empty
                                                                                                                             bGoEmpty = bGoEmpty Or GoWhenEmptied(d.tbOffset_FromEnd, d.btnGo)
                                                                                                                             d.btnGo.PerformClick()
                                                                                                                         End Sub)
                                                               End Sub
                         placeApproach("ODALS")
                         Dim strobes As Strip = Assert.Single(listStrips)
                         Assert.Equal(StripType.APP_STROBES, CType(strobes.Type, StripType))
                         ' ODALS gives a single strobe strip of 5 lights.
                         Assert.Equal(5, strobes.Placements.Count)

                         placePapi(False)
                         Assert.Equal({StripType.APP_STROBES, StripType.PV}, Types())

                         Capture(Runway(), -1, -1)
                         ' Deleting the approach leaves the PAPI of the same end.
                         frm.cmnuDelete_Approach.PerformClick()
                         Assert.Equal({StripType.PV}, Types())
                         Capture(Runway(), -1, -1)
                         frm.cmnuDelete_PAPI_VASI.PerformClick()
                         Assert.Empty(listStrips)
                         frm.btnUndo.PerformClick()
                         frm.btnUndo.PerformClick()
                         ' Both Undos done, the very same strobe strip object is back at index 0,
                         ' not a rebuilt one.
                         Assert.Same(strobes, listStrips(0))

                         ' a threshold bar (ALSF2's with its centre light): the runway end's edit with no change gives the same
                         ' bar; so too for the metric CALVERT2 placed over ALSF2's feet
                         For Each sConfig As String In {"ALSF2", "CALVERT2"}
                             placeApproach(sConfig)
                             Dim bar As Strip = listStrips.Single(Function(s) s.Type = StripType.APP_THRESHOLD)
                             ' An odd count means the bar keeps a light at its centre.
                             If sConfig = "ALSF2" Then Assert.Equal(1, bar.Placements.Count Mod 2)
                             ' The bar's first light is under the cursor, so the runway end edit
                             ' works on this end.
                             Capture(-1, listStrips.IndexOf(bar), 0)
                             ClickWithDialog(Of PlaceAppLights)(frm.cmnuEdit_RunwayEnd, Sub(d) d.btnGo.PerformClick())
                             Dim bar2 As Strip = listStrips.Single(Function(s) s.Type = StripType.APP_THRESHOLD)
                             Assert.NotSame(bar, bar2)
                             ' Compared as one string array so a single assertion covers both
                             ' length and light count.
                             Assert.Equal({bar.Length, bar.Placements.Count.ToString}, {bar2.Length, bar2.Placements.Count.ToString})
                         Next
                         ' CALVERT2's three centre line segments each hold their own ten towers
                         Assert.Equal({10, 10, 10}, listStrips.Where(Function(s) s.Type = StripType.CLApproach1 Or s.Type = StripType.CLApproach2 Or s.Type = StripType.CLApproach3).Select(Function(s) s.Placements.Count))
                         ' Checked only now, after every approach and PAPI dialog has added its
                         ' result.
                         Assert.False(bGoEmpty)
                         ' a configuration keeps its own intensity (MALSR Medium), not REIL's High
                         placeApproach("MALSR")
                         ' The mask keeps only the intensity bits, so other flags in the strips do
                         ' not matter; the PAPI strips are left out.
                         Assert.All(listStrips.Where(Function(s) s.Type <> StripType.PV), Sub(s) Assert.Equal(StripFlag.INTENSITY_MED, s.Flags And StripFlag.INTENSITY_MASK))
                         ' a PAPI on both sides: each side's units are white and red, once
                         placePapi(True)
                         ' Each PAPI unit must hold exactly two colour indexes.
                         Assert.All(listStrips.Where(Function(s) s.Type = StripType.PV).SelectMany(Function(s) s.Placements), Sub(p) Assert.Equal(2, p.ColorIndex.Count))
                     End Sub)
    End Sub

    <Fact>
    Public Sub LinkLightingForm_SetsTheLinksLights_UndoTakesBothBack()
        TestEnv.OnUI(Sub()
                         Dim iTwy As Integer = Taxiway()
                         Dim link As TwyLink = listTwyLinks(listSurfaces(iTwy).Segments(0).Index)
                         Dim nFlags As Integer = link.Flags
                         ' Marks the first segment as selected.
                         listSurfaces(iTwy).Segments(0).Flags = listSurfaces(iTwy).Segments(0).Flags Or SegmentFlag.Selected    ' clicked on the map
                         ' With bToggle the centre light box is flipped before Go; without it the
                         ' form is opened and closed with no change.
                         Dim edit As Action(Of Boolean) = Sub(bToggle)
                                                              Capture(iTwy, -1, -1)
                                                              ClickWithDialog(Of EditLinkLights)(frm.cmnuEditLinkLighting, Sub(d)
                                                                                                                              If bToggle Then d.chkLights_C.Checked = Not d.chkLights_C.Checked
                                                                                                                              d.btnGo.PerformClick()
                                                                                                                          End Sub)
                                                          End Sub
                         edit(True)
                         ' The toggle changed the link's flags; Undo must bring back the loaded
                         ' value, Redo the changed one.
                         Assert.NotEqual(nFlags, link.Flags)
                         frm.btnUndo.PerformClick()
                         Assert.Equal(nFlags, link.Flags)
                         Assert.Empty(listStrips)
                         frm.btnRedo.PerformClick()
                         Assert.NotEqual(nFlags, link.Flags)
                         ' an edit back, undone, then the form opened and closed with no change: Redo still redoes the edit
                         edit(True) : frm.btnUndo.PerformClick() : edit(False)
                         frm.btnRedo.PerformClick()
                         ' Only the light bits are compared: the redone step is the toggle back,
                         ' which returns them to their loaded state.
                         Assert.Equal(nFlags And LinkFlag.Lights_Mask, link.Flags And LinkFlag.Lights_Mask)
                     End Sub)
    End Sub

    <Fact>
    Public Sub LightBars_OnePerSideAcrossTheRunway()
        TestEnv.OnUI(Sub()
                         Dim rwy As Runway = GetRunway(listSurfaces(Runway()).Name)
                         ' The light count is passed as the string "5", which each bar light's
                         ' Qty_Lights must match below.
                         frm.PlaceLightBars(Runway(), rwy.Posn_Ctr, Plc("Edge"), "5", "1.5")
                         Dim bars As Strip = Assert.Single(listStrips)
                         Assert.True(IsBarStrip(bars))
                         Assert.Equal(10, bars.Placements.Count)    ' one per light; the last pair at the edges
                         Dim dist As Double, hdgs(1) As Double
                         For i As Integer = 0 To 1
                             ' Placements 8 and 9 are the last pair; each must lie half the runway
                             ' width plus the edge offset from the centre.
                             Geography.CalcDistAndHeading(rwy.Posn_Ctr, bars.Placements(8 + i).Posn, dist, hdgs(i), True)
                             Assert.Equal(rwy.Width / 2 + nRwy_This_Offset_Edge, dist, 1)
                             Assert.Equal(5, bars.Placements(8 + i).Qty_Lights)
                         Next
                         ' Headings on opposite sides differ by 180 degrees, for example 90 and
                         ' 270.
                         Assert.Equal(180.0, Math.Abs(hdgs(0) - hdgs(1)), 3)
                     End Sub)
    End Sub

    <Fact>
    Public Sub SingleLight_Line_Insert_EditLine_EditLight()
        TestEnv.OnUI(Sub()
                         frm.PlaceLight(Plc("Edge"), posn0)
                         ' A single light makes a strip of its own at index 0.
                         Assert.Equal(StripType.LIGHT, CType(listStrips(0).Type, StripType))

                         frm.StartLine(Plc("Edge"), posn0, (10 / k2M_Dist).ToString)
                         frm.AddLinePoint(Posn(100, 90))
                         frm.EndLine()
                         Dim line As Strip = listStrips(1)
                         ' The line becomes strip 1, after the single light.
                         Assert.Equal(11, line.Placements.Count)            '2 ends and 9 lights between at 10 m

                         frm.InsertLight(1, Posn(50, 0))                      'a new corner off the line
                         ' The inserted point is found by latitude and must not carry AUTO_POINT,
                         ' so it is a corner rather than a filled-in light.
                         Assert.Contains(listStrips(1).Placements, Function(p) Math.Abs(p.Posn.Lat - Posn(50, 0).Lat) < 0.0000001 And (p.Flags And PlacementFlag.AUTO_POINT) = 0)

                         frm.EditLine(1, Plc("Split"), (200 / k2M_Dist).ToString)   'longer than each leg: corners only
                         ' Three lights: the start, the new corner and the end.
                         Assert.Equal(3, listStrips(1).Placements.Count)
                         Assert.All(listStrips(1).Placements, Sub(p) Assert.Equal(GetModelIndex("Split"), p.ModelIndex))

                         Dim p1 As Placement = Plc("Edge") : p1.Hdg = 45
                         ' Only the pairs listed are edited, here light 1 of strip 1; its
                         ' neighbours keep their model.
                         frm.EditLights({New KeyValuePair(Of Strip, Placement)(listStrips(1), listStrips(1).Placements(1))}.ToList, p1)
                         Assert.Equal({GetModelIndex("Split"), GetModelIndex("Edge"), GetModelIndex("Split")}, listStrips(1).Placements.Select(Function(x) x.ModelIndex))
                         Assert.Equal(45.0, listStrips(1).Placements(1).Hdg)

                         ' The three Undos take back the light edit, the line edit and the insert,
                         ' in that order.
                         For i As Integer = 1 To 3
                             frm.btnUndo.PerformClick()
                         Next
                         ' After them the line drawn at first is back at index 1 as the same
                         ' object.
                         Assert.Same(line, listStrips(1))
                     End Sub)
    End Sub

    <Fact>
    Public Sub DeleteLight_SelectedLightsGo_LastLightTakesItsStrip_UndoPutsBackAtItsIndex()
        TestEnv.OnUI(Sub()
                         frm.PlaceLight(Plc("Edge"), posn0)
                         frm.StartLine(Plc("Edge"), Posn(100, 0), "10") : frm.AddLinePoint(Posn(100, 90)) : frm.EndLine()
                         Dim light As Strip = listStrips(0), line As Strip = listStrips(1)
                         ' Two lights of the line are selected; the cursor below is on the second
                         ' of them.
                         line.Placements(0).Selected = True : line.Placements(3).Selected = True

                         Capture(-1, 1, 3)
                         frm.cmnuDelete_Light.PerformClick()
                         ' line still holds the old placements, so the deletion put a changed
                         ' strip at index 1 with two fewer lights; had line itself been changed,
                         ' the two counts could not differ by 2.
                         Assert.Equal(line.Placements.Count - 2, listStrips(1).Placements.Count)
                         Capture(-1, 0, 0)
                         ' The single light strip has one light; deleting it removes the whole
                         ' strip.
                         frm.cmnuDelete_Light.PerformClick()
                         Assert.DoesNotContain(light, listStrips)

                         frm.btnUndo.PerformClick()
                         ' Undo puts the same strip back at its old index 0, not at the end.
                         Assert.Same(light, listStrips(0))
                         frm.btnRedo.PerformClick()
                         Assert.DoesNotContain(light, listStrips)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Undo_KeepsAtMostUndoMaxSteps_NewStepClearsRedo()
        TestEnv.OnUI(Sub()
                         ' 55 steps, more than the undo list keeps.
                         For i As Integer = 1 To 55
                             frm.PlaceLight(Plc("Edge"), Posn(i, 0))
                         Next
                         For i As Integer = 1 To 60
                             ' Called directly with the undo list as source, 60 times, more than
                             ' the steps held, so the surplus calls must do nothing.
                             frm.UndoRedoStep(listUndo, listRedo, True)
                         Next
                         ' 5 lights remain: only 50 of the 55 steps were kept, the oldest 5
                         ' dropped.
                         Assert.Equal(5, listStrips.Count)
                         Assert.False(frm.btnUndo.Enabled)

                         frm.PlaceLight(Plc("Edge"), posn0)
                         ' A new step after undoing empties the redo list, and Redo goes off.
                         Assert.Empty(listRedo)
                         Assert.False(frm.btnRedo.Enabled)
                     End Sub)
    End Sub
End Class
