' Reads and writes text files and parses the name=value and "[Section]" lines they hold. The read
' functions return 1 on success, 0 when the file is absent and -1 on error. They pick the decoding
' from the file's byte-order mark via GetEncoding. The write functions may first call BackupFile,
' then reuse the existing file's encoding when none is given. Lists filled by ReadTextFile_List
' are searched either as flat name=value lines (GetVarFromList, UpdateIniFile) or by section: the
' index that FindCfgSection returns is passed to FindCfgItem or GetCfgItem to find an item inside
' that section.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml

Module Files_Text

    ''' <summary>
    ''' Passes bNoException False, so read errors are reported through ExMessage.
    ''' </summary>
    Friend Function ReadTextFile(ByVal sPath As String,
                                 ByRef sFile As String
                                ) As Integer

        Return ReadTextFile(sPath, sFile, False)

    End Function

    ''' <summary>
    ''' sFile is assigned only when the whole read succeeds, so on a 0 or -1 result the caller's
    ''' variable keeps its previous value.
    ''' </summary>
    Friend Function ReadTextFile(ByVal sPath As String,
                                 ByRef sFile As String,
                                 ByVal bNoException As Boolean
                                ) As Integer

        Dim oReader As StreamReader = Nothing


        ' Returns 1 if the text file content was read OK, 0 if no file exists, -1 if an error occurs

        If FileExists(sPath, False) Then
            Try
                ' GetEncoding opens and closes the file on its own before this reader opens it, so
                ' each read opens the file twice.
                oReader = My.Computer.FileSystem.OpenTextFileReader(sPath, GetEncoding(sPath))
                sFile = oReader.ReadToEnd
                Return 1

            Catch ex As Exception
                If bNoException = False Then ExMessage("Unable to read", sPath, ex.Message, True)
                Return -1

            Finally
                ' The Finally block also runs after Return 1 and Return -1, so the reader is
                ' closed on every path.
                If oReader IsNot Nothing Then
                    oReader.Close()
                    oReader.Dispose()
                End If

            End Try
        Else
            Return 0
        End If

    End Function

    Friend Function ReadTextFile_Line(ByVal sPath As String,
                                      ByRef sFile() As String
                                     ) As Integer

        Return ReadTextFile_Line(sPath, sFile, False)

    End Function

    Friend Function ReadTextFile_Line(ByVal sPath As String,
                                      ByRef sFile() As String,
                                      ByVal bNoException As Boolean
                                     ) As Integer

        Dim oReader As StreamReader = Nothing


        ' Reads a text file as a string array.
        ' Returns 1 if the text file content was read OK, 0 if no file exists, -1 if an error occurs

        If FileExists(sPath, False) Then
            Try
                oReader = My.Computer.FileSystem.OpenTextFileReader(sPath, GetEncoding(sPath))
                ' Only CR+LF pairs split lines, so a file using bare LF becomes one element. A
                ' file ending in CR+LF yields a trailing empty element: "a" CRLF "b" CRLF gives
                ' {"a", "b", ""}.
                sFile = Split(oReader.ReadToEnd, vbCrLf)
                Return 1

            Catch ex As Exception
                If bNoException = False Then ExMessage("Unable to read", sPath, ex.Message, True)
                Return -1

            Finally
                If oReader IsNot Nothing Then
                    oReader.Close()
                    oReader.Dispose()
                End If

            End Try
        Else
            Return 0
        End If

    End Function

    Friend Function ReadTextFile_List(ByVal sPath As String,
                                      ByRef listFile As List(Of String)
                                     ) As Integer

        Return ReadTextFile_List(sPath, listFile, False)

    End Function

    ''' <summary>
    ''' Lines are appended to whatever the list already holds; it is not cleared. If an error occurs
    ''' partway through, the lines read before it stay in the list.
    ''' </summary>
    Friend Function ReadTextFile_List(ByVal sPath As String,
                                      ByRef listFile As List(Of String),
                                      ByVal bNoException As Boolean
                                     ) As Integer

        Dim oReader As StreamReader = Nothing


        ' IMPORTANT: The list must have been instantiated before calling the function
        ' Returns 1 if the text file content was read OK, 0 if no file exists, -1 if an error occurs

        If FileExists(sPath, False) Then
            Try
                ' Uses the byte-order-mark probe GetEncoding, as ReadTextFile and ReadTextFile_Line
                ' do, so an unmarked file is decoded as Encoding.Default.
                oReader = My.Computer.FileSystem.OpenTextFileReader(sPath, GetEncoding(sPath))

                Do While Not oReader.EndOfStream
                    ' ReadLine accepts CR, LF or CR+LF endings. Trimming removes indentation, so
                    ' the prefix tests in the section and item search functions below also match
                    ' lines that were indented in the file; blank lines become "".
                    listFile.Add(oReader.ReadLine.Trim)
                Loop

                ReadTextFile_List = 1

            Catch ex As Exception
                If bNoException = False Then ExMessage("Unable to read", sPath, ex.Message, True)
                ReadTextFile_List = -1

            Finally
                If oReader IsNot Nothing Then
                    oReader.Close()
                    oReader.Dispose()
                End If

            End Try
        Else
            ReadTextFile_List = 0
        End If

        ' Runs on all three outcomes, letting the application process pending window messages
        ' after a possibly long read.
        Application.DoEvents()

    End Function

    ''' <summary>
    ''' Each branch compares the leading bytes with the byte-order mark of the encoding it returns.
    ''' The tests are made in order and the first match wins.
    ''' </summary>
    Private Function GetEncoding(ByVal sPath As String) As Text.Encoding

        ' Return the correct encoding for the Csv file.

        Dim bytBuffer(5) As Byte
        Dim oStream As FileStream


        ' Preset result: a missing file, or one without a recognised mark, is decoded as
        ' Encoding.Default.
        GetEncoding = Encoding.Default
        If FileExists(sPath, False) Then
            ' FileShare.ReadWrite lets the probe open a file that another handle already has open
            ' for writing.
            oStream = New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' At most five bytes are read. For a shorter file the remaining buffer bytes stay 0.
            oStream.Read(bytBuffer, 0, 5)
            oStream.Close()
            If bytBuffer(0) = &HEFS AndAlso bytBuffer(1) = &HBBS AndAlso bytBuffer(2) = &HBFS Then
                Return Encoding.UTF8
            ElseIf bytBuffer(0) = &HFES AndAlso bytBuffer(1) = &HFFS Then
                Return Encoding.BigEndianUnicode
            ElseIf bytBuffer(0) = 0 AndAlso bytBuffer(1) = 0 AndAlso bytBuffer(2) = &HFES AndAlso bytBuffer(3) = &HFFS Then
                ' The arguments select big-endian byte order and emitting a byte-order mark when
                ' writing.
                Return New UTF32Encoding(True, True)
            ElseIf bytBuffer(0) = &H2BS AndAlso bytBuffer(1) = &H2FS AndAlso bytBuffer(2) = &H76S Then
                Return Encoding.UTF7
            ElseIf bytBuffer(0) = &HFES AndAlso bytBuffer(1) = &HFFS Then
                Return Encoding.GetEncoding(1201) ' UNICODE BIG
            ElseIf bytBuffer(0) = &HFFS AndAlso bytBuffer(1) = &HFES Then
                Return Encoding.GetEncoding(1200) ' UNICODE
            End If
        End If

    End Function

    ''' <summary>
    ''' Unlike GetEncoding, this relies on StreamReader's own byte-order-mark detection. An unmarked
    ''' file therefore reports UTF-8 here but Encoding.Default there. Opening a missing file throws.
    ''' </summary>
    Public Function GetFileEncoding(filePath As String) As Encoding

        Using r = New StreamReader(filePath)
            ' CurrentEncoding reflects the detected mark only after the first read; before that it
            ' reports the reader's default.
            r.Read() ' You need this!

            Return r.CurrentEncoding
        End Using

    End Function


    ''' <summary>
    ''' Defaults: overwrite rather than append, backup mode from fBackupFiles, and encoding taken
    ''' from the existing file.
    ''' </summary>
    Friend Function WriteTextFile(ByVal sPath As String,
                                  ByRef sFile As String
                                 ) As Boolean

        Return WriteTextFile(sPath, sFile, False, fBackupFiles, Nothing)

    End Function

    Friend Function WriteTextFile(ByVal sPath As String,
                                  ByRef sFile As String,
                                  ByRef bAppend As Boolean
                                 ) As Boolean

        Return WriteTextFile(sPath, sFile, bAppend, fBackupFiles, Nothing)

    End Function

    Friend Function WriteTextFile(ByVal sPath As String,
                                  ByRef sFile As String,
                                  fBackup As Integer
                                 ) As Boolean

        Return WriteTextFile(sPath, sFile, False, fBackup, Nothing)

    End Function

    Friend Function WriteTextFile(ByVal sPath As String,
                                  ByRef sFile As String,
                                  ByRef bAppend As Boolean,
                                  fBackup As Integer
                                 ) As Boolean

        Return WriteTextFile(sPath, sFile, bAppend, fBackup, Nothing)

    End Function

    ''' <summary>
    ''' fBackup 0 skips the backup. Otherwise BackupFile is called with fBackup &gt; 0 as its flag,
    ''' and the write happens only when it returns 0 or more. The result is False both when that
    ''' check fails and when writing throws.
    ''' </summary>
    Friend Function WriteTextFile(ByVal sPath As String,
                                  ByRef sFile As String,
                                  ByRef bAppend As Boolean,
                                  fBackup As Integer,
                                  enc As Encoding
                                 ) As Boolean

        ' NOTE: if encoding is VB Nothing, the correct encoding will be used. The function will not save the file
        ' with a different encoding.

        If fBackup = 0 OrElse BackupFile(sPath, fBackup > 0, False) >= 0 Then
            Try
                ' Reusing the mark found in the current file keeps a rewrite in the same encoding.
                ' A file that does not exist yet is written as Encoding.Default.
                If enc Is Nothing Then enc = GetEncoding(sPath)
                My.Computer.FileSystem.WriteAllText(sPath, sFile, bAppend, enc)
                Return True

            Catch ex As Exception
                ' Unlike the read functions, write errors are always reported.
                ExMessage("Unable to write", sPath, ex.Message, True)

            End Try
        End If

        Return False

    End Function

    Friend Function WriteTextFile_List(ByVal sPath As String,
                                       ByRef listFile As List(Of String)
                                      ) As Boolean

        Return WriteTextFile_List(sPath, listFile, False, fBackupFiles, Nothing)

    End Function

    Friend Function WriteTextFile_List(ByVal sPath As String,
                                       ByRef listFile As List(Of String),
                                       ByVal bAppend As Boolean
                                      ) As Boolean
        ' Passes -1 instead of fBackupFiles, so BackupFile still runs but with its flag False.
        Return WriteTextFile_List(sPath, listFile, bAppend, -1, Nothing)
    End Function

    Friend Function WriteTextFile_List(ByVal sPath As String,
                                       ByRef listFile As List(Of String),
                                       fBackup As Integer
                                      ) As Boolean

        Return WriteTextFile_List(sPath, listFile, False, fBackup, Nothing)

    End Function

    Friend Function WriteTextFile_List(ByVal sPath As String,
                                       ByRef listFile As List(Of String),
                                       ByVal bAppend As Boolean,
                                       fBackup As Integer
                                      ) As Boolean

        Return WriteTextFile_List(sPath, listFile, bAppend, fBackup, Nothing)

    End Function

    Friend Function WriteTextFile_List(ByVal sPath As String,
                                       ByRef listFile As List(Of String),
                                       fBackup As Integer,
                                       enc As Encoding
                                      ) As Boolean

        Return WriteTextFile_List(sPath, listFile, False, fBackup, enc)

    End Function

    ''' <summary>
    ''' Unlike WriteTextFile, this creates the missing parent folder. Each element is written with
    ''' WriteLine, so the file ends with a line break. Writing back a list read by ReadTextFile_List
    ''' keeps the trimmed text, not the original indentation.
    ''' </summary>
    Friend Function WriteTextFile_List(ByVal sPath As String,
                                       ByRef listFile As List(Of String),
                                       ByVal bAppend As Boolean,
                                       fBackup As Integer,
                                       enc As Encoding
                                      ) As Boolean
        ' IMPORTANT: The list must have been instantiated before calling the function

        Dim oWriter As StreamWriter = Nothing
        ' Holds the folder path first, then serves as the loop variable for the lines.
        Dim sLine As String

        ' Preset result, returned when the backup check fails or an exception is caught.
        WriteTextFile_List = False
        If fBackup = 0 OrElse BackupFile(sPath, fBackup > 0, False) >= 0 Then
            Try
                sLine = Path.GetDirectoryName(sPath)
                If Not FolderExists(sLine) Then CreateFolder(sLine, False)
                If enc Is Nothing Then enc = GetEncoding(sPath)
                ' bAppend True adds to the end of an existing file; False replaces its content.
                oWriter = My.Computer.FileSystem.OpenTextFileWriter(sPath, bAppend, enc)

                For Each sLine In listFile
                    oWriter.WriteLine(sLine)
                Next

                ' Finally still runs after this Return, so the writer is closed and its buffered
                ' text written out.
                Return True

            Catch ex As Exception
                ExMessage("Unable to write", sPath, ex.Message, True)

            Finally
                If oWriter IsNot Nothing Then
                    oWriter.Close()
                    oWriter.Dispose()
                End If
            End Try
        End If

    End Function


    ''' <summary>
    ''' doc must already be instantiated. Decoding uses GetFileEncoding, so unmarked files are read
    ''' as UTF-8. Because Load receives already-decoded text, any encoding declaration inside the
    ''' XML is not used for decoding.
    ''' </summary>
    Friend Function ReadXmlFile(ByVal sPath As String,
                                ByRef doc As XmlDocument
                               ) As Integer

        Dim oReader As StreamReader = Nothing
        Dim sFile As String


        ' Returns 1 if the text file content was read OK, 0 if no file exists, -1 if an error occurs

        If FileExists(sPath, False) Then
            Try
                oReader = My.Computer.FileSystem.OpenTextFileReader(sPath, GetFileEncoding(sPath))
                ' Next assignment is important because it prevents disposal of the stream reader,
                ' which would prevent the app from re-reading or re-writing the file:
                sFile = oReader.ReadToEnd
                ' With no resolver, Load does not fetch external resources such as DTDs or
                ' external entities.
                doc.XmlResolver = Nothing
                doc.Load(New StringReader(sFile))
                ReadXmlFile = 1

            Catch ex As Exception
                ExMessage("Unable to read", sPath, ex.Message, True)
                ReadXmlFile = -1

            Finally
                If oReader IsNot Nothing Then
                    oReader.Close()
                    oReader.Dispose()
                End If

            End Try
        Else
            ReadXmlFile = 0
        End If

        Application.DoEvents()

    End Function

    '==========================================================================================
    ' Variable / item functions


    Friend Function GetIniVar(ByVal sField As String,
                              ByRef listVar As List(Of String)
                             ) As String
        ' Same lookup as GetVarFromList.
        Return GetVarFromList(sField, listVar)
    End Function

    Friend Sub UpdateIniFile(ByVal sName As String,
                             ByVal sValue As String,
                             ByRef listini As List(Of String)
                            )

        ' NOTE: Always adds the new variable to the list, thus avoiding a (new) list sort

        Dim i As Integer

        ' Searching from the end means the last matching line is the one that gets replaced. The
        ' match ignores case and needs "=" after sName, with only whitespace between.
        For i = listini.Count - 1 To 0 Step -1
            ' Example: sName "Width" matches "width = 5", but not "WidthMax=3", because the rest
            ' "Max=3" does not start with "=".
            If listini(i).StartsWith(sName, StringComparison.InvariantCultureIgnoreCase) AndAlso
               listini(i).Substring(sName.Length).Trim.StartsWith("=") Then
                ' The replacement uses the bare form name=value, so any spacing or trailing text
                ' on the old line is lost.
                listini(i) = sName & "=" & sValue
                Exit For
            End If
        Next

        ' A completed Step -1 loop leaves i at -1, including for an empty list, while Exit For
        ' leaves i at the matched index. The line is therefore appended only when nothing matched.
        If i < 0 Then listini.Add(sName & "=" & sValue)

    End Sub

    ''' <summary>
    ''' Searches from the top, so with duplicate names the first line is read, whereas UpdateIniFile
    ''' replaces the last one.
    ''' </summary>
    Friend Function GetVarFromList(ByVal sField As String,
                                   ByRef listVar As List(Of String)
                                  ) As String

        ' Returns the value of a variable. Returns an empty string is the var is not found

        For i = 0 To listVar.Count - 1
            Dim sLine = listVar(i)
            If sLine.StartsWith(sField, StringComparison.InvariantCultureIgnoreCase) Then
                If sLine.Substring(sField.Length).Trim.StartsWith("=") Then
                    ' Quoted mode: for Name = "a b" x the result is a b.
                    Return GetStringValue(sLine, True)
                End If
            End If
        Next

        Return ""

    End Function


    ''' <summary>
    ''' Only the leading "[" is added and the test is a prefix test. "Main" becomes "[Main", which
    ''' matches both "[Main]" and "[Mainframe]". Pass a later iStart to continue after an earlier
    ''' hit.
    ''' </summary>
    Friend Function FindCfgSection(ByRef listCfg As List(Of String),
                                   ByVal iStart As Integer,
                                   ByVal sSection As String
                                  ) As Integer

        ' Returns the index of the first occurence of Section. Returns < 0 if not found

        If Not sSection.StartsWith("[") Then sSection = "[" & sSection

        For i = iStart To listCfg.Count - 1
            If listCfg(i).StartsWith(sSection, StringComparison.OrdinalIgnoreCase) Then Return i
        Next

        Return -1

    End Function

    Friend Function FindCfgSectionEnd(ByRef listCfg As List(Of String),
                                      ByVal iStart As Integer
                                     ) As Integer

        ' Returns the index of the last line belonging to this Section

        Dim i As Integer

        ' Even when the loop body never runs, i is set to iStart + 1.
        For i = iStart + 1 To listCfg.Count - 1
            If listCfg(i).StartsWith("[") Then Exit For
        Next

        ' Example: with header lines at 2 and 7, the result is 6. With no later header, i ends at
        ' Count and the result is the last line. Trailing blank lines are counted as part of the
        ' section.
        Return i - 1

    End Function

    Friend Function FindCfgItem(ByRef listCfg As List(Of String),
                                ByVal nSectionIndex As Integer,
                                ByVal sItem As String
                               ) As Integer

        ' Returns the index where this item starts. If the item is not found, returns the negated index
        ' of the end of the section (before any preceding empty lines).
        ' nSectionIndex must be the index of the line where this item is located.
        ' If sItem is an empty string "", returns 0

        Dim iItemIndex As Integer = 0

        If sItem <> "" Then
            If nSectionIndex >= -1 And nSectionIndex <= (listCfg.Count - 1) Then
                For iItemIndex = nSectionIndex + 1 To listCfg.Count - 1
                    ' AndAlso binds tighter than OrElse, so the loop stops at either a matching
                    ' "item =" line or the next header. The iItemIndex > nSectionIndex test always
                    ' holds inside the loop.
                    If listCfg(iItemIndex).StartsWith(sItem, StringComparison.OrdinalIgnoreCase) AndAlso
                       listCfg(iItemIndex).Substring(sItem.Length).TrimStart.StartsWith("=") OrElse
                       (listCfg(iItemIndex).StartsWith("[") AndAlso iItemIndex > nSectionIndex) Then Exit For
                Next

                ' Example: header at 3, "a=1" at 4, blank at 5, "[Next]" at 6. Searching for "b"
                ' stops at 6, steps back to 5 and returns -5, the place to insert a new item. At
                ' the end of the list iItemIndex equals Count, so the blank-line loop does not run
                ' and -Count is returned.
                If iItemIndex >= listCfg.Count OrElse listCfg(iItemIndex).StartsWith("[") Then
                    ' Skip preceding empty line(s)
                    Do While iItemIndex < listCfg.Count AndAlso (iItemIndex >= 1 AndAlso listCfg(iItemIndex - 1).Trim = "")
                        iItemIndex -= 1
                    Loop
                    iItemIndex = -iItemIndex
                End If
            End If
        End If

        Return iItemIndex

    End Function

    Friend Function GetCfgItem(ByRef listCfg As List(Of String),
                               ByVal iSectionIndex As Integer,
                               ByVal sItem As String
                              ) As String
        ' Same as the next overload, with quotes left in place.
        Return GetCfgItem(listCfg, iSectionIndex, sItem, False)
    End Function

    Friend Function GetCfgItem(ByRef listCfg As List(Of String),
                               ByVal iSectionIndex As Integer,
                               ByVal sItem As String,
                               ByVal bMayBeQuoted As Boolean
                              ) As String
        Dim iItemIndex As Integer
        Dim sLine As String


        ' A negative section index returns "", so items before the first header cannot be read
        ' through this function.
        If listCfg.Count > 0 And iSectionIndex >= 0 Then
            iItemIndex = FindCfgItem(listCfg, iSectionIndex, sItem)
            If iItemIndex >= 0 Then
                sLine = listCfg(iItemIndex)
                ' Appending "= " guarantees a match, so IndexOf never returns -1.
                sLine = sLine.Substring((sLine & "= ").IndexOf("=") + 1)
                ' Appending the break first keeps the whole text when it contains no CR+LF.
                sLine = sLine.Substring(0, (sLine & vbCrLf).IndexOf(vbCrLf))
                sLine = sLine.Substring(0, (sLine & " //").IndexOf(" //")).Trim
                If bMayBeQuoted Then StripQuotes(sLine)
                Return sLine.Trim
            End If
        End If

        Return ""

    End Function

    Friend Function GetCfgVarName(ByRef sCfg As String) As String

        ' Use this function only if the string sCfg is known to encompass a var assignment!
        ' Returns the name of the variable declared in string sCfg

        Dim iPos = sCfg.IndexOf("=")

        ' Returns "" both when there is no "=" and when the string starts with "=".
        If iPos > 0 Then
            Return sCfg.Substring(0, iPos).Trim
        Else
            Return ""
        End If

    End Function


    Friend Function GetStringValue(ByVal sLine As String,
                                   ByVal bQuoted As Boolean
                                  ) As String

        ' Returns the string value attributed to "sItem". Returns an empty string if the attribution
        ' is empty, or item not found

        Dim iStart As Integer
        Dim iEnd As Integer


        Dim iPos = sLine.IndexOf("=")
        If iPos >= 0 Then
            ' Only the text after the first "=" is used, so a value may itself contain "=".
            sLine = sLine.Substring(iPos + 1).Trim
            iStart = 0
            iEnd = sLine.Length
            If bQuoted AndAlso sLine.StartsWith(ControlChars.Quote) Then
                iStart = 1
                ' The end is the next quote after the opening one. With no closing quote, IndexOf
                ' gives -1 and iEnd becomes 0.
                iEnd = sLine.Substring(1).IndexOf(ControlChars.Quote) + 1
            End If
        End If

        ' Returns "" when there is no "=", when the value is empty, when the quotes are empty ("")
        ' or when the closing quote is missing.
        If iStart >= 0 And iEnd > iStart Then
            Return sLine.Substring(iStart, iEnd - iStart).Trim
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Changes the caller's variable as well as returning it. A trailing quote is removed only when
    ''' a leading one was. Example: "abc" in quotes becomes abc, and "abc with only a leading quote
    ''' also becomes abc.
    ''' </summary>
    Friend Function StripQuotes(ByRef sItem As String) As String

        If sItem.StartsWith(ControlChars.Quote) Then
            sItem = sItem.Substring(1)
            If sItem.EndsWith(ControlChars.Quote) Then sItem = sItem.Substring(0, sItem.Length - 1).Trim
        End If

        Return sItem

    End Function

    ''' <summary>
    ''' Val reads leading numeric characters, ignoring blanks and using "." as the decimal
    ''' separator. "12px" gives 12, and "" gives 0.
    ''' </summary>
    Friend Function GetNumericValue(ByRef sLine As String,
                                    ByVal bQuoted As Boolean
                                   ) As Double

        ' Returns the numeric value attributed to "sItem". Returns 0 if the attribution is empty, or item not found

        Return Val(GetStringValue(sLine, bQuoted))

    End Function


    Friend Function MakeInt(ByVal sNumber As String,
                            ByVal sErrMsg As String
                           ) As Integer
        ' Val returns 0 for non-numeric text rather than throwing, so only out-of-range values
        ' reach the error path.
        Return MakeInt(Val(sNumber), sErrMsg)
    End Function

    Friend Function MakeInt(ByVal dNumber As Double,
                            ByVal sErrMsg As String
                           ) As Integer
        Try
            ' CInt rounds halves to even: 2.5 gives 2, 3.5 gives 4. Values outside the Integer
            ' range, such as 3E9, throw and end up returning 0.
            Return CInt(dNumber)
        Catch ex As Exception
            If sErrMsg <> "" Then
                ' An empty sErrMsg suppresses the message; a leading "*" replaces it with generic
                ' wording.
                If sErrMsg.StartsWith("*") Then sErrMsg = "The entered value"
                ExMessage(sErrMsg & " is/contains an invalid numeric quantity.", "", ex.Message, True)
            End If
            Return 0
        End Try
    End Function

End Module
