Imports System.IO
Imports FS_Airfield_Lights.Common


Namespace FS_Airfield_Lights
Partial Public Class AF_Lights
    Inherits System.Windows.Forms.Form


    Private Sub tbQtyBulbs_textChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbQtyBulbs.LostFocus
        ' Runs when the box loses focus. TryParse leaves nQtyBulbs at 0 for non-numeric text, so
        ' such text fails the 1 to 10 check just like "0" or "11". EnableControls runs whether or
        ' not the value was accepted.
        Integer.TryParse(tbQtyBulbs.Text, nQtyBulbs)
        If nQtyBulbs < 1 Or nQtyBulbs > 10 Then
            MsgBox("Must be a positive number <= 10.", MsgBoxStyle.SystemModal)
            DirectCast(sender, TextBox).Focus()
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' Checks the front and back colour combos on every selection change and focus loss. An entry
    ''' is either a list item or a typed hex RGB value below &amp;H1000000. Only the raw text is
    ''' stored, not the parsed number.
    ''' </summary>
    Private Sub cbColor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbColor_Front.LostFocus, cbColor_Front.SelectedIndexChanged, cbColor_Back.LostFocus, cbColor_Back.SelectedIndexChanged
        Dim bErrorFound As Boolean = False
        Dim cb As ComboBox = DirectCast(sender, ComboBox)
        Dim nColor As Integer
        ' "Do Until 0" never ends on its condition, and every path reaches an Exit Do. The loop
        ' therefore runs once and serves only as a block that can be left early.
        Do Until 0
            Dim sColor As String = cb.Text
            ' Empty text is accepted without an error and stored as an empty colour string.
            If sColor = "" Then Exit Do
            Try
                ' A selected list item is taken as valid without hex parsing, so list entries need
                ' not be hex.
                If cb.SelectedIndex >= 0 Then
                    Exit Do
                End If
                nColor = Integer.Parse(sColor, Globalization.NumberStyles.HexNumber)
                ' For example, "FF8000" parses to 16744448 and is accepted, while "1000000" parses
                ' to 16777216 and is rejected. Non-hex text makes Parse throw, which is caught
                ' below.
                If nColor >= &H1000000 Then
                    bErrorFound = True
                End If
            Catch ex As Exception
                bErrorFound = True
            End Try
            Exit Do
        Loop
        If bErrorFound Then
            MsgBox("Entry must be a valid hexadecimal number of 6 or fewer characters.", MsgBoxStyle.SystemModal)
            DirectCast(sender, ComboBox).Focus()
        Else
            ' Only reached when there is no error; after an error the previous sColor_Front or
            ' sColor_Back value is kept.
            If sender Is cbColor_Front Then
                sColor_Front = cb.Text
            Else
                If sender Is cbColor_Back Then
                    sColor_Back = cb.Text
                End If
            End If
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' A blank heading is stored as -1 and a blank slope as 0. A rejected value leaves the previous
    ''' nHeading or nSlope in place and skips EnableControls.
    ''' </summary>
    Private Sub tbOrientation_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbHeading.LostFocus, tbSlope.LostFocus
        Dim nValue As Single
        Dim sError As String = ""
        Dim tb As TextBox = DirectCast(sender, TextBox)
        ' "Loop Until 1" ends after a single pass, so this Do block only provides Exit Do as an
        ' early exit.
        Do
            If tb.Text = "" Then
                If sender Is tbHeading Then
                    nHeading = -1
                Else
                    If sender Is tbSlope Then
                        nSlope = 0
                    End If
                End If
                Exit Do
            End If
            Try
                nValue = Single.Parse(tb.Text, Globalization.NumberStyles.Float)
                If sender Is tbHeading Then
                    ' The upper bound is exclusive, so 359.9 is accepted and 360 is rejected. The
                    ' slope check below includes 90.
                    If nValue >= 0 And nValue < 360 Then
                        nHeading = nValue
                        Exit Do
                    Else
                        sError = "positive and less than 360"
                    End If
                    Exit Do
                End If
                If sender Is tbSlope Then
                    If nValue >= 0 And nValue <= 90 Then
                        nSlope = nValue
                    Else
                        sError = "in range 0-90"
                    End If
                End If
            Catch ex As Exception
                sError = "a valid number"
            End Try
        Loop Until 1
        If sError <> "" Then
            MsgBox("Must be " & sError & ".", MsgBoxStyle.SystemModal)
            DirectCast(sender, TextBox).Focus()
        Else
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Range has no upper limit, while both spreads must be 0 to 180. Blank text stores 0 for
    ''' whichever box lost focus.
    ''' </summary>
    Private Sub tbVisibility_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbRange.LostFocus, tbSpread_H.LostFocus, tbSpread_V.LostFocus
        Dim n As Integer
        Dim msg As String = ""
        Dim tb As TextBox = DirectCast(sender, TextBox)
        Do
            If tb.Text = "" Then
                If sender Is tbRange Then
                    nRange_M = 0
                Else
                    If sender Is tbSpread_H Then
                        nSpread_H = 0
                    Else
                        If sender Is tbSpread_V Then
                            nSpread_V = 0
                        End If
                    End If
                End If
                Exit Do
            End If
            Try
                ' With NumberStyles.Float, Integer.Parse accepts "1e2" as 100 and "12.0" as 12.
                ' "12.5" throws because it has a non-zero fraction, and the Catch reports that as
                ' invalid.
                n = Integer.Parse(tb.Text, Globalization.NumberStyles.Float)
                If n >= 0 Then
                    If sender Is tbRange Then
                        nRange_M = n
                        Exit Do
                    Else
                        If n <= 180 Then
                            If sender Is tbSpread_H Then
                                nSpread_H = n
                            Else
                                If sender Is tbSpread_V Then
                                    nSpread_V = n
                                End If
                            End If
                            Exit Do
                        Else
                            msg = "in range 0-180"
                        End If
                    End If
                Else
                    msg = "0 or a positive number."
                End If
            Catch ex As Exception
                msg = "0 or a valid positive number."
            End Try
        Loop Until 1
        If msg <> "" Then
            MsgBox("Must be " & msg & ".", MsgBoxStyle.SystemModal)
            DirectCast(sender, TextBox).Focus()
        Else
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Reads a hex address from the first word of the combo text. For example, "0D0Ch Lights"
    ''' becomes "0D0Ch", then "0D0C" once the trailing h is removed, and finally 3340.
    ''' </summary>
    Private Sub cbPCL_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPCL.LostFocus, cbPCL.SelectedIndexChanged
        Dim bErrorFound As Boolean = False
        Dim s As String = cbPCL.Text.Trim
        Dim i As Integer
        If s <> "" Then
            i = s.IndexOf(" ")
            If i > 0 Then
                s = s.Substring(0, i)
            End If
            Try
                If s.EndsWith("h", StringComparison.OrdinalIgnoreCase) Then
                    s = s.Substring(0, s.Length - 1)
                End If
                nPCL_Address = Integer.Parse(s, Globalization.NumberStyles.HexNumber)
                ' Typed entries are rewritten in a standard form of four lowercase hex digits plus
                ' "h", so "d0c" becomes "0d0ch". List selections keep their own text.
                If cbPCL.SelectedIndex < 0 Then
                    cbPCL.Text = nPCL_Address.ToString("x4") & "h"
                End If
            Catch ex As Exception
                ' On a parse failure nPCL_Address keeps its previous value, yet EnableControls
                ' still runs below.
                MsgBox("Must be a valid positive 4-character hexadecimal number.", MsgBoxStyle.SystemModal)
                cbPCL.Focus()
            End Try
        Else
            nPCL_Address = 0
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' A value ending in "h" is read as hex and one without it as a signed decimal Short. A blank
    ''' box leaves the stored limit unchanged.
    ''' </summary>
    Private Sub tbPCL_Variable_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPCL_Limit_Lower.LostFocus, tbPCL_Limit_Upper.LostFocus
        Dim bErrorFound As Boolean = False
        Dim i As Integer
        Dim tb As TextBox = DirectCast(sender, TextBox)
        Dim s As String = tb.Text.Trim
        If s <> "" Then
            Try
                If s.EndsWith("h", StringComparison.OrdinalIgnoreCase) Then
                    If s.EndsWith("h", StringComparison.OrdinalIgnoreCase) Then
                        s = s.Substring(0, s.Length - 1)
                    End If
                    i = Integer.Parse(s, Globalization.NumberStyles.HexNumber)
                    ' Hex values can run from -32768 to 65535. For example, "8000h" gives 32768,
                    ' which is accepted and shown again as "8000h".
                    If i < Short.MinValue Or i > UShort.MaxValue Then Throw New OverflowException
                    tb.Text = i.ToString("x4") & "h"
                Else
                    ' Decimal input outside -32768 to 32767, such as "40000", makes Short.Parse
                    ' throw. That exception leads to the message below.
                    i = Short.Parse(s)
                End If
                If sender Is tbPCL_Limit_Lower Then
                    nPCL_Limit_Lower = i
                Else
                    nPCL_Limit_Upper = i
                End If
            Catch ex As Exception
                MsgBox("Must be a 4-character hexadecimal number or an integer between -32768 and 32767.", MsgBoxStyle.SystemModal)
                tb.Focus()
            End Try
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' A blank box stores -1. Otherwise the text goes through Utilities.ValidateUserEnteredTime,
    ''' where an empty result means rejection. The returned text is written back to the box before
    ''' TimeValue converts it.
    ''' </summary>
    Private Sub tbPCL_Airport_Opens_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPCL_Airport_Opens.LostFocus
        If tbPCL_Airport_Opens.Text <> "" Then
            Dim sTime As String = Utilities.ValidateUserEnteredTime(tbPCL_Airport_Opens.Text, True)
            If sTime <> "" Then
                tbPCL_Airport_Opens.Text = sTime
                nPCL_Airport_Opens = Utilities.TimeValue(sTime)
            Else
                MsgBox("Invalid time entry")
                tbPCL_Airport_Opens.Focus()
            End If
        Else
            nPCL_Airport_Opens = -1
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' Works the same way as the opening-time handler: blank stores -1, and an accepted time is
    ''' written back in its validated form.
    ''' </summary>
    Private Sub tbPCL_Airport_Closes_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPCL_Airport_Closes.LostFocus
        If tbPCL_Airport_Closes.Text <> "" Then
            Dim sTime As String = Utilities.ValidateUserEnteredTime(tbPCL_Airport_Closes.Text, True)
            If sTime <> "" Then
                tbPCL_Airport_Closes.Text = sTime
                nPCL_Airport_Closes = Utilities.TimeValue(sTime)
            Else
                MsgBox("Invalid time entry")
                tbPCL_Airport_Closes.Focus()
            End If
        Else
            nPCL_Airport_Closes = -1
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' The offset is entered in hours and stored in minutes. For example, "5.5" becomes 330, and
    ''' "-13" becomes -780, which is outside ±720 and so rejected. Unlike the other handlers, this
    ''' one never calls EnableControls.
    ''' </summary>
    Private Sub tbPCL_Airport_OffsetUTC_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPCL_Airport_OffsetUTC.LostFocus
        Dim bError As Boolean = False
        If tbPCL_Airport_OffsetUTC.Text <> "" Then
            Try
                nPCL_Airport_OffsetUTC = CInt(Single.Parse(tbPCL_Airport_OffsetUTC.Text) * 60)
                bError = nPCL_Airport_OffsetUTC < -720 Or nPCL_Airport_OffsetUTC > 720
            Catch ex As Exception
                bError = True
            End Try
        Else
            ' A blank box stores 0, and the text below then shows "0".
            nPCL_Airport_OffsetUTC = 0
        End If
        If Not bError Then
            ' The stored minutes are turned back into hours for display, so 330 is shown as "5.5".
            tbPCL_Airport_OffsetUTC.Text = (nPCL_Airport_OffsetUTC / 60).ToString("0.#")
        Else
            MsgBox("Must enter a number betweem -12 and +12")
            tbPCL_Airport_OffsetUTC.Focus()
        End If
    End Sub

    ''' <summary>
    ''' A blank box stores 0. On rejection, nPCL_AutoOff may already hold the negative number that
    ''' was parsed.
    ''' </summary>
    Private Sub tbPCL_AutoOff_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPCL_AutoOff.LostFocus
        If tbPCL_AutoOff.Text <> "" Then
            Dim bError As Boolean
            Try
                nPCL_AutoOff = Integer.Parse(tbPCL_AutoOff.Text)
                bError = nPCL_AutoOff < 0
            Catch ex As Exception
                bError = True
            End Try
            If bError Then
                MsgBox("Must be 0 or a positive number ")
                tbPCL_AutoOff.Focus()
            End If
        Else
            nPCL_AutoOff = 0
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' Copies the form's stored field values into a new Common.Model. Values behind a bEnable_ flag
    ''' are copied only when that flag is set; otherwise the Model keeps its own default.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim model As New Common.Model
        With model
            .ElementName = Me.sName_Element
            .BaseModel = Me.sName_BaseModel
            .KillShadow = Me.bKillShadow
            .LightTypeIndex = Me.iLightType
            .LightOnly = Me.bLightOnly
            .AllInOne = Me.bAllInOne
            If bEnable_Color_Front Then .Color_Front = Me.sColor_Front
            If bEnable_Color_Back Then .Color_Back = Me.sColor_Back
            .QtyBulbs = Me.nQtyBulbs
            .Strobe_Sequence = Me.nSequence
            .Strobe_Seed = Me.nSeed
            .Strobe_Flashes = Me.nStrobes
            .QtyBulbs = Me.nQtyBulbs
            If bEnable_Heading Then .Heading = Me.nHeading
            If bEnable_Slope Then .Slope = Me.nSlope
            If bEnable_Visibility Then
                .Spread_H = Me.nSpread_H
                .Spread_V = Me.nSpread_V
            End If
            If bEnable_Range Then .Range_M = Me.nRange_M
            .Guid_Call = Me.sGuid_Call
            .Guid_Attach = Me.sGuid_Attach
            .Beacon_Period = nBeacon_Period
            .Beacon_Strobes = nBeacon_Strobes
            .Beacon_On_Sec = nBeacon_On_Sec
        End With
        ' The INI file is written only when MakeModels.Make returns True. It is named after the
        ' element and goes in the sPath_Lights_INI folder, with its text built from the same
        ' model.
        If MakeModels.Make(model, -1, -1) Then
            Dim Path As String = sPath_Lights_INI & "\" & model.ElementName & ".ini"
            Dim Text As String = Common.MakeModelIni(model)
            If Utilities.WriteTextFile(Path, Text, False) Then
                ' The confirmation appears only if WriteTextFile reports success.
                MessageBox_NonModal.MsgBox_NonModal("Light INI file saved.", 0, 5000, False)
            End If
        End If
    End Sub
End Class
End Namespace
