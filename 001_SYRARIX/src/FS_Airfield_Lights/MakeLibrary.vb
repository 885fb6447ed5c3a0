Imports System.IO

Namespace FS_Airfield_Lights
Public Class MakeLibrary

#Region " Declarations "

    ''' <summary>
    ''' The one open instance. Open creates it and Form_Closing clears it, so at most one dialog
    ''' exists at a time.
    ''' </summary>
    Private Shared frmMakeLibrary As MakeLibrary = Nothing

    ''' <summary>
    ''' Shared polling timer; its Tick runs SynchronizeLBs every 100 ms while the form is open.
    ''' </summary>
    Private Shared tmrSynchronize As New System.Windows.Forms.Timer()

    ''' <summary>
    ''' Save folder of the selected version. An empty value makes SaveLibrary skip every
    ''' SaveToScenery copy and send textures under Common.sPath_Library.
    ''' </summary>
    Private sPath_Scenery_Save As String

    ''' <summary>
    ''' Version flag from Common.MakeFSVerFlag. SaveLibrary compares it with 0 and 3 to choose .dds
    ''' or .bmp textures.
    ''' </summary>
    Private fTargetFSVer As Integer

    ''' <summary>
    ''' Widest measured light name, never below 100. FillLBs sets it and ConfigureDialog uses it as
    ''' the floor for list width.
    ''' </summary>
    Private lbMinWidth As Integer

    ''' <summary>
    ''' Each flag stays True until FillLBs adds a real (non-blank) name to the matching list;
    ''' EnableControls keeps an empty list disabled.
    ''' </summary>
    Private bNoItems_FS9 As Boolean
    Private bNoItems_FSX As Boolean
    Private bNoItems_PV2 As Boolean

    ''' <summary>
    ''' Top row from the last SynchronizeLBs tick, used to find which list the user has just
    ''' scrolled.
    ''' </summary>
    Private iTopIndex As Integer

#End Region

#Region " Initialization "

    ''' <summary>
    ''' Creates and shows the dialog on the first call; later calls only raise the open one.
    ''' </summary>
    Friend Shared Sub Open()

        If frmMakeLibrary Is Nothing Then
            frmMakeLibrary = New MakeLibrary()
            frmMakeLibrary.Show()
        Else
            frmMakeLibrary.BringToFront()
        End If

    End Sub

    ''' <summary>
    ''' Closing runs Form_Closing, which resets frmMakeLibrary so the next Open builds a new form.
    ''' </summary>
    Friend Shared Sub CloseDialog()

        If frmMakeLibrary IsNot Nothing Then
            frmMakeLibrary.Close()
        End If

    End Sub

    ''' <summary>
    ''' Order matters here: the lists must be filled before check-all and before ConfigureDialog
    ''' reads lbMinWidth, and a radio must be checked before EnableControls reads the radio states.
    ''' </summary>
    Private Sub MakeLibrary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = "Airfield Lights Toolkit - Make Object Library"

        bNoItems_FS9 = True
        bNoItems_FSX = True
        bNoItems_PV2 = True

        ' All three no-items flags are set True just above, so a list stays disabled if FillLBs
        ' adds no real name to it.
        Call FillLBs()
        ' Passing btnCheckAll_FS9 as sender makes the shared handler check every non-blank row of
        ' the FS9 list at start-up.
        Call btnCheckAll_FSX_Click(btnCheckAll_FS9, Nothing)

        ' Nothing here sets fTargetFSVer before Load, so a new form takes this first branch and
        ' starts with FSX selected. Checking a radio raises Version_CheckedChanged, which sets
        ' fTargetFSVer and sPath_Scenery_Save.
        If fTargetFSVer = 0 Then
            rbSave_FSX.Checked = True ' default for FS9, since it is not enabled
        ElseIf fTargetFSVer = 1 Then
            rbSave_PV2.Checked = True ' default for prepar3d v1, since it is not enabled
        ElseIf fTargetFSVer = 2 Then
            rbSave_PV2.Checked = True ' default for prepar3d v2, since it is not enabled
        Else
            rbSave_PV2.Checked = True
        End If

        ' The handler is removed again in Form_Closing. The timer is Shared, so leaving it
        ' attached would keep a closed form's method on it.
        AddHandler tmrSynchronize.Tick, AddressOf SynchronizeLBs
        tmrSynchronize.Interval = 100
        tmrSynchronize.Start()

        iTopIndex = 0

        ' Runs after the radio choice so list and Go-button states match the selected version.
        Call EnableControls()

        ' Lays out the controls once up front; after this, Form_Resize calls it again on every
        ' resize.
        Call ConfigureDialog()

    End Sub

#End Region

#Region " Disposal "

    ''' <summary>
    ''' Runs on each activation, so paths changed in Common while the dialog was in the background
    ''' show up again, and the enabled states are then refreshed.
    ''' </summary>
    Private Sub Form_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        tbPath_Folder_Save_FS9.Text = Common.sPath_Scenery_Save_FS9
        tbPath_Folder_Save_FSX.Text = Common.sPath_Scenery_Save_FSX
        tbPath_Folder_Save_P3D.Text = Common.sPath_Scenery_Save_P3D
        tbPath_Folder_Save_PV2.Text = Common.sPath_Scenery_Save_PV2

        Call EnableControls()

    End Sub

    ''' <summary>
    ''' Cleanup for the singleton: detach and stop the timer, then dispose the form and clear the
    ''' shared reference so Open creates a fresh instance.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing

        ' Detaching first means no Tick can reach SynchronizeLBs while the controls are being
        ' disposed.
        RemoveHandler tmrSynchronize.Tick, AddressOf SynchronizeLBs
        tmrSynchronize.Stop()
        tmrSynchronize.Dispose()

        frmMakeLibrary.Dispose()
        frmMakeLibrary = Nothing

    End Sub

#End Region

