' Handles the events of the airfield-light form: choosing or preparing a library folder, creating,
' selecting and renaming elements, editing the element GUID, and entering light type, strobe and
' beacon settings. The handlers share form-level fields such as sPath_Library, sName_Element, the
' bType_* and bEnable_* flags, listLights and the numeric beacon values. Nearly every handler ends
' by calling EnableControls, which recomputes control enablement and btnGo's state from those
' fields. A library folder must be loaded before the element controls become usable. Choosing a
' light type sets the bType_* flags first, and InitializeControls then derives the bEnable_* flags
' from them.
Namespace FS_Airfield_Lights
Partial Public Class AF_Lights
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Lays out the visibility group on one row. The two spread boxes and their labels run from the
  ''' left; the range box is right-aligned and its label sits to its left. Spread boxes are three
  ''' font heights wide and the range box five. There is a quarter-margin gap between each label and
  ''' its box and a full margin between the horizontal and vertical pairs.
  ''' </summary>
  Private Sub Configure_gbVisibility(ByVal nMargin As Integer)
    ' Centres the row vertically. For example, group height 40 and font height 13 give (27 \ 2) -
    ' 1 = 12, and the labels go 2 px lower at 14 so their text lines up with the text-box text.
    Dim nTop As Integer = (gbVisLimits.Height - Me.FontHeight) \ 2 - 1

    tbSpread_H.Width = Me.FontHeight * 3
    tbSpread_V.Width = tbSpread_H.Width
    tbRange.Width = Me.FontHeight * 5
    lblSpread_H.Location = New System.Drawing.Point(nMargin \ 4, nTop + 2)
    tbSpread_H.Location = New System.Drawing.Point(lblSpread_H.Location.X + lblSpread_H.Width + (nMargin \ 4), nTop)
    lblSpread_V.Location = New System.Drawing.Point(tbSpread_H.Location.X + tbSpread_H.Width + nMargin, nTop + 2)
    tbSpread_V.Location = New System.Drawing.Point(lblSpread_V.Location.X + lblSpread_V.Width + (nMargin \ 4), nTop)
    ' The range box is placed before its label because the label's X is computed from the box's
    ' position.
    tbRange.Location = New System.Drawing.Point(gbVisLimits.Width - tbRange.Width - (nMargin \ 2), nTop)
    lblRange.Location = New System.Drawing.Point(tbRange.Location.X - lblRange.Width - (nMargin \ 4), nTop + 2)
  End Sub

  ''' <summary>
  ''' Recomputes enablement from the shared fields. With no library path, the element, mode and GUID
  ''' controls are disabled. btnGo needs a library, an element name and a light type. Each optional
  ''' setting (sequence, front and back colour, heading, slope, beacon timing) must either have a
  ''' value or belong to a disabled feature. For example, a non-beacon type passes the beacon test
  ''' whatever the period.
  ''' </summary>
  Private Sub EnableControls()
    Dim bEnabled As Boolean

    bEnabled = sPath_Library <> ""
    btnMakeArray.Enabled = bEnabled
    btnMakeLibrary.Enabled = bEnabled
    btnElement_New.Enabled = bEnabled
    btnElement_Edit.Enabled = bEnabled
    cbElement.Enabled = bEnabled
    chkLightOnly.Enabled = bEnabled
    chkAllInOne.Enabled = bEnabled
    lblGuid.Enabled = bEnabled
    tbGuid.Enabled = bEnabled
    gbGuid.Enabled = bEnabled

    '*** Point Light Display ***
    lblType_Light.Enabled = bEnabled
    cbType_Light.Enabled = bEnabled
    lblColor.Enabled = bEnable_Color_Front
    lblColor_Front.Enabled = bEnable_Color_Front
    cbColor_Front.Enabled = bEnable_Color_Front
    lblColor_Back.Enabled = bEnable_Color_Back
    cbColor_Back.Enabled = bEnable_Color_Back
    lblQtyBulbs.Enabled = bEnable_Color_Front      'Make consistent with "Color"
    tbQtyBulbs.Enabled = bEnable_Color_Front

    lblHeading.Enabled = bEnable_Heading
    tbHeading.Enabled = bEnable_Heading
    lblSlope.Enabled = bEnable_Slope
    tbSlope.Enabled = bEnable_Slope

    gbStrobe.Enabled = bEnable_Strobe
    lblStrobe.Enabled = bEnable_Strobe

    ' The beacon on-time box is usable only once a beacon period has been typed, whether or not it
    ' parsed.
    bEnabled = ((tbBeacon_Period.Text <> "") = True)
    lblBeacon_On_Sec.Enabled = bEnabled
    tbBeacon_On_Sec.Enabled = bEnabled

    ' The orientation group is enabled when either heading or slope applies to the current light
    ' type.
    gbOrientation.Enabled = bEnable_Heading Or bEnable_Slope
    lblOrientation.Enabled = gbOrientation.Enabled
    lblVisLimits.Enabled = bEnable_Visibility
    gbVisLimits.Enabled = bEnable_Visibility
    lblRange.Enabled = bEnable_Range
    tbRange.Enabled = bEnable_Range

    ' Shadow removal can be chosen only with a library loaded and when the element is not
    ' light-only.
    bEnabled = ((sPath_Library <> "") = True) And (bLightOnly = False)
    chkKillShadow.Enabled = bEnabled

    '*** Dynamics Panel ***
    btnGo.Enabled = (sPath_Library <> "") And
      (sName_Element <> "") And
      (cbType_Light.SelectedIndex >= 0) And
      ((cbSequence.Text <> "") Or (bEnable_Strobe = False) = True) And
      ((sColor_Front <> "") Or (bEnable_Color_Front = False) = True) And
      ((sColor_Back <> "") Or (bEnable_Color_Back = False) = True) And
      ((tbHeading.Text <> "") Or (bEnable_Heading = False) = True) And
      ((nSlope >= 0) Or (bEnable_Slope = False) = True) And
      ((bType_Beacon = False) Or
        (((nBeacon_Period > 0) And
        (nBeacon_On_Sec > 0) And
        (nBeacon_Strobes >= 0)) = True))
  End Sub

  ''' <summary>
  ''' Shared by many input boxes. Every key press, not just Return, re-evaluates enablement, so
  ''' btnGo follows typing as it happens.
  ''' </summary>
  Private Sub tb_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
    tbPath_Library.KeyDown,
    tbSpread_H.KeyDown,
    tbSpread_V.KeyDown,
    tbRange.KeyDown,
    tbPCL_Airport_OffsetUTC.KeyDown,
    tbPCL_Airport_Opens.KeyDown,
    tbPCL_Airport_Closes.KeyDown,
    tbPCL_AutoOff.KeyDown,
    tbPCL_Limit_Upper.KeyDown,
    tbPCL_Limit_Lower.KeyDown,
    cbPCL.KeyDown,
    tbHeading.KeyDown,
    tbSlope.KeyDown,
    cbColor_Front.KeyDown,
    cbColor_Back.KeyDown,
    tbQtyBulbs.KeyDown,
    cbElement.KeyDown,
    tbBeacon_On_Sec.KeyDown

    ' Return in tbPath_Library loads the library directly; in the other boxes it moves focus to btnGo.
    If e.KeyCode = Keys.Return Then
      If sender Is tbPath_Library Then
        ' Passing Nothing as the event args makes GetFolder_Library read the text box even though
        ' it still has focus.
        GetFolder_Library(sender, Nothing)
      Else
        btnGo.Focus()
      End If
    End If
    EnableControls()

  End Sub

  ''' <summary>
  ''' Switches to a library folder chosen in the dialog or typed into the box. It creates or
  ''' migrates the folder layout, upgrades old element INI files, loads Library.ini and fills the
  ''' element list.
  ''' </summary>
  Private Sub GetFolder_Library(sender As Object, e As System.EventArgs) Handles btnSelect_Library.Click, tbPath_Library.LostFocus
    Dim fldDialog As New FolderBrowserDialog()
    Dim listLines As New List(Of String)
    Dim n As Integer
    Dim sLine As String
    Dim bRelocated As Boolean
    Dim sPath_Lib9 As String
    Dim sBase_DX9 As String
    Dim sShadow_DX9 As String

    ' Saves the current library's settings before sPath_Library is replaced.
    If sPath_Library <> "" Then SaveLibraryINI()

    If sender Is btnSelect_Library Then
      ' Starts the dialog in the parent of the current library folder.
      If sPath_Library <> "" Then fldDialog.SelectedPath = System.IO.Path.GetDirectoryName(sPath_Library)
      fldDialog.ShowNewFolderButton = True
      ' On Cancel the path stays as it was, and the box is refilled with the old path.
      If fldDialog.ShowDialog = Windows.Forms.DialogResult.OK Then sPath_Library = fldDialog.SelectedPath
      fldDialog.Dispose()
      tbPath_Library.Text = sPath_Library
    ElseIf (e Is Nothing = True) Or (tbPath_Library.Focused = False) Then
      ' Reached through the Return key (e is Nothing) or through LostFocus once focus has actually
      ' left the box.
      sPath_Library = tbPath_Library.Text
    Else 'Neither - just exit
      ' A LostFocus while the box still reports focus leaves everything unchanged.
      Exit Sub
    End If
    MakeLibrary.CloseDialog()

    ' A folder that does not exist clears the box and returns focus to it for another entry.
    If FolderExists(sPath_Library, False) = True Then
      ' A library holds six subfolders: three base-model folders, Lights, INI and Arrays.
      sFolder_Bases_FS9 = "Bases\FS9"
      sFolder_Bases_FSX = "Bases\FSX"
      sFolder_Bases_PV2 = "Bases\P3Dv2"
      sPath_Lights = sPath_Library & "\Lights"
      sPath_Bases_FS9 = sPath_Library & "\" & sFolder_Bases_FS9
      sPath_Bases_FSX = sPath_Library & "\" & sFolder_Bases_FSX
      sPath_Bases_PV2 = sPath_Library & "\" & sFolder_Bases_PV2
      sPath_Lights_INI = sPath_Library & "\INI"
      sPath_Arrays = sPath_Library & "\Arrays"

      ' A completely empty folder becomes a new library without asking.
      If (My.Computer.FileSystem.GetDirectories(sPath_Library).Count = 0) And (My.Computer.FileSystem.GetFiles(sPath_Library).Count = 0) Then
        CreateFolder(sPath_Bases_FS9)
        CreateFolder(sPath_Bases_FSX)
        CreateFolder(sPath_Bases_PV2)
        CreateFolder(sPath_Lights)
        CreateFolder(sPath_Lights_INI)
        CreateFolder(sPath_Arrays)
      ElseIf (FolderExists(sPath_Bases_FS9, False) And FolderExists(sPath_Bases_FSX, False) And FolderExists(sPath_Bases_PV2, False) And FolderExists(sPath_Lights, False) And FolderExists(sPath_Lights_INI, False) And FolderExists(sPath_Arrays, False)) = False Then
        ' On Yes, the missing folders are created and an older layout is moved across. Bases\DX9
        ' goes to Bases\FS9 and Bases\DX10+ to Bases\FSX. Lights\DX9 is copied into Lights, and
        ' Lights\DX10+ is deleted without copying.
        If MsgBox("This does not appear to be a library folder.  Use it anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
          CreateFolder(sPath_Bases_FS9)
          CreateFolder(sPath_Bases_FSX)
          CreateFolder(sPath_Bases_PV2)
          CreateFolder(sPath_Lights)
          CreateFolder(sPath_Lights_INI)
          CreateFolder(sPath_Arrays)

          sPath_Lib9 = sPath_Library & "\Bases\DX9"
          If FolderExists(sPath_Lib9, False) = True Then
            CopyFiles_Wildcard(sPath_Lib9, sPath_Bases_FS9, "*.*")
            DeleteFolder(sPath_Lib9, False)
          End If
          sPath_Lib9 = sPath_Library & "\Bases\DX10+"
          If FolderExists(sPath_Lib9, False) = True Then
            CopyFiles_Wildcard(sPath_Lib9, sPath_Bases_FSX, "*.*")
            DeleteFolder(sPath_Lib9, False)
          End If
          sPath_Lib9 = sPath_Library & "\Lights"
          If FolderExists(sPath_Lib9, False) = True Then
            sPath_Lib9 &= "\DX9"
            If FolderExists(sPath_Lib9, False) = True Then
              ' Removes the trailing "\DX9" (four characters) to get back to the Lights path.
              sPath_Lib9 = sPath_Lib9.Substring(0, sPath_Lib9.Length - 4)
              CopyFiles_Wildcard(sPath_Lib9 & "\DX9", sPath_Lights, "*.*")
              DeleteFolder(sPath_Lib9 & "\DX9", False)
              DeleteFolder(sPath_Lib9 & "\DX10+", False)
            End If
          End If

        Else
          ' On No, clearing the INI path skips INI migration, Library.ini loading and the element
          ' list, though sPath_Library stays set.
          sPath_Lights_INI = ""
        End If
      End If

      bRelocated = False

      If sPath_Lights_INI <> "" Then
        ' Upgrades each element INI: the older per-renderer base-model and kill-shadow keys are
        ' replaced by one key of each.
        For Each sFileName As String In My.Computer.FileSystem.GetFiles(sPath_Lights_INI, FileIO.SearchOption.SearchTopLevelOnly)
          listLines.Clear()
          If ReadTextFile_List(sFileName, listLines) > 0 Then
            sBase_DX9 = ""
            sShadow_DX9 = ""
            ' Reset for each file, so only files that contained old keys are rewritten.
            bRelocated = False
            ' Walks backwards so RemoveAt does not shift lines not yet visited. Lines lower in the
            ' file are therefore read first.
            For n = listLines.Count - 1 To 0 Step -1
              ' A DX9 base model is taken unconditionally, so it wins over DX10+ wherever it
              ' appears.
              If listLines(n).StartsWith("Base Model for DX9=") = True Then
                sBase_DX9 = listLines(n).Substring(listLines(n).IndexOf("=") + 1).Trim
                listLines.RemoveAt(n)
                bRelocated = True
              ElseIf listLines(n).StartsWith("Base Model for DX10+=") = True Then
                ' The DX10+ base model counts only if no DX9 value has been read yet; a DX9 line
                ' higher up will still overwrite it.
                If sBase_DX9 = "" Then sBase_DX9 = listLines(n).Substring(listLines(n).IndexOf("=") + 1).Trim
                listLines.RemoveAt(n)
                bRelocated = True
              ElseIf listLines(n).StartsWith("Kill Shadow for DX9=") = True Then
                sShadow_DX9 = listLines(n).Substring(listLines(n).IndexOf("=") + 1).Trim
                listLines.RemoveAt(n)
                bRelocated = True
              ElseIf listLines(n).StartsWith("Kill Shadow for DX10+=") = True Then
                ' The DX10+ shadow value replaces a DX9 value only when a DX9 line lower in the
                ' file was already read as "False".
                If sShadow_DX9.Equals("False", StringComparison.OrdinalIgnoreCase) = True Then
                  sShadow_DX9 = listLines(n).Substring(listLines(n).IndexOf("=") + 1).Trim
                End If
                listLines.RemoveAt(n)
                bRelocated = True
              End If
            Next
            If bRelocated = True Then
              ' Both new keys go in as one list item joined by CRLF, so they are written as two
              ' lines. The base model keeps only its file name without folder or extension; for
              ' example, "C:\Lib\Bases\FS9\edge.mdl" becomes "edge".
              listLines.Add("Base Model Name=" & System.IO.Path.GetFileNameWithoutExtension(sBase_DX9) & vbCrLf &
                  "Kill Shadow=" & sShadow_DX9)
              WriteTextFile_List(sFileName, listLines)
            End If
          End If
        Next

        listLines.Clear()
        ' Library-wide settings are applied one line at a time through InitializeParameter.
        If ReadTextFile_List(sPath_Library & "\Library.ini", listLines) > 0 Then
          For Each sLine In listLines
            InitializeParameter(sLine)
          Next
        End If

        cbElement.Items.Clear()
        ' The element list comes from INI file names in the INI folder; names containing "%" are
        ' left out.
        For Each sFullName As String In My.Computer.FileSystem.GetFiles(sPath_Lights_INI, FileIO.SearchOption.SearchTopLevelOnly, "*.ini")
          sLine = System.IO.Path.GetFileNameWithoutExtension(sFullName)
          If sLine.IndexOf("%") < 0 Then cbElement.Items.Add(System.IO.Path.GetFileNameWithoutExtension(sFullName))
        Next
        ' Puts back the element name that was current before the switch.
        cbElement.Text = sName_Element
      End If
    Else
      tbPath_Library.Text = ""
      tbPath_Library.Focus()
    End If
    EnableControls()
  End Sub

  ''' <summary>
  ''' Opens the library or array dialog according to the button pressed, then refreshes enablement.
  ''' </summary>
  Private Sub Mode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMakeArray.Click, btnMakeLibrary.Click
    If sender Is btnMakeLibrary Then
      MakeLibrary.Open()
    ElseIf sender Is btnMakeArray Then
      MakeArray.Open()
    End If
    EnableControls()
  End Sub


  ''' <summary>
  ''' Clears the element fields, turns off every feature flag and asks for a new element name. The
  ''' suggested name is the selected item, or else the typed text.
  ''' </summary>
  Private Sub btnNew_Element_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnElement_New.Click
    Dim sName As String

    sName = cbElement.Text
    If cbElement.SelectedIndex >= 0 Then sName = cbElement.Items(cbElement.SelectedIndex).ToString
    ' Deselects before clearing. If an item was selected, this raises GetElement, which resets
    ' shadow, base model and GUIDs.
    cbElement.SelectedIndex = -1
    cbType_Light.Text = ""
    cbSequence.Text = ""
    cbColor_Front.Text = ""
    cbColor_Back.Text = ""
    chkStrobe_LimitVis.Checked = False
    tbBeacon_Period.Text = ""
    tbBeacon_On_Sec.Text = ""
    tbBeacon_Strobes.Text = ""
    tbSlope.Text = ""
    sName_BaseModel = ""
    chkKillShadow.Checked = False
    tbQtyBulbs.Text = ""
    tbGuid.Text = ""

    cbSequence.SelectedIndex = -1
    bEnable_Strobe = False
    bEnable_Color_Front = False
    bEnable_Color_Back = False
    bEnable_Heading = False
    bEnable_Slope = False
    EnableControls()
    ' Cancelling the input box returns an empty string, and no element is added.
    sName = InputBox("Please enter a name for the new element", "", sName)
    If sName <> "" Then
      ' A name is taken as existing only if its .mdl file is in the Lights folder.
      If FileExists(sPath_Lights & "\" & sName & ".mdl", False) = False Then
        cbElement.Items.Add(sName)
        cbElement.Text = sName
        bNewElement = True
      Else
        MsgBox("Element " & sName & """ already exists in this library.")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Loads the settings of the chosen element. With nothing selected, the element-specific fields
  ''' are reset first so values from the previous element do not carry over.
  ''' </summary>
  Private Sub GetElement(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbElement.SelectedIndexChanged
    Dim abData() As Byte = {}
    Dim sLines As New List(Of String)
    Dim sLine As String
    Dim listLights As New List(Of Library)

    If cbElement.SelectedIndex < 0 Then
      bKillShadow = False
      sName_BaseModel = ""
      chkAllInOne.Checked = False
      sGuid_Call = ""
      sGuid_Attach = ""
    End If
    sName_Element = cbElement.Text
    If sName_Element <> "" Then
      ' Each line of the element's INI file is applied through InitializeParameter, overwriting
      ' the shared fields.
      If ReadTextFile_List(sPath_Lights_INI & "\" & sName_Element & ".ini", sLines) > 0 Then
        For Each sLine In sLines
          InitializeParameter(sLine)
        Next
      End If
    End If
    ' An element with no stored GUID gets a fresh one in FS9 form, so a different GUID appears
    ' each time such an element is selected.
    If sGuid_Call = "" Then sGuid_Call = GuidToFS9Format(Guid.NewGuid.ToString)
    tbGuid.Text = sGuid_Call

    bNewElement = False
    EnableControls()
  End Sub

  ''' <summary>
  ''' Renames the current element and its files. It asks again until the name is unchanged,
  ''' cancelled or accepted.
  ''' </summary>
  Private Sub btnElement_Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnElement_Edit.Click
    Dim sName0 As String
    Dim sName1 As String
    Dim sNameMdl As String
    Dim sFullName0 As String
    Dim sFullName1 As String
    Dim nFolders As Integer
    Dim sFolder As String
    Dim n As Integer
    Dim sExtension As String
    Dim listXYZ As New List(Of String)
    Dim sFullName As String
    Dim nReply As Integer
    Dim bExists As Boolean

    sName0 = cbElement.Text
    sName1 = sName0
    sFullName0 = sPath_Lights_INI & "\" & sName0 & ".ini"
    sFolder = ""
    sNameMdl = ""
    Do
      bExists = False
      sFolder = ""
      sExtension = ".mdl"
      sName1 = InputBox("Please enter a name for the new element", "", sName1)
      ' An empty reply (Cancel) or an identical name leaves without changes.
      If (sName1 = "") Or sName1.Equals(sName0) Then Exit Do
      If sName1.Equals(sName0, StringComparison.OrdinalIgnoreCase) = False Then
        ' Case-insensitive search of the element list. If the loop finishes without Exit For, n
        ' ends at -1, so bExists is False.
        For n = cbElement.Items.Count - 1 To 0 Step -1
          If cbElement.Items(n).ToString.Equals(sName1, StringComparison.OrdinalIgnoreCase) = True Then Exit For
        Next
        bExists = (n >= 0)
      End If

      ' A name already in the list skips the file checks and asks again. A change in
      ' capitalization alone also skips them and goes straight to renaming.
      If (bExists = True) Or (sName1.Equals(sName0, StringComparison.OrdinalIgnoreCase) = True) Then
        'Conflict, Cancel or just change capitalization?
      Else
        ' Checks for the new name's .mdl in the three base folders and in Lights, then its .asm in
        ' Lights; case 4 keeps the Lights folder. Case 5 clears the extension and leaves.
        For nFolders = 0 To 5
          Select Case nFolders
            Case 0
              sFolder = sPath_Bases_FS9
            Case 1
              sFolder = sPath_Bases_FSX
            Case 2
              sFolder = sPath_Bases_PV2
            Case 3
              sFolder = sPath_Lights
            Case 4
              sExtension = ".asm"
            Case Else
              sExtension = ""
              Exit For
          End Select
          sFullName = sFolder & "\" & sName1 & sExtension
          If FileExists(sFullName, False) = True Then
            nReply = MsgBox("""" & sName1 & sExtension & """ already exists in """ & sFolder & """.  It will be overwritten. Continue with this element name (or Cancel edit)?", MsgBoxStyle.YesNoCancel)
            If nReply = MsgBoxResult.Cancel Then
              Exit Sub
            ElseIf nReply = MsgBoxResult.No Then
              Exit For
            End If
          End If
        Next
        ' sExtension is still set only if the user answered No, which counts as a conflict and
        ' asks for a name again. Yes answers continue the checks.
        bExists = (sExtension <> "")
      End If
      If bExists = False Then
        ' The old name, if listed, is removed and the new name is added at the end of the list.
        cbElement.Items.Remove(sName0)
        cbElement.Items.Add(sName1)
        cbElement.Text = sName1

        ' From here sNameMdl holds the old name and sName0 the new one.
        sNameMdl = sName0
        sName0 = sName1

        ' Renames each file: .mdl in the three base folders, .asm in Lights (case 3), .mdl in
        ' Lights (case 4 keeps the folder) and .ini in the INI folder.
        For nFolders = 0 To 5
          Select Case nFolders
            Case 0
              sExtension = ".mdl"
              sFolder = sPath_Bases_FS9
            Case 1
              sFolder = sPath_Bases_FSX
            Case 2
              sFolder = sPath_Bases_PV2
            Case 3
              sExtension = ".asm"
              sFolder = sPath_Lights
            Case 4
              sExtension = ".mdl"
            Case 5
              sFolder = sPath_Lights_INI
              sExtension = ".ini"
          End Select
          sFullName0 = sFolder & "\" & sNameMdl & sExtension
          If FileExists(sFullName0, False) = True Then
            ' A name that differs only in case is passed through a temporary .xyz copy instead of
            ' being renamed onto itself on the case-insensitive Windows file system.
            If sName1.Equals(sNameMdl, StringComparison.OrdinalIgnoreCase) = True Then       'New name differs only in capitalization
              CopyFile(sFullName0, sFullName0 & ".xyz", True)
              DeleteFile(sFullName0)
              RenameFile(sFullName0 & ".xyz", sName0 & sExtension)
            Else
              sFullName1 = sFolder & "\" & sName0 & sExtension
              ' Any file already using the new name is deleted first; the user agreed to overwrite
              ' it in the check above.
              DeleteFile(sFullName1)
              RenameFile(sFullName0, sName0 & sExtension)
            End If
          End If
        Next
        Exit Do

      End If
      ' A message appears only after the folder scan ran and the user answered No. A name already
      ' in the list asks again without a message, because sFolder is still empty.
      If sFolder <> "" Then
        If sFolder = "*" Then
          sNameMdl = "Unable to determine Base Filename from """ & sName0 & """."
        Else
          sNameMdl = "Element """ & sName1 & """ already exists."
        End If
        MsgBox(sNameMdl, MsgBoxStyle.Critical)
      End If
    Loop
    EnableControls()

  End Sub

  Private Sub chkLightOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLightOnly.CheckedChanged
    ' Each checkbox handler copies its state into the shared flag and refreshes enablement.
    bLightOnly = chkLightOnly.Checked
    EnableControls()
  End Sub

  Private Sub chkAllinOne_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllInOne.CheckedChanged
    bAllInOne = chkAllInOne.Checked
    EnableControls()
  End Sub


  Private Sub chkKillShadow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkKillShadow.CheckedChanged
    bKillShadow = chkKillShadow.Checked
    EnableControls()
  End Sub

  Private Sub btnNew_Guid_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewGuid.Click
    ' Makes a new FS9-form GUID and shows it in the selected format through rbGuid_Click. Writing
    ' the box raises tbGuid_TextChanged.
    sGuid_Call = GuidToFS9Format(Guid.NewGuid.ToString)
    rbGuid_Click(Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Reads a typed or pasted GUID. Text of 32 or more characters with no hyphen is kept as FS9
  ''' form. Text of 36 characters with hyphens is taken as standard form and converted. Other text
  ''' leaves sGuid_Call unchanged. An accepted GUID clears sGuid_Attach.
  ''' </summary>
  Private Sub tbGuid_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbGuid.TextChanged
    If tbGuid.Text.Length >= 32 Then
      If tbGuid.Text.IndexOf("-") < 0 Then
        sGuid_Call = tbGuid.Text
        sGuid_Attach = ""
        ' Checking a radio button that was not already checked raises rbGuid_Click, which rewrites
        ' the box in that format.
        rbGuid_FS9.Checked = True
      ElseIf tbGuid.Text.Length = 36 Then
        sGuid_Call = GuidToFS9Format(tbGuid.Text)
        sGuid_Attach = ""
        rbGuid_Std.Checked = True
      End If
    End If
    EnableControls()
  End Sub

  ''' <summary>
  ''' sGuid_Call is kept in FS9 form; this only changes how the box displays it.
  ''' </summary>
  Private Sub rbGuid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbGuid_Std.CheckedChanged, rbGuid_FS9.CheckedChanged
    If rbGuid_FS9.Checked = True Then
      tbGuid.Text = sGuid_Call
    Else
      tbGuid.Text = GuidFromFS9Format(sGuid_Call)
    End If
  End Sub

  ''' <summary>
  ''' The selected index is used for both the combo items and listLights. Style, bulb count and base
  ''' model are copied from that entry before the type flags are set.
  ''' </summary>
  Private Sub cbLightType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbType_Light.SelectedIndexChanged
    iLightType = cbType_Light.SelectedIndex

    If ((iLightType >= 0) And (iLightType < cbType_Light.Items.Count)) Then
      sType_Light = listLights(iLightType).Style
      nQtyBulbs = listLights(iLightType).Qty_Bulbs
      sName_BaseModel = listLights(iLightType).BaseModel

      bType_Omni = sType_Light.Equals("OMNI", StringComparison.OrdinalIgnoreCase)
      bType_Approach = sType_Light.Equals("APPROACH", StringComparison.OrdinalIgnoreCase)
      bType_Split = sType_Light.Equals("SPLIT", StringComparison.OrdinalIgnoreCase)
      bType_PAPI = sType_Light.Equals("PAPI", StringComparison.OrdinalIgnoreCase)
      bType_VASI = sType_Light.Equals("VASI", StringComparison.OrdinalIgnoreCase)
      bType_Wigwag = sType_Light.Equals("WIGWAG", StringComparison.OrdinalIgnoreCase)
      bType_Strobe = sType_Light.Equals("STROBE", StringComparison.OrdinalIgnoreCase)
      ' BEACON_S counts as a beacon too, and it also defaults to 30 beacon strobes.
      bType_Beacon = sType_Light.Equals("BEACON", StringComparison.OrdinalIgnoreCase) Or sType_Light.Equals("BEACON_S", StringComparison.OrdinalIgnoreCase)

      If sType_Light.Equals("BEACON_S", StringComparison.OrdinalIgnoreCase) Then
        tbBeacon_Strobes.Text = "30"
      End If
      ' Must run before InitializeControls, which relies on the type flags set here.
      ConfigureDialog()
      InitializeControls()
    End If
  End Sub

  ''' <summary>
  ''' Fills in per-type defaults, then derives the bEnable_* flags and fills the visibility and bulb
  ''' boxes. Empty boxes get defaults; boxes whose feature is disabled are cleared.
  ''' </summary>
  Private Sub InitializeControls()
    If bType_Wigwag = True Then
      cbColor_Front.Text = "Amber"
    ElseIf bType_Strobe = True Then
      cbColor_Front.Text = "Strobe"
      If chkStrobe_LimitVis.Checked = True Then
        ' A strobe with limited visibility defaults to a 180-degree spread each way when the boxes
        ' are empty.
        If tbSpread_H.Text = "" Then tbSpread_H.Text = "180"
        If tbSpread_V.Text = "" Then tbSpread_V.Text = "180"
      End If
    ElseIf bType_PAPI Or bType_VASI Then
      If tbSlope.Text = "" Then
        tbSlope.Text = "3.0"
        ' Calls the orientation handler directly so the default slope is parsed as though typed.
        tbOrientation_LostFocus(tbSlope, Nothing)
      End If
    ElseIf bType_Beacon = True Then
      If tbBeacon_Period.Text = "" Then tbBeacon_Period.Text = "2"
      If tbBeacon_On_Sec.Text = "" Then tbBeacon_On_Sec.Text = "1"
    End If

    bEnable_Strobe = bType_Strobe
    ' The front colour can be chosen only for types without a fixed colour. For example, a wigwag
    ' is always Amber and a strobe is "Strobe".
    bEnable_Color_Front = (bType_VASI Or bType_PAPI Or bType_Wigwag Or bType_Strobe Or bType_Beacon) = False
    bEnable_Color_Back = bType_Split
    bEnable_Slope = (bType_PAPI Or bType_VASI Or bType_Approach)
    ' Heading applies to the slope types, wigwags, split lights and strobes with limited
    ' visibility.
    bEnable_Heading = bEnable_Slope Or bType_Wigwag Or bType_Split Or (bType_Strobe And chkStrobe_LimitVis.Checked = True)
    ' Spread is enabled when the light-type entry has a default value, or for a strobe with
    ' limited visibility.
    bEnable_Spread_H = (listLights(iLightType).Spread_H <> "") Or (bType_Strobe And chkStrobe_LimitVis.Checked = True)
    bEnable_Spread_V = (listLights(iLightType).Spread_V <> "") Or (bType_Strobe And chkStrobe_LimitVis.Checked = True)
    bEnable_Range = (listLights(iLightType).Range_M <> "")
    bEnable_Visibility = bEnable_Spread_H Or bEnable_Spread_V Or bEnable_Range

    EnableControls()
    ' Lets pending window messages run before the boxes below are filled.
    System.Windows.Forms.Application.DoEvents()

    If bEnable_Visibility = True Then
      If tbSpread_H.Text = "" Then tbSpread_H.Text = listLights(iLightType).Spread_H
      If tbSpread_V.Text = "" Then tbSpread_V.Text = listLights(iLightType).Spread_V
    Else
      tbSpread_H.Text = ""
      tbSpread_V.Text = ""
    End If
    ' The LostFocus handlers are called directly so the new or cleared values are parsed.
    tbVisibility_LostFocus(tbSpread_H, Nothing)
    tbVisibility_LostFocus(tbSpread_V, Nothing)
    If bEnable_Range = True Then
      If tbRange.Text = "" Then tbRange.Text = listLights(iLightType).Range_M
    Else
      tbRange.Text = ""
    End If
    tbVisibility_LostFocus(tbRange, Nothing)

    ' The bulb count from the light type is only a default and never overwrites an entry.
    If tbQtyBulbs.Text = "" Then tbQtyBulbs.Text = nQtyBulbs.ToString
    ' Runs again so btnGo reflects the values just filled in.
    EnableControls()
  End Sub

  Private Sub cbSequence_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSequence.SelectedIndexChanged
    ' Text that does not parse sets the field to 0.
    Integer.TryParse(cbSequence.Text, nSequence)
    EnableControls()
  End Sub

  Private Sub cbStrobe_Seed_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbStrobe_Seed.SelectedIndexChanged
    Integer.TryParse(cbStrobe_Seed.Text, nSeed)
    EnableControls()
  End Sub

  Private Sub rbFlashes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbStrobes_16.CheckedChanged, rbStrobes_8.CheckedChanged
    ' If neither button is checked, nStrobes keeps its previous value.
    If rbStrobes_8.Checked Then
      nStrobes = 8
    ElseIf rbStrobes_16.Checked Then
      nStrobes = 16
    End If
    EnableControls()
  End Sub

  Private Sub chkStrobe_LimitVis_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStrobe_LimitVis.CheckedChanged
    ' Toggling limited visibility re-derives heading and spread enablement and their defaults.
    InitializeControls()
  End Sub

  Private Sub tbBeacon_Period_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbBeacon_Period.LostFocus,
                                                                                         tbBeacon_Period.TextChanged
    Integer.TryParse(tbBeacon_Period.Text, nBeacon_Period)
    ' Accepts 1 to 30. Non-empty text that does not parse gives 0 and is rejected; empty text gives
    ' 0 without a message. The check runs on every keystroke as well as on leaving the box.
    If ((nBeacon_Period > 30) Or (nBeacon_Period <= 0)) And (tbBeacon_Period.Text <> "") Then
      MsgBox("Beacon period must be a positive number < 30", MsgBoxStyle.SystemModal)
      ' Focus goes back to the box so the entry can be corrected.
      If tbBeacon_Period.Focused = False Then tbBeacon_Period.Focus()
      ' A rejected period is stored as 0, which keeps btnGo disabled for beacon types.
      nBeacon_Period = 0
    End If
    EnableControls()
  End Sub

  Private Sub tbBeacon_On_Sec_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbBeacon_On_Sec.LostFocus,
                                                                                          tbBeacon_On_Sec.TextChanged
    Dim dMax As Double

    ' The on-time limit is three quarters of the seconds per flash, with the period floored at 4.
    ' Period 2 gives 60 / 4 * 0.75 = 11.25, and period 10 gives 60 / 10 * 0.75 = 4.5.
    dMax = 60.0 / Math.Max(nBeacon_Period, 4) * 3.0 / 4.0
    Single.TryParse(tbBeacon_On_Sec.Text, nBeacon_On_Sec)
    ' Values above the limit, or zero and below, are rejected when the box is not empty. Text that
    ' does not parse reads as 0 and is rejected too.
    If ((nBeacon_On_Sec > dMax) Or (nBeacon_On_Sec <= 0)) And (tbBeacon_On_Sec.Text <> "") Then
      MsgBox("Beacon on-time must be a positive number < " & dMax.ToString("0.##"), MsgBoxStyle.SystemModal)
      If tbBeacon_On_Sec.Focused = False Then tbBeacon_On_Sec.Focus()
      nBeacon_On_Sec = 0
    End If

    EnableControls()
  End Sub

  ''' <summary>
  ''' Checked only on leaving the box. Negative values are rejected, and text that does not parse
  ''' becomes 0, which is accepted.
  ''' </summary>
  Private Sub tbBeacon_Strobe_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbBeacon_Strobes.LostFocus
    Integer.TryParse(tbBeacon_Strobes.Text, nBeacon_Strobes)
    If nBeacon_Strobes < 0 Then
      MsgBox("Beacon strobes must be 0 or a positive number", MsgBoxStyle.SystemModal)
      If tbBeacon_Strobes.Focused = False Then tbBeacon_Strobes.Focus()
      nBeacon_Strobes = 0
    End If
    EnableControls()
  End Sub

End Class
End Namespace
