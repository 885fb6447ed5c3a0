' Loads colour definitions from Colors.txt into listColor and light models from Lights.txt plus
' BaseModels.txt into listLights, then serves lookups over both lists. The colour list is
' bracketed by empty ColorDef entries, so real colours start at index 1, and the lookup and RGB
' helpers index into it directly. Model positions are merged into each Light only after all of
' Lights.txt has parsed. The lists must therefore be built before any lookup, combo fill or RGB
' conversion is called.
Imports System.Math
Imports System.Drawing.Color

Namespace SYRARIX
Module Lists
#Region " Color "
	''' <summary>
	''' Each non-comment line is Name|RRGGBB, optionally followed by
	''' Umin|Umax|Vmin|Vmax|RGB_Adjust|Light_Size_Mult|Effect_Name (nine fields in all). A line
	''' starting with "*" marks every later entry UserColor False, and a line starting with "%"
	''' stops reading. If the reader reports nothing, listColor is left as it was.
	''' </summary>
	Friend Function MakeColorsList() As Boolean
		Dim ndx As Integer
		Dim cD As Definitions.ColorDef
		Dim values() As String
		Dim arrList As New List(Of String)

		If Files_Text.ReadTextFile_List(Application.StartupPath & "\Colors.txt", arrList) > 0 Then
			listColor.Add(New Definitions.ColorDef)					' Place dummy entry at start of list
			Dim bDefaultColor As Boolean = True
			Try
				For Each s As String In arrList
					If s <> "" And Not s.StartsWith(";") Then			' Ignore empty lines & comments

						If s.StartsWith("%") Then	' If reach end of list
							Exit Try
						ElseIf s.StartsWith("*") Then
							bDefaultColor = False
						Else
							values = Strings.Split(s, "|")
							cD = New Definitions.ColorDef
							cD.Name = values(0).Trim
							If values.Count >= 2 Then
								' Prefixing "FF" makes the alpha byte opaque, so "804020" is
								' stored as &HFF804020. Lines with one field leave ARGB unset.
								cD.ARGB = Int32.Parse("FF" & values(1).Trim, Globalization.NumberStyles.HexNumber)
							End If
							' The extra fields are read only when there are exactly nine, and
							' commas are turned into dots before parsing.
							If values.Count = 9 Then
								cD.Umin = Single.Parse(values(2).Trim.Replace(",", "."))
								cD.Umax = Single.Parse(values(3).Trim.Replace(",", "."))
								cD.Vmin = Single.Parse(values(4).Trim.Replace(",", "."))
								cD.Vmax = Single.Parse(values(5).Trim.Replace(",", "."))
								cD.RGB_Adjust = CInt(values(6).Trim)
								cD.Light_Size_Mult = Single.Parse(values(7).Trim.Replace(",", "."))
								cD.Effect_Name = values(8).Trim
							End If
							cD.UserColor = bDefaultColor
							listColor.Add(cD)
						End If
					End If
				Next

			Catch ex As Exception
				' After a parse failure the list is left empty and the load reports failure.
				listColor.Clear()
				Return False
			End Try

			' Exit Try on "%" still reaches this line, so the trailing dummy is added whether or
			' not an end marker was found.
			listColor.Add(New Definitions.ColorDef)					' Place dummy entry at end of list

		End If

		Return (listColor.Count > 0)
	End Function

	''' <summary>
	''' Entries 1 to 6 are always listed, and entries 7 to 9 only when their ARGB is non-zero.
	''' listColor must therefore hold at least ten entries.
	''' </summary>
	Friend Sub FillColorCB(ByRef cb As ComboBox)
		Dim ndx As Integer
		cb.Items.Clear()
		For ndx = 1 To 9
			If ndx < 7 Or listColor(ndx).ARGB <> 0 Then
				cb.Items.Add(listColor(ndx).Name)
			End If
		Next
	End Sub

	''' <summary>
	''' Any index outside aColorName yields an empty string instead of raising.
	''' </summary>
	Friend Function ColorName(ByVal iColor As Integer) As String
		If iColor >= 0 And iColor < aColorName.Count Then
			ColorName = aColorName(iColor)
		Else
			ColorName = ""
		End If
	End Function

	Friend Function ColorIndex(ByVal sColor As String) As Integer
		Dim iM As Integer
		Dim ndxColor As Integer

		iM = aColorName.Count - 1
		' If nothing matches, the loop ends with ndxColor at 0.
		For ndxColor = iM To 1 Step -1								' Ignore 0 entry (no color)
			If aColorName(ndxColor).Equals(sColor, StringComparison.OrdinalIgnoreCase) Then
				Exit For
			End If
		Next

		' Masking keeps only the low four bits, so 17 would come back as 1.
		Return ndxColor And &HF										' Ignore auto_white entry (color 8)
	End Function

	Friend Function ColorIndex_List(ByVal sColor As String) As Integer
		Dim iM As Integer
		Dim ndxColor As Integer

		iM = listColor.Count - 1
		' The search runs backwards, so with duplicate names the last one wins. An unknown name
		' returns 0, which is the leading dummy entry.
		For ndxColor = iM To 1 Step -1								' Ignore 0 entry (no color)
			If listColor(ndxColor).Name.Equals(sColor, StringComparison.OrdinalIgnoreCase) Then
				Exit For
			End If
		Next

		Return ndxColor
	End Function

	''' <summary>
	''' The result is in the form "0rrggbbh" with lowercase hex, for example &amp;H402010 gives
	''' "0402010h".
	''' </summary>
	Friend Function GetColorRGB(ByVal colorNdx As Integer) As String
		Dim iColor_rgb As Integer

		iColor_rgb = Color2RGB(colorNdx, 1.0)
		Return "0" & iColor_rgb.ToString("x6") & "h"						' Format to hex
	End Function

	''' <summary>
	''' Same as GetColorRGB but with "ff" as an alpha prefix, e.g. "0ff402010h".
	''' </summary>
	Friend Function GetColorARGB(ByVal iColor As Integer, ByVal nAdjust As Single) As String
        Dim iColor_argb As Integer

        iColor_argb = Color2RGB(iColor, nAdjust)
        Return "0ff" & iColor_argb.ToString("x6") & "h"					' Format	 to hex
    End Function

	''' <summary>
	''' Each channel is scaled by RGB_Adjust/100, capped at 1.0, and further by nAdjust only when it
	''' is below 1. Example: ARGB &amp;HFF804020 with RGB_Adjust 50 and nAdjust 1.0 gives a factor
	''' of 0.5, and 128/64/32 become 64/32/16, i.e. &amp;H402010. The alpha byte is dropped.
	''' </summary>
	Friend Function Color2RGB(ByVal colorndx As Integer, ByVal nAdjust As Single) As Integer
		Dim nFactor As Double
		Dim iLedRGB As Integer
		Dim red As Integer
		Dim green As Integer
		Dim blue As Integer

		If colorndx >= 0 Then
			iLedRGB = listColor(colorndx).ARGB				' Use current ARGB value for this color
			nFactor = Min(1.0, listColor(colorndx).RGB_Adjust / 100)
			If nAdjust < 1.0 Then
				nFactor *= nAdjust
			End If

			red = (iLedRGB >> 16) And &HFF
			green = (iLedRGB >> 8) And &HFF
			blue = iLedRGB And &HFF

			red = CInt(red * nFactor) << 16
			green = CInt(green * nFactor) << 8
			blue = CInt(blue * nFactor)

			Color2RGB = red + green + blue
		Else
			MsgBox("Color """ & colorndx.ToString & """ missing from ""Colors.txt", MsgBoxStyle.OkOnly)
			Color2RGB = 0
		End If
    End Function

    ''' <summary>
    ''' Classifies an RGB value into one of the colour indexes 1, 2, 4, 5 or 6 by integer channel
    ''' ratios.
    ''' </summary>
    Friend Function RGB2Color(ByVal rgb As Integer) As Integer
        Dim red As Integer
        Dim green As Integer
        Dim blue As Integer
        Dim iColor As Integer

        red = (rgb >> 16) And &HFF
        green = (rgb >> 8) And &HFF
        blue = rgb And &HFF

		' Raising 0 to 1 keeps the integer divisions below from dividing by zero, and 255 likewise
		' becomes 256.
		If red = 0 Or red = 255 Then red = red + 1
		If green = 0 Or green = 255 Then green = green + 1
		If blue = 0 Or blue = 255 Then blue = blue + 1

        ' Example: &HFF2010 gives 256/32/16, and both 256\32 and 256\16 are at least 4, so the
        ' result is 5. 200/150/50 fails the first three tests, but 200\50 = 4 and 200\150 = 1,
        ' giving 1.
        If red \ green >= 4 And red \ blue >= 4 Then
            iColor = 5
        ElseIf green \ red >= 4 And green \ blue >= 4 Then
            iColor = 4      'Green
        ElseIf blue \ red >= 4 And blue \ green >= 4 Then
            iColor = 2      'Blue
        ElseIf red \ blue >= 2 And red \ green < 2 Then
            iColor = 1      'Yellow
        Else
            iColor = 6      'White
        End If

        RGB2Color = iColor

    End Function

#End Region

    ''' <summary>
    ''' Lights.txt must have nine fields per line. An error in either file stops parsing, shows a
    ''' message with the file and line number, and leaves listLights unsorted with whatever was
    ''' already added.
    ''' </summary>
    Friend Function MakeModelsList() As Boolean
        Dim values() As String
		Dim values_pos() As String
		Dim values_dim() As String
		Dim arrList As New List(Of String)
        Dim sErr As String = ""
        Dim cL As Definitions.Light
		Dim sName As String
		Dim sValue As String
		Dim sFile As String
		Dim ndx As Integer
		Dim sModelType As String
		Dim bError As Boolean
		Dim ndxJ As Integer
		Dim nFactor As Single
		Dim nMaxX As Single
		Dim nMinX As Single
		Dim nX As Single
		Dim posnSwap As Definitions.OffsetXYZ = New Definitions.OffsetXYZ

		sFile = "Lights"
		bError = False
		If Files_Text.ReadTextFile_List(Application.StartupPath & "\Lights.txt", arrList) > 0 Then
			Try										' Build list of lights
				For ndx = 0 To arrList.Count - 1
					sName = arrList(ndx)
					If Not sName.StartsWith(";") And sName.Trim <> "" Then			' Ignore comment or empty line
						values = Strings.Split(sName, "|")						' Name | Model | Omni_T/F | Spread_H | Spread_V() | Size_Bahr | Size_Mipped | Size_Effect
						bError = values.Count <> 9
						'For Lights.txt Name|Model|Omni|SpreadH|Spreadv|Bahr|Millipped mdl|Effects|range
						If bError Then Exit Try

						cL = New Definitions.Light
						cL.Name = values(0).Trim
						cL.BaseModel = values(1).Trim
						' Only an entry named exactly "Surface" may have an empty base model.
						bError = Not cL.Name.Equals("Surface") And (cL.BaseModel = "")
						If bError Then Exit Try

						cL.Omni = values(2).Trim.Equals("True", StringComparison.OrdinalIgnoreCase)
						If values(3).Trim <> "" Then cL.Spread_H = Integer.Parse(values(3))
						If values(4).Trim <> "" Then
							cL.Spread_V = Integer.Parse(values(4))
						Else
							' A blank vertical spread defaults to 90.
							cL.Spread_V = 90
						End If
						sValue = values(5).Trim.Replace(",", ".")
						If sValue <> "" Then
							cL.Size_Bahr = Single.Parse(sValue)
						End If
						sValue = values(6).Trim.Replace(",", ".")
						If sValue <> "" Then
							cL.Size_Mipped = Single.Parse(sValue)
						End If
						sValue = values(7).Trim.Replace(",", ".")
						If sValue <> "" Then
							cL.Size_Effect = Single.Parse(sValue)
						End If
						If values(8).Trim <> "" Then
							cL.Range_NM = Single.Parse(values(8))
						End If
						listLights.Add(cL)
					End If
				Next

				arrList.Clear()

				' Now add the light positions to the entry
				If Not bError AndAlso Files_Text.ReadTextFile_List(Application.StartupPath & "\BaseModels.txt", arrList) > 0 Then
					' The file name is switched here so the error message names the file being
					' read.
					sFile = "BaseModels"

					' Every line of BaseModels.txt is scanned for each light. A later matching
					' line overwrites the positions set by an earlier one.
					For Each cL In listLights
						For ndx = 0 To arrList.Count - 1
							sName = arrList(ndx)
							If Not sName.StartsWith(";") AndAlso sName.Trim <> "" Then		' Ignore comments & empty lines

								values = Strings.Split(sName, "|")							' Model | Item_Type | Units | Posn1/Posn2/....
								If values.Count <> 4 Then
									bError = True
									Exit Try
								ElseIf values(0).Trim.Equals(cL.BaseModel, StringComparison.OrdinalIgnoreCase) Then						' Does name match?
									sValue = values(1).Trim													' Is it "*" for exception to type checking ?
									If sValue <> "*" Then
										' The backward search leaves ndxJ at -1 when no type
										' matches. Index 0 is rejected too, because the test below
										' is <= 0. A "*" type leaves TypeNdx untouched.
										For ndxJ = aModelType.GetUpperBound(0) To 0 Step -1
											If aModelType(ndxJ).Equals(sValue, StringComparison.OrdinalIgnoreCase) Then
												Exit For
											End If
										Next
										cL.TypeNdx = ndxJ									' Set the index into table of Model Types

										bError = (cL.TypeNdx <= 0)							' Error if unknown entry
										If bError Then Exit Try
									End If

									sValue = values(2).Trim.ToUpper								' Set up the Unit factor
									If sValue = "M" Then
										nFactor = 1.0
									ElseIf sValue = "F" Then
										' Feet are converted to metres, so every coordinate is
										' multiplied by this factor.
										nFactor = 0.304801
									Else
										bError = True
										Exit Try
									End If
									values_pos = Strings.Split(values(3).Trim, ";")
									ReDim cL.Posn(0 To values_pos.Count - 1)
									nMinX = Single.MaxValue
									nMaxX = Single.MinValue
									cL.Qty_Lights = values_pos.Count
									For ndxJ = 0 To values_pos.Count - 1
										cL.Posn(ndxJ) = New Definitions.OffsetXYZ
										values_dim = Strings.Split(values_pos(ndxJ).Trim, "/")
										' A position without exactly three "/"-separated parts
										' keeps its new, unparsed object and does not affect the
										' width.
										If values_dim.Count = 3 Then
											cL.Posn(ndxJ).x = Single.Parse(values_dim(0).Replace(",", ".")) * nFactor
											cL.Posn(ndxJ).y = Single.Parse(values_dim(1).Replace(",", ".")) * nFactor
											cL.Posn(ndxJ).z = Single.Parse(values_dim(2).Replace(",", ".")) * nFactor

											nMinX = Min(cL.Posn(ndxJ).x, nMinX)
											nMaxX = Max(cL.Posn(ndxJ).x, nMaxX)
										End If
									Next

									' Example: x values -1, 0 and 1 give Width 2 and Spacing 2/2 =
									' 1. A single position gives Width 0, so Spacing is not set
									' and no division by zero occurs.
									cL.Width = nMaxX - nMinX
									If cL.Width > 0 Then
										cL.Spacing = cL.Width / (values_pos.Count - 1)
									End If

									If cL.TypeNdx = 5 Then
										If cL.Name.EndsWith("-Right", StringComparison.OrdinalIgnoreCase) Then			' If the item is strobes, type Strobe & named "xxx-Right"
											' Reverses the position order in place. For four
											' positions ndxJ runs 0 to 1, swapping 0 with 3 and 1
											' with 2. With an odd count the middle element swaps
											' with itself.
											For ndxJ = 0 To (cL.Posn.Count - 1) \ 2
												posnSwap = cL.Posn(ndxJ).DeepCopy
												cL.Posn(ndxJ) = cL.Posn(cL.Posn.Count - 1 - ndxJ).DeepCopy
												cL.Posn(cL.Posn.Count - 1 - ndxJ) = posnSwap.DeepCopy
											Next
										End If
									End If

								End If
							End If
						Next

						If bError Then Exit For
					Next

				End If

			Catch ex As Exception
				bError = True
			End Try

			If bError Then
				' ndx still holds the index of the line being read, so ndx + 1 is the 1-based line
				' number.
				MsgBox("""" & sFile & ".txt"" contains an invalid entry at Line " & (ndx + 1).ToString)
			Else
				listLights.Sort(New Definitions.Compare_Light)
			End If
		End If

		' The result reflects only whether any lights exist, even after an error message.
		Return (listLights.Count > 0)
	End Function

	Friend Function IsLightedModel(ByVal sBaseModel As String) As Boolean
		Dim iNdx As Integer

		' Returns True only if some light uses this base model, compared case-insensitively.
		For iNdx = listLights.Count - 1 To 0 Step -1
			If listLights(iNdx).BaseModel.Equals(sBaseModel, StringComparison.OrdinalIgnoreCase) Then Exit For
		Next

		Return (iNdx >= 0)
	End Function

	''' <summary>
	''' p.ModelIndex must index listLights, and iLightPosn must lie within that light's Posn array.
	''' </summary>
	Friend Sub GetLightPosn(ByRef p As Definitions.Placement, ByVal iLightPosn As Integer, ByRef nX As Double, ByRef nY As Double, ByRef nZ As Double)
		With listLights(p.ModelIndex).Posn(iLightPosn)
			nX = .x
			nY = .y
			nZ = .z
		End With

	End Sub

	Friend Function GetModelIndex(ByVal sName As String) As Integer
		Dim ndx As Integer

		' Returns -1 when no name matches. With duplicate names the last entry is found.
		For ndx = listLights.Count - 1 To 0 Step -1
			If listLights(ndx).Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then
				Exit For
			End If
		Next

		GetModelIndex = ndx
	End Function

	''' <summary>
	''' An unknown name makes GetModelType_Ndx return -1, which is not a valid index into
	''' aModelType.
	''' </summary>
	Friend Function GetModelType_Str(ByVal sName As String) As String
		Return aModelType(GetModelType_Ndx(sName))
	End Function

	Friend Function GetModelType_Str(ByVal p As Definitions.Placement) As String
		Return aModelType(listLights(p.ModelIndex).TypeNdx)
	End Function

	Friend Function GetModelType_Ndx(ByVal sName As String) As Integer
		Dim ndx As Integer

		For ndx = listLights.Count - 1 To 0 Step -1
			If listLights(ndx).Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then
				Exit For
			End If
		Next

		' A found light's TypeNdx replaces its list index, while a miss passes -1 through
		' unchanged.
		If ndx >= 0 Then
			ndx = listLights(ndx).TypeNdx
		End If

		Return ndx
	End Function

	Friend Function GetModelType_Ndx(ByVal iModelIndex As Integer) As Integer
		Return listLights(iModelIndex).TypeNdx
	End Function

	Friend Function IsModelOmni(ByVal sName As String) As Boolean
		Dim ndx As Integer

		For ndx = listLights.Count - 1 To 0 Step -1
			If listLights(ndx).Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then
				Exit For
			End If
		Next

		' An unknown model name is treated as not omni.
		If ndx >= 0 Then
			Return listLights(ndx).Omni
		End If

		Return False
	End Function

End Module
End Namespace
