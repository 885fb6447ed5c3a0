' Generates an airfield light model from a Common.Model and its light type, then rebuilds and
' saves base model files that carry it. Make is the only member visible outside the module. It
' stores the model, light, style flags and bulb count in module fields, and every other routine
' reads those fields, so none of them can run before Make. makeLight_ASM assembles the light's ASM
' source from MakePCL and the MakeBGL_LIGHTS_* builders, and Compile runs the external compiler on
' it. AdjustBaseModel then copies chunks out of dataBaseModel, adjusts them through AddDayGlo,
' SetMatrix, AdjustColor, MakeATTO and MakeShadow, and writes them back into the same array for
' Make to save.
Namespace FS_Airfield_Lights
Module MakeModels

    ''' <summary>
    ''' Full path of the .mdl being written in the current version pass; Make clears it at the start
    ''' of every pass and rebuilds it from the chosen bases folder plus the element name.
    ''' </summary>
    Private sPath_Save_Base As String
    ''' <summary>
    ''' Copied from light.PCL by Make. MakePCL emits the switch test only when this is set and
    ''' Common.nPCL_Address is nonzero, and emits the closing daytime test whenever this is set.
    ''' </summary>
    Private bPCL As Boolean

    ''' <summary>
    ''' Set by Make before any builder runs; the builders read these fields instead of taking
    ''' parameters, so their output always belongs to the model most recently passed to Make.
    ''' </summary>
    Private model As Common.Model
    Private light As Common.Light
    ''' <summary>
    ''' Set by Make through a case-insensitive exact match on light.Style. makeLight_ASM tests them
    ''' in the order Wigwag, PAPI, VASI, Strobe, Split, Beacon, and any other style falls through to
    ''' MakeBGL_LIGHTS_Other.
    ''' </summary>
    Private bType_Omni As Boolean
    Private bType_Approach As Boolean
    Private bType_Split As Boolean
    Private bType_Strobe As Boolean
    Private bType_PAPI As Boolean
    Private bType_VASI As Boolean
    Private bType_Wigwag As Boolean
    Private bType_Beacon As Boolean
    ''' <summary>
    ''' Number of identical BGL_LIGHT lines MakeBGL_LIGHTS emits per position. MakeBGL_LIGHTS_Beacon
    ''' sets it to 5 for its strobe section and then restores the model's own value.
    ''' </summary>
    Private nQtyBulbs As Integer
    ''' <summary>
    ''' Texture-coordinate bounds used by AdjustColorinBuffer: a vertex is recolored only when its v
    ''' is above OFFSET_COLOR_BASE_V and below 0.99. Its u must also be above the front base, or
    ''' above the back base when a back color is set.
    ''' </summary>
    Private Const OFFSET_COLOR_BASE_U_FRONT As Single = 0.8F
    Private Const OFFSET_COLOR_BASE_U_BACK As Single = 0.6F
    Private Const OFFSET_COLOR_BASE_V As Single = 0.8F

    ''' <summary>
    ''' v rows for each color. AdjustUV adds (row - OFFSET_COLOR_BASE_V), so White adds 0, Blue
    ''' -0.2, Red -0.4, Amber -0.6 and Green -0.8.
    ''' </summary>
    Private Const OFFSET_COLOR_WHITE As Single = 0.8F
    Private Const OFFSET_COLOR_BLUE As Single = 0.6F
    Private Const OFFSET_COLOR_RED As Single = 0.4F
    Private Const OFFSET_COLOR_AMBER As Single = 0.2F
    Private Const OFFSET_COLOR_GREEN As Single = 0.0F

    ''' <summary>
    ''' For a Dark color AdjustUV moves u rather than v, by OFFSET_DARK_U - OFFSET_DARK_V, which is
    ''' -0.2.
    ''' </summary>
    Private Const OFFSET_DARK_U As Single = 0.6F
    Private Const OFFSET_DARK_V As Single = 0.8F

    'face light bounding box 
    Private Xmin, Xmax, Ymin, Ymax, Zmin, Zmax As Single

    ''' <summary>
    ''' Whole base model as read by Utilities.GetMdlFile. AdjustBaseModel copies its chunks out and
    ''' rebuilds the file in this same array. Make then saves it using the RIFF size at byte 4 plus
    ''' the 8-byte RIFF header.
    ''' </summary>
    Private dataBaseModel() As Byte = {}
    ''' <summary>
    ''' Kept at module level so successive beacon models draw different starting counter values from
    ''' one generator.
    ''' </summary>
    Private random As New Random

    ''' <summary>
    ''' Layout of the loaded base model from Common.GetMdlFSVer. 0 selects the EXTE chunk set and
    ''' any other value selects the MDLD set in AdjustBaseModel, MakeShadow, AdjustColor and
    ''' SetMatrix.
    ''' </summary>
    Private fFSVer_Mdl As Integer
    ''' <summary>
    ''' Chunk buffers that are filled while a base model is adjusted and then appended back into
    ''' dataBaseModel. Since they outlive a call, bySHAD, byATTO and (on the EXTE path) byPCL are
    ''' emptied before each refill, so one model's chunks are not written into the next.
    ''' </summary>
    Private bySHAD() As Byte = {}
    Private byTEXT() As Byte = {}
    Private byVERT() As Byte = {}
    Private byBGL() As Byte = {}
    Private byPCL() As Byte = {}
    Private byINDE() As Byte = {}
    Private byATTO() As Byte = {}
    Private byTRAN() As Byte = {}


    ''' <summary>
    ''' Builds one light model. Unless AllInOne, it writes and compiles the light ASM; then, for
    ''' each requested simulator version, it loads the base model, adjusts it and saves it.
    ''' fFSVer_Models is -1 for every version, or 0, 1 or 3 for one; fFSVer_FS only picks the beacon
    ''' timing scale. Returns True only when no error text was produced.
    ''' </summary>
    Friend Function Make(ByVal model_ As Common.Model, ByVal fFSVer_Models As Integer, ByVal fFSVer_FS As Integer) As Boolean

        ' Despite its name, this list receives the ASM source lines from makeLight_ASM and is
        ' written out as the .asm file.
        Dim listErrors As New List(Of String)
        Dim listParticles As New List(Of String)
        Dim iFSVer_Mdl_Now As Integer
        Dim bModel_Saved As Boolean

        bModel_Saved = False

        ' Cleared so an abort from an earlier model does not stop this one; AdjustBaseModel sets
        ' it when AddDayGlo returns False.
        Common.bAbort = False
        model = model_
        ' LightTypeIndex must be a valid index into Common.listLights, or this line throws before
        ' anything is written.
        light = Common.listLights(model.LightTypeIndex)

        bType_Omni = light.Style.Equals("OMNI", StringComparison.OrdinalIgnoreCase)
        bType_Approach = light.Style.Equals("APPROACH", StringComparison.OrdinalIgnoreCase)
        bType_Split = light.Style.Equals("SPLIT", StringComparison.OrdinalIgnoreCase)
        bType_Strobe = light.Style.Equals("STROBE", StringComparison.OrdinalIgnoreCase)
        bType_PAPI = light.Style.Equals("PAPI", StringComparison.OrdinalIgnoreCase)
        bType_VASI = light.Style.Equals("VASI", StringComparison.OrdinalIgnoreCase)
        bType_Wigwag = light.Style.Equals("WIGWAG", StringComparison.OrdinalIgnoreCase)
        bType_Beacon = light.Style.Equals("BEACON", StringComparison.OrdinalIgnoreCase)

        bPCL = light.PCL

        nQtyBulbs = model.QtyBulbs

        'assign a new guid if this is a call guid 
        If model.Guid_Call = "" Then model.Guid_Call = Utilities.GuidToFS9Format(Guid.NewGuid().ToString())

        'guid isn't used, if this is a lighted-only model
        If model.LightOnly Then
            ' A lighted-only model is never saved as a base model, so it keeps no attach GUID. Any
            ' other model gets a new GUID only when it has none, so an existing GUID survives
            ' rebuilding the same model.
            model.Guid_Attach = ""
        ElseIf model.Guid_Attach = "" Then
            model.Guid_Attach = Utilities.GuidToFS9Format(Guid.NewGuid().ToString())
        End If

        ' Path without extension; ".asm" is appended to name the source file that Compile is
        ' given.
        Dim sPath_Light As String = Common.sPath_Lights & "\" & model.ElementName
        Dim sPath_BaseModel As String
        ' Serves as the status of the whole run: empty means success, "*" marks a failure that
        ' gets no message at the end, and any other text is listed to the user.
        Dim sMsg_Compiler As String = ""

        'make the ASM file (which contains the light code) and then compile it
        If Not model.AllInOne Then
            ' AllInOne models build no separate light module, so sMsg_Compiler stays empty and
            ' control goes straight to the base model loop. Compile runs only when the ASM file
            ' was written.
            makeLight_ASM(listErrors, fFSVer_FS)
            If Utilities.WriteTextFile_List(sPath_Light & ".asm", listErrors, False, 0) Then
                Compile(sPath_Light & ".asm", sMsg_Compiler)
            End If
        End If

        'exit now if a failure compiling the light module 
        If sMsg_Compiler = "" Then

            'process each base model if compiling was successful 
            iFSVer_Mdl_Now = 0

            ' Passes run for versions 0, 1 and 3 in that order. With fFSVer_Models = 1, the first
            ' pass matches no branch and leaves both paths as a backslash plus the file name; the
            ' second pass uses the FSX folders, and the exit test stops there because
            ' iFSVer_Mdl_Now equals fFSVer_Models. With -1, all three passes run and the Else
            ' below ends the loop after version 3.
            Do

                sPath_Save_Base = ""
                sPath_BaseModel = ""

                ' A lighted-only model needs no base file; it counts as saved, and the exit test
                ' ends the loop after this first pass.
                If model.LightOnly Then
                    bModel_Saved = True
                Else
                    'get path to base model and what to call the model file 
                    If model.AllInOne Then
                        ' AllInOne models take their base from the FS9 base folder, are saved
                        ' beside the light files, and get only this single pass.
                        sPath_BaseModel = Common.sPath_BaseModels_FS9
                        sPath_Save_Base = Common.sPath_Lights
                    Else
                        ' Each branch applies only when its version is requested, directly or
                        ' through -1, and is also the current pass.
                        If (fFSVer_Models = -1 Or fFSVer_Models = 0) And iFSVer_Mdl_Now = 0 Then
                            sPath_BaseModel = Common.sPath_BaseModels_FS9
                            sPath_Save_Base = Common.sPath_Bases_FS9
                        ElseIf (fFSVer_Models = -1 Or fFSVer_Models = 1) And iFSVer_Mdl_Now = 1 Then
                            sPath_BaseModel = Common.sPath_BaseModels_FSX
                            sPath_Save_Base = Common.sPath_Bases_FSX
                        ElseIf (fFSVer_Models = -1 Or fFSVer_Models = 3) And iFSVer_Mdl_Now = 3 Then
                            sPath_BaseModel = Common.sPath_BaseModels_PV2
                            sPath_Save_Base = Common.sPath_Bases_PV2
                        End If
                    End If

                    sPath_BaseModel = sPath_BaseModel & "\" & model.BaseModel & ".mdl"
                    sPath_Save_Base = sPath_Save_Base & "\" & model.ElementName & ".mdl"

                    ' A missing base file is not an error on its own. It only leaves bModel_Saved
                    ' unchanged, and the "not found" message comes after the loop when no pass
                    ' saved anything.
                    If Utilities.FileExists(sPath_BaseModel, False) Then

                        ' A read result of 0 or less marks the run with "*"; a positive result
                        ' lets AdjustBaseModel rebuild dataBaseModel in place.
                        If Utilities.GetMdlFile(sPath_BaseModel, dataBaseModel, True) > 0 Then
                            AdjustBaseModel()
                        Else
                            sMsg_Compiler = "*"
                        End If

                        'if good data in base model, then save it 
                        If sMsg_Compiler = "" And Not Common.bAbort Then
                            ' The byte count is the RIFF size at offset 4 plus 8 for the tag and
                            ' size field. AdjustBaseModel stores the rebuilt length minus 8 there,
                            ' so a 5000-byte rebuild stores 4992 and saves 5000 bytes.
                            If Utilities.SaveMdlFile(sPath_Save_Base, dataBaseModel, BitConverter.ToInt32(dataBaseModel, 4) + 8, True) Then
                                bModel_Saved = True
                            Else
                                sMsg_Compiler = "*"
                            End If
                        End If

                    End If
                End If

                'stop on errors or when done, otherwise move on to the next simulator version 
                If sMsg_Compiler <> "" Or model.LightOnly Or model.AllInOne Or iFSVer_Mdl_Now = fFSVer_Models Then Exit Do

                ' The version advances 0, then 1, then 3; version 2 is never visited.
                If iFSVer_Mdl_Now = 0 Then
                    iFSVer_Mdl_Now = 1
                ElseIf iFSVer_Mdl_Now = 1 Then
                    iFSVer_Mdl_Now = 3
                Else
                    Exit Do
                End If

            Loop

            ' Reached when no pass saved a file, for example when every base path was missing or
            ' an abort skipped the save.
            If Not bModel_Saved Then
                sMsg_Compiler = "Base model """ & model.BaseModel & """ not found."
            End If
        End If

        ' On success, MakeLibrary.CloseDialog is called only when no INI file exists yet for this
        ' element.
        If sMsg_Compiler = "" Then
            Dim sPath_INI As String = Common.sPath_Lights_INI & "\" & model.ElementName & ".ini"
            If Not Utilities.FileExists(sPath_INI, False) Then MakeLibrary.CloseDialog()
        ElseIf sMsg_Compiler <> "*" Then
            ' Failures marked "*" get no message here; only real text, such as the compiler
            ' output, is shown in the list dialog.
            MsgBox_List.MultiLineMsg(sMsg_Compiler, "", "Errors/Compiler Output")
        End If

        Return sMsg_Compiler = ""

    End Function


    ''' <summary>
    ''' Runs BGLC_9.exe from the "FS9 Compilers" folder under the application directory, passing
    ''' /MDL and the quoted ASM path, and captures standard output. sMsg becomes the whole output
    ''' when it contains "error" in any case, or an explanation when the process cannot start. The
    ''' result is True only when sMsg stays empty.
    ''' </summary>
    Private Function Compile(ByVal sPath_asm As String, ByRef sMsg As String) As Boolean

        Dim processCompiler As Process = Nothing
        Dim sOutput As String

        sMsg = ""
        sOutput = ""

        'run BGLC to convert the ASM into an MDL file 
        processCompiler = New Process
        Try

            processCompiler.StartInfo.FileName = Application.StartupPath & "\FS9 Compilers\BGLC_9.exe"
            processCompiler.StartInfo.Arguments = "/MDL """ & sPath_asm & """"
            processCompiler.StartInfo.UseShellExecute = False
            processCompiler.StartInfo.RedirectStandardOutput = True
            processCompiler.Start()

            'get the compiler results 
            sOutput = processCompiler.StandardOutput.ReadToEnd()
            ' WaitForExit comes after all output has been read; waiting first could block if the
            ' compiler filled the redirected output pipe.
            processCompiler.WaitForExit()

            ' The test is a plain case-insensitive substring search, so any output line containing
            ' "error" marks the compile as failed.
            If sOutput.IndexOf("error", StringComparison.OrdinalIgnoreCase) >= 0 Then sMsg = sOutput

        Catch ex As Exception
            ' Start failures, such as a missing compiler executable, end up here with the
            ' exception text appended.
            sMsg = "Unable to compile " & sPath_asm & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf
        Finally
            ' Runs whether or not Start succeeded, so the Process object is always released.
            processCompiler.Dispose()
        End Try

        Return sMsg = ""

    End Function


    ''' <summary>
    ''' Appends the full light ASM to listASM in this order: the RIFF/MDL9 headers, whose lengths
    ''' are label expressions resolved by the assembler; a bounding box; the MakePCL prologue; the
    ''' separation planes; the style-specific light code; and the closing labels. fFSVer only
    ''' reaches the beacon builder.
    ''' </summary>
    Private Sub makeLight_ASM(ByRef listASM As List(Of String), ByVal fFSVer As Integer)

        Dim value As Double
        Dim iAddress_BBOX As Integer

        'write the RIFF data with placeholders for lengths 
        listASM.Add("    db  'R','I','F','F'" & vbTab & vbTab & vbTab & vbTab & "; RIFF file identifier" & vbCrLf & _
                    "    dd  bgl_data_end - $ - 4" & vbTab & vbTab & "        ; size of RIFF data" & vbCrLf & _
                    "    db  'M','D','L','9'" & vbTab & vbTab & vbTab & vbTab & "; file identifier (FS9 model)" & vbCrLf & _
                    "    db  'M','D','L','H'" & vbCrLf & _
                    "    dd  visual_model_header_end - $ - 4" & vbCrLf & _
                    "    dd  visual_model_header_end - $ - 4" & vbCrLf & _
                    "    dd 0" & vbCrLf & _
                    "    dd 0" & vbCrLf & _
                    "    dd 10" & vbCrLf & _
                    "    dd 0" & vbCrLf & _
                    "    dd 0" & vbCrLf & _
                    "    dd 152" & vbCrLf & _
                    "    db 'F','S','8','0'" & vbCrLf & _
                    "    dd 2304" & vbCrLf & _
                    "visual_model_header_end  label dword" & vbCrLf & vbCrLf & _
                    "    db  'I','S','F','T'" & vbCrLf & _
                    "    dd  ver_end - $ - 4  " & vbCrLf & _
                    "    db  ""Airfield Lights Toolkit 1.0.00"",0" & vbCrLf & _
                    "ver_end label word" & vbCrLf & vbCrLf & _
                    "    db  'B','B','O','X'   " & vbCrLf & _
                    "    dd  bounding_box_riff_end - $ - 4")

        'mark where bounding box code should go 
        iAddress_BBOX = listASM.Count()

        'place holders for bounding box 
        listASM.Add("    real4 -0.5, 0.0, -0.5")
        ' The two bounding box lines are placeholders. They keep their slots in listASM, starting
        ' at iAddress_BBOX, so the real bounds can be written by index once every light position
        ' is known.
        listASM.Add("    real4 0.5, 1.0, 0.5")

        listASM.Add("bounding_box_riff_end label word" & vbCrLf & vbCrLf & _
                    "    db  'E','X','T','E'" & vbCrLf & _
                    "    dd  exterior_riff_end - $ - 4" & vbCrLf & _
                    "    db  'B','G','L',' '" & vbCrLf & _
                    "    dd" & vbTab & "bgl_riff_end - $ - 4" & vbCrLf)

        ' The bounds start at the placeholder box (X and Y from -0.5 to 0.5, Z from 0 to 1), and
        ' MakeBGL_LIGHTS only widens them, so the final box always contains this volume.
        Xmin = -0.5
        Xmax = 0.5
        Ymin = -0.5
        Ymax = 0.5
        Zmin = 0
        Zmax = 1

        'add the base pcl code 
        listASM.AddRange(MakePCL())

        'the light code 
        listASM.Add(vbCrLf & "drawBGLLight label word")

        ' Wigwag code starts with a range test on variable 033bh from 0 to 500 whose branch goes
        ' to end_BGL_LIGHTs, ahead of the planes and lights.
        If bType_Wigwag Then
            listASM.Add("    IFIN1 end_BGL_LIGHTs, 033bh, 0, 500 ; distance check")
        End If

        'do the vertical separation plane(s) 
        If bType_Split Then
            ' A split light has one vertical plane at the model heading whose branch target is
            ' backLight, so the two sides of the plane show different colors.
            listASM.Add(SeparationPlane("backLight", model.Heading, 90, True) & "  ; heading " & model.Heading)
        Else
            ' The horizontal spread uses two planes at heading ± (90 - Spread_H/2): Spread_H = 60
            ' gives 60, so planes at heading + 60 and heading - 60. A spread of 180 gives 0, and
            ' then a single plane at the heading is added only when there is no vertical spread.
            If model.Spread_H > 0 Then
                value = 90 - model.Spread_H / 2
                If value <> 0 Then
                    listASM.Add(SeparationPlane("end_BGL_LIGHTs", model.Heading + value, 90, True) & vbCrLf & _
                    SeparationPlane("end_BGL_LIGHTs", model.Heading - value, 90, True) & vbCrLf)
                ElseIf model.Spread_V = 0 Then
                    listASM.Add(SeparationPlane("end_BGL_LIGHTs", model.Heading, 90, True) & vbCrLf)
                End If
            End If

            'do the horz separation plane(s) 
            If model.Spread_V > 0 Then
                ' The upper plane sits at Slope + Spread_V/2, or at Spread_V when Slope is 0 or
                ' less, and the lower plane sits Spread_V below it. Slope 3 with Spread_V 10 gives
                ' 8 and -2, so only the upper plane is emitted. Planes at 90 or more, and at 0 or
                ' less, are never emitted.
                If model.Slope > 0 Then
                    value = model.Slope + model.Spread_V / 2
                Else
                    value = model.Spread_V
                End If

                If value < 90 Then
                    listASM.Add(SeparationPlane("end_BGL_LIGHTs", model.Heading, value, True))
                End If
                value = value - model.Spread_V
                If value > 0 Then
                    listASM.Add(SeparationPlane("end_BGL_LIGHTs", model.Heading, value, False))
                End If
            End If
        End If

        'do the lights
        If bType_Wigwag Then
            listASM.AddRange(MakeBGL_LIGHTS_Wigwag())
        ElseIf bType_PAPI Then
            listASM.AddRange(MakeBGL_LIGHTS_PAPI())
        ElseIf bType_VASI Then
            listASM.AddRange(MakeBGL_LIGHTS_VASI())
        ElseIf bType_Strobe Then
            listASM.AddRange(MakeBGL_LIGHTS_Strobe())
        ElseIf bType_Split Then
            listASM.AddRange(MakeBGL_LIGHTS_Split())
        ElseIf bType_Beacon Then
            listASM.AddRange(MakeBGL_LIGHTS_Beacon(model, fFSVer))
        Else
            ' Every other style, including omni and approach, draws all positions in the front
            ' color.
            listASM.AddRange(MakeBGL_LIGHTS_Other(True))
        End If

        'complete the code 
        listASM.Add(vbCrLf & "end_BGL_LIGHTs label word" & vbCrLf & _
                    "    BGL_END" & vbCrLf & _
                    "    BGL_RETURN")

        'write the bounding box 
        listASM(iAddress_BBOX) = "    real4 " & Xmin.ToString("0.0") & ", " & Zmin.ToString("0.0") & ", " & Ymin.ToString("0.0")
        ' Bounds are written in X, Z, Y order, matching the x, z, y order of the BGL_LIGHT lines,
        ' and the "0.0" format rounds each one to one decimal.
        listASM(iAddress_BBOX + 1) = "    real4 " & Xmax.ToString("0.0") & ", " & Zmax.ToString("0.0") & ", " & Ymax.ToString("0.0")

        'complete the rest of the code 
        listASM.Add(vbCrLf & "bgl_riff_end label BGLCODE")

        ' These labels close the BGL, EXTE and RIFF chunks, so the length expressions in the
        ' header resolve to the size of everything emitted above.
        listASM.Add("exterior_riff_end label BGLCODE" & vbCrLf & "bgl_data_end label BGLCODE")

    End Sub


    ''' <summary>
    ''' Returns a SEPARATION_PLANE line whose first three operands are a unit normal built from
    ''' heading and slope in degrees and scaled by 32768. bFront_Below adds 180 degrees to the
    ''' heading. Heading 0, slope 90 with bFront_Below True gives 0, 0, -32768, because sin 180° and
    ''' cos 90° round to 0 and cos 180° is -1.
    ''' </summary>
    Private Function SeparationPlane(ByVal sLabel_Fail As String, ByVal nHdg As Double, ByVal nSlope As Double, ByVal bFront_Below As Boolean) As String

        'construct a separation plane instruction 

        nHdg = nHdg * (Math.PI / 180)
        nSlope = nSlope * (Math.PI / 180)
        If bFront_Below Then nHdg += Math.PI

        Return "    SEPARATION_PLANE " & sLabel_Fail & ", " & _
            CInt(Math.Sin(nHdg) * Math.Sin(nSlope) * 32768.0).ToString() & ", " & _
            CInt(Math.Cos(nSlope) * 32768.0).ToString() & ", " & _
            CInt(Math.Cos(nHdg) * Math.Sin(nSlope) * 32768.0).ToString() & ", " & _
            "32768"

    End Function


    ''' <summary>
    ''' Finds a named system color in Common.listColor by binary search, which is only correct when
    ''' that list is sorted by Compare_Color. The RGB text is returned as "0" + RGB + "h", the
    ''' leading digit keeping hex values that start with a letter numeric. A missing name shows a
    ''' message and returns 0FFFFFFh.
    ''' </summary>
    Private Function GetSystemColor(ByVal sColor As String) As String

        Dim index As Integer

        index = Common.listColor.BinarySearch(New Common.Color(sColor, ""), New Common.Compare_Color)
        If index >= 0 Then
            Return "0" & Common.listColor(index).RGB & "h"
        Else
            MsgBox("System color """ & sColor & """ missing from ""Colors.txt"".")
            Return "0FFFFFFh"
        End If

    End Function

    ''' <summary>
    ''' Returns an EQU line named COLOR_ plus the descriptor in upper case, with hyphens and spaces
    ''' turned into underscores. The value comes from the color list, else from the descriptor read
    ''' as hex, else 000000. "FF8000" not in the list gives "COLOR_FF8000 EQU 0FF8000H", and
    ''' "blue-taxi" gives "COLOR_BLUE_TAXI EQU 0000000H". Callers take the text before the first
    ''' space as the label, so the line must start with it.
    ''' </summary>
    Private Function MakeColorLabel(ByVal sColor As String) As String

        'convert a color descriptor into an EQU 
        Dim listColors As New List(Of String)
        Dim iRGB As Integer
        Dim sRGB As String
        Dim j As Integer

        sRGB = "000000"

        j = Common.listColor.BinarySearch(New Common.Color(sColor, ""), New Common.Compare_Color)
        If j >= 0 Then
            sRGB = Common.listColor(j).RGB
        Else

            'if the light is not a system color check for hex value 
            Try
                iRGB = Int32.Parse(sColor, System.Globalization.NumberStyles.HexNumber)
                sRGB = iRGB.ToString("X6")
            Catch ex As Exception
                'not a hex value, so the default stays 
            End Try

        End If

        Return "COLOR_" & sColor.Replace("-", "_").Replace(" ", "_").ToUpper() & " EQU 0" & sRGB & "H"

    End Function

    ''' <summary>
    ''' Alternates two positions: a mask test on 05fch with bit 8h branches to left_light, which
    ''' draws position 1, while the other path draws position 0 and jumps to the end. A light type
    ''' with one position draws only one of the two states.
    ''' </summary>
    Private Function MakeBGL_LIGHTS_Wigwag() As List(Of String)

        Dim sColor As String
        Dim code As New List(Of String)

        'make the color label for the wigwag code 
        sColor = "    COLOR_WIGWAG EQU " & GetSystemColor("WIGWAG")
        code.Add(sColor)
        sColor = sColor.Substring(0, sColor.IndexOf(" "))

        'write the code 
        code.Add("    IFMSK left_light, 05fch, 8h")
        code.Add(MakeBGL_LIGHTS(0, "COLOR_WIGWAG") & vbCrLf & _
                "    JUMP    end_BGL_LIGHTs" & vbCrLf & _
                "left_light label BGLCODE ")

        'the second bulb is always the right light 
        If light.Posn.Count > 1 Then
            code.Add(MakeBGL_LIGHTS(1, "COLOR_WIGWAG"))
        End If

        Return code

    End Function

    ''' <summary>
    ''' Emits one block per position. Each block has a plane at heading + 180 whose slope starts 0.5
    ''' below model.Slope and rises by 1/3 per position. One side draws the bulb white and jumps to
    ''' the next block; the belowN side draws it red and runs into the next block. Slope 3 with four
    ''' positions gives planes at 2.5, about 2.83, about 3.17 and 3.5.
    ''' </summary>
    Private Function MakeBGL_LIGHTS_PAPI() As List(Of String)

        Dim code As New List(Of String)
        Dim slope As Double
        Dim i, j As Integer

        'construct the color lables for red and white 
        code.Add("    COLOR_RED EQU " & GetSystemColor("PAPI-RED") & vbCrLf & _
                 "    COLOR_WHITE EQU " & GetSystemColor("PAPI-WHITE"))

        slope = model.Slope - 0.5

        j = 1
        For i = 0 To light.Posn.Count - 1
            code.Add(vbCrLf & "PAPI_" & j.ToString() & " label BGLCODE" & vbCrLf & _
                    SeparationPlane("below" & j.ToString(), model.Heading + 180, slope, True))
            code.Add(MakeBGL_LIGHTS(i, "COLOR_WHITE"))
            If i < light.Posn.Count - 1 Then
                code.Add("    BGL_JUMP_32 PAPI_" & (j + 1).ToString())
            Else
                code.Add("    BGL_JUMP_32 end_BGL_LIGHTs")
            End If
            code.Add("below" & j.ToString() & " label BGLCODE" & vbCrLf & _
                     MakeBGL_LIGHTS(i, "COLOR_RED"))
            j += 1
            slope += 1 / 3

        Next

        Return code

    End Function

    ''' <summary>
    ''' Same block layout as the PAPI builder, but every plane uses model.Heading and model.Slope
    ''' unchanged with bFront_Below False, so all positions switch between white and red at the same
    ''' angle. The PAPI-RED and PAPI-WHITE system colors are reused.
    ''' </summary>
    Private Function MakeBGL_LIGHTS_VASI() As List(Of String)

        Dim code As New List(Of String)
        Dim i, j As Integer

        'construct the color lables for red and white 
        code.Add("    COLOR_RED EQU " & GetSystemColor("PAPI-RED") & vbCrLf & _
                 "    COLOR_WHITE EQU " & GetSystemColor("PAPI-WHITE"))

        j = 1
        For i = 0 To light.Posn.Count - 1
            code.Add(vbCrLf & "VASI_" & j.ToString() & " label BGLCODE" & vbCrLf & _
                    SeparationPlane("below" & j.ToString(), model.Heading, model.Slope, False))
            code.Add(MakeBGL_LIGHTS(i, "COLOR_WHITE"))
            If i < light.Posn.Count - 1 Then
                code.Add("    BGL_JUMP_32 VASI_" & (j + 1).ToString())
            Else
                code.Add("    BGL_JUMP_32 end_BGL_LIGHTs")
            End If
            code.Add("below" & j.ToString() & " label BGLCODE" & vbCrLf & _
                     MakeBGL_LIGHTS(i, "COLOR_RED"))
            j += 1
        Next

        Return code

    End Function

    ''' <summary>
    ''' Builds a flash cycle from mask tests on BGL_TICK18. The first block tests the phase
    ''' (Strobe_Sequence + Strobe_Seed) Mod Strobe_Flashes with test_2 as its branch target, and the
    ''' second block tests the next phase with end_BGL_LIGHTs as its target. With 8 flashes,
    ''' sequence 2 and seed 3, the phase is 5: mask 8-1-5 = 2 with bits 1 and 4, then phase 6: mask
    ''' 1 with bits 2 and 4. Bit 8 is tested only when there are 16 flashes.
    ''' </summary>
    Private Function MakeBGL_LIGHTS_Strobe() As List(Of String)

        ' NOTE:   To strobe the lights at various cycles scull out non-duty cycles

        ' BGL_TICK18 =   56.666ms

        Dim code As New List(Of String)

        Dim sequence As Integer
        Dim i As Integer

        sequence = (model.Strobe_Sequence + model.Strobe_Seed) Mod model.Strobe_Flashes

        code.Add("    IFMSK testBits_1, BGL_TICK18, " & ((model.Strobe_Flashes - 1 - sequence) * 1).ToString() & vbCrLf & _
                 "    JUMP test_2" & vbCrLf & _
                 "testBits_1 label BGLCODE")
        If ((sequence >> 0) And &H1) > 0 Then
            code.Add("    IFMSK test_2, BGL_TICK18, " & (1 << 0).ToString())
        End If
        If ((sequence >> 1) And &H1) > 0 Then
            code.Add("    IFMSK test_2, BGL_TICK18, " & (1 << 1).ToString())
        End If
        If ((sequence >> 2) And &H1) > 0 Then
            code.Add("    IFMSK test_2, BGL_TICK18, " & (1 << 2).ToString())
        End If
        If model.Strobe_Flashes = 16 And ((sequence >> 3) And &H1) > 0 Then
            code.Add("    IFMSK test_2, BGL_TICK18, " & (1 << 3).ToString())
        End If
        sequence = (sequence + 1) Mod model.Strobe_Flashes

        code.Add("    JUMP strobeOn" & vbCrLf & vbCrLf & _
                 "test_2 label BGLCODE" & vbCrLf & _
                 "    IFMSK testBits_2, BGL_TICK18, " & ((model.Strobe_Flashes - 1 - sequence) * 1).ToString() & vbCrLf & _
                 "    JUMP end_BGL_LIGHTs" & vbCrLf & _
                 "testBits_2 label BGLCODE")
        If ((sequence >> 0) And &H1) > 0 Then
            code.Add("    IFMSK end_BGL_LIGHTs, BGL_TICK18, " & (1 << 0).ToString())
        End If
        If ((sequence >> 1) And &H1) > 0 Then
            code.Add("    IFMSK end_BGL_LIGHTs, BGL_TICK18, " & (1 << 1).ToString())
        End If
        If ((sequence >> 2) And &H1) > 0 Then
            code.Add("    IFMSK end_BGL_LIGHTs, BGL_TICK18, " & (1 << 2).ToString())
        End If
        If model.Strobe_Flashes = 16 And ((sequence >> 3) And &H1) > 0 Then
            code.Add("    IFMSK end_BGL_LIGHTs, BGL_TICK18, " & (1 << 3).ToString())
        End If

        code.Add(vbCrLf & "strobeOn label BGLCODE" & vbCrLf & _
                 MakeColorLabel("STROBE"))

        ' This style draws only every other position: 0, 2, 4 and so on.
        For i = 0 To light.Posn.Count - 1 Step 2
            code.Add("")
            code.Add(MakeBGL_LIGHTS(i, "COLOR_STROBE"))
        Next

        Return code

    End Function


    ''' <summary>
    ''' Draws position 0 in the front color under frontLight, then jumps past the back section. The
    ''' same position is then drawn in the back color under backLight, the label that
    ''' makeLight_ASM's split plane branches to.
    ''' </summary>
    Private Function MakeBGL_LIGHTS_Split() As List(Of String)

        Dim code As New List(Of String)
        Dim sLine As String

        'frontLight is always visible, making processing faster 
        sLine = MakeColorLabel(model.Color_Front)
        code.Add("frontLight label BGLCODE")
        code.Add(sLine)
        code.Add(MakeBGL_LIGHTS(0, sLine.Substring(0, sLine.IndexOf(" "))))

        code.Add("    JUMP  end_BGL_LIGHTs" & vbCrLf & vbCrLf & _
                "backLight label word")
        sLine = MakeColorLabel(model.Color_Back)
        code.Add(sLine)
        code.Add(MakeBGL_LIGHTS(0, sLine.Substring(0, sLine.IndexOf(" "))))

        Return code

    End Function

    ''' <summary>
    ''' Emits an optional strobe section, when Beacon_Strobes &gt; 0, and a beacon section. Both
    ''' keep a counter in localVars that BGL_INTERPOLATE steps using countDown, and SETWRD reloads
    ''' it to a period; the light is drawn unless the counter is outside period - timeOn to 1000.
    ''' The model parameter shadows the module field and receives the same object from
    ''' makeLight_ASM.
    ''' </summary>
    Private Function MakeBGL_LIGHTS_Beacon(ByVal model As Common.Model, ByVal fFSVer As Integer) As List(Of String)

        'strobe a white light 

        Dim code As New List(Of String)
        Dim flashes As Integer
        Dim timeOn As Integer
        Dim period As Integer
        Dim timeMax As Integer
        Dim sColor_Mask As String

        ' Scale that converts the model's seconds-based settings: 18 when fFSVer is 0 and 27
        ' otherwise.
        Const TIME_BY_TICK18_FS9 As Integer = 18
        Const TIME_BY_TICK18_FSX As Integer = 27

        If fFSVer = 0 Then
            timeMax = TIME_BY_TICK18_FS9
        Else
            timeMax = TIME_BY_TICK18_FSX
        End If


        'strobe white 
        code.Add("    JUMP doBeacon" & vbCrLf & _
                "localVars label word" & vbCrLf & _
                "    dw 0 ; counter" & vbCrLf & _
                "    dw 0 ; countdown flag" & vbCrLf & _
                "countDown label word" & vbCrLf & _
                "    dw 2" & vbCrLf & _
                "    dw 1, 0, 1000, 999" & vbCrLf & vbCrLf & _
                "doBeacon label word" & vbCrLf & _
                "    LOCAL_BASE_32  localVars" & vbCrLf & _
                "    VAR_BASE_32 VAR_BASE_GLOBAL")

        'strobe lights 
        If model.Beacon_Strobes > 0 Then

            ' The strobe draws 5 copies of the light; the saved bulb count is restored at the end
            ' of this block so the beacon below uses the model's own count.
            Dim iQtyBulbs As Integer = nQtyBulbs
            nQtyBulbs = 5

            flashes = 1
            sColor_Mask = "0" & flashes.ToString("x") & "h"
            ' Beacon_Strobes 30 with timeMax 18 gives CInt(60/30) = 2, then 2 * 18 = 36, and then
            ' 36 \ 2 = 18. Integer division binds looser than *, so the multiplication happens
            ' first.
            period = CInt(60.0 / model.Beacon_Strobes) * timeMax \ (flashes * 2)
            timeOn = 1

            code.Add("    IFIN1 showBeacon, tod, 1, 1     ; if not daytime" & vbCrLf & _
                     "    IFMSK strobeFlagReset, BGL_TICK18, " & sColor_Mask & "   ; if clock bit set" & vbCrLf & _
                     "    VAR_BASE_32 VAR_BASE_LOCAL" & vbCrLf & _
                     "    IFIN1 testStrobe, 02h, 0, 0              ; and to be processed" & vbCrLf & _
                     "    BGL_INTERPOLATE VAR_BASE_LOCAL, 0h, VAR_BASE_LOCAL, 0h, VAR_BASE_LOCAL, (offset countDown - localVars)" & vbCrLf & _
                     "    SETWRD 2h, 1                             ; indicate clock bit processed" & vbCrLf & _
                     "    IFIN1 testStrobe, 00h, 0, 0" & vbCrLf & _
                     "    SETWRD 00h, " & period.ToString() & vbCrLf & _
                     "    JUMP strobeOn" & vbCrLf & _
                     "strobeFlagReset label BGLCODE" & vbCrLf & _
                     "    VAR_BASE_32 VAR_BASE_LOCAL" & vbCrLf & _
                     "    SETWRD 02h, 0                            ; reset countdown flag when clock bit reset" & vbCrLf & _
                     "testStrobe label BGLCODE" & vbCrLf & _
                     "    IFIN1 end_BGL_LIGHTs, 00h, " & (period - timeOn).ToString() & ", 1000" & vbCrLf & _
                     "strobeOn label BGLCODE" & vbCrLf & _
                     MakeColorLabel("STROBE") & vbCrLf & _
                     MakeBGL_LIGHTS(0, "COLOR_STROBE") & vbCrLf & _
                     "    JUMP end_BGL_LIGHTs" & vbCrLf)

            nQtyBulbs = iQtyBulbs
        End If

        'beacon
        period = Math.Min(model.Beacon_Period, 1000) * timeMax
        ' Beacon_Period is capped at 1000 before scaling, and the on time at three quarters of the
        ' period. With timeMax 18, period 2 and on time 0.5 give period 36 and timeOn CInt(min(9,
        ' 27)) = 9.
        timeOn = CInt(Math.Min(model.Beacon_On_Sec * timeMax, period * 3 / 4))

        ' Longer on times pick a higher BGL_TICK18 mask (1, 2, 4 or 8), and period and timeOn are
        ' then divided by twice that mask. Continuing the example, timeOn 9 picks mask 1, giving
        ' period 18 and timeOn 4, so the range test starts at 14.
        If timeOn < 16 Then
            flashes = 1
        ElseIf timeOn < 32 Then
            flashes = 2
        ElseIf timeOn < 64 Then
            flashes = 4
        Else
            flashes = 8
        End If

        sColor_Mask = "0" & flashes.ToString("x") & "h"
        period = period \ (flashes * 2)
        timeOn = timeOn \ (flashes * 2)
        ' Seeds the first counter word with a random value below the reduced period, so separately
        ' built beacons start at different counts. Random.Next returns 0 when period is 0.
        code(0) = code(0).Replace(" 0 ; counter", " " & random.Next(period).ToString() & " ; counter")

        code.Add("showBeacon label BGLCODE" & vbCrLf & _
                 "    IFMSK beaconFlagReset, BGL_TICK18, " & sColor_Mask & "   ; if clock bit set" & vbCrLf & _
                 "    VAR_BASE_32 VAR_BASE_LOCAL" & vbCrLf & _
                 "    IFIN1 testBeacon, 02h, 0, 0              ; and to be processed" & vbCrLf & _
                 "    BGL_INTERPOLATE VAR_BASE_LOCAL, 0h, VAR_BASE_LOCAL, 0h, VAR_BASE_LOCAL, (offset countDown - localVars)" & vbCrLf & _
                 "    SETWRD 2h, 1                             ; indicate clock bit processed" & vbCrLf & _
                 "    IFIN1 testBeacon, 00h, 0, 0" & vbCrLf & _
                 "    SETWRD 00h, " & period.ToString() & vbCrLf & _
                 "    JUMP beaconOn" & vbCrLf & _
                 "beaconFlagReset label BGLCODE" & vbCrLf & _
                 "    VAR_BASE_32 VAR_BASE_LOCAL" & vbCrLf & _
                 "    SETWRD 02h, 0                            ; reset countdown flag when clock bit reset" & vbCrLf & _
                 "testBeacon label BGLCODE" & vbCrLf & _
                 "    IFIN1 end_BGL_LIGHTs, 00h, " & (period - timeOn).ToString() & ", 1000" & vbCrLf & _
                 "beaconOn label BGLCODE" & vbCrLf & _
                 MakeColorLabel("BEACON") & vbCrLf & _
                 MakeBGL_LIGHTS(0, "COLOR_BEACON") & vbCrLf & _
                 "    JUMP end_BGL_LIGHTs" & vbCrLf)

        Return code

    End Function

    ''' <summary>
    ''' Emits one EQU for model.Color_Front and then a BGL_LIGHT group in that color for every
    ''' position of the light type.
    ''' </summary>
    Private Function MakeBGL_LIGHTS_Other(ByVal bFront As Boolean) As List(Of String)

        Dim i As Integer
        Dim code As New List(Of String)
        Dim sLine As String

        sLine = MakeColorLabel(model.Color_Front)

        code.Add(sLine)

        For i = 0 To light.Posn.Count - 1
            code.Add(MakeBGL_LIGHTS(i, sLine.Substring(0, sLine.IndexOf(" "))))
        Next

        Return code

    End Function


    ''' <summary>
    ''' Parses the comma-separated x, y, z of one position, converting feet to metres unless
    ''' light.Dims_M, and widens the module bounds with each value. It returns a BGL_LIGHT line in
    ''' x, z, y order, repeated nQtyBulbs times. "1.5, 2, 0.25" in feet becomes 0.457, 0.61 and
    ''' 0.076 under the "0.0##" format, emitted as 0.457, 0.076, 0.61.
    ''' </summary>
    Private Function MakeBGL_LIGHTS(ByVal iLightPosn As Integer, ByVal sLabel_Color As String) As String

        Dim index As Integer
        Dim code As New List(Of String)
        Dim sLine As String
        Dim xyz As Single
        Dim nFactor As Single
        Dim sX, sY, sZ As String
        Dim sPosn As String
        Dim code_Start As String

        sX = ""
        sY = ""
        sZ = ""

        If light.Dims_M Then
            nFactor = 1
        Else
            nFactor = 0.304801F
        End If

        sPosn = light.Posn.Item(iLightPosn)

        'get the next xyz value 
        Do

            ' Each pass takes the text up to the next comma, or the whole rest when there is none;
            ' the loop exits after the third value, so anything after z is ignored.
            index = sPosn.IndexOf(",")
            If index < 0 Then index = sPosn.Length()
            Try
                xyz = Single.Parse(sPosn.Substring(0, index).Trim()) * nFactor

                'x,y,z
                If sX = "" Then
                    If xyz < Xmin Then Xmin = xyz
                    If xyz > Xmax Then Xmax = xyz
                    sX = xyz.ToString("0.0##")
                ElseIf sY = "" Then
                    If xyz < Ymin Then Ymin = xyz
                    If xyz > Ymax Then Ymax = xyz
                    sY = xyz.ToString("0.0##")
                Else
                    If xyz < Zmin Then Zmin = xyz
                    If xyz > Zmax Then Zmax = xyz
                    sZ = xyz.ToString("0.0##")
                End If

                'continue until x,y,z obtained                 
                If sZ <> "" Then Exit Do
                ' The appended space keeps Substring valid after the last value. For "1,2" the
                ' remainder becomes empty after y, so the next parse of an empty string throws and
                ' reaches the message below.
                sPosn = (sPosn & " ").Substring(index + 1)

            Catch ex As Exception
                ' Shows a message naming the light type and returns an empty string, which callers
                ' still add to the ASM. Bounds widened by values parsed before the bad one stay
                ' widened.
                MsgBox("""Types.txt"" contains invalid positional data for light type " & light.Name & """.")
                Return ""
            End Try

        Loop

        ' Med-Dense
        '    d0 00 0 08  xxxx  yyyy zzzz   0000  0000  0000  llllllll 
        '    2  2  2 2   4     4    4      4     4     4     8       

        ' Med-Dense, Animations
        '    d0 00 0 08  xxxx  yyyy zzzz   0000  0000  0000  llllllll   ffffffff uuuuuuuu   tttttttt   xxxxxxxx yyyyyyyy zzzzzzzz 
        '    2  2  2 2   4     4    4      4     4     4     8          4         4            4          4        4        4    

        ' Med-Dense                BGL_LIGHT        <type>,  <x>,    <y>,    <z>,    <hdg>,   <slope>, <pch>, <roll>, <color>, <unknown>, <unk>, <beam_hd>

        ' Med-Dense, Anim     BGL_LIGHT        <type>,  <x>,    <y>,    <z>,    <hdg>,   <slope>, <pch>, <roll>, <color>,   <freq>,  <unk>, <beam_hd>, <dur>, <trans>, <unk>, <destx>, <desty>, <destz>

        ' Rich
        '    d0 00 0 08  xxxx  yyyy zzzz   0000  0000  0000  llllllll 
        '    2  2  2 2   4     4    4      4     4     4     16 
        code_Start = "    BGL_LIGHT BGL_LIGHT_TYPE_SMALL_HALO, " & sX & ", " & sZ & ", " & sY & ", 0, 0.0, 0.0, " & sLabel_Color & ", 0.0, 0.0, 0.0"

        'repeat the light if more than one bulb
        If nQtyBulbs > 1 Then
            ' With nQtyBulbs 3 the line is followed by two more copies on new lines; a count of 0
            ' or 1 leaves a single line.
            sLine = code_Start
            For index = 2 To nQtyBulbs
                code_Start = code_Start & vbCrLf & sLine
            Next
        End If

        Return code_Start

    End Function

    ''' <summary>
    ''' Returns the prologue that precedes drawBGLLight: an optional switch test on the PCL address,
    ''' an optional auto-off timer, optional operating-hours tests for standard and daylight time,
    ''' and insideOperatingHours with an optional daytime test. It refers to drawBGLLight and
    ''' end_BGL_LIGHTs, so its output is only valid in code that defines both, as makeLight_ASM and
    ''' AddDayGlo do.
    ''' </summary>
    Private Function MakePCL() As List(Of String)

        Dim bMorning As Boolean
        Dim code As New List(Of String)
        Dim iTime_On As Integer
        Dim iTime_Off As Integer
        Dim iHour_Open As Integer
        Dim iMinute_Open As Integer
        Dim iMinute_Close As Integer
        Dim sLabel As String

        If bPCL And Common.nPCL_Address <> 0 Then

            ' The address and limits are written as four lowercase hex digits with an h suffix, so
            ' 4660 becomes 1234h. The branch target is timeLights when an auto-off time is set and
            ' chkOperatingHours otherwise.
            code.Add("    IFIN1 " & _
                    CStr(IIf(Common.nPCL_AutoOff > 0, "timeLights", "chkOperatingHours")) & _
                    ", " & _
                    Common.nPCL_Address.ToString("x4") & "h, " & _
                    Common.nPCL_Limit_Lower.ToString("x4") & "h, " & _
                    Common.nPCL_Limit_Upper.ToString("x4") & "h" & _
                    "  ; and lights to be on")

            'if timeout is active, then skip the code unless the timer has run out 
            If Common.nPCL_AutoOff > 0 Then

                ' counter local variable
                '   0 == switch
                '   1 == flag controlling counter
                '   2 == counter

                code.Add("    JUMP startTimer" & vbCrLf & vbCrLf & _
                        "pclLocalVars label word" & vbCrLf & _
                        "    dw  0  ; switch" & vbCrLf & _
                        "    dw  0  ; flag" & vbCrLf & _
                        "    dw  0  ; counter" & vbCrLf & vbCrLf & _
                        "pclTimerAddOne label word" & vbCrLf & _
                        "    dw 2" & vbCrLf & _
                        "    dw 0, 1, 999, 1000" & vbCrLf & vbCrLf & _
                        "startTimer label BGLCODE" & vbCrLf & _
                        "    LOCAL_BASE_32(pclLocalVars)" & vbCrLf & _
                        "    VAR_BASE_32(VAR_BASE_GLOBAL)" & vbCrLf & _
                        "    VAR_BASE_32(VAR_BASE_LOCAL)" & vbCrLf & _
                        "    SETWRD 0h, 1                    ; turn the switch on" & vbCrLf & _
                        "    SETWRD 2h, 0                    ; reset the flag" & vbCrLf & _
                        "    SETWRD 4h, 0                    ; reset the counter" & vbCrLf & _
                        "    JUMP drawBGLLight" & vbCrLf & vbCrLf & _
                         "timeLights label BGLCODE" & vbCrLf & _
                         "    VAR_BASE_32(VAR_BASE_LOCAL)" & vbCrLf & _
                         "    IFIN1 chkOperatingHours, 0h, 1, 1        ; check the light switch" & vbCrLf & _
                         "    VAR_BASE_OVERRIDE VAR_BASE_GLOBAL" & vbCrLf & _
                         "    IFMSK holdLights, BGL_TICK18, 0010h  ; add one to the count every 1.78 seconds" & vbCrLf & _
                         "    IFIN1 skipCount, 2h, 0, 0       ; flag skips the counter until tick18 completes cycle" & vbCrLf & _
                         "    BGL_INTERPOLATE VAR_BASE_LOCAL, 4h, VAR_BASE_LOCAL, 4h, VAR_BASE_LOCAL, (offset pclTimerAddOne - pclLocalVars)" & vbCrLf & _
                         "    SETWRD 2h, 1" & vbCrLf & _
                         "skipCount label BGLCODE" & vbCrLf & vbCrLf & _
                         "    IFIN1 drawBGLLight, 4h, " & CInt(Common.nPCL_AutoOff * 60 / 1.78).ToString() & ", 32767   " & vbCrLf & _
                         "    SETWRD 0h, 0                    ; turn the switch off" & vbCrLf & _
                         "    SETWRD 2h, 0                    ; reset the flag" & vbCrLf & _
                         "    SETWRD 4h, 0                    ; reset the counter" & vbCrLf & _
                         "    JUMP end_BGL_LIGHTs" & vbCrLf & vbCrLf & _
                         "holdLights label BGLCODE" & vbCrLf & _
                         "    SETWRD 2h, 0                    ; reset the flag")
            End If
            ' Both variants end with this jump to drawBGLLight. The auto-off threshold above
            ' counts 1.78-second steps, so 10 minutes gives CInt(600 / 1.78) = 337.
            code.Add("    JUMP drawBGLLight" & vbCrLf)

        End If

        'if there are operating hours, then include the code 

        code.Add(vbCrLf & "chkOperatingHours label BGLCODE")

        ' Hours are tested only when both times are set (not negative) and differ. The times are
        ' minutes after local midnight, and nPCL_Airport_OffsetUTC is also in minutes.
        If Common.nPCL_Airport_Opens >= 0 And _
            Common.nPCL_Airport_Closes >= 0 And _
            Common.nPCL_Airport_Opens <> Common.nPCL_Airport_Closes Then

            'convert the record to a UTC time 
            iTime_On = (Common.nPCL_Airport_Opens - Common.nPCL_Airport_OffsetUTC + 1440) Mod 1440
            ' Adding 1440 before Mod keeps the operand non-negative so the result stays in
            ' 0..1439. Opening 480 and closing 1200 with offset -300 give UTC 780 (hour 13, minute
            ' 0) and 60 (hour 1, minute 0).
            iMinute_Open = iTime_On Mod 60
            iTime_On = iTime_On \ 60

            iTime_Off = (Common.nPCL_Airport_Closes - Common.nPCL_Airport_OffsetUTC + 1440) Mod 1440
            iMinute_Close = iTime_Off Mod 60
            iTime_Off = iTime_Off \ 60

            'is this opens in the morning?
            bMorning = Not ((iTime_Off > iTime_On _
                    And Common.nPCL_Airport_Closes > Common.nPCL_Airport_Opens) _
                Or (iTime_Off < iTime_On _
                    And Common.nPCL_Airport_Closes < Common.nPCL_Airport_Opens))

            'if closing at the top of the hour, then include the closing hour 
            iHour_Open = iTime_Off
            ' bMorning is False when the UTC hours keep the same order as the local times, and
            ' True otherwise, including when both fall in the same UTC hour. In the example, local
            ' 480 < 1200 but UTC hour 1 < 13, so bMorning is True, and iHour_Open moves from 1 to
            ' 2 because closing falls on the hour.
            If bMorning And iMinute_Close = 0 Then iHour_Open = (iHour_Open + 1) Mod 24

            'Add the code to check if standard time is in effect 
            code.Add("    IFIN1 dstTime, TIME_ZONE_OFS, " & (-Common.nPCL_Airport_OffsetUTC).ToString() & ", " & (-Common.nPCL_Airport_OffsetUTC).ToString() & vbCrLf & vbCrLf & _
               "stdTime label BGLCODE")

            'add the code to check if the operating hours include minutes 
            If iMinute_Open > 0 Or iMinute_Close > 0 Then
                ' The standard-time test targets dstTime with the range of the negated offset, for
                ' example 300 to 300 for an offset of -300. When either time has minutes, the hour
                ' test hands over to chkOpenMin_std instead of insideOperatingHours.
                sLabel = "chkOpenMin_std"
            Else
                sLabel = "insideOperatingHours"
            End If

            'if the open is in the morning, than swap/reverse the x and y 
            'magnitudes 
            If bMorning Then
                ' Continuing the example, this emits "IFIN1 insideOperatingHours, BGL_ZULU_HOUR,
                ' 2, 13" and a jump to outsideOperatingHours. With offset 0, bMorning is False and
                ' the other branch emits "IFIN1 outsideOperatingHours, BGL_ZULU_HOUR, 8, 20" and a
                ' jump to insideOperatingHours.
                code.Add("    IFIN1 " & sLabel & ", BGL_ZULU_HOUR, " & iHour_Open.ToString() & ", " & iTime_On.ToString() & vbCrLf & _
                    "    JUMP outsideOperatingHours" & vbCrLf)
            Else
                code.Add("    IFIN1 outsideOperatingHours, BGL_ZULU_HOUR, " & iTime_On.ToString() & ", " & iHour_Open.ToString() & vbCrLf & _
                    "    JUMP insideOperatingHours" & vbCrLf)
            End If

            'if checking minutes, then write the sections now 
            If iMinute_Open > 0 Or iMinute_Close > 0 Then

                ' The opening hour and the closing hour each get a separate test on
                ' BGL_ZULU_MINUTE, with ranges running from the open or close minute up to 59.
                code.Add("chkOpenMin_std label BGLCODE" & vbCrLf & _
                    "    IFIN1 chkCloseMin_std, BGL_ZULU_HOUR, " & iTime_On.ToString() & ", " & iTime_On.ToString() & vbCrLf & _
                    "    IFIN1 outsideOperatingHours, BGL_ZULU_MINUTE,  " & iMinute_Open.ToString() & ", 59" & vbCrLf & vbCrLf & _
                    "chkCloseMin_std label BGLCODE" & vbCrLf & _
                    "    IFIN1 insideOperatingHours, BGL_ZULU_HOUR, " & iTime_Off.ToString() & ", " & iTime_Off.ToString() & vbCrLf & _
                    "    IFIN1 insideOperatingHours, BGL_ZULU_MINUTE, " & iMinute_Close.ToString() & ", 59" & vbCrLf & _
                    "    JUMP outsideOperatingHours")

            End If

            'add the code to check if daylight savings time is in effect 
            code.Add(vbCrLf & "dstTime label BGLCODE")

            'correct the times for one hour earlier (DST) and setup morning check 
            iTime_On = (iTime_On - 1 + 24) Mod 24
            ' The daylight-time tests repeat the standard ones one UTC hour earlier, wrapping 0 to
            ' 23; the minutes and bMorning are reused unchanged.
            iTime_Off = (iTime_Off - 1 + 24) Mod 24
            iHour_Open = iTime_Off
            If bMorning And iMinute_Close = 0 Then iHour_Open = (iHour_Open + 1) Mod 24

            'add the code to check if the operating hours include minutes 
            If iMinute_Open > 0 Or iMinute_Close > 0 Then
                sLabel = "chkOpenMin_dst"
            Else
                sLabel = "insideOperatingHours"
            End If

            If bMorning Then
                code.Add("    IFIN1 " & sLabel & ", BGL_ZULU_HOUR, " & iHour_Open.ToString() & ", " & iTime_On.ToString() & vbCrLf & _
                        "    JUMP outsideOperatingHours" & vbCrLf)
            Else
                code.Add("    IFIN1 outsideOperatingHours, BGL_ZULU_HOUR, " & iTime_On.ToString() & ", " & iHour_Open.ToString() & vbCrLf & _
                        "    JUMP insideOperatingHours" & vbCrLf)
            End If

            'write the code if also checking minutes 
            If iMinute_Open > 0 Or iMinute_Close > 0 Then

                code.Add("chkOpenMin_dst label BGLCODE" & vbCrLf & _
                   "    IFIN1 chkCloseMin_dst, BGL_ZULU_HOUR, " & iTime_On.ToString() & ", " & iTime_On.ToString() & vbCrLf & _
                   "    IFIN1 outsideOperatingHours, BGL_ZULU_MINUTE,  " & iMinute_Open.ToString() & ", 59" & vbCrLf & vbCrLf & _
                   "chkCloseMin_dst label BGLCODE" & vbCrLf & _
                   "    IFIN1 insideOperatingHours, BGL_ZULU_HOUR, " & iTime_Off.ToString() & ", " & iTime_Off.ToString() & vbCrLf & _
                   "    IFIN1 insideOperatingHours, BGL_ZULU_MINUTE, " & iMinute_Close.ToString() & ", 59" & vbCrLf)

            End If

            ' outsideOperatingHours skips all drawing. Without operating hours neither this label
            ' nor the hour tests exist, and chkOperatingHours runs straight into
            ' insideOperatingHours.
            code.Add("outsideOperatingHours label BGLCODE" & vbCrLf & _
                        "    JUMP end_BGL_LIGHTs" & vbCrLf & vbCrLf)

        End If

        code.Add("insideOperatingHours label BGLCODE" & vbCrLf)

        ' The daytime test is added whenever the light uses PCL, even when no PCL address is set
        ' and the switch code above was left out.
        If bPCL Then code.Add("    IFIN1 end_BGL_LIGHTs, tod, 2, 4     ; if daytime")

        Return code

    End Function

    ''' <summary>
    ''' Rebuilds dataBaseModel in place. It first copies the needed chunks into separate buffers,
    ''' optionally compiles day-glo code, reads the attach point, recolors vertices and builds ATTO,
    ''' and then rewrites from offset 12 in a fixed chunk order, patching the container and RIFF
    ''' lengths last. SetMatrix and MakeATTO read the original layout, so they run before the
    ''' rewrite starts.
    ''' </summary>
    Private Sub AdjustBaseModel()

        Dim dataSHAD() As Byte = {}
        Dim dataMATE() As Byte = {}
        Dim dataMDLH() As Byte = {}
        Dim dataOTHER() As Byte = {}
        Dim i, j, p As Integer
        Dim iRefl_riff_start As Integer
        Dim id, namePath, sGuid As String
        Dim sectionEnd As Integer
        Dim iBGL_Start As Integer
        Dim iMDLN_Start As Integer
        Dim bytes() As Byte
        Dim guidCall As Guid

        'get the simulator version of the base model
        fFSVer_Mdl = Common.GetMdlFSVer(dataBaseModel)

        ' i is the running write offset shared by the CopySection calls into dataSHAD; the ReDim
        ' below trims the buffer to the i bytes those calls used.
        i = 0
        If fFSVer_Mdl = 0 Then

            'start with the MDLH header
            Common.CopySection(dataBaseModel, dataSHAD, "MDLH", i)

            'copy the ISFT header
            Common.CopySection(dataBaseModel, dataSHAD, "ISFT", i)

            'copy the bounding box
            Common.CopySection(dataBaseModel, dataSHAD, "BBOX", i)

            'truncate the shad buffer to length
            ReDim Preserve dataSHAD(i - 1)

            ' These chunks are looked up inside the EXTE container and each kept in its own
            ' buffer, because they are written back one by one and TEXT, VERT and BGL may be
            ' changed first.
            Common.CopySection(dataBaseModel, byTEXT, "TEXT", "EXTE", 0)
            Common.CopySection(dataBaseModel, dataMATE, "MATE", "EXTE", 0)
            Common.CopySection(dataBaseModel, byVERT, "VERT", "EXTE", 0)
            Common.CopySection(dataBaseModel, byBGL, "BGL ", "EXTE", 0)
            Common.CopySection(dataBaseModel, byTRAN, "TRAN", "EXTE", 0)

            ' ANIP, ANIC, SCEN and ATTA are gathered into one buffer in this order and later
            ' written back unchanged after TRAN.
            i = 0
            Common.CopySection(dataBaseModel, dataOTHER, "ANIP", "EXTE", i)
            Common.CopySection(dataBaseModel, dataOTHER, "ANIC", "EXTE", i)
            Common.CopySection(dataBaseModel, dataOTHER, "SCEN", "EXTE", i)
            Common.CopySection(dataBaseModel, dataOTHER, "ATTA", "EXTE", i)

        Else

            'start with the MDLH header
            Common.CopySection(dataBaseModel, dataMDLH, "MDLH", 0)
            ' MDLH is kept apart because it has to be written ahead of the MDLG and MDLN chunks
            ' built later; i is still 0 here, so SMAP starts dataSHAD.
            Common.CopySection(dataBaseModel, dataSHAD, "SMAP", i)
            Common.CopySection(dataBaseModel, dataSHAD, "PARA", i)
            Common.CopySection(dataBaseModel, dataSHAD, "BBOX", i)
            Common.CopySection(dataBaseModel, dataSHAD, "RADI", i)

            'truncate the shad buffer to length
            ReDim Preserve dataSHAD(i - 1)

            Common.CopySection(dataBaseModel, byTEXT, "TEXT", "MDLD", 0)
            Common.CopySection(dataBaseModel, dataMATE, "MATE", "MDLD", 0)
            Common.CopySection(dataBaseModel, byINDE, "INDE", "MDLD", 0)
            Common.CopySection(dataBaseModel, byVERT, "VERB", "MDLD", 0)
            Common.CopySection(dataBaseModel, byTRAN, "TRAN", "MDLD", 0)

            i = 0
            Common.CopySection(dataBaseModel, dataOTHER, "VISL", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "AMAP", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "SCEN", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "SGAL", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "SGVL", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "SGJC", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "SGBR", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "LODT", "MDLD", i)
            Common.CopySection(dataBaseModel, dataOTHER, "PLAL", "MDLD", i)

            ' REFL is appended last among the copied chunks; SetMatrix and MakeATTO find it again
            ' in the original data rather than in this buffer.
            Common.CopySection(dataBaseModel, dataOTHER, "REFL", "MDLD", i)

        End If

        'truncate the dataOther buffer to length
        ReDim Preserve dataOTHER(i - 1)

        'locate the attach point section
        If fFSVer_Mdl = 0 Then

            namePath = "EXTE"
            ' For EXTE models the attach point is the ATTA chunk, and this offset into the
            ' original data is what SetMatrix and MakeATTO read.
            iRefl_riff_start = Common.FindSectionInRIFF(dataBaseModel, 0, "ATTA", "EXTE")

            'day-glo code is only added for colored lights with a pcl address 
            ReDim byPCL(-1)
            ' AndAlso keeps AddDayGlo from running unless the light has a front colour and a PCL
            ' address is set. A False from it (the user declined to continue, or the day-glo code
            ' did not compile) sets bAbort and
            ' skips all writing for this model.
            Common.bAbort = model.Color_Front <> "" AndAlso Common.nPCL_Address <> 0 AndAlso Not AddDayGlo()

        Else

            ' MDLD models take the attach point from REFL and skip the day-glo step, so bAbort
            ' keeps the False that Make gave it.
            namePath = "MDLD"
            iRefl_riff_start = Common.FindSectionInRIFF(dataBaseModel, 0, "REFL", "MDLD")

        End If

        ' An abort leaves dataBaseModel exactly as loaded, and Make then skips the save.
        If Not Common.bAbort Then

            'locate the light matrix in the ATTA/REFP
            SetMatrix(iRefl_riff_start)

            'if this is to use color, then adjust the color in the VERT
            If model.Color_Front <> "" Then AdjustColor()

            ' Emptied first so that a model with no usable attach point does not write the
            ' previous model's ATTO chunk.
            ReDim byATTO(-1)

            'include the attach point unless making an all in one object
            If Not model.AllInOne Then MakeATTO(iRefl_riff_start)

            'write the data into the model
            j = 12
            ' Offset 12 is the first byte after the RIFF tag, size and four-byte form type, so
            ' everything after the file header is overwritten. The sequence relies on CopyBytes
            ' moving j past each write when j is passed as a variable, and on the j += 4 steps
            ' leaving room for lengths that are patched later.
            If fFSVer_Mdl <> 0 Then

                'create the MDLH and MDLG chunks
                Common.CopySection(dataMDLH, dataBaseModel, 0, j)

                ' MDLG is written as its tag, a length of 16 and the 16 bytes of the call GUID.
                id = "MDLG"
                bytes = Utilities.GetBytesFromString_ASCII(id)
                Utilities.CopyBytes(bytes, dataBaseModel, 0, j, 4)

                'add the data according to the chunks and model name 
                bytes = System.BitConverter.GetBytes(16)
                Utilities.CopyBytes(bytes, dataBaseModel, 0, j, 4)

                sGuid = model.Guid_Call
                guidCall = Utilities.MakeGuidFromString(sGuid)
                bytes = guidCall.ToByteArray()
                Utilities.CopyBytes(bytes, dataBaseModel, 0, j, 16)

                'create the MDLN chunk
                iMDLN_Start = j
                ' MDLN holds the element name plus one terminating byte. Its length field is
                ' skipped with j += 4 and later set to the bytes written after the chunk's 8-byte
                ' header.
                id = "MDLN"
                bytes = Utilities.GetBytesFromString_ASCII(id)
                Utilities.CopyBytes(bytes, dataBaseModel, 0, j, 4)
                j += 4
                bytes = Utilities.GetBytesFromString_ASCII(model.ElementName)
                Utilities.CopyBytes(bytes, dataBaseModel, 0, j, model.ElementName.Length + 1)

                'adust the length of the MDLN chunk 
                bytes = System.BitConverter.GetBytes(j - iMDLN_Start - 8)
                Utilities.CopyBytes(bytes, dataBaseModel, 0, (iMDLN_Start + 4), 4)

            End If

            ' dataSHAD holds the leading chunks copied at the start: MDLH, ISFT and BBOX for EXTE,
            ' or SMAP, PARA, BBOX and RADI for MDLD.
            Utilities.CopyBytes(dataSHAD, dataBaseModel, 0, j, -1)

            'add the shadow code 
            ReDim bySHAD(-1)
            ' The shadow chunk is optional; bySHAD stays empty when MakeShadow finds nothing to
            ' copy, and then nothing is written.
            MakeShadow()
            If bySHAD.Count > 0 Then Common.CopySection(bySHAD, dataBaseModel, 0, j)

            ' sectionEnd marks where the EXTE or MDLD container starts; its length field at
            ' sectionEnd + 4 is filled in at the end.
            sectionEnd = j

            'add the buffer objects and placeholder for the BGL code 
            bytes = Utilities.GetBytesFromString_ASCII(namePath)
            Utilities.CopyBytes(bytes, dataBaseModel, 0, j, 4)
            j += 4

            'add the texture
            Common.CopySection(byTEXT, dataBaseModel, 0, j)

            'addd the material(s)
            Common.CopySection(dataMATE, dataBaseModel, 0, j)

            'add the index
            If fFSVer_Mdl <> 0 Then Common.CopySection(byINDE, dataBaseModel, 0, j)

            'add the verticies
            Common.CopySection(byVERT, dataBaseModel, 0, j)

            ' Only EXTE models carry a BGL chunk here; for MDLD the container goes from VERB
            ' straight to TRAN.
            If fFSVer_Mdl = 0 Then

                'add the pcl
                If byPCL.Count > 0 Then

                    ' With PCL code the base BGL is spliced. j is reused as an offset inside byBGL
                    ' and is set back to a position in dataBaseModel only on the success path.
                    iBGL_Start = j

                    'remove the final return
                    j = 8
                    ' The splice requires the instruction at byBGL offset 8 to be 138; its 32-bit
                    ' operand at +2 is added to reach the next check, where the five words 196, 0,
                    ' 184, 0, -1 must follow. The bytes up to 4 past that point are copied, then
                    ' byPCL, then the rest of byBGL after skipping the size of opcode 184, and the
                    ' BGL length is rewritten.
                    If BitConverter.ToInt16(byBGL, j) = 138 Then

                        j += BitConverter.ToInt32(byBGL, j + 2)
                        If BitConverter.ToInt16(byBGL, j) = 196 And _
                            BitConverter.ToInt16(byBGL, j + 2) = 0 And _
                            BitConverter.ToInt16(byBGL, j + 4) = 184 And _
                            BitConverter.ToInt16(byBGL, j + 6) = 0 And _
                            BitConverter.ToInt16(byBGL, j + 8) = -1 Then

                            p = j + 4
                            j = iBGL_Start
                            Utilities.CopyBytes(byBGL, dataBaseModel, 0, j, p)
                            Utilities.CopyBytes(byPCL, dataBaseModel, 0, j, -1)
                            p += Common.aOpCodes(184).Size
                            Utilities.CopyBytes(byBGL, dataBaseModel, p, j, Common.SectionDataSize(byBGL, 0) - p + 8)
                            bytes = System.BitConverter.GetBytes(j - iBGL_Start - 8)
                            Utilities.CopyBytes(bytes, dataBaseModel, 0, (iBGL_Start + 4), 4)

                        End If

                    End If


                    'if unable to add daygo code, then use original code
                    If j < iBGL_Start Then
                        ' When the pattern was not found, j is still a small offset into byBGL and
                        ' below iBGL_Start, so the message is shown and the unmodified BGL chunk
                        ' is written instead.
                        MsgBox("Unable to add ""day-glo"" code to """ & model.ElementName & """.")
                        j = iBGL_Start
                        Common.CopySection(byBGL, dataBaseModel, 0, j)
                    End If
                Else
                    Common.CopySection(byBGL, dataBaseModel, 0, j)
                End If

            End If


            'add the remaining buffers (trans, other, atto)
            Common.CopySection(byTRAN, dataBaseModel, 0, j)

            ' dataOTHER is raw bytes that already include the chunk headers, so it is copied as it
            ' is rather than through CopySection.
            Utilities.CopyBytes(dataOTHER, dataBaseModel, 0, j, -1)

            If byATTO.Count > 0 Then Common.CopySection(byATTO, dataBaseModel, 0, j)

            'write the buffer lengths 
            bytes = System.BitConverter.GetBytes(j - sectionEnd - 8)
            ' The container length is the bytes after its 8-byte header, and the RIFF size is the
            ' total minus 8; Make uses the RIFF size to decide how many bytes to save.
            Utilities.CopyBytes(bytes, dataBaseModel, 0, (sectionEnd + 4), 4)

            'fix the RIFF size 
            bytes = System.BitConverter.GetBytes(j - 8)
            Utilities.CopyBytes(bytes, dataBaseModel, 0, 4, 4)

        End If

    End Sub


    ''' <summary>
    ''' Fills bySHAD with the shadow chunk (SHAD for EXTE, SHAM for MDLD) from the first source that
    ''' applies: a minimal chunk when model.KillShadow, the container section of a
    ''' "&lt;ElementName&gt;_Shad" model when one can be read, or the base model's own shadow
    ''' section. In the last case, for EXTE, each 80-byte entry from 16 bytes into the shadow's TEXT
    ''' chunk whose first 32-bit value is 768 has that value set to 6.
    ''' </summary>
    Private Sub MakeShadow()

        Dim dataPath() As Byte = {}
        Dim iOffsetShadPath As Integer, iOffsetShadPath_End As Integer
        Dim sFolder As String, sSection As String
        Dim j As Integer

        If fFSVer_Mdl = 0 Then
            sFolder = "EXTE"
            sSection = "SHAD"
        Else
            sFolder = "MDLD"
            sSection = "SHAM"
        End If

        If model.KillShadow Then

            Utilities.CopyBytes(Utilities.GetBytesFromString_ASCII(sSection), bySHAD, 0, 0, 4)

            iOffsetShadPath = 8
            If fFSVer_Mdl = 0 Then
                Utilities.CopyBytes(BitConverter.GetBytes(CShort(189)), bySHAD, 0, iOffsetShadPath, 2)
                Utilities.CopyBytes(BitConverter.GetBytes(CShort(34)), bySHAD, 0, iOffsetShadPath, 2)
            End If

            ' The length at offset 4 is set to iOffsetShadPath - 8, the bytes written after the
            ' 8-byte header.
            Utilities.CopyBytes(BitConverter.GetBytes(iOffsetShadPath - 8), bySHAD, 0, 4, 4)

        ElseIf Utilities.GetMdlFile(model.ElementName & "_Shad", dataPath, False) > 0 Then

            iOffsetShadPath = Common.FindSectionInRIFF(dataPath, 0, sFolder, "")
            If iOffsetShadPath > 0 Then

                iOffsetShadPath_End = Common.SectionEnd(dataPath, iOffsetShadPath)
                Utilities.CopyBytes(Utilities.GetBytesFromString_ASCII(sSection), bySHAD, 0, 0, 4)
                ' Copying starts at the source section's length field, so the new tag is followed
                ' by the original length and body.
                Utilities.CopyBytes(dataPath, bySHAD, iOffsetShadPath + 4, 4, iOffsetShadPath_End - iOffsetShadPath - 3)

            End If

        Else

            Common.CopySection(dataBaseModel, bySHAD, sSection, 0)

            If fFSVer_Mdl = 0 Then

                iOffsetShadPath = Common.FindSectionInRIFF(bySHAD, 0, "TEXT", sSection)

                If iOffsetShadPath > 0 Then
                    iOffsetShadPath_End = Common.SectionEnd(bySHAD, iOffsetShadPath)

                    For j = iOffsetShadPath + 16 To iOffsetShadPath_End Step 80
                        If BitConverter.ToInt32(bySHAD, j + 0) = 768 Then
                            Utilities.CopyBytes(BitConverter.GetBytes(6), bySHAD, 0, (j + 0), 4)
                        End If
                    Next

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' EXTE models with textures only. When the first texture is followed by its _LM texture and
    ''' _DAYGLO files exist, the first two entries are pointed at them and the original is appended.
    ''' PCL and material-switch code is then compiled into byPCL. Returns False when the user
    ''' declines to continue or that code fails to compile.
    ''' </summary>
    Private Function AddDayGlo() As Boolean

        Dim byBoth() As Boolean
        ' This local bPCL shadows the module field, so the MakePCL call below still reads
        ' light.PCL through the module's bPCL. The local only records whether day-glo textures
        ' were installed.
        Dim bPCL As Boolean
        Dim bCancel As Boolean
        ' listEndReturnMids is used as a stack of return points (last in, first out), and
        ' listEndReturnEnds as a queue of branch targets still to be scanned (first in, first
        ' out).
        Dim listEndReturnMids As New List(Of Integer)
        Dim listEndReturnEnds As New List(Of Integer)
        Dim codeExtra As New List(Of String)
        Dim nTextureOldIndex As Integer
        Dim nTextureNewIndex As Integer
        Dim i, j As Integer
        Dim opcode_Ins As UInt16
        Dim opcode_Size As Integer
        Dim sMsg_Compiler As String = ""
        Dim index As Integer
        Dim sectionEnd As Integer
        Dim texture As String
        Dim textureNext As String
        Dim textureName_DayGlo As String
        Dim namePath_DayGlo As String
        Dim sRGB As String
        Dim sPosn As String
        Dim sValue As String
        Dim px, py, pz As String

        'only use "day-glo" textures when there are textures
        If Common.SectionLength(byTEXT, 0) > 16 Then

            'load the opcodes
            Common.Initialize_OpCodes()

            nTextureNewIndex = 0
            bPCL = False

            'get the first texture 
            sectionEnd = Common.SectionEnd(byTEXT, 0)
            ' TEXT entries are 80 bytes long and start at offset 16, each holding its file name 16
            ' bytes in; the entry count is the Int16 at offset 10.
            i = 16
            texture = Utilities.GetStringFromBytes(byTEXT, i + 16, -1)

            'remove the extension
            index = texture.LastIndexOf(".")
            texture = texture.Substring(0, index)

            'get the next texture and see if it is the night texture of the first
            textureNext = Utilities.GetStringFromBytes(byTEXT, i + 80 + 16, -1)

            ' Day-glo applies only when there are at least two textures and the second, minus its
            ' four-character extension, equals the first plus "_LM" ignoring case. Otherwise
            ' nothing changes and no prompt appears.
            If BitConverter.ToInt16(byTEXT, 10) > 1 AndAlso _
                textureNext.Substring(0, textureNext.Length() - 4).Equals(texture & "_LM", StringComparison.OrdinalIgnoreCase) Then

                textureName_DayGlo = texture.Substring(0, index) & "_DAYGLO"
                namePath_DayGlo = Common.sPath_BaseModels_Textures & "\" & textureName_DayGlo

                ' Both the _DAYGLO and the _DAYGLO_LM file must exist in the base model textures
                ' folder, either both .bmp or both .dds; the names written into TEXT use .bmp in
                ' either case.
                If ( _
                    Utilities.FileExists(namePath_DayGlo & ".bmp", False) And _
                    Utilities.FileExists(namePath_DayGlo & "_LM.bmp", False)) _
                    OrElse _
                    ( _
                    Utilities.FileExists(namePath_DayGlo & ".dds", False) And _
                    Utilities.FileExists(namePath_DayGlo & "_LM.dds", False)) _
                    Then

                    bPCL = True
                    ' The original first entry is appended after the last one, the first two names
                    ' are replaced, and the count and the TEXT length each grow by one entry. With
                    ' 2 textures the copy lands at 16 + 160 = 176, the count becomes 3, and
                    ' nTextureNewIndex is 2, which later selects the original texture.
                    nTextureOldIndex = i + 80 * BitConverter.ToInt16(byTEXT, 10)
                    Utilities.CopyBytes(byTEXT, byTEXT, (i + 0), (nTextureOldIndex + 0), 80)
                    Utilities.CopyBytes(Utilities.GetBytesFromString_ASCII(textureName_DayGlo & ".bmp"), byTEXT, 0, (i + 16), 64)
                    Utilities.CopyBytes(Utilities.GetBytesFromString_ASCII(textureName_DayGlo & "_LM.bmp"), byTEXT, 0, (i + 80 + 16), 64)
                    Utilities.CopyBytes(BitConverter.GetBytes(CShort(2 + 32)), byTEXT, 0, (nTextureOldIndex + 80), 2)

                    nTextureNewIndex = BitConverter.ToInt16(byTEXT, 10)
                    Utilities.CopyBytes(BitConverter.GetBytes(nTextureNewIndex + 1), byTEXT, 0, 10, 2)
                    Utilities.CopyBytes(BitConverter.GetBytes(BitConverter.ToInt32(byTEXT, 4) + 80), byTEXT, 0, 4, 4)

                    ' The PCL prologue is emitted only on this path; without it codeExtra begins
                    ' at drawBGLLight.
                    codeExtra.AddRange(MakePCL())

                Else

                    ' Answering No sets bCancel, so the function returns False and AdjustBaseModel
                    ' aborts; answering Yes continues without any day-glo change.
                    bCancel = MsgBox("DayGo texture not found for base model """ & model.BaseModel & """.  Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.No

                End If

            End If

            codeExtra.Add(vbCrLf & "drawBGLLight label word")

            'all in one models draw their own lights 
            If model.AllInOne Then

                'make the color equ statement
                index = Common.listColor.BinarySearch(New Common.Color(model.Color_Front, ""), New Common.Compare_Color)
                ' AllInOne lights are emitted here rather than in a separate light module. The
                ' color is found by name only, with 0 when it is not listed, and positions are
                ' used as written, without unit conversion or bulb repeats.
                If index >= 0 Then
                    sRGB = Common.listColor(index).RGB
                Else
                    sRGB = "0"
                End If

                For index = 0 To light.Posn.Count - 1

                    px = ""
                    py = ""
                    pz = ""

                    sPosn = light.Posn(index)
                    Do

                        j = sPosn.IndexOf(",")
                        If j < 0 Then j = sPosn.Length()
                        sValue = sPosn.Substring(0, j).Trim()
                        ' A value without a decimal point gets ".0" appended, so "2" becomes
                        ' "2.0".
                        If sValue.IndexOf(".") < 0 Then sValue = sValue & ".0"
                        If px = "" Then
                            px = sValue
                        ElseIf py = "" Then
                            py = sValue
                        Else
                            pz = sValue
                        End If
                        If pz <> "" Then Exit Do
                        sPosn = (sPosn & " ").Substring(j + 1)

                    Loop

                    ' Positions are emitted in x, z, y order, as in MakeBGL_LIGHTS.
                    codeExtra.Add("    BGL_LIGHT BGL_LIGHT_TYPE_SMALL_HALO, " & px & ", " & pz & ", " & py & ", 0, 0.0, 0.0, 0" & sRGB & "h, 0.0, 0.0, 0.0")

                Next

            End If

            ' Without day-glo textures nothing is compiled and byPCL stays empty, so
            ' AdjustBaseModel writes the BGL chunk unchanged.
            If bPCL Then

                'add  the textures 
                codeExtra.Add("dw " & &HB8S.ToString() & ", 0, 0 ; BGL_SET_MATERIAL 0, 0")
                ' The set-material instructions around this jump are emitted as raw words with
                ' &HB8S in decimal: material 0 before the jump, and nTextureNewIndex at
                ' end_BGL_LIGHTs.
                codeExtra.Add("    JUMP drawBases")
                codeExtra.Add(vbCrLf & "end_BGL_LIGHTs label word")
                codeExtra.Add("dw " & &HB8S.ToString() & ", 0, " & nTextureNewIndex & " ; BGL_SET_MATERIAL 0, iBaseTexture")

                codeExtra.Add(vbCrLf & "drawBases label word")

                'write the code  
                Utilities.WriteTextFile_List("temp.asm", codeExtra)
                ' The temporary source and its compiled output use fixed names in the current
                ' directory; a compile error is shown and makes the function return False.
                Compile("temp.asm", sMsg_Compiler)
                If sMsg_Compiler <> "" Then
                    MsgBox(sMsg_Compiler)
                    sMsg_Compiler = "*"
                    Return False
                End If

                ' Read the MDL files
                Utilities.ReadDataFile("temp.mdl", byPCL, 0L, -1)

                'search for the material opcodes 
                sectionEnd = Common.SectionEnd(byBGL, 0)
                ' byBoth marks every offset already visited, so each instruction is processed once
                ' and a loop in the code ends the walk instead of repeating.
                ReDim byBoth(sectionEnd)

                ' Setup the list control with the starting address 
                listEndReturnEnds.Add(&H8)

                ' Loop until there are no more addresses on the list
                While listEndReturnEnds.Count > 0

                    ' Remove the latest address from the list
                    i = listEndReturnEnds(0)
                    ' Targets are taken from the front of the queue, and each is followed until it
                    ' reaches code already visited or the section end.
                    listEndReturnEnds.RemoveAt(0)

                    ' loop until the end of the section
                    While i < sectionEnd

                        ' Terminate when this block of code has been processed 
                        If byBoth(i) Then Exit While

                        ' Mark this opcode as accounted for
                        byBoth(i) = True

                        'process the next opcode 
                        opcode_Ins = BitConverter.ToUInt16(byBGL, i)
                        ' A reported size below 2 is raised to 2, so every step moves forward.
                        opcode_Size = Math.Max(2, Common.OpCodeSize(opcode_Ins, byBGL, i))

                        j = i + opcode_Size

                        Select Case opcode_Ins
                            ' For the call-like opcodes that the case comments name, the next
                            ' instruction is pushed as a return point and the walk continues at
                            ' the 16- or 32-bit relative target.
                            Case &H23, &H46
                                'if and return or macho return
                                listEndReturnMids.Add(j)
                                j = i + BitConverter.ToInt16(byBGL, i + 2)
                            Case &H8A
                                'bgl beginn
                                listEndReturnMids.Add(j)
                                j = i + BitConverter.ToInt32(byBGL, i + 2)
                            ' Jumps queue their relative target, and the walk also carries on past
                            ' the jump.
                            Case &H24, &H1C, &H39, &H5F
                                'jfalse, jtrue, jmp, jtmp
                                listEndReturnEnds.Add(i + BitConverter.ToInt16(byBGL, i + 2))
                            Case &HB3
                                'bgl_jump_32
                                listEndReturnEnds.Add(i + BitConverter.ToInt32(byBGL, i + 2))
                            ' End instructions continue at the offset given by their relative
                            ' operand.
                            Case &HD, &H3B
                                'end, end_factory
                                j = i + BitConverter.ToInt16(byBGL, i + 2)
                            Case &H88
                                'bgl_end32 
                                j = i + BitConverter.ToInt32(byBGL, i + 2)
                            ' A return pops the most recent return point; with none left, this
                            ' branch of the walk stops at sectionEnd.
                            Case &H22
                                'romm return 
                                If listEndReturnMids.Count > 0 Then
                                    j = listEndReturnMids(listEndReturnMids.Count - 1)
                                    listEndReturnMids.RemoveAt(listEndReturnMids.Count - 1)
                                Else
                                    'ret 
                                    j = sectionEnd
                                End If
                            ' A set-material instruction with 0 in the word at +4 has all three of
                            ' its words rewritten to 2 in byBGL, the buffer that AdjustBaseModel
                            ' later splices.
                            Case &HB8
                                'in the temp file the color will be == 0
                                If BitConverter.ToInt16(byBGL, i + 4) = 0 Then
                                    Utilities.CopyBytes(System.BitConverter.GetBytes(CShort(2)), byBGL, 0, i + 0, 2)
                                    Utilities.CopyBytes(System.BitConverter.GetBytes(CShort(2)), byBGL, 0, i + 2, 2)
                                    Utilities.CopyBytes(System.BitConverter.GetBytes(CShort(2)), byBGL, 0, i + 4, 2)
                                End If
                        End Select

                        i = j

                    End While
                End While

            End If

        End If

        ' Missing day-glo textures alone do not fail this; only the user's No or a failed compile does.
        Return Not bCancel

    End Function


    ''' <summary>
    ''' For EXTE models the whole VERT chunk is one vertex array starting at offset 16. For MDLD
    ''' models the buffer holds several VERT subchunks, found by scanning for the tag, and each
    ''' subchunk's data after its 8-byte header is adjusted.
    ''' </summary>
    Private Sub AdjustColor()

        Dim sectionEnd_VERT As Integer
        Dim i As Integer

        sectionEnd_VERT = Common.SectionEnd(byVERT, 0)
        If fFSVer_Mdl = 0 Then
            AdjustColorinBuffer(16, sectionEnd_VERT - 2)
        Else
            i = 8
            Do While i < sectionEnd_VERT
                If Utilities.GetStringFromBytes(byVERT, i, 4).Equals("VERT") Then
                    Dim sectionEnd As Integer = Common.SectionEnd(byVERT, i)
                    AdjustColorinBuffer(i + 8, sectionEnd)
                    i = sectionEnd
                End If
                ' After a subchunk, the scan resumes one byte past its end.
                i += 1
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Vertices are 32 bytes, with u at +24 and v at +28. A vertex in the color strip with u above
    ''' 0.8 takes the front color. With u above 0.6 and a back color set, u first moves up by 0.2
    ''' (0.7 becomes 0.9) and the vertex is then shifted by the back color.
    ''' </summary>
    Private Sub AdjustColorinBuffer(ByVal iBuffer As Integer, ByVal iBuffer_End As Integer)

        Dim u, v As Double
        Dim i As Integer

        For i = iBuffer To iBuffer_End - 1 Step 32

            u = BitConverter.ToSingle(byVERT, i + 24)
            v = BitConverter.ToSingle(byVERT, i + 28)
            If v > OFFSET_COLOR_BASE_V And v < 0.99 And u < 0.99 Then

                If u > OFFSET_COLOR_BASE_U_FRONT Then

                    AdjustUV(u, v, model.Color_Front)
                    Utilities.CopyBytes(BitConverter.GetBytes(CSng(u)), byVERT, 0, (i + 24), 4)
                    Utilities.CopyBytes(BitConverter.GetBytes(CSng(v)), byVERT, 0, (i + 28), 4)

                Else

                    If model.Color_Back IsNot Nothing AndAlso model.Color_Back <> "" AndAlso u > OFFSET_COLOR_BASE_U_BACK Then

                        u += OFFSET_COLOR_BASE_U_FRONT - OFFSET_COLOR_BASE_U_BACK
                        AdjustUV(u, v, model.Color_Back)
                        Utilities.CopyBytes(BitConverter.GetBytes(CSng(u)), byVERT, 0, (i + 24), 4)
                        Utilities.CopyBytes(BitConverter.GetBytes(CSng(v)), byVERT, 0, (i + 28), 4)

                    End If


                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Moves v from the white row to the row of the color, matched by prefix ignoring case: v 0.85
    ''' with "Red lens" becomes 0.45. Dark shifts u by -0.2 instead, and names matching no prefix
    ''' leave both values unchanged.
    ''' </summary>
    Private Sub AdjustUV(ByRef u As Double, _
                         ByRef v As Double, _
                         ByVal color As String)

        If color.StartsWith("White", StringComparison.OrdinalIgnoreCase) Then
            'nothing to do
            v += OFFSET_COLOR_WHITE - OFFSET_COLOR_BASE_V
        ElseIf color.StartsWith("Blue", StringComparison.OrdinalIgnoreCase) Then
            v += OFFSET_COLOR_BLUE - OFFSET_COLOR_BASE_V
        ElseIf color.StartsWith("Red", StringComparison.OrdinalIgnoreCase) Then
            v += OFFSET_COLOR_RED - OFFSET_COLOR_BASE_V
        ElseIf color.StartsWith("Amber", StringComparison.OrdinalIgnoreCase) Then
            v += OFFSET_COLOR_AMBER - OFFSET_COLOR_BASE_V
        ElseIf color.StartsWith("Green", StringComparison.OrdinalIgnoreCase) Then
            v += OFFSET_COLOR_GREEN - OFFSET_COLOR_BASE_V
        ElseIf color.StartsWith("Dark", StringComparison.OrdinalIgnoreCase) Then
            u += OFFSET_DARK_U - OFFSET_DARK_V
        End If

    End Sub

    ''' <summary>
    ''' Builds byATTO from the attach point at iATTA in the original data. The name is read from an
    ''' ATTA chunk at +16, or from a REFL chunk whose first subchunk is REFP at +24, and is written
    ''' after a record holding the attach GUID and 1.0. byATTO stays empty when iATTA is out of
    ''' range or neither layout matches.
    ''' </summary>
    Private Sub MakeATTO(ByVal iATTA As Integer)

        Dim byFLOG() As Byte = {}
        Dim iATTO As Integer
        Dim iStart As Integer
        Dim iFLOG_len As Integer

        If iATTA >= 0 And iATTA < dataBaseModel.Count() Then
            'get the file name
            If Utilities.GetStringFromBytes(dataBaseModel, iATTA, 4).Equals("ATTA") Then
                Utilities.CopyBytes(dataBaseModel, byFLOG, (iATTA + 16), 0, (BitConverter.ToInt32(dataBaseModel, (iATTA + 4)) - 8))
            ElseIf Utilities.GetStringFromBytes(dataBaseModel, iATTA, 4).Equals("REFL") AndAlso _
                Utilities.GetStringFromBytes(dataBaseModel, iATTA + 8, 4).Equals("REFP") Then
                Utilities.CopyBytes(dataBaseModel, byFLOG, (iATTA + 24), 0, (BitConverter.ToInt32(dataBaseModel, (iATTA + 12)) - 8))
            End If

            'find the end of the name
            For iFLOG_len = 0 To byFLOG.Count() - 1
                ' iFLOG_len stops at the first zero byte, so the name is written with exactly one
                ' terminator.
                If byFLOG(iFLOG_len) = 0 Then Exit For
            Next
        End If

        'make the ATTO code 
        If byFLOG.Count > 0 Then

            Utilities.CopyBytes(Utilities.GetBytesFromString_ASCII("ATTO"), byATTO, 0, 0, 4)
            iATTO = 8

            Utilities.CopyBytes(New Byte() {0, &H10, 4, 0}, byATTO, 0, iATTO, 4)

            'write flight log file name index
            iStart = iATTO
            Utilities.CopyBytes(BitConverter.GetBytes(CShort(2)), byATTO, 0, iATTO, 2)
            iATTO += 4
            Utilities.CopyBytes(BitConverter.GetBytes(0), byATTO, 0, iATTO, 18)
            Utilities.CopyBytes(Utilities.MakeGuidFromString(model.Guid_Attach).ToByteArray(), byATTO, 0, iATTO, 16)
            Utilities.CopyBytes(BitConverter.GetBytes(1.0F), byATTO, 0, iATTO, 4)
            ' The 16-bit fields at iStart + 4 and iStart + 2 are patched with distances from
            ' iStart once iATTO has moved past the data they measure.
            Utilities.CopyBytes(BitConverter.GetBytes(iATTO - iStart), byATTO, 0, (iStart + 4), 2)


            'write the name
            Utilities.CopyBytes(byFLOG, byATTO, 0, iATTO, iFLOG_len + 1)
            Utilities.CopyBytes(BitConverter.GetBytes(iATTO - iStart), byATTO, 0, (iStart + 2), 2)

            'write the section end
            Utilities.CopyBytes(New Byte() {1, &H10, 4, 0}, byATTO, 0, iATTO, 4)

            ' The ATTO length, meaning the bytes after its 8-byte header, is written as two bytes
            ' at offset 4.
            Utilities.CopyBytes(BitConverter.GetBytes(iATTO - 8), byATTO, 0, 4, 2)

        End If

    End Sub


    ''' <summary>
    ''' Finds the SCEN entry for the attach point named "attachpt_Light" and reads its matrix index
    ''' into iMatrix_FS9, which stays -1 when any step fails. EXTE models walk 12-byte SCEN records
    ''' and accept the index only when the instruction it points to is &amp;HC6. MDLD models walk
    ''' REFP subchunks for the name, then 8-byte SCEN records, and read the matrix from the AMAP
    ''' entry chosen by the record's attach type.
    ''' </summary>
    Private Sub SetMatrix(ByVal iATTA As Integer)

        Dim iAMAP As Integer = -1
        Dim iANIC As Integer = -1
        Dim iScenEnd As Integer
        Dim iSCEN As Integer
        Dim iMatrix As Integer = -1
        Dim iAttachType As Integer
        Dim iByte_Index As Integer
        Dim attach_Index As Integer
        Dim iMatrix_FS9 As Integer = -1

        If iATTA > 0 Then

            If fFSVer_Mdl = 0 Then
                iSCEN = Common.FindSectionInRIFF(dataBaseModel, 0, "SCEN", "EXTE")
                If iSCEN > 0 Then iANIC = Common.FindSectionInRIFF(dataBaseModel, 0, "ANIC", "EXTE")
                If iANIC > 0 Then
                    'look for attachpt_Light in buffer
                    iATTA += 12
                    attach_Index = -1
                    ' The loop bound is the count stored in the four bytes just before the list.
                    For i As Integer = 0 To BitConverter.ToInt32(dataBaseModel, iATTA - 4)

                        'is this the attachpt_Light in the SCEN 
                        If Utilities.GetStringFromBytes(dataBaseModel, iATTA + BitConverter.ToInt16(dataBaseModel, (iATTA + 2)), -1).Equals("attachpt_Light", StringComparison.OrdinalIgnoreCase) Then
                            'yes
                            attach_Index = BitConverter.ToInt16(dataBaseModel, iATTA + 0)
                            Exit For
                        End If

                    Next

                    'get the light matrix
                    If attach_Index >= 0 Then

                        iScenEnd = Common.SectionEnd(dataBaseModel, iSCEN)

                        'get past the buffer size
                        iSCEN += 10

                        'find the matrix associated with the attachpt_Light attachment
                        iByte_Index = 0
                        Do While iSCEN < iScenEnd
                            ' Each step counts attach_Index down by one and moves to the next
                            ' 12-byte SCEN record, until the matching record is reached.
                            If attach_Index = 0 Then

                                iByte_Index = BitConverter.ToInt32(dataBaseModel, iSCEN + 8)

                                'confirm the obtained index is a SCPS mat instruction
                                If iByte_Index <> 0 AndAlso BitConverter.ToInt16(dataBaseModel, (iSCEN + iByte_Index)) = &HC6 Then
                                    iMatrix_FS9 = BitConverter.ToInt16(dataBaseModel, (iSCEN + iByte_Index + 4))
                                End If

                                Exit Do
                            Else
                                attach_Index -= 1
                                iSCEN += 12
                            End If
                        Loop
                    Else
                        iSCEN = -1
                    End If
                End If
            Else

                'FS11 
                iSCEN = Common.FindSectionInRIFF(dataBaseModel, 0, "SCEN", "MDLD")
                If iSCEN > 0 Then iAMAP = Common.FindSectionInRIFF(dataBaseModel, 0, "AMAP", "MDLD")
                If iAMAP > 0 Then
                    'look for attachpt_Light in buffer
                    iATTA += 8
                    ' Each REFP subchunk is an 8-byte header plus the 16-bit length at +4, and the
                    ' walk stops at the first chunk that is not REFP.
                    Do While Utilities.GetStringFromBytes(dataBaseModel, iATTA, -1).Equals("REFP")

                        'is this the attachpt_Light in the SCEN 
                        If Utilities.GetStringFromBytes(dataBaseModel, iATTA + 8, -1).Equals("attachpt_Light", StringComparison.OrdinalIgnoreCase) Then
                            'yes
                            attach_Index = BitConverter.ToInt32(dataBaseModel, iATTA + 0)
                            Exit Do
                        Else
                            'no
                            iATTA += BitConverter.ToInt16(dataBaseModel, (iATTA + 4)) + 8
                        End If

                    Loop

                    'get the light matrix
                    If attach_Index >= 0 Then

                        'get past the buffer size
                        iSCEN += 8

                        'find the matrix associated with the attachpt_Light attachment
                        iByte_Index = 0
                        Do While iSCEN < iScenEnd
                            If attach_Index = 0 Then
                                iAttachType = BitConverter.ToInt32(dataBaseModel, iSCEN + 4)
                                ' A negative attach type leaves iMatrix_FS9 at -1.
                                If iAttachType < 0 Then Exit Do
                                ' AMAP entries are 8 bytes each after an 8-byte header, and the
                                ' matrix index is in the second four bytes of the entry.
                                iMatrix_FS9 = BitConverter.ToInt32(dataBaseModel, iAMAP + 8 + iAttachType * 8 + 4)
                                Exit Do
                            Else
                                attach_Index -= 1
                                iSCEN += 8
                            End If
                        Loop

                    End If

                Else
                    iSCEN = -1
                End If

            End If

            If iMatrix_FS9 >= 0 Then


            End If

        End If

    End Sub

End Module
End Namespace
