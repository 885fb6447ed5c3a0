' STAND-IN, not the FS9 BGL compiler: "BGLC_9.exe /MDL file.asm", as Airfield Lights Toolbox runs it
' (CompileASM), assembles the light code it writes into file.mdl beside the .asm. It reads labels
' ("name label word"), EQU symbols, dw/dd/db/real4 data and the instructions that code uses, and prints
' "error" lines (and writes nothing) for an unknown instruction, an undefined or doubled label or symbol,
' or a bad number. Instructions whose codes are in the program's opcode table (Common.Initialize_OpCodes)
' get that code and their operands (labels as 16- or 32-bit distances from the instruction); the others
' (SEPARATION_PLANE, LOCAL_BASE_32, DRAW_TRI...) are written as BGL_NOOP words. Simulator variables
' (tod, BGL_TICK18, radio frequencies...) get this stand-in's own numbers, not the simulator's.
Imports System.IO
Imports System.Globalization

Module BGLC_9
    ' mnemonic -> opcode and operand kinds: L label (16-bit distance), M label (32-bit), w word,
    ' d dword, f single. Opcode -1: written as BGL_NOOP words, sized by the operands.
    Private ReadOnly aInstr As New Dictionary(Of String, KeyValuePair(Of Integer, String))(StringComparer.OrdinalIgnoreCase) From {
        {"JUMP", New KeyValuePair(Of Integer, String)(&HD, "L")}, {"BGL_JUMP_32", New KeyValuePair(Of Integer, String)(&H88, "M")},
        {"BGL_CALL", New KeyValuePair(Of Integer, String)(&H23, "L")}, {"BGL_CALL_32", New KeyValuePair(Of Integer, String)(&H8A, "M")},
        {"BGL_RETURN", New KeyValuePair(Of Integer, String)(&H22, "")}, {"BGL_END", New KeyValuePair(Of Integer, String)(&HBD, "")},
        {"IFIN1", New KeyValuePair(Of Integer, String)(&H24, "Lwww")}, {"IFMSK", New KeyValuePair(Of Integer, String)(&H39, "Lww")},
        {"SETWRD", New KeyValuePair(Of Integer, String)(&H26, "ww")}, {"VAR_BASE_32", New KeyValuePair(Of Integer, String)(&H89, "d")},
        {"VAR_BASE_OVERRIDE", New KeyValuePair(Of Integer, String)(&H9F, "d")}, {"BGL_INTERPOLATE", New KeyValuePair(Of Integer, String)(&H9E, "dwdwdw")},
        {"BGL_LIGHT", New KeyValuePair(Of Integer, String)(&HB2, "wfffdffdfff")}, {"MATERIAL", New KeyValuePair(Of Integer, String)(&HB8, "ww")},
        {"SEPARATION_PLANE", New KeyValuePair(Of Integer, String)(-1, "Lwwwd")}, {"LOCAL_BASE_32", New KeyValuePair(Of Integer, String)(-1, "M")},
        {"DRAW_TRI_BEGIN", New KeyValuePair(Of Integer, String)(-1, "ww")}, {"DRAW_TRI", New KeyValuePair(Of Integer, String)(-1, "www")},
        {"DRAW_TRI_END", New KeyValuePair(Of Integer, String)(-1, "")}}
    Private ReadOnly aVars As String() = {"VAR_BASE_GLOBAL", "VAR_BASE_LOCAL", "tod", "BGL_TICK18", "BGL_ZULU_HOUR", "BGL_ZULU_MINUTE",
        "TIME_ZONE_OFS", "COM1_FREQ", "NAV1_FREQ", "NAV2_FREQ", "ADF1_FREQ", "XPNDR_CODE", "BGL_LIGHT_TYPE_SMALL_HALO"}
    Private labels As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private symbols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private defined As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)    'labels and symbols met in pass 2
    Private errors As New List(Of String)
    Private nLine As Integer
    Private sFile As String = ""

    Function Main(args As String()) As Integer
        Console.WriteLine("BGLC_9 stand-in (asm to mdl)")
        If args.Length < 2 OrElse Not args(0).Equals("/MDL", StringComparison.OrdinalIgnoreCase) Then
            Console.WriteLine("usage: BGLC_9 /MDL file.asm - error: no input") : Return 1
        End If
        sFile = args(1)
        If Path.DirectorySeparatorChar = "/"c Then sFile = sFile.Replace("\"c, "/"c)
        If Not File.Exists(sFile) Then Console.WriteLine(sFile & " : error : file not found") : Return 1
        Dim lines As String() = File.ReadAllLines(sFile)
        Dim out As New MemoryStream
        ' Pass 1 places the labels, pass 2 writes the bytes with every label known.
        For pass As Integer = 1 To 2
            out.SetLength(0) : errors.Clear()
            For nLine = 1 To lines.Length
                Assemble(lines(nLine - 1), out, pass)
            Next
        Next
        If errors.Count > 0 Then
            For Each s As String In errors : Console.WriteLine(s) : Next
            Console.WriteLine(errors.Count.ToString & " error(s)") : Return 1
        End If
        File.WriteAllBytes(Path.ChangeExtension(sFile, ".mdl"), out.ToArray)
        Console.WriteLine(Path.GetFileName(sFile) & ": " & out.Length.ToString & " bytes")
        Return 0
    End Function

    Private Sub Fail(sMsg As String)
        errors.Add(Path.GetFileName(sFile) & "(" & nLine.ToString & ") : error : " & sMsg)
    End Sub

    Private Sub Assemble(sLine As String, out As MemoryStream, pass As Integer)
        Dim n As Integer = CommentStart(sLine)
        If n >= 0 Then sLine = sLine.Substring(0, n)
        sLine = sLine.Trim
        If sLine = "" Then Return
        Dim parts As String() = sLine.Split(New Char() {" "c, vbTab(0)}, 2, StringSplitOptions.RemoveEmptyEntries)
        Dim sRest As String = If(parts.Length > 1, parts(1).Trim, "")
        If sRest.StartsWith("label ", StringComparison.OrdinalIgnoreCase) Then
            ' a doubled name is reported in pass 2, whose errors are the ones kept
            If pass = 1 Then
                If Not labels.ContainsKey(parts(0)) Then labels.Add(parts(0), CInt(out.Position))
            ElseIf Not defined.Add(parts(0)) Then
                Fail("label '" & parts(0) & "' defined twice")
            End If
            Return
        End If
        If sRest.StartsWith("EQU ", StringComparison.OrdinalIgnoreCase) Then
            If pass = 1 Then
                symbols(parts(0)) = sRest.Substring(4).Trim
            ElseIf Not defined.Add(parts(0)) Then
                Fail("symbol '" & parts(0) & "' defined twice")
            End If
            Return
        End If
        Dim args As List(Of String) = SplitArgs(sRest)
        Dim w As New BinaryWriter(out)
        Dim iStart As Integer = CInt(out.Position)
        Select Case parts(0).ToLower
            Case "dw" : For Each a As String In args : w.Write(Lo16(Value(a, iStart, pass))) : Next
            Case "dd" : For Each a As String In args : w.Write(Lo32(Value(a, iStart, pass))) : Next
            Case "real4" : For Each a As String In args : w.Write(CSng(Value(a, iStart, pass))) : Next
            Case "db"
                For Each a As String In args
                    If a.Length >= 2 AndAlso (a(0) = """"c Or a(0) = "'"c) Then
                        w.Write(Text.Encoding.ASCII.GetBytes(a.Substring(1, a.Length - 2)))
                    Else
                        w.Write(CByte(Lo32(Value(a, iStart, pass)) And &HFF))
                    End If
                Next
            Case Else
                Dim instr As KeyValuePair(Of Integer, String) = Nothing
                If Not aInstr.TryGetValue(parts(0), instr) Then Fail("unknown instruction '" & parts(0) & "'") : Return
                If args.Count <> instr.Value.Length Then Fail(parts(0) & " takes " & instr.Value.Length.ToString & " operands") : Return
                Dim body As New MemoryStream
                Dim wb As New BinaryWriter(body)
                For i As Integer = 0 To args.Count - 1
                    Dim v As Double = Value(args(i), iStart, pass, True)
                    Select Case instr.Value(i)
                        Case "L"c, "w"c : wb.Write(Lo16(v))
                        Case "M"c, "d"c : wb.Write(Lo32(v))
                        Case "f"c : wb.Write(CSng(v))
                    End Select
                Next
                If instr.Key >= 0 Then
                    w.Write(CShort(instr.Key)) : w.Write(body.ToArray)
                Else
                    For i As Integer = 0 To CInt(body.Length) \ 2 : w.Write(CShort(2)) : Next
                End If
        End Select
        w.Flush()
    End Sub

    ''' <summary>A number (decimal, hex with "h", real), an EQU symbol, a simulator variable, a label
    ''' (as an instruction operand the distance from the instruction at iStart, in data its
    ''' position), "$" (here) or a difference such as "(offset a - b)" or "a - $ - 4".</summary>
    Private Function Value(a As String, iStart As Integer, pass As Integer, Optional bRelative As Boolean = False) As Double
        Dim d As Double
        Dim h As Long
        a = a.Trim
        If a = "" Then Fail("missing operand") : Return 0
        If a.StartsWith("(") And a.EndsWith(")") Then a = a.Substring(1, a.Length - 2).Trim
        If a.StartsWith("offset ", StringComparison.OrdinalIgnoreCase) Then a = a.Substring(7).Trim
        Dim n As Integer = a.LastIndexOf(" - ")
        If n > 0 Then Return Value(a.Substring(0, n), iStart, pass) - Value(a.Substring(n + 3), iStart, pass)
        If a = "$" Then Return iStart
        If Double.TryParse(a, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        If a.Length > 1 AndAlso a.EndsWith("h", StringComparison.OrdinalIgnoreCase) AndAlso Long.TryParse(a.Substring(0, a.Length - 1), NumberStyles.HexNumber, CultureInfo.InvariantCulture, h) Then Return h
        If symbols.ContainsKey(a) Then Return Value(symbols(a), iStart, pass, bRelative)
        n = Array.FindIndex(aVars, Function(s) s.Equals(a, StringComparison.OrdinalIgnoreCase))
        If n >= 0 Then Return n
        If labels.ContainsKey(a) Then Return labels(a) - If(bRelative, iStart, 0)
        If pass = 2 Or Not Char.IsLetter(a(0)) Then Fail("undefined symbol '" & a & "'")
        Return 0
    End Function

    ''' <summary>The low 16 or 32 bits of a value, as signed.</summary>
    Private Function Lo16(v As Double) As Short
        Return BitConverter.ToInt16(BitConverter.GetBytes(CLng(v)), 0)
    End Function
    Private Function Lo32(v As Double) As Integer
        Return BitConverter.ToInt32(BitConverter.GetBytes(CLng(v)), 0)
    End Function

    Private Function SplitArgs(s As String) As List(Of String)
        Dim list As New List(Of String)
        Dim depth As Integer = 0, q As Char = Nothing, start As Integer = 0
        For i As Integer = 0 To s.Length - 1
            Dim c As Char = s(i)
            If q <> Nothing Then
                If c = q Then q = Nothing
            ElseIf c = """"c Or c = "'"c Then
                q = c
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                depth -= 1
            ElseIf c = ","c And depth = 0 Then
                list.Add(s.Substring(start, i - start).Trim) : start = i + 1
            End If
        Next
        If s.Trim <> "" Then list.Add(s.Substring(start).Trim)
        Return list
    End Function

    Private Function CommentStart(s As String) As Integer
        Dim q As Char = Nothing
        For i As Integer = 0 To s.Length - 1
            If q <> Nothing Then
                If s(i) = q Then q = Nothing
            ElseIf s(i) = """"c Or s(i) = "'"c Then
                q = s(i)
            ElseIf s(i) = ";"c Then
                Return i
            End If
        Next
        Return -1
    End Function
End Module
