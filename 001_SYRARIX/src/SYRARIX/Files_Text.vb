Imports System.IO
Imports System.Text
Imports System.Xml

Namespace SYRARIX
Module Files_Text

#Region "Text file I/O"

    '********************************************************
    'ReadTextFile reads the contents of the input file
    '
    'Returns: 1 - success
    '         0 - file to read does not exist
    '        -1 - exception
    '********************************************************
    '
    Friend Function ReadTextFile(ByVal sPath As String, ByRef sFile As String) As Integer
        Return ReadTextFile(sPath, sFile, False)
    End Function
    Friend Function ReadTextFile(ByVal sPath As String, ByRef sFile As String, ByVal bNoException As Boolean) As Integer
        Dim t As StreamReader = Nothing
        Dim nStatus As Integer

        If FileExists(sPath) Then
            Try
                t = My.Computer.FileSystem.OpenTextFileReader(sPath, GetEncoding(sPath))
                sFile = t.ReadToEnd()
                nStatus = 1
            Catch ex As Exception
                If Not bNoException Then ExMessage("Unable to read", sPath, ex.Message, True)
                nStatus = -1
            Finally
                If Not t Is Nothing Then
                    t.Close()
                    t.Dispose()
                End If
            End Try
        Else
            nStatus = 0
        End If

        ' sFile is only assigned on success; with 0 or -1 it keeps its previous value.
        ' bNoException only hides the message; the status is still -1.
        Return nStatus
    End Function

    '********************************************************
    'ReadTextFile_Line reads the contents of the input file
    'into sFile(), which is not dimensioned upon entry
    '
    'Returns: 1 - success
    '         0 - file to read does not exist
    '        -1 - exception
    '********************************************************
    '
    Friend Function ReadTextFile_Line(ByVal sPath As String, ByRef sFile() As String) As Integer
        Return ReadTextFile_Line(sPath, sFile, False)
    End Function
    Friend Function ReadTextFile_Line(ByVal sPath As String, ByRef sFile() As String, ByVal bNoException As Boolean) As Integer
        Dim t As StreamReader = Nothing
        Dim nStatus As Integer
        Dim sContents As String

        If FileExists(sPath) Then
            Try
                t = My.Computer.FileSystem.OpenTextFileReader(sPath, GetEncoding(sPath))
                sContents = t.ReadToEnd()
                'Split file into lines
                sFile = Split(sContents, vbCrLf)
                nStatus = 1
            Catch ex As Exception
                If Not bNoException Then ExMessage("Unable to read", sPath, ex.Message, True)
                nStatus = -1
            Finally
                If Not t Is Nothing Then
                    t.Close()
                    t.Dispose()
                End If
            End Try
        Else
            nStatus = 0
        End If

        Return nStatus
    End Function


    '********************************************************
    'ReadTextFile_List reads the contents of the input file into listFile()
    '
    'Returns: 1 - success
    '         0 - file to read does not exist
    '        -1 - exception
    '********************************************************
    '
    Friend Function ReadTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String)) As Integer
        Return ReadTextFile_List(sPath, listFile, False)
    End Function
    Friend Function ReadTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String), ByVal bNoException As Boolean) As Integer
        Dim t As StreamReader = Nothing
        Dim nStatus As Integer

        If FileExists(sPath) Then
            Try

                ' This reader chooses the encoding by BOM through GetEncoding, so a file without a
                ' BOM is decoded with Encoding.Default. ReadTextFile and ReadTextFile_Line choose
                ' the encoding the same way.
                t = My.Computer.FileSystem.OpenTextFileReader(sPath, GetEncoding(sPath))

                'Read the file into a list
                Do Until t.EndOfStream
                    'Read the next line and strip off any leading and trailing spaces
                    listFile.Add(t.ReadLine.Trim)
                Loop

                nStatus = 1

            Catch ex As Exception
                If Not bNoException Then ExMessage("Unable to read", sPath, ex.Message, True)
                nStatus = -1
            Finally
                If Not t Is Nothing Then
                    t.Close()
                    t.Dispose()
                End If
            End Try
        Else
            nStatus = 0
        End If
        ' Lets the form process pending messages after every read, whatever the outcome.
        Application.DoEvents()

        Return nStatus
    End Function

    '********************************************************
    'GetEncoding returns the type of encoding
    'used in sPath. It works primarily with unicode-encoded
    'files
    '
    'Returns: encoding
    '********************************************************
    '
    Private Function GetEncoding(sPath As String) As Encoding
        Dim fs As FileStream = Nothing
        Dim buffer() As Byte = New Byte(5) {}
        Dim enc As Encoding = Encoding.Default

        If FileExists(sPath) Then
            ' An exception while opening is not caught here; every caller in this module calls
            ' this inside a Try. When no recognised BOM is found, or the file does not exist,
            ' Encoding.Default is returned.
            fs = New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            fs.Read(buffer, 0, 5)
            fs.Close()

            ' Analyze the BOM
            'UTF-8 starts with 0xEF,0xBB,0xBF (239 187 191)
            If buffer(0) = &HEF AndAlso buffer(1) = &HBB AndAlso buffer(2) = &HBF Then
                enc = Encoding.UTF8
                'Unicode (big endian) starts with 0xFE 0xFF (254 255)
            ElseIf buffer(0) = &HFE AndAlso buffer(1) = &HFF Then
                enc = Encoding.BigEndianUnicode
                'UTF-32, big-endian (0x00 0x00 0xFE 0xFF = 0 0 254 255)
            ElseIf buffer(0) = 0 AndAlso buffer(1) = 0 AndAlso buffer(2) = &HFE AndAlso buffer(3) = &HFF Then
                enc = New UTF32Encoding(True, True)
                'UTF-7 escape sequence
            ElseIf buffer(0) = &H2B AndAlso buffer(1) = &H2F AndAlso buffer(2) = &H76 Then
                enc = Encoding.UTF7
            ElseIf buffer(0) = &HFE AndAlso buffer(1) = &HFF Then
                enc = Encoding.GetEncoding(1201)
            ElseIf buffer(0) = &HFF AndAlso buffer(1) = &HFE Then
                enc = Encoding.GetEncoding(1200) 'Little Endian Unicode
            End If
        End If

        Return enc
    End Function
    Public Function GetFileEncoding(ByVal filePath As String) As Encoding
        Using sr As New StreamReader(filePath)
            ' CurrentEncoding only reflects a byte order mark after the first read. Without a BOM
            ' the reader reports UTF-8. The file must exist, or the constructor throws.
            sr.Read()
            Return sr.CurrentEncoding
        End Using
    End Function
    '********************************************************
    'WriteTextFile writes the contents of sFile to text file sPath
    '
    'Returns: True if successful, otherwise false
    '********************************************************
    '
    Friend Function WriteTextFile(ByVal sPath As String, ByRef sFile As String) As Boolean
        Return WriteTextFile(sPath, sFile, False, fBackupFiles, Nothing)
    End Function
    Friend Function WriteTextFile(ByVal sPath As String, ByRef sFile As String, ByRef bAppend As Boolean) As Boolean
        Return WriteTextFile(sPath, sFile, bAppend, fBackupFiles, Nothing)
    End Function
    Friend Function WriteTextFile(ByVal sPath As String, ByRef sFile As String, ByVal fBackup As Integer) As Boolean
        Return WriteTextFile(sPath, sFile, False, fBackup, Nothing)
    End Function
    Friend Function WriteTextFile(ByVal sPath As String, ByRef sFile As String, ByRef bAppend As Boolean, fBackup As Integer) As Boolean
        Return WriteTextFile(sPath, sFile, bAppend, fBackup, Nothing)
    End Function
    Friend Function WriteTextFile(ByVal sPath As String, ByRef sFile As String, ByRef bAppend As Boolean, fBackup As Integer, enc As Encoding) As Boolean
        Dim bSuccess As Boolean

        'Create a backup file if necessary
        If fBackup = 0 OrElse BackupFile(sPath, fBackup > 0, False) >= 0 Then
            Try
                ' As in WriteTextFile_List, the encoding is taken from the file as it is before
                ' WriteAllText replaces it. A file that does not exist yet gets Encoding.Default.
                If enc Is Nothing Then enc = GetEncoding(sPath)
                My.Computer.FileSystem.WriteAllText(sPath, sFile, bAppend, enc)
                bSuccess = True
            Catch ex As Exception
                ExMessage("Unable to write", sPath, ex.Message, True)
                GoTo ExitSub
            End Try
        End If

