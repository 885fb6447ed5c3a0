Namespace SYRARIX
''' <summary>
''' Two independent progress windows: _1 for long jobs (Save Library, dump), _2 for downloads.
''' With bCancel a Cancel button sets bAbort, which the jobs test.
''' </summary>
Module ProgressBar
    ''' <summary>
    ''' Slot 0 holds the job window and slot 1 the download window; a form left as Nothing marks its
    ''' slot closed, and pb(n) belongs to frmPB(n).
    ''' </summary>
    Private frmPB(1) As Form
    Private pb(1) As System.Windows.Forms.ProgressBar

    Private Sub NewPB(ByVal n As Integer, ByVal nMax As Integer, ByVal sTitle As String, ByVal sCaller As String, ByVal style As ProgressBarStyle, ByVal bCancel As Boolean)
        ' Closing the slot first means a second call replaces its window instead of leaving the
        ' old one open.
        ClosePB(n)
        ' The window is 70 high with Cancel, to fit the button placed at y 38, and 40 without it.
        frmPB(n) = New Form With {.Text = sTitle, .Name = sCaller, .FormBorderStyle = FormBorderStyle.FixedToolWindow,
                                  .ClientSize = New Size(300, If(bCancel, 70, 40)), .StartPosition = FormStartPosition.CenterScreen, .TopMost = True}
        ' Keeping Maximum at least 1 lets nMax of 0 or less still make a valid bar.
        pb(n) = New System.Windows.Forms.ProgressBar With {.Bounds = New Rectangle(10, 10, 280, 20), .Style = style, .Maximum = Math.Max(nMax, 1)}
        frmPB(n).Controls.Add(pb(n))
        If bCancel Then
            Dim btn As New Button With {.Text = "Cancel", .Bounds = New Rectangle(115, 38, 70, 24)}
            ' The button only sets bAbort; the window stays until its caller closes it.
            AddHandler btn.Click, Sub() bAbort = True
            frmPB(n).Controls.Add(btn)
        End If
        frmPB(n).Show()
        Application.DoEvents()
    End Sub
    Private Sub ClosePB(ByVal n As Integer)
        ' Resetting to Nothing makes later IncProgressBar_1 calls do nothing.
        If frmPB(n) IsNot Nothing Then frmPB(n).Close() : frmPB(n).Dispose()
        frmPB(n) = Nothing
    End Sub

    Friend Sub NewProgressBar_1(ByVal nMax As Integer, ByVal sTitle As String, ByVal sCaller As String, Optional ByVal style As ProgressBarStyle = ProgressBarStyle.Continuous, Optional ByVal bCancel As Boolean = False)
        NewPB(0, nMax, sTitle, sCaller, style, bCancel)
    End Sub
    Friend Sub IncProgressBar_1(ByVal nInc As Integer)
        If frmPB(0) Is Nothing Then Exit Sub
        ' The clamp avoids an out-of-range Value: Maximum 10, Value 9, nInc 3 gives 10.
        pb(0).Value = Math.Min(pb(0).Value + nInc, pb(0).Maximum)
        Application.DoEvents()
    End Sub
    Friend Sub CloseProgressBar_1()
        ClosePB(0)
    End Sub
    Friend Sub NewProgressBar_2(ByVal nMax As Integer, ByVal sTitle As String, ByVal sCaller As String, Optional ByVal style As ProgressBarStyle = ProgressBarStyle.Continuous, Optional ByVal bCancel As Boolean = False)
        NewPB(1, nMax, sTitle, sCaller, style, bCancel)
    End Sub
    Friend Sub CloseProgressBar_2()
        ClosePB(1)
    End Sub
End Module
End Namespace
