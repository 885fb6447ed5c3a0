' Finds which simulator versions are installed and where their config files, SDKs and tools are,
' and keeps those paths in per-version arrays indexed by the FSVER_ constants. Version_GetIniFile
' loads paths from INI lines, FindFSVersions fills the gaps from the registry and the disk, and
' Version_SaveIniFile writes them back. An empty sPathFS entry is the module-wide sign that a
' version is absent. GetCfgData parses INI-style .cfg sections so its callers can list aircraft
' folders and scenery library areas and can add or remove scenery areas. The FSControl rows built
' by the Register functions share a value() array indexed by version, which the Enable, Select,
' Fill and browse helpers read and write.
Option Explicit On
Option Strict On

Imports System.Text.RegularExpressions.Regex
Imports System.Net.NetworkInformation
Imports Ionic.Zip

Namespace SYRARIX
Friend Module FSVersion
    '********************************************************************************************************
    ' code to find FSX, FS9 folders, and associates
    '********************************************************************************************************
#Region "FS Versions and Reg Items"
#Region "Submodule Constants"
    ''' <summary>
    ''' Version indices; every per-version array and lookup table in this module is indexed by them,
    ''' so the row order of FSVER_STR, FSVER_STR_ABV and the local tables in each function must
    ''' follow these values.
    ''' </summary>
    Friend Const FSVER_NONE As Integer = -1
    Friend Const FSVER_FS9 As Integer = 0
    Friend Const FSVER_FSX As Integer = 1
    Friend Const FSVER_SE As Integer = 2
    Friend Const FSVER_PV1 As Integer = 3
    Friend Const FSVER_P3D As Integer = 4
    ''' <summary>
    ''' FSVER_PV2 shares the value 4 with FSVER_P3D, so FSVER_P3D is the first index that the
    ''' category functions treat as P3D; FSVER_PV1 (3) sits below it.
    ''' </summary>
    Friend Const FSVER_PV2 As Integer = 4
    Friend Const FSVER_PV3 As Integer = 5
    Friend Const FSVER_PV4 As Integer = 6
    Friend Const FSVER_PV5 As Integer = 7
    Friend Const FSVER_PV6 As Integer = 8
    Friend Const FSVER_PV7 As Integer = 9
    Friend Const FSVER_PV8 As Integer = 10
    Friend Const FSVER_PV9 As Integer = 11
    ''' <summary>
    ''' FSVER_TOP is the last real version, so the arrays declared with (FSVER_TOP) hold 12 entries,
    ''' indices 0 to 11.
    ''' </summary>
    Friend Const FSVER_TOP As Integer = FSVER_PV9
    ''' <summary>
    ''' One past FSVER_TOP; FSControls_Register_Extra gives it to the first extra control group, so
    ''' that group's number never collides with a real version.
    ''' </summary>
    Friend Const FSVER_ALL As Integer = 12

    ''' <summary>
    ''' Display names used as radio button and check box text and, through
    ''' FSControls_MakeFSVerString, as the version part of INI keys; the index is the version
    ''' constant.
    ''' </summary>
    Friend FSVER_STR() As String = {"FS9", "FSX", "FSX-SE", "P3Dv1", "P3Dv2", "P3Dv3", "P3Dv4", "P3Dv5", "P3Dv6", "P3Dv7", "P3Dv8", "P3Dv9"}
    ''' <summary>
    ''' Short tags for the same indices, searched by MakeFSVerFlag_Abv and returned by the _Abv
    ''' string functions.
    ''' </summary>
    Friend FSVER_STR_ABV() As String = {"FS9", "FSX", "SE", "PV1", "PV2", "PV3", "PV4", "PV5", "PV6", "PV7", "PV8", "PV9"}
#End Region
#Region "Private Variables"
    ''' <summary>
    ''' Written by EnumWindowProc while GetRunningVersion runs EnumWindows; the parameters named
    ''' fFSVer in other functions shadow this field and do not touch it.
    ''' </summary>
    Private fFSVer As Integer = FSVER_NONE
    ''' <summary>
    ''' Copies of the FindFSVersions flags, saying which derived paths (cfg, SDK, compiler, shp2vec)
    ''' are to be looked up.
    ''' </summary>
    Private bCFG As Boolean
    Private bSDK As Boolean
    Private bCompiler As Boolean
    Private bShp2Vec As Boolean
    Private Const INI_VERSION_P3D As String = "Target P3D FSVER"
    Friend bMsgIssued_SL As Boolean = False


#End Region
#Region "Save INI file items to fields and save changes to INI file"
    ''' <summary>
    ''' Install folder per version; an empty string means the version is not installed, and most
    ''' functions below test exactly that.
    ''' </summary>
    Friend sPathFS(FSVER_TOP) As String
    ''' <summary>
    ''' Folder read from the INI file or the registry; FindFSVersions copies it into sPathFS once
    ''' the simulator's exe has been checked.
    ''' </summary>
    Friend sBaseFolderFS(FSVER_TOP) As String
    ''' <summary>
    ''' Derived paths per version, loaded and saved under INI keys such as "Path to FSX.cfg", "Path
    ''' to FSX SDK", "Path to FSX Compiler" and "Path to FSX shp2vec".
    ''' </summary>
    Friend sPath_CfgFS(FSVER_TOP) As String
    Friend sPath_BGLComp(FSVER_TOP) As String
    Friend sPath_SDK(FSVER_TOP) As String
    Friend sPath_Shp2Vec(FSVER_TOP) As String

