Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows.Forms
Imports SYRARIX

''' <summary>
''' The Project menu, run through its menu items on the started program. The prompts (name box,
''' messages) are answered as the user answers them. The airport is tests/data/XTST.xml.
''' </summary>
<Collection("SYRARIX")>
Public Class ProjectTests

    ''' <summary>
    ''' CallerFilePath fills sSource at compile time with the caller's source file path, so a call
    ''' without arguments finds data\XTST.xml beside the test sources rather than in the build
    ''' output. SimLinkTests and StartTests call it too and get the same folder.
    ''' </summary>
    Friend Shared Function AirportFile(<CallerFilePath> Optional sSource As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(sSource), "data", "XTST.xml")
    End Function

    ''' <summary>
    ''' Projects are folders under Projects in the start-up folder. Reading StartupPath also copies
    ''' the program's data files there the first time it is read.
    ''' </summary>
    Private Shared Function ProjectFolder(sName As String) As String
        Return Path.Combine(TestEnv.StartupPath, "Projects", sName)
    End Function

    ''' <summary>
    ''' Clicks item on the program's UI thread and answers the dialogs it opens, in turn: each
    ''' answer is {text for the dialog's text box or Nothing, button text}.
    ''' </summary>
    Private Shared Sub ClickAndAnswer(item As ToolStripItem, ParamArray answers As String()())
        ' The click is posted with BeginInvoke, not Invoke, because PerformClick can open modal
        ' dialogs that hold the UI thread until they are answered. The test thread then reaches
        ' those dialogs through Invoke, which runs inside the modal loop. done is set in Finally,
        ' so the final wait also ends when the click throws.
        Dim frm As MainPanel = TestEnv.MainPanel()
        Dim done As New ManualResetEventSlim(False)
        frm.BeginInvoke(Sub()
                            Try
                                item.PerformClick()
                            Finally
                                done.Set()
                            End Try
                        End Sub)
        ' Answers are handled in the order given. For each one, the loop waits up to 100 × 100 ms
        ' (about 10 s) for a visible form, other than the main window, that has a button with the
        ' answer's text. The "&" is removed from button texts so that "&OK" matches "OK".
        For Each answer In answers
            Dim dlg As Form = Nothing
            For i As Integer = 1 To 100
                ' Application.OpenForms and the controls are read on the UI thread.
                frm.Invoke(Sub() dlg = Application.OpenForms.Cast(Of Form).FirstOrDefault(
                               Function(f) f IsNot frm AndAlso f.Visible AndAlso AllControls(f).OfType(Of Button).Any(Function(b) b.Text.Replace("&", "") = answer(1))))
                If dlg IsNot Nothing Then Exit For
                Thread.Sleep(100)
            Next
            Assert.True(dlg IsNot Nothing, "no dialog for answer " & answer(1))
            frm.Invoke(Sub()
                           Dim ctls As List(Of Control) = AllControls(dlg)
                           ' Only the dialog's first text box is filled. A Nothing answer leaves a
                           ' text-less prompt, such as a message box, alone.
                           If answer(0) IsNot Nothing Then ctls.OfType(Of TextBox).First.Text = answer(0)
                           ctls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = answer(1)).PerformClick()
                       End Sub)
            ' This waits up to 100 × 50 ms for the answered dialog to leave OpenForms. Without it,
            ' a second answer with the same button text, as in {"  ","OK"},{Nothing,"OK"}, could
            ' find and click the first dialog again.
            For i As Integer = 1 To 100
                Dim bOpen As Boolean
                frm.Invoke(Sub() bOpen = Application.OpenForms.Cast(Of Form).Contains(dlg))
                If Not bOpen Then Exit For
                Thread.Sleep(50)
            Next
        Next
        ' With no answers this only waits for the click handler to return, for at most 30 s.
        Assert.True(done.Wait(30000), "the menu item did not finish")
    End Sub

    ''' <summary>
    ''' Depth-first, each control before its children. Buttons and text boxes nested in panels or
    ''' group boxes are found this way.
    ''' </summary>
    Private Shared Function AllControls(c As Control) As List(Of Control)
        Dim list As New List(Of Control)
        For Each child As Control In c.Controls
            list.Add(child)
            list.AddRange(AllControls(child))
        Next
        Return list
    End Function

    ''' <summary>A new project made with Project → Create New Project.</summary>
    Private Shared Sub CreateProject(sName As String)
        ' A folder left from an earlier run is removed, so the name is not refused as already
        ' used.
        If Directory.Exists(ProjectFolder(sName)) Then Directory.Delete(ProjectFolder(sName), True)
        ClickAndAnswer(TestEnv.MainPanel().mnuProject_Create, {sName, "OK"})
    End Sub

    ' Hovering the airport item, then typing the file's name into its box, as the user does.
    Private Shared Sub TypeAirportFile(sPath As String)
        ' The hover is raised first, then the path is set on the item's text box. The airport
        ' assertions that follow depend on setting that text being what loads the file.
        Dim frm As MainPanel = TestEnv.MainPanel()
        TestEnv.OnUI(Sub()
                         TestEnv.Raise(frm.mnuProject_GetAirportData, "OnMouseEnter", EventArgs.Empty)
                         frm.tbFileAP.Text = sPath
                     End Sub)
    End Sub

    <Fact>
    Public Sub Create_MakesValidFolderWithProjectIni()
        CreateProject("PT_TE/ST1")    'a "/" cannot be in a folder name and is dropped
        Try
            ' The project ID is the typed name with the "/" removed.
            Assert.Equal("PT_TEST1", Common.sProject_ID)
            Assert.True(File.Exists(Path.Combine(ProjectFolder("PT_TEST1"), "Project.ini")))
            Assert.Empty(Common.listStrips_Data)
        Finally
            Directory.Delete(ProjectFolder("PT_TEST1"), True)
        End Try
    End Sub

    <Fact>
    Public Sub Create_RefusesEmptyOrUsedName()
        ' PT_USED1 exists first, so typing its name again must be refused.
        CreateProject("PT_USED1")
        Try
            ' The folder count is taken before the refused attempts and compared after them.
            Dim nFolders As Integer = Directory.GetDirectories(Path.Combine(TestEnv.StartupPath, "Projects")).Length
            ' Each refused name takes two answers: OK in the name box, then OK on the message that
            ' follows.
            ClickAndAnswer(TestEnv.MainPanel().mnuProject_Create, {"  ", "OK"}, {Nothing, "OK"})
            ClickAndAnswer(TestEnv.MainPanel().mnuProject_Create, {"PT_USED1", "OK"}, {Nothing, "OK"})
            Assert.Equal(nFolders, Directory.GetDirectories(Path.Combine(TestEnv.StartupPath, "Projects")).Length)
            ' The refused attempts leave the current project unchanged.
            Assert.Equal("PT_USED1", Common.sProject_ID)
        Finally
            Directory.Delete(ProjectFolder("PT_USED1"), True)
        End Try
    End Sub

    <Fact>
    Public Sub AirportFile_Typed_LoadsAndDrawsOutlines()
        CreateProject("PT_APT1")
        Try
            TypeAirportFile(AirportFile())
            ' The counts are those of tests/data/XTST.xml: 1 runway, 5 taxiway links and 1 apron.
            ' The typed file heads the recent-airports list.
            TestEnv.OnUI(Sub()
                             Assert.Equal(1, Common.listRunways.Count)
                             Assert.Equal(5, Common.listTwyLinks.Count)
                             Assert.Equal(1, Common.listAprons.Count)
                             Assert.Equal("XTST", Common.sProject_ICAO)
                             Assert.Equal(AirportFile(), Common.listMRU_Airports(0))
                             ' the view is fitted to the airport: the runway's 1800 m lie inside it
                             Assert.InRange(DisplayData.nLat_Max - DisplayData.nLat_Min, 0.0162, 0.03)
                             Assert.NotNull(TestEnv.MainPanel().pbData.BackgroundImage)
                         End Sub)
            ' The project's ini records the loaded airport's ICAO.
            Assert.Contains("Airport ICAO=XTST", File.ReadAllLines(Path.Combine(ProjectFolder("PT_APT1"), "Project.ini")))
            ' a file of two airports (as a project's start reads it, by ICAO): the second is found; its runway 27 is 27/09
            Dim sXml As String = File.ReadAllText(AirportFile())
            ' sAirport runs from the first "<Airport " through the end of the first "</Airport>",
            ' which is 10 characters long.
            Dim sAirport As String = sXml.Substring(sXml.IndexOf("<Airport "), sXml.IndexOf("</Airport>") + 10 - sXml.IndexOf("<Airport "))
            ' The airport element is written twice. The first copy is renamed XONE. The second
            ' keeps XTST, with runway number 18 changed to 27, so the airport searched for is the
            ' second one in the file.
            File.WriteAllText(Path.Combine(ProjectFolder("PT_APT1"), "Two.xml"), sXml.Replace(sAirport, sAirport.Replace("XTST", "XONE") & sAirport.Replace("number=""18""", "number=""27""")))
            TestEnv.OnUI(Sub()
                             ' a "not found" message is closed, so that case fails rather than waits
                             Dim tmr As New System.Windows.Forms.Timer With {.Interval = 5000, .Enabled = True}
                             AddHandler tmr.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot TestEnv.MainPanel()).ToList.ForEach(Sub(f) f.Close())
                             Dim bFound As Boolean = GetAirportOutlines(Path.Combine(ProjectFolder("PT_APT1"), "Two.xml"), "XTST")
                             tmr.Dispose()
                             Assert.True(bFound)
                             Assert.Equal({"27", "09"}, {Common.listRunways(0).Name_Pri, Common.listRunways(0).Name_Sec})
                         End Sub)
        Finally
            Directory.Delete(ProjectFolder("PT_APT1"), True)
        End Try
    End Sub

    <Fact>
    Public Sub Save_ThenSelect_ReadsBackAirportAndPlacements()
        CreateProject("PT_SAVE1")
        Try
            TypeAirportFile(AirportFile())
            TestEnv.OnUI(Sub()
                             ' Each field gets a distinct value, so the read-back after Select
                             ' checks that every one was saved and parsed.
                             Dim strip As New Definitions.Strip With {.Type = Definitions.StripType.TWY_CTRLINE, .Flags = &H305, .ModelName = "Edge"}
                             strip.Extra(1) = "30"
                             Dim plc As New Definitions.Placement With {.Posn = New Geography.LatLon(47.5, -122.2973), .Hdg = 1.5}
                             plc.ColorIndex.Add(2)
                             strip.Placements.Add(plc)
                             Common.listStrips_Data.Add(strip)
                         End Sub)
            ' Save is expected to finish without any dialog.
            ClickAndAnswer(TestEnv.MainPanel().mnuProject_Save)

            ' another project in between, then back to SAVE1 from the list
            CreateProject("PT_SAVE2")
            ' Creating another project empties the placed strips and the airport data.
            Assert.Empty(Common.listStrips_Data)
            Assert.Empty(Common.listRunways)
            TestEnv.OnUI(Sub()
                             Dim frm As MainPanel = TestEnv.MainPanel()
                             ' Select shows the project list, and choosing an entry in cbProjects
                             ' opens that project. The assertions below expect it to be loaded
                             ' when this UI call returns.
                             frm.mnuProject_Select.PerformClick()
                             frm.cbProjects.SelectedIndex = frm.cbProjects.Items.IndexOf("PT_SAVE1")
                         End Sub)

            Assert.Equal("PT_SAVE1", Common.sProject_ID)
            Assert.Equal(1, Common.listRunways.Count)
            Dim back As Definitions.Strip = Assert.Single(Common.listStrips_Data)
            Assert.Equal(Definitions.StripType.TWY_CTRLINE, CType(back.Type, Definitions.StripType))
            Assert.Equal(&H305, back.Flags)
            Assert.Equal("Edge", back.ModelName)
            Assert.Equal("30", back.Extra(1))
            ' The longitude is compared exactly, so the saved placements must keep all digits of
            ' -122.2973.
            Assert.Equal(-122.2973, back.Placements(0).Posn.Lon)
            Assert.Equal(1.5, back.Placements(0).Hdg)
            Assert.Equal({2}, back.Placements(0).ColorIndex.ToArray)
        Finally
            Directory.Delete(ProjectFolder("PT_SAVE1"), True)
            Directory.Delete(ProjectFolder("PT_SAVE2"), True)
        End Try
    End Sub

    <Fact>
    Public Sub SaveAs_MakesSecondProjectWithSameContent()
        CreateProject("PT_ORIG1")
        ' An old copy folder is removed, so Save As is not refused for a used name.
        If Directory.Exists(ProjectFolder("PT_COPY1")) Then Directory.Delete(ProjectFolder("PT_COPY1"), True)
        Try
            TypeAirportFile(AirportFile())
            ' The original is saved first, so its Project.ini and placements file exist to compare
            ' against.
            ClickAndAnswer(TestEnv.MainPanel().mnuProject_Save)
            ClickAndAnswer(TestEnv.MainPanel().mnuProject_SaveAs, {"PT_COPY1", "OK"})

            Assert.Equal("PT_COPY1", Common.sProject_ID)
            ' The whole text is compared, so nothing in either file may differ between the
            ' original and the copy.
            For Each sFile As String In {"Project.ini", XMLData.FILENAME_PLACEMENTS}
                Assert.Equal(File.ReadAllText(Path.Combine(ProjectFolder("PT_ORIG1"), sFile)), File.ReadAllText(Path.Combine(ProjectFolder("PT_COPY1"), sFile)))
            Next
        Finally
            Directory.Delete(ProjectFolder("PT_ORIG1"), True)
            If Directory.Exists(ProjectFolder("PT_COPY1")) Then Directory.Delete(ProjectFolder("PT_COPY1"), True)
        End Try
    End Sub

    <Fact>
    Public Sub Delete_RemovesFolderOnlyAfterYes()
        CreateProject("PT_DEL1")
        ' Answering No must leave the folder in place.
        ClickAndAnswer(TestEnv.MainPanel().mnuProject_Delete, {Nothing, "No"})
        Assert.True(Directory.Exists(ProjectFolder("PT_DEL1")))

        ClickAndAnswer(TestEnv.MainPanel().mnuProject_Delete, {Nothing, "Yes"})
        Assert.False(Directory.Exists(ProjectFolder("PT_DEL1")))
        ' After deletion no project is current.
        Assert.Equal("", Common.sProject_ID)
    End Sub

    <Fact>
    Public Sub ClearData_EmptiesPlacementsAndUndo()
        ' One strip with a placement, one undo entry, one redo entry and an enabled Undo button
        ' are set up, so each of them has something to be cleared.
        TestEnv.OnUI(Sub()
                         Dim strip As New Definitions.Strip
                         strip.Placements.Add(New Definitions.Placement)
                         Common.listStrips_Data.Add(strip)
                         Common.listUndo.Add(New Definitions.UndoRedo(0, strip, Nothing))
                         Common.listRedo.Add(New Definitions.UndoRedo(0, Nothing, strip))
                         TestEnv.MainPanel().btnUndo.Enabled = True
                     End Sub)
        ClickAndAnswer(TestEnv.MainPanel().mnuProject_ClearData)
        Assert.Empty(Common.listStrips_Data)
        Assert.Empty(Common.listUndo)
        Assert.Empty(Common.listRedo)
        Assert.False(TestEnv.MainPanel().btnUndo.Enabled)
    End Sub

    <Fact>
    Public Sub MRUAirports_SavedAndReadAtStart()
        ' The ini starts from a single empty Last Project line, so the recent-airports list read
        ' back can only come from what SaveSystemINI wrote.
        TestEnv.WriteIni("Last Project=")
        Try
            TestEnv.OnUI(Sub()
                             ' The list is cleared both before the save and before the read. The
                             ' second clear shows that InitializeSystem refills it from the ini,
                             ' in the saved order.
                             Common.listMRU_Airports.Clear()
                             Common.listMRU_Airports.AddRange({"C:\a\KAAA.bgl", "C:\b\XTST.xml"})
                             Initialization.SaveSystemINI()
                             Common.listMRU_Airports.Clear()
                             Initialization.InitializeSystem()
                             Assert.Equal({"C:\a\KAAA.bgl", "C:\b\XTST.xml"}, Common.listMRU_Airports.ToArray)
                         End Sub)
        Finally
            TestEnv.RestoreIni()
        End Try
    End Sub

    <Fact>
    Public Sub Import_OpensImportForm_AddsTheLightsOfAnEVMEREX23File()
        ' the form asks for the EVMEREX 2/3 library folder first
        ClickAndAnswer(TestEnv.MainPanel().mnuProject_Import, {Nothing, "Cancel"})
        ' a library folder (INI, Arrays) with one light's INI, and a scenery file placing it
        Dim sLib As String = Path.Combine(Path.GetTempPath(), "syrarix_evmerex3")
        ' The library folder gets INI and Arrays subfolders. The light's INI file gives the same
        ' GUID that Lights.xml places, so the scenery object maps to the light named Edge with a
        ' Blue front colour.
        Directory.CreateDirectory(Path.Combine(sLib, "Arrays"))
        Directory.CreateDirectory(Path.Combine(sLib, "INI"))
        File.WriteAllLines(Path.Combine(sLib, "INI", "Edge.ini"), {"[Light]", "Guid to Call={6f1c2a3b-4d5e-4f60-8172-93a4b5c6d7e8}", "Type=Edge", "Color_Front=Blue"})
        File.WriteAllText(Path.Combine(sLib, "Lights.xml"), "<FSData><SceneryObject lat=""47.5"" lon=""-122.3"" alt=""0"" heading=""90""><LibraryObject name=""{6f1c2a3b-4d5e-4f60-8172-93a4b5c6d7e8}""/></SceneryObject></FSData>")
        TestEnv.OnUI(Sub()
                         Common.listStrips_Data.Clear()
                         ' The form is still open after Cancel, since Cancel answered only the
                         ' folder prompt.
                         Dim frm As Import = Application.OpenForms.OfType(Of Import).FirstOrDefault
                         Assert.NotNull(frm)
                         frm.tbPath_Folder.Text = sLib
                         ' Leaving the box, as the user does, makes the form take the typed
                         ' library folder.
                         TestEnv.Raise(frm.tbPath_Folder, "OnLostFocus", EventArgs.Empty)
                         ' ImportXML is not public, so it is called through reflection with the
                         ' scenery file's path.
                         GetType(Import).GetMethod("ImportXML", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Path.Combine(sLib, "Lights.xml")})
                         frm.Close()
                         ' through the shipped Import.txt and the % section of Colors.txt
                         Dim p As Definitions.Placement = Assert.Single(Assert.Single(Common.listStrips_Data).Placements)
                         ' The placement's model index leads to the light Edge, and its first
                         ' colour index to Blue.
                         Assert.Equal({"Edge", "Blue"}, {Common.listLights(p.ModelIndex).Name, Lists.ColorName(p.ColorIndex(0))})
                         ' an array file (.def) with a PAPI in it: the PAPI-4's four units, then the edge light after it
                         File.WriteAllLines(Path.Combine(sLib, "Lights.def"), {"<47.5|-122.29|0|0", "PAPI_VASI|0|0|0|K/WHITE/3", "Edge|10|0|0|WHITE", "/>"})
                         GetType(Import).GetMethod("ImportDEF", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Path.Combine(sLib, "Lights.def")})
                         ' Skip(1) passes over the strip made by the XML import. The .def file
                         ' must add two more: a PAPI-4 with four placements, then the edge light
                         ' with one placement and an empty Config, which gives " 1".
                         Assert.Equal({"PAPI-4 4", " 1"}, Common.listStrips_Data.Skip(1).Select(Function(s) s.Config & " " & s.Placements.Count))
                     End Sub)
    End Sub

End Class
