' STAND-IN, not the simulator SDK's BGL compiler: "bglcomp.exe file.xml", as Airfield Lights Toolbox runs
' it (CompileBGL), reads the library/scenery XML it writes (<FSData> with <ModelData sourceFile name> and
' <SceneryObject lat lon alt heading> holding <LibraryObject name>) and writes file.bgl beside it. It prints
' "ERROR" lines (and writes nothing) for XML that is not well formed, another root element, a missing model
' file, or a scenery object without a number where one is needed. The .bgl is this stand-in's own plain
' layout, not the simulator's: "BGLSTANDIN", the model count, each model as its name (the name attribute,
' else the guid of the .mdl's MDLG section) and its .mdl bytes, then the scenery count and each object's
' lat, lon, alt, heading and library object name.
Imports System.IO
Imports System.Xml
Imports System.Globalization

Module bglcomp
    Function Main(args As String()) As Integer
        Console.WriteLine("bglcomp stand-in (XML to BGL)")
        If args.Length < 1 Then Console.WriteLine("ERROR: no input file") : Return 1
        Dim sFile As String = args(0)
        If Path.DirectorySeparatorChar = "/"c Then sFile = sFile.Replace("\"c, "/"c)
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        Try
            doc.Load(sFile)
        Catch ex As Exception
            Console.WriteLine("ERROR: " & sFile & ": " & ex.Message) : Return 1
        End Try
        If doc.DocumentElement.Name <> "FSData" Then Console.WriteLine("ERROR: root element is <" & doc.DocumentElement.Name & ">, not <FSData>") : Return 1

        Dim errors As New List(Of String)
        Dim out As New MemoryStream
        Dim w As New BinaryWriter(out)
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        w.Write(Text.Encoding.ASCII.GetBytes("BGLSTANDIN"))

        Dim models As XmlNodeList = doc.GetElementsByTagName("ModelData")
        w.Write(models.Count)
        For Each m As XmlElement In models
            Dim sMdl As String = m.GetAttribute("sourceFile")
            If Path.DirectorySeparatorChar = "/"c Then sMdl = sMdl.Replace("\"c, "/"c)
            sMdl = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sFile)), sMdl)
            If Not File.Exists(sMdl) Then errors.Add("ERROR: model file not found: " & sMdl) : Continue For
            Dim by As Byte() = File.ReadAllBytes(sMdl)
            Dim sName As String = m.GetAttribute("name")
            If sName = "" Then sName = MdlGuid(by)
            If sName = "" Then errors.Add("ERROR: " & sMdl & " has no name and no MDLG guid") : Continue For
            w.Write(sName) : w.Write(by.Length) : w.Write(by)
        Next

        Dim objects As XmlNodeList = doc.GetElementsByTagName("SceneryObject")
        w.Write(objects.Count)
        For Each o As XmlElement In objects
            Dim v(3) As Double
            Dim aNames As String() = {"lat", "lon", "alt", "heading"}
            For i As Integer = 0 To 3
                If Not Double.TryParse(o.GetAttribute(aNames(i)), NumberStyles.Float, ci, v(i)) Then errors.Add("ERROR: SceneryObject " & aNames(i) & "=""" & o.GetAttribute(aNames(i)) & """ is not a number")
                w.Write(v(i))
            Next
            Dim libObj As XmlElement = CType(o.SelectSingleNode("LibraryObject"), XmlElement)
            If libObj Is Nothing Then errors.Add("ERROR: SceneryObject without LibraryObject") : Continue For
            w.Write(libObj.GetAttribute("name"))
        Next

        If errors.Count > 0 Then
            For Each s As String In errors : Console.WriteLine(s) : Next
            Return 1
        End If
        w.Flush()
        File.WriteAllBytes(Path.ChangeExtension(sFile, ".bgl"), out.ToArray)
        Console.WriteLine(Path.GetFileName(sFile) & ": " & models.Count.ToString & " model(s), " & objects.Count.ToString & " scenery object(s)")
        Return 0
    End Function

    ''' <summary>The guid in the MDLG section of an FSX/P3D model, "" when it has none.</summary>
    Private Function MdlGuid(by As Byte()) As String
        For i As Integer = 12 To by.Length - 24
            If by(i) = AscW("M"c) AndAlso Text.Encoding.ASCII.GetString(by, i, 4) = "MDLG" Then Return New Guid(by.Skip(i + 8).Take(16).ToArray).ToString
        Next
        Return ""
    End Function
End Module
