Imports System.ComponentModel
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports SYRARIX

' Issue 6: placing, editing and deleting lights from the map's context menu; undo and redo.
<Collection("SYRARIX")>
Public Class LightsTests
    Private ReadOnly frm As MainPanel
    Private ReadOnly posn0 As New Geography.LatLon(47.0, 8.0)

    Public Sub New()
        listStrips = listStrips_Data
        listStrips.Clear() : listUndo.Clear() : listRedo.Clear()
        listSurfaces.Clear() : listRunways.Clear()
        listLights.Clear()
        For Each s As String In {"Edge", "Split", "PAPI_VASI"}
            listLights.Add(New Light With {.Name = s, .BaseModel = s, .Omni = s = "Edge"})
        Next
        frm = New MainPanel
    End Sub

    Private Sub Handler(name As String, sender As Object, Optional e As EventArgs = Nothing)
        GetType(MainPanel).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {sender, If(e, EventArgs.Empty)})
    End Sub
    Private Function Plc(sModel As String) As Placement
        Dim p As New Placement With {.ModelIndex = GetModelIndex(sModel), .Flags = 2}
        p.ColorIndex.Add(ColorIndex("White"))
        Return p
    End Function
    Private Function Posn(dist As Double, hdg As Double) As Geography.LatLon
        Dim p As New Geography.LatLon
        Geography.PositionFromDistAndHeading(posn0, dist, hdg, p)
        Return p
    End Function

    <Fact>
    Public Sub PlaceLight_UndoRemovesIt_RedoPutsItBack()
        frm.PlaceLight(Plc("Edge"), posn0)
        Dim strip As Strip = listStrips(0)
        Assert.Equal(StripType.LIGHT, CType(strip.Type, StripType))
        Assert.True(frm.btnUndo.Enabled) : Assert.False(frm.btnRedo.Enabled)

        Handler("btnUndo_Click", frm.btnUndo)
        Assert.Empty(listStrips)
        Assert.False(frm.btnUndo.Enabled) : Assert.True(frm.btnRedo.Enabled)

        Handler("btnRedo_Click", frm.btnRedo)
        Assert.Same(strip, Assert.Single(listStrips))
    End Sub

    <Fact>
    Public Sub Line_FilledAtSpacing_InsertAndEditRefill()
        frm.StartLine(Plc("Edge"), posn0, "10")
        frm.AddLinePoint(Posn(100, 90))
        frm.EndLine()
        Dim strip As Strip = Assert.Single(listStrips)
        Assert.Equal(11, strip.Placements.Count)            '2 ends and 9 lights between at 10 m

        frm.InsertLight(0, Posn(50, 0))                      'a new corner off the line
        Assert.Contains(listStrips(0).Placements, Function(p) Math.Abs(p.Posn.Lat - Posn(50, 0).Lat) < 0.0000001 And (p.Flags And &H8000) = 0)

        frm.EditLine(0, Plc("Split"), "200")                 'longer than each leg: corners only
        Assert.Equal(3, listStrips(0).Placements.Count)
        Assert.All(listStrips(0).Placements, Sub(p) Assert.Equal(GetModelIndex("Split"), p.ModelIndex))

        Handler("btnUndo_Click", frm.btnUndo) : Handler("btnUndo_Click", frm.btnUndo)
        Assert.Same(strip, Assert.Single(listStrips))
    End Sub

    <Fact>
    Public Sub EditLight_ChangesOnlyThatLight_UndoRestores()
        frm.StartLine(Plc("Edge"), posn0, "10")
        frm.AddLinePoint(Posn(20, 90))
        frm.EndLine()
        Dim strip As Strip = listStrips(0)
        Dim p As Placement = Plc("Split") : p.Hdg = 45

        frm.EditLights({New KeyValuePair(Of Strip, Placement)(strip, strip.Placements(1))}.ToList, p)
        Assert.Equal({0.0, 45.0, 0.0}, listStrips(0).Placements.Select(Function(x) x.Hdg))
        Assert.Equal(0.0, strip.Placements(1).Hdg)

        Handler("btnUndo_Click", frm.btnUndo)
        Assert.Same(strip, listStrips(0))
    End Sub

    <Fact>
    Public Sub DeleteLight_LastLightTakesStrip_UndoPutsBackAtItsIndex()
        frm.PlaceLight(Plc("Edge"), posn0)
        frm.PlaceLight(Plc("Edge"), Posn(10, 0))
        Dim strip As Strip = listStrips(0)

        frm.DeleteLights({New KeyValuePair(Of Strip, Placement)(strip, strip.Placements(0))}.ToList)
        Assert.Single(listStrips)
        Handler("btnUndo_Click", frm.btnUndo)
        Assert.Same(strip, listStrips(0))
        Handler("btnRedo_Click", frm.btnRedo)
        Assert.DoesNotContain(strip, listStrips)
    End Sub

    <Fact>
    Public Sub Undo_KeepsAtMostUndoMaxSteps_NewStepClearsRedo()
        For i As Integer = 1 To 55
            frm.PlaceLight(Plc("Edge"), Posn(i, 0))
        Next
        For i As Integer = 1 To 60
            Handler("btnUndo_Click", frm.btnUndo)
        Next
        Assert.Equal(5, listStrips.Count)
        Assert.False(frm.btnUndo.Enabled)

        frm.PlaceLight(Plc("Edge"), posn0)
        Assert.Empty(listRedo)
        Assert.False(frm.btnRedo.Enabled)
    End Sub

    <Fact>
    Public Sub ReplaceStrips_TakesOutOldCopies_ClosedDialogChangesNothing()
        Dim old As New Strip With {.SurfaceRef = "09/27", .Type = StripType.PV, .Flags = 4}
        old.Placements.Add(Plc("PAPI_VASI"))
        listStrips.Add(old)
        Dim stripNew As Strip = old.DeepCopy

        frm.ReplaceStrips({old.DeepCopy}.ToList, New List(Of Strip))
        Assert.Same(old, Assert.Single(listStrips))

        frm.ReplaceStrips({old.DeepCopy}.ToList, {stripNew, New Strip}.ToList)
        Assert.Same(stripNew, Assert.Single(listStrips))
        Handler("btnUndo_Click", frm.btnUndo)
        Assert.Same(old, Assert.Single(listStrips))
    End Sub

    <Fact>
    Public Sub ContextMenu_OnEmptyGround_OffersNothingNeedingASelection()
        iSurface_Captured = -1 : iStrip_Captured = -1 : iPlacement_Captured = -1
        Dim e As New CancelEventArgs
        Handler("cmnu_Opening", frm.cmnu, e)

        Assert.False(e.Cancel)
        Assert.True(frm.cmnuPlaceLight.Available And frm.cmnuPlaceLine.Available)
        For Each item As ToolStripMenuItem In {frm.cmnuEdge_CL, frm.cmnuApproach, frm.cmnuPAPI_VASI, frm.cmnuEdit_Light, frm.cmnuEdit_Line,
                                               frm.cmnuInsertLight, frm.cmnuDelete_Light, frm.cmnuDelete_Edge_CL, frm.cmnuDelete_Approach}
            Assert.False(item.Available, item.Text)
        Next
    End Sub
End Class
