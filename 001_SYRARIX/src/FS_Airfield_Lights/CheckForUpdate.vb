Imports System.Windows.Forms
Imports System.IO
Imports System.Net
Imports System.ComponentModel
Imports FS_Airfield_Lights.Utilities

Namespace FS_Airfield_Lights
Partial Public Class CheckForUpdate
    ''' <summary>
    ''' Allows two retries after the first download, so an archive is fetched at most three times
    ''' before giving up.
    ''' </summary>
    Private Const MAX_RETRYS As Integer = 2
    Private frmAutoUpdate As CheckForUpdate = Nothing
    Private sInstructions As String = "To install the update, unzip the archive (.zip) file into your Airfield Lights Toolkit folder.  "
    Private sProblem As String = "There was a problem running the Auto Update. Please try again later.  If the problem persists, please report it in the Airfield Lights Toolkit support forum." & vbCrLf & vbCrLf & "Description of problem: " & vbCrLf & vbCrLf
    Private sCorrupt As String = "The update control file on the Airfield Lights Toolkit server appears to be corrupt.  If this situation persists, please post a notice in the fsDeveloper support forum."
    ''' <summary>
    ''' Fields of the control file, split on "|": the version in element 0, the archive location in
    ''' element 1, and any further elements appended to the offer message.
    ''' </summary>
    Private data As String() = {"", "", ""}
    Private sZipName As String
    Private sZipSave As String
    Private urlUpdate As Uri
    Private sRemotePath As String = "http://updates.example/EVMEREX"
    Private sURL As String
    Private sMsg_NoConnection As String = "Unable to establish communication with the Airfield Lights Toolkit server."
    ''' <summary>
    ''' Set only when the control-file request fails with ConnectFailure, so that NoConnection
    ''' offers to turn off update checking.
    ''' </summary>
    Private bNoConnect As Boolean = False
    ''' <summary>
    ''' Countdown of remaining download attempts; a value below zero means no further attempt is
    ''' made and the form closes.
    ''' </summary>
    Private nReTrys As Integer = -1

    Friend Sub Start(ByVal bConfirm As Boolean)
        ' The flag is Shared, so the new form created below reads the value set here.
        bConfirmNoUpdate = bConfirm
        If frmAutoUpdate IsNot Nothing Then frmAutoUpdate.Close()
        frmAutoUpdate = New CheckForUpdate
        frmAutoUpdate.Show()
    End Sub

    Private Sub CheckUpdates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "Airfield Lights Toolkit"
        ' The check is started from a timer callback rather than from Load itself, so Load returns
        ' before any network work begins.
        MakeTimer(tmrUpdate, 10, AddressOf GoCheck)
    End Sub

    Private Shared bConfirmNoUpdate As Boolean = False
    Private Shared tmrUpdate As Timer = Nothing
    Private Shared wc As WebClient = Nothing

    Private Sub GoCheck(ByVal sender As Object, ByVal e As EventArgs)
        ' The shared timer is cleared first so it can be reused for the timeout that
        ' GetControlFile starts.
        ClearTimer(tmrUpdate)
        GetControlFile()
    End Sub

    Private Sub GetControlFile()
        Try
            bNoConnect = False
            nReTrys = MAX_RETRYS
            wc = New System.Net.WebClient
            ' NoCacheNoStore forces a fresh copy of the control file instead of a cached one.
            wc.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)
            Dim sFilespec As String = "Update.dat"
            AddHandler wc.DownloadStringCompleted, AddressOf CheckUpdateControlFile
            wc.DownloadStringAsync(New Uri(sRemotePath & "/" & sFilespec))
            ' If no reply arrives before this timer fires, Timeout cancels the request; a timely
            ' reply clears the timer in CheckUpdateControlFile.
            MakeTimer(tmrUpdate, 3000, AddressOf Timeout)
        Catch ex As System.Net.WebException
            ' A connect failure leads to the offer to disable checking; any other exception is
            ' reported only when the caller asked for confirmation.
            If ex.Status = Net.WebExceptionStatus.ConnectFailure Then
                bNoConnect = True
                NoConnection(Nothing, Nothing)
            Else
                If bConfirmNoUpdate Then
                    MsgBox(sMsg_NoConnection & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                    Me.Close()
                End If
            End If
        End Try
    End Sub

    Private Sub NoConnection(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        If Common.bNoCheckForUpdate Then
            MsgBox(sMsg_NoConnection)
        Else
            ' GetControlFile calls this with e as Nothing and bNoConnect set, so that call takes
            ' this branch and never reads e.Error below.
            If bNoConnect Then
                Common.bNoCheckForUpdate = (MsgBox("Your computer system does not currently have Internet access or otherwise is unable to access the Airfield Lights Toolkit server.  Do you wish automatic update checking to be turned off?  (It can be reinstated at any time by setting the ""No Check For Updates"" item in the EVMEREX.ini file to ""False"".", MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
            Else
                MsgBox(sMsg_NoConnection & vbCrLf & vbCrLf & e.Error.ToString & vbCrLf & vbCrLf & "  Please try again later.")
            End If
        End If
        Me.Close()
    End Sub

    Private Sub Timeout(ByVal sender As Object, ByVal e As EventArgs)
        ClearTimer(tmrUpdate)
        ' Cancelling raises DownloadStringCompleted with Cancelled set, which
        ' CheckUpdateControlFile passes through without an error message.
        wc.CancelAsync()
        MsgBox("The server did not respond.  If this situation persists, please post a notice in the fsDeveloper support forum.", MsgBoxStyle.OkOnly)
        Me.Close()
    End Sub

    Private Sub CheckUpdateControlFile(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        Dim d As MsgBoxResult
        Dim sMsg As String = ""
        ' A reply arrived, so the pending timeout must not fire.
        ClearTimer(tmrUpdate)
        Me.WindowState = FormWindowState.Minimized
        Try
            If Not e.Cancelled And e.Error Is Nothing Then
                data = Split(e.Result, "|")
                Dim x As Integer
                ' Needs at least two fields with non-blank version and location; for example, a
                ' file holding only "1.0.01" has upper bound 0 and is reported as corrupt.
                If data.GetUpperBound(0) >= 1 AndAlso Not data(0).Trim = "" AndAlso Not data(1).Trim = "" Then
                    ' Ordinal string comparison against the built-in version: "1.0.01" sorts after
                    ' "1.0.00" and triggers the offer, while an equal "1.0.00" gives 0 and counts
                    ' as up to date.
                    If String.Compare(data(0), "1.0.00", StringComparison.OrdinalIgnoreCase) > 0 Then
                        d = 0
                        sURL = data(1).Trim
                        ' data(1) contains the download url of the file
                        If sURL.EndsWith(".zip") AndAlso data(0).IndexOfAny(Path.GetInvalidFileNameChars()) < 0 Then
                            x = sURL.LastIndexOf("/")
                            sZipName = "evmerex_v" & data(0) & ".zip"
                            sZipSave = Application.StartupPath & "\" & sZipName
                            ' A relative location is resolved against the server path:
                            ' "files/pkg.zip" becomes sRemotePath & "/files/pkg.zip".
                            If Not sURL.StartsWith("http://", StringComparison.OrdinalIgnoreCase) AndAlso Not sURL.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                                sURL = sRemotePath & "/" & sURL
                            End If
                            urlUpdate = New Uri(sURL)
                            Beep()
                            ' If the archive for this version is already saved, installation is
                            ' offered instead of a new download.
                            If Not FileExists(sZipSave, False) Then
                                Dim sMsgDownload As String = "Airfield Lights Toolkit Version " & data(0) & " is available. "
                                For x = 2 To data.GetUpperBound(0)
                                    sMsgDownload &= data(x)
                                Next
                                d = MsgBox(sMsgDownload & vbCrLf & vbCrLf & "Do you wish to download it?", MsgBoxStyle.YesNo)
                                If d = MsgBoxResult.Yes Then
                                    ' This progress box stays open until DownloadComplete closes
                                    ' it.
                                    MessageBox_NonModal.MsgBox_NonModal("Downloading " & sZipName, 0, -1, True)
                                    ' The same WebClient that fetched the control file is reused,
                                    ' with the completion handler attached before the download
                                    ' starts.
                                    AddHandler wc.DownloadFileCompleted, AddressOf DownloadComplete
                                    wc.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)
                                    wc.DownloadFileAsync(urlUpdate, sZipSave)
                                End If
                            Else
                                d = MsgBox("You have previously downloaded the latest version of Airfield Lights Toolkit, but have not yet installed it.  Would you like to install it now?", MsgBoxStyle.YesNo)
                                If d = MsgBoxResult.Yes Then
                                    MsgBox(sInstructions & "Airfield Lights Toolkit will now close.")
                                    End
                                End If
                            End If
                        Else
                            sMsg = sCorrupt
                        End If
                        ' Reached only without an error, when the user declined either the
                        ' download or the install.
                        If sMsg = "" And d = MsgBoxResult.No Then
                            If MsgBox("Do you wish to continue checking for updates at start-up?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                Common.bNoCheckForUpdate = True
                            End If
                        End If
                    Else
                        If bConfirmNoUpdate Then
                            MsgBox("The most recent release of Airfield Lights Toolkit is installed")
                        End If
                    End If
                Else
                    sMsg = sCorrupt
                End If
            ElseIf Not e.Cancelled AndAlso bConfirmNoUpdate Then
                sMsg = sMsg_NoConnection & vbCrLf & vbCrLf & e.Error.Message
            End If
        Catch ex As System.Net.WebException
            sMsg = "Unable to access update control file on the Airfield Lights Toolkit server." & vbCrLf & vbCrLf & ex.Message
        Finally
            ' On any reported problem, the partly saved archive is deleted.
            If sMsg <> "" Then
                MsgBox(sMsg, MsgBoxStyle.Critical)
                DeleteFile(sZipSave)
            End If
            Me.Close()
        End Try
    End Sub

    Private Sub DownloadComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' Closes the progress box opened before the download.
        MessageBox_NonModal.CloseMsgBox()
        If e.Cancelled Then
            MsgBox("Download cancelled")
            ' A cancelled download is never retried.
            nReTrys = -1
        Else
            ' Each finished attempt uses up one try: 2 becomes 1, then 0, then -1 on the third
            ' attempt, which stops the retries.
            nReTrys -= 1
            If e.Error IsNot Nothing Then
                MsgBox(sProblem & vbCrLf & vbCrLf & e.Error.ToString, MsgBoxStyle.Critical)
                DeleteFile(sZipSave)
            Else
                ' A file that does not pass the zip check is deleted and fetched again while tries
                ' remain; the message appears only after the last attempt.
                If Not IsZip(sZipSave, True, False) Then
                    If nReTrys < 0 Then
                        MsgBox("Airfield Lights Toolkit is having difficulty downloading the update.  It has made " & (MAX_RETRYS + 1).ToString & " unsuccessful attempts.  Please try again later or download manually from """ & urlUpdate.ToString & """.")
                    End If
                    DeleteFile(sZipSave)
                Else
                    ' Success ends the retry loop so the form closes below.
                    nReTrys = -1
                    If MsgBox("The new archive file """ & sZipName & """ has been placed in your Airfield Lights Toolkit folder.  " & sInstructions & "Do you wish to close Airfield Lights Toolkit and install the new version now?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        MsgBox(sInstructions & "Airfield Lights Toolkit will now close.")
                        End
                    End If
                End If
            End If
        End If

        ' A retry uses a fresh WebClient with its own handler and cache policy, since the previous
        ' client is disposed first.
        If nReTrys >= 0 Then
            If wc IsNot Nothing Then wc.Dispose()
            wc = New System.Net.WebClient
            AddHandler wc.DownloadFileCompleted, AddressOf DownloadComplete
            wc.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)
            wc.DownloadFileAsync(urlUpdate, sZipSave)
        Else
            Me.Close()
        End If
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The WebClient is Shared, so closing any instance disposes the client that all instances
        ' use.
        If wc IsNot Nothing Then wc.Dispose()
        If Not frmAutoUpdate Is Nothing Then
            frmAutoUpdate.Dispose()
            frmAutoUpdate = Nothing
        End If
    End Sub
End Class
End Namespace
