' STAND-IN for FSUIPC (the client library that reads and writes the simulator's data by offset), not the real thing.
' It serves the offsets 001_SYRARIX's Communications.vb uses from the plain simulator state of SimState.vb:
' each offset stands for one state key in plain units (degrees, metres), scaled to and from the encoding that
' Communications.vb converts. Process writes the offsets the program set since the last Process to the state, then
' reads every offset from the state. Open fails with FSUIPC_ERR_NOFS when there is no simulator (no state file);
' Process fails with FSUIPC_ERR_SENDMSG when the connection is not open or the simulator has gone.
Imports System.Globalization

Namespace FSUIPC

    Public Enum FSUIPCError
        FSUIPC_ERR_NOFS
        FSUIPC_ERR_SENDMSG
    End Enum

    Public Class FSUIPCException
        Inherits Exception

        Public ReadOnly Property FSUIPCErrorCode As FSUIPCError

        Public Sub New(nCode As FSUIPCError, sMessage As String)
            MyBase.New(sMessage)
            FSUIPCErrorCode = nCode
        End Sub
    End Class

    Friend Interface IOffset
        Sub Exchange(bWrite As Boolean)
    End Interface

    ''' <summary>One value of the simulator at an offset. Setting Value marks it to be written by the next Process.</summary>
    Public Class Offset(Of T)
        Implements IOffset

        Private ReadOnly nAddress As Integer
        Private tValue As T
        Private bChanged As Boolean

        Public Sub New(nAddress As Integer)
            Me.nAddress = nAddress
            FSUIPCConnection.Register(Me)
        End Sub

        Public Property Value As T
            Get
                Return tValue
            End Get
            Set(v As T)
                tValue = v
                bChanged = True
            End Set
        End Property

        ''' <summary>Writes a changed value to the state (bWrite) or reads the value from the state.</summary>
        Private Sub Exchange(bWrite As Boolean) Implements IOffset.Exchange
            If bWrite Then
                If bChanged Then FSUIPCConnection.WriteOffset(nAddress, Convert.ToDouble(tValue, CultureInfo.InvariantCulture))
                bChanged = False
            Else
                Dim nRaw As Double = FSUIPCConnection.ReadOffset(nAddress)
                ' Signed 32 bit offsets hold the upper half of their range as negative numbers (heading 270 and over 180).
                If GetType(T) Is GetType(Integer) AndAlso nRaw > Integer.MaxValue Then nRaw -= 4294967296.0
                tValue = CType(Convert.ChangeType(Math.Round(nRaw), GetType(T), CultureInfo.InvariantCulture), T)
            End If
        End Sub
    End Class

    Public NotInheritable Class FSUIPCConnection

        Private Shared ReadOnly lstOffsets As New List(Of IOffset)
        Private Shared bOpen As Boolean = False

        ' Offsets in plain units: state key and the factor from the plain value to the offset's value.
        Private Shared ReadOnly dictKeys As New Dictionary(Of Integer, String) From {
            {32, "Ground Altitude"}, {610, "Pause"}, {612, "Pause"}, {1376, "Plane Latitude"}, {1384, "Plane Longitude"},
            {1392, "Indicated Altitude"}, {1408, "Plane Heading Degrees True"}}
        Private Shared ReadOnly dictScale As New Dictionary(Of Integer, Double) From {
            {32, 256.0}, {610, 1.0}, {612, 1.0}, {1376, 10001750.0 * 65536.0 * 65536.0 / 90.0}, {1384, 65536.0 * 65536.0 * 65536.0 * 65536.0 / 360.0},
            {1392, 65536.0 * 65536.0}, {1408, 65536.0 * 65536.0 / 360.0}}
        Private Const ADDR_VERSION As Integer = 13064
        Private Const ADDR_CONTROL As Integer = 12560

        Private Sub New()
        End Sub

        Friend Shared Sub Register(o As IOffset)
            lstOffsets.Add(o)
        End Sub

        Public Shared Sub Open()
            If Not SimState.Running Then Throw New FSUIPCException(FSUIPCError.FSUIPC_ERR_NOFS, "No flight simulator is running")
            bOpen = True
            SimState.Log("FSUIPC OPEN")
        End Sub

        Public Shared Sub Process()
            If Not bOpen OrElse Not SimState.Running Then Throw New FSUIPCException(FSUIPCError.FSUIPC_ERR_SENDMSG, "The simulator does not answer")
            For Each o As IOffset In lstOffsets.ToArray
                o.Exchange(True)
            Next
            For Each o As IOffset In lstOffsets.ToArray
                o.Exchange(False)
            Next
        End Sub

        Public Shared Sub Close()
            If bOpen Then SimState.Log("FSUIPC CLOSE")
            bOpen = False
        End Sub

        Friend Shared Function ReadOffset(nAddress As Integer) As Double
            If nAddress = ADDR_VERSION Then
                ' Simulator=FS9 gives 7, FSX 8, any other name 9 (which the program takes as P3D).
                Select Case SimState.GetValue("Simulator", "P3D").ToUpperInvariant
                    Case "FS9" : Return 7
                    Case "FSX" : Return 8
                    Case Else : Return 9
                End Select
            End If
            If Not dictKeys.ContainsKey(nAddress) Then Return 0
            Dim nRaw As Double = SimState.GetNumber(dictKeys(nAddress)) * dictScale(nAddress)
            ' Headings are kept within 0..360 degrees, i.e. 0..2^32.
            If nAddress = 1408 Then nRaw = ((nRaw Mod 4294967296.0) + 4294967296.0) Mod 4294967296.0
            Return nRaw
        End Function

        Friend Shared Sub WriteOffset(nAddress As Integer, nRaw As Double)
            If nAddress = ADDR_CONTROL Then
                ' A simulator control sent by number (e.g. refresh scenery): nothing to keep, only logged.
                SimState.Log("FSUIPC CONTROL " & nRaw.ToString(CultureInfo.InvariantCulture))
            ElseIf dictKeys.ContainsKey(nAddress) And nAddress <> 612 Then
                Dim nPlain As Double = nRaw / dictScale(nAddress)
                If nAddress = 1408 Then nPlain = ((nPlain Mod 360.0) + 360.0) Mod 360.0
                SimState.SetValue(dictKeys(nAddress), nPlain)
            End If
        End Sub

    End Class

End Namespace
