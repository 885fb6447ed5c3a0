Imports System.Windows.Forms
Imports System.Xml
Imports SYRARIX

''' <summary>
''' Compile (MakeLibrary): the form opened as the Project menu opens it, on a project with runway
''' edge lights, an approach and a PAPI, saved with its own Save button; its message boxes are
''' answered with their first button and their texts kept.
''' </summary>
<Collection("SYRARIX")>
Public Class CompileTests

    Private Shared ReadOnly sSim As String = Path.Combine(Path.GetTempPath(), "syrarix_sim")
    Private Shared ReadOnly sScenery As String = Path.Combine(Path.GetTempPath(), "syrarix_scenery")
    Private Shared ReadOnly sPackage As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Prepar3d v4 Add-ons", "EVMEREX for P3D")
    Private Shared ReadOnly Property sProject As String
        Get
            Return Path.Combine(TestEnv.StartupPath, "Projects", "CMPL")
        End Get
    End Property

    ''' <summary>Strips as the placing forms leave them: 4 left edge lights, 3 approach lights and a strobe on the approach form's default models, a PAPI unit with its own slope.</summary>
    Private Shared Sub PlaceLights()
        Common.listStrips_Data.Clear()
        Dim add = Sub(type As Definitions.StripType, sModel As String, aColors As Integer(), n As Integer, fSlope As Double)
                      Dim st As New Definitions.Strip With {.Type = type, .SurfaceRef = "18", .Flags = Definitions.StripFlag.ON4PCL, .Qty_Lights = "1"}
                      If type = Definitions.StripType.PV Then st.Config = "PAPI_4" : st.GlideSlope = "3.2" : st.Flags = st.Flags Or (Definitions.PVType_Ndx.PAPI << Definitions.StripFlag.PV_TYPE_SHIFT)
                      st.ModelName = sModel
                      For i As Integer = 0 To n - 1
                          Dim p As New Definitions.Placement With {.ModelIndex = Lists.GetModelIndex(sModel), .Flags = 1, .Hdg = 180, .Slope = fSlope, .Elev = 100}
                          ' (Slope and Hdg in degrees, as the placing forms and Import set them)
                          p.Posn = New Geography.LatLon(47.5 - 0.001 * i - 0.005 * CInt(type), -122.3 - 0.0002)
                          p.ColorIndex.AddRange(aColors)
                          st.Placements.Add(p)
                      Next
                      Common.listStrips_Data.Add(st)
                  End Sub
        add(Definitions.StripType.RWY_EDGE_LEFT, "Edge", {Definitions.ColorNdx.WHITE}, 4, 0)
        add(Definitions.StripType.APP_CTRLINE, "Approach_T", {Definitions.ColorNdx.WHITE}, 3, 0)
        add(Definitions.StripType.APP_STROBES, "Strobe_T (Uni)", {Definitions.ColorNdx.WHITE}, 1, 0)
        add(Definitions.StripType.PV, "PAPI_VASI", {Definitions.ColorNdx.PAPI_WHITE, Definitions.ColorNdx.PAPI_RED}, 1, 3)
    End Sub

    ''' <summary>
    ''' On the test airport's runway: light bars as Add Dual Light Bars places them (white, 5 lights a
    ''' bar, at the middle and alike 300 m on; red, 3 a bar, 300 m back) and a MALSR as the approach
    ''' form opened from the map's menu places it for the primary end.
    ''' </summary>
    Private Shared Sub PlaceOnRunway()
        TestEnv.OnUI(Sub()
                         Assert.True(AirportSurfaces.GetAirportOutlines(Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "XTST.xml")), "XTST"))
                         Dim iRwy As Integer = Common.listSurfaces.FindIndex(Function(s) AirportSurfaces.GetRunway(s.Name) IsNot Nothing)
                         Dim rwy As Definitions.Runway = AirportSurfaces.GetRunway(Common.listSurfaces(iRwy).Name)
                         For Each bar As Integer() In {({Definitions.ColorNdx.WHITE, 0, 5}), ({Definitions.ColorNdx.RED, -300, 3}), ({Definitions.ColorNdx.WHITE, 300, 5})}
                             Dim p As New Definitions.Placement With {.ModelIndex = Lists.GetModelIndex("Edge"), .Flags = 2}
                             p.ColorIndex.Add(bar(0))
                             Dim posn As New Geography.LatLon
                             Geography.PositionFromDistAndHeading(rwy.Posn_Ctr, bar(1), rwy.Heading, posn)
                             TestEnv.MainPanel().PlaceLightBars(iRwy, posn, p, CStr(bar(2)), CStr(bar(2)))
                         Next
                         CopyData()    ' the approach form lists the models of the base model folders
                         TestEnv.Capture(iRwy, -1, -1)
                         TestEnv.ClickWithDialog(Of PlaceAppLights)(TestEnv.MainPanel().cmnuApproach, Sub(d)
                                                                                                     d.rbEnd_Pri.Checked = True
                                                                                                     d.cbConfig.SelectedIndex = d.cbConfig.Items.IndexOf("MALSR")
                                                                                                     d.btnGo.PerformClick()
                                                                                                 End Sub)
                     End Sub)
    End Sub

    ''' <summary>
    ''' The build puts the compile's data files and tools beside the program; the test host runs from
    ''' its own folder, which keeps them from run to run: there they are put anew, this build's alone.
    ''' </summary>
    Private Shared Sub CopyData()
        Dim dirOut As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Dim sApp As String = Path.GetFullPath(Path.Combine(dirOut.FullName, "..", "..", "..", "..", "src", "bin", dirOut.Parent.Name, dirOut.Name))
        For Each sDir As String In {"Effects", "P3D Files", "BaseModels", "Textures", "FS9 Compilers"}
            If Directory.Exists(Path.Combine(TestEnv.StartupPath, sDir)) Then Directory.Delete(Path.Combine(TestEnv.StartupPath, sDir), True)
            FileIO.FileSystem.CopyDirectory(Path.Combine(sApp, sDir), Path.Combine(TestEnv.StartupPath, sDir))
        Next
        File.Copy(Path.Combine(sApp, "LockheedMartin.Prepar3D.SimConnect.dll"), Path.Combine(TestEnv.StartupPath, "LockheedMartin.Prepar3D.SimConnect.dll"), True)
    End Sub

    ''' <summary>
    ''' Opens Compile for sim fFSVer (its folder under sSim, bglcomp set as that sim's compiler path),
    ''' lets setup fill the form, presses Save and returns the message boxes shown; bAgain keeps the
    ''' output of the compile before.
    ''' </summary>
    Private Shared Function Compile(fFSVer As Integer, fLightSource As Integer, sFolder As String, Optional setup As Action(Of MakeLibrary) = Nothing, Optional bAgain As Boolean = False) As List(Of String)
        Dim msgs As New List(Of String)
        Dim frm As MakeLibrary = Nothing
        Dim bDone As Boolean = False
        Dim sStart As String = TestEnv.StartupPath
        CopyData()
        For Each sDir As String In {Path.Combine(sStart, "Projects", "CMPL"), sPackage, sScenery}
            If Directory.Exists(sDir) And Not bAgain Then Directory.Delete(sDir, True)
        Next
        Directory.CreateDirectory(sScenery)
        OnUI(Sub()
                         Common.sProject_ID = "CMPL"
                         Common.sPath_ProjectFolder = sStart & "\Projects\CMPL"
                         Common.ARP_Lat = 47.5 : Common.ARP_Lon = -122.3
                         For n As Integer = 0 To FSVersion.FSVER_TOP
                             FSVersion.sPathFS(n) = If(n = fFSVer, Path.Combine(sSim, FSVersion.FSVER_STR(n)), "")
                             FSVersion.sPath_BGLComp(n) = If(n = fFSVer Or n = FSVersion.FSVER_FS9, sStart & "\FS9 Compilers\bglcomp.exe", "")
                         Next
                         Directory.CreateDirectory(FSVersion.sPathFS(fFSVer))
                         MakeLibrary.fFSVer = fFSVer
                         MakeLibrary.fLightSource = fLightSource
                         MakeLibrary.sPath_SceneryFolder = sFolder
                         MakeLibrary.Open()
                         frm = Application.OpenForms.OfType(Of MakeLibrary).First
                         ' Activated fills the form from the shared settings (raised here, as no window manager may run).
                         TestEnv.Raise(frm, "OnActivated", EventArgs.Empty)
                         If setup IsNot Nothing Then setup(frm)
                     End Sub)
        Dim frmRun As Form = TestEnv.MainPanel()
        frmRun.BeginInvoke(Sub()
                           Try
                               frm.btnGo.PerformClick()
                           Catch ex As Exception
                               msgs.Add("EXCEPTION " & ex.ToString)
                           End Try
                           bDone = True
                       End Sub)
        ' Boxes are answered until Save returns; then its closing note (non-modal) is read.
        Dim nAfter As Integer = 0
        For i As Integer = 1 To 600
            frmRun.Invoke(Sub()
                          For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                              If TypeOf f Is MessageBox_NonModal Then
                                  msgs.Add(CType(f, MessageBox_NonModal).lblMsg.Text) : f.Close()
                              ElseIf f.GetType.Name = "MessageBoxForm" OrElse (f.Controls.OfType(Of Button).Any AndAlso Not (TypeOf f Is MainPanel Or TypeOf f Is MakeLibrary)) Then
                                  Dim fi As Reflection.FieldInfo = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                  msgs.Add(If(fi IsNot Nothing, CStr(fi.GetValue(f)), f.Text))
                                  Dim btn As Button = f.Controls.OfType(Of Button).OrderBy(Function(b) If(b.Text = "Cancel" And fi Is Nothing, -1, b.Left)).FirstOrDefault
                                  If btn IsNot Nothing Then btn.PerformClick() Else f.Close()
                              End If
                          Next
                      End Sub)
            If bDone Then nAfter += 1
            If nAfter > 10 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        OnUI(Sub() MakeLibrary.CloseDialog())
        Return msgs
    End Function

    ''' <summary>The SimObject entries read by the rules of EVMEREX's reader (XML.GetSimObjects).</summary>
    Private Shared Function ReadPackageXML() As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(sPackage, "XML", "CMPL.xml"))
        Assert.Equal("EVMEREX", doc.FirstChild.Name)
        Assert.Equal("Airport", doc.FirstChild.FirstChild.Name)
        Assert.Equal("CMPL", CType(doc.FirstChild.FirstChild, XmlElement).GetAttribute("ident"))
        Return doc
    End Function

    <Fact>
    Public Sub CompileP3D_WritesPackageWithOneSimObjectPerLight()
        OnUI(AddressOf PlaceLights)
        PlaceOnRunway()
        ' the edge lights again on runway 9, the last two at another intensity (their light model new, on a base model made before)
        OnUI(Sub()
                 Dim st As Definitions.Strip = CType(Utilities.DeepCopy(Common.listStrips_Data(0)), Definitions.Strip)
                 st.SurfaceRef = "9" : st.Placements(2).Flags = 2 : st.Placements(3).Flags = 2
                 Common.listStrips_Data.Add(st)
             End Sub)
        Dim msgs As List(Of String) = Compile(FSVersion.FSVER_PV4, 2, "")
        Dim doc As XmlDocument = ReadPackageXML()
        Dim titles As New HashSet(Of String)(File.ReadAllLines(Path.Combine(sPackage, "SimObjects", "CMPL", "Sim.cfg")).Where(Function(s) s.Trim.StartsWith("title=")).Select(Function(s) s.Trim.Substring(6)))
        Dim objs As XmlNodeList = doc.GetElementsByTagName("SimObject")
        Assert.Equal(28, objs.Count)    ' the MALSR's 12, a light for each of the 3 pairs of bars and runway 9's 4 are more
        Assert.Equal({"18", "18", "18", "18", "9", "9", "9", "9"}, objs.Cast(Of XmlElement).Where(Function(o) o.SelectSingleNode("Runway/@Use").Value = "edge").Select(Function(o) o.SelectSingleNode("Runway/@ID").Value))
        ' the MALSR's 7 towers and 5 strobes stand on the ground
        Assert.Equal(12, objs.Cast(Of XmlElement).Count(Function(o) o.SelectSingleNode("Placement/@AGL").Value = "True"))
        ' each pair of bars: its light model of its own, at its own place (the middle of its lights)
        Dim bars As List(Of XmlElement) = objs.Cast(Of XmlElement).Where(Function(o) o.SelectSingleNode("Runway/@Use").Value = "").ToList
        Assert.Equal(Common.listStrips_Data.Where(Function(s) s.Type = Definitions.StripType.BAR_OTHER).Select(Function(s) s.RefPosn.Lat.ToString("G", Globalization.CultureInfo.InvariantCulture)), bars.Select(Function(o) o.SelectSingleNode("Placement/@Lat").Value))
        Assert.Equal(3, bars.Select(Function(o) o.SelectSingleNode("Model/@SimTitle").Value).Distinct.Count)
        ' Each light's model is a sim.cfg title, of a type EVMEREX groups (EDGE, APPROACH_T, STROBE_T, PAPI_VASI).
        For Each o As XmlElement In objs
            Dim m As XmlElement = CType(o.SelectSingleNode("Model"), XmlElement)
            Assert.Contains(m.GetAttribute("SimTitle"), titles)
            Assert.Contains(m.GetAttribute("Type"), {"EDGE", "APPROACH_T", "STROBE_T", "PAPI_VASI"})
        Next
        Dim pv As XmlElement = CType(doc.SelectSingleNode("//PAPI_VASI"), XmlElement)
        Assert.Equal({"3", "PAPI"}, {pv.GetAttribute("Slope"), pv.GetAttribute("Type")})    ' the unit's own slope, not the strip's
        Assert.True(File.Exists(Path.Combine(sPackage, "add-on.xml")))
        Assert.True(File.Exists(Path.Combine(sPackage, "EVMEREX (SimObjects).exe")))
        Assert.True(File.Exists(Path.Combine(sPackage, "Scenery", "scenery", "EVMEREX_CMPL_Bases_X.bgl")))
        Assert.False(File.Exists(Path.Combine(sPackage, "Scenery", "scenery", "EVMEREX_CMPL_Bases_9.bgl")))    ' no FS9 bases, which would need the FS9 compiler
        Assert.Contains(msgs, Function(s) s.StartsWith("P3Dv4 light libraries created"))
    End Sub

    <Fact>
    Public Sub CompileP3D_OperatingHoursAndPCL_ReachTheXML()
        OnUI(AddressOf PlaceLights)
        Compile(FSVersion.FSVER_PV4, 2, "", Sub(frm)
                                                frm.cbPCL_Trigger.SelectedIndex = frm.cbPCL_Trigger.Items.IndexOf("COMM Frequency")
                                                frm.tbPCL_Value.Text = "122.8"
                                                frm.tbPCL_AutoOff.Text = "10"
                                                frm.tbOpHours_From.Text = "07:00"
                                                frm.tbOpHours_To.Text = "22:30"
                                                frm.chkOpHours_24.Checked = False
                                                ' each box left as the user leaves it, which keeps its value for the form's next activation (a window manager's)
                                                For Each tb As TextBox In {frm.tbPCL_Value, frm.tbPCL_AutoOff, frm.tbOpHours_From, frm.tbOpHours_To}
                                                    TestEnv.Raise(tb, "OnLostFocus", EventArgs.Empty)
                                                Next
                                            End Sub)
        Dim doc As XmlDocument = ReadPackageXML()
        Dim pcl As XmlElement = CType(doc.SelectSingleNode("/EVMEREX/Airport/PCL"), XmlElement)
        Assert.Equal({"COMM Frequency", "122.8", "10"}, {pcl.GetAttribute("Trigger"), pcl.GetAttribute("Tune"), pcl.GetAttribute("AutoOff")})
        Dim hours As XmlElement = CType(doc.SelectSingleNode("/EVMEREX/Airport/OperatingHours"), XmlElement)
        Assert.Equal({"420", "1350"}, {hours.GetAttribute("Opens"), hours.GetAttribute("Closes")})
        ' the lights of ON4PCL strips follow the radio
        Assert.Equal("True", CType(doc.SelectSingleNode("//ConditionalVisibility"), XmlElement).GetAttribute("PCL"))
        OnUI(Sub()
                         Call New MakeLibrary().InitPCL()
                         MakeLibrary.bPCL = False
                     End Sub)
    End Sub

    <Fact>
    Public Sub CompileFSX_MakesModelsAndBGLsInSceneryFolder()
        OnUI(AddressOf PlaceLights)
        PlaceOnRunway()
        Dim msgs As List(Of String) = Compile(FSVersion.FSVER_FSX, 1, sScenery)
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(sProject, "Lights", "FSX", "Mdls"), "*.mdl"))
        ' bases in FSX format, BGL_LIGHT lights in FS9 format through BGLC_9
        Assert.True(File.Exists(Path.Combine(sScenery, "EVMEREX_CMPL_Bases_X.bgl")))
        Assert.True(File.Exists(Path.Combine(sScenery, "EVMEREX_CMPL_Lights_9.bgl")))
        Assert.Contains(msgs, Function(s) s.StartsWith("FSX light libraries created"))
        ' a light fixture under each of the bars' 26 lights, with the 21 other lights' bases all in FSX format (a fixture model made before is reused in its own format)
        Assert.Equal(48, File.ReadAllText(Path.Combine(sProject, "Lights", "FSX", "EVMEREX_CMPL_Bases_X.xml")).Split({"<LibraryObject"}, StringSplitOptions.None).Length)
        ' the MALSR's 12 lights stand on the ground; each pair of bars has its light at its own place
        Dim sLights As String = File.ReadAllText(Path.Combine(sProject, "Lights", "FSX", "EVMEREX_CMPL_Lights_9.xml"))
        Assert.Equal(13, sLights.Split({"altitudeIsAgl=""TRUE"""}, StringSplitOptions.None).Length)
        For Each s As Definitions.Strip In Common.listStrips_Data.Where(Function(st) st.Type = Definitions.StripType.BAR_OTHER)
            Assert.Contains("lat=""" & s.RefPosn.Lat.ToString("G", Globalization.CultureInfo.InvariantCulture) & """", sLights)
        Next

        ' compiled again into the same folder: the old libraries are replaced
        File.SetLastWriteTime(Path.Combine(sScenery, "EVMEREX_CMPL_Bases_X.bgl"), New Date(2000, 1, 1))
        msgs = Compile(FSVersion.FSVER_FSX, 1, sScenery, bAgain:=True)
        Assert.DoesNotContain(msgs, Function(s) s.StartsWith("Unable to delete"))
        Assert.True(File.GetLastWriteTime(Path.Combine(sScenery, "EVMEREX_CMPL_Bases_X.bgl")).Year > 2000)
    End Sub

    <Fact>
    Public Sub CompileFS9_MakesModelsAndBGLsThroughTheFS9Compilers()
        OnUI(AddressOf PlaceLights)
        ' a control of the user's own typed into the Control box, with its value
        Dim msgs As List(Of String) = Compile(FSVersion.FSVER_FS9, 1, sScenery, Sub(frm)
                                                                                    frm.cbPCL_Trigger.Text = "0350h" : frm.tbPCL_Value.Text = "1a"
                                                                                    TestEnv.Raise(frm.cbPCL_Trigger, "OnLostFocus", EventArgs.Empty)
                                                                                    TestEnv.Raise(frm.tbPCL_Value, "OnLostFocus", EventArgs.Empty)
                                                                                End Sub)
        OnUI(Sub()
                 Call New MakeLibrary().InitPCL()
                 MakeLibrary.bPCL = False
             End Sub)
        Assert.Contains("IFIN1 pclOff, 0350h, 0001ah, 0001ah", File.ReadAllText(Path.Combine(TestEnv.StartupPath, "Work", "temp.asm")))
        Dim sMdls As String = Path.Combine(sProject, "Lights", "FS9", "Mdls")
        Assert.True(File.Exists(Path.Combine(sMdls, "Edge_White_Lo_Light.mdl")))
        Assert.True(File.Exists(Path.Combine(sScenery, "EVMEREX_CMPL_Bases_9.bgl")))
        Assert.True(File.Exists(Path.Combine(sScenery, "EVMEREX_CMPL_Lights_9.bgl")))
        Assert.Contains(msgs, Function(s) s.StartsWith("FS9 light libraries created"))
    End Sub

    <Fact>
    Public Sub Compile_NoLightsOrNoSceneryFolder_FormMessages()
        OnUI(Sub() Common.listStrips_Data.Clear())
        Dim msgs As List(Of String) = Compile(FSVersion.FSVER_FSX, 1, sScenery)
        Assert.Empty(Directory.GetFiles(sScenery, "*.bgl"))
        Assert.Contains(msgs, Function(s) s.StartsWith("FSX light libraries created"))

        OnUI(AddressOf PlaceLights)
        msgs = Compile(FSVersion.FSVER_FSX, 1, "")
        Assert.Contains(msgs, Function(s) s.StartsWith("Scenery Folder for FSX not specified"))
        Assert.True(File.Exists(Path.Combine(sProject, "EVMEREX_CMPL_Bases_X.bgl")))
    End Sub

    <Fact>
    Public Sub FS9LightCode_PCLValueAsBCD_HoursInUTC()
        OnUI(Sub()
                         PlaceLights()
                         Dim mr As New Definitions.ModelRef With {.strip = Common.listStrips_Data(0), .p = Common.listStrips_Data(0).Placements(0)}
                         mr.light = Common.listLights(mr.p.ModelIndex)
                         MakeLibrary.bPCL = True
                         Common.sPCL_Trigger = "NAV1 Frequency" : Common.sPCL_Value = "110.3" : Common.nPCL_AutoOff = 0
                         Assert.Contains("NAV1_FREQ, 01030h, 01030h", String.Join(vbCrLf, MakeLight_9.MakePCL_9(mr, 0)))
                         Common.sPCL_Trigger = "Transponder Code" : Common.sPCL_Value = "1200"
                         Assert.Contains("XPNDR_CODE, 01200h, 01200h", String.Join(vbCrLf, MakeLight_9.MakePCL_9(mr, 0)))
                         ' open 07:00-22:00 at UTC-5 is 12 to 02 UTC, across midnight
                         Common.bAirport_24Hr = False : Common.nAirport_Opens = 420 : Common.nAirport_Closes = 1320 : Common.nAirport_OffsetUTC = -300
                         Dim sHours As String = String.Join(vbCrLf, MakeLight_9.OperatingHours_9(mr))
                         Assert.Contains("BGL_ZULU_HOUR, 12, 23", sHours)
                         Assert.Contains("BGL_ZULU_HOUR, 0, 2", sHours)
                         Common.bAirport_24Hr = True
                         MakeLibrary.bPCL = False
                         Common.sPCL_Trigger = "" : Common.sPCL_Value = ""
                     End Sub)
    End Sub

End Class
