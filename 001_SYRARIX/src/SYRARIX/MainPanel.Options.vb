Namespace SYRARIX
Partial Public Class MainPanel

#Region "Options menu"
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  The menu shows the current values; the update options can also be turned off
    '           by the update check itself (Download.vb).
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub Options_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions.DropDownOpening
        ' Each opening copies the stored values into the menu, so a box shows the value kept after
        ' SetPixels refused an entry and both update ticks show any change made by the update
        ' check.
        mnuOptions_Tooltips.Checked = bTooltips
        tbSelectBdr.Text = nSelectBdr.ToString
        tbBreakout.Text = nMouseBreakout.ToString
        mnuOptions_Updates_GenRelease.Checked = bGenReleaseUpdates
        mnuOptions_Updates_Development.Checked = bDevelopmentUpdates
    End Sub

    ' Help text beside a menu item, only while tooltips are on
    Private Sub ShowMenuHelp(ByVal item As ToolStripItem, ByVal sHelp As String)
        ' Without an Owner the item has not been placed in a strip yet, and its Bounds give no
        ' screen position, so no help is shown.
        If Not bTooltips OrElse item.Owner Is Nothing Then Exit Sub
        ' Bounds are relative to the owning strip, so the point 20 px right of the item's left
        ' edge and 2 px below it goes to screen and then to this form's client coordinates; tt
        ' shows the text there for 5000 ms.
        tt.Show(sHelp, Me, PointToClient(item.Owner.PointToScreen(New Point(item.Bounds.Left + 20, item.Bounds.Bottom + 2))), 5000)
    End Sub

    Private Sub mnuOptions_Formats_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Formats.Click
        ' The dialog is modal. A form shown with ShowDialog is not disposed when it closes, hence
        ' the Dispose once it returns.
        Dim frm As New Preferences
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub
    Private Sub mnuOptions_Formats_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Formats.MouseEnter
        ShowMenuHelp(mnuOptions_Formats, "Position format (radians, degrees, deg/min, deg/min/sec) and feet or metres for elevations and distances")
    End Sub

    Private Sub mnuOptions_Tooltips_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Tooltips.Click
        ' The flag follows the item's Checked state after the click, and tt.Active switches all of
        ' tt's tooltips, not only the menu help texts.
        bTooltips = mnuOptions_Tooltips.Checked
        tt.Active = bTooltips
    End Sub
    Private Sub mnuOptions_Tooltips_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Tooltips.MouseEnter
        ShowMenuHelp(mnuOptions_Tooltips, "Show or hide these help texts")
    End Sub

    Private Sub mnuOptions_Select_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Select.MouseEnter
        ShowMenuHelp(mnuOptions_Select, "How near (pixels) the cursor must be to an edge or light to select it.  Enter a whole number.")
    End Sub
    Private Sub tbSelectBdr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSelectBdr.KeyDown
        ' Enter applies the value at once. The LostFocus or closing handler that follows then
        ' finds the text unchanged and does nothing.
        If e.KeyCode = Keys.Enter Then SetPixels(tbSelectBdr, nSelectBdr)
    End Sub
    ' Mono gives a text box in a menu neither Enter's KeyDown nor LostFocus: there the closing submenu applies the value
    Private Sub tbSelectBdr_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbSelectBdr.LostFocus, mnuOptions_Select.DropDownClosed
        ' Closing the submenu also comes here, so a typed value is applied even when it was never
        ' confirmed with Enter.
        SetPixels(tbSelectBdr, nSelectBdr)
    End Sub

    Private Sub mnuOptions_Breakout_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Breakout.MouseEnter
        ShowMenuHelp(mnuOptions_Breakout, "How far (pixels) the mouse must move with a button down before a drag starts.  Enter a whole number.")
    End Sub
    Private Sub tbBreakout_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbBreakout.KeyDown
        If e.KeyCode = Keys.Enter Then SetPixels(tbBreakout, nMouseBreakout)
    End Sub
    Private Sub tbBreakout_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbBreakout.LostFocus, mnuOptions_Breakout.DropDownClosed
        SetPixels(tbBreakout, nMouseBreakout)
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  A positive whole number of pixels is taken; anything else is refused and
    '           the box shows the value kept.
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub SetPixels(ByVal tb As ToolStripTextBox, ByRef nPixels As Integer)
        Dim nValue As Integer
        ' Unchanged text returns at once, so the KeyDown, LostFocus and DropDownClosed calls that
        ' one edit can set off apply or refuse it only once; with nPixels 5 and text "5" nothing
        ' happens.
        If tb.Text = nPixels.ToString Then Exit Sub
        ' For example "12" is taken as 12, while "0", "-3", "2.5", "abc" and "" all fail and put
        ' the kept value back in the box.
        If Integer.TryParse(tb.Text, nValue) AndAlso nValue > 0 Then
            nPixels = nValue
        Else
            ' The kept value goes back first: the message takes the focus and LostFocus comes here again
            tb.Text = nPixels.ToString
            MsgBox("Enter a whole number of pixels greater than 0")
        End If
    End Sub

    Private Sub mnuOptions_TaxiwayLighting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_TaxiwayLighting.Click
        TwyLighting.Open()
    End Sub

    Private Sub mnuOptions_RepositionAC_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_RepositionAC.MouseEnter
        ShowMenuHelp(mnuOptions_RepositionAC, "Move the simulator's aircraft to the airport when the project data is loaded")
    End Sub

    Private Sub mnuOptions_Updates_GenRelease_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Updates_GenRelease.Click
        ' Only the stored flag changes here; no check for updates runs from this handler.
        bGenReleaseUpdates = mnuOptions_Updates_GenRelease.Checked
    End Sub
    Private Sub mnuOptions_Updates_GenRelease_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Updates_GenRelease.MouseEnter
        ShowMenuHelp(mnuOptions_Updates_GenRelease, "At start, check the " & APP_NAME & " server for a newer general release")
    End Sub
    Private Sub mnuOptions_Updates_Development_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_Updates_Development.Click
        ' The same flag also decides whether Help, Check for Update looks for development
        ' releases.
        bDevelopmentUpdates = mnuOptions_Updates_Development.Checked
    End Sub
#End Region

#Region "Help menu"
    Private Sub mnuHelp_About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp_About.Click
        MsgBox(APP_NAME & vbCrLf & "Version " & APP_VERSION, MsgBoxStyle.Information, "About " & APP_NAME)
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  The user manual, from the program's folder, in the system's viewer
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub mnuHelp_Manual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp_Manual.Click
        ' The manual is looked for only in the program's own folder, under a name built from
        ' APP_NAME.
        Dim sPath As String = Application.StartupPath & "\" & APP_NAME & " User Manual.pdf"
        Try
            ' Given a document path, Process.Start opens it with the viewer the system associates
            ' with .pdf files; a missing file or viewer throws, and the message then shows the
            ' path tried with the error text.
            Process.Start(sPath)
        Catch ex As Exception
            MsgBox("Unable to open """ & sPath & """" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ' General releases are always looked for; development releases when that option is on
    Private Sub mnuHelp_CheckForUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp_CheckForUpdate.Click
        ' Nothing happens unless IsDownloadReady returns True, and the last argument passes the
        ' current development-updates option to CheckForUpdate.
        If IsDownloadReady() Then CheckForUpdate(False, True, True, bDevelopmentUpdates)
    End Sub
#End Region

End Class
End Namespace
