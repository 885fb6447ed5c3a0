' Event handlers for the approach-light placement form. Every selection writes its part of the
' shared fFlags bit word: intensity in bits 0–1, runway end in &H4/&H8, complexity in bits 8–10,
' sidebar length in &H20000 and strobe seed in bits 21–23. Nearly every handler then calls
' EnableControls, which works out which fields apply and whether Go may be pressed. btnGo_Click
' rebuilds listStrips_New from the form, doing one pass per runway end. In stock mode it moves to
' the secondary end by checking its radio button, which relies on rbEnd_CheckedChanged to re-run
' InitStrip and switch the end bit in fFlags before the next pass.
Namespace SYRARIX
Partial Public Class PlaceAppLights
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recomputes the Enabled state of every input from the current selections and fFlags, section
    ''' by section. It ends by setting btnGo.Enabled, which needs each checked section to have its
    ''' required fields filled.
    ''' </summary>
    Private Sub EnableControls()
        Dim bEnable As Boolean = rbEnd_Pri.Checked Or rbEnd_Sec.Checked

        lblConfig.Enabled = bEnable
        cbConfig.Enabled = bEnable

        ' The intensity and complexity inputs also need a configuration chosen; SelectedIndex is
        ' -1 while nothing is selected.
        bEnable = bEnable AndAlso cbConfig.SelectedIndex >= 0

        lblIntensity.Enabled = bEnable
        gbIntensity.Enabled = bEnable
        lblComplexity.Enabled = bEnable
        cbComplexity.Enabled = bEnable

        ' The mask &H1 Or &H2 is 3, the intensity field. It is nonzero once an intensity button
        ' has stored 1, 2 or 3, so light sections open only after an intensity and an end are
        ' chosen. This does not depend on cbConfig.
        Dim bLights As Boolean = (fFlags And (&H1 Or &H2)) <> 0 And (rbEnd_Pri.Checked Or rbEnd_Sec.Checked)

        chkTDZone.Enabled = bLights
        chkThreshold.Enabled = bLights
        chkCtrLine.Enabled = bLights
        chkCrossBars.Enabled = bLights

        lblCross_Offset_FromEnd.Enabled = bLights
        lblCross_Width.Enabled = bLights
        lblCross_Qty_Towers.Enabled = bLights
        lblCross_Qty_Lights.Enabled = bLights
        lblCross_Spacing_Lights.Enabled = bLights
        lblCross_ModelName.Enabled = bLights
        lblCross_Offset_FromCL.Enabled = bLights

        chkCross150.Enabled = bLights
        chkCross300.Enabled = bLights
        chkCross450.Enabled = bLights
        chkCross600.Enabled = bLights
        chkCross750.Enabled = bLights

        chkTermBars.Enabled = bLights
        chkStrobes.Enabled = bLights

        ' Each light section below is gated by bLights and its own check box, so unchecking
        ' chkTDZone disables all its fields in one step.
        Dim bTDZone As Boolean = bLights And chkTDZone.Checked

        lblTDZone_Length.Enabled = bTDZone
        tbTDZone_Length.Enabled = bTDZone
        lblTDZone_Offset_FromCL.Enabled = bTDZone
        tbTDZone_Offset_FromCL.Enabled = bTDZone

        lblTDZone_Spacing_Towers.Enabled = bTDZone
        tbTDZone_Spacing_Towers.Enabled = bTDZone

        lblTDZone_ModelName.Enabled = bTDZone
        cbTDZone_ModelName.Enabled = bTDZone

        lblTDZone_Qty_Lights.Enabled = bTDZone
        tbTDZone_Qty_Lights.Enabled = bTDZone
        lblTDZone_Spacing_Lights.Enabled = bTDZone
        tbTDZone_Spacing_Lights.Enabled = bTDZone

        Dim bThreshold As Boolean = bLights And chkThreshold.Checked

        lblThreshold_Extension.Enabled = bThreshold
        tbThreshold_Extension.Enabled = bThreshold

        lblThreshold_Spacing_Lights.Enabled = bThreshold
        tbThreshold_Spacing_Lights.Enabled = bThreshold

        lblThreshold_Offset_FromEnd.Enabled = bThreshold
        tbThreshold_Offset_FromEnd.Enabled = bThreshold

        lblThreshold_ModelName.Enabled = bThreshold
        cbThreshold_ModelName.Enabled = bThreshold

        chkThreshold_Cntr.Enabled = bThreshold

        ' A threshold offset typed as negative, such as "-30", keeps chkNoSurface disabled even
        ' when the threshold section is on. The test is on the raw text, so it holds before the
        ' box is validated.
        chkNoSurface.Enabled = bThreshold And Not tbThreshold_Offset_FromEnd.Text.StartsWith("-")

        Dim bCtr As Boolean = bLights And chkCtrLine.Checked

        lblCtrLine_Qty_Lights.Enabled = bCtr
        lblCtrLine_Spacing_Lights.Enabled = bCtr

        lblCtrLine_ModelName.Enabled = bCtr

        ' bCalvert picks between two center-line layouts: a single length/spacing/model set when
        ' it is false, or three banded sets (0–300, 300–600, 600–900) when it is true. Only one
        ' layout is enabled at a time.
        Dim bCtrNotCalvert As Boolean = bCtr And Not bCalvert

        lblCtrLine_Length.Enabled = bCtrNotCalvert
        tbCtrLine_Length.Enabled = bCtrNotCalvert

        lblCtrLine_Spacing_Towers.Enabled = bCtrNotCalvert
        tbCtrLine_Spacing_Towers.Enabled = bCtrNotCalvert

        tbCtrline_Qty_Lights.Enabled = bCtrNotCalvert
        tbCtrLine_Spacing_Lights.Enabled = bCtrNotCalvert

        cbCtrLine_ModelName.Enabled = bCtrNotCalvert

        Dim bCtrCalvert As Boolean = bCtr And bCalvert

        lblCtrLine_0_300.Enabled = bCtrCalvert
        tbCtrLine_0_300_Qty_Lights.Enabled = bCtrCalvert
        tbCtrLine_0_300_Spacing_Lights.Enabled = bCtrCalvert

        cbCtrLine_0_300_ModelName.Enabled = bCtrCalvert

        chkAlternate.Enabled = bCtrCalvert

        lblCtrLine_300_600.Enabled = bCtrCalvert
        tbCtrLine_300_600_Qty_Lights.Enabled = bCtrCalvert
        tbCtrLine_300_600_Spacing_Lights.Enabled = bCtrCalvert

        cbCtrLine_300_600_ModelName.Enabled = bCtrCalvert
        lblCtrLine_600_900.Enabled = bCtrCalvert
        tbCtrLine_600_900_Qty_Lights.Enabled = bCtrCalvert
        tbCtrLine_600_900_Spacing_Lights.Enabled = bCtrCalvert

        cbCtrLine_600_900_ModelName.Enabled = bCtrCalvert

        Dim bTerm As Boolean = bLights And chkTermBars.Checked

        gbTerm.Enabled = bTerm
        ' The sidebar length group applies only with the Sidebars radio and the wing-bar box only
        ' with the TermBar radio. The offset, quantity, spacing and model fields below are shared
        ' by both choices.
        gbSideBars_Length.Enabled = bTerm And rbTerm_Sidebars.Checked
        chkTerm_WingBar.Enabled = bTerm And rbTerm_TermBar.Checked

        lblSideBars_Offset_FromCL.Enabled = bTerm
        tbSideBars_Offset_FromCL.Enabled = bTerm

        lblSideBars_Qty_Lights.Enabled = bTerm
        tbSideBars_Qty_Lights.Enabled = bTerm
        lblSideBars_Spacing_Lights.Enabled = bTerm
        tbSideBars_Spacing_Lights.Enabled = bTerm

        lblSideBars_ModelName.Enabled = bTerm
        cbSideBars_ModelName.Enabled = bTerm

        Dim bCrossBar As Boolean = bLights And chkCrossBars.Checked

        ' These assignments override the crossbar labels set earlier from bLights alone, so the
        ' labels finally also need chkCrossBars.
        lblCross_Offset_FromEnd.Enabled = bCrossBar
        lblCross_Width.Enabled = bCrossBar
        lblCross_Offset_FromCL.Enabled = bCrossBar
        lblCross_Qty_Towers.Enabled = bCrossBar
        lblCross_Qty_Lights.Enabled = bCrossBar
        lblCross_Spacing_Lights.Enabled = bCrossBar
        lblCross_ModelName.Enabled = bCrossBar

        Dim bStrobes As Boolean = bLights And chkStrobes.Checked

        lblStrobes_Seed.Enabled = bStrobes
        udStrobes_Seed.Enabled = bStrobes

        lblStrobes_Qty_Towers.Enabled = bStrobes
        tbStrobes_Qty_Towers.Enabled = bStrobes

        ' The strobe tower spacing, offset and model apply only once a tower quantity has been
        ' typed. An empty quantity leaves just the seed and quantity open.
        bStrobes = bStrobes And tbStrobes_Qty_Towers.Text <> ""

        lblStrobes_Spacing_Towers.Enabled = bStrobes
        tbStrobes_Spacing_Towers.Enabled = bStrobes
        lblStrobes_Offset_FromEnd.Enabled = bStrobes
        tbStrobes_Offset_FromEnd.Enabled = bStrobes

        lblStrobes_ModelName.Enabled = bStrobes
        cbStrobes_ModelName.Enabled = bStrobes

        ' REIL is gated separately from the tower quantity, so it stays available with zero or no
        ' strobe towers.
        Dim bStrobes_REIL As Boolean = bLights And chkStrobes.Checked

        chkStrobes_REIL.Enabled = bStrobes_REIL

        bStrobes_REIL = bStrobes_REIL And chkStrobes_REIL.Checked

        lblStrobes_Offset_FromEnd_REIL.Enabled = bStrobes_REIL
        tbStrobes_Offset_FromEnd_REIL.Enabled = bStrobes_REIL
        lblStrobes_Offset_FromEdge_REIL.Enabled = bStrobes_REIL
        tbStrobes_Offset_FromEdge_REIL.Enabled = bStrobes_REIL
        lblStrobes_ModelName_REIL.Enabled = bStrobes_REIL
        cbStrobes_ModelName_REIL.Enabled = bStrobes_REIL

        Dim bBase As Boolean = bLights
        ' Non-short-circuit And makes each Crossbar_Enable call run even after an earlier row has
        ' failed, so all five rows always get their Enabled state updated. bCrossbars ends True
        ' only if every row is either off or complete.
        Dim bCrossbars As Boolean = bBase And Crossbar_Enable(bBase, chkCross150, tbCross150_Offset_fromEnd, tbCross150_Width, tbCross150_Offset_FromCL, tbCross150_Qty_Towers, tbCross150_Qty_Lights, tbCross150_Spacing_Lights, cbCross150_ModelName)

        bBase = bLights
        bCrossbars = bCrossbars And Crossbar_Enable(bBase, chkCross300, tbCross300_Offset_fromEnd, tbCross300_Width, tbCross300_Offset_FromCL, tbCross300_Qty_Towers, tbCross300_Qty_Lights, tbCross300_Spacing_Lights, cbCross300_ModelName)

        bBase = bLights
        bCrossbars = bCrossbars And Crossbar_Enable(bBase, chkCross450, tbCross450_Offset_fromEnd, tbCross450_Width, tbCross450_Offset_FromCL, tbCross450_Qty_Towers, tbCross450_Qty_Lights, tbCross450_Spacing_Lights, cbCross450_ModelName)

        bBase = bLights
        bCrossbars = bCrossbars And Crossbar_Enable(bBase, chkCross600, tbCross600_Offset_fromEnd, tbCross600_Width, tbCross600_Offset_FromCL, tbCross600_Qty_Towers, tbCross600_Qty_Lights, tbCross600_Spacing_Lights, cbCross600_ModelName)

        bBase = bLights
        bCrossbars = bCrossbars And Crossbar_Enable(bBase, chkCross750, tbCross750_Offset_fromEnd, tbCross750_Width, tbCross750_Offset_FromCL, tbCross750_Qty_Towers, tbCross750_Qty_Lights, tbCross750_Spacing_Lights, cbCross750_ModelName)

        ' Each section contributes "unchecked OR complete". A quantity of exactly "1" waives the
        ' spacing field: TD zone quantity "1" with empty spacing passes, while "2" with empty
        ' spacing keeps Go disabled. Calvert bands with an empty quantity are skipped. Strobe
        ' quantity is read with Val, so "" or "0" gives 0 and the tower fields are not required.
        ' Crossbars are covered by bCrossbars.
        btnGo.Enabled = bLights AndAlso bCrossbars AndAlso _
            (Not chkTDZone.Checked OrElse (tbTDZone_Spacing_Towers.Text <> "" AndAlso tbTDZone_Offset_FromCL.Text <> "" AndAlso tbTDZone_Qty_Lights.Text <> "" AndAlso (tbTDZone_Qty_Lights.Text = "1" OrElse tbTDZone_Spacing_Lights.Text <> "") AndAlso cbTDZone_ModelName.Text <> "")) AndAlso _
            (Not chkThreshold.Checked OrElse (tbThreshold_Spacing_Lights.Text <> "" AndAlso tbThreshold_Offset_FromEnd.Text <> "" AndAlso cbThreshold_ModelName.Text <> "")) AndAlso _
            (Not chkCtrLine.Checked OrElse ( _
                (bCalvert AndAlso _
                 (tbCtrLine_0_300_Qty_Lights.Text = "" OrElse ((tbCtrLine_0_300_Qty_Lights.Text = "1" OrElse tbCtrLine_0_300_Spacing_Lights.Text <> "") AndAlso _
                  cbCtrLine_0_300_ModelName.Text <> "")) AndAlso _
                    ( _
                        (tbCtrLine_300_600_Qty_Lights.Text = "" OrElse ((tbCtrLine_300_600_Qty_Lights.Text = "1" OrElse tbCtrLine_300_600_Spacing_Lights.Text <> "") AndAlso _
                        cbCtrLine_300_600_ModelName.Text <> "")) AndAlso _
                        (tbCtrLine_600_900_Qty_Lights.Text = "" OrElse ((tbCtrLine_600_900_Qty_Lights.Text = "1" OrElse tbCtrLine_600_900_Spacing_Lights.Text <> "") _
                        AndAlso cbCtrLine_600_900_ModelName.Text <> "")))) OrElse ((Not bCalvert) AndAlso _
                         tbCtrLine_Length.Text <> "" AndAlso tbCtrLine_Spacing_Towers.Text <> "" AndAlso tbCtrline_Qty_Lights.Text <> "" AndAlso (tbCtrline_Qty_Lights.Text = "1" OrElse tbCtrLine_Spacing_Lights.Text <> "") _
                         AndAlso cbCtrLine_ModelName.Text <> ""))) AndAlso _
            (Not chkTermBars.Checked OrElse ((rbTerm_TermBar.Checked Or rbSideBars_Length_150.Checked Or rbSideBars_Length_300.Checked) AndAlso tbSideBars_Offset_FromCL.Text <> "" AndAlso tbSideBars_Qty_Lights.Text <> "" AndAlso (tbSideBars_Qty_Lights.Text = "1" OrElse tbSideBars_Spacing_Lights.Text <> "") AndAlso cbSideBars_ModelName.Text <> "")) AndAlso _
            (Not chkStrobes.Checked OrElse ((Val(tbStrobes_Qty_Towers.Text) = 0 OrElse (tbStrobes_Spacing_Towers.Text <> "" AndAlso tbStrobes_Offset_FromEnd.Text <> "" AndAlso cbStrobes_ModelName.Text <> "")) AndAlso _
                                             (Not chkStrobes_REIL.Checked OrElse (tbStrobes_Offset_FromEnd_REIL.Text <> "" AndAlso tbStrobes_Offset_FromEdge_REIL.Text <> "" AndAlso cbStrobes_ModelName_REIL.Text <> ""))))

    End Sub

    Private Sub cbComplexity_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbComplexity.SelectedIndexChanged
        ' Stores the complexity index plus one in bits 8–10 (mask &H700). Index 2 gives 3 << 8 =
        ' &H300, and no selection (-1) gives 0. The three-bit field holds indexes 0 to 6.
        fFlags = (fFlags And Not &H700) Or ((cbComplexity.SelectedIndex + 1) << 8)
    End Sub

    ''' <summary>
    ''' Sets one crossbar row's Enabled states and reports whether that row blocks Go. The row's
    ''' check box needs both bBase and the master crossbar box. Its fields need that check box both
    ''' enabled and checked.
    ''' </summary>
    Private Function Crossbar_Enable(ByVal bBase As Boolean, ByRef chk As System.Windows.Forms.CheckBox, ByRef tbDist As System.Windows.Forms.TextBox, ByRef tbLength As System.Windows.Forms.TextBox, ByRef tbOffset As System.Windows.Forms.TextBox, ByRef tbQty_Towers As TextBox, ByRef tbQty_Lights As System.Windows.Forms.TextBox, ByRef tbSpacing As System.Windows.Forms.TextBox, ByRef cbModelName As System.Windows.Forms.ComboBox) As Boolean
        chk.Enabled = bBase And chkCrossBars.Checked

        bBase = (bBase And chk.Checked) And chk.Enabled

        tbDist.Enabled = bBase
        tbLength.Enabled = bBase
        tbOffset.Enabled = bBase
        tbQty_Towers.Enabled = bBase
        tbQty_Lights.Enabled = bBase
        tbSpacing.Enabled = bBase

        cbModelName.Enabled = bBase

        ' True when the row is off, or when every field is filled. Spacing may stay empty when the
        ' light quantity is exactly "1".
        Return Not bBase OrElse (tbDist.Text <> "" AndAlso tbLength.Text <> "" AndAlso tbOffset.Text <> "" AndAlso tbQty_Towers.Text <> "" AndAlso tbQty_Lights.Text <> "" AndAlso (tbQty_Lights.Text = "1" Or tbSpacing.Text <> "") AndAlso cbModelName.Text <> "")
    End Function

    ''' <summary>
    ''' KeyDown fires before the key's character reaches the text. EnableControls here therefore
    ''' sees the text as it was before this key, and the LostFocus and TextChanged handlers
    ''' recompute from the final text.
    ''' </summary>
    Private Sub tb_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
                 tbCtrLine_Length.KeyDown, udStrobes_Seed.KeyDown, tbStrobes_Offset_FromEnd.KeyDown, tbCross150_Width.KeyDown, tbCross300_Width.KeyDown, tbCross750_Width.KeyDown, tbCross600_Width.KeyDown, tbCross450_Width.KeyDown, _
                 tbCross750_Spacing_Lights.KeyDown, tbCross600_Spacing_Lights.KeyDown, tbCross450_Spacing_Lights.KeyDown, tbCross300_Spacing_Lights.KeyDown, tbCross150_Spacing_Lights.KeyDown, tbSideBars_Offset_FromCL.KeyDown, _
                 tbThreshold_Spacing_Lights.KeyDown, tbThreshold_Extension.KeyDown, tbTDZone_Offset_FromCL.KeyDown, tbTDZone_Spacing_Towers.KeyDown, tbCtrLine_Spacing_Towers.KeyDown, tbThreshold_Offset_FromEnd.KeyDown, _
                 tbCross150_Offset_FromCL.KeyDown, tbCross300_Offset_FromCL.KeyDown, tbCross450_Offset_FromCL.KeyDown, tbCross600_Offset_FromCL.KeyDown, tbCross750_Offset_FromCL.KeyDown, tbStrobes_Spacing_Towers.KeyDown, _
                 tbStrobes_Offset_FromEnd_REIL.KeyDown, tbStrobes_Offset_FromEdge_REIL.KeyDown

        If e.KeyCode = (Keys.Return) Then lblConfig.Focus()
        EnableControls()
    End Sub

    Private Sub cbModelName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        cbCtrLine_ModelName.SelectedIndexChanged, cbCross150_ModelName.SelectedIndexChanged, cbSideBars_ModelName.SelectedIndexChanged, cbThreshold_ModelName.SelectedIndexChanged, cbStrobes_ModelName.SelectedIndexChanged, _
        cbCtrLine_0_300_ModelName.SelectedIndexChanged, cbCtrLine_300_600_ModelName.SelectedIndexChanged, cbCtrLine_600_900_ModelName.SelectedIndexChanged, cbStrobes_ModelName_REIL.SelectedIndexChanged
        ' ConfigureDialog(False) runs before EnableControls, so the enable pass sees whatever the
        ' dialog setup has changed after a model is chosen.
        ConfigureDialog(False)
        EnableControls()
    End Sub

    Private Sub rbIntensity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbIntensity_Hi.CheckedChanged, rbIntensity_Med.CheckedChanged, rbIntensity_Lo.CheckedChanged
        Dim rb As RadioButton
        Dim fInt As Int32

        ' CheckedChanged fires for both the button being cleared and the one being set. Only the
        ' newly checked button updates fFlags.
        rb = CType(sender, RadioButton)
        If rb.Checked Then
            ' CInt(True) is -1 in VB, so each term keeps its mask only for the sender. Lo gives 1,
            ' Med gives 2 and Hi gives 3.
            fInt = (CInt(sender Is rbIntensity_Lo) And 1) Or (CInt(sender Is rbIntensity_Med) And 2) Or (CInt(sender Is rbIntensity_Hi) And 3)
            ' Not binds tighter than And, and And tighter than Or. This reads as (fFlags And Not
            ' 3) Or fInt, replacing only the two intensity bits.
            fFlags = fFlags And Not &H3 Or fInt

            EnableControls()
        End If
    End Sub

    Private Sub rbEnd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEnd_Sec.CheckedChanged, rbEnd_Pri.CheckedChanged
        Dim rb As RadioButton
        Dim fEnd As Int32

        rb = CType(sender, RadioButton)
        If rb.Checked Then
            ' InitStrip receives both end states before fFlags is updated. btnGo_Click depends on
            ' this handler when it switches to the secondary end.
            InitStrip(rbEnd_Pri.Checked, rbEnd_Sec.Checked)

            ' The sender picks its end bit. For rbEnd_Sec, -1 And &H8 gives &H8, and the next line
            ' clears &H4 so only one end bit is ever set here.
            fEnd = (CInt(sender Is rbEnd_Pri) And &H4) Or (CInt(sender Is rbEnd_Sec) And &H8)
            fFlags = (fFlags And Not (&H4 Or &H8)) Or fEnd

            EnableControls()
        End If
    End Sub

    Private Sub chkTerm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbTerm_TermBar.CheckedChanged, rbTerm_Sidebars.CheckedChanged
        EnableControls()
    End Sub

    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStrobes.CheckedChanged, chkTermBars.CheckedChanged, chkCross150.CheckedChanged, chkCross750.CheckedChanged, chkCross600.CheckedChanged, chkCross450.CheckedChanged, _
        chkCross300.CheckedChanged, chkStrobes_REIL.CheckedChanged, chkThreshold.CheckedChanged, chkTDZone.CheckedChanged, chkCtrLine.CheckedChanged, chkCrossBars.CheckedChanged
        EnableControls()
    End Sub

    Private Sub tbSingle_PosOnly_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        tbCtrLine_Length.LostFocus, tbStrobes_Offset_FromEnd.LostFocus, tbCross150_Width.LostFocus, tbCross300_Width.LostFocus, tbCross750_Width.LostFocus, tbCross600_Width.LostFocus, tbCross450_Width.LostFocus, _
        tbCross750_Spacing_Lights.LostFocus, tbCross600_Spacing_Lights.LostFocus, tbCross450_Spacing_Lights.LostFocus, tbCross300_Spacing_Lights.LostFocus, tbCross150_Spacing_Lights.LostFocus, tbSideBars_Offset_FromCL.LostFocus, _
        tbThreshold_Spacing_Lights.LostFocus, tbThreshold_Extension.LostFocus, tbTDZone_Offset_FromCL.LostFocus, tbTDZone_Spacing_Towers.LostFocus, tbCtrLine_Spacing_Towers.LostFocus, _
        tbCross150_Offset_FromCL.LostFocus, tbCross300_Offset_FromCL.LostFocus, tbCross450_Offset_FromCL.LostFocus, tbCross600_Offset_FromCL.LostFocus, tbCross750_Offset_FromCL.LostFocus, _
        tbStrobes_Spacing_Towers.LostFocus, tbStrobes_Offset_FromEdge_REIL.LostFocus
        Dim tb As TextBox
        Dim fValue As Single

        tb = CType(sender, TextBox)

        ' The extension text is copied before the check below, so it holds the text as typed even
        ' when it is refused.
        If sender Is tbThreshold_Extension Then
            sThreshold_Extension = tb.Text
        End If

        ' Empty text is accepted; any other text must parse as a Single greater than zero.
        If Not (tb.Text = "") Then
            ' Parsing follows the current culture's number format. "2.5" passes, while "0", "-3"
            ' or "abc" go to InputError_TB.
            If Not (Single.TryParse(tb.Text, fValue) AndAlso fValue > 0) Then
                InputError_TB(sender, "")
            End If
        End If
        ' Also after a refused or emptied box, so Place Lights is not left on for an empty one.
        EnableControls()
    End Sub

    Private Sub tbSingle_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbThreshold_Offset_FromEnd.LostFocus, tbStrobes_Offset_FromEnd_REIL.LostFocus
        EnableControls()
    End Sub

    ''' <summary>
    ''' Quantity boxes steer enabling on every keystroke, because "1" waives spacing and an empty
    ''' strobe tower count closes its fields. They therefore recompute on each text change rather
    ''' than waiting for focus loss.
    ''' </summary>
    Private Sub tb_Qty_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbCross150_Qty_Lights.TextChanged, tbCross750_Qty_Lights.TextChanged, tbCross600_Qty_Lights.TextChanged, tbCross450_Qty_Lights.TextChanged, tbCross300_Qty_Lights.TextChanged, _
    tbThreshold_Extension.TextChanged, tbTDZone_Qty_Lights.TextChanged, _
    tbCtrline_Qty_Lights.TextChanged, tbSideBars_Qty_Lights.TextChanged, tbStrobes_Qty_Towers.TextChanged, _
    tbCtrLine_0_300_Qty_Lights.TextChanged, tbCtrLine_300_600_Qty_Lights.TextChanged, tbCtrLine_600_900_Qty_Lights.TextChanged
        EnableControls()
    End Sub

    Private Sub rbSide_Length_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSideBars_Length_300.CheckedChanged, rbSideBars_Length_150.CheckedChanged
        ' The 150 and 300 buttons both fire on a switch. Each call reads rbSideBars_Length_300
        ' directly, so &H20000 ends set exactly when 300 is checked, whatever order the events
        ' arrive in.
        fFlags = fFlags And Not &H20000 Or (CInt(rbSideBars_Length_300.Checked) And &H20000)
        EnableControls()
    End Sub

    Private Sub udStrobe_Seed_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udStrobes_Seed.ValueChanged
        Dim iValue As Int32

        iValue = Convert.ToInt32(udStrobes_Seed.Value - 1)
        ' The seed minus one goes into bits 21–23 (mask &H7 << 21 = &HE00000). Seed 1 stores 0 and
        ' seed 8 stores 7, the largest value the field holds.
        fFlags = (fFlags And Not (&H7 << 21)) Or (iValue << 21)
        EnableControls()
    End Sub

    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click

        Dim strip_New As Definitions.Strip
        Dim bEnd As Boolean
        Dim bSkip As Boolean
        Dim iModel_CtrLine As Int32 = -1

        ' listStrips_New is cleared first, so it holds only the strips from this click. Choosing
        ' "None" leaves it with one empty Strip.
        listStrips_New.Clear()

        If cbConfig.Text.Equals("None") = False Then

            stripTDZone = Nothing
            stripThreshold = Nothing
            stripCtrline = Nothing
            stripCrossBar_150 = Nothing
            stripCrossBar_300 = Nothing
            stripCrossBar_450 = Nothing
            stripCrossBar_600 = Nothing
            stripCrossBar_750 = Nothing
            stripSideBars = Nothing
            stripTermBars = Nothing
            stripWingBars = Nothing
            stripStrobes = Nothing

            ' One strip_New carries the shared SurfaceRef and segment 0, and it is handed to every
            ' Process call in both passes.
            strip_New = New Definitions.Strip

            With strip_New
                .SurfaceRef = sSurfaceRef
                .SegmentIndex = 0

                rwyWidth = rwy.Width
                ' The usable length excludes both displaced thresholds. For example, 3000 with
                ' displacements of 200 and 100 gives 2700.
                rwyLength = rwy.Length - (rwy.Displaced_Length_Pri + rwy.Displaced_Length_Sec)
                rwyPosn_Ctr = rwy.Posn_Ctr

                ' In stock mode the loop starts on the primary end and makes a second pass for the
                ' secondary end.
                If (bGetStock) Then
                    rbEnd_Pri.Checked = True
                End If

                Do
                    bEnd = rbEnd_Pri.Checked

                    ' Flags are copied from fFlags on every pass; each end branch below clears the
                    ' other end's bit so a pass keeps only its own end.
                    .Flags = fFlags
                    .Config = cbConfig.Text

                    bSkip = False

                    ' The pass runs only when the checked radio matches the end bit stored in
                    ' fFlags. The threshold point lies the displaced distance along the runway
                    ' heading from center-line end 0. bSkip set to True means this pass builds
                    ' lights.
                    If bEnd And (.Flags And &H4) <> 0 Then
                        bDisplaced = (rwy.Displaced_Length_Pri > 0)

                        .Flags = (.Flags And Not &H8)

                        rwyHeading = rwy.Heading
                        PositionFromDistAndHeading(rwy.CtrLine(0), rwy.Displaced_Length_Pri, rwyHeading, rwyPosn_Threshold)

                        bSkip = True
                    ElseIf (Not bEnd) And (.Flags And &H8) <> 0 Then
                        bDisplaced = (rwy.Displaced_Length_Sec > 0)

                        .Flags = (.Flags And Not &H4)

                        ' The secondary end faces the opposite way, heading + 180, and measures
                        ' its displacement from center-line end 1.
                        rwyHeading = rwy.Heading + 180.0
                        PositionFromDistAndHeading(rwy.CtrLine(1), rwy.Displaced_Length_Sec, rwyHeading, rwyPosn_Threshold)

                        bSkip = True
                    End If

                    If bSkip Then
                        If chkTDZone.Checked Then
                            ProcessTDZone(strip_New)
                        End If

                        If chkThreshold.Checked Then
                            ProcessThreshold(strip_New)
                        Else
                            ' With no threshold section, lenAppCL is reset to 0 so no value from
                            ' an earlier pass carries over.
                            lenAppCL = 0
                        End If

                        If chkCtrLine.Checked Then
                            If (ProcessCtrline(strip_New)) Then
                                ' The center-line model index is read from the last strip in
                                ' listStrips_New after ProcessCtrline reports success. It is
                                ' passed to ProcessTermBars, and stays -1 if no center line was
                                ' made.
                                iModel_CtrLine = GetModelIndex(listStrips_New(listStrips_New.Count - 1).ModelName)
                            End If
                        End If

                        If chkCrossBars.Checked Then
                            ProcessCrossbar(strip_New, chkCross150, &H24, tbCross150_Offset_fromEnd, tbCross150_Width, tbCross150_Offset_FromCL, tbCross150_Qty_Towers, tbCross150_Qty_Lights, tbCross150_Spacing_Lights, cbCross150_ModelName)
                            ProcessCrossbar(strip_New, chkCross300, &H25, tbCross300_Offset_fromEnd, tbCross300_Width, tbCross300_Offset_FromCL, tbCross300_Qty_Towers, tbCross300_Qty_Lights, tbCross300_Spacing_Lights, cbCross300_ModelName)
                            ProcessCrossbar(strip_New, chkCross450, &H26, tbCross450_Offset_fromEnd, tbCross450_Width, tbCross450_Offset_FromCL, tbCross450_Qty_Towers, tbCross450_Qty_Lights, tbCross450_Spacing_Lights, cbCross450_ModelName)
                            ProcessCrossbar(strip_New, chkCross600, &H27, tbCross600_Offset_fromEnd, tbCross600_Width, tbCross600_Offset_FromCL, tbCross600_Qty_Towers, tbCross600_Qty_Lights, tbCross600_Spacing_Lights, cbCross600_ModelName)
                            ProcessCrossbar(strip_New, chkCross750, &H28, tbCross750_Offset_fromEnd, tbCross750_Width, tbCross750_Offset_FromCL, tbCross750_Qty_Towers, tbCross750_Qty_Lights, tbCross750_Spacing_Lights, cbCross750_ModelName)
                        End If

                        If chkTermBars.Checked Then
                            ProcessTermBars(strip_New, iModel_CtrLine)
                        End If

                        If chkStrobes.Checked Then
                            ProcessStrobes(strip_New)
                        End If
                    End If

                    ' Without stock mode the loop makes a single pass. In stock mode it ends after
                    ' the secondary pass.
                    If (bGetStock = False) Or rbEnd_Sec.Checked Then
                        Exit Do
                    End If

                    ' Checking the secondary radio fires rbEnd_CheckedChanged, which re-runs
                    ' InitStrip and swaps the &H4 bit for &H8 in fFlags. The next pass then takes
                    ' the secondary-end branch.
                    rbEnd_Sec.Checked = True
                Loop
            End With
        Else
            listStrips_New.Add(New Definitions.Strip)
        End If

        ' stripCtrline is cleared on every path before the form closes.
        stripCtrline = Nothing
        Close()

    End Sub

    ''' <summary>
    ''' Strips with no placements are dropped without being added.
    ''' </summary>
    Private Sub SaveStrip(ByRef strip As Definitions.Strip, ByVal bChkOnRunway As Boolean)
        If (strip.Placements.Count > 0) Then
            strip.Placements.ForEach(Sub(p) p.Flags = p.Flags Or PlacementFlag.AGL) ' their heights are above the ground
            ' The AGL flag is already set on every placement when MakePoints_Strip and,
            ' optionally, CheckOnRunway receive the strip.
            MakePoints_Strip(strip)
            If (bChkOnRunway) Then
                CheckOnRunway(strip, True)
            End If

            listStrips_New.Add(strip)
        End If

    End Sub

End Class
End Namespace
