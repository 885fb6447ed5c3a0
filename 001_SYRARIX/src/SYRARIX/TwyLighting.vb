' Shows a modal dialog for editing the default taxiway and runway lighting settings held in
' program-wide nTwyLt_/nRwyLt_/sTwyLt_ variables. On load it fills the combo boxes, copies the
' stored defaults into the controls, and lays everything out in font-height units. Every distance
' has both a feet box and a metre box. Edits set the shared bChanges flag, which the closing check
' reads before the dialog may close. The Go button parses all controls back into the stored
' defaults, can push a new taxiway intensity onto existing strips, and then calls ExtractParams to
' refresh the nRwy_This_/nTwy_This_ working values before closing.
Namespace SYRARIX
Public Class TwyLighting
    ''' <summary>
    ''' bReturn is the value Open hands back. It is only ever ORed, so once Go runs with pending
    ''' changes it stays True. bTwyIntensityChanged records a click on any intensity radio button,
    ''' so Go rewrites strip flags only when the user touched intensity.
    ''' </summary>
    Private bReturn As Boolean = False, bTwyIntensityChanged As Boolean = False
    ''' <summary>
    ''' Copies the stored defaults into the "This" working values. Model names, colours, intensity,
    ''' complexity, turn and interval are copied unchanged. Each distance takes either its metre
    ''' default or its feet default, chosen by k2M_Dist. Go calls this after saving, so the working
    ''' values match what was just stored.
    ''' </summary>
    Friend Sub ExtractParams()
        nRwy_This_Complexity = nRwyLt_Complexity
        sTwy_This_BaseModel_Edge = sTwyLt_BaseModel_Edge
        sTwy_This_BaseModel_CL = sTwyLt_BaseModel_CL
        sTwy_This_Color_Edge = sTwyLt_Color_Edge
        sTwy_This_Color_CL_F = sTwyLt_Color_CL_F
        sTwy_This_Color_CL_B = sTwyLt_Color_CL_B
        nTwy_This_Intensity = nTwyLt_Intensity
        nTwy_This_Complexity = nTwyLt_Complexity
        nTwy_This_Deg_Turn = nTwyLt_Deg_Turn
        nTwy_This_Deg_Interval = nTwyLt_Deg_Interval
        'If the global rwy/twy distances are ft (rather than m) make the required conversions
        If k2M_Dist = 1 Then
            ' A factor of exactly 1 takes the metre defaults unchanged; any other factor falls to
            ' the Else branch.
            nRwy_This_Nom_Spacing = nRwyLt_Nom_Spacing_M
            nRwy_This_Offset_Edge = nRwyLt_Offset_Edge_M
            nTwy_This_Nom_Spacing_Edge = nTwyLt_Nom_Spacing_Edge_M
            nTwy_This_Nom_Spacing_CL = nTwyLt_Nom_Spacing_CL_M
            nTwy_This_Min_Spacing_Edge = nTwyLt_Min_Spacing_Edge_M
            nTwy_This_Min_Spacing_CL = nTwyLt_Min_Spacing_CL_M
            nTwy_This_Offset_Edge = nTwyLt_Offset_Edge_M
            nTwy_This_Offset_CL = nTwyLt_Offset_CL_M
        Else
            ' The feet value is scaled by k2M_Dist, and CSng keeps the product Single. For
            ' example, with a factor of 0.3048, a 200 ft runway spacing becomes about 60.96.
            nRwy_This_Nom_Spacing = nRwyLt_Nom_Spacing_Ft * CSng(k2M_Dist)
            nRwy_This_Offset_Edge = nRwyLt_Offset_Edge_Ft * CSng(k2M_Dist)
            nTwy_This_Nom_Spacing_Edge = nTwyLt_Nom_Spacing_Edge_Ft * CSng(k2M_Dist)
            nTwy_This_Nom_Spacing_CL = nTwyLt_Nom_Spacing_CL_Ft * CSng(k2M_Dist)
            nTwy_This_Min_Spacing_Edge = nTwyLt_Min_Spacing_Edge_Ft * CSng(k2M_Dist)
            nTwy_This_Min_Spacing_CL = nTwyLt_Min_Spacing_CL_Ft * CSng(k2M_Dist)
            nTwy_This_Offset_Edge = nTwyLt_Offset_Edge_Ft * CSng(k2M_Dist)
            nTwy_This_Offset_CL = nTwyLt_Offset_CL_Ft * CSng(k2M_Dist)
        End If
    End Sub
    ''' <summary>
    ''' ShowDialog blocks until the form closes, so bReturn is read only after Go or a cancelled
    ''' close has run. It is True only if Go was clicked while edits were pending.
    ''' </summary>
    Friend Function Open() As Boolean
        Dim frm As TwyLighting = Nothing
        frm = New TwyLighting
        ShowDialog()
        frm.Dispose()
        frm = Nothing
        Return bReturn
    End Function
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "Default Taxiway and Runway Lighting Parameters"
        'Fill the various ComboBoxes
        GetModelNames(cbBaseModel_Edge, {"Edge"}, True)
        ' The centreline list draws on both the "Edge" and "Split" model types, while the edge
        ' list draws only on "Edge".
        GetModelNames(cbBaseModel_CL, {"Edge", "Split"}, False)
        FillColorCB(cbColor_Edge)
        FillColorCB(cbColorCL_F)
        FillColorCB(cbColorCL_B)
        'Establish the last used values
        'If not previously used use defaults.
        cbBaseModel_Edge.Text = sTwyLt_BaseModel_Edge
        cbBaseModel_CL.Text = sTwyLt_BaseModel_CL
        cbColor_Edge.Text = sTwyLt_Color_Edge
        cbColorCL_F.Text = sTwyLt_Color_CL_F
        cbColorCL_B.Text = sTwyLt_Color_CL_B
        ' The metre and feet boxes are filled from separately stored values, both formatted with
        ' sFormat_Dist. Neither box is recomputed from the other here.
        tbRwy_Spacing_M.Text = nRwyLt_Nom_Spacing_M.ToString(sFormat_Dist)
        tbRwy_Offset_M.Text = nRwyLt_Offset_Edge_M.ToString(sFormat_Dist)
        tbTwy_Spacing_Edge_M.Text = nTwyLt_Nom_Spacing_Edge_M.ToString(sFormat_Dist)
        tbTwy_Spacing_CL_M.Text = nTwyLt_Nom_Spacing_CL_M.ToString(sFormat_Dist)
        tbTwy_Spacing_Min_Edge_M.Text = nTwyLt_Min_Spacing_Edge_M.ToString(sFormat_Dist)
        tbTwy_Spacing_Min_CL_M.Text = nTwyLt_Min_Spacing_CL_M.ToString(sFormat_Dist)
        tbtwy_Offset_Edge_M.Text = nTwyLt_Offset_Edge_M.ToString(sFormat_Dist)
        tbtwy_Offset_CL_M.Text = nTwyLt_Offset_CL_M.ToString(sFormat_Dist)
        tbRwy_Spacing_Ft.Text = nRwyLt_Nom_Spacing_Ft.ToString(sFormat_Dist)
        tbRwy_Offset_Ft.Text = nRwyLt_Offset_Edge_Ft.ToString(sFormat_Dist)
        tbTwy_Spacing_Edge_Ft.Text = nTwyLt_Nom_Spacing_Edge_Ft.ToString(sFormat_Dist)
        tbTwy_Spacing_CL_Ft.Text = nTwyLt_Nom_Spacing_CL_Ft.ToString(sFormat_Dist)
        tbTwy_Spacing_Min_Edge_Ft.Text = nTwyLt_Min_Spacing_Edge_Ft.ToString(sFormat_Dist)
        tbTwy_Spacing_Min_CL_Ft.Text = nTwyLt_Min_Spacing_CL_Ft.ToString(sFormat_Dist)
        tbtwy_Offset_Edge_Ft.Text = nTwyLt_Offset_Edge_Ft.ToString(sFormat_Dist)
        tbtwy_Offset_CL_Ft.Text = nTwyLt_Offset_CL_Ft.ToString(sFormat_Dist)
        ' Stored intensity 1 checks Low and 2 checks Medium. Any other value, including 0 or 3,
        ' checks High. Go maps back as Low=1, Medium=2, otherwise 3.
        If nTwyLt_Intensity = 1 Then
            rbIntensity_Twy_Lo.Checked = True
        ElseIf nTwyLt_Intensity = 2 Then
            rbIntensity_Twy_Med.Checked = True
        Else
            rbIntensity_Twy_Hi.Checked = True
        End If
        ' The stored complexity is used directly as the list index, so it must be -1 or a valid
        ' item index, or setting SelectedIndex throws.
        cbComplexity_Twy.SelectedIndex = nTwyLt_Complexity
        tbTurn.Text = nTwyLt_Deg_Turn.ToString
        tbInterval.Text = nTwyLt_Deg_Interval.ToString
        cbComplexity_Rwy.SelectedIndex = nRwyLt_Complexity
        'Show the dialog
        bChanges = False
        ConfigureDialog(False)
        EnableControls()
    End Sub
    ''' <summary>
    ''' FormClosing fires both for the Close call from Go and for the window's close button.
    ''' Cancelling keeps the dialog open.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not OkToClose() Then e.Cancel = True
    End Sub
    ''' <summary>
    ''' Closes without asking when nothing has changed. Otherwise only OK in the prompt lets the
    ''' close proceed, and Cancel leaves the edits in place.
    ''' </summary>
    Friend Function OkToClose() As Boolean
        If bChanges Then
            If MsgBox("You have unsaved changes. Close anyway?", MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Places every control in multiples of FontHeight so the layout scales with the font. nLeft
    ''' and nRight mark the edge and centreline columns, and nQuarter is the full client width.
    ''' nHeight is a running Y that mostly advances 2.5 font heights per row. ShowTextBox and
    ''' ShowComboBox return a Point, which is used to place the neighbouring metre box or second
    ''' combo.
    ''' </summary>
    Private Sub ConfigureDialog(ByVal bResized As Boolean)
        Dim location As Point, nLeft As Integer, nRight As Integer, nHeight As Integer, nQuarter As Integer, nCentre As Integer
        Dim rads(2) As System.Windows.Forms.RadioButton

        ' For example, a 120 px label with a 13 px font gives nLeft = 120 + 39 = 159.
        nLeft = lblTwy_Spacing_Min.Width + Me.FontHeight * 3
        nRight = nLeft + tbTwy_Spacing_Edge_Ft.Width * 2 + lblColorCL_F.Width + Me.FontHeight * 2
        nQuarter = nRight + lblColorCL_F.Width + lblColorCL_B.Width + cbColorCL_F.Width * 2 + Me.FontHeight * 3

        ' Centres the runway rows: the width left after the offset label and the intensity group
        ' box is halved, then shifted right by the label width. With nQuarter 600, label 100 and
        ' group 150, this gives (600-100-150)\2+100 = 275.
        nCentre = (nQuarter - lblRwy_Offset.Width - gbIntensity_Twy.Width) \ 2 + lblRwy_Offset.Width
        nHeight = Me.FontHeight \ 2
        lblRunways.Location = New Point((nQuarter - lblRunways.Width) \ 2, nHeight)
        nHeight += Me.FontHeight * 3
        location = ShowTextBox(tbRwy_Spacing_Ft, lblRwy_Spacing, nCentre, nHeight, -1, 0)
        tbRwy_Spacing_M.Location = New Point(location.X + Me.FontHeight, nHeight)
        ' Each unit heading is centred over its box and raised 1.5 font heights. In VB * binds
        ' tighter than \, so FontHeight*3\2 is (FontHeight*3)\2; for a 13 px font that is 39\2 =
        ' 19.
        lblRwy_Ft.Location = New Point(tbRwy_Spacing_Ft.Location.X + (tbRwy_Spacing_Ft.Width - lblRwy_Ft.Width) \ 2, nHeight - Me.FontHeight * 3 \ 2)
        lblRwy_M.Location = New Point(tbRwy_Spacing_M.Location.X + (tbRwy_Spacing_M.Width - lblRwy_M.Width) \ 2, nHeight - Me.FontHeight * 3 \ 2)
        nHeight += Me.FontHeight * 5 \ 2
        location = ShowTextBox(tbRwy_Offset_Ft, lblRwy_Offset, nCentre, nHeight, -1, 0)
        tbRwy_Offset_M.Location = New Point(location.X + Me.FontHeight, nHeight)
        nHeight += Me.FontHeight * 5 \ 2
        ShowComboBox(cbComplexity_Rwy, lblComplexity_Rwy, nCentre, nHeight, -1, 0)

        nHeight += Me.FontHeight * 2
        lblTaxiways.Location = New Point((nQuarter - lblTaxiways.Width) \ 2, nHeight)

        nHeight += Me.FontHeight * 2
        nHeight = Me.FontHeight * 15
        ShowComboBox(cbBaseModel_Edge, lblBaseModel_Twy, nLeft, nHeight, -1, 0)
        ' Centreline controls sit at nRight with no label of their own; they share the row label
        ' shown at the left of the edge column.
        cbBaseModel_CL.Location = New Point(nRight, nHeight)
        nHeight += Me.FontHeight * 5 \ 2
        ShowComboBox(cbColor_Edge, lblColor_Twy, nLeft, nHeight, -1, 0)
        location = ShowComboBox(cbColorCL_F, lblColorCL_F, nRight, nHeight, -1, 0)
        ' The back-colour combo starts after the point returned for the front-colour combo, plus
        ' room for its own label and a one-font-height gap.
        ShowComboBox(cbColorCL_B, lblColorCL_B, location.X + lblColorCL_B.Width + Me.FontHeight, nHeight, -1, 0)

        nHeight += Me.FontHeight * 4
        location = ShowTextBox(tbTwy_Spacing_Edge_Ft, lblTwy_Spacing, nLeft, nHeight, -1, 0)
        tbTwy_Spacing_Edge_M.Location = New Point(location.X + Me.FontHeight, nHeight)
        tbTwy_Spacing_CL_Ft.Location = New Point(nRight, nHeight)
        tbTwy_Spacing_CL_M.Location = New Point(tbTwy_Spacing_CL_Ft.Location.X + tbTwy_Spacing_CL_Ft.Width + Me.FontHeight, nHeight)
        lblTwy_Edge_Ft.Location = New Point(tbTwy_Spacing_Edge_Ft.Location.X + (tbTwy_Spacing_Edge_Ft.Width - lblTwy_Edge_Ft.Width) \ 2, nHeight - Me.FontHeight * 3 \ 2)
        lblTwy_Edge_M.Location = New Point(tbTwy_Spacing_Edge_M.Location.X + (tbTwy_Spacing_Edge_M.Width - lblTwy_Edge_M.Width) \ 2, nHeight - Me.FontHeight * 3 \ 2)
        lblTwy_CL_Ft.Location = New Point(tbTwy_Spacing_CL_Ft.Location.X + (tbTwy_Spacing_CL_Ft.Width - lblTwy_CL_Ft.Width) \ 2, nHeight - Me.FontHeight * 3 \ 2)
        lblTwy_CL_M.Location = New Point(tbTwy_Spacing_CL_M.Location.X + (tbTwy_Spacing_CL_M.Width - lblTwy_CL_M.Width) \ 2, nHeight - Me.FontHeight * 3 \ 2)
        nHeight += Me.FontHeight * 5 \ 2
        location = ShowTextBox(tbTwy_Spacing_Min_Edge_Ft, lblTwy_Spacing_Min, nLeft, nHeight, -1, 0)
        tbTwy_Spacing_Min_Edge_M.Location = New Point(location.X + Me.FontHeight, nHeight)
        tbTwy_Spacing_Min_CL_Ft.Location = New Point(nRight, nHeight)
        tbTwy_Spacing_Min_CL_M.Location = New Point(tbTwy_Spacing_Min_CL_Ft.Location.X + tbTwy_Spacing_Min_CL_Ft.Width + Me.FontHeight, nHeight)

        nHeight += Me.FontHeight * 5 \ 2
        ShowTextBox(tbtwy_Offset_Edge_Ft, lblTwy_Offset, nLeft, nHeight, -1, 0)
        tbtwy_Offset_Edge_M.Location = New Point(location.X + Me.FontHeight, nHeight)
        tbtwy_Offset_CL_Ft.Location = New Point(nRight, nHeight)
        tbtwy_Offset_CL_M.Location = New Point(tbtwy_Offset_CL_Ft.Location.X + tbtwy_Offset_CL_Ft.Width + Me.FontHeight, nHeight)

        ' The three intensity radio buttons are passed as one array, so ConfigureGroupBox can
        ' arrange them inside gbIntensity_Twy.
        rads(0) = rbIntensity_Twy_Lo
        rads(1) = rbIntensity_Twy_Med
        rads(2) = rbIntensity_Twy_Hi
        ConfigureGroupBox(rads, 1, False, gbIntensity_Twy)
        lblOffset_CL.Location = New Point(tbtwy_Offset_CL_M.Location.X + tbtwy_Offset_CL_M.Width + Me.FontHeight \ 2, nHeight + (tbtwy_Offset_CL_M.Height - lblTwy_Offset.Height) \ 2)
        ' nLeft is recomputed here to centre the lower block (intensity, complexity, turn,
        ' interval). From this point it no longer holds the edge-column position.
        nLeft = (nQuarter - lblInterval_Deg.Width - gbIntensity_Twy.Width - Me.FontHeight) \ 2 + lblInterval_Deg.Width
        nHeight += Me.FontHeight * 5 \ 2
        ShowGroupBox(gbIntensity_Twy, lblIntensity_Twy, nLeft, nHeight, -1, 0, Me.FontHeight)
        nHeight += Me.FontHeight * 7 \ 2
        ShowComboBox(cbComplexity_Twy, lblComplexity_Twy, nLeft, nHeight, -1, 0)

        nHeight += Me.FontHeight * 5 \ 2
        location = ShowTextBox(tbTurn, lblTurn, nLeft, nHeight, -1, 0)
        lblTurn_Deg.Location = New Point(location.X + Me.FontHeight \ 2, nHeight + (tbTurn.Height - lblTurn_Deg.Height) \ 2)

        nHeight += Me.FontHeight * 5 \ 2
        location = ShowTextBox(tbInterval, lblInterval, nLeft, nHeight, -1, 0)
        lblInterval_Deg.Location = New Point(location.X + Me.FontHeight \ 2, nHeight + (tbInterval.Height - lblInterval_Deg.Height) \ 2)

        nHeight += Me.FontHeight * 3
        btnGo.Location = New Point((nQuarter - btnGo.Width) \ 2, nHeight)

        ' The Edge and CL column headings sit 1.5 font heights above the base-model row, centred
        ' over the combo widths.
        nHeight = cbBaseModel_Edge.Location.Y - Me.FontHeight * 3 \ 2
        lblEdge.Location = New Point(nLeft + (cbBaseModel_Edge.Width - lblEdge.Width) \ 2, nHeight)
        lblCL.Location = New Point(nRight + (cbBaseModel_CL.Width - lblCL.Width) \ 2, nHeight)
        lblTaxiways.Location = New Point((nQuarter - lblRunways.Width) \ 2, lblEdge.Location.Y - Me.FontHeight * 3 \ 2)

        ' The client width is nQuarter, and the height ends one font height below the Go button.
        Me.ClientSize = New Size(nQuarter, btnGo.Location.Y + btnGo.Height + Me.FontHeight)
    End Sub
    Private Sub EnableControls()

    End Sub
    ''' <summary>
    ''' Only Enter is acted on, by moving focus to lblEdge. Every key then calls EnableControls.
    ''' </summary>
    Private Sub tb_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbtwy_Offset_CL_Ft.KeyDown, _
                                                                                                          tbTwy_Spacing_Edge_Ft.KeyDown, _
                                                                                                          tbTwy_Spacing_CL_Ft.KeyDown, _
                                                                                                          tbtwy_Offset_Edge_Ft.KeyDown, _
                                                                                                          tbTurn.KeyDown, _
                                                                                                          tbInterval.KeyDown, _
                                                                                                          tbTwy_Spacing_Min_Edge_Ft.KeyDown, _
                                                                                                          tbTwy_Spacing_Min_CL_Ft.KeyDown, _
                                                                                                          tbRwy_Spacing_Ft.KeyDown, _
                                                                                                          tbRwy_Offset_Ft.KeyDown
        If e.KeyCode = Keys.Enter Then lblEdge.Focus()
        EnableControls()
    End Sub
    Private Sub cbBaseModel_CL_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbBaseModel_CL.SelectedIndexChanged
        ' The back colour is enabled only when a centreline model is chosen and its listLights
        ' entry has TypeNdx 2. When the back colour is disabled, Go saves it as an empty string.
        cbColorCL_B.Enabled = (cbBaseModel_CL.Text <> "") And listLights(GetModelIndex(cbBaseModel_CL.Text)).TypeNdx = 2
        bChanges = True
    End Sub
    Private Sub cb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbBaseModel_Edge.SelectedIndexChanged, _
                                                                                                     cbColor_Edge.SelectedIndexChanged, _
                                                                                                     cbColorCL_F.SelectedIndexChanged, _
                                                                                                     cbColorCL_B.SelectedIndexChanged, _
                                                                                                     cbComplexity_Twy.SelectedIndexChanged, _
                                                                                                     cbComplexity_Rwy.SelectedIndexChanged
        ' Any selection change marks the dialog as changed, including changes made by code during
        ' load; Form_Load clears those afterwards.
        bChanges = True
    End Sub
    Private Sub tb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTwy_Spacing_Edge_Ft.LostFocus, _
                                                                                          tbtwy_Offset_CL_Ft.LostFocus, _
                                                                                          tbTwy_Spacing_CL_Ft.LostFocus, _
                                                                                          tbtwy_Offset_Edge_Ft.LostFocus, _
                                                                                          tbtwy_Offset_Edge_Ft.LostFocus, _
                                                                                          tbTwy_Spacing_Min_Edge_Ft.LostFocus, _
                                                                                          tbTwy_Spacing_Min_CL_Ft.LostFocus, _
                                                                                          tbRwy_Spacing_Ft.LostFocus, _
                                                                                          tbRwy_Offset_Ft.LostFocus

        Dim tb As TextBox, dValue As Single

        ' Empty text is accepted without error. Otherwise the text must parse as a Single greater
        ' than zero. The centreline-offset feet box is the one exception: it also accepts zero or
        ' negative values. Anything else is reported through InputError_TB.
        tb = DirectCast(sender, TextBox)
        If tb.Text <> "" Then
            'Single string has been entered. Check that it's a positive float
            If Single.TryParse(tb.Text, dValue) AndAlso (dValue > 0 Or sender Is tbtwy_Offset_CL_Ft) Then
                'Convert to metres
                dValue *= CSng(k2M_Dist)
                ' Only a value that passes the check marks the dialog as changed.
                bChanges = True
                EnableControls()
            Else
                InputError_TB(sender, "")
            End If
        Else
            EnableControls()
        End If
    End Sub
    Private Sub rbIntensity_Twy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbIntensity_Twy_Hi.Click, _
                                                                                                   rbIntensity_Twy_Med.Click, _
                                                                                                   rbIntensity_Twy_Lo.Click
        ' Click is raised by user clicks, not by setting Checked from code. Load therefore leaves
        ' this flag False.
        bTwyIntensityChanged = True
    End Sub
    Private Sub tbMaxLightInterval_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbInterval.LostFocus, tbTurn.LostFocus
        Dim tb As TextBox, nValue As Integer = 0
        Dim bOK As Boolean

        ' Empty text passes, with nValue left at 0. Otherwise the text must be an integer from 0
        ' to 90 inclusive: "45" passes, while "91", "-1" or "12.5" go to InputError_TB, and no
        ' change is flagged.
        tb = DirectCast(sender, TextBox)
        If tb.Text = "" Then
            bOK = True
        Else
            'A single string has been entered. Check that it's a number between 0 and 90
            bOK = Int32.TryParse(tb.Text, nValue)
        End If
        If Not bOK OrElse nValue < 0 Or nValue > 90 Then
            InputError_TB(sender, "")
            Exit Sub
        End If
        EnableControls()
        bChanges = True
    End Sub
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click

        ' Go with no pending edits still saves and closes, but Open then returns False.
        bReturn = bReturn Or bChanges
        Try
            ' Everything is inside the Try. An empty or non-numeric box makes its Parse call
            ' throw, which shows the message and leaves the dialog open. Fields assigned before
            ' the failing one have already been written to the stored defaults.
            sTwyLt_BaseModel_Edge = cbBaseModel_Edge.Text
            sTwyLt_BaseModel_CL = cbBaseModel_CL.Text
            sTwyLt_Color_Edge = cbColor_Edge.Text
            sTwyLt_Color_CL_F = cbColorCL_F.Text
            If cbColorCL_B.Enabled Then sTwyLt_Color_CL_B = cbColorCL_B.Text Else sTwyLt_Color_CL_B = ""
            ' Metre and feet values are parsed from their own boxes independently, so each unit
            ' keeps whatever was typed into it.
            nTwyLt_Nom_Spacing_Edge_M = Single.Parse(tbTwy_Spacing_Edge_M.Text)
            nTwyLt_Nom_Spacing_CL_M = Single.Parse(tbTwy_Spacing_CL_M.Text)
            nTwyLt_Min_Spacing_Edge_M = Single.Parse(tbTwy_Spacing_Min_Edge_M.Text)
            nTwyLt_Min_Spacing_CL_M = Single.Parse(tbTwy_Spacing_Min_CL_M.Text)
            nTwyLt_Offset_Edge_M = Single.Parse(tbtwy_Offset_Edge_M.Text)
            nTwyLt_Offset_CL_M = Single.Parse(tbtwy_Offset_CL_M.Text)
            nTwyLt_Nom_Spacing_Edge_Ft = Single.Parse(tbTwy_Spacing_Edge_Ft.Text)
            nTwyLt_Nom_Spacing_CL_Ft = Single.Parse(tbTwy_Spacing_CL_Ft.Text)
            nTwyLt_Min_Spacing_Edge_Ft = Single.Parse(tbTwy_Spacing_Min_Edge_Ft.Text)
            nTwyLt_Min_Spacing_CL_Ft = Single.Parse(tbTwy_Spacing_Min_CL_Ft.Text)
            nTwyLt_Offset_Edge_Ft = Single.Parse(tbtwy_Offset_Edge_Ft.Text)
            nTwyLt_Offset_CL_Ft = Single.Parse(tbtwy_Offset_CL_Ft.Text)
            If rbIntensity_Twy_Lo.Checked Then
                nTwyLt_Intensity = 1
            ElseIf rbIntensity_Twy_Med.Checked Then
                nTwyLt_Intensity = 2
            Else
                nTwyLt_Intensity = 3
            End If
            nTwyLt_Complexity = cbComplexity_Twy.SelectedIndex
            ' Turn is parsed as a Single but Interval needs an Integer, so a decimal interval
            ' fails here even though turn accepts one.
            nTwyLt_Deg_Turn = Single.Parse(tbTurn.Text)
            nTwyLt_Deg_Interval = Integer.Parse(tbInterval.Text)

            nRwyLt_Nom_Spacing_M = Single.Parse(tbRwy_Spacing_M.Text)
            nRwyLt_Offset_Edge_M = Single.Parse(tbRwy_Offset_M.Text)
            nRwyLt_Nom_Spacing_Ft = Single.Parse(tbRwy_Spacing_Ft.Text)
            nRwyLt_Offset_Edge_Ft = Single.Parse(tbRwy_Offset_Ft.Text)
            nRwyLt_Complexity = cbComplexity_Rwy.SelectedIndex
            bDefaultsChanged = True
            ' bChanges is cleared before Close, so the FormClosing check lets the dialog close
            ' without prompting.
            bChanges = False

            'Check if Twy Intensity has changed and if so update any existing strips
            If bTwyIntensityChanged Then
                For Each strip In listStrips
                    ' Only strips of type 6 are updated. The low two bits of Flags hold intensity:
                    ' "And Not 3" clears bits 0 and 1, and the Or writes 1 to 3 into them. For
                    ' example, Flags 13 (1101b) with intensity 2 becomes 12 Or 2 = 14.
                    If strip.Type = 6 Then strip.Flags = (strip.Flags And Not 3) Or nTwyLt_Intensity
                Next
            End If

            ' Runs after all defaults are stored, so the working values are built from the new
            ' settings before the form closes.
            ExtractParams()
            Me.Close()
        Catch ex As Exception
            ' Any exception in the block ends up here, not only parse errors, and the dialog stays
            ' open for correction.
            MsgBox("One or more fields are invalid or incomplete.")
        End Try
    End Sub
End Class
End Namespace
