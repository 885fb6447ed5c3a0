Option Explicit On

Namespace SYRARIX
Module Utilities

    ''' <summary>
    ''' Background of every third row in LoadListView.
    ''' </summary>
    Friend ALT_BACK_COLOR As Color = Color.AntiqueWhite

    ''' <summary>
    ''' Ordinal comparer that ignores case. A list searched with it by BinarySearch must have been
    ''' sorted with it.
    ''' </summary>
    Friend Class AsciiCompare
        Implements IComparer(Of String)
        Friend Function Compare(ByVal x As String, ByVal y As String) As Integer Implements Collections.Generic.IComparer(Of String).Compare
            ' Case-insensitive
            Return String.Compare(x, y, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
    ''' <summary>
    ''' Val reads only the leading number, so "12abc" sorts as 12 and text without a number sorts as
    ''' 0.
    ''' </summary>
    Friend Class NumericValueCompare
        Implements IComparer(Of String)
        Friend Function Compare(ByVal x As String, ByVal y As String) As Integer Implements Collections.Generic.IComparer(Of String).Compare
            ' Sorts a list for numeric ordering of Val(item)
            Return Math.Sign(Val(x) - Val(y))
        End Function
    End Class

    ''' <summary>
    ''' Natural-order comparer. It splits each string into runs of digits and runs of non-digits and
    ''' compares them run by run, so "file2" sorts before "file10".
    ''' </summary>
    Friend Class AlphanumCompare
        Implements IComparer(Of String)

        Private Enum ChunkType
            Alphanumeric
            Numeric
        End Enum

        ''' <summary>
        ''' True when ch is in the same class, digit or non-digit, as otherCh, the first character
        ''' of the current run.
        ''' </summary>
        Private Function InChunk(ByVal ch As Char, ByVal otherCh As Char) As Boolean
            Dim type As ChunkType = ChunkType.Alphanumeric

            If Char.IsDigit(otherCh) Then type = ChunkType.Numeric

            If type = ChunkType.Alphanumeric AndAlso Char.IsDigit(ch) OrElse type = ChunkType.Numeric AndAlso Not Char.IsDigit(ch) Then
                Return False
            End If

            Return True
        End Function

        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements Collections.Generic.IComparer(Of String).Compare
            Dim s1 As String = x
            Dim s2 As String = y

            ' Nothing on either side compares equal to anything.
            If s1 Is Nothing OrElse s2 Is Nothing Then
                Return 0
            End If

            Dim thisMarker As Integer = 0
            Dim thisNumericChunk As Integer = 0
            Dim thatMarker As Integer = 0
            Dim thatNumericChunk As Integer = 0

            While (thisMarker < s1.Length) OrElse (thatMarker < s2.Length)
                ' When one string runs out while every run so far matched, the shorter string
                ' sorts first: "ab" comes before "ab1".
                If thisMarker >= s1.Length Then
                    Return -1
                ElseIf thatMarker >= s2.Length Then
                    Return 1
                End If
                Dim thisCh As Char = s1(thisMarker)
                Dim thatCh As Char = s2(thatMarker)

                Dim thisChunk As New System.Text.StringBuilder()
                Dim thatChunk As New System.Text.StringBuilder()

                While (thisMarker < s1.Length) AndAlso (thisChunk.Length = 0 OrElse Me.InChunk(thisCh, thisChunk(0)))
                    thisChunk.Append(thisCh)
                    thisMarker += 1

                    If thisMarker < s1.Length Then
                        thisCh = s1(thisMarker)
                    End If
                End While

                While (thatMarker < s2.Length) AndAlso (thatChunk.Length = 0 OrElse Me.InChunk(thatCh, thatChunk(0)))
                    thatChunk.Append(thatCh)
                    thatMarker += 1

                    If thatMarker < s2.Length Then
                        thatCh = s2(thatMarker)
                    End If
                End While

                Dim result As Integer = 0
                ' If both chunks contain numeric characters, sort them numerically
                If Char.IsDigit(thisChunk(0)) AndAlso Char.IsDigit(thatChunk(0)) Then
                    ' Digit runs must fit in Int32, since Convert.ToInt32 throws OverflowException
                    ' on larger values. Runs compare by value, so "07" equals "7" and the next run
                    ' decides.
                    thisNumericChunk = Convert.ToInt32(thisChunk.ToString())
                    thatNumericChunk = Convert.ToInt32(thatChunk.ToString())

                    If thisNumericChunk < thatNumericChunk Then
                        result = -1
                    End If

                    If thisNumericChunk > thatNumericChunk Then
                        result = 1
                    End If
                Else
                    ' Non-digit runs use String.CompareTo, which compares by culture rather than
                    ' ordinally.
                    result = thisChunk.ToString().CompareTo(thatChunk.ToString())
                End If

                If result <> 0 Then
                    Return result
                End If
            End While

            Return 0
        End Function
    End Class

    Friend Function UniqueList_Str(ByRef list As List(Of Integer)) As List(Of String)
        ' Deletes duplicates in a list of integers, returns it as a string list
        Dim list2 As New List(Of String)
        If list IsNot Nothing Then
            ' Sorting puts equal values next to each other. The backward loop keeps the indexes of
            ' unvisited items stable while RemoveAt shifts the tail. The caller's list is left
            ' sorted and without duplicates.
            list.Sort()
            For i As Integer = list.Count - 2 To 0 Step -1
                If list.Item(i) = list.Item(i + 1) Then list.RemoveAt(i)
            Next
            For i As Integer = 0 To list.Count - 1
                list2.Add(list.Item(i).ToString)
            Next
        End If
        Return list2
    End Function

    Friend Function UniqueList_Str(ByRef list As List(Of String)) As List(Of String)
        ' Deletes duplicates in a list of strings, returns it
        If list IsNot Nothing Then
            ' Same in-place sort and backward removal as the integer overload. The returned list
            ' is the caller's own list.
            list.Sort()
            For i As Integer = list.Count - 2 To 0 Step -1
                If list(i) = list(i + 1) Then list.RemoveAt(i)
            Next
        End If
        Return list
    End Function

    Friend Function MakeUniqueList(ByRef list As List(Of Integer), ByVal nItem As Integer) As Boolean
        'If the item is already in the list, don't add it--return
        If list IsNot Nothing Then
            ' The list must already be sorted ascending. A negative result is the complement of
            ' the insertion point: {1, 5} with 3 gives -2, and Xor -1 turns that into index 1.
            ' Returns True only when the item was added.
            Dim index As Integer = list.BinarySearch(nItem)
            If index < 0 Then list.Insert(index Xor -1, nItem)
            Return (index < 0)
        End If
        Return False
    End Function

    Friend Function MakeUniqueList(ByRef list As List(Of String), ByVal sItem As String) As Boolean
        'If the item is already in the list, don't add it--return
        If list IsNot Nothing Then
            ' The list must have been sorted with AsciiCompare, the comparer used for this search.
            Dim index As Integer = list.BinarySearch(sItem, New AsciiCompare)
            If index < 0 AndAlso index * -1 < list.Count AndAlso list(index * -1).Equals(sItem, StringComparison.OrdinalIgnoreCase) Then index *= -1
            If index < 0 Then list.Insert(index Xor -1, sItem)
            Return index < 0
        End If
        Return False
    End Function

    ''' <summary>
    ''' Entries are held as "item,count". Returns True only when a new entry is created.
    ''' </summary>
    Friend Function MakeUniqueListandCount_Str(ByRef list As List(Of String), ByVal sItem As String, ByVal nInc As Integer) As Boolean
        'If the item is already in the list, don't add it--return
        If list IsNot Nothing Then
            ' For {"alpha,2", "beta,1"} and "alpha", the search returns -1, so index is 0, the
            ' slot of "alpha,2".
            Dim index As Integer = -list.BinarySearch(sItem & ",", New AsciiCompare) - 1
            If index >= list.Count OrElse list(index).StartsWith(sItem & ",") = False Then
                list.Insert(index, sItem & "," & nInc.ToString)
                Return True
            Else
                ' Item is in the list... add nInc to the count
                Dim s As String = list(index)
                ' Look for the comma with the count in the string and extract it
                Dim ix As Integer = s.IndexOf(",") + 1
                ' Adds nInc to the number after the first comma: "alpha,2" with nInc 3 becomes
                ' "alpha,5".
                list(index) = s.Substring(0, ix) & (Val(s.Substring(ix)) + nInc).ToString
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sorts the caller's list in place with AsciiCompare. bList True gives a blank line and then
    ''' one item per line. Otherwise it builds a prose list: {"c","a","b"} gives "a, b and c", a
    ''' single item gives just that item, and an empty list gives "".
    ''' </summary>
    Friend Function UniqueListMsg(ByRef list As List(Of String), ByVal bList As Boolean) As String
        Dim s As String = ""
        Dim i As Integer
        Dim j As Integer = list.Count - 1
        If j >= 0 Then
            list.Sort(New AsciiCompare)
            If bList Then
                s &= vbCrLf
                For i = 0 To j
                    s &= vbCrLf & list.Item(i).Trim
                Next
            Else
                For i = 0 To j
                    Dim s2 As String
                    If i > 0 Then
                        If i = j Then
                            s2 = " and "
                        Else
                            s2 = ", "
                        End If
                    Else
                        s2 = ""
                    End If
                    s &= s2 & list.Item(i).Trim
                Next
            End If
        End If
        Return s
    End Function

    ''' <summary>
    ''' Same layout as the string overload, sorted numerically: {3, 1, 2} gives "1, 2 and 3".
    ''' </summary>
    Friend Function UniqueListMsg(ByRef list As List(Of Integer), ByVal bList As Boolean) As String
        Dim s As String = ""
        Dim i As Integer
        Dim j As Integer = list.Count - 1
        If j >= 0 Then
            list.Sort()
            If bList Then
                s &= vbCrLf
                For i = 0 To j
                    s &= vbCrLf & list.Item(i).ToString
                Next
            Else
                For i = 0 To j
                    Dim s2 As String
                    If i > 0 Then
                        If i = j Then
                            s2 = " and "
                        Else
                            s2 = ", "
                        End If
                    Else
                        s2 = ""
                    End If
                    s &= s2 & list.Item(i).ToString
                Next
            End If
        End If
        Return s
    End Function

    Friend Function MsgNewLine(ByVal nItem As Integer, ByVal sItem As String) As String
        Dim s As String = vbCrLf & sItem & nItem.ToString
        Return s
    End Function

    Friend Sub AddListToString(ByRef list As List(Of String), ByRef sMsg As String)
        For Each s As String In list
            sMsg &= s & vbCrLf
        Next
        If list.Count > 0 Then sMsg = sMsg.Substring(0, sMsg.Length - vbCrLf.Length)
    End Sub

    Friend Sub AddStringToList(ByVal s As String, ByRef list As List(Of String))
        Dim i As Integer
        Dim i2 As Integer = 0
        While True
            ' i is relative to i2, so the next search starts i + 2 past i2 to skip the
            ' two-character CRLF. "a" & vbCrLf & "b" yields "a" and "b". A trailing CRLF, or an
            ' empty s, adds a final empty entry.
            i = s.Substring(i2).IndexOf(vbCrLf)
            If i >= 0 Then
                list.Add(s.Substring(i2, i))
                i2 = i2 + (i + 2)
            Else
                list.Add(s.Substring(i2))
                Exit While
            End If
        End While
    End Sub

    Friend Sub ListBySplit(ByRef list As List(Of String), ByVal contents As String, ByVal sep As String)
        ' Empty contents add nothing, where Split would return one empty element. The pieces are
        ' appended to whatever the list already holds.
        If contents <> "" Then
            Dim aString() As String = Split(contents, sep)
            For i As Integer = 0 To aString.Count - 1
                list.Add(aString(i))
            Next
        End If
    End Sub

    Friend Function ListJoin(ByRef list As List(Of String), ByVal sep As String) As String
        Dim s As String = ""
        For j As Integer = 0 To list.Count - 1
            ' Each item is prefixed with sep, and the first sep is cut off afterwards: {"a","b"}
            ' with ", " gives "a, b".
            s &= sep & list(j)
        Next
        If s <> "" Then
            Return s.Substring(sep.Length)
        Else
            Return ""
        End If
    End Function

    Friend Function ConfigureGroupBox(ByVal radiobuttons() As RadioButton, ByVal nLines As Integer, ByVal bUniform As Boolean, ByVal bCenter As Boolean, ByRef frm As Form) As Size
        Return ConfigureGroupBox(radiobuttons, nLines, bUniform, bCenter, frm, False)
    End Function

    ''' <summary>
    ''' Lays out radio buttons in rows and returns the space they need. Nothing entries act as gaps
    ''' half a font height wide. nLines below 0 sets one line per button.
    ''' </summary>
    Friend Function ConfigureGroupBox(ByVal radiobuttons() As RadioButton, ByVal nLines As Integer, ByVal bUniform As Boolean, ByVal bCenter As Boolean, ByRef frm As Form, ByVal bTitle As Boolean) As Size
        'Arrange RadioButtons to sit in a GroupBox with columns of equal width and multiple lines
        'Group boxes place radio buttons about 3/4 of a font height away from either side of a control.
        ' The radio buttons themselves have space above and below that fills the rest of one font height above them

        Dim nCols As Integer
        Dim iBtn As Integer
        Dim y As Integer
        Dim s_H As Integer
        Dim nRowWidth_Max As Integer
        If nLines < 0 Then nLines = radiobuttons.Count

        'nCols = num columns = # buttons divided by # lines (and round UP!)
        nCols = System.Math.Max((radiobuttons.Count + 1) \ nLines, 1)
        s_H = frm.Font.Height * 3 \ 4
        y = frm.Font.Height
        ' A title adds half a font height above the first row.
        If bTitle Then y += frm.Font.Height \ 2
        Dim nWidestBtn As Integer
        Dim nLineSpace As Integer

        If bUniform Then
            'To be uniform, cycle through and get the width of the widest
            For Each b As RadioButton In radiobuttons
                ' nWidestBtn holds the widest button width. With bUniform set it is the fixed
                ' column step.
                If b IsNot Nothing Then nWidestBtn = System.Math.Max(nWidestBtn, b.Width)
            Next
        End If
        'Now lay them all out:
        For iBtn = 0 To radiobuttons.Count - 1

            'First test if we have to start a new row (Lines > 1)
            If iBtn > 0 And iBtn Mod nCols = 0 And nLines > 1 Then
                'If so, move down one line
                nLines -= 1
                ' nRowWidth_Max keeps the right edge of the widest row finished so far.
                nRowWidth_Max = System.Math.Max(nRowWidth_Max, s_H)
                'Move to the left side
                s_H = frm.Font.Height * 3 \ 4
                ' nLineSpace stays 0 until a row starts with a real button. From then on each row
                ' step is two font heights instead of one.
                If radiobuttons(iBtn) IsNot Nothing Then nLineSpace = frm.Font.Height
                y += frm.Font.Height + nLineSpace
            End If

            If radiobuttons(iBtn) IsNot Nothing Then radiobuttons(iBtn).Location = New Point(s_H, y)
            If bUniform Then
                s_H += nWidestBtn
            Else
                'Get the actual width of the widest in this row=button's width
                'IF the button is visible. Otherwise, just a half symbol width
                If radiobuttons(iBtn) IsNot Nothing Then s_H += radiobuttons(iBtn).Width Else s_H += frm.Font.Height \ 2
            End If
            'Move to the right for the next one
            s_H += frm.Font.Height * 3 \ 4
        Next
        ' Counts the last row, which the loop never closes.
        nRowWidth_Max = System.Math.Max(s_H, nRowWidth_Max)

        'Center them, if bCenter, by computing the left margin
        If bCenter Then
            Dim iRowFirst As Integer = 0
            ' Centering reads radiobuttons(0), so the first entry must not be Nothing when bCenter
            ' is set.
            Dim yRow As Integer = radiobuttons(0).Location.Y
            ' Find the last button in each row
            iBtn = 0
            While True
                If iBtn = radiobuttons.Count OrElse (radiobuttons(iBtn) IsNot Nothing _
                            AndAlso radiobuttons(iBtn).Location.Y > yRow) Then
                    'Increase the left-right margin by half of the extra space in each line due to extra width
                    Dim iLast As Integer = iBtn - 1
                    While radiobuttons(iLast) Is Nothing AndAlso iLast > iRowFirst
                        iLast -= 1
                    End While
                    s_H = (nRowWidth_Max - (radiobuttons(iLast).Location.X + radiobuttons(iLast).Width + frm.Font.Height \ 2)) \ 2
                    For iRowFirst = iRowFirst To iBtn - 1
                        If radiobuttons(iRowFirst) IsNot Nothing Then radiobuttons(iRowFirst).Location = New Point(radiobuttons(iRowFirst).Location.X + s_H, radiobuttons(iRowFirst).Location.Y)
                    Next
                    If iBtn = radiobuttons.Count Then Exit While
                    ' Now we know which radiobutton started the row
                    iRowFirst = iBtn
                    yRow = radiobuttons(iBtn).Location.Y
                End If
                iBtn += 1
            End While
        End If

        's_H and y now measure total size of control
        Return New Size(nRowWidth_Max - frm.Font.Height \ 2, y + frm.Font.Height + frm.Font.Height)
    End Function

    ''' <summary>
    ''' Sizes gb to hold the buttons. No entry may be Nothing here. nLines must lie between 1 and
    ''' the button count plus one, so that nCols is not 0.
    ''' </summary>
    Friend Sub ConfigureGroupBox(ByVal radiobuttons() As RadioButton, ByVal nLines As Integer, ByVal bUniform As Boolean, ByRef gb As GroupBox)
        'Arrange RadioButtons to sit in a GroupBox with columns of equal width and multiple lines
        'Group boxes place radio buttons 3/4 of a font height away from either side of a control.
        ' The radio buttons themselves have space above and below that fills the rest of one font height above them

        Dim nCols As Integer
        Dim iBtn As Integer
        Dim x As Integer
        Dim y As Integer
        If nLines < 0 Then nLines = radiobuttons.Count

        'nCols = num columns = # buttons divided by # lines (and round UP!)
        nCols = (radiobuttons.Count + 1) \ nLines
        x = gb.Font.Height \ 2
        'Text is one line, so start one below the text. If no text, start at the the
        'font height (about 1.25 TextBox Text heights) above. Otherwise TextBows are
        'crammed to the top of the GroupBox
        y = -gb.Font.Height
        If gb.Text <> "" Then y += gb.Font.Height \ 2
        Dim nWidestBtn As Integer

        If bUniform Then
            'To be uniform, cycle through and get the width of the widest
            For Each b As RadioButton In radiobuttons
                nWidestBtn = System.Math.Max(nWidestBtn, b.Width)
            Next
        End If
        'Now lay them all out:
        For iBtn = 0 To radiobuttons.Count - 1

            'First test if we have to start a new row
            If iBtn Mod nCols = 0 Then
                'If so, move down one line
                x = gb.Font.Height \ 2
                y += gb.Font.Height + gb.Font.Height
            End If

            radiobuttons(iBtn).Location = New Point(x, y)
            If bUniform Then
                x += nWidestBtn
            Else
                'Get the actual width of the widest in this row
                x += radiobuttons(iBtn).Width
            End If
            'Move ahead on line
            ' Preceding ones already moved ahead one half. Small zone after last is symmetric
            x += gb.Font.Height
        Next

        'Set the group box size to hold the buttons, one line at the bottom
        gb.Size = New Size(x - gb.Font.Height \ 2, y + gb.Font.Height + gb.Font.Height)

    End Sub

    ''' <summary>
    ''' Places the group box and an optional label at (x, y). sLblPosn "&lt;", "&gt;" and "^" put
    ''' the label left, right or above, and anything else puts it below. With bCenter set, the pair
    ''' is centered within width and depth when those are positive. The returned size is at least
    ''' width by depth.
    ''' </summary>
    Friend Function ConfigureGroupBox(ByRef lbl As Label, ByVal sLblPosn As String, ByRef gb As GroupBox, ByRef rb() As RadioButton,
                                      ByVal nLines As Integer, ByVal bUniform As Boolean, ByVal bCenter As Boolean,
                                      ByVal x As Integer, ByVal y As Integer,
                                      ByVal width As Integer, ByVal depth As Integer, ByRef frm As Form) As Size
        ' Place lbl, if not blank, in and Group allows.
        ' Make room for a group box containing row of rd()
        ' Return size of resulting control
        ' <, >, ^, v: Label on left, right, top, bottom
        Dim sz As Size
        ' Rows are centered only when nLines > 0. This function's own bCenter is applied later to
        ' the whole block.
        gb.Size = ConfigureGroupBox(rb, nLines, bUniform, nLines > 0, frm)
        If gb.Text <> "" Then
            'Move the radiobuttons down to allow room for the groupbox text
            For j As Integer = 0 To rb.Count - 1
                ' A group box title pushes the buttons down half a font height.
                rb(j).Location = New Point(rb(j).Location.X, rb(j).Location.Y + frm.Font.Height \ 2)
            Next
        End If

        If lbl IsNot Nothing AndAlso lbl.Text <> "" Then
            If sLblPosn = "<" Then        'Label at left
                ' Side placements leave half a font height between label and box and center both
                ' vertically on the taller of the two.
                sz = New Size(lbl.Width + frm.Font.Height \ 2 + gb.Width, System.Math.Max(lbl.Height, gb.Height))
                lbl.Location = New Point(x, y + (sz.Height - lbl.Height) \ 2)
                gb.Location = New Point(x + lbl.Width + frm.Font.Height \ 2, y + (sz.Height - gb.Height) \ 2)
            ElseIf sLblPosn = ">" Then     'Label at right
                sz = New Size(lbl.Width + frm.Font.Height \ 2 + gb.Width, System.Math.Max(lbl.Height, gb.Height))
                gb.Location = New Point(x, y + (sz.Height - gb.Height) \ 2)
                lbl.Location = New Point(x + gb.Width + frm.Font.Height \ 2, y + (sz.Height - lbl.Height) \ 2)
            ElseIf sLblPosn = "^" Then     'Label at top
                sz = New Size(System.Math.Max(lbl.Width, gb.Width), lbl.Height + gb.Height + frm.Font.Height \ 4)
                lbl.Location = New Point(x + (sz.Width - lbl.Width) \ 2, y)
                gb.Location = New Point(x + (sz.Width - gb.Width) \ 2, y + lbl.Height)
            Else        'Label at bottom (and default)
                sz = New Size(System.Math.Max(lbl.Width, gb.Width), lbl.Height + gb.Height + frm.Font.Height \ 2)
                gb.Location = New Point(x + (sz.Width - gb.Width) \ 2, y)
                lbl.Location = New Point(x + (sz.Width - lbl.Width) \ 2, y + gb.Height + frm.Font.Height \ 2)
            End If
        Else
            sz = gb.Size
            gb.Location = New Point(x, y)
        End If
        If bCenter Then
            If lbl IsNot Nothing Then
                If width > 0 Then lbl.Location = New Point(lbl.Location.X + (width - sz.Width) \ 2, lbl.Location.Y)
                If depth > 0 Then lbl.Location = New Point(lbl.Location.X, lbl.Location.Y + (depth - sz.Height) \ 2)
            End If
            If width > 0 Then gb.Location = New Point(gb.Location.X + (width - sz.Width) \ 2, gb.Location.Y)
            If depth > 0 Then gb.Location = New Point(gb.Location.X, gb.Location.Y + (depth - sz.Height) \ 2)
        End If
        If width > sz.Width Then sz.Width = width
        If depth > sz.Height Then sz.Height = depth
        Return sz
    End Function

    Friend Function UniformButtonSize(ByVal buttons() As Button, ByVal space As Integer, ByRef frm As Form) As Size
        Dim w As Integer = 0
        ' Buttons are two and a half font heights tall, so a 16-pixel font gives 40. The width is
        ' the widest text plus space on each side, and every button gets the same size.
        Dim h As Integer = frm.Font.Height + frm.Font.Height + frm.Font.Height \ 2
        Using G As Graphics = frm.CreateGraphics
            For Each b As Button In buttons
                w = System.Math.Max(w, CType(G.MeasureString(b.Text, frm.Font).Width, Integer) + space * 2)
            Next
        End Using
        For Each b As Button In buttons
            b.Size = New Size(w, h)
        Next
        Return New Size(w, h)
    End Function

    Friend Function ShowButtons_H(ByVal buttons() As Button, ByVal x As Integer, ByVal y As Integer, ByVal space As Integer) As Integer
        For Each b As Button In buttons
            b.Location = New Point(x, y)
            ' The returned x includes the space after the last button, ready for the next control.
            x += b.Width + space
        Next
        Return x
    End Function

    Friend Function ShowButtons_V(ByVal buttons() As Button, ByVal x As Integer, ByVal y As Integer, ByVal space As Integer) As Integer
        For Each b As Button In buttons
            b.Location = New Point(x, y)
            y += b.Height + space
        Next
        Return y
    End Function

    ''' <summary>
    ''' Measures what ShowCheckBoxes would use without moving anything, so both must keep the same
    ''' row rule. The per-row count is (count + 1) \ nLines, e.g. 7 boxes on 2 lines gives 4. That
    ''' count must not be 0.
    ''' </summary>
    Friend Function CheckBoxesExtent(ByVal checkboxes() As CheckBox, ByVal nLines As Integer, ByVal space_H As Integer, ByVal space_V As Integer, ByVal bUniform As Boolean) As Size
        'Arrange CheckBoxes to sit in a GroupBox with columns of equal width and multiple lines
        'Group boxes place radio buttons about 3/4 of a font height away from either side of a control.
        ' The radio buttons themselves have space above and below that fills the rest of one font height above them
        Dim s As Size
        If nLines < 0 Then nLines = checkboxes.Count
        Dim nPerRow As Integer = (checkboxes.Count + 1) \ nLines
        Dim s_H As Integer = 0
        Dim s_V As Integer = 0
        Dim nWidestBtn As Integer
        If bUniform Then
            nWidestBtn = 0
            For Each btn As CheckBox In checkboxes
                If btn.Width > nWidestBtn Then nWidestBtn = btn.Width
            Next
        End If
        'Now lay them all out:
        For i As Integer = 0 To checkboxes.Count - 1

            'First test if we have to start a new row
            If i > 0 And i Mod nPerRow = 0 Then
                s_H = 0
                'If so, move down one line
                s_V = s.Height + space_V

            End If

            If bUniform Then
                s_H += nWidestBtn
            Else
                s_H += checkboxes(i).Width
            End If
            If s_H > s.Width Then s.Width = s_H
            s_H += space_H
            If i = 0 Then
                s.Height = checkboxes(i).Height
            ElseIf s_V > s.Height Then
                s.Height = s_V + checkboxes(i).Height
            End If

        Next i
        Return s
    End Function

    ''' <summary>
    ''' Places the boxes from (xStart, yStart) in rows like CheckBoxesExtent. Returns the right edge
    ''' of the widest row and the bottom of the last row, using the first box's height for that row.
    ''' </summary>
    Friend Function ShowCheckBoxes(ByVal checkboxes() As CheckBox, ByVal xStart As Integer, ByVal yStart As Integer, ByVal nLines As Integer,
                                   ByVal space_H As Integer, ByVal space_V As Integer, ByVal bUniform As Boolean) As Point
        'Arrange CheckBoxes to sit in a GroupBox with columns of equal width and multiple lines
        'Group boxes place radio buttons about 3/4 of a font height away from either side of a control.
        ' The radio buttons themselves have space above and below that fills the rest of one font height above them
        Dim s As Point
        If nLines < 0 Then nLines = checkboxes.Count
        Dim nPerRow As Integer = (checkboxes.Count + 1) \ nLines
        Dim s_H As Integer = xStart
        Dim s_V As Integer = yStart

        Dim nWidestBtn As Integer
        If bUniform Then
            nWidestBtn = 0
            For Each btn As CheckBox In checkboxes
                If btn.Width > nWidestBtn Then nWidestBtn = btn.Width
            Next
        End If
        'Now lay them all out:
        For i As Integer = 0 To checkboxes.Count - 1

            'First test if we have to start a new row
            If i > 0 And i Mod nPerRow = 0 Then
                s_H = xStart
                'If so, move down one line
                s_V += checkboxes(i - 1).Height + space_V

            End If

            checkboxes(i).Location = New Point(s_H, s_V)
            If bUniform Then
                s_H += nWidestBtn
            Else
                s_H += checkboxes(i).Width
            End If
            If s_H > s.X Then s.X = s_H
            s_H += space_H

        Next i

        s.Y = s_V + checkboxes(0).Height
        Return s
    End Function

    ''' <summary>
    ''' The label goes space_H to the right of tb and is centered on tb's height: a 20-pixel label
    ''' beside a 24-pixel box sits 2 pixels lower. Returns the label's right edge and tb's bottom.
    ''' </summary>
    Friend Function ShowTextBox(ByVal tb As TextBox, ByVal lbl As Label, ByVal x As Integer, ByVal y As Integer, ByVal space_H As Integer) As Point
        'Assumes label is to the right of the textbox and vertically centered
        tb.Location = New Point(x, y)
        lbl.Location = New Point(tb.Location.X + tb.Width + space_H, y - (lbl.Height - tb.Height) \ 2)
        Dim p As Point
        p = New Point(lbl.Location.X + lbl.Width, y + tb.Height)
        Return p
    End Function

    ''' <summary>
    ''' Nonzero spaceV puts the label below tb when positive or above it when negative, with a gap
    ''' of its magnitude, centered on tb's width. With spaceV 0, a negative spaceH puts the label
    ''' left of tb with a gap of its magnitude, and otherwise to the right with gap spaceH. Returns
    ''' the larger right edge and the larger bottom edge of the two controls.
    ''' </summary>
    Friend Function ShowTextBox(ByVal tb As TextBox, ByVal lbl As Label, ByVal x As Integer, ByVal y As Integer,
                                ByVal spaceH As Integer, ByVal spaceV As Integer) As Point
        ' spaceV: vertical spacing between tb and lbl unless it's 0
        ' If 0, x,y is left of tb.
        ' spaceH: negative, place label left by that amount; positive offset label right.
        tb.Location = New Point(x, y)
        If spaceV <> 0 Then
            If spaceV < 0 Then
                y = y - (lbl.Height - spaceV)
            Else
                y = y + (tb.Height + spaceV)
            End If
            lbl.Location = New Point(x - (lbl.Width - tb.Width) \ 2, y)
        Else
            If spaceH < 0 Then
                x = x - lbl.Width
            Else
                x = x + tb.Width
            End If
            lbl.Location = New Point(x + spaceH, y - (lbl.Height - tb.Height) \ 2)
        End If
        Return New Point(Math.Max(lbl.Location.X + lbl.Width, tb.Location.X + tb.Width),
                         Math.Max(lbl.Location.Y + lbl.Height, tb.Location.Y + tb.Height))
    End Function

    Friend Function ShowComboBox(ByVal cb As ComboBox, ByVal lbl As Label, ByVal x As Integer, ByVal y As Integer,
                                ByVal spaceH As Integer, ByVal spaceV As Integer) As Point
        ' spaceV: vertical spacing between tb and lbl unless it's 0
        ' If 0, x,y is left of tb.
        ' spaceH: negative, place label left by that amount; positive offset label right.
        cb.Location = New Point(x, y)
        If spaceV <> 0 Then
            If spaceV < 0 Then
                y = y - (lbl.Height - spaceV)
            Else
                y = y + (cb.Height + spaceV)
            End If
            lbl.Location = New Point(x - (lbl.Width - cb.Width) \ 2, y)
        Else
            If spaceH < 0 Then
                x = x - lbl.Width
            Else
                x = x + cb.Width
            End If
            lbl.Location = New Point(x + spaceH, y - (lbl.Height - cb.Height) \ 2)
        End If
        Return New Point(Math.Max(lbl.Location.X + lbl.Width, cb.Location.X + cb.Width),
                         Math.Max(lbl.Location.Y + lbl.Height, cb.Location.Y + cb.Height))
    End Function

    ''' <summary>
    ''' An untitled group box moves up by half of fontheight. A side label is centered on gb.Height
    ''' plus half of fontheight. With lbl Nothing, only gb is placed.
    ''' </summary>
    Friend Function ShowGroupBox(ByRef gb As GroupBox, ByRef lbl As Label, ByVal x As Integer, ByVal y As Integer,
                                 ByVal spaceH As Integer, ByVal spaceV As Integer, ByVal fontheight As Integer) As Point
        ' spaceV: vertical spacing between tb and lbl unless it's 0
        ' If 0, x,y is left of tb.
        ' spaceH: negative, place label left by that amount; positive offset label right.
        If gb.Text = "" Then y -= fontheight \ 2
        gb.Location = New Point(x, y)
        If lbl IsNot Nothing Then
            If spaceV <> 0 Then
                If spaceV < 0 Then
                    y = y - (lbl.Height - spaceV)
                Else
                    y = y + (gb.Height + spaceV)
                End If
                lbl.Location = New Point(x - (lbl.Width - gb.Width) \ 2, y)
            Else
                If spaceH < 0 Then
                    x = x - lbl.Width
                Else
                    x = x + gb.Width
                End If
                lbl.Location = New Point(x + spaceH, y - (lbl.Height - gb.Height - fontheight \ 2) \ 2)
            End If
            Return New Point(Math.Max(lbl.Location.X + lbl.Width, gb.Location.X + gb.Width),
                             Math.Max(lbl.Location.Y + lbl.Height, gb.Location.Y + gb.Height))
        Else
            Return New Point(gb.Location.X + gb.Width, gb.Location.Y + gb.Height)
        End If
    End Function

    Friend Function ShowUpDown(ByRef ud As NumericUpDown, ByRef lbl As Label, ByVal x As Integer, ByVal y As Integer,
                                ByVal spaceH As Integer, ByVal spaceV As Integer) As Point
        ' spaceV: vertical spacing between tb and lbl unless it's 0
        ' If 0, x,y is left of tb.
        ' spaceH: negative, place label left by that amount; positive offset label right.
        ud.Location = New Point(x, y)
        If spaceV <> 0 Then
            If spaceV < 0 Then
                y = y - (lbl.Height - spaceV)
            Else
                y = y + (ud.Height + spaceV)
            End If
            lbl.Location = New Point(x - (lbl.Width - ud.Width) \ 2, y)
        Else
            If spaceH < 0 Then
                x = x - lbl.Width
            Else
                x = x + ud.Width
            End If
            lbl.Location = New Point(x + spaceH, y - (lbl.Height - ud.Height) \ 2)
        End If
        Return New Point(Math.Max(lbl.Location.X + lbl.Width, ud.Location.X + ud.Width),
                         Math.Max(lbl.Location.Y + lbl.Height, ud.Location.Y + ud.Height))
    End Function

    Friend Sub ResizeBtn(ByRef btn As Button, ByVal frm As Form)
        'Set the button to its minimum acceptable size
        If btn IsNot Nothing AndAlso btn.Text <> "" Then
            Using g As Graphics = frm.CreateGraphics
                ' Width becomes the text width plus two font heights. Height is left alone, and a
                ' button with no text is not touched.
                btn.Width = CInt(g.MeasureString(btn.Text, frm.Font).Width) + frm.Font.Height * 2
            End Using
        End If
    End Sub

    Friend Sub FillCB(ByVal cb As ComboBox, ByVal aItems() As String, ByVal iFirst As Integer, ByVal bSorted As Boolean)
        If cb IsNot Nothing Then cb.Items.Clear()
        If cb IsNot Nothing AndAlso iFirst < aItems.Count Then
            ' Width restarts at 0 and grows to the widest added item plus two font heights. Items
            ' before iFirst are skipped.
            cb.Width = 0
            Using g As Graphics = cb.CreateGraphics
                For i As Integer = iFirst To aItems.Count - 1
                    cb.Items.Add(aItems(i))
                    cb.Width = System.Math.Max(cb.Width, _
                                CInt(g.MeasureString(aItems(i), cb.Font).Width) + cb.Font.Height * 2)
                Next
            End Using
            ' Set after adding, because turning Sorted on sorts the items already in the list.
            cb.Sorted = bSorted
        End If
    End Sub

    ''' <summary>
    ''' nColWidth and isNumeric are reallocated with one entry per title and returned through ByRef.
    ''' An entry starting with "%" opens a group named by the rest of its text, and later rows join
    ''' the newest group. Other entries are tab-separated cells, and cells beyond the title count
    ''' are ignored.
    ''' </summary>
    Friend Sub LoadListView(ByVal lv As ListView, ByVal aTitles() As String, ByVal listItems As List(Of String), ByRef nColWidth() As Integer, ByRef isNumeric() As Boolean)
        'Configure listview for details view and add data
        Dim aGridLines() As String = New String() {}
        Dim s0 As String
        Dim lvi As ListViewItem
        Dim nWidth As Integer
        Dim i As Integer
        lv.View = View.Details
        lv.HideSelection = False
        Dim gLV As Graphics = lv.CreateGraphics
        ReDim nColWidth(aTitles.Count - 1)
        ReDim isNumeric(aTitles.Count - 1)
        lv.Clear()
        For i = 0 To aTitles.Count - 1
            nColWidth(i) = CInt(gLV.MeasureString(aTitles(i).Trim, lv.Font).Width)
        Next
        For i = 0 To listItems.Count - 1
            If listItems(i).StartsWith("%") Then
                lv.Groups.Add(New ListViewGroup(listItems(i).Substring(1)))
            Else
                aGridLines = Split(listItems(i), vbTab)
                s0 = aGridLines(0).Trim
                lvi = New ListViewItem(s0)
                ' Tag keeps the full cell text, which AdjustListviewColumns reads when shortening
                ' Text to fit.
                lvi.SubItems(0).Tag = s0
                If lv.Groups.Count > 0 Then lvi.Group = lv.Groups(lv.Groups.Count - 1)
                nWidth = CInt(gLV.MeasureString(s0, lv.Font).Width)
                If nWidth > nColWidth(0) Then nColWidth(0) = nWidth
                For j As Integer = 1 To Math.Min(aTitles.Count, aGridLines.Count) - 1
                    s0 = aGridLines(j).Trim
                    nWidth = CInt(gLV.MeasureString(s0, lv.Font).Width)
                    If nWidth > nColWidth(j) Then nColWidth(j) = nWidth
                    ' A column is flagged numeric if any of its cells holds a digit. Column 0 is
                    ' never flagged.
                    If System.Text.RegularExpressions.Regex.IsMatch(s0, "\d") Then isNumeric(j) = True
                    lvi.SubItems.Add(s0)
                    lvi.SubItems(lvi.SubItems.Count - 1).Tag = s0
                Next
                ' Alternate background shades to improve appearance
                If lv.Items.Count Mod 3 = 2 Then lvi.BackColor = ALT_BACK_COLOR
                lv.Items.Add(lvi)
            End If
        Next
        gLV.Dispose()
        ' With fewer than two entries, a blank row is added.
        If listItems.Count < 2 Then lv.Items.Add("").SubItems(0).Tag = ""
        For i = 0 To aTitles.Count - 1
            lv.Columns.Add(aTitles(i).Trim, nColWidth(i) + 10, HorizontalAlignment.Left)
        Next
        ' The columns just added are cleared there and rebuilt with widths fitted to lv.Width.
        AdjustListviewColumns(lv, nColWidth)
    End Sub

    ''' <summary>
    ''' Appends each row's cells joined by tabs to listItems. Group headers are not written back.
    ''' </summary>
    Friend Sub SaveListView(ByVal lv As ListView, ByVal listItems As List(Of String))
        Dim i, j As Integer
        Dim s As String
        Dim lvi As ListViewItem
        For i = 0 To lv.Items.Count - 1
            s = ""
            lvi = lv.Items(i)
            For j = 0 To lvi.SubItems.Count - 1
                s &= vbTab & If(lvi.SubItems(j).Tag IsNot Nothing, lvi.SubItems(j).Tag.ToString, lvi.SubItems(j).Text)
            Next
            If s <> "" Then
                listItems.Add(s.Substring(1))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Changes to nColWidth entries reach the caller's array. Every cell must have Tag set, as
    ''' LoadListView does.
    ''' </summary>
    Friend Sub AdjustListviewColumns(ByVal lv As ListView, ByVal nColWidth() As Integer)
        Dim s As String
        Dim aTitles() As String = New String() {}
        If lv.Columns.Count > 0 Then
            ReDim aTitles(lv.Columns.Count - 1)
            Dim nTotalWidth As Integer = 0
            For i As Integer = 0 To nColWidth.Count - 1
                nTotalWidth += nColWidth(i)
                aTitles(i) = lv.Columns(i).Text
            Next
            lv.Columns.Clear()

            If nColWidth.Count > 1 Then
                nTotalWidth += lv.Margin.Left * nColWidth.Count * 2
                Dim g As Graphics = lv.CreateGraphics
                If lv.Items.Count > 0 Then
                    For i As Integer = 0 To nColWidth.Count - 1
                        ' Spreads the gap between lv.Width less 20 and the total width over the
                        ' columns in proportion to their widths. Widths 100 and 50 with a 3-pixel
                        ' margin total 162, so a 400-pixel view adds 135 and 67. A narrower view
                        ' shrinks them the same way.
                        nColWidth(i) += CInt(CType((lv.Width - nTotalWidth - 20) * nColWidth(i), Double) / nTotalWidth)
                        For iRow As Integer = 0 To lv.Items.Count - 1
                            If i >= lv.Items(iRow).SubItems.Count Then Continue For
                            If i < lv.Items(iRow).SubItems.Count Then
                                s = lv.Items(iRow).SubItems(i).Tag.ToString
                                If g.MeasureString(s, lv.Font).Width > nColWidth(i) Then
                                    While g.MeasureString(s, lv.Font).Width > nColWidth(i)
                                        If s.Length <= 1 Then Exit For
                                        s = s.Substring(0, s.Length - 1)
                                    End While
                                    If s.Length > 1 Then s = s & "..."
                                End If
                                lv.Items(iRow).SubItems(i).Text = s
                            End If
                        Next
                    Next i
                End If
                g.Dispose()
            ElseIf nColWidth.Count > 0 Then
                ' A single column takes the full view width.
                nColWidth(0) = lv.Width
            End If

            For i As Integer = 0 To nColWidth.Count - 1
                lv.Columns.Add(aTitles(i).Trim, nColWidth(i) + lv.Margin.Left * 2, HorizontalAlignment.Left)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the input is rejected. nLT is the upper limit, so a value above it fails,
    ''' and nGT is the lower limit. Unless tb's form contains the focus, nothing is checked, nField
    ''' is left unchanged and False is returned.
    ''' </summary>
    Friend Function ValidateNumericInput(ByVal tb As TextBox, ByVal bBlankOnZero As Boolean, ByVal k As Double, ByRef nField As Double, ByVal sField As String, ByVal nLT As Double, ByVal nGT As Double, ByVal bLTEqualOK As Boolean, ByVal bGTEqualOK As Boolean, ByVal bZeroOK As Boolean, ByVal sField_LT As String, ByVal sField_GT As String, ByVal sFormat As String) As Boolean
        'If tb.text is not numeric, treat it as zero
        'Check for within limits and return true (if is errror) or false (if ok). If error, display the error message for sField error text. Otherwise
        'Set the field to the value in the box, OK to the limits. If bZeroOK is true
        '(typically both nLT and nGT are 0), zero is always OK (e.g., blank input
        'If k is not 1, this is a multiplication constant--e.g., 1/100 for percents. OUtput will be value * this constant
        Dim x As Double
        Dim s As String = ""
        Dim bHasFocus As Boolean = tb.TopLevelControl.ContainsFocus
        If bHasFocus Then
            If IsNumeric(tb.Text) Or (tb.Text = "" And bBlankOnZero) Then
                ' k scales the typed value: with k = 0.01, "25" puts 0.25 in nField and the box is
                ' rewritten as 25 in sFormat.
                x = If(tb.Text = "", 0, CDbl(tb.Text)) * k
                If bBlankOnZero And x = 0 Then
                    tb.Text = ""
                End If
            Else
                'Bad input in textbox--Treat as bZeroOK
                x = 0
            End If
            ' With bZeroOK set, zero skips the limit checks, and text that is not numeric counts
            ' as zero.
            If Not (x = 0) Or Not bZeroOK Then
                If x > nLT Or (x = nLT And Not bLTEqualOK) Then
                    If sField_LT <> "" Or Not nLT = 0 Then
                        If bLTEqualOK Then s = "equal to or " & s
                        s &= "less than "
                        ' The message names sField_LT if given, else shows the limit in typed
                        ' units (nLT / k). A zero limit with no name reads "a negative number".
                        s &= CStr(IIf(sField_LT <> "", sField_LT, nLT / k))
                    ElseIf nLT = 0 Then
                        If bLTEqualOK Then s = "0 or " & s
                        s &= "a negative number"
                    End If
                ElseIf x < nGT Or (x = nGT And Not bGTEqualOK) Then
                    If sField_GT <> "" Or Not nGT = 0 Then
                        If bGTEqualOK Then s = "equal to or " & s
                        s &= "greater than "
                        s &= CStr(IIf(sField_GT <> "", sField_GT, nGT / k))
                    ElseIf nGT = 0 Then
                        If bGTEqualOK Then s = "0 or " & s
                        s &= "a positive number"
                    End If
                End If
            End If
            If s = "" Then
                nField = x
                If tb.Text <> "" Then tb.Text = (x / k).ToString(sFormat)
            Else
                ' On rejection nField keeps its old value and focus returns to tb.
                MsgBox(sField & " must be " & s, MsgBoxStyle.Critical)
                tb.Focus()
            End If
        End If
        Return s <> "" And bHasFocus
    End Function

    Friend Sub PeriodAsDecimalSeparator(ByRef s As String)
        ' Any comma is taken as the decimal mark: "1.234,5" becomes "1234.5", and "1,234" becomes
        ' "1.234".
        If Not s.IndexOf(",") < 0 Then
            'Assume if there is a comma, it is the decimal separator and periods
            'are "numeric group separators"
            s = s.Replace(".", "")  'Get rid of grouping periods
            s = s.Replace(",", ".") 'Change decimal indicator to period (like American usage)
        End If
        'Otherwise, the decimal indicator is a period and we don't want to change anything
    End Sub

    ''' <summary>
    ''' Finds "key=first,second;", searching for the key without regard to case: "alt=100,200;"
    ''' gives "100" and "200". A hit not followed by "=" (spaces allowed) resumes the search after
    ''' that hit.
    ''' </summary>
    Friend Function StringParameters_Dual(ByVal Parameters As String, ByVal sKey As String,
                                   ByRef Param1 As String, ByRef Param2 As String) As Boolean
        'Assumes format of Param1,Param2;
        'Returns both param strings, empty if one is missing
        'Returns false if no param is found
        'Look for sKey in the shortkey string and find its numeric value in Param1,Param2
        'Valid commands are key=, key =, key =  ; etc. Delimited by ";"
        Param1 = "" : Param2 = "" 'Just in case
        Dim i As Integer
        Do
            i = Parameters.IndexOf(sKey, StringComparison.InvariantCultureIgnoreCase)
            If Not i < 0 Then
                Parameters = Parameters.Substring(i + sKey.Length).Trim
                If Parameters.StartsWith("=") Then
                    'Look for Param1, Param2 delimited by "," and followed by ";"
                    i = Parameters.IndexOf(",")
                    Dim j As Integer = Parameters.IndexOf(";")
                    If j > i And i >= 0 Then
                        ' The substring starts at 1 to skip the "=".
                        Param1 = Parameters.Substring(1, i - 1).Trim
                        Param2 = Parameters.Substring(i + 1, j - i - 1).Trim
                        Exit Do
                    End If
                End If
            End If
        Loop While Not i < 0
        Return i >= 0
    End Function

    ''' <summary>
    ''' Finds "key=value;": "hdg=270;" gives "270".
    ''' </summary>
    Friend Function StringParameters_Single(ByVal Parameters As String, ByVal sKey As String,
                                   ByRef Param1 As String) As Boolean
        'Assumes format of =Param1;
        'Returns param string, empty if missing
        'Returns false if no param is found
        'Look for sKey in the shortkey string and find its numeric value in Param1
        'Valid commands are key=, key =, key =  ; etc. Delimited by ";"
        Param1 = ""  'Just in case
        Dim i As Integer
        Do
            i = Parameters.IndexOf(sKey, StringComparison.InvariantCultureIgnoreCase)
            If Not i < 0 Then
                Parameters = Parameters.Substring(i + sKey.Length).Trim
                If Parameters.StartsWith("=") Then
                    'Look for Param1 delimited by ";"
                    i = Parameters.IndexOf(";")
                    If Not i < 0 Then
                        Param1 = Parameters.Substring(1, i - 1).Trim
                        Exit Do
                    End If
                End If
            End If
        Loop While Not i < 0
        Return i >= 0
    End Function

    ''' <summary>
    ''' tb must be a TextBox. An empty message shows "Input Error", and the box is then cleared and
    ''' refocused.
    ''' </summary>
    Friend Sub InputError_TB(ByRef tb As Object, ByVal sMsg As String)
        If sMsg = "" Then sMsg = "Input Error"
        MsgBox(sMsg)
        CType(tb, TextBox).Text = ""
        CType(tb, TextBox).Focus()
    End Sub

    ''' <summary>
    ''' Any timer already in tmr is stopped and disposed first, so the variable drives one timer at
    ''' a time.
    ''' </summary>
    Friend Sub MakeTimer(ByRef tmr As Timer, ByVal nInterval As Integer, ByVal p As System.EventHandler)
        'Create and start a timer of nInterval milliseconds. The Sub in question MUST restart this timer
        If tmr IsNot Nothing Then ClearTimer(tmr)
        tmr = New Timer()
        AddHandler tmr.Tick, p
        tmr.Interval = nInterval
        tmr.Start()
    End Sub

    Friend Sub ClearTimer(ByRef tmr As Timer)
        ' Sets the caller's variable to Nothing, so later checks see no timer.
        If tmr IsNot Nothing Then tmr.Stop() : tmr.Dispose() : tmr = Nothing
    End Sub

    ''' <summary>
    ''' Returns the checked text, or "" when it fails. With fReformat set, "0830" and "8:30" both
    ''' become "08:30".
    ''' </summary>
    Friend Function ValidateUserEnteredTime(ByVal sTime As String, ByVal fReformat As Boolean) As String
        'Accepts and checks MM, HH:MM, etc, with ":" optional
        'If fReformat is true, validated string is reformatted as HH:MM
        Dim i, j As Integer
        Dim nParsed As Integer = 0       'Number of groups parsed
        Dim nValue(2) As Integer    'Array of parsed values
        'Also accept alphanumeric GMT zone with I, O, Q, Y; GMT Zone must be at end of string
        'That is, if it's alphanumeric, the whole string must be one letter followed by numbers
        Dim zoneError As Boolean = False
        ' Keeps only the text after the last "/", so "12/0830" is checked as "0830". With no "/"
        ' the prepended one puts the cut at index 0 and the whole text is kept.
        sTime = sTime.Substring(("/" & sTime).LastIndexOf("/")).Trim
        If sTime <> "" Then
            'if letters present, must be
            j = sTime.Length
            nParsed = 0 : i = 0
            While i < j AndAlso nParsed <= 2
                Dim k As Integer = 0
                ' Reads at most two digits, so a four-digit run such as "0830" yields the groups 8
                ' and 30.
                While k < 2 AndAlso i + k < j
                    'This ensures that a two-digit string breaks between groups
                    If "0123456789".IndexOf(sTime(i + k)) = -1 Then Exit While
                    k += 1
                End While
                ' A group with no digit fails, whether it starts with a letter or follows two
                ' separators in a row. Every group after the first needs two digits, so "8:30"
                ' passes and "8:5" fails.
                zoneError = (k = 0 Or (nParsed > 0 AndAlso k = 1))
                If zoneError Then Exit While
                Try
                    nValue(nParsed) = Integer.Parse(sTime.Substring(i, k))
                Catch ex As Exception
                    zoneError = True
                End Try
                i += k          'Increment past the number field
                If i = j Then Exit While
                ' Skips one non-alphanumeric separator. A letter is not skipped, so it starts the
                ' next group and fails it.
                If "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(sTime.Substring(i, 1).ToUpper) = -1 Then i += 1
                ' nParsed counts only groups that have more text after them. "08:30" ends with 1
                ' and "08:30:15" with 2, while a lone "8" ends with 0 and is rejected below.
                nParsed += 1
            End While
        End If

        'No errors, no letters or I, O, Q, Y, have at least one group, and
        'the first two each have one digit and the last has one or 2 digits . Parse again.
        'and no more than 2 groups, and the times are legal, it's good
        If Not zoneError AndAlso nParsed > 0 AndAlso nParsed < 3 AndAlso nValue(0) < 24 AndAlso nValue(1) < 60 AndAlso (nParsed = 1 Or nValue(2) < 60) Then
            ' A seconds group is range-checked but dropped here: "8:30:15" becomes "08:30".
            If fReformat Then sTime = nValue(0).ToString("00") & ":" & nValue(1).ToString("00")
        Else : sTime = ""
        End If
        Return sTime
    End Function

    Friend Function TimeValue(ByVal sTime As String) As Integer
        Dim j, k As Integer
        Dim fieldvalue(2) As Integer
        ' Needs two-digit hours with a colon at index 2, as in "08:30". Any other shape returns
        ' -1.
        If sTime.Length >= 5 And sTime.IndexOf(":") = 2 Then
            Dim cursor As Integer = 0
            k = 0
            ' After Exit For, k is the index of the last field read, so k = 2 means a seconds
            ' field is present.
            For k = 0 To 2
                fieldvalue(k) = CInt(Val(sTime.Substring(cursor)))
                j = sTime.Substring(cursor).IndexOf(":")
                If j = -1 Then
                    Exit For
                Else
                    cursor += j + 1
                End If
            Next
            If Not k > 2 Then
                ' Seconds above 30 round up to the next minute and wrap at midnight: "23:59:45"
                ' gives 0.
                If k = 2 AndAlso fieldvalue(2) > 30 Then
                    'Add nearest minute
                    fieldvalue(1) += 1
                    If fieldvalue(1) > 59 Then
                        fieldvalue(1) = 0
                        fieldvalue(0) += 1
                        If fieldvalue(0) = 24 Then fieldvalue(0) = 0
                    End If
                End If
            End If
            ' Minutes since midnight: "08:30" gives 510.
            Return fieldvalue(0) * 60 + fieldvalue(1)
        End If
        Return -1
    End Function

    Public Function FormatTime(ByVal nTimeMin As Integer) As String
        ' Values outside one day format as "00:00". 510 gives "08:30".
        If nTimeMin < 0 Or nTimeMin >= 24 * 60 Then nTimeMin = 0
        Return (nTimeMin \ 60).ToString("00") & ":" & (nTimeMin Mod 60).ToString("00")
    End Function

    ''' <summary>
    ''' Trims the text, then uppercases the first letter and each letter after a blank or hyphen,
    ''' leaving other letters as they are: "new york-city" becomes "New York-City". Nothing gives
    ''' "".
    ''' </summary>
    Friend Function Capitalize(ByVal s As String) As String
        If s IsNot Nothing Then
            s = s.Trim
            If s <> "" Then
                s = s.Substring(0, 1).ToUpper & s.Substring(1)
                Dim ix_Blank As Integer
                Dim ix_Hyphen As Integer
                Dim ix As Integer = 0
                While True
                    ' The search window leaves out the last character, so a trailing blank or
                    ' hyphen never indexes past the end.
                    ix_Blank = s.Substring(ix, Math.Max(s.Length - ix - 1, 0)).IndexOf(" ")
                    ix_Hyphen = s.Substring(ix, Math.Max(s.Length - ix - 1, 0)).IndexOf("-")
                    If ix_Blank < 0 And ix_Hyphen < 0 Then Exit While
                    If ix_Blank < 0 Then
                        ix_Blank = ix_Hyphen
                    ElseIf ix_Hyphen >= 0 And ix_Hyphen < ix_Blank Then
                        ix_Blank = ix_Hyphen
                    End If
                    ix_Blank += ix
                    s = s.Substring(0, ix_Blank + 1) & s.Substring(ix_Blank + 1, 1).ToUpper & s.Substring(ix_Blank + 2)
                    ix = ix_Blank + 2
                End While
            End If
        Else
            s = ""
        End If
        Return s
    End Function

    Friend Function RectInView(ByVal rect As Rectangle) As Boolean
        'Returns true if the rectangle at least a small part of the rectangle is on the screen. If not returns false
        Dim i As Integer
        Dim sc_s() As Screen = Screen.AllScreens
        For i = sc_s.Count - 1 To 0 Step -1
            If rect.X > sc_s(i).WorkingArea.X + 25 - rect.Width And rect.X < sc_s(i).WorkingArea.Right - 25 _
                And rect.Y > sc_s(i).WorkingArea.Y + 25 - rect.Height And rect.Y < sc_s(i).WorkingArea.Bottom - 25 Then
                Exit For
            End If
        Next
        ' i falls to -1 only when no screen passed the check.
        Return i >= 0
    End Function

    ''' <summary>
    ''' Returns the converted bitmap, or Nothing when conversion fails. If the tool path does not
    ''' end with "ImageTool.exe", nothing runs and image comes back as passed.
    ''' </summary>
    Friend Function ConvertDXTtoImage(ByVal sPath_DXT As String, ByRef image As Bitmap, ByVal sPath_ImageTool As String) As Bitmap
        'sPath_ImageTool is path to ImageTool.exe; sPath_DXT is the path to the compressed DXT file.
        'This uses the ImageTool utility. The def_Path_ImageTool is the address string to access it
        Dim p As New Process()
        Dim s As String = ""
        If sPath_ImageTool.EndsWith("ImageTool.exe", StringComparison.OrdinalIgnoreCase) Then
            If image IsNot Nothing Then
                ' A Bitmap loaded from a file keeps that file locked, so a previous result loaded
                ' from the output file is disposed before the file is deleted.
                image.Dispose()
                image = Nothing
            End If
            ' Removing the old output keeps a stale bitmap from being loaded if the tool writes
            ' nothing.
            DeleteFile(Application.StartupPath & "\ConvertDXTtoImage_32.bmp", False)
            If sPath_DXT <> "" Then
                p.StartInfo.FileName = sPath_ImageTool
                p.StartInfo.Arguments = "-o """ & Application.StartupPath & "\ConvertDXTtoImage_32.bmp"" -nobeep -nogui -32 -nomip """ & sPath_DXT & """"
                p.StartInfo.UseShellExecute = False
                p.StartInfo.RedirectStandardOutput = True
                Try
                    p.Start()
                    ' Standard output is read to the end before WaitForExit so a full output pipe
                    ' cannot stall the tool.
                    s = p.StandardOutput.ReadToEnd
                    p.WaitForExit()
                    If FileExists(Application.StartupPath & "\ConvertDXTtoImage_32.bmp") Then
                        image = New Bitmap(Application.StartupPath & "\ConvertDXTtoImage_32.bmp")
                    End If
                Catch ex As Exception
                    image = Nothing
                Finally
                    'The process uses resources and MUST be disposed.
                    p.Dispose()
                End Try
            Else
                image = Nothing
            End If
        End If
        Return image
    End Function

    ''' <summary>
    ''' Copies the whole object graph through BinaryFormatter, so every type in it must be
    ''' serializable. The result is Object and needs a cast.
    ''' </summary>
    Friend Function DeepCopy(ByVal obj As Object) As Object
        'Must be serializable--If there are serialization exceptions, mark the parent 
        ' class as "Serializable" in its Class statement
        ' Construct a temporary MemoryStream
        Dim memStream As New IO.MemoryStream(1000)
        ' Construct the Binary Formatter
        Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' Serialize the object to the memory stream
        binaryFormatter.Serialize(memStream, obj)
        ' Serialize leaves the stream at its end, so it is rewound before reading back.
        memStream.Seek(0, System.IO.SeekOrigin.Begin)
        ' De-serialize back to an object and return
        Dim s = CType(binaryFormatter.Deserialize(memStream), Object)
        memStream.Close()
        Return s
    End Function

End Module
End Namespace
