' Drives a single-instance window that turns a .def text file of light positions, each measured
' from a reference point, into a scenery XML file. It also makes any missing or changed light
' models with their .ini files, then compiles and copies the result for each checked simulator
' version. Save folders, the .def path, the complexity and the version flags live in shared
' variables; the form copies them into its controls on load and activation, and its handlers write
' edits back. Make_Array reads the file one line at a time: GetHeaderLine sets the reference
' position, heading and tag for a section. For each light line that follows, GetLightDef,
' MakeFileName and CreateModel run in that order, passing their results through the private fields
' of the Array Making region, and the computed position is appended as a SceneryObject. SaveArray
' then compiles that XML once per selected version.
Namespace FS_Airfield_Lights
Public Class MakeArray

    'lets make this a singleton class
    Private Shared frmMakeArray As MakeArray = Nothing

    ''' <summary>
    ''' Only entry point for showing the form; the shared field makes a second call reuse the open
    ''' window instead of creating another one.
    ''' </summary>
    Friend Shared Sub Open()
        If frmMakeArray Is Nothing Then
            'form is not open, so open it
            frmMakeArray = New MakeArray()
            ' Show is non-modal, so Open returns at once and the form lives until it closes, when
            ' Form_Closing resets the shared field.
            frmMakeArray.Show()
        Else
            'form is already loaded, so only bring it to the front
            frmMakeArray.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Restores the checkbox states from the shared save flags; boxes whose flag is False keep
    ''' their designer state.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Airfield Lights Toolkit - Make Light Arrays"
        If bSaveArray_FS9 Then chkSave_FS9.Checked = True
        If bSaveArray_FSX Then chkSave_FSX.Checked = True
        If bSaveArray_P3D Then chkSave_P3D.Checked = True
        If bSaveArray_PV2 Then chkSave_PV2.Checked = True
        EnableControls()
    End Sub

    ''' <summary>
    ''' Runs on every activation, so paths changed elsewhere while this form was in the background
    ''' are shown again when it regains focus.
    ''' </summary>
    Private Sub Form_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        tbPath_Folder_Save_FS9.Text = sPath_Scenery_Save_FS9
        tbPath_Folder_Save_FSX.Text = sPath_Scenery_Save_FSX
        tbPath_Folder_Save_P3D.Text = sPath_Scenery_Save_P3D
        tbPath_Folder_Save_PV2.Text = sPath_Scenery_Save_PV2
        cbComplexity.Text = sArrayComplexity
        tbPath_Def.Text = sPath_Array_Def
        EnableControls()
    End Sub

    ''' <summary>
    ''' Clearing the shared reference is what lets the next Open build a fresh form; without it,
    ''' Open would call BringToFront on a disposed object.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As System.EventArgs) Handles MyBase.FormClosing
        'form is closing, so clear the singleton
        frmMakeArray.Dispose()
        frmMakeArray = Nothing
        'do not call Me.Dispose() here
    End Sub

    ''' <summary>
    ''' A version can be ticked only when its scenery save folder is set, e.g. an empty FSX path
    ''' greys out chkSave_FSX.
    ''' </summary>
    Private Sub EnableControls()
        Me.chkSave_FS9.Enabled = (sPath_Scenery_Save_FS9 <> "")
        Me.chkSave_FSX.Enabled = (sPath_Scenery_Save_FSX <> "")
        Me.chkSave_P3D.Enabled = (sPath_Scenery_Save_P3D <> "")
        Me.chkSave_PV2.Enabled = (sPath_Scenery_Save_PV2 <> "")
    End Sub

    ''' <summary>
    ''' One handler serves both the browse button and the text box losing focus; sender decides
    ''' whether a dialog is shown or the typed text is taken as is.
    ''' </summary>
    Private Sub GetPath_Def(sender As Object, e As EventArgs) Handles btnSelect_Def.Click, tbPath_Def.LostFocus
        Dim fileDlg As New OpenFileDialog

        ' The dialog opens in the folder of the current .def file, or in the arrays folder when no
        ' file has been chosen yet.
        If sender Is Me.btnSelect_Def Then
            'called from select button - open the file path dialog
            If sPath_Array_Def <> "" Then
                'use existing path as default
                fileDlg.InitialDirectory = System.IO.Path.GetDirectoryName(sPath_Array_Def)
            Else
                'no existing path, default to the arrays folder
                fileDlg.InitialDirectory = sPath_Arrays
            End If
            fileDlg.Filter = ".def files|*.def"
            ' On Cancel the old path stays, and the text box below is rewritten with it, which
            ' discards any unsaved typing.
            If fileDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                'if we got a valid folder, set the it
                sPath_Array_Def = fileDlg.FileName
            End If
            fileDlg.Dispose()
            'set the selected path name back into the text box
            tbPath_Def.Text = sPath_Array_Def
        Else
            'called when text box has lost focus - just set the library path from the textbox
            sPath_Array_Def = tbPath_Def.Text
        End If

        ' Enabling depends only on the save folders, so this refresh leaves the checkboxes as they
        ' were unless those folders changed.
        EnableControls()

    End Sub

    ''' <summary>
    ''' Same pattern as GetPath_Def, for the FS9 save folder; a typed path is taken without checking
    ''' that it exists.
    ''' </summary>
    Private Sub GetSaveFolder_FS9(sender As Object, e As EventArgs) Handles btnSelect_Folder_Save_FS9.Click, tbPath_Folder_Save_FS9.LostFocus
        Dim folderDlg As New FolderBrowserDialog

        ' GetDirectoryName drops the last path segment, so the browser opens at the parent of the
        ' current folder, e.g. C:\Scenery\Lights opens at C:\Scenery.
        If sender Is Me.btnSelect_Folder_Save_FS9 Then
            'called from select button - open the folder browse dialog
            If sPath_Scenery_Save_FS9 <> "" Then
                'use existing path as default
                folderDlg.SelectedPath = System.IO.Path.GetDirectoryName(sPath_Scenery_Save_FS9)
            End If
            folderDlg.ShowNewFolderButton = True
            ' Only OK replaces the stored folder; the text box is rewritten either way.
            If folderDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                'if we got a valid folder, set the it
                sPath_Scenery_Save_FS9 = folderDlg.SelectedPath
            End If
            folderDlg.Dispose()
            'set the selected path name back into the text box
            tbPath_Folder_Save_FS9.Text = sPath_Scenery_Save_FS9
        Else
            'called when text box has lost focus - just set the library path from the textbox
            sPath_Scenery_Save_FS9 = tbPath_Folder_Save_FS9.Text
        End If
    End Sub

    ''' <summary>
    ''' Same steps as GetSaveFolder_FS9, working on the FSX folder and controls.
    ''' </summary>
    Private Sub GetSaveFolder_FSX(sender As Object, e As EventArgs) Handles btnSelect_Folder_Save_FSX.Click, tbPath_Folder_Save_FSX.LostFocus
        Dim folderDlg As New FolderBrowserDialog

        If sender Is Me.btnSelect_Folder_Save_FSX Then
            'called from select button - open the folder browse dialog
            If sPath_Scenery_Save_FSX <> "" Then
                'use existing path as default
                folderDlg.SelectedPath = System.IO.Path.GetDirectoryName(sPath_Scenery_Save_FSX)
            End If
            folderDlg.ShowNewFolderButton = True
            If folderDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                'if we got a valid folder, set the it
                sPath_Scenery_Save_FSX = folderDlg.SelectedPath
            End If
            folderDlg.Dispose()
            'set the selected path name back into the text box
            tbPath_Folder_Save_FSX.Text = sPath_Scenery_Save_FSX
        Else
            'called when text box has lost focus - just set the library path from the textbox
            sPath_Scenery_Save_FSX = tbPath_Folder_Save_FSX.Text
        End If
    End Sub

    ''' <summary>
    ''' Same steps as GetSaveFolder_FS9, working on the P3D folder and controls.
    ''' </summary>
    Private Sub GetSaveFolder_P3D(sender As Object, e As EventArgs) Handles btnSelect_Folder_Save_P3D.Click, tbPath_Folder_Save_P3D.LostFocus
        Dim folderDlg As New FolderBrowserDialog

        If sender Is Me.btnSelect_Folder_Save_P3D Then
            'called from select button - open the folder browse dialog
            If sPath_Scenery_Save_P3D <> "" Then
                'use existing path as default
                folderDlg.SelectedPath = System.IO.Path.GetDirectoryName(sPath_Scenery_Save_P3D)
            End If
            folderDlg.ShowNewFolderButton = True
            If folderDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                'if we got a valid folder, set the it
                sPath_Scenery_Save_P3D = folderDlg.SelectedPath
            End If
            folderDlg.Dispose()
            'set the selected path name back into the text box
            tbPath_Folder_Save_P3D.Text = sPath_Scenery_Save_P3D
        Else
            'called when text box has lost focus - just set the library path from the textbox
            sPath_Scenery_Save_P3D = tbPath_Folder_Save_P3D.Text
        End If
    End Sub

    ''' <summary>
    ''' Same steps as GetSaveFolder_FS9, working on the PV2 folder and controls.
    ''' </summary>
    Private Sub GetSaveFolder_PV2(sender As Object, e As EventArgs) Handles btnSelect_Folder_Save_PV2.Click, tbPath_Folder_Save_PV2.LostFocus
        Dim folderDlg As New FolderBrowserDialog

        If sender Is Me.btnSelect_Folder_Save_PV2 Then
            'called from select button - open the folder browse dialog
            If sPath_Scenery_Save_PV2 <> "" Then
                'use existing path as default
                folderDlg.SelectedPath = System.IO.Path.GetDirectoryName(sPath_Scenery_Save_PV2)
            End If
            folderDlg.ShowNewFolderButton = True
            If folderDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                'if we got a valid folder, set the it
                sPath_Scenery_Save_PV2 = folderDlg.SelectedPath
            End If
            folderDlg.Dispose()
            'set the selected path name back into the text box
            tbPath_Folder_Save_PV2.Text = sPath_Scenery_Save_PV2
        Else
            'called when text box has lost focus - just set the library path from the textbox
            sPath_Scenery_Save_PV2 = tbPath_Folder_Save_PV2.Text
        End If
    End Sub

    ''' <summary>
    ''' Bound to Click rather than CheckedChanged, so the Checked values set in Form_Load do not run
    ''' it; all four flags are copied whichever box was clicked.
    ''' </summary>
    Private Sub Version_CheckedChanged(sender As Object, e As EventArgs) Handles chkSave_FS9.Click, chkSave_FSX.Click, chkSave_P3D.Click, chkSave_PV2.Click
        bSaveArray_FS9 = chkSave_FS9.Checked
        bSaveArray_FSX = chkSave_FSX.Checked
        bSaveArray_P3D = chkSave_P3D.Checked
        bSaveArray_PV2 = chkSave_PV2.Checked
        EnableControls()
    End Sub

    ''' <summary>
    ''' Stores the choice for the next session; the XML itself reads cbComplexity.Text directly when
    ''' each SceneryObject is written.
    ''' </summary>
    Private Sub cbComplexity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbComplexity.SelectedIndexChanged
        sArrayComplexity = cbComplexity.Text
    End Sub

    Private Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        ' Uses the text box contents rather than the stored def path, so a path typed but not yet
        ' committed by losing focus is still used.
        Call Make_Array(tbPath_Def.Text)
    End Sub

#Region "Array Making"

    ''' <summary>
    ''' Per-line working state shared by the parsing functions: GetHeaderLine fills the reference
    ''' values and sTag_Header, GetLightDef fills model, position and parameters, MakeFileName sets
    ''' sFileName, and CreateModel reads them all, so these must run in that order for each line.
    ''' </summary>
    Private nLat_Ref As Double
    Private nLon_Ref As Double
    Private nX, nY, nZ As Single
    Private nHdg_Ref As Single
    Private nElev As Single
    Private sParam1 As String
    Private sParam2 As String
    Private sParam3 As String
    Private sParam4 As String
    Private sParam5 As String
    Private sParam6 As String
    Private sColor_Front As String
    Private sColor_Back As String
    Private sTag As String
    Private sTag_Header As String
    Private sFileName As String
    Private sPath_BaseModels As String
    Private sModelName As String
    Private sLightType As String
    Private sINI_New As String
    Private nSequence As Integer
    Private nFlashes As Integer
    Private nSeed As Integer
    Private nSpread_H As Integer
    Private nSpread_V As Integer
    Private nTilt As Integer
    Private nQty_Bulbs As Integer
    Private iIndex_LightList As Integer
    Private nBeacon_Period As Integer
    Private nBeacon_Strobes As Integer
    Private nBeacon_On_Sec As Single
    Private bLightOnly As Boolean
    ''' <summary>
    ''' Lines of the existing .ini for the current model; Make_Array fills it before CreateModel,
    ''' which takes the GUIDs from it, and it is empty when no model file exists yet.
    ''' </summary>
    Private listINI_This As New List(Of String)

    ''' <summary>
    ''' Builds the XML in memory, making models as it goes, and stops at the first bad line with
    ''' sError naming the part that failed and iLine giving the line where it happened.
    ''' </summary>
    Private Sub Make_Array(sPath_Def As String)
        Dim listXML As New List(Of String)
        Dim listModel As New List(Of String)
        Dim listDef As New List(Of String)
        Dim iLine As Integer
        Dim model As Common.Model
        Dim iIndex As Integer
        Dim nLat, nLon As Double
        Dim dist_Ref, nHdg_Lat As Double
        Dim bIsHeader As Boolean
        Dim bNewModelMade As Boolean
        Dim bDoneHeadLine As Boolean
        Dim sXML_Name As String
        Dim sDef_Name As String
        Dim sError As String = ""
        model = New Common.Model
        bNewModelMade = False

        ' Processing goes ahead only when ReadTextFile_List returns a non-zero value; otherwise
        ' the method ends without any message.
        If Utilities.ReadTextFile_List(sPath_Def, listDef) <> 0 Then
            listXML.Add("<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf &
            "<FSData version=""9.0""" & vbCrLf &
            "   xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance'" & vbCrLf &
            "   xsi:noNamespaceSchemaLocation=""bglcomp.xsd"">")

            nHdg_Ref = -1.0
            bIsHeader = False
            bDoneHeadLine = False

            'get a list of available include models
            For Each sPath_This As String In My.Computer.FileSystem.GetFiles(sPath_Lights_INI)
                ' File names without extension, so later lookups compare model names such as
                ' Omni_White rather than full paths.
                listModel.Add(System.IO.Path.GetFileNameWithoutExtension(sPath_This))
            Next
            ' Sorting is needed because each lookup below uses BinarySearch, and new names are
            ' inserted at their sorted position.
            listModel.Sort()

            'process the array file
            bIsHeader = False
            ' Starting True means no section is open, so text before the first line starting with
            ' "<" is ignored and that line opens a section.
            bDoneHeadLine = True
            sError = ""
            ' Counts every line of the file, including blank and comment lines, so the error
            ' message points at the real line in the file.
            iLine = 1

            ' Blank lines and lines starting with ";" or "\\" are skipped but still counted.
            For Each line As String In listDef

                'Trim the line
                line = line.Trim

                'skip over empty lines
                If line <> "" And Not (line.StartsWith(";") Or line.StartsWith("\\")) Then

                    'this is a data line
                    If bDoneHeadLine And line.StartsWith("<") Then
                        ' The rest of the "<" line is the header; if nothing follows the marker,
                        ' bIsHeader stays True and the next data line is read as the header.
                        line = line.Substring(1).Trim
                        bIsHeader = True
                        bDoneHeadLine = False
                    End If

                    If bIsHeader Then

                        'this line should be the array details
                        If line.Trim <> "" Then
                            ' An error here ends the loop, because the check after this block
                            ' exits on any non-empty sError.
                            sError = GetHeaderLine(line)
                            bIsHeader = False
                        End If

                    ElseIf Not bDoneHeadLine Then

                        ' A line starting with "/>" only closes the section and is not parsed as a
                        ' light.
                        If Not line.StartsWith("/>") Then
                            bLightOnly = False
                            ' Assigning Nothing to an Integer gives 0, which CreateModel reads as
                            ' "keep the light list default" unless GetLightDef parses a value.
                            nSpread_H = Nothing
                            nSpread_V = Nothing
                            nTilt = Nothing
                            ' Each light starts with the section tag; a sixth field in the light
                            ' line may replace it.
                            sTag = sTag_Header
                            sError = GetLightDef(line)

                            ' MakeFileName writes the model name into sFileName through its ByRef
                            ' parameter.
                            If sError = "" Then
                                'data line has valid values
                                sError = MakeFileName(sFileName)

                            End If

                            If sError = "" Then
                                'if no errors so far, check if we need to make a new model file
                                listINI_This.Clear()
                                ' A non-negative index means an .ini for this model already
                                ' exists; BinarySearch returns a negative number when it is
                                ' missing.
                                iIndex = listModel.BinarySearch(sFileName, New Utilities.AsciiCompare)

                                'if no include file exists, try again with a "%" prefix
                                If iIndex < 0 Then
                                    ' sFileName keeps the "%" prefix even if this second search
                                    ' also fails, so a new model made below is named with it.
                                    sFileName = "%" & sFileName
                                    iIndex = listModel.BinarySearch(sFileName, New Utilities.AsciiCompare)
                                End If

                                If iIndex >= 0 Then
                                    'this is an existing model file
                                    Utilities.ReadTextFile_List(sPath_Lights_INI & "\" & sFileName & ".ini", listINI_This)
                                End If

                                'get model spec and check if it needs to be written
                                Call CreateModel(model)
                                ' The model is rebuilt only when the generated .ini text differs
                                ' from the stored one joined with CRLF; a missing file compares as
                                ' an empty string, so a new model is always made.
                                sINI_New = MakeModelIni(model)
                                If Not sINI_New.Equals(Join(listINI_This.ToArray, vbCrLf)) Then
                                    bNewModelMade = True
                                    ' The .ini is written only after the model itself is made, so
                                    ' a failed build leaves no .ini that would mark it as
                                    ' existing.
                                    If MakeModels.Make(model, -1, -1) Then
                                        'write the .ini file and add to the list if it went ok
                                        If Utilities.WriteTextFile(sPath_Lights_INI & "\" & model.ElementName & ".ini", sINI_New, False) Then
                                            'if ini file exists, add to list
                                            iIndex = listModel.BinarySearch(sFileName, New Utilities.AsciiCompare)
                                            ' -iIndex - 1 turns BinarySearch's complement back
                                            ' into the insertion point, e.g. a result of -3
                                            ' inserts at index 2, keeping the list sorted for
                                            ' later lines.
                                            If iIndex < 0 Then
                                                'need to add it to keep list in order
                                                listModel.Insert(-iIndex - 1, sFileName)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If sError = "" Then
                                'add the new model to xml
                                'convert X/Y into radius and arctan
                                nY *= 1.5705214855349278E-07
                                ' Turns the X/Y offset into a distance and a bearing; with X of
                                ' zero the bearing is straight along Y, 0 for positive Y and pi
                                ' for negative.
                                If nX = 0 Then
                                    dist_Ref = Math.Abs(nY)
                                    If nY < 0 Then
                                        nHdg_Lat = Math.PI
                                    Else
                                        nHdg_Lat = 0.0
                                    End If
                                Else
                                    ' nX is scaled only here, so both offsets carry the same
                                    ' factor before the distance is computed.
                                    nX *= 1.5705214855349278E-07
                                    dist_Ref = Math.Sqrt(nX * nX + nY * nY)
                                    ' Atan gives an angle from the X axis between -pi/2 and pi/2;
                                    ' adding pi for negative X moves it into the left half, e.g. X
                                    ' -1, Y 0 gives pi.
                                    nHdg_Lat = Math.Atan(nY / nX)
                                    If nX < 0 Then nHdg_Lat += Math.PI
                                    ' Converts the angle to a bearing from Y, e.g. X 1, Y 1 gives
                                    ' pi/4, and X -1, Y 0 gives pi/2 - pi = -pi/2.
                                    nHdg_Lat = Math.PI / 2 - nHdg_Lat 'because we need it from North, not East
                                End If

                                ' The header heading is added to the bearing, so offsets in the
                                ' def file are measured in the array's own frame and rotate with
                                ' it; 0.0174... is pi/180, converting degrees to radians.
                                Call Utilities.PositionFromDistAndHeading(nLat_Ref * 0.017453292519943295, nLon_Ref * 0.017453292519943295, dist_Ref, nHdg_Ref * 0.017453292519943295 + nHdg_Lat, nLat, nLon)
                                ' 57.29... is 180/pi, converting the computed position back to
                                ' degrees; altitude is the header elevation plus the light's Z,
                                ' e.g. 30.4801 + 2 is written as 32.48.
                                listXML.Add(vbCrLf & "<SceneryObject" &
                                    vbCrLf & "  lat=""" & (nLat * 57.29577951308232).ToString & """" &
                                    vbCrLf & "  lon=""" & (nLon * 57.29577951308232).ToString & """" &
                                    vbCrLf & "  alt=""" & (nElev + nZ).ToString("0.0##") & """" &
                                    vbCrLf & "  altitudeIsAgl=""FALSE""" &
                                    vbCrLf & "  pitch=""0.0""" &
                                    vbCrLf & "  bank=""0.0""" &
                                    vbCrLf & "  heading=""" & nHdg_Ref.ToString("0.0") & """" &
                                    vbCrLf & "  imageComplexity=""" & cbComplexity.Text & """>")
                                listINI_This.Clear()
                                ' The .ini is read again because it may only have been written
                                ' during this same line; without it the SceneryObject gets no
                                ' LibraryObject.
                                If Utilities.ReadTextFile_List(sPath_Lights_INI & "\" & sFileName & ".ini", listINI_This) > 0 Then
                                    'this is an existing model file, get the library guid from it.
                                    For Each line2 As String In listINI_This
                                        iIndex = line2.IndexOf("=")
                                        If iIndex > 0 Then
                                            ' sError is used as scratch space for the key name
                                            ' here and reset after the object is closed, so it
                                            ' does not stop the loop.
                                            sError = line2.Substring(0, iIndex).Trim
                                            If sError.Equals("Guid to Call", StringComparison.OrdinalIgnoreCase) Then
                                                listXML.Add("  <LibraryObject name=""" & line2.Substring(iIndex + 1).Trim & """ scale=""1.0"" />")
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If

                                listXML.Add("</SceneryObject>")
                                sError = ""
                            End If

                        End If

                        'look for end of data section
                        bDoneHeadLine = line.EndsWith("/>")

                    End If

                End If

                ' Stops at the first error so iLine still points at the bad line; lines already
                ' added to listXML are discarded because nothing is written.
                If sError <> "" Then
                    Exit For
                End If
                ' Incremented after the error check, so the reported line is the one that failed.
                iLine += 1

            Next

            ' The XML is written only when the whole file parsed; its name is the def file's base
            ' name, placed in the arrays folder.
            If sError = "" Then
                'all data read successfuly
                listXML.Add("</FSData>")
                sDef_Name = sPath_Arrays & "\" & System.IO.Path.GetFileNameWithoutExtension(sPath_Def)

                ' Each checked version is compiled and copied in turn, passing version codes 0 to
                ' 3.
                If Utilities.WriteTextFile_List(sDef_Name & ".xml", listXML, False, 0) Then
                    'write the .xml file

                    If chkSave_FS9.Checked Then
                        'create FS9 file and copy it to the scenery folder
                        If Not SaveArray(sDef_Name, 0, sPath_Scenery_Save_FS9) Then
                            ' A failed compile or copy ends the method quietly, skipping later
                            ' versions and the success message.
                            Exit Sub
                        End If
                    End If

                    If chkSave_FSX.Checked Then
                        'create FSX file and copy it to the scenery folder
                        If Not SaveArray(sDef_Name, 1, sPath_Scenery_Save_FSX) Then
                            Exit Sub
                        End If
                    End If

                    If chkSave_P3D.Checked Then
                        'create P3D file and copy it to the scenery folder
                        If Not SaveArray(sDef_Name, 2, sPath_Scenery_Save_P3D) Then
                            Exit Sub
                        End If
                    End If

                    If chkSave_PV2.Checked Then
                        'create PV2 file and copy it to the scenery folder
                        If Not SaveArray(sDef_Name, 3, sPath_Scenery_Save_PV2) Then
                            Exit Sub
                        End If
                    End If

                    sError = "Light array for selected FlightSim versions created and saved to specified folders. "
                    If bNewModelMade Then sError += " Don't forget to make new library files."
                    ' The success note adds a reminder about library files only when at least one
                    ' model was made during this run.
                    MessageBox_NonModal.MsgBox_NonModal(sError, 0, 5000, False)

                End If

            ElseIf sError <> "*" Then
                'error during processing data
                MsgBox("Invalid " & sError & " at Line " & iLine.ToString)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Compiles the XML for one version and copies the .bgl with the same base name into the save
    ''' folder; an empty save folder counts as success without copying.
    ''' </summary>
    Private Function SaveArray(sXML As String, fFSver As Integer, sPath_Save As String) As Boolean

        'create each FS version and move it into the appropriate scenery folder
        If CompileBGL(sXML & ".xml", fFSver) Then
            If sPath_Save <> "" Then
                ' A copy result of zero or less is treated as failure.
                If Utilities.CopyFileToFolder(sXML & ".bgl", sPath_Save, True) <= 0 Then Return False
            End If
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Parses "lat | lon | elevation | heading [| tag]" into the reference fields and returns the
    ''' name of the first field that fails, or "" on success.
    ''' </summary>
    Private Function GetHeaderLine(line As String) As String
        'take the values from the header line and place into the data area
        Dim sDatum(), sTxt As String
        Dim nElev_Adjust As Double

        Dim sError As String = ""

        If line.Trim <> "" Then
            sDatum = Split(line, "|")
            sError = "header"
            ' sError is advanced field by field, so a failure leaves the name of the part being
            ' read, e.g. "header" for fewer than four fields.
            If sDatum.Count >= 4 Then

                'read latitude
                sError = "latitude"
                ' EvaluatePos receives the limit, and a result above 90 (or 180 for longitude) is
                ' taken as a failed parse.
                nLat_Ref = Utilities.EvaluatePos(sDatum(0).Trim, 90)
                If nLat_Ref <= 90 Then

                    'read longitude
                    sError = "longitude"
                    nLon_Ref = Utilities.EvaluatePos(sDatum(1).Trim, 180)
                    If nLon_Ref <= 180 Then

                        sError = ""
                        'read elevation
                        sTxt = sDatum(2).Trim
                        nElev_Adjust = 1
                        ' An elevation ending in F is scaled by 0.304801, e.g. "100F" gives
                        ' 30.4801; one ending in M is used as written.
                        If sTxt.EndsWith("F", StringComparison.Ordinal) Then
                            nElev_Adjust = 0.304801
                        ElseIf Not sTxt.EndsWith("M", StringComparison.Ordinal) Then
                            ' A value with no suffix gets a trailing space, so the
                            ' single-character trim below removes that space and not a digit, e.g.
                            ' "100" stays 100.
                            sTxt += " "
                        End If
                        Try
                            nElev = Single.Parse(sTxt.Substring(0, sTxt.Length - 1).Trim) * nElev_Adjust
                        Catch ex As Exception
                            sError = "elevation"
                        End Try

                        'read heading
                        If sError = "" Then
                            Try
                                ' The reference heading is in degrees and is also written as every
                                ' SceneryObject's heading.
                                nHdg_Ref = Single.Parse(sDatum(3).Trim)
                            Catch ex As Exception
                                sError = "heading"
                            End Try
                            ' Without a fifth field the tag is the rounded heading, e.g. 270.4
                            ' gives "_270"; more than five fields also fall back to the heading.
                            If sError = "" And sDatum.Count = 5 Then
                                sTag_Header = "_" & sDatum(4).Trim
                            Else
                                sTag_Header = "_" & CInt(nHdg_Ref).ToString
                            End If

                        End If

                    End If

                End If

            End If

        End If

        Return sError

    End Function

    ''' <summary>
    ''' Parses "model | X | Y | Z | params [| tag]" into the working fields, then checks the
    ''' parameters for the model type, returning "" or the name of what failed.
    ''' </summary>
    Private Function GetLightDef(line As String) As String

        Dim nIndex As Integer
        Dim nElev_Adjust As Double
        Dim dElev As Single
        Dim sDatum() As String
        Dim sNum As String
        Dim n As Integer

        Dim sError As String = ""

        If line <> "" Then

            sDatum = Split(line, "|")
            ' Exactly five or six fields are accepted; any other count reports "light definition".
            If sDatum.Count = 5 Or sDatum.Count = 6 Then

                'read model
                sModelName = sDatum(0).Trim

                ' A name ending in "_LO" marks a light-only model and is matched against the light
                ' list without that suffix.
                bLightOnly = sModelName.EndsWith("_LO", StringComparison.OrdinalIgnoreCase)
                If bLightOnly Then
                    'lightonly model
                    sModelName = sModelName.Substring(0, sModelName.Length - 3)
                End If

                ' Searches from the end, case-insensitively; when nothing matches, the loop
                ' finishes with nIndex at -1.
                For nIndex = listLights.Count - 1 To 0 Step -1
                    If listLights(nIndex).Name.Equals(sModelName, StringComparison.OrdinalIgnoreCase) Then Exit For
                Next

                ' The bulb count from the light list is the default, which the parameters may
                ' override below.
                If nIndex >= 0 Then

                    iIndex_LightList = nIndex
                    nQty_Bulbs = listLights(iIndex_LightList).Qty_Bulbs

                    ' Appending "-" makes IndexOf always succeed, so sLightType is the part before
                    ' the first hyphen, or the whole name if it has none.
                    nIndex = (sModelName & "-").IndexOf("-")
                    If nIndex < 0 Then
                        sLightType = sModelName
                    Else
                        sLightType = sModelName.Substring(0, nIndex)
                    End If

                    Try

                        'get position data in array
                        n = 1
                        ' Reads X, Y and Z with the same F/M suffix rule as the header elevation;
                        ' a parse failure is caught below as "light position specification".
                        While n < 4

                            sNum = sDatum(n).Trim

                            If sNum = "" Then
                                ' A blank coordinate stops reading, leaving n below 4 so the
                                ' parameter split is skipped.
                                Exit While
                            End If

                            nElev_Adjust = 1
                            If sNum.EndsWith("F", StringComparison.Ordinal) Then
                                nElev_Adjust = 0.304801
                            ElseIf Not sNum.EndsWith("M", StringComparison.Ordinal) Then
                                sNum += " "
                            End If

                            dElev = Single.Parse(sNum.Substring(0, sNum.Length - 1).Trim) * nElev_Adjust
                            Select Case n
                                Case 1 : nX = dElev
                                Case 2 : nY = dElev
                                Case Else : nZ = dElev
                            End Select
                            n += 1

                        End While

                        If n = 4 Then

                            'get model params and resolve each sub parameter
                            sParam1 = "" : sParam2 = "" : sParam3 = "" : sParam4 = "" : sParam5 = "" : sParam6 = ""
                            n = 0
                            While True

                                ' Splits the fifth field on "/" into at most six parameters, e.g.
                                ' "Red/3/40" gives sParam1 "Red", sParam2 "3", sParam3 "40".
                                nIndex = sDatum(4).IndexOf("/")
                                If nIndex >= 0 Then
                                    sNum = sDatum(4).Substring(0, nIndex).Trim
                                    ' Appending a space keeps Substring valid when "/" is the last
                                    ' character.
                                    sDatum(4) = (sDatum(4) & " ").Substring(nIndex + 1).Trim
                                Else
                                    sNum = sDatum(4).Trim
                                    sDatum(4) = ""
                                End If

                                Select Case n
                                    ' Each step also stores the unsplit remainder in the next
                                    ' parameter, so whatever is left when the loop stops ends up
                                    ' in the last parameter reached.
                                    Case 0 : sParam1 = sNum : sParam2 = sDatum(4)
                                    Case 1 : sParam2 = sNum : sParam3 = sDatum(4)
                                    Case 2 : sParam3 = sNum : sParam4 = sDatum(4)
                                    Case 3 : sParam4 = sNum : sParam5 = sDatum(4)
                                    ' The sixth parameter takes the whole remainder, including any
                                    ' further "/" characters.
                                    Case 4 : sParam5 = sNum : sParam6 = sDatum(4) : Exit While
                                End Select
                                If sDatum(4).Trim = "" Then
                                    Exit While
                                End If
                                n += 1
                            End While

                        End If

                    Catch ex As Exception
                        sError = "light position specification"
                    End Try

                Else
                    sError = "light name"
                End If

                If sDatum.Count = 6 Then
                    ' A non-empty sixth field replaces the section tag for this light only.
                    If sDatum(5) <> "" Then sTag = "_" & sDatum(5).Trim
                End If

            Else
                sError = "light definition"
            End If

        End If

        ' Parameter checks per model family; a failed Integer.TryParse sets its target to 0, so a
        ' bad bulb count becomes 0 rather than an error.
        If sError = "" Then
            'test model data
            Try

                If sModelName.Equals("Omni", StringComparison.OrdinalIgnoreCase) Then

                    sColor_Front = sParam1
                    If sParam2 <> "" Then Integer.TryParse(sParam2, nQty_Bulbs)

                    ' Exit Try skips the error; the color must be non-empty and found in
                    ' listColor, which BinarySearch requires to be sorted by Compare_Color.
                    If Not (sColor_Front = "" Or listColor.BinarySearch(New Common.Color(sColor_Front, ""), New Common.Compare_Color) < 0) Then Exit Try
                    sError = "color"

                ElseIf sModelName.Equals("Split", StringComparison.OrdinalIgnoreCase) Then

                    sColor_Front = sParam1 : sColor_Back = sParam2
                    If sParam3 <> "" Then Integer.TryParse(sParam3, nQty_Bulbs)

                    ' Both colors must pass the same non-empty and in-list check.
                    If Not (sColor_Front = "" Or listColor.BinarySearch(New Common.Color(sColor_Front, ""), New Common.Compare_Color) < 0 Or sColor_Back = "" Or listColor.BinarySearch(New Common.Color(sColor_Back, ""), New Common.Compare_Color) < 0) Then Exit Try
                    sError = "color"

                ElseIf sModelName.StartsWith("Approach", StringComparison.OrdinalIgnoreCase) Then

                    sColor_Front = sParam1
                    If sParam2 <> "" Then Integer.TryParse(sParam2, nQty_Bulbs)
                    If sParam3 <> "" Then Integer.TryParse(sParam3, nSpread_H)
                    If sParam4 <> "" Then Integer.TryParse(sParam4, nSpread_V)
                    If sParam5 <> "" Then Integer.TryParse(sParam5, nTilt)

                    If Not (sColor_Front = "" Or listColor.BinarySearch(New Common.Color(sParam1, ""), New Common.Compare_Color) < 0) Then Exit Try
                    sError = "color"

                ElseIf sModelName.StartsWith("Strobe", StringComparison.OrdinalIgnoreCase) Then

                    ' Sequence and flash count use Parse, so a missing or non-numeric value throws
                    ' and the exception message becomes the error.
                    nSequence = Integer.Parse(sParam1) : nFlashes = Integer.Parse(sParam2)
                    ' A negative sequence selects a fixed spread of 120 by 180 with seed 1, e.g.
                    ' "-3/8" gives sequence 3 of 8.
                    If nSequence < 0 Then
                        nSequence = -nSequence
                        nSpread_H = 120
                        nSpread_V = 180
                        nSeed = 1
                    Else
                        If sParam3 <> "" Then
                            Integer.TryParse(sParam3, nSeed)
                        Else
                            nSeed = 1
                        End If
                        If sParam4 <> "" Then Integer.TryParse(sParam4, nQty_Bulbs)
                        If sParam5 <> "" Then
                            Integer.TryParse(sParam5, nSpread_H)
                        Else
                            nSpread_H = 0
                        End If
                        If sParam6 <> "" Then
                            Integer.TryParse(sParam6, nSpread_V)
                        Else
                            nSpread_V = 0
                        End If
                    End If

                    ' Only 8 or 16 flashes are accepted, with the sequence no higher than the
                    ' flash count.
                    If (nFlashes = 8 Or nFlashes = 16) And (nSequence <= nFlashes) Then Exit Try
                    sError = "sequence/flashes number"

                ElseIf sModelName.StartsWith("Beacon", StringComparison.OrdinalIgnoreCase) Then

                    Integer.TryParse(sParam1, nBeacon_Period)
                    ' An empty, unreadable or zero period becomes 30.
                    If nBeacon_Period = 0 Then nBeacon_Period = 30                    'default period to 30 secs
                    Single.TryParse(sParam2, nBeacon_On_Sec)
                    ' An empty, unreadable or zero on time becomes 1.0, since TryParse leaves 0 on
                    ' failure.
                    If nBeacon_On_Sec = Nothing Then nBeacon_On_Sec = 1.0F            'default on time to 1 sec
                    Integer.TryParse(sParam3, nBeacon_Strobes)
                    ' Beacon_S always uses 30 strobes, whatever the third parameter says.
                    If sModelName.Equals("Beacon_S", StringComparison.OrdinalIgnoreCase) Then Me.nBeacon_Strobes = 30

                    ' Without a fourth parameter the bulb count stays the light list default.
                    If sParam4 = "" Then Exit Try
                    Integer.TryParse(sParam4, nQty_Bulbs)

                Else
                    ' For any other model the first parameter is the bulb count, and "*" keeps the
                    ' default.
                    If sParam1 <> "*" Then
                        Integer.TryParse(sParam1, nQty_Bulbs)
                    End If

                End If

            Catch ex As Exception
                sError = ex.Message
            End Try

        End If

        Return sError

    End Function

    ''' <summary>
    ''' The parameter matches the field sFileName by name, since VB ignores case, and Make_Array
    ''' passes that field, so this writes the field directly.
    ''' </summary>
    Private Function MakeFileName(ByRef sFilename As String) As String

        Dim sError As String = ""

        Try
            If sModelName.Equals("Omni", StringComparison.OrdinalIgnoreCase) Then
                sFilename = sModelName & "_" & sColor_Front

            ElseIf sModelName.Equals("Split", StringComparison.OrdinalIgnoreCase) Then
                sFilename = sModelName & "_" & sColor_Front & "-" & sColor_Back
                ' A split light with the same color on both sides gets no tag, e.g.
                ' "Split_Red-Red", while "Split_Red-Green_270" carries it.
                If Not sColor_Front.Equals(sColor_Back, StringComparison.OrdinalIgnoreCase) Then
                    sFilename &= sTag
                End If

            ElseIf sModelName.StartsWith("Approach", StringComparison.OrdinalIgnoreCase) Then
                sFilename = sModelName & "_" & sColor_Front & sTag

            ElseIf sModelName.StartsWith("Strobe", StringComparison.OrdinalIgnoreCase) Then
                ' e.g. sequence 3 of 8 flashes with tag "_270" gives "Strobe_3of8_270".
                sFilename = sModelName & "_" & nSequence.ToString & "of" & nFlashes.ToString & sTag

            ElseIf sModelName.Equals("Beacon", StringComparison.OrdinalIgnoreCase) Then
                ' Only the exact name "Beacon" encodes its timings; variants such as Beacon_S fall
                ' to the last branch, e.g. "Beacon_S_270".
                sFilename = sModelName & "_" & nBeacon_Period.ToString & "-" & nBeacon_On_Sec.ToString & "-" & nBeacon_Strobes.ToString & sTag

            Else
                sFilename = sModelName & sTag

            End If

        Catch ex As Exception
            sError = ex.Message
        End Try

        Return sError

    End Function

    ''' <summary>
    ''' Builds the model spec from the working fields for MakeModelIni and MakeModels.Make; the
    ''' GUIDs come from listINI_This, so it must be filled first.
    ''' </summary>
    Private Sub CreateModel(ByRef model As Common.Model)

        Dim nIndex2 As Integer
        Dim sName, sValue, sThis As String

        ' Replacing the object through ByRef gives the caller a fresh model for each light, with
        ' no values left over from the previous one.
        model = New Common.Model

        model.ElementName = sFileName
        model.LightOnly = bLightOnly
        model.AllInOne = False
        model.QtyBulbs = nQty_Bulbs
        model.LightTypeIndex = iIndex_LightList
        ' Spreads, range and base model start from the light list entry; text that does not parse
        ' gives 0.
        Integer.TryParse(listLights.Item(model.LightTypeIndex).Spread_H, model.Spread_H)
        Integer.TryParse(listLights.Item(model.LightTypeIndex).Spread_V, model.Spread_V)
        Integer.TryParse(listLights.Item(model.LightTypeIndex).Range_M, model.Range_M)
        model.BaseModel = listLights.Item(model.LightTypeIndex).BaseModel
        model.Heading = nHdg_Ref

        ' The light type decides which fields apply; strobe and beacon models use a fixed color
        ' name instead of a parsed color.
        If sLightType.StartsWith("STROBE", StringComparison.OrdinalIgnoreCase) Then
            model.Strobe_Sequence = nSequence
            model.Strobe_Flashes = nFlashes
            model.Strobe_Seed = nSeed
            model.Color_Front = "STROBE"
        ElseIf sLightType.StartsWith("BEACON", StringComparison.OrdinalIgnoreCase) Then
            model.Color_Front = "BEACON"
            model.Beacon_Period = nBeacon_Period
            model.Beacon_On_Sec = nBeacon_On_Sec
            model.Beacon_Strobes = nBeacon_Strobes
            ' Beacons and omni lights are written with heading 0, while other types take the
            ' header heading.
            model.Heading = 0.0
        ElseIf sLightType.Equals("OMNI", StringComparison.OrdinalIgnoreCase) Then
            model.Heading = 0.0
            model.Color_Front = sColor_Front
        Else
            model.Color_Front = sColor_Front
            model.Color_Back = sColor_Back
            ' Shadows are turned off for names starting with Approach except the plain "Approach"
            ' model.
            model.KillShadow = sModelName.StartsWith("APPROACH", StringComparison.OrdinalIgnoreCase) AndAlso Not sModelName.Equals("Approach", StringComparison.OrdinalIgnoreCase)
        End If

        ' Only positive values override the light list, so the 0 set for each line keeps the
        ' defaults.
        If nSpread_H > Nothing Then model.Spread_H = nSpread_H
        If nSpread_V > Nothing Then model.Spread_V = nSpread_V
        If nTilt > Nothing Then model.Slope = nTilt

        'get gui numbers from the lib file if this is an existing object
        For Each sThis In listINI_This

            ' An existing .ini keeps its GUIDs, so rebuilding a model reuses the same library
            ' identities.
            nIndex2 = sThis.IndexOf("=")
            If nIndex2 > 0 Then
                sName = sThis.Substring(0, nIndex2).Trim
                sValue = sThis.Substring(nIndex2 + 1).Trim
                If sName.Equals("Guid to Call", StringComparison.OrdinalIgnoreCase) Then
                    model.Guid_Call = sValue
                ElseIf sName.Equals("Guid to Attach", StringComparison.OrdinalIgnoreCase) Then
                    model.Guid_Attach = sValue
                End If
            End If
        Next

        ' In VB a Nothing string compares equal to "", so a GUID not found in the .ini also gets a
        ' new one.
        If model.Guid_Call = "" Then
            model.Guid_Call = Utilities.GuidToFS9Format(Guid.NewGuid.ToString)
        End If

        If model.Guid_Attach = "" Then
            model.Guid_Attach = Utilities.GuidToFS9Format(Guid.NewGuid.ToString)
        End If

    End Sub

#End Region

End Class
End Namespace
