Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Shared helper for the SYRARIX tests: the program started as it starts itself, on a UI thread of
''' its own (Application.Run of the default MainPanel, so Load has run). Run code on that thread
''' with OnUI. Tests that use it go in the "SYRARIX" collection, one at a time.
''' Under the test host Application.StartupPath is the test host's folder, not the test output, so
''' the data files the build copies to the test output are copied there once. No simulator is
''' running unless SIMSTUB_STATE names a state file.
''' </summary>
Public Module TestEnv

    Private uiThread As Thread
    Private frmMain As SYRARIX.MainPanel
    Private ReadOnly shown As New ManualResetEventSlim(False)
    Private bPrepared As Boolean = False

    ''' <summary>The program's start-up folder: EVMEREX.ini, Colors.txt, Lights.txt, BaseModels.txt, Import.txt.</summary>
    Public ReadOnly Property StartupPath As String
        Get
            If Not bPrepared Then
                bPrepared = True
                Dim sOut As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
                For Each sFile As String In {"EVMEREX.ini", "Colors.txt", "Lights.txt", "BaseModels.txt", "Import.txt"}
                    If sOut <> Application.StartupPath Then File.Copy(Path.Combine(sOut, sFile), Path.Combine(Application.StartupPath, sFile), True)
                Next
            End If
            Return Application.StartupPath
        End Get
    End Property

    ''' <summary>
    ''' Writes EVMEREX.ini in the start-up folder from lines (the shipped one is kept aside and
    ''' put back by RestoreIni).
    ''' </summary>
    Public Sub WriteIni(ParamArray lines() As String)
        Dim sIni As String = Path.Combine(StartupPath, "EVMEREX.ini")
        File.Copy(sIni, sIni & ".orig", True)
        File.WriteAllLines(sIni, lines)
    End Sub

    Public Sub RestoreIni()
        Dim sIni As String = Path.Combine(StartupPath, "EVMEREX.ini")
        If File.Exists(sIni & ".orig") Then File.Copy(sIni & ".orig", sIni, True) : File.Delete(sIni & ".orig")
    End Sub

    ''' <summary>The started main window (started now if it is not running).</summary>
    Public Function MainPanel() As SYRARIX.MainPanel
        If uiThread Is Nothing OrElse Not uiThread.IsAlive Then
            If StartupPath = "" Then Throw New InvalidOperationException("no start-up folder")
            shown.Reset()
            ' a later start is as in a new process: no view, airport or placed lights yet (the comms timer went with the window's close)
            SYRARIX.DisplayData.nInc_Lat = 0
            SYRARIX.AirportSurfaces.ClearAllAirportData() : SYRARIX.Common.listStrips_Data.Clear()
            uiThread = New Thread(
                Sub()
                    ' Mono posts async completions (WebClient) through one hidden control made on the
                    ' first UI thread; a window started again on a new thread needs its own
                    Dim fi As Reflection.FieldInfo = GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                    If fi IsNot Nothing AndAlso fi.GetValue(Nothing) IsNot Nothing Then
                        Dim c As New Control
                        c.CreateControl()
                        fi.SetValue(Nothing, c)
                    End If
                    frmMain = Global.My.MyProject.Forms.MainPanel
                    ' Shown, not Load: Mono raises Load before the window exists, and an Invoke made
                    ' then ran off this thread.
                    AddHandler frmMain.Shown, Sub() shown.Set()
                    Application.Run(frmMain)
                End Sub)
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.IsBackground = True
            uiThread.Start()
            shown.Wait(60000)
        End If
        ' a window that did not start fails each later test at once, which would otherwise wait on its thread for ever
        If Not shown.IsSet Then Throw New TimeoutException("MainPanel did not start")
        Return frmMain
    End Function

    ''' <summary>Runs act on the program's UI thread (or on target's) and waits for it.</summary>
    Public Sub OnUI(act As Action, Optional target As Control = Nothing)
        Dim ctl As Control = If(target, MainPanel())
        Dim exUI As Exception = Nothing
        ctl.Invoke(Sub()
                       Try
                           act()
                       Catch ex As Exception
                           exUI = ex
                       End Try
                   End Sub)
        If exUI IsNot Nothing Then Throw New Exception(exUI.Message, exUI)
    End Sub

    ''' <summary>Raises a protected event method (OnMouseDown, OnClick, ...) of a control or menu item, as the mouse or keyboard does.</summary>
    Public Sub Raise(target As Object, sOn As String, e As EventArgs)
        target.GetType().GetMethod(sOn, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
    End Sub

    ''' <summary>What the mouse hovers over when the map's context menu opens (on the UI thread).</summary>
    Public Sub Capture(iSurface As Integer, iStrip As Integer, iPlacement As Integer)
        SYRARIX.Common.iSurface_Captured = iSurface : SYRARIX.Common.iStrip_Captured = iStrip : SYRARIX.Common.iPlacement_Captured = iPlacement : SYRARIX.Common.iSegment_Captured = -1
        Dim e As New System.ComponentModel.CancelEventArgs
        GetType(SYRARIX.MainPanel).GetMethod("cmnu_Opening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmMain, {frmMain.cmnu, e})
        Assert.False(e.Cancel)
    End Sub

    ''' <summary>Clicks item (which opens a T dialog); fill sets the dialog up and presses its Go.</summary>
    Public Sub ClickWithDialog(Of T As Form)(item As ToolStripMenuItem, fill As Action(Of T))
        Dim nTicks As Integer = 0
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                 nTicks += 1
                                 If dlg IsNot Nothing AndAlso dlg.Visible Then
                                     tmr.Stop() : fill(dlg)
                                 ElseIf nTicks > 50 Then
                                     tmr.Stop()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot frmMain).ToList
                                         f.Close()
                                     Next
                                 End If
                             End Sub
        tmr.Start()
        item.PerformClick()
        tmr.Dispose()
    End Sub

    ''' <summary>Closes the main window as the user does (FormClosing runs) and waits for the end.</summary>
    Public Sub CloseMainPanel()
        If uiThread Is Nothing OrElse Not uiThread.IsAlive Then Return
        frmMain.Invoke(Sub() frmMain.Close())
        uiThread.Join(30000)
    End Sub

End Module
