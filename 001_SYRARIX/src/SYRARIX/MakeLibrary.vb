' Turns the project's light strips into compiled object libraries for the sim version picked in
' the save group, with optional PCL trigger settings and airport operating hours. Shared fields
' hold the PCL, hours, light source and scenery-folder choices, so they persist after the dialog
' closes and is reopened. Form_Activate copies them back into the controls, and each validation
' handler copies edits out again and then calls EnableControls. SaveLibrary drives the build: it
' walks every strip placement, uses MakeBaseModel, MakeLightModel and MakeBahrLight to write .mdl
' files into a model list kept sorted for BinarySearch, and uses MakeXML_Library and
' MakeXML_Scenery to fill four XML lists. Those lists are then headed, written, compiled and
' copied to the save folder, with an extra SimObjects package when bP3D is set.
Imports System.IO

Namespace SYRARIX
Partial Public Class MakeLibrary

    ''' <summary>
    ''' Light source chosen in the source group: 1 to 4 follow the four radio buttons in order (see
    ''' rbSource_CheckedChanged), and 0 means none is chosen yet. It is shared, so the choice is
    ''' restored the next time the dialog opens.
    ''' </summary>
    Friend Shared fLightSource As Integer = 0
    ''' <summary>
    ''' Selected sim version index from the save radio buttons, -1 until one is checked. Values
    ''' above 4 set bP3D, 0 sets bFS9 and the rest set bFSX, and EnableControls keeps Save disabled
    ''' while it is -1.
    ''' </summary>
    Friend Shared fFSVer As Integer = -1
    ''' <summary>
    ''' Per-version scenery save folder, one slot for each index 0 to 11, filled by
    ''' tbPath_SceneryFolder_LostFocus and read by SetObjLibrarySave with fFSVer as the index.
    ''' </summary>
    Friend sPath_Scenery_Save(11) As String
    ''' <summary>
    ''' Folder the compiled .bgl libraries are copied to; set by SetObjLibrarySave, or to the
    ''' project folder when no scenery folder is given.
    ''' </summary>
    Private sPath_ObjLibrary_Save As String
    ''' <summary>
    ''' Work folder where SimObject model folders are staged before being copied into the add-on
    ''' package; set only on a bP3D save.
    ''' </summary>
    Private sPath_SimObjects As String = ""
    Private lbMinWidth As Integer
    Private bNoItems_FS9 As Boolean
    Private bNoItems_FSX As Boolean
    Private iTopIndex As Integer
    Private nFltsim As Integer
    ''' <summary>
    ''' Save-group radio buttons registered in MakeLibrary_Load; FSControls_IsChecked and
    ''' FSControls_Check map between these buttons and fFSVer.
    ''' </summary>
    Private listRBs As New List(Of FSVersion.FSControl)
    ''' <summary>
    ''' Lines of Sim.cfg for the SimObject package: SaveSimObject appends one fltsim section per
    ''' model and AddSimObjectXMLHeader prepends the General section.
    ''' </summary>
    Private listSimCfg As New List(Of String)
    ''' <summary>
    ''' Sim family flags derived from fFSVer in rbSave_CheckedChanged; exactly one is True once a
    ''' version is checked, and they steer which model builders, XML forms and folders are used.
    ''' </summary>
    Private bP3D As Boolean = False
    Private bFSX As Boolean = False
    Private bFS9 As Boolean = False
    ''' <summary>
    ''' Set at each save, only when both a trigger and a value are present.
    ''' </summary>
    Friend Shared bPCL As Boolean = False
    ''' <summary>
    ''' The single open instance; Open reuses it and Form_Closing clears it.
    ''' </summary>
    Private Shared frmMakeLibrary As MakeLibrary = Nothing
    ''' <summary>
    ''' Limits the notice about a missing scenery folder to one showing until the chosen version
    ''' changes.
    ''' </summary>
    Private Shared bMsg_NoSceneryPath As Boolean = False

    Private Shared tmrSynchronize As New Timer
    ''' <summary>
    ''' String forms of the hours, UTC offset and auto-off as shown in the boxes, paired with
    ''' numeric fields set by the same handlers.
    ''' </summary>
    Friend Shared sAirport_Opens As String = "00:00"
    Friend Shared sAirport_Closes As String = "23:59"
    Friend Shared sAirport_OffsetUTC As String = ""
    Friend Shared sPCL_AutoOff As String = "0"
    ''' <summary>
    ''' Scenery folder text as typed, kept across dialog instances; a relative name is joined under
    ''' each sim's Addon Scenery folder.
    ''' </summary>
    Friend Shared sPath_SceneryFolder As String = ""
    ''' <summary>
    ''' Four XML line lists, split into bases versus lights and by model format (fFSVer_Mdl 0 goes
    ''' to the _9 lists, any other value to the _X lists); each non-empty list becomes one compiled
    ''' library.
    ''' </summary>
    Private listXML_Bases_9 As New List(Of String)
    Private listXML_Bases_X As New List(Of String)
    Private listXML_Lights_9 As New List(Of String)
    Private listXML_Lights_X As New List(Of String)
    ''' <summary>
    ''' Airport and light entries for the SimObject XML file written on a bP3D save.
    ''' </summary>
    Private listXML_Lights_SO As New List(Of String)
    Private listXML_Control As New List(Of String)
    Private nID_SO As Integer
    Private k2m As Double

    ''' <summary>
    ''' Source of the random color index given to strips whose first light has TypeNdx 6 or 7.
    ''' </summary>
    Private random As New Random

    ''' <summary>
    ''' Shows the dialog modelessly and creates it only when none is open; otherwise it brings the
    ''' open one forward, so there is never a second copy.
    ''' </summary>
    Friend Shared Sub Open()
        If frmMakeLibrary Is Nothing Then
            frmMakeLibrary = New MakeLibrary
            frmMakeLibrary.Show()
        Else
            frmMakeLibrary.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Closing goes through the normal FormClosing path, which also clears the instance reference.
    ''' </summary>
    Friend Shared Sub CloseDialog()
        If frmMakeLibrary IsNot Nothing Then frmMakeLibrary.Close()
    End Sub

    ''' <summary>
    ''' Restores the shared PCL and operating-hour state to defaults: a 24-hour airport, no trigger
    ''' or value, and a numeric auto-off of 15.
    ''' </summary>
    Friend Sub InitPCL()
        sAirport_Opens = "00:00"
        sAirport_Closes = "23:59"
        sAirport_OffsetUTC = ""
        sPCL_AutoOff = "0"

        sPCL_Trigger = ""
        sPCL_Value = ""
        bAirport_24Hr = True
        nAirport_Opens = 0
        nAirport_Closes = 0
        nAirport_OffsetUTC = 0
        nPCL_AutoOff = 15
    End Sub

    ''' <summary>
    ''' If no sim version is registered, the form closes at once and nothing else is set up.
    ''' </summary>
    Private Sub MakeLibrary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not FSControls_Register_RB(listRBs, gbSave, {4}, AddressOf rbSave_CheckedChanged, Me) Then
            MsgBox("No version of FlightSim found in System Registry.  EVMEREX cannot create object libraries.")
            Me.Close()
            Exit Sub
        End If

        Text = "Airfield Lights Toolbox - " & "Make Object Library"

        ' Fill the PCL control list.
        cbPCL_Trigger.Items.Add("")
        cbPCL_Trigger.Items.Add("ADF Frequency")
        cbPCL_Trigger.Items.Add("COMM Frequency")
        cbPCL_Trigger.Items.Add("NAV1 Frequency")
        cbPCL_Trigger.Items.Add("NAV2 Frequency")
        cbPCL_Trigger.Items.Add("Transponder Code")
        ' Restores the last trigger, which may be typed text that is not in the list.
        cbPCL_Trigger.Text = sPCL_Trigger

        ' Set the width of the combobox based on widest item.
        Using g As Graphics = Me.CreateGraphics()
            ' Width starts at 0, so the loop leaves it at the widest item's measured text plus 30
            ' pixels, e.g. a 110-pixel item gives 140.
            cbPCL_Trigger.Width = 0
            For Each Item As Object In cbPCL_Trigger.Items
                cbPCL_Trigger.Width = Math.Max(cbPCL_Trigger.Width, CInt(g.MeasureString(Item.ToString, cbPCL_Trigger.Font).Width) + 30)
            Next
        End Using

    End Sub

    ''' <summary>
    ''' Runs on every activation, so the controls are reloaded from the shared fields each time the
    ''' dialog regains focus, and then layout and enabling are redone.
    ''' </summary>
    Private Sub Form_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        tbPath_SceneryFolder.Text = sPath_SceneryFolder
        ' Calling the LostFocus handler directly recomputes the per-version save paths for the
        ' restored folder text before the version button is checked.
        tbPath_SceneryFolder_LostFocus(Nothing, Nothing)
        cbPCL_Trigger.Text = sPCL_Trigger
        tbPCL_Value.Text = sPCL_Value
        tbPCL_AutoOff.Text = sPCL_AutoOff
        chkOpHours_24.Checked = bAirport_24Hr
        tbOpHours_From.Text = sAirport_Opens
        tbOpHours_To.Text = sAirport_Closes
        tbOpHours_UTCOffset.Text = sAirport_OffsetUTC

        ' Checking the saved version's radio button fires rbSave_CheckedChanged, which derives
        ' bP3D, bFSX and bFS9 and sets the save path.
        FSControls_Check(listRBs, fFSVer)
        rbSource_BGL_LIGHTs.Checked = (fLightSource = 1)
        rbSource_Effects.Checked = (fLightSource = 2)
        rbSource_Effects_Mipped.Checked = (fLightSource = 3)
        rbSource_Bahr.Checked = (fLightSource = 4)

        ' ConfigureDialog sizes and places everything, and EnableControls then applies the current
        ' choices.
        ConfigureDialog()
        EnableControls()

    End Sub

    ''' <summary>
    ''' Clears the single-instance reference so the next Open builds a fresh dialog.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing
        frmMakeLibrary.Dispose()
        frmMakeLibrary = Nothing
    End Sub

    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ConfigureDialog()
    End Sub

    ''' <summary>
    ''' Lays the controls out top to bottom: sim buttons, scenery folder, PCL group, hours group,
    ''' source group, checkboxes and Save button. Each label-and-group pair is centred in a width
    ''' that fits the widest pair plus four line heights. The running Y position nPosn_Y grows by
    ''' fixed multiples of FontHeight between sections and finally sets the client height.
    ''' </summary>
    Private Sub ConfigureDialog()
        ' Dialog box and each group box will be centered on the form.  They are stacked
        ' vertically on the form.

        Dim nWidth_String As Integer
        Dim nWidth_FullBox As Integer
        Dim nPosn_X As Integer
        Dim nPosn_Y As Integer
        Dim lbl As Label = Nothing
        Dim sSymbol As String

        sSymbol = "^"
        ' Sizes and fills the save group from the registered buttons before its width is used
        ' below.
        FSControls_Configure_RBs(lbl, sSymbol, gbSave, listRBs, 1, 0, 0, -1, 0, Me)
        ConfigureGroupBox({rbSource_BGL_LIGHTs, rbSource_Effects, rbSource_Effects_Mipped, rbSource_Bahr}, 1, False, gbSource)
        ' The two helpers return the group sizes and also place the controls inside the groups.
        gbPCL.Size = Configure_gbPCL()
        gbOpHours.Size = Configure_gbOpHours()

        ' Text boxes
        nWidth_String = CInt(CreateGraphics().MeasureString(sPath_SceneryFolder, Font).Width)
        ' The folder box is at least 200 pixels wide, and otherwise the measured path width plus
        ' 25.
        tbPath_SceneryFolder.Width = Math.Max(200, nWidth_String + 25)

        ' Establish the width of the dialog box.
        nWidth_FullBox = Math.Max(lblSave.Width + gbSave.Width, _
                 Math.Max(lblPath_SceneryFolder.Width, _
                 Math.Max(tbPath_SceneryFolder.Width, _
                 Math.Max(lblPCL.Width + gbPCL.Width, _
                 Math.Max(lblOpHours.Width + gbOpHours.Width, _
                 Math.Max(lblSave.Width + gbSave.Width, _
                          lblSource.Width + gbSource.Width)))))) + FontHeight * 4

        ' The Dialog box height is just tall enough to hold everything
        nPosn_Y = FontHeight

        ' Now work on the top group.  Label it, place the group box.
        nPosn_X = (nWidth_FullBox - (lblSave.Width + gbSave.Width)) \ 2 + lblSave.Width + FontHeight \ 2
        ' Centring example: a 500-pixel full width, an 80-pixel label and a 300-pixel group give
        ' (500 - 380) \ 2 = 60, plus 80 for the label, plus FontHeight \ 2. The group therefore
        ' starts just right of its label, and the whole pair is centred.
        ShowGroupBox(gbSave, lblSave, nPosn_X, nPosn_Y, -FontHeight \ 2, 0, FontHeight)

        ' Each section advances nPosn_Y by whole line heights; integer division keeps positions
        ' whole, e.g. FontHeight 13 gives 13 * 7 \ 2 = 45.
        nPosn_Y = nPosn_Y + FontHeight * 4

        ' Lay out the scenery folder textbox and label.
        lblPath_SceneryFolder.Location = New Drawing.Point((nWidth_FullBox - lblPath_SceneryFolder.Width) \ 2, nPosn_Y)
        ' The text box sits one and a half line heights below its label.
        tbPath_SceneryFolder.Location = New Drawing.Point((nWidth_FullBox - tbPath_SceneryFolder.Width) \ 2, nPosn_Y + FontHeight * 3 \ 2)
        nPosn_Y = nPosn_Y + FontHeight * 7 \ 2

        ' Place the first divider
        divider_1.Location = New Drawing.Point((ClientSize.Width - 20 - divider_1.Width) \ 2, nPosn_Y)
        nPosn_Y = nPosn_Y + FontHeight * 2

        ' Handle the PCL group
        nPosn_X = (nWidth_FullBox - (lblPCL.Width + gbPCL.Width)) \ 2 + lblPCL.Width + FontHeight \ 2
        ShowGroupBox(gbPCL, lblPCL, nPosn_X, nPosn_Y, -FontHeight \ 2, 0, FontHeight)

        ' Handle the Operating Hours group
        nPosn_Y = nPosn_Y + gbPCL.Height
        nPosn_X = (nWidth_FullBox - (lblOpHours.Width + gbOpHours.Width)) \ 2 + lblOpHours.Width + FontHeight \ 2
        ShowGroupBox(gbOpHours, lblOpHours, nPosn_X, nPosn_Y, -FontHeight \ 2, 0, FontHeight)
        nPosn_Y = nPosn_Y + gbOpHours.Height - FontHeight \ 2

        ' Place the second divider
        divider_2.Location = New Drawing.Point((ClientSize.Width - 20 - divider_2.Width) \ 2, nPosn_Y)
        nPosn_Y = nPosn_Y + FontHeight * 5 \ 2

        ' Handle the Source Options group
        lblBaseFileName.Visible = False
        tbBaseFileName.Visible = False
        nPosn_X = (nWidth_FullBox - (lblSource.Width + gbSource.Width)) \ 2 + lblSource.Width + FontHeight \ 2
        ShowGroupBox(gbSource, lblSource, nPosn_X, nPosn_Y, -FontHeight \ 2, 0, FontHeight)
        nPosn_Y = nPosn_Y + FontHeight * 4

        ' Handle the Kill Shadows Only and Build Lights Only checkboxes.
        chkKillShadows.Location = New Drawing.Point((nWidth_FullBox - (chkKillShadows.Width + chkLightsOnly.Width + FontHeight * 5)) \ 2, nPosn_Y)
        ' The lights-only box sits five line heights to the right of the kill-shadows box, and the
        ' pair is centred together.
        chkLightsOnly.Location = New Drawing.Point(chkKillShadows.Location.X + chkKillShadows.Width + FontHeight * 5, nPosn_Y)
        nPosn_Y = nPosn_Y + FontHeight * 5 \ 2

        ' Handle the "Save" button
        btnGo.Location = New Drawing.Point((nWidth_FullBox - btnGo.Width) \ 2, nPosn_Y)

        ' Establish the height of the dialog box.
        ClientSize = New Drawing.Size(nWidth_FullBox + FontHeight \ 2, btnGo.Location.Y + btnGo.Height + FontHeight)

    End Sub

    ''' <summary>
    ''' Places the trigger combo, value box and auto-off box with their labels in one row inside
    ''' gbPCL and returns the size the group needs. Each field starts half a line height after its
    ''' label, and each label starts two line heights after the previous field. The returned width
    ''' is the auto-off box's right edge plus one line height, and the height is FontHeight +
    ''' FontHeight * 9 \ 4, e.g. 13 + 29 = 42.
    ''' </summary>
    Private Function Configure_gbPCL() As Drawing.Size
        ' FontHeight isn't the height of the font, but rather the distance
        ' between 2 lines of text, the height of the font plus the space
        ' between lines.

        Dim nPosn_Y As Integer
        Dim nWidth As Integer
        ' Half the height difference, e.g. a 21-pixel combo and a 13-pixel label give 4, so the
        ' labels drop by 4 pixels to line up with the field text.
        Dim nHeight_Offset As Integer = (cbPCL_Trigger.Height - lblPCL_Trigger.Height) \ 2

        ' nHeight_Offset centers each label vertically with the text of the
        ' combo box or text box that follows it.
        nWidth = lblPCL_Trigger.Width + cbPCL_Trigger.Width + _
                 lblPCL_Value.Width + tbPCL_Value.Width + lblPCL_AutoOff.Width + lblPCL_AutoOff.Width + _
                 FontHeight * 6

        nPosn_Y = FontHeight
        ' The value and auto-off boxes get fixed widths of four and two line heights before the
        ' positions that depend on them are computed.
        tbPCL_Value.Width = FontHeight * 4
        tbPCL_AutoOff.Width = FontHeight * 2

        lblPCL_Trigger.Location = New Drawing.Point(FontHeight, nPosn_Y + nHeight_Offset)
        cbPCL_Trigger.Location = New Drawing.Point(lblPCL_Trigger.Location.X + lblPCL_Trigger.Width + FontHeight \ 2, nPosn_Y)
        lblPCL_Value.Location = New Drawing.Point(cbPCL_Trigger.Location.X + cbPCL_Trigger.Width + FontHeight * 2, nPosn_Y + nHeight_Offset)
        tbPCL_Value.Location = New Drawing.Point(lblPCL_Value.Location.X + lblPCL_Value.Width + FontHeight \ 2, nPosn_Y)
        lblPCL_AutoOff.Location = New Drawing.Point(tbPCL_Value.Location.X + tbPCL_Value.Width + FontHeight * 2, nPosn_Y + nHeight_Offset)
        tbPCL_AutoOff.Location = New Drawing.Point(lblPCL_AutoOff.Location.X + lblPCL_AutoOff.Width + FontHeight \ 2, nPosn_Y)

        ' Return the group box size.
        Return New Drawing.Size(tbPCL_AutoOff.Location.X + tbPCL_AutoOff.Width + FontHeight, nPosn_Y + FontHeight * 9 \ 4)
    End Function

    ''' <summary>
    ''' Same single-row layout for the hours group: the 24-hour box, then From, To and UTC offset
    ''' fields with their labels. The group size is returned the same way as in Configure_gbPCL.
    ''' </summary>
    Private Function Configure_gbOpHours() As Drawing.Size
        ' FontHeight isn't the height of the font, but rather the distance
        ' between 2 lines of text, the height of the font plus the space
        ' between lines.

        Dim nPosn_Y As Integer
        Dim nWidth As Integer
        ' The offset is taken from the PCL combo and label heights, so labels in both groups drop
        ' by the same amount.
        Dim nHeight_Offset As Integer = (cbPCL_Trigger.Height - lblPCL_Trigger.Height) \ 2

        ' nHeight_Offset centers each label vertically with the text of the
        ' text box that follows it.
        nWidth = lblOpHours_UTCOffset.Width + tbOpHours_UTCOffset.Width + _
                 lblOpHours_To.Width + tbOpHours_To.Width + lblOpHours_From.Width + lblOpHours_From.Width + _
                 chkOpHours_24.Width + FontHeight * 8

        nPosn_Y = FontHeight
        ' The checkbox is raised by half the difference between its height and a text box's
        ' height, which centres it on the row.
        chkOpHours_24.Location = New Drawing.Point(FontHeight, nPosn_Y - (chkOpHours_24.Height - tbOpHours_UTCOffset.Height) \ 2)
        lblOpHours_From.Location = New Drawing.Point(chkOpHours_24.Location.X + chkOpHours_24.Width + FontHeight * 2, nPosn_Y + nHeight_Offset)
        tbOpHours_From.Location = New Drawing.Point(lblOpHours_From.Location.X + lblOpHours_From.Width + FontHeight \ 2, nPosn_Y)
        lblOpHours_To.Location = New Drawing.Point(tbOpHours_From.Location.X + tbOpHours_From.Width + FontHeight * 2, nPosn_Y + nHeight_Offset)
        tbOpHours_To.Location = New Drawing.Point(lblOpHours_To.Location.X + lblOpHours_To.Width + FontHeight \ 2, nPosn_Y)
        lblOpHours_UTCOffset.Location = New Drawing.Point(tbOpHours_To.Location.X + tbOpHours_To.Width + FontHeight * 2, nPosn_Y + nHeight_Offset)
        tbOpHours_UTCOffset.Location = New Drawing.Point(lblOpHours_UTCOffset.Location.X + lblOpHours_UTCOffset.Width + FontHeight \ 2, nPosn_Y)

        ' Return the group box size.
        Return New Drawing.Size(tbOpHours_UTCOffset.Location.X + tbOpHours_UTCOffset.Width + FontHeight, nPosn_Y + FontHeight * 9 \ 4)
    End Function

    ''' <summary>
    ''' Reads only controls and flags and changes no stored values, so any handler can call it after
    ''' an edit to refresh every enabled state.
    ''' </summary>
    Private Sub EnableControls()
        ' The scenery folder is not used when bP3D is set, because output then goes to the add-on
        ' package path.
        lblPath_SceneryFolder.Enabled = Not bP3D
        tbPath_SceneryFolder.Enabled = Not bP3D

        ' The PCL value and auto-off boxes are enabled once a control is chosen.
        Dim bEnable As Boolean = (cbPCL_Trigger.Text <> "")
        lblPCL_Value.Enabled = bEnable
        tbPCL_Value.Enabled = bEnable
        lblPCL_AutoOff.Enabled = bEnable
        tbPCL_AutoOff.Enabled = bEnable

        ' The ops hours textboxes will be enabled if the 24 hrs. checkbox is not checked.
        bEnable = Not chkOpHours_24.Checked
        lblOpHours_UTCOffset.Enabled = bEnable
        tbOpHours_UTCOffset.Enabled = bEnable
        lblOpHours_From.Enabled = bEnable
        tbOpHours_From.Enabled = bEnable
        lblOpHours_To.Enabled = bEnable
        tbOpHours_To.Enabled = bEnable


        ' The source group needs a chosen version; the first source button is for non-bP3D
        ' versions only, and the fourth is for bP3D only.
        bEnable = fFSVer <> -1
        lblSource.Enabled = bEnable
        gbSource.Enabled = bEnable
        rbSource_BGL_LIGHTs.Enabled = Not bP3D
        rbSource_Bahr.Enabled = bP3D
        ' Save is enabled only when all of these hold: a version is chosen; the checked source
        ' suits the version (first button not with bP3D, fourth only with bP3D, second and third
        ' with any); there is no trigger or the value is non-empty; and the airport is 24-hour or
        ' both From and To are filled.
        btnGo.Enabled = (fFSVer <> -1) And _
                        (((Not bP3D) And rbSource_BGL_LIGHTs.Checked) Or rbSource_Effects.Checked Or rbSource_Effects_Mipped.Checked _
                         Or (bP3D And rbSource_Bahr.Checked)) And _
                        ((cbPCL_Trigger.Text = "") Or (tbPCL_Value.Text <> "")) And _
                        ((chkOpHours_24.Checked) Or _
                         ((tbOpHours_From.Text <> "") And (tbOpHours_To.Text <> "")))
    End Sub

    ''' <summary>
    ''' Enter moves focus to Save, which fires the box's LostFocus validation; every key also reruns
    ''' EnableControls.
    ''' </summary>
    Private Sub tb_KeyDown_Library(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
      Handles tbPCL_AutoOff.KeyDown, tbPCL_Value.KeyDown, tbOpHours_UTCOffset.KeyDown, tbOpHours_To.KeyDown, _
              tbOpHours_From.KeyDown, tbPath_SceneryFolder.KeyDown
        If e.KeyCode = Keys.Enter Then Me.btnGo.Focus()
        EnableControls()
    End Sub

    Private Sub rbSave_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' CheckedChanged also fires for the button being cleared; only the newly checked one acts.
        If CType(sender, RadioButton).Checked Then
            ' Choosing a different version re-arms the one-time notice about a missing scenery
            ' folder.
            If FSControls_IsChecked(listRBs) <> fFSVer Then bMsg_NoSceneryPath = False

            fFSVer = FSControls_IsChecked(listRBs)
            SetObjLibrarySave(fFSVer)
            ' Example: fFSVer 0 gives bFS9, 1 to 4 give bFSX, and 5 or more give bP3D.
            bP3D = (fFSVer > 4)
            bFS9 = (fFSVer = 0)
            bFSX = Not (bP3D Or bFS9)
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Turns the folder text into a save path for each of the 12 version slots. A relative name is
    ''' joined under that version's install path, e.g. MyField with install path C:\Sim becomes
    ''' C:\Sim\Addon Scenery\MyField. When that folder exists, a scenery subfolder is appended and
    ''' created if missing. A rooted name, an empty name or an empty install path gives an empty
    ''' slot, and any exception is shown as a message.
    ''' </summary>
    Private Sub tbPath_SceneryFolder_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPath_SceneryFolder.LostFocus
        Dim sPath As String = ""
        Dim bFolderExists As Boolean = False

        ' Work out, for each installed sim, the scenery folder in which to save the library.
        Try
            sPath_SceneryFolder = tbPath_SceneryFolder.Text

            For nFS As Integer = 0 To 11
                If sPath_SceneryFolder <> "" AndAlso Not Path.IsPathRooted(sPath_SceneryFolder) AndAlso sPathFS(nFS) <> "" Then
                    sPath = sPathFS(nFS) & "\Addon Scenery\" & sPath_SceneryFolder
                Else
                    sPath = ""
                End If
                If FolderExists(sPath) Then
                    bFolderExists = True
                    If Not sPath.EndsWith("\scenery", StringComparison.OrdinalIgnoreCase) Then
                        sPath = sPath & "\scenery"
                        If Not FolderExists(sPath, False) Then CreateFolder(sPath, False)
                    End If
                End If
                ' The slot is stored whether or not the folder exists; SetObjLibrarySave checks
                ' for existence later.
                sPath_Scenery_Save(nFS) = sPath
            Next

            ' Checked once after the loop against the path computed for the last slot, and only
            ' when no slot's folder existed.
            If sPath <> "" And Not bFolderExists Then
                If Path.IsPathRooted(sPath_SceneryFolder) Then
                    If FolderExists(sPath) Then
                        If Not sPath.EndsWith("\scenery", StringComparison.OrdinalIgnoreCase) Then
                            sPath_SceneryFolder = sPath & "\scenery"
                            If Not FolderExists(sPath, False) Then CreateFolder(sPath_SceneryFolder, False)
                        End If
                    Else
                        MsgBox("No such folder.")
                    End If
                Else
                    MsgBox("Path must be rooted.")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the library save folder for a version. Versions above 4 get an add-on folder under the
    ''' user's Personal folder, named with the last character of the version abbreviation, so an
    ''' abbreviation ending in 4 gives a name containing v4. Otherwise the existing
    ''' sPath_Scenery_Save slot for the current fFSVer is used, then the folder text itself. If
    ''' neither exists and the slot is not empty, an error names the folder. The slot path and the
    ''' message apply only when the argument equals fFSVer.
    ''' </summary>
    Private Sub SetObjLibrarySave(ByVal fFSVer_ As Integer)
        ' This routine is called once the user chooses the sim version for which to create/save libraries, 
        ' or when the dialog box is opened

        Dim sError As String = ""
        Dim sFlightSim As String

        If fFSVer_ > 4 Then
            sFlightSim = FSVER_STR_ABV(fFSVer_)
            sPath_P3D_Save = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Prepar3d v" & sFlightSim.Substring(sFlightSim.Length - 1) & " Add-ons\EVMEREX for P3D"
            If fFSVer_ = fFSVer Then
                sPath_ObjLibrary_Save = sPath_P3D_Save & "\Scenery\scenery"
            End If
        ElseIf fFSVer > -1 Then
            If FolderExists(sPath_Scenery_Save(fFSVer)) Then
                If fFSVer_ = fFSVer Then sPath_ObjLibrary_Save = sPath_Scenery_Save(fFSVer)
            ElseIf FolderExists(sPath_SceneryFolder) Then
                sPath_ObjLibrary_Save = sPath_SceneryFolder
            Else
                If sPath_Scenery_Save(fFSVer) <> "" Then sError = """" & sPath_SceneryFolder & " does not exist in " & FSControls_MakeFSVerString(fFSVer) & "\Addon Scenery. "
            End If
        End If
        If sError <> "" And fFSVer_ = fFSVer Then MsgBox(sError)

    End Sub

    ''' <summary>
    ''' Maps the checked button to fLightSource: first 1, second 2, third 3, and any other sender 4.
    ''' </summary>
    Private Sub rbSource_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSource_BGL_LIGHTs.CheckedChanged, rbSource_Effects.CheckedChanged, rbSource_Effects_Mipped.CheckedChanged, rbSource_Bahr.CheckedChanged
        If CType(sender, RadioButton).Checked Then
            If sender Is rbSource_BGL_LIGHTs Then
                fLightSource = 1
            ElseIf sender Is rbSource_Effects Then
                fLightSource = 2
            ElseIf sender Is rbSource_Effects_Mipped Then
                fLightSource = 3
            Else
                fLightSource = 4
            End If
            EnableControls()
        End If
    End Sub

    Private Sub cbPCL_Trigger_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPCL_Trigger.SelectedIndexChanged
        ' Keeps the shared trigger in step with a pick from the list; typed text is handled in the
        ' LostFocus handler.
        sPCL_Trigger = cbPCL_Trigger.Text.Trim
        EnableControls()
    End Sub

    ''' <summary>
    ''' A trigger that is not one of the five listed names is treated as a custom control, and the
    ''' value box must then hold a hexadecimal number, with or without a trailing h. When the text
    ''' was typed rather than picked (SelectedIndex below 0), the value is rewritten as at least
    ''' four lowercase hex digits plus h, e.g. ABC becomes 0abch and 1200H becomes 1200h. A parse
    ''' failure shows a message and returns focus to the value box.
    ''' </summary>
    Friend Sub cbPCL_Trigger_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPCL_Trigger.LostFocus
        ' The text of the combo box could have been set administratively 
        ' or by the user editing the combo box text.

        Dim bError As Boolean = False
        Dim nValue As Integer

        sPCL_Trigger = cbPCL_Trigger.Text.Trim

        If sPCL_Trigger <> "" Then
            If Not (sPCL_Trigger.Equals("ADF Frequency") OrElse _
                    sPCL_Trigger.Equals("COMM Frequency") OrElse _
                    sPCL_Trigger.Equals("NAV1 Frequency") OrElse _
                    sPCL_Trigger.Equals("NAV2 Frequency") OrElse _
                    sPCL_Trigger.Equals("Transponder Code")) Then

                ' The pilot defined a control.  Ensure it's valid.
                Try
                    Dim sCode_Freq As String = tbPCL_Value.Text
                    If sCode_Freq.EndsWith("h", StringComparison.OrdinalIgnoreCase) Then sCode_Freq = sCode_Freq.Substring(0, sCode_Freq.Length - 1)
                    nValue = Integer.Parse(sCode_Freq, Globalization.NumberStyles.HexNumber)
                    If cbPCL_Trigger.SelectedIndex < 0 Then tbPCL_Value.Text = nValue.ToString("x4") & "h"
                Catch ex As Exception
                    MsgBox("Must be a valid positive 4-character hexadecimal number.", MsgBoxStyle.SystemModal)
                    tbPCL_Value.Focus()
                End Try

            End If
        End If

        EnableControls()
    End Sub

    Friend Sub tbPCL_Value_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPCL_Value.LostFocus
        ' Only copies the text; the value of a custom control is checked in
        ' cbPCL_Trigger_LostFocus.
        sPCL_Value = tbPCL_Value.Text
        EnableControls()
    End Sub

    Friend Sub chkOpHours_24_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOpHours_24.CheckedChanged
        ' Checking the box forces the stored open and close values to 0 and 2359; clearing it
        ' leaves them as they were.
        bAirport_24Hr = chkOpHours_24.Checked
        If bAirport_24Hr Then
            nAirport_Opens = 0
            nAirport_Closes = 2359
        End If
        EnableControls()
    End Sub

    Friend Sub tbOpHours_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbOpHours_From.LostFocus, tbOpHours_To.LostFocus
        ' Ensure that the entered opening or closing times are valid.  Keep the standard time entry but for convenience
        ' also return the value in minutes.
        Dim sTime As String = ""
        Dim tb As TextBox = CType(sender, TextBox)
        Dim nTime_Tmp As Integer

        ' A valid entry is normalised by ValidateUserEnteredTime and written back to the box. An
        ' invalid entry sets the marker *, which leads to a message naming the group and field,
        ' keeps focus in the box and stores nothing. An empty box stores -1 and an empty string.
        If tb.Text <> "" Then
            sTime = ValidateUserEnteredTime(tb.Text, True)
            If sTime <> "" Then
                tb.Text = sTime
                nTime_Tmp = Utilities.TimeValue(sTime)
            Else
                sTime = "*"
            End If
        Else
            nTime_Tmp = -1
        End If

        If sTime = "*" Then
            sTime = "Invalid time entry - " & Me.lblOpHours.Text & " "
            If sender Is tbOpHours_From Then
                sTime = sTime & lblOpHours_From.Text
            Else
                sTime = sTime & lblOpHours_To.Text
            End If
            MsgBox(sTime)
            tb.Focus()
        Else
            If sender Is tbOpHours_From Then
                nAirport_Opens = nTime_Tmp
                sAirport_Opens = sTime
            Else
                nAirport_Closes = nTime_Tmp
                sAirport_Closes = sTime
            End If
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' Hours are parsed as a Single and turned by CInt into whole minutes, e.g. 5.5 gives 330 and
    ''' -3 gives -180; anything beyond ±720 minutes or unparsable is an error. On success the box is
    ''' rewritten with at most one decimal, so 5.50 becomes 5.5, and an empty box becomes 0.
    ''' </summary>
    Friend Sub tbOpHours_UTCOffset_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbOpHours_UTCOffset.LostFocus
        ' Is the number entered between - 12 and 12, for the UTC of the airport?  Store in minutes instead of hours.
        Dim bError As Boolean = False

        If tbOpHours_UTCOffset.Text <> "" Then
            Try
                nAirport_OffsetUTC = CInt(Single.Parse(tbOpHours_UTCOffset.Text) * 60)
                bError = (nAirport_OffsetUTC < -720) Or (nAirport_OffsetUTC > 720)
            Catch ex As Exception
                bError = True
            End Try
        Else
            nAirport_OffsetUTC = 0
        End If

        If Not bError Then
            tbOpHours_UTCOffset.Text = (nAirport_OffsetUTC / 60.0).ToString("0.#")
            sAirport_OffsetUTC = tbOpHours_UTCOffset.Text
        Else
            MsgBox("Invalid UTC Offset. Must enter a number betweem -12 and +12")
            tbOpHours_UTCOffset.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 0 to 30, and an empty box means 0. An error shows a message and
    ''' returns focus to the box, and in every case sPCL_AutoOff is then set from nPCL_AutoOff.
    ''' </summary>
    Friend Sub tbPCL_AutoOff_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPCL_AutoOff.LostFocus
        Dim bError As Boolean

        If tbPCL_AutoOff.Text <> "" Then
            Try
                nPCL_AutoOff = Integer.Parse(tbPCL_AutoOff.Text)
                bError = (nPCL_AutoOff < 0) Or (nPCL_AutoOff > 30)
            Catch ex As Exception
                bError = True
            End Try

            If bError Then
                MsgBox("Must be 0 or a positive number <= 30")
                tbPCL_AutoOff.Focus()
            End If

        Else
            nPCL_AutoOff = 0
        End If
        sPCL_AutoOff = nPCL_AutoOff.ToString
        EnableControls()
    End Sub

    ''' <summary>
    ''' Builds and installs the libraries. Pending edits are committed by calling the LostFocus
    ''' handlers directly, and the save folder is confirmed with the user. Each strip placement then
    ''' becomes a base model and, for lighted models, a light model, each with matching library and
    ''' scenery XML entries. Afterwards old libraries with the project prefix are deleted, the four
    ''' XML lists are compiled and copied, and textures and, for bP3D, the SimObject package are
    ''' written.
    ''' </summary>
    Private Sub SaveLibrary() Handles btnGo.Click
        Dim image As Byte() = {}
        Dim image_9 As Byte() = {}
        Dim image_X As Byte() = {}
        Dim sPath_Temp As String
        Dim sPath_Library_Bases As String
        Dim sPath_Library_Lights As String
        Dim sError As String
        Dim sGUID_9 As String
        Dim sPath_Lights As String
        Dim sPath_Library As String
        Dim sPath_Scenery As String
        Dim sPath_Texture As String
        Dim listTextures_Found As New List(Of String)
        Dim listTextures_Missing As New List(Of String)
        Dim listPaths_Bases As New List(Of String)
        Dim listPaths_Lights As New List(Of String)
        Dim listPaths_Delete As New List(Of String)
        Dim listPaths_Delete_SimObjects As New List(Of String)
        Dim nIndex As Integer
        Dim nColor As Integer
        Dim nPlacement As Integer
        Dim iModelFound As Integer
        Dim mr As ModelRef = New ModelRef
        Dim mrDouble As ModelRef = New ModelRef
        Dim mrBahr As ModelRef = New ModelRef
        Dim mrCopy As ModelRef = New ModelRef

        ' Set PCL and Airport Operating hours from the Form.
        If cbPCL_Trigger.Text <> "" Then
            tbPCL_Value_LostFocus(tbPCL_Value, Nothing)
            tbPCL_AutoOff_LostFocus(tbPCL_AutoOff, Nothing)
        End If
        If Not chkOpHours_24.Checked Then
            tbOpHours_LostFocus(tbOpHours_From, Nothing)
            tbOpHours_LostFocus(tbOpHours_To, Nothing)
            tbOpHours_UTCOffset_LostFocus(tbOpHours_UTCOffset, Nothing)
        End If

        bAbort = False

        Dim bError As Boolean = False
        Dim bWriteObjectXML As Boolean = True

        bPCL = ((tbPCL_Value.Text <> "") And (cbPCL_Trigger.Text <> ""))

        ' Set the proper place to save the library.
        sPath_Temp = ""
        ' Recomputes the save path for the current version just before it is used.
        SetObjLibrarySave(fFSVer)
        If bP3D Then
            sPath_Temp = "SimObjects and associated files will be saved To """ & sPath_P3D_Save
        Else
            If tbPath_SceneryFolder.Text <> "" Then
                sPath_Temp = "Object libraries will be saved to """ & sPath_ObjLibrary_Save
            Else
                ' With no scenery folder the libraries stay in the project folder, and the notice
                ' is shown once until the version changes.
                sPath_ObjLibrary_Save = sPath_ProjectFolder
                If Not bMsg_NoSceneryPath Then
                    sPath_Temp = "Scenery Folder for " & FSVersion.FSVER_STR(fFSVer) & " not specified. Object files will be saved only to the Project Data Folder"
                    bMsg_NoSceneryPath = True
                End If
            End If
        End If

        ' Cancel stops here, before any folder or file is touched.
        If MsgBox(sPath_Temp & """.", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
            Return
        End If

        ' Compiled output goes to the project's Lights folder in a subfolder named for the
        ' version, with models under Mdls, which the model builders reach through sPath_Mdls.
        sPath_Lights = sPath_ProjectFolder & "\Lights"
        CreateFolder(sPath_Lights, False)
        sPath_Library = sPath_Lights & "\" & FSVersion.FSVER_STR(fFSVer)
        CreateFolder(sPath_Library, True)

        sPath_Mdls = sPath_Library & "\Mdls"
        CreateFolder(sPath_Mdls, False)

        ' Per-run state is cleared, so a second save from the same dialog starts with empty XML
        ' lists and a fresh model list.
        listEffects_Processed.Clear()

        bPCL_ErrorMsg_Issued = False
        sPath_Scenery = ""
        listXML_Bases_9.Clear()
        listXML_Bases_X.Clear()
        listXML_Lights_9.Clear()
        listXML_Lights_X.Clear()
        listXML_Control.Clear()
        ' listModelRef must stay sorted by Compare_ModelRef, because every insert below uses the
        ' position derived from a failed BinarySearch.
        listModelRef = New List(Of ModelRef)

        If bP3D Then
            listXML_Lights_SO.Clear()
            listSimCfg.Clear()
            ' SimObjects are staged under the program's own Work folder and copied into the
            ' package after the loop.
            sPath_SimObjects = Application.StartupPath & "\Work\SimObjects"
            CreateFolder(sPath_SimObjects, True)
            nID_SO = 0
            ' The package is set up only if each step succeeds, in order: the root folder exists
            ' or is made, add-on.xml is copied, then the Effects, SimObjects, XML and library
            ' folders are made. AndAlso stops at the first failure.
            If Not ((FolderExists(sPath_P3D_Save, False) OrElse CreateFolder(sPath_P3D_Save, True)) AndAlso _
                    CopyFileToFolder(Application.StartupPath & "\P3D Files\add-on.xml", sPath_P3D_Save, True) > 0 AndAlso _
                    CreateFolder(sPath_P3D_Save & "\Effects", False) AndAlso _
                    CreateFolder(sPath_P3D_Save & "\SimObjects", False) AndAlso _
                    CreateFolder(sPath_P3D_Save & "\XML", False) AndAlso _
                    CreateFolder(sPath_ObjLibrary_Save, False)) Then
                MsgBox("Unable to create P3D add-on package")
                Close()
            End If
        End If

        listPaths_Delete.Clear()
        listPaths_Delete_SimObjects.Clear()
        ' One progress step per strip, plus a final step after compiling.
        NewProgressBar_1(listStrips_Data.Count, "Compiling Lights", "Save Library")
        bAbort = False

        For Each mp1 As Strip In listStrips_Data
            nPlacement = 0
            ' The color choice depends on the light type of the strip's first placement.
            nIndex = listLights(mp1.Placements(0).ModelIndex).TypeNdx
            If nIndex = 6 Or nIndex = 7 Then
                ' Next(16) gives a value from 0 to 15.
                nColor = random.Next(16) ' Random color index
                If mp1.Type = 45 Then
                    ' For strip type 45, bits 21 to 23 are cleared and the color is ORed in from
                    ' bit 21; other strips clear bits 24 to 26 and use bit 24. For example, color
                    ' 5 on another strip ORs in &H05000000.
                    mp1.Flags = (mp1.Flags And &HFF1FFFFF) Or nColor << 21
                Else
                    mp1.Flags = (mp1.Flags And &HF8FFFFFF) Or nColor << 24
                End If
            End If

            ' nPlacement advances by one, or by the offset count for consolidated bar strips, so
            ' one pass can cover several placements.
            Do Until nPlacement >= mp1.Placements.Count
                mr = New ModelRef
                mr.listOffsets.Add(New OffsetXYZ)
                ' Each placement starts with a fresh GUID; a reused model replaces mr entirely
                ' below.
                mr.guid = Guid.NewGuid
                mr.strip = mp1
                mr.p = mp1.Placements(nPlacement)
                ' DeepCopy keeps later changes to mr.light, such as a new BaseModel, out of the
                ' listLights entry.
                mr.light = listLights(mr.p.ModelIndex).DeepCopy
                ' Front and back color indices are taken only for light types other than 5, 6, 7,
                ' 8 and 10; the back index is -1 when the placement has a single color.
                If Not (mr.light.TypeNdx = 5 Or mr.light.TypeNdx = 6 Or mr.light.TypeNdx = 7 Or mr.light.TypeNdx = 10 Or mr.light.TypeNdx = 8) Then
                    mr.colorNdxF = mr.p.ColorIndex(0)
                    If mr.p.ColorIndex.Count > 1 Then mr.colorNdxB = mr.p.ColorIndex(1) Else mr.colorNdxB = -1
                End If
                mr.needsControl = True
                mr.lightSource = 0
                ' Shadows are suppressed when the box is checked, and always for light types other
                ' than 1, 2, 3, 5 and 8.
                mr.killShadows = chkKillShadows.Checked OrElse Not (mr.light.TypeNdx = 1 Or mr.light.TypeNdx = 2 Or mr.light.TypeNdx = 3 Or mr.light.TypeNdx = 5 Or mr.light.TypeNdx = 8)

                Dim bBahrLight As Boolean
                Dim bConsolidate As Boolean
                bBahrLight = False

                ' Originally, Bar buildings with high LOD were split into section by set length.
                ' In 1.9, separate sequences were given to separate "strips" with the same Type,
                ' and the one strip represents multiple lighting arrays or strips.  Strips with
                ' a type of 0 indicate that they are bar lights from the strips-as-buildings time.
                ' Strips with a Type of 31 or 32 are bars that are part of a larger bar
                bConsolidate = IsBarStrip(mr.strip)
                ' After this call, the count of mr.listOffsets decides how many placements a
                ' consolidated strip covers (see the advance at the end of the loop).
                GetOffsets_XY(mr)


                ' Make model must create the actual model, where dimensions are important.  In contrast,
                ' make XML will create the XML entry for modeldata, scenery objects and the like, where
                ' it needs the attribute listModelRef
                sError = ""
                ' Placements with flag bit 4096 (&H1000) set get no base model; only the model
                ' format is chosen for the light built below.
                If ((mr.p.Flags And 4096) = 0) Then

                    mr.name = MakeModelName(mr, False)
                    ' The search key is mr with its name just set. A negative result is the
                    ' complement of the insertion point, so -iModelFound - 1 is where a new model
                    ' keeps the list sorted; for example, -3 means insert at 2.
                    iModelFound = listModelRef.BinarySearch(mr, New Compare_ModelRef)
                    If iModelFound < 0 Then
                        ' For light type 4 whose base model name does not already end in Post or
                        ' Head, two part models named _Post and _Head are built first, each only
                        ' if it is not yet in the list. mr itself is then built with bAttpt True.
                        If mr.light.TypeNdx = 4 Then
                            If Not (mr.light.BaseModel.EndsWith("Post", StringComparison.OrdinalIgnoreCase) Or _
                                    mr.light.BaseModel.EndsWith("Head", StringComparison.OrdinalIgnoreCase)) Then
                                bBahrLight = True
                                mrDouble = mr.DeepCopy
                                mrDouble.guid = Guid.NewGuid
                                mrDouble.name = mr.light.BaseModel & "_Post"
                                mrDouble.light.BaseModel = mrDouble.name
                                mrDouble.strip.Qty_Lights = ""
                                nIndex = listModelRef.BinarySearch(mrDouble, New Compare_ModelRef)
                                If nIndex < 0 Then
                                    ' The _Post part is built with bBahrLight True and bAttpt
                                    ' False, and an error here skips the _Head part.
                                    sError = MakeBaseModel(mrDouble, listModelRef, -nIndex - 1, bBahrLight, False)
                                End If

                                If sError = "" Then
                                    mrDouble = mrDouble.DeepCopy
                                    mrDouble.guid = Guid.NewGuid
                                    mrDouble.light.BaseModel = mr.light.BaseModel & "_Head"
                                    mrDouble.needsControl = False
                                    mrDouble.name = MakeModelName(mrDouble, False)
                                    nIndex = listModelRef.BinarySearch(mrDouble, New Compare_ModelRef)
                                    If nIndex < 0 Then
                                        sError = MakeBaseModel(mrDouble, listModelRef, -nIndex - 1, bBahrLight, False)
                                    End If

                                    ' Searched again because the inserts above may have shifted
                                    ' mr's insertion point.
                                    iModelFound = listModelRef.BinarySearch(mr, New Compare_ModelRef)
                                    mrDouble = mr.DeepCopy
                                    If iModelFound < 0 Then sError = MakeBaseModel(mr, listModelRef, -iModelFound - 1, bBahrLight, True)
                                    MakeXML_Scenery(mr, False, False, bBahrLight, fFSVer)
                                End If
                            End If
                        ElseIf IsBarStrip(mr.strip) Then
                            ' For bar strips, a copy with an empty Config and Type 0, built from
                            ' the unmodified listLights base model, is found or built. mr then
                            ' points at it through guid_Att and takes its model format.
                            bBahrLight = True
                            mrDouble = mr.DeepCopy
                            mrDouble.strip.Config = ""
                            mrDouble.strip.Type = 0
                            mrDouble.guid = Guid.NewGuid
                            mrDouble.light.BaseModel = listLights(mr.p.ModelIndex).DeepCopy.BaseModel
                            mrDouble.name = MakeModelName(mrDouble, False)
                            nIndex = listModelRef.BinarySearch(mrDouble, New Compare_ModelRef)
                            If nIndex < 0 Then
                                sError = MakeBaseModel(mrDouble, listModelRef, -nIndex - 1, False, False)
                            Else
                                mrDouble.guid = listModelRef(nIndex).guid
                                mrDouble.fFSVer_Mdl = listModelRef(nIndex).fFSVer_Mdl
                            End If

                            mr.guid_Att = mrDouble.guid
                            mr.fFSVer_Mdl = mrDouble.fFSVer_Mdl

                            If sError = "" Then
                                iModelFound = listModelRef.BinarySearch(mr, New Compare_ModelRef)
                                mrDouble = mr.DeepCopy
                                If iModelFound < 0 Then
                                    sError = MakeBaseModel(mr, listModelRef, -iModelFound - 1, False, True)
                                End If
                            End If

                            ' One scenery object is written per offset, each at the position of
                            ' the matching strip placement, using the copy taken after mr's own
                            ' model was made.
                            For nIndex = 0 To mr.listOffsets.Count - 1
                                mrDouble.p.Posn = New Geography.LatLon(mr.strip.Placements(nIndex).Posn)
                                MakeXML_Scenery(mrDouble, False, False, False, fFSVer)
                            Next

                        Else
                            ' Any other light builds its base model if needed and writes one
                            ' scenery object at this placement.
                            mrDouble = mr.DeepCopy
                            If iModelFound < 0 Then sError = MakeBaseModel(mr, listModelRef, -iModelFound - 1, bBahrLight, True)
                            MakeXML_Scenery(mr, False, False, False, fFSVer)
                        End If
                    Else
                        ' An existing model is reused. It is given this strip, this placement's
                        ' position and light before its scenery object is written.
                        mr = listModelRef(iModelFound)
                        mr.strip = mp1
                        mr.p = mp1.Placements(nPlacement)
                        mr.light = listLights(mr.p.ModelIndex).DeepCopy
                        MakeXML_Scenery(mr, False, False, False, fFSVer)
                    End If
                Else
                    ' And binds before Or, so this reads bFS9 Or (bFSX And lightSource <> 4);
                    ' lightSource was set to 0 above.
                    If bFS9 Or bFSX And (mr.lightSource <> 4) Then
                        mr.fFSVer_Mdl = 0
                    Else
                        mr.fFSVer_Mdl = 1
                    End If
                End If

                ' Build the individual lights.
                If sError = "" And IsLightedModel(listLights(mr.p.ModelIndex).BaseModel) _
                                And (Not bConsolidate Or (nPlacement = 0)) Then
                    ' Light models are built only when there is no error so far and the base model
                    ' is lighted, and for consolidated strips only on the first placement. The
                    ' copy gets a new GUID, no attachment and the dialog's light source before
                    ' MakeModelName(…, True) names it for the search.
                    mrDouble = mr.DeepCopy
                    mrDouble.guid = Guid.NewGuid
                    mrDouble.guid_Att = System.Guid.Empty
                    mrDouble.lightSource = fLightSource
                    mrDouble.light = listLights(mr.p.ModelIndex).DeepCopy
                    mrDouble.name = MakeModelName(mrDouble, True)
                    iModelFound = listModelRef.BinarySearch(mrDouble, New Compare_ModelRef)
                    If iModelFound < 0 Then
                        ' For light source 4 the per-color part models are made first.
                        ' MakeBahrLight inserts into listModelRef, so the insertion point for
                        ' mrDouble is searched again afterwards.
                        If mrDouble.lightSource = 4 Then
                            mrBahr = mrDouble.DeepCopy
                            mrBahr.needsControl = False
                            Select Case mrBahr.light.TypeNdx
                                Case 5 ' Dual (Alt. colored) VASI (uses two colors; first PAPI).  Make both rows.
                                    MakeBahrLight(mrBahr, listModelRef, 13)
                                    MakeBahrLight(mrBahr, listModelRef, 12)
                                Case 6, 7 ' Alternating / Sequence Coded.  
                                    MakeBahrLight(mrBahr, listModelRef, 14)
                                Case 10 ' Runway Guard
                                    MakeBahrLight(mrBahr, listModelRef, 14)
                                    MakeBahrLight(mrBahr, listModelRef, 10)
                                Case 8 ' Traffic Signal
                                    MakeBahrLight(mrBahr, listModelRef, 15)
                                Case 2 ' Chase
                                    MakeBahrLight(mrBahr, listModelRef, mrBahr.p.ColorIndex(0))
                                    MakeBahrLight(mrBahr, listModelRef, mrBahr.p.ColorIndex(1))
                                Case 9 ' Embedded
                                    MakeBahrLight(mrBahr, listModelRef, 11)
                                Case Else ' Papi, Strobe, Omni, Beacon
                                    MakeBahrLight(mrBahr, listModelRef, mrBahr.p.ColorIndex(0))
                            End Select
                            iModelFound = listModelRef.BinarySearch(mrDouble, New Compare_ModelRef)
                        End If

                        sError = MakeLightModel(mrDouble, listModelRef, -iModelFound - 1)
                        If sError = "" Then
                            MakeXML_Scenery(mrDouble, False, True, bConsolidate, fFSVer)
                        End If
                    Else
                        mrDouble.guid = listModelRef(iModelFound).guid
                        mrDouble = listModelRef(iModelFound)
                        mrDouble.strip = mp1
                        mrDouble.p = mp1.Placements(nPlacement)
                        mrDouble.light = listLights(mrDouble.p.ModelIndex).DeepCopy
                        MakeXML_Scenery(mrDouble, False, True, bConsolidate, fFSVer)
                    End If
                End If

                ' Advance the count
                If sError <> "" Then
                    ' * is cleared so the prompt shows only the question; any other text comes
                    ' before the question.
                    If sError = "*" Then
                        sError = ""
                    Else
                        sError = sError & "  "
                    End If
                    If MsgBox(sError & "  Do you want to continue?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then bAbort = True
                    ' Exit For leaves the enclosing For Each, not just the Do loop, so any error
                    ' ends strip processing; answering No also sets bAbort, so nothing is
                    ' compiled.
                    Exit For
                Else
                    If Not bConsolidate Then
                        nPlacement = nPlacement + 1
                    Else
                        ' Consolidated strips skip the placements covered by the offsets; for
                        ' example, 4 offsets move nPlacement from 0 to 4.
                        nPlacement = nPlacement + mr.listOffsets.Count
                    End If
                End If
            Loop

            If bAbort Then Exit For
            IncProgressBar_1(1)
        Next

        If Not bAbort Then
            ' A fixed prefix plus the project ID names every library file of this project.
            sGUID_9 = "EVMEREX_" & sProject_ID
            ' Delete the existing library bgl's
            For Each f As String In My.Computer.FileSystem.GetFiles(sPath_ObjLibrary_Save, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sGUID_9 & "*.bgl")
                ' Old libraries whose names start with this project's prefix are deleted first, so
                ' a library this run does not produce does not linger. E.g. prefix EVMEREX_KXYZ
                ' removes EVMEREX_KXYZ_Bases_9.bgl.
                DeleteFile(f, False)
            Next

            ' Set up the library path
            sPath_Scenery = ""
            sPath_Library_Bases = sPath_Library & "\" & sGUID_9 & "_Bases"
            sPath_Library_Lights = sPath_Library & "\" & sGUID_9 & "_Lights"

            ' Create a library in each appropriate sim
            If listXML_Bases_9.Count > 0 And Not chkLightsOnly.Checked Then
                ' Each library is headed, written to XML, compiled and copied only if the earlier
                ' ones succeeded, and base libraries are skipped when Lights only is checked. The
                ' _9 lists compile with version 0 and the _X lists with fFSVer.
                AddXMLHeader(listXML_Bases_9)
                sPath_Temp = sPath_Library & "\" & sGUID_9 & "_Bases_9"
                bError = Not WriteTextFile_List(sPath_Temp & ".xml", listXML_Bases_9) OrElse Not CompileBGL(sPath_Temp & ".xml", 0)
                If Not bError AndAlso sPath_ObjLibrary_Save <> "" Then SaveToScenery(sPath_Temp, fFSVer)
            End If

            If Not bError And listXML_Bases_X.Count > 0 And Not chkLightsOnly.Checked Then
                AddXMLHeader(listXML_Bases_X)
                sPath_Temp = sPath_Library & "\" & sGUID_9 & "_Bases_X"
                bError = Not WriteTextFile_List(sPath_Temp & ".xml", listXML_Bases_X) OrElse Not CompileBGL(sPath_Temp & ".xml", fFSVer)
                If Not bError AndAlso sPath_ObjLibrary_Save <> "" Then SaveToScenery(sPath_Temp, fFSVer)
            End If

            If Not bError And listXML_Lights_9.Count > 0 Then
                AddXMLHeader(listXML_Lights_9)
                sPath_Temp = sPath_Library & "\" & sGUID_9 & "_Lights_9"
                bError = Not WriteTextFile_List(sPath_Temp & ".xml", listXML_Lights_9) OrElse Not CompileBGL(sPath_Temp & ".xml", 0)
                If Not bError AndAlso sPath_ObjLibrary_Save <> "" Then SaveToScenery(sPath_Temp, fFSVer)
            End If

            If Not bError And listXML_Lights_X.Count > 0 Then
                AddXMLHeader(listXML_Lights_X)
                sPath_Temp = sPath_Library & "\" & sGUID_9 & "_Lights_X"
                bError = Not WriteTextFile_List(sPath_Temp & ".xml", listXML_Lights_X) OrElse Not CompileBGL(sPath_Temp & ".xml", fFSVer)
                If Not bError AndAlso sPath_ObjLibrary_Save <> "" Then SaveToScenery(sPath_Temp, fFSVer)
            End If

            IncProgressBar_1(1)

            If Not (bError Or bAbort) Then

                ' Textures go beside the libraries: a save folder ending in \scenery is replaced
                ' by its parent, so C:\X\scenery gives C:\X\texture.
                If sPath_ObjLibrary_Save.Trim.EndsWith("\scenery", StringComparison.OrdinalIgnoreCase) Then
                    nIndex = sPath_ObjLibrary_Save.LastIndexOf("\")
                    sPath_Scenery = sPath_ObjLibrary_Save.Substring(0, nIndex)
                Else
                    sPath_Scenery = sPath_ObjLibrary_Save
                End If
                sPath_Scenery = sPath_Scenery & "\texture"

                ' Copy the textures, both .bmp and .dds if appropriate to the scenery folder.  
                ' Effects: all textures; Bahr: textures and masks
                listTextures_Missing.Clear()
                ' The SimObject XML is completed first. The package then needs, in order, two
                ' program files copied, the SimObject XML written, the staged model folders copied
                ' and Sim.cfg written, and only then is its texture folder made.
                If bP3D Then
                    AddSimObjectXMLHeader()
                    sPath_Temp = sPath_P3D_Save & "\SimObjects\" & sProject_ID
                    CreateFolder(sPath_Temp, True)

                    If CopyFileToFolder(Application.StartupPath & "\LockheedMartin.Prepar3D.SimConnect.dll", sPath_P3D_Save, True) > 0 AndAlso _
                            CopyFileToFolder(Application.StartupPath & "\P3D Files\EVMEREX (SimObjects).exe", sPath_P3D_Save, True) > 0 AndAlso _
                            WriteTextFile_List(sPath_P3D_Save & "\XML\" & sProject_ID & ".xml", listXML_Lights_SO, 0) AndAlso _
                            CopyFolders(sPath_SimObjects, sPath_Temp, "", True, True) AndAlso _
                            WriteTextFile_List(sPath_Temp & "\Sim.cfg", listSimCfg) Then
                        bError = Not CreateFolder(sPath_Temp & "\texture", True)
                    Else
                        bError = True
                    End If
                End If

                If Not bError Then
                    ' Every base-model texture is copied: .bmp files when bFS9 is set or when no
                    ' matching .dds name is found, and all other extensions only when bFS9 is not
                    ' set. A failed copy is listed as missing, and bError reflects the last file
                    ' tried.
                    For Each sPath_File As String In My.Computer.FileSystem.GetFiles(sPath_BaseModels & "\Textures")
                        If Path.GetExtension(sPath_File).ToLower.Equals(".bmp") Then
                            If bFS9 OrElse Not FileExists(Path.GetFileName(sPath_File) & ".dds", False) Then
                                bError = (CopyFileToFolder(sPath_File, sPath_Scenery, True) <= 0)
                            End If
                        ElseIf Not bFS9 Then
                            bError = (CopyFileToFolder(sPath_File, sPath_Scenery, True) <= 0)
                        End If
                        If bError Then
                            listTextures_Missing.Add(sPath_File)
                        End If
                    Next
                End If
                ' mrDouble is whichever model reference the loop set last; when its light source
                ' is 4, the two Lights_Bahr textures are copied as well.
                If mrDouble.lightSource = 4 Then
                    sPath_Temp = Application.StartupPath & "\Textures\Lights_Bahr"
                    sPath_Texture = sPath_Temp & ".dds"
                    bError = (CopyFileToFolder(sPath_Texture, sPath_Scenery, False) <= 0)
                    If bError Then listTextures_Missing.Add(sPath_Texture)
                    sPath_Texture = sPath_Temp & "_LM.dds"
                    bError = (CopyFileToFolder(sPath_Texture, sPath_Scenery, False) <= 0)
                    If bError Then listTextures_Missing.Add(sPath_Texture)
                End If

            End If

        End If

        CloseProgressBar_1()
        ' Success shows a non-modal note, and the effects remark is added for light sources 2 and
        ' 3.
        If Not (bError Or bAbort) Then
            sError = FSControls_MakeFSVerString(fFSVer) & " light libraries created"
            If fLightSource = 2 Or fLightSource = 3 Then
                sError = sError & " and effects copied to the appropriate Flightsim ""Effects"" folder"
            End If
            sError = sError & "."
            If listTextures_Missing.Count > 0 Then sError = sError & " Remember To copy the textures later."

            MessageBox_NonModal.MsgBox_NonModal(sError, 0, 3000)

        ElseIf Not bAbort And listTextures_Missing.Count > 0 Then
            ' On failure the missing textures, if any, are listed; an abort shows nothing.
            sError = "The following textures were not found in the designated folder:" & vbCrLf
            For Each s As String In listTextures_Missing
                sError = sError & vbCrLf & s
            Next
            MsgBox(sError, MsgBoxStyle.Critical)
        End If

    End Sub

    ''' <summary>
    ''' Builds one base model file from a template .mdl and records it. With bConsolidate set and
    ''' either a bar strip or light type 3, the template is Surface.mdl instead of the light's base
    ''' model. For bP3D the templates are sought in sPath_BaseModels_P3D and then _FSX and adjusted
    ''' by MakeModel_X. Otherwise _FSX is tried (for bFSX below version 4) and then _FS9, and a
    ''' GetMdlFSVer result of 1 selects MakeModel_X while any other value selects MakeModel_9. Any
    ''' failure returns *.
    ''' </summary>
    Private Function MakeBaseModel(ByRef mr As ModelRef, ByRef listModelRef As List(Of ModelRef), ByVal iModelRef As Integer, ByVal bConsolidate As Boolean, ByVal bAttpt As Boolean) As String
        Dim image As Byte() = {}
        Dim image_9 As Byte() = {}
        Dim image_X As Byte() = {}
        Dim sBaseModel As String
        Dim sError As String = ""

        If bConsolidate And (IsBarStrip(mr.strip) Or mr.light.TypeNdx = 3) Then
            sBaseModel = "Surface"
        Else
            sBaseModel = mr.light.BaseModel
        End If
        sBaseModel = "\" & sBaseModel & ".mdl"

        ' Make the models
        If bP3D AndAlso (GetMdlFile(sPath_BaseModels_P3D & sBaseModel, image_9, False) > 0 OrElse GetMdlFile(sPath_BaseModels_FSX & sBaseModel, image_9, True) > 0) Then
            mr.fFSVer_Mdl = GetMdlFSVer(image_9)
            sError = MakeModel_X.AdjustBaseModel(mr, image_9, image, bConsolidate, bAttpt)
        ElseIf (bFSX AndAlso fFSVer < 4 AndAlso GetMdlFile(sPath_BaseModels_FSX & sBaseModel, image_9, False) > 0) OrElse GetMdlFile(sPath_BaseModels_FS9 & sBaseModel, image_9, True) > 0 Then
            mr.fFSVer_Mdl = GetMdlFSVer(image_9)
            If mr.fFSVer_Mdl = 1 Then
                sError = MakeModel_X.AdjustBaseModel(mr, image_9, image, bConsolidate, bAttpt)
            Else
                sError = MakeModel_9.AdjustBaseModel(mr, image_9, image, bConsolidate, bAttpt)
            End If
        Else
            sError = "*"
        End If

        If sError = "" Then
            If SaveMdlFile(sPath_Mdls & "\" & mr.name & ".mdl", image, True) Then
                ' Inserting at the index from the failed search keeps listModelRef sorted for
                ' later BinarySearch calls.
                listModelRef.Insert(iModelRef, mr)
                If Not MakeXML_Library(mr, False) Then
                    sError = "*"
                End If
            Else
                sError = "*"
            End If
        End If

        Return sError
    End Function

    ''' <summary>
    ''' Builds the light part of a model: MakeLight_Att_X with format 4 for bP3D, or for bFSX with
    ''' light source 4, and MakeLight_Att_9 with fFSVer otherwise. An empty image or a failed save
    ''' returns *; otherwise mr is inserted at iModelRef and its library entry is added.
    ''' </summary>
    Private Function MakeLightModel(ByRef mr As ModelRef, ByRef listModelRef As List(Of ModelRef), ByVal iModelRef As Integer) As String
        Dim image As Byte() = {}
        Dim image_9 As Byte() = {}
        Dim image_X As Byte() = {}
        Dim sBaseModel As String
        Dim sError As String = ""

        sBaseModel = "\" & mr.light.BaseModel & ".mdl"

        ' Make the lights
        If bP3D Or (bFSX And mr.lightSource = 4) Then
            sError = MakeLight_Att.MakeLight_Att_X(mr, image, 4)
        ElseIf Not bP3D Then
            sError = MakeLight_Att.MakeLight_Att_9(mr, image, fFSVer)
        End If

        If sError = "" Then
            If image.Length > 0 And SaveMdlFile(sPath_Mdls & "\" & mr.name & ".mdl", image, True) Then
                listModelRef.Insert(iModelRef, mr)
                If Not MakeXML_Library(mr, True) Then
                    sError = "*"
                End If
            Else
                sError = "*"
            End If
        End If

        Return sError
    End Function


    ''' <summary>
    ''' Builds one colored part model for light source 4, named by MakeBahrName from colorNdx on a
    ''' copy, so mr itself is untouched. It is made only if the search finds no match. A failed
    ''' build or save is skipped silently, and nothing is returned.
    ''' </summary>
    Private Sub MakeBahrLight(ByRef mr As ModelRef, ByRef listModelRef As List(Of ModelRef), ByVal colorNdx As Integer)
        Dim image As Byte() = {}
        Dim mrCopy As ModelRef = mr.DeepCopy
        Dim nLightModel As Integer

        MakeModels.MakeBahrName(mrCopy, colorNdx)
        nLightModel = listModelRef.BinarySearch(mrCopy, New Compare_ModelRef)

        If nLightModel < 0 Then
            mrCopy.guid = Guid.NewGuid
            MakeBahrLights.MakeBahrLight_X(mrCopy, image, colorNdx, fFSVer)

            If mrCopy.name <> "" And image.Length > 0 And SaveMdlFile(sPath_Mdls & "\" & mrCopy.name & ".mdl", image, True) Then
                listModelRef.Insert(-nLightModel - 1, mrCopy)
                MakeXML_Library(mrCopy, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps the SimObject XML list. The root element and an Airport element go first; the Airport
    ''' element carries the project ID, the reference-point latitude and longitude in invariant
    ''' culture, the PCL element and the operating hours. The closing root tag goes last. Sim.cfg
    ''' gets its General section at the top, and the fltsim counter returns to 0 for the next save.
    ''' </summary>
    Private Sub AddSimObjectXMLHeader()
        listXML_Lights_SO.Insert(0, "<EVMEREX>" & vbCrLf & _
                                    "  <Airport    ident=""" & sProject_ID & """    lat=""" & ARP_Lat.ToString("G", Globalization.CultureInfo.InvariantCulture) & """    lon=""" & _
                                    ARP_Lon.ToString("G", Globalization.CultureInfo.InvariantCulture) & """>" & vbCrLf & _
                                    "      " & GetPCL_P3D() & vbCrLf & _
                                    "      " & GetOperatingHours_P3D() & vbCrLf & _
                                    "  </Airport>" & vbCrLf)
        listXML_Lights_SO.Add("</EVMEREX>")
        listSimCfg.Insert(0, "[General]" & vbCrLf & "category=Viewer" & vbCrLf)
        nFltsim = 0
    End Sub

    Private Sub AddXMLHeader(ByRef listXML As List(Of String))
        ' This function should be called once the mdls list has been compiled, not before.

        If listXML.Count > 0 Then
            ' The header is one string holding several lines. Scenery entries are inserted at
            ' index 0, so adding the header after all entries keeps it first.
            listXML.Insert(0, "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf & "<FSData version=""9.0""" & vbCrLf & _
                    "  xmlns:xsi ='http://www.w3.org/2001/XMLSchema-instance'" & vbCrLf & _
                    "  xsi:noNamespaceSchemaLocation=""bglcomp.xsd"">" & vbCrLf)
            listXML.Add("</FSData>")
        End If
    End Sub


    ''' <summary>
    ''' Adds a ModelData line for a saved .mdl to one of the four lists, chosen by bLight and by
    ''' whether fFSVer_Mdl is 0. Format-0 models, or any model when bFS9 is set, are named with the
    ''' FS9 form of the GUID; others list only the source file, with the GUID in an XML comment. On
    ''' bP3D a controlled light becomes a SimObject instead. Returns False only when SaveSimObject
    ''' fails; a missing .mdl adds nothing but still returns True.
    ''' </summary>
    Private Function MakeXML_Library(ByRef mr As ModelRef, ByVal bLight As Boolean) As Boolean
        Dim sName As String
        Dim bSuccess As Boolean = True
        Dim listXML As List(Of String)

        sName = mr.name & ".mdl"

        If bLight Then
            If mr.fFSVer_Mdl = 0 Then
                listXML = listXML_Lights_9
            Else
                listXML = listXML_Lights_X
            End If
        Else
            If mr.fFSVer_Mdl = 0 Then
                listXML = listXML_Bases_9
            Else
                listXML = listXML_Bases_X
            End If
        End If

        ' Add the mdl to the appropriate library list, or save it as a SimObject.
        If FileExists(sPath_Mdls & "\" & sName, False) Then
            If bLight Then
                If bFS9 Or mr.fFSVer_Mdl = 0 Then
                    listXML.Add("  <ModelData name=""" & GuidToFS9Format(mr.guid.ToString) & """ sourceFile = ""Mdls\" & sName & """ />")
                Else
                    If bP3D And mr.needsControl Then
                        bSuccess = SaveSimObject(sPath_Mdls & "\" & sName, listSimCfg)
                    Else
                        listXML.Add("  <ModelData sourceFile=""Mdls\" & sName & """ />" & vbTab & "<!-- " & mr.guid.ToString & " -->")
                    End If
                End If
            Else
                If bFS9 Or mr.fFSVer_Mdl = 0 Then
                    listXML.Add("  <ModelData name=""" & GuidToFS9Format(mr.guid.ToString) & """ sourceFile=""Mdls\" & sName & """ />")
                Else
                    listXML.Add("  <ModelData sourceFile=""Mdls\" & sName & """ />" & vbTab & "<!-- " & mr.guid.ToString & " -->")
                End If
            End If
        End If

        Return bSuccess

    End Function

    ''' <summary>
    ''' Adds one SceneryObject for mr, placed at the strip's reference position when consolidated
    ''' and at the placement otherwise. On bP3D a controlled light goes to MakeXML_SimObjects
    ''' instead, with mr.p.Posn overwritten by that position. The parameter fFSVer hides the shared
    ''' field of the same name.
    ''' </summary>
    Private Sub MakeXML_Scenery(ByRef mr As ModelRef, ByVal bControl As Boolean, ByVal bLight As Boolean, ByVal bConsolidate As Boolean, ByVal fFSVer As Integer)
        Dim sXML As String
        Dim nComplexity As Integer
        Dim listXML As List(Of String)
        Dim sName As String
        Dim mdlPosn As Geography.LatLon

        If bConsolidate Then
            mdlPosn = mr.strip.RefPosn
        Else
            mdlPosn = mr.p.Posn
        End If

        If bP3D And bLight And mr.needsControl Then
            mr.p.Posn = mdlPosn
            MakeXML_SimObjects(mr)
        Else
            If bLight Then
                If mr.fFSVer_Mdl = 0 Then
                    listXML = listXML_Lights_9
                Else
                    listXML = listXML_Lights_X
                End If
            Else
                If mr.fFSVer_Mdl = 0 Then
                    listXML = listXML_Bases_9
                Else
                    listXML = listXML_Bases_X
                End If
            End If

            ' Now that we have the library text, make the XML scenery file.  This uses the mdl path and file, 
            ' lat, long, hdg info in the strip record
            sXML = "<SceneryObject" & vbCrLf & _
                   "  lat=""" & mdlPosn.Lat.ToString("G", Globalization.CultureInfo.InvariantCulture) & """" & vbCrLf & _
                   "  lon=""" & mdlPosn.Lon.ToString("G", Globalization.CultureInfo.InvariantCulture) & """" & vbCrLf & _
                   "  alt=""" & mr.p.Elev.ToString("G", Globalization.CultureInfo.InvariantCulture) & """" & vbCrLf & _
                   "  altitudeIsAgl=""" & ((mr.p.Flags And 8192) <> 0).ToString.ToUpper & """" & vbCrLf & _
                   "  pitch=""0.0""" & vbCrLf & _
                   "  bank=""0.0""" & vbCrLf & _
                   "  heading=""" & ((mr.p.Hdg + 360.0) Mod 360.0).ToString("G", Globalization.CultureInfo.InvariantCulture) & """" & vbCrLf & _
                   "  imageComplexity="""

            ' The heading above is normalised as (Hdg + 360) Mod 360, so -90 gives 270, and
            ' altitudeIsAgl comes from placement bit 8192 as TRUE or FALSE. Controls and lights
            ' always use complexity 1; others take bits 8 to 10 of the strip flags (&H300 gives
            ' 3), with 0 raised to 1, as the index into aComplexity.
            If bControl Or bLight Then
                nComplexity = 1
            Else
                nComplexity = (mr.strip.Flags And &H700) >> 8
                If nComplexity = 0 Then nComplexity = 1
            End If
            sXML = sXML & aComplexity(nComplexity) & """>" & vbCrLf

            sName = mr.guid.ToString
            ' Format-0 or bFS9 objects use the FS9 form of the GUID. Others use the braced GUID
            ' plus the NoAutogenSuppression and NoCrash tags, and NoShadow when Kill Shadows is
            ' checked.
            If bFS9 Or mr.fFSVer_Mdl = 0 Then
                sName = GuidToFS9Format(sName)
            Else
                sName = "{" & sName & "}"
                sXML = sXML & "  <NoAutogenSuppression/>" & vbCrLf & "  <NoCrash/>" & vbCrLf
                If chkKillShadows.Checked Then sXML = sXML & "  <NoShadow/>" & vbCrLf
            End If

            sXML = sXML & "  <LibraryObject name=""" & sName & """ scale=""1.0"" />" & vbCrLf & _
                    "</SceneryObject>"

            ' Entries are inserted at the front, so each list holds its scenery objects in reverse
            ' creation order, ahead of its ModelData lines.
            listXML.Insert(0, sXML)
        End If

    End Sub

    ''' <summary>
    ''' Copies a compiled library to the save folder under the same file name. When bFS9 is not set
    ''' and the name ends in _FS9, the text " (For &lt;version string&gt;)" is added before .bgl.
    ''' Identical source and target paths copy nothing and return True; otherwise the result is
    ''' whether CopyFile returned a value above 0.
    ''' </summary>
    Private Function SaveToScenery(ByVal sPath_Library As String, ByVal fFSVer As Integer) As Boolean

        Dim sTemp As String

        If Not bFS9 And sPath_Library.EndsWith("_FS9") Then
            sTemp = " (For " & FSVersion.FSControls_MakeFSVerString(fFSVer) & ")"
        Else
            sTemp = ""
        End If
        sPath_Library = sPath_Library & ".bgl"
        ' E.g. "...\Lights\FSX\EVMEREX_KXYZ_Bases_X" is copied as EVMEREX_KXYZ_Bases_X.bgl into the save
        ' folder. When source and target are the same path, nothing is copied and the result is
        ' True.
        sTemp = sPath_ObjLibrary_Save & "\" & Path.GetFileNameWithoutExtension(sPath_Library) & sTemp & ".bgl"
        If Not sTemp.Equals(sPath_Library) Then
            Return (CopyFile(sPath_Library, sTemp, True) > 0)
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Stages one light model as a SimObject: the folder Model.&lt;name&gt; under sPath_SimObjects
    ''' holds the .mdl and a model.cfg naming it, and a fltsim section is appended to the Sim.cfg
    ''' lines. For example, model Lamp with nFltsim 2 adds [fltsim.2] titled &lt;project&gt;_Lamp,
    ''' and nFltsim becomes 3. If the copy or the write fails, it adds no section and returns False.
    ''' </summary>
    Private Function SaveSimObject(ByVal sPath_Mdl As String, ByVal listSimCfg As List(Of String)) As Boolean
        ' Return True if written OK

        Dim bError As Boolean = False
        Dim sPath_Temp As String
        Dim sMdlName As String
        Dim sText As String

        sMdlName = Path.GetFileNameWithoutExtension(sPath_Mdl)
        sPath_Temp = sPath_SimObjects & "\Model." & sMdlName
        CreateFolder(sPath_Temp, True)
        If CopyFileToFolder(sPath_Mdl, sPath_Temp, True) > 0 Then
            sPath_Temp = sPath_Temp & "\model.cfg"
            sText = "[models]" & vbCrLf & "normal=" & sMdlName
            bError = Not WriteTextFile(sPath_Temp, sText)
        Else
            bError = True
        End If
        If Not bError Then
            listSimCfg.Add("[fltsim." & nFltsim.ToString & "]" & vbCrLf & _
                           "  title=" & sProject_ID & "_" & sMdlName & vbCrLf & _
                           "  model=" & sMdlName & vbCrLf & _
                           "  texture=")
            nFltsim += 1
        End If
        Return Not bError

    End Function

    ''' <summary>
    ''' Builds the PCL element for the SimObject XML. The trigger is kept only if it is one of the
    ''' five listed names; any other non-empty trigger shows a message and an empty trigger is
    ''' written. A trailing h is stripped from the shared sPCL_Value itself, and commas become
    ''' periods, so 118,5 is written as 118.5.
    ''' </summary>
    Friend Function GetPCL_P3D() As String
        Dim sTrigger As String = ""

        If sPCL_Trigger <> "" AndAlso _
           ((sPCL_Trigger.Equals("ADF Frequency") OrElse _
             sPCL_Trigger.Equals("COMM Frequency") OrElse _
             sPCL_Trigger.Equals("NAV1 Frequency") OrElse _
             sPCL_Trigger.Equals("NAV2 Frequency")) _
              OrElse _
               sPCL_Trigger.Equals("Transponder Code")) Then
            sTrigger = sPCL_Trigger
        ElseIf sPCL_Trigger <> "" Then
            MsgBox("The PCL Trigger for P3D must be a radio device.  PCL will not be enabled")
        End If

        If sPCL_Value.EndsWith("h", StringComparison.OrdinalIgnoreCase) Then sPCL_Value = sPCL_Value.Substring(0, sPCL_Value.Length - 1)

        Return "<PCL Trigger=""" & sTrigger & """ Tune=""" & sPCL_Value.Replace(",", ".") & """ AutoOff=""" & nPCL_AutoOff.ToString & """/>"


    End Function

    ''' <summary>
    ''' A 24-hour airport writes the fixed values 0000 and 2359; otherwise the stored nAirport_Opens
    ''' and nAirport_Closes are written as plain integers.
    ''' </summary>
    Friend Function GetOperatingHours_P3D() As String
        Dim sXML As String
        sXML = "<OperatingHours"

        If bAirport_24Hr Then
            sXML = sXML & " Opens=""0000"" Closes=""2359""/>"
        Else
            sXML = sXML & " Opens=""" & nAirport_Opens.ToString & """ Closes=""" & nAirport_Closes.ToString & """/>"
        End If

        Return sXML

    End Function


End Class
End Namespace
