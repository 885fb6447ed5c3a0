' Shows one non-modal message window after a short delay and closes it again after a set time.
' MsgBox_NonModal stores the text and close time in shared fields and starts a one-shot delay
' timer. That timer's tick opens the form, whose Load handler reads the stored text, and a second
' shared timer later calls CloseMsgBox. Each new request first closes the current window and stops
' pending timers, so only one window is tracked.
Namespace SYRARIX
Public Class MessageBox_NonModal
    Friend Const CONFIRM_MSG_DURATION As Integer = 2000

    Private Shared frmMessageBox As MessageBox_NonModal = Nothing
    Private Shared tmrMB As Timer
    Private Shared tmrMessageBox As New Timer
    Private Shared sMBMessage As String = ""
    Private Shared nMBCloseAfter As Integer = -1

    Friend Shared Sub MsgBox_NonModal(ByVal sMsg As String, ByVal nDelay As Integer, ByVal nClose As Integer)
        CloseMsgBox()
        sMBMessage = sMsg
        ' A zero or negative nClose falls back to CONFIRM_MSG_DURATION, so 0 closes the box after
        ' 2000 ms.
        If nClose > 0 Then
            nMBCloseAfter = nClose
        Else
            nMBCloseAfter = MessageBox_NonModal.CONFIRM_MSG_DURATION
        End If

        ' Zero becomes 10 ms because a WinForms Timer rejects an interval of 0.
        If nDelay = 0 Then nDelay = 10
        If tmrMB Is Nothing Then
            tmrMB = New Timer
            AddHandler tmrMB.Tick, AddressOf OpenMsgBox_NonModal
        Else
            tmrMB.Stop()
        End If
        tmrMB.Interval = nDelay
        tmrMB.Start()
    End Sub

    Friend Shared Function IsMsgBoxOpen() As Boolean
        Return frmMessageBox IsNot Nothing
    End Function

    Private Shared Sub OpenMsgBox_NonModal(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The delay timer is discarded after its first tick, so it fires once; the next request
        ' builds a new one.
        tmrMB.Stop()
        tmrMB.Dispose()
        tmrMB = Nothing
        OpenBox(sMBMessage, nMBCloseAfter)
    End Sub

    Shared Sub CloseMsgBox()
        If tmrMB IsNot Nothing Then
            tmrMB.Stop()
            tmrMB.Dispose()
            tmrMB = Nothing
        End If
        If tmrMessageBox IsNot Nothing Then
            tmrMessageBox.Stop()
        End If
        CloseBox()
    End Sub

    Private Shared Sub OpenBox(ByVal sMsg As String, ByVal nCloseAfter As Integer)
        If frmMessageBox IsNot Nothing Then CloseBox()
        frmMessageBox = New MessageBox_NonModal

        If nCloseAfter > 0 Then
            ' Removing before adding keeps a single Tick handler on this reused timer across
            ' repeated opens.
            RemoveHandler tmrMessageBox.Tick, AddressOf CloseMessageBox
            AddHandler tmrMessageBox.Tick, AddressOf CloseMessageBox
            tmrMessageBox.Interval = nCloseAfter
            tmrMessageBox.Start()
        End If
        frmMessageBox.Show()

    End Sub

    Private Shared Sub CloseMessageBox(ByVal sender As Object, ByVal e As System.EventArgs)
        CloseMsgBox()
    End Sub

    Private Shared Sub CloseBox()
        If frmMessageBox IsNot Nothing Then
            frmMessageBox.Close()
            frmMessageBox = Nothing
        End If
    End Sub

    Private Sub MessageBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "Airfield Lights Toolbox"
        lblMsg.Text = sMBMessage
        Dim sz As Size = ClientSize

        sz.Width -= 50
        sz.Height -= 50
        lblMsg.MaximumSize = sz

        ' Centres the label after its text is set; a 400-wide client and a 300-wide label give x =
        ' 50.
        lblMsg.Location = New Point((ClientSize.Width - lblMsg.Size.Width) \ 2, (ClientSize.Height - lblMsg.Size.Height) \ 2)
    End Sub
End Class
End Namespace
