' Restores the form's settings from "key = value" lines and lays out its controls at runtime from
' the font height and client width. InitializeParameter sends each key either to a form control or
' to a shared Common field. For many keys it then calls that control's LostFocus handler, so
' loaded values go through the same handling as typed ones. ConfigureDialog moves down the form
' with a running y offset and calls the Configure_* helpers to place child controls relative to
' their group box. ConfigureDialog reads ClientSize.Width, so a width from the "Dialog Width" key
' only affects the layout if it is applied before the layout runs.
Option Strict On
Option Explicit On
Option Infer Off

Namespace FS_Airfield_Lights
Partial Public Class AF_Lights
    Inherits Form

#Region " Transfer Functions "

    ''' <summary>
    ''' Handles one settings line. The line is split at the first '=', so a value may itself contain
    ''' '='. Keys are matched exactly and case-sensitively after trimming, and an unknown key does
    ''' nothing. For example, "Light Only = true" gives the key "Light Only" and the data "true",
    ''' which checks the box because the True test ignores case.
    ''' </summary>
    Private Sub InitializeParameter(ByVal sLine As String)

        Dim nPos As Integer = sLine.IndexOf("=")
        ' A result of -1 (no '=') or 0 (the line starts with '=') leaves no usable key, so the
        ' line is skipped.
        If nPos <= 0 Then Return
        Dim sKey As String = sLine.Substring(0, nPos).Trim
        Dim sData As String = sLine.Substring(nPos + 1).Trim

        If sKey.Equals("Dialog Width") Then

            ' An empty value falls back to a width of 600, and the height is kept. Non-numeric
            ' text makes CInt throw, and nothing here catches it.
            If sData = "" Then sData = "600"
            Size = New Size(CInt(sData), Size.Height)

        ElseIf sKey.Equals("Library Folder") Then

            tbPath_Library.Text = sData
            ' Calls the folder handler directly, with the text box as sender and Nothing as event
            ' args, so the loaded path is processed as well as displayed.
            GetFolder_Library(tbPath_Library, Nothing)

        ElseIf sKey.Equals("Light Model") Then

            cbElement.Text = sData

        ElseIf sKey.Equals("Light Only") Then

            chkLightOnly.Checked = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        ElseIf sKey.Equals("All in One") Then

            chkAllInOne.Checked = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        ElseIf sKey.Equals("Guid to Call") Then

            sGuid_Call = sData

        ElseIf sKey.Equals("Guid to Attach") Then

            sGuid_Attach = sData

        ElseIf sKey.Equals("No. Bulbs") Then

            If sData = "" Then
                tbQtyBulbs.Text = "1"
            Else
                tbQtyBulbs.Text = sData
            End If

        ElseIf sKey.Equals("Strobe Firing Sequence") Then

            ' nPos is reused as the parse target. TryParse leaves it at 0 on bad text, so the
            ' combo shows "0", and Math.Abs turns "-3" into "3". Math.Abs throws OverflowException
            ' for Integer.MinValue.
            Integer.TryParse(sData, nPos)
            cbSequence.Text = Math.Abs(nPos).ToString

        ElseIf sKey.Equals("Strobe Seed") Then

            Integer.TryParse(sData, nPos)
            cbStrobe_Seed.Text = Math.Abs(nPos).ToString

        ElseIf sKey.Equals("Total Strobe Flashes") Then

            ' Only the exact text "8" selects eight flashes. Any other value, including an empty
            ' one, selects sixteen.
            If sData = "8" Then
                rbStrobes_8.Checked = True
            Else
                rbStrobes_16.Checked = True
            End If

        ElseIf sKey.Equals("Beacon Period (sec.)") Then

            ' Unparsable beacon values show as "0". Unlike the strobe values, negative numbers are
            ' kept as they are.
            Integer.TryParse(sData, nPos)
            tbBeacon_Period.Text = nPos.ToString

        ElseIf sKey.Equals("Beacon On (sec.)") Then

            Integer.TryParse(sData, nPos)
            tbBeacon_On_Sec.Text = nPos.ToString

        ElseIf sKey.Equals("Beacon Strobes/min.") Then

            Integer.TryParse(sData, nPos)
            tbBeacon_Strobes.Text = nPos.ToString

        ElseIf sKey.Equals("Base Model Name") Then

            sName_BaseModel = sData

        ElseIf sKey.Equals("Kill Shadow") Then

            chkKillShadow.Checked = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        ElseIf sKey.Equals("Type") Then

            cbType_Light.Text = sData

        ElseIf sKey.Equals("PCL Control Variable Address") Then

            ' A trailing "h" or "H" is stripped. The value is then matched to the first cbPCL item
            ' that begins with the value plus a space, so "12h" becomes "12" and picks an item
            ' whose text starts with "12 ". If nothing matches, the stripped text is used as it
            ' is. A cbPCL item that is not a String would throw on the For Each cast.
            If sData <> "" Then
                If sData.EndsWith("h", StringComparison.OrdinalIgnoreCase) Then
                    sData = sData.Substring(0, sData.Length - 1)
                End If
                For Each sItem As String In cbPCL.Items
                    If sItem.StartsWith(sData & " ", StringComparison.OrdinalIgnoreCase) Then
                        sData = sItem
                        Exit For
                    End If
                Next
            End If
            cbPCL.Text = sData
            cbPCL_LostFocus(cbPCL, Nothing)

        ElseIf sKey.Equals("PCL Variable Lower Limit") Then

            tbPCL_Limit_Lower.Text = sData
            tbPCL_Variable_LostFocus(tbPCL_Limit_Lower, Nothing)

        ElseIf sKey.Equals("PCL Variable Upper Limit") Then

            tbPCL_Limit_Upper.Text = sData
            tbPCL_Variable_LostFocus(tbPCL_Limit_Upper, Nothing)

        ElseIf sKey.Equals("PCL - Airport Opens") Then

            ' "-1" marks an unset time and clears the box. Any other value goes through CInt, so
            ' empty or non-numeric text throws.
            If sData = "-1" Then
                tbPCL_Airport_Opens.Text = ""
            Else
                tbPCL_Airport_Opens.Text = Utilities.FormatTime(CInt(sData))
            End If
            tbPCL_Airport_Opens_LostFocus(tbPCL_Airport_Opens, Nothing)

        ElseIf sKey.Equals("PCL - Airport Closes") Then

            If sData = "-1" Then
                tbPCL_Airport_Closes.Text = ""
            Else
                tbPCL_Airport_Closes.Text = Utilities.FormatTime(CInt(sData))
            End If
            tbPCL_Airport_Closes_LostFocus(tbPCL_Airport_Closes, Nothing)

        ElseIf sKey.Equals("PCL - UTC Offset") Then

            ' The stored integer is divided by 60 and shown with one decimal place: 330 shows as
            ' "5.5" and -300 as "-5.0". An empty value makes CInt throw.
            tbPCL_Airport_OffsetUTC.Text = (CInt(sData) / 60.0).ToString("0.0")
            tbPCL_Airport_OffsetUTC_LostFocus(tbPCL_Airport_OffsetUTC, Nothing)

        ElseIf sKey.Equals("PCL Auto-Off") Then

            tbPCL_AutoOff.Text = sData
            tbPCL_AutoOff_LostFocus(tbPCL_AutoOff, Nothing)

        ElseIf sKey.Equals("Color_Front") Then

            cbColor_Front.Text = sData

        ElseIf sKey.Equals("Color_Back") Then

            cbColor_Back.Text = sData

        ElseIf sKey.Equals("Heading (deg.)") Then

            tbHeading.Text = sData
            tbOrientation_LostFocus(tbHeading, Nothing)

        ElseIf sKey.Equals("Slope (deg.)") Then

            tbSlope.Text = sData
            tbOrientation_LostFocus(tbSlope, Nothing)

        ElseIf sKey.Equals("Horizontal Spread (deg.)") Then

            tbSpread_H.Text = sData
            tbVisibility_LostFocus(tbSpread_H, Nothing)
            ' For strobe lights, any spread text other than exactly "0" checks the
            ' limit-visibility box, so "0.0" also checks it. Nothing here unchecks the box, so a
            ' check set by an earlier line stays.
            If (bType_Strobe) And (sData <> "0") Then chkStrobe_LimitVis.Checked = True

        ElseIf sKey.Equals("Vertical Spread (deg.)") Then

            tbSpread_V.Text = sData
            tbVisibility_LostFocus(tbSpread_V, Nothing)
            If (bType_Strobe) And (sData <> "0") Then chkStrobe_LimitVis.Checked = True

        ElseIf sKey.Equals("Visibility_Dist (m.)") Then

            tbRange.Text = sData
            tbVisibility_LostFocus(tbRange, Nothing)

        ElseIf sKey.Equals("Array Definition") Then

            ' From here on, the keys set shared fields in Common instead of form controls, so the
            ' values are held outside this form.
            Common.sPath_Array_Def = sData

        ElseIf sKey.Equals("Save Array to FS9") Then

            Common.bSaveArray_FS9 = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        ElseIf sKey.Equals("Save Array to FSX") Then

            Common.bSaveArray_FSX = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        ElseIf sKey.Equals("Save Array to P3D") Then

            Common.bSaveArray_P3D = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        ElseIf sKey.Equals("Save Array to P3Dv2") Then

            Common.bSaveArray_PV2 = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        ElseIf sKey.Equals("Scenery Save Folder - FS9") Then

            Common.sPath_Scenery_Save_FS9 = sData

        ElseIf sKey.Equals("Scenery Save Folder - FSX") Then

            Common.sPath_Scenery_Save_FSX = sData

        ElseIf sKey.Equals("Scenery Save Folder - P3D") Then

            Common.sPath_Scenery_Save_P3D = sData

        ElseIf sKey.Equals("Scenery Save Folder - PV2") Then

            Common.sPath_Scenery_Save_PV2 = sData

        ElseIf sKey.Equals("Array Display Complexity") Then

            Common.sArrayComplexity = sData

        ElseIf sKey.Equals("No Check For Update") Then

            Common.bNoCheckForUpdate = sData.Equals("True", StringComparison.OrdinalIgnoreCase)

        End If

    End Sub

