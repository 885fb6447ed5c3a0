' A modal dialog that lays out runway edge and centreline lights for one runway surface and hands
' the resulting strips back to its caller. Open resolves the surface and its runway, shows the
' form, and afterwards refills the caller's old list with copies of the runway strips already on
' that surface. Form_Load and InitStrip seed the controls from defaults and then from any existing
' strips of types 10, 11 and 12, while the control handlers keep the bit field fFlags in step with
' the checkboxes, radio buttons and complexity list. btnGo_Click builds the left edge strip with
' PlaceLights_Edge, mirrors it across the runway into the right strip, optionally builds a
' centreline strip with PlaceLights_CL, and appends the non-empty ones to listStrips_New. In stock
' mode the form is minimised and Form_Load runs btnGo_Click at once, so no user input is taken.
Namespace SYRARIX
Public Class PlaceRwyLights
    ''' <summary>
    ''' Set only by Open and cleared once the dialog ends; the instance it holds is never shown
    ''' here, and the field works as the marker that lets FormResized lay out the form.
    ''' </summary>
    Private frmMe As PlaceRwyLights = Nothing
    Private listStrips_Old As List(Of Strip)
    Private listStrips_New As List(Of Strip)
    ''' <summary>
    ''' The existing left, right and centreline strips found by InitStrip; btnGo_Click replaces them
    ''' with newly placed strips and then sets all three to Nothing, which OkToClose reads as
    ''' nothing left to compare.
    ''' </summary>
    Private stripL, stripR, stripC As Strip
    ''' <summary>
    ''' Working strip flags: the low two bits hold intensity (1 low, 2 medium, 3 high), complexity
    ''' sits under StripFlag.COMPLEXITY_MASK, bit 16 is set when k2M_Dist is not 1 and is read back
    ''' as bMetric, and the other StripFlag bits mirror the checkboxes.
    ''' </summary>
    Private fFlags As Integer
    Private sSurfaceRef As String
    Private iSurfaceRef As Integer
    Private bOverrun As Boolean
    Private bGetStock As Boolean
    Private rwy As Runway = Nothing
    ''' <summary>
    ''' Must be called on the form that is to be shown; it sets every field Form_Load reads before
    ''' ShowDialog raises Load.
    ''' </summary>
    Friend Sub Open(ByRef listStrips_Old_ As List(Of Strip), ByRef listStrips_New_ As List(Of Strip), bGetStock_ As Boolean)

        frmMe = New PlaceRwyLights
        bGetStock = bGetStock_
        If bGetStock Then WindowState = FormWindowState.Minimized Else WindowState = FormWindowState.Normal
        listStrips_Old = listStrips_Old_
        listStrips_New = listStrips_New_
        ' A selected surface wins; otherwise the surfaces are searched from last to first for the
        ' one named by the selected strip's SurfaceRef, leaving -1 when none matches.
        If iSurface_Selected >= 0 Then
            iSurfaceRef = iSurface_Selected
        Else
            iSurfaceRef = listSurfaces.Count - 1
            Do Until iSurfaceRef < 0 OrElse listSurfaces(iSurfaceRef).Name.Equals(listStrips_Data(iStrip_Selected).SurfaceRef)
                iSurfaceRef -= 1
            Loop
        End If
        If iSurfaceRef >= 0 Then
            ' The runway comes from the index held by the surface's first segment, so the surface
            ' needs at least one segment.
            rwy = listRunways(listSurfaces(iSurfaceRef).Segments(0).Index)
            sSurfaceRef = listSurfaces(iSurfaceRef).Name
            ' Blocks until the form closes; any strips placed by the Go button are already in
            ' listStrips_New by then.
            Me.ShowDialog()
            ' The runway's strips, which the caller replaces by listStrips_New.
            If Not bGetStock Then
                listStrips_Old.Clear()
                For Each strip As Strip In listStrips
                    If strip.SurfaceRef.Equals(sSurfaceRef) AndAlso AirportSurfaces.IsRwyStrip(strip) Then
                        listStrips_Old.Add(strip.DeepCopy)
                    End If
                Next
            End If
        Else
            MsgBox("Unable to locate reference surface")
        End If
        ' Runs on every path, including when no surface was found and the form was never shown.
        frmMe.Dispose() : frmMe = Nothing
    End Sub
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load

        If iSurfaceRef >= 0 Then Me.Text = "Lights - Runway " & listSurfaces(iSurfaceRef).Name
        ' Both model lists must be filled before InitStrip writes model names into them.
        GetModelNames(Me.cbModelName_Edge, {"EDGE"}, True)
        GetModelNames(Me.cbModelName_Split, {"SPLIT"}, False)
        ' True when either end has a positive overrun length; EnableControls then keeps the split
        ' model enabled even with both caution options off.
        If rwy IsNot Nothing Then bOverrun = (rwy.Overrun_Length_Pri > 0R) Or (rwy.Overrun_Length_Sec > 0R)
        Call InitStrip()
        ' fFlags now holds the flags of the last strip InitFields loaded; when its unit bit
        ' disagrees with whether k2M_Dist differs from 1, Preferences.SetUnits is called with that
        ' bit.
        Dim bMetric As Boolean = (fFlags And 16) <> 0
        If bMetric Xor (k2M_Dist <> 1) Then Preferences.SetUnits(False, bMetric, Not bGetStock)

        ' In stock mode btnGo_Click places the lights and closes the form straight from Load, so
        ' layout and enabling are skipped.
        If bGetStock Then btnGo_Click(Nothing, Nothing) Else ConfigureDialog(False) : EnableControls()
    End Sub
    Private Sub InitStrip()
        Dim strip As New Strip
        stripL = Nothing : stripR = Nothing : stripC = Nothing
        ' Example: with nRwyLt_Complexity 1 and k2M_Dist not 1, fFlags = (2 << 8) Or 16 Or 32 =
        ' 560; the intensity bits are 0, so no intensity radio is checked by the defaults.
        fFlags = (nRwyLt_Complexity + 1) << 8 Or If(k2M_Dist <> 1, 16, 0) Or 32
        strip.Flags = fFlags
        strip.ModelName_Rwy_Edge = cbModelName_Edge.Text : strip.Qty_Lights = "5"
        ' Type 10 sends this default strip into the edge fields; the stored settings are divided
        ' by k2M_Dist to show them in the current units.
        strip.Type = 10 : strip.Offset_FromEdge = (nRwy_This_Offset_Edge / k2M_Dist).ToString : strip.Spacing_Lights = (nRwy_This_Nom_Spacing / k2M_Dist).ToString
        ' The default caution length is 900 when k2M_Dist is 1 and 3000 otherwise.
        If k2M_Dist = 1 Then strip.Offset_FromEnd = "900" Else strip.Offset_FromEnd = "3000"
        InitFields(strip)
        ' Type 12 routes the same default strip into the centreline fields.
        strip.Type = 12 : strip.Spacing_Lights = (nRwy_This_Nom_Spacing / k2M_Dist).ToString
        InitFields(strip)
        ' Reuses the local strip as loop variable; existing strips load after the defaults and
        ' override them, and a later strip of the same type replaces one remembered earlier.
        For Each strip In listStrips
            If strip.SurfaceRef.Equals(sSurfaceRef) And AirportSurfaces.IsRwyStrip(strip) Then
                Select Case strip.Type
                    Case 10
                        stripL = strip
                    Case 11
                        stripR = strip
                    Case 12
                        stripC = strip
                End Select
                InitFields(strip)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Setting Checked and SelectedIndex here fires the handlers that rewrite fFlags, so fFlags is
    ''' reset to the strip's own flags at the end to undo their partial updates.
    ''' </summary>
    Private Sub InitFields(ByRef strip As Strip)
        With strip

            Me.cbModelName_Edge.Text = .ModelName_Rwy_Edge
            ' With no split model stored and exactly one split model available, that one is
            ' selected.
            If .ModelName_Rwy_Split = "" And Me.cbModelName_Split.Items.Count = 1 Then Me.cbModelName_Split.Text = CStr(Me.cbModelName_Split.Items(0)) Else Me.cbModelName_Split.Text = .ModelName_Rwy_Split
            ' The intensity radios decode the low two bits; a value of 0 leaves all three
            ' unchecked.
            Me.rbIntensity_Lo.Checked = (.Flags And 3) = 1
            Me.rbIntensity_Med.Checked = (.Flags And 3) = 2
            Me.rbIntensity_Hi.Checked = (.Flags And 3) = 3
            ' Complexity is stored one higher than the list index, so a stored 2 selects index 1.
            Me.cbComplexity.SelectedIndex = ((.Flags And StripFlag.COMPLEXITY_MASK) >> StripFlag.COMPLEXITY_SHIFT) - 1
            If .Type = 12 Then
                Me.tbSpacing_CL.Text = FormatNumericString_Dist(.Spacing_Lights)
                Me.chkCL.Checked = (.Flags And 1048576) <> 0
                Me.chkCaution_CL.Checked = (.Flags And 2097152) <> 0
                If .Offset_FromCL <> "" Then
                    ' The side is encoded by sign: a leading minus means left and the box shows
                    ' the value without it; an empty offset leaves the side radios as they were.
                    If .Offset_FromCL.StartsWith("-") Then
                        Me.tbOffset_CL.Text = .Offset_FromCL.Substring(1)
                        Me.rbOffset_CL_L.Checked = True
                    Else
                        Me.tbOffset_CL.Text = .Offset_FromCL
                        Me.rbOffset_CL_R.Checked = True
                    End If
                End If
            Else
                Me.tbSpacing_Edge.Text = FormatNumericString_Dist(.Spacing_Lights) : Me.tbOffset_Edge.Text = FormatNumericString_Dist(.Offset_FromEdge)
                Me.tbCautionLen.Text = FormatNumericString_Dist(.Offset_FromEnd) : Me.chkCaution_Edge.Checked = (.Flags And StripFlag.RWY_EDGE_CAUTION) <> 0
                Me.chkFillGaps.Checked = (.Flags And StripFlag.RWY_EDGE_FILLGAPS) <> 0
                Me.chkDisplaced_White.Checked = (.Flags And StripFlag.RWY_EDGE_DISPLACED_WHITE) <> 0
                Me.chkFirstLight.Checked = (.Flags And StripFlag.RWY_EDGE_FIRST_LIGHT) <> 0
            End If
            fFlags = .Flags
        End With
    End Sub
    Private Sub Form_Closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Cancelling keeps the modal dialog open.
        If Not OkToClose() Then e.Cancel = True
    End Sub
    ''' <summary>
    ''' Returns True when closing may go ahead: bAbort is set, there is no existing strip to compare
    ''' with, every compared value still matches that strip, or the user confirms losing the
    ''' changes.
    ''' </summary>
    Private Function OkToClose() As Boolean

        Dim strip_Old As Strip
        Dim strip_Edited As Strip

        ' The left strip is the reference, then the right; with only a centreline strip,
        ' strip_Edited stays Nothing and edge distances are not compared.
        If stripL IsNot Nothing Then
            strip_Edited = stripL
            strip_Old = stripL
        ElseIf stripR IsNot Nothing Then
            strip_Edited = stripR
            strip_Old = stripR
        Else
            strip_Edited = Nothing
            strip_Old = stripC
        End If
        Try
            ' After btnGo_Click has cleared stripL, stripR and stripC, strip_Old is Nothing and
            ' the form closes without a prompt.
            Return bAbort OrElse strip_Old Is Nothing OrElse Not (Not strip_Old.ModelName_Rwy_Edge.Equals(cbModelName_Edge.Text) OrElse
                Not strip_Old.ModelName_Rwy_Split.Equals(cbModelName_Split.Text) _
                OrElse strip_Old.Flags <> fFlags OrElse
                (strip_Edited IsNot Nothing AndAlso (Not DistValueUnchanged(stripL.Offset_FromEdge, tbOffset_Edge) _
                OrElse Not DistValueUnchanged(stripL.Offset_FromEnd, tbCautionLen) _
                OrElse Not DistValueUnchanged(stripL.Spacing_Lights, tbSpacing_Edge))) _
                OrElse (stripC IsNot Nothing AndAlso Not stripC.Offset_FromCL.Equals(tbOffset_CL.Text))) OrElse
                MsgBox("You have unsaved changes. Close anyway?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok
        Catch ex As Exception
            ' If the comparison throws, the user may close anyway: bAbort is set and Close is
            ' called again, which this function then lets through via bAbort, while the current
            ' attempt returns False.
            bAbort = (MsgBox("Unable to save current data. Close dialog?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
            If bAbort Then Me.Close()
            Return False
        End Try
    End Function

    '==========================================================================================================

    ' RESIZING AND CONTROL POSITIONING
    ''''''''''''''''''''''''''''''''''

    '==========================================================================================================
    Private Sub FormResized(sender As Object, e As System.EventArgs) Handles Me.Resize

        ' frmMe is Nothing until Open sets it, so resize events raised before Open, including
        ' those of the instance Open creates, do no layout.
        If frmMe IsNot Nothing Then ConfigureDialog(True)
    End Sub
    Private Sub ConfigureDialog(bResized As Boolean)

        ' All spacing is in units of FontHeight so the layout scales with the font; the label
        ' column adds two font heights to the width of lblOffset_Edge.
        Dim nColumnWidth As Integer = Me.FontHeight * 2
        Dim nMargin As Integer = Me.FontHeight \ 4
        ConfigureGroupBox({rbIntensity_Lo, rbIntensity_Med, rbIntensity_Hi}, 1, False, gbIntensity)
        ConfigureGroupBox({rbOffset_CL_L, rbOffset_CL_R}, 1, False, gbOffset_CL)

        ' The unit labels are rebuilt on each layout so they follow a change made by
        ' Preferences.SetUnits in Form_Load.
        lblOffset_Edge.Text = "Offset From Edge (" & Common.sUnits_Dist & ")"
        lblCautionLen.Text = "Length (" & Common.sUnits_Dist & ")"
        lblSpacing_Edge.Text = "Spacing (" & Common.sUnits_Dist & ")"
        lblOffset_CL.Text = "Offset for Pri (" & Common.sUnits_Dist & ")"
        lblSpacing_CL.Text = "Spacing (" & Common.sUnits_Dist & ")"

        tbOffset_Edge.Width = 35 : tbSpacing_Edge.Width = 50 : tbOffset_CL.Width = 35

        Dim nLabelWidth As Integer = lblOffset_Edge.Width + nColumnWidth

        Dim nTop As Integer = Me.FontHeight
        lblModelNames.Location = New Point((ClientSize.Width - lblModelNames.Width) \ 2, nTop)

        nTop += Me.FontHeight * 2
        ShowComboBox(cbModelName_Edge, lblModelName_Edge, nLabelWidth, nTop, -nMargin, 0)
        nTop += Me.FontHeight * 5 \ 2
        ShowComboBox(cbModelName_Split, lblModelName_Split, nLabelWidth, nTop, -nMargin, 0)
        nTop += Me.FontHeight * 5 \ 2
        ShowGroupBox(gbIntensity, lblIntensity, nLabelWidth, nTop, -nMargin, 0, Me.FontHeight)

        nTop += Me.FontHeight * 7 \ 2
        ShowComboBox(cbComplexity, lblComplexity, nLabelWidth, nTop, -nMargin, 0)

        nTop += Me.FontHeight * 5 \ 2
        lblEdge.Location = New Point((ClientSize.Width - lblEdge.Width) \ 2, nTop)
        nTop += Me.FontHeight * 2
        ShowTextBox(tbSpacing_Edge, lblSpacing_Edge, nLabelWidth, nTop, -nMargin, 0)
        nTop += Me.FontHeight * 5 \ 2
        ShowTextBox(tbOffset_Edge, lblOffset_Edge, nLabelWidth, nTop, -nMargin, 0)

        nTop += Me.FontHeight * 5 \ 2
        chkCaution_Edge.Location = New Point(nLabelWidth, nTop + (tbCautionLen.Height - chkCaution_Edge.Height) \ 2)
        ' The caution length box sits right of its checkbox; the X returned for it becomes nRight,
        ' which later fixes the client width.
        Dim nRight As Integer = ShowTextBox(tbCautionLen, lblCautionLen, nLabelWidth + chkCaution_Edge.Width + Me.FontHeight + lblCautionLen.Width + nMargin, nTop, -nMargin, 0).X

        nTop += Me.FontHeight * 2
        chkFillGaps.Location = New Point(nLabelWidth, nTop)
        nTop += Me.FontHeight * 2
        chkDisplaced_White.Location = New Point(nLabelWidth, nTop)
        nTop += Me.FontHeight * 2
        chkFirstLight.Location = New Point(nLabelWidth, nTop)

        nTop += Me.FontHeight * 3
        chkCL.Location = New Point((ClientSize.Width - chkCL.Width) \ 2, nTop)
        nTop += Me.FontHeight * 2

        ShowTextBox(tbSpacing_CL, lblSpacing_CL, nLabelWidth + nMargin, nTop, -nMargin, 0)
        nTop += Me.FontHeight * 5 \ 2
        ShowTextBox(tbOffset_CL, lblOffset_CL, nLabelWidth + nMargin, nTop, -nMargin, 0)
        ' Shifts nTop so the side group box is centred vertically against the offset text box.
        nTop += (tbOffset_CL.Height - (gbOffset_CL.Height - Me.FontHeight \ 2)) \ 2
        ShowGroupBox(gbOffset_CL, Nothing, tbOffset_CL.Location.X + tbOffset_CL.Width + Me.FontHeight, nTop, -nMargin, 0, Me.FontHeight)

        nTop += Me.FontHeight * 3
        chkCaution_CL.Location = New Point(nLabelWidth, nTop)

        nTop += Me.FontHeight * 3
        ' The client area is sized from the caution row's right edge and the running height,
        ' leaving room for the centred Go button below the last row.
        Me.ClientSize = New Size(nRight + nColumnWidth, nTop + btnGo.Height + Me.FontHeight)

        btnGo.Location = New Point((ClientSize.Width - btnGo.Width) \ 2, nTop)
    End Sub

    '==========================================================================================================

    ' UPDATES AND USER ACTIONS
    ''''''''''''''''''''''''''

    '==========================================================================================================
    Private Sub EnableControls()

        ' The split model is needed only when some light uses it: edge or centreline caution, or
        ' an overrun at either end.
        lblModelName_Split.Enabled = Me.chkCaution_Edge.Checked Or Me.chkCaution_CL.Checked Or bOverrun
        Me.cbModelName_Split.Enabled = lblModelName_Split.Enabled

        ' The edge section opens only once an edge model is chosen, a split model is chosen
        ' whenever that list is enabled, and an intensity is picked.
        Dim bEnable_Edge As Boolean = cbModelName_Edge.Text <> "" AndAlso (Not cbModelName_Split.Enabled Or cbModelName_Split.Text <> "") _
            AndAlso (rbIntensity_Lo.Checked Or rbIntensity_Med.Checked Or rbIntensity_Hi.Checked)

        lblEdge.Enabled = bEnable_Edge
        tbSpacing_Edge.Enabled = bEnable_Edge : lblSpacing_Edge.Enabled = bEnable_Edge
        tbOffset_Edge.Enabled = bEnable_Edge : lblOffset_Edge.Enabled = bEnable_Edge
        chkCaution_Edge.Enabled = bEnable_Edge
        Dim bEnable As Boolean = bEnable_Edge And chkCaution_Edge.Checked
        lblCautionLen.Enabled = bEnable : tbCautionLen.Enabled = bEnable
        chkFillGaps.Enabled = bEnable_Edge
        chkDisplaced_White.Enabled = bEnable_Edge
        chkFirstLight.Enabled = bEnable_Edge

        ' Centreline inputs also need chkCL, while chkCL itself follows the edge section.
        Dim bEnable_CL As Boolean = bEnable_Edge And chkCL.Checked
        chkCL.Enabled = bEnable_Edge
        bEnable = bEnable_CL
        lblSpacing_CL.Enabled = bEnable : chkCaution_CL.Enabled = bEnable : lblOffset_CL.Enabled = bEnable
        tbOffset_CL.Enabled = bEnable : gbOffset_CL.Enabled = bEnable : tbSpacing_CL.Enabled = bEnable

        ' Place Lights needs all three edge distances and, with centreline lights on, a spacing
        ' plus either no offset or a chosen side.
        btnGo.Enabled = bEnable_Edge AndAlso tbSpacing_Edge.Text <> "" And tbOffset_Edge.Text <> "" And tbCautionLen.Text <> "" AndAlso
                (Not bEnable_CL OrElse (tbSpacing_CL.Text <> "" And (tbOffset_CL.Text = "" Or rbOffset_CL_L.Checked Or rbOffset_CL_R.Checked)))
    End Sub
    Private Sub tb_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles tbSpacing_Edge.KeyDown, tbOffset_Edge.KeyDown, tbOffset_CL.KeyDown, tbCautionLen.KeyDown

        ' KeyDown runs before the key changes Text, so the state computed here reflects the text
        ' before this key; tbOffset_LostFocus computes it again when the box loses focus.
        If e.KeyCode = Keys.Enter Then lblModelName_Edge.Focus()
        EnableControls()
    End Sub
    Private Sub cbElement_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbModelName_Edge.SelectedIndexChanged, cbModelName_Split.SelectedIndexChanged

        EnableControls()
    End Sub
    Private Sub rbIntensity_Click(sender As Object, e As EventArgs) Handles rbIntensity_Lo.CheckedChanged, rbIntensity_Med.CheckedChanged, rbIntensity_Hi.CheckedChanged

        With CType(sender, RadioButton)
            If .Checked Then
                ' CInt(True) is -1, so only the sender's term yields its mask; checking the high
                ' button turns fFlags 561 into (561 And Not 3) Or 3 = 563.
                fFlags = (fFlags And Not 3) Or (CInt(sender Is rbIntensity_Lo) And 1) Or (CInt(sender Is rbIntensity_Med) And 2) Or (CInt(sender Is rbIntensity_Hi) And 3)
            End If
        End With

        EnableControls()
    End Sub
    Private Sub cbComplexity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbComplexity.SelectedIndexChanged

        ' Index 1 stores complexity 2; with no selection (-1) the field becomes 0.
        fFlags = (fFlags And Not StripFlag.COMPLEXITY_MASK) Or ((cbComplexity.SelectedIndex + 1) << StripFlag.COMPLEXITY_SHIFT)
    End Sub
    Private Sub chk_CheckedChanged(sender As Object, e As EventArgs) Handles chkCaution_Edge.CheckedChanged, chkCaution_CL.CheckedChanged, chkFillGaps.CheckedChanged, chkFirstLight.CheckedChanged, chkCL.CheckedChanged, chkDisplaced_White.CheckedChanged

        Dim nFlag As Integer
        Dim bChecked As Boolean = CType(sender, CheckBox).Checked
        If sender Is chkCaution_Edge Then
            nFlag = StripFlag.RWY_EDGE_CAUTION
        ElseIf sender Is chkCaution_CL Then
            nFlag = StripFlag.RWY_CL_CAUTION
        ElseIf sender Is chkCL Then
            nFlag = StripFlag.RWY_CL_LIGHTS
        ElseIf sender Is chkFillGaps Then
            nFlag = StripFlag.RWY_EDGE_FILLGAPS
        ElseIf sender Is chkDisplaced_White Then
            nFlag = StripFlag.RWY_EDGE_DISPLACED_WHITE
        Else
            nFlag = StripFlag.RWY_EDGE_FIRST_LIGHT
        End If
        ' CInt(bChecked) is -1 or 0, so the And yields nFlag or 0 and only that bit changes.
        fFlags = (fFlags And Not nFlag) Or (CInt(bChecked) And nFlag)
        EnableControls()
    End Sub
    Private Sub gbOffset_CL_Click(sender As Object, e As EventArgs) Handles rbOffset_CL_L.CheckedChanged, rbOffset_CL_R.CheckedChanged

        EnableControls()
    End Sub
    Private Sub tbOffset_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbSpacing_Edge.LostFocus, tbOffset_Edge.LostFocus, tbOffset_CL.LostFocus, tbSpacing_CL.LostFocus, tbCautionLen.LostFocus

        Dim tb As TextBox = CType(sender, TextBox)
        Dim fTest As Single
        If tb.Text <> "" Then
            ' The edge offset may be zero or negative; every other distance must parse as a
            ' positive Single, and an empty box passes here.
            If Not (Single.TryParse(tb.Text, fTest) AndAlso ((sender Is tbOffset_Edge) Or fTest > 0.0)) Then InputError_TB(sender, "")
        End If
        ' Also after a refused or emptied field, so Place Lights is not left on for an empty one.
        EnableControls()
    End Sub
    Private Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click

        Dim dxB As Double
        Dim placement As New Placement
        Dim iLastOverrunIndex_Pri As Integer
        Dim iLastOverrunIndex_Sec As Integer
        Dim strip As New Strip

        ' This base strip holds what all three strips share and is copied for each of them.
        strip.Config = "Rwy Lights" : strip.ModelName_Rwy_Edge = cbModelName_Edge.Text : strip.ModelName_Rwy_Split = cbModelName_Split.Text
        strip.SurfaceRef = sSurfaceRef : strip.SegmentIndex = 0
        ' GetStock runs before fFlags is merged below, so the intensity, complexity and caution
        ' bits it sets through the controls reach the strips.
        If bGetStock Then Call GetStock()
        ' With neither edge spacing nor centreline lights, nothing is placed and the form just
        ' closes.
        If tbSpacing_Edge.Text <> "" Or chkCL.Checked Then

            strip.Flags = (strip.Flags Or fFlags)
            ' Distances are stored as the text-box strings in display units; the placement
            ' routines multiply them by k2M_Dist.
            stripL = strip.DeepCopy : stripL.Offset_FromEdge = tbOffset_Edge.Text : stripL.Spacing_Lights = tbSpacing_Edge.Text
            stripL.Spacing_Towers = tbSpacing_Edge.Text : stripL.Offset_FromEnd = tbCautionLen.Text
            Call PlaceLights_Edge(rwy, stripL, iLastOverrunIndex_Pri, iLastOverrunIndex_Sec)
            ' The right strip starts as a copy of the left including its placements, so both share
            ' count and order; only positions are then moved across the runway.
            stripR = stripL.DeepCopy() : stripL.Type = 10 : stripR.Type = 11

            For nTwr As Integer = 0 To stripL.Placements.Count - 1
                placement = stripL.Placements(nTwr)
                ' Distance across is twice the edge offset plus the width beside that light:
                ' offset 3 with k2M_Dist 1 and width 45 gives 51, moving a light 25.5 left of the
                ' centreline to 25.5 right of it.
                dxB = Double.Parse(stripL.Offset_FromEdge) * k2M_Dist * 2.0#
                ' Placements run with the primary-end overrun lights first and the secondary-end
                ' ones last, so the counts from PlaceLights_Edge pick the overrun widths at both
                ' ends of the list.
                If nTwr < iLastOverrunIndex_Pri Then
                    dxB += rwy.Overrun_Width_Pri
                ElseIf nTwr >= stripL.Placements.Count - iLastOverrunIndex_Sec Then
                    dxB += rwy.Overrun_Width_Sec
                Else
                    dxB += rwy.Width
                End If

                PositionFromDistAndHeading(placement.Posn, dxB, rwy.Heading + 90.0#, stripR.Placements(nTwr).Posn)
            Next

            CheckOnSurface(stripL, chkFillGaps.Checked, -1)
            CheckOnSurface(stripR, chkFillGaps.Checked, -1)

            If chkCL.Checked Then
                ' A left offset is stored with a leading minus, the form InitFields decodes.
                stripC = strip.DeepCopy : stripC.Type = 12 : stripC.Spacing_Lights = tbSpacing_CL.Text : stripC.Offset_FromCL = tbOffset_CL.Text
                If stripC.Offset_FromCL <> "" And rbOffset_CL_L.Checked Then stripC.Offset_FromCL = "-" & stripC.Offset_FromCL
                Call PlaceLights_CL(rwy, stripC)
            End If

            ' SaveStrip skips any strip that is Nothing or has no placements.
            SaveStrip(stripL) : SaveStrip(stripR) : SaveStrip(stripC)

        End If
        ' With these cleared, OkToClose allows the close without asking about unsaved changes.
        stripL = Nothing : stripR = Nothing : stripC = Nothing
        Me.Close()
    End Sub
    Private Sub SaveStrip(ByRef strip As Strip)

        ' MakePoints_Strip runs on the strip before it is added to the caller's new list.
        If strip IsNot Nothing AndAlso strip.Placements.Count > 0 Then MakePoints_Strip(strip) : listStrips_New.Add(strip)
    End Sub
    Private Sub GetStock()

        ' The placement routines read this name back through GetModelIndex.
        Me.cbModelName_Edge.Text = "Edge"

        ' The low two bits of the runway's edge light value give the intensity, falling back to
        ' the centreline value when the edge value is 0.
        Dim nLights As Integer = If(rwy.Lights_Edge <> 0, rwy.Lights_Edge, rwy.Lights_CL)
        fFlags = (fFlags And Not 3) Or (nLights And 3)
        ' Setting these controls fires their handlers, which update the complexity and centreline
        ' caution bits in fFlags.
        Me.cbComplexity.SelectedIndex = 1
        Me.chkCaution_CL.Checked = rwy.Lights_CL_Red
    End Sub
    ''' <summary>
    ''' Walks the left side of the runway in two passes from the centre, first along the heading and
    ''' then the reverse, choosing a model and colours per light; first-pass lights are inserted at
    ''' the front and second-pass lights appended, giving one ordered run from end to end. The two
    ''' ByRef counters grow by one per overrun light of the matching pass.
    ''' </summary>
    Private Sub PlaceLights_Edge(ByRef rwy As Runway, ByRef strip As Strip, ByRef iPrimaryLightCount_PostOverrun As Integer, ByRef iSecondaryLightCount_PostOverrun As Integer)

        Dim dxL, padding_Sec, spacing, onCourse_Offset_From_End, offset_From_Edge, lightLength_Overrun As Double
        Dim from As Placement = New Placement
        Dim toLBase As New LatLon
        Dim toPad As New LatLon
        Dim offset_From_Thr As Double

        With strip
            spacing = RwyLightSpacing(rwy, .Spacing_Lights)
            offset_From_Edge = Double.Parse(.Offset_FromEdge) * k2M_Dist
            ' toLBase lies abreast of the runway centre, half the width plus the edge offset to
            ' the left of the heading.
            PositionFromDistAndHeading(rwy.Posn_Ctr, ((rwy.Width / 2) + offset_From_Edge), (rwy.Heading - 90.0#), toLBase)
            onCourse_Offset_From_End = Double.Parse(.Offset_FromEnd) * k2M_Dist
            from.Hdg = rwy.Heading
            ' CInt rounds the count; an even count puts a light at the centre, an odd one half a
            ' spacing from it. Example: length 3000 and spacing 60 give 50, so lights fall at 0,
            ' 60 … 1500 from the centre.
            Dim nLights As Integer = CInt(rwy.Length / spacing)
            If (nLights Mod 2) = 0 Then offset_From_Thr = 0.0# Else offset_From_Thr = (spacing / 2)
            ' First light shifts the pattern by half a spacing: with spacing 60, 0 becomes 30 and
            ' 30 becomes 0.
            If chkFirstLight.Checked Then offset_From_Thr = (offset_From_Thr + (spacing / 2)) Mod spacing
            Dim bPrimary As Boolean = True
            dxL = offset_From_Thr
AGAIN:
            Dim bOverrun As Boolean = False
            If bPrimary Then
                ' The first pass takes the secondary displaced length and the primary overrun,
                ' starting overrun lights abreast of CtrLine(1); the second pass swaps them and
                ' uses CtrLine(0).
                padding_Sec = rwy.Displaced_Length_Sec
                lightLength_Overrun = rwy.Overrun_Length_Pri
                If lightLength_Overrun > 0.0# Then PositionFromDistAndHeading(rwy.CtrLine(1).Lat, rwy.CtrLine(1).Lon, (rwy.Overrun_Width_Pri / 2.0#) + offset_From_Edge, rwy.Heading - 90.0#, toPad.Lat, toPad.Lon)
            Else
                padding_Sec = rwy.Displaced_Length_Pri
                lightLength_Overrun = rwy.Overrun_Length_Sec
                If lightLength_Overrun > 0.0# Then PositionFromDistAndHeading(rwy.CtrLine(0).Lat, rwy.CtrLine(0).Lon, (rwy.Overrun_Width_Sec / 2.0#) + offset_From_Edge, rwy.Heading - 90.0#, toPad.Lat, toPad.Lon)
            End If
            Do Until dxL > rwy.Length / 2
                from.ModelIndex = -1
                Dim sColor_1 As String = ""
                Dim sColor_2 As String = ""
                If dxL < (rwy.Length / 2) Then
                    ' Caution lights cover the last two thirds of the caution length, e.g. 600 of
                    ' 900, showing Amber/White, or Amber/Red within the displaced length unless
                    ' chkDisplaced_White is set.
                    If (rwy.Length / 2) - dxL <= (onCourse_Offset_From_End * 2 / 3) And (strip.Flags And StripFlag.RWY_EDGE_CAUTION) <> 0 Then
                        If (rwy.Length / 2) - dxL > padding_Sec Or chkDisplaced_White.Checked Then
                            from.ModelIndex = GetModelIndex(cbModelName_Split.Text) : sColor_1 = "Amber" : sColor_2 = "White"
                        Else
                            from.ModelIndex = GetModelIndex(cbModelName_Split.Text) : sColor_1 = "Amber" : sColor_2 = "Red"
                        End If
                    ElseIf (rwy.Length / 2) - dxL > padding_Sec Or chkDisplaced_White.Checked Then
                        ' Outside the caution zone, lights farther from the end than the displaced
                        ' length use the edge model in white; those within it use the split model
                        ' White/Red.
                        from.ModelIndex = GetModelIndex(cbModelName_Edge.Text) : sColor_1 = "White" : sColor_2 = ""
                    Else
                        from.ModelIndex = GetModelIndex(cbModelName_Split.Text) : sColor_1 = "White" : sColor_2 = "Red"
                    End If
                    PositionFromDistAndHeading(toLBase, dxL, from.Hdg, from.Posn)
                ElseIf Math.Abs(dxL - (rwy.Length / 2)) > 1.0 AndAlso lightLength_Overrun > 0.0# Then
                    from.ModelIndex = GetModelIndex(cbModelName_Split.Text) : sColor_1 = "Red" : sColor_2 = "Dark"
                    If dxL < ((rwy.Length / 2) + lightLength_Overrun) Then
                        PositionFromDistAndHeading(toPad, dxL - (rwy.Length / 2), from.Hdg, from.Posn)
                    Else
                        PositionFromDistAndHeading(toPad, lightLength_Overrun, from.Hdg, from.Posn)
                    End If
                    If bPrimary Then iPrimaryLightCount_PostOverrun += 1 Else iSecondaryLightCount_PostOverrun += 1
                End If
                If from.ModelIndex >= 0 Then
                    ' Placement flags keep the strip's intensity bits, always add 8192, and add
                    ' 16384 when the light model is omnidirectional, as CInt(True) is -1.
                    from.Flags = (strip.Flags And 3) Or 8192 Or (CInt(listLights(from.ModelIndex).Omni) And 16384)
                    from.ColorIndex.Clear() : from.ColorIndex.Add(ColorIndex(sColor_1))
                    If sColor_2 <> "" Then from.ColorIndex.Add(ColorIndex(sColor_2))
                    ' from is reused for the next light, so a DeepCopy is stored.
                    If bPrimary Then strip.Placements.Insert(0, from.DeepCopy) Else strip.Placements.Add(from.DeepCopy)
                End If
                dxL += spacing
            Loop
            If bPrimary Then
                bPrimary = False
                from.Hdg = from.Hdg + 180.0#
                ' The second pass starts at spacing minus the first offset: offset 0 gives one
                ' spacing, so the centre light is not placed twice; half a spacing gives half a
                ' spacing, mirroring the first pass.
                dxL = spacing - offset_From_Thr
                GoTo AGAIN
            End If
        End With
    End Sub
    ''' <summary>
    ''' Places centreline lights in two passes from the centre like PlaceLights_Edge, but on a line
    ''' shifted sideways by the signed Offset_FromCL, continuing into each overrun, and with dxL
    ''' advanced at the top of each iteration.
    ''' </summary>
    Private Sub PlaceLights_CL(ByRef rwy As Runway, ByRef strip As Strip)

        Dim dxL, dxL_Start, spacing As Double
        Dim onCourse_Offset_From_End As Double
        Dim cl_Displacement As Double
        Dim placement As New Placement
        Dim fromCL As New LatLon
        Dim toL As New LatLon
        Dim dx As Double
        Dim lightLength_Overrun As Double

        spacing = RwyLightSpacing(rwy, strip.Spacing_Lights)
        ' An empty caution length falls back to 900, used without the k2M_Dist conversion.
        If strip.Offset_FromEnd <> "" Then onCourse_Offset_From_End = Double.Parse(strip.Offset_FromEnd) * k2M_Dist Else onCourse_Offset_From_End = 900.0#

        If strip.Offset_FromCL <> "" Then cl_Displacement = Double.Parse(strip.Offset_FromCL) * k2M_Dist Else cl_Displacement = 0.0#
        ' The signed displacement is passed along heading+90, so the left-side minus sign carries
        ' into it.
        PositionFromDistAndHeading(rwy.Posn_Ctr, cl_Displacement, (rwy.Heading + 90.0#), fromCL)

        placement.Hdg = rwy.Heading
        Dim nLights As Integer = CInt(rwy.Length / spacing)
        ' dxL is advanced before use, so an even count starts at -spacing and puts the first light
        ' at the centre, an odd one at half a spacing.
        If (nLights Mod 2) = 0 Then dxL_Start = -spacing Else dxL_Start = -spacing / 2
        strip.Placements.Clear()

        Dim bPrimary As Boolean = True
        dxL = dxL_Start
        lightLength_Overrun = rwy.Overrun_Length_Pri

AGAIN:
        ' Executed again on GoTo AGAIN, so the alternation restarts at False for the second pass;
        ' this local hides the field of the same name.
        Dim bOverrun As Boolean = False

        Do Until dxL > (rwy.Length / 2) + lightLength_Overrun + spacing
            dxL += spacing
            PositionFromDistAndHeading(fromCL, dxL, placement.Hdg, placement.Posn)
            placement.ModelIndex = -1
            Dim sColor_1, sColor_2 As String
            ' A light counts as on the runway only up to half a spacing short of the half length.
            If dxL < ((rwy.Length / 2) - (spacing / 2)) Then
                ' With centreline caution on, the last caution length alternates: its final third
                ' is all Red/White on the split model, and before that bOverrun flips each light
                ' between Red/White and plain White. Example: 900 gives alternation from 900 to
                ' 300 before the end, then Red/White.
                If (strip.Flags And 2097152) <> 0 And (rwy.Length / 2) - dxL <= onCourse_Offset_From_End Then
                    If ((rwy.Length / 2) - dxL <= (onCourse_Offset_From_End / 3)) Then
                        placement.ModelIndex = GetModelIndex(cbModelName_Split.Text) : sColor_1 = "Red" : sColor_2 = "White"
                    Else
                        If bOverrun Then
                            placement.ModelIndex = GetModelIndex(cbModelName_Edge.Text) : sColor_1 = "White" : sColor_2 = ""
                        Else
                            placement.ModelIndex = GetModelIndex(cbModelName_Split.Text) : sColor_1 = "Red" : sColor_2 = "White"
                        End If
                    End If
                    bOverrun = Not bOverrun
                Else
                    ' Plain lights set bOverrun, so the first light entering the alternating zone
                    ' is plain White.
                    placement.ModelIndex = GetModelIndex(cbModelName_Edge.Text) : sColor_1 = "White" : sColor_2 = "" : bOverrun = True
                End If
            ElseIf Math.Abs(dxL - (rwy.Length / 2)) > 1.0 AndAlso lightLength_Overrun > 0.0# AndAlso dxL < ((rwy.Length / 2) + lightLength_Overrun) Then
                ' Within the overrun, lights are split model White/Dark, placed from the
                ' centreline end point shifted by the same displacement; the ±90 turn with the
                ' reversed heading keeps that shift on the same absolute side in both passes.
                placement.ModelIndex = GetModelIndex(cbModelName_Split.Text) : sColor_1 = "White" : sColor_2 = "Dark"
                If bPrimary Then
                    PositionFromDistAndHeading(rwy.CtrLine(1), cl_Displacement, placement.Hdg + 90.0#, toL)
                Else
                    PositionFromDistAndHeading(rwy.CtrLine(0), cl_Displacement, placement.Hdg - 90.0#, toL)
                End If
                dx = dxL - (rwy.Length / 2)
                PositionFromDistAndHeading(toL, dx, placement.Hdg, placement.Posn)
            Else
                ' Past the overrun, or with no overrun, the pass ends.
                Exit Do
            End If
            If placement.ModelIndex >= 0 Then
                ' Centreline placements carry 4096 on top of the flags used for edge lights.
                placement.Flags = (strip.Flags And 3) Or 4096 Or 8192 Or (CInt(listLights(placement.ModelIndex).Omni) And 16384)
                placement.ColorIndex.Clear() : placement.ColorIndex.Add(ColorIndex(sColor_1))
                If sColor_2 <> "" Then placement.ColorIndex.Add(ColorIndex(sColor_2))
                If bPrimary Then strip.Placements.Insert(0, placement.DeepCopy) Else strip.Placements.Add(placement.DeepCopy)
            End If

        Loop
        If bPrimary Then
            bPrimary = False
            placement.Hdg = rwy.Heading + 180.0#
            lightLength_Overrun = rwy.Overrun_Length_Sec
            ' dxL restarts at -spacing - dxL_Start: 0 for an even count, so the first light is one
            ' spacing out and the centre is not doubled; -spacing/2 for an odd count, mirroring
            ' the first pass.
            dxL = -spacing - dxL_Start
            GoTo AGAIN
        End If
    End Sub
End Class
End Namespace
