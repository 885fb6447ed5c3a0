' Exports the rows of a ListView, or a list of strings, through a small modal dialog, either to a
' text file in the application's Work folder or to the printer. A caller runs one of the shared
' Open overloads, which store the source and titles in shared fields and show the dialog. The Save
' or Print button then runs Append or NextDoc. Append builds padded or separated text lines in a
' shared buffer and writes them only when the end flag is set, so Add can feed further ListViews
' into the same file first. NextDoc measures column widths and starts printing, and
' Printer_PrintPage lays out each page, keeping its place in shared fields between pages.
Option Explicit On
Option Strict On

Imports System.IO

Namespace SYRARIX
Public Class DumpToFile

    ''' <summary>
    ''' Printer raises PrintPage once per page after Print is called; PrinterSettings only supplies
    ''' the measurement Graphics used to size columns before printing.
    ''' </summary>
    Friend WithEvents Printer As New System.Drawing.Printing.PrintDocument
    Friend WithEvents PrinterSettings As New System.Drawing.Printing.PrinterSettings

    ''' <summary>
    ''' Holds the one dialog instance while it is shown; both Open overloads set it back to Nothing
    ''' after disposing it.
    ''' </summary>
    Private Shared frmDump_ListView As DumpToFile = Nothing
    ''' <summary>
    ''' Result returned by Open and Add: set when the dialog closes, then overwritten by NextDoc or
    ''' Append.
    ''' </summary>
    Private Shared bReturn As Boolean = False
    ''' <summary>
    ''' lv and list are the two sources. The list overload also puts an empty ListView in lv, so a
    ''' list that is not Nothing is what selects list mode in the print and save code.
    ''' </summary>
    Private Shared lv As ListView
    Private Shared list As List(Of String)

    Private Shared sFileName As String
    Private Shared sTitleBar As String
    Private Shared sTitle As String
    Private Shared bEnd As Boolean
    ''' <summary>
    ''' Text appended after each column in the saved file; a single space selects measured padding
    ''' instead, see PadToColumnWidth_Dump.
    ''' </summary>
    Private Shared sSeparator As String = ""
    Private Shared bNotepad As Boolean = False
    ''' <summary>
    ''' Text lines collected by Append. Cleared only when the dialog loads, so several Add calls
    ''' made before the end flag all go into one file.
    ''' </summary>
    Private Shared listDump As New List(Of String)
    ''' <summary>
    ''' Printed width of each ListView column, filled by NextDoc and read by Printer_PrintPage to
    ''' step x across the page.
    ''' </summary>
    Private Shared nWidth() As Integer = {}

    Private Shared bPrint As Boolean
    ''' <summary>
    ''' Paging state kept between PrintPage events: the page number, the count of lines printed (the
    ''' next list index in list mode), the item index to resume at, and the group being printed.
    ''' </summary>
    Private Shared nPage_PrintPage As Integer
    Private Shared i_PrintPage As Integer
    Private Shared sHeader As String
    Private Shared font_PrintPage_Item As Font
    Private Shared font_PrintPage_Header As Font
    Private Shared font_PrintPage_Title As Font
    Private Shared listPrint As New List(Of String)
    Private Shared iStart As Integer
    Private Shared iGroup As Integer
    Private Shared bDone As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#Region "Open"

    ''' <summary>
    ''' Shows the dialog for a ListView and returns after it closes, since ShowDialog is modal and
    ''' the save or print runs inside the button handler. A Nothing ListView skips the dialog and
    ''' returns whatever bReturn held from the previous run.
    ''' </summary>
    Friend Shared Function Open(ByRef lv_ As ListView, sFileName_ As String, sTitlebar_ As String, sTitle_ As String, bLandscape_ As Boolean, bEnd_ As Boolean) As Boolean

        If Not lv_ Is Nothing Then

            sTitleBar = sTitlebar_
            sTitle = sTitle_
            lv = lv_
            list = Nothing
            bEnd = bEnd_
            sFileName = sFileName_

            If frmDump_ListView Is Nothing Then frmDump_ListView = New DumpToFile
            frmDump_ListView.ShowDialog() 'ShowDialog is Modal
            frmDump_ListView.Dispose()
        End If
        frmDump_ListView = Nothing
        Return bReturn

    End Function

    ''' <summary>
    ''' Same as the ListView overload, but for a list of strings. The empty ListView put in lv keeps
    ''' the ListView steps in Append working, while the list itself is what gets written or printed.
    ''' </summary>
    Friend Shared Function Open(ByRef list_ As List(Of String), sFileName_ As String, sTitlebar_ As String, sTitle_ As String, bLandscape_ As Boolean, bEnd_ As Boolean) As Boolean

        If Not list_ Is Nothing Then

            sTitleBar = sTitlebar_
            sTitle = sTitle_
            list = list_
            lv = New ListView
            bEnd = bEnd_
            sFileName = sFileName_

            If frmDump_ListView Is Nothing Then frmDump_ListView = New DumpToFile
            frmDump_ListView.ShowDialog() 'ShowDialog is Modal
            frmDump_ListView.Dispose()
        End If
        frmDump_ListView = Nothing
        Return bReturn

    End Function

    ''' <summary>
    ''' When the padded option's state changes here, its handler also ticks the Notepad box and sets
    ''' the separator to a space. The title bar becomes the first dump line.
    ''' </summary>
    Private Sub Dump_ListView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = "EVMEREX - List/Listview Print/Save to File"
        tbFileName.Text = sFileName
        rbSep_Padded.Checked = True

        listDump.Clear()
        If sTitleBar <> "" Then listDump.Add(sTitleBar)

    End Sub

    ''' <summary>
    ''' The button handler later replaces this value with the result of the save or print.
    ''' </summary>
    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Canceling a Close operation does not stop FormClosed
        '    or FormClosing events, or execution of the commands after the Close command
        '    However it does stop the actual close operation so code after the close is
        '    not executed.
        bReturn = Not e.Cancel
    End Sub

    ''' <summary>
    ''' Save needs a file name; the separator choices apply only when there is a ListView to format.
    ''' </summary>
    Private Sub EnableControls()

        btnSave.Enabled = (tbFileName.Text <> "")
        gbSeparator.Enabled = (Not lv Is Nothing)

    End Sub

    Private Sub tbFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFileName.TextChanged
        sFileName = tbFileName.Text
    End Sub
    ''' <summary>
    ''' Choosing padded output also turns on opening the file afterwards; the comma and tab options
    ''' leave the Notepad box as it is.
    ''' </summary>
    Private Sub rbSep_Padded_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSep_Padded.CheckedChanged

        chkNotepad.Checked = rbSep_Padded.Checked
        sSeparator = " "

    End Sub
    Private Sub rbSep_Comma_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSep_Comma.CheckedChanged
        sSeparator = ","
    End Sub
    Private Sub rbSep_Tab_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSep_Tab.CheckedChanged
        sSeparator = vbTab
    End Sub
    Private Sub chkNotepad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNotepad.CheckedChanged
        bNotepad = chkNotepad.Checked
    End Sub

    ''' <summary>
    ''' Shared by both buttons, so sender tells print from save; bPrint is kept for later Add calls.
    ''' The work below still runs in this handler before ShowDialog returns to Open, and its result
    ''' replaces the bReturn set during closing.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click, btnPrint.Click

        Me.Close()

        ProgressBar.NewProgressBar_1(1, "Preparing Data", "Dump_ListView_Load", ProgressBarStyle.Marquee, True)

        bPrint = (sender Is btnPrint)
        If bPrint Then
            NextDoc()
        Else
            Append()
        End If

        ProgressBar.CloseProgressBar_1()

    End Sub

    ''' <summary>
    ''' Adds another ListView to the job started by Open, reusing the separator, file name and print
    ''' or save choice from that dialog. Each call prints it as its own document or appends its
    ''' lines to listDump; the file is written only on a call whose bEnd_ is True.
    ''' </summary>
    Friend Function Add(lv_ As ListView, sTitleBar_ As String, sTitle_ As String, bEnd_ As Boolean) As Boolean

        lv = lv_
        list = Nothing
        sTitleBar = sTitleBar_
        sTitle = sTitle_
        bEnd = bEnd_

        If bPrint Then
            NextDoc()
        Else
            Append()
        End If
        Return bReturn

    End Function

#End Region

#Region "Print"


    ''' <summary>
    ''' Prepares fonts, widths and centred titles for the current source and prints it as one
    ''' document. bReturn starts True and is set False only when there is no source.
    ''' </summary>
    Friend Function NextDoc() As Boolean

        Dim i, yh As Integer
        Dim sPrint As String

        font_PrintPage_Item = New Font("Arial", 9, FontStyle.Regular)
        font_PrintPage_Header = New Font("Arial", 9, FontStyle.Underline)
        font_PrintPage_Title = New Font("Arial", 10, FontStyle.Bold)
        bReturn = True

        ' Widths are measured on the printer's graphics so they match what PrintPage draws.
        Dim g As Graphics = PrinterSettings.CreateMeasurementGraphics()
        If list Is Nothing AndAlso Not lv Is Nothing Then

            ' Each column is as wide as its header or its widest cell, and at least 20.
            ReDim nWidth(lv.Columns.Count - 1)
            For i = 0 To lv.Columns.Count - 1
                nWidth(i) = CInt(g.MeasureString(lv.Columns(i).Text, font_PrintPage_Header).Width)
                If nWidth(i) < 20 Then nWidth(i) = 20
            Next
            For yh = 0 To lv.Items.Count - 1
                For iColumn = 0 To lv.Columns.Count - 1
                    If iColumn < lv.Items(yh).SubItems.Count Then
                        nWidth(iColumn) = Math.Max(CInt(g.MeasureString(lv.Items(yh).SubItems(iColumn).Text, font_PrintPage_Item).Width), nWidth(iColumn))
                    End If
                Next
            Next

            ' Total line width is the first column plus each further column with the 15-unit gap
            ' PrintPage adds: widths 50, 30, 40 give 50 + 45 + 55 = 150. A wider group name raises
            ' it.
            yh = nWidth(0)
            For i = (1) To (lv.Columns.Count - 1)
                yh += nWidth(i) + 15
            Next

            For i = 0 To lv.Groups.Count - 1
                yh = Math.Max(CInt(g.MeasureString(lv.Groups(i).ToString, font_PrintPage_Item).Width), yh)
            Next

        ElseIf Not list Is Nothing Then
            'Some Reports may position strings on separate lines??
            For i = list.Count - 1 To 0 Step -1
                ' Walking backwards keeps inserted blank entries from shifting the entries still
                ' to check. An entry that starts with a line break followed by text becomes a
                ' blank entry and then the text; a bare line break is left alone.
                If list(i).StartsWith(vbCrLf) And list(i).Length > 2 Then
                    list.Insert(i, "")
                    list(i + 1) = list(i + 1).Substring(2)
                End If
            Next
            yh = 0
            ' Width of the widest entry, skipping the last one, used to centre the titles and to
            ' choose landscape.
            For i = 0 To list.Count - 2
                yh = Math.Max(CInt(g.MeasureString(list(i).ToString, font_PrintPage_Title).Width), yh)
            Next

            ' Centring pads the shared title on the left with pairs of spaces until the padding
            ' plus a marker character reaches half the spare width; the padded string stays in
            ' sTitleBar for every page.
            If sTitleBar <> "" Then
                'Center the Titlebar
                i = ((yh) - CInt(g.MeasureString(sTitleBar, font_PrintPage_Title).Width)) \ 2
                sPrint = ""
                If i > 0 Then
                    Do While g.MeasureString("  " + sPrint + "*", font_PrintPage_Title).Width < i
                        sPrint += "  "
                    Loop
                End If
                sTitleBar = sPrint + sTitleBar
            End If

        Else

            ' With no source, End stops the whole application at once, so the Return below is
            ' never reached on this path.
            bReturn = False
            End

        End If

        ' The title is centred the same way for both sources.
        If sTitle <> "" Then
            'Center the Title
            i = ((yh) - CInt(g.MeasureString(sTitle, font_PrintPage_Title).Width)) \ 2
            sPrint = ""
            If i > 0 Then
                Do While g.MeasureString("  " + sPrint + "*", font_PrintPage_Title).Width < i
                    sPrint += "  "
                Loop
            End If
            sTitle = sPrint + sTitle
        End If

        g.Dispose()

        'Set print to landscape mode if we won't fit
        Printer.DefaultPageSettings.Landscape = yh > (Printer.DefaultPageSettings.PaperSize.Width - 100)

        ' Landscape was chosen above when the content width exceeds the paper width less 100.
        ' Paging starts from page one, and Print raises Printer_PrintPage until it reports no more
        ' pages.
        nPage_PrintPage = 1
        Printer.Print()
        Return bReturn

    End Function

    ''' <summary>
    ''' Turns the current ListView into text lines in listDump, using Lucida Console widths from
    ''' TextRenderer, and writes the file when bEnd is True. In list mode lv is the empty ListView
    ''' from Open, so only a title and a blank header go into listDump, and the list itself is
    ''' written.
    ''' </summary>
    Private Function Append() As Boolean

        Dim p As Process = New Process()
        Dim i_Printed_Columns As Integer
        Dim sPrint As String
        Dim sFileOut As String
        Dim nWidth As Integer
        Dim font As Font
        Dim nCols() As Integer = {}
        Dim item As ListViewItem

        If Not lv Is Nothing Then

            'Get columnwidth
            font = New Font("Lucida Console", 9, FontStyle.Regular)
            ' Each column takes the width of its header or its widest cell, measured with tabs
            ' expanded; cells are indexed by subitem position.
            ReDim nCols(lv.Columns.Count - 1)
            For i_Printed_Columns = 0 To lv.Columns.Count - 1
                nCols(i_Printed_Columns) = TextRenderer.MeasureText(lv.Columns(i_Printed_Columns).Text, font, New Size(0, 0), TextFormatFlags.ExpandTabs).Width
            Next
            For i = 0 To lv.Items.Count - 1
                'Don't print the Checkbox items in column 0, Just the Text of the parent item, i_Printed_Columns = 0
                item = lv.Items(i)
                For i_Printed_Columns = 0 To item.SubItems.Count - 1
                    nCols(i_Printed_Columns) = Math.Max(TextRenderer.MeasureText(item.SubItems(i_Printed_Columns).Text, font, New Size(0, 0), TextFormatFlags.ExpandTabs).Width, nCols(i_Printed_Columns))
                Next
            Next

            'Make First dump entry
            If sTitle <> "" Then
                sFileOut = sTitle
            Else
                ' Without a title, the first entry names the file instead.
                sFileOut = "File: AIFP\Work\" & sFileName
            End If

            'Center the Title
            nWidth = 0
            For i_Printed_Columns = 0 To lv.Columns.Count - 1
                nWidth += nCols(i_Printed_Columns)
            Next
            ' Padding for centring is half of the summed column widths minus the title width,
            ' clamped at 0, and filled with blocks of four spaces; columns summing to 400 with a
            ' title 100 wide give 150.
            nWidth = (nWidth - TextRenderer.MeasureText(sFileOut, font).Width) \ 2
            If nWidth < 0 Then nWidth = 0
            sPrint = ""
            Do While TextRenderer.MeasureText(sPrint & "    ", font).Width < nWidth
                sPrint &= "    "
            Loop
            ' Line breaks around the title set it apart from the lines before and after it.
            If sFileOut <> "" Then listDump.Add(vbCrLf & sPrint & sFileOut & vbCrLf)

            'Insert Current ListView Title
            sFileOut = ""
            For i_Printed_Columns = 0 To lv.Columns.Count - 1
                ' In padded mode each column is filled to its measured width plus 10, so cells
                ' line up under the header.
                sFileOut &= PadToColumnWidth_Dump(lv.Columns(i_Printed_Columns).Text, font, nCols(i_Printed_Columns) + 10)
            Next
            listDump.Add(sFileOut)
            listDump.Add("")

            'dumps ListView to text
            If lv.Groups.Count > 0 Then

                ' Grouped items come out group by group, each under its name and followed by a
                ' blank line; an item is matched to a group by reference.
                For Each grp In lv.Groups

                    'List the Group to text
                    listDump.Add(grp.ToString & vbCrLf)

                    For i = 0 To lv.Items.Count - 1
                        'Don't print the Checkbox items, Just the Text of the parent item,  i_Printed_Columns = 0
                        'And filter on the Group
                        item = lv.Items(i)
                        If item.Group Is grp Then
                            sFileOut = ""
                            For i_Printed_Columns = 0 To item.SubItems.Count - 1
                                If i_Printed_Columns < item.SubItems.Count Then
                                    sFileOut &= PadToColumnWidth_Dump(item.SubItems(i_Printed_Columns).Text, font, nCols(i_Printed_Columns) + 10)
                                End If
                            Next
                            listDump.Add(sFileOut)
                        End If
                    Next
                    listDump.Add("")
                Next
            End If
            ' Then the items in no group: all of them when the ListView has no groups.
            For i = 0 To lv.Items.Count - 1
                'Don't print the Checkbox items, Just the Text of the parent item, i_Printed_Columns = 0
                item = lv.Items(i)
                ' With no groups every item is written here; otherwise only the items in no group,
                ' after all the groups.
                If lv.Groups.Count = 0 OrElse item.Group Is Nothing Then
                    sFileOut = ""
                    For i_Printed_Columns = 0 To item.SubItems.Count - 1
                        If i_Printed_Columns < item.SubItems.Count Then
                            sFileOut &= PadToColumnWidth_Dump(item.SubItems(i_Printed_Columns).Text, font, nCols(i_Printed_Columns) + 10)
                        End If
                    Next
                    listDump.Add(sFileOut)
                End If
            Next

            ' Only the last call of a job writes the file; earlier calls leave their lines in
            ' listDump and return True.
            If bEnd Then

                'Save File and start in Notepad
                sPrint = System.Windows.Forms.Application.StartupPath & "\Work\" & sFileName
                ' The name is appended to the Work folder beside the executable, with .txt added
                ' when missing.
                If Not sPrint.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then sPrint &= ".txt"

                If list Is Nothing Then
                    bReturn = Files_Text.WriteTextFile_List(sPrint, listDump, 0)
                Else
                    bReturn = Files_Text.WriteTextFile_List(sPrint, list, 0)
                End If
                ' The progress bar is closed here as well as in the caller, and DoEvents handles
                ' pending window messages before the file is opened.
                ProgressBar.CloseProgressBar_1()
                System.Windows.Forms.Application.DoEvents()

                ' The saved file is started as a process, and WaitForInputIdle waits until that
                ' program is ready for input. A failure shows the message and makes the result
                ' False.
                If bReturn And bNotepad And bEnd Then
                    Try
                        p.EnableRaisingEvents = True 'Allow ProcessExit event to be Raised
                        p.StartInfo.FileName = sPrint
                        p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                        p.Start()
                        p.WaitForInputIdle()
                    Catch ex As Exception
                        Files_General_IO.ExMessage("Unable to dump list to Notepad", "", ex.Message, True)
                        bReturn = False
                    End Try
                End If

            Else
                bReturn = True
            End If

        ElseIf list Is Nothing Then

            ' With neither source nothing is written and the result is False.
            bReturn = False

        End If
        p.Dispose()
        Return bReturn

    End Function

    ''' <summary>
    ''' In padded mode, spaces are added until the text plus one more space measures at least
    ''' nWidth, then two more follow. Otherwise only the separator is appended, so comma output of a
    ''' and b reads a,b, with a trailing comma.
    ''' </summary>
    Private Function PadToColumnWidth_Dump(sText As String, ByRef font As Font, nWidth As Integer) As String

        If sSeparator = " " Then
            Do While TextRenderer.MeasureText(sText & " ", font, New Size(0, 0), TextFormatFlags.ExpandTabs).Width < nWidth
                sText &= " "
            Loop
            sText &= "  " 'Pad out a little more
        Else
            sText &= sSeparator
        End If

        Return sText

    End Function
    ''' <summary>
    ''' Spaces are added while the text with a trailing space and bar measures under nWidth, then
    ''' three spaces separate it from the next column.
    ''' </summary>
    Private Function PadToColumnWidth_Print(ByRef g As Graphics, sText As String, ByRef font As Font, nWidth As Integer) As String

        'Pad the Text to Length of longest Column String
        Do While g.MeasureString(sText & " |", font).Width < nWidth
            sText &= " "
        Loop

        'Return column_Text and add a pad of separator size
        Return sText & "   "

    End Function

    ''' <summary>
    ''' Draws one page and records where to resume. Each page repeats the title bar (marked as
    ''' continued after the first page), the title and, for a ListView, the column headers.
    ''' </summary>
    Private Sub Printer_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Printer.PrintPage

        Dim i, yh As Integer
        Dim i_Printed_Columns As Integer
        Dim iLineCount As Integer
        Dim iY As Integer
        Dim x, y As Integer
        Dim nHdrOffset As Integer = 25
        Dim nLeftTop As Integer = 25
        Dim iLineHeight As Integer

        ' Page one starts from the first item and the first group.
        If nPage_PrintPage = 1 Then
            If Not lv Is Nothing Then
                iStart = 0
                i_PrintPage = 0
                iGroup = -1
            End If
        End If

        iLineHeight = CInt(font_PrintPage_Item.GetHeight(e.Graphics) + 1)
        y = nHdrOffset
        bDone = False

        If sTitleBar <> "" Then
            Dim s As String = sTitleBar
            If nPage_PrintPage > 1 Then s &= " con't"
            e.Graphics.DrawString(s, font_PrintPage_Title, Brushes.Black, nLeftTop, y)
            y += (iLineHeight * 3) \ 2
        End If

        If sTitle <> "" Then
            e.Graphics.DrawString(sTitle, font_PrintPage_Title, Brushes.Black, nLeftTop, y)
            y += (iLineHeight * 3) \ 2
        End If

        If list Is Nothing Then

            x = nLeftTop
            For i = 0 To (lv.Columns.Count - 1)
                e.Graphics.DrawString(lv.Columns(i).Text, font_PrintPage_Header, Brushes.Black, x, y)
                x += nWidth(i) + 15
            Next
            y += (iLineHeight * 3) \ 2

            'Print the Listview
            x = nLeftTop
            ' The group loop runs one past the last group: that extra pass draws no name and
            ' prints the items whose Group is Nothing. iGroup moves in step with i, so the item
            ' filter uses the group being printed.
            If lv.Groups.Count > 0 Then

                If iGroup < 0 Then iGroup = 0
                For i = iGroup To lv.Groups.Count
                    'Check for end-of-Page or leftover group line
                    If iStart = 0 AndAlso i < lv.Groups.Count Then
                        ' A group name is drawn only when its group starts on this page (iStart is
                        ' 0) and there is room for three lines, so a group split across pages
                        ' shows its name on the first page only.
                        If y + (iLineHeight * 3) + nHdrOffset > e.PageBounds.Height - 25 Then
                            'There is not room for the Group
                            Exit For
                        End If
                        'Draw the GroupName
                        e.Graphics.DrawString(lv.Groups(i).ToString, font_PrintPage_Item, Brushes.Black, x, y)
                        y += iLineHeight * 2
                    End If
                    'Go through the Listview for the Items in this group
                    For yh = iStart To lv.Items.Count - 1
                        'Add all items that are in the group
                        If lv.Items(yh).Group Is If(iGroup < lv.Groups.Count, lv.Groups(iGroup), Nothing) Then
                            For i_Printed_Columns = 0 To lv.Columns.Count - 1
                                If i_Printed_Columns < lv.Items(yh).SubItems.Count Then
                                    e.Graphics.DrawString(lv.Items(yh).SubItems(i_Printed_Columns).Text, font_PrintPage_Item, Brushes.Black, x, y)
                                    x += nWidth(i_Printed_Columns) + 15
                                End If
                            Next
                            ' After each row the page ends if one more line would pass the bottom
                            ' margin: with a page 1100 high, the 25 offset and a line height of
                            ' 15, printing stops once y exceeds 1035.
                            i_PrintPage += 1
                            y += iLineHeight
                            x = nLeftTop
                            'Check for end-of-Page or leftover Item line
                            If y + (iLineHeight) + nHdrOffset > e.PageBounds.Height - 25 Then
                                'There is not room for this next Item
                                Exit For
                            End If
                        End If
                    Next
                    'Am I Done with this group?
                    iStart = yh + 1
                    ' If the item loop ran to the end, yh is past the last item and the group is
                    ' finished, so the next group starts from item 0 after a blank line. Otherwise
                    ' the page is full, and the next page resumes in the same group at the item
                    ' after the last one printed.
                    If iStart >= lv.Items.Count Then
                        iGroup += 1
                        iStart = 0
                        y += iLineHeight
                    Else
                        Exit For
                    End If
                Next

                ' Printing ends only after the pass for ungrouped items, when iGroup has gone past
                ' the group count.
                bDone = iGroup > lv.Groups.Count

            Else
                'No Groups, so just print the items sequentially

                For yh = iStart To lv.Items.Count - 1
                    For i = 0 To lv.Columns.Count - 1
                        If i < lv.Items(yh).SubItems.Count Then
                            e.Graphics.DrawString(lv.Items(yh).SubItems(i).Text, font_PrintPage_Item, Brushes.Black, x, y)
                            x += nWidth(i) + 15
                        End If
                    Next
                    i_PrintPage += 1
                    y += iLineHeight
                    x = nLeftTop
                    'Check for end-of-Page or leftover Item line
                    If y + (iLineHeight) + nHdrOffset > e.PageBounds.Height - 25 Then
                        'There is not room for this next Item
                        Exit For
                    End If
                Next
                'Am I Done?
                iStart = yh + 1
                ' Same resume rule without groups: iStart is the item after the last one printed,
                ' or past the end when all of them fit.
                bDone = iStart >= lv.Items.Count
            End If

        Else
            'List phase of print - much easier to print List

            iY = CInt(font_PrintPage_Item.GetHeight(e.Graphics))

            Do While i_PrintPage <= list.Count - 1 And iLineCount < CInt((e.PageBounds.Height - 100) / iY)
                e.Graphics.DrawString(list(i_PrintPage).ToString, font_PrintPage_Item, Brushes.Black, nLeftTop, y + (iLineCount * iLineHeight))
                iLineCount += 1
                i_PrintPage += 1
            Loop
            bDone = i_PrintPage >= list.Count
        End If

        nPage_PrintPage += 1
        If bDone Then ProgressBar.CloseProgressBar_1()
        ' HasMorePages requests another page until the source is finished.
        e.HasMorePages = Not (bDone)

    End Sub

#End Region

End Class
End Namespace
