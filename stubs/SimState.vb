' STAND-IN, not the simulator: the plain state of one simulator (user aircraft, radios, weather, time) that the
' SimConnect and FSUIPC stand-ins share. It is read from the settings file named by the environment variable
' SIMSTUB_STATE (one "Key=Value" a line) and written back when a program sets a value, so that what one run writes
' the next read sees. Each create/remove/set call is appended as a line to the file named by SIMSTUB_LOG.
' With no SIMSTUB_STATE file there is no simulator: Running is False and the stand-ins refuse to connect.
Imports System.IO
Imports System.Globalization

Friend Module SimState

    Friend ReadOnly Property Running As Boolean
        Get
            Dim f As String = Environment.GetEnvironmentVariable("SIMSTUB_STATE")
            Return f <> "" AndAlso File.Exists(f)
        End Get
    End Property

    ''' <summary>Value of a key in the state file, or sDefault when the key is not there.</summary>
    Friend Function GetValue(sKey As String, Optional sDefault As String = "0") As String
        If Not Running Then Return sDefault
        For Each s As String In File.ReadAllLines(Environment.GetEnvironmentVariable("SIMSTUB_STATE"))
            Dim i As Integer = s.IndexOf("="c)
            If i > 0 AndAlso s.Substring(0, i).Trim.Equals(sKey, StringComparison.OrdinalIgnoreCase) Then Return s.Substring(i + 1).Trim
        Next
        Return sDefault
    End Function

    Friend Function GetNumber(sKey As String) As Double
        Return Double.Parse(GetValue(sKey), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Sets a key in the state file (added when missing) and logs the change.</summary>
    Friend Sub SetValue(sKey As String, value As Object)
        If Not Running Then Return
        Dim sFile As String = Environment.GetEnvironmentVariable("SIMSTUB_STATE")
        Dim sValue As String = Convert.ToString(value, CultureInfo.InvariantCulture)
        Dim lines As New List(Of String)(File.ReadAllLines(sFile))
        Dim i As Integer = lines.FindIndex(Function(s) s.Split("="c)(0).Trim.Equals(sKey, StringComparison.OrdinalIgnoreCase))
        If i < 0 Then lines.Add(sKey & "=" & sValue) Else lines(i) = sKey & "=" & sValue
        File.WriteAllLines(sFile, lines)
        Log("SET " & sKey & "=" & sValue)
    End Sub

    Friend Sub Log(sLine As String)
        Dim f As String = Environment.GetEnvironmentVariable("SIMSTUB_LOG")
        If f <> "" Then File.AppendAllText(f, sLine & Environment.NewLine)
    End Sub

End Module
