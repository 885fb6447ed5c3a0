' Shows a list of text rows in a resizable dialog with a title, an optional question and up to
' three message-box-style buttons, and returns a MsgBoxResult. Every Open overload passes its work
' to the six-argument Open. That method copies its arguments into Shared fields and creates a
' fresh form, whose Load handler reads those fields to fill the controls before ConfigureDialog
' sizes everything. Because the state is Shared, only one set of dialog settings exists at a time,
' and a non-modal dialog returns to its caller at once. Button clicks set the Shared result before
' closing, and FormClosing uses that result to decide whether to copy the selected row indices
' back to the caller.
Option Explicit

Namespace FS_Airfield_Lights
Public Class MsgBox_List
    ''' <summary>
    ''' Holds the most recently created dialog; each Open call replaces it.
    ''' </summary>
    Private Shared frmMsgBox_List As MsgBox_List = Nothing
    Private Shared sTitleBar As String
    Private Shared sTitle, sQuestion As String
    Private Shared mbResult As MsgBoxResult = MsgBoxResult.Cancel
    ''' <summary>
    ''' Kept as an Integer and compared to raw values: 0 OkOnly, 1 OkCancel, 3 YesNoCancel, 4 YesNo;
    ''' any other value leaves every button caption empty.
    ''' </summary>
    Private Shared mbStyle As Integer = -1
    ''' <summary>
    ''' Open points this at the caller's own list object, so the trimming done in Load changes the
    ''' caller's list.
    ''' </summary>
    Private Shared list As New List(Of String)
    ''' <summary>
    ''' The caller's selection list while a selection dialog is open, Nothing otherwise; FormClosing
    ''' appends to it.
    ''' </summary>
    Private Shared listSelected As List(Of Integer) = Nothing
    Private Shared selMode As SelectionMode = SelectionMode.One
    ''' <summary>
    ''' Splits msg on CR-LF into the Shared list and shows it non-modally with only an OK button, so
    ''' the call returns before the user closes the dialog.
    ''' </summary>
    Friend Sub MultiLineMsg(ByRef msg As String, ByVal titlebar As String, ByVal title As String)
        list.Clear()
        For Each item As String In Split(msg, vbCrLf)
            list.Add(item)
        Next
        Open(list, titlebar, title, "", 0, False)
    End Sub
    ''' <summary>
    ''' Converts each integer to its string form in a new list and shows that list modally with an
    ''' OK button.
    ''' </summary>
    Friend Function Open(ByRef list_ As List(Of Integer), ByVal titlebar As String, ByVal title As String) As MsgBoxResult
        Dim list As New List(Of String)
        list.Clear()
        For i As Integer = 0 To list_.Count - 1
            list.Add(list_(i).ToString)
        Next
        Return Open(list, titlebar, title, "", 0, True)
    End Function
    Friend Function Open(ByRef list_ As List(Of String), ByVal titlebar As String, ByVal title As String, ByVal bModal As Boolean) As MsgBoxResult
        Return Open(list_, titlebar, title, "", 0, bModal)
    End Function
    Friend Function Open(ByRef list_ As List(Of String), ByVal titlebar As String, ByVal title As String) As MsgBoxResult
        Return Open(list_, titlebar, title, "", 0, True)
    End Function
    Friend Function Open(ByRef list_ As List(Of String), ByVal titlebar As String, ByVal title As String, ByVal mbs As MsgBoxStyle) As MsgBoxResult
        Return Open(list_, titlebar, title, "", mbs, True)
    End Function
    ''' <summary>
    ''' Shows the list modally and returns the indices of the rows selected when it closes in
    ''' nSelect (empty for none).
    ''' </summary>
    Friend Function Open(ByRef list_ As List(Of String), ByVal titlebar As String, ByVal title As String, ByRef nSelect As List(Of Integer), ByVal bMultiSelect As Boolean) As MsgBoxResult
        ' nSelect must not be Nothing; it is emptied so that a Cancel or close-box exit returns it
        ' empty.
        nSelect.Clear()
        listSelected = nSelect
        If bMultiSelect Then selMode = SelectionMode.MultiExtended
        ' Always OkCancel and modal, so rows come back only on OK; the Shared selection state is
        ' reset afterwards so later dialogs are single-select and report nothing.
        Open = Open(list_, titlebar, title, "", MsgBoxStyle.OkCancel, True)
        listSelected = Nothing
        selMode = SelectionMode.One
    End Function
    Private Sub MsgBox_List_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Acts only for a selection dialog closed with OK; the button handler has already set
        ' mbResult when Close raises this event.
        If listSelected Is Nothing Or mbResult <> MsgBoxResult.Ok Then Exit Sub
        For Each i As Integer In lbList.SelectedIndices
            listSelected.Add(i)
        Next
    End Sub
    Friend Function Open_NonModal(ByRef list_ As List(Of String), ByVal titlebar As String, ByVal title As String) As MsgBoxResult
        Return Open(list_, titlebar, title, "", 0, False)
    End Function
    Friend Function Open(ByRef list_ As List(Of String), ByVal titlebar As String, ByVal title As String, ByVal question As String, ByVal mbs As Integer, ByVal bModal As Boolean) As MsgBoxResult
        Call MessageBox_NonModal.CloseMsgBox()
        mbResult = MsgBoxResult.Ok
        ' An empty list shows nothing and returns Ok.
        If list_.Count > 0 Then
            ' These Shared fields are overwritten while any earlier non-modal dialog may still be
            ' open, so that dialog's print, dump and button handling read the new values.
            sTitleBar = titlebar : sTitle = title : list = list_ : mbStyle = mbs : sQuestion = question
            frmMsgBox_List = New MsgBox_List
            If bModal Then
                ' With buttons, closing through the window's close box leaves Cancel; with style 0
                ' it stays Ok.
                If mbs <> 0 Then mbResult = MsgBoxResult.Cancel
                ' Blocks until the form closes; a form shown with ShowDialog is not disposed on
                ' close, so it is disposed here.
                frmMsgBox_List.ShowDialog()
                frmMsgBox_List.Dispose()
            Else
                ' Returns Ok immediately, without waiting for the user.
                frmMsgBox_List.Show()
            End If
        End If

        Return mbResult
    End Function

    Private Sub MsgBox_List_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Airfield Lights Toolkit"
        ' The first Me.Text assignment is overwritten on the next line, so this fallback supplies
        ' the caption when the title bar argument is empty.
        If sTitleBar = "" Then sTitleBar = "Airfield Lights Toolkit"
        Me.Text = sTitleBar
        lblTitle.Text = sTitle
        lblQuestion.Text = sQuestion

        lbList.Items.Clear()
        lbList.SelectionMode = selMode
        ' Drops leading empty rows and strips CR-LF pairs from the front of the first row, one
        ' pair per pass; {"", CrLf & "A"} becomes {"A"}, and a first row of just CR-LF becomes ""
        ' and is removed on the next pass.
        While list.Count > 0 AndAlso (list(0) = "" Or list(0).StartsWith(vbCrLf))
            If list(0) = "" Then
                list.RemoveAt(0)
            Else
                list(0) = list(0).Substring(2)
            End If
        End While

        Dim n As Integer
        For Each item As String In list
            ' A row with embedded CR-LF becomes several list box rows: "A" & CrLf & CrLf & "B"
            ' gives "A", "", "B". A trailing CR-LF adds no empty row because the loop stops once
            ' the remainder is "".
            If item.Contains(vbCrLf) Then
                Do
                    n = item.IndexOf(vbCrLf)
                    If n < 0 Then
                        If item = "" Then Exit Do
                        lbList.Items.Add(item)
                        Exit Do
                    End If
                    lbList.Items.Add(item.Substring(0, n))
                    If item.Length > n Then
                        item = item.Substring(n + 2)
                    Else
                        item = ""
                    End If
                Loop Until item = ""
            Else : lbList.Items.Add(item)
            End If
        Next

        ' An empty caption makes ConfigureDialog hide that button.
        btn1.Text = "" : btn2.Text = "" : btn3.Text = ""
        If mbStyle = 0 Then
            btn1.Text = "OK"
        ElseIf mbStyle = 1 Then
            btn1.Text = "OK" : btn2.Text = "Cancel"
        ElseIf mbStyle = 4 Then
            btn1.Text = "Yes" : btn2.Text = "No"
        ElseIf mbStyle = 3 Then
            btn1.Text = "Yes" : btn2.Text = "No" : btn3.Text = "Cancel"
        End If
        ' Take care of widths.
        ConfigureDialog(False)
    End Sub


    ''' <summary>
    ''' Reruns the layout in resized mode on every resize, including the one caused when
    ''' ConfigureDialog sets ClientSize during Load.
    ''' </summary>
    Private Sub ResizeDialog(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ConfigureDialog(True)
    End Sub
    ''' <summary>
    ''' On first layout, width comes from content and height from the row count, both capped at half
    ''' the screen's working area; after a resize, the list box fills the client area instead.
    ''' </summary>
    Private Sub ConfigureDialog(ByVal bDialogResized As Boolean)
        ' Computer listboxes left margin.
        Dim maxWidth As Integer = 0

        ' Margins scale with the font: FontHeight 13 gives 13 and 26. If the longest row measures
        ' 300 px and wins the Max, the list box is 352 px and the dialog 404 px, unless half the
        ' screen is narrower.
        Dim leftMargin As Integer = Me.FontHeight
        Dim rightMargin As Integer = leftMargin + leftMargin

        ' Compute widths and heights.
        Dim listBoxWidth, dialogWidth, dlgHeight, buttonTop As Integer

        If bDialogResized Then
            lbList.Width = ClientSize.Width - rightMargin - rightMargin
            dialogWidth = ClientSize.Width
        Else
            Using gr As Graphics = Me.CreateGraphics()
                ' Measures with the list box font so the widths match what is displayed.
                Me.Font = lbList.Font
                For i As Integer = 0 To list.Count - 1
                    maxWidth = CInt(Math.Max(maxWidth, gr.MeasureString(list(i), Me.Font).Width))
                Next i
            End Using

            ' Now compute the dialog's width.
            listBoxWidth = Math.Max(btnDump.Width + lblTitle.Width + rightMargin + btnPrint.Width, _
                                    Math.Max(lblQuestion.Width, _
                                             Math.Max(btn1.Width + btn2.Width + btn3.Width + rightMargin + rightMargin, _
                                                      maxWidth)))

            ' Make sure the dialog is no wider than the screen. 
            lbList.Width = Math.Min(listBoxWidth + rightMargin + rightMargin, _
    Screen.GetWorkingArea(Me).Width \ 2)

            ' Compute the overall dialog width.
            dialogWidth = rightMargin + lbList.Width + rightMargin
        End If

        ' Vertically centres the dump and print buttons on the title label's band, which starts
        ' one leftMargin from the top.
        buttonTop = (lblTitle.Height - btnPrint.Height) \ 2 + leftMargin
        btnDump.Location = New Point(lbList.Location.X, buttonTop)
        btnPrint.Location = New Point(dialogWidth - btnPrint.Width - rightMargin, buttonTop)

        dlgHeight = leftMargin
        If lblTitle.Text <> "" Then
            ' Centres the title in the space between the dump and print buttons.
            lblTitle.Location = _
                New Point(btnDump.Location.X + btnDump.Width + (dialogWidth - (btnDump.Width + lblTitle.Width + rightMargin + btnPrint.Width + rightMargin)) \ 2, _
                          dlgHeight)

            dlgHeight = dlgHeight + lblTitle.Height + leftMargin
        Else
            ' Without a title, a band one font height tall is still reserved.
            dlgHeight = dlgHeight + Font.Height + leftMargin
        End If

        lbList.Location = New Point(CInt(rightMargin), CInt(dlgHeight))

        ' listBoxWidth is reused for the height kept under the list box: one margin, plus the
        ' question label and the button row, each with a margin, when they have text.
        listBoxWidth = leftMargin
        If (lblQuestion.Text <> "") Then
            listBoxWidth = listBoxWidth + lblQuestion.Height + leftMargin
        End If
        If (btn1.Text <> "") Then
            listBoxWidth = listBoxWidth + btn1.Height + leftMargin
        End If

        If bDialogResized Then
            ' Kept at least 10 px high when the user shrinks the form.
            lbList.Height = Math.Max(ClientSize.Height - lbList.Location.Y - listBoxWidth, 10)
        Else
            ' Fits max(5, row count) rows plus 40 px of padding, capped at half the working-area
            ' height; ItemHeight 13 with 3 rows gives 105 px.
            lbList.Height = Math.Min(Screen.GetWorkingArea(Me).Height \ 2, _
                lbList.ItemHeight * Math.Max(5, lbList.Items.Count) + 5 + 35)
            Me.ClientSize = New Size(CInt(lbList.Width + rightMargin + rightMargin), lbList.Location.Y + lbList.Height + listBoxWidth)
        End If
        dlgHeight = lbList.Location.Y + lbList.Height + leftMargin
        If lblQuestion.Text <> "" Then
            lblQuestion.Location = _
                New Point(rightMargin + (lbList.Width - lblQuestion.Width) \ 2, dlgHeight)
            dlgHeight = dlgHeight + lblQuestion.Height + leftMargin
        End If
        btn1.Visible = False : btn2.Visible = False : btn3.Visible = False
        ' Shows one, two or three buttons depending on which captions are empty, centring the
        ' group with rightMargin gaps between them.
        If btn2.Text = "" Then
            btn1.Location = New Point((ClientSize.Width - btn1.Width) \ 2, dlgHeight)
            btn1.Visible = True
        ElseIf btn3.Text = "" Then
            listBoxWidth = btn1.Width + rightMargin + btn2.Width
            btn1.Location = New Point((ClientSize.Width - listBoxWidth) \ 2, dlgHeight)
            btn2.Location = New Point(btn1.Location.X + btn1.Width + rightMargin, dlgHeight)
            btn1.Visible = True : btn2.Visible = True
        Else
            listBoxWidth = btn1.Width + rightMargin + btn2.Width + rightMargin + btn3.Width
            btn1.Location = New Point((ClientSize.Width - listBoxWidth) \ 2, dlgHeight)
            btn2.Location = New Point(btn1.Location.X + btn1.Width + rightMargin, dlgHeight)
            btn3.Location = New Point(btn2.Location.X + btn2.Width + rightMargin, dlgHeight)
            btn1.Visible = True : btn2.Visible = True : btn3.Visible = True
        End If
    End Sub

    Private Sub btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn1.Click, btn2.Click, btn3.Click
        ' Cancel is the default, so btn2 under OkCancel and btn3 under YesNoCancel give Cancel;
        ' under OkOnly any button gives Ok.
        mbResult = MsgBoxResult.Cancel
        If mbStyle = MsgBoxStyle.OkOnly Then
            mbResult = MsgBoxResult.Ok
        ElseIf mbStyle = MsgBoxStyle.OkCancel Then
            If sender Is btn1 Then
                mbResult = MsgBoxResult.Ok
            End If
        ElseIf mbStyle = MsgBoxStyle.YesNo Then
            If sender Is btn1 Then
                mbResult = MsgBoxResult.Yes
            Else
                mbResult = MsgBoxResult.No
            End If
        ElseIf mbStyle = MsgBoxStyle.YesNoCancel Then
            If sender Is btn1 Then
                mbResult = MsgBoxResult.Yes
            ElseIf sender Is btn2 Then
                mbResult = MsgBoxResult.No
            End If
        End If
        ' mbResult must already be set here, because FormClosing reads it.
        Me.Close()
        Return
    End Sub

    ''' <summary>
    ''' Called once per page; i_PrintPage and nPage_PrintPage carry the position between calls and
    ''' are reset in btnPrint_Click.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim iLine, nLineHeight, iXStart, iYStart, nLinesPerPage As Integer
        iYStart = 40
        iXStart = 50
        nLineHeight = CInt(font_PrintPage.GetHeight(e.Graphics))
        nLinesPerPage = CInt((e.PageBounds.Height - 80) / nLineHeight)
        ' Current line on the page
        iLine = 2
        If nPage_PrintPage = 1 Then
            e.Graphics.DrawString(Me.Text, font_PrintPage_Title, Brushes.Black, iXStart + 25, iYStart)
            If sTitle <> "" Then
                e.Graphics.DrawString(sTitle, Me.Font, Brushes.Black, iXStart, iYStart + iLine * nLineHeight)
                iLine = iLine + 2
            End If
        Else
            e.Graphics.DrawString(Me.Text & " con't", font_PrintPage_Title, Brushes.Black, iXStart + 25, iYStart)
        End If

        ' Print each line of the list.
        While i_PrintPage <= lbList.Items.Count - 1 And iLine < nLinesPerPage
            e.Graphics.DrawString(lbList.Items.Item(i_PrintPage).ToString(), Me.Font, Brushes.Black, iXStart, iYStart + iLine * nLineHeight)
            iLine = iLine + 1
            ' Goto Next line of the list.
            i_PrintPage = i_PrintPage + 1
        End While
        ' Number of Pages being used.
        nPage_PrintPage = nPage_PrintPage + 1
        ' If more lines exist, print another page.
        e.HasMorePages = (i_PrintPage <= (lbList.Items.Count - 1))
    End Sub
    Private i_PrintPage, nPage_PrintPage As Integer
    Private font_PrintPage, font_PrintPage_Title As Font

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' Restarts from the first row and page for each print job; the fonts exist only for this
        ' job.
        i_PrintPage = 0
        nPage_PrintPage = 1
        font_PrintPage = New Font("Arial", 9, FontStyle.Regular)
        font_PrintPage_Title = New Font("Arial", 10, FontStyle.Bold)
        PrintDocument1.Print()
        ' Print runs the page callbacks before it returns, so the fonts can be disposed here.
        font_PrintPage.Dispose()
        font_PrintPage_Title.Dispose()
    End Sub

    Private Sub btnDump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDump.Click
        Dim Process_info As New Process
        Dim sDumpfile_path As String
        ' Writes the Shared list as stored, not the split list box rows, to Dump.txt in the
        ' startup folder.
        sDumpfile_path = Application.StartupPath & "\Dump.txt"
        If WriteTextFile_List(sDumpfile_path, list) Then
            Try
                Process_info.EnableRaisingEvents = True
                ' Starting a document path rather than a program relies on the shell opening it in
                ' its associated application; failures are reported through ExMessage instead of
                ' propagating.
                Process_info.StartInfo.FileName = sDumpfile_path
                Process_info.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                Process_info.Start()
                Process_info.WaitForInputIdle()
            Catch ex As Exception
                ExMessage("Unable to dump list to Notepad", "", ex.Message, True)
            End Try
        End If
        ' Disposed whether or not the write or the start succeeded.
        Process_info.Dispose()

    End Sub

End Class
End Namespace
