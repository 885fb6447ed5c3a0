' Drives the approach-lighting dialog for one runway surface. Open stores the caller's strip lists
' and options in shared fields, finds the reference surface and its runway, shows the form modally
' and then refills the old-strip list. On load the form fills its pickers. InitStrip then clears
' the stored per-type strip references, picks the runway end to show, and loads each approach
' strip of that end into the controls through InitFields, or loads the runway's stock lighting
' through GetStock. The stored strips, fFlags and sThreshold_Extension form the baseline that
' OkToClose compares the controls against, so it can ask before edits are discarded. frmMe is set
' at the start of Open and cleared at its end, which gates resize handling.
Namespace SYRARIX
Partial Public Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The lists are passed ByRef, so the caller sees listStrips_Old after it is rebuilt at the
    ''' end. Every input is copied into shared fields before anything else runs, because Form_Load
    ''' and InitStrip read them during ShowDialog.
    ''' </summary>
    Friend Sub Open(ByRef listStrips_Old_ As List(Of Strip), ByRef listStrips_New_ As List(Of Strip), ByVal bGetStock_ As Boolean, ByVal iStripEdit_ As Integer)

        frmMe = New PlaceAppLights
        bGetStock = bGetStock_
        iStripEdit = iStripEdit_
        listStrips_Old = listStrips_Old_
        listStrips_New = listStrips_New_

        ' determine the surface to edit - either as passed, or taken from the selected strip
        '
        If iSurface_Selected >= 0 Then
            iSurfaceRef = iSurface_Selected
        Else
            ' The scan runs from the last surface down to the first, looking for the name that
            ' matches the selected strip's SurfaceRef. If nothing matches, the For loop leaves
            ' iSurfaceRef at -1, which triggers the message below.
            For iSurfaceRef = listSurfaces.Count - 1 To 0 Step -1
                If listSurfaces(iSurfaceRef).Name.Equals(listStrips_Data(iStrip_Selected).SurfaceRef) Then Exit For
            Next
        End If

        ' get the runway and surface details
        '
        If iSurfaceRef < 0 Then
            MsgBox("Unable to locate reference surface")
        Else
            ' The runway is the one indexed by the surface's first segment. The surface name is
            ' kept in sSurfaceRef so that strips can be matched here and in InitStrip.
            rwy = listRunways(listSurfaces(iSurfaceRef).Segments(0).Index)
            sSurfaceRef = listSurfaces(iSurfaceRef).Name

            ' ShowDialog blocks until the form closes, so the rebuild below sees the user's final
            ' end selection.
            ShowDialog()

            ' Unless only stock data was fetched, listStrips_Old is rebuilt with DeepCopy results
            ' of every approach strip on this surface whose end bit matches the checked radio
            ' button: bit 4 for the primary end, bit 8 for the secondary.
            If Not bGetStock Then
                listStrips_Old.Clear()
                For Each strip In listStrips
                    If strip.SurfaceRef.Equals(sSurfaceRef) AndAlso
                            IsAppStrip(strip) AndAlso
                            (((strip.Flags And 4) <> 0 And rbEnd_Pri.Checked) OrElse ((strip.Flags And 8) <> 0 And rbEnd_Sec.Checked)) Then
                        listStrips_Old.Add(strip.DeepCopy)
                    End If
                Next
            End If

        End If

        ' Clearing frmMe stops FormResized from calling ConfigureDialog once Open has returned.
        frmMe = Nothing

    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim bEndPri As Boolean
        Dim strip As New Strip

        Me.Text = "Approach Lighting - Runway " & listSurfaces(iSurfaceRef).Name

        rbEnd_Pri.Text = "Primary (" & rwy.Name_Pri & ")"
        rbEnd_Sec.Text = "Secondary (" & rwy.Name_Sec & ")"

        FillCB(cbConfig, {"None",
                          "Custom_ALS",
                          "Custom_Calvert",
                          "ALSF1",
                          "ALSF2",
                          "CALVERT",
                          "CALVERT2",
                          "LIAL (Canada)",
                          "MALS",
                          "MALSF",
                          "MALSR",
                          "ODALS",
                          "RAIL",
                          "REIL",
                          "SALS",
                          "SSALF",
                          "SSALS",
                          "SSALR"
                    }, 0, False)

        ' Threshold and strobe pickers are filled through GetModelNames. The centre line, crossbar
        ' and side bar pickers use GetModelNames_App_T with the Approach_T category.
        GetModelNames(cbThreshold_ModelName, {"Approach"}, False)
        GetModelNames_App_T(cbCtrLine_ModelName, {"Approach_T"})
        GetModelNames_App_T(cbCtrLine_0_300_ModelName, {"Approach_T"})
        GetModelNames_App_T(cbCtrLine_300_600_ModelName, {"Approach_T"})
        GetModelNames_App_T(cbCtrLine_600_900_ModelName, {"Approach_T"})

        GetModelNames_App_T(cbCross150_ModelName, {"Approach_T"})
        GetModelNames_App_T(cbCross300_ModelName, {"Approach_T"})
        GetModelNames_App_T(cbCross450_ModelName, {"Approach_T"})
        GetModelNames_App_T(cbCross600_ModelName, {"Approach_T"})
        GetModelNames_App_T(cbCross750_ModelName, {"Approach_T"})

        GetModelNames_App_T(cbSideBars_ModelName, {"Approach_T"})
        GetModelNames(cbStrobes_ModelName, {"Strobe", "Strobe_T"}, False)
        GetModelNames(cbStrobes_ModelName_REIL, {"Strobe"}, False)

        ' The end buttons and the configuration are cleared here. InitStrip then sets the real end
        ' and, through InitFields, the complexity taken from each strip's flags.
        rbEnd_Pri.Checked = False
        rbEnd_Sec.Checked = False
        cbComplexity.SelectedIndex = 2
        cbConfig.SelectedIndex = -1

        ' When an existing strip is being edited, its bit 4 chooses the end: set shows the primary
        ' end, clear shows the secondary. With no strip to edit, both are False and InitStrip
        ' chooses.
        If iStripEdit >= 0 Then
            bEndPri = (listStrips(iStripEdit).Flags And 4) <> 0
            InitStrip(bEndPri, Not bEndPri)
        Else
            InitStrip(False, False)
        End If
        ' In stock mode btnGo_Click is invoked directly with no sender, so the stock values just
        ' loaded are acted on without user input. Otherwise the layout is configured and the
        ' enabled state of the controls is updated.
        If bGetStock Then
            btnGo_Click(Nothing, Nothing)
        Else
            ConfigureDialog(False)
            EnableControls()
        End If

    End Sub

    Private Sub InitStrip(ByVal bPri As Boolean, ByVal bSec As Boolean)

        Dim strip As New Strip
        Dim listApp_Pri As New List(Of Strip)
        Dim listApp_Sec As New List(Of Strip)
        Dim listApp As List(Of Strip)

        ' A blank strip of Type 0 matches every group in InitFields, so this call resets all
        ' controls. In VB the Boolean k2M_Dist <> 1 is -1 when True, so And 16 yields 16, and bit
        ' 16 is set exactly when k2M_Dist is not 1.
        strip.Flags = 32 Or ((k2M_Dist <> 1) And 16) ' ft not m
        InitFields(strip)

        ' Every per-type reference is cleared, so types absent from the chosen end stay Nothing
        ' and OkToClose skips them.
        stripTDZone = Nothing
        stripThreshold = Nothing
        stripCtrline = Nothing
        stripCtrLine_0_300 = Nothing
        stripCtrLine_300_600 = Nothing
        stripCtrLine_600_900 = Nothing
        stripCrossBar_150 = Nothing
        stripCrossBar_300 = Nothing
        stripCrossBar_450 = Nothing
        stripCrossBar_600 = Nothing
        stripCrossBar_750 = Nothing
        stripSideBars = Nothing
        stripTermBars = Nothing
        stripWingBars = Nothing
        stripStrobes = Nothing

        ' separate the strips depending on which end
        '
        For Each strip In listStrips
            ' Only approach strips on this dialog's surface are split. Bit 4 set sends a strip to
            ' the primary list; anything else goes to the secondary list.
            If strip.SurfaceRef.Equals(sSurfaceRef) AndAlso IsAppStrip(strip) Then
                If (strip.Flags And 4) <> 0 Then listApp_Pri.Add(strip) Else listApp_Sec.Add(strip)
            End If
        Next

        ' we will normally have either a primary or secondary strip in the list for each strip type, but not both
        ' hence the decision of whether to show a primary or secondary end requires some thought
        '
        ' if the call does not specify an end, show primary if we have a primary strip, otherwise show secondary
        ' if there are no strips on either end, we will show the primary end by default
        '
        If Not (bPri Or bSec) Then
            ' Example: with no primary strips and two secondary ones, bPri = False Or False =
            ' False, so bSec becomes True. With no strips on either end, bPri is True.
            bPri = listApp_Pri.Count > 0 Or listApp_Sec.Count = 0
            If Not bPri Then bSec = True
        End If
        ' An empty end gets a placeholder Type 0 strip with Config "None". The loop below still
        ' runs once for it, and InitFields resets every group and sets the configuration box to
        ' None. The same instance can go into both lists.
        strip = New Strip
        strip.Config = "None"
        If listApp_Pri.Count = 0 Then listApp_Pri.Add(strip)
        If listApp_Sec.Count = 0 Then listApp_Sec.Add(strip)
        If bPri Then listApp = listApp_Pri Else listApp = listApp_Sec

        If bGetStock Then
            GetStock(bPri)
        Else

            bAbort = False

            ' Strips are loaded in list order. Each one stores its reference by Type and fills its
            ' controls, and fFlags ends up holding the flags of the last strip processed.
            For Each strip In listApp
                Try

                    cbConfig.Text = strip.Config

                    ' Type codes 30 to 45 map to the stored references that OkToClose later
                    ' compares. A type with no case here is not stored.
                    Select Case strip.Type
                        Case 30 : stripTDZone = strip
                        Case 31 : stripThreshold = strip
                        Case 32 : stripCtrline = strip
                        Case 33 : stripCtrLine_0_300 = strip
                        Case 34 : stripCtrLine_300_600 = strip
                        Case 35 : stripCtrLine_600_900 = strip
                        Case 36 : stripCrossBar_150 = strip
                        Case 37 : stripCrossBar_300 = strip
                        Case 38 : stripCrossBar_450 = strip
                        Case 39 : stripCrossBar_600 = strip
                        Case 40 : stripCrossBar_750 = strip
                        Case 42 : stripSideBars = strip
                        Case 43 : stripTermBars = strip
                        Case 44 : stripWingBars = strip
                        Case 45 : stripStrobes = strip
                    End Select

                    InitFields(strip)

                    fFlags = strip.Flags

                Catch e As Exception

                    ' An exception while loading reaches here; one example is Single.Parse failing
                    ' on a non-numeric threshold length in InitFields. The message names the strip
                    ' type, the controls are reset with a blank strip, and loading stops.
                    MsgBox("The placement data for the " & aStripType(strip.Type) & " (Type " & strip.Type.ToString & ") is invalid.")
                    Dim s As New Strip
                    InitFields(s)
                    bAbort = True
                    Exit For
                End Try
            Next
        End If

        ' A failed load closes the form. Closing still runs through Form_Closing and OkToClose.
        If bAbort Then Me.Close()

        ' Bit 32 is forced on in fFlags, matching the bit set on the blank strip above.
        fFlags = fFlags Or 32

        rbEnd_Pri.Checked = bPri
        rbEnd_Sec.Checked = bSec

        ' The low two bits of fFlags select the intensity: 1 is low, 2 medium and 3 high, while 0
        ' leaves all three unchecked. Example: flags &H123 And 3 gives 3, which checks high.
        rbIntensity_Lo.Checked = (fFlags And 3) = 1
        rbIntensity_Med.Checked = (fFlags And 3) = 2
        rbIntensity_Hi.Checked = (fFlags And 3) = 3

    End Sub

    ''' <summary>
    ''' Loads the runway's own approach-lighting description for one end into the controls instead
    ''' of strip data. Nothing is changed when the runway has no data for that end.
    ''' </summary>
    Private Sub GetStock(ByVal bPri As Boolean)

        Dim appLights As ApproachLights

        If bPri Then appLights = rwy.Approach_Pri Else appLights = rwy.Approach_Sec

        If appLights IsNot Nothing Then

            Dim sType As String = ""

            cbConfig.SelectedIndex = -1

            ' System values 1 to 14 are looked up in aAppLightSystem. Otherwise REIL, then the
            ' touchdown flag, decide the name; with none of these the box gets an empty name. For
            ' touchdown, k2M_Dist = 1 gives Custom_Calvert and any other value gives Custom_ALS.
            If appLights.System > 0 And appLights.System <= 14 Then
                sType = aAppLightSystem(appLights.System)
            ElseIf appLights.REIL Then
                sType = "REIL"
            ElseIf appLights.Touchdown Then
                If k2M_Dist = 1 Then
                    sType = "Custom_Calvert"
                Else
                    sType = "Custom_ALS"
                End If
            End If

            cbConfig.Text = sType
            chkThreshold.Checked = appLights.EndLights
            ' Strobes are ticked when the runway has any strobe towers or REIL. The tower count is
            ' copied as text even when it is zero.
            chkStrobes.Checked = appLights.Strobes > 0 Or appLights.REIL
            tbStrobes_Qty_Towers.Text = appLights.Strobes.ToString
            chkStrobes_REIL.Checked = appLights.REIL
        End If
    End Sub

    ''' <summary>
    ''' Copies one strip into the controls of its group. Each block runs when Type matches its code
    ''' or is 0, so a Type 0 strip writes every group with its check box cleared; this is how the
    ''' form is reset. Distances pass through FormatNumericString_Dist, while counts and model names
    ''' are copied as text.
    ''' </summary>
    Private Sub InitFields(ByRef strip As Strip)

        Dim dRwy_Width As Double
        Dim sThresholdExtension As String

        cbConfig.Text = strip.Config
        ' Complexity is stored in bits 8 to 10 as a 1-based value. Flags &H300 give 3, so index 2;
        ' a zero field gives index -1, which clears the selection.
        cbComplexity.SelectedIndex = ((strip.Flags And &H700) >> 8) - 1

        If strip.Type = 0 OrElse strip.Type = 30 Then
            chkTDZone.Checked = (strip.Type <> 0)
            tbTDZone_Length.Text = FormatNumericString_Dist(strip.Length)
            tbTDZone_Offset_FromCL.Text = FormatNumericString_Dist(strip.Offset_FromCL)
            tbTDZone_Spacing_Towers.Text = FormatNumericString_Dist(strip.Spacing_Towers)
            tbTDZone_Qty_Lights.Text = strip.Qty_Lights
            tbTDZone_Spacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
            cbTDZone_ModelName.Text = strip.ModelName
        End If

        If strip.Type = 0 OrElse strip.Type = 31 Then
            chkThreshold.Checked = (strip.Type <> 0)

            ' Length holds the full threshold bar length, and the box shows the part beyond each
            ' runway edge. With bit 16 set, the runway width is converted to feet first. Example:
            ' length 200 on a 45 m runway gives (200 - 147.64) / 2 = 26.18.
            If strip.Length <> "" Then
                dRwy_Width = rwy.Width
                If (strip.Flags And 16) <> 0 Then dRwy_Width *= 3.28083 ' metres to ft
                sThresholdExtension = ((Single.Parse(strip.Length) - dRwy_Width) / 2).ToString("#.##")
                tbThreshold_Extension.Text = sThresholdExtension
            Else
                tbThreshold_Extension.Text = ""
            End If
            ' The text shown is remembered so that OkToClose can compare the derived extension as
            ' a string instead of recomputing it.
            sThreshold_Extension = tbThreshold_Extension.Text

            tbThreshold_Offset_FromEnd.Text = FormatNumericString_Dist(strip.Offset_FromEnd)
            tbThreshold_Spacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
            cbThreshold_ModelName.Text = strip.ModelName
            ' Threshold options come from single bits: &H10000 drives chkThreshold_Cntr and
            ' &H2000000 drives chkNoSurface.
            chkThreshold_Cntr.Checked = (strip.Flags And &H10000) <> 0
            chkNoSurface.Checked = (strip.Flags And &H2000000) <> 0
        End If

        If strip.Type = 0 OrElse strip.Type = 32 Then
            chkCtrLine.Checked = (strip.Type <> 0)
            tbCtrLine_Length.Text = FormatNumericString_Dist(strip.Length)
            tbCtrLine_Spacing_Towers.Text = FormatNumericString_Dist(strip.Spacing_Towers)
            tbCtrline_Qty_Lights.Text = strip.Qty_Lights
            tbCtrLine_Spacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
            cbCtrLine_ModelName.Text = strip.ModelName
        End If

        ' Types 33 to 35 are the segmented centre line that OkToClose compares when bCalvert is
        ' set. They share chkCtrLine with type 32, so any loaded centre line strip ticks it.
        If strip.Type = 0 OrElse strip.Type = 33 Then
            chkCtrLine.Checked = (strip.Type <> 0)
            tbCtrLine_0_300_Qty_Lights.Text = strip.Qty_Lights
            tbCtrLine_0_300_Spacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
            cbCtrLine_0_300_ModelName.Text = strip.ModelName
        End If

        If strip.Type = 0 OrElse strip.Type = 34 Then
            chkCtrLine.Checked = (strip.Type <> 0)
            tbCtrLine_300_600_Qty_Lights.Text = strip.Qty_Lights
            tbCtrLine_300_600_Spacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
            cbCtrLine_300_600_ModelName.Text = strip.ModelName
        End If

        If strip.Type = 0 OrElse strip.Type = 35 Then
            chkCtrLine.Checked = (strip.Type <> 0)
            tbCtrLine_600_900_Qty_Lights.Text = strip.Qty_Lights
            tbCtrLine_600_900_Spacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
            cbCtrLine_600_900_ModelName.Text = strip.ModelName
        End If

        ' Each of the five crossbars fills its own row through InitCrossBar and also ticks the
        ' shared chkCrossBars.
        If strip.Type = 0 OrElse strip.Type = 36 Then
            chkCrossBars.Checked = (strip.Type <> 0)
            InitCrossBar(chkCross150, tbCross150_Offset_fromEnd, tbCross150_Width, tbCross150_Offset_FromCL, tbCross150_Qty_Towers, tbCross150_Qty_Lights, tbCross150_Spacing_Lights, cbCross150_ModelName, strip)
        End If

        If strip.Type = 0 OrElse strip.Type = 37 Then
            chkCrossBars.Checked = (strip.Type <> 0)
            InitCrossBar(chkCross300, tbCross300_Offset_fromEnd, tbCross300_Width, tbCross300_Offset_FromCL, tbCross300_Qty_Towers, tbCross300_Qty_Lights, tbCross300_Spacing_Lights, cbCross300_ModelName, strip)
        End If

        If strip.Type = 0 OrElse strip.Type = 38 Then
            chkCrossBars.Checked = (strip.Type <> 0)
            InitCrossBar(chkCross450, tbCross450_Offset_fromEnd, tbCross450_Width, tbCross450_Offset_FromCL, tbCross450_Qty_Towers, tbCross450_Qty_Lights, tbCross450_Spacing_Lights, cbCross450_ModelName, strip)
        End If

        If strip.Type = 0 OrElse strip.Type = 39 Then
            chkCrossBars.Checked = (strip.Type <> 0)
            InitCrossBar(chkCross600, tbCross600_Offset_fromEnd, tbCross600_Width, tbCross600_Offset_FromCL, tbCross600_Qty_Towers, tbCross600_Qty_Lights, tbCross600_Spacing_Lights, cbCross600_ModelName, strip)
        End If

        If strip.Type = 0 OrElse strip.Type = 40 Then
            chkCrossBars.Checked = (strip.Type <> 0)
            InitCrossBar(chkCross750, tbCross750_Offset_fromEnd, tbCross750_Width, tbCross750_Offset_FromCL, tbCross750_Qty_Towers, tbCross750_Qty_Lights, tbCross750_Spacing_Lights, cbCross750_ModelName, strip)
        End If

        ' Types 42 and 43 share one set of controls, and the Type picks the radio button. Bit
        ' &H20000 selects the 300 length over 150, and bit &H80000 ticks the wing bar option.
        If strip.Type = 0 OrElse strip.Type = 43 OrElse strip.Type = 42 Then
            chkTermBars.Checked = (strip.Type <> 0)
            rbTerm_Sidebars.Checked = (strip.Type = 42)
            rbTerm_TermBar.Checked = (strip.Type = 43)
            rbSideBars_Length_150.Checked = (strip.Flags And &H20000) = 0
            rbSideBars_Length_300.Checked = Not rbSideBars_Length_150.Checked
            chkTerm_WingBar.Checked = (strip.Flags And &H80000) <> 0
            tbSideBars_Offset_FromCL.Text = FormatNumericString_Dist(strip.Offset_FromCL)
            tbSideBars_Qty_Lights.Text = strip.Qty_Lights
            tbSideBars_Spacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
            cbSideBars_ModelName.Text = strip.ModelName
        End If

        If strip.Type = 0 OrElse strip.Type = 45 Then
            chkStrobes.Checked = (strip.Type <> 0)
            ' The seed is stored zero-based in bits 21 to 23 and shown 1-based, so it ranges from
            ' 1 to 8. Example: flags &H400000 give 2 + 1 = 3.
            udStrobes_Seed.Value = ((strip.Flags And &HE00000) >> 21) + 1
            tbStrobes_Qty_Towers.Text = strip.Qty_Towers
            tbStrobes_Offset_FromEnd.Text = FormatNumericString_Dist(strip.Offset_FromEnd)
            tbStrobes_Spacing_Towers.Text = FormatNumericString_Dist(strip.Spacing_Towers)
            cbStrobes_ModelName.Text = strip.ModelName
            ' Bit &H100000 ticks the REIL option. The REIL offsets and model are loaded whether or
            ' not the bit is set.
            chkStrobes_REIL.Checked = (strip.Flags And &H100000) <> 0
            tbStrobes_Offset_FromEdge_REIL.Text = FormatNumericString_Dist(strip.Offset_FromEdge_REIL)
            tbStrobes_Offset_FromEnd_REIL.Text = FormatNumericString_Dist(strip.Offset_FromEnd_REIL)
            cbStrobes_ModelName_REIL.Text = strip.ModelName_REIL
        End If

    End Sub

    ''' <summary>
    ''' Fills one crossbar row. The row's width box receives the strip's Length, and the row check
    ''' box is ticked for any strip whose Type is not 0.
    ''' </summary>
    Private Sub InitCrossBar(ByRef chk As CheckBox,
                             ByRef tbOffset_FromEnd As TextBox,
                             ByRef tbLength As TextBox,
                             ByRef tbOffset_FromCL As TextBox,
                             ByRef tbQty_Towers As TextBox,
                             ByRef tbQty_Lights As TextBox,
                             ByRef tbSpacing_Lights As TextBox,
                             ByRef cbModelName As ComboBox,
                             ByRef strip As Strip)

        chk.Checked = (strip.Type <> 0)
        tbOffset_FromEnd.Text = FormatNumericString_Dist(strip.Offset_FromEnd)
        tbLength.Text = FormatNumericString_Dist(strip.Length)
        tbOffset_FromCL.Text = FormatNumericString_Dist(strip.Offset_FromCL)
        tbQty_Towers.Text = strip.Qty_Towers
        tbQty_Lights.Text = strip.Qty_Lights
        tbSpacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
        cbModelName.Text = strip.ModelName
    End Sub

    ''' <summary>
    ''' Cancelling the event keeps the form open when the user declines to discard changes.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Not OkToClose() Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Compares each stored strip with its controls: distances through DistValueUnchanged, counts
    ''' and model names by exact text equality. With no centre line strip loaded it returns True at
    ''' once. When everything matches it returns True without a prompt; any difference leads to
    ''' CheckFailed, where the user must confirm.
    ''' </summary>
    Friend Function OkToClose() As Boolean

        If stripCtrline IsNot Nothing Then
            ' Bits 4 and 8 are masked out by &HFFFFFFF3, so switching ends alone does not count as
            ' a change. Any other flag difference skips the field checks and goes straight to the
            ' prompt.
            If ((stripCtrline.Flags Xor fFlags) And &HFFFFFFF3) = 0 Then
                ' Each group counts as unchanged when its box is unticked or no strip of that type
                ' was loaded.
                If Not chkTDZone.Checked OrElse
                        stripTDZone Is Nothing OrElse
                        (DistValueUnchanged(stripTDZone.Length, tbTDZone_Length) AndAlso
                         DistValueUnchanged(stripTDZone.Offset_FromCL, tbTDZone_Offset_FromCL) AndAlso
                         DistValueUnchanged(stripTDZone.Spacing_Towers, tbTDZone_Spacing_Towers) AndAlso
                         stripTDZone.Qty_Lights.Equals(tbTDZone_Qty_Lights.Text) AndAlso
                         DistValueUnchanged(stripTDZone.Spacing_Lights, tbTDZone_Spacing_Lights) AndAlso
                         stripTDZone.ModelName.Equals(cbTDZone_ModelName.Text)) Then
                    If Not chkThreshold.Checked OrElse
                            stripThreshold Is Nothing OrElse
                            (sThreshold_Extension.Equals(tbThreshold_Extension.Text) AndAlso
                                DistValueUnchanged(stripThreshold.Spacing_Lights, tbThreshold_Spacing_Lights) AndAlso
                                DistValueUnchanged(stripThreshold.Offset_FromEnd, tbThreshold_Offset_FromEnd) AndAlso
                                stripThreshold.ModelName.Equals(cbThreshold_ModelName.Text)) Then
                        ' When bCalvert is set, the three centre line segments are compared, each
                        ' skipped when absent. Otherwise the single centre line strip is compared.
                        If Not chkCtrLine.Checked OrElse
                                stripCtrline Is Nothing OrElse
                                ((bCalvert AndAlso ((stripCtrLine_0_300 Is Nothing OrElse (stripCtrLine_0_300.Qty_Lights.Equals(tbCtrLine_0_300_Qty_Lights.Text) AndAlso
                                                                                           DistValueUnchanged(stripCtrLine_0_300.Spacing_Lights, tbCtrLine_0_300_Spacing_Lights) AndAlso
                                                                                           stripCtrLine_0_300.ModelName.Equals(cbCtrLine_0_300_ModelName.Text))) AndAlso
                                                                      (stripCtrLine_300_600 Is Nothing OrElse (stripCtrLine_300_600.Qty_Lights.Equals(tbCtrLine_300_600_Qty_Lights.Text) AndAlso
                                                                                                                DistValueUnchanged(stripCtrLine_300_600.Spacing_Lights, tbCtrLine_300_600_Spacing_Lights) AndAlso
                                                                                                                stripCtrLine_300_600.ModelName.Equals(cbCtrLine_300_600_ModelName.Text))) AndAlso
                                                                      (stripCtrLine_600_900 Is Nothing OrElse (stripCtrLine_600_900.Qty_Lights.Equals(tbCtrLine_600_900_Qty_Lights.Text) AndAlso
                                                                                                               DistValueUnchanged(stripCtrLine_600_900.Spacing_Lights, tbCtrLine_600_900_Spacing_Lights) AndAlso
                                                                                                               stripCtrLine_600_900.ModelName.Equals(cbCtrLine_600_900_ModelName.Text)))) OrElse
                                 (Not bCalvert AndAlso
                                    (stripCtrline Is Nothing OrElse
                                     (DistValueUnchanged(stripCtrline.Length, tbCtrLine_Length) AndAlso
                                      DistValueUnchanged(stripCtrline.Spacing_Towers, tbCtrLine_Spacing_Towers) AndAlso
                                      stripCtrline.Qty_Lights.Equals(tbCtrline_Qty_Lights.Text) AndAlso
                                      DistValueUnchanged(stripCtrline.Spacing_Lights, tbCtrLine_Spacing_Lights) AndAlso
                                      stripCtrline.ModelName.Equals(cbCtrLine_ModelName.Text)))))) Then
                            ' A crossbar is checked only if its strip was loaded. GoTo CheckFailed
                            ' leaves the nested tests at the first changed row.
                            If stripCrossBar_150 IsNot Nothing Then
                                If Not CheckCrossbar_OK(chkCross150, tbCross150_Offset_fromEnd, tbCross150_Width, tbCross150_Offset_FromCL, tbCross150_Qty_Lights, tbCross150_Spacing_Lights, cbCross150_ModelName, stripCrossBar_150) Then GoTo CheckFailed
                            End If
                            If stripCrossBar_300 IsNot Nothing Then
                                If Not CheckCrossbar_OK(chkCross300, tbCross300_Offset_fromEnd, tbCross300_Width, tbCross300_Offset_FromCL, tbCross300_Qty_Lights, tbCross300_Spacing_Lights, cbCross300_ModelName, stripCrossBar_300) Then GoTo CheckFailed
                            End If
                            If stripCrossBar_450 IsNot Nothing Then
                                If Not CheckCrossbar_OK(chkCross450, tbCross450_Offset_fromEnd, tbCross450_Width, tbCross450_Offset_FromCL, tbCross450_Qty_Lights, tbCross450_Spacing_Lights, cbCross450_ModelName, stripCrossBar_450) Then GoTo CheckFailed
                            End If
                            If stripCrossBar_600 IsNot Nothing Then
                                If Not CheckCrossbar_OK(chkCross600, tbCross600_Offset_fromEnd, tbCross600_Width, tbCross600_Offset_FromCL, tbCross600_Qty_Lights, tbCross600_Spacing_Lights, cbCross600_ModelName, stripCrossBar_600) Then GoTo CheckFailed
                            End If
                            If stripCrossBar_750 IsNot Nothing Then
                                If Not CheckCrossbar_OK(chkCross750, tbCross750_Offset_fromEnd, tbCross750_Width, tbCross750_Offset_FromCL, tbCross750_Qty_Lights, tbCross750_Spacing_Lights, cbCross750_ModelName, stripCrossBar_750) Then GoTo CheckFailed
                            End If


                            ' The side bar group and then the strobe group, including the REIL
                            ' fields, must also match before True is returned.
                            If Not chkTermBars.Checked OrElse
                                       stripSideBars Is Nothing OrElse
                                       (DistValueUnchanged(stripSideBars.Offset_FromCL, tbSideBars_Offset_FromCL) AndAlso
                                        stripSideBars.Qty_Lights.Equals(tbSideBars_Qty_Lights.Text) AndAlso
                                        DistValueUnchanged(stripSideBars.Spacing_Lights, tbSideBars_Spacing_Lights) AndAlso
                                        stripSideBars.ModelName.Equals(cbSideBars_ModelName.Text)) Then

                                If Not chkStrobes.Checked OrElse
                                        stripStrobes Is Nothing OrElse
                                        (stripStrobes.Qty_Towers.Equals(tbStrobes_Qty_Towers.Text) AndAlso
                                            DistValueUnchanged(stripStrobes.Offset_FromEnd, tbStrobes_Offset_FromEnd) AndAlso
                                            DistValueUnchanged(stripStrobes.Spacing_Towers, tbStrobes_Spacing_Towers) AndAlso
                                            stripStrobes.ModelName.Equals(cbStrobes_ModelName.Text) AndAlso
                                            DistValueUnchanged(stripStrobes.Offset_FromEdge_REIL, tbStrobes_Offset_FromEdge_REIL) AndAlso
                                            DistValueUnchanged(stripStrobes.Offset_FromEnd_REIL, tbStrobes_Offset_FromEnd_REIL) AndAlso
                                            stripStrobes.ModelName_REIL.Equals(cbStrobes_ModelName_REIL.Text)) Then
                                    OkToClose = True
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                End If
            End If

' Reached on any difference. OK allows the close and discards the edits; Cancel keeps the form
' open.
CheckFailed:

            OkToClose = MsgBox("You have unsaved changes. Close anyway?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok
            Exit Function

        End If

        ' Without a loaded centre line strip there is no baseline to compare against, so closing
        ' proceeds.
        OkToClose = True

    End Function

    ''' <summary>
    ''' An unticked row counts as unchanged; otherwise every compared field must match. Text
    ''' comparisons are exact, so "5" and "05" count as different.
    ''' </summary>
    Private Function CheckCrossbar_OK(ByRef chk As CheckBox,
                                      ByRef tbOffset_FromEnd As TextBox,
                                      ByRef tbLength As TextBox,
                                      ByRef tbOffset_FromCL As TextBox,
                                      ByRef tbQty_Lights As TextBox,
                                      ByRef tbSpacing_Lights As TextBox,
                                      ByRef cbModelName As ComboBox,
                                      ByRef strip As Strip) As Boolean

        Return If(Not chk.Checked, True,
         (DistValueUnchanged(strip.Offset_FromEnd, tbOffset_FromEnd) AndAlso
          DistValueUnchanged(strip.Length, tbLength) AndAlso
          tbQty_Lights.Text.Equals(strip.Qty_Lights) AndAlso
          DistValueUnchanged(strip.Spacing_Lights, tbSpacing_Lights) AndAlso
          DistValueUnchanged(strip.Offset_FromCL, tbOffset_FromCL) AndAlso
          cbModelName.Text.Equals(strip.ModelName)))

    End Function

    Private Sub FormResized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' ConfigureDialog(True) runs on resize only while Open is active, that is, between frmMe
        ' being set and cleared.
        If frmMe IsNot Nothing Then ConfigureDialog(True)
    End Sub

End Class
End Namespace
