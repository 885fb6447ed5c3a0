Option Strict Off

Namespace SYRARIX
Partial Public Class MainPanel

    ''' <summary>
    ''' The slew button last pressed. tmrSlew repeats its step while the mouse button stays down.
    ''' </summary>
    Private btnSlew_Held As Button

#Region "User aircraft: slew"

    Private Sub btnSlew_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSlewN.MouseDown, btnSlewS.MouseDown, btnSlewE.MouseDown, btnSlewW.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        btnSlew_Held = CType(sender, Button)
        SlewUserAC()
        tmrSlew.Start()
    End Sub

    Private Sub tmrSlew_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' The step repeats only while the button is held.
        If Control.MouseButtons = Windows.Forms.MouseButtons.Left And Not IsNothing(btnSlew_Held) Then
            SlewUserAC()
        Else
            tmrSlew.Stop()
            btnSlew_Held = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Moves the user aircraft one step of nSlewDistInc meters towards the held button's direction,
    ''' taken from north or, with bSlewMode_Hdg, from the aircraft's heading.
    ''' </summary>
    Private Sub SlewUserAC()
        Dim nLat, nLon, nHdg As Double

        If Not bConnected Then Exit Sub

        If btnSlew_Held Is btnSlewE Then
            nHdg = 90.0
        ElseIf btnSlew_Held Is btnSlewS Then
            nHdg = 180.0
        ElseIf btnSlew_Held Is btnSlewW Then
            nHdg = 270.0
        Else
            nHdg = 0.0
        End If
        If bSlewMode_Hdg Then nHdg += nSim_Hdg

        PositionFromDistAndHeading(nSim_Lat, nSim_Lon, nSlewDistInc, nHdg, nLat, nLon)
        SetUserACPosn(nLat, nLon, nSim_Hdg, nSim_Alt, False, False)
        ' -1 pauses only when bPauseAfterSlew is set.
        PauseUserAC(-1)
    End Sub

    Private Sub rbSlew_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbSlew_Fast.CheckedChanged, rbSlew_Medium.CheckedChanged, rbSlew_Slow.CheckedChanged, rbSlew_Nudge.CheckedChanged
        If Not CType(sender, RadioButton).Checked Then Exit Sub

        If sender Is rbSlew_Fast Then
            nSlewDistInc = SLEW_FAST
        ElseIf sender Is rbSlew_Medium Then
            nSlewDistInc = SLEW_MEDIUM
        ElseIf sender Is rbSlew_Slow Then
            nSlewDistInc = SLEW_SLOW
        Else
            nSlewDistInc = SLEW_NUDGE
        End If
    End Sub

    Private Sub rbHdgRef_AC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbHdgRef_AC.Click
        bSlewMode_Hdg = True
    End Sub

    Private Sub rbHdgRef_Cardinal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbHdgRef_Cardinal.Click
        bSlewMode_Hdg = False
    End Sub

    Private Sub chkNoPauseAfterSlew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoPauseAfterSlew.Click
        bPauseAfterSlew = Not chkNoPauseAfterSlew.Checked
    End Sub

    Private Sub mnuOptions_RepositionAC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOptions_RepositionAC.Click
        bPosnACatStartup = mnuOptions_RepositionAC.Checked
    End Sub

#End Region

    ''' <summary>
    ''' SimConnect posts WM_USER_SIMCONNECT when data is waiting; ReceiveMessage then raises its events.
    ''' </summary>
    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_USER_SIMCONNECT Then
            MessageForSimconnect()
        Else
            MyBase.DefWndProc(m)
        End If
    End Sub

End Class
End Namespace
