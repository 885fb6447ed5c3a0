' Shows a non-modal message window after a short delay and closes it automatically after a set
' time. MsgBox_NonModal stores the text, the close time and the abort-button flag in shared
' fields, then starts a one-shot timer. That timer's Tick calls OpenMsgBox_NonModal, which calls
' OpenBox to create, centre and show a new instance. The Load handler reads the same shared fields
' to fill and place the label. A second shared timer closes the window; CloseMsgBox, the abort
' button or a new request close it too, so at most one window is held in frmMessageBox.
Imports System
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing

Namespace FS_Airfield_Lights
Public Class MessageBox_NonModal

    Private Shared frmMessageBox As MessageBox_NonModal = Nothing
    Private Shared tmrMessageBox As New Timer
    Private Shared sMBMessage As String = ""
    Private Shared nMBCloseAfter As Integer = -1
    Private Shared bAbortButton As Boolean = False
    Private Shared tmrMB As Timer
    Private Shared bCloseHandlerAdded As Boolean = False

    ''' <summary>
    ''' An nClose of zero or less becomes 2000 ms, so every box shown this way closes by itself; an
    ''' nDelay of 0 becomes 10 ms.
    ''' </summary>
    Public Sub MsgBox_NonModal(sMsg As String, nDelay As Integer, nClose As Integer, bAbortBtn As Boolean)
        If Not frmMessageBox Is Nothing Then CloseMsgBox()

        sMBMessage = sMsg
        If nClose > 0 Then
            nMBCloseAfter = nClose
        Else
            nMBCloseAfter = 2000
        End If
        bAbortButton = bAbortBtn

        If nDelay = 0 Then nDelay = 10
        ' The delay timer and its handler are created only when none exists; a pending countdown
        ' is restarted with the new interval, so the latest request wins.
        If tmrMB Is Nothing Then
            tmrMB = New Timer
            AddHandler tmrMB.Tick, AddressOf OpenMsgBox_NonModal
        Else
            tmrMB.Stop()
        End If
        tmrMB.Interval = nDelay
        tmrMB.Start()

    End Sub

    Friend Function IsMsgBoxOpen() As Boolean
        Return Not frmMessageBox Is Nothing
    End Function

    ''' <summary>
    ''' The delay timer fires once, then is disposed and cleared, so the next request builds a fresh
    ''' one and CloseMsgBox sees that nothing is pending.
    ''' </summary>
    Private Sub OpenMsgBox_NonModal(sender As Object, e As EventArgs)
        tmrMB.Stop()
        tmrMB.Dispose()
        tmrMB = Nothing

        OpenBox(sMBMessage, nMBCloseAfter, bAbortButton)

    End Sub

    Public Sub CloseMsgBox()
        If Not tmrMB Is Nothing Then
            tmrMB.Stop()
            tmrMB.Dispose()
            tmrMB = Nothing
            If Not tmrMessageBox Is Nothing Then tmrMessageBox.Stop()
        End If

        CloseBox()

    End Sub

    Private Sub OpenBox(sMsg As String, nCloseAfter As Integer, bAbortBtn As Boolean)

        If Not frmMessageBox Is Nothing Then CloseBox()

        frmMessageBox = New MessageBox_NonModal

        ' first set the window to its correct location to prevent visual movement of form!
        frmMessageBox.Top = AF_Lights.Top + (AF_Lights.Size.Height - frmMessageBox.Size.Height) \ 2
        ' Example: AF_Lights at Left 100 and 800 wide with a 300-wide box gives Left = 100 + (800
        ' - 300) \ 2 = 350.
        frmMessageBox.Left = AF_Lights.Left + (AF_Lights.Size.Width - frmMessageBox.Size.Width) \ 2

        If nCloseAfter > 0 Then
            ' close msg
            If Not bCloseHandlerAdded Then
                ' The close timer is shared for the program's lifetime, so its handler is attached
                ' only once; attaching it again would run CloseMessageBox several times per tick.
                AddHandler tmrMessageBox.Tick, AddressOf CloseMessageBox
                bCloseHandlerAdded = True
            End If
            tmrMessageBox.Interval = nCloseAfter
            tmrMessageBox.Start()
        End If

        frmMessageBox.Show()

        Exit Sub
    End Sub

    Private Sub CloseMessageBox(sender As Object, e As EventArgs)
        tmrMessageBox.Stop()
        If frmMessageBox Is Nothing Then
            Exit Sub
        End If
        CloseBox()
        Exit Sub
    End Sub

    Private Sub CloseBox()
        If Not frmMessageBox Is Nothing Then
            frmMessageBox.Close()
            frmMessageBox.Dispose()
            frmMessageBox = Nothing
        End If
    End Sub

    Private Sub MessageBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim ptLbl As Point, sizMax As Size, nPosY As Integer

        frmMessageBox.Text = "AI Flight Planner"

        ' write message
        frmMessageBox.lblMsg.Text = sMBMessage

        frmMessageBox.btnAbort.Visible = bAbortButton

        ' The label may grow to within 50 pixels of the client size, then is centred in the space
        ' above the abort button, or in the full height when the button is hidden.
        With sizMax
            .Width = Me.ClientSize.Width - 50
            .Height = Me.ClientSize.Height - 50
        End With
        lblMsg.MaximumSize = sizMax
        ptLbl.X = (Me.ClientSize.Width - Me.lblMsg.Size.Width) \ 2
        If btnAbort.Visible Then
            nPosY = Me.btnAbort.Location.Y
        Else
            nPosY = Me.ClientSize.Height
        End If
        ' Example: button at Y 120 and a label 40 high gives Y = (120 - 40) \ 2 = 40.
        ptLbl.Y = (nPosY - Me.lblMsg.Size.Height) \ 2
        Me.lblMsg.Location = ptLbl

        Exit Sub
    End Sub

    Private Sub btnAbort_Click(sender As Object, e As EventArgs) Handles btnAbort.Click
        tmrMessageBox.Stop()
        bAbort = True
        Me.Close()
        ' Clearing the shared reference makes IsMsgBoxOpen return False and stops later calls from
        ' closing this form again.
        If frmMessageBox Is Me Then frmMessageBox = Nothing
    End Sub
End Class
End Namespace
