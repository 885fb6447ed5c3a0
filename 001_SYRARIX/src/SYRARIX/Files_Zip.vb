Imports System.IO

Namespace SYRARIX
Module Files_Zip

    ''' <summary>
    ''' Paths whose contents IsZip has already tested.
    ''' </summary>
    Friend listZipsChecked As New List(Of String)

#Region "Zip and unzip files"

    '********************************************************
    'IsZip returns an indication of whether sFile is a valid
    '.zip file
    '
    'If bCheckContents is true, the contents are tested for the
    'zip signature.  If it is false, only the file extension is
    'checked.  The input to this method should have a .zip
    'extension
    '
    'If bMsg is true, messages will be shown during the method
    '********************************************************
    '
    Friend Function IsZip(ByVal sFile As String, ByVal bCheckContents As Boolean, ByVal bMsg As Boolean) As Boolean
        Dim bSuccess As Boolean = False

        Try

            Dim idx As Integer

            If FileExists(sFile) Then
                If bCheckContents Then
                    'The default (for DotNetZip) is to check every file for the signature of Zip files in
                    'order to establish whether it is a zip file or not.  Although thorough, this has a
                    'major performance hit so we'll bypass the following if we've already checked this file
                    idx = listZipsChecked.IndexOf(sFile)
                    If idx >= 0 Then
                        bCheckContents = False
                    Else
                        ' The path is recorded only after the content test passes, so a file that
                        ' fails or throws is tested again on later calls. The list lasts for
                        ' the whole process and compares paths by exact text. A file changed on
                        ' disk is not tested again.
                    End If
                End If

                'Does the file have a valid zip extension and (if bCheckContents is true)
                'is it a valid zip file?
                bSuccess = Ionic.Zip.ZipFile.IsZipFile(sFile, bCheckContents)
                If bSuccess AndAlso bCheckContents Then listZipsChecked.Add(sFile)
                If Not bSuccess And bMsg Then MsgBox("The file """ & sFile & """ is not a .zip file type that can be extracted by this application.")
            ElseIf bMsg Then
                MsgBox("The file """ & sFile & """ does not exist")
            End If
        Catch ex As Exception
            ' Errors return False. The message only appears when bMsg is True.
            If bMsg Then ExMessage("Unable to test file", sFile, ex.Message, True)
        End Try

        Return bSuccess
    End Function

    '********************************************************
    'ZipFolder zips up the contents of folder sFolder, storing
    'the results in sFile_Compressed
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Returns: True if successful, False otherwise
    '********************************************************
    '
    Friend Function ZipFolder(sFolder As String, sFile_Compressed As String, ByVal bMsg As Boolean) As Boolean

        Try
            Using zip1 As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile
                ' Only files directly in sFolder are added; subfolders are skipped. The "" places
                ' each file at the archive root.
                For Each field As String In Directory.GetFiles(sFolder)
                    zip1.AddFile(field, "")
                Next
                zip1.Save(sFile_Compressed)
            End Using
            Return True
        Catch ex As Exception
            If bMsg Then ExMessage("Unable to zip folder", sFolder, ex.Message, True)
            Return False
        End Try
    End Function

    '********************************************************
    'UnzipFile unzips sFile_Compressed into folder sFolder
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Returns: 1 if successful,
    '         0 if the compressed file to read does not exist
    '        -1 in an exception
    '********************************************************
    '
    Friend Function UnzipFile(ByVal sFile_Compressed As String, ByVal sFolder As String, ByVal bMsg As Boolean) As Integer
        'Extract the specified file(s)
        Dim nStatus As Integer = 0

        If FileExists(sFile_Compressed, bMsg) Then
            Try
                Using zip1 As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(sFile_Compressed)
                    For Each e As Ionic.Zip.ZipEntry In zip1
                        ' Unlike the other extract methods, no ExtractExistingFileAction is given
                        ' here.
                        e.Extract(sFolder)
                        ' Entries extracted before an exception stay on disk.
                    Next
                    nStatus = 1
                End Using
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to unzip file", sFile_Compressed, ex.Message, True)
                nStatus = -1
            End Try
        Else
            nStatus = 0
        End If

        Return nStatus
    End Function
    '********************************************************
    'UnzipFile unzips named files in sFile_Compressed into folder sFolder
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Returns: 1 if successful,
    '		  0 if the compressed file to read does not exist
    '		 -1 in an exception
    '********************************************************
    '
    Friend Function UnzipFile_List(ByVal sFile_Compressed As String, ByVal sFolder As String, ByRef listEntries As List(Of String), ByVal bMsg As Boolean) As Integer
        'Extract the specified file(s)
        Dim nStatus As Integer = 0

        If FileExists(sFile_Compressed, bMsg) Then
            Try
                Using zip1 As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(sFile_Compressed)
                    For Each e As Ionic.Zip.ZipEntry In zip1
                        ' Archive names use "/" and are converted before the lookup. listEntries
                        ' must therefore hold backslash paths, matched exactly and with case. 1 is
                        ' returned even when nothing matched.
                        If listEntries.Contains(e.FileName.Replace("/", "\")) Then e.Extract(sFolder)
                    Next
                    nStatus = 1
                End Using
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to unzip file", sFile_Compressed, ex.Message, True)
                nStatus = -1
            End Try
        Else
            nStatus = 0
        End If

        Return nStatus
    End Function

    '********************************************************
    'UnzipFile_Selected unzips selected file sSelected from sFile_Compressed
    'into folder sFolder_ExtractTo
    '
    'If file sSelected is a pathed file, sSelected must be in the format:  Folder\File.ext
    'In this case, sFolder_ExtractFrom=Folder
    '
    'sFolder_ExtractTo is the path to where the file is to be extracted, but to which
    'the path in sSelected is appended unless it is empty
    '
    'Note: sSelected can specify file names with wildcard characters (* and ?), e.g., *.txt,
    'in which case all matching files found at sFolder_ExtractFrom
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Returns: 1 if successful,
    '		  0 if the compressed file to read does not exist
    '		 -1 in an exception
    '********************************************************
    '
    Friend Function UnzipFile_Selected(sFile_Compressed As String, sFolder_ExtractTo As String, ByVal sFolder_ExtractFrom As String, sSelected As String, ByVal bMsg As Boolean) As Integer
        'Extract the selected files
        Dim nStatus As Integer = 0

        If FileExists(sFile_Compressed, bMsg) Then
            ' Directory paths inside the archive use forward slashes, so the caller's backslashes
            ' are converted. Nothing is passed on unchanged.
            If sFolder_ExtractFrom IsNot Nothing Then sFolder_ExtractFrom = sFolder_ExtractFrom.Replace("\", "/")
            Try
                Using zip1 As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(sFile_Compressed)
                    zip1.ExtractSelectedEntries(sSelected, sFolder_ExtractFrom, sFolder_ExtractTo, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                    nStatus = 1
                End Using
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to unzip file", sFile_Compressed, ex.Message, True)
                nStatus = -1
            End Try
        Else
            nStatus = 0
        End If

        Return nStatus
    End Function

    '********************************************************
    'UnzipFile_Folder unzips contents of folder sFolder_toUnzip
    'from sFile_Compressed into folder sFolder_ExtractTo.
    'If bFilesOnly is true, only the files in the folder will
    'be unzipped.  If false then the files and folders contained
    'in sFolder_toUnzip will all be unzipped.
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Returns: 1 if successful,
    '		  0 if the compressed file to read does not exist
    '		 -1 in an exception
    '********************************************************
    '
    Friend Function UnzipFile_Folder(sFile_Compressed As String, sFolder_ExtractTo As String, sFolder_toUnzip As String, bFilesOnly As Boolean, ByVal bMsg As Boolean) As Integer
        'Extract all files in the folder
        Dim nStatus As Integer = 0

        If FileExists(sFile_Compressed, bMsg) Then
            Try
                ' A Nothing sFolder_toUnzip throws here, inside the Try, and gives -1.
                sFolder_toUnzip = sFolder_toUnzip.Replace("\", "/")
                ' The trailing slash keeps Data from matching Database/x.txt. Example: Data\Sub
                ' becomes Data/Sub/.
                If Not sFolder_toUnzip.EndsWith("/") Then sFolder_toUnzip += "/"

                Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(sFile_Compressed)
                    For Each s As String In zip.EntryFileNames
                        ' With bFilesOnly, the folder's own entry, such as Data/, and entries in
                        ' subfolders, such as Data/Sub/x.txt, are skipped. Each entry
                        ' keeps its full archive path below sFolder_ExtractTo.
                        If s.StartsWith(sFolder_toUnzip, StringComparison.OrdinalIgnoreCase) AndAlso (Not bFilesOnly OrElse (s.Length > sFolder_toUnzip.Length AndAlso s.IndexOf("/", sFolder_toUnzip.Length) < 0)) Then
                            zip.Item(s).Extract(sFolder_ExtractTo, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                        End If
                    Next
                    nStatus = 1
                End Using
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to unzip folder", sFile_Compressed, ex.Message, True)
                nStatus = -1
            End Try
        Else
            nStatus = 0
        End If

        Return nStatus
    End Function

    '********************************************************
    'ListZippedFolders obtains the list of folders in sFile_Compressed.
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Note: The method returns all entries in the format:
    'Folder\Folder\Folder  (no trailing or leading \) so GetDirectoryName
    'returns the name of sFile_Compressed and no subfolders
    '
    'Returns: list of folders in sFile_Compressed
    '		  nothing is returned if there is an error
    '********************************************************
    '
    Friend Function ListZippedFolders(ByVal sFile_Compressed As String, ByVal bMsg As Boolean) As List(Of String)
        Dim listFolders As New List(Of String)

        If FileExists(sFile_Compressed, bMsg) Then
            Try
                Using zip1 As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(sFile_Compressed)
                    For Each e As Ionic.Zip.ZipEntry In zip1
                        ' Only explicit folder entries end with "/"; a folder that appears only
                        ' within file paths is not listed. Example: Scenery/Textures/ becomes
                        ' Scenery\Textures. On an error or a missing file, an empty list is
                        ' returned, never Nothing.
                        If e.FileName.EndsWith("/") Then
                            listFolders.Add(e.FileName.Substring(0, e.FileName.Length - 1).Replace("/", "\"))
                        End If
                    Next
                End Using
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to list entries in zipped file", sFile_Compressed, ex.Message, True)
            End Try
        End If

        Return listFolders

    End Function

    '********************************************************
    'ListZippedFiles returns the list of files contained
    'in sFile_Compressed
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Returns: list of files in sFile_Compressed
    '		  nothing is returned if there is an error
    '********************************************************
    '
    Friend Function ListZippedFiles(ByVal sFile_Compressed As String, ByVal bMsg As Boolean) As List(Of String)
        Dim listFiles As New List(Of String)

        If FileExists(sFile_Compressed, bMsg) Then
            Try
                Using zip1 As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(sFile_Compressed)
                    For Each e As Ionic.Zip.ZipEntry In zip1
                        ' On an error or a missing file the list is returned empty, never Nothing.
                        If Not e.FileName.EndsWith("/") Then listFiles.Add(e.FileName.Replace("/", "\"))
                    Next
                End Using
            Catch ex As Exception
                If bMsg Then ExMessage("Unable to list entries in zipped file", sFile_Compressed, ex.Message, True)
            End Try
        End If

        Return listFiles
    End Function
    '********************************************************
    'CreateZip adds folder sFolderToZip to zip file sFile_Compressed.
    '
    'bDeleteOld determines what happens to an existing
    'sFile_Compressed.  True to delete the old version first,
    'false to leave an existing zip file unchanged.
    '
    'If bMsg is true, messages will be shown during the method
    '
    'Returns: true if successful, false otherwise
    '********************************************************
    '
    Friend Function CreateZip(ByVal sFile_Compressed As String, ByVal sFolderToZip As String, bDeleteOld As Boolean, ByVal bMsg As Boolean) As Boolean

        Try
            'If specified, delete existing .zip file
            If Not FileExists(sFile_Compressed) OrElse bDeleteOld AndAlso DeleteFile(sFile_Compressed, False) >= 0 Then
                'Zip sFolderToZip into sFile_Compressed
                Using zip1 As New Ionic.Zip.ZipFile
                    zip1.AddDirectory(sFolderToZip, "")
                    zip1.Save(sFile_Compressed)
                End Using
            End If

            Return True
        Catch ex As Exception
            ' This message is shown whatever bMsg is.
            ExMessage("Unable to create .zip file", sFile_Compressed, ex.Message, True)
            Return False
        End Try
    End Function
#End Region

End Module
End Namespace
