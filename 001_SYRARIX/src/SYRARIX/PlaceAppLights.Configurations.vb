Imports FSUIPC
Imports System.Math

Namespace SYRARIX
Partial Public Class PlaceAppLights
    Inherits Form

    ''' <summary>
    ''' Lays out one crossbar input row at height y, centred in a dialog of the given width. Every
    ''' size and gap is a multiple of FontHeight, so the row scales with the dialog font.
    ''' </summary>
    Private Sub CrossbarFields(width As Integer, y As Integer, ByRef chkOn As CheckBox, ByRef tbDist As TextBox, ByRef tbWidth As TextBox, ByRef tbOffset As TextBox, ByRef tbQty_Towers As TextBox, ByRef tbQty_Lights As TextBox, ByRef tbSpacing As TextBox, ByRef cbModelName As ComboBox)
        ' Distance and width boxes get four font heights and the quantity boxes two. The centring
        ' margin below counts on these fixed sizes.
        tbDist.Width = FontHeight * 4                                    'skinny the fields
        tbWidth.Width = FontHeight * 4
        tbOffset.Width = FontHeight * 4
        tbQty_Towers.Width = FontHeight * 2
        tbQty_Lights.Width = FontHeight * 2
        tbSpacing.Width = FontHeight * 4

        cbModelName.Width = FontHeight * 12

        ' The row is taken to be 46 font heights wide. If width is less than that, x goes negative
        ' and the row starts past the left edge.
        Dim x As Integer = (width - FontHeight * 46) \ 2                 'left margin that centers the row of fields
        ' Centres the checkbox vertically against the text boxes, because a checkbox is usually
        ' shorter than a text box.
        chkOn.Location = New Point(x, y + (tbWidth.Height - chkOn.Height) \ 2)    'x uses the current value
        x += chkCross300.Width + FontHeight
        ' The distance box only appears for custom layouts. When it is hidden its slot is not
        ' reserved, so the later fields move left, but the margin is not recomputed.
        If bCustom Then
            tbDist.Visible = True
            tbDist.Location = New Point(x, y)                                'current value of x is ok for the first field
            x += tbDist.Width + FontHeight * 2
        Else
            tbDist.Visible = False
        End If
        tbWidth.Location = New Point(x, y)
        x += tbWidth.Width + FontHeight * 2
        tbOffset.Location = New Point(x, y)
        x += tbOffset.Width + FontHeight * 2
        tbQty_Towers.Location = New Point(x, y)
        x += tbQty_Towers.Width + FontHeight * 2

        tbQty_Lights.Location = New Point(x, y)
        x += tbQty_Lights.Width + FontHeight * 2
        tbSpacing.Location = New Point(x, y)
        x += tbSpacing.Width + FontHeight * 2
        cbModelName.Location = New Point(x, y)
    End Sub

