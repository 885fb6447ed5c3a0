Imports System.IO
Imports System.Text
Imports System.Math
Imports Ionic.Zip
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Binary

Namespace FS_Airfield_Lights

Module Utilities

  Friend Const CONFIRM_MSG_DURATION As Integer = 2000
  Friend Const TWO_PI As Double = 2.0 * PI
  Friend Const DEG2RAD As Double = PI / 180.0                         ' RAD = DEG x DEG2RAD
  Friend Const RAD2DEG As Double = 180.0 / PI                         ' DEG = RAD x RAD2DEG
  Friend Const FT2M As Double = 0.304801                              ' M = FT x FT2M
  Friend Const M2FT As Double = 3.28083                               ' FT = M x M2FT
  ''' <summary>
  ''' The distance constants are literals derived from DEG2M (60 nm per degree), not computed from
  ''' each other. Changing one means recomputing the constants built from it, e.g. M2DEG = 1 /
  ''' 111130.56 = 8.9984e-6.
  ''' </summary>
  Friend Const DEG2M As Double = 111130.55555555556                   ' M = DEG x DEG2M (60NM / Degree)
  Friend Const DEG2M_LAT As Double = 111130.55555555556               ' M = DEG x DEG2M (60 x 1852 = 111120) ' modified to match Google Earth ruler
  ''' <summary>
  ''' DEG2M_LON is one fixed value; no latitude factor is applied in the constant itself.
  ''' </summary>
  Friend Const DEG2M_LON As Double = 111319.44444444444               ' local longitude conversion rate in M per degree (DEG2M * cos(lat)) ' modified to match Google Earth ruler
  Friend Const M2DEG As Double = 8.998425275576774E-06                ' DEG = M x M2DEG (1 / DEG2M)
  Friend Const RAD2M As Double = 6367311.808277457                    ' M = RAD x RAD2M (DEG2M x RAD2DEG)
  Friend Const RAD2M_LAT As Double = 6367311.808277457                ' M = RAD x RAD2M (DEG2M_LAT x RAD2DEG)
  Friend Const RAD2M_LON As Double = 6378134.344407706                ' local longitude conversion rate in M per radian (DEG2M_LON * RAD2DEG): this is related to the earth radius
  Friend Const M2RAD As Double = 1.5705214855349278E-07               ' angle (rad) = distance (m) x M2RAD (DEG2RAD x M2DEG = 1 / RAD2M)
  Friend Const M2RAD_LAT As Double = 0.00000015705214855349278        ' Latitude angle (rad) = distance (m) x M2RAD (1 / RAD2M_LAT)
  Friend Const M2RAD_LON As Double = 0.00000015678565956780003        ' Longitude angle (rad) = distance (m) x M2RAD (1 / RAD2M_LON)
  Friend Const DEG2FT As Double = 364600.46058333333                  ' angle (ft) = angle (deg) x DEG2FT (DEG2M x M2FT)
  Friend Const FT2DEG As Double = 2.7427282960643416E-06              ' angle (deg) = angle (ft) x FT2DEG (M2DEG x FT2M)
  Friend Const RAD2FT As Double = 20890067.59995093                   ' angle (ft) = angle (rad) x RAD2FT (DEG2M x RAD2DEG x M2FT)
  Friend Const FT2RAD As Double = 4.78696392539366E-08                ' angle (rad) = angle (ft) x FT2RAD (DEG2RAD x M2DEG x FT2M)
  Friend Const DEG2NM As Double = 60.0
  Friend Const NM2DEG As Double = 0.016666666666666666
  ''' <summary>
  ''' NM2M is DEG2M / 60 (111130.56 / 60 = 1852.18), so one minute of latitude is one nm here,
  ''' slightly more than 1852 m.
  ''' </summary>
  Friend Const NM2M As Double = 1852.175925925926                     ' M = NM x NM2M
  Friend Const M2NM As Double = 0.0005399055165346063                 ' NM = M x M2NM
  Friend Const NM2FT As Double = 6076.674343055556                    ' FT = NM x NM2FT (NM2M x M2FT)
  Friend Const FT2NM As Double = 0.00016456369776386047               ' NM = FT x FT2NM (M2NM x FT2M)
  ''' <summary>
  ''' 1/60: one nm is one minute of latitude.
  ''' </summary>
  Friend Const NM2LAT As Double = 0.016666666666666666                ' LAT (deg) = LAT(NM) x NM2LAT

  '=============================================================================================================

  Friend Function BrowseFolders(ByRef sInitialDirectory As String, ByRef sDescription As String) As String

    ' popup a folder browser dialog box and return selected folder

    Dim oFolderDialog As New FolderBrowserDialog                                                  ' popup folder browser
    ' Returns "" when the dialog is cancelled or setting the initial path throws. The dialog is
    ' disposed in both cases because the catch does not rethrow.
    Dim sels As String = ""                                                                       ' selected folder
    If sDescription <> "" Then oFolderDialog.Description = sDescription
    Try
      oFolderDialog.SelectedPath = sInitialDirectory
      If oFolderDialog.ShowDialog = DialogResult.OK Then sels = oFolderDialog.SelectedPath
    Catch ex As Exception
      MsgBox("Your access priviveges do not include """ & sInitialDirectory & """. If you are not the Administrator, try running as Administrator.")
    End Try
    oFolderDialog.Dispose()                                                                       ' clean up
    Return sels

  End Function

  '=============================================================================================================

  Friend Function GetLastPathElement(ByRef sPath As String) As String

    ' return the last element in a path
    '
    ' Parameters:   PFD to be analysed

    Dim p As Integer = sPath.LastIndexOf("\")                                                   ' find last folder delimiter
    ' Falls back to the drive colon when there is no "\", and to the whole string when there is
    ' neither, because -1 + 1 = 0. "C:\a\b", "C:b" and "b" all give "b"; a path ending in "\"
    ' gives "".
    If p < 0 Then p = sPath.IndexOf(":")
    Return sPath.Substring(p + 1)

  End Function

  '=============================================================================================================

  Friend Function ExMessage(ByVal sUnable As String, _
                    ByVal sItem As String, _
                    ByVal sExMessage As String, _
                    ByVal bMsgBox As Boolean) As String

    ' format exception message
    '
    ' Parameters:   sUnable       "Unable to ..." message
    '               sItem         item to be added to msg
    '               sExMessage    exception string
    '               bMsgBox bMsgBox = True if a message box is to be popped up, false if the message is to be returned to the caller
    '
    ' Returns:      sMsg          full exception message

    If sItem <> "" Then sItem = " """ & sItem & """."
    ' Example: ("Unable to write", "a.txt", ...) gives "Unable to write "a.txt"." followed by a
    ' blank line and the exception text in brackets. An empty sItem adds nothing in between.
    Dim sMsg As String = sUnable & sItem & vbCrLf & vbCrLf & "(ExMessage: " & sExMessage & ")"
    If bMsgBox Then MsgBox(sMsg, MsgBoxStyle.Critical)
    Return sMsg

  End Function

  '=============================================================================================================

  Friend Function ReadTextFile(ByVal sPath As String, ByRef sFile As String) As Integer

    ' read a text file into a string
    '
    ' Parameters:   sPath path of text file
    '               sFile string to receive file
    '
    ' Returns:      0    = not found
    '               1    = read OK
    '               -1   = some i/o error

    If FileExists(sPath, False) Then
      ' Returns 0 without a message when the file is missing; sFile keeps its previous value on 0
      ' and -1. Text is decoded as ASCII, so bytes above 127 come back as "?".
      Try
        sFile = My.Computer.FileSystem.ReadAllText(sPath, Encoding.ASCII) ' read the file
        Return 1                                                          ' success
      Catch ex As Exception                                               ' handle any i/o erros
        MsgBox("Unable to read " & sPath & vbCrLf & ex.Message)
        Return -1                                                         ' i/o error
      End Try
    End If
    Return 0                                                              ' not found

  End Function

  '=============================================================================================================

  Friend Function ReadTextFile_Line(ByVal sPath As String, ByRef sFile As String()) As Integer

    ' read a text file into a string array
    '
    ' Parameters:   sPath path of text file
    '               sFile string array to receive file (one line per element)
    '
    ' Returns:      0    = not found
    '               1    = read OK
    '               -1   = some i/o error

    If FileExists(sPath, False) Then
      Try
        ' Splits only on CrLf. A file with LF-only line endings comes back as one element, and a
        ' final CrLf adds an empty last element.
        sFile = Split(My.Computer.FileSystem.ReadAllText(sPath, Encoding.ASCII), vbCrLf) ' read the file
        Return 1                                                                    ' success
      Catch ex As Exception                                                         ' handle any i/o erros
        MsgBox("Unable to read " & sPath & vbCrLf & vbCrLf & ex.Message)
        Return -1                                                                   ' i/o error
      End Try
    End If
    Return 0                                                                        ' not found

  End Function


  '=============================================================================================================

  Friend Function ReadTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String)) As Integer

    ' read a text file into a string list
    '
    ' Parameters:   sPath path of text file
    '               ListFile list to receive file (one line per element)
    '
    ' Returns:      0    = not found
    '               1    = read OK
    '               -1   = some i/o error

    Dim Reader As StreamReader = Nothing                                              ' text file reader

    ' Lines are appended to listFile, which must already exist; existing items are kept.
    If FileExists(sPath, False) Then                                                  ' does the file even exist?
      Try
        Reader = My.Computer.FileSystem.OpenTextFileReader(sPath, Encoding.ASCII)

        While Not Reader.EndOfStream
          ' ReadLine ends a line at CR, LF or CrLf, unlike the CrLf-only split in
          ' ReadTextFile_Line.
          Dim sLine As String = Reader.ReadLine()
          If sLine <> "" Then
            ' Leading NUL characters are stripped, but the loop stops when two characters remain,
            ' so a line of NULs keeps its last two.
            If sLine(0) = vbNullChar Then
              While sLine(0) = vbNullChar And sLine.Length > 2
                sLine = sLine.Substring(1)
              End While
            End If
          End If
          listFile.Add(sLine)

        End While

        Return 1                                                                    ' success
      Catch ex As Exception                                                         ' handle any i/o erros
        MsgBox("Unable to read " & sPath & vbCrLf & ex.Message)
        Return -1                                                                   ' i/o error
      Finally
        If Not Reader Is Nothing Then
          Reader.Close()
          Reader.Dispose()
        End If
      End Try
    End If
    Return 0                                                                        ' not found

  End Function

  '==================================================================================================

  Private Function GetEncoding(ByVal sPath As String) As Encoding

    ' read the encoding signature of the specfied file

    Dim fs As FileStream = Nothing                                            ' present file: text file -> bytes input stream
    ' Only the first 4 bytes are checked, so files shorter than that keep the default encoding.
    Dim buf As Byte() = New Byte(3) {}                                        ' temp array for encoding signature
    ' Encoding.Default is the system ANSI code page.
    Dim enc As Encoding = Encoding.Default                                    ' default to ASCII
    If FileExists(sPath, False) Then                                          ' anything in there?
      Try
        fs = New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.Read)
        If fs.CanSeek AndAlso fs.Read(buf, 0, 4) = 4 Then                     ' read first 4 bytes of file
          ' The marks tested are UTF-8 (239 187 191), UTF-16 little-endian (255 254), UTF-16
          ' big-endian (254 255) and UTF-32 big-endian (0 0 254 255); each selects its own encoding.
          If buf(0) = 239 AndAlso _                                           ' there's probably a more programmatic way of doing this but it does the trick
             buf(1) = 187 AndAlso _
             buf(2) = 191 Then
            enc = Encoding.UTF8
          ElseIf buf(0) = 255 AndAlso _
             buf(1) = 254 Then
            enc = Encoding.Unicode
          ElseIf buf(0) = 254 AndAlso _
             buf(1) = 255 Then
            enc = Encoding.BigEndianUnicode
          ElseIf buf(0) = 0 AndAlso _
             buf(1) = 0 AndAlso _
             buf(2) = 254 AndAlso _
             buf(3) = 255 Then
            enc = New UTF32Encoding(True, True)
          End If
        End If
      Catch
      Finally
        If Not fs Is Nothing Then
          fs.Close()
        End If
      End Try
    End If
    Return enc

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile(ByVal sPath As String,
                           ByRef sFile As String) As Boolean

    ' write a text file into a string, returns true if bytes written
    '
    ' Parameters:   sPath path of text file
    '               sFile string to be written to file

    Return WriteTextFile(sPath, sFile, False)

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile(ByVal sPath As String,
                           ByRef sFile As String, _
                           ByRef bAppend As Boolean) As Boolean

    ' write a text file into a string, returns true if bytes written
    '
    ' Parameters:   sPath path of text file
    '               sFile string to be written to file
    '               bAppend = true if file is to be appended to, false if to be overwritten

    Return WriteTextFile(sPath, sFile, bAppend, -1)

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile(ByVal sPath As String, _
                           ByRef sFile As String, _
                           ByRef bAppend As Boolean, _
                           ByVal fBackup As Integer) As Boolean

    ' write a text file into a string, returns true if bytes written
    '
    ' Parameters:   sPath   path of text file
    '               sFile   string to be written to file
    '               bAppend true if file is to be appended to, false if to be overwritten
    '               fBkUp   = 0 if no backup required
    '                       > 0 if backup required
    '                       < 0 if just log backup failiure

    Return WriteTextFile(sPath, sFile, bAppend, fBackup, Nothing)

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile(ByVal sPath As String, _
                           ByRef sFile As String, _
                           ByRef bAppend As Boolean, _
                           ByVal fBackup As Integer, ByVal enc As Encoding) As Boolean

    ' write a text file into a string, returns true if bytes written
    '
    ' Parameters:   sPath   path of text file
    '               sFile   string to be written to file
    '               bAppend true if file is to be appended to, false if to be overwritten
    '               fBkUp   = 0 if no backup required
    '                       > 0 if backup required
    '                       < 0 if just log backup failiure
    '               enc     encoding

    If fBackup = 0 OrElse BackupFile(sPath, fBackup > 0) >= 0 Then
      ' Reached only when no backup was asked for or the backup did not fail. fBackup > 0 copies
      ' to .bak first. fBackup < 0 calls BackupFile with False, which makes no copy and returns 0.
      Try
        ' The encoding must be probed before writing, because an overwrite replaces the file and
        ' its byte order mark. A missing file gets Encoding.Default.
        If enc Is Nothing Then enc = GetEncoding(sPath)                                       ' get encoding if not specified
        My.Computer.FileSystem.WriteAllText(sPath, sFile, bAppend, enc)
        Return True
      Catch ex As Exception
        ExMessage("Unable to write", sPath, ex.Message, True)
      End Try
    End If
    Return False

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile_List(ByVal sPath As String, _
                           ByRef listFile As List(Of String)) As Boolean
    ' write a text file from a string list, returns true if bytes written
    '
    ' Parameters:     
    '                 sPath path of text file
    '               listFile string list to be written to file

    Return WriteTextFile_List(sPath, listFile, False)

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile_List(ByVal sPath As String, _
                               ByRef listFile As List(Of String), _
                               ByRef bAppend As Boolean) As Boolean

    ' write a text file from a string list, returns true if bytes written
    '
    ' Parameters:   sPath     path of text file
    '               listFile string list to be written to file
    '               bAppend   true if file to be appended to, false if file to be overwritten

    Return WriteTextFile_List(sPath, listFile, bAppend, -1)

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile_List(ByVal sPath As String, _
                               ByRef listFile As List(Of String), _
                               ByRef bAppend As Boolean, _
                               ByVal fBackup As Integer) As Boolean

    ' write a text file from a string list, returns true if bytes written
    '
    ' Parameters:   sPath     path of text file
    '               listFile  string list to be written to file
    '               bAppend   true if file to be appended to, false if file to be overwritten
    '               fBackup   true if a backup copy is to be maid
    '                           = 0 if no backup required
    '                           > 0 if backup required
    '                           < 0 if just log backup failiure

    Return WriteTextFile_List(sPath, listFile, bAppend, fBackup, Nothing)

  End Function

  '=============================================================================================================

  Friend Function WriteTextFile_List(ByVal sPath As String,
                           ByRef listFile As List(Of String),
                           ByRef bAppend As Boolean,
                           ByVal fBackup As Integer,
                           ByVal enc As Encoding) As Boolean

    ' write a text file from a string list, returns true if bytes written
    '
    ' Parameters:   sPath     path of text file
    '               listFile  string list to be written to file
    '               bAppend   true if file to be appended to, false if file to be overwritten
    '               fBackup   true if a backup copy is to be maid
    '                           = 0 if no backup required
    '                           > 0 if backup required
    '                           < 0 if just log backup failiure
    '               enc       encoding

    Dim Writer As StreamWriter = Nothing                                    ' text file writer
    Dim bOK As Boolean = False
    If fBackup = 0 OrElse BackupFile(sPath, fBackup > 0) >= 0 Then          ' always backup if required to do so
      Try
        If enc Is Nothing Then enc = GetEncoding(sPath)                     ' get encoding if not specified

        ' WriteLine ends every item with CrLf, including the last, so reading the file back with
        ' ReadTextFile_Line gives an extra empty element.
        Writer = My.Computer.FileSystem.OpenTextFileWriter(sPath, bAppend, enc)

        For Each sLine As String In listFile
          Writer.WriteLine(sLine)
        Next
        bOK = True
      Catch ex As Exception
        ExMessage("Unable to write", sPath, ex.Message, True)
      Finally
        If Not Writer Is Nothing Then
          Writer.Close()
          Writer.Dispose()
        End If
      End Try
    End If
    Return bOK

  End Function

  '=============================================================================================================

  Friend Function GetMdlFile(ByVal sPath As String, _
                        ByRef data() As Byte, _
                        ByVal bMsg As Boolean) As Integer

    ' read an MDL file into a buffer, returns the number of bytes read
    '
    ' Parameters:   sPath file path
    '               data  byte() array for data.  Resized to fit data if necessary
    '               bMsg  true if a missing file is to be reported with a popup
    '
    ' Returns:      > 0        File read, # bytes read
    '               = 0        file not found, too small or i/o error

    Dim Reader As FileStream = Nothing                                        ' present file: text file -> bytes input stream
    Dim bError As Boolean = True
    Dim nByteCount As Integer
    If FileExists(sPath, bMsg) Then                                           ' check that the file exists
      Try
        Dim mdlFileInfo As New FileInfo(sPath)                                    ' MDL file info
        Reader = mdlFileInfo.OpenRead()                                           ' read the file

        ' Files of 12 bytes or fewer are treated as unusable and return 0, the same as a missing
        ' file or an I/O error.
        nByteCount = Reader.Length

        If nByteCount > 12 Then                                               ' is it big enough?
          ' data must already be an array. It is only enlarged, never shrunk, so after the call it
          ' may be longer than the returned count.
          If nByteCount > UBound(data) Then                                     '   is buffer large enougth?
            ReDim data(nByteCount - 1)                                          '     make it bigger
          End If

          Reader.Read(data, 0, nByteCount)                                      '   read the file
          bError = False
        End If
      Catch ex As Exception
        MsgBox("Unable to access file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
      Finally
        If Not Reader Is Nothing Then
          Reader.Close()
          Reader.Dispose()
        End If
      End Try

    End If

    If bError Then nByteCount = 0
    Return nByteCount

  End Function
  '=============================================================================================================

  Friend Function SaveMdlFile(ByVal sPath As String, _
                         ByRef data As Byte(), _
                         ByRef nFileSize As Integer, _
                         ByRef bBackup As Boolean) As Boolean

    ' save an MDL file, returns true if OK
    '
    ' Parameters: sPath   file path
    '             data  byte() array for data
    '             nFileSize size of file
    '             bBackup   true to backup file first
    '
    ' Returns:    true (all OK) / false (error occurred)

    Dim bError As Boolean = False
    ' Writes exactly nFileSize bytes from the start of data, replacing any existing file, so data
    ' must hold at least that many. A missing folder is created first. An empty path returns True
    ' without writing.
    Dim Writer As FileStream = Nothing                                        ' present file: text file -> bytes input stream

    If sPath <> "" And (Not bBackup OrElse BackupFile(sPath) >= 0) Then
      Try
        Dim sFolder As String = System.IO.Path.GetDirectoryName(sPath)        ' folder path
        If Not My.Computer.FileSystem.DirectoryExists(sFolder) Then           ' does it exist?
          My.Computer.FileSystem.CreateDirectory(sFolder)                     '   no: create it
        End If

        Dim mdlFileInfo As New System.IO.FileInfo(sPath)                      ' MDL file info
        Writer = mdlFileInfo.Create                                           ' create the file
        Writer.Write(data, 0, nFileSize)                                      ' write the file

      Catch ex As Exception
        MsgBox("Unable to write file """ & sPath & """." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        bError = True
      Finally
        If Not Writer Is Nothing Then
          Writer.Close()
          Writer.Dispose()
        End If
      End Try

    End If

    Return bError = False

  End Function

  '=============================================================================================================

  Friend Function ReadDataFile(ByVal sPath As String, _
                            ByRef buffer() As Byte, _
                            ByVal nOffset As Long, _
                            ByVal nBytesToRead As Integer) As Integer

    ' read into a buffer from a data file, returns the number of bytes read
    '
    ' Parameters    sPath: file path
    '               buffer: array for data.  Resized to fit data if necessary
    '               nOffset: offset into file at which reading is to be sterted (bytes)
    '               nBytesToRead: number of bytes to be read
    '
    ' Returns       >= 0     no error: No. of butes read
    '               < 0     error: stop file processing

    Dim Reader As FileStream = Nothing                                        ' data file -> bytes input stream

    ' An empty path returns 0 silently and a missing file returns 0 after a message; -1 comes only
    ' from an exception.
    If sPath = "" Then Return 0                                               ' fail silently if no file defaied (may be data page not in use)

    Dim nBytesRead As Integer = 0                                             ' No. of bytes read
    Try
      If File.Exists(sPath) Then
        Reader = File.OpenRead(sPath)                                         ' read the file to data stream
        If Reader Is Nothing Then Exit Try                                    ' in case some exception ocurred
        Dim nBytesInFile As Integer = Reader.Length                           ' file length
        ' A negative nBytesToRead means the whole file.
        If nBytesToRead < 0 Then
          nBytesToRead = nBytesInFile                                         ' reading file only: specified block wil be too long
        End If
        ' The buffer is resized to the file length, not to nBytesToRead, and its old contents are
        ' not kept.
        If nBytesToRead > UBound(buffer) Then ReDim buffer(nBytesInFile - 1)  ' make the buffer big enough

        If nOffset = 0 OrElse Reader.Seek(nOffset, SeekOrigin.Begin) = nOffset Then
          nBytesRead = Reader.Read(buffer, 0, nBytesToRead)                   ' read: return the number of bytes actually read
        End If
      Else
        MsgBox("File """ & sPath & """ does not exist.")                      ' file not found- trying to wrote to file that doesn't exist?
      End If
    Catch ex As Exception
      MsgBox("Unable to read """ & sPath & """." & vbCrLf & ex.Message)       ' i/o error
      nBytesRead = -1                                                         ' set error flag
    Finally
      If Not Reader Is Nothing Then
        Reader.Close()
        Reader.Dispose()

      End If
    End Try

    Return nBytesRead

  End Function

  '=============================================================================================================

  Friend Function WriteDataFile(ByVal sPath As String, _
                           ByVal buffer() As Byte, _
                           ByVal nOffset As Long, _
                           ByVal nBytesToRead As Integer) As Boolean

    ' write from a buffer to a data file
    '
    ' Parameters    sPath: file path
    '               buffer: array for data
    '               nOffset: offset into file at which writing is to be sterted (bytes)
    '               nBytesToRead: number of bytes to be written
    '
    ' Returns       true if OK, false if error or no file defined

    Dim Writer As FileStream = Nothing                                        ' bytes input stream -> data file
    ' With nOffset = 0, File.Create replaces any existing file. With nOffset > 0 the existing file
    ' is opened and its other bytes are kept. True means at least one byte was written past nOffset.
    Dim bOK As Boolean = False                                                ' true if write OK

    If sPath <> "" AndAlso BackupFile(sPath) >= 0 Then
      Try
        Writer = If(nOffset = 0, File.Create(sPath), File.Open(sPath, FileMode.OpenOrCreate, FileAccess.Write)) ' create the file (overwrite if already exists), or open it to write at an offset
        If Not Writer Is Nothing Then
          If nOffset = 0 OrElse _
             Writer.Seek(nOffset, SeekOrigin.Begin) = nOffset Then            ' if offset, check that we can seek to starting point (may be in tex file writing to offset 0)
            Writer.Write(buffer, 0, nBytesToRead)                             '   ok: write the data
            bOK = (Writer.Position > nOffset)
          End If
        End If
      Catch ex As Exception
        MsgBox("Unable to write """ & sPath & """." & vbCrLf & ex.Message)       ' i/o error
      Finally
        If Not Writer Is Nothing Then
          Writer.Close()
          Writer.Dispose()
        End If
      End Try
    End If
    Return bOK

  End Function

  '=============================================================================================================

  Friend Function FileExists(ByRef sPath As String, ByVal bMsg As Boolean) As Boolean

    ' Check if a file exists
    '
    ' Parameters:   sPath: path to be tested
    '               bMsg: true if error message popups wanted
    '
    ' Returns       true if file exists (and with correct access permissions), otherwise false

    Dim bExists As Boolean = False                              ' true if file exists

    ' An empty path returns False with no message. Any exception also returns False, with a
    ' message only when bMsg is True.
    If sPath <> "" Then

      Try                                                       ' test if it exists and can be read
        If My.Computer.FileSystem.FileExists(sPath) Then
          bExists = True
        Else
          If bMsg Then
            MsgBox("Can't find file """ & sPath & """")
          End If
        End If
      Catch ex As Exception
        If bMsg Then
          MsgBox("Unable to access file." & vbCrLf & vbCrLf & ex.Message)
        End If
      End Try
    End If

    Return bExists

  End Function

  '=============================================================================================================

  Friend Function FolderExists(ByRef sFolder As String, ByVal bMsg As Boolean) As Boolean

    ' Check if a folder exists
    '
    ' Parameters:   sPath: path to be reported
    '               bMsg: true if error message popups wanted
    '
    ' Returns       true if folder exists (and with correct access permissions), otherwise false

    Dim bExists As Boolean = False                            ' true if folder exists

    If sFolder <> "" Then

      Try                                                     ' test if it exists and can be read
        If My.Computer.FileSystem.DirectoryExists(sFolder) Then
          bExists = True
        Else
          If bMsg Then
            MsgBox("Can't find folder """ & sFolder & """")
          End If
        End If
      Catch ex As Exception
        If bMsg Then
          MsgBox("Unable to access folder." & vbCrLf & vbCrLf & ex.Message)
        End If
      End Try
    End If

    Return bExists

  End Function

  '=============================================================================================================

  Friend Function CopyFile(ByVal sFile_Source As String, _
                           ByVal sFile_Dest As String, _
                           ByVal bMsg As Boolean) As Integer

    ' copy a file
    '
    ' Parameters    sFile_Source path of source file
    '               sFile_Dest path of destination file
    '               bMsg true if missing error message required
    '
    ' Returns       nStt
    '               0=OK, no existing file, no message
    '               1=OK, existing file overwritten
    '               -1 = not OK

    Dim nStat As Integer                                      ' status
    ' Always overwrites sFile_Dest. Returns 1 for any copy, whether or not the destination
    ' existed, and 0 for a missing source whether or not bMsg shows a message.
    Try
      If FileExists(sFile_Source, False) Then
        My.Computer.FileSystem.CopyFile(sFile_Source, sFile_Dest, True)
        nStat = 1
      Else
        If bMsg Then
          MsgBox("File """ & sFile_Source & """ not found.")
          nStat = 0
        End If
      End If
    Catch ex As Exception
      MsgBox("Unable to copy files """ & sFile_Source & """." & vbCrLf & vbCrLf & ex.Message)
      nStat = -1
    End Try
    Return nStat

  End Function

  '=============================================================================================================

  Friend Function CopyFileToFolder(ByVal sFile_Source As String, _
                                   ByVal sFolder_Dest As String, _
                                   ByVal bMsg As Boolean) As Integer

    ' copy a file to a folder
    '
    ' Parameters    sFile_Source path of source file
    '               sFolder_Dest path of destination folder
    '               bMsg true if missing error message required
    '
    ' Returns       nStt
    '               0=OK, no existing file, no message
    '               1=OK, existing file overwritten
    '               -1 = not OK

    Return CopyFile(sFile_Source, sFolder_Dest & "\" & System.IO.Path.GetFileName(sFile_Source), bMsg)

  End Function

  '=============================================================================================================

  Friend Function CopyFiles_Wildcard(ByRef sFolder_Source As String, _
                        ByVal sFolder_Dest As String, _
                        ByVal sWildcards As String) As Boolean

    ' copy files from one folder to another
    '
    ' Parameters:   sFolder_Source source folder
    '               sFolder_Dest   destination folder
    '               sWildcards     file wildcard
    '
    ' Returns:      true if OK, false if error

    Dim bOK As Boolean = False                                                          ' true if all OK
    ' Destination names are sFolder_Dest plus the part of each path after sFolder_Source.
    ' sFolder_Source must therefore be the full path as GetFiles returns it, without a trailing
    ' "\". Example: "C:\a" with "C:\a\x.dds" copies to sFolder_Dest & "\x.dds". Existing files are
    ' overwritten, and the first failure stops the loop and returns False.
    Try
      For Each file As String In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, sWildcards)
        My.Computer.FileSystem.CopyFile(file, sFolder_Dest & file.Substring(sFolder_Source.Length), True)
      Next
      bOK = True
    Catch ex As Exception
      MsgBox("Unable to copy files." & vbCrLf & vbCrLf & ex.Message)
    End Try
    Return bOK

  End Function

  '=============================================================================================================

  Friend Function CopyFiles_List(ByRef listFiles As List(Of String),
                        ByVal sFolder_Dest As String) As String

    ' copy files from a list to a folder
    '
    ' Parameters:   listFiles    source files
    '               sFolder_Dest   destination folder
    '
    ' Returns:      the last file not copied, "" if all copied

    Dim sFiles As String = ""
    ' Keeps copying after a failure and returns only the last failed name, so earlier failures are
    ' not reported. A missing source counts as a failure because CopyFile returns 0.
    For j As Integer = 0 To listFiles.Count - 1
      If Utilities.CopyFile(listFiles(j), sFolder_Dest & "\" & System.IO.Path.GetFileName(listFiles(j)), False) <= 0 Then sFiles = listFiles(j)
    Next
    Return sFiles

  End Function

  '=============================================================================================================

  Friend Function CreateFolder(ByRef sFolder As String) As Boolean

    ' create a folder
    '
    ' Parameter:    sFolder: path
    '
    ' Returns:      true if folder now exists, false if error

    Dim bOK As Boolean = False                                                          ' true if all OK
    ' Returns True when the folder already exists.
    Try
      If Not FolderExists(sFolder, False) Then My.Computer.FileSystem.CreateDirectory(sFolder)
      bOK = True
    Catch ex As Exception
      MsgBox("Unable to create folder """ & sFolder & """." & vbCrLf & vbCrLf & ex.Message)
    End Try
    Return bOK

  End Function

  '=============================================================================================================

  Friend Function CopyFolder(ByRef sFolder_Source As String, _
                        ByVal sFolder_Dest As String, _
                        ByVal bMsg As Boolean) As Boolean

    ' copy a folder (including subfolders) to another
    '
    ' Parameters:   sFolder_Source source folder
    '               sFolder_Dest   destination folder
    '               bMsg true if missing error message required
    '
    ' Returns:      true if OK, false if error

    Dim bOK As Boolean = False                                                          ' true if all OK
    ' Merges into sFolder_Dest, overwriting files with the same name. Files already there that are
    ' not in the source stay.
    Try
      If FolderExists(sFolder_Source, False) Then
        My.Computer.FileSystem.CopyDirectory(sFolder_Source, sFolder_Dest, True)
        bOK = True
      Else
        If bMsg Then
          MsgBox("Folder """ & sFolder_Source & """ not found.")
        End If
      End If
    Catch ex As Exception
      MsgBox("Unable to copy files """ & sFolder_Source & """." & vbCrLf & vbCrLf & ex.Message)
    End Try
    Return bOK

  End Function

  '=============================================================================================================

  Friend Function CopyFolders(ByVal sFolder_Source As String, _
                       ByVal sFolder_Dest As String, _
                       ByVal sMask As String, _
                       ByVal bOverwrite As Boolean, _
                       ByVal bMsg As Boolean) As Boolean

    ' copy the subfolders matching a mask
    '
    ' Parameters:   sFolder_Source - path of source folder
    '               sFolder_Dest - path of target folder
    '               sMask - folder mask
    '               bOverWrite - true if existing folder are to be overwritten
    '               bMsg - true if failures to be reported
    '
    ' Returns       true if OK
    '               false if error has been encountered
    '
    ' Copies each subfolder of the source folder that matches the mask into the target folder

    Dim bOK As Boolean = True                                                                                   ' true if OK (no error encountered)

    ' Returns True when the source has no matching subfolders. It returns False only when the
    ' source is missing or a copy fails, and the first failure stops the loop.
    If FolderExists(sFolder_Source, False) Then                                                                 ' quit if source folders dir doesn't exist
      If sMask = "" Then sMask = "*"                                                                          ' set default mask
      For Each dir As String In My.Computer.FileSystem.GetDirectories(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, sMask)
        ' Each matched subfolder keeps its own name under sFolder_Dest.
        Dim sTarget As String = sFolder_Dest & "\" & GetLastPathElement(dir)                                  ' target path
        If Not (bOverwrite = False AndAlso FolderExists(sTarget, False)) _
           Or My.Computer.FileSystem.GetDirectories(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly).Count = 0 Then   ' don't overwrite directory unless specifically told to do so
          bOK = CopyFolder(dir, sTarget, bMsg)                                                                  ' copy folder
          If bOK = False Then Exit For                                                                          ' exit if copy failiure
        End If
      Next
    Else
      bOK = False
    End If
    Return bOK

  End Function

  '=============================================================================================================

  Friend Function RenameFile(ByVal sPath_Old As String, ByRef sName_New As String) As Integer

    ' rename a file
    '
    ' Parameters: sPath_Old - current path
    '             sName_New - new name
    '
    ' Returns:    nStt
    '             0 = file does not exist
    '             1 = rename completed OK
    '             -1 = rename failed with i/o error

    Dim nStat As Integer = 0                                                  ' status: assume no file
    ' sName_New is a name only, not a path; the file stays in its folder.
    If FileExists(sPath_Old, False) Then
      Try
        My.Computer.FileSystem.RenameFile(sPath_Old, sName_New)                 ' attempt rename
        nStat = 1                                                               ' OK
      Catch ex As Exception
        ExMessage("Unable to rename", sPath_Old, ex.Message, True)
        nStat = -1
      End Try
    End If
    Return nStat

  End Function

  '=============================================================================================================

  Friend Function DeleteFile(ByRef sPath As String) As Integer

    ' delete a file, returns status
    '
    ' Parameters: Path for file
    '
    ' Returns:    nStt
    '               0=file not found, no messages
    '               1=file found and deleted
    '               -1= some probem deleting file - message displayed

    Try
      ' A missing file returns 0 without a message.
      If FileExists(sPath, False) Then
        My.Computer.FileSystem.DeleteFile(sPath)
        Return 1
      Else
        Return 0
      End If
    Catch ex As Exception
      MsgBox("Unable to delete """ & sPath & """." & vbCrLf & vbCrLf & ex.Message)
      Return -1
    End Try

  End Function

  '=============================================================================================================

  Private Function DeleteFiles(ByVal sFolder As String, ByVal sMask As String) As Boolean

    ' delete all files in a folder
    '
    ' Parameters:   sFolder        folder
    '               sMask          file wildcards
    '
    ' Returns:      true if folder found
    '               false if folder not found

    If FolderExists(sFolder, False) Then
      ' There is no exception handling here, so an I/O error leaves the remaining files and
      ' reaches the caller. An empty mask means all files.
      If sMask = "" Then sMask = "*.*"
      For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, sMask)
        My.Computer.FileSystem.DeleteFile(sFile)
      Next
      Return True
    End If

    Return False

  End Function

  '=============================================================================================================

  Friend Function DeleteFilesInFolder(ByVal sFolder As String, _
                                      ByVal so As FileIO.SearchOption) As Integer

    ' delete files in folder
    '
    ' Parameters    sFolder       folder path
    '               so            search option
    '
    ' Returns       nStt
    '               0             No files deleted
    '               1             Some fies deleted
    '               -1            Some problem deleting a file

    Try
      ' Returns 1 whenever the folder exists, even if it held no files. Files are deleted
      ' permanently, not sent to the Recycle Bin, and OnlyErrorDialogs lets the system show its
      ' own dialog when a file fails.
      If FolderExists(sFolder, False) Then
        For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder, so)         ' get list of files
          My.Computer.FileSystem.DeleteFile(sFile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        Next
        Return 1                                                                  ' some no error
      Else
        Return 0                                                                    ' nothing to do
      End If
    Catch ex As Exception
      MsgBox("Unable to delete files from folder """ & sFolder & """." & vbCrLf & vbCrLf & ex.Message)
      Return -1                                                                   ' some problem
    End Try

  End Function

  '=============================================================================================================

  Friend Function BackupFile(ByRef sPath As String) As Integer

    ' backup a file without forcing the backup (bAlwaysBackup = false)
    '
    ' Parameters:   path to be backed up
    '
    ' Returns:      0

    BackupFile(sPath, False)

  End Function

  '================================================================================================================

  Friend Function BackupFile(ByRef sPath As String, _
                             ByVal bAlwaysBackup As Boolean) As Integer

    ' make a copy of an existing file foo.xyz -> Foo.xyz.bak
    '
    ' Parameters:   path to be backed up
    '
    ' Returns:      nStt
    '               0 = no backup made
    '               1 = backup completed OK
    '               -1 = backup failed with i/o error

    Try

      ' With bAlwaysBackup False, no copy is made and 0 is returned, so callers checking >= 0
      ' carry on. The copy is the path with ".bak" appended ("a.txt" -> "a.txt.bak") and replaces
      ' any earlier backup, so only one generation is kept.
      If bAlwaysBackup AndAlso FileExists(sPath, False) Then               ' check that seed file xist
        Dim sBakPath As String = sPath & ".bak"                           ' .bak file path
        My.Computer.FileSystem.CopyFile(sPath, sBakPath, True)            ' copy, overwriting any .bak file
        Return 1                                                          ' success
      Else
        Return 0                                                          ' no backup made
      End If

    Catch ex As Exception
      ExMessage("Unable to write", sPath, ex.Message, True)
      Return -1

    End Try

  End Function

  '=============================================================================================================

  Friend Function DeleteFolder(ByVal sFolder As String, ByVal bMsg As Boolean) As Boolean

    ' delete a folder including subfolders
    '
    ' Parameters:   sFolder        folder
    '               bMsg           show popup
    '
    ' Returns:      true if OK, false if error

    Dim bOK As Boolean = False                                                          ' true if all OK

    ' A missing folder counts as success.
    Try
      If FolderExists(sFolder, False) Then My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
      bOK = True
    Catch ex As Exception
      If bMsg Then
        MsgBox("Unable to delete folder """ & sFolder & """." & vbCrLf & vbCrLf & ex.Message)
      End If
    End Try

    Return bOK

  End Function


  '=====================================================================================================================================
  '   Zip Related Functions
  '=====================================================================================================================================

  Friend Function IsZip(ByVal sFile As String, ByVal bCheckContents As Boolean, bMsg As Boolean) As Boolean

    ' return true if file is a zip, but optionally only check file header not contents, 
    '
    ' Parameters:   sFile The path of the file
    '               bCheckContents If true, the entire file will be read and scanned. 
    '                              When false, only the ZIP directory signature at the end of the file is checked. 
    '
    ' Returns:      True if the file contains a valid zip file. 

    Dim bOK As Boolean = False                                                          ' true if OK restult
    Try
      If FileExists(sFile, False) Then
        If bCheckContents Then
          ' A full content scan reads the whole archive, so each path string that passes one
          ' goes into Common.listZipsChecked. Later calls for that path, even with
          ' bCheckContents True, only check the zip directory signature. A path that fails is
          ' scanned again, as are paths written differently for the same file.
          If Common.listZipsChecked.IndexOf(sFile) >= 0 Then                          ' only check each file once
            bCheckContents = False
          End If
        End If
        bOK = ZipFile.IsZipFile(sFile, bCheckContents)
        If bOK AndAlso bCheckContents Then Common.listZipsChecked.Add(sFile)
      End If
      ' A missing file and a non-zip file give the same message. With bMsg False, both cases just
      ' return False.
      If Not bOK And bMsg Then
        MsgBox("The file """ & sFile & """ does not exist or is not a valid .zip file")
      End If
    Catch ex As Exception
      If bMsg Then ExMessage("Unable to test file", sFile, ex.Message, True)
    End Try
    Return bOK

  End Function

  '=============================================================================================================

  Private Function EntryInFolder(ByVal sFolder As String, ByVal sEntry As String) As Boolean

    ' return true if the extract path of a zip entry lies within the extract folder

    Try
      ' Resolves the entry against the extract folder and accepts it only if the result still
      ' starts with that folder. Names with "..", a drive letter or a leading separator resolve
      ' elsewhere and are rejected, so every extract call below writes only inside its target
      ' folder. An empty folder means the current directory.
      Dim sBase As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(sFolder), ".", sFolder))
      ' The trailing separator stops a sibling folder from passing the prefix test. With base
      ' "C:\out", the entry "..\outx\a" resolves to "C:\outx\a", which starts with "C:\out" but
      ' not with "C:\out\".
      If Not sBase.EndsWith(System.IO.Path.DirectorySeparatorChar) Then sBase &= System.IO.Path.DirectorySeparatorChar
      ' Zip entry names use "/"; converting them makes Combine and GetFullPath treat them as
      ' Windows path parts.
      Dim sTarget As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(sBase, sEntry.Replace("/", "\")))
      Return sTarget.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    Catch
      ' Names with characters that are illegal in paths make GetFullPath throw. Such entries are
      ' treated as outside the folder and skipped.
      Return False
    End Try

  End Function

  '=============================================================================================================

  Friend Function ZipFolder(ByVal sFolder As String, _
                       ByVal sFile_Compressed As String, _
                       ByVal bMsg As Boolean) As Boolean

    'create a zip file given a folder to be zipped
    '
    'Parameters:    sFolder folder to be archived
    '               sFile_Compressed name of compressed output file
    '               bMsg = true if failure is to generate a msgbox
    '
    ' Returns:      True if OK
    '               False if error

    Try
      Using zip As ZipFile = New ZipFile()
        ' for each file to be archived ... archive it
        For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder)
          zip.AddFile(sFile)
        Next
        ' Only files directly in sFolder are added; subfolders are not recursed.
        zip.Save(sFile_Compressed)
      End Using
      Return True

    Catch Ex As Exception
      ' When bMsg is False, the exception falls through and the function returns the default False
      ' without a message.
      If bMsg Then
        ExMessage("Unable to zip folder", sFolder, Ex.Message, True)
        Return False
      End If
    End Try

  End Function

  '=============================================================================================================

  Friend Function UnzipFile(ByVal sFile_Compressed As String, _
                       ByVal sFolder As String, _
                       ByVal bMsg As Boolean) As Integer

    'extract files from a zip file
    '
    'Parameters:    sFile_Compressed name of compressed output file
    '               sFolder folder for extracted files
    '               bMsg = true if popup messages are required
    '
    ' Returns:      nStt,0= no file to be unzipped, 1 = OK, file unzipped, -1 sonn=e i/o error

    Dim nStat As Integer = 0                                                              ' assume no file
    If FileExists(sFile_Compressed, bMsg) Then
      Try
        Using zip As ZipFile = ZipFile.Read(sFile_Compressed)
          For Each ze As ZipEntry In zip
            ' Entries that would land outside sFolder are skipped without a message.
            If EntryInFolder(sFolder, ze.FileName) Then
              ' No overwrite action is passed here, unlike UnzipFile_Selected and
              ' UnzipFile_Folder, so the library's default for existing files applies. An
              ' exception ends the loop with -1 and leaves earlier entries extracted.
              ze.Extract(sFolder)
            End If
          Next
          nStat = 1
        End Using
      Catch ex As Exception
        If bMsg Then ExMessage("Unable to unzip file", sFile_Compressed, ex.Message, True)
        nStat = -1
      End Try
    Else
      nStat = 0
    End If
    Return nStat

  End Function

  '=============================================================================================================

  Friend Function UnzipFile_List(ByVal sFile_Compressed As String, _
                       ByVal sFolder As String, _
                       ByRef listEntries As List(Of String), _
                       ByVal bMsg As Boolean) As Integer

    'extract listed files from a zip file
    '
    ' Parameters:   sFile_Compressed name of compressed output file
    '               sFolder folder for extracted files
    '               listEntries Selected entries to extract
    '               bMsg show popup messages
    '
    ' Returns:      nStt = 0 if no file to unzip, 1 if OK, file unzipped, -1 if failed with i/o error

    Dim nStat As Integer = 0                                                        ' status 
    If FileExists(sFile_Compressed, bMsg) Then
      Try
        Using zip As ZipFile = ZipFile.Read(sFile_Compressed)                 ' extract only files on list of files to be extracted
          For Each ze As ZipEntry In zip
            ' Names are matched exactly as stored in the archive: case-sensitive, with "/"
            ' separators and any folder prefix. nStat is 1 even when no listed name matched.
            If listEntries.Contains(ze.FileName) AndAlso EntryInFolder(sFolder, ze.FileName) Then
              ze.Extract(sFolder)
            End If
          Next
          nStat = 1                                                                 ' returning OK status
        End Using

      Catch ex As Exception
        If bMsg Then ExMessage("Unable to unzip file", sFile_Compressed, ex.Message, True)
        nStat = -1                                                                '  failed
      End Try
    Else
      nStat = 0                                                                     ' no file to zip
    End If

    Return nStat

  End Function

  '=============================================================================================================

  Friend Function UnzipFile_Selected(ByVal sFile_Compressed As String, _
                       ByVal sFolder_ExtractTo As String, _
                       ByVal sFolder_ExtractFrom As String, _
                       ByVal sSelected As String, _
                       ByVal bMsg As Boolean) As Integer

    ' extract selected files from a zip file
    '
    ' Parameters:   sFile_Compressed name of compressed output file
    '               sFolder_ExtractTo folder for extracted files
    '               sFolder_ExtractFrom folder to extract form within archive
    '               nSelected selector string
    '               bMsg Display error dialog popups
    '
    ' Returns:      nStt = 0 if no file to unzip, 1 if OK, file unzipped, -1 if failed with i/o error

    Dim nStat As Integer = 0

    If FileExists(sFile_Compressed, bMsg) Then
      Try
        Using zip As ZipFile = ZipFile.Read(sFile_Compressed)                         ' extract only files in selected folder and subfolders
          ' SelectEntries takes the selection criteria and a directory path inside the archive;
          ' only entries in that directory are returned. Existing files are overwritten silently.
          For Each ze As ZipEntry In zip.SelectEntries(sSelected, sFolder_ExtractFrom)
            If EntryInFolder(sFolder_ExtractTo, ze.FileName) Then
              ze.Extract(sFolder_ExtractTo, ExtractExistingFileAction.OverwriteSilently)
            End If
          Next
          nStat = 1
        End Using

      Catch ex As Exception
        If bMsg Then ExMessage("Unable to unzip file", sFile_Compressed, ex.Message, True)
        nStat = -1                                                                      ' failed with i/o error
      End Try
    Else
      nStat = 0
    End If

    Return nStat

  End Function

  '=============================================================================================================

  Friend Function UnzipFile_Folder(ByVal sFile_Compressed As String, _
                         ByVal sFolder_ExtractTo As String, _
                         ByVal sFolder_toUnzip As String, _
                         ByVal bFilesOnly As Boolean, _
                         ByVal bMsg As Boolean) As Integer

    ' extract files in a folder (an all subfolders) to an extract folder
    '
    ' Parameters:   sFile_Compressed name of compressed output file
    '               sFolder_ExtractTo folder for extracted files
    '               sFolder_toUnzip  to extract form within archive
    '               bFilesOnly - true if only files are to be added (not din specific folder structure)
    '               bMsg Display error dialog popups

    Dim nStat As Integer = 0                                                      ' status

    If FileExists(sFile_Compressed, bMsg) Then                                    ' add anything?
      Try                                                                         ' extract only files in selected folder and subfolders
        ' Zip entry names use "/" separators. The trailing "/" stops a folder name from matching
        ' siblings that merely start with it, so "Lights" no longer matches "LightsOld/a.txt".
        If Not sFolder_toUnzip.EndsWith("/") Then sFolder_toUnzip += "/"
        Using zip As ZipFile = ZipFile.Read(sFile_Compressed)
          For Each sEntry As String In zip.EntryFileNames
            ' The prefix match ignores case.
            If sEntry.StartsWith(sFolder_toUnzip, StringComparison.OrdinalIgnoreCase) Then
              ' An entry exactly as long as the prefix is the folder's own directory entry, and
              ' bFilesOnly skips only that one. Each entry keeps its full archive path under
              ' sFolder_ExtractTo, so the archive's folder structure, including sFolder_toUnzip
              ' itself, is recreated there.
              If (Not bFilesOnly OrElse sEntry.Length > sFolder_toUnzip.Length) AndAlso EntryInFolder(sFolder_ExtractTo, sEntry) Then
                zip(sEntry).Extract(sFolder_ExtractTo, ExtractExistingFileAction.OverwriteSilently)
              End If
            End If
          Next
          nStat = 1
        End Using

      Catch ex As Exception
        If bMsg Then ExMessage("Unable to unzip folder", sFile_Compressed, ex.Message, True)
        nStat = -1                                                                      ' failed with i/o error
      End Try
    Else
      nStat = 0
    End If

    Return nStat

  End Function

  '=============================================================================================================

  Friend Function ListZippedFiles(ByVal sFile_Compressed As String, _
                           ByVal bMsg As Boolean) As List(Of String)

    ' list the files in a zip file
    '
    ' Parameters    sFile_Compressed name of compressed output file
    '
    ' Returns       list of files
    '               Zipped file list
    '
    ' Note: Does not return archived folders

    Dim l As New List(Of String)                                            ' file list: assume no files
    If FileExists(sFile_Compressed, bMsg) Then                              ' does the archive file exist?
      Try
        Using zip As ZipFile = ZipFile.Read(sFile_Compressed)
          For Each ze As ZipEntry In zip
            ' Directory entries end in "/", so this keeps files only.
            If Not ze.FileName.EndsWith("/") Then l.Add(ze.FileName)
          Next
        End Using
      Catch ex As Exception                                                 ' i/o error
        If bMsg Then ExMessage("Unable to list entries in zipped file", sFile_Compressed, ex.Message, True)
      End Try
    End If
    Return l

  End Function

  '=====================================================================================================================================

  Friend Function GetZipEntries(ByVal sFile_Compressed As String, _
                           ByVal bMsg As Boolean) As List(Of String)

    ' list the entries in a zip file
    '
    ' Parameters    sFile_Compressed name of compressed output file
    '
    ' Returns       list of entries, including archived folders

    Dim l As New List(Of String)                                            ' file list: assume no files
    If FileExists(sFile_Compressed, bMsg) Then                              ' does the archive file exist?
      Try
        Using zip As ZipFile = ZipFile.Read(sFile_Compressed)
          For Each ze As ZipEntry In zip
            l.Add(ze.FileName)
          Next
        End Using
      Catch ex As Exception                                                 ' i/o error
        If bMsg Then ExMessage("Unable to list entries in zipped file", sFile_Compressed, ex.Message, True)
      End Try
    End If
    Return l

  End Function

  '=============================================================================================================

  Friend Function CreateZip(ByVal sFile_Compressed As String, _
                       ByVal sFolderToZip As String, _
                       ByVal bDeleteOld As Boolean, _
                       ByVal bMsg As Boolean) As Boolean

    ' create a new zip file
    '
    ' Parameters:   sFile_Compressed path of zip files
    '               sFolderToZip path of folder to be archived
    '               bDeleteOld true if any existing zip file is to be replaced
    '
    ' Funtion returns true if OK, false if error

    Try
      ' If the archive exists and bDeleteOld is False, nothing is written and the function still
      ' returns True, leaving the old archive as it was.
      If Not FileExists(sFile_Compressed, False) OrElse (bDeleteOld AndAlso DeleteFile(sFile_Compressed) >= 0) Then      ' delete any existing file
        Using zip As ZipFile = New ZipFile()                        ' create the .zip file
          ' An empty directory path in the archive puts the folder's contents at the archive root
          ' rather than under the folder's name.
          zip.AddDirectory(sFolderToZip, "")                        '   add the file(s)
          zip.Save(sFile_Compressed)                                '   write the .zip file
        End Using
      End If
    Catch ex As Exception
      ExMessage("Unable to create .zip file", sFile_Compressed, ex.Message, True)
      Return False
    End Try

    Return True                                                     ' done OK

  End Function

  '=============================================================================================================================================
  '   List Routines
  '=============================================================================================================================================

  Friend Function MakeUniqueList_Int(ByRef list As List(Of Integer), _
                                     ByVal nItem As Integer) As Boolean

    ' takes a sorted list of integers, and add a new item to the list in ascending sequence
    ' Each item may appear onlt once i.e. duplicate entries not allowed
    '
    ' Function returns true if item added, false if already on list

    If Not list Is Nothing Then
      ' BinarySearch requires the list to be in ascending order already. On a miss it returns the
      ' bitwise complement of the insertion index. Example: in {2, 5, 9}, searching 7 returns -3,
      ' and -3 Xor -1 = 2, so 7 is inserted at index 2, giving {2, 5, 7, 9}.
      Dim iPos As Integer = list.BinarySearch(nItem)                  ' look for the item in the list
      If iPos < 0 Then
        list.Insert(iPos Xor -1, nItem)                               ' if not in list, insert it (Xor -1 = Not)
      End If
      Return (iPos < 0)                                               ' true if it was added, false if it was already in the list
    End If
    Return False

  End Function

  '=============================================================================================================================================

  Friend Function MakeUniqueList_Str(ByRef list As List(Of String), _
                                   ByVal sItem As String) As Boolean


    ' takes a sorted list of strings, and add a new item to the list in ascending sequence
    ' Each item may appear onlt once i.e. duplicate entries not allowed
    '
    ' Function returns true if item added, false if already on list

    If Not list Is Nothing Then
      ' The list must already be sorted with AsciiCompare, or BinarySearch can miss existing items
      ' and insert duplicates.
      Dim iPos As Integer = list.BinarySearch(sItem, New AsciiCompare)      ' look for the item in the list
      ' On a miss, -iPos is one past the insertion point, because the complement of i is -i - 1.
      ' This therefore compares with the element after the insertion point. A case-insensitive
      ' match there becomes a positive index, which counts as already present and blocks the
      ' insert.
      If iPos < 0 AndAlso
         -iPos < list.Count AndAlso
        list(-iPos).Equals(sItem, StringComparison.OrdinalIgnoreCase) Then
        iPos = -iPos
      End If
      If iPos < 0 Then
        list.Insert(iPos Xor -1, sItem)                                     ' if not in list, insert it (Xor -1 = Not)
      End If
      Return (iPos < 0)                                                     ' true if it was added, false if it was already in the list
    End If
    Return False

  End Function

  '=============================================================================================================================================

  Friend Function MakeUniqueListandCount_Str(ByRef list As List(Of String),
                           ByVal sItem As String,
                           ByVal nInc As Integer) As Boolean

    ' takes a sorted list of strings where each entry in the form "string,number", and add a new item to
    ' the list in ascending sequence, with the numeric part of the item in a counter
    ' given item "TEST" in the input list
    '     adding "TEST" will result in add "TEST,1" if "TEST" not in the list, otherwise the list item will be incremented to "TEST,n+1"
    '
    ' Function returns true if list entry has been created, false if it has been incremented

    If Not list Is Nothing Then

      ' Entries hold "name,count", so an exact match for the bare name is not expected. The
      ' complement of the miss result is the insertion point, which is where "name,count" sorts,
      ' right after "name,". Example: for list {"ALPHA,2", "TEST,3"}, sItem "TEST" and nInc 1,
      ' BinarySearch returns -2, iIns = 1, and list(1) starts with "TEST," so it becomes "TEST,4".
      Dim iIns As Integer = -list.BinarySearch(sItem & ",", New AsciiCompare) - 1
      ' The comma in the test stops "TEST" from matching "TESTS,2". sItem itself must not contain
      ' a comma, because the count is read after the first comma.
      If iIns >= list.Count OrElse Not list(iIns).StartsWith(sItem & ",") Then        ' add the item if it's not in the list
        ' A new entry starts at nInc, not at 1.
        list.Insert(iIns, sItem & "," & nInc.ToString)                                '   item .. ","+1'
        Return True
      End If
      Dim sListEntry As String = list(iIns)
      Dim iCount As Integer = sListEntry.IndexOf(",") + 1                                 ' increment entry 'item.,n' -> 'item.,n+1'
      ' Val reads the digits after the comma; a non-numeric tail counts as 0 before nInc is added.
      list(iIns) = sListEntry.Substring(0, iCount) & (Val(sListEntry.Substring(iCount)) + nInc).ToString
      Return False

    End If
    Return False

  End Function

  '=============================================================================================================================================

  ' a numeric ascii comparator for strings


  Friend Class AsciiCompare : Implements IComparer(Of String)
    ''' <summary>
    ''' String.Compare(x, y) is culture-sensitive and case-sensitive, not an ordinal character-code
    ''' compare. The second test makes strings that differ only in case compare equal, so sorting
    ''' and BinarySearch treat "abc" and "ABC" as the same item.
    ''' </summary>
    Friend Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
      Dim iRes As Integer = String.Compare(x, y)
      If iRes <> 0 And String.Compare(x, y, StringComparison.OrdinalIgnoreCase) = 0 Then iRes = 0
      Return iRes
    End Function
  End Class

  '=============================================================================================================================================

  Friend Function UniqueListMsg(ByRef list As List(Of String), _
                                ByVal bList As Boolean) As String

    ' takes a sorted list of items and returns a list of them (for output to a message)
    '
    ' Parameters:   list list of items to be listed
    '               bList true if listing for message per line, else peojected across msg box
    '
    ' Returns:      string with join elemants of list


    Dim sMsg As String = ""                                                         ' built return message
    Dim iList As Integer = list.Count - 1                                           ' insert indexes

    If iList >= 0 Then
      ' Sorts the caller's list in place, because List.Sort reorders the passed list.
      list.Sort(New AsciiCompare)
      If bList Then
        ' Per-line output starts with an extra line break: "a", "b" gives CrLf, CrLf "a", CrLf
        ' "b".
        sMsg = vbCrLf
        For j As Integer = 0 To iList
          sMsg = sMsg & vbCrLf & list(j).Trim
        Next
      Else
        ' Inline output joins items with commas and puts " and " before the last one, so
        ' {"c","a","b"} gives "a, b and c". A single item has no separator.
        For j As Integer = 0 To iList
          Dim sComma As String
          If j > 0 Then
            If j = iList Then sComma = " and " Else sComma = ", "
          Else
            sComma = ""
          End If
          sMsg = sMsg & sComma & list(j).Trim
        Next
      End If
    End If

    Return sMsg

  End Function

  '=============================================================================================================================================

  Friend Function UniqueListMsg(ByRef list As List(Of Integer), _
                                    ByVal bList As Boolean) As String

    ' return a list fro a list of itiems
    '
    ' Parameters:   list list of items to be listed
    '               bList true if listing for message per line, else peojected across msg box
    '
    ' Returns:      string with join elemants of list


    Dim sMsg As String = ""                                                         ' built return message
    Dim iList As Integer = list.Count - 1                                           ' insert indexes

    If iList >= 0 Then
      ' Same layout as the string version. The caller's list is sorted numerically in place, so
      ' {3, 1, 2} gives "1, 2 and 3".
      list.Sort()
      If bList Then
        sMsg = vbCrLf
        For j As Integer = 0 To iList
          sMsg = sMsg & vbCrLf & list(j).ToString
        Next
      Else
        For j As Integer = 0 To iList
          Dim sComma As String
          If j > 0 Then
            If j = iList Then sComma = " and " Else sComma = ", "
          Else
            sComma = ""
          End If
          sMsg = sMsg & sComma & list(j).ToString
        Next
      End If
    End If

    Return sMsg

  End Function

  '=============================================================================================================================================

  Friend Function MsgNewLine(nItem As Integer, sItem As String) As String
    Return vbCrLf & sItem & nItem.ToString
  End Function
  '=============================================================================================================================================
  '
  ' Convert between list and string

  Friend Sub AddListToString(ByRef list As List(Of String), _
                             ByRef sMsg As String)

    ' Adds the strings in a list to a string
    '
    ' Parameters:   list: List of strings to be added to the output string
    '               sMsg: Output string
    '
    ' Note:         Lines are added to sMsg in sequence


    For Each sLine As String In list
      ' Lines are appended to whatever sMsg already holds, with no separator before the first one.
      sMsg = sMsg & sLine & vbCrLf                                                    ' add each line of the string
    Next
    ' Removes the last CrLf, so "a", "b" adds "a" CrLf "b". An empty list leaves sMsg unchanged.
    If list.Count > 0 Then sMsg = sMsg.Substring(0, sMsg.Length - 2)                 ' trim off the surplus vbCrLf

  End Sub

  '=============================================================================================================================================

  Friend Sub AddStringToList(ByVal s As String, _
                             ByRef list As List(Of String))

    ' Add lines read from a string to a list
    '
    ' Parameters:   s:    String containing multiple lines
    '               list: List to accept the lines of the string
    ' Note:         Lines are added to the list in sequence

    Dim iLf As Integer = 0                                                                        ' posn of first LF in string yet to be scanned

    ' Splits only on CrLf, so a lone LF stays inside a line. A string ending in CrLf adds a final
    ' empty element, and an empty string adds one empty element. Example: "a" CrLf "b" adds "a"
    ' then "b".
    Do                                                                                            '
      Dim nLf As Integer = s.Substring(iLf).IndexOf(vbCrLf)                                       ' find position of end of next line
      If nLf >= 0 Then                                                                            ' is there another end of line?
        list.Add(s.Substring(iLf, nLf))                                                           '   yes: add the line to list
        ' +2 skips both characters of CrLf.
        iLf += nLf + 2                                                                            '   and set start of next line
      Else
        list.Add(s.Substring(iLf))                                                                ' add last line (no LF) to list
        Exit Do                                                                                   ' and quit scanne
      End If

    Loop

  End Sub

  '=============================================================================================================================================
  '    functions to work with cfg files

  Friend Function FindCfgSection(ByRef listCfg As List(Of String), _
                               ByVal iStart As Integer, _
                               ByVal sSection As String) As Integer

    ' find the start of a cfg section
    '
    ' Parameters:   listCfg  list for data being scanned, entryalread read line by line
    '               iStart posistion to start scan
    '               sSection section header, with or without leading "["
    '
    ' Returns:      line number of start of section (= 0 if start of file)
    '               = -1 if not found

    If Not sSection.StartsWith("[") Then sSection = "[" & sSection
    ' Matching is a case-insensitive prefix test on the line start, so "Light" also finds
    ' "[Lights]"; include the closing "]" for an exact header. Lines with leading spaces never
    ' match. Passing iStart past a found section finds the next section with the same name.
    Dim iSection As Integer
    For iSection = iStart To listCfg.Count - 1
      If listCfg(iSection).StartsWith(sSection, StringComparison.OrdinalIgnoreCase) Then Exit For
    Next
    ' When no line matches, the loop leaves iSection at listCfg.Count.
    If iSection >= listCfg.Count Then iSection = -1
    Return iSection

  End Function

  ''' <summary>
  ''' Returns the last line of the section: the line before the next header, or the last line of the
  ''' list. A header on the last line returns iStart itself.
  ''' </summary>
  Friend Function FindCfgSectionEnd(ByRef listCfg As List(Of String), _
                                    ByVal iStart As Integer) As Integer

    ' find the end of a cfg section
    '
    ' Parameters:   listCfg  list for data being scanned, entryalread read line by line
    '               iStart   posistion of the section header
    '
    ' Returns:      line number of end of section ((iStart value if none found)

    Dim iSection As Integer
    For iSection = iStart + 1 To listCfg.Count - 1
      If listCfg(iSection).StartsWith("[") Then Exit For
    Next
    Return iSection - 1

  End Function

  ''' <summary>
  ''' Returns the item's line index when found, which is always greater than nSectionIndex.
  ''' Otherwise it returns the negative of where the scan stopped: the next header's index, or
  ''' listCfg.Count at the end of the list. Example: with a section at 3, the next header at 7 and
  ''' the item absent, the result is -7. Returns 0 when sItem is empty or the section index is out
  ''' of range.
  ''' </summary>
  Friend Function FindCfgItem(ByRef listCfg As List(Of String), _
                               ByVal nSectionIndex As Integer, _
                               ByVal sItem As String) As Integer
    ' find the line number an item in a cfg section
    '
    ' Parameters:   listCfg  list for data being scanned, entryalread read line by line
    '               nSectonIndex current section of listcfg
    '               sItem      item to be searched for
    '
    ' Returns:      line number of item if found
    '               0 - (section end if not found)

    Dim iPos As Integer = 0
    If sItem <> "" AndAlso nSectionIndex >= 0 And nSectionIndex <= listCfg.Count - 1 Then
      For iPos = nSectionIndex + 1 To listCfg.Count - 1
        ' A name matches only when the characters after it are optional spaces and then "=", so
        ' "Color" does not match "ColorNight=...". The comparison ignores case, and lines indented
        ' with spaces never match.
        If listCfg(iPos).StartsWith(sItem, StringComparison.OrdinalIgnoreCase) AndAlso
           listCfg(iPos).Substring(sItem.Length).TrimStart.StartsWith("=") Then Exit For
        If listCfg(iPos).StartsWith("[") Then Exit For
      Next
      If iPos >= listCfg.Count OrElse listCfg(iPos).StartsWith("[") Then iPos = -iPos
    End If
    Return iPos

  End Function

  ''' <summary>
  ''' Callers see "" for a missing item, an empty value, and a value that is only a comment alike.
  ''' </summary>
  Friend Function GetCfgItem(ByRef listCfg As List(Of String), _
                             ByVal nSectionIndex As Integer, _
                             ByVal sItem As String) As String

    ' retrieve a string form from a cfg section
    '
    ' Parameters:   listCfg  list for data being scanned, entryalread read line by line
    '               nSectonIndex current section of listcfg
    '               sItem      item to be searched for
    '
    ' Returns:      string form item if found (with comment removed)
    '               "" if item not found

    If nSectionIndex >= 0 Then
      Dim iPos As Integer = FindCfgItem(listCfg, nSectionIndex, sItem)                    ' find the position of the item in the listcfg list
      ' Only a positive index means found; 0 and negative results from FindCfgItem both end with
      ' "".
      If iPos > 0 Then
        Dim sLine As String = listCfg(iPos)                                             ' line being processed
        Dim iCmt As Integer = sLine.IndexOf("=")                                        ' find the value posn
        ' The added space keeps Substring in range when "=" is the last character, so "Key=" gives
        ' "".
        sLine = (sLine & " ").Substring(iCmt + 1)                                 ' retuzrn thw value form the line
        ' A comment needs a space before "//". "Color = 255 // red" gives "255", while "Url=a//b"
        ' keeps "a//b".
        iCmt = sLine.IndexOf(" //")                                                       ' find any comment posn
        If iCmt >= 0 Then sLine = sLine.Substring(0, iCmt)                                ' remove any comment
        Return sLine.Trim
      End If
    End If

    Return ""

  End Function

  Friend Function GetCfgVarName(ByRef sCfg As String) As String

    'extract variable name from an assigment string
    '
    ' Parameters:   sCfg string containing a cfg assignment
    '
    ' Returns:      variable name as a trimmed string, or "" if no such name

    Dim nPos As Integer = sCfg.IndexOf("=")                                         ' find end of var name
    ' nPos > 0 rejects a line that starts with "=", which has no name.
    If nPos > 0 Then Return sCfg.Substring(0, nPos).Trim
    Return ""

  End Function

  '=============================================================================================================================================

  Friend Function GetStringValue(ByVal sLine As String,
                              ByVal bMayBeQuoted As Boolean) As String

    ' return a string from a config file line:  initial and final quotes stripped
    '
    ' Parameters:   sLine cfg line for which retrieve is to be done
    '               bMayBeQuuoted = true if value is ot be unquoted
    '
    ' Returns:      string value, "" if the line has no "="

    Dim p0 As Integer = -1                                                          ' position of first quote
    ' Returns the text after the first "=", trimmed. With bMayBeQuoted, the value ends at the
    ' first quote after its first character, or at the end of the line.
    Dim p1 As Integer                                                               ' position of end quote

    Dim nPos As Integer = sLine.IndexOf("=")                                        ' find "=" sign
    If nPos >= 0 Then
      sLine = sLine.Substring(nPos + 1).Trim                                        ' strip var name
      p0 = 0
      If bMayBeQuoted Then
        If sLine.StartsWith("""") Then p0 = 1                                       ' start after any initial quote
        ' The appended quote guarantees a hit. Example: for sLine "Name = "abc" x", the value is
        ' ""abc" x", p0 = 1 and the next quote gives p1 = 4, so Substring(1, 3) returns "abc".
        ' Unquoted "abc" gives p0 = 0 and p1 = 3, the whole word.
        p1 = (sLine & """").Substring(1).IndexOf("""") + 1                          ' end quote or end of line
      Else
        p1 = sLine.Length                                                           ' whole value
      End If
    Else
      p1 = sLine.Length
    End If

    ' An empty value leaves p1 equal to p0 and returns "".
    If p0 >= 0 And p1 > p0 Then Return sLine.Substring(p0, p1 - p0).Trim            ' return value
    Return ""                                                                       ' or null string

  End Function

  ''' <summary>
  ''' Val ignores blanks, always uses "." as the decimal point and stops at the first character it
  ''' cannot read. So "12.5 m" gives 12.5, and text gives 0.
  ''' </summary>
  Friend Function GetNumericValue(ByRef sLine As String,
                              ByVal bQuoted As Boolean) As Double

    ' return a number from a config file line:  initial and final quotes stripped
    '
    ' Parameters:   sLine cfg line for which retrieve is to be done
    '               bQuoted = true if value is quoted
    '
    ' Returns:      Number value

    Return Val(GetStringValue(sLine, bQuoted))

  End Function

  '========================================================================================================================================================
  '    Lat / Lon Conversion routines
  '========================================================================================================================================================

  Sub GreatCircle(ByVal Lat_Orig As Double, _
                  ByVal Lon_Orig As Double, _
                  ByVal Lat_Dest As Double, _
                  ByVal Lon_Dest As Double, _
                  ByRef nDistance As Double, _
                  ByRef nHeading As Double, _
                  ByVal bHeading As Boolean)

    ' compute great cicle distahce (and opt9onally heading) in radians from sset of LAT / LON coordinates
    '
    ' Parameters:   Lat_Orig latitude of origin (radians)
    '               Lon_Orig longitude of origin (radians)
    '               Lat_Dest latitude of origin (radians)
    '               Lon_Dest longitude of origin (radians)
    '               Distance in radians
    '               Heading at origin (radians) (if bHeading = true)
    '               True if heading in required

    ' Returns: Distance and heading as above


    Dim cosDist As Double                                                                 ' radial distance betwq=een points for temporary use
    ' Uses the spherical law of cosines, with all inputs and outputs in radians; multiply the
    ' distance by RAD2M for metres. Example: (0, 0) to (0, 0.01 east) gives cosDist = cos 0.01, a
    ' distance of 0.01 rad (about 63,673 m) and a heading of pi/2. For points closer than roughly
    ' 0.1 m, cosDist rounds to 1 and the distance comes out as 0.
    Dim sinLat_Orig As Double                                                             ' sine latitude (origin)
    Dim sinLat_Dest As Double                                                             ' sine latitude (dest)
    Dim cosLat_Orig As Double                                                             ' cos latitude (origin)
    Dim cosLat_Dest As Double                                                             ' cos latitude (origin)

    ' compute the longitude difference

    Dim nDLon As Double = Lon_Dest - Lon_Orig                                           ' longitude difference (rad)

    ' compute constant functions

    sinLat_Orig = Sin(Lat_Orig)
    sinLat_Dest = Sin(Lat_Dest)
    cosLat_Orig = Cos(Lat_Orig)
    cosLat_Dest = Cos(Lat_Dest)

    ' compute great circle distance

    cosDist = sinLat_Orig * sinLat_Dest + _
              cosLat_Orig * cosLat_Dest * Cos(-nDLon)

    ' Rounding can push the sum slightly past +-1, where Acos would return NaN.
    If cosDist > 1.0 Then                                                               ' avoid arithmetic precision errors
      cosDist = 1.0
    ElseIf cosDist < -1.0 Then
      cosDist = -1.0
    End If

    nDistance = Acos(cosDist)                                                           ' distance in radians

    ' compute the heading (if necessary)

    If nDistance > 0.0 Then                                                             ' only needed if trajectory is not trivial
      ' nHeading is written only when bHeading is True or the distance is 0. Otherwise the
      ' caller's value is left as it was.
      If bHeading Then
        ' At a pole cosLat_Orig is near 0, and the general formula below divides by it. From the
        ' north pole every course is south (pi). At the south pole TWO_PI is used, which is the
        ' same direction as 0.
        If cosLat_Orig < 0.00001 Then                                                   ' trivial case:we are at the north or soith pole
          If Lat_Orig > 0.0 Then
            nHeading = PI                                                               '   at north pole heading is always 180 degeergees
          Else
            nHeading = TWO_PI                                                           '       at south pole hdeading is always 0 degrees
          End If
        Else

          ' This is cos(heading) = (sin lat2 - sin lat1 cos d) / (sin d cos lat1). The clamp below
          ' keeps Acos defined when rounding takes the ratio past +-1.
          cosDist = (sinLat_Dest - sinLat_Orig * Cos(nDistance)) / (Sin(nDistance) * cosLat_Orig)  ' non-trivial case

          If cosDist > 1.0 Then                                                         ' lets make sure that errors do not accrue (zero divide)
            cosDist = 1.0
          ElseIf cosDist < -1.0 Then
            cosDist = -1.0
          End If
          nHeading = Acos(cosDist)
          ' Acos only gives 0..pi, which covers eastward courses. Sin(-nDLon) >= 0 means the
          ' destination is west, or due north or south, so the heading is mirrored into pi..2 pi.
          ' The result therefore runs from 0 to 2 pi, clockwise from north.
          If Sin(-nDLon) >= 0.0 Then nHeading = TWO_PI - nHeading
        End If

      End If
    Else
      ' Identical points have no defined course, so 0 is returned whatever bHeading is.
      nHeading = 0.0
    End If

  End Sub

  ''' <summary>
  ''' Distance is an angle, so convert metres with M2RAD before calling. Heading is in radians,
  ''' clockwise from north. On the long-distance branch the longitude result lies in -pi to pi.
  ''' </summary>
  Friend Sub PositionFromDistAndHeading(ByVal nLat_Orig As Double,
                                ByVal nLon_Orig As Double,
                                ByVal nDistance As Double,
                                ByVal nHeading As Double,
                                ByRef nLat_Dest As Double,
                                ByRef nLon_Dest As Double)
    ' Given the distance and heading from a starting position, compute the final location
    '
    ' Parameters:    
    '    Lat_Orig Radians
    '    Lon_Orig Radians
    '    Distance  Radians
    '    Heading    Radians
    '
    ' Returns:      
    '    Lat_Dest Radians
    '    Lon_Dest Radians

    Dim sinphi As Double                                                                 ' temporary value

    ' The threshold is 100 x M2RAD (100 x 1.5705e-7 = 1.5705e-5 rad), i.e. 100 m. Below it a flat
    ' approximation is used instead of the spherical formulas.
    If nDistance > 0.000015705214855349278 Then                                          ' more than 100 m?
      Dim sinLat_Orig As Double                                                             ' sine latitude (origin)
      Dim cosLat_Orig As Double                                                             ' cos latitude (origin)
      Dim sindist As Double
      Dim cosdist As Double

      ' compute constant functions

      sinLat_Orig = Sin(nLat_Orig)
      cosLat_Orig = Cos(nLat_Orig)
      sindist = Sin(nDistance)
      cosdist = Cos(nDistance)

      ' break computations into sections

      sinphi = sinLat_Orig * cosdist + cosLat_Orig * sindist * Cos(nHeading)
      ' sin(lat2) = sin lat1 cos d + cos lat1 sin d cos heading. The clamp keeps Asin defined when
      ' rounding takes the sum past +-1.
      If sinphi > 1.0 Then
        sinphi = 1.0
      ElseIf sinphi < -1.0 Then
        sinphi = -1.0
      End If
      nLat_Dest = Asin(sinphi)
      ' Atan2 gives the signed longitude change in -pi..pi, so east and west come out with the
      ' right sign without a separate test.
      sinphi = Atan2(Sin(nHeading) * sindist * cosLat_Orig,
                     cosdist - sinLat_Orig * Sin(nLat_Dest))
      ' Wraps the longitude. IEEERemainder by TWO_PI returns -pi..pi, so after subtracting PI the
      ' value lies in -2 pi..0 and the test below brings it back to -pi..pi. Example: lon 0 plus
      ' change 0.1 gives IEEERemainder(3.2416, 2 pi) = -3.0416, minus pi = -6.1832, plus 2 pi =
      ' 0.1. Lon 3.1 plus change 0.1 gives -3.0832, which is 3.2 - 2 pi.
      nLon_Dest = IEEERemainder((nLon_Orig + sinphi + PI), TWO_PI) - PI
      If nLon_Dest > PI Then
        nLon_Dest = nLon_Dest - TWO_PI
      ElseIf nLon_Dest < -PI Then
        nLon_Dest = nLon_Dest + TWO_PI
      End If

    Else

      ' Flat approximation: the north offset is d cos heading and the east offset is d sin
      ' heading, divided by cos of the mean latitude because meridians converge. This branch does
      ' not wrap the longitude.
      nLat_Dest = nLat_Orig + nDistance * Cos(nHeading)                                   ' short distance: flat approximation
      sinphi = Cos((nLat_Orig + nLat_Dest) / 2.0)
      If sinphi <> 0.0 Then
        nLon_Dest = nLon_Orig + nDistance * Sin(nHeading) / Cos((nLat_Orig + nLat_Dest) / 2.0)
      Else
        nLon_Dest = RAD2DEG
      End If

    End If

  End Sub


  ' Find a coarse distance between two LAT/LON points in nm. Could be used to identify any points further apart than some max. distance
  ' The longitude scale is asjusted once to the mid-point of the 2 points

  Friend Function CoarseDistance(ByVal nLat1 As Double, _
                                 ByVal nLon1 As Double, _
                                 ByVal nLat2 As Double, _
                                 ByVal nLon2 As Double) As Double

    ' quick (approximation computation of approximate distance in nm between two given LAT/LON locations. Longitude computation uses lat/lon
    ' of halfway point between the two given coordinates.
    '
    ' Parameters:   nLat1, nLon1 coordinate of start of trajectory (rad)
    '               nLat2, nLon2 corrdinate of end of trajectory (rad)
    ' Returns:      Approx. distance in nm

    Dim nNS As Double = (nLat2 - nLat1) * 3437.746770784939                             ' distance northward (nm)
    ' The factor converts radians of arc to nm, matching the stated nm result; a 0.001 rad
    ' latitude difference gives about 3.44 nm. The east-west part is scaled once by cos of the
    ' mean latitude, a flat approximation whose error grows with distance and near the poles.
    Dim [nEW] As Double = (nLon2 - nLon1) * 3437.746770784939 * Cos((nLat1 + nLat2) / 2.0) ' distance eastward (nm)
    Return Sqrt(nNS * nNS + [nEW] * [nEW])

  End Function

  ' convert a DDD°MM.mm position (as held in AFL, and used by T-TOOLS) to radians
  ' 

  Friend Function DDMMmmToRadians(ByVal sPos As String) As Double

    ' convert TT-Tools position to Radians
    '
    ' Parameters:   sPos DDD*MM.mm string containing defined position
    '
    ' Returns:      Position in radians

    Dim nPos As Double = 0.0
    ' Expects a hemisphere letter first, then degrees, "*" and minutes. Example: for "N51*
    ' 30.00'", Val reads 51 after the letter and stops at "*", minutes 30 come from after "*", and
    ' the result is 51.5 degrees = 0.8988 rad. Nothing, or strings shorter than 3 characters, give
    ' 0.
    If Not sPos Is Nothing Then
      sPos = sPos.Trim
      If sPos.Length >= 3 Then                                           ' check that TRK value indicates a pos
        nPos = Val(sPos.Substring(1))                                       ' pick up degrees value
        Dim nMinutesPos As Integer = sPos.IndexOf("*")                          ' pick up minutes
        If nMinutesPos >= 0 Then
          ' The added space keeps Substring in range when "*" is the last character.
          nPos += Val((sPos & " ").Substring(nMinutesPos + 1)) / 60.0
        End If
        ' Only "S" and "W" negate; any other first character leaves the value positive.
        If sPos(0) = "S" Or sPos(0) = "W" Then nPos = -nPos

      End If
    End If
    Return nPos * DEG2RAD

  End Function

  ''' <summary>
  ''' Degrees have at least two digits ("#00"), so longitudes over 99 get three. Minutes use five
  ''' decimals. The sign comes from the letter and the value is absolute: 51.5 degrees north gives
  ''' "N51* 30.00000'".
  ''' </summary>
  Friend Function RadiansToDDMMmm(ByVal nPos As Double,
                                bLat As Boolean) As String
    ' convert a LAT / LON position from radians to DDD°MM.mm 
    '
    ' Parameters:   nPos LAT / LON position in radians (-PI/2 to PI/2 or -PI to PI)
    '               bLat true if position is latitude
    '
    ' Returns:      DDD*MM.mm string: "N90* 00.00000'"  / "W180* 00.00000'"

    Dim s As String
    If bLat Then
      If nPos < 0.0 Then s = "S" Else s = "N"
    Else
      If nPos < 0.0 Then s = "W" Else s = "E"
    End If
    nPos = Abs(nPos * RAD2DEG)                                                                    ' position in degrees
    Dim nDeg As Double = Int(nPos)                                                                ' number of degrees
    Return s & Format(nDeg, "#00") & "* " & Format((nPos - nDeg) * 60.0, "00.00000") & "'"

  End Function

  '========================================================================================================================================================
  '    Position convert and Evaluate a Position defined in a text string  
  '========================================================================================================================================================

  ' converts a position given in AFL format "+BBB°MM.mm" to T-Tools format "+BBB*MM.ddd'" and remove illegal characters
  ' note: AFL format may accept a number without °M.dd but this should be parsed as missing thus, as should blanks and dashes
  ' however, such a string may be passed to this function if for example it is being read from an AFL file

  Friend Function PosToTToolsFormat(ByVal sPos As String) As String


    ' Strings that already contain "*" only have decimal commas changed to points. Otherwise the
    ' first space becomes "*" and "'" is appended, so "N51 30,5" gives "N51*30.5 '" and "N51" with
    ' no space gives "N51*'".
    If sPos.IndexOf("*") = -1 Then
      Dim p As Integer = (sPos & " ").IndexOf(" ")
      sPos = sPos.Substring(0, p) & "*" & (sPos & " ").Substring(p + 1) & "'"
    End If
    Return sPos.Replace(",", ".")

  End Function


  ' determine the value of a position defined in string
  '
  ' Format permitted: nnnax.xx'yy.yyy"
  '                   nnn           Integer value
  '                   a             optional any charcter (including blank or dash)
  '                   x.xx          integer or float value 0.00 - 60.00
  '                   yy.yyy        integer or float value 0.00 - 60.00
  '                   " or ' or *   optional character
  '
  ' Paramers:         sPos Position as string
  '                   nMax 90 or 180 for lat/long
  ' Returns:          Positon as +/- value, or 1000 if empty, invalid or out of range (more than or equal to nMax)

  Friend Function EvaluatePos(ByVal sPos As String, _
                              ByVal nMax As Integer) As Double

    ' bOK works inversely: it is True while parsing is unfinished or has failed, and only a clean
    ' run to the end of the string sets it False. Examples: "N51*30'15"" gives 51 + 30/60 +
    ' 15/3600 = 51.504167, "S33 52.5" gives -(33 + 52.5/60) = -33.875, and "" or "95" with nMax 90
    ' gives 1000.
    Dim bOK As Boolean = False                                                    ' true while the string has not been parsed to its end
    sPos = sPos.Replace(",", ".").Trim                                            ' decimal commas to points
    Dim sFound As String                                                          ' 1 character being scanned
    Dim fNeg As Boolean
    Dim p As Integer
    Dim e As Integer
    Dim i As Integer
    Dim n As Integer
    Dim x As Double
    Dim nResult As Double                                                         ' result being computed

    If sPos <> "" Then

      Dim sValid As String = "+-"                                                 ' sign characters
      ' nMax below 180 means latitude, so only N, S, + and - are accepted as a leading sign
      ' character. Longitude accepts E, W, + and -.
      If nMax < 180 Then                                                          '      if latitude?
        sValid = "NS" & sValid                                                    '        add the direction characters
      Else
        sValid = "EW" & sValid                                                    '        add the direction characters
      End If

      ' process any direcion character find the start of the evaluable portion of the string 

      p = 0                                                                         ' start scanning from the start
      sFound = sPos.Substring(0, 1).ToUpper                                         ' assume no starting character
      ' Any non-digit first character is skipped here. The test below then rejects it unless it is
      ' one of the allowed sign characters, so "E51" fails as a latitude.
      If Not IsNumeric(sFound) Then p = p + 1                                       ' a direcion character was found so skip the character

      bOK = True                                                                    ' invalid until the end of the string is reached
      ' Only "-", "S" and "W" make the result negative. "N", "E", "+" or a leading digit leave it
      ' positive.
      fNeg = (sFound = "-") Or (sFound = "S") Or (sFound = "W")                     ' set sign if we find an S or W

      If p = 0 Or Not (sValid.IndexOf(sFound, StringComparison.InvariantCultureIgnoreCase) = -1) Then

        ' The "|" sentinel is not a digit, so the digit scan below always stops on it without
        ' indexing past the end of the string.
        sPos = (sPos.Substring(p)).Trim & "|"                                      ' and strip out any leading direction sign and spaces and add a delimitwe to end of the string
        p = 0
        e = sPos.Length - 1
        i = 1
        While p < e
          Dim nLen As Integer = 0                                                    ' length of numeric string at start of data
          While True
            sFound = sPos(p + nLen)
            ' Digits and "." form one field, which Val then reads. Val stops at a second point, so
            ' "30.5.2" is read as 30.5.
            If "0123456789.".IndexOf(sFound, StringComparison.InvariantCultureIgnoreCase) = -1 Then Exit While
            nLen += 1                                                                ' bump field length
          End While

          If nLen = 0 Then Exit While                                                 ' not a valid position element

          x = Val(sPos.Substring(p, nLen))                                           ' try to extract posn element from field
          p += nLen                                                                  ' remove numeric field from string

          If i = 1 Then                                                               ' for first value, set start as integer degrees
            ' Degrees must be below nMax, so exactly 90 or 180 is rejected. Minutes and seconds
            ' must be below 60, and a fourth field is invalid.
            If x >= nMax Then Exit While                                              '   out of range (+-180 or +-90 degrees)
            nResult = x                                                               '   reset the result
          ElseIf i = 2 Then                                                           ' for 2nd value, decode as minutes
            If x >= 60.0 Then Exit While                                              '   out of range (0 - 60 minutes)
            nResult += x / 60.0                                                       '   add the minutes element to the result
          ElseIf i = 3 Then                                                           ' for 3rd value, decode as seconds
            If x >= 60.0 Then Exit While                                              '   out of range (0 - 60 seconds)
            nResult += x / 3600.0                                                     '   add the seconds element to the result
          Else
            Exit While
          End If

          ' One "*", "'" or """ marker may follow each field.
          If "*'""".IndexOf(sPos(p)) >= 0 Then p += 1                               ' remove any  trailing marker
          ' Running out of text directly after a field, or after its marker, is the only way to
          ' succeed.
          If p >= e Then bOK = False : Exit While                                   ' end of string reached: position is valid

          n = 0
          While (p + n < e)
            sFound = sPos.Substring(p + n, 1).ToUpper                             ' next character
            ' Skips separators such as blanks or dashes between fields. A letter stops the skip
            ' and then fails the check below, and so does a trailing separator.
            If "0123456789.,ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(sFound) >= 0 Then Exit While
            n += 1
          End While
          p = p + n
          If "0123456789.,*'""".IndexOf(sFound) = -1 Then Exit While              ' invalid stuff in string: quit loop
          i = i + 1

        End While
      End If
    Else
      bOK = True
    End If

    ' return the value, negated if necessary

    If Not bOK Then                                                            ' valid position
      If fNeg Then nResult = -nResult
    Else
      ' 1000 is outside any latitude or longitude, so callers can test for it as the failure
      ' value.
      nResult = 1000.0                                                         ' exceeds min or max for any lattitude or longitude
    End If

    Return nResult

  End Function


  ' convert a hexadecimal string to a decimal integer
  ' no error if null string, return =zero
  ' error if invalid characters, return = -1 , and msgbox displayed

  Friend Function HexStrToInt(ByVal sOffset As String) As Integer

    ' Accepts hex digits only, with optional surrounding blanks; a "0x" or "&H" prefix fails.
    ' Eight digits with the top bit set give a negative value, e.g. "FFFFFFFF" gives -1, which
    ' equals the error result.
    Try
      If sOffset = "" Then
        Return 0
      Else
        Return Integer.Parse(sOffset, System.Globalization.NumberStyles.HexNumber)
      End If

    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return -1
    End Try

  End Function

  '========================================================================================================================================================
  '    functions to conver from byte array to other types or vv
  '========================================================================================================================================================

  Friend Function GetBytesFromString_ASCII(ByRef sString As String) As Byte()

    ' convert a string to byte data
    '
    ' Parameters:   sString as string of length 0 or more
    '
    ' Returns:      byte() array with 0 or more data

    Dim coder As Encoding = Encoding.Default                                                    ' coder 00 convert from string to byte()
    Return coder.GetBytes(sString)

  End Function

  '========================================================================================================================================================

  ' Return an ASCII string from a byte array

  Friend Function GetStringFromBytes(ByRef aByte() As Byte,
                              ByVal iChr As Integer,
                              ByVal nChr As Integer) As String

    ' part of part of a data array as an ASCII string
    '
    ' Parameters:   aByte data array: byte values representing characters. Decode terminates at first null charactter (decimal value zero in the string)
    '               iChr first character of the string to return
    '               nChr length of the string to crerate
    '
    ' Returns:      string formed from characters aByte(cchr) to aByte(cChr + nChr - 1), terminating at the first null char, or at the end of the array

    Dim nLen As Integer = UBound(aByte)                                                             ' end of the array
    ' Stops at the first zero byte, after nChr characters, or at the array end, whichever comes
    ' first. A negative nChr never reaches 0, so only the other two limits apply. Example: bytes
    ' 65 66 0 67 with nChr 4 give "AB". Chr maps bytes 128-255 through the current code page.
    Dim s As String = ""
    While iChr <= nLen AndAlso Not aByte(iChr) = 0 And Not nChr = 0
      nChr -= 1
      s &= Chr(aByte(iChr))
      iChr += 1
    End While
    Return s

  End Function

  '========================================================================================================================================================
  '    convert a array of D=bytes to a string of hex data
  '========================================================================================================================================================

  Friend Function GetHexStringFromBytes(ByRef aByte() As Byte, ByVal iChr As Integer, ByVal nChr As Integer, ByVal bUpper As Boolean, ByVal bPairs As Boolean) As String

    ' convert a array of D=bytes to a string of hex data
    '
    ' Parameters:
    '     aByte  array to be read
    '     iChr   offset within that array
    '     nChr   number of bytes to be read
    '     bPairs True if the return string is to contain the specified number of bytes (2 * nchr Hex characters) separated by spaces
    '            false if the return string is to contain the hex representation of a binary number of length * nchr bytes,bytes not separated by spaces
    '     bupper True if the return string is to contain Hex characters in upper case, false if in lower case
    '
    ' Results:
    '             String as desired by anove selections, including separated byte pair, or possibly blank if the indicared bytes were within the buffer)

    Dim nLen As Integer = UBound(aByte)                                                             ' end of the array
    ' With bPairs, each byte is followed by a blank, including the last. Without it, bytes are
    ' prepended, so the range reads as a little-endian number: bytes 52, 18 (hex 34, 12) give
    ' "1234". Each byte always yields two digits.
    Dim s As String = ""                                                                            ' resuit string
    Dim hexchr As String
    If bUpper Then hexchr = "X2" Else hexchr = "x2"
    While iChr <= nLen And nChr > 0                                                                 ' add each data byte to string as hex character pules seperator
      If bPairs Then
        s &= aByte(iChr).ToString(hexchr) & " "                                                     '   separator is blank space
      Else
        s = aByte(iChr).ToString(hexchr) & s                                                        '   no separator, big-endian order (for integer, lead char last in return string)
      End If
      nChr -= 1
      iChr += 1
    End While
    Return s                                                                                        ' return the result string

  End Function

  '========================================================================================================================================================
  '    convert bytes to a string of signed ints (Singles scaled and rounded to ints)
  '========================================================================================================================================================

  Friend Function GetIntsFromSinglesFromBytes(ByRef aByte() As Byte, _
                           ByVal iStart As Integer, _
                           ByVal nInts As Integer, _
                           ByVal nMul As Integer, _
                           ByVal bMinus As Boolean) As String

    ' conversion of st of singles to the nearest ints (such as an AFD token)
    '
    ' Parameters:   aByte array to be read
    '               iStart posn of starting byte for first single
    '               nInts: number of singles to be returned in the string
    '               nMul:  multiplier applied to each single before rounding
    '               bMinus: true if a blank is to be added in place of a minus sign for positive values
    '
    ' Returns:      string containing nInts singles extracted from tge data and converted to Ints

    Dim nLen As Integer = UBound(aByte)                                                 ' end of the datal array
    ' Each value is 4 bytes, read by BitConverter in machine byte order. Fewer than 4 bytes left
    ' at iStart make ToSingle throw. At least one value must be read, because the final trim needs
    ' a non-empty string.
    Dim sSingle As String                                                               ' individual single / int to be appended to string
    Dim s As String = ""                                                                ' Result string
    While iStart <= nLen And nInts > 0                                                  ' for each byte to be extracted
      ' CInt rounds halves to even. Example: 1.234 with nMul 100 gives CInt(123.4) = 123.
      sSingle = CInt(BitConverter.ToSingle(aByte, iStart) * nMul).ToString              '   to integer as a string
      If bMinus And Not sSingle.StartsWith("-") Then sSingle = " " & sSingle            '   add blank in place of sign if required
      ' The width is the digit count of nMul, e.g. 3 for 100, so 5 becomes "  5". Longer values
      ' are not cut.
      s &= sSingle.PadLeft(nMul.ToString.Length) & " "                                  '   add the integer, right justified, to the string
      nInts -= 1
      iStart += 4
    End While
    Return s.Substring(0, s.Length - 1)                                                 ' take off trailing padding

  End Function

  '========================================================================================================================================================
  '    convert bytes to a string of formatted Singles
  '========================================================================================================================================================

  Friend Function GetSinglesFromBytes(ByRef aByte() As Byte, _
                           ByVal iStart As Integer, _
                           ByVal nSingles As Integer, _
                           ByVal sFormat As String, _
                           ByVal sSep As String, _
                           ByVal bMinus As Boolean) As String

    ' conversion of st of singles to a formatted string of singles (such as an AFD token)
    '
    ' Parameters:   aByte array to be read
    '               iStart posn of starting byte for first single
    '               nsingles: number of singles to be returned in the string
    '               sFormat as a format string for single to be written to the return paramater
    '               sSep separator string to be added at the end of each single
    '               bMinus: true if a blank is to be added in place of a minus sign for positive values
    '
    ' Returns:      string of singles, formatted according to the parameters, seperated as specifed

    Dim nLen As Integer = UBound(aByte)                                                 ' end of the datal array
    ' Same preconditions as GetIntsFromSinglesFromBytes: 4 bytes per value, and at least one value
    ' so the final trim has something to remove.
    Dim nSingle As Single                                                               ' unformatted single to be processed next
    Dim sSingle As String                                                               ' foramtted single to be appended to string
    Dim s As String = ""                                                                ' Result string
    While iStart <= nLen And nSingles > 0                                               ' for each byte to be extracted
      nSingle = BitConverter.ToSingle(aByte, iStart)                                    '   read the single
      ' ToString(sFormat) uses the current culture's decimal separator.
      sSingle = nSingle.ToString(sFormat)
      If bMinus And Not sSingle.StartsWith("-") Then sSingle = " " & sSingle            '   add blank in place of sign if required
      ' The width is the format length without "#". With "0.00" the width is 4, so 1.5 gives
      ' "1.50" and -1.5 gives "-1.50" (5 characters, not cut).
      s &= sSingle.PadLeft(sFormat.Replace("#", "").Length) & sSep                      '   add the single padded to the required length
      nSingles -= 1
      iStart += 4
    End While
    Return s.Substring(0, s.Length - sSep.Length)                                                 ' take off trailing padding

  End Function

  '========================================================================================================================================================
  '    copy an area of bytes into into another area
  '========================================================================================================================================================

  Friend Sub CopyBytes(ByVal bSource As Byte(),
                       ByRef bDest As Byte(),
                       ByRef iOffset_Source As Integer,
                       ByRef iOffset_Dest As Integer,
                       ByVal nBytes As Integer)

    ' copy data between byte arrays
    '
    ' Parameters:   bSource         source array
    '               bDest           destination array (enlarged if necessary)
    '               iOffset_Source  offset into source array (updated to byte after last copied)
    '               iOffset_Dest    offset into destination array (updated to byte after last written)
    '               nBytes          number of bytes to copy (< 0 for whole source array)
    '
    ' Routine:      copies up to nBytes from the source, stopping at the end of the source array,
    '               and pads the rest of the nBytes in the destination with nulls

    If nBytes < 0 Then nBytes = bSource.Length                                              ' if all bytes to be passed, set the number integer value
    ' Grows bDest with spare room so that repeated appends do not resize every time. The new upper
    ' bound is iOffset_Dest + nBytes + the larger of half the old upper bound and 1000. Example:
    ' with upper bound 99, offset 90 and 20 bytes, index 109 is needed, so the array becomes upper
    ' bound 1110. Preserve keeps the existing bytes.
    If UBound(bDest) < iOffset_Dest + nBytes - 1 Then                                       ' make the buffer biggr if necessiry
      ReDim Preserve bDest(iOffset_Dest + nBytes + Math.Max(UBound(bDest) \ 2, 1000))       '  creating roonm for fuyrther future expanmsion
    End If

    Dim iNul As Integer = iOffset_Dest

    ' Copies while source bytes remain. The For loop leaves iOffset_Source one past the last byte
    ' copied, and that value reaches the caller through ByRef.
    For iOffset_Source = iOffset_Source To Math.Min(iOffset_Source + nBytes, bSource.Length) - 1
      bDest(iOffset_Dest) = bSource(iOffset_Source)
      iOffset_Dest += 1
    Next

    ' Pads the rest of the nBytes block with zeros. Afterwards iOffset_Dest equals its start plus
    ' nBytes, whether or not padding was needed. With nBytes < 0 the count is the whole source
    ' length, so a non-zero source offset copies the remaining bytes and pads the difference.
    For iOffset_Dest = iOffset_Dest To iNul + nBytes - 1
      bDest(iOffset_Dest) = 0
    Next

  End Sub

  '========================================================================================================================================================

  ' Copy bytes into a new array

  Friend Function GetBytes(ByVal bSource As Byte(),
                           ByRef iOffset As Integer,
                           ByVal nBytes As Integer) As Byte()

    ' copy bytes from a byte array into a new array of nBytes (pad with null)
    '
    ' Parameters:   bSource source array
    '               iOffset offset into source array of first byte to copy
    '               nBytes Number of Bytes to be returned (< 0 for whole source array)
    '
    ' Returns:      Bytes copied
    '               iOffset points to next byte after the last one copied
    '               Length of returned byte array = nBytes

    If nBytes < 0 Then nBytes = bSource.Length                                                      ' if all bytes to be passed, set the number integer value
    ' nBytes < 0 means the whole source length, and nBytes = 0 gives an empty array. iOffset is
    ' advanced through ByRef past the bytes copied.
    Dim nDest(nBytes - 1) As Byte                                                                   ' place to build new data array
    Dim iDest As Integer                                                                            ' index into new data array

    For iDest = 0 To Math.Min(nBytes, bSource.Length - iOffset) - 1                                 ' add each byte to the new array
      nDest(iDest) = bSource(iOffset)                                                               '   isolate the value
      iOffset += 1                                                                                  '   Note start of next value
    Next

    For iDest = iDest To nBytes - iDest - 1                                                         ' pad data to nBytes
      nDest(iDest) = 0
    Next

    Return nDest                                                                                    ' done: return data arra

  End Function

  ''' <summary>
  ''' Accepts the dashed form and the other forms the Guid constructor parses. It also accepts a
  ''' dashless string, which is taken as FS9 order and reordered first. Empty or invalid input gives
  ''' Guid.Empty; New Guid is the same value.
  ''' </summary>
  Friend Function MakeGuidFromString(ByVal sGuid As String) As Guid

    ' convert from guid as a string to a guid

    Try
      If sGuid = "" Then Return New Guid                                                            ' null string, retunm null guid
      If sGuid.IndexOf("-") < 0 Then                                                                ' the guid is in fs9 format without the dashes
        sGuid = GuidFromFS9Format(sGuid)                                                            '   generate a dashed g u id
        If sGuid = "" Then Return Guid.Empty                                                        '     return null guid if invalid
      End If
      Return New Guid(sGuid)                                                                        ' can now validly decode the string into a guid
    Catch
      Return Guid.Empty                                                                             ' return an  empty guid
    End Try

  End Function

  Friend Function MakeGuidFromBytes(ByVal data As Byte(),
                                    ByVal iOffset As Integer) As Guid

    ' convert a guid held at the specified offset in a byte array to a Guid

    Dim guidBuffer As Byte() = New Byte(15) {}                                                      ' buffer for GUID foramtted for construtor
    ' CopyBytes pads with zeros when fewer than 16 bytes remain after iOffset. Only local copies
    ' of the offsets are advanced, so the caller's offset is unchanged.
    CopyBytes(data, guidBuffer, iOffset, 0, 16)                                                     ' copy the guid into the buffer

    Try
      ReDim Preserve guidBuffer(15)                                                                 ' be sure GUID is exactly 16 bytes for constructor
      ' New Guid(Byte()) reads the first three groups little-endian, so the buffer follows the
      ' Guid's in-memory layout, not the order of its printed text.
      Return New Guid(guidBuffer)                                                                   ' create the guid
    Catch
      Return Guid.Empty                                                                             ' return an  empty guid
    End Try

  End Function

  '========================================================================================================================================================

  ' Convert a guid into FS9 Format

  Friend Function GuidToFS9Format(ByVal sGuid As String) As String

    ' convert a guid in dashed format to FS9 format (undashed, mixed-endian)
    '
    ' Parameters:   sGuid Guid in .net format
    '
    ' Returns:      Guid undashed, rearranged to FS9 format: if error, return blank string
    '
    '               Guid is currently in .NET format, of one of these types 
    '                   12345678-9012-3456-7890-1234567890AB  (varnt A)
    '                   1234567890AB1234567890123456789ABC    (variant B)

    If sGuid.Length = 36 Then
      ' Validates that dashes appear only at 8, 13, 18 and 23 and that every other character is
      ' hex. Reorder example: "12345678-9012-3456-7890-1234567890AB" gives
      ' "123456783456901234129078AB907856". GuidFromFS9Format reverses it exactly.
      For nChar As Integer = sGuid.Length - 1 To 0 Step -1                                          ' validate the function: characaters inm the coorect positions
        If sGuid(nChar) = "-" Then
          If Not nChar = 8 And Not nChar = 13 And Not nChar = 18 And Not nChar = 23 Then Return ""
        Else
          If Not ("1234567890ABCDEFabcdef".IndexOf(sGuid(nChar)) >= 0) Then Return ""
        End If
      Next
      Return sGuid.Substring(0, 8) & sGuid.Substring(14, 4) & sGuid.Substring(9, 4) & sGuid.Substring(26, 2) & sGuid.Substring(24, 2) & sGuid.Substring(21, 2) & sGuid.Substring(19, 2) & sGuid.Substring(34, 2) & sGuid.Substring(32, 2) & sGuid.Substring(30, 2) & sGuid.Substring(28, 2)
    ElseIf sGuid.Length = 32 Then                                                                   ' already undashed
      ' 32-character input is returned without checking its characters.
      Return sGuid                                                                                  ' return as is
    End If
    Return ""

  End Function

  '========================================================================================================================================================

  ' Convert a guid from FS9 Format 

  Friend Function GuidFromFS9Format(ByVal sGuid As String) As String

    ' convert a guid in FS9 format (undashed, mixed-endian) to dashed format
    '
    ' Parameters:   sGuid Guid in FS9 format
    '
    ' Returns:      Guid in .net format: if error, return blank string

    If sGuid.Length = 32 Then
      For i As Integer = 0 To sGuid.Length - 1
        If Not ("1234567890ABCDEFabcdef".IndexOf(sGuid(i)) >= 0) Then Return ""
      Next
      ' Inverse of GuidToFS9Format: "123456783456901234129078AB907856" gives back
      ' "12345678-9012-3456-7890-1234567890AB".
      Return sGuid.Substring(0, 8) & "-" & sGuid.Substring(12, 4) & "-" & sGuid.Substring(8, 4) & "-" & sGuid.Substring(22, 2) & sGuid.Substring(20, 2) & "-" & sGuid.Substring(18, 2) & sGuid.Substring(16, 2) & sGuid.Substring(30, 2) & sGuid.Substring(28, 2) & sGuid.Substring(26, 2) & sGuid.Substring(24, 2)
    End If

    Return ""

  End Function

  ''' <summary>
  ''' Returns the value, "FOUND" when sItem is empty and the key exists, or "" when nothing matches.
  ''' The search runs at most twice: first directly under Software, then under Software\Wow6432Node,
  ''' where 64-bit Windows keeps the keys of 32-bit programs. An exception skips the conversion to
  ''' "", so Nothing may be returned.
  ''' </summary>
  Friend Function GetRegItem(ByVal sKey As String, _
                           ByVal sItem As String, _
                           ByVal fStrip As Boolean, _
                           ByVal sFile As String) As String

    ' find an item in the registry.  Find the Wow6432 version if not found
    '
    ' Parameters sKey registry key
    '            sItem registry item being sought
    '            fStrip true if trailing "\" is to be stripped
    '            sFile file that should exist in teh folder returned

    Dim sRegKey As String                                                             ' full registry key path
    Dim subKey As RegistryKey                                                         ' registry key

    Dim s As String = ""                                                              ' Wow6432Node prefix

    Dim sResult As String = Nothing                                                   ' return string

    Try
      Do
        ' The more specific prefix must be tested first, because every key starting with it also
        ' starts with the next, shorter prefix, and the two use different parent key names.
        If sKey.StartsWith("Prepar3D v2", StringComparison.OrdinalIgnoreCase) Then
          sRegKey = "Software\" & s & "Lockheed Martin\" & sKey
        ElseIf sKey.StartsWith("Prepar3D", StringComparison.OrdinalIgnoreCase) Then
          sRegKey = "Software\" & s & "LockheedMartin\" & sKey
        Else
          sRegKey = "Software\" & s & "Microsoft\Microsoft Games\" & sKey
        End If

        ' Hives are tried in the order LocalMachine, CurrentUser, Users. The first hive holding
        ' the key is used, even if the value is missing there.
        subKey = My.Computer.Registry.LocalMachine.OpenSubKey(sRegKey)            ' find the registry item under LocalMachine
        If subKey Is Nothing Then
          subKey = My.Computer.Registry.CurrentUser.OpenSubKey(sRegKey)           ' nothing, so try under Current_user
        End If
        If subKey Is Nothing Then
          subKey = My.Computer.Registry.Users.OpenSubKey(sRegKey)                 ' nothing found: try under Users
        End If

        If Not subKey Is Nothing Then                                             ' has the key been found somewhere in the registry?

          If Not sItem = "" Then
            sResult = subKey.GetValue(sItem)                                      ' yes: return the item
            If Not sResult Is Nothing Then
              If fStrip Then
                If sResult.EndsWith("\") Then sResult = sResult.Substring(0, sResult.Length - 1)
              End If
              ' A value whose folder lacks sFile is discarded, so the Wow6432Node pass can still
              ' find another install.
              If Not sFile = "" And Not FileExists(sResult & "\" & sFile, False) Then   ' does this match the requested file (if specified)?
                sResult = Nothing
              End If
            End If
          Else
            sResult = "FOUND"
          End If

          subKey.Close()                                                          ' close the registry
        End If

        ' Leaves after a hit or after the second pass; s is non-empty only on the second pass.
        If Not sResult Is Nothing Or Not s = "" Then Exit Do                        ' repeat check if not found and not atrready repeating
        s = "Wow6432Node\"                                                          ' if not found, repeat search on a WOW32 system

      Loop


      If sResult Is Nothing Then sResult = ""

    Catch ex As Exception
      MsgBox("Your access privileges do not include the system registry. If you are not the Administrator, try running as Administrator.")
    End Try

    Return sResult

  End Function

  '========================================================================================================================================================

  ' Create a timer

  Friend Sub MakeTimer(ByRef tmr As Timer, _
                     ByVal nInterval As Integer, _
                     ByVal p As EventHandler)

    ' create and start a timer
    '
    ' Parameters:   tmr  timer sorage area (Nothing if not already initialized)
    '               nInterval timer interval in msec
    '               p      pointer to process timer (public sub with no variables

    If Not tmr Is Nothing Then ClearTimer(tmr)                                      ' kill it if it already exists
    ' Clearing first stops and disposes any previous timer so that its handler stops firing. This
    ' Timer has Tick and Interval, so it is the Windows Forms timer and the handler runs on the UI
    ' thread. nInterval must be above 0.
    tmr = New Timer()
    AddHandler tmr.Tick, p                                                          ' we have a timer
    tmr.Interval = nInterval
    tmr.Start()

  End Sub

  '========================================================================================================================================================

  ' Clear up a timer sub

  Friend Sub ClearTimer(ByRef tmr As Timer)

    ' clear up a timer
    '
    ' Parameters:   tmr as initailized timer

    If Not tmr Is Nothing Then
      tmr.Stop()
      tmr.Dispose()
      ' Sets the caller's variable to Nothing through ByRef, so later MakeTimer or ClearTimer
      ' calls see no timer.
      tmr = Nothing
    End If

  End Sub

  ' Accept a time in any resanable human format and return a well-formed time, or "" if not a valid time

  Friend Function ValidateUserEnteredTime(ByVal sTime As String, ByVal fReformat As Boolean) As String

    ' convert user-entered time ti properly formatted string
    '
    ' Parameters:   sTime user-entered string (any format containing hh:mm:ss)
    '               fReformat convert string to correct format hh:mm
    ' Returns       "" if not a valid time
    '               A corrected format string is returned if fReformat is true

    Dim sInvalid As Boolean = False
    ' Accepts two or three fields (hours, minutes, optional seconds) of one or two digits, and
    ' only the first may be a single digit. One character that is neither a letter nor a digit may
    ' separate fields, and none is needed between digit pairs. "9:05" and "1230" are valid; "12:5"
    ' and "12:30:45:10" are not. With fReformat the result is "hh:mm" with seconds dropped ("9:05"
    ' gives "09:05"). Otherwise the trimmed input is returned.
    Dim j As Integer
    Dim value(2) As Integer

    ' Keeps only the text after the last "/", so "A/12:30" gives "12:30". The prefixed "/" makes
    ' the index line up with sTime and gives 0 when there is no "/".
    sTime = sTime.Substring(("/" & sTime).LastIndexOf("/")).Trim
    If Not sTime = "" Then
      Dim nLen As Integer = sTime.Length
      j = 0
      Dim i As Integer = 0
      ' j <= 2 limits the parse to three fields; a fourth field makes j reach 3, which fails the
      ' check below.
      While i < nLen AndAlso j <= 2                                                     ' it we should be able to find (invalid if too many)
        Dim n As Integer = 0                                                            ' 
        While n < 2 AndAlso i + n < nLen                                                ' n digits in the string?
          If "0123456789".IndexOf(sTime(i + n)) = -1 Then Exit While
          n += 1                                                                        ' bump field length
        End While
        sInvalid = (n = 0) Or (j > 0 AndAlso n = 1)                                     ' mustt't have single digit after first => error
        If sInvalid Then Exit While

        Try
          value(j) = Integer.Parse(sTime.Substring(i, n))                               ' conver to integer
        Catch ex As Exception
          sInvalid = True
        End Try

        i += n                                                                          ' skip the character just processed
        If i = nLen Then Exit While                                                     ' end if loop
        ' Letters are not skipped, so the next field finds no digit and fails.
        If "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(sTime.Substring(i, 1).ToUpper) = -1 Then i += 1        ' skip the delimiting character if it's not an number or a letter
        j += 1
      End While
    End If

    ' j counts the fields after the first: 1 for hh:mm, 2 for hh:mm:ss. Hours must be under 24,
    ' and minutes and seconds under 60.
    If sInvalid = False AndAlso j > 0 AndAlso j < 3 AndAlso value(0) < 24 AndAlso value(1) < 60 AndAlso (j = 1 Or value(2) < 60) Then
      If fReformat Then sTime = value(0).ToString("00") & ":" & value(1).ToString("00")             ' ok setime to required format
    Else
      sTime = ""                                                                                    ' not ok: clear it
    End If
    Return sTime                                                                                    ' catch alll, return the the time

  End Function

  ' Accept a time as hh:mm or hh:mm:ss and return it as minutes in day
  '
  Friend Function TimeValue(ByVal sTime As String) As Integer

    ' convert a formatted time to minutes
    '
    ' Parameters:   sTime string in format hh:mm or hh:mm:ss
    '
    ' Returns       minutes into the (GMT) day, or 0 if time is in invalid format

    If sTime.Length >= 5 And sTime.IndexOf(":") = 2 Then
      ' Needs two-digit hours with ":" at index 2; anything else returns 0, the same as "00:00".
      ' Seconds above 30 round up, 30 itself rounds down, and 23:59:45 wraps to 0. Example:
      ' "12:30:45" gives 12 x 60 + 31 = 751.
      Dim p As Integer = 0
      Dim i As Integer
      Dim value(2) As Integer
      For i = 0 To 2
        ' Val stops at ":", so each pass reads one field.
        value(i) = Val(sTime.Substring(p))
        Dim q As Integer = sTime.Substring(p).IndexOf(":")
        If q = -1 Then Exit For
        p = p + q + 1
      Next
      ' i is 1 after hh:mm and 2 after hh:mm:ss, because Exit For leaves i at the pass that found
      ' no further colon.
      If i <= 2 Then
        If i = 2 Then                                                                   ' is there a seconds value?
          If value(2) > 30 Then                                                         ' if more than 30 seconds, roind up to the next minute
            value(1) += 1
            If value(1) > 59 Then
              value(1) = 0
              value(0) += 1
              If value(0) = 24 Then value(0) = 0
            End If
          End If
        End If
      End If
      Return value(0) * 60 + value(1)
    End If
    Return 0

  End Function

  ''' <summary>
  ''' Values outside 0..1439 become "00:00". Example: 751 gives "12:31".
  ''' </summary>
  Function FormatTime(ByVal nTimeMin As Integer) As String

    ' return a time in minutes as a formatted string
    '
    ' Parameters:   Time in minutes from midnight
    '
    ' Returns       hh:mm

    If nTimeMin < 0 Or nTimeMin >= 1440 Then nTimeMin = 0

    Return (nTimeMin \ 60).ToString("00") & ":" & (nTimeMin Mod 60).ToString("00")

  End Function

  '=============================================================================================================

  Friend Function DeepCopy(ByVal obj As Object) As Object

    ' create a deep copy of an object
    '
    ' Parameters:   obj object to be copied
    '
    ' Returns:      deep copy of input object


    Dim bf As BinaryFormatter
    ' Every object in the graph must be serializable, or Serialize throws. The copy is a new graph
    ' that shares no references with obj. The result is Object and must be cast by the caller.
    Dim ms As IO.MemoryStream = New IO.MemoryStream(1000)
    bf = New BinaryFormatter()

    bf.Serialize(ms, obj)

    ' Serialize leaves the position at the end, and Deserialize must start from the beginning.
    ms.Seek(0, SeekOrigin.Begin)

    DeepCopy = bf.Deserialize(ms)

    ms.Close()

  End Function

  '=============================================================================================================

End Module

End Namespace
