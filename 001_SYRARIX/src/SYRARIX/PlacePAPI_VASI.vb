' Builds PAPI or VASI light strips for one end of a runway surface, either from values the user
' enters or, in stock mode, from the runway's own VASI records. Open picks the reference surface
' and runway and shows the form modally. After the dialog closes, and outside stock mode, Open
' copies the existing light strips for the chosen end into the caller's old list, while
' btnGo_Click fills the caller's new list with one strip per lit side. The working state lives in
' fFlags, which the radio buttons, combo boxes and check boxes each edit bit by bit, and in the
' text boxes, which InitFields and GetStock load and btnGo_Click reads back. MakePAPI_VASI turns
' one strip plus a centre point into individual light placements, with the layout chosen by the
' type field packed into the strip flags.
Namespace SYRARIX
Public Class PlacePAPI_VASI
    Const FORMAT_SPACING As String = "0.0#"
    Const FORMAT_OFFSET As String = "0.0#"
    Const FORMAT_LENGTH As String = "0.0"

    ''' <summary>
    ''' Set at the start of Open and cleared at its end. FormResized checks it so layout runs only
    ''' while Open is active, not while the form is being constructed.
    ''' </summary>
    Private frmMe As PlacePAPI_VASI = Nothing

    ''' <summary>
    ''' The caller's lists, held by reference. Open refills the old list after the dialog, and
    ''' btnGo_Click clears and refills the new list.
    ''' </summary>
    Private listStrips_Old As List(Of Strip)
    Private listStrips_New As List(Of Strip)
    ''' <summary>
    ''' Working flag word for the strip being edited. Bit 4 marks the primary end, 8 the secondary
    ''' end, 1048576 the left side, 2097152 the right side and 4194304 the TVASI red option,
    ''' alongside the complexity and type fields. btnGo_Click copies it into every output strip.
    ''' </summary>
    Private fFlags As Integer
    Private sSurfaceRef As String
    Private iSurfaceRef As Integer
    ''' <summary>
    ''' When True, the form runs minimized and Form_Load presses Go at once, so the strips come from
    ''' runway VASI data without any user input.
    ''' </summary>
    Private bGetStock As Boolean
    ''' <summary>
    ''' Index into listStrips of the strip being edited, or negative for none. Only its end bit is
    ''' used, to choose which end opens first.
    ''' </summary>
    Private iStripEdit As Integer

    ''' <summary>
    ''' Index into aPVConfig of the current configuration, found by cbConfig_SelectedIndexChanged
    ''' and -1 until one is chosen. EnableControls turns light spacing off for indices 3, 4, 12 and
    ''' 13.
    ''' </summary>
    Private iPVConfig As Integer = -1
    Private rwy As Runway
    ''' <summary>
    ''' The existing strip whose values were last loaded into the fields, or Nothing. OkToClose
    ''' compares the fields against it to detect unsaved edits.
    ''' </summary>
    Private stripPV As New Strip
    ''' <summary>
    ''' Counts set by the configuration: the total goes into Placement.Qty_Lights, while bars and
    ''' lights per bar are written as strings into the strip's Qty_Towers and Qty_Lights.
    ''' </summary>
    Private nQty_Lights As Integer
    Private nQty_Bars As Integer
    Private nQty_LightsPerBar As Integer

    ''' <summary>
    ''' The surface comes from iSurface_Selected when that is set. Otherwise listSurfaces is
    ''' searched for the name the selected strip refers to, and if nothing matches only a message is
    ''' shown.
    ''' </summary>
    Friend Sub Open(ByRef listStrips_Old_ As List(Of Strip), _
                    ByRef listStrips_New_ As List(Of Strip), _
                    ByVal bGetStock_ As Boolean, _
                    ByVal iStripEdit_ As Integer)

        frmMe = New PlacePAPI_VASI

        ' Unchecking here raises CheckedChanged with Checked False, which the handler ignores, so
        ' the end is chosen afresh by Form_Load and InitStrip.
        rbEnd_Pri.Checked = False
        rbEnd_Sec.Checked = False
        bGetStock = bGetStock_
        iStripEdit = iStripEdit_
        ' Stock mode shows no usable dialog, because Form_Load runs btnGo_Click and closes the
        ' form immediately.
        If bGetStock Then
            Me.WindowState = FormWindowState.Minimized
        Else
            Me.WindowState = FormWindowState.Normal
        End If
        listStrips_Old = listStrips_Old_
        listStrips_New = listStrips_New_
        If iSurface_Selected >= 0 Then
            iSurfaceRef = iSurface_Selected
        Else
            iSurfaceRef = listSurfaces.Count - 1
            ' The search runs from the last surface down and leaves iSurfaceRef at -1 when no name
            ' matches.
            Do Until iSurfaceRef < 0
                If listSurfaces(iSurfaceRef).Name.Equals(listStrips_Data(iStrip_Selected).SurfaceRef) Then
                    Exit Do
                End If
                iSurfaceRef -= 1
            Loop
        End If
        If iSurfaceRef >= 0 Then
            ' The runway is the one indexed by the surface's first segment.
            rwy = listRunways(listSurfaces(iSurfaceRef).Segments(0).Index)
            sSurfaceRef = listSurfaces(iSurfaceRef).Name
            ShowDialog()
            ' In interactive mode the old list is rebuilt from existing PV strips on this surface
            ' whose end bit matches whichever radio button the dialog ended on. Both sides of the
            ' Or are always evaluated.
            If Not bGetStock Then
                listStrips_Old.Clear()
                For Each stripCur As Strip In listStrips
                    If stripCur.SurfaceRef.Equals(sSurfaceRef) Then
                        If AirportSurfaces.IsPVStrip(stripCur) Then
                            If ((stripCur.Flags And 4) <> 0 And rbEnd_Pri.Checked) Or _
                            ((stripCur.Flags And 8) <> 0 And rbEnd_Sec.Checked) Then
                                listStrips_Old.Add(stripCur.DeepCopy)
                            End If
                        End If
                    End If
                Next
            End If
        Else
            MsgBox("Unable to locate reference surface")
        End If
        frmMe.Dispose()
        frmMe = Nothing
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "Place PAPI or VASI for Runway " & listSurfaces(iSurfaceRef).Name
        rbEnd_Pri.Text = "Primary (" & rwy.Name_Pri & ")"
        rbEnd_Sec.Text = "Secondary (" & rwy.Name_Sec & ")"

        ' This default is usually overwritten by InitFields when InitStrip loads a strip.
        cbComplexity.SelectedIndex = 2

        cbConfig.Items.Clear()
        FillCB(cbConfig, aPVConfig, 1, False)

        ' An edited strip opens on primary if its bit 4 is set and on secondary otherwise.
        If iStripEdit >= 0 Then
            Dim bPri As Boolean = (listStrips(iStripEdit).Flags And 4) <> 0
            InitStrip(bPri, Not bPri)
        Else
            InitStrip(False, False)
        End If
        If bGetStock Then
            btnGo_Click(Nothing, Nothing)
        Else
            ConfigureDialog(False)
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Sorts the PV strips of this surface into primary (bit 4 set) and secondary lists. When
    ''' neither end is requested it prefers primary if primary has strips or secondary has none. For
    ''' example, 0 primary and 2 secondary strips opens secondary, while 0 and 0 opens primary.
    ''' </summary>
    Private Sub InitStrip(ByVal bPri As Boolean, ByVal bSec As Boolean)
        Dim stripCur As New Strip
        Dim listPri As New List(Of Strip)
        Dim listSec As New List(Of Strip)
        Dim listUse As List(Of Strip)

        ' Starting flags for a blank strip, with the primary-end bit 4 always set.
        fFlags = 96 Or ((k2M_Dist <> 1) And 16) Or 4

        stripCur.Flags = fFlags
        ' Fields are first reset to a new Strip's values, so an end with no stored strips shows
        ' defaults. stripPV is cleared so OkToClose has nothing to compare against.
        InitFields(stripCur)
        stripPV = Nothing
        For Each stripCur In listStrips
            If stripCur.SurfaceRef.Equals(sSurfaceRef) Then
                If AirportSurfaces.IsPVStrip(stripCur) Then
                    If (stripCur.Flags And 4) <> 0 Then
                        listPri.Add(stripCur)
                    Else
                        listSec.Add(stripCur)
                    End If
                End If
            End If
        Next
        If bPri = False And bSec = False Then
            bPri = listPri.Count > 0 Or listSec.Count = 0
            If bPri = False Then bSec = True
        End If
        If bPri = True Then
            listUse = listPri
        Else
            listUse = listSec
        End If
        ' Stock mode ignores stored strips and reads the runway's VASI record for the chosen end.
        If bGetStock Then
            GetStock(bPri)
        Else
            Try
                ' Each strip of the chosen end is loaded in turn, so only the last one stays in
                ' the fields and in stripPV.
                For Each stripCur In listUse
                    stripPV = stripCur
                    InitFields(stripCur)
                Next
                ' Checking a button raises rbEnd_CheckedChanged, which calls InitStrip again with
                ' the same ends. The nested call sets the buttons to values they already hold, so
                ' no further event fires and the nesting stops at one level.
                rbEnd_Pri.Checked = bPri
                rbEnd_Sec.Checked = bSec
            Catch ex As Exception
                ' stripCur is the For Each variable here, so the message names the strip whose
                ' InitFields threw.
                MsgBox("The placement data for the " & aStripType(stripCur.Type) & _
                    " (Type " & stripCur.Type.ToString & ") is invalid.")

                ' The fields are reset to a blank strip's values before the form closes.
                Dim stripNew As New Strip
                InitFields(stripNew)
                Me.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies a strip into the controls. Setting the controls can raise their change handlers,
    ''' which edit fFlags, so fFlags is assigned from the strip last and the stored flags win.
    ''' </summary>
    Private Sub InitFields(ByRef strip As Strip)
        cbConfig.Text = strip.Config
        ' The complexity field is stored 1-based while the combo is 0-based: a field value of 3
        ' selects index 2.
        cbComplexity.SelectedIndex = ((strip.Flags And StripFlag.COMPLEXITY_MASK) >> StripFlag.COMPLEXITY_SHIFT) - 1
        tbOffset_FromEdge.Text = FormatNumericString_Dist(strip.Offset_FromEdge)
        tbOffset_FromEnd.Text = FormatNumericString_Dist(strip.Offset_FromEnd)
        tbSpacing_Lights.Text = FormatNumericString_Dist(strip.Spacing_Lights)
        tbSpacing_Rows.Text = strip.Spacing_Towers
        tbGlideslope.Text = FormatNumericString(strip.GlideSlope, "0.00")
        chkTVASI_Red.Checked = (strip.Flags And 4194304) <> 0
        chkLeft.Checked = (strip.Flags And 1048576) <> 0
        chkRight.Checked = (strip.Flags And 2097152) <> 0
        fFlags = strip.Flags
    End Sub

    ''' <summary>
    ''' Maps the runway's VASI Type 1 to 11 onto aPVConfig entries. A missing record or Type 0
    ''' leaves the configuration blank, so btnGo_Click builds nothing for that end.
    ''' </summary>
    Private Sub GetStock(ByVal bPri As Boolean)
        Dim vasiStock As VASI

        cbConfig.Text = ""
        If bPri Then
            vasiStock = rwy.VASI_Pri
        Else
            vasiStock = rwy.VASI_Sec
        End If
        If vasiStock Is Nothing = False Then
            If vasiStock.Type <> 0 Then
                rbEnd_Pri.Checked = bPri
                rbEnd_Sec.Checked = Not bPri
                Select Case vasiStock.Type
                    Case 1
                        cbConfig.Text = aPVConfig(3)
                    Case 2
                        cbConfig.Text = aPVConfig(4)
                    Case 3
                        cbConfig.Text = aPVConfig(5)
                    Case 4
                        cbConfig.Text = aPVConfig(6)
                    Case 5
                        cbConfig.Text = aPVConfig(7)
                    Case 6
                        cbConfig.Text = aPVConfig(8)
                    Case 7
                        cbConfig.Text = aPVConfig(1)
                    Case 8
                        cbConfig.Text = aPVConfig(2)
                    Case 9
                        cbConfig.Text = aPVConfig(13)
                    Case 10
                        cbConfig.Text = aPVConfig(12)
                    Case 11
                        cbConfig.Text = aPVConfig(10)
                End Select
                ' Stock strips always take complexity index 1.
                cbComplexity.SelectedIndex = 1
                ' Bias_X is measured against half the runway width and Bias_Z against half its
                ' length, then divided by k2M_Dist into display units. For example, Bias_X 40 and
                ' Width 45 give 17.5, and Length 3000 with Bias_Z 1200 gives 300, both with
                ' k2M_Dist 1.
                tbOffset_FromEdge.Text = ((vasiStock.Bias_X - rwy.Width / 2) / k2M_Dist).ToString(sFormat_Dist)
                tbOffset_FromEnd.Text = ((rwy.Length / 2 - vasiStock.Bias_Z) / k2M_Dist).ToString(sFormat_Dist)
                tbSpacing_Rows.Text = (vasiStock.Spacing / k2M_Dist).ToString(sFormat_Dist)
                tbGlideslope.Text = vasiStock.Glideslope.ToString
                chkLeft.Checked = vasiStock.Side_Left
                ' Exactly one side is checked, because the record gives only Side_Left.
                chkRight.Checked = Not vasiStock.Side_Left
            End If
        End If
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not OkToClose() Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Returns True when no stored strip is loaded. Otherwise a difference in configuration (only
    ''' if the stored one is not empty), the four distances or the glideslope triggers an OK/Cancel
    ''' prompt. The side, complexity and red options are not compared.
    ''' </summary>
    Friend Function OkToClose() As Boolean
        If stripPV Is Nothing = False Then
            If (stripPV.Config <> "" AndAlso stripPV.Config.Equals(cbConfig.Text) = False) OrElse _
                            Not DistValueUnchanged(stripPV.Offset_FromEdge, tbOffset_FromEdge) OrElse _
                            Not DistValueUnchanged(stripPV.Offset_FromEnd, tbOffset_FromEnd) OrElse _
                            Not DistValueUnchanged(stripPV.Spacing_Lights, tbSpacing_Lights) OrElse _
                            Not DistValueUnchanged(stripPV.Spacing_Towers, tbSpacing_Rows) OrElse _
                            Not TextValueUnchanged(stripPV.GlideSlope, "0.00", tbGlideslope) Then
                Return MsgBox("You have unsaved changes. Close anyway?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok
            End If
        End If
        Return True
    End Function

    Private Sub FormResized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not frmMe Is Nothing Then
            ConfigureDialog(True)
        End If
    End Sub

    ''' <summary>
    ''' Lays out rows top to bottom, advancing nTop by multiples of FontHeight, with labels placed
    ''' to the left of the column at nLeft_LabelLeft.
    ''' </summary>
    Private Sub ConfigureDialog(ByVal bResized As Boolean)
        Dim nLeft, nTop, nLeft_LabelLeft, nRight As Integer
        Dim nSpacingV_Normal As Integer = Me.FontHeight * 2
        Dim nSpacingV_Tight As Integer = Me.FontHeight \ 4

        lblOffset_FromEdge.Text = "Offset (" & sUnits_Dist & ") from Edge"
        lblSpacing_Lights.Text = "Spacing (" & sUnits_Dist & ") between - Lights"

        ' The label column is measured from lblSpacing_Lights, whose text, including the current
        ' unit, was set just above.
        nLeft_LabelLeft = lblSpacing_Lights.Width + nSpacingV_Normal
        nTop = Me.FontHeight
        ShowGroupBox(gbEnd, lblEnd, nLeft_LabelLeft, nTop, -nSpacingV_Tight, 0, Me.FontHeight)
        nTop += Me.FontHeight * 7 \ 2
        ShowComboBox(cbComplexity, lblComplexity, nLeft_LabelLeft, nTop, -nSpacingV_Tight, 0)
        nTop += Me.FontHeight * 5 \ 2
        nLeft = ShowComboBox(cbConfig, lblConfig, nLeft_LabelLeft, nTop, -nSpacingV_Tight, 0).X
        ConfigureGroupBox(New RadioButton() {rbEnd_Pri, rbEnd_Sec}, 1, False, gbEnd)
        nTop += Me.FontHeight * 5 \ 2
        lblSide.Location = New Point(nLeft_LabelLeft - lblSide.Width - nSpacingV_Normal, nTop)
        chkLeft.Location = New Point(nLeft_LabelLeft, nTop)
        chkRight.Location = New Point(chkLeft.Location.X + chkRight.Width + Me.FontHeight, nTop)

        nTop += Me.FontHeight * 2
        lblPositionAt.Location = New Point(nLeft_LabelLeft - lblPositionAt.Width - nSpacingV_Normal, nTop + (btnCursor.Height - lblPositionAt.Height) \ 2)
        btnCursor.Location = New Point(nLeft_LabelLeft, nTop)
        btnAC.Location = New Point(btnCursor.Location.X + btnCursor.Width + nSpacingV_Normal, nTop)
        nTop += Me.FontHeight * 5 \ 2
        lblOr.Location = New Point(btnAC.Location.X - nSpacingV_Normal \ 2 - lblOr.Width \ 2, nTop)

        nTop += Me.FontHeight * 2
        nLeft = ShowTextBox(tbOffset_FromEdge, lblOffset_FromEdge, nLeft_LabelLeft, nTop, -nSpacingV_Tight, 0).X + nSpacingV_Normal
        ShowTextBox(tbOffset_FromEnd, lblOffset_FromEnd, nLeft + lblOffset_FromEnd.Width, nTop, -nSpacingV_Tight, 0)
        nTop += Me.FontHeight * 2
        nLeft = ShowTextBox(tbSpacing_Lights, lblSpacing_Lights, nLeft_LabelLeft, nTop, -nSpacingV_Tight, 0).X + nSpacingV_Normal
        ' nRight, the right edge of the row spacing box plus a margin, sets the form width and the
        ' centring of Go.
        nRight = ShowTextBox(tbSpacing_Rows, lblSpacing_Rows, nLeft + lblSpacing_Rows.Width, nTop, -nSpacingV_Tight, 0).X + nSpacingV_Normal
        nTop += Me.FontHeight * 2
        ShowTextBox(tbGlideslope, lblGlideslope, nLeft_LabelLeft, nTop, -nSpacingV_Tight, 0)
        chkTVASI_Red.Location = New Point(tbGlideslope.Location.X + tbGlideslope.Width + nSpacingV_Normal, _
                            nTop + (tbGlideslope.Height - chkTVASI_Red.Height) \ 2)
        nTop += Me.FontHeight * 3
        btnGo.Location = New Point((nRight - btnGo.Width) \ 2, nTop)

        ' The client height ends 1.5 font heights below the Go button.
        Me.ClientSize = New Size(nRight, btnGo.Location.Y + btnGo.Height + Me.FontHeight * 3 \ 2)
    End Sub

    ''' <summary>
    ''' Enables controls in a cascade: the configuration needs an end, and the position, offset and
    ''' glideslope controls need a configuration text. Light spacing is off for configurations 3, 4,
    ''' 12 and 13, row spacing is off for types 1, 4 and 5, and red TVASI is available only for type
    ''' 3.
    ''' </summary>
    Private Sub EnableControls()
        Dim b, bDim As Boolean

        b = rbEnd_Pri.Checked Or rbEnd_Sec.Checked
        lblConfig.Enabled = b
        cbConfig.Enabled = b
        bDim = b And cbConfig.Text <> ""

        lblPositionAt.Enabled = bDim
        btnCursor.Enabled = bDim
        btnAC.Enabled = bDim
        lblOr.Enabled = bDim
        lblOffset_FromEdge.Enabled = bDim
        tbOffset_FromEdge.Enabled = bDim
        lblOffset_FromEnd.Enabled = bDim
        tbOffset_FromEnd.Enabled = bDim
        b = bDim And Not (iPVConfig = 12 Or iPVConfig = 13 Or iPVConfig = 3 Or iPVConfig = 4)
        lblSpacing_Lights.Enabled = b
        tbSpacing_Lights.Enabled = b
        Dim nType As Integer = (fFlags And StripFlag.PV_TYPE_MASK) >> StripFlag.PV_TYPE_SHIFT
        b = bDim And _
                Not (nType = 4 Or nType = 5) And _
                Not (nType = 1)
        lblSpacing_Rows.Enabled = b
        tbSpacing_Rows.Enabled = b
        lblGlideslope.Enabled = bDim
        tbGlideslope.Enabled = bDim
        chkTVASI_Red.Enabled = bDim And nType = 3

        ' Go needs a checked side (when chkLeft is enabled), both offsets and the glideslope
        ' filled, and each spacing box filled whenever it is enabled.
        btnGo.Enabled = bDim AndAlso _
                    (chkLeft.Enabled = False OrElse chkLeft.Checked OrElse chkRight.Checked) AndAlso _
                    tbOffset_FromEdge.Text <> "" AndAlso tbOffset_FromEnd.Text <> "" AndAlso _
                    (tbSpacing_Lights.Enabled = False OrElse tbSpacing_Lights.Text <> "") AndAlso _
                    (tbSpacing_Rows.Enabled = False OrElse tbSpacing_Rows.Text <> "") AndAlso _
                    tbGlideslope.Text <> ""
    End Sub

    Private Sub tb_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
                        tbGlideslope.KeyDown, tbOffset_FromEdge.KeyDown, tbOffset_FromEnd.KeyDown, _
                        tbSpacing_Lights.KeyDown, tbSpacing_Rows.KeyDown
        ' Every key press in these boxes refreshes the enabled state.
        If e.KeyCode = Keys.Enter Then lblEnd.Focus()
        EnableControls()
    End Sub

    Private Sub cbComplexity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbComplexity.SelectedIndexChanged
        ' The combo index plus one is shifted left 8 into the complexity field: index 2 stores 3
        ' << 8 = 768.
        fFlags = (fFlags And Not StripFlag.COMPLEXITY_MASK) Or _
            ((cbComplexity.SelectedIndex + 1) << 8)
    End Sub

    Private Sub rbEnd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEnd_Pri.CheckedChanged, rbEnd_Sec.CheckedChanged
        ' Both buttons fire when the choice switches, so only the newly checked one acts.
        If CType(sender, RadioButton).Checked = True Then
            InitStrip(rbEnd_Pri.Checked, rbEnd_Sec.Checked)
            Dim nEnd As Integer = If(sender Is rbEnd_Pri, 4, 0) Or _
                                If(sender Is rbEnd_Sec, 8, 0)
            ' Bits 4 and 8 are replaced by the chosen end's bit after InitStrip has loaded the
            ' stored flags. Choosing secondary clears 4 and sets 8.
            fFlags = (fFlags And Not 12) Or nEnd
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Fills a scratch strip with defaults for the chosen configuration and loads it through
    ''' InitFields, which overwrites anything typed. The distance defaults are 300 and 15 when
    ''' k2M_Dist is 1, and 1000 and 50 otherwise.
    ''' </summary>
    Private Sub cbConfig_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbConfig.SelectedIndexChanged
        Dim cntModels As Integer
        Dim stripCfg As New Strip

        If cbConfig.SelectedIndex >= 0 Then
            nQty_Lights = 1
            nQty_Bars = 1
            nQty_LightsPerBar = 1
            stripCfg.GlideSlope = "3.0"
            If k2M_Dist = 1 Then
                stripCfg.Offset_FromEnd = "300"
                stripCfg.Offset_FromEdge = "15.0"
            Else
                stripCfg.Offset_FromEnd = "1000"
                stripCfg.Offset_FromEdge = "50.0"
            End If
            iPVConfig = 13
            ' The search goes from 13 down and stops at 0 when the text matches no entry.
            Do While iPVConfig > 0
                If cbConfig.Text.Equals(aPVConfig(iPVConfig)) Then Exit Do
                iPVConfig -= 1
            Loop
            Select Case iPVConfig

                Case 1
                    cntModels = 1
                    nQty_Lights = 2
                    nQty_LightsPerBar = 2

                Case 2
                    cntModels = 1
                    nQty_Lights = 4
                    nQty_LightsPerBar = 4

                Case 3
                    cntModels = 2
                    nQty_Lights = 2
                    nQty_Bars = 2

                Case 4
                    cntModels = 2
                    nQty_Lights = 3
                    nQty_Bars = 3

                ' For example, this configuration gives 4 lights in 2 bars of 2.
                Case 5
                    cntModels = 2
                    nQty_Lights = 4
                    nQty_Bars = 2
                    nQty_LightsPerBar = 2

                Case 6
                    cntModels = 2
                    nQty_Lights = 6
                    nQty_Bars = 2
                    nQty_LightsPerBar = 3

                Case 7
                    cntModels = 2
                    nQty_Lights = 6
                    nQty_Bars = 3
                    nQty_LightsPerBar = 2

                Case 8
                    cntModels = 2
                    nQty_Lights = 8
                    nQty_Bars = 3
                    nQty_LightsPerBar = 3

                ' Configurations 9 to 11 keep their own light spacing, because the three-model
                ' branch below does not change Spacing_Lights.
                Case 9
                    cntModels = 3
                    nQty_Lights = 8
                    stripCfg.Spacing_Lights = "20.0"

                Case 10
                    cntModels = 3
                    nQty_Lights = 10
                    stripCfg.Spacing_Lights = "20.0"

                Case 11
                    cntModels = 3
                    nQty_Lights = 6
                    stripCfg.Spacing_Lights = "40.0"

                Case 12
                    cntModels = 4

                Case 13
                    cntModels = 5

            End Select
            If cntModels = 1 Then
                stripCfg.Spacing_Lights = "30"
            ElseIf cntModels = 2 Then
                stripCfg.Spacing_Lights = "16.0"
                stripCfg.Spacing_Towers = "700"
            ElseIf cntModels = 3 Then
                stripCfg.Spacing_Towers = "300"
                stripCfg.Offset_FromEnd = "900"
                stripCfg.Offset_FromEdge = "40"
            End If
            stripCfg.Config = cbConfig.Text
            ' The type field is cleared, bit 16 is set, and cntModels shifted left 16 is ORed in;
            ' for example, cntModels 2 adds 131072. EnableControls and MakePAPI_VASI read the type
            ' back through PV_TYPE_MASK and PV_TYPE_SHIFT.
            stripCfg.Flags = (fFlags And Not StripFlag.PV_TYPE_MASK) Or 16 Or _
                            (cntModels << 16)
            InitFields(stripCfg)
            If k2M_Dist = 1 Then
                Preferences.SetUnits(False, True, True)
            End If
        Else
            ' SelectedIndex is -1 when the typed text matches no list item.
            MsgBox("Entered configuration not supported")
        End If
        EnableControls()
    End Sub

    Private Sub chk_Right_Left(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLeft.CheckedChanged, chkRight.CheckedChanged
        Dim nSide As Integer

        If sender Is chkLeft Then
            nSide = 1048576
        Else
            nSide = 2097152
        End If
        ' A VB Boolean True is -1, so Checked And nSide yields nSide or 0. Checking Left sets
        ' 1048576.
        fFlags = (fFlags And Not nSide) Or _
                        (CType(sender, CheckBox).Checked And nSide)
        EnableControls()
    End Sub

    Private Sub tbSingle_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                        tbOffset_FromEnd.LostFocus, tbGlideslope.LostFocus, tbSpacing_Lights.LostFocus, _
                        tbSpacing_Rows.LostFocus, tbOffset_FromEdge.LostFocus
        Dim tb As TextBox = CType(sender, TextBox)

        If tb.Text <> "" Then
            Dim nValue As Single
            ' Only empty boxes or numbers above zero pass, so 0, negatives and text go to
            ' InputError_TB.
            If Not (Single.TryParse(tb.Text, nValue) AndAlso nValue > 0) Then InputError_TB(sender, "")
        End If
        ' Also after a refused or emptied box, so Place Lights is not left on for an empty one.
        EnableControls()
    End Sub

    ''' <summary>
    ''' Takes the target from the mouse-down position or the simulator position and measures it from
    ''' the chosen end's centre-line point along that end's heading. A positive relative bearing
    ''' checks Left. For example, a reference heading of 90 and a bearing of 80 give 10.
    ''' </summary>
    Private Sub btnCursor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCursor.Click, btnAC.Click
        Dim llTarget As LatLon
        Dim latlon_Ref As LatLon
        Dim nDist, nHeading, nHeading_Ref, nHeading2 As Double

        If sender Is btnCursor Then
            llTarget = New LatLon(nLat_MouseDown, nLon_MouseDown)
        Else
            llTarget = New LatLon(nSim_Lat, nSim_Lon)
        End If
        If rbEnd_Pri.Checked Then
            latlon_Ref = rwy.CtrLine(0)
            nHeading_Ref = rwy.Heading
        Else
            latlon_Ref = rwy.CtrLine(1)
            nHeading_Ref = rwy.Heading + 180
        End If

        CalcDistAndHeading(latlon_Ref, llTarget, nDist, nHeading, False)
        nHeading2 = HdgNormalize(nHeading_Ref - nHeading)

        If nHeading2 > 0 Then
            chkLeft.Checked = True
        Else
            chkRight.Checked = True
        End If

        ' Edge offset is the lateral distance minus half the width, and end offset the distance
        ' along the heading. For example, a distance of 400 at 10 degrees with Width 45 gives 400
        ' × 0.174 − 22.5 ≈ 47 and 400 × 0.985 ≈ 394.
        tbOffset_FromEdge.Text = CInt(nDist * Math.Abs(Math.Sin(nHeading2 * (Math.PI / 180))) - rwy.Width / 2).ToString
        tbOffset_FromEnd.Text = CInt((nDist * Math.Cos(nHeading2 * (Math.PI / 180)))).ToString
    End Sub

    Private Sub chkTVASI_Red_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTVASI_Red.CheckedChanged
        fFlags = (fFlags And Not 4194304) Or _
                (chkTVASI_Red.Checked And 4194304)
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim bPri, bSwap, bDim, bTurn As Boolean
        Dim placementPV As New Placement
        Dim llCenter, llEdge As New LatLon
        Dim nOffset_X, nOffset_Z, nOffset_ZLights As Double
        Dim nIgnore, nHdgTurn As Integer
        Dim stripOut As Strip

        ' The caller's new list is cleared first and stays empty when there is no configuration.
        listStrips_New.Clear()

        stripOut = New Strip
        stripOut.ModelName = "PAPI_VASI"
        stripOut.SurfaceRef = sSurfaceRef
        stripOut.SegmentIndex = 0
        stripOut.Type = 60
        ' Normally a single pass. In stock mode, checking the secondary button reloads that end
        ' through rbEnd_CheckedChanged, InitStrip and GetStock, and the loop ends after a pass run
        ' with secondary checked.
        Do
            bPri = rbEnd_Pri.Checked
            If cbConfig.Text <> "" Then
                stripOut.Flags = fFlags

                stripOut.Config = cbConfig.Text
                stripOut.Offset_FromEdge = tbOffset_FromEdge.Text
                stripOut.Offset_FromEnd = tbOffset_FromEnd.Text
                stripOut.Spacing_Lights = tbSpacing_Lights.Text
                stripOut.Spacing_Towers = tbSpacing_Rows.Text
                stripOut.GlideSlope = tbGlideslope.Text
                ' The strip's Qty_Lights holds lights per bar and Qty_Towers the bars, while the
                ' placement carries the total count.
                stripOut.Qty_Lights = nQty_LightsPerBar.ToString
                stripOut.Qty_Towers = nQty_Bars.ToString

                placementPV.ModelIndex = GetModelIndex(stripOut.ModelName)
                placementPV.Flags = 8192
                placementPV.Elev = 0
                If stripOut.Spacing_Lights <> "" Then
                    placementPV.Spacing_Lights = Double.Parse(stripOut.Spacing_Lights) * k2M_Dist
                End If
                placementPV.Qty_Lights = nQty_Lights
                bDim = False
                ' Lights are built only when the checked end matches the end bit in fFlags.
                ' Secondary reverses the heading modulo 360 (250 becomes 70) and starts from the
                ' last centre-line point.
                If (bPri And (fFlags And 4) <> 0) Then
                    nIgnore = 8
                    placementPV.Hdg = rwy.Heading
                    llEdge = rwy.CtrLine(0)
                    bDim = True
                ElseIf (bPri = False And (fFlags And 8) <> 0) Then
                    nIgnore = 4
                    placementPV.Hdg = (rwy.Heading + 180) Mod 360
                    llEdge = rwy.CtrLine(rwy.CtrLine.Count - 1)
                    bDim = True
                End If
                ' Flags are copied from fFlags into stripOut on every pass, and the other end's
                ' bit is cleared here.
                stripOut.Flags = stripOut.Flags And Not nIgnore
                ' The inner loop runs twice: the bSwap True pass handles the left side (turn -90)
                ' and the False pass the right side (+90). Each side whose flag bit is set yields
                ' one strip.
                If bDim Then
                    bSwap = True
                    Do
                        If nOffset_ZLights > 0 Then
                            ' Lateral distance from the centre line: an offset of 15 with k2M_Dist
                            ' 1 and Width 45 gives 15 + 1.828806 + 22.5 = 39.33.
                            nOffset_X = Double.Parse(stripOut.Offset_FromEdge) * k2M_Dist + 1.828806 + rwy.Width / 2
                        Else
                            nOffset_X = Double.Parse(stripOut.Offset_FromEdge) * k2M_Dist + 1.828806 + rwy.Width / 2
                        End If

                        If bPri Then
                            nOffset_ZLights = rwy.Displaced_Length_Pri
                        Else
                            nOffset_ZLights = rwy.Displaced_Length_Sec
                        End If
                        If nOffset_ZLights > 0 Then
                            ' With a displaced threshold the offset is counted past it: an offset
                            ' of 300 with 100 displaced gives 400 − 67.361021 = 332.64. Without
                            ' displacement it gives 303.05.
                            nOffset_Z = (Double.Parse(stripOut.Offset_FromEnd) + nOffset_ZLights) * k2M_Dist - 67.361021
                        Else
                            nOffset_Z = Double.Parse(stripOut.Offset_FromEnd) * k2M_Dist + 3.0480099999999997
                        End If
                        PositionFromDistAndHeading(llEdge, nOffset_Z, placementPV.Hdg, llCenter)
                        bTurn = False
                        If bSwap And (fFlags And 1048576) <> 0 Then
                            nHdgTurn = -90
                            bTurn = True
                        ElseIf bSwap = False And (fFlags And 2097152) <> 0 Then
                            nHdgTurn = 90
                            bTurn = True
                        End If
                        If bTurn Then
                            PositionFromDistAndHeading(llCenter, nOffset_X, placementPV.Hdg + nHdgTurn, llCenter)
                            MakePAPI_VASI(stripOut, placementPV, llCenter, nHdgTurn)
                            DisplayData.MakePoints_Strip(stripOut)
                            ' stripOut is reused for the other side, and MakePAPI_VASI clears its
                            ' Placements, so a separate copy is stored.
                            listStrips_New.Add(stripOut.DeepCopy)
                        End If
                        If bSwap = False Then Exit Do
                        bSwap = False
                    Loop
                End If
            End If
            If Not bGetStock Or rbEnd_Sec.Checked Then
                Exit Do
            Else
                rbEnd_Sec.Checked = True
            End If
        Loop
        ' Clearing stripPV stops Form_Closing from asking about unsaved changes.
        stripPV = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the lights for one strip into strip.Placements, starting from template p and centre
    ''' v. dHdg is the sideways turn, and a negative turn marks the left side in bit 128.
    ''' </summary>
    Friend Sub MakePAPI_VASI(ByRef strip As Strip, ByVal p As Placement, ByVal v As LatLon, ByVal dHdg As Double)
        Dim nDim As Integer
        Dim nQty_Bars, nQty_Down, nQty_Lights As Integer
        Dim nSpacing_Lights, nSpacing_Towers As Double
        Dim nOffset_Z, nStep As Double
        Dim bSwap As Boolean
        Dim bLeft As Boolean = dHdg < 0

        strip.Placements.Clear()

        p.Flags = (p.Flags And Not 128) Or (bLeft And 128) Or 3
        nDim = (strip.Flags And StripFlag.PV_TYPE_MASK) >> StripFlag.PV_TYPE_SHIFT
        p.ColorIndex.Clear()
        p.ColorIndex.Add(ColorIndex("PAPI-WHITE"))
        p.ColorIndex.Add(ColorIndex("PAPI-RED"))

        ' Every slope is based on the glideslope plus 0.24, so "3.0" gives 3.24.
        nOffset_Z = Single.Parse(strip.GlideSlope) + 0.24
        ' Types 4 and 5 produce a single placement at the centre.
        If nDim = 5 Or nDim = 4 Then
            p.Posn = v
            p.Slope = nOffset_Z
            strip.Placements.Add(p.DeepCopy)
            Exit Sub
        End If

        nQty_Lights = CInt(Val(strip.Qty_Lights))
        nSpacing_Lights = p.Spacing_Lights
        If strip.Spacing_Towers <> "" Then
            nSpacing_Towers = Double.Parse(strip.Spacing_Towers) * k2M_Dist
        Else
            nSpacing_Towers = 0
        End If
        ' Type 3 has lights ahead of and behind a crossbar. With 10 lights, lights 0 to 2 sit 2
        ' spacings across and 2.5, 1.5 and 0.5 rows ahead with slopes +0.21, +0.14 and +0.07.
        ' Lights 3 and 4 are at 0 and 1 spacing and lights 5 and 6 at 3 and 4 spacings, on the
        ' bar. Lights 7 to 9 are 0.5, 1.5 and 2.5 rows behind with slopes −0.05, −0.10 and −0.15.
        If nDim = 3 Then
            bSwap = (strip.Flags And 4194304) <> 0
            For cnt As Integer = 0 To p.Qty_Lights - 1
                If p.Qty_Lights = 10 Then
                    If cnt <= 2 Then
                        PositionFromDistAndHeading(v, nSpacing_Lights * 2, p.Hdg + dHdg, p.Posn)
                        PositionFromDistAndHeading(p.Posn, (2.5 - cnt) * nSpacing_Towers, p.Hdg, p.Posn)
                        p.Slope = nOffset_Z + (3 - cnt) * (0.07)
                    ElseIf cnt <= 4 Then
                        PositionFromDistAndHeading(v, nSpacing_Lights * (cnt - 3), p.Hdg + dHdg, p.Posn)
                        p.Slope = nOffset_Z
                    ElseIf cnt <= 6 Then
                        PositionFromDistAndHeading(v, nSpacing_Lights * (cnt - 2), p.Hdg + dHdg, p.Posn)
                        p.Slope = nOffset_Z
                    Else
                        PositionFromDistAndHeading(v, nSpacing_Lights * 2, p.Hdg + dHdg, p.Posn)
                        PositionFromDistAndHeading(p.Posn, (cnt - 6.5) * nSpacing_Towers, p.Hdg + 180, p.Posn)
                        p.Slope = nOffset_Z - (cnt - 6) * (0.05)
                    End If
                ElseIf p.Qty_Lights = 8 Then
                    If cnt <= 2 Then
                        PositionFromDistAndHeading(v, nSpacing_Lights * 2, p.Hdg + dHdg, p.Posn)
                        PositionFromDistAndHeading(p.Posn, (2.5 - cnt) * nSpacing_Towers, p.Hdg, p.Posn)
                        p.Slope = nOffset_Z + (3 - cnt) * (0.07)
                    ElseIf cnt <= 4 Then
                        PositionFromDistAndHeading(v, nSpacing_Lights * (cnt - 3), p.Hdg + dHdg, p.Posn)
                        p.Slope = nOffset_Z
                    Else
                        PositionFromDistAndHeading(v, nSpacing_Lights * 2, p.Hdg + dHdg, p.Posn)
                        PositionFromDistAndHeading(p.Posn, (cnt - 4.5) * nSpacing_Towers, p.Hdg + 180, p.Posn)
                        p.Slope = nOffset_Z - (cnt - 4) * (0.05)
                    End If
                Else
                    ' Six-light case: lights 0 and 1 are half a spacing across, 2 and 1 rows
                    ' ahead, with slopes +0.14 and +0.07. Lights 2 and 3 are on the bar, and
                    ' lights 4 and 5 are 1 and 2 rows behind with slopes −0.05 and −0.10.
                    If cnt <= 1 Then
                        PositionFromDistAndHeading(v, nSpacing_Lights / 2, p.Hdg + dHdg, p.Posn)
                        PositionFromDistAndHeading(p.Posn, (2 - cnt) * nSpacing_Towers, p.Hdg, p.Posn)
                        p.Slope = nOffset_Z + (2 - cnt) * (0.07)
                    Else
                        If cnt <= 3 Then
                            PositionFromDistAndHeading(v, (cnt - 2) * nSpacing_Lights, p.Hdg + dHdg, p.Posn)
                            p.Slope = nOffset_Z
                        Else
                            PositionFromDistAndHeading(v, nSpacing_Lights / 2, p.Hdg + dHdg, p.Posn)
                            PositionFromDistAndHeading(p.Posn, (cnt - 3) * nSpacing_Towers, p.Hdg + 180, p.Posn)
                            p.Slope = nOffset_Z - (cnt - 3) * (0.05)
                        End If
                    End If
                End If
                p.Flags = (p.Flags And Not 128) Or (bLeft And 128)
                strip.Placements.Add(p.DeepCopy)
            Next
        Else
            ' A single row with slope steps from +0.5 downward: 2 lights give +0.5 and 0, while 4
            ' lights give +0.5, +0.167, −0.166 and −0.499. Distances are rounded with CInt.
            If nDim = 1 Then
                If p.Qty_Lights > 2 Then
                    nStep = 0.333
                Else
                    nStep = 0.5
                End If
                For cnt As Integer = 0 To p.Qty_Lights - 1
                    PositionFromDistAndHeading(v, CInt(nSpacing_Lights * (cnt Mod nQty_Lights)), p.Hdg + dHdg, p.Posn)
                    p.Slope = nOffset_Z + (0.5 - cnt * nStep)
                    p.Flags = (p.Flags And Not 128) Or (bLeft And 128)
                    strip.Placements.Add(p.DeepCopy)
                Next
            Else
                nQty_Bars = CInt(Val(strip.Qty_Towers))
                ' More than two bars start one row ahead with the slope raised 0.25 and step down
                ' 0.25 per bar. Two bars start half a row ahead and step 0.5.
                If nQty_Bars > 2 Then
                    nStep = 0.25
                    PositionFromDistAndHeading(v, nSpacing_Towers, p.Hdg, v)
                    nOffset_Z += nStep
                Else
                    nStep = 0.5
                    PositionFromDistAndHeading(v, nSpacing_Towers / 2, p.Hdg, v)
                End If
                ' Eight lights in three bars walk nine slots: the jump from 1 to 2 leaves the
                ' first bar with two lights and the others with three.
                If p.Qty_Lights = 8 Then
                    nQty_Down = 9
                Else
                    nQty_Down = p.Qty_Lights
                End If
                For cnt As Integer = 0 To nQty_Down - 1
                    PositionFromDistAndHeading(v, CInt(nSpacing_Lights * (cnt Mod nQty_Lights)), p.Hdg + dHdg, p.Posn)
                    p.Slope = nOffset_Z
                    p.Flags = (p.Flags And Not 128) Or (bLeft And 128)
                    strip.Placements.Add(p.DeepCopy)
                    If p.Qty_Lights = 8 And cnt = 1 Then cnt = 2
                    ' After each full bar, v moves back one row spacing and the slope drops by one
                    ' step. For 4 lights in 2 bars, lights 0 and 1 get the base slope and lights 2
                    ' and 3 get the base minus 0.5.
                    If (cnt + 1) Mod nQty_Lights = 0 Then
                        PositionFromDistAndHeading(v, nSpacing_Towers, p.Hdg + 180, v)
                        nOffset_Z -= nStep
                    End If
                Next
            End If
        End If
    End Sub

End Class
End Namespace
