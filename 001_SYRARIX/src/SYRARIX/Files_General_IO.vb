' Provides the file and folder helpers for a Windows Forms program: common dialogs to pick files,
' folders and save targets; dialog filter strings built from a template name and an extension;
' path splitting; and copy, move, delete, rename and backup wrappers over My.Computer.FileSystem.
' The template constants serve both as filter patterns and as conventional file-name prefixes.
' MakeFileFilter feeds both the open and save dialogs, and GetFileForSave can pass the chosen name
' through a CheckSaveFileName callback before ParseFilePath writes the chosen folder back to the
' caller's remembered directory. The one piece of shared state is fBackupFiles, which adds a
' backup filter to the dialogs and decides what BackupFile does. Many operations report errors
' through ExMessage and return 1 for done, 0 for nothing to act on and -1 for an exception.
Imports System.IO

Namespace SYRARIX
Module Files_General_IO

#Region "File Selection/Saving"

    'Function names can be:
    'Aircraft
    'Airports
    'Flightplans
    'MDLs
    'Xmls
    'Options
    'Actions
    Friend Const TEMPLATE_ALL As String = ""
    ''' <summary>
    ''' Each template value is used as a file-name prefix: MakeFileFilter builds patterns such as
    ''' "Aircraft*.txt" from it, GetFileForSave proposes "Aircraft_" as the default name, and
    ''' CheckSaveFileName_Standard tests chosen names against it.
    ''' </summary>
    Friend Const TEMPLATE_AIRCRAFT As String = "Aircraft"
    Friend Const TEMPLATE_AIRPORTS As String = "Airports"
    Friend Const TEMPLATE_FLIGHTPLANS As String = "Flightplans"
    Friend Const TEMPLATE_CFG As String = "AIFPCfg"
    Friend Const TEMPLATE_TRAFFIC As String = "Traffic"
    Friend Const TEMPLATE_MDL As String = "MDLs"
    Friend Const TEMPLATE_APFILEs As String = "APs"
    Friend Const TEMPLATE_UTLIVE As String = "UTLive"
    ''' <summary>
    ''' Module-wide backup mode. A positive value makes BackupFile copy files to ".bak" and makes
    ''' MakeFileFilter offer a backup-file filter. A negative value makes the one-argument
    ''' BackupFile send the file to the recycle bin instead. Zero does neither.
    ''' </summary>
    Friend fBackupFiles As Int32 = 0

    ''' <summary>
    ''' GetFileForSave calls this after the dialog closes. The callback may return a changed path,
    ''' or "" to abandon the save.
    ''' </summary>
    Public Delegate Function CheckSaveFileName(ByVal sFile As String) As String
    Public Delegate Function ProcessQualify_Dir(ByRef sPath As String) As Int32
    Public Delegate Function ProcessQualify_File(ByRef sPath As String) As Int32

    ''' <summary>
    ''' Returns the chosen full path, or "" on cancel or error. When bUpdate is set, the caller's
    ''' sInitialDirectory is replaced with the chosen file's folder, so the next dialog opens there.
    ''' </summary>
    Friend Function GetFileToOpen(ByRef sInitialDirectory As String, ByVal bUpdate As Boolean, ByVal sTemplate As String, ByVal sType As String, ByRef sTitle As String) As String
    Dim hOpen As OpenFileDialog = New OpenFileDialog
    Dim sReply As String = ""

        Try
            ' A folder that does not exist is not applied, and the dialog falls back to its own
            ' default location.
            If FolderExists(sInitialDirectory) Then hOpen.InitialDirectory = sInitialDirectory
            ' Errors from building the filter or showing the dialog are reported by this inner
            ' handler. Only errors raised before it reach the outer access-privilege message.
            Try
                ' MakeFileFilter expects the extension without its dot, so ".txt" becomes "txt".
                If sType.StartsWith(".") Then sType = sType.Substring(1)
                hOpen.Filter = MakeFileFilter(sTemplate, sType)
                If sTitle <> "" Then hOpen.Title = sTitle

                If hOpen.ShowDialog() = DialogResult.OK Then
                    sReply = hOpen.FileName
                    If bUpdate Then ParseFilePath(sReply, sInitialDirectory)
                Else : sReply = ""
                End If

            Catch ex As Exception
                ExMessage("Unable to open selected file.", "", ex.Message)
            End Try

        Catch ex As Exception
            MsgBox("Your access privileges do not include """ & sInitialDirectory & """. If you are not the Administrator, try running as Administrator.")
        End Try

        hOpen.Dispose()
        Return sReply
    End Function

    ''' <summary>
    ''' Unlike the template overload, this one takes a ready-made filter string and can mirror the
    ''' result into a TextBox. On OK, both the box and the caller's sInitialDir are updated. On
    ''' cancel, the box's current text is returned unchanged, so callers keep their previous value.
    ''' </summary>
    Friend Function GetFileToOpen(ByRef tbPath As System.Windows.Forms.TextBox, ByRef sInitialDir As String, ByVal sFilter As String, _
                                  ByVal bCheckExists As Boolean, ByRef sTitle As String) As String
    Dim fd As OpenFileDialog = New OpenFileDialog
    Dim sPath As String

        fd.InitialDirectory = sInitialDir
        fd.Filter = sFilter
        fd.CheckFileExists = bCheckExists
        If sTitle <> "" Then fd.Title = sTitle
        If (fd.ShowDialog() = DialogResult.OK) Then
            sPath = fd.FileName
            If sPath <> "" Then
                ParseFilePath(sPath, sInitialDir)
                If Not (tbPath Is Nothing) Then tbPath.Text = sPath
            Else
                sPath = ""
            End If
        Else
            ' Without a TextBox, a cancelled dialog yields "".
            If Not (tbPath Is Nothing) Then sPath = tbPath.Text _
            Else sPath = ""
        End If
        fd.Dispose()
        Return sPath
    End Function

    ''' <summary>
    ''' Builds an OpenFileDialog or SaveFileDialog filter of "label|pattern" pairs. Three fixed
    ''' templates get fixed filters. A type starting with "*" gets combined source-file entries.
    ''' "cfg" and "csv" get single entries. Any other type gets template-prefixed entries. Every
    ''' result ends with an "All files (*.*)|*.*" pair.
    ''' </summary>
    Friend Function MakeFileFilter(ByVal sTemplate As String, ByVal sType As String) As String
    Dim sExt, sFilter As String

        'Prepare filters
        sFilter = ""
        If sTemplate = TEMPLATE_MDL Then
            sFilter = "MDL/BGL Files (*.mdl;*.bgl)|*.mdl;*.bgl"
        ElseIf sTemplate = TEMPLATE_APFILEs Then
            sFilter = "XML/BGL Files (*.xml;*.bgl)|*.xml;*.bgl"
        ElseIf sTemplate = TEMPLATE_UTLIVE Then
            sFilter = "UTLive FP Files (*.xml)|*.xml"

        ElseIf sType.StartsWith("*") Then
            If sTemplate = "" Then 'Zip files only allowed with no template
                sFilter = "AIFP Source Files (Flightplans*.txtTraffic*.bgl; *.zip"
            ElseIf sTemplate = TEMPLATE_AIRCRAFT Then
                sFilter = "Aircraft/Traffic Files (Aircraft*.txt; *.bgl"
            Else : sFilter = "FP Text Files (Flightplans*.txt; *.zip"
            End If
            If sTemplate = TEMPLATE_AIRCRAFT Then
                sFilter &= ")|Aircraft*.txt;"
            Else : sFilter &= ")|Flightplans*.txt;"
            End If
            ' These tests look at the label text written so far. The patterns added after the "|"
            ' are therefore chosen by which extensions the label mentions.
            If Not sFilter.IndexOf("*.bgl") < 0 Then sFilter &= "Traffic*.bgl"
            If Not sFilter.IndexOf("*.zip") < 0 Then sFilter &= ";*.zip"
            If Not sFilter.IndexOf("*.xml") < 0 Then sFilter &= ";*.xml"

            sExt = sTemplate & "*.txt"
            sFilter &= "|" & sTemplate & " files (" & sExt & ")|" & sExt

            ' The label still decides the extra single-type entries appended after the template
            ' entry.
            If Not sFilter.IndexOf("*.bgl") < 0 Then
                sExt = "Traffic*.bgl"
                sFilter &= "|Traffic files (" & sExt & ")|" & sExt
            End If
            If Not sFilter.IndexOf("*.zip") < 0 Then
                sExt = "*.zip"
                sFilter &= "|Compressed files (" & sExt & ")|" & sExt
            End If

        ElseIf sType.Equals("cfg", StringComparison.OrdinalIgnoreCase) Then
            sFilter = "FS Config files (*.cfg)|*.cfg"
        ElseIf sType.Equals("csv", StringComparison.OrdinalIgnoreCase) Then
            sFilter = "CSV files (*.csv)|*.csv"

        ElseIf sType <> "" Then
            ' Example: template "Aircraft" with type "txt" gives "Aircraft files
            ' (Aircraft*.txt)|Aircraft*.txt", then "|All .txt files (*.txt)|*.txt", then the
            ' all-files pair. A backup pair for Aircraft*.bak is inserted between the first two
            ' when fBackupFiles > 0.
            sFilter = sTemplate & "*." & sType
            sFilter = sTemplate & " files (" & sFilter & ")|" & sFilter
            ' The backup-file filter is offered only while fBackupFiles is positive, and
            ' never for Traffic or UTLive.
            If fBackupFiles > 0 And Not (sTemplate = TEMPLATE_TRAFFIC Or sTemplate = TEMPLATE_UTLIVE) Then
                sFilter &= "|Backup files (" & sTemplate & "*.bak)|" & sTemplate & "*.bak"
            End If
            'Add all file types filter
            If Not sType.Equals("bgl", StringComparison.OrdinalIgnoreCase) Then _
             sFilter &= "|All ." & sType & " files (*." & sType & ")|*." & sType

        End If

        'Complete with *.*
        If sFilter <> "" Then sFilter &= "|"
        Return sFilter & "All files (*.*)|*.*"
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : CheckSaveFileName_Standard
    ' Purpose   : Ensures file to be saved has correct name (flightplan or other)
    '---------------------------------------------------------------------------------------
    Public Function CheckSaveFileName_Standard(ByVal sPath As String, ByVal sTemplate As String) As String
    Dim nResponse As Int32
    Dim sDirectory, sDescription, sFile As String

        sDirectory = "" : sFile = ""
        ' sFile starts as "" rather than Nothing, so ParseFilePath fills it with the name plus
        ' extension, e.g. "MyPlan.txt". The prefix test is case-insensitive.
        ParseFilePath(sPath, sDirectory, sFile)
        If Not sFile.StartsWith(sTemplate, StringComparison.OrdinalIgnoreCase) Then
            'Flightplans can be saved without the Flightplan_ code, but nothing else can
            If sTemplate = TEMPLATE_FLIGHTPLANS Then
                nResponse = MsgBox("Companion aircraft and airport files cannot be saved under this name.  Do you wish to save just the flight plan file?", MsgBoxStyle.YesNo)
                ' For flight plans, Yes to the first question means "keep the name" and is mapped
                ' to No, so nothing is prefixed. Answering No asks the prefix question, whose Yes,
                ' No or Cancel is then applied below.
                If nResponse = MsgBoxResult.No Then
                    nResponse = MsgBox("Prepend entered file name with """ & sTemplate & "_""?", MsgBoxStyle.YesNoCancel)
                ElseIf nResponse = MsgBoxResult.Yes Then : nResponse = MsgBoxResult.No
                End If

            Else
                If sTemplate = TEMPLATE_TRAFFIC Then
                    sDescription = "compiled traffic"
                Else : sDescription = sTemplate.Trim.ToLower & " text"
                End If
                nResponse = MsgBox("By convention, " & sDescription & " files have names begining with """ & sTemplate & """.  Do you wish this name to be prepended?", MsgBoxStyle.YesNoCancel)
            End If
            If nResponse = MsgBoxResult.Cancel Then sPath = ""
            If nResponse = MsgBoxResult.Yes Then
                If sDirectory <> "" Then sDirectory = sDirectory & "\"
                ' Example: "C:\x\MyPlan.txt" with template "Flightplans" becomes
                ' "C:\x\Flightplans_MyPlan.txt". A bare file name without a folder gets no leading
                ' backslash.
                sPath = sDirectory & sTemplate & "_" & sFile
            End If
        End If

        Return sPath
    End Function

    ''' <summary>
    ''' Returns the selected folder, or "" on cancel or error. The description is set only when
    ''' non-empty, so the dialog's default text is otherwise kept.
    ''' </summary>
    Friend Function BrowseFolders(ByRef sInitialDirectory As String, ByRef sDescription As String) As String
    Dim hBrowse As FolderBrowserDialog = New FolderBrowserDialog
    Dim sReply As String = ""

        If sDescription <> "" Then hBrowse.Description = sDescription
        Try
            hBrowse.SelectedPath = sInitialDirectory
            If hBrowse.ShowDialog() = DialogResult.OK Then sReply = hBrowse.SelectedPath
        Catch ex As Exception
            MsgBox("Your access privileges do not include """ & sInitialDirectory & """. If you are not the Administrator, try running as Administrator.")
        End Try
        hBrowse.Dispose()
        Return sReply
    End Function

    ''' <summary>
    ''' The check callback runs only for a non-empty reply. sInitialDirectory is updated only if a
    ''' path survives that callback, so a save cancelled inside the check leaves the remembered
    ''' folder unchanged. The leading dot is stripped from sType, and the change is also seen by the
    ''' caller.
    ''' </summary>
    Friend Function GetFileForSave(ByRef sInitialDirectory As String, ByVal bUpdate As Boolean, ByVal sInitialFile As String, ByVal sTemplate As String, ByRef sType As String, ByVal bOverwrite As Boolean, ByRef callForCheck As CheckSaveFileName, ByRef sTitle As String) As String
    Dim fd As SaveFileDialog = New SaveFileDialog
    Dim sReply As String = ""

        fd.InitialDirectory = sInitialDirectory
        fd.OverwritePrompt = bOverwrite
        ' Makes the dialog restore the process's current directory when it closes, so browsing
        ' does not change relative-path resolution for later file operations.
        fd.RestoreDirectory = True
        If sTitle <> "" Then fd.Title = sTitle
        If sType.StartsWith(".") Then sType = sType.Substring(1)
        If sType <> "" Then fd.DefaultExt = sType
        fd.Filter = MakeFileFilter(sTemplate, sType)
        If sInitialFile <> "" Then
            fd.FileName = sInitialFile
        Else : fd.FileName = sTemplate & "_"
        End If
        If fd.ShowDialog = DialogResult.OK Then sReply = fd.FileName
        fd.Dispose()
        If sReply <> "" AndAlso callForCheck IsNot Nothing Then sReply = callForCheck.Invoke(sReply)
        If bUpdate AndAlso sReply <> "" Then ParseFilePath(sReply, sInitialDirectory)
        Return sReply
    End Function

    ''' <summary>
    ''' A Nothing argument means that output is not wanted. Any other value, even "", is
    ''' overwritten. If sFileType is not requested, the extension is appended back onto sFileName.
    ''' For example, "C:\a\Plan.txt" gives sDirectory "C:\a" and sFileName "Plan.txt", or "Plan"
    ''' plus sFileType "txt" when both are passed.
    ''' </summary>
    Friend Sub ParseFilePath(ByRef sPath As String, ByRef sDirectory As String, Optional ByRef sFileName As String = Nothing, Optional ByRef sFileType As String = Nothing)
    Dim sFile, sType As String

        If sPath <> "" Then
            sType = System.IO.Path.GetExtension(sPath)
            If sType <> "" Then sType = sType.Substring(1)
            sFile = System.IO.Path.GetFileNameWithoutExtension(sPath)
            If Not (sFileName Is Nothing) Then sFileName = sFile
            If Not (sFileType Is Nothing) Then
                sFileType = sType
            ElseIf Not (sFileName Is Nothing) AndAlso sType <> "" Then
                sFileName = sFileName & "." & sType
            End If
            ' Path.GetDirectoryName returns Nothing for a root such as "C:\", so sDirectory can
            ' come back as Nothing.
            If Not (sDirectory Is Nothing) Then sDirectory = System.IO.Path.GetDirectoryName(sPath)

        Else
            If Not (sFileType Is Nothing) Then sFileType = ""
            If Not (sFileName Is Nothing) Then sFileName = ""
            If Not (sDirectory Is Nothing) Then sDirectory = ""
        End If
    End Sub

    ''' <summary>
    ''' Example: "C:\a\b.txt" gives "b.txt". A path ending in a backslash gives "".
    ''' </summary>
    Friend Function GetLastPathElement(ByRef sPath As String) As String
        If sPath <> "" Then
            Return System.IO.Path.GetFileName(sPath)
        Else : Return ""
        End If
    End Function

    ''' <summary>
    ''' Maps the Nothing that GetDirectoryName returns for a root path to "", so callers can compare
    ''' with "" safely.
    ''' </summary>
    Friend Function GetFileFolder(ByRef sPath As String) As String
    Dim sReply As String

        If sPath <> "" Then
            sReply = System.IO.Path.GetDirectoryName(sPath)
            If sReply Is Nothing Then sReply = ""
        Else : sReply = ""
        End If
        Return sReply
    End Function

    ''' <summary>
    ''' Returns the extension without its dot, e.g. "txt" for "C:\a\b.txt", and "" when there is
    ''' none.
    ''' </summary>
    Friend Function GetFileType(ByRef sPath As String) As String
    Dim sReply As String

        If sPath <> "" Then
            sReply = System.IO.Path.GetExtension(sPath)
            If sReply Is Nothing Then sReply = ""
            If sReply.StartsWith(".") Then sReply = sReply.Substring(1)
        Else : sReply = ""
        End If
        Return sReply
    End Function

    ''' <summary>
    ''' Strips a known prefix from the file name. Example: "C:\x\Flightplans_Delta.txt" with prefix
    ''' "Flightplans_" gives "Delta.txt" when bFileType is set, or "Delta" otherwise. If the name
    ''' lacks the prefix, the name without its extension is returned. An empty prefix returns "".
    ''' </summary>
    Friend Function UniquePartOfFilename(ByRef sPath As String, ByVal sStartsWith As String, ByVal bFileType As Boolean) As String
    Dim sFilename As String = ""
    Dim sType As String = ""
    Dim nPos As Int32

        If sStartsWith <> "" Then
            sFilename = GetLastPathElement(sPath)
            nPos = sFilename.LastIndexOf(".")
            If Not nPos < 0 Then
                ' nPos points at the dot, so sType keeps it, e.g. ".txt".
                If bFileType Then sType = sFilename.Substring(nPos)
                sFilename = sFilename.Substring(0, nPos)
            End If
            If sFilename.StartsWith(sStartsWith, StringComparison.OrdinalIgnoreCase) Then
                sFilename = sFilename.Substring(sStartsWith.Length) & sType
            End If
        End If
        Return sFilename
    End Function

    ''' <summary>
    ''' String-based counterpart of GetFileFolder that cuts at the last backslash, e.g. "C:\a\b.txt"
    ''' gives "C:\a". Without a backslash it cuts at the first colon, so "C:file.txt" gives "C", and
    ''' plain "file.txt" gives "".
    ''' </summary>
    Friend Function GetFolder(ByVal sPath As String) As String
    Dim nLocation As Int32

        'Remove trailing filename
        nLocation = sPath.LastIndexOf("\")
        If nLocation < 0 Then nLocation = sPath.IndexOf(":")
        If Not nLocation < 0 Then Return sPath.Substring(0, nLocation) Else Return ""
    End Function

    ''' <summary>
    ''' Any exception counts as locked, including denied access or a missing folder. File.OpenWrite
    ''' opens an existing file or creates a missing one, so a missing file in an existing folder
    ''' reports False.
    ''' </summary>
    Friend Function IsFileLocked(ByVal sPath As String) As Boolean
    Dim mStream As FileStream

        Try        'Attempt to open the text file for writing 
            mStream = File.OpenWrite(sPath)
            mStream.Close()
            IsFileLocked = False
        Catch ex As Exception        'If attempt to open fails, the file must be locked 
            IsFileLocked = True
        End Try
    End Function

    Friend Function DateTimeStamp(ByVal sPath As String) As Date
        Return System.IO.File.GetLastWriteTime(sPath)
    End Function

    ''' <summary>
    ''' Walks from the end so each removal shifts only characters already checked. Example: "a:b?c"
    ''' becomes "abc". The invalid file-name set includes both path separators, so those are removed
    ''' too.
    ''' </summary>
    Friend Function MakeValidFolderName(ByVal sName As String) As String
    Dim nAsc() As Char = System.IO.Path.GetInvalidFileNameChars

        For nPos As Int32 = sName.Length - 1 To 0 Step -1
            If nAsc.Contains(sName.Chars(nPos)) Then sName = sName.Substring(0, nPos) & sName.Substring(nPos + 1)
        Next
        Return sName
    End Function

    Friend Function FileExists(ByRef sPath As String) As Boolean
        Return FileExists(sPath, False)
    End Function

    ''' <summary>
    ''' An empty path returns False without any message. When bMsg is set, the user is told whether
    ''' the file is missing or could not be accessed, and exceptions never escape.
    ''' </summary>
    Friend Function FileExists(ByRef sPath As String, ByVal bMsg As Boolean) As Boolean
    Dim bReply As Boolean = False

        If sPath <> "" Then
            Try
                If My.Computer.FileSystem.FileExists(sPath) Then
                    bReply = True
                Else
                    If bMsg Then MsgBox("Can't find file """ & sPath & """")
                End If
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to access file", sPath, ex.Message)
            End Try
        End If
        Return bReply
    End Function

    Friend Function FolderExists(ByRef sFolder As String) As Boolean
        Return FolderExists(sFolder, False)
    End Function

    ''' <summary>
    ''' Mirrors FileExists for directories: an empty path gives False, and access errors are
    ''' swallowed unless bMsg asks for a message.
    ''' </summary>
    Friend Function FolderExists(ByRef sFolder As String, ByVal bMsg As Boolean) As Boolean
    Dim bReply As Boolean = False

        If sFolder <> "" Then
            Try
                If My.Computer.FileSystem.DirectoryExists(sFolder) Then
                    bReply = True
                Else
                    If bMsg Then MsgBox("Can't find folder """ & sFolder & """")
                End If
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to access folder", sFolder, ex.Message)
            End Try
        End If
        Return bReply
    End Function

    ''' <summary>
    ''' The prepended backslash shifts the search by one, so the index lands just after the last
    ''' backslash of sPath. "C:\a\b.txt" yields "b.txt", and a bare "b.txt" yields "b.txt" too. An
    ''' existing file of that name in the destination is overwritten.
    ''' </summary>
    Friend Sub MoveFile(ByVal sPath As String, ByVal sFolder_Dest As String, ByVal bMsg As Boolean)
        If FileExists(sPath) Then
            Try : My.Computer.FileSystem.MoveFile(sPath, sFolder_Dest & "\" & sPath.Substring(("\" & sPath).LastIndexOf("\")), True)
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to move file", sPath, ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Moves only top-level files matching one mask, defaulting to all. A missing source folder
    ''' does nothing, and each file's errors are handled by MoveFile.
    ''' </summary>
    Friend Sub MoveFiles(ByVal sFolder_Source As String, ByVal sFolder_Dest As String, ByVal sMask As String, ByVal bMsg As Boolean)
        If FolderExists(sFolder_Source) Then
            If sMask = "" Then sMask = "*.*"
            For Each sPath As String In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, {sMask})
                MoveFile(sPath, sFolder_Dest, bMsg)
            Next
        End If
    End Sub


    Friend Function CopyFile(ByVal sFile_Source As String, ByVal sFile_Dest As String) As Int32
        Return CopyFile(sFile_Source, sFile_Dest, False)
    End Function

    ''' <summary>
    ''' Returns 1 after copying with overwrite, 0 when the source is missing, and -1 after an
    ''' exception. The exception message is shown even when bMsg is False.
    ''' </summary>
    Friend Function CopyFile(ByVal sFile_Source As String, ByVal sFile_Dest As String, ByVal bMsg As Boolean) As Int32
    Dim n As Int32

        Try
            If FileExists(sFile_Source, False) Then : My.Computer.FileSystem.CopyFile(sFile_Source, sFile_Dest, True) : n = 1
            Else
                If bMsg Then MsgBox("File """ & sFile_Source & """ not found.")
                n = 0
            End If
        Catch ex As Exception
            ExMessage("Unable to copy files", sFile_Source, ex.Message)
            n = -1
        End Try
        Return n
    End Function

    Friend Function CopyFileToFolder(ByVal sFile_Source As String, ByVal sFolder_Dest As String, ByVal bMsg As Boolean) As Int32
    Dim sFile_Dest As String

        sFile_Dest = sFolder_Dest & "\" & System.IO.Path.GetFileName(sFile_Source)
        Return CopyFile(sFile_Source, sFile_Dest, bMsg)
    End Function

    ''' <summary>
    ''' Copies top-level files only, keeping each file's path relative to the source. Example:
    ''' "C:\src" with "C:\src\a.txt" and destination "D:\dst" gives "D:\dst\a.txt". The relative
    ''' part keeps its leading backslash only when sFolder_Source has no trailing one. The first
    ''' failure ends the loop with -1, and files already copied stay.
    ''' </summary>
    Friend Function CopyFiles(ByRef sFolder_Source As String, ByVal sFolder_Dest As String, ByVal bMsg As Boolean) As Int32

        Try
            If FolderExists(sFolder_Source, False) Then
                For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly)
                    My.Computer.FileSystem.CopyFile(sFile, sFolder_Dest & sFile.Substring(sFolder_Source.Length), True)
                    ' Lets the form repaint and handle input between files during long copies.
                    System.Windows.Forms.Application.DoEvents()
                Next
                Return 1
            Else : Return 0
            End If
        Catch ex As Exception
            ExMessage("Unable to copy files.", "", ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Same copy as CopyFiles, limited to one wildcard pattern defaulting to "*.*". Returns 0
    ''' without a message when the source folder is missing.
    ''' </summary>
    Friend Function CopyFiles_Wildcard(ByRef sFolder_Source As String, ByVal sFolder_Dest As String, ByVal sWildcards As String) As Int32

        If FolderExists(sFolder_Source) And FolderExists(sFolder_Source) Then
            Try
                If sWildcards = "" Then sWildcards = "*.*"
                For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, {sWildcards})
                    My.Computer.FileSystem.CopyFile(sFile, sFolder_Dest & sFile.Substring(sFolder_Source.Length), True)
                    System.Windows.Forms.Application.DoEvents()
                Next
                Return 1
            Catch ex As Exception
                ExMessage("Unable to copy files.", "", ex.Message)
                Return -1
            End Try
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Copies every listed file into the destination folder and keeps going after failures. It
    ''' returns the last path that was missing or failed, or "" when all succeeded.
    ''' </summary>
    Friend Function CopyFiles_List(ByRef listFiles As List(Of String), ByVal sFolder_Dest As String) As String
    Dim n As Int32

        Dim sReply = ""
        For n = 0 To listFiles.Count - 1
            If Not (CopyFile(listFiles.Item(n), sFolder_Dest & "\" & GetLastPathElement(listFiles.Item(n))) > 0) _
             Then sReply = listFiles.Item(n)
            System.Windows.Forms.Application.DoEvents()
        Next
        Return sReply
    End Function


    ''' <summary>
    ''' Returns True whenever no exception occurs. If the folder exists and bDeleteOld is False,
    ''' nothing is created. With bDeleteOld, the folder is deleted permanently and recreated empty.
    ''' If that delete reports failure, nothing is created and True is still returned.
    ''' </summary>
    Friend Function CreateFolder(ByRef sFolder As String, ByVal bDeleteOld As Boolean) As Boolean

        Try
            If Not FolderExists(sFolder, False) OrElse (bDeleteOld AndAlso DeleteFolder(sFolder, False, True)) Then _
             My.Computer.FileSystem.CreateDirectory(sFolder)
            Return True
        Catch ex As Exception
            ExMessage("Unable to create folder", sFolder, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the whole tree under sFolder_Source into sFolder_Dest, overwriting files that already
    ''' exist. It returns True only when the copy completes.
    ''' </summary>
    Friend Function CopyFolder(ByRef sFolder_Source As String, ByVal sFolder_Dest As String, ByVal bMsg As Boolean) As Boolean
    Dim bReply As Boolean = False

        Try
            If FolderExists(sFolder_Source, False) Then
                My.Computer.FileSystem.CopyDirectory(sFolder_Source, sFolder_Dest, True)
                bReply = True
            Else
                If bMsg Then MsgBox("Folder """ & sFolder_Source & """ not found.")
            End If
        Catch ex As Exception
            ExMessage("Unable to copy files", sFolder_Source, ex.Message)
        End Try
        Return bReply
    End Function

    ''' <summary>
    ''' Copies each top-level subfolder matching the mask, default "*", into the destination under
    ''' the same name. Existing targets are skipped unless bOverwrite is set. The first failed copy
    ''' stops the loop and returns False. No matching subfolder returns True, and a missing source
    ''' returns False.
    ''' </summary>
    Friend Function CopyFolders(ByVal sFolder_Source As String, ByVal sFolder_Dest As String, ByVal sMask As String, _
                                ByVal bOverwrite As Boolean, ByVal bMsg As Boolean) As Boolean
    Dim bReply As Boolean = True
    Dim sNew As String

        If FolderExists(sFolder_Source, False) Then
            If sMask = "" Then sMask = "*"
            For Each sPath As String In My.Computer.FileSystem.GetDirectories(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, {sMask})
                sNew = sFolder_Dest & "\" & GetLastPathElement(sPath)
                If (bOverwrite OrElse Not FolderExists(sNew, False)) Or _
                 (My.Computer.FileSystem.GetDirectories(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly).Count = 0) Then
                    bReply = CopyFolder(sPath, sNew, bMsg)
                    If Not bReply Then Exit For
                End If
                System.Windows.Forms.Application.DoEvents()
            Next
        Else : bReply = False
        End If
        Return bReply
    End Function

    ''' <summary>
    ''' A folder that does not exist counts as empty. Otherwise it is empty only with no top-level
    ''' files and no subfolders.
    ''' </summary>
    Friend Function FolderEmpty(ByVal sFolder As String) As Boolean
        Return Not FolderExists(sFolder) OrElse
         ((My.Computer.FileSystem.GetDirectories(sFolder, FileIO.SearchOption.SearchTopLevelOnly).Count = 0) AndAlso
          (My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly).Count = 0))
    End Function


    ''' <summary>
    ''' Returns 1 when deleted, 0 when the file is missing, and -1 after an exception, which is
    ''' reported through ExMessage. A non-recycling delete uses the plain FileSystem.DeleteFile
    ''' overload.
    ''' </summary>
    Friend Function DeleteFile(ByRef sPath As String, ByVal bRecycle As Boolean) As Int32

        Try
            If FileExists(sPath, False) Then
                If bRecycle Then
                    My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else : My.Computer.FileSystem.DeleteFile(sPath)
                End If
                Return 1
            Else : Return 0
            End If
        Catch ex As Exception
            ExMessage("Unable to delete", sPath, ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Differs from DeleteFile in two ways: a missing file is reported to the user, and a permanent
    ''' delete uses AllDialogs, so the system delete dialogs are shown.
    ''' </summary>
    Friend Function DeleteFile_AllDialogs(ByRef sPath As String, ByVal bRecycle As Boolean) As Int32

        Try
            If FileExists(sPath, False) Then
                If bRecycle Then
                    My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else : My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.AllDialogs, FileIO.RecycleOption.DeletePermanently)
                End If
                Return 1
            Else
                MsgBox("The file """ & sPath & """ was not found.")
                Return 0
            End If
        Catch ex As Exception
            ExMessage("Unable to delete", sPath, ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes top-level files matching one mask, default "*.*". It returns False only when the
    ''' folder is missing. There is no handler here, so an exception from a delete reaches the
    ''' caller.
    ''' </summary>
    Friend Function DeleteFiles(ByVal sFolder As String, ByVal sMask As String, ByVal bRecycle As Boolean) As Boolean

        If FolderExists(sFolder, False) Then
            If sMask = "" Then sMask = "*.*"
            For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, {sMask})
                If bRecycle Then
                    My.Computer.FileSystem.DeleteFile(sFile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else : My.Computer.FileSystem.DeleteFile(sFile)
                End If
                System.Windows.Forms.Application.DoEvents()
            Next
            Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' so chooses whether files in subfolders are deleted too. Only files are removed, never
    ''' folders. Returns 1, 0 for a missing folder, or -1 after a reported exception.
    ''' </summary>
    Friend Function DeleteFilesInFolder(ByVal sFolder As String, ByVal so As FileIO.SearchOption, ByVal bRecycle As Boolean) As Int32

        Try
            If FolderExists(sFolder, False) Then
                For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder, so)
                    If bRecycle Then
                        My.Computer.FileSystem.DeleteFile(sFile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Else : My.Computer.FileSystem.DeleteFile(sFile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    End If
                    System.Windows.Forms.Application.DoEvents()
                Next
                Return 1
            Else : Return 0
            End If
        Catch ex As Exception
            ExMessage("Unable to delete files from folder", sFolder, ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Enumerates only the immediate subfolders and deletes each one with its contents. Files lying
    ''' directly in sFolder are kept.
    ''' </summary>
    Friend Function DeleteFoldersInFolder(ByVal sFolder As String, ByVal so As FileIO.SearchOption, ByVal bRecycle As Boolean) As Int32

        Try
            If FolderExists(sFolder, False) Then
                For Each sItem As String In My.Computer.FileSystem.GetDirectories(sFolder, FileIO.SearchOption.SearchTopLevelOnly)
                    If bRecycle Then
                        My.Computer.FileSystem.DeleteDirectory(sItem, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Else : My.Computer.FileSystem.DeleteDirectory(sItem, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    End If
                    System.Windows.Forms.Application.DoEvents()
                Next
                Return 1
            Else : Return 0
            End If
        Catch ex As Exception
            ExMessage("Unable to delete files from folder", sFolder, ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' sName_New is a bare name, not a path, because FileSystem.RenameFile keeps the file in its
    ''' folder. A file already holding the new name is sent to the recycle bin first so the rename
    ''' can proceed. Returns 0 without a message when the old file is missing.
    ''' </summary>
    Friend Function RenameFile(ByVal sPath_Old As String, ByRef sName_New As String) As Int32
    Dim nReply As Int32 = 0
    Dim sFile_New As String

        If FileExists(sPath_Old, False) Then
            sFile_New = System.IO.Path.GetDirectoryName(sPath_Old) & "\" & sName_New
            DeleteFile(sFile_New, True)
            Try
                My.Computer.FileSystem.RenameFile(sPath_Old, sName_New)
                nReply = 1
            Catch ex As Exception
                ExMessage("Unable to rename", sPath_Old, ex.Message)
                nReply = -1
            End Try
        End If
        Return nReply
    End Function

    '----------------------------------------------------------------------------------------------
    ' Procedure : RenameFolder
    '----------------------------------------------------------------------------------------------
    'Returns 0 for no folder, 1 for success, -1 for fail
    Friend Function RenameFolder(ByVal sPath_Old As String, ByRef sName_New As String, ByVal bDeleteNew As Boolean) As Int32
    Dim nReply As Int32 = 0
    Dim sDir As String = System.IO.Path.GetDirectoryName(sPath_Old) & "\" & sName_New

        If FolderExists(sPath_Old) Then
            Try
                If (Not FolderExists(sDir, False) OrElse (bDeleteNew AndAlso DeleteFolder(sDir, True, True))) Then
                    Try
                        My.Computer.FileSystem.RenameDirectory(sPath_Old, sName_New)
                        nReply = 1
                    Catch ex As Exception
                        ExMessage("Unable to rename", sPath_Old, ex.Message)
                        nReply = -1
                    End Try
                Else : ExMessage("Unable to rename", sPath_Old, """" & sName_New & """ already exists")
                End If
            Catch ex As Exception
                ExMessage("Unable to delete", sPath_Old, "")
                nReply = -1
            End Try
        Else : ExMessage("Unable to rename", sPath_Old, "File doesn't exist")
        End If
        Return nReply
    End Function

    ''' <summary>
    ''' Appends sExt to the whole file name exactly as given, so it should include its dot. The
    ''' default gives "C:\a\b.bgl" renamed to "b.bgl.xxx". A path that already ends with the
    ''' extension returns 1 without renaming.
    ''' </summary>
    Friend Function DisableFile(ByVal sPath As String, ByVal sExt As String) As Int32

        If sExt = "" Then sExt = ".xxx"
        If Not sPath.EndsWith(sExt, StringComparison.OrdinalIgnoreCase) Then
            Return RenameFile(sPath, System.IO.Path.GetFileName(sPath) & sExt)
        Else : Return 1
        End If
    End Function

    ''' <summary>
    ''' Accepts either the disabled or the plain form of the path. "C:\a\b.bgl.xxx" and "C:\a\b.bgl"
    ''' both rename "b.bgl.xxx" back to "b.bgl". Only the default ".xxx" suffix is handled.
    ''' </summary>
    Friend Function ReEnableFile(ByVal sPath As String) As Int32

        If sPath.EndsWith(".xxx", StringComparison.OrdinalIgnoreCase) Then sPath = sPath.Substring(0, sPath.Length - 4)
        Return RenameFile(sPath & ".xxx", System.IO.Path.GetFileName(sPath))
    End Function

    '----------------------------------------------------------------------------------------------
    ' Procedure : DeleteFolder
    '----------------------------------------------------------------------------------------------
    Friend Function DeleteFolder(ByVal sFolder As String, ByVal bRecycle As Boolean, ByVal bMsg As Boolean) As Boolean
    Dim bReply As Boolean

        bReply = False
        Try
            If FolderExists(sFolder, False) Then
                If bRecycle Then
                    My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else : My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                End If
            End If
            bReply = True
        Catch ex As Exception
            If bMsg Then ExMessage("Unable to delete folder", sFolder, ex.Message)
        End Try
        Return bReply
    End Function

    ''' <summary>
    ''' Follows the fBackupFiles mode, with no forced backup and no numbering.
    ''' </summary>
    Friend Function BackupFile(ByRef sPath As String) As Int32
        Return BackupFile(sPath, False, False)
    End Function

    ''' <summary>
    ''' Returns 1 after a copy or recycle, 0 when the file is missing or fBackupFiles is zero
    ''' without bAlwaysBackup, and -1 after a reported exception. The copy goes to the original path
    ''' plus ".bak", overwriting an earlier backup unless bNumbered picks a new suffix.
    ''' </summary>
    Friend Function BackupFile(ByRef sPath As String, ByVal bAlwaysBackup As Boolean, ByVal bNumbered As Boolean) As Int32
    Dim sFolder, sTarget, sFile, sItem As String
    Dim nPos, nMax As Int32

        Try
            BackupFile = 0

            If FileExists(sPath) Then
                If (fBackupFiles > 0) Or bAlwaysBackup Then
                    sTarget = sPath & ".bak"

                    If bNumbered Then
                        sFolder = System.IO.Path.GetDirectoryName(sPath)
                        sFile = System.IO.Path.GetFileName(sTarget)
                        nMax = -1
                        ' Finds the highest number after ".bak" among existing backups. A failed
                        ' TryParse sets nPos to 0, so a plain "plan.txt.bak" counts as 0 and the
                        ' next becomes "plan.txt.bak1". With "plan.txt.bak3" present, the next is
                        ' "plan.txt.bak4". With no backups, nMax stays -1 and the plain ".bak"
                        ' name is used.
                        For Each sItem In My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, sFile & "*")
                            Int32.TryParse((sItem & "").Substring(sTarget.Length), nPos)
                            If nPos > nMax Then nMax = nPos
                            System.Windows.Forms.Application.DoEvents()
                        Next
                        If Not nMax < 0 Then sTarget = sTarget & (nMax + 1).ToString
                    End If

                    My.Computer.FileSystem.CopyFile(sPath, sTarget, True) : BackupFile = 1

                ElseIf fBackupFiles < 0 Then : My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin) : BackupFile = 1
                End If
            End If

        Catch ex As Exception
            ExMessage("Unable to backup", sPath, ex.Message)
            BackupFile = -1
        End Try
    End Function

    ''' <summary>
    ''' Builds and returns a two-part error text and, unless bMsgBox is False, shows it in a
    ''' critical message box. Example: ("Unable to delete", "C:\a.txt", "Access denied") gives
    ''' `Unable to delete "C:\a.txt".`, a blank line, then "(ExMessage: Access denied)". An empty
    ''' sItem drops the quoted part.
    ''' </summary>
    Friend Function ExMessage(ByVal sUnable As String, ByVal sItem As String, ByVal sExMessage As String, Optional ByVal bMsgBox As Boolean = True) As String

        If sItem <> "" Then sItem = " """ & sItem & """."
        ExMessage = sUnable & sItem & vbCrLf & vbCrLf & "(ExMessage: " & sExMessage & ")"
        If bMsgBox Then MsgBox(ExMessage, MsgBoxStyle.Critical)
    End Function

#End Region

End Module
End Namespace