ExitSub:
        Return bSuccess
    End Function
    '********************************************************
    'WriteTextFile_List writes the contents of listFile() to
    'text file sPath
    '
    'Returns: True if successful, otherwise false
    '********************************************************
    '
    Friend Function WriteTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String)) As Boolean
        Return WriteTextFile_List(sPath, listFile, False, fBackupFiles, Nothing)
    End Function
    Friend Function WriteTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String), ByVal bAppend As Boolean) As Boolean
        ' This overload passes -1, so a backup is made with the flag False instead of using
        ' fBackupFiles.
        Return WriteTextFile_List(sPath, listFile, bAppend, -1, Nothing)
    End Function
    Friend Function WriteTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String), ByVal fBackup As Integer) As Boolean
        Return WriteTextFile_List(sPath, listFile, False, fBackup, Nothing)
    End Function
    Friend Function WriteTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String), ByVal bAppend As Boolean, ByVal fBackup As Integer) As Boolean
        Return WriteTextFile_List(sPath, listFile, bAppend, fBackup, Nothing)
    End Function
    Friend Function WriteTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String), ByVal fBackup As Integer, enc As Encoding) As Boolean
        Return WriteTextFile_List(sPath, listFile, False, fBackup, enc)
    End Function
    Friend Function WriteTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String), ByVal bAppend As Boolean, ByVal fBackup As Integer, enc As Encoding) As Boolean
        Dim t As StreamWriter = Nothing
        Dim sLine As String
        Dim bSuccess As Boolean

        bSuccess = False

        'Create a backup file if necessary
        If fBackup = 0 OrElse BackupFile(sPath, fBackup > 0, False) >= 0 Then
            Try

                'If necessary, create the folder for the output file
                sLine = Path.GetDirectoryName(sPath)
                If Not FolderExists(sLine) Then
                    'Create the folder if it does not exist
                    CreateFolder(sLine, False)
                End If

                ' The encoding is read from the existing file before OpenTextFileWriter opens it.
                ' Done after the open, the file would already be truncated (unless appending) and
                ' its BOM lost, so Encoding.Default would be used.
                If enc Is Nothing Then enc = GetEncoding(sPath)
                t = My.Computer.FileSystem.OpenTextFileWriter(sPath, bAppend, enc)

                'Write list to text file
                For Each sLine In listFile
                    ' Every line, the last included, ends with a newline. Reading the file back
                    ' with ReadTextFile_Line therefore gives an extra empty element.
                    t.WriteLine(sLine)
                Next

                bSuccess = True
            Catch ex As Exception
                ' A failure partway through leaves the lines already written in the file.
                ExMessage("Unable to write", sPath, ex.Message, True)
            Finally
                If Not t Is Nothing Then
                    t.Close()
                    t.Dispose()
                End If
            End Try
        End If

        Return bSuccess
    End Function