#End Region

#Region " Configure Controls "

    ''' <summary>
    ''' Lays out every row from top to bottom. The margin is two font heights, and the control
    ''' column starts after the widest of six labels plus one and a half margins. For example, with
    ''' FontHeight 15 and a widest label of 100, nMargin is 30 and nLeft_Controls is 145. With
    ''' ClientSize.Width 600, xRight is 570 and nWidth_Controls is 425.
    ''' </summary>
    Private Sub ConfigureDialog()

        Dim g As Graphics = CreateGraphics()
        Dim nMargin As Integer = FontHeight + FontHeight

        Dim nWidth_Labels As Integer = Math.Max(lblBaseModel.Width, Math.Max(lblType_Light.Width, _
            Math.Max(lblPCL.Width, Math.Max(lblColor.Width, Math.Max(lblOrientation.Width, lblVisLimits.Width)))))
        Dim nLeft_Controls As Integer = nWidth_Labels + nMargin + nMargin \ 2
        Dim nWidth_Left As Integer = Math.Max(CInt(g.MeasureString("Select", Font).Width) + FontHeight + FontHeight, btnSelect_Library.Width)

        Dim nWidth_Right As Integer = ClientSize.Width - nMargin - btnSelect_Library.Width
        Dim xRight As Integer = nWidth_Right - nMargin \ 2

        xRight = ClientSize.Width - nMargin
        Dim nWidth_Controls As Integer = xRight - nLeft_Controls
        Dim y As Integer = FontHeight * 3
        btnSelect_Library.Width = nWidth_Left
        btnSelect_Library.Location = New Point(xRight - btnSelect_Library.Width, y - 5)
        tbPath_Library.Location = New Point(nLeft_Controls, y)
        tbPath_Library.Width = nWidth_Controls - btnSelect_Library.Width - nMargin
        ' Centres the folder label over the text box, one and a half font heights above the row.
        lblFolder_Library.Location = New Point(nLeft_Controls + (tbPath_Library.Width - lblFolder_Library.Width) \ 2, y - FontHeight - FontHeight \ 2)

        y += tbPath_Library.Height + FontHeight + FontHeight \ 2
        btnMakeLibrary.Location = New Point(nLeft_Controls + nMargin, y)
        btnMakeArray.Location = New Point(tbPath_Library.Location.X + tbPath_Library.Width - btnMakeArray.Width - nMargin, y)

        y += btnMakeLibrary.Height + FontHeight * 2
        btnElement_New.Width = nWidth_Labels
        btnElement_New.Location = New Point(nMargin, y - 4)
        cbElement.Location = New Point(nLeft_Controls, y)
        ' The bulb-count box is right-aligned to the control column and its label sits just left
        ' of it. cbElement then fills the space up to that label, less one margin.
        tbQtyBulbs.Location = New Point(cbElement.Location.X + nWidth_Controls - tbQtyBulbs.Width, y + 2)
        lblQtyBulbs.Location = New Point(tbQtyBulbs.Location.X - lblQtyBulbs.Width, y + 4)
        cbElement.Width = lblQtyBulbs.Location.X - nMargin - cbElement.Location.X
        lblElement.Location = New Point(cbElement.Location.X + (cbElement.Width - lblElement.Width) \ 2, y - FontHeight - FontHeight \ 2)

        y += FontHeight + FontHeight
        btnElement_Edit.Location = New Point(nLeft_Controls, y)

        '-- configure check boxes
        Dim nWidth_Right2 As Integer = ClientSize.Width - nMargin - Math.Max(chkLightOnly.Width, Math.Max(chkAllInOne.Width, chkKillShadow.Width))
        ' The three check boxes are placed leftward from cbElement's right edge, one margin apart.
        ' They depend on cbElement.Width, which is set just above.
        chkAllInOne.Location = New Point(cbElement.Location.X + cbElement.Width - chkAllInOne.Width, y + 2)
        chkLightOnly.Location = New Point(chkAllInOne.Location.X - nMargin - chkLightOnly.Width, y + 2)
        chkKillShadow.Location = New Point(chkLightOnly.Location.X - nMargin - chkKillShadow.Width, y + 2)


        '-- configure gbGuid
        y += FontHeight * 4
        btnNewGuid.Width = nWidth_Labels
        btnNewGuid.Location = New Point(nMargin, y - 5)
        ' Must run before tbGuid is sized, because tbGuid's width is measured up to lblGuidFormat,
        ' which Configure_gbGuid positions.
        Configure_gbGuid(xRight, y, nMargin)
        tbGuid.Location = New Point(nLeft_Controls, y)
        tbGuid.Width = lblGuidFormat.Location.X - tbGuid.Location.X - nMargin
        lblGuid.Location = New Point(nLeft_Controls + (tbGuid.Width - lblGuid.Width) \ 2, y - FontHeight - FontHeight \ 2)


        '-- configure object Type
        y += FontHeight * 3
        lblType_Light.Location = New Point(nLeft_Controls - lblType_Light.Width - nMargin \ 2, y + 4)
        cbType_Light.Location = New Point(nLeft_Controls, y)

        '-- configure gbColor(s)
        Configure_gbColor(nMargin)
        ' Configure_gbColor has just computed gbColor.Width from its contents. The box is then
        ' right-aligned, and cbType_Light stretches to reach lblColor.
        gbColor.Location = New Point(ClientSize.Width - nMargin - gbColor.Width, y - FontHeight + 2)
        lblColor.Location = New Point(gbColor.Location.X - lblColor.Width - nMargin \ 4, y + 2)
        cbType_Light.Width = lblColor.Location.X - nMargin - cbType_Light.Location.X

        '-- configure strobes/beacon
        y += FontHeight * 5 \ 2
        ' Only the active group (beacon or strobe) is positioned and sized on this row. The
        ' visibility lines below then show that group and hide the other.
        If bType_Beacon Then
            lblBeacon.Location = New Point(nLeft_Controls - lblBeacon.Width - nMargin \ 2, y + (gbBeacon.Height - FontHeight) \ 2 - 4)
            gbBeacon.Location = New Point(nLeft_Controls, y - 5)
            gbBeacon.Width = nWidth_Controls
            gbBeacon.Height = FontHeight * 3
            Configure_Beacon(nMargin)
        Else
            lblStrobe.Location = New Point(nLeft_Controls - lblStrobe.Width - nMargin \ 2, y + (gbStrobe.Height - FontHeight) \ 2 - 4)
            gbStrobe.Location = New Point(nLeft_Controls, y - 5)
            gbStrobe.Width = nWidth_Controls
            gbStrobe.Height = FontHeight * 3
            Configure_Strobe(nMargin)
        End If
        lblStrobe.Visible = Not bType_Beacon
        gbStrobe.Visible = Not bType_Beacon
        lblBeacon.Visible = bType_Beacon
        gbBeacon.Visible = bType_Beacon


        '-- configure gbOrientation
        y += FontHeight * 3
        lblOrientation.Location = New Point(nLeft_Controls - lblOrientation.Width - nMargin \ 2, y + (gbOrientation.Height - FontHeight) \ 2 - 4)
        gbOrientation.Location = New Point(nLeft_Controls, y - 5)
        gbOrientation.Width = nWidth_Controls
        gbOrientation.Height = FontHeight * 3
        Configure_gbOrientation(nMargin)

        '-- configure gbVisibility
        y += FontHeight * 3
        lblVisLimits.Location = New Point(nLeft_Controls - lblVisLimits.Width - nMargin \ 2, y + (gbVisLimits.Height - FontHeight) \ 2 - 4)
        gbVisLimits.Location = New Point(nLeft_Controls, y - 5)
        gbVisLimits.Width = nWidth_Controls
        gbVisLimits.Height = FontHeight * 3
        Configure_gbVisibility(nMargin)

        '-- process the gbPCL box
        y += FontHeight * 3
        gbPCL.Location = New Point(nLeft_Controls, y - 5)
        gbPCL.Width = nWidth_Controls
        ' gbPCL.Width is set first because Configure_gbPCL right-aligns controls against it. The
        ' helper returns the height the group needs.
        gbPCL.Height = Configure_gbPCL(nMargin)
        lblPCL.Location = New Point(nLeft_Controls - lblPCL.Width - nMargin \ 2, y + gbPCL.Height \ 2 - FontHeight \ 2)

        '-- last button and form adjustment
        y += gbPCL.Height + FontHeight
        btnGo.Width = Math.Max(CInt(g.MeasureString(btnGo.Text, Font).Width) + FontHeight + FontHeight, btnGo.Width)
        btnGo.Location = New Point((ClientSize.Width - btnGo.Width) \ 2, y)
        ' The new height is the bottom of btnGo plus one font height plus the window frame
        ' (Size.Height minus ClientSize.Height), so the client area ends just below the button.
        ' The width is left unchanged.
        Size = New Size(Size.Width, btnGo.Location.Y + btnGo.Height + FontHeight + Size.Height - ClientSize.Height)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Sizes the group to fit the two radio buttons with quarter-margin gaps, right-aligns it at
    ''' xRight and centres it vertically on the tbGuid row. y is then reused as the child offset
    ''' inside the group. With nMargin 30, each gap is 7.
    ''' </summary>
    Private Sub Configure_gbGuid(ByVal xRight As Integer, ByVal y As Integer, ByVal nMargin As Integer)

        Dim nGap As Integer = nMargin \ 4
        gbGuid.Width = nGap + rbGuid_FS9.Width + nGap + rbGuid_Std.Width + nGap
        gbGuid.Height = FontHeight * 3
        gbGuid.Location = New Point(xRight - gbGuid.Width, y + (tbGuid.Height \ 2) - (gbGuid.Height \ 2) - 2)
        lblGuidFormat.Location = New Point(gbGuid.Location.X - nGap - lblGuidFormat.Width, y + 2)
        y = (gbGuid.Height - FontHeight) \ 2
        rbGuid_FS9.Location = New Point(nGap, y)
        rbGuid_Std.Location = New Point(nGap + rbGuid_FS9.Width + nGap, y)

    End Sub

    ''' <summary>
    ''' Lays out two rows. Row one has the address on the left and the limits right-aligned. Row two
    ''' has the operating hours and UTC offset from the left and auto-off on the right. The return
    ''' value is the second row's y plus 2¼ font heights: with FontHeight 15, the rows sit at 15 and
    ''' 45 and it returns 45 + 30 + 3 = 78.
    ''' </summary>
    Private Function Configure_gbPCL(ByVal nMargin As Integer) As Integer

        Dim nLine_Height As Integer = FontHeight

        tbPCL_Limit_Lower.Width = FontHeight * 4
        tbPCL_Limit_Upper.Width = FontHeight * 4

        lblPCL_Address.Location = New Point(nMargin \ 4, nLine_Height + 2)
        cbPCL.Location = New Point(lblPCL_Address.Location.X + lblPCL_Address.Width + nMargin \ 4, nLine_Height)

        tbPCL_Limit_Upper.Location = New Point(gbPCL.Width - (nMargin \ 2) - tbPCL_Limit_Upper.Width, nLine_Height)
        lblPCL_Limit_Upper.Location = New Point(tbPCL_Limit_Upper.Location.X - (nMargin \ 4) - lblPCL_Limit_Upper.Width, nLine_Height + 2)

        ' The offset uses tbPCL_Limit_Upper.Width, which matches the lower box because both widths
        ' were set to FontHeight * 4 above.
        tbPCL_Limit_Lower.Location = New Point(lblPCL_Limit_Upper.Location.X - (nMargin \ 2) - tbPCL_Limit_Upper.Width, nLine_Height)
        lblPCL_Limit_Lower.Location = New Point(tbPCL_Limit_Lower.Location.X - lblPCL_Limit_Lower.Width - (nMargin \ 4), nLine_Height + 2)

        nLine_Height += FontHeight + FontHeight
        lblPCL_OperatingHours.Location = New Point(nMargin \ 4, nLine_Height + 2)
        tbPCL_Airport_Opens.Location = New Point(lblPCL_OperatingHours.Location.X + lblPCL_OperatingHours.Width + (nMargin \ 4), nLine_Height)
        lblPCL_Airport_Closes.Location = New Point(tbPCL_Airport_Opens.Location.X + tbPCL_Airport_Opens.Width + (nMargin \ 4), nLine_Height + 2)
        tbPCL_Airport_Closes.Location = New Point(lblPCL_Airport_Closes.Location.X + lblPCL_Airport_Closes.Width + (nMargin \ 4), nLine_Height)

        lblPCL_Airport_OffsetUTC.Location = New Point(tbPCL_Airport_Closes.Location.X + tbPCL_Airport_Closes.Width + (nMargin \ 2), nLine_Height + 2)
        tbPCL_Airport_OffsetUTC.Location = New Point(lblPCL_Airport_OffsetUTC.Location.X + lblPCL_Airport_OffsetUTC.Width + (nMargin \ 4), nLine_Height)

        tbPCL_AutoOff.Location = New Point(gbPCL.Width - (nMargin \ 2) - tbPCL_AutoOff.Width, nLine_Height)
        lblPCL_AutoOff.Location = New Point(tbPCL_AutoOff.Location.X - lblPCL_AutoOff.Width - (nMargin \ 4), nLine_Height + 2)

        Return nLine_Height + (FontHeight * 2) + (FontHeight \ 4)

    End Function

    ''' <summary>
    ''' Packs the sequence combo, the "of" label and the two flash-count radios from the left, and
    ''' right-aligns the limit-visibility check box. The seed label and combo are centred in the gap
    ''' between them.
    ''' </summary>
    Private Sub Configure_Strobe(ByVal nMargin As Integer)

        Dim nLine_Height As Integer = FontHeight, nRightMargin As Integer

        lblSequence.Location = New Point(nMargin \ 4, nLine_Height + 2)
        cbSequence.Location = New Point(lblSequence.Location.X + lblSequence.Width + (nMargin \ 8), nLine_Height - 2)
        lblSeq_Of.Location = New Point(cbSequence.Location.X + cbSequence.Width + (nMargin \ 2), nLine_Height + 2)
        rbStrobes_8.Location = New Point(lblSeq_Of.Location.X + lblSeq_Of.Width + (nMargin \ 4), nLine_Height)
        rbStrobes_16.Location = New Point(rbStrobes_8.Location.X + rbStrobes_8.Width + (nMargin \ 4), nLine_Height)
        chkStrobe_LimitVis.Location = New Point(gbStrobe.Width - chkStrobe_LimitVis.Width - (nMargin \ 2), nLine_Height + 2)

        nRightMargin = rbStrobes_16.Location.X + rbStrobes_16.Width
        ' The seed pair starts at the right edge of rbStrobes_16 plus half the spare space. For
        ' example, with a gap from 200 to 400, a label of 50, a combo of 40 and nMargin 30 (30 \ 8
        ' = 3), the spare space is 107, half of it is 53, and the label lands at 253.
        lblStrobe_Seed.Location = New Point(nRightMargin + ((chkStrobe_LimitVis.Location.X - nRightMargin _
            - lblStrobe_Seed.Width - cbStrobe_Seed.Width - nMargin \ 8) \ 2), nLine_Height)
        cbStrobe_Seed.Location = New Point(lblStrobe_Seed.Location.X + lblStrobe_Seed.Width + (nMargin \ 8), nLine_Height - 2)

    End Sub

    ''' <summary>
    ''' Puts the period on the left and strobes-per-minute right-aligned. The on-seconds pair is
    ''' centred in the space between them, the same way as the strobe seed.
    ''' </summary>
    Private Sub Configure_Beacon(ByVal nMargin As Integer)

        Dim nLine_Height As Integer = FontHeight, nRightMargin As Integer

        lblBeacon_Period.Location = New Point(nMargin \ 4, nLine_Height + 2)
        tbBeacon_Period.Location = New Point(lblBeacon_Period.Location.X + lblBeacon_Period.Width + (nMargin \ 8), nLine_Height - 2)
        tbBeacon_Strobes.Location = New Point(gbBeacon.Width - tbBeacon_Strobes.Width - (nMargin \ 2), nLine_Height - 2)
        lblBeacon_Strobes.Location = New Point(tbBeacon_Strobes.Location.X - lblBeacon_Strobes.Width - (nMargin \ 8), nLine_Height)

        nRightMargin = tbBeacon_Period.Location.X + tbBeacon_Period.Width
        nRightMargin += ((lblBeacon_Strobes.Location.X - nRightMargin - lblBeacon_On_Sec.Width - tbBeacon_On_Sec.Width - nMargin \ 8) \ 2)
        lblBeacon_On_Sec.Location = New Point(nRightMargin, nLine_Height + 2)
        tbBeacon_On_Sec.Location = New Point(lblBeacon_On_Sec.Location.X + lblBeacon_On_Sec.Width + (nMargin \ 8), nLine_Height)

    End Sub

    ''' <summary>
    ''' Measures every colour name with a new Graphics that is disposed in Finally, and makes both
    ''' combos the widest name plus 25. An empty listColor leaves the width at 25. ConfigureDialog
    ''' reads the gbColor width computed at the end.
    ''' </summary>
    Private Sub Configure_gbColor(ByVal nMargin As Integer)

        Dim nWidth_String As Integer = 0, nLine_Height As Integer, g As Graphics

        For Each color As Common.Color In Common.listColor
            g = CreateGraphics()
            Try
                nWidth_String = Math.Max(nWidth_String, CInt(g.MeasureString(color.Name, Font).Width))
            Finally
                If g IsNot Nothing Then CType(g, IDisposable).Dispose()
            End Try
        Next

        gbColor.Height = FontHeight * 3
        nLine_Height = (gbColor.Height - FontHeight) \ 2 - 1
        cbColor_Front.Width = nWidth_String + 25       ' <---- this additional width is for the vertical scroll bar
        cbColor_Back.Width = cbColor_Front.Width

        lblColor_Front.Location = New Point(nMargin \ 4, nLine_Height + 2)
        cbColor_Front.Location = New Point(lblColor_Front.Location.X + lblColor_Front.Width + (nMargin \ 4), nLine_Height)

        lblColor_Back.Location = New Point(cbColor_Front.Location.X + cbColor_Front.Width + (nMargin \ 2), nLine_Height + 2)
        cbColor_Back.Location = New Point(lblColor_Back.Location.X + lblColor_Back.Width + (nMargin \ 4), nLine_Height)

        gbColor.Width = cbColor_Back.Location.X + cbColor_Back.Width + (nMargin \ 4)

    End Sub

    ''' <summary>
    ''' With the group height at 3 * FontHeight, nLine_Height is FontHeight - 1, which centres the
    ''' row. Heading sits on the left and slope is right-aligned.
    ''' </summary>
    Private Sub Configure_gbOrientation(ByVal nMargin As Integer)

        Dim nLine_Height As Integer = (gbOrientation.Height - FontHeight) \ 2 - 1

        tbHeading.Width = FontHeight * 4
        tbSlope.Width = tbHeading.Width

        lblHeading.Location = New Point(nMargin \ 4, nLine_Height + 2)
        tbHeading.Location = New Point(lblHeading.Location.X + lblHeading.Width + (nMargin \ 4), nLine_Height)

        tbSlope.Location = New Point(gbOrientation.Width - tbSlope.Width - (nMargin \ 2), nLine_Height)
        lblSlope.Location = New Point(tbSlope.Location.X - lblSlope.Width - (nMargin \ 4), nLine_Height + 2)

    End Sub


#End Region


End Class
End Namespace
