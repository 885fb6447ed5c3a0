' Sets up the main form's shared data at startup and saves its settings at shutdown. Form_Load
' reads Colors.txt and Types.txt from the startup folder into the shared Common lists and the
' form's combo boxes. It then passes each EVMEREX.ini line to InitializeParameter, looks up
' simulator, SDK and compiler paths, and starts a 100 ms timer so StartByTimer runs the update
' check after Load returns. Form_Closing writes Library.ini and EVMEREX.ini back out as
' "name=value" lines, the format GetIniVar reads.
Namespace FS_Airfield_Lights
Partial Public Class AF_Lights
    Inherits System.Windows.Forms.Form

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim bError As Boolean
        Dim nCtr_1, nCtr_2 As Integer
        Dim sTmp_1 As String
        Dim lightA As Common.Light
        Dim sLine As String
        Dim aListTmp_0 As New List(Of String)
        Dim aListTmp_1 As New List(Of String)
        Dim aListTmp_2 As New List(Of String)
        Dim aArg() As String


        Me.Text = "Airfield Lights Toolkit" + " - Version 1.0.00"

        Me.rbGuid_FS9.Checked = True
        Me.rbStrobes_8.Checked = True
        cbElement.Sorted = True

        Common.sPath_Library = ""

        bError = False

        Me.bEnable_Strobe = False
        Me.bEnable_Color_Front = False
        Me.bEnable_Color_Back = False
        Me.bEnable_Heading = False
        Me.bEnable_Slope = False

        For nCtr_1 = 1 To 16
            cbSequence.Items.Add(nCtr_1.ToString)
        Next
        ' Inserting "n/a" at index 0 after adding 1 to 16 makes each item's index equal its
        ' sequence number, so index 0 means no sequence.
        cbSequence.Items.Insert(0, "n/a")

        For nCtr_1 = 1 To 8
            cbStrobe_Seed.Items.Add(nCtr_1.ToString)
        Next

        cbPCL.Items.Add("07bc ADF Freq.")
        cbPCL.Items.Add("07be COMM Freq.")
        cbPCL.Items.Add("07c0 NAV Freq.")
        cbPCL.Items.Add("07c4 Transponder Code")
        Using g As Graphics = Me.CreateGraphics()
            ' The combo box width is set from the measured pixel width of the sample text in the
            ' box's own font, plus 15 pixels of margin.
            cbPCL.Width = CInt(g.MeasureString("o7cf Transponder Code", Me.cbPCL.Font).Width) + 15
        End Using

        ' One subfolder per simulator plus a Textures folder is created under BaseModels beside
        ' the executable.
        Common.sPath_BaseModels = Application.StartupPath + "\BaseModels"
        Common.sPath_BaseModels_FS9 = Common.sPath_BaseModels + "\FS9"
        Utilities.CreateFolder(Common.sPath_BaseModels_FS9)
        Common.sPath_BaseModels_FSX = Common.sPath_BaseModels + "\FSX"
        Utilities.CreateFolder(Common.sPath_BaseModels_FSX)
        Common.sPath_BaseModels_PV2 = Common.sPath_BaseModels + "\P3Dv2"
        Utilities.CreateFolder(Common.sPath_BaseModels_PV2)
        Common.sPath_BaseModels_Textures = Common.sPath_BaseModels + "\Textures"
        Utilities.CreateFolder(Common.sPath_BaseModels_Textures)

        sTmp_1 = Application.StartupPath + "\BaseModels\FSX_P3D"
        ' When a BaseModels\FSX_P3D folder exists, its files are copied into the FSX folder and
        ' the folder is deleted, so the copy happens once per such folder.
        If Utilities.FolderExists(sTmp_1, False) Then
            Utilities.CopyFiles_Wildcard(sTmp_1, Common.sPath_BaseModels_FSX, "*.*")
            Utilities.DeleteFolder(sTmp_1, False)
        End If

        'transfer elements of colors.txt and types.txt -- if errors exist, cancel
        If Utilities.ReadTextFile_List(Application.StartupPath + "\Colors.txt", aListTmp_1) > 0 And Utilities.ReadTextFile_List(Application.StartupPath + "\Types.txt", aListTmp_2) > 0 Then

            ' Colors go into the combo boxes until the first non-comment line starting with "*".
            ' From then on bEnable_Color_Front stays False, and later colors reach
            ' Common.listColor only.
            bEnable_Color_Front = True
            nCtr_1 = 0
            Do While nCtr_1 < aListTmp_1.Count
                sTmp_1 = aListTmp_1(nCtr_1)
                If Not sTmp_1.StartsWith(";") And Not sTmp_1.Trim = "" Then
                    If sTmp_1.StartsWith("*") Then bEnable_Color_Front = False
                    ' A usable line needs a name before the first "|", e.g. "Red | FF0000" gives
                    ' name "Red" and value "FF0000". Lines with no "|", or with "|" first, are
                    ' skipped silently.
                    nCtr_2 = sTmp_1.IndexOf("|")
                    If nCtr_2 > 0 Then
                        sLine = sTmp_1.Substring(nCtr_2 + 1).Trim
                        sTmp_1 = sTmp_1.Substring(0, nCtr_2).Trim
                        ' Entries with nothing after the bar are skipped and never reach
                        ' listColor.
                        If Not (aListTmp_1(nCtr_1) + " ").Substring(nCtr_2 + 1).Trim = "" Then
                            Common.listColor.Add(New Common.Color(sTmp_1, sLine))
                            If bEnable_Color_Front Then
                                cbColor_Front.Items.Add(sTmp_1)
                                cbColor_Back.Items.Add(sTmp_1)
                            End If
                        End If
                    End If
                Else
                    ' Comment and blank lines are removed in place. Stepping the index back
                    ' cancels the increment below, so the line that slides into this slot is
                    ' checked next.
                    aListTmp_1.RemoveAt(nCtr_1)
                    nCtr_1 -= 1
                End If
                nCtr_1 += 1
            Loop
            aListTmp_1.Insert(0, "Dark | 000000")
            ' "Dark" is always offered in both combo boxes, even when no colors were listed, but
            ' it is not added to Common.listColor.
            cbColor_Front.Items.Add("Dark")
            cbColor_Back.Items.Add("Dark")
            Common.listColor.Sort(New Common.Compare_Color)

            For nCtr_1 = 0 To aListTmp_2.Count - 1
                sLine = aListTmp_2(nCtr_1)
                If Not sLine.StartsWith(";") And Not sLine.Trim = "" Then
                    ' bError is set before parsing and stays True unless every field check passes.
                    ' Comment and blank lines skip this block, so they never cause an error.
                    bError = True
                    'decode types.txt, add to listLights
                    aArg = Split(sLine, "|")
                    ' A valid entry has exactly 10 bar-separated fields: name, base model, style,
                    ' bulb count, horizontal spread, vertical spread, range, PCL flag, units (M or
                    ' F) and positions. Any other count stops the loop as an error.
                    If aArg.Count = 10 Then
                        lightA = New Common.Light
                        lightA.Name = aArg(0).Trim
                        lightA.BaseModel = aArg(1).Trim
                        bError = (lightA.BaseModel = "")
                        If Not bError Then
                            lightA.Style = aArg(2).Trim
                            ' The style must match an entry of Common.aType, ignoring case. The
                            ' scan runs from the end, so nCtr_2 drops below zero only when nothing
                            ' matched.
                            nCtr_2 = Common.aType.Count - 1
                            Do While nCtr_2 >= 0
                                If lightA.Style.Equals(Common.aType(nCtr_2), StringComparison.OrdinalIgnoreCase) Then
                                    Exit Do
                                Else
                                    nCtr_2 -= 1
                                End If
                            Loop
                            bError = (nCtr_2 < 0)
                            If Not bError Then
                                ' A bulb count that does not parse is not an error.
                                ' Integer.TryParse leaves Qty_Bulbs at 0.
                                Integer.TryParse(aArg(3), lightA.Qty_Bulbs) ' # of bulbs
                                lightA.Spread_H = aArg(4).Trim
                                lightA.Spread_V = aArg(5).Trim
                                lightA.Range_M = aArg(6).Trim
                                lightA.PCL = aArg(7).Trim.Equals("True",
                                    StringComparison.OrdinalIgnoreCase)
                                sTmp_1 = aArg(8).Trim.ToUpper
                                ' "M" sets Dims_M and "F" leaves it untouched. Any other letter,
                                ' after trimming and upper-casing, rejects the entry.
                                If sTmp_1 = "M" Then
                                    lightA.Dims_M = True
                                ElseIf Not sTmp_1 = "F" Then
                                    bError = True
                                End If

                                If Not bError Then
                                    sTmp_1 = aArg(9).Trim
                                    ' Splits the positions at each ";" that is not the first
                                    ' character of what remains, e.g. "1,2,3;4,5,6" gives two
                                    ' entries. The remainder is always added last.
                                    Do ' decode position data
                                        nCtr_2 = sTmp_1.IndexOf(";")
                                        If nCtr_2 > 0 Then
                                            lightA.Posn.Add(sTmp_1.Substring(0, nCtr_2))
                                            sTmp_1 = sTmp_1.Substring(nCtr_2 + 1)
                                        Else
                                            lightA.Posn.Add(sTmp_1)
                                            Exit Do
                                        End If
                                    Loop

                                    Common.listLights.Add(lightA)
                                    Me.cbType_Light.Items.Add(lightA.Name)

                                    bError = False
                                End If
                            End If
                        End If
                        ' Parsing stops at the first bad entry. Lights already added stay in
                        ' Common.listLights, and nCtr_1 keeps the failing index for the message.
                        If bError Then Exit For
                    Else
                        bError = True
                        Exit For
                    End If
                End If
            Next
            If bError Then
                MsgBox("""Types.txt"" contains an invalid entry at Line " +
                                                    (nCtr_1 + 1).ToString)
            End If


            ' The shared light list is sorted with Compare_Light. The combo box is sorted on its
            ' own, so the two orders need not match.
            Common.listLights.Sort(New Common.Compare_Light)
            cbType_Light.Sorted = True


            'read EVMEREX.ini, set any uninitialized parameters in TweakMDL to defaults
            If Utilities.ReadTextFile_List(Application.StartupPath + "\EVMEREX.ini", aListTmp_0) > 0 Then
                ' Each ini line is handed to InitializeParameter in file order, so a later line
                ' with the same setting is applied after an earlier one.
                For Each sLine In aListTmp_0
                    InitializeParameter(sLine)
                Next
            End If

            ' The timer lets Load finish and the form appear before the update check runs. It is
            ' started only when both data files were read.
            AddHandler Me.tmrStartUp.Tick, AddressOf StartByTimer
            Me.tmrStartUp.Interval = 100
            Me.tmrStartUp.Start()

        Else
            ' Reached when Colors.txt or Types.txt gives no lines. No lights are loaded and the
            ' update timer is not started, but paths are still looked up and the dialog is still
            ' configured below.
            MsgBox("Unable to access one or more of:" + vbCrLf +
                            "    Colors.txt" + vbCrLf +
                            "    Types.txt" + vbCrLf +
                            "    TweakMDL.ini")
        End If


        ' An empty registry result leaves the matching Common path as it was, so a missing
        ' simulator keeps whatever value the path already had.
        sTmp_1 = Utilities.GetRegItem("Flight Simulator\9.0", "EXE Path", True, "FS9.exe")
        If Not sTmp_1 = "" Then Common.sPath_FS9 = sTmp_1
        sTmp_1 = Utilities.GetRegItem("Flight Simulator\10.0", "SetupPath", True, "FSX.exe")
        If Not sTmp_1 = "" Then Common.sPath_FSX = sTmp_1
        sTmp_1 = Utilities.GetRegItem("Prepar3D", "SetupPath", True, "Prepar3D.exe")
        If Not sTmp_1 = "" Then Common.sPath_P3D = sTmp_1
        sTmp_1 = Utilities.GetRegItem("Prepar3D v2", "SetupPath", True, "Prepar3D.exe")
        If Not sTmp_1 = "" Then Common.sPath_PV2 = sTmp_1

        sTmp_1 = Utilities.GetRegItem("Flight Simulator X SDK", "SdkRootDir", True, "")
        If Not sTmp_1 = "" Then Common.sPath_SDK_FSX = sTmp_1
        sTmp_1 = Utilities.GetRegItem("Prepar3D_SDK", "SetupPath", True, "")
        If Not sTmp_1 = "" Then Common.sPath_SDK_P3D = sTmp_1
        sTmp_1 = Utilities.GetRegItem("Prepar3D v2 SDK", "SetupPath", True, "")
        If Not sTmp_1 = "" Then Common.sPath_SDK_PV2 = sTmp_1

        ' Arguments 1, 2 and 3 fill the FSX, P3D and P3Dv2 compiler paths. Empty results are
        ' ignored as with the registry lookups.
        sTmp_1 = Common.GetFSXCompiler(1)
        If Not sTmp_1 = "" Then Common.sPath_BGLComp_FSX = sTmp_1
        sTmp_1 = Common.GetFSXCompiler(2)
        If Not sTmp_1 = "" Then Common.sPath_BGLComp_P3D = sTmp_1
        sTmp_1 = Common.GetFSXCompiler(3)
        If Not sTmp_1 = "" Then Common.sPath_BGLComp_PV2 = sTmp_1


        ' Layout and control enabling run on every path through Load, including when the data
        ' files could not be read.
        ConfigureDialog()
        EnableControls()

    End Sub

    Private Sub StartByTimer(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Stopping the timer first makes the Tick fire only once, so the update check starts a
        ' single time per run.
        Me.tmrStartUp.Stop()

        'check for app updates
        If Not Common.bNoCheckForUpdate Then CheckForUpdate.Start(False)

    End Sub

    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Layout is recomputed only for a restored or maximized window, not for the minimized
        ' size.
        If Not Me.WindowState = FormWindowState.Minimized Then
            ConfigureDialog()
        End If

    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Library.ini is written only when the library folder exists. EVMEREX.ini is always written.
        SaveLibraryINI()
        SaveSystemINI()
    End Sub

    ''' <summary>
    ''' Returns the trimmed text after the first "=" of the first line whose start matches sField,
    ''' ignoring case. A blank string means no match. The "=" test needs the name to end there, so
    ''' "Array" does not match "Array Definition=x". For sField "Dialog Width" and the line "dialog
    ''' width = 800", the result is "800". The list is only read.
    ''' </summary>
    Friend Function GetIniVar(ByVal sField As String,
                                ByRef listVar As List(Of String)) As String
        Dim nCtr As Integer
        Dim sLine As String
        For nCtr = 0 To listVar.Count - 1
            sLine = listVar(nCtr)
            If sLine.StartsWith(sField, StringComparison.InvariantCultureIgnoreCase) Then
                If sLine.Substring(sField.Length).Trim()(0) = "=" Then
                    Return sLine.Substring(sLine.IndexOf("=") + 1).Trim
                End If
            End If
        Next
        Return ""
    End Function

    Private Sub SaveLibraryINI()

        Dim aList_Library As New List(Of String)

        ' Nothing is written when the library path does not name an existing folder, which
        ' includes the empty path set in Form_Load.
        If Utilities.FolderExists(Common.sPath_Library, False) Then

            ' Addresses and limits are written as four lowercase hex digits with an "h" suffix,
            ' e.g. 1988 becomes "07c4h".
            aList_Library.Add("PCL Control Variable Address=" +
                                Common.nPCL_Address.ToString("x4") + "h")
            aList_Library.Add("PCL Variable Lower Limit=" +
                                Common.nPCL_Limit_Lower.ToString("x4") + "h")
            aList_Library.Add("PCL Variable Upper Limit=" +
                                Common.nPCL_Limit_Upper.ToString("x4") + "h")
            aList_Library.Add("PCL - Airport Opens=" +
                                Common.nPCL_Airport_Opens.ToString)
            aList_Library.Add("PCL - Airport Closes=" +
                                Common.nPCL_Airport_Closes.ToString)
            aList_Library.Add("PCL - UTC Offset=" +
                                Common.nPCL_Airport_OffsetUTC.ToString)
            aList_Library.Add("PCL Auto-Off=" +
                                Common.nPCL_AutoOff.ToString)
            ' The array and scenery settings are written to both Library.ini and EVMEREX.ini.
            aList_Library.Add("Array Definition=" + Common.sPath_Array_Def)

            aList_Library.Add("Scenery Save Folder - FS9=" + Common.sPath_Scenery_Save_FS9)
            aList_Library.Add("Scenery Save Folder - FSX=" + Common.sPath_Scenery_Save_FSX)
            aList_Library.Add("Scenery Save Folder - P3D=" + Common.sPath_Scenery_Save_P3D)
            aList_Library.Add("Scenery Save Folder - PV2=" + Common.sPath_Scenery_Save_PV2)
            aList_Library.Add("Save Array to FS9=" + Common.bSaveArray_FS9.ToString)
            aList_Library.Add("Save Array to FSX=" + Common.bSaveArray_FSX.ToString)
            aList_Library.Add("Save Array to P3D=" + Common.bSaveArray_P3D.ToString)
            aList_Library.Add("Save Array to P3Dv2=" + Common.bSaveArray_PV2.ToString)
            aList_Library.Add("Array Display Complexity=" + Common.sArrayComplexity)

            Utilities.WriteTextFile_List(Common.sPath_Library + "\Library.ini", aList_Library)

        End If

    End Sub

    Private Sub SaveSystemINI()

        Dim aListINI As New List(Of String)

        ' Booleans are written by ToString as "True" or "False". Dialog Width is the whole form's
        ' width, and the library and element values are the controls' current text.
        aListINI.Add("Dialog Width=" & Me.Size.Width.ToString)
        aListINI.Add("Library Folder=" & Me.tbPath_Library.Text)
        aListINI.Add("Light Model=" & Me.cbElement.Text)
        aListINI.Add("Array Definition=" & Common.sPath_Array_Def)

        aListINI.Add("Scenery Save Folder - FS9=" + Common.sPath_Scenery_Save_FS9)
        aListINI.Add("Scenery Save Folder - FSX=" + Common.sPath_Scenery_Save_FSX)
        aListINI.Add("Scenery Save Folder - P3D=" + Common.sPath_Scenery_Save_P3D)
        aListINI.Add("Scenery Save Folder - PV2=" + Common.sPath_Scenery_Save_PV2)
        aListINI.Add("Save Array to FS9=" + Common.bSaveArray_FS9.ToString)
        aListINI.Add("Save Array to FSX=" + Common.bSaveArray_FSX.ToString)
        aListINI.Add("Save Array to P3D=" + Common.bSaveArray_P3D.ToString)
        aListINI.Add("Save Array to P3Dv2=" + Common.bSaveArray_PV2.ToString)
        aListINI.Add("Array Display Complexity=" + Common.sArrayComplexity)
        aListINI.Add("No Check For Update=" + Common.bNoCheckForUpdate.ToString)

        Utilities.WriteTextFile_List(Application.StartupPath + "\EVMEREX.ini", aListINI)

    End Sub

End Class
End Namespace