#End Region

#Region "Xml file I/O"

    '********************************************************
    'ReadXmlFile loads the file sPath into doc
    '
    'Returns: 1 - success
    '         0 - file to read does not exist
    '        -1 - exception
    '********************************************************
    '
    Friend Function ReadXmlFile(ByVal sPath As String, ByRef doc As XmlDocument) As Integer
        Dim t As StreamReader = Nothing
        Dim nStatus As Integer

        If FileExists(sPath) Then
            Try
                t = My.Computer.FileSystem.OpenTextFileReader(sPath, GetFileEncoding(sPath))
                Dim text As String = t.ReadToEnd()
                doc.XmlResolver = Nothing
                ' Loading from a string uses text already decoded with the detected encoding, so
                ' an encoding named in the XML declaration is not used for decoding. XmlResolver
                ' is cleared first so external DTDs and entities are not fetched. doc must already
                ' exist.
                doc.Load(New StringReader(text))
                nStatus = 1
            Catch ex As Exception
                ' This method always shows the message; it has no option to suppress it.
                ExMessage("Unable to read", sPath, ex.Message, True)
                nStatus = -1
            Finally
                If Not t Is Nothing Then
                    t.Close()
                    t.Dispose()
                End If
            End Try
        Else
            nStatus = 0
        End If
        Application.DoEvents()

        Return nStatus
    End Function

#End Region

