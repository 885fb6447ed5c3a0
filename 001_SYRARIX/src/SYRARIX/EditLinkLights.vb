Namespace SYRARIX
Public Class EditLinkLights

    ''' <summary>
    ''' Shared, cleared at the start of each call of Open and Or'ed when an edit is saved.
    ''' </summary>
    Shared bReturn As Boolean = False

    Friend Function Open() As Boolean
        bReturn = False
        Dim frmLights As New EditLinkLights
        ' A form shown with ShowDialog is not disposed on close, hence the explicit Dispose.
        frmLights.ShowDialog()
        frmLights.Dispose()
        frmLights = Nothing
        Return bReturn
    End Function

    Private Sub Form_Load(sender As Object, _
                          e As System.EventArgs) _
                      Handles Me.Load

        Me.Text = "Link Lighting"

        ' scan through the link segments to discover the current status of the ground lights
        Dim iflags As Integer = 0
        Dim seg As Definitions.Segment
        For i = 0 To listSurfaces(iSurface_Selected).Segments.Count - 1
            seg = listSurfaces(iSurface_Selected).Segments(i)
            If (seg.Flags And 8) <> 0 Then
                ' A box starts ticked if any flagged link of the surface has that light, so a mix
                ' of links shows as lit.
                iflags = iflags Or (listTwyLinks(seg.Index).Flags And 7) ' left or center or right
            End If
        Next
        ' Setting Checked here raises CheckedChanged, which sets bChanges, so the flag has to be
        ' cleared after these three lines.
        chkLights_L.Checked = (iflags And 1) <> 0
        chkLights_C.Checked = (iflags And 2) <> 0
        chkLights_R.Checked = (iflags And 4) <> 0

        ' reset the changes flag
        bChanges = False

        ' enable or disable user options on the basis of current state
        ConfigureDialog(False)
        EnableControls()

    End Sub

    ' prevent closing while there are unsaved changes unless the user agrees
    Private Sub Form_Closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not OkToClose()
    End Sub

    ' Returns True if there are no unsaved changes or the user says it's OK to leave the dialog
    Friend Function OkToClose() As Boolean
        If Not bChanges Then Return True
        Return MsgBox("You have unsaved changes. Close anyway?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok
    End Function

    Private Sub ConfigureDialog(bResized As Boolean)

        Dim ity As Integer = Me.FontHeight * 3

        ' configure the checkbox group
        Dim pt = ShowCheckBoxes({chkLights_L, chkLights_C, chkLights_R}, Me.FontHeight * 2, ity, 1, Me.FontHeight * 2, 0, False)

        ' set width of the form and center buttons accordingly
        Dim itx = pt.X + Me.FontHeight * 2
        ' With FontHeight 13 the button sits 65 \ 2 = 32 pixels below the checkboxes.
        ity = ity + Me.FontHeight * 5 \ 2
        btnGo.Location = New Point((itx - btnGo.Width) \ 2, ity)
        Me.ClientSize = New Size(itx, ity + btnGo.Height + Me.FontHeight)

        ' center the instructions
        ity = Me.FontHeight
        lblInstruct.Location = New Point((itx - lblInstruct.Width) \ 2, ity)

    End Sub

    Private Sub EnableControls()
    End Sub

    ' mark link lighting as changed
    Private Sub chkLights_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLights_L.CheckedChanged, chkLights_C.CheckedChanged, chkLights_R.CheckedChanged
        bChanges = True
    End Sub

    ' save any changes and close the dialog
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click

        ' set the result flag for the caller if any editing was carried out
        bReturn = bReturn Or bChanges

        ' enumerate through link segments
        Dim seg As Definitions.Segment
        For i = 0 To listSurfaces(iSurface_Selected).Segments.Count - 1
            seg = listSurfaces(iSurface_Selected).Segments(i)
            ' CInt(True) is -1, so each mask keeps just its own bit; with left and right ticked
            ' this gives 1 Or 0 Or 4 = 5. Only bits 0 to 2 of each link are replaced.
            If (seg.Flags And 8) <> 0 Then

                ' clear any existing light selection
                ' set or reset individual left, centre and right lights
                listTwyLinks(seg.Index).Flags = (listTwyLinks(seg.Index).Flags And Not 7) Or ((CInt(chkLights_L.Checked) And 1) Or (CInt(chkLights_C.Checked) And 2) Or (CInt(chkLights_R.Checked) And 4))
            End If
        Next

        bChanges = False 'stop an 'unsaved changes' prompt on closing
        Me.Close()

    End Sub

End Class
End Namespace