#Region "Form Layout"

    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Call ConfigureDialog()
    End Sub

    ''' <summary>
    ''' Positions every control from the client size and font height, working from the bottom of the
    ''' form upward, then stretches the three lists down to the check-all buttons. Example with
    ''' nFontHeight 13: nMargin is 26, the lists start at y 39, and their labels sit 19 higher at y
    ''' 20.
    ''' </summary>
    Private Sub ConfigureDialog()

        Dim nFontHeight As Integer
        Dim nMaxLBWidth As Integer
        Dim nMinFormWidth As Integer
        Dim nMargin As Integer
        Dim nTop As Integer
        Dim nLeft As Integer
        Dim nLeft_Select As Integer
        Dim nWidth As Integer

        nFontHeight = Me.FontHeight
        ' The margin is two font heights, so the layout scales with the dialog font.
        nMargin = nFontHeight + nFontHeight
        ' Example: a client width of 700 with nMargin 26 gives (700 - 104) \ 3 = 198 pixels per
        ' list.
        lbModels_FS9.Width = ((Me.ClientSize.Width - nMargin * 4) \ 3) ' 3 listboxes with 4 margins
        ' A list narrower than lbMinWidth + 25 falls back to lbMinWidth, so every name measured in
        ' FillLBs still fits.
        If lbModels_FS9.Width < lbMinWidth + 25 Then
            lbModels_FS9.Width = lbMinWidth
        End If
        lbModels_FSX.Width = lbModels_FS9.Width
        lbModels_PV2.Width = lbModels_FS9.Width
        nMaxLBWidth = lbMinWidth + 25
        ' The form must fit four margins and three lists of lbMinWidth + 25; with lbMinWidth 100
        ' that is 104 + 375 = 479 pixels.
        nMinFormWidth = nMargin + nMargin + nMargin + nMargin + nMaxLBWidth + nMaxLBWidth + nMaxLBWidth

        ' Widening the client area here raises Resize again, so ConfigureDialog runs again with
        ' the new width.
        If Me.ClientSize.Width < nMinFormWidth Then
            Me.ClientSize = New Size(nMinFormWidth, Me.ClientSize.Height)
        End If

        'top row
        nTop = nFontHeight * 3
        ' The With block only scopes the statements inside; each inner line names its control
        ' explicitly.
        With lbModels_FS9
            .Location = New Point(nMargin, nTop)
            With lbModels_FSX
                .Location = New Point(lbModels_FS9.Location.X + lbModels_FS9.Width + nMargin, nTop)
            End With
            With lbModels_PV2
                .Location = New Point(lbModels_FSX.Location.X + lbModels_FSX.Width + nMargin, nTop)
            End With
            nTop = nTop - (nFontHeight + nFontHeight \ 2)
            With lblFS9
                .Location = New Point(lbModels_FS9.Location.X + (lbModels_FS9.Width - lblFS9.Width) \ 2, nTop)
            End With
            With lblFSX
                .Location = New Point(lbModels_FSX.Location.X + (lbModels_FSX.Width - lblFSX.Width) \ 2, nTop)
            End With
            With lblPV2
                .Location = New Point(lbModels_PV2.Location.X + (lbModels_PV2.Width - lblPV2.Width) \ 2, nTop)
            End With

            ' The Go button is centred half a margin above the bottom edge, and every later row is
            ' placed above it.
            nTop = Me.ClientSize.Height - nMargin \ 2 - btnGo.Height
            With btnGo
                .Location = New Point((Me.ClientSize.Width - btnGo.Width) \ 2, nTop)
            End With

            ' The group box width follows the widest radio button. The path text boxes fill the
            ' space between the group box and the browse buttons on the right.
            gbSave.Width = rbSave_PV2.Width + nMargin \ 2 ' set width based on width of rb's
            nLeft = nMargin + gbSave.Width + nMargin \ 2
            nLeft_Select = Me.ClientSize.Width - nMargin - btnSelect_Folder_Save_FS9.Width
            nWidth = nLeft_Select - nLeft - nMargin \ 2

            ' The path rows go upward in steps of two font heights: PV2, then P3D, FSX and FS9.
            ' The first radio positions here only help place the rows; they are moved again below.
            nTop = nTop - nFontHeight * 3
            With rbSave_PV2
                .Location = New Point(gbSave.Width - nMargin - 4 - rbSave_FS9.Width, nTop + 2)
            End With
            With tbPath_Folder_Save_PV2
                .Location = New Point(nLeft, nTop)
                .Width = nWidth
            End With
            With btnSelect_Folder_Save_PV2
                .Location = New Point(nLeft_Select, nTop - 2)
            End With

            nTop = nTop - (nFontHeight + nFontHeight)
            With rbSave_P3D
                .Location = New Point(gbSave.Width - nMargin - 4 - rbSave_FS9.Width, nTop + 2)
            End With
            With tbPath_Folder_Save_P3D
                .Location = New Point(nLeft, nTop)
                .Width = nWidth
            End With
            With btnSelect_Folder_Save_P3D
                .Location = New Point(nLeft_Select, nTop - 2)
            End With

            nTop = nTop - (nFontHeight + nFontHeight)
            With rbSave_FSX
                .Location = New Point(gbSave.Width - nMargin - 4 - rbSave_FS9.Width, nTop + 2)
            End With
            With tbPath_Folder_Save_FSX
                .Location = New Point(nLeft, nTop)
                .Width = nWidth
            End With
            With btnSelect_Folder_Save_FSX
                .Location = New Point(nLeft_Select, nTop - 2)
            End With

            nTop = nTop - (nFontHeight + nFontHeight)
            With rbSave_FS9
                .Location = New Point(gbSave.Width - nMargin - 4 - rbSave_FS9.Width, nTop + 2)
            End With
            With tbPath_Folder_Save_FS9
                .Location = New Point(nLeft, nTop)
                .Width = nWidth
            End With
            With btnSelect_Folder_Save_FS9
                .Location = New Point(nLeft_Select, nTop - 2)
            End With
            With lblPath_Save_Folders
                .Location = New Point(nLeft + (nWidth - lblPath_Save_Folders.Width) \ 2, nTop - nFontHeight - (nFontHeight \ 2))
            End With
            ' The group box top is one font height above the FS9 row, so its caption clears the
            ' first path row.
            With gbSave
                .Location = New Point(nMargin, nTop - nFontHeight)
            End With

            ' The radio buttons are now placed again in group-box coordinates, right-aligned, at
            ' 1, 3, 5 and 7 font heights. This replaces their earlier positions.
            With rbSave_FS9
                .Location = New Point(gbSave.Width - nMargin \ 4 - rbSave_FS9.Width, nFontHeight)
            End With
            With rbSave_FSX
                .Location = New Point(gbSave.Width - nMargin \ 4 - rbSave_FSX.Width, nFontHeight * 3)
            End With
            With rbSave_P3D
                .Location = New Point(gbSave.Width - nMargin \ 4 - rbSave_P3D.Width, nFontHeight * 5)
            End With
            With rbSave_PV2
                .Location = New Point(gbSave.Width - nMargin \ 4 - rbSave_PV2.Width, nFontHeight * 7)
            End With

            ' The uncheck button sits 4.5 font heights above the FS9 path row, and the check-all
            ' buttons sit 2.5 more above that.
            nTop = nTop - CInt(nFontHeight * 4.5)
            With btnUncheck
                .Location = New Point((Me.ClientSize.Width - btnUncheck.Width) \ 2, nTop)
            End With

            nTop = nTop - CInt(nFontHeight * 2.5)
            With btnCheckAll_FS9
                .Location = New Point(lbModels_FS9.Location.X + (lbModels_FS9.Width - btnCheckAll_FS9.Width) \ 2, nTop)
            End With
            With btnCheckAll_FSX
                .Location = New Point(lbModels_FSX.Location.X + (lbModels_FSX.Width - btnCheckAll_FSX.Width) \ 2, nTop)
            End With
            With btnCheckAll_PV2
                .Location = New Point(lbModels_PV2.Location.X + (lbModels_PV2.Width - btnCheckAll_PV2.Width) \ 2, nTop)
            End With
            ' Each list's height is set to reach the check-all row, so the lists take all the
            ' vertical space left over.
            With lbModels_FS9
                .Height = nTop - .Location.Y
            End With
            lbModels_FSX.Height = lbModels_FS9.Height
            lbModels_PV2.Height = lbModels_FS9.Height

        End With

    End Sub

    Private Sub Configure_gbVersion(ByVal nMargin As Integer)

    End Sub

