' Lets the user edit the taxiway lighting strips of one surface and adds the resulting strips to a
' caller-supplied list. Open finds the reference surface, stores the two caller lists and shows
' the form modally. After the form closes, Open refills the old-strip list with copies of the
' existing strips that the new ones replace. Form_Load seeds the controls through InitStrip and
' InitFields, and control events keep fFlags current and call EnableControls, which decides
' whether Go is enabled. btnGo_Click builds left, right and centre-line strips from one shared
' base strip and hands each to SaveStrip. Closing goes through OkToClose, which compares the
' stored row strips with the control values; with bGetStock, Form_Load presses Go at once, so
' stock lights are placed without user edits.
Namespace SYRARIX
Public Class PlaceTwyLights
    ''' <summary>
    ''' Set only while Open is running, from its start until after ShowDialog returns; FormResized
    ''' treats a non-Nothing value as the sign that the dialog is live and may be laid out.
    ''' </summary>
    Dim frmMe As PlaceTwyLights = Nothing                               ' Reference to this form

    Dim listStrips_Old As List(Of Strip)                                ' List of existing twy strips
    Dim listStrips_New As List(Of Strip)                                ' List of new strips
    Dim bIncClosed As Boolean                                           ' True to include closed segs
    Dim bIncBlank As Boolean                                            ' True to include blank segs
    ''' <summary>
    ''' Working strip flags. Bits 0-1 hold intensity (1 low, 2 medium) and the
    ''' StripFlag.COMPLEXITY_MASK field holds the complexity index plus one, shifted left 8.
    ''' OkToClose compares this value with the stored strips, and btnGo_Click ORs it into every new
    ''' strip.
    ''' </summary>
    Dim fFlags As Integer                                               ' Strip flags

    Dim sSurfaceRef As String                                           ' Working surface ref
    Dim iSurfaceRef As Integer                                          ' Working surface index

    ''' <summary>
    ''' The three row strips are replaced by InitStrip with the strips being edited, or Nothing.
    ''' OkToClose compares them with the controls, and btnGo_Click rebuilds and then clears them.
    ''' </summary>
    Dim stripL As New Strip                                             ' Left row 1 strip
    Dim stripR As New Strip                                             ' Right row 1 strip
    Dim stripC As New Strip                                             ' Row 2 strip

    Dim bGetStock As Boolean                                            ' True to start with stock data

    '***********************************************************************************
    '* Open - Show form dialog and edit strip data
    '*
    '* Inputs:
    '*  listStrips_Old_- List of existing strips
    '*  listStrips_New_- List to which new strips are added
    '*  bGetStock_    - True to start with stock data
    '***********************************************************************************
    Friend Sub Open(ByRef listStrips_Old_ As List(Of Strip), ByRef listStrips_New_ As List(Of Strip), _
        ByVal bGetStock_ As Boolean)
        ' After a backward For loop that finds no match, the counter ends at -1, so a value of 0
        ' or more means a match was found.
        Dim iStrip_New As Integer                                       ' New strip index

        frmMe = New PlaceTwyLights
        bGetStock = bGetStock_
        listStrips_Old = listStrips_Old_                                ' Save reference to master segment list
        listStrips_New = listStrips_New_                                ' Save reference to new strips list

        ' Show edge for currently selected strip
        If iSurface_Selected >= 0 Then
            iSurfaceRef = iSurface_Selected
        Else
            ' Searching from the end leaves iSurfaceRef at -1 when no name matches. For example,
            ' with 3 surfaces the counter runs 2, 1, 0 and then stops at -1, which the test below
            ' catches.
            For iSurfaceRef = listSurfaces.Count - 1 To 0 Step -1       ' Search for reference surface
                If listSurfaces(iSurfaceRef).Name.Equals(listStrips_Data(iStrip_Selected).SurfaceRef) _
                Then Exit For
            Next
        End If

        If iSurfaceRef >= 0 Then                                        ' If surface located
            sSurfaceRef = listSurfaces(iSurfaceRef).Name                ' Get reference surface name
            ' Blocks until the form closes. All editing, and every addition to listStrips_New,
            ' happens in event handlers during this call.
            ShowDialog()                                                ' Show dialog
            ' The old list is rebuilt after the dialog so that it holds only the existing taxiway
            ' strips on this surface whose SegmentIndex matches a new strip. btnGo_Click always
            ' sets SegmentIndex 0, so only existing strips with index 0 are kept.
            listStrips_Old.Clear()                                      ' Clear pre-existing strips

            For Each Strip As Strip In listStrips                       ' Save new strips to maintain
                If Strip.SurfaceRef.Equals(sSurfaceRef) AndAlso IsTwyStrip(Strip) Then
                    ' Scans the new strips from the end for one with the same SegmentIndex; if
                    ' none matches, iStrip_New finishes at -1.
                    For iStrip_New = listStrips_New.Count - 1 To 0 Step -1
                        If Strip.SegmentIndex = listStrips_New(iStrip_New).SegmentIndex Then Exit For
                    Next

                    If iStrip_New >= 0 Then                             ' If in new strips
                        ' Stores the DeepCopy result rather than the listed object itself.
                        listStrips_Old.Add(Strip.DeepCopy)              ' Save old strip
                    End If
                End If
            Next
        Else
            MsgBox("Unable to locate reference surface")
        End If

        ' Clearing frmMe afterwards stops FormResized from re-laying out the form.
        frmMe.Dispose()
        frmMe = Nothing                                                 ' Clean up
    End Sub

    '***********************************************************************************
    '* Form_Load - Set up form values before display
    '*
    '* Inputs:
    '*  sender: Associated object
    '*  e:      Event arguments
    '***********************************************************************************
    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim bFeet As Boolean                                              ' True for distances in feet

        Me.Text = "Lights - Taxiway Segment """ & listSurfaces(iSurfaceRef).Name & """"
        ' Fills the edge model combo from the models matching this filter; the centre-line combo
        ' below uses its own filter and flag.
        GetModelNames(cbModelName_Edge, {"Edge"}, True)

        ' Up to two side rows and a separate row for CL lights
        GetModelNames(cbModelName_CL, {"EDGE", "SPLIT"}, False)
        FillColorCB(cbColor_Front)
        FillColorCB(cbColor_Back)

        ' Initialize strip values
        InitStrip()

        ' Convert current display units (if necessary)
        bFeet = ((fFlags And StripFlag.DIM_FT) <> 0)
        ' This runs before ConfigureDialog, whose labels read sUnits_Dist.
        If bFeet Xor (k2M_Dist <> 1) Then Preferences.SetUnits(False, bFeet, Not bGetStock)

        ' In the stock path, ConfigureDialog is never called. btnGo_Click saves strips built from
        ' the values InitStrip placed in the controls, then closes the form.
        If bGetStock Then                                               ' If we should take stock values
            btnGo_Click(Nothing, Nothing)                               ' Place the stock lights
        Else
            ConfigureDialog(False)                                      ' Set up the dialog
            EnableControls()                                            ' Enable controls
        End If
    End Sub

    '************************************************************************************
    '* InitStrip - Initialize dialog variables
    '************************************************************************************
    Private Sub InitStrip()
        ' One template strip is reused: it is first filled as a left edge strip, then changed into
        ' a centre-line strip, with InitFields loading the controls after each stage.
        Dim strip As New Strip                                          ' New strip

        ' Dropping the initial New Strip objects means OkToClose sees a row only when an existing
        ' strip is linked below.
        stripL = Nothing
        stripR = Nothing
        stripC = Nothing
        chkEdge_Left.Checked = False
        chkEdge_Right.Checked = False

        ' InitFields may overwrite bIncClosed later from a strip's TWY_INC_CLOSED flag.
        bIncClosed = bView_Links_Closed                                 ' Init inclusion flags
        bIncBlank = bView_Links_Blank

        ' Set common parameters
        strip.Flags = strip.Flags Or (nTwyLt_Intensity And 3) _
                    Or ((nTwyLt_Complexity + 1) << 8) _
                    Or 65536 Or 32
        strip.Type = 20                                                 ' Left edge strip
        strip.ModelName_Rwy_Edge = sTwyLt_BaseModel_Edge
        ' Stored distances are divided by k2M_Dist to get display units. For example, 3 with a
        ' k2M_Dist of 2 shows as 1.5.
        strip.Offset_FromEdge = (nTwy_This_Offset_Edge / k2M_Dist).ToString
        strip.Spacing_Towers = (nTwy_This_Nom_Spacing_Edge / k2M_Dist).ToString
        strip.Corner_Deg = nTwyLt_Deg_Turn.ToString
        strip.MaxLightInterval_Deg = nTwyLt_Deg_Interval.ToString
        InitFields(strip)

        ' Params for CL strip
        chkCL.Checked = False
        ' The second InitFields pass with Type 22 fills the centre-line controls and resets the
        ' turn and interval boxes from the same template.
        strip.Type = 22                                                 ' CL strip
        strip.ModelName = sTwyLt_BaseModel_CL
        ' A single placement with colour index 4 gives InitFields' colour scan a uniform front
        ' colour, so the front combo shows aColorName(4).
        strip.Placements.Add(New Placement)
        strip.Placements(0).ColorIndex.Add(4)
        strip.Offset_FromEdge = ""                                      ' Clear out edge offset
        strip.Offset_FromEdge = (nTwy_This_Offset_CL / k2M_Dist).ToString
        strip.Spacing_Towers = (nTwy_This_Nom_Spacing_CL / k2M_Dist).ToString
        strip.Offset_FromCL = (nTwy_This_Offset_CL / k2M_Dist).ToString
        InitFields(strip)

        ' A selected data strip overrides the defaults: only its own row is linked and checked,
        ' with type 20 for left edge, 21 for right edge and 22 for centre line.
        If iStrip_Selected >= 0 Then                                    ' If there's a selected strip
            strip = listStrips_Data(iStrip_Selected)
            Select Case strip.Type
                Case 20 : stripL = strip                                ' Link to strip
                    chkEdge_Left.Checked = True
                Case 21
                    stripR = strip : chkEdge_Right.Checked = True
                Case 22 : stripC = strip                                ' Link to CL strip
                    chkCL.Checked = True
            End Select

            InitFields(strip)                                           ' Initialize fields
        Else                                                            ' First examine non-segment master
            ' Each strip on this surface that passes IsTwyStrip is linked once for every segment
            ' of the surface that has flag bit 2048 set. A later strip of the same type replaces
            ' an earlier one, and if no segment has that bit, nothing is linked and the defaults
            ' remain.
            For Each strip In listStrips
                If strip.SurfaceRef.Equals(sSurfaceRef) Then
                    For Each Segment As Segment In listSurfaces(iSurfaceRef).Segments
                        If (Segment.Flags And 2048) <> 0 AndAlso IsTwyStrip(strip) Then
                            Select Case strip.Type
                                Case 20
                                    stripL = strip : chkEdge_Left.Checked = True
                                Case 21
                                    stripR = strip : chkEdge_Right.Checked = True
                                Case 22 : stripC = strip : chkCL.Checked = True
                            End Select
                            InitFields(strip)
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    '************************************************************************************
    '* InitFields - Initialize form object values
    '*
    '* Inputs:
    '*  strip - Strip object
    '************************************************************************************
    Private Sub InitFields(ByRef strip As Strip)
        Dim i As Integer                                                ' Loop index
        Dim iTowE As Integer                                            ' For edge
        Dim iTowC As Integer                                            ' For CL

        ' Type 0 counts as both an edge and a centre-line strip, so it fills both control groups.
        If (strip.Type = 0) Or (strip.Type = 20) _
            Or (strip.Type = 21) Then                                   ' < 3 EDGE strips
            cbModelName_Edge.Text = strip.ModelName                     ' Lt strip model name
            tbOffset_Edge.Text = FormatNumericString_Dist(strip.Offset_FromEdge)
            tbSpacing_Edge.Text = FormatNumericString_Dist(strip.Spacing_Towers)
            bIncClosed = ((strip.Flags And StripFlag.TWY_INC_CLOSED) <> 0)                ' Inc closed taxiway flag
            ' Setting these Checked values can fire rbIntensity_Click, which edits fFlags. The
            ' assignment at the end of this method replaces those edits with the strip's own
            ' flags.
            rbIntensity_Lo.Checked = ((strip.Flags And 1) <> 0)         ' Intensity
            rbIntensity_Med.Checked = ((strip.Flags And 2) <> 0)
            ' Decodes complexity as (field >> 8) - 1; for example, a field value of 512 gives 2 -
            ' 1 = index 1. A zero field leaves the combo unchanged.
            i = strip.Flags And StripFlag.COMPLEXITY_MASK                                    ' Complexity
            If i <> 0 Then cbComplexity.SelectedIndex = (i >> 8) - 1
        End If

        If (strip.Type = 0) Or (strip.Type = 22) Then                   ' Process CL strip
            cbModelName_CL.Text = strip.ModelName
            tbSpacing_CL.Text = FormatNumericString_Dist(strip.Spacing_Towers)
            ' The sign of Offset_FromCL encodes the side: a leading "-" means left. The box shows
            ' the magnitude only, and btnGo_Click adds the sign back. An empty offset leaves the
            ' box and the side buttons unchanged.
            If strip.Offset_FromCL <> "" Then                           ' Left side
                If strip.Offset_FromCL.StartsWith("-") Then
                    tbOffset_CL.Text = FormatNumericString_Dist(strip.Offset_FromCL.Substring(1))
                    rbOffset_CL_L.Checked = True
                Else
                    tbOffset_CL.Text = FormatNumericString_Dist(strip.Offset_FromCL)
                    rbOffset_CL_R.Checked = True
                End If
            End If

            ' Examine placement colors
            iTowE = 0 : iTowC = 0                                       ' Init colors
            For Each plac As Placement In strip.Placements              ' Loop through placements
                If plac.ColorIndex(0) <> iTowE Then                     ' If edge color is different
                    If iTowE = 0 Then iTowE = plac.ColorIndex(0) _
                        Else iTowE = -1
                End If
                ' The back colour is optional per placement; only placements that have a second
                ' index take part.
                If (plac.ColorIndex.Count > 1) AndAlso (plac.ColorIndex(1) <> iTowC) Then
                    If iTowC = 0 Then iTowC = plac.ColorIndex(1) _
                        Else iTowC = -1
                End If
            Next

            If iTowE > 0 Then cbColor_Front.Text = aColorName(iTowE)
            If iTowC > 0 Then cbColor_Back.Text = aColorName(iTowC)
        End If

        ' The turn and interval boxes and fFlags end up holding the values of the last strip
        ' passed in.
        tbCorner.Text = strip.Corner_Deg                                ' Turn angle
        tbMaxLightInterval.Text = strip.MaxLightInterval_Deg            ' Interval angle
        fFlags = strip.Flags                                            ' Flags
    End Sub

    '***********************************************************************************
    '* Form_Closing - Intercept close request and give user a chance to cancel
    '*
    '* Inputs:
    '*  sender: Associated object
    '*  e:      Event arguments
    '***********************************************************************************
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs) _
    Handles Me.FormClosing
        ' Cancelling the close keeps the dialog open, so ShowDialog in Open does not return yet.
        If Not OkToClose() Then e.Cancel = True
    End Sub

    '************************************************************************************
    '* OkToClose - True if OK to close dialog
    '************************************************************************************
    Friend Function OkToClose() As Boolean
        ' Edge values are compared against the left strip, or the right one if there is no left.
        ' The turn and interval values are compared against that same strip, or the centre-line
        ' strip when there is no edge strip.
        Dim strip As Strip = Nothing                                    ' Reference edge strip
        Dim stripT As Strip = Nothing                                   ' Reference twy strip

        If stripL IsNot Nothing Then
            strip = stripL : stripT = stripL
        ElseIf stripR IsNot Nothing Then
            strip = stripR : stripT = stripR
        Else
            strip = Nothing
            stripT = stripC
        End If

        ' Returns True when bAbort is set, when no linked strip differs from the controls, or when
        ' the user confirms losing changes. After btnGo_Click clears all three row strips, every
        ' test is False, so its own Close passes without a prompt.
        Try
            ' Check for unsaved status
            Return bAbort OrElse _
                Not (((strip IsNot Nothing) AndAlso ((Not strip.ModelName.Equals(cbModelName_Edge.Text)) OrElse _
                    (strip.Flags <> fFlags) OrElse _
                    (Not DistValueUnchanged(strip.Offset_FromEdge, tbOffset_Edge)) OrElse _
                    (Not DistValueUnchanged(strip.Spacing_Towers, tbSpacing_Edge)))) _
                    OrElse _
                ((stripC IsNot Nothing) AndAlso ((Not stripC.ModelName.Equals(cbModelName_CL.Text)) OrElse _
                    (stripC.Flags <> fFlags) OrElse _
                    Not DistValueUnchanged(stripC.Offset_FromCL.TrimStart("-"c), tbOffset_CL) OrElse _
                    Not DistValueUnchanged(stripC.Spacing_Towers, tbSpacing_CL))) _
                    OrElse _
                ((stripT IsNot Nothing) AndAlso ((Not stripT.Corner_Deg.Equals(tbCorner.Text)) OrElse _
                    Not stripT.MaxLightInterval_Deg.Equals(tbMaxLightInterval.Text)))) _
                OrElse (MsgBox("You have unsaved changes. Close anyway?", MsgBoxStyle.OkCancel) = vbOK)
        Catch ex As Exception
            ' After a failure in the comparison, answering Yes sets bAbort, so any later OkToClose
            ' call returns True at once. This call still returns False.
            bAbort = (MsgBox("Unable to save current data. Close dialog?", _
                vbYesNo) = MsgBoxResult.Yes)
            If bAbort Then Me.Close()
            Return False
        End Try
    End Function

    '***********************************************************************************
    '* FormResized - reconfigure dialog when form re-sized
    '*
    '* Inputs:
    '*  sender: Associated object
    '*  e:      Event arguments
    '***********************************************************************************
    Private Sub FormResized(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize can be raised before Open sets frmMe; layout is applied only while the dialog is
        ' open.
        If frmMe IsNot Nothing Then ConfigureDialog(True)               ' Configure dialog object
    End Sub

    '************************************************************************************
    '* Configure dialog
    '*
    '* Inputs:
    '*  bResized - True if resizing
    '************************************************************************************
    Private Sub ConfigureDialog(ByVal bResized As Boolean)
        ' Spacing scales with the font. For example, a FontHeight of 16 gives dh = 32 and dv = 4.
        ' Controls are stacked using a running y, and each label sits dv to the left of its
        ' control at column x.
        Dim dh As Integer = Me.FontHeight * 2                           ' Horizontal spacing
        Dim dv As Integer = Me.FontHeight \ 4                           ' Vertical spacing
        Dim x As Integer                                                ' Temp x value
        Dim y As Integer                                                ' Running y value

        ConfigureGroupBox({rbIntensity_Lo, rbIntensity_Med}, 1, False, gbIntensity)
        ConfigureGroupBox({rbOffset_CL_L, rbOffset_CL_R}, 1, False, gbOffset_CL)

        ' Units may have changed
        lblOffset_Edge.Text = "Offset From Edge (" & sUnits_Dist & ")"
        lblSpacing_Edge.Text = "Nominal Spacing (" & sUnits_Dist & ")"
        lblOffset_CL.Text = "Offset From C/L (" & sUnits_Dist & ")"
        lblSpacing_CL.Text = "Nominal Spacing (" & sUnits_Dist & ")"

        ' Left and right edge offset values are < 1 unless metric
        tbOffset_Edge.Width = 50
        tbSpacing_Edge.Width = 50
        tbOffset_CL.Width = 50
        tbSpacing_CL.Width = 50
        ' Every label/control pair in the edge and centre-line sections shares this column x, so
        ' their controls line up.
        x = lblSpacing_Edge.Width + dh                                  ' Column 2 x value for edge
        y = Me.FontHeight                                               ' Initialize running y value

        ' Side rows 1 and 2
        lblSection_Edge.Location = New Point((ClientSize.Width - lblSection_Edge.Width) \ 2, y)
        y += Me.FontHeight * 2
        ShowComboBox(cbModelName_Edge, lblModelName_Edge, x, y, -dv, 0)
        y += Me.FontHeight * 5 \ 2
        ShowGroupBox(gbIntensity, lblIntensity, x, y, -dv, 0, Me.FontHeight)
        y += Me.FontHeight * 7 \ 2
        ShowComboBox(cbComplexity, lblComplexity, x, y, -dv, 0)
        y += Me.FontHeight * 3
        lblEdge.Location = New Point(x - lblEdge.Width - dv, y)
        ShowCheckBoxes({chkEdge_Left, chkEdge_Right}, x, y + 0, 1, Me.FontHeight, 0, False)
        y += Me.FontHeight * 2
        ShowTextBox(tbSpacing_Edge, lblSpacing_Edge, x, y, -dv, 0)
        y += Me.FontHeight * 5 \ 2
        ShowTextBox(tbOffset_Edge, lblOffset_Edge, x, y, -dv, 0)
        y += Me.FontHeight * 7 \ 2

        ' CL Row
        chkCL.Location = New Point((ClientSize.Width - chkCL.Width) \ 2, y)
        y += Me.FontHeight * 2
        ShowComboBox(cbModelName_CL, lblModelName_CL, x, y, -dv, 0)   ' Lt strip
        y += Me.FontHeight * 5 \ 2
        ShowComboBox(cbColor_Front, lblColor_Front, x, y, -dv, 0)
        ShowComboBox(cbColor_Back, lblColor_Back, _
            cbColor_Front.Location.X + cbColor_Front.Width + Me.FontHeight * 3 \ 2 + lblColor_Back.Width, y, -dv, 0)
        y += Me.FontHeight * 5 \ 2
        ShowTextBox(tbSpacing_CL, lblSpacing_CL, x, y, -dv, 0)
        y += Me.FontHeight * 5 \ 2
        ShowTextBox(tbOffset_CL, lblOffset_CL, x, y, -dv, 0)
        ' Centres the side group box vertically against the offset text box: y + (box height -
        ' (group height - FontHeight \ 2)) \ 2.
        ShowGroupBox(gbOffset_CL, Nothing, tbOffset_CL.Location.X + tbOffset_CL.Width + Me.FontHeight, _
            y + (tbOffset_CL.Height - (gbOffset_CL.Height - Me.FontHeight \ 2)) \ 2, -dv, 0, Me.FontHeight)
        y += Me.FontHeight * 7 \ 2

        ' Common row
        lblTurn.Location = New Point((ClientSize.Width - lblTurn.Width) \ 2, y)
        ' Centres the block made of label, text box, degree label and a font-height gap, then
        ' moves x past the label so that x is the text box's left edge. For example, width 400,
        ' label 100, box 50, degree 20 and font 16 give (400 - 186) \ 2 + 100 = 207.
        x = ((ClientSize.Width - (lblMaxLightInterval.Width + tbMaxLightInterval.Width + _
            lblCorner_deg.Width + Me.FontHeight)) \ 2) + lblMaxLightInterval.Width
        y += Me.FontHeight * 2
        ShowTextBox(tbCorner, lblCorner, x, y, -dv, 0)
        lblCorner_deg.Location = New Point(tbCorner.Location.X + tbCorner.Width + dv, _
            y + (tbCorner.Height - lblCorner.Height) \ 2)
        y += Me.FontHeight * 5 \ 2
        ShowTextBox(tbMaxLightInterval, lblMaxLightInterval, x, y, -dv, 0)   ' Max light interval angle
        lblMaxLightInterval_Deg.Location = New Point(tbMaxLightInterval.Location.X _
            + tbMaxLightInterval.Width + dv, _
            y + (tbMaxLightInterval.Height - lblMaxLightInterval_Deg.Height) \ 2)
        y += Me.FontHeight * 3

        ' Go button and co-ords for form size
        Me.ClientSize = New Size(cbColor_Back.Location.X + cbColor_Back.Width + dh, y + btnGo.Height + Me.FontHeight)
        ' Placed after ClientSize is set, so centring uses the final width.
        btnGo.Location = New Point((ClientSize.Width - btnGo.Width) \ 2, y)
    End Sub

    '************************************************************************************
    '* EnableControls - Enable/disable control based on current CB selections
    '************************************************************************************
    Private Sub EnableControls()
        Dim bPlace As Boolean                                           ' True if for placing

        ' Edge Model
        bPlace = cbModelName_Edge.Text <> ""
        lblIntensity.Enabled = bPlace
        gbIntensity.Enabled = bPlace
        lblEdge.Enabled = bPlace
        chkEdge_Left.Enabled = bPlace
        chkEdge_Right.Enabled = bPlace
        lblOffset_Edge.Enabled = bPlace
        tbOffset_Edge.Enabled = bPlace
        lblSpacing_Edge.Enabled = bPlace
        tbSpacing_Edge.Enabled = bPlace

        ' CL
        bPlace = chkCL.Checked
        lblModelName_CL.Enabled = bPlace
        cbModelName_CL.Enabled = bPlace
        bPlace = bPlace And (cbModelName_CL.Text <> "")
        lblColor_Front.Enabled = bPlace
        cbColor_Front.Enabled = bPlace
        ' The back colour applies only to centre-line models whose type index is 2. Its combo
        ' follows the label's enabled state.
        lblColor_Back.Enabled = bPlace And (GetModelTypeNdx(cbModelName_CL.Text) = 2)
        cbColor_Back.Enabled = lblColor_Back.Enabled
        lblOffset_CL.Enabled = bPlace
        tbOffset_CL.Enabled = bPlace
        gbOffset_CL.Enabled = bPlace
        lblSpacing_CL.Enabled = bPlace
        tbSpacing_CL.Enabled = bPlace
        gbOffset_CL.Enabled = (tbOffset_CL.Text <> "")

        ' Common
        bPlace = chkEdge_Left.Checked Or chkEdge_Right.Checked Or chkCL.Checked
        lblTurn.Enabled = bPlace
        lblCorner.Enabled = bPlace
        tbCorner.Enabled = bPlace
        lblCorner_deg.Enabled = bPlace
        lblMaxLightInterval.Enabled = bPlace
        tbMaxLightInterval.Enabled = bPlace
        lblMaxLightInterval_Deg.Enabled = bPlace

        ' Button
        btnGo.Enabled = ((cbModelName_Edge.Text = "") OrElse _
            ((chkEdge_Left.Checked Or chkEdge_Right.Checked) _
                AndAlso (rbIntensity_Lo.Checked Or rbIntensity_Med.Checked) _
                AndAlso (tbSpacing_Edge.Text <> "") _
                AndAlso (tbOffset_Edge.Text <> ""))) _
            AndAlso ((chkCL.Checked AndAlso (cbModelName_CL.Text <> "") _
                AndAlso (cbColor_Front.Text <> "") _
                AndAlso ((Not cbColor_Back.Enabled) Or cbColor_Back.Text <> "") _
                AndAlso (tbSpacing_CL.Text <> "") _
                AndAlso ((tbOffset_CL.Text = "") OrElse _
                    (rbOffset_CL_L.Checked Or rbOffset_CL_R.Checked))) _
             OrElse (Not chkCL.Checked)) _
            AndAlso (tbCorner.Text <> "") AndAlso (tbMaxLightInterval.Text <> "")
    End Sub

    '***********************************************************************************
    '* tb_KeyDown - capture return key
    '*
    '* Inputs:
    '*  sender: Associated object
    '*  e:      Event arguments
    '***********************************************************************************
    Private Sub tb_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
    Handles tbOffset_CL.KeyDown, tbSpacing_CL.KeyDown, _
        tbOffset_Edge.KeyDown, tbSpacing_Edge.KeyDown, _
        tbCorner.KeyDown, tbMaxLightInterval.KeyDown
        ' Every key in these boxes re-evaluates the Go button state.
        If e.KeyCode = Keys.Enter Then lblModelName_Edge.Focus()
        EnableControls()
    End Sub

    '************************************************************************************
    '* CB_SelectedIndexChanged - Event handlers for cb controls
    '*
    '* Inputs:
    '*  sender: Control being handled
    '*  e       Event arguments
    '************************************************************************************
    Private Sub cbModelName_Edge_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cbModelName_Edge.SelectedIndexChanged
        EnableControls()
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button being unchecked as well, so only the newly checked one
    ''' updates the flags. The intensity bits are cleared first, then set to 1 or 2.
    ''' </summary>
    Private Sub rbIntensity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbIntensity_Lo.CheckedChanged, rbIntensity_Med.CheckedChanged
        Dim rb As RadioButton = CType(sender, RadioButton)              ' Clicked radio button

        If rb.Checked Then
            fFlags = fFlags And Not 3
            If sender Is rbIntensity_Lo Then fFlags = fFlags Or 1
            If sender Is rbIntensity_Med Then fFlags = fFlags Or 2
            EnableControls()
        End If
    End Sub

    Private Sub cbComplexity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cbComplexity.SelectedIndexChanged
        ' Shift binds tighter than Or, so the result is (index + 1) << 8 placed in the cleared
        ' field. For example, index 2 gives 768, and a SelectedIndex of -1 leaves the field at 0.
        fFlags = (fFlags And Not StripFlag.COMPLEXITY_MASK) _
            Or (cbComplexity.SelectedIndex + 1) << 8
    End Sub

    Private Sub chkEge_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles chkEdge_Left.CheckedChanged, chkEdge_Right.CheckedChanged
        EnableControls()
    End Sub

    Private Sub tbOffset_LostFocus(ByVal sender As Object, ByVal e As EventArgs) _
    Handles tbOffset_CL.LostFocus, tbSpacing_CL.LostFocus, _
        tbOffset_Edge.LostFocus, tbOffset_Edge.LostFocus, tbSpacing_Edge.LostFocus
        Dim tb As TextBox : tb = sender
        Dim f As Single

        ' A non-empty value must parse as a Single and be greater than 0. Only the centre-line
        ' offset may be zero or negative. Failures go to InputError_TB.
        If tb.Text <> "" Then
            If Single.TryParse(tb.Text, f) AndAlso ((f > 0) Or (sender Is tbOffset_CL)) Then
                f *= CSng(k2M_Dist)
                ' A centre-line offset of exactly "0" is emptied, which btnGo_Click stores as no
                ' offset and which EnableControls treats as not needing a side.
                If sender Is tbOffset_CL And tb.Text = "0" Then tb.Text = ""
                EnableControls()
            Else
                InputError_TB(sender, "")
            End If
        Else
            EnableControls()
        End If
    End Sub

    Private Sub chkCL_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCL.CheckedChanged
        EnableControls()
    End Sub

    Private Sub cb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cbColor_Front.SelectedIndexChanged, cbColor_Back.SelectedIndexChanged, _
        cbModelName_CL.SelectedIndexChanged
        EnableControls()
    End Sub

    Private Sub rbOffset_CL_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles rbOffset_CL_R.CheckedChanged, rbOffset_CL_L.CheckedChanged
        EnableControls()
    End Sub

    Private Sub tbMaxLightInterval_LostFocus(ByVal sender As Object, ByVal e As EventArgs) _
    Handles tbCorner.LostFocus, tbMaxLightInterval.LostFocus
        Dim tb As TextBox : tb = sender
        Dim i As Integer : i = 0

        ' Angles must be empty or a whole number from 0 to 90. For example, "95" and "abc" both
        ' fail. An empty box keeps i at 0 and passes, though EnableControls still keeps Go
        ' disabled.
        If Not ((tb.Text = "") OrElse Int32.TryParse(tb.Text, i)) OrElse ((i < 0) Or (i > 90)) Then
            InputError_TB(sender, "")
        Else
            EnableControls()
        End If
    End Sub

    '***********************************************************************************
    '* btnGo_Click - Click handler for Go button
    '*
    '* Inputs:
    '*  sender: Associated object
    '*  e       Event arguments
    '***********************************************************************************
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGo.Click
        ' Values shared by every row go on one base strip, which is then copied for each row.
        Dim baseStrip As Strip                                          ' Base object
        stripL = Nothing
        stripR = Nothing
        stripC = Nothing

        ' Analyze parameters
        baseStrip = New Strip
        baseStrip.SurfaceRef = sSurfaceRef
        ' Every new strip gets SegmentIndex 0, which is the value Open matches existing strips
        ' against.
        baseStrip.SegmentIndex = 0

        ' Set common parameters
        baseStrip.Flags = baseStrip.Flags Or fFlags
        baseStrip.Corner_Deg = tbCorner.Text
        baseStrip.MaxLightInterval_Deg = tbMaxLightInterval.Text

        ' Add CL light
        If chkCL.Checked Then
            ' The centre-line copy is taken before the edge model, offset and spacing are set on
            ' the base, so it does not carry edge values.
            stripC = baseStrip.DeepCopy

            ' Set CL strip values
            stripC.ModelName = cbModelName_CL.Text
            stripC.Type = 22
            stripC.Offset_FromCL = tbOffset_CL.Text
            stripC.Spacing_Towers = tbSpacing_CL.Text
            ' Left is stored as a leading "-", the form InitFields reads back. An empty offset
            ' stays unsigned.
            If stripC.Offset_FromCL <> "" And rbOffset_CL_L.Checked Then stripC.Offset_FromCL = "-" & _
                stripC.Offset_FromCL
        End If

        ' Add Edge strips
        baseStrip.ModelName = cbModelName_Edge.Text                     ' Lt strip model name
        baseStrip.Offset_FromEdge = tbOffset_Edge.Text
        baseStrip.Spacing_Towers = tbSpacing_Edge.Text

        If chkEdge_Left.Checked Then
            stripL = baseStrip.DeepCopy
            stripL.Type = 20
        End If

        If chkEdge_Right.Checked Then
            stripR = baseStrip.DeepCopy
            stripR.Type = 21
        End If

        ' SaveStrip skips Nothing, so unchecked rows add nothing. Rows that are saved go into
        ' listStrips_New in the order left, right, centre.
        SaveStrip(stripL)                                               ' Save left edge strip
        SaveStrip(stripR)                                               ' Save right edge strip
        SaveStrip(stripC)                                               ' Save center strip
        ' With all three cleared, OkToClose finds no linked strip and lets the Close below through
        ' without a prompt.
        stripL = Nothing                                                ' Clear out strips
        stripR = Nothing
        stripC = Nothing

        Me.Close()
    End Sub

    ''' <summary>
    ''' Each non-Nothing strip goes through MakePoints_Strip and CheckOnRunway before it is appended
    ''' to the caller's new-strip list saved by Open.
    ''' </summary>
    Private Sub SaveStrip(ByRef strip As Strip)
        If strip IsNot Nothing Then
            MakePoints_Strip(strip)                                     ' Place new points
            CheckOnRunway(strip, False)
            listStrips_New.Add(strip)                                   ' Add strip to new list
        End If
    End Sub
End Class
End Namespace
