Imports System.IO

Namespace SYRARIX
Partial Public Class MainPanel

#Region "Project menu"
    Private bFillingProjects As Boolean = False   'cbProjects being (re)filled; its selection opens nothing

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Project menu opening: the project list and the items that need a project
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub mnuProject_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles mnuProject.MouseDown
        Dim bProject As Boolean = sProject_ID <> ""

        lbFileSelect.Visible = False
        FillProjectList()
        mnuProject_Select.Enabled = cbProjects.Items.Count > 0
        mnuProject_Delete.Enabled = bProject
        mnuProject_Save.Enabled = bProject
        mnuProject_SaveAs.Enabled = bProject
        mnuProject_ClearData.Enabled = listStrips_Data.Count > 0
        mnuProject_Compile.Enabled = bProject
        mnuProject_Import.Enabled = bProject
        mnuProject_GetAirportData.Enabled = bProject
    End Sub

    Private Sub mnuProject_Select_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_Select.Click
        FillProjectList()
    End Sub

    Private Sub cbProjects_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbProjects.MouseEnter
        If cbProjects.Items.Count > 0 Then cbProjects.DroppedDown = True
    End Sub

    Private Sub cbProjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbProjects.SelectedIndexChanged
        If bFillingProjects OrElse cbProjects.SelectedIndex < 0 Then Exit Sub
        mnuProject.HideDropDown()
        OpenProject(cbProjects.Text)
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  New, empty project: its folder under Projects\ and its Project.ini
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub mnuProject_Create_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_Create.Click
        Dim sName As String = AskProjectName("Name of the new project:", "Create New Project")

        If sName = "" Then Exit Sub
        sProject_ID = sName
        sPath_ProjectFolder = sPath_Projects & "\" & sProject_ID
        TwyLighting.ExtractParams()          'project lighting starts from the program defaults
        sPath_Airport_Ref = ""
        sProject_ICAO = ""
        ClearAllAirportData()
        ClearPlacements()
        SaveProjectINI(False)
        ShowProject()
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Delete the current project's folder, after confirmation
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub mnuProject_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_Delete.Click
        If sProject_ID = "" Then Exit Sub
        If MsgBox("Delete project """ & sProject_ID & """ and all of its files?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub

        If DeleteFolder(sPath_ProjectFolder, False, True) Then
            sProject_ID = ""
            sPath_ProjectFolder = sPath_Projects & "\"
            sPath_Airport_Ref = ""
            sProject_ICAO = ""
            ClearAllAirportData()
            ClearPlacements()
            ShowProject()
        End If
    End Sub

    Private Sub mnuProject_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_Save.Click
        SaveProject()
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Save the current placements and settings as a new project, which becomes current
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub mnuProject_SaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_SaveAs.Click
        Dim sName As String = AskProjectName("Save the placement data as project:", "Save Placement Data As")

        If sName = "" Then Exit Sub
        sProject_ID = sName
        sPath_ProjectFolder = sPath_Projects & "\" & sProject_ID
        SaveProject()
        ShowProject()
    End Sub

    Private Sub mnuProject_ClearData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_ClearData.Click
        ClearPlacements()
        GetDataBounds()
        CalcScalingFactors(True)
    End Sub

    Private Sub mnuProject_Compile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_Compile.Click
        MakeLibrary.Open()
    End Sub

    Private Sub mnuProject_Import_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_Import.Click
        Import.Open()
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Browse for the airport reference file (FS9/FSX/P3D .bgl or .xml)
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub mnuProject_GetAirportData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_GetAirportData.Click
        Dim sFolder As String = GetFileFolder(sPath_Airport_Ref)
        Dim sTitle As String = "Please select the airport reference file"
        Dim sPath As String

        lbFileSelect.Visible = False
        sPath = GetFileToOpen(sFolder, False, TEMPLATE_APFILEs, "", sTitle)
        If sPath <> "" Then
            mnuProject.HideDropDown()
            LoadAirportFile(sPath)
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Show the current airport file in tbFileAP, the recently used ones in lbFileSelect
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub mnuProject_GetAirportData_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_GetAirportData.MouseEnter
        Dim rect As Rectangle

        tbFileSelect = tbFileAP
        bCheckFileExists = False
        tbFileSelect.Text = sPath_Airport_Ref
        bCheckFileExists = True

        lbFileSelect.Items.Clear()
        For Each sPath As String In listMRU_Airports
            lbFileSelect.Items.Add(sPath)
        Next
        iFileSelect = -1
        If lbFileSelect.Items.Count > 0 Then
            ' below the file name box, beside the Project menu's drop-down
            rect = RectangleToClient(mnuProject.DropDown.Bounds)
            lbFileSelect.Location = New Point(rect.Right + 2, rect.Bottom + 2)
            lbFileSelect.Width = Math.Max(lbFileSelect.Width, pbData.Right - lbFileSelect.Left)
            lbFileSelect.Visible = True
            lbFileSelect.BringToFront()
        End If
    End Sub

    ' A typed or pasted name is loaded as soon as it names an airport file.
    Private Sub tbFileAP_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbFileAP.TextChanged
        Dim sPath As String = tbFileAP.Text.Trim

        If Not bCheckFileExists OrElse Not IsAirportFile(sPath) Then Exit Sub
        mnuProject.HideDropDown()
        lbFileSelect.Visible = False
        LoadAirportFile(sPath)
    End Sub

    ' Mono leaves the key focus in the closed menu's file box: the form's control takes it back, so that Ctrl-C
    ' reaches the form's KeyDown; the box then takes it again only when clicked.
    Private Sub mnuProject_GetAirportData_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProject_GetAirportData.DropDownClosed
        If ActiveControl IsNot Nothing Then ActiveControl.Focus()
    End Sub

    Private Sub tbFileAP_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tbFileAP.MouseDown
        tbFileAP.Focus()
    End Sub

    Private Sub lbFileSelect_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFileSelect.SelectedIndexChanged
        iFileSelect = lbFileSelect.SelectedIndex
        If iFileSelect < 0 Then Exit Sub
        Dim sPath As String = lbFileSelect.Items(iFileSelect).ToString

        lbFileSelect.Visible = False
        mnuProject.HideDropDown()
        bCheckFileExists = False
        If tbFileSelect IsNot Nothing Then tbFileSelect.Text = sPath
        bCheckFileExists = True
        If FileExists(sPath, True) Then LoadAirportFile(sPath)
    End Sub
#End Region

#Region "Project data"
    ''' <summary>
    ''' Asks for a project name and makes its folder; returns the name made valid as a folder name,
    ''' or "" when it is empty or already used (the user is told).
    ''' </summary>
    Private Function AskProjectName(ByVal sPrompt As String, ByVal sTitle As String) As String
        Dim sName As String = MakeValidFolderName(InputBox(sPrompt, sTitle)).Trim

        If sName = "" Then
            MsgBox("A project needs a name.  No project was created.")
        ElseIf FolderExists(sPath_Projects & "\" & sName) Then
            MsgBox("Project """ & sName & """ already exists.  Please choose another name.")
            sName = ""
        ElseIf Not CreateFolder(sPath_Projects & "\" & sName, False) Then
            sName = ""
        End If
        Return sName
    End Function

    ' Nothing is left selected, so picking any project, the current one too, (re)opens it.
    Private Sub FillProjectList()
        bFillingProjects = True
        cbProjects.Items.Clear()
        If FolderExists(sPath_Projects) Then
            For Each sFolder As String In My.Computer.FileSystem.GetDirectories(sPath_Projects)
                cbProjects.Items.Add(GetLastPathElement(sFolder))
            Next
        End If
        bFillingProjects = False
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Make a project current: its settings, its airport outlines and its placed lights
    ' CALLED BY: cbProjects_SelectedIndexChanged(), Form_Load()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Sub OpenProject(ByVal sName As String)
        sProject_ID = sName
        sPath_ProjectFolder = sPath_Projects & "\" & sProject_ID
        ' a project without these keys must not keep the previous project's airport
        sPath_Airport_Ref = ""
        sProject_ICAO = ""
        GetProjectINI()

        ClearAllAirportData()
        If FileExists(sPath_Airport_Ref, True) AndAlso GetAirportOutlines(sPath_Airport_Ref, sProject_ICAO) Then PosnACatAirport()
        ClearPlacements()
        ReadPlacements(sPath_ProjectFolder, listStrips_Data)
        ShowProject()
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Write the project's settings and placed lights to its folder
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Function SaveProject() As Boolean
        If sProject_ID = "" OrElse Not CreateFolder(sPath_ProjectFolder, False) Then Return False
        SaveProjectINI(False)
        If Not SavePlacements(sPath_ProjectFolder, listStrips_Data) Then Return False
        bChanges = False
        Return True
    End Function

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Read an airport file's outlines into the current project, remember it, draw it
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Function LoadAirportFile(ByVal sPath As String) As Boolean
        If Not GetAirportOutlines(sPath, "") Then
            ' a refused file has cleared the airport: the project's own is read again
            If FileExists(sPath_Airport_Ref) Then GetAirportOutlines(sPath_Airport_Ref, sProject_ICAO)
            Return False
        End If
        PosnACatAirport()

        sPath_Airport_Ref = sPath
        sProject_ICAO = sAirport_ICAO
        listMRU_Airports.RemoveAll(Function(s) s.Equals(sPath, StringComparison.OrdinalIgnoreCase))
        listMRU_Airports.Insert(0, sPath)
        If sProject_ID <> "" Then SaveProjectINI(False)
        ShowProject()
        Return True
    End Function

    ' Options → Reposition A/C when Data Loaded: the aircraft goes to the airport's reference point, on the ground
    Private Sub PosnACatAirport()
        If bPosnACatStartup Then SetUserACPosn(ARP_Lat, ARP_Lon, nSim_Hdg, ARP_Elev, False, False)
    End Sub

    Private Function IsAirportFile(ByVal sPath As String) As Boolean
        Dim sExt As String = Path.GetExtension(sPath)

        Return (sExt.Equals(".bgl", StringComparison.OrdinalIgnoreCase) OrElse sExt.Equals(".xml", StringComparison.OrdinalIgnoreCase)) _
            AndAlso FileExists(sPath, False)
    End Function

    ' The placed lights and their undo/redo history.
    Private Sub ClearPlacements()
        listStrips_Data.Clear()
        listUndo.Clear()
        listRedo.Clear()
        btnUndo.Enabled = False
        btnRedo.Enabled = False
        iStrip_Selected = -1
        iStrip_Captured = -1
        iStrip_LastSelected = -1
        iPlacement_Selected = -1
        iPlacement_Captured = -1
        iPlacement_LastSelected = -1
        bChanges = False
    End Sub

    ' Title, then the view fitted to the airport and the placed lights.
    Private Sub ShowProject()
        sTitle = APP_NAME & " " & APP_VERSION
        If sProject_ID <> "" Then sTitle &= " - " & sProject_ID
        If Communications.sTitle_Communications <> "" Then MakeTitle_Sim() Else Me.Text = sTitle

        GetDataBounds()
        Init_DataView(True, False)
    End Sub
#End Region

End Class
End Namespace
