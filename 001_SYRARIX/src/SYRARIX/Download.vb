Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Cache

Namespace SYRARIX
Module Download
  '-------------------------------------------------------------------------------------------------------------------------------------------------------
  'Perform Download
  '-------------------------------------------------------------------------------------------------------------------------------------------------------
  Private sURL As String
  Private sPath_Save As String
  Private pFinish As AfterDownload

  Private sMsg_Link As String
  Private sPB As String
  Private bIsZip As Boolean
  Private sServer As String
  Private sMsg_NoConnection As String
  Private bAsk As Boolean = False      'Use Yes/No/Problem box instead of OK

  Private bNoConnect As Boolean = False
  Private nReTrys As Integer = -1

  Private Const MAX_RETRYS As Integer = 2                             'Maximum number of attempts if problems during downloading
  Private Const TIMEOUT As Integer = 15000

  Friend bDevelopmentUpdates As Boolean = True
  Friend bGenReleaseUpdates As Boolean = True
  Friend tmrDownload As Timer = Nothing

  Friend Function IsDownloadReady() As Boolean
    Return (tmrDownload Is Nothing)
  End Function

  Friend Delegate Sub AfterDownload(sPath As String)

  Friend Function DownloadFile(sURL_ As String, sPath_Save_ As String, ByRef pFinish_ As AfterDownload, sPB_ As String, _
                sServer_ As String) As Boolean
    sURL = sURL_
    sPath_Save = sPath_Save_
    ' The download is treated as an archive when the save path ends in .zip, whatever its case,
    ' and DownloadComplete then validates the saved file and retries if validation fails.
    bIsZip = sPath_Save.EndsWith(".zip", StringComparison.OrdinalIgnoreCase)
    pFinish = pFinish_
    sMsg_Link = sMsg_Link
    sPB = sPB_
    sServer = sServer_

    If sServer = "" Then sServer = "Airfield Lights Toolbox"

    Dim sMsg As String

    Dim n As Integer                                                       'Starting position of the server name

    If sURL.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then         'For http://
      n = 7
    Else
      n = 0
    End If
    ' Appending "/" lets a URL with no path still yield its host. With the 7-character prefix and
    ' a 3-character host, IndexOf finds the slash at 3 in the remainder, so the first 3+7=10
    ' characters (scheme plus host) go into the message.
    sMsg_NoConnection = "Unable to establish communication with " & sServer & " server " & _
      sURL.Substring(0, (sURL & "/").Substring(n).IndexOf("/") + n) & "."

    ' The Yes/No box is offered only on a manual check while start-up checking is enabled.
    bAsk = (Not bStartup And bUpdateOnStartup)
    If bAsk Then sMsg_NoConnection &= "  Do you wish to continue checking for updates at start-up?"

    Try
      bNoConnect = False
      ' Each call starts with a budget of MAX_RETRYS further attempts, which DownloadComplete
      ' counts down.
      nReTrys = MAX_RETRYS

      sMsg = "*"
      DownloadFileAsync()

      '----------------------------------------------------------------
      'Waiting on completion of the download
      '----------------------------------------------------------------
      If sPB <> "" Then ProgressBar.NewProgressBar_2(1, "Downloading " & sPB, "DownloadFile", ProgressBarStyle.Marquee, False)
      ' An empty message here means only that the download was started without an exception, not
      ' that it finished. The result arrives later through pFinish.
      sMsg = ""

    Catch ex As WebException
      sMsg = "*"
      If ex.Status = WebExceptionStatus.ConnectFailure Then
        ' On a connect failure with no progress bar text, sMsg stays "*", so the failure is
        ' silent.
        If sPB <> "" Then sMsg = sMsg_NoConnection
      ElseIf sPB <> "" Then
        sMsg = sMsg_NoConnection & vbCrLf & vbCrLf & "Description of Problem: " & ex.Message
      End If

      If sMsg <> "*" Then
        If bAsk Then
          If MsgBox(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = MsgBoxResult.No Then
            bGenReleaseUpdates = False
            bDevelopmentUpdates = False
          End If
        Else
          MsgBox(sMsg)
        End If
      End If
    End Try
    ' True means the asynchronous download is running. Callers must still wait for pFinish to
    ' learn whether it succeeded.
    Return sMsg = ""
  End Function

  ''' <summary>
  ''' Raised by tmrDownload when an attempt runs past TIMEOUT. It reports no response and hands
  ''' pFinish an empty path.
  ''' </summary>
  Private Sub TimedOut(sender As Object, e As System.EventArgs)
    Utilities.ClearTimer(tmrDownload)
    wc.CancelAsync()
    If sPB <> "" Then ProgressBar.CloseProgressBar_2()
    MsgBox("The " & sServer & " server did not respond. " & sMsg_Link)
    pFinish.Invoke("")
  End Sub

  ''' <summary>
  ''' Runs when each WebClient attempt ends. It either starts another attempt or closes the progress
  ''' bar, reports any problem and calls pFinish once.
  ''' </summary>
  Private Sub DownloadComplete(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
    If tmrDownload IsNot Nothing Then tmrDownload.Stop()

    Dim sMsg As String
    If e.Cancelled Then
      sMsg = "Download cancelled"
      ' A cancellation ends retrying at once.
      nReTrys = -1
    Else
      ' Starting from MAX_RETRYS = 2, the counter reaches 1, 0 and then -1 on the third completed
      ' attempt. So three invalid archives in a row produce the failure message, matching
      ' MAX_RETRYS + 1.
      nReTrys -= 1
      sMsg = "*"
      If e.Error IsNot Nothing Then     '--*----------------------------------------------------------------------------------------------------------------------- Problem
        sMsg = sMsg_NoConnection & vbCrLf & vbCrLf & "  Description of problem: " & vbCrLf & vbCrLf & e.Error.ToString
        ' A transport error is not retried, unlike an invalid archive.
        nReTrys = -1
      ElseIf bIsZip AndAlso Not IsZip(sPath_Save, True, False) Then
        If nReTrys < 0 Then
          sMsg = "Difficulties have been encountered downloading the file." & _
                 "  " & (MAX_RETRYS + 1).ToString & " unsuccessful attempts have been made.  Please try again later."
        End If
      Else                            'Success
        nReTrys = -1
        sMsg = ""
      End If
    End If

    ' Any failed or partial file is removed before a retry or a report, so the next attempt and
    ' the caller never see it.
    If sMsg <> "" Then DeleteFile(sPath_Save, False)

    ' Retrying or finishing happens only while tmrDownload is still set.
    If tmrDownload IsNot Nothing Then
      If nReTrys >= 0 Then          '--*---------------------------------------------------------------------------------------------------------------------- Try again
        DownloadFileAsync()
      Else                          '--*----------------------------------------------------------------------------- No Problems after success or MAX_RETRYS
        If sPB <> "" Then ProgressBar.CloseProgressBar_2()
        If sMsg <> "" Then
          ' Clearing the path makes pFinish receive an empty string, which callers treat as
          ' failure.
          sPath_Save = ""
          If bAsk Then
            If MsgBox(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = MsgBoxResult.No Then
              bGenReleaseUpdates = False
              bDevelopmentUpdates = False
            End If
          Else
            MsgBox(sMsg)
          End If
        End If
        Utilities.ClearTimer(tmrDownload)
        pFinish.Invoke(sPath_Save)
      End If
    End If
  End Sub

  Private wc As WebClient = Nothing
  ''' <summary>
  ''' Starts one attempt. It arms the timeout timer and replaces the WebClient, so each attempt gets
  ''' a fresh client with its own completion handler.
  ''' </summary>
  Private Sub DownloadFileAsync()
    ServicePointManager.Expect100Continue = True
    ' Adds TLS 1.2 and removes SSL 3 and TLS 1.0 from the process-wide protocol set. This affects
    ' every later request in the process, not just this one.
    ServicePointManager.SecurityProtocol = (ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12) And _
      Not (SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls)
    If tmrDownload Is Nothing Then Utilities.MakeTimer(tmrDownload, TIMEOUT, AddressOf TimedOut)
    tmrDownload.Start()

    ' The client from the previous attempt is disposed before a new one is built for a retry.
    If wc IsNot Nothing Then wc.Dispose()
    wc = New WebClient
    AddHandler wc.DownloadFileCompleted, AddressOf DownloadComplete
    ' Caching is bypassed so that a retry fetches a fresh copy from the server instead of a cached
    ' bad one.
    wc.CachePolicy = New RequestCachePolicy(RequestCacheLevel.NoCacheNoStore)
    wc.DownloadFileAsync(New Uri(sURL), sPath_Save)
  End Sub

  '-------------------------------------------------------------------------------------------------------------------------------------------------------
  'Automatic checking and downloading
  '-------------------------------------------------------------------------------------------------------------------------------------------------------
  Private sInstructions As String =
    "To install the update, unzip the archive (.zip) file into your Airfield Lights Toolbox folder.  "
  Private sProblem As String =
    "There was a problem running the Auto Update. Please try again later.  If the problem persists, please report " & _
    "it in the Airfield Lights Toolbox support forum."
  Private sCorrupt As String =
    "The update control file on the Airfield Lights Toolbox server appears to be corrupt.  If this situation persists, " & _
    "please post a notice in the fsDeveloper support forum."

  Private sRemotePath As String = "http://updates.example/Applications/EVMEREX"
  ''' <summary>
  ''' The control file is saved next to the executable and deleted after Downloaded_Control reads
  ''' it.
  ''' </summary>
  Private sPath_Control As String = Application.StartupPath & "\UpdateControl.txt"

  ''' <summary>
  ''' The progress bar label for a manual check. An empty value suppresses the progress bar and the
  ''' "up to date" and difficulty messages.
  ''' </summary>
  Private sConfirm As String

  Private sZipName As String
  Private sZipSave As String
  Private bStartup As Boolean
  Private bUpdateOnStartup As Boolean

  Private bGeneral As Boolean
  Private bDevelopment As Boolean

  '----------------------------------------------------------------------------------------------------------------
  'Main
  Friend Sub CheckForUpdate(bStartup_ As Boolean, bConfirm As Boolean, bGeneral_ As Boolean, bDevelopment_ As Boolean)

    '----------------------------------------------------------------
    'Parameters
    bStartup = bStartup_
    bGeneral = bGeneral_
    bDevelopment = bDevelopment_
    ' Start-up checking counts as enabled if either release kind is still enabled.
    bUpdateOnStartup = bGenReleaseUpdates Or bDevelopmentUpdates

    If bConfirm Then sConfirm = "EVMEREXUpdate" Else sConfirm = ""

    ' Starts the control file download. Everything after it happens in Downloaded_Control once the
    ' download completes.
    DownloadFile(sRemotePath & "/Control.txt", sPath_Control, AddressOf Downloaded_Control, sConfirm, "")
  End Sub
  '----------------------------------------------------------------
  'Downloaded Control file
  Private Sub Downloaded_Control(sPath As String)
    Dim sRelease As String = ""

    Dim nLine As Integer
    Dim nEqualPos As Integer
    Dim nResult As Integer
    Dim sFile As New List(Of String)
    Dim sMsg As String = ""

    ' An empty path is how DownloadFile reports failure, and the user has already been told.
    If sPath = "" Then Exit Sub                                                                             'Download failed

    If ReadTextFile_List(sPath_Control, sFile) > 0 Then
      nResult = 0

      If bGeneral Then
        ' The search runs from the bottom, so the last matching line wins. If no line matches, the
        ' For loop leaves nLine at -1, which the check below relies on.
        For nLine = sFile.Count - 1 To 0 Step -1
          If sFile(nLine).StartsWith("Archive", StringComparison.OrdinalIgnoreCase) Then
            nEqualPos = sFile(nLine).IndexOf("=")
            ' Appending a space keeps Substring valid when "=" is the last character. The value
            ' after "=" is trimmed.
            If nEqualPos > 0 Then sRelease = (sFile(nLine) & " ").Substring(nEqualPos + 1).Trim
            Exit For
          End If
        Next nLine

        If nLine >= 0 Then
          nResult = Download_Update(sRelease, "General")
        Else
          nResult = -2                                                                               'Control file is missing general release info
        End If
      End If

      ' The development release is looked up only when the general check found nothing pending or
      ' wrong.
      If nResult = 0 And bDevelopment Then
        For nLine = sFile.Count - 1 To 0 Step -1
          If sFile(nLine).StartsWith("Development Release", StringComparison.OrdinalIgnoreCase) Then
            nEqualPos = sFile(nLine).IndexOf("=")
            If nEqualPos > 0 Then sRelease = (sFile(nLine) & " ").Substring(nEqualPos + 1).Trim
            Exit For
          End If
        Next nLine

        If nLine >= 0 Then
          nResult = Download_Update(sRelease, "Development")
        Else
          nResult = -2                                                                               'Control file is missing development info
        End If
      End If

      ' A failed update step during a start-up check gives the user the chance to turn off future
      ' start-up checks.
      If nResult = -1 AndAlso bStartup AndAlso bUpdateOnStartup Then              'Problem accessing update file; ask user if wishes to disable auto updates at start-up
        If MsgBox("Do you wish to continue checking for updates at start-up?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
          bGenReleaseUpdates = False
          bDevelopmentUpdates = False
        End If
      End If

      If nResult = 0 Then
        If sConfirm <> "" Then sMsg = "Airfield Lights Toolbox is up to date"
      ElseIf nResult = -2 Then
        sMsg = sCorrupt
      End If
    ElseIf sConfirm <> "" Then
      sMsg = "Airfield Lights Toolbox is having difficulty downloading the update control file.  Please try again later."
    End If

    If sConfirm <> "" And sMsg <> "" Then MsgBox(sMsg)
    ' The control file is always removed once it has been handled.
    DeleteFile(sPath_Control, False)
  End Sub

  ''' <summary>
  ''' Parses a "Downloads/&lt;name&gt;.ext" entry, compares its version with the fixed string below
  ''' and offers the download. It returns one of the codes described in Downloaded_Control.
  ''' </summary>
  Private Function Download_Update(sRelease As String, sType As String) As Integer
    Dim sMsg As String
    Dim s As String = ""
    Dim n As Integer
    Dim nResult As Integer


    If sRelease.StartsWith("Downloads/", StringComparison.OrdinalIgnoreCase) Or _
      sRelease.StartsWith("Downloads\", StringComparison.OrdinalIgnoreCase) Then
      ' Drops the 10-character "Downloads/" prefix and a 4-character extension, so "Downloads/Pack
      ' 512(b).zip" gives "Pack 512(b)".
      sZipName = sRelease.Substring(10, sRelease.Length - (10 + 4))              'AFL 431(a)

      n = (sZipName & "(").IndexOf("(") - 1
      ' Walks left from just before "(" (or from the last character if there is none) over digits
      ' and dots. For "Pack 512(b)" it starts at 7 and stops at the space at 4.
      Do While (n > 0) AndAlso (IsNumeric(sZipName(n)) Or sZipName(n) = ".")
        n -= 1
      Loop
      If n <= sZipName.Length - 2 Then s = sZipName.Substring(n + 1) Else s = sRelease
      If s.Length = 3 Then
        ' A 3-character version gets one dot after its first digit. A longer one gets dots after
        ' the first two digits, so "512(b)" becomes "5.1.2(b)".
        s = s.Substring(0, 1) & "." & s.Substring(1, 2)
      ElseIf s.Length > 3 Then
        s = s.Substring(0, 1) & "." & s.Substring(1, 1) & "." & s.Substring(2)
      End If

      ' The comparison is ordinal, character by character, so "newer" means sorting after the
      ' fixed string.
      If String.Compare(s, "4.3.04(g)", StringComparison.OrdinalIgnoreCase) > 0 Then                    'Check for newer release
        sZipSave = Application.StartupPath & "\" & sZipName & ".zip"
        nResult = -1
        sMsg = sType & " Release " & s

        ' The zip name comes from the server's file. This keeps the save path inside the program
        ' folder and rejects names that resolve elsewhere.
        If Not IsInsideFolder(Application.StartupPath, sZipSave) Then
          MsgBox(sCorrupt)
          nResult = -2
        ElseIf Not FileExists(sZipSave) Then
          If MsgBox(sMsg & " is available." & vbCrLf & vbCrLf & "Do you wish to download it?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            If DownloadFile(sRemotePath & "/" & Replace(sRelease, "\", "/"), sZipSave, AddressOf Downloaded_Update, sConfirm, "") _
              Then
                nResult = 1
              Else
                nResult = -1
              End If
          End If
        ElseIf sConfirm <> "" Then
          If MsgBox("You have previously downloaded " & sMsg & " which is the latest release, but have not yet installed it." & _
                   " Do you wish to close Airfield Lights Toolbox and install it now?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            MsgBox(sInstructions & vbCrLf & vbCrLf & "Airfield Lights Toolbox will now close.")
            End
          Else
            nResult = -1
          End If
        Else                          'Prior release not installed and checking preformed by start-up - do not prompt to check again.
          nResult = 1
        End If
      Else
        nResult = 0                               'No new release available
      End If
    ElseIf sRelease <> "" Then
      MsgBox(sCorrupt)             'Downloads first entry not present
      nResult = -2
    Else
      nResult = 0
    End If
    Return nResult
  End Function

  ''' <summary>
  ''' Normalises both paths and adds a trailing separator to the folder, so a sibling folder whose
  ''' name merely begins with the same text does not match. Paths that fail to resolve count as
  ''' outside.
  ''' </summary>
  Private Function IsInsideFolder(sFolder As String, sFile As String) As Boolean
    Dim sBase As String
    Dim sFull As String
    Try
      sBase = Path.GetFullPath(sFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
      sFull = Path.GetFullPath(sFile)
    Catch ex As Exception
      Return False
    End Try
    Return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
  End Function

  '----------------------------------------------------------------
  'Downloaded the requested Zip file
  Private Sub Downloaded_Update(sPath As String)
    If sPath <> "" AndAlso _
      MsgBox("The archive file """ & sZipName & """ has been placed in your Airfield Lights Toolbox folder." & _
             "  Do you wish to close Airfield Lights Toolbox and install the new version now?", _
         MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
      MsgBox(sInstructions & vbCrLf & vbCrLf & "Airfield Lights Toolbox will now close.")
      End
    End If
  End Sub

End Module
End Namespace