#Region ".ini and .cfg variable functions"

    '********************************************************
    'GetIniVar returns the value for variable sField contained
    'in listVar.  It is expected to be of the form "Name=Value"
    '
    'Returns: the variable value if Name is found,
    '         the empty string if Name is not found.
    '********************************************************
    '
    Friend Function GetIniVar(ByVal sField As String, ByRef listVar As List(Of String)) As String
        Return GetVarFromList(sField, listVar)
    End Function

    '********************************************************
    'UpdateIniFile updates or adds a variable in listini whose
    'name is sName and value is sValue
    '********************************************************
    '
    Friend Sub UpdateIniFile(ByVal sName As String, ByVal sValue As String, ByRef listini As List(Of String))
        Dim idx As Integer

        'Find the variable in listini
        For idx = listini.Count - 1 To 0 Step -1
            ' Lines are searched from the end, so when the name occurs more than once the last
            ' line is replaced. When the loop ends without a match, idx is -1.
            If listini(idx).StartsWith(sName, StringComparison.InvariantCultureIgnoreCase) AndAlso listini(idx).Substring(sName.Length).Trim.StartsWith("=") Then
                'Replace this setting
                listini(idx) = sName + "=" + sValue
                Exit For
            End If
        Next

        If idx < 0 Then
            'The variable was not found.  Create it.
            listini.Add(sName + "=" + sValue)
        End If
    End Sub
    '********************************************************
    'GetVarFromList returns the contents of the entry whose name
    'is sField from listVar().  It is expected to be of the form
    '"Name=Value"
    '
    'Returns: Value for Name if found, the empty string otherwise
    '********************************************************
    '
    Friend Function GetVarFromList(ByVal sField As String, ByRef listVar As List(Of String)) As String
        Dim i As Integer, sVar As String

        For i = 0 To listVar.Count - 1
            sVar = listVar(i)
            ' The name must be followed, after optional spaces, by an equal sign, so Alt does not
            ' match Altitude=500. Matching ignores case and the first match wins. A missing name
            ' and an empty value both return "".
            If sVar.StartsWith(sField, StringComparison.InvariantCultureIgnoreCase) AndAlso sVar.Substring(sField.Length).Trim.StartsWith("=") Then
                'This is our variable.  Return its value.
                Return GetStringValue(sVar, True)
            End If
        Next

        'We did not find the field in the list
        Return ""
    End Function

    '********************************************************
    'FindCfgSection stores the location of sSection within the
    'contents of listCfg()
    '
    'If the section is found, the value returned is the zero-based
    'index of the start of the section.
    'If the section is not found, the value returned is -1
    '********************************************************
    '
    Friend Function FindCfgSection(ByRef listCfg As List(Of String), ByVal iStart As Integer, ByVal sSection As String) As Integer
        Dim index As Integer

        ' The bracket is added so callers may pass the bare name. The comparison ignores case and
        ' only checks the start of the line.
        If Not sSection.StartsWith("[") Then sSection = "[" + sSection

        'We expect the section name to start in the first character position
        For index = iStart To listCfg.Count - 1
            If listCfg(index).StartsWith(sSection, StringComparison.OrdinalIgnoreCase) Then
                'This is the start of the section
                Exit For
            End If
        Next

        ' The loop leaves index equal to Count when no header matches, and also when iStart is
        ' past the end.
        If index >= listCfg.Count Then index = -1

        Return index
    End Function
    '********************************************************
    'FindCfgSectionEnd returns the end of the CFG section
    'whose start is given
    '
    'If the section is found, the value returned is the zero-based
    'index of the end of the section.
    '********************************************************
    '
    Friend Function FindCfgSectionEnd(ByRef listCfg As List(Of String), ByVal iStart As Integer) As Integer
        Dim index As Integer

        For index = iStart + 1 To listCfg.Count - 1
            If listCfg(index).StartsWith("[") Then
                'This start of a new section is the end of the current one
                Exit For
            End If
        Next

        ' Returns the line before the next header, or Count - 1 for the last section. Trailing
        ' blank lines are included. Example: headers at 0 and 5 give 4.
        Return index - 1
    End Function
    '********************************************************
    'FindCfgItem stores the location of item sItem within the
    'contents of listCfg() in section nSectionIndex
    '
    'If the item is found, the value returned is the zero-based
    'index of the item variable name.
    'If the item is not found, the value returned is zero or negative
    '********************************************************
    '
    Friend Function FindCfgItem(ByRef listCfg As List(Of String), ByVal nSectionIndex As Integer, ByVal sItem As String) As Integer
        Dim iLine As Integer = 0

        If sItem = "" Then
            'This method requires a non-empty item specified
        ElseIf nSectionIndex < -1 Or nSectionIndex > listCfg.Count - 1 Then
            'A valid section must be specified
        Else
            'Search the section for the item
            For iLine = nSectionIndex + 1 To listCfg.Count - 1
                'We expect the item name to start in the first character position
                If (listCfg(iLine).StartsWith(sItem, StringComparison.OrdinalIgnoreCase) AndAlso listCfg(iLine).Substring(sItem.Length).TrimStart.StartsWith("=")) OrElse _
                    listCfg(iLine).StartsWith("[") AndAlso iLine > nSectionIndex Then
                    'We've found the item or reached a new section. Stop looking.
                    Exit For
                End If
            Next

            'We've found the item or reached a new section. Stop looking.
            If iLine >= listCfg.Count OrElse listCfg(iLine).StartsWith("[") Then
                'We haven't found the item. See if there are any blank lines immediately preceding the end of
                'this section. If so, return the negative of the index to the first blank line. This is used
                'to add an item to this section.
                While iLine < listCfg.Count AndAlso iLine >= 1 AndAlso listCfg(iLine - 1).Trim = ""
                    iLine -= 1
                End While
                ' The item was not found. The result is minus the index where a new item can be
                ' inserted, ahead of any blank lines that end the section. Example: header at 2,
                ' items at 3 and 4, blanks at 5 and 6, next header at 7 gives -5. When the section
                ' runs to the end of the list, iLine equals Count, no blank lines are skipped and
                ' -Count is returned.
                iLine = -iLine
            End If
        End If

        Return iLine
    End Function
    Friend Function GetCfgItem(ByRef listCfg As List(Of String), ByVal iSectionIndex As Integer, ByVal sItem As String) As String
        Return GetCfgItem(listCfg, iSectionIndex, sItem, False)
    End Function
    '********************************************************
    'GetCfgItem stores the value of sItem in the contents of
    'listCfg() in section iSectionIndex in sVar and returns
    '
    'Any text following the value is ignored.
    'If bMayBeQuoted is True, the value may be in double quotes.
    'In this case the value returned below is stored
    'without the quotes.
    '
    'If the variable is not found, the returned string is empty
    '********************************************************
    '
    Friend Function GetCfgItem(ByRef listCfg As List(Of String), ByVal iSectionIndex As Integer, ByVal sItem As String, ByVal bMayBeQuoted As Boolean) As String
        Dim iLine As Integer, sVar As String = ""

        'Check that the cfg file was loaded correctly
        If listCfg.Count > 0 And iSectionIndex >= 0 Then
            iLine = FindCfgItem(listCfg, iSectionIndex, sItem)
            If iLine >= 0 Then
                sVar = listCfg(iLine)
                'Retain the portion following the equal sign
                sVar = sVar.Substring((sVar + "= ").IndexOf("=") + 1)
                'Strip off any comments beginning with //
                sVar = sVar.Substring(0, (sVar + vbCrLf).IndexOf(vbCrLf))
                ' A "//" only counts as a comment when a space precedes it, so 120//knots is kept
                ' whole.
                sVar = sVar.Substring(0, (sVar + " //").IndexOf(" //")).Trim
                'If required, strip off leading and trailing quotes
                If bMayBeQuoted Then StripQuotes(sVar)
                Return sVar.Trim
            End If
        End If

        Return ""
    End Function

    '********************************************************
    'GetCfgVarName returns the portion of the variable line
    'up to, but not including an equal sign
    '
    'For example:
    '  If the variable is:   test123=3.4
    '
    'The value returned is:  test123
    '
    'If there is no equal sign, "" is returned
    '********************************************************
    '
    Friend Function GetCfgVarName(ByRef sCfg As String) As String
        Dim i As Integer

        i = sCfg.IndexOf("=")
        ' The test is i > 0, so a line that starts with "=" also returns "".
        If i > 0 Then
            Return sCfg.Substring(0, i).Trim
        Else
            Return ""
        End If
    End Function

    '********************************************************
    'GetStringValue returns the value in input string sLine() whose
    'format is:
    '
    '   Name = value     //Optional comment
    '
    '   or
    '
    '   Name = =value=       //Optional comment with no variable name
    '
    'If no equal sign is present, the empty string is returned.
    'If bQuoted is True, strip off any surrounding double quotes.
    'If the value is in any format other than that shown above,
    'call me another time.
    '
    'Returns: a string quoted value, or the empty string if not found.
    '********************************************************
    '
    Friend Function GetStringValue(ByVal sLine As String, ByVal bQuoted As Boolean) As String
        Dim i As Integer, i2 As Integer

        i = sLine.IndexOf("=")
        ' With no equal sign i stays -1 and i2 stays 0, so the test below returns "".
        If i >= 0 Then
            'Return only that part of the line after the equal sign
            sLine = sLine.Substring(i + 1).Trim

            'Find the beginning of the string
            i = 0
            i2 = sLine.Length
            If bQuoted AndAlso sLine.StartsWith("""") Then
                i = 1
                ' i2 is the index of the closing quote within sLine. Example: Title = "A B" extra
                ' leaves "A B" extra, i2 = 4, and A B is returned. With no closing quote i2 is 0,
                ' so the empty string is returned.
                i2 = sLine.Substring(1).IndexOf("""") + 1
            End If
        End If

        If i >= 0 And i2 > i Then
            Return sLine.Substring(i, i2 - i).Trim
        End If

        Return ""
    End Function

    '********************************************************
    'StripQuotes removes leading and trailing double quotes
    'from the entry sItem. sItem may contain trailing comments.
    '********************************************************
    '
    Friend Function StripQuotes(ByRef sItem As String) As String
        If sItem.StartsWith("""") Then
            sItem = sItem.Substring(1)
            ' A trailing quote is only removed when a leading one was. Text that only ends with a
            ' quote is returned unchanged.
            If sItem.EndsWith("""") Then sItem = sItem.Substring(0, sItem.Length - 1).Trim
        End If
        Return sItem
    End Function

    '********************************************************
    'GetNumericValue returns the numeric value in input
    'string sLine() whose format is:
    '
    '   Name = value     //Optional comment
    '
    '   or
    '
    '   Name = =value=       //Optional comment with no variable name
    '
    'If the value is in any other format, call me another time.
    '    If bQuoted is True, strip off any surrounding double quotes.
    '
    'Returns: a number
    '********************************************************
    '
    Friend Function GetNumericValue(ByRef sLine As String, ByVal bQuoted As Boolean) As Double
        ' Val reads leading digits with "." as the decimal separator whatever the culture, and
        ' stops at the first other character. So 12.5 kts gives 12.5, and "" gives 0.
        Return Val(GetStringValue(sLine, bQuoted))
    End Function

    '**********************************************************************************
    'MakeInt converts sNumber to an integer, returning 0 if it is in error
    'If sErrMsg starts with "*", just returned the message appropriate for a point definition file
    '**********************************************************************************
    '
    Friend Function MakeInt(ByVal sNumber As String, ByVal sErrMsg As String) As Integer
        ' Val returns 0 for text with no leading number, so "abc" gives 0 with no message. Only an
        ' overflow reaches the Catch.
        Return MakeInt(Val(sNumber), sErrMsg)
    End Function
    Friend Function MakeInt(ByVal dNumber As Double, ByVal sErrMsg As String) As Integer
        Dim nNumber As Integer

        Try
            ' CInt rounds halves to the even number: 2.5 gives 2 and 3.5 gives 4. Values outside
            ' the Integer range throw, so 0 is returned and the message is shown.
            nNumber = CInt(dNumber)    'CInt rounds
        Catch ex As Exception
            If sErrMsg <> "" Then
                If sErrMsg.StartsWith("*") Then
                    sErrMsg = "The entered value"
                End If
                ' An empty sErrMsg suppresses the message. A leading "*" replaces the whole text
                ' with a generic one.
                ExMessage(sErrMsg + " is/contains an invalid numeric quantity.", "", ex.Message, True)
            End If
            nNumber = 0
        End Try

        Return nNumber
    End Function
#End Region

End Module
End Namespace
