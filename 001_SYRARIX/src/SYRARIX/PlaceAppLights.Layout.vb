' Lays out the runway-lighting dialog at run time from the current font height. ConfigureDialog
' first sets the label texts that carry the distance units. It then sums the widths of each row of
' label/field pairs to find the widest row, walks down the form placing each section centred on
' that width, and finally sizes the client area to fit. Every gap is a multiple of FontHeight, so
' the layout scales with the font. The running lHeight and lY values carry the vertical position
' from one section to the next, so the sections must be placed in the order written.
Option Strict Off
Option Explicit On

Namespace SYRARIX
Partial Public Class PlaceAppLights
    Inherits System.Windows.Forms.Form

#Region "Designer Events"

    ''' <summary>
    ''' Position flows top to bottom through lHeight, and through lY where a section has several
    ''' rows. bCalvert swaps the standard centreline row for a three-row table, adds three crossbar
    ''' rows and hides the terminating-bar section. bCustom clears the crossbar checkbox texts and
    ''' shows the distance heading.
    ''' </summary>
    Private Sub ConfigureDialog(ByVal bResized As Boolean)
        '------------------------------------------------------------
        'Method to configure dialog on open or resize, based on font.
        'If resized(ie bResized=true) then must have been opened
        'so most dimensions will be set.
        '------------------------------------------------------------
        Dim lHeight As Integer
        Dim lX As Integer
        Dim w1 As Integer
        Dim w2 As Integer
        Dim w3 As Integer
        Dim w4 As Integer
        Dim w5 As Integer
        Dim w6 As Integer
        Dim lWidth_Max As Integer
        Dim lHSpace As Integer
        Dim lVSpace As Integer
        Dim lHeight_3Line As Integer
        Dim lLeft_GB As Integer
        Dim lY As Integer
        Dim lX_Next As Integer

        ' All spacing derives from FontHeight. For example, with FontHeight = 16, lHSpace is 32
        ' (the horizontal gap between pairs and the side margin) and lVSpace is 4. Integer
        ' division truncates, so FontHeight = 13 gives lVSpace = 3.
        lHSpace = FontHeight * 2
        lHeight_3Line = FontHeight * 5 \ 2
        lVSpace = FontHeight \ 4

        '===================================================================
        'set all headings and units
        lblTDZone_Length.Text = "Length (" & sUnits_Dist & ")"
        lblTDZone_Offset_FromCL.Text = "Offset from C/L (" & sUnits_Dist & ")"
        lblTDZone_Spacing_Towers.Text = "Longitudinal Spacing (" & sUnits_Dist & ")"
        lblTDZone_Spacing_Lights.Text = "Spacing (" & sUnits_Dist & ")"

        lblThreshold_Extension.Text = "Extension Each Side (" & sUnits_Dist & ")"
        lblThreshold_Spacing_Lights.Text = "Lateral Spacing (" & sUnits_Dist & ")"
        lblThreshold_Offset_FromEnd.Text = "Offset from Runway End (" & sUnits_Dist & ")"

        lblCtrLine_Length.Text = "Length (" & sUnits_Dist & ")"
        lblCtrLine_Spacing_Towers.Text = "Longitudinal Spacing (" & sUnits_Dist & ")"
        lblCtrLine_Spacing_Lights.Text = "Spacing (" & sUnits_Dist & ")"

        lblSideBars_Spacing_Lights.Text = "Spacing (" & sUnits_Dist & ")"

        lblCross_Offset_fromEnd.Text = "Dist. (" & sUnits_Dist & ")"
        lblCross_Width.Text = "Width (" & sUnits_Dist & ")"
        lblCross_Offset_FromCL.Text = "Offset from" & vbCrLf & "C/L (" & sUnits_Dist & ")"
        lblCross_Spacing_Lights.Text = "Spacing (" & sUnits_Dist & ")"

        lblSideBars_Offset_FromCL.Text = "Offset from C/L  (" & sUnits_Dist & ")"

        lblStrobes_Offset_FromEnd.Text = "Distance to Inner Strobe (" & sUnits_Dist & ")"
        lblStrobes_Spacing_Towers.Text = " Longitudinal Spacing (" & sUnits_Dist & ")"

        ' Metric row labels are used for Calvert, or for custom when k2M_Dist is exactly 1.0;
        ' every other case gets the feet labels.
        If bCalvert Or (bCustom And k2M_Dist = 1.0) Then
            rbSideBars_Length_150.Text = "150m"
            rbSideBars_Length_300.Text = "300m"
        Else
            rbSideBars_Length_150.Text = "500ft"
            rbSideBars_Length_300.Text = "1000ft"
        End If

        ' In custom mode the crossbar checkboxes carry no text, so their widths depend only on the
        ' box itself.
        If bCustom Then
            chkCross150.Text = ""
            chkCross300.Text = ""
            chkCross450.Text = ""
            chkCross600.Text = ""
            chkCross750.Text = ""
        Else
            chkCross150.Text = "500'/150m"
            chkCross300.Text = "1000'/300m"
            chkCross450.Text = "450m"
            chkCross600.Text = "600m"
            chkCross750.Text = "750m"
        End If

        '===================================================================
        'configure the end and intensity gb's

        ConfigureGroupBox({rbEnd_Pri, rbEnd_Sec}, 1, False, gbEnd)
        ConfigureGroupBox({rbIntensity_Lo, rbIntensity_Med, rbIntensity_Hi}, 1, False, gbIntensity)
        ConfigureGroupBox({rbSideBars_Length_150, rbSideBars_Length_300}, 1, False, gbSideBars_Length)

        '===================================================================
        'determine max width for setting main panel width
        'determine all component widths
        w1 = lblTDZone_Length.Width + tbTDZone_Length.Width _
            + lblTDZone_Offset_FromCL.Width + tbTDZone_Offset_FromCL.Width _
            + lblTDZone_Spacing_Towers.Width + tbTDZone_Spacing_Towers.Width _
            + lblTDZone_Qty_Lights.Width + tbTDZone_Qty_Lights.Width _
            + lblTDZone_Spacing_Lights.Width + tbTDZone_Spacing_Lights.Width _
            + lblTDZone_ModelName.Width + cbTDZone_ModelName.Width _
            + (lHSpace * 5)

        ' The threshold row also counts chkNoSurface, which is placed to the right of the model
        ' combo box. It counts four pairs and four gaps.
        w2 = lblThreshold_Extension.Width + tbThreshold_Extension.Width _
            + lblThreshold_Spacing_Lights.Width + tbThreshold_Spacing_Lights.Width _
            + lblThreshold_Offset_FromEnd.Width + tbThreshold_Offset_FromEnd.Width _
            + lblThreshold_ModelName.Width + cbThreshold_ModelName.Width _
            + chkNoSurface.Width _
            + (lHSpace * 4)

        ' Calvert counts one row of the centreline table: the row label, three fields and three
        ' gaps. The other two table rows reuse the same columns.
        If Not bCalvert Then
            'standard
            w3 = lblCtrLine_Length.Width + tbCtrLine_Length.Width _
                + lblCtrLine_Spacing_Towers.Width + tbCtrLine_Spacing_Towers.Width _
                + lblCtrLine_Qty_Lights.Width + tbCtrline_Qty_Lights.Width _
                + lblCtrLine_Spacing_Lights.Width + tbCtrLine_Spacing_Lights.Width _
                + lblCtrLine_ModelName.Width + cbCtrLine_ModelName.Width _
                + (lHSpace * 4)
        Else
            'Calvert
            w3 = lblCtrLine_300_600.Width + tbCtrLine_300_600_Qty_Lights.Width + tbCtrLine_300_600_Spacing_Lights.Width + cbCtrLine_300_600_ModelName.Width + (lHSpace * 3)
        End If

        ' The sidebars row is four label/field pairs with three gaps between them.
        w4 = lblSideBars_Offset_FromCL.Width + tbSideBars_Offset_FromCL.Width _
            + lblSideBars_Qty_Lights.Width + tbSideBars_Qty_Lights.Width _
            + lblSideBars_Spacing_Lights.Width + tbSideBars_Spacing_Lights.Width _
            + lblSideBars_ModelName.Width + cbSideBars_ModelName.Width _
            + (lHSpace * 3)

        w5 = lblStrobes_Qty_Towers.Width + tbStrobes_Qty_Towers.Width _
            + lblStrobes_Spacing_Towers.Width + tbStrobes_Spacing_Towers.Width _
            + lblStrobes_Offset_FromEnd.Width + tbStrobes_Offset_FromEnd.Width _
            + lblStrobes_ModelName.Width + cbStrobes_ModelName.Width _
            + (lHSpace * 4)

        ' The REIL row is the checkbox followed by three label/field pairs.
        w6 = chkStrobes_REIL.Width _
            + lblStrobes_Offset_FromEnd_REIL.Width + tbStrobes_Offset_FromEnd_REIL.Width _
            + lblStrobes_Offset_FromEdge_REIL.Width + tbStrobes_Offset_FromEdge_REIL.Width _
            + lblStrobes_ModelName_REIL.Width + cbStrobes_ModelName_REIL.Width _
            + (lHSpace * 3)

        ' The dialog width is the widest of rows w1 to w6 plus one lHSpace margin on each side;
        ' with w1 = 700 and the others smaller, lWidth_Max = 700 + 2 * lHSpace.
        lWidth_Max = Math.Max(w1, Math.Max(w2, Math.Max(w3, Math.Max(w4, Math.Max(w5, w6))))) + lHSpace * 2

        '===================================================================
        'configure end and intensity gb.  
        'Center end gb in panel.
        'Center comboboxes under header label
        lHeight = FontHeight
        ' This centres the block made of lblConfig, a one-FontHeight gap and gbIntensity, then
        ' shifts right by the label width so lX is where the controls start, with their labels to
        ' the left. For example, lWidth_Max 800, lblConfig 100, FontHeight 16 and gbIntensity 200
        ' give (800 - 316) \ 2 + 100 = 342.
        lX = ((lWidth_Max - (lblConfig.Width + FontHeight + gbIntensity.Width)) \ 2) + lblConfig.Width
        ShowGroupBox(gbEnd, lblEnd, lX, lHeight, -lVSpace, 0, FontHeight)

        ' The steps of 3.5 and 2.5 FontHeight alternate between group-box rows and combo-box rows,
        ' with the group boxes given more room.
        lHeight = lHeight + FontHeight * 7 \ 2
        ShowComboBox(cbConfig, lblConfig, lX, lHeight, -lVSpace, 0)

        lHeight = lHeight + FontHeight * 5 \ 2
        ShowGroupBox(gbIntensity, lblIntensity, lX, lHeight, -lVSpace, 0, FontHeight)

        lHeight = lHeight + FontHeight * 7 \ 2
        ShowComboBox(cbComplexity, lblComplexity, lX, lHeight, -lVSpace, 0)

        '===================================================================
        'TD Zone centered checkbox 
        lHeight = lHeight + FontHeight * 4
        ' Each section header checkbox is centred on its own width against lWidth_Max.
        chkTDZone.Location = New System.Drawing.Point((lWidth_Max - chkTDZone.Width) \ 2, lHeight)

        'TD Zone controls - center
        lHeight = lHeight + FontHeight * 2
        ' Centring a row on lWidth_Max leaves the widest row exactly lHSpace from each edge. For
        ' example, w1 = 700 and lHSpace = 32 give lWidth_Max = 764 and lLeft_GB = 32; narrower
        ' rows get larger margins.
        lLeft_GB = (lWidth_Max - w1) \ 2

        ' Each field's X is the running position plus its own label width, leaving the label room
        ' on its left. The next pair starts at the X of the point ShowTextBox returns, plus
        ' lHSpace, so the calls must stay in this order.
        lX = ShowTextBox(tbTDZone_Length, lblTDZone_Length, lLeft_GB + lblTDZone_Length.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbTDZone_Offset_FromCL, lblTDZone_Offset_FromCL, lX + lblTDZone_Offset_FromCL.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbTDZone_Spacing_Towers, lblTDZone_Spacing_Towers, lX + lblTDZone_Spacing_Towers.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbTDZone_Qty_Lights, lblTDZone_Qty_Lights, lX + lblTDZone_Qty_Lights.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbTDZone_Spacing_Lights, lblTDZone_Spacing_Lights, lX + lblTDZone_Spacing_Lights.Width, lHeight, -lVSpace, 0).X + lHSpace
        ' The last control's returned position is not needed, because nothing follows it on this
        ' row.
        ShowComboBox(cbTDZone_ModelName, lblTDZone_ModelName, lX + lblTDZone_ModelName.Width, lHeight, -lVSpace, 0)

        'Threshold checkbox centered
        lHeight = lHeight + FontHeight * 7 \ 2
        chkThreshold.Location = New System.Drawing.Point((lWidth_Max - chkThreshold.Width) \ 2, lHeight)

        'Includes center checkbox and no surface
        lHeight = lHeight + FontHeight * 2
        lLeft_GB = (lWidth_Max - w2) \ 2
        lX = ShowTextBox(tbThreshold_Extension, lblThreshold_Extension, lLeft_GB + lblThreshold_Extension.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbThreshold_Spacing_Lights, lblThreshold_Spacing_Lights, lX + lblThreshold_Spacing_Lights.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbThreshold_Offset_FromEnd, lblThreshold_Offset_FromEnd, lX + lblThreshold_Offset_FromEnd.Width, lHeight, -lVSpace, 0).X + lHSpace
        ' lX is kept here because chkNoSurface and chkThreshold_Cntr are placed from it.
        lX = ShowComboBox(cbThreshold_ModelName, lblThreshold_ModelName, lX + lblThreshold_ModelName.Width, lHeight, -lVSpace, 0).X + lHSpace

        'No surface in line with the Model name
        chkNoSurface.Location = New System.Drawing.Point(lX, cbThreshold_ModelName.Location.Y + cbThreshold_ModelName.Height - chkNoSurface.Height + 2)

        'Center checkbox (threshold center lights) above no surface
        chkThreshold_Cntr.Location = New System.Drawing.Point(lX, chkNoSurface.Location.Y - FontHeight \ 2 - chkThreshold_Cntr.Height)

        '===================================================================
        'centerline checkbox centered
        lHeight = lHeight + FontHeight * 3
        chkCtrLine.Location = New System.Drawing.Point((lWidth_Max - chkCtrLine.Width) \ 2, lHeight)

        lHeight = lHeight + FontHeight * 2

        ' lblCtrLine_Qty_Lights, lblCtrLine_Spacing_Lights and lblCtrLine_ModelName are not hidden
        ' for Calvert, because they serve as column headings over the table in that layout.
        lblCtrLine_Length.Visible = Not bCalvert
        tbCtrLine_Length.Visible = Not bCalvert
        lblCtrLine_Spacing_Towers.Visible = Not bCalvert
        tbCtrLine_Spacing_Towers.Visible = Not bCalvert
        tbCtrline_Qty_Lights.Visible = Not bCalvert
        tbCtrLine_Spacing_Lights.Visible = Not bCalvert
        cbCtrLine_ModelName.Visible = Not bCalvert

        lblCtrLine_0_300.Visible = bCalvert
        tbCtrLine_0_300_Qty_Lights.Visible = bCalvert
        tbCtrLine_0_300_Spacing_Lights.Visible = bCalvert
        cbCtrLine_0_300_ModelName.Visible = bCalvert
        chkAlternate.Visible = bCalvert

        lblCtrLine_300_600.Visible = bCalvert
        tbCtrLine_300_600_Qty_Lights.Visible = bCalvert
        tbCtrLine_300_600_Spacing_Lights.Visible = bCalvert
        cbCtrLine_300_600_ModelName.Visible = bCalvert

        lblCtrLine_600_900.Visible = bCalvert
        tbCtrLine_600_900_Qty_Lights.Visible = bCalvert
        tbCtrLine_600_900_Spacing_Lights.Visible = bCalvert
        cbCtrLine_600_900_ModelName.Visible = bCalvert

        'Centerline controls
        If bCalvert Then
            'three lines in table format
            lY = lHeight + FontHeight * 3 \ 2
            ' Adding the row-label width makes lLeft_GB the X of the first field, with the range
            ' label to its left.
            lLeft_GB = ((lWidth_Max - w3) \ 2) + lblCtrLine_0_300.Width

            lX_Next = ShowTextBox(tbCtrLine_0_300_Qty_Lights, lblCtrLine_0_300, lLeft_GB, lY, -lVSpace, 0).X + lHSpace
            ' Only the first column goes through ShowTextBox. The spacing and model columns are
            ' set directly, one lHSpace apart.
            tbCtrLine_0_300_Spacing_Lights.Location = New System.Drawing.Point(lX_Next, lY)
            cbCtrLine_0_300_ModelName.Location = New System.Drawing.Point(tbCtrLine_0_300_Spacing_Lights.Location.X + tbCtrLine_0_300_Spacing_Lights.Width + lHSpace, lY)
            lX_Next = cbCtrLine_0_300_ModelName.Location.X + cbCtrLine_0_300_ModelName.Width + lHSpace
            ' chkAlternate is vertically centred on the height of the first row's combo box.
            chkAlternate.Location = New System.Drawing.Point(lX_Next, lY + (cbCtrLine_0_300_ModelName.Height - chkAlternate.Height) \ 2)

            lY = lY + FontHeight * 2
            lX_Next = ShowTextBox(tbCtrLine_300_600_Qty_Lights, lblCtrLine_300_600, lLeft_GB, lY, -lVSpace, 0).X + lHSpace
            ' The second and third rows take their column X values from the first row, so the
            ' three rows line up as a table whatever their label widths.
            tbCtrLine_300_600_Spacing_Lights.Location = New System.Drawing.Point(tbCtrLine_0_300_Spacing_Lights.Location.X, lY)
            cbCtrLine_300_600_ModelName.Location = New System.Drawing.Point(cbCtrLine_0_300_ModelName.Location.X, lY)

            lY = lY + FontHeight * 2
            lX_Next = ShowTextBox(tbCtrLine_600_900_Qty_Lights, lblCtrLine_600_900, lLeft_GB, lY, -lVSpace, 0).X + lHSpace
            tbCtrLine_600_900_Spacing_Lights.Location = New System.Drawing.Point(tbCtrLine_0_300_Spacing_Lights.Location.X, lY)
            cbCtrLine_600_900_ModelName.Location = New System.Drawing.Point(cbCtrLine_0_300_ModelName.Location.X, lY)

            'center the headings over the fields
            lX = (tbCtrLine_0_300_Qty_Lights.Width - lblCtrLine_Qty_Lights.Width) \ 2
            lblCtrLine_Qty_Lights.Location = New System.Drawing.Point(tbCtrLine_0_300_Qty_Lights.Location.X + lX, lHeight)
            lX = (tbCtrLine_0_300_Spacing_Lights.Width - lblCtrLine_Spacing_Lights.Width) \ 2
            lblCtrLine_Spacing_Lights.Location = New System.Drawing.Point(tbCtrLine_0_300_Spacing_Lights.Location.X + lX, lHeight)
            lX = (cbCtrLine_0_300_ModelName.Width - lblCtrLine_ModelName.Width) \ 2
            lblCtrLine_ModelName.Location = New System.Drawing.Point(cbCtrLine_0_300_ModelName.Location.X + lX, lHeight)

            ' lHeight jumps to the last table row, so the increment after the If works from the
            ' bottom of the table in both branches.
            lHeight = lY
        Else
            'standard

            lLeft_GB = (lWidth_Max - w3) \ 2

            lX = ShowTextBox(tbCtrLine_Length, lblCtrLine_Length, lLeft_GB + lblCtrLine_Length.Width, lHeight, -lVSpace, 0).X + lHSpace
            lX = ShowTextBox(tbCtrLine_Spacing_Towers, lblCtrLine_Spacing_Towers, lX + lblCtrLine_Spacing_Towers.Width, lHeight, -lVSpace, 0).X + lHSpace
            lX = ShowTextBox(tbCtrline_Qty_Lights, lblCtrLine_Qty_Lights, lX + lblCtrLine_Qty_Lights.Width, lHeight, -lVSpace, 0).X + lHSpace
            lX = ShowTextBox(tbCtrLine_Spacing_Lights, lblCtrLine_Spacing_Lights, lX + lblCtrLine_Spacing_Lights.Width, lHeight, -lVSpace, 0).X + lHSpace
            ShowComboBox(cbCtrLine_ModelName, lblCtrLine_ModelName, lX + lblCtrLine_ModelName.Width, lHeight, -lVSpace, 0)
        End If

        lHeight = lHeight + FontHeight * 7 \ 2

        chkTermBars.Visible = Not bCalvert
        gbTerm.Visible = Not bCalvert
        rbTerm_Sidebars.Visible = Not bCalvert
        rbTerm_TermBar.Visible = Not bCalvert
        chkTerm_WingBar.Visible = Not bCalvert

        If Not bCalvert Then
            ' gbTerm's width comes from the term-bar radio button and its height from
            ' gbSideBars_Length's height plus 2.5 FontHeight.
            gbTerm.Size = New System.Drawing.Size(rbTerm_TermBar.Width + FontHeight, gbSideBars_Length.Height + FontHeight * 5 \ 2)
            ' Both radio buttons are right-aligned inside gbTerm with a margin of 3/4 FontHeight.
            ' The sidebars option goes one FontHeight from the top and the term-bar option 2
            ' FontHeight above the bottom.
            rbTerm_Sidebars.Location = New System.Drawing.Point(gbTerm.Width - rbTerm_Sidebars.Width - FontHeight * 3 \ 4, FontHeight)
            rbTerm_TermBar.Location = New System.Drawing.Point(gbTerm.Width - rbTerm_TermBar.Width - FontHeight * 3 \ 4, gbTerm.Height - FontHeight * 2)
            'termbars checkbox centered
            chkTermBars.Location = New System.Drawing.Point((lWidth_Max - chkTermBars.Width) \ 2, lHeight)

            lHeight = lHeight + FontHeight * 3 \ 2
            ' Centres against lWidth_Max, the width the client area is set to at the end of
            ' this method.
            lX = (lWidth_Max - (gbTerm.Width + lHSpace + gbSideBars_Length.Width)) \ 2
            ' gbTerm and gbSideBars_Length sit side by side, one lHSpace apart, as a pair centred
            ' together.
            gbTerm.Location = New System.Drawing.Point(lX, lHeight)
            gbSideBars_Length.Location = New System.Drawing.Point(gbTerm.Location.X + gbTerm.Width + lHSpace, lHeight)

            ' rbTerm_TermBar's Y was set against gbTerm's height, so adding gbTerm's top (lHeight)
            ' puts the wing-bar checkbox level with that radio button, a quarter FontHeight lower.
            ' It is placed inside the sidebar-length box's horizontal span.
            chkTerm_WingBar.Location = New System.Drawing.Point(gbSideBars_Length.Location.X + lVSpace, lHeight + rbTerm_TermBar.Location.Y + FontHeight \ 4)

            'increment dialog y
            lHeight = lHeight + (gbTerm.Height + FontHeight)
        End If

        'SideBars centered
        lLeft_GB = ((lWidth_Max - w4) \ 2)

        lX = ShowTextBox(tbSideBars_Offset_FromCL, lblSideBars_Offset_FromCL, lLeft_GB + lblSideBars_Offset_FromCL.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbSideBars_Qty_Lights, lblSideBars_Qty_Lights, lX + lblSideBars_Qty_Lights.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbSideBars_Spacing_Lights, lblSideBars_Spacing_Lights, lX + lblSideBars_Spacing_Lights.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowComboBox(cbSideBars_ModelName, lblSideBars_ModelName, lX + lblSideBars_ModelName.Width, lHeight, -lVSpace, 0).X + lHSpace

        '========================================================================
        'Crossbar header centered
        lHeight = lHeight + FontHeight * 7 \ 2
        chkCrossBars.Location = New System.Drawing.Point((lWidth_Max - chkCrossBars.Width) \ 2, lHeight)

        ' The 450, 600 and 750 crossbar rows are shown only for Calvert.
        CrossbarFields_Visible(bCalvert, chkCross450, tbCross450_Offset_fromEnd, tbCross450_Width, tbCross450_Offset_FromCL, tbCross450_Qty_Towers, tbCross450_Qty_Lights, tbCross450_Spacing_Lights, cbCross450_ModelName)
        CrossbarFields_Visible(bCalvert, chkCross600, tbCross600_Offset_fromEnd, tbCross600_Width, tbCross600_Offset_FromCL, tbCross600_Qty_Towers, tbCross600_Qty_Lights, tbCross600_Spacing_Lights, cbCross600_ModelName)
        CrossbarFields_Visible(bCalvert, chkCross750, tbCross750_Offset_fromEnd, tbCross750_Width, tbCross750_Offset_FromCL, tbCross750_Qty_Towers, tbCross750_Qty_Lights, tbCross750_Spacing_Lights, cbCross750_ModelName)

        lHeight = lHeight + FontHeight * 4

        'Crossbars
        CrossbarFields(lWidth_Max, lHeight, chkCross150, tbCross150_Offset_fromEnd, tbCross150_Width, tbCross150_Offset_FromCL, tbCross150_Qty_Towers, tbCross150_Qty_Lights, tbCross150_Spacing_Lights, cbCross150_ModelName)
        CrossbarFields(lWidth_Max, lHeight + FontHeight * 2, chkCross300, tbCross300_Offset_fromEnd, tbCross300_Width, tbCross300_Offset_FromCL, tbCross300_Qty_Towers, tbCross300_Qty_Lights, tbCross300_Spacing_Lights, cbCross300_ModelName)

        ' lY tracks the Y of the last crossbar row laid out. Calvert adds three more rows at 2, 4
        ' and 6 FontHeight below it and moves lY to the last of them.
        lY = lHeight + FontHeight * 2

        If bCalvert Then
            CrossbarFields(lWidth_Max, lY + FontHeight * 2, chkCross450, tbCross450_Offset_fromEnd, tbCross450_Width, tbCross450_Offset_FromCL, tbCross450_Qty_Towers, tbCross450_Qty_Lights, tbCross450_Spacing_Lights, cbCross450_ModelName)
            CrossbarFields(lWidth_Max, lY + FontHeight * 4, chkCross600, tbCross600_Offset_fromEnd, tbCross600_Width, tbCross600_Offset_FromCL, tbCross600_Qty_Towers, tbCross600_Qty_Lights, tbCross600_Spacing_Lights, cbCross600_ModelName)
            CrossbarFields(lWidth_Max, lY + FontHeight * 6, chkCross750, tbCross750_Offset_fromEnd, tbCross750_Width, tbCross750_Offset_FromCL, tbCross750_Qty_Towers, tbCross750_Qty_Lights, tbCross750_Spacing_Lights, cbCross750_ModelName)

            lY = lY + FontHeight * 6
        End If

        ' lHeight now moves back 2.5 FontHeight above the first crossbar row for the column
        ' headings. Offset from C/L and Qty Lights sit on that line, and the rest sit one
        ' FontHeight lower. For example, with the first row at 500 and FontHeight 16, the headings
        ' sit at 460 and 476.
        lHeight = lHeight - FontHeight * 5 \ 2

        'Cross headings y
        If bCustom Then
            'Crosses: offset from end in first position (headings at lHeight + 1)
            lblCross_Offset_fromEnd.Visible = True
            ' The headings are centred on the current positions of the 150 row's fields, as left
            ' by the CrossbarFields call above.
            lX = (tbCross150_Offset_fromEnd.Width - lblCross_Offset_fromEnd.Width) \ 2
            lblCross_Offset_fromEnd.Location = New System.Drawing.Point(tbCross150_Offset_fromEnd.Location.X + lX, lHeight + FontHeight)
        Else
            'not custom, no offset from end heading
            lblCross_Offset_fromEnd.Visible = False
        End If

        ' lblCross_Offset_FromCL has a two-line text, which is one reason it is on the upper
        ' heading line.
        lX = (tbCross150_Width.Width - lblCross_Width.Width) \ 2
        lblCross_Width.Location = New System.Drawing.Point(tbCross150_Width.Location.X + lX, lHeight + FontHeight)
        lX = (tbCross150_Offset_FromCL.Width - lblCross_Offset_FromCL.Width) \ 2
        lblCross_Offset_FromCL.Location = New System.Drawing.Point(tbCross150_Offset_FromCL.Location.X + lX, lHeight)
        lX = (tbCross150_Qty_Towers.Width - lblCross_Qty_Towers.Width) \ 2
        lblCross_Qty_Towers.Location = New System.Drawing.Point(tbCross150_Qty_Towers.Location.X + lX, lHeight + FontHeight)
        lX = (tbCross150_Qty_Lights.Width - lblCross_Qty_Lights.Width) \ 2
        lblCross_Qty_Lights.Location = New System.Drawing.Point(tbCross150_Qty_Lights.Location.X + lX, lHeight)
        lX = (tbCross150_Spacing_Lights.Width - lblCross_Spacing_Lights.Width) \ 2
        lblCross_Spacing_Lights.Location = New System.Drawing.Point(tbCross150_Spacing_Lights.Location.X + lX, lHeight + FontHeight)
        lX = (cbCross150_ModelName.Width - lblCross_ModelName.Width) \ 2
        lblCross_ModelName.Location = New System.Drawing.Point(cbCross150_ModelName.Location.X + lX, lHeight + FontHeight)

        '---------------------------------------------------------------------------------
        'Strobes header centered
        lHeight = lY + FontHeight * 7 \ 2
        chkStrobes.Location = New System.Drawing.Point((lWidth_Max - chkStrobes.Width) \ 2, lHeight)

        lHeight = lHeight + FontHeight * 2
        lLeft_GB = ((lWidth_Max - w5) \ 2)

        ' The seed label and up-down are placed at X -100, to the left of the client area's edge,
        ' instead of having their Visible property changed.
        lblStrobes_Seed.Location = New System.Drawing.Point(-100, 100)
        udStrobes_Seed.Location = New System.Drawing.Point(-100, 100)

        lX = ShowTextBox(tbStrobes_Qty_Towers, lblStrobes_Qty_Towers, lLeft_GB + lblStrobes_Qty_Towers.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbStrobes_Spacing_Towers, lblStrobes_Spacing_Towers, lX + lblStrobes_Spacing_Towers.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbStrobes_Offset_FromEnd, lblStrobes_Offset_FromEnd, lX + lblStrobes_Offset_FromEnd.Width, lHeight, -lVSpace, 0).X + lHSpace
        ShowComboBox(cbStrobes_ModelName, lblStrobes_ModelName, lX + lblStrobes_ModelName.Width, lHeight, -lVSpace, 0)

        lHeight = lHeight + FontHeight * 5 \ 2
        lLeft_GB = ((lWidth_Max - w6) \ 2)
        ' The REIL checkbox is vertically centred on the height of the strobe text boxes, and its
        ' row is centred on w6.
        chkStrobes_REIL.Location = New System.Drawing.Point(lLeft_GB, lHeight + (tbStrobes_Offset_FromEnd.Height - chkStrobes_REIL.Height) \ 2)

        lX = chkStrobes_REIL.Location.X + chkStrobes_REIL.Width + lHSpace
        lX = ShowTextBox(tbStrobes_Offset_FromEnd_REIL, lblStrobes_Offset_FromEnd_REIL, lX + lblStrobes_Offset_FromEnd_REIL.Width, lHeight, -lVSpace, 0).X + lHSpace
        lX = ShowTextBox(tbStrobes_Offset_FromEdge_REIL, lblStrobes_Offset_FromEdge_REIL, lX + lblStrobes_Offset_FromEdge_REIL.Width, lHeight, -lVSpace, 0).X + lHSpace
        ShowComboBox(cbStrobes_ModelName_REIL, lblStrobes_ModelName_REIL, lX + lblStrobes_ModelName_REIL.Width, lHeight, -lVSpace, 0)

        lHeight = lHeight + FontHeight * 3
        ' btnGo is the last control, so its bottom determines the dialog height.
        btnGo.Location = New System.Drawing.Point((lWidth_Max - btnGo.Width) \ 2, lHeight)

        ' The client area is set to lWidth_Max wide, with 1.5 FontHeight below the button. For
        ' example, a button at 900 that is 23 high, with FontHeight 16, gives a height of 947.
        ClientSize = New System.Drawing.Size(lWidth_Max, btnGo.Location.Y + btnGo.Height + FontHeight * 3 \ 2)
    End Sub

    ''' <summary>
    ''' Shows or hides one crossbar row's checkbox, its six text boxes and its model combo box as a
    ''' unit, driven by the flag passed in. ConfigureDialog passes bCalvert for the 450, 600 and 750
    ''' rows.
    ''' </summary>
    Private Sub CrossbarFields_Visible(ByVal bVisible As Boolean, _
            ByRef chkOn As CheckBox, _
            ByRef tbDist As TextBox, _
            ByRef tbWidth As TextBox, _
            ByRef tbOffset As TextBox, _
            ByRef tbQty_Towers As TextBox, _
            ByRef tbQty_Lights As TextBox, _
            ByRef tbSpacing As TextBox, _
            ByRef cbModelName As ComboBox)

        chkOn.Visible = bVisible
        tbDist.Visible = bVisible
        tbWidth.Visible = bVisible
        tbOffset.Visible = bVisible
        tbQty_Towers.Visible = bVisible
        tbQty_Lights.Visible = bVisible
        tbSpacing.Visible = bVisible
        cbModelName.Visible = bVisible

        tbOffset.Visible = bVisible
    End Sub
#End Region

End Class
End Namespace
