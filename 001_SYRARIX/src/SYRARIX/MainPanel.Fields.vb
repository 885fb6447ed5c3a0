Option Strict Off

Namespace SYRARIX
Partial Public Class MainPanel
    Inherits Form

    Friend WithEvents sb_H As System.Windows.Forms.HScrollBar = New System.Windows.Forms.HScrollBar
    Friend WithEvents sb_V As System.Windows.Forms.VScrollBar = New System.Windows.Forms.VScrollBar
    Private tmrSlew As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
    Private tmrZoom As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
    Friend bDrag As Boolean = False   'drag mouse dragging display
    Friend nSelectBdr As Integer = 5         'pixels from edge of control necessary to select that edge
    Friend nMouseBreakout As Integer = 3   'pixels mouse must move before drag initiates; helps to determine click vs drag
    Friend bPosnACatStartup As Boolean = False
    Friend bSlew As Boolean = False
    Friend bTooltips As Boolean = True
    Friend nSlewDistInc As Single = 1.0
    Friend bSlewMode_Hdg As Boolean = False
    Friend bStartup As Boolean = True
    Friend sTitle As String = ""
    Friend sTitle_Communications As String = ""
    Friend listAP_bgl As New List(Of String)
    Friend rectForm As New Rectangle(0, 0, 1000, 800)

    Private ptCursor As Point = New Point(0, 0)
    Private tmrStartup As New System.Windows.Forms.Timer
    Private fHotCursor As Integer = 0 'hotcursors (page numbers)
    Private szLast As New Size

    Private UNDO_MAX As Integer = 50 'for BGs

    Public Sub New()
        InitializeComponent()
        ' A slew step repeats every 300 ms while its button is held, so a plain click gives one step.
        tmrSlew.Interval = 300
        AddHandler tmrSlew.Tick, AddressOf tmrSlew_Tick
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base form's cleanup run even when disposing the components throws.
        Try
            ' The menus' drop-downs go with the form, on its thread: Mono disposes neither a menu item's
            ' drop-down nor its items with the form, and their finalizers would lay them out and measure
            ' them on the finalizer thread.
            If disposing Then DisposeDropDowns(mnu.Items) : DisposeDropDowns(cmnu.Items)
            ' Components are released only on an explicit Dispose; on the finalizer path they may
            ' already be collected and must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Shared Sub DisposeDropDowns(items As ToolStripItemCollection)
        For Each item As ToolStripDropDownItem In items.OfType(Of ToolStripDropDownItem).ToList
            If item.HasDropDownItems Then DisposeDropDowns(item.DropDownItems) : item.DropDown.Dispose()
        Next
    End Sub

End Class
End Namespace
