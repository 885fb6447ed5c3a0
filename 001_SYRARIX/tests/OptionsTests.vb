Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports SYRARIX

''' <summary>
''' The Options and Help menus of the main window, through the program's own handlers.
''' The update checks go to http://updates.example, which the tests point at a loopback
''' server of their own (WebRequest.DefaultWebProxy), so nothing leaves this machine.
''' </summary>
<Collection("SYRARIX")>
Public Class OptionsTests

    ''' <summary>
    ''' Decimal-degree positions, feet, and both update checks off. Every InitializeSystem here
    ''' therefore starts from feet without contacting a server.
    ''' </summary>
    Private Shared ReadOnly sIniOff As String() = {"Format - Position=D", "Units - Elevation=Ft", "Units - Distance=Ft",
        "Check for General Release Updates=False", "Check For Development Updates=False"}

    <Fact>
    Public Sub Formats_MetresShownAndKeptAfterRestart()
        Dim frm As MainPanel = TestEnv.MainPanel()
        ' WriteIni replaces the system ini for the test. RestoreIni in Finally puts it back.
        TestEnv.WriteIni(sIniOff)
        Try
            TestEnv.OnUI(Sub()
                             Initialization.InitializeSystem()
                             frm.DisplayArea()
                             Assert.EndsWith(" Ft", frm.lblDisplayedArea.Text)
                             Dim pref As New Preferences
                             pref.Show()
                             Assert.True(pref.rbDist_Ft.Checked And pref.rbPosn_D.Checked)
                             ' The radio buttons take effect only when btnGo is clicked.
                             pref.rbDist_M.Checked = True : pref.rbElev_M.Checked = True : pref.rbPosn_DM.Checked = True
                             pref.btnGo.PerformClick()
                             Assert.EndsWith(" M", frm.lblDisplayedArea.Text)
                             Assert.Equal("   M.", frm.lblGroundElev_Units.Text)
                             ' Degrees and minutes, with six decimals of minutes and a hemisphere
                             ' letter on each coordinate.
                             Assert.Matches("Cursor Pos'n: [NS]\d+ \d\d\.\d{6}  [EW]\d+ \d\d\.\d{6}", frm.lblCursor.Text)
                             ' closing writes the ini, the next start reads it
                             Initialization.SaveSystemINI()
                             ' The live settings are moved off metres and DM here. So the values
                             ' asserted after InitializeSystem can only come from the ini just
                             ' saved.
                             Preferences.SetUnits(False, True, False) : Preferences.SetUnits(True, True, False) : Common.sUnits_Posn = "D"
                             Initialization.InitializeSystem()
                             Assert.Equal(1.0, Common.k2M_Dist) : Assert.Equal("M", Common.sUnits_Dist)
                             Assert.Equal(1.0, Common.k2M_Elev) : Assert.Equal("DM", Common.sUnits_Posn)
                         End Sub)
        Finally
            TestEnv.RestoreIni()
            ' Reloads the restored ini, so later tests start from the original units.
            TestEnv.OnUI(Sub() Initialization.InitializeSystem())
        End Try
    End Sub

    <Fact>
    Public Sub Tooltips_OffShowNothing_OnShowTheItemsHelp()
        TestEnv.OnUI(Sub()
                         Dim frm As MainPanel = TestEnv.MainPanel()
                         ' The tooltip item starts ticked. Its first click turns bTooltips off,
                         ' and the second turns it back on.
                         frm.mnuOptions.ShowDropDown()
                         Assert.True(frm.mnuOptions_Tooltips.Checked)
                         frm.mnuOptions_Tooltips.PerformClick()
                         Assert.False(frm.bTooltips)
                         Raise(frm.mnuOptions_Formats, "OnMouseEnter", EventArgs.Empty)
                         ' TipShown reads the tooltip window directly. "" means no tip is visible
                         ' for the hovered Formats item.
                         Assert.Equal("", TipShown(frm.tt))
                         frm.mnuOptions_Tooltips.PerformClick()
                         Raise(frm.mnuOptions_Formats, "OnMouseEnter", EventArgs.Empty)
                         Assert.StartsWith("Position format", TipShown(frm.tt))
                         frm.mnuOptions.HideDropDown()
                     End Sub)
    End Sub

    <Fact>
    Public Sub SelectBorderAndBreakout_WholePixelsKept_OthersRefused_SavedInIni()
        Dim frm As MainPanel = TestEnv.MainPanel()
        TestEnv.WriteIni(sIniOff)
        Try
            TestEnv.OnUI(Sub()
                             ' The select border is applied by Enter, and the breakout by the
                             ' drop-down closing.
                             frm.tbSelectBdr.Text = "7"
                             Raise(frm.tbSelectBdr, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                             frm.tbBreakout.Text = "4"
                             Raise(frm.mnuOptions_Breakout, "OnDropDownClosed", EventArgs.Empty)    ' as under Mono
                         End Sub)
            Assert.Equal(7, frm.nSelectBdr) : Assert.Equal(4, frm.nMouseBreakout)
            ' Both a non-number and 0 are refused with the same "whole number" message. The box
            ' reverts to 7 and nSelectBdr stays 7.
            For Each sBad As String In {"abc", "0"}
                ' BeginInvoke is used because the refusal's modal box blocks the handler until
                ' AnswerMsgBox closes it.
                frm.BeginInvoke(Sub()
                                    frm.tbSelectBdr.Text = sBad
                                    Raise(frm.tbSelectBdr, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                                End Sub)
                Assert.Contains("whole number", AnswerMsgBox(frm, DialogResult.OK))
                TestEnv.OnUI(Sub() Assert.Equal("7", frm.tbSelectBdr.Text))
                Assert.Equal(7, frm.nSelectBdr)
            Next
            TestEnv.OnUI(Sub()
                             Initialization.SaveSystemINI()
                             ' Changing both fields after saving means only the ini can bring back
                             ' 7 and 4 after InitializeSystem.
                             frm.nSelectBdr = 5 : frm.nMouseBreakout = 3
                             Initialization.InitializeSystem()
                         End Sub)
            Assert.Equal(7, frm.nSelectBdr) : Assert.Equal(4, frm.nMouseBreakout)
        Finally
            TestEnv.RestoreIni()
            frm.nSelectBdr = 5 : frm.nMouseBreakout = 3
        End Try
    End Sub

    <Fact>
    Public Sub UpdateOptions_KeptAfterRestart()
        Dim frm As MainPanel = TestEnv.MainPanel()
        TestEnv.WriteIni(sIniOff)
        Try
            TestEnv.OnUI(Sub()
                             Initialization.InitializeSystem()
                             frm.mnuOptions.ShowDropDown()
                             ' Both checks start unticked, because sIniOff turns them off.
                             Assert.False(frm.mnuOptions_Updates_GenRelease.Checked Or frm.mnuOptions_Updates_Development.Checked)
                             frm.mnuOptions_Updates_GenRelease.PerformClick()
                             frm.mnuOptions_Updates_Development.PerformClick()
                             frm.mnuOptions.HideDropDown()
                             Initialization.SaveSystemINI()
                             ' Both flags are cleared after saving, so the ticks seen after
                             ' InitializeSystem must come from the ini.
                             Download.bGenReleaseUpdates = False : Download.bDevelopmentUpdates = False
                             Initialization.InitializeSystem()
                             frm.mnuOptions.ShowDropDown()
                             Assert.True(frm.mnuOptions_Updates_GenRelease.Checked And frm.mnuOptions_Updates_Development.Checked)
                             frm.mnuOptions.HideDropDown()
                         End Sub)
        Finally
            TestEnv.RestoreIni()
            Download.bGenReleaseUpdates = False : Download.bDevelopmentUpdates = False
        End Try
    End Sub

    <Fact>
    Public Sub CheckForUpdate_NewerOffered_UpToDateSaid_UnreachableReported()
        ' The Archive line names a newer build than the Development Release line, so a newer
        ' general release should be offered.
        Dim server As New UpdateServer("Archive=Downloads/AFL 4305(a).zip", "Development Release=Downloads/AFL 4304(g).zip")
        Try
            Dim frm As MainPanel = TestEnv.MainPanel()
            ' The automatic checks are off, so only the menu clicks below reach the server.
            Download.bGenReleaseUpdates = False : Download.bDevelopmentUpdates = False
            ' Each check waits for the previous one to finish and delete its control file.
            ' Otherwise the next click could see a stale file.
            WaitDownloadReady(frm)
            frm.BeginInvoke(Sub() frm.mnuHelp_CheckForUpdate.PerformClick())
            Assert.StartsWith("General Release 4.3.05(a) is available.", AnswerMsgBox(frm, DialogResult.No))

            ' With both lines naming the same build, the check reports up to date.
            server.ControlFile = "Archive=Downloads/AFL 4304(g).zip" & vbCrLf & "Development Release=Downloads/AFL 4304(g).zip"
            WaitDownloadReady(frm)
            frm.BeginInvoke(Sub() frm.mnuHelp_CheckForUpdate.PerformClick())
            Assert.Equal("Airfield Lights Toolbox is up to date", AnswerMsgBox(frm, DialogResult.OK))

            ' a control file without the general release line is reported as corrupt
            server.ControlFile = "Development Release=Downloads/AFL 4304(g).zip"
            WaitDownloadReady(frm)
            frm.BeginInvoke(Sub() frm.mnuHelp_CheckForUpdate.PerformClick())
            Assert.StartsWith("The update control file", AnswerMsgBox(frm, DialogResult.OK))

            ' The proxy still points at the closed port, so the request fails and the unreachable
            ' message appears.
            server.StopListening()
            WaitDownloadReady(frm)
            frm.BeginInvoke(Sub() frm.mnuHelp_CheckForUpdate.PerformClick())
            Assert.StartsWith("Unable to establish communication with Airfield Lights Toolbox server", AnswerMsgBox(frm, DialogResult.OK))
        Finally
            ' Dispose stops the listener and restores the proxy, even when an assert fails.
            server.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsNameAndVersion()
        Dim frm As MainPanel = TestEnv.MainPanel()
        frm.BeginInvoke(Sub() frm.mnuHelp_About.PerformClick())
        Assert.Equal("Airfield Lights Toolbox" & vbCrLf & "Version 4.3.04(g)", AnswerMsgBox(frm, DialogResult.OK))
    End Sub

    <Fact>
    Public Sub Manual_OpensTheManualInTheProgramsFolder()
        Dim sName As String = "Airfield Lights Toolbox User Manual.pdf"
        ' Copies the manual from the test binaries into the program's folder, where the Manual
        ' handler looks for it.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sName), Path.Combine(TestEnv.StartupPath, sName), True)
        Dim frm As MainPanel = TestEnv.MainPanel()
        frm.BeginInvoke(Sub() frm.mnuHelp_Manual.PerformClick())
        ' under this Mono Process.Start of a document always fails: the handler says which file it could not open
        Dim sMsg As String = AnswerMsgBox(frm, DialogResult.OK)
        Assert.StartsWith("Unable to open """, sMsg)
        ' The path is taken from between the first pair of quotes. Its backslashes are turned into
        ' this platform's separator before comparing.
        Assert.Equal(Path.Combine(TestEnv.StartupPath, sName), sMsg.Split(""""c)(1).Replace("\", Path.DirectorySeparatorChar))
    End Sub

#Region "Helpers"
    ' The text of the tooltip on screen, "" if none (Mono's ToolTip keeps its window in tooltip_window)
    Private Shared Function TipShown(tt As ToolTip) As String
        ' Reads the private tooltip_window field by reflection, because ToolTip exposes no shown
        ' text.
        Dim w As Control = CType(GetType(ToolTip).GetField("tooltip_window", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tt), Control)
        Return If(w IsNot Nothing AndAlso w.Visible, w.Text, "")
    End Function

    ' Waits for the program's message box, answers it and returns its text ("" if none came)
    Private Shared Function AnswerMsgBox(frm As MainPanel, answer As DialogResult, Optional nWait As Integer = 20000) As String
        Dim sText As String = ""
        Dim sw As Stopwatch = Stopwatch.StartNew
        ' Polls every 100 ms until a message box appears or nWait ms (20 s by default) pass. sText
        ' stays "" until one is found.
        Do While sText = "" And sw.ElapsedMilliseconds < nWait
            Thread.Sleep(100)
            ' Invoke still runs while a modal box is open, because the box pumps the UI thread's
            ' messages.
            frm.Invoke(Sub()
                           For Each f As Form In Application.OpenForms
                               ' MessageBoxForm and its msgbox_text field belong to Mono's message
                               ' box. They are matched by name because they are not public.
                               If f.GetType.Name = "MessageBoxForm" Then
                                   sText = CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                   ' Setting DialogResult on a modal form closes it with that
                                   ' answer.
                                   f.DialogResult = answer
                                   Exit For
                               End If
                           Next
                       End Sub)
        Loop
        Return sText
    End Function

    ' Waits until no download runs and the check before has deleted its control file (after its message box), as before a user's next click
    Private Shared Sub WaitDownloadReady(frm As MainPanel)
        Dim bReady As Boolean = False
        For i As Integer = 1 To 100
            ' Ready means no download is running and the previous check's UpdateControl.txt is
            ' gone.
            frm.Invoke(Sub() bReady = Download.IsDownloadReady() AndAlso Not File.Exists(Path.Combine(TestEnv.StartupPath, "UpdateControl.txt")))
            ' After 100 tries (10 s) the method returns anyway. The test then goes on and its
            ' message check decides.
            If bReady Then Exit Sub
            Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>
    ''' The update server for a test: a loopback HTTP proxy that answers for updates.example with the
    ''' control file it is given; the program's requests reach it through WebRequest.DefaultWebProxy.
    ''' </summary>
    Private Class UpdateServer
        Implements IDisposable
        ''' <summary>
        ''' Serve reads this on each request, so assigning new text changes the next answer without
        ''' restarting the server.
        ''' </summary>
        Public ControlFile As String
        ''' <summary>
        ''' Port 0 lets the system choose a free loopback port, which the constructor reads back for
        ''' the proxy.
        ''' </summary>
        Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
        ''' <summary>
        ''' Captured at construction, so Dispose can put back the proxy in use before the test.
        ''' </summary>
        Private ReadOnly proxyOld As IWebProxy = WebRequest.DefaultWebProxy
        Private nRequests As Integer = 0

        Public Sub New(ParamArray lines() As String)
            ControlFile = String.Join(vbCrLf, lines)
            listener.Start()
            ' Requests that use the default proxy now reach this listener. Through a proxy, the
            ' request line carries the full URL, which Serve matches.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port.ToString)
            Dim th As New Thread(AddressOf Serve) With {.IsBackground = True}
            th.Start()
        End Sub

        Private Sub Serve()
            ' Serves one request per connection until listener.Stop makes AcceptTcpClient throw,
            ' which the Catch takes as the end.
            Try
                Do
                    Using c As TcpClient = listener.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                        Dim r As New StreamReader(s, Encoding.ASCII)
                        Dim sRequest As String = r.ReadLine()
                        ' Skips the headers up to the blank line. In Visual Basic, Nothing equals
                        ' "", so the loop also ends if the stream closes first.
                        Do While r.ReadLine() <> ""
                        Loop
                        ' The trailing space makes the match end at the exact path, before the
                        ' HTTP version.
                        Dim ok As Boolean = sRequest.Contains("//updates.example/Applications/EVMEREX/Control.txt ")
                        ' Any other path gets a 404 with an empty body.
                        Dim body As Byte() = Encoding.ASCII.GetBytes(If(ok, ControlFile, ""))
                        Dim head As Byte() = Encoding.ASCII.GetBytes(If(ok, "HTTP/1.1 200 OK", "HTTP/1.1 404 Not Found") & vbCrLf &
                            "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                        s.Write(head, 0, head.Length) : s.Write(body, 0, body.Length)
                        ' Counted after the response is written. WaitForRequests compares this
                        ' count with the number it waits for.
                        Interlocked.Increment(nRequests)
                    End Using
                Loop
            Catch ex As Exception
                ' listener stopped
            End Try
        End Sub

        Public Function WaitForRequests(n As Integer, nMs As Integer) As Boolean
            Dim sw As Stopwatch = Stopwatch.StartNew
            ' Polls every 100 ms until n responses have been sent or nMs ms have passed. The
            ' result tells which came first.
            Do While nRequests < n And sw.ElapsedMilliseconds < nMs
                Thread.Sleep(100)
            Loop
            Return nRequests >= n
        End Function

        ' The proxy stays at the closed port: the server is unreachable, still on loopback
        Public Sub StopListening()
            ' Only the listener closes. The default proxy still names its port, so requests fail
            ' instead of going elsewhere.
            listener.Stop()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Stop()
            ' Restores the default proxy saved at construction, so later web requests no longer go
            ' to the closed port.
            WebRequest.DefaultWebProxy = proxyOld
        End Sub
    End Class
#End Region

End Class
