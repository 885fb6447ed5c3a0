' Imports light placements from three kinds of project data file (BGL, XML and DEF) into
' listStrips_Data as Strip objects, each holding one or more Placements. Choosing a folder that
' has INI and Arrays subfolders runs MakeXrefs, which fills the shared lookup lists: INI files
' keyed by GUID, color renames from Colors.txt, and type-to-model rows from Import.txt. btnGo
' picks a file and dispatches on its extension. ImportBGL and ImportXML match each object's GUID
' to an INI file and let AddINIData read it, while ImportDEF parses arrays of lights itself
' through GetHeaderLine and GetLightDef. Every path ends in FinalizeImport; anything that cannot
' be matched is collected in listNoImport and listed to the user after the import.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports FSUIPC
Imports System.Runtime.InteropServices
Imports Ionic
Imports System.ComponentModel

Namespace SYRARIX
Public Class Import

    ''' <summary>
    ''' Key names matched against the per-object INI files, both through GetCfgItem and by the
    ''' exact, case-sensitive Equals tests in the AddINIData line loop.
    ''' </summary>
    Friend Const INI_USE_EFFECT As String = "Use Effect"
    Friend Const INI_QTY_BULBS As String = "No. Bulbs"
    Friend Const INI_KILL_SHADOW As String = "Kill Shadow"
    Friend Const INI_LIGHT_ONLY As String = "Light Only"
    Friend Const INI_ATT_TO_SCENERY As String = "Attach to Scenery"
    Friend Const INI_ALL_IN_ONE As String = "All in One"
    Friend Const INI_GUID_CALL As String = "Guid to Call"
    Friend Const INI_GUID_ATTACH As String = "Guid to Attach"
    Friend Const INI_COLOR_FRONT As String = "Color_Front"
    Friend Const INI_COLOR_BACK As String = "Color_Back"
    Friend Const INI_STROBE_SEQUENCE As String = "Strobe Firing Sequence"
    Friend Const INI_STROBE_FLASHES As String = "Total Strobe Flashes"
    Friend Const INI_STROBE_SEED As String = "Strobe Seed"
    Friend Const INI_START_SEED As String = "Start Seed"
    Friend Const INI_BEACON_PERIOD As String = "Beacon Period (sec.)"
    Friend Const INI_BEACON_ON_SEC As String = "Beacon On (sec.)"
    Friend Const INI_BEACON_STROBES As String = "Beacon Strobes/min."
    Friend Const INI_BASEMODEL As String = "Base Model Name"
    Friend Const INI_HEADING As String = "Heading (deg.)"
    Friend Const INI_TILT As String = "Slope (deg.)"
    Friend Const INI_SPREAD_H As String = "Horizontal Spread (deg.)"
    Friend Const INI_SPREAD_V As String = "Vertical Spread (deg.)"
    Friend Const INI_TYPE As String = "Type"
    Friend Const INI_LOD_SIZE_MIN As String = "LOD-Variable Size - Min (m.)"
    Friend Const INI_LOD_SIZE_MAX As String = "LOD-Variable Size - Max (m.)"
    Friend Const INI_LOD_RANGE As String = "LOD-Variable Range (nm.)"

    ''' <summary>
    ''' The form instance opened last; Form_Closing clears it only when that same instance closes.
    ''' </summary>
    Private Shared frmMe As Import = Nothing

    ''' <summary>
    ''' Project folder, kept across openings of the form because it is Shared, so Form_Load only
    ''' prompts for a folder when none has been chosen yet.
    ''' </summary>
    Private Shared sPath_Folder As String = ""

    ''' <summary>
    ''' One entry per non-empty file in the INI subfolder, keyed by the GUID in its "Guid to Call"
    ''' line; lookups scan from the end, so on a duplicate GUID the file read later wins.
    ''' </summary>
    Private Shared listINI As New List(Of INI)
    ''' <summary>
    ''' Rows of Import.txt: type name, listLights index (-1 for Surface), model type index, and
    ''' default light quantity and spacing.
    ''' </summary>
    Private Shared listXref As New List(Of xRef)
    ''' <summary>
    ''' Color names from Colors.txt mapped to new color indexes, used by ConvertColor when
    ''' ColorIndex does not know a name.
    ''' </summary>
    Private Shared listOldColors As New List(Of OldColor)
    ''' <summary>
    ''' Objects skipped during the current import, each with a type text and a position, shown to
    ''' the user by btnGo_Click.
    ''' </summary>
    Private Shared listNoImport As New List(Of NoImport)

    ' used for import lat/lon/elev/hdg
    Private nLat_Ref As Double
    Private nLon_Ref As Double
    ''' <summary>
    ''' Offsets of the last light parsed by GetLightDef, in metres once any F suffix is converted;
    ''' ImportDEF turns nX and nY into a distance and bearing from the header's reference point and
    ''' adds nZ to nElev.
    ''' </summary>
    Private nX As Double
    Private nY As Double
    Private nZ As Double
    Private nHdg_Ref As Double
    Private nElev As Double
    ''' <summary>
    ''' Offsets of the previous strobe; a strobe at the same Y and the same absolute X (for example
    ''' -10,50 after 10,50) sets &amp;H100000 on its strip, and these values carry over between
    ''' lights and arrays.
    ''' </summary>
    Private nLastOffset_X As Double
    Private nLastOffset_Y As Double

    ' used for converting various strobe models
    Private sParam1 As String
    ''' <summary>
    ''' GetLightDef fills these in order from the slash-separated fifth field; each step also puts
    ''' the still unsplit rest into the next slot, which the following step overwrites if another
    ''' piece follows.
    ''' </summary>
    Private sParam2 As String
    Private sParam3 As String
    Private sParam4 As String
    Private sParam5 As String
    Private sParam6 As String
    Private sParam7 As String

    ''' <summary>
    ''' Makes a fresh form and stores it in frmMe; an instance that is already open is not closed
    ''' here.
    ''' </summary>
    Friend Sub Open()
        frmMe = New Import
        frmMe.Show()
    End Sub

    ''' <summary>
    ''' The folder is resolved first, which may open a folder browser and build the lookup lists,
    ''' before the layout is set and the Go button is enabled.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = "Import EVMEREX2/3 Project Data File(s)"

        GetPath_Folder(Nothing, Nothing)

        ConfigureDialog(False)
        EnableControls()

    End Sub

    ''' <summary>
    ''' ConfigureDialog sets the height itself, so a resize keeps only the width the user picks.
    ''' </summary>
    Private Sub FormResized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ConfigureDialog(True)

    End Sub

    ''' <summary>
    ''' Rebuilds all lookup lists from the chosen folder and the program folder. Import.txt is read
    ''' only when Colors.txt has a line starting with "%" below its first line, so without that
    ''' marker listXref stays empty and no DEF light or INI type can be matched.
    ''' </summary>
    Private Sub MakeXrefs()

        ' A single xRef is reused for every row; each stored row is a DeepCopy, so later rows do
        ' not overwrite earlier ones.
        Dim ini As INI = New INI
        Dim xr As xRef = New xRef
        Dim Lines As List(Of String) = New List(Of String)

        listINI.Clear()
        ' Only files directly inside the INI subfolder are read; a file that yields no lines is
        ' left out of listINI.
        For Each fil As String In My.Computer.FileSystem.GetFiles(sPath_Folder & "\INI", FileIO.SearchOption.SearchTopLevelOnly)
            Lines.Clear()
            If ReadTextFile_List(fil, Lines) > 0 Then
                ini = New INI
                ini.guid = MakeGuidFromString(GetCfgItem(Lines, 0, Import.INI_GUID_CALL))
                ini.pathINI = fil
                listINI.Add(ini)
            End If
        Next

        ' Cleared so that choosing another folder replaces the lists instead of adding to them.
        listXref.Clear()
        listOldColors.Clear()
        listNoImport.Clear()

        Lines.Clear()
        If ReadTextFile_List(Application.StartupPath & "\Colors.txt", Lines) > 0 Then
            Dim n As Integer
            Dim nParts() As String
            Dim oc As OldColor

            ' Finds the last "%" line; n ends at its index, or at -1 when there is none.
            For n = Lines.Count - 1 To 0 Step -1
                If Lines(n).StartsWith("%") Then Exit For
            Next
            ' Requires the marker below the first line; RemoveRange then drops the marker and
            ' everything above it, so a marker at index 3 removes 4 lines.
            If n > 0 Then
                Lines.RemoveRange(0, n + 1)
                For n = 0 To Lines.Count - 1
                    nParts = Split(Lines(n), "|")
                    If nParts.Count >= 2 Then
                        oc = New OldColor
                        oc.old = nParts(0).Trim
                        ' The second field is read as a hexadecimal RGB value, so "FF8000" gives
                        ' 16744448 before RGB2Color converts it; lines with fewer than two fields
                        ' are skipped.
                        oc.newNdx = RGB2Color(Integer.Parse(nParts(1).Trim, System.Globalization.NumberStyles.HexNumber))
                        listOldColors.Add(oc)
                    End If
                Next

                Lines.Clear()
                If ReadTextFile_List(Application.StartupPath & "\Import.txt", Lines) > 0 Then
                    Try
                        ' Starts at index 1, so the first line of Import.txt is treated as a
                        ' heading. Each row must have exactly four fields: type|model|qty|spacing.
                        For n = 1 To Lines.Count - 1
                            nParts = Split(Lines(n), "|")
                            If nParts.Count <> 4 Then Exit For
                            xr.type = nParts(0).Trim
                            xr.listLights_Ndx = GetModelIndex(nParts(1).Trim)
                            If xr.listLights_Ndx >= 0 Then
                                ' A row is accepted when its model name is found in listLights, or
                                ' when its type is Surface, which has no model of its own and gets
                                ' model type -1.
                                xr.ModelType_Ndx = listLights(xr.listLights_Ndx).TypeNdx
                            ElseIf xr.type.Equals("Surface", StringComparison.OrdinalIgnoreCase) Then
                                xr.ModelType_Ndx = -1
                            Else
                                Exit For
                            End If
                            xr.qty = Integer.Parse(nParts(2))
                            xr.spacing = Single.Parse(nParts(3))
                            listXref.Add(xr.DeepCopy)
                        Next
                    Catch ex As Exception

                    End Try
                    If n < Lines.Count Then
                        MsgBox("Line " & (n + 1).ToString & " of Import.txt is invalid.")
                        listXref.Clear()
                        Me.Close()
                        Exit Sub
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the shared reference only when it still points to this form, so a newer form stored
    ''' by Open keeps its reference.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As Object, _
                         ByVal e As System.EventArgs) Handles Me.FormClosing

        If frmMe Is Me Then frmMe = Nothing

    End Sub

    ''' <summary>
    ''' The text box takes the client width minus five font heights and the browse button's width.
    ''' The browse button sits one font height after the text box's end point returned by
    ''' ShowTextBox, centred on it vertically, and Go is centred two font heights lower. The client
    ''' height is then set to fit Go plus a one-font-height margin.
    ''' </summary>
    Private Sub ConfigureDialog(bResized As Boolean)

        Dim nFontHeight = Me.FontHeight
        Dim pDraw As Point

        tbPath_Folder.Width = Me.ClientSize.Width - Me.FontHeight * 5 - btnPath_Folder.Width
        pDraw = ShowTextBox(tbPath_Folder, lblPath_Folder, Me.FontHeight * 2, Me.FontHeight * 3, 0, -Me.FontHeight \ 2)
        btnPath_Folder.Location = New Point(pDraw.X + Me.FontHeight, pDraw.Y - btnPath_Folder.Height + (btnPath_Folder.Height - tbPath_Folder.Height) \ 2)
        btnGo.Location = New Point((Me.ClientSize.Width - btnGo.Width) \ 2, pDraw.Y + Me.FontHeight * 2)

        Me.ClientSize = New Size(Me.ClientSize.Width, btnGo.Location.Y + btnGo.Height + Me.FontHeight)

    End Sub

    ''' <summary>
    ''' Go depends only on the text box being non-empty; whether the folder is valid is checked in
    ''' GetPath_Folder.
    ''' </summary>
    Private Sub EnableControls()

        btnGo.Enabled = (tbPath_Folder.Text <> "")

    End Sub

    ''' <summary>
    ''' Enter moves focus to the form, which raises LostFocus on the text box and so runs
    ''' GetPath_Folder to check the typed path.
    ''' </summary>
    Private Sub tb_KeyDown_Import(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbPath_Folder.KeyDown

        If e.KeyCode = Keys.Enter Then Me.Focus()

        EnableControls()

    End Sub

    ''' <summary>
    ''' There are three callers: the text box losing focus (the typed text is taken), the browse
    ''' button (the browser always opens) and Form_Load with Nothing (the browser opens only if no
    ''' folder is stored yet). A folder counts as valid when it has both INI and Arrays subfolders;
    ''' MakeXrefs then rebuilds the lookups. On an invalid folder, Retry empties the text box and
    ''' Cancel closes the form.
    ''' </summary>
    Private Sub GetPath_Folder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPath_Folder.Click, tbPath_Folder.LostFocus

        Dim sPath As String
        Dim sMsg As String

        If sender Is tbPath_Folder Then
            sPath_Folder = tbPath_Folder.Text
        Else
            If sender Is btnPath_Folder Or sPath_Folder = "" Then
                sPath = Application.StartupPath
                sMsg = "Please locate the EVMEREX2/3 projects's Library Folder"

                sPath_Folder = BrowseFolders(sPath, sMsg)
            End If

            tbPath_Folder.Text = sPath_Folder
        End If

        If sPath_Folder <> "" Then
            If Not (FolderExists(sPath_Folder & "\INI") And FolderExists(sPath_Folder & "\Arrays")) Then
                If MsgBox("This does not appear to be an EVMEREX2/3 folder", MsgBoxStyle.RetryCancel) = MsgBoxResult.Cancel Then
                    Me.Close()
                End If
                tbPath_Folder.Text = ""
            Else
                MakeXrefs()

            End If

        End If

        EnableControls()

    End Sub

    ''' <summary>
    ''' Lets the user pick one file and imports it by lower-case extension.
    ''' DisplayData.CreateBaseImage runs after any choice, including an extension that is not
    ''' supported.
    ''' </summary>
    Private Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click

        Dim filePath As String
        Dim ext As String

        Dim listStr As List(Of String) = New List(Of String)
        Dim tb As TextBox = Nothing

        filePath = GetFileToOpen(tb, "", "Files for Import (*.bgl, *.xml, *.def) | *.bgl; *.xml; *.def", True, "Please navigate to file to import")
        If filePath <> "" Then
            listNoImport.Clear()
            ext = Path.GetExtension(filePath).ToLower
            If ext.Equals(".bgl") Then
                ImportBGL(filePath)
            ElseIf ext.Equals(".xml") Then
                ImportXML(filePath)
            ElseIf ext.Equals(".def") Then
                ImportDEF(filePath)
            Else
                MsgBox("This type of file cannot be imported")
            End If
            DisplayData.CreateBaseImage()

            ' listNoImport is cleared before each import, so only this file's entries are listed.
            If listNoImport.Count > 0 Then
                ' Each skipped object is listed as "type at lat, lon", formatted in the current
                ' position units.
                For Each no As NoImport In listNoImport
                    listStr.Add(no.type & " at " & FormatPos(no.posn.Lat, sUnits_Posn, True) & ", " & FormatPos(no.posn.Lon, sUnits_Posn, False))
                Next
                FS_Airfield_Lights.MsgBox_List.Open(listStr, "", "Unable to import:")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Completes a strip whose first placement is filled and stores a DeepCopy in listStrips_Data;
    ''' a Nothing strip is ignored. Type is 5 for several placements (a built PAPI/VASI array) and 1
    ''' for one. Example for model type 1 with p.Flags &amp;H1002 and strip.Flags &amp;H300: adding
    ''' 32 gives &amp;H320, then OR 2 and clearing 16 gives &amp;H322.
    ''' </summary>
    Private Sub FinalizeImport(strip As Strip, nModelType_Ndx As Integer)

        Dim p As Placement

        If strip IsNot Nothing Then
            p = strip.Placements(0)
            If strip.Placements.Count > 1 Then
                strip.Type = 5
            Else
                strip.Type = 1
            End If
            ' Bit 32 is set for every model type except 5, 9 and 10.
            If nModelType_Ndx <> 5 And nModelType_Ndx <> 10 And nModelType_Ndx <> 9 Then
                strip.Flags = strip.Flags Or 32
            End If

            ' The bulb-count bits (0-1) of the first placement are copied to the strip and bit 16
            ' is cleared.
            strip.Flags = (strip.Flags Or (p.Flags And 3)) And (Not 16) ' qty bulbs
            If (nModelType_Ndx = 5) Or (nModelType_Ndx = 8) Then
                strip.Flags = strip.Flags Or 64
            End If
            ' The base model name comes from the first placement's listLights entry, and the strip
            ' gets one tower.
            strip.ModelNames(0) = listLights(p.ModelIndex).BaseModel
            strip.Qty_Towers = 1.ToString
            ' Type 4 takes quantity and spacing from the placement; type 5 keeps what
            ' HandlePAPI_VASI stored; every other type gets one light.
            If nModelType_Ndx = 4 Then
                strip.Qty_Lights = p.Qty_Lights.ToString
                strip.Spacing_Lights = p.Spacing_Lights.ToString
            ElseIf nModelType_Ndx <> 5 Then
                strip.Qty_Lights = 1.ToString
            End If
            DisplayData.MakePoints_Strip(strip)
            listStrips_Data.Add(strip.DeepCopy)

        End If

    End Sub

    ''' <summary>
    ''' Fills one placed object from its INI file and finalizes it. The INI "Type" is matched to the
    ''' last listXref row with that type, case-insensitively. With no match, or with a failed
    ''' PAPI/VASI build, the object goes to listNoImport and the ByRef strip is set to Nothing, so
    ''' the caller sees it dropped.
    ''' </summary>
    Private Sub AddINIData(ByRef strip As Strip, pathINI As String)

        Dim lines As New List(Of String)
        Dim name As String
        Dim value As String
        Dim type As String
        Dim baseModel As String
        Dim p As Placement = strip.Placements(0)
        Dim nModelType_Ndx As Integer
        Dim n As Integer
        Dim b As Boolean

        ' An empty slot at index 0 lets Color_Front overwrite the first color while Color_Back
        ' appends the second.
        p.ColorIndex.Add(0)

        If ReadTextFile_List(pathINI, lines) > 0 Then

            type = GetCfgItem(lines, 0, Import.INI_TYPE, False)
            ' Upper-cased so that the SURFACE and STROBE tests ignore case.
            baseModel = GetCfgItem(lines, 0, Import.INI_BASEMODEL, False).ToUpper

            For n = listXref.Count - 1 To 0 Step -1
                If type.Equals(listXref(n).type, StringComparison.OrdinalIgnoreCase) Then Exit For
            Next

            ' n is -1 when no row matched.
            If n >= 0 Then

                p.Qty_Lights = listXref(n).qty
                p.Spacing_Lights = listXref(n).spacing
                p.ModelIndex = listXref(n).listLights_Ndx

                ' A Surface object is flagged Light Only (4096) and renamed by its colors: strobe
                ' color 14 in front gives Strobe, a non-empty back color gives Split, otherwise
                ' Edge.
                If baseModel.Equals("SURFACE") Then
                    p.Flags = p.Flags Or 4096
                    If ConvertColor(GetCfgItem(lines, 0, Import.INI_COLOR_FRONT, False), -1) = 14 Then
                        nModelType_Ndx = 6
                        type = "Strobe"
                    ElseIf GetCfgItem(lines, 0, Import.INI_COLOR_BACK, False) <> "" Then
                        nModelType_Ndx = 2
                        type = "Split"
                    Else
                        nModelType_Ndx = 1
                        type = "Edge"
                    End If
                    ' Searches listLights from the end for a light named as the chosen type and
                    ' leaves its index in p.ModelIndex.
                    For p.ModelIndex = listLights.Count - 1 To 0 Step -1
                        If listLights(p.ModelIndex).Name.Equals(type, StringComparison.OrdinalIgnoreCase) Then Exit For
                    Next
                Else
                    p.ModelIndex = listXref(n).listLights_Ndx
                End If

                ' The model type always comes from the chosen light, replacing the one set in the
                ' Surface branch.
                nModelType_Ndx = listLights(p.ModelIndex).TypeNdx

                ' Bit 16384 marks an omnidirectional light.
                If listLights(p.ModelIndex).Omni Then p.Flags = p.Flags Or 16384
                b = True ' assume we're going to place lights - we'll abort later if we don't

                If nModelType_Ndx = 5 Then
                    ' Read before HandlePAPI_VASI because that call copies p.Slope into the
                    ' strip's glide slope; an unparsable value leaves 0.
                    Double.TryParse(GetCfgItem(lines, 0, Import.INI_TILT, False), p.Slope)
                    b = HandlePAPI_VASI(strip, type)
                End If

                If b Then
                    ' Light Only, bulb count and both colors are read for every model; any other
                    ' line falls through to the strobe, type 8 or type 10 branches in that order.
                    For Each sLine As String In lines
                        name = GetCfgVarName(sLine)
                        value = GetStringValue(sLine, False)
                        If name.Equals(Import.INI_LIGHT_ONLY) Then
                            If value.Equals(Boolean.TrueString, StringComparison.OrdinalIgnoreCase) Then p.Flags = p.Flags Or 4096
                        ElseIf name.Equals(Import.INI_QTY_BULBS) Then
                            ' The bulb count goes into bits 0-1, capped at 3, so "5" gives 3.
                            p.Flags = p.Flags Or Math.Min(CInt(value), 3)
                        ElseIf name.Equals(Import.INI_COLOR_FRONT) Then
                            p.ColorIndex(0) = ConvertColor(value, nModelType_Ndx)
                        ElseIf name.Equals(Import.INI_COLOR_BACK) And value <> "" Then
                            p.ColorIndex.Add(ConvertColor(value, nModelType_Ndx))
                        ElseIf baseModel.StartsWith("STROBE") Then
                            p.ColorIndex(0) = 14
                            If name.Equals(Import.INI_STROBE_SEQUENCE) Then
                                ' The firing sequence goes into bits 2-6: 3 gives &HC, and 40
                                ' (&HA0) is masked to &H20.
                                p.Flags = p.Flags Or ((CInt(value) << 2) And &H7C)
                            ElseIf name.Equals(Import.INI_STROBE_SEED) Or name.Equals(Import.INI_START_SEED) Then
                                ' The seed goes to bits 21-23; 5 gives &HA00000.
                                strip.Flags = strip.Flags Or ((CInt(value) << 21) And &HE00000)
                            End If
                        ElseIf nModelType_Ndx = 8 Then
                            ' Type 8 sets color 15 at index 0 and appends another 15.
                            p.ColorIndex(0) = 15
                            p.ColorIndex.Add(15)
                        ElseIf nModelType_Ndx = 10 Then
                            ' Beacons get color 10; the period and on-time are stored as the INI
                            ' text.
                            p.ColorIndex(0) = 10
                            If name.Equals(Import.INI_BEACON_PERIOD) Then
                                strip.Period = value
                            ElseIf name.Equals(Import.INI_BEACON_ON_SEC) Then
                                strip.OnFor = value
                            ElseIf name.Equals(Import.INI_BEACON_STROBES) Then
                                If value <> "" Then
                                    ' The strobes-per-minute count goes into bits 17-23 together
                                    ' with the enable bit 16: 40 gives &H510000.
                                    strip.Flags = strip.Flags Or &H10000 Or ((CInt(value) << 17) And &HFE0000)
                                End If
                            ElseIf name.Equals(Import.INI_STROBE_SEED) Or name.Equals(Import.INI_START_SEED) Then
                                ' The beacon seed goes into bits 24-26: 3 gives &H3000000.
                                strip.Flags = strip.Flags Or ((CInt(value) << 24) And &H7000000)
                            End If

                        End If
                    Next

                Else
                    ' Reported under the type name, which the Surface branch may have changed, at
                    ' the first placement's position.
                    listNoImport.Add(New NoImport(type, strip.Placements(0).Posn))
                    strip = Nothing
                End If
            Else
                listNoImport.Add(New NoImport(type, strip.Placements(0).Posn))
                strip = Nothing
            End If
        End If

        ' Only a strip that survived the checks is finalized with the model type found above.
        If strip IsNot Nothing Then FinalizeImport(strip, nModelType_Ndx)

    End Sub

    ''' <summary>
    ''' Returns a color index from 0 to 15. A name that ColorIndex recognizes (non-zero) is returned
    ''' as is. Otherwise the last matching Colors.txt entry is used, else the first keyword found in
    ''' order amber 1, blue 2, green 4, red 5, any other 6, so "blue-green" gives 2. For PAPI/VASI
    ''' (type 5), red then becomes 12 and any other color 13; "Dark Red" gives 12.
    ''' </summary>
    Private Function ConvertColor(name As String, nModelType_Ndx As Integer) As Byte

        Dim oc As OldColor = New OldColor
        Dim ndx As Integer
        Dim n As Integer

        ndx = ColorIndex(name)

        If ndx = 0 Then
            If nModelType_Ndx = 8 Then
                oc.newNdx = 15
            ElseIf (nModelType_Ndx = 6) Or (nModelType_Ndx = 7) Then
                oc.newNdx = 14
            ElseIf nModelType_Ndx = 10 Then
                oc.newNdx = 10
            Else
                For n = listOldColors.Count - 1 To 0 Step -1
                    If listOldColors(n).old.Equals(name, StringComparison.OrdinalIgnoreCase) Then Exit For
                Next
                If n >= 0 Then
                    ndx = listOldColors(n).newNdx
                Else
                    name = name.ToLower
                    If name.IndexOf("amber") >= 0 Then
                        ndx = 1
                    ElseIf name.IndexOf("blue") >= 0 Then
                        ndx = 2
                    ElseIf name.IndexOf("green") >= 0 Then
                        ndx = 4
                    ElseIf name.IndexOf("red") >= 0 Then
                        ndx = 5
                    Else
                        ndx = 6
                    End If
                End If
                If nModelType_Ndx = 5 Then
                    If ndx = 5 Then
                        ndx = 12
                    Else
                        ndx = 13
                    End If
                End If
            End If
        End If


        ' Only the low four bits are kept, so 18 would return 2.
        Return CByte(ndx And 15)

    End Function

    ''' <summary>
    ''' Turns the first placement into a PAPI or VASI array and returns False when the configuration
    ''' name is not in aPVConfig. A PAPI's name is rebuilt from its light count (4 gives "PAPI-4");
    ''' it is right-handed (2 &lt;&lt; 20) when "Right" appears after the first character, otherwise
    ''' left-handed (1 &lt;&lt; 20). Site bits 16-18 are 1 for PAPI and 2 for any other name.
    ''' </summary>
    Private Function HandlePAPI_VASI(ByRef strip As Strip, type As String) As Boolean

        Dim nNdx As Integer
        Dim Qty As Integer
        Dim nSpacing As Double
        Dim nName As Integer
        Dim nSite As Integer
        Dim pFirst As Placement = strip.Placements(0).DeepCopy
        Dim bOK As Boolean = True

        If type.StartsWith("PAPI") Then
            If (type.IndexOf("Right") > 0) Then
                nName = 2 << 20 ' right-handed
            Else
                nName = 1 << 20 ' left-handed
            End If
            ' nNdx is still 0 here, so only the handedness bits are added.
            strip.Flags = strip.Flags Or (((nNdx << 16) And &H70000) + nName)
            type = "PAPI-" & pFirst.Qty_Lights
            nSite = 1
        Else
            nSite = 2
        End If
        strip.Config = type
        nNdx = Array.IndexOf(aPVConfig, type)
        If nNdx >= 0 Then
            Qty = pFirst.Qty_Lights
            nSpacing = pFirst.Spacing_Lights
            strip.Qty_Lights = Qty.ToString
            strip.Spacing_Lights = nSpacing.ToString
            strip.GlideSlope = pFirst.Slope.ToString
            strip.Flags = strip.Flags Or ((nSite << 16) And &H70000)
            Dim nHdg_Array As Double
            ' A left-handed array uses -90, so its centre is moved toward the heading plus 90; a
            ' right-handed one uses the heading minus 90.
            If type.IndexOf("Right") < 0 And nName <> (2 << 20) Then
                nHdg_Array = -90
            Else
                nHdg_Array = 90
            End If
            ' The first placement is moved half the array length across the heading: 4 lights at 9
            ' m spacing move it 13.5 m.
            PositionFromDistAndHeading(pFirst.Posn, nSpacing * (Qty - 1) / 2, pFirst.Hdg - nHdg_Array, pFirst.Posn)
            PlacePAPI_VASI.MakePAPI_VASI(strip, pFirst, pFirst.Posn.DeepCopy, nHdg_Array) ' creates the array in the placements of strip
            bOK = True
        Else
            bOK = False
        End If

        Return bOK

    End Function

    ''' <summary>
    ''' Goes on only when ReadBGL reports a non-zero size, then passes the path to GetBglData with
    ''' 37 and Import_bgl as the per-record callback, and Nothing for the three extra parameters.
    ''' </summary>
    Private Sub ImportBGL(path As String)

        Dim size As Integer
        Dim data() As Byte = {}

        size = ReadBGL(path, data)
        If size > 0 Then
            GetBglData(path, 37, AddressOf Import_bgl, Nothing, Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Reads one record at offset iRec: +0 a kind value (2 puts the GUID at +28, otherwise +44), +4
    ''' longitude, +8 latitude, +12 elevation in millimetres (152400 gives 152.4), +16 attributes,
    ''' +22 a 16-bit heading and +24 complexity. A GUID with no INI file is skipped without a
    ''' listNoImport entry. Always returns True.
    ''' </summary>
    Private Function Import_bgl(ByRef data() As Byte, iRec As Integer, ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object) As Boolean

        Dim n As Integer
        Dim guid As Guid
        Dim pathINI As String
        Dim location As Integer = 44
        Dim strip As Strip
        Dim p As Placement
        Dim attr As Integer

        If BitConverter.ToInt32(data, iRec + 0) = 2 Then location = 28

        guid = MakeGuidFromBytes(data, iRec + location)

        For n = listINI.Count - 1 To 0 Step -1
            If guid.Equals(listINI(n).guid) Then Exit For
        Next

        If n >= 0 Then

            strip = New Strip
            p = New Placement
            pathINI = listINI(n).pathINI

            p.Posn = New LatLon(dw2Lat(BitConverter.ToInt32(data, iRec + 8)), dw2Lon(BitConverter.ToInt32(data, iRec + 4)))
            p.Elev = BitConverter.ToInt32(data, iRec + 12) / 1000
            attr = BitConverter.ToInt32(data, iRec + 16)
            ' Attribute bit 0 sets the AGL flag 8192.
            If attr And &H1 Then p.Flags = p.Flags Or 8192  ' elev is AGL
            p.Hdg = Angle16(BitConverter.ToUInt16(data, iRec + 22))
            ' Complexity plus one goes into bits 8-10: 2 gives &H300.
            strip.Flags = strip.Flags Or (((BitConverter.ToInt32(data, iRec + 24) + 1) << 8) And &H700)
            strip.Placements.Add(p)

            AddINIData(strip, pathINI) ' fill in ini stuff

        End If

        Return True

    End Function

    ''' <summary>
    ''' Walks every top-level node's children from last to first. A SceneryObject is imported for
    ''' each LibraryObject child whose name attribute parses to a GUID found in listINI. Position,
    ''' heading, altitude, AGL and complexity come from the SceneryObject's own attributes.
    ''' </summary>
    Private Sub ImportXML(path As String)

        Dim doc As XmlDocument = New XmlDocument()

        ' With no resolver, external resources referenced by the file are not fetched while
        ' loading.
        doc.XmlResolver = Nothing
        doc.Load(path)
        Dim Child As XmlNode
        Dim bgl As String
        Dim ini As String
        Dim guid As Guid
        Dim n As Integer
        Dim n2 As Integer
        Dim strip As Strip
        Dim p As Placement

        For Each _root As XmlNode In doc.ChildNodes
            For n = _root.ChildNodes.Count - 1 To 0 Step -1
                Child = _root.ChildNodes(n)
                If Child.Name.Equals("SceneryObject", StringComparison.OrdinalIgnoreCase) Then
                    For Each Node As XmlNode In Child.ChildNodes
                        If Node.Name.Equals("LibraryObject", StringComparison.OrdinalIgnoreCase) Then
                            ini = ""
                            bgl = ""
                            For Each attr As XmlAttribute In Node.Attributes
                                If attr.Name.Equals("name", StringComparison.OrdinalIgnoreCase) Then
                                    bgl = attr.Value
                                    guid = MakeGuidFromString(bgl)
                                    For n2 = listINI.Count - 1 To 0 Step -1
                                        If guid.Equals(listINI.Item(n2).guid) Then Exit For
                                    Next
                                    If n2 >= 0 Then
                                        ini = (listINI(n2).pathINI)
                                    End If
                                End If
                            Next
                            If ini <> "" Then
                                strip = New Strip
                                p = New Placement
                                For Each attribute As XmlAttribute In Child.Attributes
                                    Try
                                        If attribute.Name.Equals("lat", StringComparison.OrdinalIgnoreCase) Then
                                            ' Parsed with the invariant culture, so a dot is the
                                            ' decimal separator.
                                            p.Posn.Lat = Double.Parse(attribute.Value, System.Globalization.CultureInfo.InvariantCulture)
                                        End If
                                        If attribute.Name.Equals("lon", StringComparison.OrdinalIgnoreCase) Then
                                            p.Posn.Lon = Double.Parse(attribute.Value, System.Globalization.CultureInfo.InvariantCulture)
                                        End If
                                        If attribute.Name.Equals("heading", StringComparison.OrdinalIgnoreCase) Then
                                            p.Hdg = Single.Parse(attribute.Value, System.Globalization.CultureInfo.InvariantCulture)
                                        End If
                                        If attribute.Name.Equals("alt", StringComparison.OrdinalIgnoreCase) Then
                                            ' The altitude is converted by MFtoM after its dots
                                            ' are turned into the local decimal separator.
                                            p.Elev = MFtoM(attribute.Value.Replace(".", sDecSep))
                                        End If
                                        If attribute.Name.Equals("altitudeIsAgl", StringComparison.OrdinalIgnoreCase) And attribute.Value.Equals(Boolean.TrueString, StringComparison.OrdinalIgnoreCase) Then p.Flags = p.Flags Or 8192
                                        If attribute.Name.Equals("imageComplexity", StringComparison.OrdinalIgnoreCase) Then
                                            ' The search stops at index 1, so a complexity name
                                            ' that is not found leaves 0; index 3 gives &H300.
                                            For n2 = aComplexity.Count() - 1 To 1 Step -1
                                                If attribute.Value.Equals(aComplexity(n2), StringComparison.OrdinalIgnoreCase) Then Exit For
                                            Next
                                            strip.Flags = strip.Flags Or (((n2 << 8) And &H700))
                                        End If
                                    Catch ex As Exception
                                        ' A parse failure on a non-empty value drops the whole
                                        ' object as "Unknown object" and leaves the attribute
                                        ' loop.
                                        If attribute.Value <> "" Then
                                            listNoImport.Add(New NoImport("Unknown object", p.Posn))
                                            strip = Nothing
                                            Exit For
                                        End If
                                    End Try
                                Next
                                If strip IsNot Nothing Then
                                    strip.Placements.Add(p.DeepCopy)
                                    AddINIData(strip, ini)
                                Else
                                    ' After a dropped object, the remaining LibraryObject children
                                    ' of that SceneryObject are skipped; later SceneryObjects are
                                    ' still read.
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Next


    End Sub

    ''' <summary>
    ''' Reads a text file of light arrays. After trimming, blank lines and lines starting with ";"
    ''' or "\\" are ignored. Between arrays, a line starting with "&lt;" opens one; its header (the
    ''' rest of that line, or the next line if "&lt;" stood alone) gives the reference point. Each
    ''' following line defines one light until a line ends with "/&gt;". The first header or light
    ''' error stops the whole file, while strips already finalized stay in listStrips_Data.
    ''' </summary>
    Private Sub ImportDEF(path As String)

        Dim listFields As List(Of String) = New List(Of String)
        Dim listII As List(Of String) = New List(Of String)
        Dim nModelType_Ndx As Integer
        Dim strStripTitle As String = ""
        Dim strip As Strip = Nothing
        Dim p As Placement = New Placement
        Dim r As Double
        Dim a As Double
        Dim latThis As Double
        Dim lonThis As Double
        Dim nLine As Integer
        Dim nChar As Integer
        Dim pathINI As String
        Dim nLightType_Ndx As Integer
        Dim bReadHeader As Boolean
        Dim bEOA As Boolean

        If ReadTextFile_List(path, listII) > 0 Then

            nHdg_Ref = -1
            strStripTitle = ""
            bReadHeader = False
            bEOA = True
            nLine = 1
            nChar = 1
            nLightType_Ndx = -1

            ' each string after the <Array...> has the definition of a light
            ' a /> ends the last line of the array description and signals the end of the array

            For Each sData As String In listII

                sData = sData.Trim
                If sData <> "" And Not (sData.StartsWith(";") Or sData.StartsWith("\\")) Then
                    ' "<" opens an array only between arrays; it is removed so the header can
                    ' follow on the same line.
                    If bEOA And sData.StartsWith("<") Then
                        sData = sData.Substring(1).Trim
                        bReadHeader = True
                        bEOA = False
                        strStripTitle = ""
                    End If
                    If strStripTitle = "" Then
                        If bReadHeader Then
                            ' After a lone "<" the text is empty, so bReadHeader stays set and the
                            ' next line is read as the header.
                            If sData.Trim <> "" Then
                                ' Cleared first because GetHeaderLine writes the reference fields
                                ' directly and may stop part way.
                                nLat_Ref = 0
                                nLon_Ref = 0
                                pathINI = GetHeaderLine(sData)
                                If pathINI <> "" Then
                                    ' A header error is reported at the last light position
                                    ' computed, which is 0,0 before any light.
                                    listNoImport.Add(New NoImport("Array " & pathINI, New LatLon(latThis, lonThis)))
                                    strip = Nothing
                                    Exit For
                                End If
                                bReadHeader = False
                                strip = New Strip
                            End If
                        ElseIf Not bEOA Then
                            ' A line starting with "/>" only ends the array and carries no light.
                            If Not sData.StartsWith("/>") Then
                                p = New Placement
                                strStripTitle = GetLightDef(sData, strip, p, nModelType_Ndx)
                                If strStripTitle = "" Then ' ignore lights with error
                                    ' got a light, y is +ve north, 
                                    If nX = 0 Then
                                        r = Math.Abs(nY)
                                        If nY < 0 Then a = Math.PI Else a = 0
                                    Else
                                        r = Math.Sqrt(nX * nX + nY * nY)
                                        a = Math.Atan(nY / nX)
                                        If nX < 0 Then a += Math.PI
                                        a = (Math.PI / 2) - a
                                    End If
                                    PositionFromDistAndHeading(nLat_Ref, nLon_Ref, r, nHdg_Ref + a * (180 / Math.PI), latThis, lonThis)
                                    p.Posn = New LatLon(latThis, lonThis)
                                    ' Each light takes the array heading, and its elevation is the
                                    ' header elevation plus Z.
                                    p.Hdg = nHdg_Ref
                                    p.Elev = nElev + nZ
                                    If nModelType_Ndx = 10 Then p.Flags = p.Flags Or &H2000 ' assume AGL
                                    ' A change of model type, or a PAPI/VASI, closes the current strip
                                    ' and starts a new one; the first light replaces the strip made at
                                    ' the header.
                                    If nModelType_Ndx <> nLightType_Ndx Or nModelType_Ndx = 5 Then
                                        ' The strip made at the header has no light type yet (-1),
                                        ' so it is replaced without being finalized.
                                        If nLightType_Ndx >= 0 Then
                                            FinalizeImport(strip, nLightType_Ndx)
                                        End If
                                        nLightType_Ndx = nModelType_Ndx
                                        strip = New Strip
                                    End If
                                    strip.Placements.Add(p.DeepCopy)
                                    ' A PAPI/VASI is made into its array once its position is known.
                                    If nModelType_Ndx = 5 AndAlso Not HandlePAPI_VASI(strip, sData.Split("|"c)(0).Trim) Then strStripTitle = "PAPI/VASI Name"
                                    strip.Flags = strip.Flags Or &H300 ' quality very high

                                End If
                            End If
                        End If
                        If strStripTitle = "" Then
                            ' A light line that ends with "/>" is placed and also closes the
                            ' array, which is finalized with the current model type and reset.
                            bEOA = sData.EndsWith("/>")
                            If bEOA Then
                                FinalizeImport(strip, nModelType_Ndx)
                                strip = New Strip
                                nLightType_Ndx = -1
                            End If
                        Else
                            ' Any light error stops the whole file, and the bad element is
                            ' reported at the last position computed.
                            listNoImport.Add(New NoImport("Array Element " & strStripTitle, New LatLon(latThis, lonThis)))
                            strip = Nothing
                            bEOA = True
                            Exit For
                        End If
                    End If
                End If
                nLine += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Parses "lat|lon|elev|hdg" into nLat_Ref, nLon_Ref, nElev and nHdg_Ref. Returns "" on
    ''' success, otherwise the name of the first field that failed. Dots become the local decimal
    ''' separator before parsing. The elevation may end in F (feet, times 0.304801, so "100F" gives
    ''' 30.4801 m) or M; without a suffix a space is appended so that removing the last character
    ''' leaves the number, as in "12.5".
    ''' </summary>
    Private Function GetHeaderLine(line As String) As String

        Dim nParts() As String
        Dim value As String
        Dim errmsg As String = ""
        Dim nMult As Double

        If line.Trim <> "" Then
            nParts = Split(line, "|")
            errmsg = "header"
            If nParts.Count >= 4 Then
                errmsg = "latitude"
                If EvaluatePos(nParts(0).Trim.Replace(".", sDecSep), nLat_Ref, 90, "NS", False) Then
                    errmsg = "longitude"
                    If EvaluatePos(nParts(1).Trim.Replace(".", sDecSep), nLon_Ref, 180, "EW", False) Then
                        errmsg = ""
                        value = nParts(2).Trim
                        nMult = 1
                        If value.EndsWith("F", StringComparison.Ordinal) Then
                            nMult = 0.304801
                        ElseIf Not value.EndsWith("M", StringComparison.Ordinal) Then
                            value = value & " "
                        End If
                        Try
                            nElev = Single.Parse(value.Substring(0, value.Length - 1).Trim().Replace(".", sDecSep)) * nMult
                        Catch ex As Exception
                            errmsg = "elevation"
                        End Try
                        If errmsg = "" Then
                            Try
                                nHdg_Ref = Single.Parse(nParts(3).Trim().Replace(".", sDecSep))
                            Catch ex As Exception
                                errmsg = "heading"
                            End Try
                        End If
                    End If
                End If
            End If
        End If

        Return errmsg

    End Function

    ''' <summary>
    ''' Parses "name|x|y|z|params" (five or six fields) into p and the shared offset and parameter
    ''' fields, and returns "" on success or a text naming what failed. A "_LO" suffix sets Light
    ''' Only (&amp;H1000) and is removed before the lookup, so "Edge_LO" is looked up as "Edge". The
    ''' name must match an Import.txt row that has a model.
    ''' </summary>
    Private Function GetLightDef(line As String, ByRef strip As Strip, ByRef p As Placement, ByRef nModelType_Ndx As Integer) As String

        Dim nParts() As String
        Dim value As String
        Dim errmsg As String = ""
        Dim n As Integer
        Dim y As Double
        Dim nMult As Double
        Dim nChar As Integer

        If line <> "" Then

            nParts = Split(line, "|")
            For n = 0 To nParts.Count - 1
                nParts(n) = nParts(n).Trim
            Next
            If nParts.Count = 5 Or nParts.Count = 6 Then
                If nParts(0).EndsWith("_LO", StringComparison.OrdinalIgnoreCase) Then
                    p.Flags = p.Flags Or &H1000
                    nParts(0) = nParts(0).Substring(0, nParts(0).Length - 3)
                End If
                For n = listXref.Count - 1 To 0 Step -1
                    If nParts(0).Equals(listXref(n).type, StringComparison.OrdinalIgnoreCase) Then Exit For
                Next
                ' Surface has no model of its own (index -1) and is read only from an INI file.
                If n >= 0 AndAlso listXref(n).listLights_Ndx >= 0 Then
                    p.ModelIndex = listXref(n).listLights_Ndx
                    If listLights(listXref(n).listLights_Ndx).Omni Then p.Flags = p.Flags Or &H4000 ' omni
                    p.Qty_Lights = listXref(n).qty
                    p.Spacing_Lights = listXref(n).spacing
                    nModelType_Ndx = listXref(n).ModelType_Ndx
                    If errmsg = "" Then
                        Try
                            ' Offsets use the same F/M suffix rules as the header. An empty field
                            ' ends the loop, leaving n below 4, and then the parameter split is
                            ' skipped.
                            For n = 1 To 3
                                value = nParts(n)
                                If value = "" Then
                                    Exit For
                                End If
                                nMult = 1
                                If value.EndsWith("F", StringComparison.Ordinal) Then
                                    nMult = 0.304801
                                ElseIf Not value.EndsWith("M", StringComparison.Ordinal) Then
                                    value = value & " "
                                End If
                                y = Double.Parse(value.Substring(0, value.Length - 1).Trim().Replace(".", sDecSep)) * nMult
                                If n = 1 Then
                                    nX = y
                                ElseIf n = 2 Then
                                    nY = y
                                Else
                                    nZ = y
                                End If
                            Next
                            If n = 4 Then
                                sParam1 = ""
                                sParam2 = ""
                                sParam3 = ""
                                sParam4 = ""
                                sParam5 = ""
                                sParam6 = ""
                                sParam7 = ""
                                n = 0
                                ' A leading "K/" is dropped. The rest is split on "/" into at most
                                ' six pieces: "red/2//3" gives sParam1 "red", sParam2 "2", sParam3
                                ' "" and sParam4 "3".
                                If nParts(4).StartsWith("K/", StringComparison.OrdinalIgnoreCase) Then nParts(4) = nParts(4).Substring(2)
                                Do
                                    nChar = nParts(4).IndexOf("/")
                                    If nChar >= 0 Then
                                        value = nParts(4).Substring(0, nChar).Trim
                                        nParts(4) = (nParts(4) & " ").Substring(nChar + 1).Trim
                                    Else
                                        value = nParts(4).Trim
                                        nParts(4) = ""
                                    End If
                                    If n = 0 Then
                                        sParam1 = value
                                        sParam2 = nParts(4)
                                    ElseIf n = 1 Then
                                        sParam2 = value
                                        sParam3 = nParts(4)
                                    ElseIf n = 2 Then
                                        sParam3 = value
                                        sParam4 = nParts(4)
                                    ElseIf n = 3 Then
                                        sParam4 = value
                                        sParam5 = nParts(4)
                                    ElseIf n = 4 Then
                                        sParam5 = value
                                        sParam6 = nParts(4)
                                    ElseIf n = 5 Then
                                        sParam6 = value
                                        sParam7 = nParts(4)
                                        Exit Do
                                    End If
                                    If nParts(4).Trim = "" Then Exit Do
                                    n += 1
                                Loop
                            End If
                        Catch ex As Exception
                            errmsg = "light position specification"
                        End Try
                    End If
                Else
                    errmsg = "light name"
                End If
            Else
                errmsg = "light definition"
            End If
        End If
        ' Reads the parameters by model type. Types 1, 3, 4 and any type not listed take a color
        ' and a bulb count from the first two; type 2 takes two colors and a count from the third;
        ' types 6 and 7 are strobes, type 5 is a PAPI/VASI with a default slope of 3.5 degrees,
        ' and type 10 is a beacon. The bulb count defaults to 1 when its field is empty.
        If errmsg = "" Then

            Dim nVariation As Integer
            Dim nTilt As Double
            nVariation = 1
            Try
                If nModelType_Ndx = 1 Then
                    p.ColorIndex.Add(ConvertColor(sParam1, nModelType_Ndx))
                    If sParam2 <> "" Then
                        Integer.TryParse(sParam2, nVariation)
                    End If
                ElseIf nModelType_Ndx = 2 Then
                    p.ColorIndex.Add(ConvertColor(sParam1, nModelType_Ndx))
                    p.ColorIndex.Add(ConvertColor(sParam2, nModelType_Ndx))
                    If sParam3 <> "" Then
                        Integer.TryParse(sParam3, nVariation)
                    End If
                ElseIf nModelType_Ndx = 3 Or nModelType_Ndx = 4 Then
                    p.ColorIndex.Add(ConvertColor(sParam1, nModelType_Ndx))
                    If sParam2 <> "" Then
                        Integer.TryParse(sParam2, nVariation)
                    End If
                    If sParam5 <> "" Then
                        Double.TryParse(sParam5.Replace(".", sDecSep), nTilt)
                    Else
                        nTilt = 3
                    End If
                ElseIf nModelType_Ndx = 6 Or nModelType_Ndx = 7 Then
                    ' The strobe firing sequence goes into bits 2-6 and the seed (default "0")
                    ' into bits 21-23, as in the INI path.
                    p.Flags = p.Flags Or ((Int32.Parse(sParam1) << 2) And &H7C)
                    p.ColorIndex.Add(14)
                    If sParam3 = "" Then
                        sParam3 = "0"
                    End If
                    strip.Flags = strip.Flags Or ((Int32.Parse(sParam3) << 21) And &HE00000) ' seed
                    If Math.Abs(nLastOffset_X) = Math.Abs(nX) And nLastOffset_Y = nY Then
                        strip.Flags = strip.Flags Or &H100000
                    Else
                        nLastOffset_X = nX
                        nLastOffset_Y = nY
                    End If
                ElseIf nModelType_Ndx = 8 Then
                    p.ColorIndex.Add(15)
                    p.ColorIndex.Add(15)
                ElseIf nModelType_Ndx = 5 Then
                    p.ColorIndex.Add(13)
                    p.ColorIndex.Add(12)
                    If sParam2 <> "" Then
                        Double.TryParse(sParam2, p.Slope)
                    Else
                        p.Slope = 3.5
                    End If
                ElseIf nModelType_Ndx = 10 Then
                    p.ColorIndex.Add(10)
                    strip.Period = sParam1
                    strip.OnFor = sParam2
                    If sParam3 <> "" Then
                        ' The same bit layout as the beacon lines of an INI file: strobes per
                        ' minute with enable bit 16, and a seed in bits 24-26.
                        strip.Flags = strip.Flags Or &H10000 Or ((CInt(sParam3) << 17) And &HFE0000) ' # strobes min
                    End If
                    If sParam5 <> "" Then
                        strip.Flags = strip.Flags Or ((CInt(sParam5) << 24) And &H7000000) ' strobe seed
                    End If
                ElseIf nModelType_Ndx = 8 Then
                    p.ColorIndex.Add(15)
                Else
                    p.ColorIndex.Add(ConvertColor(sParam1, nModelType_Ndx))
                    If sParam2 <> "" Then
                        Integer.TryParse(sParam2, nVariation)
                    End If
                End If
                ' The bulb count is capped at 3; a count that cannot be parsed leaves 0, so no
                ' bulb bits are set.
                p.Flags = p.Flags Or Math.Min(nVariation, 3)
            Catch ex As Exception
                ' A failed numeric conversion returns the exception text, which ImportDEF reports
                ' as the bad element's name.
                errmsg = ex.Message
            End Try
        End If

        Return errmsg

    End Function

End Class
End Namespace