#Region "UI"

    ''' <summary>
    ''' Rebuilds every lighting field from the selected standard for the runway behind iSurfaceRef.
    ''' The values are typed in the configuration's own units, and the display units are switched to
    ''' match afterwards.
    ''' </summary>
    Private Sub cbConfig_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbConfig.SelectedIndexChanged
        Dim oRandom As New Random                                           'allocate a random seeder
        Dim bImperial As Boolean = False
        Dim rwy As Runway
        Dim sStrip As New [Strip]

        ' Imperial is the default. Only Custom_Calvert, CALVERT, CALVERT2 and SALS switch to
        ' metric.
        bImperial = True
        bCalvert = False
        bCustom = False
        ' All three intensity buttons are cleared, so the only one left checked is the one the
        ' chosen case sets.
        rbIntensity_Lo.Checked = False
        rbIntensity_Med.Checked = False
        rbIntensity_Hi.Checked = False

        ' Runs before the selection check, so clearing the choice still leaves a blank form.
        InitFields(sStrip)      'zero out all the fields

        ' Leaving here skips the runway lookup, so an empty selection never touches listRunways.
        If cbConfig.SelectedIndex < 0 Then Exit Sub       'not corresponding to a valid choice  +++++ BAIL OUT  +++++

        ' The runway is taken from the first segment of the current surface. Its Width and Length
        ' drive the derived values below.
        rwy = listRunways(listSurfaces(iSurfaceRef).Segments(0).Index)
        Dim sConfig As String = cbConfig.Items(cbConfig.SelectedIndex).ToString    'get the string it represents
        tbThreshold_Offset_FromEnd.Text = "0"       'we aren't allowing it to determine automatic offset anymore
        ' Two passes: first the chosen configuration, then "REIL". This puts REIL values on top of
        ' every layout.
        Dim iPhase As Integer = 1
        Do

            Select Case sConfig
                Case "Custom_ALS"       'values asigned to all fields (except strobe) that have been chosen to reflect a basic ALS system
                    bImperial = True
                    bCustom = True                                              'we are creating a custom environment
                    rbEnd_Pri.Checked = True                                    'all work will be on the primary runway
                    rbIntensity_Med.Checked = True                              'set intensity to Medium
                    tbCtrLine_Length.Text = "2400"                              'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "200"                       'set the centerline spacing to 200'
                    tbCtrLine_Spacing_Lights.Text = "3.375"                     'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "5"                             'five lights per tower

                Case "Custom_Calvert"       'values asigned to all centerline fields that have been chosen to reflect a Calvert centerline configuration
                    bImperial = False
                    bCustom = True                                              'we are creating a custom environment
                    bCalvert = True                                             'with a Calvert capable configuration
                    rbEnd_Pri.Checked = True                                    'all work will be on the primary runway
                    rbIntensity_Med.Checked = True                              'set intensity to Medium
                    tbCtrLine_Length.Text = "750"                               'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "60"                        'set the centerline spacing
                    tbCtrLine_Spacing_Lights.Text = "1"                         'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "5"                             'five lights per tower

                Case "ALSF1"            'derived from UK airfield lighting references
                    rbIntensity_Hi.Checked = True                               'set intensity to high
                    Dim iNumTowers As Integer = Ceiling((rwy.Width + 10) / 10)
                    tbThreshold_Extension.Text = "45"                           'inboard end overlaps into the overrun
                    tbThreshold_Spacing_Lights.Text = "10.0"
                    chkThreshold_Cntr.Checked = False
                    chkThreshold.Checked = False
                    cbThreshold_ModelName.Text = "Approach"
                    tbCtrLine_Length.Text = "2400"                              'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "100"                       'set the centerline spacing to 100'
                    tbCtrLine_Spacing_Lights.Text = "3.375"                     'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "5"                             'five lights per tower
                    chkCtrLine.Checked = True
                    cbCtrLine_ModelName.Text = "Approach_T"
                    tbSideBars_Offset_FromCL.Text = "25"
                    tbSideBars_Qty_Lights.Text = "3"                            'three lights per bar
                    tbSideBars_Spacing_Lights.Text = "5"
                    cbSideBars_ModelName.Text = "Approach_T"
                    tbCross300_Width.Text = "13.5"
                    tbCross300_Offset_FromCL.Text = "25"
                    tbCross300_Qty_Towers.Text = "1"                            'one tower at the center
                    tbCross300_Qty_Lights.Text = "5"                            'five lights
                    tbCross300_Spacing_Lights.Text = "3.375"
                    chkCross300.Checked = True
                    cbCross300_ModelName.Text = "Approach_T"
                    ' Random.Next has an exclusive upper bound, so the seed falls between 1 and 7.
                    udStrobes_Seed.Value = oRandom.Next(1, 8)                    'make up a random seed for this instance
                    tbStrobes_Qty_Towers.Text = "15"                            '15 strobes
                    tbStrobes_Spacing_Towers.Text = "100"                            '100 apart
                    tbStrobes_Offset_FromEnd.Text = "1000"                            '1000 ft from the threshold
                    chkStrobes.Checked = False
                    cbStrobes_ModelName.Text = "Strobe_T (Uni)"

                Case "ALSF2"
                    rbIntensity_Hi.Checked = True
                    tbTDZone_Offset_FromCL.Text = "40"
                    tbTDZone_Spacing_Towers.Text = "200"
                    tbTDZone_Spacing_Lights.Text = "5"
                    tbTDZone_Qty_Lights.Text = "3"
                    cbTDZone_ModelName.Text = "Approach_T"
                    chkTDZone.Checked = True
                    Dim iNumTowers As Integer = Ceiling((rwy.Width + 90) / 5)        'has to be odd
                    If iNumTowers Mod 2 = 0 Then iNumTowers += 1
                    tbThreshold_Extension.Text = "45"
                    tbThreshold_Spacing_Lights.Text = "5.0"
                    chkThreshold_Cntr.Checked = True
                    chkThreshold.Checked = True
                    cbThreshold_ModelName.Text = "Approach"
                    tbCtrLine_Length.Text = "2400"                              'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "100"                       'set the centerline spacing to 100'
                    tbCtrLine_Spacing_Lights.Text = "3.375"                     'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "5"                             'five lights per tower
                    chkCtrLine.Checked = True
                    cbCtrLine_ModelName.Text = "Approach_T"
                    chkTermBars.Checked = True
                    rbTerm_Sidebars.Checked = True
                    rbSideBars_Length_300.Checked = True
                    tbSideBars_Offset_FromCL.Text = "40"
                    tbSideBars_Qty_Lights.Text = "3"                            'three lights per bar
                    tbSideBars_Spacing_Lights.Text = "5"
                    cbSideBars_ModelName.Text = "Approach_T"
                    tbCross150_Width.Text = "15"
                    tbCross150_Offset_FromCL.Text = "15"
                    tbCross150_Qty_Towers.Text = "1"                            'one tower at the center
                    tbCross150_Qty_Lights.Text = "4"                            'four lights
                    tbCross150_Spacing_Lights.Text = "5"
                    chkCross150.Checked = True
                    cbCross150_ModelName.Text = "Approach_T"
                    tbCross300_Width.Text = "35"
                    tbCross300_Offset_FromCL.Text = "15"
                    tbCross300_Qty_Towers.Text = "2"                            'two towers
                    tbCross300_Qty_Lights.Text = "4"                            'four lights
                    tbCross300_Spacing_Lights.Text = "5"
                    chkCross300.Checked = True
                    cbCross300_ModelName.Text = "Approach_T"
                    udStrobes_Seed.Value = oRandom.Next(1, 8)                    'make up a random seed for this instance
                    tbStrobes_Qty_Towers.Text = "15"                            '15 strobes
                    tbStrobes_Spacing_Towers.Text = "100"                            '100 apart
                    tbStrobes_Offset_FromEnd.Text = "1000"                            '1000 ft from the threshold
                    chkStrobes.Checked = True
                    cbStrobes_ModelName.Text = "Strobe_T (Uni)"

                ' CALVERT2 is CALVERT plus touchdown zone, side bars, a threshold bar and strobes.
                ' Shared fields follow the inner If blocks.
                Case "CALVERT", "CALVERT2"
                    bImperial = False
                    bCalvert = True
                    rbIntensity_Hi.Checked = True
                    If sConfig.Equals("CALVERT2") Then
                        tbTDZone_Offset_FromCL.Text = "10"
                        tbTDZone_Spacing_Towers.Text = "60"
                        tbTDZone_Spacing_Lights.Text = "1.5"
                        tbTDZone_Qty_Lights.Text = "4"
                        cbTDZone_ModelName.Text = "Approach_T"
                        chkTDZone.Checked = True
                        chkTermBars.Checked = True
                        rbTerm_Sidebars.Checked = True
                        tbSideBars_Offset_FromCL.Text = "10"
                        rbSideBars_Length_300.Checked = True
                        tbSideBars_Spacing_Lights.Text = "1.5"
                        tbSideBars_Qty_Lights.Text = "4"                            'four lights per bar
                        chkTermBars.Checked = True
                        cbSideBars_ModelName.Text = "Approach_T"
                    End If

                    ' Gives one tower per 10 units of runway width, plus one, rounded up. For
                    ' example, a width of 45 gives Ceiling(5.5) = 6.
                    Dim iNumTowers As Integer = Ceiling((rwy.Width + 10) / 10)
                    ' The threshold extension gets this tower count, not a fixed distance.
                    tbThreshold_Extension.Text = iNumTowers.ToString
                    tbThreshold_Spacing_Lights.Text = "10.0"
                    chkThreshold_Cntr.Checked = False
                    ' Only CALVERT2 turns the threshold bar on. Plain CALVERT fills in its values
                    ' but leaves it off.
                    chkThreshold.Checked = sConfig.Equals("CALVERT2")
                    cbThreshold_ModelName.Text = "Approach"
                    tbCtrLine_0_300_Spacing_Lights.Text = "1"
                    tbCtrLine_0_300_Qty_Lights.Text = "5"
                    cbCtrLine_0_300_ModelName.Text = "Approach_T"
                    tbCtrLine_300_600_Spacing_Lights.Text = "1"
                    tbCtrLine_300_600_Qty_Lights.Text = "2"
                    cbCtrLine_300_600_ModelName.Text = "Approach_T"
                    tbCtrLine_600_900_Spacing_Lights.Text = "1"
                    tbCtrLine_600_900_Qty_Lights.Text = "3"
                    chkCtrLine.Checked = True
                    cbCtrLine_600_900_ModelName.Text = "Approach_T"
                    chkCrossBars.Checked = True
                    ' CALVERT2 uses a single centre tower of five lights for the 150 bar. CALVERT
                    ' uses four single-light towers.
                    If sConfig.Equals("CALVERT2") Then
                        tbCross150_Qty_Towers.Text = "1"                            'one tower at the center
                        tbCross150_Qty_Lights.Text = "5"                            'five lights
                        tbCross150_Spacing_Lights.Text = "1.25"
                    Else
                        tbCross150_Qty_Towers.Text = "4"                            'four towers
                        tbCross150_Qty_Lights.Text = "1"                            'one light per tower
                    End If
                    tbCross150_Width.Text = "8.1"
                    tbCross150_Offset_FromCL.Text = "3.25"
                    chkCross150.Checked = True
                    cbCross150_ModelName.Text = "Approach_T"
                    tbCross300_Width.Text = "10.8"
                    tbCross300_Offset_FromCL.Text = "4.2"
                    tbCross300_Qty_Towers.Text = "5"                            'five towers
                    tbCross300_Qty_Lights.Text = "1"                            'one light per tower
                    chkCross300.Checked = True
                    cbCross300_ModelName.Text = "Approach_T"
                    tbCross450_Width.Text = "13.5"
                    tbCross450_Offset_FromCL.Text = "5.25"
                    tbCross450_Qty_Towers.Text = "6"                            'six towers
                    tbCross450_Qty_Lights.Text = "1"                            'one light per tower
                    chkCross450.Checked = True
                    cbCross450_ModelName.Text = "Approach_T"
                    tbCross600_Width.Text = "16.2"
                    tbCross600_Offset_FromCL.Text = "6.3"
                    tbCross600_Qty_Towers.Text = "7"                            'seven towers
                    tbCross600_Qty_Lights.Text = "1"                            'one light per tower
                    chkCross600.Checked = True
                    cbCross600_ModelName.Text = "Approach_T"
                    tbCross750_Width.Text = "18.9"
                    tbCross750_Offset_FromCL.Text = "7.35"
                    tbCross750_Qty_Towers.Text = "8"                            'eight towers
                    tbCross750_Qty_Lights.Text = "1"                            'one light per tower
                    chkCross750.Checked = True
                    cbCross750_ModelName.Text = "Approach_T"
                    If sConfig.Equals("CALVERT2") Then
                        udStrobes_Seed.Value = oRandom.Next(1, 8)                    'make up a random seed for this instance
                        tbStrobes_Qty_Towers.Text = "20"                            '20 strobes
                        tbStrobes_Spacing_Towers.Text = "30"                            '30 apart
                        tbStrobes_Offset_FromEnd.Text = "330"                            '330 from the threshold
                        chkStrobes.Checked = True
                    End If
                    ' The strobe model name is set for both Calvert variants, but only CALVERT2
                    ' turns the strobes on above.
                    cbStrobes_ModelName.Text = "Strobe"

                Case "LIAL (Canada)"
                    rbIntensity_Lo.Checked = True
                    tbCtrLine_Length.Text = "3000"                              'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "200"                       'set the centerline spacing to 200'
                    tbCtrLine_Spacing_Lights.Text = "2"                         'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "2"                             'two lights per tower
                    chkCtrLine.Checked = True
                    cbCtrLine_ModelName.Text = "Approach_T"


                Case "MALS", "MALSF", "MALSR"
                    rbIntensity_Med.Checked = True

                    tbThreshold_Extension.Text = "10"
                    tbThreshold_Spacing_Lights.Text = "10.0"
                    chkThreshold_Cntr.Checked = False
                    chkThreshold.Checked = False
                    cbThreshold_ModelName.Text = "Approach"
                    tbCtrLine_Length.Text = "1400"                              'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "200"                       'set the centerline spacing to 200'
                    tbCtrLine_Spacing_Lights.Text = "2.5"                       'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "5"                             'five lights per tower
                    chkCtrLine.Checked = True
                    cbCtrLine_ModelName.Text = "Approach_T"
                    tbCross300_Width.Text = "13.5"
                    tbCross300_Offset_FromCL.Text = "20"
                    tbCross300_Qty_Towers.Text = "1"                            'one tower at the center
                    tbCross300_Qty_Lights.Text = "5"                            'five lights
                    tbCross300_Spacing_Lights.Text = "3.375"
                    tbCross300_Qty_Lights.Text = "5"
                    chkCross300.Checked = True
                    cbCross300_ModelName.Text = "Approach_T"
                    ' Only MALSF and MALSR get strobes. Both are spaced 200 apart; MALSF has 3
                    ' starting at 1000 and MALSR has 5 starting at 1600.
                    If Not sConfig.Equals("MALS") Then                        'MALS doesnt have strobes
                        cbStrobes_ModelName.Text = "Strobe_T (Uni)"
                        udStrobes_Seed.Value = oRandom.Next(1, 8)             'make up a random seed for this instance
                        tbStrobes_Spacing_Towers.Text = "200"
                        If sConfig.Equals("MALSF") Then                   'MALSF has 3 strobes
                            tbStrobes_Qty_Towers.Text = "3"
                            tbStrobes_Offset_FromEnd.Text = "1000"
                        Else                                        'MALSR has 5 strobes
                            tbStrobes_Qty_Towers.Text = "5"
                            tbStrobes_Offset_FromEnd.Text = "1600"
                        End If
                        chkStrobes.Checked = True
                        cbStrobes_ModelName.Text = "Strobe_T (Uni)"
                    End If

                Case "ODALS"
                    chkThreshold.Checked = False
                    rbIntensity_Hi.Checked = True
                    tbStrobes_Spacing_Towers.Text = "300"                         '300 between towers
                    udStrobes_Seed.Value = oRandom.Next(1, 8)                    'make up a random seed for this instance
                    tbStrobes_Qty_Towers.Text = "5"                             '5 strobes
                    tbStrobes_Offset_FromEnd.Text = "300"                             '300 from the runway
                    chkStrobes.Checked = True
                    cbStrobes_ModelName.Text = "Strobe_T"

                    chkStrobes_REIL.Checked = False
                    tbStrobes_Offset_FromEnd_REIL.Text = "0"
                    tbStrobes_Offset_FromEdge_REIL.Text = "40"
                    cbStrobes_ModelName_REIL.Text = "Strobe"

                Case "RAIL"
                    chkThreshold.Checked = False
                    rbIntensity_Hi.Checked = True
                    tbStrobes_Spacing_Towers.Text = "200"
                    udStrobes_Seed.Value = oRandom.Next(1, 8)
                    tbStrobes_Qty_Towers.Text = "5"
                    tbStrobes_Offset_FromEnd.Text = "200"
                    chkStrobes.Checked = True
                    cbStrobes_ModelName.Text = "Strobe_T (Uni)"

                ' This case runs on the second pass for every configuration. Apart from the two
                ' checkboxes and the intensity, its assignments replace whatever the first pass left
                ' in those fields, including a new seed.
                Case "REIL"
                    ' The two checkboxes and the intensity are set only when REIL itself was chosen.
                    ' The forced second pass leaves them as the first pass set them.
                    If iPhase = 1 Then
                        chkStrobes_REIL.Checked = True               'strobes are attached to the REIL backbone
                        chkStrobes.Checked = True
                        rbIntensity_Hi.Checked = True
                    End If
                    udStrobes_Seed.Value = oRandom.Next(1, 8)                    'make up a random seed for this instance
                    tbStrobes_Offset_FromEnd_REIL.Text = "0"
                    tbStrobes_Offset_FromEdge_REIL.Text = "40"
                    cbStrobes_ModelName_REIL.Text = "Strobe (Uni)"

                Case "SALS"  'Simple Approach Lighting System
                    bImperial = False
                    rbIntensity_Med.Checked = True
                    tbCtrLine_Length.Text = "420"                              'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "30"                       'set the centerline spacing to 30
                    tbCtrLine_Spacing_Lights.Text = "3.375"                     'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "5"                             'five lights per tower
                    chkCtrLine.Checked = True
                    cbCtrLine_ModelName.Text = "Approach_T"
                    tbCross300_Width.Text = "10.8"
                    tbCross300_Offset_FromCL.Text = "4.2"
                    tbCross300_Qty_Towers.Text = "1"                            'one tower at the center
                    tbCross300_Qty_Lights.Text = "5"                            'five lights
                    tbCross300_Spacing_Lights.Text = "3.375"
                    chkCross300.Checked = True
                    cbCross300_ModelName.Text = "Approach_T"

                Case "SSALR", "SSALS", "SSALF"      'Supplemental system...could be based on a ALS or a MALS 
                    rbIntensity_Med.Checked = True
                    Dim iNumTowers As Integer = Ceiling((rwy.Width + 10) / 10)
                    tbThreshold_Extension.Text = "10"
                    tbThreshold_Spacing_Lights.Text = "10.0"
                    chkThreshold_Cntr.Checked = False
                    chkThreshold.Checked = False
                    cbThreshold_ModelName.Text = "Approach"

                    tbCtrLine_Length.Text = "1400"                              'set centerline length
                    tbCtrLine_Spacing_Towers.Text = "200"                       'set the centerline spacing to 200'
                    tbCtrLine_Spacing_Lights.Text = "3.375"                     'spacing between the lights on a tower
                    tbCtrline_Qty_Lights.Text = "5"                             'five lights per tower
                    chkCtrLine.Checked = True
                    cbCtrLine_ModelName.Text = "Approach_T"
                    tbCross300_Width.Text = "20"
                    tbCross300_Offset_FromCL.Text = "15"
                    tbCross300_Qty_Towers.Text = "1"                            'one tower at the center
                    tbCross300_Qty_Lights.Text = "5"                            'five lights
                    tbCross300_Spacing_Lights.Text = "5"
                    chkCross300.Checked = True
                    cbCross300_ModelName.Text = "Approach_T"
                    ' Only SSALR and SSALF get strobes. They follow the same 3-at-1000 and
                    ' 5-at-1600 split as MALSF and MALSR.
                    If Not sConfig.Equals("SSALS") Then                       'SSALS doesnt have Strobes
                        udStrobes_Seed.Value = oRandom.Next(1, 8)             'make up a random seed for this instance
                        If sConfig.Equals("SSALF") Then
                            tbStrobes_Qty_Towers.Text = "3"
                            tbStrobes_Offset_FromEnd.Text = "1000"
                        Else        'SSALR
                            tbStrobes_Qty_Towers.Text = "5"
                            tbStrobes_Offset_FromEnd.Text = "1600"
                        End If
                        tbStrobes_Spacing_Towers.Text = "200"
                        chkStrobes.Checked = True
                        cbStrobes_ModelName.Text = "Strobe_T (Uni)"
                    End If

            End Select
            ' The loop stops after the second pass. Choosing REIL directly runs the REIL case
            ' twice.
            If iPhase > 1 Then Exit Do
            iPhase += 1
            sConfig = "REIL"
        Loop

        ' The comparison binds before Xor, so this is true when an imperial layout meets metric
        ' display (k2M_Dist = 1) or a metric layout meets imperial display.
        If bImperial Xor k2M_Dist <> 1 Then      'the configuration's units differ from the current units
            Preferences.SetUnits(False, bImperial, Not bGetStock)
        End If
        ' The values are written in these units, so the strips' feet bit (16) follows them.
        fFlags = (fFlags And Not 16) Or ((k2M_Dist <> 1) And 16)
        ' A touchdown-zone length is derived only when none was given but a model was chosen,
        ' which here means ALSF2 and CALVERT2.
        If tbTDZone_Length.Text = "" And cbTDZone_ModelName.Text <> "" Then
            Dim dSpacing As Double
            ' dSpacing is scaled by k2M_Dist, so the tower spacing is compared with the runway
            ' length in meters.
            If tbTDZone_Spacing_Towers.Text <> "" Then
                dSpacing = Val(tbTDZone_Spacing_Towers.Text) * k2M_Dist
            ElseIf k2M_Dist = 1 Then
                dSpacing = 30
            Else
                dSpacing = 100
            End If
            ' Takes a whole number of tower spacings that fits in half the runway and converts it
            ' back to display units. For example, a 3000 m runway with 60 m spacing gives
            ' Floor(25) * 60 = 1500.
            dSpacing = CInt(Floor(rwy.Length / 2 / dSpacing) * dSpacing / k2M_Dist)
            If k2M_Dist = 1 Then
                ' Capped at 900 in metric and 3000 in imperial. In the example above, 1500 becomes
                ' 900.
                tbTDZone_Length.Text = System.Math.Min(dSpacing, 900).ToString
            Else
                tbTDZone_Length.Text = System.Math.Min(dSpacing, 3000).ToString
            End If
        End If
        ' Metric layouts put crossbars every 150 from the end. A custom layout counts as metric
        ' only if the display units are now meters.
        If bCalvert Or (bCustom And k2M_Dist = 1) Then
            tbCross150_Offset_fromEnd.Text = "150"                   'they are given on centers
            tbCross300_Offset_fromEnd.Text = "300"                   'they are given on centers
            tbCross450_Offset_fromEnd.Text = "450"                   'they are given on centers
            tbCross600_Offset_fromEnd.Text = "600"                   'they are given on centers
            tbCross750_Offset_fromEnd.Text = "750"                   'they are given on centers

        Else
            ' All other layouts use imperial crossbar stations every 500, out to 2500.
            tbCross150_Offset_fromEnd.Text = "500"                   'they are given on centers
            tbCross300_Offset_fromEnd.Text = "1000"                   'they are given on centers
            tbCross450_Offset_fromEnd.Text = "1500"                   'they are given on centers
            tbCross600_Offset_fromEnd.Text = "2000"                   'they are given on centers
            tbCross750_Offset_fromEnd.Text = "2500"                   'they are given on centers
        End If

        ' Index 2 is the [All] entry, so every part that was just filled in is included.
        cbComplexity.SelectedIndex = 2      'set selection to [All]
        ' Field values are all assigned before the dialog is reconfigured and the controls are
        ' enabled or disabled.
        ConfigureDialog(False)

        EnableControls()              'set enable/disable status for all controls
    End Sub

#End Region

End Class
End Namespace
