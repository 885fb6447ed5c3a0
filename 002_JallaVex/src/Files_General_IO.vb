''' <summary>
''' Provides file and folder helpers for a Windows Forms program: open, save and folder dialogs,
''' path splitting, and copy, move, delete, rename and backup wrappers over My.Computer.FileSystem.
''' The dialog functions get their filter strings from MakeFileFilter, keyed by a template name or a
''' file extension. When asked to, they write the chosen file's folder back into the caller's ByRef
''' directory through ParseFilePath, so the next dialog opens there. The shared fBackupFiles setting
''' is read both by MakeFileFilter and by BackupFile. Many operations return 1 for success, 0 for a
''' missing source and -1 for an exception, and report exceptions through ExMessage.
''' </summary>
Module Files_General_IO

    ''' <summary>
    ''' Template names serve two purposes: they select a filter branch in MakeFileFilter, and they
    ''' act as file-name prefixes (for example "Aircraft*.txt"). The empty template, combined with a
    ''' type starting with "*", selects the combined source-file filter.
    ''' </summary>
    Friend Const TEMPLATE_ALL = ""
    Friend Const TEMPLATE_AIRCRAFT = "Aircraft"
    Friend Const TEMPLATE_AIRPORTS = "Airports"
    Friend Const TEMPLATE_FLIGHTPLANS = "Flightplans"
    Friend Const TEMPLATE_CFG = "AIFPCfg"

    Friend Const TEMPLATE_TRAFFIC = "Traffic"

    Friend Const TEMPLATE_MDL = "MDLs"
    Friend Const TEMPLATE_APFILEs = "APs"
    Friend Const TEMPLATE_UTLIVE = "UTLive"

    ''' <summary>
    ''' Backup mode. Zero means no backups. A positive value makes BackupFile copy to ".bak" and
    ''' makes MakeFileFilter add a backup entry. A negative value makes BackupFile send the original
    ''' to the recycle bin instead.
    ''' </summary>
    Friend fBackupFiles As Integer = 0


    ''' <summary>
    ''' Returns the chosen full path, or "" on cancel or on a caught exception. The outer Try
    ''' reports failures as an access-rights problem with the initial folder. The inner Try reports
    ''' failures in building the filter or showing the dialog.
    ''' </summary>
    Friend Function GetFileToOpen(ByRef sInitialDirectory As String, bUpdate As Boolean, sTemplate As String, sType As String, ByRef sTitle As String) As String
        ' Display an Open dialog box to allow the user to choose a file.        

        Dim fd As New System.Windows.Forms.OpenFileDialog
        Dim sPath As String = ""

        Try
            ' Set OFD properties.

            If FolderExists(sInitialDirectory) Then
                fd.InitialDirectory = sInitialDirectory
            End If

            Try
                ' Set OFD properties.
                If sType.StartsWith(".") Then
                    ' sType is passed ByVal, so stripping the dot here does not change the
                    ' caller's value. MakeFileFilter expects the type without the dot.
                    sType = sType.Substring(1)
                End If
                fd.Filter = MakeFileFilter(sTemplate, sType)
                If sTitle <> "" Then
                    fd.Title = sTitle
                End If

                ' Display the Open dialog box and
                ' wait for the user to choose a file.
                If fd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    sPath = fd.FileName
                    ' The name and type arguments are Nothing, so only sDirectory is filled in.
                    ' Because it is ByRef, the caller's folder variable becomes the chosen file's
                    ' folder.
                    If bUpdate Then ParseFilePath(sPath, sInitialDirectory, Nothing, Nothing)

                Else
                    sPath = "" ' No file chosen.
                End If

            Catch ex As Exception
                ExMessage("Unable to open selected file.", "", ex.Message, True)

            End Try

        Catch ex As Exception
            MsgBox("Your access privileges do not include """ & sInitialDirectory & """. If you are not the Administrator, try running as Administrator.")

        End Try

        ' Runs after both Try blocks, so the dialog is disposed even when an exception was caught.
        fd.Dispose()

        Return sPath

    End Function

    ''' <summary>
    ''' Variant driven by a TextBox. The filter string is used verbatim, not built by
    ''' MakeFileFilter. The initial folder is updated on every successful pick, with no bUpdate
    ''' switch. On cancel, the TextBox's current text is returned, so the caller keeps its previous
    ''' value.
    ''' </summary>
    Friend Function GetFileToOpen(ByRef tbPath As TextBox, ByRef sInitialDir As String, sFilter As String, bCheckExists As Boolean,
                                   ByRef sTitle As String) As String
        ' Display an Open dialog box to allow the user to choose a file.        

        Dim fd As New OpenFileDialog
        Dim sPath As String

        With fd
            ' Set OFD properties.
            .InitialDirectory = sInitialDir
            .Filter = sFilter
            .CheckFileExists = bCheckExists

            If sTitle <> "" Then
                .Title = sTitle
            End If

            ' Display the Open dialog box and
            ' wait for the user to choose a file.
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                sPath = .FileName
                If sPath <> "" Then
                    ' Updates sInitialDir only if the caller passed a non-Nothing string.
                    ParseFilePath(sPath, sInitialDir, Nothing, Nothing)
                    If Not tbPath Is Nothing Then tbPath.Text = sPath

                Else
                    sPath = "" ' No file chosen.
                End If

            Else ' File choice was cancelled by user.
                If Not tbPath Is Nothing Then
                    ' Cancel does not clear the box; the existing text is echoed back as the
                    ' result.
                    sPath = tbPath.Text
                Else
                    sPath = ""
                End If
            End If

            .Dispose()

        End With

        Return sPath

    End Function
    ''' <summary>
    ''' Builds an OpenFileDialog/SaveFileDialog filter as "description|pattern" pairs joined by "|".
    ''' The MDL, APs and UTLive templates win regardless of type. Next comes a type starting with
    ''' "*", then cfg, then csv, then any other type. Every result ends with an "All files" entry.
    ''' Example, template "Flightplans", type "txt", fBackupFiles = 1: "Flightplans files
    ''' (Flightplans*.txt)|Flightplans*.txt|Backup files (Flightplans*.bak)|Flightplans*.bak|All
    ''' .txt files (*.txt)|*.txt|All files (*.*)|*.*".
    ''' </summary>
    Friend Function MakeFileFilter(sTemplate As String, sType As String) As String

        ' Return a valid filter string based on the template or file type.

        Dim sTemp As String
        Dim sFilter As String = ""    ' Set this to NOTHING to enable all file types on the dialog box.

        If sTemplate = TEMPLATE_MDL Then
            sFilter = "MDL/BGL Files (*.mdl;*.bgl)|*.mdl;*.bgl"

        ElseIf sTemplate = TEMPLATE_APFILEs Then
            sFilter = "XML/BGL Files (*.xml;*.bgl)|*.xml;*.bgl"

        ElseIf sTemplate = TEMPLATE_UTLIVE Then
            sFilter = "UTLive FP Files (*.xml)|*.xml"

        ElseIf sType.StartsWith("*") Then
            ' This applies to templates where both file types are okay - *.txt, *.zip, and *.bgl    
            If sTemplate = "" Then
                sFilter = "AIFP Source Files (Flightplans*.txtTraffic*.bgl; *.zip"
            ElseIf sTemplate = TEMPLATE_AIRCRAFT Then
                sFilter = "Aircraft/Traffic Files (Aircraft*.txt; *.bgl"
            Else
                sFilter = "FP Text Files (Flightplans*.txt; *.zip"

            End If

            ' Closes the description's parenthesis and starts the pattern half of the first entry.
            ' Later patterns are appended to it after the ";".
            If sTemplate = TEMPLATE_AIRCRAFT Then
                sFilter = sFilter & ")|Aircraft*.txt;"
            Else
                sFilter = sFilter & ")|Flightplans*.txt;"
            End If

            ' These IndexOf checks search the whole accumulated string. The first entry's
            ' description therefore decides which extra patterns and separate entries are added.
            If sFilter.IndexOf("*.bgl") >= 0 Then
                sFilter = sFilter & "Traffic*.bgl"
            End If

            If sFilter.IndexOf("*.zip") >= 0 Then
                sFilter = sFilter & ";*.zip"
            End If

            If sFilter.IndexOf("*.xml") >= 0 Then ' (2019-03-22)
                sFilter = sFilter & ";*.xml"
            End If

            sTemp = sTemplate & "*.txt"
            sFilter = sFilter & "|" & sTemplate & " files (" & sTemp & ")|" & sTemp
            If sFilter.IndexOf("*.bgl") >= 0 Then
                sTemp = "Traffic*.bgl"
                sFilter = sFilter & "|Traffic files (" & sTemp & ")|" & sTemp
            End If

            If sFilter.IndexOf("*.zip") >= 0 Then
                sTemp = "*.zip"
                sFilter = sFilter & "|Compressed files (" & sTemp & ")|" & sTemp
            End If

        ElseIf sType.Equals("cfg", StringComparison.OrdinalIgnoreCase) Then
            sFilter = "FS Config files (*.cfg)|*.cfg"

        ElseIf sType.Equals("csv", StringComparison.OrdinalIgnoreCase) Then
            sFilter = "CSV files (*.csv)|*.csv"

        ElseIf sType <> "" Then
            ' Here the pattern is the template used as a prefix, for example "Airports*.txt". With
            ' an empty template it is just "*.txt".
            sFilter = sTemplate & "*." & sType  ' files of the specified type
            sFilter = sTemplate & " files (" & sFilter & ")|" & sFilter
            ' Backup files of the specified type
            If fBackupFiles > 0 And Not (sTemplate = TEMPLATE_TRAFFIC Or sTemplate = TEMPLATE_UTLIVE) Then sFilter = sFilter & "|Backup files (" & sTemplate & "*.bak)|" & sTemplate & "*.bak"
            ' All files of the specified type
            If Not sType.Equals("bgl", StringComparison.OrdinalIgnoreCase) Then sFilter = sFilter & "|All ." & sType & " files (*." & sType & ")|*." & sType
        End If

        ' Adds a separator only when entries already exist. An empty filter yields just "All files
        ' (*.*)|*.*".
        If sFilter <> "" Then sFilter &= "|"

        Return sFilter & "All files (*.*)|*.*" ' All files whatsoever

    End Function
    ''' <summary>
    ''' Signature for the post-selection hook that GetFileForSave calls. It receives the chosen path
    ''' and returns the path to use; returning "" means no file is returned.
    ''' </summary>
    Public Delegate Function CheckSaveFileName(sFile As String) As String
    Public Delegate Function ProcessQualify_Dir(ByRef sPath As String) As Integer
    Public Delegate Function ProcessQualify_File(ByRef sPath As String) As Integer
    ''' <summary>
    ''' Returns the selected folder, or "" on cancel or exception. sInitialDirectory is only read
    ''' here, never written back.
    ''' </summary>
    Friend Function BrowseFolders(ByRef sInitialDirectory As String, ByRef sDescription As String) As String
        Dim folderDlg As New System.Windows.Forms.FolderBrowserDialog
        Dim sFolder As String = ""

        If sDescription <> "" Then folderDlg.Description = sDescription

        Try
            folderDlg.SelectedPath = sInitialDirectory
            If folderDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                sFolder = folderDlg.SelectedPath
            End If

        Catch ex As Exception
            MsgBox("Your access privileges do not include """ & sInitialDirectory & """. If you are not the Administrator, try running as Administrator.")

        End Try

        folderDlg.Dispose()

        BrowseFolders = sFolder

    End Function
    ''' <summary>
    ''' Shows a save dialog and returns the final path, or "" on cancel or when callForCheck returns
    ''' "". sType is ByRef, so the caller's value loses any leading dot. With no initial file, the
    ''' name defaults to the template plus "_", for example "Flightplans_".
    ''' </summary>
    Friend Function GetFileForSave(ByRef sInitialDirectory As String, bUpdate As Boolean, sInitialFile As String, sTemplate As String,
                            ByRef sType As String, bOverwrite As Boolean, ByRef callForCheck As CheckSaveFileName, ByRef sTitle As String) As String

        Dim fd As New System.Windows.Forms.SaveFileDialog
        Dim sPath As String

        With fd
            .InitialDirectory = sInitialDirectory
            .OverwritePrompt = bOverwrite
            ' RestoreDirectory puts the process's current directory back after the dialog closes.
            ' The chosen folder reaches the caller only through the bUpdate path below.
            .RestoreDirectory = True

            If sTitle <> "" Then
                .Title = sTitle
            End If

            If sType.StartsWith(".") Then sType = sType.Substring(1) ' Remove initial "." if present

            If sType <> "" Then .DefaultExt = sType
            .Filter = MakeFileFilter(sTemplate, sType)

            If sInitialFile <> "" Then
                .FileName = sInitialFile
            Else
                .FileName = sTemplate & "_"
            End If

            sPath = ""

            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                sPath = .FileName
                ' The hook runs before the folder update, so a path it blanks or rewrites
                ' determines what is recorded.
                If callForCheck IsNot Nothing Then sPath = callForCheck(sPath)
                If bUpdate AndAlso sPath <> "" Then ParseFilePath(sPath, sInitialDirectory, Nothing, Nothing)

            End If

            .Dispose()

        End With

        Return sPath

    End Function

    ''' <summary>
    ''' Checks that the chosen file name starts with sTemplate (case-insensitive) and offers to
    ''' prepend "&lt;template&gt;_" if it does not. Returns the unchanged path, the prefixed path,
    ''' or "" on Cancel. An empty sTemplate always passes, because every name starts with "".
    ''' </summary>
    Public Function CheckSaveFileName_Standard(sPath As String, sTemplate As String) As String
        ' This code must only be applied to the final part of the path -- not to the path before the final backslash.
        ' Also, this code may not work on the Mac.

        Dim iVal As Integer
        Dim sFolder, sFile, sWord As String

        sFolder = ""
        sFile = ""
        ' sFile is passed as "" rather than Nothing so that it gets filled in. Because the type
        ' argument is Nothing, the extension stays on the name, for example "myplans.txt".
        ParseFilePath(sPath, sFolder, sFile, Nothing)

        If Not sFile.StartsWith(sTemplate, StringComparison.OrdinalIgnoreCase) Then
            If sTemplate = TEMPLATE_FLIGHTPLANS Then
                ' For flight plans, Yes means "save as is": iVal is turned into vbNo, so neither
                ' branch below fires and the path comes back unchanged. No leads to the prepend
                ' question.
                iVal = MsgBox("Companion aircraft and airport files cannot be saved under this name.  Do you wish to save just the flight plan file?", MsgBoxStyle.YesNo)
                If iVal = vbNo Then
                    iVal = MsgBox("Prepend entered file name with """ & sTemplate & "_""?", MsgBoxStyle.YesNoCancel)
                ElseIf iVal = vbYes Then
                    iVal = vbNo
                End If

            Else
                If sTemplate = TEMPLATE_TRAFFIC Then
                    sWord = "compiled traffic"
                Else
                    sWord = sTemplate & "  "
                    ' The padding is trimmed off again, so "Aircraft" becomes "aircraft text".
                    sWord = sWord.Trim.ToLower & " text"
                End If

                iVal = MsgBox("By convention, " & sWord & " files have names begining with """ & sTemplate & """.  Do you wish this name to be prepended?", MsgBoxStyle.YesNoCancel)
            End If

            If iVal = MsgBoxResult.Cancel Then ' User hit "Cancel".
                sPath = "" ' Reset file name, just in case the same dialog box is called again

            ElseIf iVal = vbYes Then

                If sFolder <> "" Then sFolder = sFolder & "\"
                ' Example: "C:\X\myplans.txt" with template "Flightplans" becomes
                ' "C:\X\Flightplans_myplans.txt". A bare file name with no folder gets no leading
                ' backslash.
                sPath = sFolder & sTemplate & "_" & sFile
            End If
        End If
        Return sPath

    End Function

    ''' <summary>
    ''' Nothing acts as "don't touch"; any other string, including "", requests that part. When
    ''' sFileType is Nothing but sFileName is requested, the extension stays on the name. Example:
    ''' "C:\A\B.txt" with name "" and type Nothing gives "B.txt" and "C:\A". With type "" as well,
    ''' it gives "B", "txt" and "C:\A".
    ''' </summary>
    Friend Sub ParseFilePath(ByRef sPath As String, ByRef sDirectory As String, ByRef sFileName As String, ByRef sFileType As String)
        'Accepts a path and updates the other path elements that are not Nothing, else leaves them alone.

        Dim sExt As String

        If sPath <> "" Then
            sExt = System.IO.Path.GetExtension(sPath)
            ' Path.GetExtension includes the dot, which is dropped here.
            If sExt <> "" Then sExt = sExt.Substring(1)

            Dim sFN = System.IO.Path.GetFileNameWithoutExtension(sPath)
            If sFileName IsNot Nothing Then sFileName = sFN
            If sFileType IsNot Nothing Then
                sFileType = sExt
            ElseIf sFileName IsNot Nothing AndAlso sExt <> "" Then
                sFileName &= "." & sExt
            End If
            If sDirectory IsNot Nothing Then sDirectory = System.IO.Path.GetDirectoryName(sPath)

        Else
            ' An empty path clears each requested part to "", instead of letting the Path methods
            ' act on it.
            If sFileType IsNot Nothing Then sFileType = ""
            If sFileName IsNot Nothing Then sFileName = ""
            If sDirectory IsNot Nothing Then sDirectory = ""
        End If

    End Sub
    ''' <summary>
    ''' Returns the text after the last separator. A path ending in a backslash gives "".
    ''' </summary>
    Friend Function GetLastPathElement(ByRef sPath As String) As String

        If sPath <> "" Then
            Return System.IO.Path.GetFileName(sPath) ' Returns part of path following last backslash.
        Else
            Return "" ' Don't accidentally return current directory.
        End If

    End Function

    Friend Function GetFileFolder(ByRef sPath As String) As String

        If sPath <> "" Then
            GetFileFolder = System.IO.Path.GetDirectoryName(sPath)
            ' Path.GetDirectoryName returns Nothing for a root such as "C:\", so that case is
            ' normalised to "".
            If GetFileFolder Is Nothing Then GetFileFolder = ""
        Else
            GetFileFolder = ""
        End If

    End Function

    Friend Function GetFileType(ByRef sPath As String) As String

        If sPath <> "" Then
            GetFileType = System.IO.Path.GetExtension(sPath)
            If GetFileType Is Nothing Then GetFileType = ""
            If GetFileType.StartsWith(".") Then GetFileType = GetFileType.Substring(1)
        Else
            GetFileType = "" ' Don't accidentally return just the dot.
        End If

    End Function

    ''' <summary>
    ''' Returns the file name with the prefix removed, optionally keeping the extension. Example:
    ''' "C:\x\Flightplans_KLM.txt" with "Flightplans" and bFileType True gives "_KLM.txt". If the
    ''' prefix does not match, the name without extension is returned. An empty prefix returns "".
    ''' </summary>
    Friend Function UniquePartOfFilename(ByRef sPath As String, sStartsWith As String, bFileType As Boolean) As String
        ' If a file was created with a particular prefix, return the rest of the name.

        Dim sFileName As String = ""
        Dim sPostFix As String = ""
        Dim iPos As Integer

        If sStartsWith <> "" Then
            sFileName = GetLastPathElement(sPath)
            ' LastIndexOf, so only the final extension is split off; "a.b.txt" keeps "a.b".
            iPos = sFileName.LastIndexOf(".")
            If iPos >= 0 Then
                If bFileType Then
                    sPostFix = sFileName.Substring(iPos)
                End If
                sFileName = sFileName.Substring(0, iPos)
            End If
            If sFileName.StartsWith(sStartsWith, StringComparison.OrdinalIgnoreCase) Then
                sFileName = sFileName.Substring(sStartsWith.Length) & sPostFix
            End If
        End If

        Return sFileName
    End Function

    ''' <summary>
    ''' Purely string-based and never touches the disk. Without a backslash it cuts at the first
    ''' colon, so "C:file.txt" gives "C". No separator at all gives "".
    ''' </summary>
    Friend Function GetFolder(sPath As String) As String
        ' Return the pathname up to, but not including, the last backslash.
        Dim iPos As Integer

        iPos = sPath.LastIndexOf("\")
        If iPos < 0 Then iPos = sPath.IndexOf(":")

        If iPos >= 0 Then
            Return sPath.Substring(0, iPos)

        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' File.OpenWrite creates the file when it does not exist, so checking a missing path in an
    ''' existing folder leaves an empty file behind. Any failure at all (missing folder, denied
    ''' access, sharing lock) counts as locked.
    ''' </summary>
    Friend Function IsFileLocked(sPath As String) As Boolean
        ' Returns true if the file isn't writable, else returns false.
        Try
            System.IO.File.OpenWrite(sPath).Close()
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    Friend Function DateTimeStamp(sPath As String) As DateTime
        Return System.IO.File.GetLastWriteTime(sPath)
    End Function

    Friend Function MakeValidFolderName(sName As String) As String
        ' Return a valid name in case file name includes characters that are invalid for Windows folder names.

        Dim aInvalidChars As Char() = System.IO.Path.GetInvalidFileNameChars()

        ' Iterates from the end so that removing a character does not shift the positions still to
        ' be visited.
        For i = sName.Length - 1 To 0 Step -1
            If aInvalidChars.Contains(sName(i)) Then
                sName = sName.Substring(0, i) & sName.Substring(i + 1)
            End If
        Next

        Return sName
    End Function

    Friend Function FileExists(ByRef sPath As String) As Boolean
        Return FileExists(sPath, False)
    End Function
    ''' <summary>
    ''' An empty path returns False without any message. Exceptions from the check are caught and
    ''' reported only when bMsg is set.
    ''' </summary>
    Friend Function FileExists(ByRef sPath As String, bMsg As Boolean) As Boolean
        ' Checks if file exists.
        ' Returns true if it exists, else optionally tells the user and returns false.

        Dim bOK As Boolean = False
        If sPath <> "" Then
            ' Check file exists.
            Try
                If My.Computer.FileSystem.FileExists(sPath) Then
                    bOK = True
                ElseIf bMsg Then
                    MsgBox("Can't find file """ & sPath & """")
                End If
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to access file", sPath, ex.Message, True)
            End Try
        End If

        Return bOK

    End Function
    Friend Function FolderExists(ByRef sFolder As String) As Boolean
        Return FolderExists(sFolder, False)
    End Function
    Friend Function FolderExists(ByRef sFolder As String, bMsg As Boolean) As Boolean
        ' Checks if folder exists.
        ' Returns true if it exists, else optionally tells the user and returns false.

        Dim bOK As Boolean = False
        If sFolder <> "" Then
            ' Check folder exists.
            Try
                If My.Computer.FileSystem.DirectoryExists(sFolder) Then
                    bOK = True
                ElseIf bMsg Then
                    MsgBox("Can't find folder """ & sFolder & """")
                End If
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to access folder", sFolder, ex.Message, True)
            End Try
        End If

        Return bOK

    End Function
    ''' <summary>
    ''' Moves a single file into sFolder_Dest under its own name, replacing any file already there.
    ''' A missing source does nothing and shows no message.
    ''' </summary>
    Friend Sub MoveFile(sPath As String, sFolder_Dest As String, bMsg As Boolean)
        Dim iPos As Integer

        If FileExists(sPath) Then
            Try
                ' The "\" prefix shifts the index by one, so Substring starts just after the last
                ' backslash. "C:\a\f.txt" gives index 5 and "f.txt"; a bare "f.txt" gives index 0
                ' and the whole name.
                iPos = ("\" & sPath).LastIndexOf("\")
                My.Computer.FileSystem.MoveFile(sPath, sFolder_Dest & "\" & sPath.Substring(iPos), True)
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to move file", sPath, ex.Message, True)
            End Try
        End If
    End Sub

    Friend Sub MoveFiles(sFolder_Source As String, sFolder_Dest As String, sMask As String, bMsg As Boolean)
        Dim sPath As String

        If FolderExists(sFolder_Source) Then
            If sMask = "" Then sMask = "*.*"

            ' Top level only. Each file's errors are handled inside MoveFile, so one failure does
            ' not stop the loop.
            For Each sPath In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, sMask)
                MoveFile(sPath, sFolder_Dest, bMsg)
            Next

        End If

    End Sub
    Friend Function CopyFile(sFile_Source As String, sFile_Dest As String) As Integer
        ' Returns 1, -1 if an exception error, or 0 for file not found.

        Return CopyFile(sFile_Source, sFile_Dest, False)

    End Function
    ''' <summary>
    ''' Overwrites the destination. The not-found message depends on bMsg, but an exception is
    ''' always reported in a message box.
    ''' </summary>
    Friend Function CopyFile(sFile_Source As String, sFile_Dest As String, bMsg As Boolean) As Integer
        ' Returns 1, -1 if an exception error, or 0 for file not found.

        Try
            If FileExists(sFile_Source, False) Then
                My.Computer.FileSystem.CopyFile(sFile_Source, sFile_Dest, True)
                Return 1
            Else
                If bMsg Then MsgBox("File """ & sFile_Source & """ not found.")
                Return 0
            End If

        Catch ex As Exception
            ExMessage("Unable to copy files", sFile_Source, ex.Message, True)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Appends the source's file name to the destination folder. The folder must be given without a
    ''' trailing backslash.
    ''' </summary>
    Friend Function CopyFileToFolder(sFile_Source As String, sFolder_Dest As String, bMsg As Boolean) As Integer
        ' Returns 1, -1 if an exception error, or 0 for file not found.

        Return CopyFile(sFile_Source, sFolder_Dest & "\" & System.IO.Path.GetFileName(sFile_Source), bMsg)

    End Function
    ''' <summary>
    ''' Copies only top-level files. The first exception stops the loop and returns -1, keeping the
    ''' files already copied.
    ''' </summary>
    Friend Function CopyFiles(ByRef sFolder_Source As String, sFolder_Dest As String, bMsg As Boolean) As Integer
        ' Returns 1, 0 or -1 if an exception error.
        Try
            If FolderExists(sFolder_Source, False) Then
                Dim sFileName As String
                For Each sFileName In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly)
                    ' The destination name comes from cutting the source folder's length off each
                    ' full path. For example "C:\S\a.txt" with source "C:\S" leaves "\a.txt",
                    ' giving "D:\T\a.txt". This requires the source folder without a trailing
                    ' backslash.
                    My.Computer.FileSystem.CopyFile(sFileName, sFolder_Dest & sFileName.Substring(sFolder_Source.Length), True)
                    ' Lets the UI process messages between copies during long loops.
                    Windows.Forms.Application.DoEvents()
                Next
                Return 1
            Else
                Return 0
            End If

        Catch ex As Exception
            ExMessage("Unable to copy files.", "", ex.Message, True)
            Return -1
        End Try

    End Function
    Friend Function CopyFiles_Wildcard(ByRef sFolder_Source As String, sFolder_Dest As String, sWildcards As String) As Integer

        ' Returns 1, 0 or -1 if an exception error.

        Dim sFileName As String

        If FolderExists(sFolder_Source) And FolderExists(sFolder_Source) Then
            Try
                If sWildcards = "" Then sWildcards = "*.*"

                For Each sFileName In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, sWildcards)
                    My.Computer.FileSystem.CopyFile(sFileName, sFolder_Dest & sFileName.Substring(sFolder_Source.Length), True)
                    Windows.Forms.Application.DoEvents()
                Next
                Return 1
            Catch ex As Exception
                ExMessage("Unable to copy files.", "", ex.Message, True)
                Return -1
            End Try
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Keeps going after failures. "" means every file copied, or the list was empty. Otherwise the
    ''' last path that was missing or failed is returned.
    ''' </summary>
    Friend Function CopyFiles_List(ByRef listFiles As List(Of String), sFolder_Dest As String) As String
        ' Copy the files listed in list of files to the destination folder.  Return the last file name that cannot be copied.
        Dim result As String = ""
        Dim I As Integer

        For I = 0 To listFiles.Count - 1

            If CopyFile(listFiles(I), sFolder_Dest & "\" & GetLastPathElement(listFiles(I)), False) <= 0 Then
                result = listFiles(I)
            End If
            Windows.Forms.Application.DoEvents()
        Next

        Return result

    End Function
    ''' <summary>
    ''' Creates the folder when it is missing. An existing folder is deleted permanently first when
    ''' bDeleteOld is set, and otherwise left as is. Returns False only when an exception escapes.
    ''' </summary>
    Friend Function CreateFolder(ByRef sFolder As String, bDeleteOld As Boolean) As Boolean

        Try
            If Not FolderExists(sFolder, False) OrElse (bDeleteOld AndAlso DeleteFolder(sFolder, False, True)) Then
                My.Computer.FileSystem.CreateDirectory(sFolder)
            End If
            Return True
        Catch ex As Exception
            ExMessage("Unable to create folder", sFolder, ex.Message, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies the whole tree, overwriting existing files. Returns True only if the source existed
    ''' and the copy raised no exception.
    ''' </summary>
    Friend Function CopyFolder(ByRef sFolder_Source As String, sFolder_Dest As String, bMsg As Boolean) As Boolean
        ' Copy source folder and any subfolders -- Replace any existing files in the destination.
        ' Returns false if there was an error
        Dim bOK As Boolean = False
        Try
            If FolderExists(sFolder_Source, False) Then
                My.Computer.FileSystem.CopyDirectory(sFolder_Source, sFolder_Dest, True)
                bOK = True
            ElseIf bMsg Then
                MsgBox("Folder """ & sFolder_Source & """ not found.")
            End If

        Catch ex As Exception
            ExMessage("Unable to copy files", sFolder_Source, ex.Message, True)

        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Copies each top-level subfolder of the source whose name matches sMask into sFolder_Dest
    ''' under the same name. Stops at the first failed copy and returns False. A missing source also
    ''' returns False. An empty mask means every subfolder.
    ''' </summary>
    Friend Function CopyFolders(sFolder_Source As String, sFolder_Dest As String, sMask As String, bOverwrite As Boolean, bMsg As Boolean) As Boolean
        ' Copy source folders and any subfolders -- Replace any existing files in the destination unless bOverwrite is set.
        ' Also, if source folder does not contain a subfolder, copy the source folder, overwriting the parent.
        ' This is done because new Prepar3D installation doesn't contain a UT folder -- only UT2.
        ' Returns false if there was an error
        Dim sFolder As String
        Dim bOK As Boolean = True
        Dim sDir As String

        If FolderExists(sFolder_Source, False) Then

            If sMask = "" Then sMask = "*"

            For Each sDir In My.Computer.FileSystem.GetDirectories(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, sMask)
                ' The target is the destination folder plus the subfolder's last name element, for
                ' example "D:\T\UT2".
                sFolder = sFolder_Dest & "\" & GetLastPathElement(sDir)

                If (bOverwrite OrElse Not FolderExists(sFolder, False)) _
                Or My.Computer.FileSystem.GetDirectories(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly).Count = 0 Then
                    bOK = CopyFolder(sDir, sFolder, bMsg)
                    If Not bOK Then Exit For
                End If
                Windows.Forms.Application.DoEvents()
            Next

        Else
            bOK = False
        End If

        Return bOK
    End Function


    ''' <summary>
    ''' A folder that does not exist counts as empty. Otherwise it needs no subfolders and no files
    ''' at its top level.
    ''' </summary>
    Friend Function FolderEmpty(sFolder As String) As Boolean
        Return Not FolderExists(sFolder) OrElse (My.Computer.FileSystem.GetDirectories(sFolder, FileIO.SearchOption.SearchTopLevelOnly).Count = 0 _
                                                 AndAlso My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly).Count = 0)
    End Function
    ''' <summary>
    ''' Returns 1 when deleted, 0 when the file is missing, and -1 with a message box on an
    ''' exception. Without bRecycle the file is removed permanently with no dialogs.
    ''' </summary>
    Friend Function DeleteFile(ByRef sPath As String, bRecycle As Boolean) As Integer
        Dim i As Integer

        Try

            If FileExists(sPath, False) Then
                If bRecycle Then
                    My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else
                    My.Computer.FileSystem.DeleteFile(sPath)
                End If

                i = 1

            Else : i = 0
            End If

        Catch ex As Exception
            ExMessage("Unable to delete", sPath, ex.Message, True)
            i = -1

        End Try

        DeleteFile = i
    End Function
    ''' <summary>
    ''' Differs from DeleteFile in two ways: a missing file is reported to the user, and permanent
    ''' deletion shows every shell dialog, including any confirmation. Recycling still shows only
    ''' error dialogs.
    ''' </summary>
    Friend Function DeleteFile_AllDialogs(ByRef sPath As String, bRecycle As Boolean) As Integer
        Dim i As Integer

        Try
            If FileExists(sPath, False) Then
                If bRecycle Then
                    My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else
                    My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.AllDialogs, FileIO.RecycleOption.DeletePermanently)
                End If
                i = 1

            Else
                MsgBox("The file """ & sPath & """ was not found.")
                i = 0
            End If

        Catch ex As Exception
            ExMessage("Unable to delete", sPath, ex.Message, True)
            i = -1

        End Try

        DeleteFile_AllDialogs = i
    End Function
    ''' <summary>
    ''' Has no Try, so an exception from any deletion propagates to the caller, with earlier
    ''' deletions already done. Returns True whenever the folder existed, even if no file matched
    ''' the mask.
    ''' </summary>
    Friend Function DeleteFiles(sFolder As String, sMask As String, bRecycle As Boolean) As Boolean
        Dim sPath As String
        Dim bok As Boolean

        If FolderExists(sFolder, False) Then
            If sMask = "" Then sMask = "*.*"

            For Each sPath In My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, sMask)
                If bRecycle Then
                    My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else
                    My.Computer.FileSystem.DeleteFile(sPath)
                End If

                Windows.Forms.Application.DoEvents()
            Next

            bok = True
        Else
            bok = False
        End If

        Return bok
    End Function

    ''' <summary>
    ''' With SearchAllSubDirectories, files in subfolders are deleted too, but the folders
    ''' themselves remain.
    ''' </summary>
    Friend Function DeleteFilesInFolder(sFolder As String, so As FileIO.SearchOption, bRecycle As Boolean) As Integer
        Dim sPath As String

        Try
            If FolderExists(sFolder, False) Then

                For Each sPath In My.Computer.FileSystem.GetFiles(sFolder, so)
                    If bRecycle Then
                        My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    End If

                    Windows.Forms.Application.DoEvents()
                Next

                Return 1
            Else
                Return 0
            End If

        Catch ex As Exception
            ExMessage("Unable to delete files from folder", sFolder, ex.Message, True)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Removes each top-level subfolder together with its contents. Files directly inside sFolder
    ''' are left in place.
    ''' </summary>
    Friend Function DeleteFoldersInFolder(sFolder As String, so As FileIO.SearchOption, bRecycle As Boolean) As Integer

        ' Returns 1, 0 or -1 if an exception error.

        Dim sPath As String

        Try
            If FolderExists(sFolder, False) Then

                For Each sPath In My.Computer.FileSystem.GetDirectories(sFolder, FileIO.SearchOption.SearchTopLevelOnly)
                    If bRecycle Then
                        My.Computer.FileSystem.DeleteDirectory(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        My.Computer.FileSystem.DeleteDirectory(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    End If

                    Windows.Forms.Application.DoEvents()
                Next
                Return 1

            Else
                Return 0
            End If

        Catch ex As Exception
            ExMessage("Unable to delete files from folder", sFolder, ex.Message, True)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' sName_New must be a bare file name, because FileSystem.RenameFile takes a name rather than a
    ''' path. Returns 0 with no message when the old file is missing.
    ''' </summary>
    Friend Function RenameFile(sPath_Old As String, ByRef sName_New As String) As Integer
        ' Returns 1, 0 or -1 if an exception error.

        Dim i As Integer = 0
        Dim sPath_New As String

        If FileExists(sPath_Old, False) Then

            sPath_New = System.IO.Path.GetDirectoryName(sPath_Old) & "\" & sName_New

            ' An existing file with the target name is sent to the recycle bin first, since
            ' renaming onto an existing name raises an exception.
            DeleteFile(sPath_New, True) ' Delete any existing file with this name

            Try
                My.Computer.FileSystem.RenameFile(sPath_Old, sName_New)
                i = 1
            Catch ex As Exception
                ExMessage("Unable to rename", sPath_Old, ex.Message, True)
                i = -1

            End Try

        End If

        RenameFile = i
    End Function


    ''' <summary>
    ''' Returns 1 when renamed and -1 on an exception. When the source is missing, or the target
    ''' exists and bDeleteNew is False, it shows a message and returns 0.
    ''' </summary>
    Friend Function RenameFolder(sPath_Old As String, ByRef sName_New As String, bDeleteNew As Boolean) As Integer
        ' Returns 1, 0 or -1 if an exception error.

        Dim sPath_New As String = System.IO.Path.GetDirectoryName(sPath_Old) & "\" & sName_New
        Dim i As Integer = 0

        If FolderExists(sPath_Old) Then
            Try

                ' DeleteFolder sends the existing target to the recycle bin. If that fails,
                ' DeleteFolder returns False, and control falls through to the "already exists"
                ' message.
                If Not FolderExists(sPath_New, False) OrElse (bDeleteNew AndAlso DeleteFolder(sPath_New, True, True)) Then
                    Try
                        My.Computer.FileSystem.RenameDirectory(sPath_Old, sName_New)
                        i = 1
                    Catch ex As Exception
                        ExMessage("Unable to rename", sPath_Old, ex.Message, True)
                        i = -1
                    End Try

                Else
                    ExMessage("Unable to rename", sPath_Old, """" & sName_New & """ already exists", True)

                End If

            Catch ex As Exception
                ExMessage("Unable to delete", sPath_Old, "", True)
                i = -1
            End Try

        Else
            ExMessage("Unable to rename", sPath_Old, "File doesn't exist", True)

        End If

        RenameFolder = i
    End Function

    ''' <summary>
    ''' Hides a file by appending an extension to its full name, for example "b.bgl" becoming
    ''' "b.bgl.xxx". A file already ending in that extension returns 1 without renaming.
    ''' </summary>
    Friend Function DisableFile(sPath As String, sExt As String) As Integer

        If sExt = "" Then sExt = ".xxx"

        If Not sPath.EndsWith(sExt, StringComparison.OrdinalIgnoreCase) Then
            Return RenameFile(sPath, System.IO.Path.GetFileName(sPath) & sExt)
        Else
            Return 1
        End If
    End Function
    Friend Function ReEnableFile(sPath As String) As Integer

        ' Accepts either "b.bgl" or "b.bgl.xxx" and renames "b.bgl.xxx" back to "b.bgl". Only the
        ' default ".xxx" suffix is undone.
        If sPath.EndsWith(".xxx", StringComparison.OrdinalIgnoreCase) Then sPath = sPath.Substring(0, sPath.Length - 4)
        Return RenameFile(sPath & ".xxx", System.IO.Path.GetFileName(sPath))

    End Function

    Friend Function BackupFile(ByRef sPath As String) As Integer
        Return BackupFile(sPath, False, False)
    End Function
    ''' <summary>
    ''' Returns 1 after copying or recycling, 0 when the file is missing or no backup applies, and
    ''' -1 on an exception. bAlwaysBackup forces a copy even when fBackupFiles is zero or negative.
    ''' </summary>
    Friend Function BackupFile(ByRef sPath As String, bAlwaysBackup As Boolean, bNumbered As Boolean) As Integer
        ' Returns 1, 0 or -1 if an exception error

        Dim sNewName As String
        Dim iFlag As Integer
        Dim i As Integer
        Dim sFile As String
        Dim iBak As Integer

        Try
            iFlag = 0
            If FileExists(sPath) Then
                If fBackupFiles > 0 Or bAlwaysBackup Then
                    sNewName = sPath & ".bak"

                    If bNumbered Then
                        iBak = -1
                        For Each sFile In My.Computer.FileSystem.GetFiles(System.IO.Path.GetDirectoryName(sPath), FileIO.SearchOption.SearchTopLevelOnly,
                                        System.IO.Path.GetFileName(sNewName) & "*")
                            ' A suffix that cannot be parsed, such as the empty one on plain
                            ' ".bak", makes TryParse set i to 0. The plain backup therefore counts
                            ' as number 0.
                            Integer.TryParse(If(sFile, "").Substring(sNewName.Length), i)
                            If i > iBak Then iBak = i
                            Windows.Forms.Application.DoEvents()
                        Next

                        If iBak >= 0 Then sNewName &= (iBak + 1).ToString
                    End If

                    My.Computer.FileSystem.CopyFile(sPath, sNewName, True)
                    iFlag = 1

                ElseIf fBackupFiles < 0 Then  ' fBackupFiles = -1
                    ' In recycle mode the original is removed rather than copied, so afterwards
                    ' only the recycle bin holds the old contents.
                    My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    iFlag = 1
                End If
            End If

        Catch ex As Exception
            ExMessage("Unable to backup", sPath, ex.Message, True)
            iFlag = -1

        End Try

        Return iFlag
    End Function

    ''' <summary>
    ''' Returns True also when the folder did not exist. CreateFolder and RenameFolder depend on
    ''' that to treat "already gone" as success.
    ''' </summary>
    Friend Function DeleteFolder(sFolder As String, bRecycle As Boolean, bMsg As Boolean) As Boolean

        ' Delete a folder and any subfolders without prompting for confirmation.

        ' Return false in case of an exception error.

        Dim bOK As Boolean = False
        Try
            If FolderExists(sFolder, False) Then
                If bRecycle Then
                    My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else
                    My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                End If
            End If
            bOK = True

        Catch ex As Exception
            If bMsg Then ExMessage("Unable to delete folder", sFolder, ex.Message, True)

        End Try

        Return bOK

    End Function

    ''' <summary>
    ''' Builds the error text and returns it whether or not it is shown. Example: ("Unable to
    ''' delete", "C:\f.txt", "Access denied") gives "Unable to delete "C:\f.txt"." followed by a
    ''' blank line and "(ExMessage: Access denied)". An empty item is left out.
    ''' </summary>
    Friend Function ExMessage(sUnable As String, sItem As String, sExMessage As String, bMsgBox As Boolean) As String
        If sItem <> "" Then sItem = " """ & sItem & """."

        Dim s1 As String = sUnable & sItem & vbCrLf & vbCrLf & "(ExMessage: " & sExMessage & ")"
        If bMsgBox Then MsgBox(s1, MsgBoxStyle.Critical)
        ExMessage = s1

    End Function


End Module
