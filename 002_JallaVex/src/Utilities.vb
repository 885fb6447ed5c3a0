Imports LockheedMartin.Prepar3D.SimConnect
Imports System.Text.RegularExpressions

Module Utilities
    ''' <summary>
    ''' Background colour for every third row in LoadListView.
    ''' </summary>
    Friend ALT_BACK_COLOR As Color = Color.AntiqueWhite

    Friend Function UniqueList_Str(ByRef list As List(Of Integer)) As List(Of String)
        ' eliminate any duplicates from "list", sort it, and return as string list
        UniqueList_Str = New List(Of String)
        If list IsNot Nothing Then
            ' The caller's list is sorted and de-duplicated in place, not just the returned string
            ' list.
            list.Sort()
            Dim i As Integer
            ' The loop runs backwards so each RemoveAt only shifts items that have already been
            ' checked. Duplicates are adjacent only because of the sort above.
            For i = list.Count - 2 To 0 Step -1
                If list.Item(i) = list.Item(i + 1) Then list.RemoveAt(i)
            Next i
            For n As Integer = 0 To list.Count - 1
                UniqueList_Str.Add(list(n).ToString)
            Next n
        End If
    End Function
    Friend Function UniqueList_Str(ByRef list As List(Of String)) As List(Of String)
        ' eliminate any duplicates from "list", sort it, and return as string list
        If list IsNot Nothing Then
            ' The list is sorted with the default string order, and adjacent duplicates are
            ' compared case-sensitively. The same list object is returned.
            list.Sort()
            Dim i As Integer
            For i = list.Count - 2 To 0 Step -1
                If list.Item(i) = list.Item(i + 1) Then list.RemoveAt(i)
            Next i
        End If
        Return list
    End Function

    Friend Function MakeUniqueList(ByRef list As List(Of Integer), ByVal nItem As Integer) As Boolean
        ' add item to sorted list (AscII order) only if not already included
        If list IsNot Nothing Then
            ' BinarySearch needs the list sorted ascending. Each insert here keeps that order, and
            ' the return value is True only when the item was added.
            Dim n = list.BinarySearch(nItem)
            ' Xor -1 is the bitwise complement, which turns a negative BinarySearch result back
            ' into the insertion index. Example: -3 becomes 2.
            If n < 0 Then list.Insert(n Xor -1, nItem)
            Return n < 0
        End If
        Return False
    End Function
    Friend Function MakeUniqueList(ByRef list As List(Of String), ByVal sItem As String) As Boolean
        ' add item to sorted list (AscII order) only if not already included
        If list IsNot Nothing Then
            ' The search is only valid if the list is already sorted in AsciiCompare order
            ' (ordinal, ignoring case); inserts here keep that order.
            Dim n = list.BinarySearch(sItem, New AsciiCompare)
            If n < 0 AndAlso -n < list.Count() AndAlso list(-n).Equals(sItem, StringComparison.OrdinalIgnoreCase) Then n = -n
            If n < 0 Then list.Insert(n Xor -1, sItem)
            Return n < 0
        End If
        Return False
    End Function
    Friend Function MakeUniqueListandCount_Str(ByRef list As List(Of String), ByVal sItem As String, ByVal nInc As Integer) As Boolean
        ' increment count of item to or add item to sorted string list (AscII order) in form "item,count"
        If list IsNot Nothing Then
            ' Entries have the form "item,count", so a bare item never matches an entry exactly
            ' and BinarySearch returns the complement of the insertion point. Negating it and
            ' subtracting 1 gives that index, which is where "item,count" sits if it is present.
            ' Example: searching {"A,2","B,1"} for "B," returns -2, so n = 1.
            Dim n = -list.BinarySearch(sItem + ",", New AsciiCompare) - 1
            If n >= list.Count OrElse Not list(n).StartsWith(sItem + ",") Then
                list.Insert(n, sItem + "," + nInc.ToString) : Return True
            Else
                Dim i As Integer = list(n).IndexOf(",") + 1
                ' Example: "B,1" with nInc 3 becomes "B,4". Val reads the count after the first
                ' comma, and a non-numeric count reads as 0.
                list(n) = list(n).Substring(0, i) + (Val(list(n).Substring(i)) + nInc).ToString
                Return False
            End If
        End If
        Return False
    End Function

    Friend Function UniqueListMsg(ByRef list As List(Of String), ByVal bList As Boolean) As String
        ' returns user-readable string in format "item1, item2 and item3" for items in a sorted string list
        ' if bList=true, returns as rows in a list
        UniqueListMsg = ""
        Dim sList As String, n As Integer
        Dim closer As Integer = list.Count - 1
        If closer >= 0 Then
            ' Sorting changes the caller's list as well as the message order.
            list.Sort(New AsciiCompare)
            If bList Then
                ' In row form the result starts with two line breaks, one here and one before the
                ' first item.
                UniqueListMsg = vbCrLf
                For n = 0 To closer
                    UniqueListMsg += vbCrLf + list(n).Trim
                Next n
            Else
                For n = 0 To closer
                    ' The first item has no separator, the last gets " and ", and the others get
                    ' ", ". Example: {a,b,c} gives "a, b and c", and {a,b} gives "a and b".
                    If n > 0 Then If n = closer Then sList = " and " Else sList = ", " Else sList = ""
                    UniqueListMsg += sList + list(n).Trim
                Next n
            End If
        End If
    End Function
    Friend Function UniqueListMsg(ByRef list As List(Of Integer), ByVal bList As Boolean) As String
        ' returns user-readable string in format "item1, item2 and item3" for items in a sorted string list
        ' if bList=true, returns as rows in a list
        UniqueListMsg = ""
        Dim sList As String, n As Integer
        Dim closer As Integer = list.Count - 1
        If closer >= 0 Then
            ' Sorting changes the caller's list as well as the message order.
            list.Sort()
            If bList Then
                UniqueListMsg = vbCrLf
                For n = 0 To closer
                    UniqueListMsg += vbCrLf + list(n).ToString
                Next n
            Else
                For n = 0 To closer
                    If n > 0 Then If n = closer Then sList = " and " Else sList = ", " Else sList = ""
                    UniqueListMsg += sList + list(n).ToString
                Next n
            End If
        End If
    End Function

    Friend Function MsgNewLine(ByVal nItem As Integer, ByVal sItem As String) As String
        ' Example: MsgNewLine(3, "Count: ") gives a line break followed by "Count: 3".
        Return vbCrLf + sItem + nItem.ToString
    End Function
    Friend Sub AddListToString(ByRef list As List(Of String), ByRef sMsg As String)
        For Each ltr As String In list
            sMsg += ltr + vbCrLf
        Next
        If list.Count > 0 Then sMsg = sMsg.Substring(0, sMsg.Length - vbCrLf.Length)
    End Sub
    Friend Sub AddStringToList(ByVal s As String, ByRef list As List(Of String))
        Dim i As Integer, n As Integer
        Do
            ' Splits on CrLf. The final piece is always added, so an empty string yields one empty
            ' entry and a trailing CrLf yields an empty last entry.
            n = s.Substring(i).IndexOf(vbCrLf)
            If n < 0 Then Exit Do
            list.Add(s.Substring(i, n)) : i += n + vbCrLf.Length
        Loop
        list.Add(s.Substring(i))
    End Sub
    Friend Sub ListBySplit(ByRef list As List(Of String), ByVal contents As String, ByVal sep As String)
        ' Empty contents add nothing. Otherwise the pieces are appended to whatever list already
        ' holds.
        If contents <> "" Then
            Dim aList() As String = Split(contents, sep)
            For n As Integer = 0 To aList.Count - 1
                list.Add(aList(n))
            Next
        End If
    End Sub
    Friend Function ListJoin(ByRef list As List(Of String), ByVal sep As String) As String
        Dim st As String = ""
        For n As Integer = 0 To list.Count - 1
            st += sep + list(n)
        Next n
        ' Every item is prefixed with sep, and the first sep is stripped here. Example: {"a","b"}
        ' with ", " gives "a, b".
        If st <> "" Then Return st.Substring(sep.Length) Else Return ""
    End Function

    Friend Function ConfigureGroupBox(ByVal radiobuttons() As RadioButton, ByVal nLines As Integer, ByVal bUniform As Boolean, _
                               ByVal bCenter As Boolean, ByRef frm As Form) As Size
        Return ConfigureGroupBox(radiobuttons, nLines, bUniform, bCenter, frm, False)
    End Function
    Friend Function ConfigureGroupBox(ByVal radiobuttons() As RadioButton, ByVal nLines As Integer, ByVal bUniform As Boolean, _
                               ByVal bCenter As Boolean, ByRef frm As Form, ByVal bTitle As Boolean) As Size

        If nLines < 0 Then nLines = radiobuttons.Count()
        Dim n As Integer, rw As Integer
        ' Example: 5 buttons on 2 lines give 3 per line. A negative nLines means one button per
        ' line.
        Dim perline As Integer = System.Math.Max((radiobuttons.Count() + 1) \ nLines, 1)
        ' Width serves as the x cursor within the current row: a margin and a gap of 3/4 font
        ' height each. Height is the top of the current row.
        ConfigureGroupBox.Width = frm.Font.Height * 3 \ 4 : ConfigureGroupBox.Height = frm.Font.Height
        If bTitle Then ConfigureGroupBox.Height += frm.Font.Height \ 2
        Dim btnWidth As Integer, nRowWidth_Max As Integer = 0
        If bUniform Then
            For Each rb In radiobuttons
                If rb IsNot Nothing Then btnWidth = System.Math.Max(btnWidth, rb.Width)
            Next
        End If
        For n = 0 To radiobuttons.Count() - 1
            If (n > 0) And (n Mod perline = 0) And (nLines > 1) Then
                ' Decrementing nLines stops further breaks once the last line is reached, so the
                ' last row takes any remaining buttons. nRowWidth_Max tracks the widest row so far.
                nLines -= 1 : nRowWidth_Max = System.Math.Max(nRowWidth_Max, ConfigureGroupBox.Width)
                ConfigureGroupBox.Width = frm.Font.Height * 3 \ 4
                If radiobuttons(n) IsNot Nothing Then rw = frm.Font.Height
                ConfigureGroupBox.Height += frm.Font.Height + rw
            End If
            If radiobuttons(n) IsNot Nothing Then radiobuttons(n).Location = New Point(ConfigureGroupBox.Width, ConfigureGroupBox.Height)
            If bUniform Then ConfigureGroupBox.Width += btnWidth Else _
               If radiobuttons(n) IsNot Nothing Then ConfigureGroupBox.Width += radiobuttons(n).Width Else _
               ConfigureGroupBox.Width += frm.Font.Height \ 2
            ConfigureGroupBox.Width += frm.Font.Height * 3 \ 4
        Next n
        nRowWidth_Max = System.Math.Max(ConfigureGroupBox.Width, nRowWidth_Max)
        If bCenter Then
            rw = radiobuttons(0).Location.Y
            Dim iRowFirst As Integer = 0
            ' The loop runs one past the end so the last row is centred when n equals Count.
            For n = 0 To radiobuttons.Count()
                If (n = radiobuttons.Count()) OrElse ((radiobuttons(n) IsNot Nothing) AndAlso (radiobuttons(n).Location.Y > rw)) Then
                    ' Each row is shifted right by half the difference between the widest row and
                    ' that row's right edge plus half a font height.
                    Dim nLast As Integer = n - 1
                    While radiobuttons(nLast) Is Nothing AndAlso nLast > iRowFirst : nLast -= 1 : End While
                    ConfigureGroupBox.Width = (nRowWidth_Max - (radiobuttons(nLast).Location.X + radiobuttons(nLast).Width + frm.Font.Height \ 2)) \ 2
                    For i As Integer = iRowFirst To n - 1
                        If radiobuttons(i) IsNot Nothing Then radiobuttons(i).Location = New Point(radiobuttons(i).Location.X + ConfigureGroupBox.Width, radiobuttons(i).Location.Y)
                    Next i
                    If n = radiobuttons.Count() Then Exit For
                    iRowFirst = n
                    rw = radiobuttons(n).Location.Y
                End If
            Next n
        End If
        ' Height allows two font heights below the top of the last row.
        ConfigureGroupBox = New Size(nRowWidth_Max - frm.Font.Height \ 2, ConfigureGroupBox.Height + frm.Font.Height + frm.Font.Height)
    End Function
    Friend Sub ConfigureGroupBox(ByVal radiobuttons() As RadioButton, ByVal nLines As Integer, ByVal bUniform As Boolean, ByRef gb As GroupBox)
        If nLines < 0 Then nLines = radiobuttons.Count()
        Dim n As Integer, perline As Integer, extent As Size
        perline = ((radiobuttons.Count() + 1) \ nLines)
        ' Height starts at minus one font height because the first button also starts a row and
        ' adds two font heights, putting the first row at one font height. A title adds half a
        ' font height more.
        extent.Width = gb.Font.Height \ 2 : extent.Height = -gb.Font.Height
        If gb.Text <> "" Then extent.Height += gb.Font.Height \ 2
        Dim btnWidth As Integer
        If bUniform Then
            For Each rb In radiobuttons
                btnWidth = System.Math.Max(btnWidth, rb.Width)
            Next
        End If
        For n = 0 To radiobuttons.Count() - 1
            If n Mod perline = 0 Then
                extent.Width = gb.Font.Height \ 2
                extent.Height += gb.Font.Height + gb.Font.Height
            End If
            radiobuttons(n).Location = New Point(extent.Width, extent.Height)
            If bUniform Then extent.Width += btnWidth Else _
               extent.Width += radiobuttons(n).Width
            extent.Width += gb.Font.Height
        Next n
        gb.Size = New Size(extent.Width - gb.Font.Height \ 2, extent.Height + gb.Font.Height + gb.Font.Height)
    End Sub
    Friend Function ConfigureGroupBox(ByRef lbl As Label, ByVal sLblPosn As String, ByRef gb As GroupBox, ByRef rb() As RadioButton, _
                                           ByVal nLines As Integer, ByVal bUniform As Boolean, ByVal bCenter As Boolean, _
                                           ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal depth As Integer, ByRef frm As Form) As Size
        ' creates a groupbox containing radio buttons with the associated label either above, below or to the left of the groupbox
        ' nLines indicates number of rows for radio buttons;
        ' bUniform=true makes radiobuttons the same width as the longest in the group;
        ' if bCenter=true, lines of radio buttons, and lines of radiobutton groups, are centered on the longest line in a group
        ' note, sets size of groupbox, but position of radiobuttons must subsequently be set
        gb.Size = ConfigureGroupBox(rb, nLines, bUniform, bCenter, frm)
        ' A titled group box moves every button down half a font height, clear of the caption.
        If gb.Text <> "" Then
            For i As Integer = 0 To rb.Count - 1
                rb(i).Location += New Size(0, frm.Font.Height \ 2)
            Next
        End If
        If (lbl IsNot Nothing) AndAlso (lbl.Text <> "") Then
            ' "<" puts the label left of the group box, ">" right, "^" above, and any other value
            ' below. In every case the smaller of the two is centred against the larger.
            If sLblPosn = "<" Then
                ConfigureGroupBox = New Size(lbl.Width + frm.Font.Height \ 2 + gb.Width, System.Math.Max(lbl.Height, gb.Height))
                lbl.Location = New Point(x, y + (ConfigureGroupBox.Height - lbl.Height) \ 2)
                gb.Location = New Point(x + lbl.Width + frm.Font.Height \ 2, y + (ConfigureGroupBox.Height - gb.Height) \ 2)
            ElseIf sLblPosn = ">" Then
                ConfigureGroupBox = New Size(lbl.Width + frm.Font.Height \ 2 + gb.Width, System.Math.Max(lbl.Height, gb.Height))
                gb.Location = New Point(x, y + (ConfigureGroupBox.Height - gb.Height) \ 2)
                lbl.Location = New Point(x + gb.Width + frm.Font.Height \ 2, y + (ConfigureGroupBox.Height - lbl.Height) \ 2)
            ElseIf sLblPosn = "^" Then
                ConfigureGroupBox = New Size(System.Math.Max(lbl.Width, gb.Width), lbl.Height + gb.Height + frm.Font.Height \ 4)
                lbl.Location = New Point(x + (ConfigureGroupBox.Width - lbl.Width) \ 2, y)
                gb.Location = New Point(x + (ConfigureGroupBox.Width - gb.Width) \ 2, y + lbl.Height)
            Else
                ConfigureGroupBox = New Size(System.Math.Max(lbl.Width, gb.Width), lbl.Height + gb.Height + frm.Font.Height \ 2)
                gb.Location = New Point(x + (ConfigureGroupBox.Width - gb.Width) \ 2, y)
                lbl.Location = New Point(x + (ConfigureGroupBox.Width - lbl.Width) \ 2, y + gb.Height + frm.Font.Height \ 2)
            End If
        Else
            ConfigureGroupBox = gb.Size : gb.Location = New Point(x, y)
        End If
        If bCenter Then
            If lbl IsNot Nothing Then
                ' With bCenter set, a positive width or depth centres the label and group box
                ' within that space.
                If width > 0 Then lbl.Location = New Point(lbl.Location.X + (width - ConfigureGroupBox.Width) \ 2, lbl.Location.Y)
                If depth > 0 Then lbl.Location = New Point(lbl.Location.X, lbl.Location.Y + (depth - ConfigureGroupBox.Height) \ 2)
            End If
            If width > 0 Then gb.Location = New Point(gb.Location.X + (width - ConfigureGroupBox.Width) \ 2, gb.Location.Y)
            If depth > 0 Then gb.Location = New Point(gb.Location.X, gb.Location.Y + (depth - ConfigureGroupBox.Height) \ 2)
        End If
        ' The returned size is never smaller than the width and depth requested.
        If width > ConfigureGroupBox.Width Then ConfigureGroupBox.Width = width
        If depth > ConfigureGroupBox.Height Then ConfigureGroupBox.Height = depth
    End Function

    Friend Function UniformButtonSize(ByVal buttons() As Button, ByVal space As Integer, ByRef frm As Form) As Size
        ' size all the buttons in the list to be the same, just large enough to accomodate the longest, and at least 2 x font height
        Dim w As Integer = 0, h As Integer = frm.Font.Height + frm.Font.Height + frm.Font.Height \ 2
        Using gr As Graphics = frm.CreateGraphics
            For Each btn As Button In buttons : w = System.Math.Max(w, CInt(gr.MeasureString(btn.Text, frm.Font).Width) + space * 2) : Next btn
        End Using
        For Each btn As Button In buttons : btn.Size = New Size(w, h) : Next
        Return New Size(w, h)
    End Function
    Friend Function ShowButtons_H(ByVal buttons() As Button, ByVal x As Integer, ByVal y As Integer, ByVal space As Integer) As Integer
        ' returns x-coord for subsequent text box. Assumes buttons are uniform size. Creates control space on either side.
        For Each btn As Button In buttons
            ' The returned x includes a trailing space after the last button.
            btn.Location = New Point(x, y) : x += btn.Width + space
        Next btn
        Return x
    End Function
    Friend Function ShowButtons_V(ByVal buttons() As Button, ByVal x As Integer, ByVal y As Integer, ByVal space As Integer) As Integer
        ' returns y-coord for subsequent text box. Assumes buttons are uniform size. Adds control space.
        For Each btn As Button In buttons
            btn.Location = New Point(x, y) : y += btn.Height + space
        Next btn
        Return y
    End Function

    Friend Function CheckBoxesExtent(ByVal checkboxes() As CheckBox, ByVal nLines As Integer, ByVal space_H As Integer, ByVal space_V As Integer, _
                              ByVal bUniform As Boolean) As Size
        ' determines and returns size of object to contain a set of checkboxes
        ' nLines determines number of lines to put them on, uniform width indicates all boxes to be same width as widest
        ' space_H determines position between checkboxes, and space_V between lines
        Dim perline As Integer, x As Integer, btnwidth As Integer, y As Integer
        CheckBoxesExtent = New Size
        If nLines < 0 Then nLines = checkboxes.Count()
        perline = (checkboxes.Count() + 1) \ nLines
        x = 0 : y = 0
        If bUniform Then
            btnwidth = 0
            For Each lbtn As CheckBox In checkboxes : If lbtn.Width > btnwidth Then btnwidth = lbtn.Width
            Next lbtn
        End If
        For n As Integer = 0 To checkboxes.Count() - 1
            ' A new row starts below the current extent plus space_V, and the extent height grows
            ' once per row. Example: boxes 17 high with space_V 4 give a second row at 21 and a
            ' height of 38.
            If (n > 0) And (n Mod perline = 0) Then x = 0 : y = CheckBoxesExtent.Height + space_V
            If bUniform Then x += btnwidth Else x += checkboxes(n).Width
            If x > CheckBoxesExtent.Width Then CheckBoxesExtent.Width = x
            x += space_H
            If n = 0 Then CheckBoxesExtent.Height = checkboxes(n).Height Else _
               If y > CheckBoxesExtent.Height Then CheckBoxesExtent.Height = y + checkboxes(n).Height
        Next n
    End Function
    Friend Function ShowCheckBoxes(ByVal checkboxes() As CheckBox, ByVal xStart As Integer, ByVal yStart As Integer, ByVal nLines As Integer, ByVal space_H As Integer, _
                         ByVal space_V As Integer, ByVal bUniform As Boolean) As Point
        ' shows the checkboxes, returns point at end of last checkbox
        ' nLines determines number of lines to put them on, uniform width indicates all boxes to be same width as widest
        ' space_H determines position between checkboxes, and space_V between lines
        Dim perline As Integer, x As Integer, btnwidth As Integer, xMax As Integer, y As Integer
        If nLines < 0 Then nLines = checkboxes.Count()
        perline = ((checkboxes.Count() + 1) \ nLines)
        x = xStart : y = yStart : xMax = 0
        If bUniform Then
            btnwidth = 0
            For Each lbtn As CheckBox In checkboxes : If lbtn.Width > btnwidth Then btnwidth = lbtn.Width
            Next lbtn
        End If
        For n As Integer = 0 To checkboxes.Count() - 1
            ' Row spacing uses the height of the previous checkbox.
            If (n > 0) And (n Mod perline = 0) Then x = xStart : y += checkboxes(n - 1).Height + space_V
            checkboxes(n).Location = New Point(x, y)
            If bUniform Then x += btnwidth Else x += checkboxes(n).Width
            If x > xMax Then xMax = x
            x += space_H
        Next n
        ' The bottom edge is taken from the first checkbox's height.
        Return New Point(xMax, y + checkboxes(0).Height)
    End Function
    Friend Function ShowTextBox(ByVal tb As TextBox, ByVal lbl As Label, ByVal x As Integer, ByVal y As Integer, ByVal space_H As Integer) As Point
        ' shows textbox and label, returns position of bottom right corner
        tb.Location = New Point(x, y)
        ' The label is centred vertically on the text box. Example: a 20-pixel label beside a
        ' 16-pixel box starts 2 pixels higher.
        lbl.Location = New Point(tb.Location.X + tb.Width + space_H, y - (lbl.Height - tb.Height) \ 2)
        Return New Point(lbl.Location.X + lbl.Width, y + tb.Height)
    End Function
    Friend Function ShowTextBox(ByVal tb As TextBox, ByVal lbl As Label, ByVal x As Integer, ByVal y As Integer, ByVal spaceH As Integer, ByVal spaceV As Integer) As Point
        ' shows textbox and label
        ' normally, label is to left of text box, but if spaceV>0, puts label above text box with spaceV separation
        ' if spaceV < 0, puts label below textbox with spaceV separation
        ' if spaceV = 0, varies spaceH to put to left (<0) or right (>0); spaceH=0 results in strangeness
        ' returns position of bottom right corner
        tb.Location = New Point(x, y)
        If spaceV <> 0 Then
            If spaceV < 0 Then
                ' A negative spaceV places the label above the box, its bottom |spaceV| above the
                ' box's top. Example: y = 100, label height 20, spaceV = -5 puts the label top at
                ' 75. A positive spaceV places the label spaceV below the box. Either way the
                ' label is centred horizontally on the box.
                y -= lbl.Height - spaceV
            Else
                y += tb.Height + spaceV
            End If
            lbl.Location = New Point(x - (lbl.Width - tb.Width) \ 2, y)
        Else
            ' note that spaceH <0 puts label to the left of the textbox
            If spaceH < 0 Then x -= lbl.Width Else x += tb.Width
            lbl.Location = New Point(x + spaceH, y - (lbl.Height - tb.Height) \ 2)
        End If
        Return New Point(System.Math.Max(lbl.Location.X + lbl.Width, tb.Location.X + tb.Width), System.Math.Max(lbl.Location.Y + lbl.Height, tb.Location.Y + tb.Height))
    End Function
    Friend Function ShowComboBox(ByVal cb As ComboBox, ByVal lbl As Label, ByVal x As Integer, ByVal y As Integer, ByVal spaceH As Integer, ByVal spaceV As Integer) As Point
        ' shows combobox and label
        ' normally, label is to left of combo box, but if spaceV>0, puts label above combo box with spaceV separation
        ' if spaceV < 0, puts label below textbox with spaceV separation
        ' if spaceV = 0, varies spaceH to put to left (<0) or right (>0); spaceH=0 results in strangeness
        ' returns position of bottom right corner
        cb.Location = New Point(x, y)
        If spaceV <> 0 Then
            If spaceV < 0 Then
                ' Same placement rules as the text box version above.
                y -= lbl.Height - spaceV
            Else
                y += cb.Height + spaceV
            End If
            lbl.Location = New Point(x - (lbl.Width - cb.Width) \ 2, y)
        Else
            ' note that spaceH <0 puts label to the left of the combobox
            If spaceH < 0 Then x -= lbl.Width Else x += cb.Width
            lbl.Location = New Point(x + spaceH, y - (lbl.Height - cb.Height) \ 2)
        End If
        Return New Point(System.Math.Max(lbl.Location.X + lbl.Width, cb.Location.X + cb.Width), System.Math.Max(lbl.Location.Y + lbl.Height, cb.Location.Y + cb.Height))
    End Function

    Friend Function ShowGroupBox(ByRef gb As GroupBox, ByRef lbl As Label, ByVal x As Integer, ByVal y As Integer, ByVal spaceH As Integer, ByVal spaceV As Integer, _
                          ByVal fontheight As Integer) As Point
        ' shows groupbox and label
        ' "fontheight" is separation between groupbox boundary and start of the radio button area, if no title given
        ' normally, label is to left of group box, but if spaceV>0, puts label above control with spaceV separation
        ' if spaceV < 0, puts label below controls with spaceV separation
        ' if spaceV = 0, varies spaceH to put to left (<0) or right (>0); spaceH=0 results in strangeness
        ' returns position of bottom right corner
        If gb.Text = "" Then y -= fontheight \ 2
        gb.Location = New Point(x, y)
        If lbl IsNot Nothing Then
            If spaceV <> 0 Then
                If spaceV < 0 Then
                    y -= lbl.Height - spaceV
                Else
                    y += gb.Height + spaceV
                End If
                lbl.Location = New Point(x - (lbl.Width - gb.Width) \ 2, y)
            Else
                ' note that spaceH <0 puts label to the left of the combobox
                If spaceH < 0 Then x -= lbl.Width Else x += gb.Width
                ' Vertical centring includes the caption offset, so the label sits fontheight/4
                ' lower than plain centring would put it.
                lbl.Location = New Point(x + spaceH, y - (lbl.Height - gb.Height - fontheight \ 2) \ 2)
            End If
            ShowGroupBox = New Point(System.Math.Max(lbl.Location.X + lbl.Width, gb.Location.X + gb.Width), System.Math.Max(lbl.Location.Y + lbl.Height, gb.Location.Y + gb.Height))
        Else
            ShowGroupBox = New Point(gb.Location.X + gb.Width, gb.Location.Y + gb.Height)
        End If
    End Function

    Friend Function ShowUpDown(ByRef ud As NumericUpDown, ByRef lbl As Label, ByVal x As Integer, ByVal y As Integer, ByVal spaceH As Integer, ByVal spaceV As Integer) As Point
        ' shows combobox and label
        ' normally, label is to left of combo box, but if spaceV>0, puts label above combo box with spaceV separation
        ' if spaceV < 0, puts label below textbox with spaceV separation
        ' if spaceV = 0, varies spaceH to put to left (<0) or right (>0); spaceH=0 results in strangeness
        ' returns position of bottom right corner
        ud.Location = New Point(x, y)
        If spaceV <> 0 Then
            If spaceV < 0 Then 'put label below updown
                ' A negative spaceV actually moves the label above the updown and a positive one
                ' below it, as in the text box version.
                y -= lbl.Height - spaceV
            Else 'put label above updown
                y += ud.Height + spaceV
            End If
            lbl.Location = New Point(x - (lbl.Width - ud.Width) \ 2, y)
        Else
            ' note that spaceH <0 puts label to the left of the updown; horizontal alignment is with top of label
            If spaceH < 0 Then x -= lbl.Width Else x += ud.Width
            lbl.Location = New Point(x + spaceH, y - (lbl.Height - ud.Height) \ 2)
        End If
        Return New Point(System.Math.Max(lbl.Location.X + lbl.Width, ud.Location.X + ud.Width), System.Math.Max(lbl.Location.Y + lbl.Height, ud.Location.Y + ud.Height))
    End Function

    Friend Sub ResizeBtn(ByRef btn As Button, ByVal frm As Form)
        ' resize a button to suit its text
        If (btn IsNot Nothing) AndAlso (btn.Text <> "") Then
            Using gr As Graphics = frm.CreateGraphics
                ' Width is the text width plus two font heights.
                btn.Width = CInt(gr.MeasureString(btn.Text, frm.Font).Width) + frm.Font.Height * 2
            End Using
        End If
    End Sub
    Friend Sub FillCB(ByVal cb As ComboBox, ByVal aItems() As String, ByVal iFirst As Integer, ByVal bSorted As Boolean)
        If cb IsNot Nothing Then cb.Items.Clear()
        If (cb IsNot Nothing) AndAlso (iFirst < aItems.Count) Then
            ' Width restarts at 0 and grows to the widest item plus two font heights. If iFirst is
            ' past the end, the combo box is left empty at its old width.
            cb.Width = 0
            Using gr As Graphics = cb.CreateGraphics
                For n As Integer = iFirst To aItems.Count - 1
                    cb.Items.Add(aItems(n))
                    cb.Width = System.Math.Max(cb.Width, CInt(gr.MeasureString(aItems(n), cb.Font).Width) + cb.Font.Height * 2)
                Next n
            End Using
            ' Sorted is set after filling, which sorts the items already added.
            cb.Sorted = bSorted
        End If
    End Sub

    Friend Sub LoadListView(ByVal lv As ListView, ByVal aTitles() As String, ByVal listItems As List(Of String), ByRef nColWidth() As Integer, ByRef isNumeric() As Boolean)
        ' load the variables and columns of a listview from a string list with lines in form line1 \t line2 ...
        ' listItems gets variable name in line1; other lines are values associated with columns in aTitles
        Dim nCol As Integer, nLen As Integer, aValues() As String = {}, item As ListViewItem, st As String, lvg As ListViewGroup
        lv.View = View.Details : lv.HideSelection = False
        Dim gr As Graphics = lv.CreateGraphics
        ' ReDim gives the caller new arrays, replacing whatever was passed in.
        ReDim nColWidth(aTitles.Count - 1) : ReDim isNumeric(aTitles.Count - 1)
        lv.Clear()
        For nCol = 0 To aTitles.Count - 1 : nColWidth(nCol) = gr.MeasureString(aTitles(nCol).Trim, lv.Font).Width : Next nCol
        For n As Integer = 0 To listItems.Count - 1
            If listItems(n).StartsWith("%") Then
                ' A line starting with "%" begins a group, and following rows join the most
                ' recently added group.
                lvg = New ListViewGroup(listItems(n).Substring(1)) : lv.Groups.Add(lvg)
            Else
                aValues = Split(listItems(n), vbTab)
                st = aValues(0).Trim
                ' Each cell's full text is kept in Tag so AdjustListviewColumns can truncate the
                ' display and still recover the original.
                item = New ListViewItem(st) : item.SubItems(0).Tag = st
                If lv.Groups.Count > 0 Then item.Group = lv.Groups(lv.Groups.Count - 1)
                nLen = gr.MeasureString(st, lv.Font).Width
                If nLen > nColWidth(0) Then nColWidth(0) = nLen
                ' Values beyond the number of titles are ignored, and rows with fewer values get
                ' fewer subitems.
                For nCol = 1 To System.Math.Min(aTitles.Count, aValues.Count) - 1
                    st = aValues(nCol).Trim
                    nLen = gr.MeasureString(st, lv.Font).Width
                    If nLen > nColWidth(nCol) Then nColWidth(nCol) = nLen
                    ' A column is marked numeric if any of its cells contains a digit.
                    If Regex.IsMatch(st, "\d") Then isNumeric(nCol) = True
                    item.SubItems.Add(st) : item.SubItems(item.SubItems.Count - 1).Tag = st
                Next nCol
                ' Every third row (indexes 2, 5, 8, ...) gets the alternate colour.
                If lv.Items.Count Mod 3 = 2 Then item.BackColor = ALT_BACK_COLOR
                lv.Items.Add(item)
            End If
        Next n
        gr.Dispose()
        ' The count includes group header lines.
        If listItems.Count < 2 Then lv.Items.Add("").SubItems(0).Tag = ""
        For nCol = 0 To aTitles.Count - 1
            lv.Columns.Add(aTitles(nCol).Trim, nColWidth(nCol) + 10, HorizontalAlignment.Left)
        Next nCol
        AdjustListviewColumns(lv, nColWidth)
    End Sub
    Friend Sub SaveListView(ByVal lv As ListView, ByVal listItems As List(Of String))
        ' save listview lines to a list of strings of format line1 \t line2...
        For i = 0 To lv.Items.Count - 1
            Dim itm As ListViewItem = lv.Items(i)
            Dim rowcell As String = ""
            For j = 0 To itm.SubItems.Count - 1
                ' The full text in Tag is saved, not the displayed Text, which may carry "..."
                ' truncation. Rows are appended to listItems.
                rowcell &= vbTab & If(itm.SubItems(j).Tag IsNot Nothing, itm.SubItems(j).Tag.ToString, itm.SubItems(j).Text)
            Next
            If rowcell <> "" Then listItems.Add(rowcell.Substring(1))
        Next i
    End Sub

    Friend Sub AdjustListviewColumns(ByVal lv As ListView, ByVal nColWidth() As Integer)
        ' Load settings for list view columns; nColwidths is width for each column, including 1 space before and after each entry, and header titles
        ' if the length of any column entry is greater than its column width, starts truncating it at the end, until it fits, terminated by "..."
        Dim nColWidthRemaining As Integer
        Dim gr As Graphics, rowCell As String
        Dim aTitle() As String = {}

        If lv.Columns.Count > 0 Then
            ReDim aTitle(lv.Columns.Count - 1) : nColWidthRemaining = 0
            ' nColWidth is an array, so the widths adjusted here are also seen through the
            ' caller's array.
            For i As Integer = 0 To nColWidth.Count - 1
                nColWidthRemaining += nColWidth(i) : aTitle(i) = lv.Columns(i).Text
            Next i
            ' Columns are removed and then re-added with their old titles and the new widths.
            lv.Columns.Clear()

            If nColWidth.Count > 1 Then
                nColWidthRemaining += lv.Margin.Left * nColWidth.Count * 2
                gr = lv.CreateGraphics()
                If lv.Items.Count > 0 Then
                    For nColNo As Integer = 0 To nColWidth.Count - 1
                        ' Spare width is shared out in proportion to each column's width. Example:
                        ' widths 100 and 50 with Margin.Left 3 give a total of 150 + 3*2*2 = 162;
                        ' in a listview 400 wide the spare is 400 - 162 - 20 = 218, so the columns
                        ' become 100 + 135 = 235 and 50 + 67 = 117.
                        nColWidth(nColNo) += CInt((lv.Width - nColWidthRemaining - 20) * nColWidth(nColNo) / nColWidthRemaining)
                        For rowNo As Integer = 0 To lv.Items.Count - 1
                            If nColNo < lv.Items(rowNo).SubItems.Count Then
                                ' Tag holds the full text set by LoadListView, so every pass
                                ' truncates from the original text rather than from a cell already
                                ' shortened with "...".
                                rowCell = lv.Items(rowNo).SubItems(nColNo).Tag.ToString
                                If gr.MeasureString(rowCell, lv.Font).Width > nColWidth(nColNo) Then
                                    Do While gr.MeasureString(rowCell, lv.Font).Width > nColWidth(nColNo)
                                        ' If a cell cannot fit even one character, the remaining
                                        ' rows of this column are skipped.
                                        If rowCell.Length <= 1 Then GoTo nextColumn1
                                        rowCell = rowCell.Substring(0, rowCell.Length - 1)
                                    Loop
                                    If rowCell.Length > 1 Then rowCell += "..."
                                End If
                                lv.Items(rowNo).SubItems(nColNo).Text = rowCell
                            End If
                        Next rowNo
nextColumn1:
                    Next nColNo
                End If
                gr.Dispose()
            ElseIf nColWidth.Count > 0 Then
                ' A single column takes the whole listview width.
                nColWidth(0) = lv.Width
            End If
            For i As Integer = 0 To nColWidth.Count - 1
                lv.Columns.Add(aTitle(i).Trim, nColWidth(i) + lv.Margin.Left * 2, HorizontalAlignment.Left)
            Next i
        End If
    End Sub

    Friend Function ValidateNumericInput(ByVal tb As TextBox, ByVal bBlankOnZero As Boolean, ByVal k As Double, ByRef nField As Double, ByVal sField As String, _
                               ByVal nLT As Double, ByVal nGT As Double, ByVal bLTEqualOK As Boolean, ByVal bGTEqualOK As Boolean, _
                               ByVal bZeroOK As Boolean, ByVal sField_LT As String, ByVal sField_GT As String, ByVal sFormat As String) As Boolean
        ' for database, converts textbox entry to a number and checks value is within range
        ' only checks, and changes message value, if textbox contains the focus
        ' if bBlankOnZero=True, put blank in tb if 0 is entered otherwise holds the value 0
        ' if bLTEqualOK, the value may equal nLT. If nLT=0 and bLTEqualOK: allow zero
        ' '  if nLT <> 0 and not bLTEqualOK (0 unacceptable): value must be less than nLT
        ' if bGTEqualOK, the value may equal nGT. If nGT=0 and bGTEqualOK: allow zero
        ' ' if nGT <> 0 and not bGTEqualOK (0 unacceptable): value must be greater than nGT
        ' if the value is unacceptable, give the user an error message using sField and threshold value/sField_GT if provided
        ' if the value is acceptable, adjust nField by shifting decimal point and put in the text box, truncated to 2 decimal places
        Dim d As Double, st As String = "", bHasFocus As Boolean
        ' Checks run only while the form holding tb has the focus. Otherwise nothing changes and
        ' False is returned.
        bHasFocus = tb.TopLevelControl.ContainsFocus
        If bHasFocus Then
            If IsNumeric(tb.Text) Or ((tb.Text = "") And bBlankOnZero) Then
                ' k scales the entry: the entered value times k is stored, and the stored value
                ' divided by k is shown. Example: with k = 100, an entry of "1.5" stores 150 and
                ' displays 1.5 in sFormat.
                d = If(tb.Text = "", 0, CDbl(tb.Text)) * k : If bBlankOnZero And (d = 0) Then tb.Text = ""
            Else
                ' Non-numeric text is treated as 0.
                d = 0
            End If
            ' When bZeroOK is set, a zero skips the range checks entirely.
            If (d <> 0) Or (Not bZeroOK) Then 'ok to check for acceptability of value
                ' nLT acts as the upper limit and nGT as the lower one, and only the first limit
                ' that fails is reported. Example: with nLT = 100 and bLTEqualOK, an entry of 120
                ' gives "sField must be equal to or less than 100".
                If (d > nLT) Or ((d = nLT) And (Not bLTEqualOK)) Then
                    If (sField_LT <> "") Or (nLT <> 0) Then
                        If bLTEqualOK Then st = "equal to or " + st
                        ' When sField_LT is empty, the limit is shown unscaled as nLT / k.
                        st += "less than " : st += CStr(IIf(sField_LT <> "", sField_LT, nLT / k))
                    Else
                        If nLT = 0 Then
                            If bLTEqualOK Then st = "0 or " + st
                            st += "a negative number"
                        End If
                    End If
                ElseIf (d < nGT) Or ((d = nGT) And (Not bGTEqualOK)) Then
                    If (sField_GT <> "") Or (nGT <> 0) Then
                        If bGTEqualOK Then st = "equal to or " + st
                        st += "greater than " : st += CStr(IIf(sField_GT <> "", sField_GT, nGT / k))
                    Else
                        If nGT = 0 Then
                            If bGTEqualOK Then st = "0 or " + st
                            st += "a positive number"
                        End If
                    End If
                End If
            End If
            If st = "" Then
                ' nField changes only when the value passes. On failure it keeps its old value and
                ' the focus goes back to tb.
                nField = d
                If tb.Text <> "" Then tb.Text = (d / k).ToString(sFormat)
            Else
                MsgBox(sField + " must be " + st, MsgBoxStyle.Critical) : tb.Focus()
            End If
        End If
        ' True means the entry was rejected and the user was shown a message.
        Return st <> "" And bHasFocus
    End Function

    Friend Sub PeriodAsDecimalSeparator(ByRef s As String)
        ' set "." as decimal separator in string converted from a single
        If s.IndexOf(",") >= 0 Then
            ' Commas mark the decimal point here, so periods are taken as group separators.
            ' Example: "1.234,5" becomes "1234.5".
            s = s.Replace(".", "") : s = s.Replace(",", ".")
        End If
    End Sub

    Friend Function StringParameters_Dual(ByVal Parameters As String, ByVal sKey As String, ByRef Param1 As String, ByRef Param2 As String) As Boolean
        ' resolves user-provided parameters containing two names/values
        ' where Sys and Obj are given as e.g. sKey = "Sys="Small Airliner;EA_744_TOTALS";
        Dim i As Integer, j As Integer
        Param1 = "" : Param2 = ""
        Do
            'go through and extract the Sys and Obj, if both present and in that order; allow both to be empty
            i = Parameters.IndexOf(sKey, System.StringComparison.InvariantCultureIgnoreCase)
            If i >= 0 Then
                ' If this occurrence of the key is not well formed, the search continues in the
                ' text that follows it.
                Parameters = Parameters.Substring(i + sKey.Length).Trim
                If Parameters.StartsWith("=") Then
                    ' The first value runs from "=" to the first comma and the second from that
                    ' comma to the first semicolon. Example: "Sys=Small Airliner,EA_744;" with
                    ' sKey "Sys" gives "Small Airliner" and "EA_744". Values are trimmed of spaces
                    ' only, so quotes are kept.
                    i = Parameters.IndexOf(",") : j = Parameters.IndexOf(";")
                    If (j > i) And (i >= 0) Then
                        Param1 = Parameters.Substring(1, i - 1).Trim : Param2 = Parameters.Substring(i + 1, j - i - 1).Trim : Exit Do
                    End If
                End If
            End If
        Loop While i >= 0
        Return i >= 0
    End Function
    Friend Function StringParameters_Single(ByVal Parameters As String, ByVal sKey As String, ByRef Param1 As String) As Boolean
        ' resolves user-provided parameters containing single name/value
        ' where Sys is given as e.g. sKey = "Sys="Small Airliner;";
        Dim i As Integer
        Param1 = ""
        Do
            'go through and extract Sys, if present; allow to be empty
            i = Parameters.IndexOf(sKey, System.StringComparison.InvariantCultureIgnoreCase)
            If i >= 0 Then
                Parameters = Parameters.Substring(i + sKey.Length).Trim
                If Parameters.StartsWith("=") Then
                    ' The value runs from "=" to the first semicolon.
                    i = Parameters.IndexOf(";")
                    If i >= 0 Then
                        Param1 = Parameters.Substring(1, i - 1).Trim : Exit Do
                    End If
                End If
            End If
        Loop While i >= 0
        Return i >= 0
    End Function

    Friend Sub InputError_TB(ByRef tb As Object, ByVal sMsg As String)
        If sMsg = "" Then sMsg = "Input Error"
        ' tb must hold a TextBox, or CType throws InvalidCastException.
        MsgBox(sMsg) : CType(tb, TextBox).Text = "" : CType(tb, TextBox).Focus()
    End Sub

    Friend Sub MakeTimer(ByRef tmr As Timer, ByVal nInterval As Integer, ByVal p As System.EventHandler)
        ' carries out sequence to make a timer
        If tmr IsNot Nothing Then ClearTimer(tmr)
        tmr = New Timer()
        AddHandler tmr.Tick, p
        ' A Windows Forms Timer needs an interval of at least 1, and Tick runs on the UI thread.
        tmr.Interval = nInterval
        tmr.Start()
    End Sub
    Friend Sub ClearTimer(ByRef tmr As Timer)
        ' carries out sequence to clear a timer
        If tmr IsNot Nothing Then
            ' ByRef lets this set the caller's variable to Nothing, so later IsNot Nothing checks
            ' treat the timer as cleared.
            tmr.Stop() : tmr.Dispose() : tmr = Nothing
        End If
    End Sub

    Friend Function ValidateUserEnteredTime(ByVal sTime As String, ByVal fReformat As Boolean) As String
        Dim i As Integer, iField As Integer, nLen As Integer
        Dim aField(2) As Integer, nLenField As Integer, fInvalid As Boolean
        ' Prefixing "/" makes LastIndexOf return the start of the text after the last slash, or 0
        ' when there is no slash. Example: "12/05 9:30" becomes "9:30".
        sTime = sTime.Substring(("/" + sTime).LastIndexOf("/")).Trim
        If sTime <> "" Then
            'move numbers into aField() and compute the actual number of digits in each 
            nLen = sTime.Length : iField = 0
            Do While (i < nLen) AndAlso (iField <= 2)
                nLenField = 0
                ' neatly allows time as HHMM, HH:MM, H:M to be changed into numbers
                Do While (nLenField < 2) AndAlso ((i + nLenField) < nLen) AndAlso "0123456789".IndexOf(sTime(i + nLenField)) <> -1 : nLenField += 1 : Loop
                ' Only the first field may have a single digit; "9:3" is rejected.
                fInvalid = (nLenField = 0) Or ((iField > 0) AndAlso (nLenField = 1))
                If fInvalid Then Exit Do
                Try : aField(iField) = Integer.Parse(sTime.Substring(i, nLenField))
                Catch ex As Exception : fInvalid = True
                End Try
                i += nLenField
                ' ignore any extra, non-numeric characters
                If i = nLen Then Exit Do
                ' A single non-alphanumeric separator is skipped. A letter is not skipped, so the
                ' next field would have no digits and the time is rejected.
                If "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(sTime.Substring(i, 1).ToUpper) = -1 Then i += 1
                iField += 1
            Loop
        End If
        ' iField counts separators, so 1 means HH:MM and 2 means HH:MM:SS; a lone "9" leaves
        ' iField at 0 and is rejected. Hours must be under 24, and minutes and seconds under 60.
        If (Not fInvalid) AndAlso (iField > 0) AndAlso (iField < 3) AndAlso (aField(0) < 24) AndAlso (aField(1) < 60) AndAlso (((iField = 1) Or (aField(2) < 60))) Then
            ' Reformatting drops the seconds: "9:30:15" becomes "09:30". Without reformatting, the
            ' trimmed text after the last slash is returned.
            If fReformat Then sTime = aField(0).ToString("00") + ":" + aField(1).ToString("00")
        Else
            sTime = ""
        End If
        Return sTime
    End Function
    Friend Function TimeValue(ByVal sTime As String) As Integer
        ' converts a time string in format HH:MM or HH:MM:SS to a number of minutes
        Dim aField(2) As Integer, j As Integer, nField As Integer, i As Integer
        ' Only text with a colon at index 2 is parsed. Anything else returns -1.
        If (sTime.Length >= 5) And (sTime.IndexOf(":") = 2) Then
            'move numbers into aField() and compute the actual number of digits in each1 
            j = 0 : nField = 0
            For nField = 0 To 2
                ' Val stops at the next colon, so Val("09:30") is 9.
                aField(nField) = Val(sTime.Substring(j))
                i = sTime.Substring(j).IndexOf(":")
                If i = -1 Then Exit For
                j += i + 1
            Next nField
            ' nField reaches 2 only when a seconds field exists. Seconds over 30 round the minute
            ' up, wrapping the minute at 60 and the hour at 24. Example: "23:59:45" gives 0, and
            ' "09:30" gives 570.
            If (nField <= 2) AndAlso (nField = 2) AndAlso (aField(2) > 30) Then
                aField(1) += 1 : If aField(1) > 59 Then aField(1) = 0 : aField(0) += 1 : If aField(0) = 24 Then aField(0) = 0
            End If
            TimeValue = aField(0) * 60 + aField(1)
        Else
            TimeValue = -1
        End If
    End Function
    Public Function FormatTime(nTimeMin As Integer) As String
        ' Minutes outside 0 to 1439 are shown as "00:00". Example: 570 gives "09:30".
        If (nTimeMin < 0) Or (nTimeMin >= 1440) Then nTimeMin = 0
        Return (nTimeMin \ 60).ToString("00") + ":" + (nTimeMin Mod 60).ToString("00")
    End Function

    Friend Function GetStringFromChars(ByRef aChar() As Char, ByVal iChr As Integer, ByVal nChr As Integer) As String
        Dim st As String = ""
        ' Reading stops at the array end, at a NUL character, or after nChr characters. A negative
        ' nChr never reaches 0, so only the first two limits apply.
        Do While (iChr <= UBound(aChar)) AndAlso (aChar(iChr) <> ControlChars.NullChar) And (nChr <> 0)
            st += aChar(iChr) : nChr -= 1 : iChr += 1
        Loop
        Return st
    End Function

    Friend Function Capitalize(ByVal s As String) As String
        ' returns string with first character and all those preceded by space or "-" (except last)  in upper case
        If s IsNot Nothing Then
            s = s.Trim
            If s <> "" Then
                s = s.Substring(0, 1).ToUpper + s.Substring(1)
                Dim n As Integer, m As Integer, i As Integer = 0
                Do
                    ' The search range stops one short of the end, so a space or hyphen in the
                    ' last position leaves nothing after it to capitalize. Example: "mid-air
                    ' collision" becomes "Mid-Air Collision". Other characters keep their case.
                    n = s.Substring(i, System.Math.Max(s.Length - 1 - i, 0)).IndexOf(" ") : m = s.Substring(i, System.Math.Max(s.Length - 1 - i, 0)).IndexOf("-")
                    If (n < 0) And (m < 0) Then Exit Do
                    If n < 0 Then n = m Else If (m >= 0) And (m < n) Then n = m
                    n += i : s = s.Substring(0, n + 1) + s.Substring(n + 1, 1).ToUpper + s.Substring(n + 2)
                    ' The search resumes after the character just capitalized.
                    i = n + 2
                Loop
            End If
        Else
            s = ""
        End If
        Return s
    End Function

    'check that rectangle is within one of the screen areas
    Friend Function RectInView(ByVal rect As Rectangle) As Boolean
        Dim nScr As Integer
        Dim scrns As Screen() = Screen.AllScreens()
        For nScr = scrns.Count - 1 To 0 Step -1
            If (rect.X > scrns(nScr).WorkingArea.X + 25 - rect.Width And rect.X < scrns(nScr).WorkingArea.Right - 25 And _
                rect.Y > scrns(nScr).WorkingArea.Y + 25 - rect.Height) And rect.Y < scrns(nScr).WorkingArea.Bottom - 25 Then
                Exit For
            End If
        Next
        ' nScr ends at -1 only when no screen passed the bounds test.
        Return nScr >= 0
    End Function

    Friend Function ConvertDXTtoImage(ByVal sPath_DXT As String, ByRef image As System.Drawing.Bitmap, ByVal sPath_ImageTool As String) As Bitmap
        ' converts an NVidia Photoshop DXT file to Bitmap file, using NVidia imagetool.exe (if available)
        Dim pExe As New Process()
        ' For any other tool path, image is left untouched and returned as passed in.
        If sPath_ImageTool.EndsWith("ImageTool.exe", StringComparison.OrdinalIgnoreCase) Then
            ' A Bitmap loaded from a file keeps that file locked, so the previous image is
            ' disposed first; otherwise the output file could not be deleted or rewritten.
            If image IsNot Nothing Then : image.Dispose() : image = Nothing : End If
            ' Deleting the old output first means a failed conversion cannot load a bitmap left
            ' over from an earlier run.
            DeleteFile(Application.StartupPath + "\ConvertDXTtoImage_32.bmp", False)
            If sPath_DXT <> "" Then
                ' Syntax: imagetool [options] [source ...] [[option] target]
                pExe.StartInfo.FileName = sPath_ImageTool
                ' The output path and the source path are each quoted, so folders containing
                ' spaces stay single arguments.
                pExe.StartInfo.Arguments = "-o """ + Application.StartupPath + "\ConvertDXTtoImage_32.bmp"" -nobeep -nogui -32 -nomip """ + sPath_DXT + """"
                pExe.StartInfo.UseShellExecute = False
                pExe.StartInfo.RedirectStandardOutput = True
                Try
                    ' Standard output is read to the end before WaitForExit, so the tool cannot
                    ' block on a full output pipe while this code waits for it to exit.
                    pExe.Start() : pExe.StandardOutput.ReadToEnd()
                    pExe.WaitForExit() ' Wait for exit.
                    If FileExists(Application.StartupPath + "\ConvertDXTtoImage_32.bmp") Then image = New Bitmap(Application.StartupPath + "\ConvertDXTtoImage_32.bmp")
                Catch ex As Exception
                    image = Nothing
                Finally : pExe.Dispose()
                End Try
            Else
                image = Nothing
            End If
        End If
        Return image
    End Function

    Friend Function DeepCopy(ByVal obj As Object) As Object
        ' carries out a deep copy (based at root level) of any object including a list, that can be serialized
        Dim ms As New System.IO.MemoryStream(1000)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' The object graph must be serializable, or BinaryFormatter throws SerializationException.
        bf.Serialize(ms, obj)
        'Rewind the stream so you can read from the beginning
        ms.Seek(0, System.IO.SeekOrigin.Begin)
        Dim Obj1 As Object = bf.Deserialize(ms)
        ms.Close()
        Return Obj1
    End Function

    Friend Class AsciiCompare : Implements IComparer(Of String)
        Friend Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            ' Ordinal comparison ignoring case, so "abc" and "ABC" compare equal.
            Return String.Compare(x, y, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
    Friend Class NumericValueCompare : Implements IComparer(Of String)
        Friend Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
            ' Val reads non-numeric text as 0.
            Return Math.Sign(Val(x) - Val(y))
        End Function
    End Class
    Friend Class AlphanumCompare : Implements IComparer(Of String)
        Private Enum ChunkType : Alphanumeric : Numeric : End Enum
        Private Function InChunk(ByVal ch As Char, ByVal otherCh As Char) As Boolean
            ' Determine what type of character we're looking at
            Dim thisType As ChunkType = ChunkType.Alphanumeric
            If Char.IsDigit(otherCh) Then thisType = ChunkType.Numeric
            ' Check if the character is the same type as the previous character
            If ((thisType = ChunkType.Alphanumeric) AndAlso (Char.IsDigit(ch))) OrElse ((thisType = ChunkType.Numeric) AndAlso (Not Char.IsDigit(ch))) Then Return False
            Return True
        End Function
        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            Dim s1 As String = x
            Dim s2 As String = y

            ' A Nothing argument compares equal to anything.
            If s1 Is Nothing OrElse s2 Is Nothing Then Return 0
            Dim thisMarker As Integer = 0
            Dim thatMarker As Integer = 0
            Dim thisNumericChunk As Integer = 0
            Dim thatNumericChunk As Integer = 0

            Do While (thisMarker < s1.Length) OrElse (thatMarker < s2.Length)
                ' When one string runs out first, it sorts before the other.
                If thisMarker >= s1.Length Then : Return -1 : End If
                If thatMarker >= s2.Length Then : Return 1 : End If
                Dim thisCh As Char = s1(thisMarker) : Dim thatCh As Char = s2(thatMarker)
                ' Initialize all of the variables we'll be using
                Dim thisChunk As New System.Text.StringBuilder() : Dim thatChunk As New System.Text.StringBuilder()
                ' Look ahead and get the chunk starting with these characters
                Do While (thisMarker < s1.Length) AndAlso ((thisChunk.Length = 0) OrElse (InChunk(thisCh, thisChunk(0))))
                    thisChunk.Append(thisCh) : thisMarker += 1
                    If (thisMarker < s1.Length) Then thisCh = s1(thisMarker)
                Loop

                Do While (thatMarker < s2.Length) AndAlso ((thatChunk.Length = 0) OrElse (InChunk(thatCh, thatChunk(0))))
                    thatChunk.Append(thatCh) : thatMarker += 1
                    If (thatMarker < s2.Length) Then thatCh = s2(thatMarker)
                Loop

                ' If both chunks contain numeric characters...
                Dim result As Integer = 0
                ' Digit runs are compared as numbers, so "A2" sorts before "A10". A run beyond the
                ' Int32 range makes Convert.ToInt32 throw OverflowException.
                If (Char.IsDigit(thisChunk(0))) AndAlso (Char.IsDigit(thatChunk(0))) Then
                    ' ...Compare as numbers
                    thisNumericChunk = Convert.ToInt32(thisChunk.ToString())
                    thatNumericChunk = Convert.ToInt32(thatChunk.ToString())

                    If (thisNumericChunk < thatNumericChunk) Then result = -1
                    If (thisNumericChunk > thatNumericChunk) Then result = 1
                Else
                    ' ...Compare as strings
                    result = thisChunk.ToString.CompareTo(thatChunk.ToString)
                End If
                If result <> 0 Then Return result
            Loop
            Return 0
        End Function
    End Class

End Module
