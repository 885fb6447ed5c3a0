Imports System.Drawing
Imports System.Windows.Forms
Imports SYRARIX

''' <summary>
''' All classes marked with the "SYRARIX" collection share one window and the shared Common state.
''' They run one at a time, never in parallel with other collections. EndOfRun is made once for the
''' collection and disposed after its last test.
''' </summary>
<CollectionDefinition("SYRARIX", DisableParallelization:=True)>
Public Class SyrarixCollection
    Implements ICollectionFixture(Of EndOfRun)

    ''' <summary>After the collection's last test the program's window is closed as the user closes it, so its forms are disposed on their own thread, not finalized on the finalizer thread.</summary>
    Public Class EndOfRun
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            TestEnv.CloseMainPanel()
        End Sub
    End Class
End Class

<Collection("SYRARIX")>
Public Class StartTests

    <Fact>
    Public Sub Start_ReadsIniAndDataFiles_OpensLastProject()
        ' The window is closed first, so the next MainPanel call starts it anew and start-up reads
        ' the ini and project written below.
        TestEnv.CloseMainPanel()
        ' the last project: its airport file and one placed strip
        Dim sFolder As String = Path.Combine(TestEnv.StartupPath, "Projects", "ST_LAST1")
        Directory.CreateDirectory(sFolder)
        ' Only the airport path and ICAO go in the project's ini.
        File.WriteAllLines(Path.Combine(sFolder, "Project.ini"), {"Airport .bgl/.xml=" & ProjectTests.AirportFile(), "Airport ICAO=XTST"})
        ' The program's own SavePlacements writes one LIGHT strip, which must come back as the
        ' single placed strip.
        XMLData.SavePlacements(sFolder, New List(Of Definitions.Strip) From {New Definitions.Strip With {.Type = Definitions.StripType.LIGHT}})
        ' Last Project names the folder made above. Main Panel Size is x, y, width, height.
        TestEnv.WriteIni("Format - Position=DM", "Main Panel Size=10,20,900,650", "Check for General Release Updates=False", "Check For Development Updates=False", "Last Project=ST_LAST1")
        Try
            TestEnv.OnUI(Sub()
                             Dim frm As MainPanel = TestEnv.MainPanel()
                             Assert.Equal("DM", Common.sUnits_Posn)
                             Assert.Equal(New Rectangle(10, 20, 900, 650), frm.Bounds)
                             Assert.StartsWith(Common.APP_NAME, frm.Text)
                             ' Colors.txt gives the colours in ColorNdx order, Lights.txt + BaseModels.txt the lights
                             Assert.Equal("Blue", Common.listColor(Definitions.ColorNdx.BLUE).Name)
                             ' The Edge light's type comes from Lights.txt and BaseModels.txt.
                             Dim edge As Definitions.Light = Common.listLights(Lists.GetModelIndex("Edge"))
                             Assert.Equal(Definitions.ModelType_Ndx.EDGE, CType(edge.TypeNdx, Definitions.ModelType_Ndx))
                             Assert.Equal("Approach - Strobes", Definitions.aStripType(Definitions.StripType.APP_STROBES))
                             ' the view is set up (listStrips was Nothing before)
                             Assert.NotEqual(0.0, DisplayData.nInc_Lat)
                             ' the last project is opened as Select opens it
                             Assert.Contains(" - ST_LAST1", frm.Text)
                             ' The opened project's airport file gives the one runway.
                             Assert.Equal(1, Common.listRunways.Count)
                             Assert.Single(Common.listStrips_Data)
                         End Sub)
        Finally
            TestEnv.RestoreIni()
            Directory.Delete(sFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Closing_WritesIni()
        TestEnv.OnUI(Sub()
                         Common.sUnits_Posn = "DMS"
                         ' These values are set on the UI thread before the close that writes
                         ' them.
                         TestEnv.MainPanel().Bounds = New Rectangle(30, 40, 950, 680)
                     End Sub)
        Dim sIni As String = Path.Combine(TestEnv.StartupPath, "EVMEREX.ini")
        ' The ini is copied aside because the close below overwrites it.
        File.Copy(sIni, sIni & ".keep", True)
        Try
            TestEnv.CloseMainPanel()
            Dim lines As String() = File.ReadAllLines(sIni)
            Assert.Contains("Format - Position=DMS", lines)
            ' The bounds come back in the order x, y, width, height.
            Assert.Contains("Main Panel Size=30,40,950,680", lines)
        Finally
            File.Copy(sIni & ".keep", sIni, True) : File.Delete(sIni & ".keep")
        End Try
    End Sub

    <Fact>
    Public Sub StripFamilies_FollowStripType()
        ' One strip is reused, with only its Type changed on each pass.
        Dim st As New Definitions.Strip
        ' Each type is mapped to its family name. LIGHT maps to "", so all five family checks must
        ' be false for it.
        Dim families As New Dictionary(Of Definitions.StripType, String) From {
            {Definitions.StripType.RWY_EDGE_RIGHT, "rwy"}, {Definitions.StripType.TWY_CTRLINE, "twy"},
            {Definitions.StripType.APP_SIDEBARS, "app"}, {Definitions.StripType.PV, "pv"},
            {Definitions.StripType.BAR_DISPLACED, "bar"}, {Definitions.StripType.LIGHT, ""}}
        For Each kv In families
            st.Type = kv.Key
            ' Each Is…Strip check must be true only for types of its own family.
            Assert.Equal(kv.Value = "rwy", AirportSurfaces.IsRwyStrip(st))
            Assert.Equal(kv.Value = "twy", AirportSurfaces.IsTwyStrip(st))
            Assert.Equal(kv.Value = "app", AirportSurfaces.IsAppStrip(st))
            Assert.Equal(kv.Value = "pv", AirportSurfaces.IsPVStrip(st))
            Assert.Equal(kv.Value = "bar", AirportSurfaces.IsBarStrip(st))
        Next
    End Sub

End Class