#End Region
#Region "Find FS Versions, FS Paths, Compilers, and CFG Path"
    ''' <summary>
    ''' Walks every version index. It keeps the INI-supplied base folder when its exe exists and
    ''' otherwise asks the registry, then fills the derived paths the flags request, or clears them
    ''' when the version is absent. Returns True when at least one version has an install folder.
    ''' Run it after Version_GetIniFile: a stored path is re-derived only when its file or folder is
    ''' missing.
    ''' </summary>
    Friend Function FindFSVersions(ByVal bCfg_ As Boolean, ByVal bSDK_ As Boolean, ByVal bCompiler_ As Boolean, ByVal bShp2Vec_ As Boolean) As Boolean
        'initialize the field property BEFORE calling this function
        '  it is preferred that you provide the INI file to that -BaseFolderFS- may be provided, otherwise the registry will be queried
        Dim bAtLeastOne As Boolean = False
        ' Per version: registry key name, value name, and the exe that must exist in the folder;
        ' rows follow the FSVER_ order.
        Dim s_Item(,) As String = {{"Flight Simulator\9.0", "EXE Path", "FS9.exe"},
                                   {"Flight Simulator\10.0", "SetupPath", "FSX.exe"},
                                   {"Flight Simulator - Steam Edition\10.0", "SetupPath", "FSX.exe"},
                                   {"Prepar3D", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v2", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v3", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v4", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v5", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v6", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v7", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v8", "SetupPath", "Prepar3D.exe"},
                                   {"Prepar3D v9", "SetupPath", "Prepar3D.exe"}}

        bCFG = bCfg_
        bSDK = bSDK_
        bCompiler = bCompiler_
        bShp2Vec = bShp2Vec_

        For n As Integer = 0 To FSVER_TOP
            ' The exe check is what rejects a stale INI folder; GetRegItem also gets the exe name,
            ' so a registry folder without it comes back as "".
            If sBaseFolderFS(n) = "" Or Not FileExists(sBaseFolderFS(n) & "\" & s_Item(n, 2), False) Then sBaseFolderFS(n) = GetRegItem(s_Item(n, 0), s_Item(n, 1), True, False, s_Item(n, 2))
            sPathFS(n) = sBaseFolderFS(n)

            If sPathFS(n) <> "" Then
                ' Only versions below FSVER_P3D get a main .cfg path here; P3D cfg files are
                ' located on demand through GetCfgFilePath.
                If bCFG AndAlso n < FSVER_P3D AndAlso Not FileExists(sPath_CfgFS(n)) Then sPath_CfgFS(n) = GetFSCfgFilePath(n)
                ' The SDK path is resolved before the compiler and shp2vec lookups because
                ' GetCompilerPath_Version and GetShp2Vec build their paths from sPath_SDK(n).
                If bCompiler Or bShp2Vec Or bSDK Then If Not FolderExists(sPath_SDK(n)) Then sPath_SDK(n) = GetPathToSDK(n)
                If bCompiler AndAlso Not FileExists(sPath_BGLComp(n)) Then sPath_BGLComp(n) = GetCompilerPath_Version(n) ' FindBGLComps()
                If bShp2Vec AndAlso Not FileExists(sPath_Shp2Vec(n)) Then sPath_Shp2Vec(n) = GetShp2Vec(n)

                bAtLeastOne = True
            Else
                ' Clearing the derived paths keeps stale INI values from being saved again for a
                ' version that was not found.
                sPath_CfgFS(n) = ""
                sPath_SDK(n) = ""
                sPath_BGLComp(n) = ""
                sPath_Shp2Vec(n) = ""
            End If

            ' For indices from FSVER_FSX up to just below FSVER_P3D, a folder equal to the FS9
            ' folder clears the FS9 entry, so one folder is never listed as both FS9 and a later
            ' version.
            If n >= FSVER_FSX And n < FSVER_P3D AndAlso sPathFS(FSVER_FS9).Equals(sPathFS(n), StringComparison.OrdinalIgnoreCase) Then sPathFS(FSVER_FS9) = "" : sBaseFolderFS(FSVER_FS9) = ""
        Next n

        Return bAtLeastOne
    End Function
#Region "Running Version"
    ''' <summary>
    ''' Signature of the EnumWindows callback; returning False stops the enumeration.
    ''' </summary>
    Delegate Function MyDelegateCallBack(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
    ''' <summary>
    ''' User32 imports used only to read window class and title text; the private constructor keeps
    ''' the class from being instantiated.
    ''' </summary>
    Friend NotInheritable Class NativeMethods
        Public Declare Ansi Function EnumWindows Lib "User32" (ByVal x As MyDelegateCallBack, ByVal y As Integer) As Integer
        Public Declare Unicode Function GetClassName Lib "User32" (ByVal hWnd As Integer, ByVal lpClassName As Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
        Public Declare Unicode Function GetWindowText Lib "User32" (ByVal hWnd As Integer, ByVal lpString As Text.StringBuilder, ByVal nMaxCount As Integer) As Integer

        Private Sub New()
        End Sub
    End Class
    ''' <summary>
    ''' Reads each top-level window's title and sets fFSVer when the title starts with the FSX title
    ''' or with the P3D prefix built in sP3D. A P3D title equal to the prefix is version 1.
    ''' Otherwise the number two characters past the prefix gives the version: for the prefix
    ''' followed by " v4", Substring yields "4", and FSVER_P3D + 4 - 2 = 6 = FSVER_PV4.
    ''' </summary>
    Public Function EnumWindowProc(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean
        Dim s As New Text.StringBuilder(255)
        Dim sClass As New Text.StringBuilder(255)
        Dim sP3D As String = "Lockheed Martin" & Chr(174).ToString & " Prepar3D" & Chr(174).ToString
        Try
            NativeMethods.GetClassName(hWnd, sClass, 255)
            NativeMethods.GetWindowText(hWnd, s, 255)
            If s.ToString.StartsWith("Microsoft Flight Simulator X", StringComparison.OrdinalIgnoreCase) Then
                fFSVer = FSVER_FSX
            ElseIf s.ToString.StartsWith(sP3D, StringComparison.OrdinalIgnoreCase) Then
                If s.Length = sP3D.Length Then
                    fFSVer = FSVER_PV1
                Else
                    fFSVer = FSVER_P3D + CInt(Val(s.ToString.Substring(sP3D.Length + 2))) - 2
                End If
            End If
            ' Returning False once fFSVer is set stops EnumWindows, so the first matching window
            ' wins.
            Return (fFSVer = FSVER_NONE)
        Catch ex As Exception
            ' An exception shows its message and also ends the enumeration by returning False.
            MsgBox(ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Resets fFSVer, lets EnumWindows call EnumWindowProc for every top-level window, and returns
    ''' the recorded version, or FSVER_NONE when no simulator window matched.
    ''' </summary>
    Friend Function GetRunningVersion() As Integer
        fFSVer = FSVER_NONE
        NativeMethods.EnumWindows(AddressOf EnumWindowProc, 0)
        Return fFSVer
    End Function
#End Region
#Region "Get SDK Path"
    ''' <summary>
    ''' Looks up a version's SDK folder in the registry. Row 0 (FS9) has no key, so FS9 always gets
    ''' "", and FSX-SE shares the FSX SDK key. The table has one row beyond FSVER_TOP.
    ''' </summary>
    Friend Function GetPathToSDK(ByVal fFSVer As Integer) As String
        Dim sRegKey(,) As String = {{"", ""},
                                    {"Flight Simulator X SDK", "SetupPath"},
                                    {"Flight Simulator X SDK", "SetupPath"},
                                    {"Prepar3D_SDK", "SetupPath"},
                                    {"Prepar3D v2 SDK", "SetupPath"},
                                    {"Prepar3D v3 SDK", "SetupPath"},
                                    {"Prepar3D v4 SDK", "SetupPath"},
                                    {"Prepar3D v5 SDK", "SetupPath"},
                                    {"Prepar3D v6 SDK", "SetupPath"},
                                    {"Prepar3D v7 SDK", "SetupPath"},
                                    {"Prepar3D v8 SDK", "SetupPath"},
                                    {"Prepar3D v9 SDK", "SetupPath"},
                                    {"Prepar3D v10 SDK", "SetupPath"}}
        Dim s As String

        If sRegKey(fFSVer, 0) <> "" Then
            s = GetRegItem(sRegKey(fFSVer, 0), sRegKey(fFSVer, 1), True, False, "")
            If s.EndsWith("\") Then s = s.Substring(0, sPath_SDK(fFSVer).Length - 1)
        Else
            s = ""
        End If
        Return s
    End Function
    ''' <summary>
    ''' Collapses a version to FSVER_FS9 or FSVER_NONE, or to FSVER_FSX for every other value,
    ''' including the P3D versions.
    ''' </summary>
    Friend Function FSVerIsFSXBased(ByVal fFSVer As Integer) As Integer  ' returns -1 if no FS version found
        Select Case fFSVer
            Case FSVER_FS9 : Return FSVER_FS9
            Case Is = FSVER_NONE : Return FSVER_NONE
            Case Else : Return FSVER_FSX
        End Select
    End Function

#End Region
#End Region
#End Region
#Region "Get BGL Compiler Path"
    ''' <summary>
    ''' Returns the bglcomp.exe path for a version, or "" when the file is not there. FS9 (empty
    ''' suffix) looks beside the application and then in its "FS9 Compilers" subfolder. Other
    ''' versions append the suffix to the SDK folder, so sPath_SDK must be filled first: an SDK path
    ''' of C:\SDK for FSVER_PV4 gives C:\SDK\World\Scenery\bglcomp.exe.
    ''' </summary>
    Friend Function GetCompilerPath_Version(ByVal fFSVer As Integer) As String
        Dim sSuffix() As String = {"", "\SDK\Environment Kit\BGL Compiler SDK", "\SDK\Environment Kit\BGL Compiler SDK",
                                       "\Environment SDK\BGL Compiler SDK", "\Environment SDK\BGL Compiler SDK", "\Environment SDK\BGL Compiler SDK",
                                       "\World\Scenery", "\World\Scenery", "\World\Scenery",
                                       "\World\Scenery", "\World\Scenery", "\World\Scenery"}
        Dim sCP As String = ""

        If sSuffix(fFSVer) = "" Then
            sCP = Application.StartupPath
            If Not (FileExists(sCP & "\bglcomp.exe", False)) Then sCP &= "\FS9 Compilers"
        ElseIf sPath_SDK(fFSVer) <> "" Then
            sCP = sPath_SDK(fFSVer) & sSuffix(fFSVer)
        End If
        sCP &= "\bglcomp.exe"
        If Not FileExists(sCP, False) Then sCP = ""
        Return sCP
    End Function
    ''' <summary>
    ''' Shows the browse dialog again until the user picks a file named bglcomp.exe or cancels; a
    ''' valid pick for an index in range is also cached in sPath_BGLComp.
    ''' </summary>
    Friend Function GetCompilerPath_User(ByVal fFSVer As Integer) As String
        Dim sPath As String = ""
        Dim dlg As New OpenFileDialog
        Dim sVer As String = FSControls_MakeFSVerString(fFSVer)

        ' Only the file name is checked, so any file named bglcomp.exe is accepted for the
        ' version. Cancelling leaves the loop with "".
        MsgBox("Please locate BGLComp.exe for " & sVer & " with the next dialog. (It is usually found in the BGL_Compiler section of the Environment SDK")
        Do
            dlg.CheckFileExists = False
            dlg.Filter = "EXE Files (*.exe)|*.exe|All files (*.*)|*.*"
            If dlg.ShowDialog = DialogResult.OK Then sPath = dlg.FileName Else sPath = ""
            If sPath = "" OrElse sPath.EndsWith("\bglcomp.exe", StringComparison.OrdinalIgnoreCase) Then Exit Do
            MsgBox("That is not the " & sVer & " compiler.", MsgBoxStyle.Exclamation)
        Loop

        ' A version outside 0 to FSVER_TOP still gets the path returned, but nothing is cached for
        ' it.
        If sPath <> "" And fFSVer >= 0 And fFSVer <= FSVER_TOP Then sPath_BGLComp(fFSVer) = sPath

        Return sPath

    End Function
    ''' <summary>
    ''' Reads the cached compiler path; out-of-range versions, FSVER_NONE included, give "".
    ''' </summary>
    Friend Function CurrentCompilerPath(ByVal fFSVer As Integer) As String
        If fFSVer >= 0 And fFSVer <= FSVER_TOP Then
            Return sPath_BGLComp(fFSVer)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Runs the version's BGL compiler on one XML file and returns True only when no message had to
    ''' be shown. It uses the cached compiler when that file exists and otherwise asks the user to
    ''' locate one. Output containing "ERROR" is shown, capped at 5000 characters, as are a missing
    ''' version, a launch failure and a cancelled compiler search.
    ''' </summary>
    Friend Function CompileBGL(ByVal sPath_XML As String, ByVal fFSVer As Integer) As Boolean
        Dim objProcess As New System.Diagnostics.Process()   'new Process object for running the command line dcl files
        Dim s, sMsg As String

        sMsg = ""
        s = ""
        If fFSVer <> -1 Then
            With objProcess
                'Call BGL Compiler
                .StartInfo.FileName = CurrentCompilerPath(fFSVer)
                ' Falls back to the browse dialog, which returns "" when the user cancels.
                If Not FileExists(.StartInfo.FileName, False) Then .StartInfo.FileName = GetCompilerPath_User(fFSVer)
                If .StartInfo.FileName <> "" Then
                    ' Quotes the XML path so that a path with spaces reaches the compiler as one
                    ' argument.
                    .StartInfo.Arguments = Chr(34) & sPath_XML & Chr(34)
                    .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    ' UseShellExecute must be False for standard output to be redirected.
                    .StartInfo.UseShellExecute = False
                    .StartInfo.RedirectStandardOutput = True
                    Try
                        .Start()
                        ' Reading all output before WaitForExit keeps the child from blocking on a
                        ' full output pipe, which would hang both processes.
                        s = .StandardOutput.ReadToEnd
                        .WaitForExit()
                        ' The search is case-sensitive, so only upper-case "ERROR" in the output
                        ' counts as a failure.
                        If s.IndexOf("ERROR") < 0 Then
                            sMsg = ""
                        ElseIf s.Length > 5000 Then
                            sMsg = s.Substring(0, 5000)
                        Else
                            sMsg = s
                        End If
                    Catch ex As Exception
                        sMsg = ExMessage("Unable to compile", sPath_XML, ex.Message, False) & vbCrLf & vbCrLf
                    Finally
                        .Dispose()
                    End Try
                Else
                    ' A lone "*" marks the cancelled search: it still shows the message box and
                    ' makes the result False.
                    sMsg = "*"
                End If
            End With
        Else
            sMsg = "You must first select a target FS version"
        End If

        If sMsg <> "" Then MsgBox("Compiler Error Output" & vbCrLf & vbCrLf & sMsg, MsgBoxStyle.Critical)
        Return (sMsg = "")

    End Function

#End Region
#Region "Get FS Cfg Path"
    ''' <summary>
    ''' Maps a version to the .cfg base name (FS9, FSX, FSX_SE, or the display name for P3D
    ''' versions) and searches for it through GetCfgFilePath. When that fails, the user may pick the
    ''' file; Cancel or an empty pick returns "".
    ''' </summary>
    Friend Function GetFSCfgFilePath(ByVal fFSVer As Integer) As String
        Dim sName As String

        Select Case fFSVer
            Case FSVER_FS9 : sName = "FS9"
            Case FSVER_FSX : sName = "FSX"
            Case FSVER_SE : sName = "FSX_SE"
            Case Else : sName = FSVER_STR(fFSVer)
        End Select

        Dim sCPath As String = GetCfgFilePath(sName, fFSVer, "")

        If sCPath = "" Then
            If MsgBox("Unable to locate the " & sName & " .cfg"" file (which may identify the AI aircraft top folders). Please select it from the next dialog.", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                sCPath = GetFileToOpen("", False, "", "cfg", "Select """ & sName & ".cfg"" file")
                If sCPath = "" Then MsgBox("AIFP will now continue, but all available aircraft may not be detected")
            End If
        End If
        Return sCPath
    End Function
    ''' <summary>
    ''' Builds candidate paths as folder + "\" + the version's suffix + name + ".cfg". With
    ''' sSearchFolder empty it tries the roaming, common and local application data folders in that
    ''' order; otherwise it tests only sSearchFolder. Returns "" for an out-of-range version or when
    ''' no candidate exists.
    ''' </summary>
    Friend Function GetCfgFilePath(ByVal sCfgName As String, ByVal fFSver As Integer, ByVal sSearchFolder As String) As String
        Dim bIsP3D As Boolean
        Dim bDone As Boolean = False
        ' Per-version folder under the application data root, in FSVER_ order.
        Dim s_Suffix() As String = {"Microsoft\FS9\", "Microsoft\FSX\", "Microsoft\FSX-SE\",
                                    "Lockheed Martin\Prepar3D v1\", "Lockheed Martin\Prepar3D v2\", "Lockheed Martin\Prepar3D v3\",
                                    "Lockheed Martin\Prepar3D v4\", "Lockheed Martin\Prepar3D v5\", "Lockheed Martin\Prepar3D v6\",
                                    "Lockheed Martin\Prepar3D v7\", "Lockheed Martin\Prepar3D v8\", "Lockheed Martin\Prepar3D v9\"}
        Dim sCP As String = ""

        If fFSver >= FSVER_FS9 And fFSver <= FSVER_TOP Then
            ' True only for FSX-SE; it enables the second pass with the FSX suffix below.
            bIsP3D = (fFSver = FSVER_SE)
            Do
                Dim ff As Integer = 0
                Do
                    If sSearchFolder <> "" Then
                        sCP = sSearchFolder
                    Else
                        Select Case ff
                            Case 0 : sCP = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                            Case 1 : sCP = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                            Case 2 : sCP = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                        End Select
                    End If
                    ' Example: for FSVER_FSX and name "FSX", the candidate is the data folder +
                    ' "\" + s_Suffix(1) + "FSX.cfg".
                    sCP &= "\" & s_Suffix(fFSver) & sCfgName & ".cfg"
                    If FileExists(sCP, False) Then Exit Do
                    If ff > 2 Or sSearchFolder <> "" Then
                        sCP = ""
                        Exit Do
                    End If
                    ff += 1
                Loop
                ' Leaves when a file was found or no fallback applies; otherwise it switches to
                ' the FSX suffix and searches once more, and that pass exits here because fFSver
                ' is no longer FSVER_SE.
                If sCP <> "" Or Not (bIsP3D And fFSver = FSVER_SE) Then Exit Do
                fFSver = FSVER_FSX
            Loop
        End If
        Return sCP

    End Function
#End Region
#Region "Get CFG Data"
    ''' <summary>
    ''' Reads an INI-style file and returns the values of the requested keys from every section
    ''' named by sBlock. A block ending in "." matches by prefix ("Area." matches [Area.001]);
    ''' otherwise the name must match exactly ([Main]). With several items, each matching section
    ''' appends one slot per item in items order, left "" when a key is absent, so callers step
    ''' through in strides of items.Count. With one item, every matching key appends its value. An
    ''' unreadable or empty file gives an empty list; fFSVer is not used.
    ''' </summary>
    Friend Function GetCfgData(ByVal sPath_Cfg As String, ByVal sBlock As String, ByVal items() As String, ByVal fFSVer As Integer) As List(Of String)
        Dim n, ff, x, b As Integer
        Dim s As String
        Dim listCfg As New List(Of String)
        Dim listValues As New List(Of String)

        If ReadTextFile_List(sPath_Cfg, listCfg) > 0 Then
            For ln As Integer = 0 To listCfg.Count - 1
                s = listCfg(ln)
                ' The length test makes a block without a dot exact: "[Main]" is sBlock's length +
                ' 2 for the brackets, so "[MainExtra]" is rejected.
                If s.StartsWith("[" & sBlock, StringComparison.OrdinalIgnoreCase) AndAlso s.EndsWith("]") AndAlso (sBlock.EndsWith(".") OrElse s.Length = sBlock.Length + 2) Then
                    ' b is where this section's slots start, so item x lands at b + x.
                    b = listValues.Count
                    If items.Count > 1 Then For n = 0 To items.Count - 1 : listValues.Add("") : Next n
                    For n = ln + 1 To listCfg.Count - 1
                        s = listCfg(n)
                        If s.StartsWith("[") Then Exit For
                        ' Advancing the outer counter skips the body lines already read, so the
                        ' outer loop resumes at the next header.
                        ln += 1
                        ff = s.IndexOf("=")
                        If ff > 0 Then
                            ' x ends at -1 when no item matches. An item ending in "." matches any
                            ' key with that prefix (SimObjectPaths.0, SimObjectPaths.1). Otherwise
                            ' "=" must follow the key name directly, because ff is the position of
                            ' "=" in the untrimmed line.
                            For x = items.Count - 1 To 0 Step -1
                                If s.Substring(0, ff).Trim.StartsWith(items(x), StringComparison.OrdinalIgnoreCase) AndAlso (items(x).EndsWith(".") OrElse ff = items(x).Length) Then Exit For
                            Next x
                            If x >= 0 Then
                                ' The value is taken from after "=", cut at a line break and
                                ' before any "//" comment, trimmed, then unquoted: Path="C:\A" //
                                ' note gives "C:\A" with its quotes, and then C:\A.
                                s = s.Substring(ff + 1)
                                s = s.Substring(0, (s & vbCrLf).IndexOf(vbCrLf))
                                s = s.Substring(0, (s & "//").IndexOf("//")).Trim
                                If s.StartsWith(Chr(34)) Then s = (s & Chr(34)).Substring(1, s.Length - 2)
                                ' In multi-item mode a repeated key in one section overwrites its
                                ' slot, so the last value wins; in single-item mode every
                                ' occurrence is kept.
                                If items.Count > 1 Then
                                    listValues(b + x) = s
                                Else
                                    listValues.Add(s)
                                End If
                            End If
                        End If
                    Next n
                End If
            Next ln
        End If

        Return listValues
    End Function
    ''' <summary>
    ''' Collects the Path values of every [Package.*] section in the Add-Ons cfg found under the
    ''' user application data folders and again under C:\ProgramData; a package listed in both
    ''' appears twice.
    ''' </summary>
    Friend Function GetAddonPackages(ByVal fFSVer As Integer) As List(Of String)
        Dim listReturn As New List(Of String)

        For Each s As String In GetCfgData(GetCfgFilePath("Add-Ons", fFSVer, ""), "Package.", {"Path"}, fFSVer)
            listReturn.Add(s)
        Next s
        For Each s As String In GetCfgData(GetCfgFilePath("Add-Ons", fFSVer, "C:\ProgramData"), "Package.", {"Path"}, fFSVer)
            listReturn.Add(s)
        Next s

        Return listReturn
    End Function
    ''' <summary>
    ''' Fills listACTopFolders (created when Nothing, cleared otherwise) with the folders holding
    ''' aircraft for a version, and returns True when any remain. FS9 uses only its Aircraft folder.
    ''' Other versions read SimObjectPaths.* from the main cfg, and P3D-category versions add the
    ''' SimObjects cfg entries and the SimObjects components of add-on packages. Relative paths are
    ''' rooted at the install folder, then the list is sorted and duplicates and missing folders are
    ''' dropped.
    ''' </summary>
    Friend Function GetAircraftTopFolders(ByVal fFSVer As Integer, ByRef listACTopFolders As List(Of String)) As Boolean
        Dim listSOPaths As New List(Of String)
        Dim n As Integer

        If listACTopFolders Is Nothing Then
            listACTopFolders = New List(Of String)
        Else
            listACTopFolders.Clear()
        End If

        If fFSVer = FSVER_FS9 Then
            listACTopFolders.Add(sPathFS(FSVER_FS9) & "\Aircraft")
        Else
            ' FindFSVersions fills sPath_CfgFS only for versions below FSVER_P3D; for the others
            ' it holds whatever the INI file supplied.
            listACTopFolders.AddRange(GetCfgData(sPath_CfgFS(fFSVer), "Main", {"SimObjectPaths."}, fFSVer))
            If Not fFSVer < FSVER_P3D Then
                listACTopFolders.AddRange(GetCfgData(GetCfgFilePath("SimObjects", fFSVer, ""), "Entry.", {"Path"}, fFSVer))
                For Each s As String In GetAddonPackages(fFSVer)
                    GetAddonCategoryFolders(s, "SimObjects", listACTopFolders)
                Next s
            End If

            'make sure all paths are rooted to the FS folder
            For n = 0 To listACTopFolders.Count - 1
                If Not IO.Path.IsPathRooted(listACTopFolders(n)) Then listACTopFolders(n) = FSControls_GetFSPath(fFSVer) & "\" & listACTopFolders(n)
            Next n

            'sort and remove existing duplicates and don't look for ones that don't exist
            listACTopFolders.Sort()
            ' Walking backwards lets RemoveAt run without shifting entries not yet visited; each
            ' entry is compared only with its sorted neighbour.
            For n = listACTopFolders.Count - 1 To 1 Step -1
                If listACTopFolders(n).Equals(listACTopFolders(n - 1), StringComparison.OrdinalIgnoreCase) OrElse Not FolderExists(listACTopFolders(n)) Then listACTopFolders.RemoveAt(n)
            Next n
        End If
        Return listACTopFolders.Count > 0

    End Function
#End Region
#Region "Get Add-on available Categories"
    ''' <summary>
    ''' Adds to listPathCategory the Path of every add-on component in the package's add-on.xml
    ''' whose Category equals sCategory. Components are read under the SimBase.Document root. Inside
    ''' a component a Path counts only after its matching Category element, because the flag is set
    ''' in document order and reset for each component. Relative paths are resolved against the
    ''' XML's folder; a missing folder or unreadable XML adds nothing.
    ''' </summary>
    Friend Sub GetAddonCategoryFolders(ByVal sPath_AddonPackage As String, ByVal sCategory As String, ByRef listPathCategory As List(Of String))
        Dim xmlAddon As New Xml.XmlDocument
        Dim sPath_AddonXML As String
        Dim bIsMatch As Boolean
        Dim listCategories As New List(Of String)
        Dim sPath As String = ""

        If FolderExists(sPath_AddonPackage) Then
            ' Searches the top level only; on Windows the file name pattern is matched without
            ' regard to case.
            For Each sPath_AddonXML In My.Computer.FileSystem.GetFiles(sPath_AddonPackage, FileIO.SearchOption.SearchTopLevelOnly, "add-On.xml")
                sPath = ""
                If ReadXmlFile(sPath_AddonXML, xmlAddon) > 0 Then
                    For Each xn1 As Xml.XmlNode In xmlAddon.ChildNodes
                        ' This root-name test is case-sensitive, unlike the child tests below.
                        If xn1.Name.Equals("SimBase.Document") Then
                            For Each xn1_Child As Xml.XmlNode In xn1.ChildNodes
                                If xn1_Child.Name.Equals("Addon.Component", StringComparison.OrdinalIgnoreCase) Then
                                    bIsMatch = False
                                    For Each xn2 As Xml.XmlNode In xn1_Child.ChildNodes
                                        If xn2.Name.Equals("Category", StringComparison.OrdinalIgnoreCase) AndAlso xn2.InnerText.Equals(sCategory, StringComparison.OrdinalIgnoreCase) Then
                                            bIsMatch = True
                                        ElseIf bIsMatch AndAlso xn2.Name.Equals("Path", StringComparison.OrdinalIgnoreCase) Then
                                            sPath = xn2.InnerText
                                            If Not IO.Path.IsPathRooted(sPath) Then sPath = IO.Path.GetDirectoryName(sPath_AddonXML) & "\" & sPath
                                            listPathCategory.Add(sPath)
                                        End If
                                    Next xn2
                                End If
                            Next xn1_Child
                        End If
                    Next xn1
                End If

            Next sPath_AddonXML
        End If
    End Sub
#End Region
#Region "MSFS Shape shp2vec"
    ''' <summary>
    ''' Builds the shp2vec.exe path from the SDK folder and a per-version suffix without checking
    ''' that the file exists; an empty SDK path, which GetPathToSDK always gives for FS9, yields "".
    ''' </summary>
    Friend Function GetShp2Vec(ByVal fFSVer As Integer) As String
        Dim sPath As String = ""
        Dim sSuffix() As String = {"", "\Environment Kit\Terrain SDK", "\Environment Kit\Terrain SDK", "\Environment SDK", "\Environment SDK", "\Environment SDK", "\World\Terrain", "\World\Terrain", "\World\Terrain", "\World\Terrain", "\World\Terrain", "\World\Terrain"}

        If sPath_SDK(fFSVer) <> "" Then sPath = sPath_SDK(fFSVer) & sSuffix(fFSVer) & "\shp2vec.exe"
        Return sPath
    End Function
#End Region
#Region "Get From INI file to fields"
    Friend Function GetRegItem(ByVal sKey As String, ByVal sItem As String, ByVal fStrip As Boolean, ByVal fUninstall As Boolean, ByVal sFile As String) As String
        ' sKey = Registry primary key
        ' sItem = item in key to be returned
        ' fStrip = strip off trailing back slash(es)
        ' fUninstall = key is in uninstall path
        ' sFile = file that must be present in folder (or "")
        ' returns key value, if qualifiers are met, else ""
        '   when sItem="" and value found, returns "FOUND"
        Dim hk As Microsoft.Win32.RegistryKey
        Dim s As String
        Dim sRet As String = ""
        Dim oValue As Object
        Dim sV() As String
        Dim rv As Microsoft.Win32.RegistryView

        ' On 64-bit Windows the 64-bit view is searched first and the loop then repeats with the
        ' 32-bit view; on 32-bit Windows a single pass is made.
        If Environment.Is64BitOperatingSystem Then
            rv = Microsoft.Win32.RegistryView.Registry64
        Else
            rv = Microsoft.Win32.RegistryView.Registry32
        End If

        Try
            ' SetupPath and AppPath are treated as interchangeable, so both value names are tried.
            If sItem.Equals("SetupPath", StringComparison.OrdinalIgnoreCase) Or sItem.Equals("AppPath", StringComparison.OrdinalIgnoreCase) Then
                ReDim sV(1)
                sV = New String() {"SetupPath", "AppPath"}
            Else
                sV = New String() {sItem}
            End If
            Do
                s = "SOFTWARE\"
                ' The key name's prefix picks the vendor branch under SOFTWARE; a key with no
                ' known prefix goes under the uninstall list when fUninstall is True, and
                ' otherwise is used as the full subkey path.
                If sKey.StartsWith("Prepar3D v", StringComparison.OrdinalIgnoreCase) Then
                    s &= "Lockheed Martin\" & sKey
                ElseIf sKey.StartsWith("Prepar3D", StringComparison.OrdinalIgnoreCase) Then
                    s &= "LockheedMartin\" & sKey
                ElseIf sKey.StartsWith("Flight Simulator", StringComparison.OrdinalIgnoreCase) Then
                    s &= "Microsoft\Microsoft Games\" & sKey
                ElseIf fUninstall Then
                    s &= "Microsoft\Windows\CurrentVersion\Uninstall\" & sKey
                Else
                    s = sKey
                End If

                For Each sVal As String In sV
                    ' The hives are tried in turn: LocalMachine, then CurrentUser, then Users.
                    hk = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, rv).OpenSubKey(s)
                    If hk Is Nothing Then hk = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, rv).OpenSubKey(s)
                    If hk Is Nothing Then hk = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, rv).OpenSubKey(s)
                    If hk IsNot Nothing Then
                        If sVal <> "" Then
                            oValue = hk.GetValue(sVal)
                            If oValue IsNot Nothing Then
                                ' Every value read replaces sRet, so the last successful read
                                ' across value names and registry views decides the result.
                                sRet = GetStringFromBytes(GetBytesFromString_ASCII(oValue.ToString), 0, -1).Trim
                                If sRet IsNot Nothing Then
                                    ' Example: "C:\Sim\." and "C:\Sim\\" both become "C:\Sim".
                                    If fStrip Then Do While sRet.EndsWith(".") Or sRet.EndsWith("\") : sRet = sRet.Substring(0, sRet.Length - 1) : Loop
                                    ' A required file missing from the folder empties the result.
                                    If sFile <> "" And Not FileExists(sRet & "\" & sFile, False) Then sRet = ""
                                Else
                                    sRet = ""
                                End If
                            End If
                        Else
                            sRet = "FOUND"
                        End If
                        hk.Close()
                    End If
                Next sVal
                If Not Environment.Is64BitOperatingSystem Or rv = Microsoft.Win32.RegistryView.Registry32 Then Exit Do
                rv = Microsoft.Win32.RegistryView.Registry32
            Loop
        Catch ex As Exception
            ' Any registry exception, such as denied access, shows this message, and the function
            ' returns whatever sRet held at that point.
            MsgBox("This program accesses data your current Windows access privileges Do Not permit. If you are Not the Administrator, try running as Administrator.")
        End Try

        Return sRet

    End Function
    ''' <summary>
    ''' Clears the per-version paths and reloads them from INI lines such as "Path to FSX=..." or
    ''' "Path to P3Dv4 SDK=...", with the version text taken from FSControls_MakeFSVerString.
    ''' </summary>
    Friend Sub Version_GetIniFile(ByRef listIni As List(Of String))
        ' listIni is the listing of values from the INI file
        '********************************************************************

        For n As Integer = 0 To FSVER_TOP
            sPathFS(n) = ""
            sBaseFolderFS(n) = ""
            sPath_CfgFS(n) = ""
            sPath_BGLComp(n) = ""
            sPath_SDK(n) = ""
        Next n
        GetIni_FSVerItem(listIni, "Path to ", "", sBaseFolderFS)
        GetIni_FSVerItem(listIni, "Path to ", ".cfg", sPath_CfgFS)
        GetIni_FSVerItem(listIni, "Path to ", " SDK", sPath_SDK)
        GetIni_FSVerItem(listIni, "Path to ", " Compiler", sPath_BGLComp)
        GetIni_FSVerItem(listIni, "Path to ", " shp2vec", sPath_Shp2Vec)

    End Sub
    ''' <summary>
    ''' Appends a Key=Value line for each non-empty per-version path, under the same key names
    ''' Version_GetIniFile reads; entries already in listIni are left as they are.
    ''' </summary>
    Friend Sub Version_SaveIniFile(ByRef listIni As List(Of String))
        ' listIni is the listing of values from the INI file
        '********************************************************************

        SaveIni_FSVerItem(listIni, "Path to ", "", sBaseFolderFS)
        SaveIni_FSVerItem(listIni, "Path to ", ".cfg", sPath_CfgFS)
        SaveIni_FSVerItem(listIni, "Path to ", " SDK", sPath_SDK)
        SaveIni_FSVerItem(listIni, "Path to ", " Compiler", sPath_BGLComp)
        SaveIni_FSVerItem(listIni, "Path to ", " shp2vec", sPath_Shp2Vec)

    End Sub
    ''' <summary>
    ''' Control-based read: for each FSControl that has a value array and an fsver other than
    ''' FSVER_NONE, the key is label + the rb or chk text + suffix, and the result goes into
    ''' value(0).
    ''' </summary>
    Friend Sub GetIni_FSVerItem(ByRef controls As List(Of FSControl), ByRef list As List(Of String), label As String, suffix As String)
        Dim s As String = ""

        For n As Integer = 0 To controls.Count - 1
            If controls(n).value IsNot Nothing Then
                If Not controls(n).fsver = FSVER_NONE Then
                    If controls(n).rb IsNot Nothing Then
                        s = controls(n).rb.Text
                    ElseIf controls(n).chk IsNot Nothing Then
                        s = controls(n).chk.Text
                    End If
                    If s <> "" Then controls(n).value(0) = GetFSIniVar(label & s & suffix, list)
                End If
            End If
        Next n

    End Sub
    ''' <summary>
    ''' Writes the keys that the control overload of GetIni_FSVerItem reads, taking each value from
    ''' value(0).
    ''' </summary>
    Friend Sub SaveIni_FSVerItem(ByRef controls As List(Of FSControl), ByRef list As List(Of String), label As String, suffix As String)
        Dim s As String = ""

        For n As Integer = 0 To controls.Count - 1
            If controls(n).value IsNot Nothing Then
                If Not controls(n).fsver = FSVER_NONE Then
                    If controls(n).rb IsNot Nothing Then
                        s = controls(n).rb.Text
                    ElseIf controls(n).chk IsNot Nothing Then
                        s = controls(n).chk.Text
                    End If
                    If s <> "" Then list.Add(label & s & suffix & "=" & controls(n).value(0))
                End If
            End If
        Next n

    End Sub
    ''' <summary>
    ''' Array overload: one key per version index, built as label + version display name + suffix.
    ''' </summary>
    Friend Sub GetIni_FSVerItem(ByRef list As List(Of String), label As String, suffix As String, ByRef value() As String)
        For n As Integer = 0 To FSVER_TOP
            value(n) = GetFSIniVar(label & FSControls_MakeFSVerString(n) & suffix, list)
        Next n
    End Sub
    ''' <summary>
    ''' Only "True" in any case reads as True; a missing key reads as False.
    ''' </summary>
    Friend Sub GetIni_FSVerItem(ByRef list As List(Of String), label As String, suffix As String, ByRef value() As Boolean)
        For n As Integer = 0 To FSVER_TOP
            value(n) = GetFSIniVar(label & FSControls_MakeFSVerString(n) & suffix, list).Equals("True", StringComparison.OrdinalIgnoreCase)
        Next n
    End Sub
    ''' <summary>
    ''' Empty values are not written, so reading them back gives "" just as before.
    ''' </summary>
    Friend Sub SaveIni_FSVerItem(ByRef list As List(Of String), label As String, suffix As String, ByRef value() As String)
        For n As Integer = 0 To FSVER_TOP
            If value(n) <> "" Then list.Add(label & FSControls_MakeFSVerString(n) & suffix & "=" & value(n))
        Next n
    End Sub
    ''' <summary>
    ''' Only True values are written; an absent key reads back as False.
    ''' </summary>
    Friend Sub SaveIni_FSVerItem(ByRef list As List(Of String), label As String, suffix As String, ByRef value() As Boolean)
        For n As Integer = 0 To FSVER_TOP
            If value(n) Then list.Add(label & FSControls_MakeFSVerString(n) & suffix & "=" & value(n).ToString)
        Next n
    End Sub
    ''' <summary>
    ''' Returns the trimmed text after "=" on the first line that starts with sField (ignoring case)
    ''' and whose next non-blank character is "="; otherwise "". The "=" test keeps "Path to FSX"
    ''' from matching "Path to FSX-SE=..." (next character "-") or "Path to FSX SDK=..." (next
    ''' character "S").
    ''' </summary>
    Friend Function GetFSIniVar(ByVal sField As String, ByRef listVar As List(Of String)) As String
        Dim n As Integer
        Dim s As String
        For n = 0 To listVar.Count - 1
            s = listVar(n)
            If s.StartsWith(sField, StringComparison.OrdinalIgnoreCase) Then
                If s.Substring(sField.Length).Trim()(0) = "=" Then
                    Return s.Substring(s.IndexOf("=") + 1).Trim
                End If
            End If
        Next n
        Return ""
    End Function

#End Region
#Region "FS Scenery Library"
#Region "Get Scenery Library File Path"
    ''' <summary>
    ''' FS9 keeps scenery.cfg in its install folder; other versions are searched under
    ''' C:\ProgramData through GetCfgFilePath. The FS9 branch always builds a non-empty string, so
    ''' the message can only appear for other versions.
    ''' </summary>
    Friend Function FindSceneryLibrary(ByVal fFSVer As Integer) As String
        Dim sp As String

        If fFSVer = FSVER_FS9 Then
            sp = sPathFS(FSVER_FS9) & "\scenery.cfg"
        Else
            sp = GetCfgFilePath("scenery", fFSVer, "C:\ProgramData")
        End If
        If sp = "" Then MsgBox("Unable to locate " & FSControls_MakeFSVerString(fFSVer) & " Scenery Library")
        Return sp
    End Function
#End Region
#Region "Get Scenery Library Info"
    ''' <summary>
    ''' One scenery library area: Path is its resolved folder, Layer its layer number (-1 until
    ''' set), Active the cfg's Active flag, and Qualify whether the folder passed the caller's file
    ''' test.
    ''' </summary>
    Friend Class ItemSL
        Public Title As String = ""
        Public Path As String = ""
        Public Layer As Integer = -1
        Public Qualify As Boolean = False
        Public Active As Boolean = False
    End Class

    ''' <summary>
    ''' Finds the library file and, when there is one, fills listItemsSL through GetSceneryFolders;
    ''' returns the folders that are missing or unreachable.
    ''' </summary>
    Friend Function GetSceneryLibrary(ByVal fFSVer As Integer, ByRef listItemsSL As List(Of ItemSL), pQualify_File As ProcessQualify_File, bSWS As Boolean) As List(Of String)
        Dim listStatus As New List(Of String)
        Dim sSL As String = FindSceneryLibrary(fFSVer)
        If sSL <> "" Then listStatus = GetSceneryFolders(sSL, fFSVer, listItemsSL, pQualify_File, bSWS)
        Return listStatus
    End Function
    ''' <summary>
    ''' Orders by Title with String.CompareTo, which is culture-sensitive.
    ''' </summary>
    Friend Class Compare_ItemSL_Title : Implements Collections.Generic.IComparer(Of ItemSL)

        Public Function Compare(ByVal x As ItemSL, ByVal y As ItemSL) As Integer Implements IComparer(Of ItemSL).Compare
            Return x.Title.CompareTo(y.Title)
        End Function

    End Class
    ''' <summary>
    ''' Orders by Layer ascending; GetSceneryFolders reverses the sorted list to put the highest
    ''' layer first.
    ''' </summary>
    Friend Class Compare_ItemSL_Layer : Implements Collections.Generic.IComparer(Of ItemSL)

        Public Function Compare(ByVal x As ItemSL, ByVal y As ItemSL) As Integer Implements IComparer(Of ItemSL).Compare
            Return x.Layer.CompareTo(y.Layer)
        End Function

    End Class
    ''' <summary>
    ''' Reads each [Area.*] section's Title, Layer, Local, Remote and Active values and turns each
    ''' area into an ItemSL; returns the folders that are missing or on an unready drive, sorted.
    ''' The sPathSceneryCfg argument is replaced by FindSceneryLibrary's result. Areas inside the
    ''' install's Scenery folder, other than the first, are skipped without being reported. The
    ''' shared bAbort flag is checked after each area, and when set it discards all results.
    ''' </summary>
    Friend Function GetSceneryFolders(ByVal sPathSceneryCfg As String, ByVal fFSVer As Integer, ByRef listItemsSL As List(Of ItemSL), pQualify_File As ProcessQualify_File, bSWS As Boolean) As List(Of String)
        ' reads the scenery.cfg file in FSX folder and lists the folders listed in areas with a section "area"
        ' returns missing folders in list
        Dim listStatus As New List(Of String)
        Dim listCfgItems As New List(Of String)
        ' This order fixes the slot layout GetCfgData returns, and the ix indices below must match
        ' it.
        Dim itms() As String = {"Title", "Layer", "Local", "Remote", "Active"}
        Dim n As Integer = 0 ' for itms()
        Dim ixTitle As Integer = 0, ixLayer As Integer = 1, ixLocal As Integer = 2, ixRemote As Integer = 3, ixActive As Integer = 4
        Dim sFS As String
        Dim a As Integer
        Dim s As String
        Dim sRemote As String
        Dim sLocal As String
        Dim iStartfolder As Integer
        Dim itmSL As ItemSL

        sFS = sPathFS(fFSVer)

        bAbort = False
        listItemsSL.Clear()
        sPathSceneryCfg = FindSceneryLibrary(fFSVer)
        If sPathSceneryCfg <> "" Then
            listCfgItems = GetCfgData(sPathSceneryCfg, "Area.", itms, fFSVer)

            If listCfgItems.Count > 0 Then
                ' bSWS puts the install's Scenery\World\scenery folder first as an active,
                ' qualified layer-0 item.
                If bSWS Then
                    itmSL = New ItemSL
                    itmSL.Title = FSControls_MakeFSVerString(fFSVer) & "\Scenery\World\scenery"
                    itmSL.Path = sFS & "\Scenery\World\scenery"
                    itmSL.Layer = 0
                    itmSL.Active = True
                    itmSL.Qualify = True
                    listItemsSL.Add(itmSL)
                End If
                ' Steps one whole area (five slots) at a time through GetCfgData's flat list.
                For n = 0 To listCfgItems.Count - 1 Step itms.Count
                    itmSL = New ItemSL
                    itmSL.Title = listCfgItems(n + ixTitle)
                    itmSL.Layer = CInt(listCfgItems(n + ixLayer).Trim)
                    itmSL.Active = listCfgItems(n + ixActive).Trim.Equals("true", StringComparison.OrdinalIgnoreCase)
                    sLocal = listCfgItems(n + ixLocal).Trim
                    sRemote = listCfgItems(n + ixRemote).Trim

                    If itmSL.Title <> "" And (sLocal <> "" Or sRemote <> "") Then
                        ' Local is used when set; Remote only when Local is empty.
                        If sLocal <> "" Then s = sLocal Else s = sRemote
                        ' Drops the trailing "\scenery" (8 characters) to leave "Addon Scenery";
                        ' the suffix is added back below.
                        If s.Equals("Addon Scenery\scenery", StringComparison.OrdinalIgnoreCase) Then s = s.Substring(0, s.Length - 8)
                        If Not IO.Path.IsPathRooted(s) Then s = sFS & "\" & s
                        ' UNC paths need a network connection and local paths need a ready drive;
                        ' areas failing this are reported rather than scanned.
                        If (s.StartsWith("\\") AndAlso NetworkInterface.GetIsNetworkAvailable) OrElse (Not s.StartsWith("\\") AndAlso My.Computer.FileSystem.GetDriveInfo(IO.Path.GetPathRoot(s)).IsReady) Then
                            ' Skips folders under the install's Scenery folder. iStartfolder is
                            ' never assigned and stays 0, so the first area (n = 0) is always
                            ' kept. Example: a later area at sFS & "\Scenery\Cities" is neither
                            ' listed nor reported.
                            If Not (s.StartsWith(sFS, StringComparison.OrdinalIgnoreCase) AndAlso Not s.StartsWith(sFS & "\Addon Scenery", StringComparison.OrdinalIgnoreCase) AndAlso s.StartsWith(sFS & "\Scenery", StringComparison.OrdinalIgnoreCase)) OrElse n = iStartfolder Then
                                ' Every kept area except the first gets "\scenery" appended before
                                ' the existence test.
                                If Not n = iStartfolder Then s &= "\scenery"
                                If FolderExists(s, False) Then
                                    itmSL.Path = s

                                    'qualify it if pQualify_File is specified
                                    If pQualify_File IsNot Nothing Then
                                        a = 0
                                        ' Scans all subfolders, ignoring hidden and system files,
                                        ' and stops at the first file the callback scores above 0;
                                        ' with no callback every existing folder qualifies.
                                        For Each sFile As String In My.Computer.FileSystem.GetFiles(s, FileIO.SearchOption.SearchAllSubDirectories)
                                            If CBool(My.Computer.FileSystem.GetFileInfo(sFile).Attributes And (IO.FileAttributes.Hidden Or IO.FileAttributes.System)) = False Then
                                                a = pQualify_File.Invoke(sFile)
                                                If a > 0 Then Exit For
                                            End If
                                        Next sFile
                                    Else
                                        a = 1
                                    End If
                                    itmSL.Qualify = a > 0
                                    listItemsSL.Add(itmSL)
                                Else
                                    listStatus.Add(s)
                                End If
                            End If
                        Else
                            listStatus.Add(s)
                        End If
                    End If
                    If bAbort Then Exit For
                    ' DoEvents runs pending UI messages between areas, which is what lets bAbort
                    ' be set while the scan runs.
                    Application.DoEvents()
                Next n
            End If
        End If
        If bAbort Then
            listItemsSL.Clear()
            listStatus = New List(Of String)
        Else
            listStatus.Sort()
            ' Sorts ascending by layer and then reverses, so the highest layer comes first.
            listItemsSL.Sort(New Compare_ItemSL_Layer)
            listItemsSL.Reverse()
        End If
        Return listStatus
    End Function
#End Region

    ''' <summary>
    ''' Adds, edits or deletes a library area for sLocal. Returns 1 when the file was written, and
    ''' -1 when the library is not found, sLocal is empty, or a read or write fails. Returns 0 on
    ''' the edit path, where sTitle, if not Nothing, receives the matching area's Title. Delete
    ''' blanks each area whose Local starts with sLocal once the user confirms it, then rewrites the
    ''' file with blank runs collapsed. Add appends an area numbered and layered one above the
    ''' highest found.
    ''' </summary>
    Friend Function UpdateSceneryLibrary(ByVal fFSVer As Integer, ByVal sLocal As String, ByVal bCreate As Boolean, ByRef sTitle As String, ByVal bDelete As Boolean, ByVal bEnable As Boolean) As Integer
        ' bCreate True=ADD, False=EDIT or DELETE
        Dim s() As String = Nothing
        Dim bUpdateTreeview As Boolean = False
        Dim sSL As String
        Dim sLocal2 As String
        Dim sRoot As String
        Dim p As Integer
        Dim sLocal3 As String
        Dim sLoc As String = ""
        Dim lnNextArea As Integer
        Dim lnOtherLocale As Integer
        Dim a As Integer
        Dim iMaxAreaNum As Integer
        Dim iMaxLayer As Integer
        Dim sNewSceneryEntry As String

        sSL = FindSceneryLibrary(fFSVer)

        If sSL <> "" And sLocal <> "" Then
            If ReadTextFile_Line(sSL, s) > 0 Then
                sRoot = sPathFS(fFSVer)
                lnNextArea = -1
                iMaxAreaNum = 0
                lnOtherLocale = -1
                iMaxLayer = 0
                For a = 0 To s.Count - 1
                    sLocal3 = s(a).Trim
                    ' lnNextArea tracks the header of the area being scanned, and iMaxAreaNum the
                    ' highest area number; [Area.012] gives 12.
                    If sLocal3.TrimStart().StartsWith("[Area.", StringComparison.OrdinalIgnoreCase) Then
                        lnNextArea = a
                        iMaxAreaNum = Math.Max(iMaxAreaNum, MakeInt(sLocal3.Substring(6), ""))
                    ElseIf sLocal3.TrimStart.StartsWith("Local", StringComparison.OrdinalIgnoreCase) Then
                        sLocal2 = GetStringValue(sLocal3, False)
                        ' Matches both absolute Local values and relative ones prefixed with the
                        ' install folder; it is a prefix test, so subfolders of sLocal match too.
                        If sLocal2.StartsWith(sLocal, StringComparison.OrdinalIgnoreCase) OrElse (sRoot & "\" & sLocal2).StartsWith(sLocal, StringComparison.OrdinalIgnoreCase) Then
                            'find next title field
                            p = lnNextArea + 1
                            ' Searches forward from the area's header for its Title line, stopping
                            ' at the next header.
                            Do While p < s.Count
                                If s(p).TrimStart.StartsWith("[Area.", StringComparison.OrdinalIgnoreCase) Then Exit Do
                                If s(p).TrimStart.StartsWith("Title", StringComparison.OrdinalIgnoreCase) Then Exit Do
                                p += 1
                            Loop
                            If s(p).TrimStart.StartsWith("Title", StringComparison.OrdinalIgnoreCase) Then sLoc = GetStringValue(s(p).Trim, False)

                            'confirm edit or delete, and which (if more than 1)
                            If bDelete And lnNextArea >= 0 Then
                                ' Each matching area is confirmed on its own. On Yes, its lines
                                ' from the header up to the next header are blanked, and the
                                ' title-line index of the first confirmed area is kept as the
                                ' start for compaction.
                                If MsgBox("Scenery Library item for """ & sLoc & """ to be deleted. OK?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                    If lnOtherLocale = -1 Then lnOtherLocale = p '  move any others to the top
                                    p = lnNextArea
                                    Do
                                        s(p) = ""
                                        p += 1
                                        If p >= s.Count OrElse s(p).TrimStart.StartsWith("[Area.", StringComparison.OrdinalIgnoreCase) Then Exit Do
                                    Loop
                                End If
                                p += 1
                            ElseIf sLocal.Equals(sLocal2, StringComparison.OrdinalIgnoreCase) OrElse sLocal.Equals(sRoot & "\" & sLocal2, StringComparison.OrdinalIgnoreCase) Then
                                ' For an edit, an exact match ends the scan with sLoc holding that
                                ' area's title.
                                Exit For
                            End If
                        End If
                    ElseIf bCreate AndAlso sLocal3.TrimStart.StartsWith("Layer", StringComparison.OrdinalIgnoreCase) Then
                        ' Layer maxima are gathered only when adding, because only a new entry
                        ' needs them.
                        iMaxLayer = Math.Max(iMaxLayer, CInt(GetNumericValue(sLocal3, False)))
                    End If
                Next a

                ' A path under the install folder is stored relative in Local with Remote empty;
                ' any other path goes into Remote with Local empty. Example: install C:\Sim and
                ' sLocal C:\Sim\Addon Scenery\X give Local=Addon Scenery\X.
                If bCreate Then
                    '  do ADD
                    If sLocal.StartsWith(sRoot) Then
                        'scenery folder is somewhere in FS9 folder
                        sLocal = sLocal.Substring(sRoot.Length + 1).TrimEnd()
                        sLocal2 = ""
                    Else
                        'scenery folder is on d or elsewhere
                        sLocal2 = sLocal
                        sLocal = ""
                    End If
                    ' Example: highest area 12 and highest layer 30 produce [Area.013] and
                    ' Layer=31.
                    sNewSceneryEntry = vbCrLf & "[Area." & (iMaxAreaNum + 1).ToString("#000") & "]" & vbCrLf _
                        & "Title=" & sTitle & vbCrLf _
                        & "Local=" & sLocal & vbCrLf _
                        & "Remote=" & sLocal2 & vbCrLf _
                        & "Active=" & IIf(bEnable, "TRUE", "FALSE").ToString & vbCrLf _
                        & "Required=FALSE" & vbCrLf _
                        & "Layer=" & (iMaxLayer + 1).ToString & vbCrLf

                    If WriteTextFile(sSL, sNewSceneryEntry, True) Then
                        Return 1 '  added successfully

                    Else : Return -1 ' unable to add
                    End If

                ElseIf bDelete And lnOtherLocale >= 0 Then
                    ' Copies lines down from the first deleted area on, keeping a line when it is
                    ' the first line, non-blank, or follows a non-blank line, so each blank run
                    ' shrinks to one line: "a","","","b" becomes "a","","b".
                    p = lnOtherLocale
                    For a = lnOtherLocale To s.Count - 1
                        'With scenery.cfg file with multiple layers, Area. with no Title is occurring
                        '   it shows up with a single or double line containing blank spaces
                        If a = 0 Or s(a).Trim <> "" Or s(a - 1).Trim <> "" Then
                            s(p) = s(a)
                            p += 1
                        End If
                    Next a
                    ' Trims the array to the kept lines before the file is deleted and written
                    ' again.
                    ReDim Preserve s(p - 1)
                    DeleteFile(sSL, False)
                    If WriteTextFile(sSL, Join(s, vbCrLf)) Then Return 1 Else Return -1
                Else
                    'do EDIT or DELETE
                    If sTitle IsNot Nothing Then sTitle = sLoc ' for editing
                    ' Also reached by a delete that matched no area or was declined every time.
                    Return 0
                End If
            Else : Return -1
            End If
        Else : Return -1
        End If

    End Function
    ''' <summary>
    ''' Checks whether an area already uses sPath_Local as its Local (absolute or relative to the
    ''' install folder), and when adding and none does, appends a new active area for it. Returns 0
    ''' when adding and the area exists, and 1 when it exists on a non-add call or the new entry was
    ''' written. Returns 0 when not adding and no area matches, and -1 when the file is missing,
    ''' unreadable or not written.
    ''' </summary>
    Friend Function SceneryLibraryItem(ByVal fFSVer As Integer, ByVal sPath_Local As String, ByVal bCreate As Boolean, ByVal sName As String) As Integer
        'bCreate True=ADD, False=EDIT or DELETE
        Dim sLines() As String = Nothing
        Dim bUpdateTreeview As Boolean = False
        Dim sl As String
        Dim sLocal2 As String
        Dim sRoot As String
        Dim iMaxAreaNum As Integer
        Dim iMaxLayer As Integer
        Dim sNewSceneryEntry As String

        sl = FindSceneryLibrary(fFSVer)
        If sl <> "" Then
            sRoot = FSControls_GetFSPath(fFSVer)
            If ReadTextFile_Line(sl, sLines) > 0 Then
                iMaxAreaNum = 0
                iMaxLayer = 0
                For Each line As String In sLines
                    line = line.Trim
                    If line.TrimStart.StartsWith("Local") Then
                        sLocal2 = GetStringValue(line, False)
                        If sPath_Local.Equals(sLocal2, StringComparison.OrdinalIgnoreCase) OrElse sPath_Local.Equals(sRoot & "\" & sLocal2, StringComparison.OrdinalIgnoreCase) Then Return CInt(IIf(bCreate, 0, 1))
                    ElseIf bCreate Then
                        'get highest area number, if needed for add
                        If line.TrimStart.StartsWith("[Area", StringComparison.OrdinalIgnoreCase) Then
                            ' Val stops at the first non-digit: "[Area.012]" gives Substring(6) =
                            ' "012]" and so 12.
                            iMaxAreaNum = Math.Max(iMaxAreaNum, CInt(Val(line.Substring(6))))
                        ElseIf bCreate AndAlso line.TrimStart().StartsWith("Layer") Then
                            iMaxLayer = Math.Max(iMaxLayer, CInt(GetNumericValue(line, False)))
                        End If
                    End If
                Next line

                If bCreate Then
                    '  do ADD
                    If sPath_Local.StartsWith(sRoot) Then
                        'scenery folder is somewhere in FS9 folder
                        sPath_Local = sPath_Local.Substring(sRoot.Length + 1).TrimEnd()
                    End If
                    ' A path under the install folder has been made relative above; the area
                    ' number gets three digits and the layer is one above the highest found.
                    sNewSceneryEntry = vbCrLf & "[Area." & (iMaxAreaNum + 1).ToString("000") & "]" & vbCrLf _
                        & "Title=" & sName & vbCrLf _
                        & "Local=" & sPath_Local & vbCrLf _
                        & "Active=TRUE" & vbCrLf _
                        & "Required=FALSE" & vbCrLf _
                        & "Layer=" & CStr(iMaxLayer + 1) & vbCrLf

                    If WriteTextFile(sl, sNewSceneryEntry, True, 1) Then Return 1 Else Return -1
                Else : Return 0
                End If
            Else : Return -1
            End If
        Else : Return -1
        End If
    End Function
#End Region
    ''' <summary>
    ''' Builds the XToMdl.exe path from the SDK folder and a per-version plugin folder; FS9 has no
    ''' entry and gets "", and the file is not checked.
    ''' </summary>
    Friend Function GetXToMdl(ByVal fFSver As Integer) As String
        Dim sP() As String = {"", "\Environment Kit\Modeling SDK\FSX_GmaxGamePack", "\Environment Kit\Modeling SDK\FSX_GmaxGamePack", "\Environment Kit\Modeling SDK\3DSM2012", "\Modeling SDK\3DSM2012", "\Modeling SDK\3DSM2012", "\Modeling\3ds Max\3DSM2012", "\Modeling\3ds Max\3DSM2012", "\Modeling\3ds Max\3DSM2012", "\Modeling\3ds Max\3DSM2012", "\Modeling\3ds Max\3DSM2012", "\Modeling\3ds Max\3DSM2012"}

        If sP(fFSver) <> "" Then
            Return sPath_SDK(fFSver) & sP(fFSver) & "\Plugins\XToMdl.exe"
        Else
            Return ""
        End If

    End Function
#Region "FS Control Substitute for FS Version"
    ''' <summary>
    ''' One UI row tied to a version: an optional radio button or check box as selector, plus a text
    ''' box and a browse button. fsver is the version index, FSVER_NONE for controls from the rb/chk
    ''' overload of FSControls_Register_Extra, or FSVER_ALL and above for extra groups. value refers
    ''' to the caller's array and is read at index fsver, or at 0 when fsver is FSVER_NONE.
    ''' </summary>
    Friend Class FSControl
        Friend rb As RadioButton = Nothing, chk As CheckBox = Nothing, tb As TextBox = Nothing, btn As Button = Nothing
        Friend value() As String = Nothing
        Friend fsver As Integer = FSVER_NONE

        Friend Sub New()
        End Sub
    End Class
#End Region
#Region "Configure Controls for FS Versions"
    ''' <summary>
    ''' Places a group box of version radio buttons, with a text box and optional button for each
    ''' row to its right, and returns the y below the last row. The button width is the first
    ''' button's measured text plus two font heights. Example with font height 16, x 10, width 400,
    ''' button text 40 wide and a 120-wide group box: xBtn = 72, xTB = 328, and text boxes start at
    ''' 138 with width 174. A row with a button must also have a text box, whose height sizes the
    ''' button.
    ''' </summary>
    Friend Function FSControls_Configure(ByVal lbl As Label, ByVal gb As GroupBox, ByRef controls As List(Of FSControl), ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByRef frm As Form) As Integer
        'If only RB are present, then they must have been registered with FSControls_Register_Extra to be view'ed correctly
        ' by using ConfigureGroupBox to set the RBs and to return the height required for placement of the yposn of the label
        ' and NOT creating controls over each other by general code here
        ' Note: RB check is irrelevant in this function
        Dim xGB As Integer
        Dim xTB As Integer
        Dim xBtn As Integer
        Dim wTB As Integer
        Dim sTxt As String
        Dim rb(controls.Count - 1) As RadioButton

        If controls.Count > 0 Then
            sTxt = ""
            For n As Integer = 0 To controls.Count - 1
                If controls(n).btn IsNot Nothing Then sTxt = controls(n).btn.Text : Exit For
            Next n
            xBtn = 0
            If sTxt <> "" Then
                Using g As Graphics = frm.CreateGraphics
                    xBtn = CInt(g.MeasureString(sTxt, frm.Font).Width) + frm.Font.Height * 2
                End Using
            End If
            xTB = width
            If xBtn > 0 Then xTB -= xBtn

            For n As Integer = 0 To controls.Count - 1
                rb(n) = controls(n).rb
            Next n
            ' ConfigureGroupBox sizes the box for the radio buttons; rows without one appear as
            ' Nothing in the array.
            gb.Size = ConfigureGroupBox(rb, FSVER_NONE, False, False, frm)
            gb.Location = New Point(x, y)
            xGB = gb.Location.X + gb.Width + frm.Font.Height \ 2
            wTB = xTB - (frm.Font.Height * 3 \ 2) - (x + gb.Width)

            'place the label (title) and update the next top y-posn
            If lbl IsNot Nothing Then
                ' Centres the label over the text-box column, half a font height above the group
                ' box top.
                lbl.Location = New Point((xGB + (xTB - frm.Font.Height - xGB - lbl.Width) \ 2), y - frm.Font.Height \ 2)
                y += frm.Font.Height
            End If

            'place the other items
            y += frm.Font.Height
            For n As Integer = 0 To controls.Count - 1
                If controls(n).tb IsNot Nothing Then
                    controls(n).tb.Location = New Point(xGB, y)
                    controls(n).tb.Width = wTB
                End If
                If controls(n).btn IsNot Nothing Then
                    controls(n).btn.Location = New Point(xTB, y - 2)
                    controls(n).btn.Size = New Size(xBtn, controls(n).tb.Height + 4)
                End If
                ' Rows are two font heights apart.
                y += (frm.Font.Height * 2)
            Next n
        End If
        Return y
    End Function
    ''' <summary>
    ''' Places check boxes with their text boxes and buttons. With x and width both non-negative the
    ''' check boxes stack vertically, ending one font height before the text-box column, with rows
    ''' two font heights apart. A negative x or width switches to one horizontal row starting at x;
    ''' when width is also positive, the row is shifted to centre it within width. Returns the y
    ''' after placement. Every row needs a check box, since its width is read without a test.
    ''' </summary>
    Friend Function FSControls_Configure_Chks(ByVal lbl As Label, ByRef controls As List(Of FSControl), ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByRef frm As Form) As Integer
        Dim xTB As Integer
        Dim xBtn As Integer
        Dim xChk As Integer
        Dim wTB As Integer
        Dim wAvail As Integer
        Dim sTxt As String
        Dim bIsHoriz As Boolean = (width < 0) Or (x < 0)

        If controls.Count > 0 Then
            sTxt = ""
            For n As Integer = 0 To controls.Count - 1
                If controls(n).btn IsNot Nothing Then sTxt = controls(n).btn.Text : Exit For
            Next n
            xBtn = 0
            xChk = 0
            For n As Integer = 0 To controls.Count - 1
                If controls(n).chk IsNot Nothing Then xChk = Math.Max(xChk, controls(n).chk.Width)
            Next n
            If sTxt <> "" Then
                Using g As Graphics = frm.CreateGraphics
                    xBtn = CInt(g.MeasureString(sTxt, frm.Font).Width) + frm.Font.Height * 2
                End Using
            End If

            wAvail = width
            If xBtn > 0 Then wAvail -= xBtn

            ' The text-box column starts after the widest check box plus one font height.
            xTB = x + xChk + frm.Font.Height
            wTB = wAvail - (frm.Font.Height * 2) - (x + xChk)

            'place the label (title) and update the next top y-posn
            If lbl IsNot Nothing Then
                lbl.Location = New Point((xTB + (wAvail - frm.Font.Height - xTB - lbl.Width) \ 2), y)
                y += (frm.Font.Height * 3 \ 2)
            End If

            For n As Integer = 0 To controls.Count - 1
                If Not bIsHoriz Then x = xTB - frm.Font.Height - controls(n).chk.Width
                If controls(n).chk IsNot Nothing Then controls(n).chk.Location = New Point(x, y)
                If controls(n).tb IsNot Nothing Then
                    controls(n).tb.Location = New Point(xTB, y)
                    controls(n).tb.Width = wTB
                End If
                If controls(n).btn IsNot Nothing Then
                    controls(n).btn.Location = New Point(wAvail, y - 2)
                    controls(n).btn.Size = New Size(xBtn, controls(n).tb.Height + 4)
                End If
                If bIsHoriz Then  ' add spacing between controls, keeping original location
                    x += (controls(n).chk.Width + frm.Font.Height)
                Else
                    y += (frm.Font.Height * 2)
                End If
            Next n

            If bIsHoriz AndAlso width > 0 Then
                ' Shift = (width - span from the first check box's left to the last one's right) \
                ' 2, added to every check box's X.
                x = (width - (controls(controls.Count - 1).chk.Location.X + controls(controls.Count - 1).chk.Width - controls(0).chk.Location.X)) \ 2
                For n As Integer = 0 To controls.Count - 1
                    controls(n).chk.Location = New Point(controls(n).chk.Location.X + x, controls(n).chk.Location.Y)
                Next n
            End If
        End If

        Return y
    End Function
    ''' <summary>
    ''' Collects the radio buttons present among the rows and lets ConfigureGroupBox place them and
    ''' the label in gb, returning its size; an empty list returns an empty Size.
    ''' </summary>
    Friend Function FSControls_Configure_RBs(ByRef lbl As Label, ByVal lblPosn As String, ByRef gb As GroupBox, ByRef controls As List(Of FSControl), ByVal nLines As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByRef frm As Form) As Size
        Dim rb(-1) As RadioButton
        Dim sz As Size

        If controls.Count > 0 Then
            For n As Integer = 0 To controls.Count - 1
                If controls(n).rb IsNot Nothing Then
                    ReDim Preserve rb(rb.GetUpperBound(0) + 1)
                    rb(rb.GetUpperBound(0)) = controls(n).rb
                End If
            Next n
            sz = ConfigureGroupBox(lbl, lblPosn, gb, rb, nLines, False, nLines > 0, x, y, width, height, frm)
        End If
        Return sz

    End Function

#End Region
#Region "Register Controls"
    Friend Function FSControls_Register_RB(ByRef controls As List(Of FSControl), ByRef gb As GroupBox, ByVal exclude() As Integer, ByRef handler As EventHandler, ByRef frm As Form) As Boolean
        ' Creates radio button controls based on versions of FS available on computer
        ' if handler IsNot Nothing then handler is assigned to the RB's CheckedChanged event
        ' only ones that are created are added to controls.
        '********************************************************************
        Dim fc As FSControl

        ' The list is cleared first, so earlier registrations are dropped.
        controls.Clear()
        For n = 0 To FSVER_TOP
            If Not sPathFS(n) = "" Then
                fc = New FSControl
                If exclude IsNot Nothing Then
                    ' Setting fc to Nothing marks an excluded version.
                    For x As Integer = exclude.Count - 1 To 0 Step -1
                        If n = exclude(x) Then
                            fc = Nothing
                            Exit For
                        End If
                    Next x
                End If
                If fc IsNot Nothing Then
                    fc.fsver = n
                    fc.rb = New RadioButton
                    If handler IsNot Nothing Then AddHandler fc.rb.CheckedChanged, handler
                    fc.rb.Text = FSVER_STR(n)
                    Using g As Graphics = frm.CreateGraphics
                        ' Width is the measured text plus 1.75 font heights.
                        fc.rb.Width = CInt(g.MeasureString(fc.rb.Text, frm.Font).Width + (frm.Font.Height * 1.75))
                    End Using
                    fc.rb.Height = frm.Font.Height + frm.Font.Height \ 3
                    fc.rb.Font = New Font(frm.Font.Name, frm.Font.SizeInPoints, FontStyle.Regular)
                    ' Rows are kept only when gb is given; with gb Nothing each button is created
                    ' and discarded, and the result is False.
                    If gb IsNot Nothing Then
                        controls.Add(fc)
                        gb.Controls.Add(fc.rb)
                    End If
                End If
            End If
        Next n
        Return controls.Count > 0

    End Function
    Friend Function FSControls_Register_Chk(ByRef controls As List(Of FSControl), ByVal exclude() As Integer, ByRef handler As EventHandler, ByRef frm As Form) As Boolean
        ' Creates checkbox controls based on versions of FS available on computer
        ' if handler IsNot Nothing then handler is assigned to the Chk's CheckedChanged event
        ' only ones that are created are added to controls.
        Dim fc As FSControl

        controls.Clear()
        For n = 0 To FSVER_TOP
            If Not sPathFS(n) = "" Then
                fc = New FSControl
                If exclude IsNot Nothing Then
                    For x As Integer = exclude.Count - 1 To 0 Step -1
                        If n = exclude(x) Then
                            fc = Nothing
                            Exit For
                        End If
                    Next x
                End If
                If fc IsNot Nothing Then
                    fc.fsver = n
                    fc.chk = New CheckBox
                    If handler IsNot Nothing Then AddHandler fc.chk.CheckedChanged, handler
                    fc.chk.Text = FSVER_STR(n)
                    fc.chk.Width = CInt(frm.CreateGraphics.MeasureString(fc.chk.Text, frm.Font).Width + (frm.Font.Height * 1.75))
                    fc.chk.Height = frm.Font.Height + frm.Font.Height \ 3
                    ' Box on the left, whereas check boxes built by CreateControl put it on the
                    ' right.
                    fc.chk.CheckAlign = ContentAlignment.MiddleLeft
                    controls.Add(fc)
                    frm.Controls.Add(fc.chk)
                End If
            End If
        Next n
        Return controls.Count > 0

    End Function
    Friend Function FSControls_Register_Extra(ByRef controls As List(Of FSControl), ByRef gb As GroupBox, ByRef rb As RadioButton, ByRef chk As CheckBox, ByRef handler As EventHandler) As Boolean
        ' Use this method to register any controls not directly associated with a disk drive
        ' if handler IsNot Nothing then handler is assigned to the RB or Chk's CheckedChanged event
        Dim fc As New FSControl

        ' FSVER_NONE makes the Enable, Select and browse helpers use value(0) and skip the
        ' installed-version test.
        fc.fsver = FSVER_NONE
        fc.rb = rb
        fc.chk = chk
        ' With a handler, rb is wired when present and chk otherwise, so chk must be set when rb
        ' is Nothing.
        If handler IsNot Nothing Then
            If rb IsNot Nothing Then
                AddHandler fc.rb.CheckedChanged, handler
            Else
                AddHandler fc.chk.CheckedChanged, handler
            End If
        End If
        controls.Add(fc)

        ' The row is in the list even without a group box; the result only tells whether it was
        ' placed in one.
        If gb IsNot Nothing Then
            If rb IsNot Nothing Then
                gb.Controls.Add(fc.rb)
            Else
                gb.Controls.Add(fc.chk)
            End If
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Registers one extra group numbered above every real version: the first gets FSVER_ALL (12),
    ''' the next 13, and so on. Example: rows for FSX and PV4 only (highest fsver 6) give 12, and a
    ''' later call sees 12 and gives 13. Returns the fsver of the list's last row, which is the new
    ''' one only when CreateControl added it.
    ''' </summary>
    Friend Function FSControls_Register_Extra(ByRef controls As List(Of FSControl), ByRef gb As GroupBox, ByVal sName_rb As String, ByRef handler_rb As EventHandler, ByRef handler_chk As EventHandler, ByRef handler_tb As EventHandler, ByVal value() As String, ByRef handler_btn As EventHandler, ByVal text_btn As String, ByRef frm As Form) As Integer
        ' Use this method to register a group of controls for ONE configuration for a disk drive
        ' Only RB is assigned

        Dim fc As FSControl
        Dim y As Integer = -1

        For Each fc In controls
            If fc.fsver > y Then y = fc.fsver
        Next
        If y <= FSVER_TOP Then
            y = FSVER_ALL
        Else
            y = y + 1
        End If
        fc = CreateControl(controls, y, gb, sName_rb, handler_rb, handler_chk, handler_tb, value, handler_btn, text_btn, frm)

        Return controls(controls.Count - 1).fsver

    End Function
    Friend Function FSControls_Register(ByRef controls As List(Of FSControl), ByRef gb As GroupBox, ByVal exclude() As Integer, ByRef handler_rb As EventHandler, ByRef handler_chk As EventHandler, ByRef handler_tb As EventHandler, ByRef value() As String, ByRef handler_btn As EventHandler, ByVal text_btn As String, ByRef frm As Form) As Boolean
        ' Use this method to register a group of controls for ONE configuration for a disk drive
        ' For FSControls_Register, all are assigned (unles excluded)

        Dim x As Integer

        ' Does not clear controls; each installed version not in exclude gets a row from
        ' CreateControl, and all rows share the one value array.
        For n = 0 To FSVER_TOP
            If Not sPathFS(n) = "" Then
                x = -1
                If exclude IsNot Nothing Then
                    ' x ends at -1 only when no exclude entry matches, which is what the test
                    ' below checks.
                    For x = exclude.Count - 1 To 0 Step -1
                        If n = exclude(x) Then Exit For
                    Next x
                End If

                If x < 0 Then
                    CreateControl(controls, n, gb, FSVER_STR(n), handler_rb, handler_chk, handler_tb, value, handler_btn, text_btn, frm)
                End If
            End If
        Next n
        Return controls.Count > 0
    End Function
    ''' <summary>
    ''' Builds one row: a radio button when handler_rb is set, else a check box when handler_chk is
    ''' set, plus a text box and a button only when their handlers are given. With neither selector
    ''' handler, nothing is created or added and Nothing is returned. The radio button goes into gb
    ''' when there is one; the check box, text box and button go onto the form.
    ''' </summary>
    Private Function CreateControl(ByRef controls As List(Of FSControl), ffsver As Integer, ByRef gb As GroupBox, ByVal sName As String, ByRef handler_rb As EventHandler, handler_chk As EventHandler, ByRef handler_tb As EventHandler, ByRef value() As String, ByRef handler_btn As EventHandler, ByVal text_btn As String, ByRef frm As Form) As FSControl
        Dim fc As New FSControl

        fc.fsver = ffsver
        If handler_rb IsNot Nothing Then
            fc.rb = New RadioButton
            fc.rb.Text = sName
            fc.rb.Width = CInt(frm.CreateGraphics.MeasureString(fc.rb.Text, frm.Font).Width + (frm.Font.Height * 1.5)) + 1
            fc.rb.Height = frm.Font.Height + frm.Font.Height \ 3
            fc.rb.Font = New Font(frm.Font.Name, frm.Font.SizeInPoints, FontStyle.Regular)
            If handler_rb IsNot Nothing Then AddHandler fc.rb.CheckedChanged, handler_rb
        ElseIf handler_chk IsNot Nothing Then
            fc.chk = New CheckBox
            fc.chk.Text = sName
            fc.chk.Width = CInt(frm.CreateGraphics.MeasureString(fc.chk.Text, frm.Font).Width + (frm.Font.Height * 1.75))
            fc.chk.Height = frm.Font.Height + frm.Font.Height \ 3
            fc.chk.CheckAlign = ContentAlignment.MiddleRight
            If handler_chk IsNot Nothing Then AddHandler fc.chk.CheckedChanged, handler_chk
        End If

        If fc.rb IsNot Nothing Or fc.chk IsNot Nothing Then
            If handler_tb IsNot Nothing Then
                fc.tb = New TextBox
                ' Assigns the array reference, so every row built from one call shares the
                ' caller's array and writes through to it.
                fc.value = value
                If handler_tb IsNot Nothing Then AddHandler fc.tb.LostFocus, handler_tb
                AddHandler fc.tb.KeyDown, AddressOf Handler_tb_KeyDown
            End If
            If handler_btn IsNot Nothing Then
                fc.btn = New Button
                fc.btn.Text = text_btn
                If handler_btn IsNot Nothing Then AddHandler fc.btn.Click, handler_btn
            End If

            If fc.rb IsNot Nothing And gb IsNot Nothing Then gb.Controls.Add(fc.rb)
            If fc.chk IsNot Nothing Then frm.Controls.Add(fc.chk)
            If fc.tb IsNot Nothing Then frm.Controls.Add(fc.tb)
            If fc.btn IsNot Nothing Then frm.Controls.Add(fc.btn)

            controls.Add(fc)
        Else
            fc = Nothing
        End If

        Return fc

    End Function
    Private Sub Handler_tb_KeyDown(ByVal sender As Object, e As KeyEventArgs)
    End Sub
#End Region
#Region "Enable Controls"
    Friend Sub FSControls_Enable(ByRef controls As List(Of FSControl), ByVal bAnd As Boolean)
        ' each control in controls gets enabled based on item.fsver is FS version that is present on the drive
        ' if bAnd is True then the above condition AND'ed with the other condition below
        '    if item.fsver = -1 OrElse item.fsver = any FS version, then condition is met
        '  otherwise,
        '    NOT item.fsver = -1 AndAlso item.value(item.fsver) <> ""
        '  applies to all values in item.value
        EnableControls(controls, FSVER_NONE, bAnd)
    End Sub
    ''' <summary>
    ''' Passing one version still runs over every row: rows of other versions fall into the False
    ''' branch of EnableControls and get their selectors disabled.
    ''' </summary>
    Friend Sub FSControls_Enable_One(ByRef controls As List(Of FSControl), ByVal fFSver As Integer, ByVal bAnd As Boolean)
        ' each control in controls gets enabled based on item.fsver is FS version that is present on the drive
        ' if bAnd is True then the above condition AND'ed with the other condition below
        '    if item.fsver = -1 OrElse item.fsver = any FS version, then condition is met
        '  otherwise,
        '    NOT item.fsver = -1 AndAlso item.value(item.fsver) <> ""
        '  applies to SINGLE value in item.value provided by fFSVer
        If fFSver > FSVER_NONE AndAlso controls.Exists(Function(c) c.fsver = fFSver) Then EnableControls(controls, fFSver, bAnd)
    End Sub
    Private Sub EnableControls(ByRef controls As List(Of FSControl), ByVal fFSver As Integer, ByVal bAnd As Boolean)
        ' each control in controls gets enabled based on item.fsver is FS version that is present on the drive
        ' if bAnd is True then the above condition AND'ed with the other condition below
        '    if item.fsver = -1 OrElse item.fsver = any FS version, then condition is met
        '  otherwise,
        '    NOT item.fsver = -1 AndAlso item.value(item.fsver) <> ""
        Dim b As Boolean

        For n As Integer = 0 To controls.Count - 1
            ' A selector is enabled when bAnd is True, the row is in scope, its version is
            ' installed or it is an extra, and its value is absent or non-empty at its index.
            ' Example: an installed FSX row with value(1) = "" is disabled, while a row with no
            ' value array is enabled. bAnd False disables every selector.
            If bAnd AndAlso (fFSver = FSVER_NONE Or controls(n).fsver = fFSver) Then
                b = ((controls(n).fsver = FSVER_NONE OrElse controls(n).fsver > FSVER_TOP OrElse sPathFS(controls(n).fsver) <> "") AndAlso _
                     (controls(n).value Is Nothing OrElse (Not controls(n).fsver = FSVER_NONE AndAlso controls(n).value(controls(n).fsver) <> "") OrElse _
                                                          (controls(n).fsver = FSVER_NONE AndAlso controls(n).value(0) <> "")))
            Else
                b = False
            End If
            If controls(n).rb IsNot Nothing Then controls(n).rb.Enabled = b
            If controls(n).chk IsNot Nothing Then controls(n).chk.Enabled = b
            ' Text boxes and buttons follow only the install state, whatever bAnd says; extra rows
            ' keep their current state.
            If controls(n).fsver > FSVER_NONE AndAlso controls(n).fsver <= FSVER_TOP Then
                If controls(n).tb IsNot Nothing Then controls(n).tb.Enabled = sPathFS(controls(n).fsver) <> ""
                If controls(n).btn IsNot Nothing Then controls(n).btn.Enabled = sPathFS(controls(n).fsver) <> ""
            End If

        Next n

    End Sub
#End Region
#Region "Select Controls for setting Values (from Loadin, if any)"
    Friend Sub FSControls_Select(ByRef controls As List(Of FSControl), ByVal fFSver As Integer, ByVal bCheck As Boolean)
        'sel each RB/Chk in controls whose fsver = fFSVer corresponding to value(fFSVer) of that control
        'if bCheck is True, then check it ("") if value(fFSver) = "" whereas
        'if bCheck is False, then check it ("") if value(fFSver) <> ""
        '   note: value() is a string array that is the drive or the path for the FS version rb
        '   If control has no value (ie, no title as in Include section) then presume value is ""=true
        '     (never unchecked, since value never == ""

        If fFSver = FSVER_NONE And controls.Count = 1 Then fFSver = controls(0).fsver
        ' Only the last row with that fsver is set, and disabled selectors are left alone; a
        ' single extra row keeps FSVER_NONE and is not changed.
        If fFSver > FSVER_NONE Then
            For n As Integer = controls.Count - 1 To 0 Step -1
                If controls(n).fsver = fFSver Then
                    Dim b As Boolean = (controls(n).value Is Nothing And bCheck) OrElse (controls(n).value IsNot Nothing AndAlso controls(n).value(fFSver) <> "")
                    If controls(n).rb IsNot Nothing AndAlso controls(n).rb.Enabled Then controls(n).rb.Checked = b
                    If controls(n).chk IsNot Nothing AndAlso controls(n).chk.Enabled Then controls(n).chk.Checked = b
                    Exit For
                End If
            Next n
        End If
    End Sub
    ''' <summary>
    ''' Copies the sender's checked state onto the row it belongs to and returns that row's fsver;
    ''' with no match the For loop leaves n at -1, and FSVER_NONE is returned.
    ''' </summary>
    Friend Function FSControls_Select(ByRef controls As List(Of FSControl), sender As Object) As Integer
        'sel sender in controls
        'return with the corresponding fsver or -1 if none
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If sender Is controls(n).rb OrElse sender Is controls(n).chk Then
                If controls(n).rb IsNot Nothing Then controls(n).rb.Checked = CType(sender, RadioButton).Checked
                If controls(n).chk IsNot Nothing Then controls(n).chk.Checked = CType(sender, CheckBox).Checked
                Exit For
            End If
        Next n
        If n >= 0 Then
            Return controls(n).fsver
        Else
            Return FSVER_NONE
        End If
    End Function
    ''' <summary>
    ''' Only the last row is examined, because the Do loop exits after its first pass. It is checked
    ''' when its value at its fsver (0 for extras) is non-empty; its fsver is returned, or
    ''' FSVER_NONE for an empty list.
    ''' </summary>
    Friend Function FSControls_Select(ByRef controls As List(Of FSControl)) As Integer
        'sel each RB/Chk in controls whose item.value <> "" for value(fFSVer-from loadin-of that control
        'return with the corresponding fsver or -1 if none
        ' used with single value item storage
        Dim n As Integer
        Dim fFSver As Integer
        Dim bCheck As Boolean

        n = controls.Count - 1
        Do While n >= 0
            If Not controls(n).fsver = -1 Then
                fFSver = controls(n).fsver
            Else
                fFSver = 0
            End If
            bCheck = (controls(n).value IsNot Nothing AndAlso controls(n).value(fFSver) <> "")
            If controls(n).rb IsNot Nothing Then controls(n).rb.Checked = bCheck
            If controls(n).chk IsNot Nothing Then controls(n).chk.Checked = bCheck
            Exit Do
        Loop

        If n >= 0 Then
            Return controls(n).fsver
        Else
            Return FSVER_NONE
        End If
    End Function
#End Region
#Region "Function RB/CHK is Checked"
    ''' <summary>
    ''' fFSver -1 matches every row; the result is True when any matching selector is checked.
    ''' </summary>
    Friend Function FSControls_IsChecked(ByVal controls As List(Of FSControl), fFSver As Integer) As Boolean
        'find control in controls whose fsver = fFSVer
        'return True if control.rb or control.chk is Checked
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If (fFSver = -1 Or controls(n).fsver = fFSver) AndAlso ((controls(n).rb IsNot Nothing AndAlso controls(n).rb.Checked) OrElse (controls(n).chk IsNot Nothing AndAlso controls(n).chk.Checked)) Then Exit For
        Next n

        Return n >= 0

    End Function
    ''' <summary>
    ''' Returns the fsver of the checked row nearest the end of the list.
    ''' </summary>
    Friend Function FSControls_IsChecked(ByVal controls As List(Of FSControl)) As Integer
        'find control in controls whose control.rb or control.chk is Checked
        'return with control's fsver if found or FSVER_NONE
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If (controls(n).rb IsNot Nothing AndAlso controls(n).rb.Checked) OrElse (controls(n).chk IsNot Nothing AndAlso controls(n).chk.Checked) Then Exit For
        Next n

        If n >= 0 Then Return controls(n).fsver Else Return FSVER_NONE

    End Function
#End Region
#Region "Check/UnCheck"
    ''' <summary>
    ''' fFSver -1 applies to every row, and a row with both selectors sets only its radio button.
    ''' Radio buttons in one container uncheck each other, so with -1 only the one set last, the
    ''' first in the list, stays checked.
    ''' </summary>
    Friend Sub FSControls_Check(ByVal controls As List(Of FSControl), fFSver As Integer)
        'find control in controls whose fsver = fFSVer
        'check it's rb or chk
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If fFSver = -1 Or controls(n).fsver = fFSver Then
                If controls(n).rb IsNot Nothing Then
                    controls(n).rb.Checked = True
                ElseIf controls(n).chk IsNot Nothing Then
                    controls(n).chk.Checked = True
                End If
            End If
        Next n

    End Sub
    ''' <summary>
    ''' Uses the same matching as FSControls_Check, but clears instead of sets.
    ''' </summary>
    Friend Sub FSControls_UnCheck(ByVal controls As List(Of FSControl), fFSver As Integer)
        'find control in controls whose fsver = fFSVer
        'uncheck it's rb or chk
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If fFSver = -1 Or controls(n).fsver = fFSver Then
                If controls(n).rb IsNot Nothing Then
                    controls(n).rb.Checked = False
                ElseIf controls(n).chk IsNot Nothing Then
                    controls(n).chk.Checked = False
                End If
            End If
        Next n

    End Sub
#End Region
#Region "Get FS Category"
    ''' <summary>
    ''' Finds the last checked row and maps its fsver to a category; with no checked row, n is -1
    ''' and FSVER_NONE comes back.
    ''' </summary>
    Friend Function FSControls_GetFSCategory(ByRef controls As List(Of FSControl)) As Integer
        'find control in controls whose control.rb or control.chk is Checked
        'return with the category of control's fsver if found or FSVER_NONE
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If (controls(n).rb IsNot Nothing AndAlso controls(n).rb.Checked) OrElse (controls(n).chk IsNot Nothing AndAlso controls(n).chk.Checked) Then Exit For
        Next n

        If n >= 0 Then n = controls(n).fsver

        Return FSControls_GetFSCategory(n)

    End Function
    ''' <summary>
    ''' Category mapping: FS9 stays 0, 1 to 3 (FSX, FSX-SE, PV1) become FSVER_FSX, 4 and above,
    ''' extra-group numbers included, become FSVER_P3D, and FSVER_NONE stays -1.
    ''' </summary>
    Friend Function FSControls_GetFSCategory(ByVal fFSVer As Integer) As Integer
        If fFSVer >= FSVER_FSX Then
            If fFSVer >= FSVER_P3D Then
                fFSVer = FSVER_P3D
            Else
                fFSVer = FSVER_FSX
            End If
        End If
        Return fFSVer
    End Function
    ''' <summary>
    ''' Text form of the same split: "FS9" for 0, "FSX" for 1 to 3, and "P3D" for every other value.
    ''' </summary>
    Friend Function FSControls_GetFSCatString(ByVal fFSVer As Integer) As String
        If fFSVer = FSVER_FS9 Then
            Return "FS9"
        ElseIf fFSVer >= FSVER_FSX And fFSVer < FSVER_P3D Then
            Return "FSX"
        Else
            Return "P3D"
        End If
    End Function
    ''' <summary>
    ''' One-letter form of FSControls_GetFSCatString.
    ''' </summary>
    Friend Function FSControls_GetFSCatString_Abv(ByVal fFSVer As Integer) As String
        If fFSVer = FSVER_FS9 Then
            Return "9"
        ElseIf fFSVer >= FSVER_FSX And fFSVer < FSVER_P3D Then
            Return "X"
        Else
            Return "P"
        End If
    End Function
#End Region
#Region "Make FS Version String and Flag"
    ''' <summary>
    ''' Unlike the IsChecked functions, this one also requires the selector to be enabled.
    ''' </summary>
    Friend Function FSControls_MakeFSVerFlag(ByRef controls As List(Of FSControl)) As Integer
        'find control in controls whose control.rb or control.chk is Enabled and Checked
        'return with control's fsver if found or FSVER_NONE
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If (controls(n).rb IsNot Nothing AndAlso controls(n).rb.Enabled AndAlso controls(n).rb.Checked) OrElse (controls(n).chk IsNot Nothing AndAlso controls(n).chk.Enabled AndAlso controls(n).chk.Checked) Then Exit For
        Next n

        If n >= 0 Then Return controls(n).fsver Else Return FSVER_NONE

    End Function
    ''' <summary>
    ''' Matches the sender against every part of a row, so a text box or button event also resolves
    ''' to its version.
    ''' </summary>
    Friend Function FSControls_MakeFSVerFlag(ByRef controls As List(Of FSControl), sender As Object) As Integer
        'find control in controls whose control.rb or control.chk is sender
        'return with control's fsver
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If sender Is controls(n).rb Or sender Is controls(n).chk Or sender Is controls(n).tb Or sender Is controls(n).btn Then Exit For
        Next n

        Return controls(n).fsver

    End Function
    ''' <summary>
    ''' The last enabled, checked row in the list wins; an FSVER_NONE row gives "".
    ''' </summary>
    Friend Function FSControls_MakeFSVerString_Abv(ByRef controls As List(Of FSControl)) As String
        'find control in controls whose control.rb or control.chk is Enabled and Checked
        'return with control's abbreviated version string if found or ""
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If (controls(n).rb IsNot Nothing AndAlso controls(n).rb.Enabled AndAlso controls(n).rb.Checked) OrElse (controls(n).chk IsNot Nothing AndAlso controls(n).chk.Enabled AndAlso controls(n).chk.Checked) Then Exit For
        Next n

        If n >= 0 AndAlso Not controls(n).fsver = -1 Then
            Return FSVER_STR_ABV(controls(n).fsver)
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Range-checked lookup; out-of-range values give "".
    ''' </summary>
    Friend Function FSControls_MakeFSVerString_Abv(ByVal fFSVer As Integer) As String
        'return with abbreviated version string or ""
        If fFSVer > -1 And fFSVer <= FSVER_TOP Then
            Return FSVER_STR_ABV(fFSVer)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same search as the _Abv overload, returning the full display name instead.
    ''' </summary>
    Friend Function FSControls_MakeFSVerString(ByRef controls As List(Of FSControl)) As String
        'find control in controls whose control.rb or control.chk is Enabled and Checked
        'return with control's version string if found or ""
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If (controls(n).rb IsNot Nothing AndAlso controls(n).rb.Enabled AndAlso controls(n).rb.Checked) OrElse (controls(n).chk IsNot Nothing AndAlso controls(n).chk.Enabled AndAlso controls(n).chk.Checked) Then Exit For
        Next n

        If n >= 0 AndAlso Not controls(n).fsver = -1 Then
            Return FSVER_STR(controls(n).fsver)
        Else
            Return ""
        End If

    End Function
    Friend Function FSControls_MakeFSVerString(ByVal fFSVer As Integer) As String
        'return with version string or ""
        If fFSVer > -1 And fFSVer <= FSVER_TOP Then
            Return FSVER_STR(fFSVer)
        Else
            Return ""
        End If
    End Function

#End Region
#Region "Fill tb from value()"
    ''' <summary>
    ''' Skips FSVER_NONE rows; every other row with both a value array and a text box shows
    ''' value(fsver).
    ''' </summary>
    Friend Sub FSControls_FillTB(ByRef controls As List(Of FSControl))
        'assign controls.*.value() to controls.*.tb.text
        For n As Integer = 0 To controls.Count - 1
            If controls(n).fsver <> FSVER_NONE Then
                If controls(n).value IsNot Nothing AndAlso controls(n).tb IsNot Nothing Then controls(n).tb.Text = controls(n).value(controls(n).fsver)
            End If
        Next n
    End Sub
    ''' <summary>
    ''' When several rows share the version, the last one's text is returned, since the loop never
    ''' stops early.
    ''' </summary>
    Friend Function FSControls_GetTB(ByRef controls As List(Of FSControl), ByVal fFSVer As Integer) As String
        'return control's text for control corresponding to fFSver, or ""
        Dim s As String = ""

        If fFSVer > -1 Then
            For n As Integer = 0 To controls.Count - 1
                If controls(n).fsver = fFSVer Then
                    If controls(n).tb IsNot Nothing Then s = controls(n).tb.Text
                End If
            Next n
        End If

        Return s

    End Function
#End Region
#Region "Browse button Click"
    Friend Function FSControls_GetPathInFS(ByVal controls As List(Of FSControl), sender As Object, ByVal sDescription As String) As String
        ' browse for path to existing or new folder
        ' if controls is a Btn, store path to controls(n).value(controls(n).fsver)
        ' if controls is a Tb, store text from TB to controls(n).value(controls(n).fsver)
        ' when Btn or TB are not Enabled, value() =""
        ' if rb or chk is not Checked, then value() =""
        '    description is used for message (or omitted)
        ' return s (path, or "")
        Dim dlg As New FolderBrowserDialog
        Dim s As String = ""
        Dim n As Integer

        For n = 0 To controls.Count - 1
            ' if null then system is probably not Checked, so Tb, Btn, RB and Chk are all Enabled (even those not pertient)
            If controls(n).value IsNot Nothing Then
                ' Button: the browser starts at the stored path, or at the install's Addon Scenery
                ' folder when nothing is stored, and a chosen folder is written to value and to
                ' the text box. Extra rows start at and write to value(0).
                If sender Is controls(n).btn Then
                    'assign control's path to controls(n).value(controls(n).fsver)
                    If controls(n).fsver <> FSVER_NONE Then
                        If controls(n).value(controls(n).fsver) = "" Then
                            dlg.SelectedPath = FSControls_GetFSPath(controls(n).fsver) & "\Addon Scenery"
                        Else
                            dlg.SelectedPath = controls(n).value(controls(n).fsver)
                        End If
                    Else
                        dlg.SelectedPath = controls(n).value(0)
                    End If
                    dlg.ShowNewFolderButton = True
                    If sDescription <> "" Then sDescription &= " "
                    dlg.Description = "Please select " & sDescription & "folder"
                    If dlg.ShowDialog = DialogResult.OK Then
                        s = dlg.SelectedPath
                        If s <> "" Then
                            If Not controls(n).fsver = FSVER_NONE Then
                                controls(n).value(controls(n).fsver) = dlg.SelectedPath
                            Else
                                controls(n).value(0) = dlg.SelectedPath
                            End If
                            controls(n).tb.Text = dlg.SelectedPath
                        End If
                        dlg.Dispose()
                    End If
                    Exit For
                ElseIf sender Is controls(n).tb Then
                    'assign control's text to controls(n).value(controls(n).fsver)
                    s = controls(n).tb.Text.Trim
                    ' Text box: the trimmed text becomes the value, and clearing it unchecks the
                    ' row's selector.
                    If Not controls(n).fsver = FSVER_NONE Then
                        controls(n).value(controls(n).fsver) = s
                    Else
                        controls(n).value(0) = s
                    End If
                    If s = "" Then
                        If controls(n).rb IsNot Nothing Then
                            controls(n).rb.Checked = False
                        ElseIf controls(n).chk IsNot Nothing Then
                            controls(n).chk.Checked = False
                        End If
                    End If
                    Exit For
                ElseIf sender Is controls(n).rb Then
                    ' Selector: its own state is written back and its stored value is returned.
                    controls(n).rb.Checked = CType(sender, RadioButton).Checked
                    s = controls(n).value(If(controls(n).fsver = FSVER_NONE, 0, controls(n).fsver))
                    Exit For
                ElseIf sender Is controls(n).chk Then
                    controls(n).chk.Checked = CType(sender, CheckBox).Checked
                    s = controls(n).value(If(controls(n).fsver = FSVER_NONE, 0, controls(n).fsver))
                    Exit For
                End If
            End If
        Next n

        Return s
    End Function
#Region "Get Path"
    ''' <summary>
    ''' Install path of the last enabled, checked row's version, or "" when no row qualifies.
    ''' </summary>
    Friend Function FSControls_GetCurrentFSPath(ByRef controls As List(Of FSControl)) As String
        'return with selected control's path
        Return FSControls_GetFSPath(FSControls_MakeFSVerFlag(controls))

    End Function
    Friend Function FSControls_GetFSPath(ByVal fFSver As Integer) As String

        If fFSver > -1 And fFSver <= FSVER_TOP Then
            Return sPathFS(fFSver)
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Extra rows and rows above FSVER_TOP give "".
    ''' </summary>
    Friend Function FSControls_GetFSPath(ByRef controls As List(Of FSControl), sender As Object) As String
        'find object in controls for rb or chk = sender then return FSPath of it (if it has a value(fsver))
        Dim n As Integer

        For n = controls.Count - 1 To 0 Step -1
            If sender Is controls(n).rb Or sender Is controls(n).chk Then Exit For
        Next n

        If n >= 0 AndAlso controls(n).fsver > FSVER_NONE AndAlso controls(n).fsver <= FSVER_TOP Then
            Return sPathFS(controls(n).fsver)
        Else
            Return ""
        End If

    End Function
#End Region
#End Region
#Region "Find FS Version from folder name"
    ''' <summary>
    ''' Reads the version from a name ending in "_" plus either the display name or a short tag,
    ''' after dropping a .bgl or .txt extension; returns -1 when nothing matches. Scanning down from
    ''' FSVER_TOP tries the P3D tags before FSX and FS9. Example: "KXYZ_PV4.bgl" becomes "KXYZ_PV4",
    ''' and at n = 6 "_PV4" sits at length - 4, so 6 (FSVER_PV4) is returned; "KXYZ_FSX" matches at
    ''' n = 1.
    ''' </summary>
    Friend Function GetFSVerFromFileNameSuffix(ByVal sFileName As String) As Integer
        'Presumes filename has suffix that identifies FS Version (if sufix includes "Pv"+n, then PVx)
        '*** order of if statements is important (PV comes last)
        Dim n As Integer
        Dim s() As String = {"9", "X", "", "PV1", "PV2", "PV3", "PV4", "PV5", "PV6", "PV7", "PV8", "PV9"}

        If sFileName.EndsWith(".bgl", StringComparison.OrdinalIgnoreCase) Or sFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then sFileName = sFileName.Substring(0, sFileName.Length - 4)
        For n = FSVER_TOP To 0 Step -1
            If sFileName.LastIndexOf("_" & FSVER_STR(n), StringComparison.OrdinalIgnoreCase) = sFileName.Length - FSVER_STR(n).Length - 1 OrElse _
                sFileName.LastIndexOf("_" & s(n), StringComparison.OrdinalIgnoreCase) = sFileName.Length - s(n).Length - 1 Then Exit For
        Next n

        Return n
    End Function
    ''' <summary>
    ''' Returns the highest version whose install folder is a prefix of sPath (ignoring case), or
    ''' -1; testing from the top down lets the later version win when folders nest or coincide.
    ''' </summary>
    Friend Function GetFSVerFromPath(ByVal sPath As String) As Integer
        'Returns #of FS version in sPath if found, else -1
        Dim n As Integer

        For n = FSVER_TOP To 0 Step -1
            If sPathFS(n) <> "" AndAlso sPath.StartsWith(sPathFS(n), StringComparison.OrdinalIgnoreCase) Then Exit For
        Next n

        Return n

    End Function
#End Region
#Region "Convert between FS Version number and String and Flag"
    Friend Function MakeFSVerString(ByVal fFSVer As Integer) As String
        If fFSVer >= 0 And fFSVer <= FSVER_TOP Then
            Return FSVER_STR(fFSVer)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reverse lookup in FSVER_STR, ignoring case, with -1 when no name matches; "P3Dv2" gives 4,
    ''' the same value as FSVER_P3D.
    ''' </summary>
    Friend Function MakeFSVerFlag(ByVal sFSVer As String) As Integer
        Dim fFSVer As Integer

        For fFSVer = FSVER_TOP To 0 Step -1
            If sFSVer.Equals(FSVER_STR(fFSVer), StringComparison.OrdinalIgnoreCase) Then Exit For
        Next fFSVer

        Return fFSVer
    End Function

    ''' <summary>
    ''' Reverse lookup in FSVER_STR_ABV, ignoring case, with -1 when no tag matches.
    ''' </summary>
    Friend Function MakeFSVerFlag_Abv(ByVal sFSVer_Abv As String) As Integer
        Dim AFSVer As Integer

        For AFSVer = FSVER_TOP To 0 Step -1
            If sFSVer_Abv.Equals(FSVER_STR_ABV(AFSVer), StringComparison.OrdinalIgnoreCase) Then Exit For
        Next AFSVer

        Return AFSVer
    End Function

#Region "FS9/FSX/P3D Installed"
    Friend Function FSControls_FS9_Installed() As Boolean
        Return sPathFS(FSVER_FS9) <> ""
    End Function
    ''' <summary>
    ''' Tests FSX, FSX-SE and PV1 (indices 1 to 3); when none is installed the loop ends at 4, which
    ''' equals FSVER_P3D, so the result is False.
    ''' </summary>
    Friend Function FSControls_FSX_Installed() As Boolean
        Dim n As Integer
        For n = FSVER_FSX To FSVER_PV1
            If sPathFS(n) <> "" Then Exit For
        Next n
        Return n < FSVER_P3D
    End Function
    ''' <summary>
    ''' Tests indices 4 to FSVER_TOP; when none is installed the loop ends at FSVER_TOP + 1 and the
    ''' result is False.
    ''' </summary>
    Friend Function FSControls_P3D_Installed() As Boolean
        Dim n As Integer
        For n = FSVER_P3D To FSVER_TOP
            If sPathFS(n) <> "" Then Exit For
        Next n
        Return n <= FSVER_TOP
    End Function
#End Region

#End Region
End Module
End Namespace
