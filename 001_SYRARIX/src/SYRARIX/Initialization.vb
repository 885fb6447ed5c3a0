' Loads and saves the program's settings as plain key=value text lines, with the Friend constants
' as the exact key texts. InitializeSystem fills module, form and other-module fields from
' EVMEREX.ini beside the executable, and SaveSystemINI rebuilds that file from the same fields.
' GetProjectINI and SaveProjectINI do the same for Project.ini, with Library.ini as a read
' fallback, in the Projects subfolder named by sProject_ID. InitializeSystem fills sProject_ID
' from the Last Project key. Both readers split each line at its first "=", trim both sides and
' compare the key with one constant after another, so a line whose key matches no constant is
' ignored.
Namespace SYRARIX
Module Initialization
    ''' <summary>
    ''' These strings are the keys written into the settings files. Changing any of them, spelling
    ''' included, leaves values saved under the old text unread. Several keys are used in both
    ''' EVMEREX.ini and Project.ini but load into different fields.
    ''' </summary>
    Friend Const INI_LAST_PROJECT As String = "Last Project"
    ''' <summary>
    ''' The value is "X,Y,Width,Height", made by StringFromRect on save and turned back by
    ''' RectFromString on load. It is saved only while the main panel is not minimized.
    ''' </summary>
    Friend Const INI_RECT_MAIN_PANEL As String = "Main Panel Size"

    Friend Const INI_GENRELEASE_UPDATES As String = "Check for General Release Updates"
    Friend Const INI_DEVELOPMENT_UPDATES As String = "Check For Development Updates"

    ''' <summary>
    ''' The MRU list is stored on one line with its entries joined by "|". The save keeps at most
    ''' the first ten entries.
    ''' </summary>
    Friend Const INI_MRU_AP_BGL As String = "MRU AP bgls"

    Friend Const INI_FORMAT_POSN As String = "Format - Position"
    ''' <summary>
    ''' On load only the first letter of the value counts: a value starting with F in any case
    ''' selects one unit and anything else selects the other.
    ''' </summary>
    Friend Const INI_UNITS_ELEV As String = "Units - Elevation"
    Friend Const INI_UNITS_DIST As String = "Units - Distance"
    Friend Const INI_SLEW_DIST_INC As String = "Slew Distance Increment"
    Friend Const INI_SLEW_MODE_HDG As String = "Slew Mode is Heading"
    Friend Const INI_PAUSE_AFTER_SLEW As String = "Pause After Slew"
    Friend Const INI_POSN_AC_STARTUP As String = "Reposition A/C when Data Loaded"
    Friend Const INI_TWY_NARROW_WIDTH As String = "Twy Wide/Narrow Width"
    Friend Const INI_PATH_DISPLAY_WIDTH As String = "Path Display Width"
    Friend Const INI_SELECT_BDR As String = "Select Proximity (pixels)"
    Friend Const INI_MOUSE_BREAKOUT As String = "Mouse Breakout (pixels)"

    ''' <summary>
    ''' Belongs to Project.ini: GetProjectINI reads it and SaveProjectINI writes it, as with the
    ''' PCL, airport hours, library and view keys that follow.
    ''' </summary>
    Friend Const INI_AIRPORT_REF As String = "Airport .bgl/.xml"
    Friend Const INI_PROJECT_ICAO As String = "Airport ICAO"
    Friend Const INI_SCENERY_FOLDER_PATH As String = "Scenery Folder Path"

    Friend Const INI_LIBRARY_MAKE_FOR As String = "Make Library For"

    Friend Const INI_PCL_TRIGGER As String = "PCL Control"
    Friend Const INI_PCL_VALUE As String = "PCL Control Value"
    Friend Const INI_PCL_AUTO_OFF As String = "PCL Auto-Off"

    Friend Const INI_AIRPORT_ARP_LAT As String = "Airport ARP Lat"
    Friend Const INI_AIRPORT_ARP_LON As String = "Airport ARP Lon"
    Friend Const INI_AIRPORT_ARP_ELEV As String = "Airport ARP Elev"
    Friend Const INI_AIRPORT_24HR As String = "Airport Operates 24hr."
    Friend Const INI_AIRPORT_OPENS As String = "Airport Opens"
    Friend Const INI_AIRPORT_CLOSES As String = "Airport Closes"
    Friend Const INI_AIRPORT_UTC_OFFSET As String = "Airport UTC Offset"
    Friend Const INI_LIGHT_SOURCE As String = "Light Source"

    Friend Const INI_BASEFILENAME_LIBRARIES As String = "Base FileName for Libraries"
    Friend Const INI_PCL_ADDRESS As String = "PCL Control Variable Address"
    Friend Const INI_PCL_LIMIT_LOWER As String = "PCL Variable Lower Limit"

    ''' <summary>
    ''' Written as True when k2M_Dist is exactly 1 and False otherwise, then read back into
    ''' bDims_Dist_M.
    ''' </summary>
    Friend Const INI_DIM_DIST_M As String = "Distance dimensions are metric"
    ''' <summary>
    ''' The elevation counterpart, written from k2M_Elev and read into bDims_Elev_M. The key is
    ''' matched character for character, first character included.
    ''' </summary>
    Friend Const INI_DIM_ELEV_M As String = "Ëlevation dimensions are metric"

    Friend Const INI_VIEW_ZOOM As String = "Zoom Level"
    Friend Const INI_VIEW_TAXIWAYS As String = "View Taxiway On"
    Friend Const INI_VIEW_CLOSED As String = "View Closed Links On"
    Friend Const INI_VIEW_BLANK As String = "View Undesignated Links On"
    Friend Const INI_VIEW_PATHS As String = "View Paths & Parking On"
    Friend Const INI_VIEW_APRONS As String = "View Aprons On"
    Friend Const INI_VIEW_NARROW As String = "View Narrow Links On"
    Friend Const INI_VIEW_VEHICLEPATHS As String = "View Vehicle Paths On"

    ''' <summary>
    ''' These unit-suffixed runway keys live in EVMEREX.ini, so metres and feet each keep their own
    ''' program-wide field.
    ''' </summary>
    Friend Const INI_RWYLT_NOM_SPACING_M As String = "Rwy_Default_Nominal_Spacing (M.)"
    Friend Const INI_RWYLT_OFFSET_EDGE_M As String = "Rwy_Default_Offset_Edge (M.)"
    Friend Const INI_RWYLT_NOM_SPACING_FT As String = "Rwy_Default_Nominal_Spacing (Ft.)"
    Friend Const INI_RWYLT_OFFSET_EDGE_FT As String = "Rwy_Default_Offset_Edgw (Ft.)"
    ''' <summary>
    ''' These unsuffixed runway keys are used in Project.ini and load into the nRwy_This_ fields.
    ''' </summary>
    Friend Const INI_RWYLT_NOM_SPACING As String = "Rwy_Default_Spacing_CL"
    Friend Const INI_RWYLT_OFFSET_EDGE As String = "Rwy_Default_Offset_Edge"
    ''' <summary>
    ''' This complexity key is written to both files; which field it fills depends on whether
    ''' InitializeSystem or GetProjectINI reads it.
    ''' </summary>
    Friend Const INI_RWYLT_COMPLEXITY As String = "Rwy_Default_Complexity"

    ''' <summary>
    ''' This key and the four after it have the same text in both files. EVMEREX.ini loads them into
    ''' the sTwyLt_ fields and Project.ini loads them into the sTwy_This_ fields.
    ''' </summary>
    Friend Const INI_TWYLT_BASEMODEL_EDGE As String = "Rwy_Default_BaseModel_Edge"
    Friend Const INI_TWYLT_BASEMODEL_CL As String = "Twy_Default_BaseModel_CL"
    Friend Const INI_TWYLT_COLOR_EDGE As String = "Twy_Default_Color_Edge"
    Friend Const INI_TWYLT_COLOR_CL_F As String = "Twy_Default_Color_CL_F"
    Friend Const INI_TWYLT_COLOR_CL_B As String = "Twy_Default_Color_CL_B"

    ''' <summary>
    ''' These six unsuffixed taxiway keys are used in Project.ini and load into the nTwy_This_
    ''' fields.
    ''' </summary>
    Friend Const INI_TWYLT_NOM_SPACING_CL As String = "Twy_Default_Nominal_Spacing_CL"
    Friend Const INI_TWYLT_NOM_SPACING_EDGE As String = "Twy_Default_Nominal_Spacing_Edge"
    Friend Const INI_TWYLT_MIN_SPACING_CL As String = "Twy_Default_Minimum_Spacing_CL"
    Friend Const INI_TWYLT_MIN_SPACING_EDGE As String = "Twy_Default_Minimum_Spacing_Edge"
    Friend Const INI_TWYLT_OFFSET_CL As String = "Twy_Default_Offset_CL"
    Friend Const INI_TWYLT_OFFSET_EDGE As String = "Twy_Default_Offset_Edge"
    ''' <summary>
    ''' These (M.) and (Ft.) taxiway keys are used in EVMEREX.ini and keep separate program-wide
    ''' values per unit.
    ''' </summary>
    Friend Const INI_TWYLT_NOM_SPACING_CL_M As String = "Twy_Default_Nominal_Spacing_CL (M.)"
    Friend Const INI_TWYLT_NOM_SPACING_EDGE_M As String = "Twy_Default_Nominal_Spacing_Edge (M.)"
    Friend Const INI_TWYLT_MIN_SPACING_CL_M As String = "Twy_Default_Minimum_Spacing_CL (M.)"
    Friend Const INI_TWYLT_MIN_SPACING_EDGE_M As String = "Twy_Default_Minimum_Spacing_Edge (M.)"
    Friend Const INI_TWYLT_OFFSET_CL_M As String = "Twy_Default_Offset_CL (M.)"
    Friend Const INI_TWYLT_OFFSET_EDGE_M As String = "Twy_Default_Offset_Edge (M.)"
    Friend Const INI_TWYLT_NOM_SPACING_CL_FT As String = "Twy_Default_Nominal_Spacing_CL (Ft.)"
    Friend Const INI_TWYLT_NOM_SPACING_EDGE_FT As String = "Twy_Default_Nominal_Spacing_Edge (Ft.)"
    Friend Const INI_TWYLT_MIN_SPACING_CL_FT As String = "Twy_Default_Minimum_Spacing_CL (Ft.)"
    Friend Const INI_TWYLT_MIN_SPACING_EDGE_FT As String = "Twy_Default_Minimum_Spacing_Edge (Ft.)"
    Friend Const INI_TWYLT_OFFSET_CL_FT As String = "Twy_Default_Offset_CL (Ft.)"
    Friend Const INI_TWYLT_OFFSET_EDGE_FT As String = "Twy_Default_Offset_Edge (Ft.)"
    ''' <summary>
    ''' The intensity, complexity and degree keys are shared by both files and, like the other
    ''' shared keys, load into different fields in each.
    ''' </summary>
    Friend Const INI_TWYLT_INTENSITY As String = "Twy_Default_Intensity"
    Friend Const INI_TWYLT_COMPLEXITY As String = "Twy_Default_Complexity"

    Friend Const INI_TWYLT_DEG_TURN As String = "Twy_Default_Deg_turn"
    Friend Const INI_TWYLT_DEG_INTERVAL As String = "Twy_Default_Deg_Interval"

    Friend Const INI_OPTION_NOPURGE As String = "Don't Purge VASI/PAPIs"

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Read ini file for program init
    ' CALLED BY:  Form_Load()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Sub InitializeSystem()
        Dim iPos As Integer
        Dim sKey As String, sValue As String
        Dim ioFile As List(Of String)


        '---------------------------------------------------------
        ' Read ini file for initialization
        '---------------------------------------------------------
        ioFile = New List(Of String)
        ' The settings take effect only when the read returns more than zero. Otherwise every
        ' field keeps the value it had before this call.
        If Files_Text.ReadTextFile_List(Application.StartupPath & "\EVMEREX.ini", ioFile) > 0 Then
            ' Version_GetIniFile receives the whole line list before any key below is parsed.
            FSVersion.Version_GetIniFile(ioFile)

            For Each sLine As String In ioFile
                Try
                    ' The split is at the first "=", so a value may itself contain "=": "Last
                    ' Project=a=b" gives key "Last Project" and value "a=b".
                    iPos = sLine.IndexOf("=")  ' Key/Value delimiter
                    ' Lines with no "=" (iPos = -1) and lines that start with "=" (iPos = 0) are
                    ' skipped silently, blank lines included.
                    If iPos > 0 Then

                        ' Worked case: "Pause After Slew = true" has "=" at index 17. The key
                        ' "Pause After Slew " trims to "Pause After Slew", the value trims to
                        ' "true", and the flag becomes True because the match ignores case.
                        sKey = sLine.Substring(0, iPos).Trim
                        sValue = sLine.Substring(iPos + 1).Trim

                        ' Keys are compared with ordinal, case-sensitive Equals, and only the
                        ' first matching branch runs. If a key appears twice, the later line
                        ' overwrites the earlier one.
                        If sKey.Equals(INI_LAST_PROJECT) Then
                            sProject_ID = sValue

                        ElseIf sKey.Equals(INI_GENRELEASE_UPDATES) Then
                            ' Only "True" in any case sets the flag. "1", "yes" or an empty value
                            ' all give False.
                            bGenReleaseUpdates = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                        ElseIf sKey.Equals(INI_DEVELOPMENT_UPDATES) Then
                            bDevelopmentUpdates = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)

                            '...Most Recent Used Airports
                        ElseIf sKey.Equals(INI_MRU_AP_BGL) Then
                            ' ListBySplit reads back the "|"-joined text that SaveSystemINI writes
                            ' with ListJoin.
                            ListBySplit(listMRU_Airports, sValue, "|")

                        ElseIf sKey.Equals(INI_FORMAT_POSN) Then
                            sUnits_Posn = sValue

                        ElseIf sKey.Equals(INI_UNITS_ELEV) Then
                            ' The first argument is True here and False for the distance key
                            ' below. The second argument is True when the value starts with F, so
                            ' "Feet" passes True and "Meters" passes False.
                            Call Preferences.SetUnits(True, sValue.StartsWith("F", StringComparison.OrdinalIgnoreCase), False)
                        ElseIf sKey.Equals(INI_UNITS_DIST) Then
                            Call Preferences.SetUnits(False, sValue.StartsWith("F", StringComparison.OrdinalIgnoreCase), False)

                        ElseIf sKey.Equals(INI_SLEW_DIST_INC) Then
                            ' TryParse does not throw. An unparsable or empty value sets the field
                            ' to 0 with no message, unlike the Parse calls further down.
                            Single.TryParse(sValue, My.Forms.MainPanel.nSlewDistInc)
                        ElseIf sKey.Equals(INI_SLEW_MODE_HDG) Then
                            My.Forms.MainPanel.bSlewMode_Hdg = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                        ElseIf sKey.Equals(INI_PAUSE_AFTER_SLEW) Then
                            Communications.bPauseAfterSlew = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                        ElseIf sKey.Equals(INI_POSN_AC_STARTUP) Then
                            My.Forms.MainPanel.bPosnACatStartup = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)

                        ElseIf sKey.Equals(INI_TWY_NARROW_WIDTH) Then
                            ' Like the slew increment, a bad or empty value here quietly becomes
                            ' 0.
                            Double.TryParse(sValue, nTwy_Width_Narrow)

                        ElseIf sKey.Equals(INI_PATH_DISPLAY_WIDTH) Then
                            Double.TryParse(sValue, nPathWidth)
                        ElseIf sKey.Equals(INI_SELECT_BDR) Then
                            ' Integer.Parse throws on an empty or non-integer value such as "4.5".
                            ' The Catch below then shows a message, the field keeps its old value,
                            ' and the loop moves on.
                            My.Forms.MainPanel.nSelectBdr = Integer.Parse(sValue)
                        ElseIf sKey.Equals(INI_MOUSE_BREAKOUT) Then
                            My.Forms.MainPanel.nMouseBreakout = Integer.Parse(sValue)

                        ElseIf sKey.Equals(INI_RECT_MAIN_PANEL) Then
                            ' The value is fetched again through Files_Text.GetIniVar by key
                            ' rather than taken from sValue. RectFromString returns an all-zero
                            ' rectangle unless there are exactly four comma-separated parts.
                            My.Forms.MainPanel.rectForm = RectFromString(Files_Text.GetIniVar(INI_RECT_MAIN_PANEL, ioFile))
                        ElseIf sKey.Equals(INI_RWYLT_NOM_SPACING_M) Then
                            ' Single.Parse uses the current culture's number format, as ToString
                            ' does on save, so values written and read under the same settings
                            ' round-trip. An empty value throws and is reported.
                            nRwyLt_Nom_Spacing_M = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_RWYLT_OFFSET_EDGE_M) Then
                            nRwyLt_Offset_Edge_M = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_RWYLT_NOM_SPACING_FT) Then
                            nRwyLt_Nom_Spacing_Ft = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_RWYLT_OFFSET_EDGE_FT) Then
                            nRwyLt_Offset_Edge_Ft = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_RWYLT_COMPLEXITY) Then
                            ' CInt rounds a fractional string to the nearest integer, with halves
                            ' going to the even one: "2.5" gives 2 and "3.5" gives 4. Non-numeric
                            ' text throws and is reported.
                            nRwyLt_Complexity = CInt(sValue)

                        ElseIf sKey.Equals(INI_TWYLT_BASEMODEL_EDGE) Then
                            ' String keys take the value as it is, so an empty value sets the
                            ' field to an empty string.
                            sTwyLt_BaseModel_Edge = sValue
                        ElseIf sKey.Equals(INI_TWYLT_BASEMODEL_CL) Then
                            sTwyLt_BaseModel_CL = sValue
                        ElseIf sKey.Equals(INI_TWYLT_COLOR_EDGE) Then
                            sTwyLt_Color_Edge = sValue
                        ElseIf sKey.Equals(INI_TWYLT_COLOR_CL_F) Then
                            sTwyLt_Color_CL_F = sValue
                        ElseIf sKey.Equals(INI_TWYLT_COLOR_CL_B) Then
                            sTwyLt_Color_CL_B = sValue

                        ElseIf sKey.Equals(INI_TWYLT_NOM_SPACING_EDGE_M) Then
                            nTwyLt_Nom_Spacing_Edge_M = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_NOM_SPACING_CL_M) Then
                            nTwyLt_Nom_Spacing_CL_M = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_MIN_SPACING_EDGE_M) Then
                            nTwyLt_Min_Spacing_Edge_M = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_MIN_SPACING_CL_M) Then
                            nTwyLt_Min_Spacing_CL_M = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_OFFSET_EDGE_M) Then
                            nTwyLt_Offset_Edge_M = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_OFFSET_CL_M) Then
                            nTwyLt_Offset_CL_M = Single.Parse(sValue)

                        ElseIf sKey.Equals(INI_TWYLT_NOM_SPACING_EDGE_FT) Then
                            nTwyLt_Nom_Spacing_Edge_Ft = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_NOM_SPACING_CL_FT) Then
                            nTwyLt_Nom_Spacing_CL_Ft = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_MIN_SPACING_EDGE_FT) Then
                            nTwyLt_Min_Spacing_Edge_Ft = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_MIN_SPACING_CL_FT) Then
                            nTwyLt_Min_Spacing_CL_Ft = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_OFFSET_EDGE_FT) Then
                            nTwyLt_Offset_Edge_Ft = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_OFFSET_CL_FT) Then
                            nTwyLt_Offset_CL_Ft = Single.Parse(sValue)

                        ElseIf sKey.Equals(INI_TWYLT_INTENSITY) Then
                            nTwyLt_Intensity = CInt(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_COMPLEXITY) Then
                            nTwyLt_Complexity = CInt(sValue)

                        ElseIf sKey.Equals(INI_TWYLT_DEG_TURN) Then
                            nTwyLt_Deg_Turn = Single.Parse(sValue)
                        ElseIf sKey.Equals(INI_TWYLT_DEG_INTERVAL) Then
                            nTwyLt_Deg_Interval = CInt(sValue)

                        End If
                    End If
                Catch ex As Exception
                    ' One message box is shown per bad line. The loop keeps going, so good lines
                    ' before and after a bad one are still applied.
                    MsgBox("Invalid line """ & sLine & """ found in file ""EVMEREX.ini""")
                End Try
            Next
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Save System or Preferences window data to the INI file
    ' CALLED BY: Me.Form_Closing
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Sub SaveSystemINI()
        Dim ioFile As List(Of String)

        ' The file is rebuilt from this new list alone, so any line of the old EVMEREX.ini that is
        ' not added below is gone once it is written.
        ioFile = New List(Of String)

        ' Version_SaveIniFile gets the list first, so whatever it adds comes before the key lines.
        Version_SaveIniFile(ioFile)
        ioFile.Add(INI_LAST_PROJECT & "=" & sProject_ID)
        ioFile.Add(INI_GENRELEASE_UPDATES & "=" & bGenReleaseUpdates.ToString)
        ioFile.Add(INI_DEVELOPMENT_UPDATES & "=" & bDevelopmentUpdates.ToString)

        '...MRU files
        If listMRU_Airports.Count > 10 Then
            listMRU_Airports.RemoveRange(10, listMRU_Airports.Count - 10)
        End If
        ioFile.Add(INI_MRU_AP_BGL & "=" & ListJoin(listMRU_Airports, "|"))
        ioFile.Add(INI_FORMAT_POSN & "=" & sUnits_Posn)
        ' sUnits_Elev and sUnits_Dist are saved whole, but on load only their first letter is
        ' checked.
        ioFile.Add(INI_UNITS_ELEV & "=" & sUnits_Elev)
        ioFile.Add(INI_UNITS_DIST & "=" & sUnits_Dist)

        ' Numbers are written with ToString in the current culture and read back with Parse or
        ' TryParse in the same culture.
        ioFile.Add(INI_SLEW_DIST_INC & "=" & My.Forms.MainPanel.nSlewDistInc.ToString)
        ioFile.Add(INI_SLEW_MODE_HDG & "=" & My.Forms.MainPanel.bSlewMode_Hdg.ToString)
        ioFile.Add(INI_PAUSE_AFTER_SLEW & "=" & Communications.bPauseAfterSlew.ToString)
        ioFile.Add(INI_POSN_AC_STARTUP & "=" & My.Forms.MainPanel.bPosnACatStartup.ToString)
        ioFile.Add(INI_TWY_NARROW_WIDTH & "=" & nTwy_Width_Narrow.ToString)
        ioFile.Add(INI_PATH_DISPLAY_WIDTH & "=" & nPathWidth.ToString)
        ioFile.Add(INI_SELECT_BDR & "=" & My.Forms.MainPanel.nSelectBdr.ToString)
        ioFile.Add(INI_MOUSE_BREAKOUT & "=" & My.Forms.MainPanel.nMouseBreakout.ToString)

        '...Runway Light defaults
        ioFile.Add(INI_RWYLT_NOM_SPACING_M & "=" & nRwyLt_Nom_Spacing_M.ToString)
        ioFile.Add(INI_RWYLT_OFFSET_EDGE_M & "=" & nRwyLt_Offset_Edge_M.ToString)
        ioFile.Add(INI_RWYLT_NOM_SPACING_FT & "=" & nRwyLt_Nom_Spacing_Ft.ToString)
        ioFile.Add(INI_RWYLT_OFFSET_EDGE_FT & "=" & nRwyLt_Offset_Edge_Ft.ToString)
        ioFile.Add(INI_RWYLT_COMPLEXITY & "=" & nRwyLt_Complexity.ToString)

        '...Taxiway Light defaults
        ioFile.Add(INI_TWYLT_BASEMODEL_EDGE & "=" & sTwyLt_BaseModel_Edge)
        ioFile.Add(INI_TWYLT_BASEMODEL_CL & "=" & sTwyLt_BaseModel_CL)
        ioFile.Add(INI_TWYLT_COLOR_EDGE & "=" & sTwyLt_Color_Edge)
        ioFile.Add(INI_TWYLT_COLOR_CL_F & "=" & sTwyLt_Color_CL_F)
        ioFile.Add(INI_TWYLT_COLOR_CL_B & "=" & sTwyLt_Color_CL_B)

        ioFile.Add(INI_TWYLT_NOM_SPACING_EDGE_M & "=" & nTwyLt_Nom_Spacing_Edge_M.ToString)
        ioFile.Add(INI_TWYLT_NOM_SPACING_CL_M & "=" & nTwyLt_Nom_Spacing_CL_M.ToString)
        ioFile.Add(INI_TWYLT_MIN_SPACING_EDGE_M & "=" & nTwyLt_Min_Spacing_Edge_M.ToString)
        ioFile.Add(INI_TWYLT_MIN_SPACING_CL_M & "=" & nTwyLt_Min_Spacing_CL_M.ToString)
        ioFile.Add(INI_TWYLT_OFFSET_EDGE_M & "=" & nTwyLt_Offset_Edge_M.ToString)
        ioFile.Add(INI_TWYLT_OFFSET_CL_M & "=" & nTwyLt_Offset_CL_M.ToString)

        ioFile.Add(INI_TWYLT_NOM_SPACING_EDGE_FT & "=" & nTwyLt_Nom_Spacing_Edge_Ft.ToString)
        ioFile.Add(INI_TWYLT_NOM_SPACING_CL_FT & "=" & nTwyLt_Nom_Spacing_CL_Ft.ToString)
        ioFile.Add(INI_TWYLT_MIN_SPACING_EDGE_FT & "=" & nTwyLt_Min_Spacing_Edge_Ft.ToString)
        ioFile.Add(INI_TWYLT_MIN_SPACING_CL_FT & "=" & nTwyLt_Min_Spacing_CL_Ft.ToString)
        ioFile.Add(INI_TWYLT_OFFSET_EDGE_FT & "=" & nTwyLt_Offset_Edge_Ft.ToString)
        ioFile.Add(INI_TWYLT_OFFSET_CL_FT & "=" & nTwyLt_Offset_CL_Ft.ToString)

        ioFile.Add(INI_TWYLT_INTENSITY & "=" & nTwyLt_Intensity.ToString)
        ioFile.Add(INI_TWYLT_COMPLEXITY & "=" & nTwyLt_Complexity.ToString)

        ioFile.Add(INI_TWYLT_DEG_TURN & "=" & nTwyLt_Deg_Turn.ToString) ' Minimum divergence to require a new segment
        ioFile.Add(INI_TWYLT_DEG_INTERVAL & "=" & nTwyLt_Deg_Interval.ToString)

        ' While the main panel is minimized the rectangle key is left out entirely. On the next
        ' start the key is absent, so rectForm keeps whatever value it had before loading.
        If Not My.Forms.MainPanel.Minimized Then
            ioFile.Add(INI_RECT_MAIN_PANEL & "=" & StringFromRect(My.Forms.MainPanel.rectForm))
        End If

        ' The whole file is overwritten with the list built above.
        WriteTextFile_List(Application.StartupPath & "\EVMEREX.ini", ioFile)
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Read entries from the CURRENT_PROJECT data folder, if any.
    ' RETURNS:  F=problem
    ' CALLED BY: MakeLibrary.LibraryPackage()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Function GetProjectINI() As Boolean
        Dim sKey As String, sValue As String
        Dim iPos As Integer
        Dim ioFile As List(Of String)
        Dim bError As Boolean


        '-------------------------------------------------------------------------
        ' EVMEREX.ini will always be present.  However, if .\Projects/Projectname
        ' is not on this drive/system, then files Project.ini will not be present
        '-------------------------------------------------------------------------
        ioFile = New List(Of String)
        bError = False
        '...Get current (last) values
        TwyLighting.ExtractParams()

        ' OrElse reads Library.ini only when Project.ini yields zero. Both reads fill the same
        ' ioFile, and both paths are built from sProject_ID.
        If Files_Text.ReadTextFile_List(Application.StartupPath & "\Projects\" & sProject_ID & "\Project.ini", ioFile) > 0 OrElse
                Files_Text.ReadTextFile_List(Application.StartupPath & "\Projects\" & sProject_ID & "\Library.ini", ioFile) > 0 Then

            '=============================================================
            ' File will not exist if this is a newly created Project,
            ' so must rely on default settings.
            '=============================================================
            For Each sLine As String In ioFile
                ' The same first-"=" split and trimming as in InitializeSystem.
                iPos = sLine.IndexOf("=")  ' Key/Value delimiter
                Try
                    If iPos > 0 Then
                        sKey = sLine.Substring(0, iPos).Trim
                        sValue = sLine.Substring(iPos + 1).Trim

                        ' An empty value is skipped, so the field keeps the value it had before,
                        ' for example one set by ExtractParams.
                        If sValue <> "" Then
                            If sKey.Equals(INI_AIRPORT_REF) Then
                                sPath_Airport_Ref = sValue
                            ElseIf sKey.Equals(INI_PROJECT_ICAO) Then
                                sProject_ICAO = sValue
                            ElseIf sKey.Equals(INI_SCENERY_FOLDER_PATH) Then
                                MakeLibrary.sPath_SceneryFolder = sValue
                            ElseIf sKey.Equals(INI_PCL_TRIGGER) Then
                                sPCL_Trigger = sValue
                            ElseIf sKey.Equals(INI_PCL_VALUE) Then
                                sPCL_Value = sValue
                            ElseIf sKey.Equals(INI_PCL_AUTO_OFF) Then
                                MakeLibrary.sPCL_AutoOff = sValue

                            ElseIf sKey.Equals(INI_AIRPORT_24HR) Then
                                ' CBool accepts "True" or "False" in any case, or a number where
                                ' "0" is False and any other number is True. Any other text throws
                                ' and ends the loop.
                                bAirport_24Hr = CBool(sValue)
                            ElseIf sKey.Equals(INI_AIRPORT_OPENS) Then
                                MakeLibrary.sAirport_Opens = sValue
                            ElseIf sKey.Equals(INI_AIRPORT_CLOSES) Then
                                MakeLibrary.sAirport_Closes = sValue
                            ElseIf sKey.Equals(INI_AIRPORT_UTC_OFFSET) Then
                                MakeLibrary.sAirport_OffsetUTC = sValue

                            ElseIf sKey.Equals(INI_LIBRARY_MAKE_FOR) Then
                                ' CInt rounds a fractional value, so "9.5" gives 10. Text that is
                                ' not a number throws.
                                MakeLibrary.fFSVer = CInt(sValue)
                            ElseIf sKey.Equals(INI_LIGHT_SOURCE) Then
                                MakeLibrary.fLightSource = CInt(sValue)

                                '...View options
                            ElseIf sKey.Equals(INI_VIEW_ZOOM) Then
                                ' Double.Parse uses the current culture and throws on a malformed
                                ' value.
                                nZoom = Double.Parse(sValue)
                            ElseIf sKey.Equals(INI_VIEW_TAXIWAYS) Then
                                bView_Links_Wide = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_VIEW_CLOSED) Then
                                bView_Links_Closed = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_VIEW_BLANK) Then
                                bView_Links_Blank = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_VIEW_APRONS) Then
                                bView_Aprons = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_VIEW_PATHS) Then
                                bView_TaxiPaths = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_VIEW_NARROW) Then
                                bView_Links_Narrow = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_VIEW_VEHICLEPATHS) Then
                                bView_VehiclePaths = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_OPTION_NOPURGE) Then
                                bOption_NoPurge = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)

                                '...Distance options
                            ElseIf sKey.Equals(INI_DIM_DIST_M) Then
                                bDims_Dist_M = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                            ElseIf sKey.Equals(INI_DIM_ELEV_M) Then
                                bDims_Elev_M = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)

                                '...Runway Light defaults
                            ElseIf sKey.Equals(INI_RWYLT_NOM_SPACING) Then
                                ' Project keys carry no unit suffix, unlike the separate (M.) and
                                ' (Ft.) keys kept in EVMEREX.ini.
                                nRwy_This_Nom_Spacing = Single.Parse(sValue)
                            ElseIf sKey.Equals(INI_RWYLT_OFFSET_EDGE) Then
                                nRwy_This_Offset_Edge = Single.Parse(sValue)
                            ElseIf sKey.Equals(INI_RWYLT_COMPLEXITY) Then
                                ' This key and the TWYLT keys below have the same text as in
                                ' EVMEREX.ini, but here they feed the per-project This_ fields, not
                                ' the program-wide defaults.
                                nRwy_This_Complexity = CInt(sValue)

                                '...Taxiway Light defaults
                            ElseIf sKey.Equals(INI_TWYLT_BASEMODEL_EDGE) Then
                                sTwy_This_BaseModel_Edge = sValue
                            ElseIf sKey.Equals(INI_TWYLT_BASEMODEL_CL) Then
                                sTwy_This_BaseModel_CL = sValue
                            ElseIf sKey.Equals(INI_TWYLT_COLOR_EDGE) Then
                                sTwy_This_Color_Edge = sValue
                            ElseIf sKey.Equals(INI_TWYLT_COLOR_CL_F) Then
                                sTwy_This_Color_CL_F = sValue
                            ElseIf sKey.Equals(INI_TWYLT_COLOR_CL_B) Then
                                sTwy_This_Color_CL_B = sValue

                            ElseIf sKey.Equals(INI_TWYLT_NOM_SPACING_EDGE) Then
                                nTwy_This_Nom_Spacing_Edge = Single.Parse(sValue)
                            ElseIf sKey.Equals(INI_TWYLT_NOM_SPACING_CL) Then
                                nTwy_This_Nom_Spacing_CL = Single.Parse(sValue)
                            ElseIf sKey.Equals(INI_TWYLT_MIN_SPACING_EDGE) Then
                                nTwy_This_Min_Spacing_Edge = Single.Parse(sValue)
                            ElseIf sKey.Equals(INI_TWYLT_MIN_SPACING_CL) Then
                                nTwy_This_Min_Spacing_CL = Single.Parse(sValue)
                            ElseIf sKey.Equals(INI_TWYLT_OFFSET_EDGE) Then
                                nTwy_This_Offset_Edge = Single.Parse(sValue)
                            ElseIf sKey.Equals(INI_TWYLT_OFFSET_CL) Then
                                nTwy_This_Offset_CL = Single.Parse(sValue)

                            ElseIf sKey.Equals(INI_TWYLT_INTENSITY) Then
                                nTwy_This_Intensity = CInt(sValue)
                            ElseIf sKey.Equals(INI_TWYLT_COMPLEXITY) Then
                                nTwy_This_Complexity = CInt(sValue)

                            ElseIf sKey.Equals(INI_TWYLT_DEG_TURN) Then
                                nTwy_This_Deg_Turn = Single.Parse(sValue) ' Minimum divergence to require a new segment
                            ElseIf sKey.Equals(INI_TWYLT_DEG_INTERVAL) Then
                                nTwy_This_Deg_Interval = CInt(sValue)   ' Degrees per arc (6=60 arcs per circle)
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' The first bad line stops the loop. Lines before it stay applied, lines after
                    ' it are not read, and the function returns False.
                    MsgBox("Invalid Library Folder initialization data - """ & sLine & """")
                    bError = True
                    Exit For
                End Try
            Next

        Else
            ' When neither file yields lines, the user gets this message and the function returns
            ' False. Fields are left as they were after ExtractParams.
            MsgBox("Can't read Project Data Folder")
            bError = True
        End If

        ' the View menu follows the view settings just read
        My.Forms.MainPanel.ShowViewTicks()

        ' True only when one of the files was read and every line in it parsed without an
        ' exception.
        Return Not bError

    End Function

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Save current settings, to default to at next program run.
    ' CALLED BY: MakeLibrary.Library_Make()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Sub SaveProjectINI(bNoDefault As Boolean)
        Dim ioFile As List(Of String)
        Dim sPath As String

        '-------------------------------------------------------------------------------------------------
        ' The same INI is used for both the Current Project as well as Library building starting points
        '-------------------------------------------------------------------------------------------------
        ioFile = New List(Of String)
        ' This is the same folder GetProjectINI reads from, built from sProject_ID.
        sPath = Application.StartupPath & "\Projects\" & sProject_ID
        ' If the project folder does not exist, nothing is written, no message is shown and
        ' Library.ini is left alone.
        If FolderExists(sPath, False) Then
            ioFile.Add(INI_AIRPORT_REF & "=" & sPath_Airport_Ref)
            ioFile.Add(INI_PROJECT_ICAO & "=" & sProject_ICAO)
            ioFile.Add(INI_SCENERY_FOLDER_PATH & "=" & MakeLibrary.sPath_SceneryFolder)
            ioFile.Add(INI_PCL_TRIGGER & "=" & sPCL_Trigger)
            ioFile.Add(INI_PCL_VALUE & "=" & sPCL_Value)
            ioFile.Add(INI_PCL_AUTO_OFF & "=" & MakeLibrary.sPCL_AutoOff)

            ' Boolean ToString gives "True" or "False", which CBool in GetProjectINI reads back.
            ioFile.Add(INI_AIRPORT_24HR & "=" & bAirport_24Hr.ToString)
            ioFile.Add(INI_AIRPORT_OPENS & "=" & MakeLibrary.sAirport_Opens.ToString)
            ioFile.Add(INI_AIRPORT_CLOSES & "=" & MakeLibrary.sAirport_Closes.ToString)
            ioFile.Add(INI_AIRPORT_UTC_OFFSET & "=" & MakeLibrary.sAirport_OffsetUTC.ToString)
            ' fFSVer is joined by implicit conversion with no ToString call. GetProjectINI reads
            ' it back with CInt.
            ioFile.Add(INI_LIBRARY_MAKE_FOR & "=" & MakeLibrary.fFSVer)
            ioFile.Add(INI_LIGHT_SOURCE & "=" & MakeLibrary.fLightSource.ToString)

            '...View options
            ioFile.Add(INI_VIEW_ZOOM & "=" & nZoom.ToString)
            ' Joining a Boolean to a string gives "True" or "False", which matches the
            ' case-insensitive "True" test on load.
            ioFile.Add(INI_VIEW_TAXIWAYS & "=" & bView_Links_Wide)
            ioFile.Add(INI_VIEW_CLOSED & "=" & bView_Links_Closed)
            ioFile.Add(INI_VIEW_BLANK & "=" & bView_Links_Blank)
            ioFile.Add(INI_VIEW_APRONS & "=" & bView_Aprons)
            ioFile.Add(INI_VIEW_PATHS & "=" & bView_TaxiPaths)
            ioFile.Add(INI_VIEW_NARROW & "=" & bView_Links_Narrow)
            ioFile.Add(INI_VIEW_VEHICLEPATHS & "=" & bView_VehiclePaths)

            ioFile.Add(INI_OPTION_NOPURGE & "=" & bOption_NoPurge)

            ' The equality test produces the Boolean that is written. k2M_Dist = 1 gives "Distance
            ' dimensions are metric=True", and any other factor gives False.
            ioFile.Add(INI_DIM_DIST_M & "=" & (k2M_Dist = 1))
            ioFile.Add(INI_DIM_ELEV_M & "=" & (k2M_Elev = 1.0))

            ' When bNoDefault is True every runway and taxiway light key is left out, so the next
            ' GetProjectINI does not set any of the This_ light fields from the file.
            If Not bNoDefault Then
                '...Runway Light defaults.  Only present if this project uses runways.
                ioFile.Add(INI_RWYLT_NOM_SPACING & "=" & nRwy_This_Nom_Spacing.ToString)
                ioFile.Add(INI_RWYLT_OFFSET_EDGE & "=" & nRwy_This_Offset_Edge.ToString)
                ioFile.Add(INI_RWYLT_COMPLEXITY & "=" & nRwy_This_Complexity.ToString)

                '...Taxiway Light defaults.  Only present if this project uses taxiways.
                ioFile.Add(INI_TWYLT_BASEMODEL_EDGE & "=" & sTwy_This_BaseModel_Edge)
                ioFile.Add(INI_TWYLT_BASEMODEL_CL & "=" & sTwy_This_BaseModel_CL)
                ioFile.Add(INI_TWYLT_COLOR_EDGE & "=" & sTwy_This_Color_Edge)
                ioFile.Add(INI_TWYLT_COLOR_CL_F & "=" & sTwy_This_Color_CL_F)
                ioFile.Add(INI_TWYLT_COLOR_CL_B & "=" & sTwy_This_Color_CL_B)

                ioFile.Add(INI_TWYLT_NOM_SPACING_EDGE & "=" & nTwy_This_Nom_Spacing_Edge.ToString)
                ioFile.Add(INI_TWYLT_NOM_SPACING_CL & "=" & nTwy_This_Nom_Spacing_CL.ToString)
                ioFile.Add(INI_TWYLT_MIN_SPACING_EDGE & "=" & nTwy_This_Min_Spacing_Edge.ToString)
                ioFile.Add(INI_TWYLT_MIN_SPACING_CL & "=" & nTwy_This_Min_Spacing_CL.ToString)
                ioFile.Add(INI_TWYLT_OFFSET_EDGE & "=" & nTwy_This_Offset_Edge.ToString)
                ioFile.Add(INI_TWYLT_OFFSET_CL & "=" & nTwy_This_Offset_CL.ToString)

                ioFile.Add(INI_TWYLT_INTENSITY & "=" & nTwy_This_Intensity.ToString)
                ioFile.Add(INI_TWYLT_COMPLEXITY & "=" & nTwy_This_Complexity.ToString)

                ioFile.Add(INI_TWYLT_DEG_TURN & "=" & nTwy_This_Deg_Turn.ToString) ' Minimum divergence to require a new segment
                ioFile.Add(INI_TWYLT_DEG_INTERVAL & "=" & nTwy_This_Deg_Interval.ToString)
            End If

            ' Project.ini is written first and Library.ini is deleted after it, so the next
            ' GetProjectINI finds the project's settings in Project.ini.
            WriteTextFile_List(sPath & "\Project.ini", ioFile, 0)
            DeleteFile(sPath & "\Library.ini", False)
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Convert a string of numerics to a Rectanble (See reverse)
    ' RETURNS:  Rectangle (as read)
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Function RectFromString(sRect As String) As Rectangle
        Dim aRect() As String, rect As Rectangle

        ' An empty string splits into a single element, which fails the count test below and
        ' yields the zero rectangle.
        aRect = Split(sRect, ",")
        ' Nothing on a Rectangle structure gives X, Y, Width and Height all zero, which is the
        ' result for any input that is not in four parts.
        rect = Nothing
        ' Exactly four parts are required: "1,2,3" or "1,2,3,4,5" both return the all-zero
        ' rectangle.
        If aRect.Count = 4 Then
            ' Each part is parsed on its own, and a bad part becomes 0 without affecting the
            ' others: "10,x,300,200" gives X=10, Y=0, Width=300, Height=200.
            Int32.TryParse(aRect(0), rect.X)
            Int32.TryParse(aRect(1), rect.Y)
            Int32.TryParse(aRect(2), rect.Width)
            Int32.TryParse(aRect(3), rect.Height)
        End If

        Return rect

    End Function

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Convert a Rectangle to a string of numerics (See reverse)
    ' RETURNS:  string, 4 numerics separated by commas
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Function StringFromRect(rect As Rectangle) As String
        ' Rectangle(100, 50, 800, 600) becomes "100,50,800,600", which RectFromString splits back
        ' into the same four values.
        Return rect.X.ToString & "," & rect.Y.ToString & "," & rect.Width.ToString & "," & rect.Height.ToString
    End Function
End Module
End Namespace
