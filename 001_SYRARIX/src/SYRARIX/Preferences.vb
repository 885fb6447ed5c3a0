Namespace SYRARIX
''' <summary>
''' Options → Display Formats/Units: the position format (sUnits_Posn) and the feet/metres choice
''' for elevations and distances. The choice is saved in EVMEREX.ini by SaveSystemINI and, as
''' "dimensions are metric", in the project's ini by SaveProjectINI.
''' </summary>
Public Class Preferences

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Set elevation (bElev) or distance units to feet (bFeet) or metres.
    '           k2M_ is the factor from the displayed unit to metres.
    '           bRedisplay: refresh the main window's readouts now.
    ' CALLED BY: InitializeSystem, GetProjectINI, the Place forms, btnGo_Click
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Shared Sub SetUnits(ByVal bElev As Boolean, ByVal bFeet As Boolean, ByVal bRedisplay As Boolean)
        If bElev Then
            k2M_Elev = If(bFeet, FT2M, 1.0)
            sUnits_Elev = If(bFeet, "Ft", "M")
        Else
            k2M_Dist = If(bFeet, FT2M, 1.0)
            sUnits_Dist = If(bFeet, "Ft", "M")
            sFormat_Dist = If(bFeet, FORMAT_FT, FORMAT)
        End If
        If bRedisplay Then
            My.Forms.MainPanel.DisplayArea()
            My.Forms.MainPanel.CursorPos()
            My.Forms.MainPanel.lblGroundElev_Units.Text = "   " & sUnits_Elev & "."
        End If
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "Display Formats/Units"
        ' FormatPos takes "R", "D" and "DM"; anything else gives degrees, minutes and seconds.
        If sUnits_Posn = "R" Then
            rbPosn_R.Checked = True
        ElseIf sUnits_Posn = "D" Then
            rbPosn_D.Checked = True
        ElseIf sUnits_Posn = "DM" Then
            rbPosn_DM.Checked = True
        Else
            rbPosn_DMS.Checked = True
        End If
        rbElev_Ft.Checked = (k2M_Elev <> 1)
        rbElev_M.Checked = (k2M_Elev = 1)
        rbDist_Ft.Checked = (k2M_Dist <> 1)
        rbDist_M.Checked = (k2M_Dist = 1)
    End Sub

    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If rbPosn_R.Checked Then
            sUnits_Posn = "R"
        ElseIf rbPosn_D.Checked Then
            sUnits_Posn = "D"
        ElseIf rbPosn_DM.Checked Then
            sUnits_Posn = "DM"
        Else
            sUnits_Posn = "DMS"
        End If
        SetUnits(True, rbElev_Ft.Checked, False)
        SetUnits(False, rbDist_Ft.Checked, True)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