#End Region

#Region " File Selection "

    ''' <summary>
    ''' Reads every .ini under Common.sPath_Lights_INI and adds one aligned row to all three lists
    ''' for each .ini that has a base model. A list gets the name when its version's base model .mdl
    ''' exists, and a blank otherwise. The row indices must match across the lists, because the
    ''' check handlers, SynchronizeLBs and SaveLibrary all reuse one index for all three.
    ''' </summary>
    Private Sub FillLBs()
        Dim sName As String
        Dim sBaseModel As String
        Dim fPath As String
        Dim listLines As New List(Of String)
        Dim sLine As String

        lbMinWidth = 100
        ' The search covers subfolders too, so two .ini files with the same name in different
        ' folders give two rows with the same name.
        For Each fPath In My.Computer.FileSystem.GetFiles(Common.sPath_Lights_INI, FileIO.SearchOption.SearchAllSubDirectories, "*.ini")
            sName = System.IO.Path.GetFileNameWithoutExtension(fPath)
            ' The list is cleared first because ReadTextFile_List adds to it, and it is reused for
            ' each file.
            listLines.Clear()
            If Utilities.ReadTextFile_List(fPath, listLines) > 0 Then
                ' get base file
                sBaseModel = ""
                For Each sLine In listLines
                    ' Only the first matching line is used; the key must start the line exactly,
                    ' with no leading blanks.
                    If sLine.StartsWith("Base Model Name", StringComparison.OrdinalIgnoreCase) Then
                        sBaseModel = sLine.Substring("Base Model Name".Length).Trim
                        ' The first character after the key is dropped. Example: "Base Model Name
                        ' = Edge" gives "= Edge" after the first trim, then "Edge".
                        sBaseModel = sBaseModel.Substring(1).Trim
                        Exit For
                    End If
                Next
                ' An .ini without a base model gets no row in any list.
                If sBaseModel <> "" Then
                    ' Measuring every listed name lets ConfigureDialog keep the lists wide enough
                    ' for the longest one.
                    Using g As Graphics = Me.CreateGraphics
                        lbMinWidth = Math.Max(lbMinWidth, CInt(g.MeasureString(sName, Me.Font).Width))
                    End Using

                    ' A missing .mdl still adds a blank row, which keeps this row at the same
                    ' index in the other lists.
                    If Utilities.FileExists(Common.sPath_BaseModels_FS9 & "\" & sBaseModel & ".mdl", False) Then
                        lbModels_FS9.Items.Add(sName)
                        bNoItems_FS9 = False
                    Else
                        lbModels_FS9.Items.Add("")
                    End If

                    If Utilities.FileExists(Common.sPath_BaseModels_FSX & "\" & sBaseModel & ".mdl", False) Then
                        lbModels_FSX.Items.Add(sName)
                        bNoItems_FSX = False
                    Else
                        lbModels_FSX.Items.Add("")
                    End If

                    If Utilities.FileExists(Common.sPath_BaseModels_PV2 & "\" & sBaseModel & ".mdl", False) Then
                        lbModels_PV2.Items.Add(sName)
                        bNoItems_PV2 = False
                    Else
                        lbModels_PV2.Items.Add("")
                    End If

                    ' If none of the three versions has the base model, the blank row just added
                    ' to each list is removed again, so no row is empty in all lists.
                    If (lbModels_FS9.Items.Count > 0 AndAlso lbModels_FS9.Items(lbModels_FS9.Items.Count - 1).ToString = "") And
                       (lbModels_FSX.Items.Count > 0 AndAlso lbModels_FSX.Items(lbModels_FSX.Items.Count - 1).ToString = "") And
                       (lbModels_PV2.Items.Count > 0 AndAlso lbModels_PV2.Items(lbModels_PV2.Items.Count - 1).ToString = "") Then
                        'remove empty row
                        lbModels_FS9.Items.RemoveAt(lbModels_FS9.Items.Count - 1)
                        lbModels_FSX.Items.RemoveAt(lbModels_FSX.Items.Count - 1)
                        lbModels_PV2.Items.RemoveAt(lbModels_PV2.Items.Count - 1)
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' A list is enabled only when it has at least one real name and the selected target can use
    ''' it: FS9 for FS9 or FSX targets, FSX for every target but FS9, PV2 only for the PV2 target.
    ''' Go needs a checked row in any list.
    ''' </summary>
    Private Sub EnableControls()

        ' The labels hold the computed state, and each list copies it on the next line.
        lblFS9.Enabled = Not (bNoItems_FS9 Or rbSave_P3D.Checked Or rbSave_PV2.Checked)
        lbModels_FS9.Enabled = lblFS9.Enabled

        lblFSX.Enabled = Not (bNoItems_FSX Or rbSave_FS9.Checked)
        lbModels_FSX.Enabled = lblFSX.Enabled

        ' Not binds tighter than And in VB, so this reads as "has items and PV2 is selected".
        lblPV2.Enabled = Not bNoItems_PV2 And rbSave_PV2.Checked
        lbModels_PV2.Enabled = lblPV2.Enabled

        ' This counts checks in disabled lists too. SaveLibrary then reads only the enabled lists.
        btnGo.Enabled = lbModels_FS9.CheckedItems.Count > 0 Or lbModels_FSX.CheckedItems.Count > 0 Or lbModels_PV2.CheckedItems.Count > 0

    End Sub

    ''' <summary>
    ''' Runs for the radio being cleared as well as the one being set. Each run reads the current
    ''' radio states, so the last run leaves the right result.
    ''' </summary>
    Private Sub Version_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSave_FS9.CheckedChanged, rbSave_FSX.CheckedChanged, rbSave_P3D.CheckedChanged, rbSave_PV2.CheckedChanged

        ' The flag is stored for SaveLibrary's texture choice. The matching save path then goes
        ' into sPath_Scenery_Save.
        fTargetFSVer = Common.MakeFSVerFlag(rbSave_FS9, rbSave_FSX, rbSave_P3D, rbSave_PV2)
        If rbSave_FS9.Checked Then
            ' sPath_Scenery_Save holds the path for the chosen version, and
            ' SaveLibrary uses this value.
            sPath_Scenery_Save = Common.sPath_Scenery_Save_FS9
            lbModels_FS9.Enabled = True
            lbModels_FSX.Enabled = False
        ElseIf rbSave_FSX.Checked Then
            sPath_Scenery_Save = Common.sPath_Scenery_Save_FSX
            lbModels_FS9.Enabled = True
            lbModels_FSX.Enabled = True
        ElseIf rbSave_P3D.Checked Then
            sPath_Scenery_Save = Common.sPath_Scenery_Save_P3D
            lbModels_FS9.Enabled = False
            lbModels_FSX.Enabled = True
        Else
            sPath_Scenery_Save = Common.sPath_Scenery_Save_PV2
            lbModels_FS9.Enabled = False
            lbModels_FSX.Enabled = True
        End If
        ' EnableControls sets each list's Enabled state again from the item flags as well as the
        ' radios, replacing the values set just above.
        Call EnableControls()

    End Sub

    ''' <summary>
    ''' Timer-driven scroll sync. The first enabled list whose top row differs from iTopIndex leads,
    ''' and the other two copy its top row. Because the rows are aligned, the same light stays side
    ''' by side in all three lists.
    ''' </summary>
    Private Sub SynchronizeLBs(ByVal sender As Object, ByVal e As EventArgs)

        ' FS9 is checked first, so if two lists moved in the same 100 ms, FS9 wins over FSX, and
        ' FSX wins over PV2.
        If lbModels_FS9.Enabled And lbModels_FS9.TopIndex <> iTopIndex Then
            iTopIndex = lbModels_FS9.TopIndex
            lbModels_FSX.TopIndex = lbModels_FS9.TopIndex
            lbModels_PV2.TopIndex = lbModels_FS9.TopIndex
        ElseIf lbModels_FSX.Enabled And lbModels_FSX.TopIndex <> iTopIndex Then
            iTopIndex = lbModels_FSX.TopIndex
            lbModels_FS9.TopIndex = lbModels_FSX.TopIndex
            lbModels_PV2.TopIndex = lbModels_FSX.TopIndex
        ElseIf lbModels_PV2.Enabled Then
            iTopIndex = lbModels_PV2.TopIndex
            lbModels_FS9.TopIndex = lbModels_PV2.TopIndex
            lbModels_FSX.TopIndex = lbModels_PV2.TopIndex
        End If

        ' ItemCheck fires before CheckedItems changes, so the Go button is refreshed here on each
        ' tick, which picks up the new check count.
        Call EnableControls()

    End Sub

    ''' <summary>
    ''' Checking row i here clears row i in the other enabled lists, so a light is built for at most
    ''' one version. Clearing raises their ItemCheck with Unchecked, which does nothing, so the
    ''' handlers do not recurse.
    ''' </summary>
    Private Sub lbModels_FS9_Item_Checked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbModels_FS9.ItemCheck

        If e.NewValue = CheckState.Checked Then
            If lbModels_FSX.Enabled Then lbModels_FSX.SetItemChecked(e.Index, False)
            If lbModels_PV2.Enabled Then lbModels_PV2.SetItemChecked(e.Index, False)
        End If

    End Sub

    ''' <summary>
    ''' Same rule as the FS9 handler, with FSX as the list being checked.
    ''' </summary>
    Private Sub lbModels_FSX_Item_Checked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbModels_FSX.ItemCheck

        If e.NewValue = CheckState.Checked Then
            If lbModels_FS9.Enabled Then lbModels_FS9.SetItemChecked(e.Index, False)
            If lbModels_PV2.Enabled Then lbModels_PV2.SetItemChecked(e.Index, False)
        End If

    End Sub

    ''' <summary>
    ''' Same rule as the FS9 handler, with PV2 as the list being checked.
    ''' </summary>
    Private Sub lbModels_PV2_Item_Checked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbModels_PV2.ItemCheck

        If e.NewValue = CheckState.Checked Then
            If lbModels_FS9.Enabled Then lbModels_FS9.SetItemChecked(e.Index, False)
            If lbModels_FSX.Enabled Then lbModels_FSX.SetItemChecked(e.Index, False)
        End If

    End Sub

    ''' <summary>
    ''' Shared by all three check-all buttons; the sender picks the list. Each check raises
    ''' ItemCheck, so rows checked here are cleared in the other enabled lists.
    ''' </summary>
    Private Sub btnCheckAll_FSX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCheckAll_FS9.Click, btnCheckAll_FSX.Click, btnCheckAll_PV2.Click
        Dim i As Integer
        Dim lb As CheckedListBox

        If sender Is btnCheckAll_FS9 Then
            lb = lbModels_FS9
        ElseIf sender Is btnCheckAll_FSX Then
            lb = lbModels_FSX
        Else
            lb = lbModels_PV2
        End If

        ' Blank placeholder rows are skipped, so no row without a base model for this version gets
        ' checked.
        For i = 0 To lb.Items.Count - 1
            If lb.Items(i).ToString() <> "" Then lb.SetItemChecked(i, True)
        Next

    End Sub

    ''' <summary>
    ''' Clears all three lists, including disabled ones, so checks hidden in a disabled list are
    ''' removed too.
    ''' </summary>
    Private Sub btnUncheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUncheck.Click
        Dim i As Integer

        For i = 0 To lbModels_FS9.Items.Count - 1
            lbModels_FS9.SetItemChecked(i, False)
        Next

        For i = 0 To lbModels_FSX.Items.Count - 1
            lbModels_FSX.SetItemChecked(i, False)
        Next

        For i = 0 To lbModels_PV2.Items.Count - 1
            lbModels_PV2.SetItemChecked(i, False)
        Next

    End Sub

    ''' <summary>
    ''' The browse button sets Common.sPath_Scenery_Save_FS9 from a folder dialog. Leaving the text
    ''' box copies the typed text there instead. Either way, if FS9 is the selected target,
    ''' sPath_Scenery_Save is updated to match.
    ''' </summary>
    Private Sub GetSaveFolder_FS9(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect_Folder_Save_FS9.Click, tbPath_Folder_Save_FS9.LostFocus

        Dim folderChooser As New FolderBrowserDialog()

        ' After a cancelled dialog the stored path is unchanged, and the text box is set back to
        ' it.
        If sender Is btnSelect_Folder_Save_FS9 Then
            ' NOTE: want to use GetDirectoryName, because SelectedPath can't handle filenames
            ' (it truncates at any "." even if in the folder name)
            If Common.sPath_Scenery_Save_FS9 <> "" Then folderChooser.SelectedPath = Path.GetDirectoryName(Common.sPath_Scenery_Save_FS9)
            folderChooser.ShowNewFolderButton = True
            If folderChooser.ShowDialog() = DialogResult.OK Then
                Common.sPath_Scenery_Save_FS9 = folderChooser.SelectedPath
            End If
            folderChooser.Dispose()
            tbPath_Folder_Save_FS9.Text = Common.sPath_Scenery_Save_FS9
        Else
            ' Typed text is taken as-is, with no check that the folder exists.
            Common.sPath_Scenery_Save_FS9 = tbPath_Folder_Save_FS9.Text
        End If
        ' SaveLibrary reads sPath_Scenery_Save rather than the Common field, so it must follow
        ' edits to the selected version's path.
        If rbSave_FS9.Checked Then sPath_Scenery_Save = Common.sPath_Scenery_Save_FS9

        Call EnableControls()

    End Sub

    ''' <summary>
    ''' Same flow as GetSaveFolder_FS9, for the FSX path and radio.
    ''' </summary>
    Private Sub GetSaveFolder_FSX(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect_Folder_Save_FSX.Click, tbPath_Folder_Save_FSX.LostFocus

        Dim folderChooser As New FolderBrowserDialog()

        If sender Is btnSelect_Folder_Save_FSX Then
            ' NOTE: want to use GetDirectoryName, because SelectedPath can't handle filenames
            ' (it truncates at any "." even if in the folder name)
            If Common.sPath_Scenery_Save_FSX <> "" Then folderChooser.SelectedPath = Path.GetDirectoryName(Common.sPath_Scenery_Save_FSX)
            folderChooser.ShowNewFolderButton = True
            If folderChooser.ShowDialog() = DialogResult.OK Then
                Common.sPath_Scenery_Save_FSX = folderChooser.SelectedPath
            End If
            folderChooser.Dispose()
            tbPath_Folder_Save_FSX.Text = Common.sPath_Scenery_Save_FSX
        Else
            Common.sPath_Scenery_Save_FSX = tbPath_Folder_Save_FSX.Text
        End If
        If rbSave_FSX.Checked Then sPath_Scenery_Save = Common.sPath_Scenery_Save_FSX

        Call EnableControls()

    End Sub

    ''' <summary>
    ''' Same flow as GetSaveFolder_FS9, for the P3D path and radio.
    ''' </summary>
    Private Sub GetSaveFolder_P3D(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect_Folder_Save_P3D.Click, tbPath_Folder_Save_P3D.LostFocus

        Dim folderChooser As New FolderBrowserDialog()

        If sender Is btnSelect_Folder_Save_P3D Then
            ' NOTE: want to use GetDirectoryName, because SelectedPath can't handle filenames
            ' (it truncates at any "." even if in the folder name)
            If Common.sPath_Scenery_Save_P3D <> "" Then folderChooser.SelectedPath = Path.GetDirectoryName(Common.sPath_Scenery_Save_P3D)
            folderChooser.ShowNewFolderButton = True
            If folderChooser.ShowDialog() = DialogResult.OK Then
                Common.sPath_Scenery_Save_P3D = folderChooser.SelectedPath
            End If
            folderChooser.Dispose()
            tbPath_Folder_Save_P3D.Text = Common.sPath_Scenery_Save_P3D
        Else
            Common.sPath_Scenery_Save_P3D = tbPath_Folder_Save_P3D.Text
        End If
        If rbSave_P3D.Checked Then sPath_Scenery_Save = Common.sPath_Scenery_Save_P3D

        Call EnableControls()

    End Sub

    ''' <summary>
    ''' Same flow as GetSaveFolder_FS9, for the PV2 path and radio.
    ''' </summary>
    Private Sub GetSaveFolder_PV2(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect_Folder_Save_PV2.Click, tbPath_Folder_Save_PV2.LostFocus

        Dim folderChooser As New FolderBrowserDialog()

        If sender Is btnSelect_Folder_Save_PV2 Then
            ' NOTE: want to use GetDirectoryName, because SelectedPath can't handle filenames
            ' (it truncates at any "." even if in the folder name)
            If Common.sPath_Scenery_Save_PV2 <> "" Then folderChooser.SelectedPath = Path.GetDirectoryName(Common.sPath_Scenery_Save_PV2)
            folderChooser.ShowNewFolderButton = True
            If folderChooser.ShowDialog() = DialogResult.OK Then
                Common.sPath_Scenery_Save_PV2 = folderChooser.SelectedPath
            End If
            folderChooser.Dispose()
            tbPath_Folder_Save_PV2.Text = Common.sPath_Scenery_Save_PV2
        Else
            Common.sPath_Scenery_Save_PV2 = tbPath_Folder_Save_PV2.Text
        End If
        If rbSave_PV2.Checked Then sPath_Scenery_Save = Common.sPath_Scenery_Save_PV2

        Call EnableControls()

    End Sub

#End Region

#Region " Library creation "

    ''' <summary>
    ''' Runs on Go. Each checked row of each enabled list goes through GetModels, which adds XML
    ''' ModelData lines to the sPath_Library_* strings (text, not paths) and texture names to
    ''' listFiles. The libraries are then written, compiled and copied in a chain, textures are
    ''' copied, and GuidsUsed.txt is written. A failure anywhere in the chain skips everything after
    ''' it, without a message from this method.
    ''' </summary>
    Private Sub SaveLibrary() Handles btnGo.Click
        Const sXML_Header As String = "<FSData version=""9.0""" & vbCrLf &
            "  xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance'" & vbCrLf &
            "  xsi:noNamespaceSchemaLocation=""bglcomp.xsd"">" & vbCrLf & vbCrLf
        Const sXML_Footer As String = "</FSData>"
        Dim nFSVer As Integer
        Dim nIndex As Integer
        Dim bAbort As Boolean
        Dim sPath_Library_FS9 As String
        Dim sPath_Library_FSX As String
        Dim sPath_Library_PV2 As String
        Dim sPath_Library_Lights As String
        Dim sPath_Add_Scenery As String
        Dim sPath_Add_Scenery_FS9 As String
        Dim sPath_Add_Scenery_FSX As String
        Dim sPath_Add_Scenery_PV2 As String
        Dim sPath_Add_Scenery_Lights As String
        Dim sPath_Save_Texture As String
        Dim sTextures_Missed As New List(Of String)
        Dim listTextures As New List(Of String)
        Dim sPath_File_Ini As String
        Dim listFiles As New List(Of String)
        Dim listLines As New List(Of String)
        Dim sLine As String
        Dim sPath_Texture As String
        Dim sMsg As String
        Dim sName As String

        bAbort = False

        ' This is the same flag Version_CheckedChanged stores; SaveToScenery uses it to name the
        ' bases libraries.
        nFSVer = Common.MakeFSVerFlag(rbSave_FS9, rbSave_FSX, rbSave_P3D, rbSave_PV2)

        ' This folder is used only to work out the texture folder. An empty save path falls back
        ' to the library folder; otherwise "\scenery" is appended when missing.
        sPath_Add_Scenery = sPath_Scenery_Save
        If sPath_Add_Scenery = "" Then
            sPath_Add_Scenery = Common.sPath_Library
        Else
            ' The match ignores case. Example: a save folder ending in "\Lights" becomes
            ' "...\Lights\scenery".
            If Not sPath_Add_Scenery.EndsWith("\scenery", StringComparison.InvariantCultureIgnoreCase) Then
                sPath_Add_Scenery = sPath_Add_Scenery & "\scenery"
            End If
        End If

        sPath_Library_Lights = ""
        sPath_Library_FS9 = ""
        sPath_Library_FSX = ""
        sPath_Library_PV2 = ""

        ' The FS9 list passes sPath_Library_FS9 both as its own bases text and as the FS9 bases
        ' text, because GetModels writes FS9 base entries to the second of those only.
        If lbModels_FS9.Enabled Then
            For Each nIndex In lbModels_FS9.CheckedIndices
                ' GetModels returns False when the user declines to continue or the .ini is
                ' unreadable or invalid; the rest of that list and any later lists are then
                ' skipped.
                bAbort = Not GetModels(lbModels_FS9.Items(nIndex).ToString, Common.sPath_Bases_FS9, sPath_Library_Lights, sPath_Library_FS9, sPath_Library_FS9, 0, nFSVer, listFiles)
                If bAbort Then Exit For
            Next
        End If
        If Not bAbort And lbModels_FSX.Enabled Then
            For Each nIndex In lbModels_FSX.CheckedIndices
                ' Version 1 sends FSX base entries to sPath_Library_FSX; the FS9 string is passed
                ' only to fill the parameter.
                bAbort = Not GetModels(lbModels_FSX.Items(nIndex).ToString, Common.sPath_Bases_FSX, sPath_Library_Lights, sPath_Library_FSX, sPath_Library_FS9, 1, nFSVer, listFiles)
                If bAbort Then Exit For
            Next
        End If
        If Not bAbort And lbModels_PV2.Enabled Then
            For Each nIndex In lbModels_PV2.CheckedIndices
                ' Version 3 is the flag this code pairs with PV2, here and in SaveToScenery.
                bAbort = Not GetModels(lbModels_PV2.Items(nIndex).ToString, Common.sPath_Bases_PV2, sPath_Library_Lights, sPath_Library_PV2, sPath_Library_FS9, 3, nFSVer, listFiles)
                If bAbort Then Exit For
            Next
        End If

        ' Every checked light adds at least one entry to the lights text, so an empty lights
        ' string means no model was produced and nothing is written.
        If Not bAbort And sPath_Library_Lights <> "" Then

            ' Each non-empty text is wrapped in the same FSData header and footer. The bases texts
            ' stay empty when no entry was added.
            sPath_Library_Lights = sXML_Header & sPath_Library_Lights & sXML_Footer
            If sPath_Library_FS9 <> "" Then sPath_Library_FS9 = sXML_Header & sPath_Library_FS9 & sXML_Footer
            If sPath_Library_FSX <> "" Then sPath_Library_FSX = sXML_Header & sPath_Library_FSX & sXML_Footer
            If sPath_Library_PV2 <> "" Then sPath_Library_PV2 = sXML_Header & sPath_Library_PV2 & sXML_Footer

            sPath_Add_Scenery_FS9 = Common.sPath_Library & "\lib_AF_Bases_FS9"
            sPath_Add_Scenery_FSX = Common.sPath_Library & "\lib_AF_Bases_FSX"
            sPath_Add_Scenery_PV2 = Common.sPath_Library & "\lib_AF_Bases_PV2"
            sPath_Add_Scenery_Lights = Common.sPath_Library & "\lib_AF_Lights"

            ' The lights library always compiles with flag 0. SaveToScenery gets -1 here, which
            ' gives the copied .bgl no version suffix.
            If Utilities.WriteTextFile(sPath_Add_Scenery_Lights & ".xml", sPath_Library_Lights) AndAlso Common.CompileBGL(sPath_Add_Scenery_Lights & ".xml", 0) Then
                ' With no save folder the copy is skipped and the .bgl stays only in the library
                ' folder.
                If sPath_Scenery_Save = "" OrElse SaveToScenery(sPath_Add_Scenery_Lights, -1) Then
                    ' Each bases library is optional. If present, it must be written, compiled
                    ' with its own version flag and copied before the next one is tried. The
                    ' copies are named using the target version nFSVer.
                    If sPath_Library_FS9 = "" OrElse
                       (Utilities.WriteTextFile(sPath_Add_Scenery_FS9 & ".xml", sPath_Library_FS9) AndAlso
                        Common.CompileBGL(sPath_Add_Scenery_FS9 & ".xml", 0) AndAlso
                        (sPath_Scenery_Save = "" OrElse SaveToScenery(sPath_Add_Scenery_FS9, nFSVer))) Then
                        If sPath_Library_FSX = "" OrElse
                           (Utilities.WriteTextFile(sPath_Add_Scenery_FSX & ".xml", sPath_Library_FSX) AndAlso
                            Common.CompileBGL(sPath_Add_Scenery_FSX & ".xml", 1) AndAlso
                            (sPath_Scenery_Save = "" OrElse SaveToScenery(sPath_Add_Scenery_FSX, nFSVer))) Then
                            If sPath_Library_PV2 = "" OrElse
                               (Utilities.WriteTextFile(sPath_Add_Scenery_PV2 & ".xml", sPath_Library_PV2) AndAlso
                                Common.CompileBGL(sPath_Add_Scenery_PV2 & ".xml", 3) AndAlso
                                (sPath_Scenery_Save = "" OrElse SaveToScenery(sPath_Add_Scenery_PV2, nFSVer))) Then

                                ' This undoes the "\scenery" added above: 8 characters are removed
                                ' and "\texture" is added, so "X\scenery" gives "X\texture". The
                                ' match here is case-sensitive.
                                If sPath_Add_Scenery.EndsWith("\scenery") Then
                                    sPath_Save_Texture = sPath_Add_Scenery.Substring(0, sPath_Add_Scenery.Length - 8)
                                Else
                                    sPath_Save_Texture = sPath_Add_Scenery
                                End If
                                sPath_Save_Texture = sPath_Save_Texture & "\texture"

                                sMsg = ""
                                For Each sName In listFiles
                                    ' Everything from the first dot on is cut off. Example:
                                    ' "LIGHT01.BMP" becomes "LIGHT01", and the source is then
                                    ' looked up under BaseModels\Textures.
                                    nIndex = sName.IndexOf(".")
                                    If nIndex >= 0 Then
                                        sName = sName.Substring(0, nIndex)
                                    End If
                                    sPath_Texture = Common.sPath_BaseModels & "\Textures\" & sName

                                    ' For targets other than 0, a .dds file wins when it exists.
                                    ' Target 3 without a .dds only records a message and tries no
                                    ' .bmp. Other targets fall back to .bmp, and a failed copy
                                    ' adds the path to the missed list.
                                    If fTargetFSVer <> 0 And Utilities.FileExists(sPath_Texture & ".dds", False) Then
                                        Utilities.CopyFileToFolder(sPath_Texture & ".dds", sPath_Save_Texture, False)
                                    ElseIf fTargetFSVer = 3 Then
                                        sMsg = "P3Dv2 requires .dds textures. "
                                    ElseIf Utilities.CopyFileToFolder(sPath_Texture & ".bmp", sPath_Save_Texture, False) <= 0 Then
                                        sTextures_Missed.Add(sPath_Texture)
                                    End If
                                Next

                                ' Every .ini is read again, not only the checked ones. The first
                                ' "Guid to Call" value of each file is listed with that .ini's
                                ' base name after a space. listTextures holds these lines, not
                                ' texture names.
                                For Each sPath_File_Ini In My.Computer.FileSystem.GetFiles(Common.sPath_Lights_INI, FileIO.SearchOption.SearchAllSubDirectories, "*.ini")
                                    listLines.Clear()
                                    If Utilities.ReadTextFile_List(sPath_File_Ini, listLines) > 0 Then
                                        For Each sLine In listLines
                                            If sLine.StartsWith("Guid to Call", StringComparison.OrdinalIgnoreCase) Then
                                                sPath_Texture = sLine.Substring("Guid to Call".Length).Trim
                                                ' When the key is not directly followed by "=", this
                                                ' .ini adds no line.
                                                If Not sPath_Texture.StartsWith("=") Then Exit For
                                                listTextures.Add(sPath_Texture.Substring(1).Trim() & " " & Path.GetFileNameWithoutExtension(sPath_File_Ini))
                                                Exit For
                                            End If
                                        Next
                                        ' The whole list is written again after each readable
                                        ' .ini, so the last write holds every line collected.
                                        Utilities.WriteTextFile_List(Common.sPath_Library & "\GuidsUsed.txt", listTextures)
                                    End If
                                Next

                                ' Success is shown only when every texture was found and no .dds
                                ' message was set. Otherwise the message lists the missing paths,
                                ' one per line.
                                If sTextures_Missed.Count = 0 And sMsg = "" Then
                                    sMsg = Common.MakeFSVerString(fTargetFSVer) & " light libraries created."
                                    MessageBox_NonModal.MsgBox_NonModal(sMsg, 0, 3000, False)
                                Else
                                    If sTextures_Missed.Count > 0 Then sMsg = sMsg & "The following textures were not found in the designated folder:" & vbCrLf
                                    For Each sName In sTextures_Missed
                                        sMsg = sMsg & vbCrLf & sName
                                    Next
                                    MsgBox(sMsg, MsgBoxStyle.Critical)
                                End If

                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the compiled .bgl that sits next to sPath_Library into sPath_Scenery_Save, keeping
    ''' its file name and perhaps adding a version suffix. Returns True when Utilities.CopyFile
    ''' returns a positive value.
    ''' </summary>
    Private Function SaveToScenery(ByVal sPath_Library As String, ByVal fFSVer As Integer) As Boolean
        Dim sLine_Append As String
        ' MakeFSVerString is not used for flag 3; "PV2" matches the "_PV2" ending of the PV2
        ' library name.
        If fFSVer <> 3 Then
            sLine_Append = Common.MakeFSVerString(fFSVer)
        Else
            sLine_Append = "PV2"
        End If

        ' -1 always gives no suffix. For other flags, a name that already ends in "_" plus the
        ' version text also gets none. Example: "lib_AF_Bases_PV2" with flag 3 ends in "_PV2", so
        ' it is copied as "lib_AF_Bases_PV2.bgl"; another library gets " (for <version text>)".
        If fFSVer <> -1 And Not sPath_Library.EndsWith("_" & sLine_Append) Then
            sLine_Append = " (for " & Common.MakeFSVerString(fFSVer) & ")"
        Else
            sLine_Append = ""
        End If

        Return Utilities.CopyFile(sPath_Library & ".bgl", sPath_Scenery_Save & "\" & System.IO.Path.GetFileNameWithoutExtension(sPath_Library) & sLine_Append & ".bgl", True) > 0

    End Function

    ''' <summary>
    ''' Loads one light's .ini into a Common.Model, has MakeModels.Make build it for fFSVer_Models
    ''' and fFSVer_FS, and reads the resulting .mdl. It adds ModelData lines to the ByRef XML
    ''' strings and texture names to listTextures. Returns False when the .ini is unreadable or
    ''' invalid, or when the user declines to continue after a problem.
    ''' </summary>
    Private Function GetModels _
(
    ByVal sName As String,
    ByVal sPath_Bases As String,
    ByRef sXML_Lights As String,
    ByRef sXML_Bases As String,
    ByRef sXML_Bases_FS9 As String,
    ByVal fFSVer_Models As Integer,
    ByVal fFSVer_FS As Integer,
    ByRef listTextures As List(Of String)
) As Boolean

        Dim listInstructions As New List(Of String)
        Dim bError As Boolean
        Dim nIndex As Integer
        Dim aMDLData() As Byte = {}
        Dim nSectionStart As Integer
        Dim nSectionEnd As Integer
        Dim nTag_Start_Default As Integer
        Dim model As New Common.Model
        Dim light As New Common.Light
        Dim nOffset As Integer
        Dim sKey As String
        Dim sValue As String
        Dim sName_Base_Light As String
        Dim sPath_Save_Texture As String
        Dim sPath_Ini As String

        ' Starts True, so an unreadable .ini returns False and stops SaveLibrary.
        ' sPath_Save_Texture is used here as a status text that stays empty while everything
        ' works.
        bError = True
        sPath_Save_Texture = ""

        ' List items carry no extension; this also accepts a name ending in ".ini".
        If sName.EndsWith(".ini", StringComparison.OrdinalIgnoreCase) Then sName = Path.GetFileNameWithoutExtension(sName)

        ' The built light .mdl takes the light's name, not the base model name from the .ini.
        sName_Base_Light = sName & ".mdl"

        ' The top folder is tried first; otherwise the first file with this name found in any
        ' subfolder is used. If none exists, the path stays as built and reading it fails.
        sPath_Ini = Common.sPath_Lights_INI & "\" & sName & ".ini"
        If Not File.Exists(sPath_Ini) Then
            For Each sPath_Found As String In My.Computer.FileSystem.GetFiles(Common.sPath_Lights_INI, FileIO.SearchOption.SearchAllSubDirectories, sName & ".ini")
                sPath_Ini = sPath_Found
                Exit For
            Next
        End If
        If Utilities.ReadTextFile_List(sPath_Ini, listInstructions) > 0 Then

            model.ElementName = sName

            Try
                For Each sLine As String In listInstructions
                    nIndex = sLine.IndexOf("=")
                    ' nIndex > 0 skips lines with no "=" and lines that start with it. Keys are
                    ' compared without case, and unknown keys are ignored.
                    If nIndex > 0 Then
                        sKey = sLine.Substring(0, nIndex).Trim
                        sValue = sLine.Substring(nIndex + 1).Trim
                        If sKey.Equals("Base Model Name", StringComparison.OrdinalIgnoreCase) Then
                            model.BaseModel = sValue
                        ElseIf sKey.Equals("Kill Shadow", StringComparison.OrdinalIgnoreCase) Then
                            model.KillShadow = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                        ElseIf sKey.Equals("Type", StringComparison.OrdinalIgnoreCase) Then
                            ' BinarySearch needs Common.listLights sorted by Compare_Light, and it
                            ' returns a negative index when no light has this name.
                            light.Name = sValue
                            model.LightTypeIndex = Common.listLights.BinarySearch(light, New Common.Compare_Light())
                        ElseIf sKey.Equals("Light Only", StringComparison.OrdinalIgnoreCase) Then
                            model.LightOnly = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                        ElseIf sKey.Equals("All in One", StringComparison.OrdinalIgnoreCase) Then
                            model.AllInOne = sValue.Equals("True", StringComparison.OrdinalIgnoreCase)
                        ElseIf sKey.Equals("Color_Front", StringComparison.OrdinalIgnoreCase) Then
                            model.Color_Front = sValue
                        ElseIf sKey.Equals("Color_Back", StringComparison.OrdinalIgnoreCase) Then
                            model.Color_Back = sValue
                        ElseIf sKey.Equals("No. Bulbs", StringComparison.OrdinalIgnoreCase) Then
                            ' A failed TryParse sets the field to 0 and raises no error, so bad
                            ' numbers become zeros rather than reaching the Catch.
                            Integer.TryParse(sValue, model.QtyBulbs)
                        ElseIf sKey.Equals("Heading (deg.)", StringComparison.OrdinalIgnoreCase) Then
                            Single.TryParse(sValue, model.Heading)
                        ElseIf sKey.Equals("Strobe Firing Sequence", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Strobe_Sequence)
                        ElseIf sKey.Equals("Strobe Seed", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Strobe_Seed)
                        ElseIf sKey.Equals("Total Strobe Flashes", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Strobe_Flashes)
                        ElseIf sKey.Equals("Beacon Period (sec.)", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Beacon_Period)
                        ElseIf sKey.Equals("Beacon On (sec.)", StringComparison.OrdinalIgnoreCase) Then
                            Single.TryParse(sValue, model.Beacon_On_Sec)
                        ElseIf sKey.Equals("Beacon Strobes/min.", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Beacon_Strobes)
                        ElseIf sKey.Equals("Horizontal Spread (deg.)", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Spread_H)
                        ElseIf sKey.Equals("Vertical Spread (deg.)", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Spread_V)
                        ElseIf sKey.Equals("Slope (deg.)", StringComparison.OrdinalIgnoreCase) Then
                            Single.TryParse(sValue, model.Slope)
                        ElseIf sKey.Equals("Visibility_Dist (m.)", StringComparison.OrdinalIgnoreCase) Then
                            Integer.TryParse(sValue, model.Range_M)
                        ElseIf sKey.Equals("Guid to Call", StringComparison.OrdinalIgnoreCase) Then
                            model.Guid_Call = sValue
                        ElseIf sKey.Equals("Guid to Attach", StringComparison.OrdinalIgnoreCase) Then
                            model.Guid_Attach = sValue
                        End If
                    End If
                Next

                ' Building comes first; the .mdl read below is the file MakeModels.Make has just
                ' produced.
                If MakeModels.Make(model, fFSVer_Models, fFSVer_FS) Then

                    ReDim aMDLData(-1)

                    ' All-in-one and light-only models are read from the lights folder; other
                    ' models are read from this version's bases folder. Both use the name
                    ' "<light>.mdl".
                    If model.AllInOne Or model.LightOnly Then
                        Utilities.GetMdlFile(Common.sPath_Lights & "\" & sName_Base_Light, aMDLData, False)
                    Else
                        Utilities.GetMdlFile(sPath_Bases & "\" & sName_Base_Light, aMDLData, False)
                    End If

                    If aMDLData.Length > 0 Then

                        sKey = ""
                        ' sourceFile paths are made relative to Common.sPath_Library by cutting
                        ' its length plus one separator. Example: a 6-character library path with
                        ' lights in "<library>\Lights" gives "Lights".
                        nOffset = Common.sPath_Library.Length + 1
                        ' All-in-one and light-only models add one lights entry named by
                        ' Guid_Call. Other models add a base entry and a lights entry named by
                        ' Guid_Attach.
                        If model.AllInOne Then
                            sXML_Lights = sXML_Lights &
                                "  <ModelData name=""" & model.Guid_Call & """ sourceFile=""" & Common.sPath_Lights.Substring(nOffset) & "\" & sName & ".mdl"" />" & vbCrLf
                        Else
                            If model.LightOnly Then
                                sXML_Lights = sXML_Lights &
                                    "  <ModelData name=""" & model.Guid_Call & """ sourceFile=""" & Common.sPath_Lights.Substring(nOffset) & "\" & sName & ".mdl"" />" & vbCrLf
                            Else
                                ' FS9 base entries carry the Guid_Call name and go to the FS9
                                ' text. Other versions' base entries have no name attribute.
                                If fFSVer_Models = 0 Then
                                    sXML_Bases_FS9 = sXML_Bases_FS9 &
                                        "  <ModelData name=""" & model.Guid_Call & """ sourceFile=""" & sPath_Bases.Substring(nOffset) & "\" & sName_Base_Light & """ />" & vbCrLf
                                Else
                                    sXML_Bases = sXML_Bases &
                                        "  <ModelData sourceFile=""" & sPath_Bases.Substring(nOffset) & "\" & sName_Base_Light & """ />" & vbCrLf
                                End If
                                sXML_Lights = sXML_Lights &
                                    "  <ModelData name=""" & model.Guid_Attach & """ sourceFile=""" & Common.sPath_Lights.Substring(nOffset) & "\" & sName & ".mdl"" />" & vbCrLf
                            End If
                        End If

                        ' FS9 files find the TEXT list inside EXTE, with entries starting 32 bytes
                        ' in at an 80-byte stride. Other versions use MDLD, starting 8 bytes in at
                        ' a 64-byte stride.
                        If fFSVer_Models = 0 Then
                            nSectionStart = Common.FindSectionInRIFF(aMDLData, 0, "TEXT", "EXTE")
                            nTag_Start_Default = 32
                            nOffset = 80
                        Else
                            nSectionStart = Common.FindSectionInRIFF(aMDLData, 0, "TEXT", "MDLD")
                            nTag_Start_Default = 8
                            nOffset = 64
                        End If

                        ' The end is taken before the start is moved past the section header, so
                        ' the loop stops at the real end of the section.
                        nSectionEnd = Common.SectionEnd(aMDLData, nSectionStart)
                        nSectionStart = nSectionStart + nTag_Start_Default

                        Do While nSectionStart < nSectionEnd
                            sKey = Utilities.GetStringFromBytes(aMDLData, nSectionStart, -1).Trim.ToUpper
                            ' Names are trimmed and upper-cased first, so the case-sensitive
                            ' IndexOf still finds duplicates. Empty names are skipped.
                            If sKey <> "" And listTextures.IndexOf(sKey) < 0 Then
                                listTextures.Add(sKey.ToUpper)
                            End If
                            nSectionStart = nSectionStart + nOffset
                        Loop

                    Else
                        sPath_Save_Texture = "base file not accessible"
                    End If

                Else
                    sPath_Save_Texture = "not created"
                End If

                ' With no status text the result is success. Otherwise the user is asked whether
                ' to continue, and only No makes this light's failure stop the whole run.
                bError = sPath_Save_Texture <> "" AndAlso
                    MsgBox("File """ & Path.GetFileNameWithoutExtension(sName) & """ " & sPath_Save_Texture & ". Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.No

            Catch ex As Exception
                ' Any exception during parsing, building or scanning ends up here and stops the
                ' run after the message.
                MsgBox(".ini file for """ & sName & """ appears to contain invalid data", MsgBoxStyle.OkOnly)
                bError = True
            End Try

        End If

        Return Not bError

    End Function

#End Region

End Class
End Namespace
