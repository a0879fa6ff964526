' IFC: the export from the main menu writes the drawing's rooms as an ISO 10303-21 file; opening
' a drawing with its .ifc beside it publishes each space's property values for its room.
Imports System.Text.RegularExpressions
Imports ISH
Imports ISH.PlugInLib

Public Class IfcTests

    ''' <summary>Records what is published, as a loaded plug-in sees it.</summary>
    Private Class Recorder
        Inherits AbstractPlugInUC
        ''' <summary>
        ''' Keeps only receiver, sender and key of each publication; the published data is dropped.
        ''' </summary>
        Public ReadOnly Published As New List(Of String)
        Public Overrides Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object)
            Published.Add(Receiver & "|" & Sender & "|" & Key)
        End Sub
    End Class

    ''' <summary>Two rooms on two floors; names and values with umlauts, quotes and a backslash.</summary>
    Private Shared Function Start() As GarlaRen.GenericExtensions
        ' This setting puts the "IFC-Export" button on the main menu that Start clicks.
        TestEnv.Reset({}, "RKVView.Core.ShowIFCExport = true")
        Dim ext As GarlaRen.GenericExtensions = TestEnv.StartGenericExtensions()
        Dim menu As MenuStrip = TestEnv.AnnounceMainMenu()
        ' The storey checks below expect each storey to be named by the first 14 characters of its
        ' room's id, so these two rooms land on two storeys.
        TestEnv.OpenDrawing("000117-001-100-001|Büro Nord|Nutzung=Büro;Fläche=12,5", "000117-001-200-007|Lager 'A'|Nutzung=Lager\Keller")
        menu.Items.OfType(Of ToolStripButton).Single(Function(i) i.Text = "IFC-Export").PerformClick()
        Return ext
    End Function

    Private Shared Function ExportedFile() As String
        ' Single throws unless exactly one export exists, so each test may click the export once
        ' only.
        Return IO.Directory.GetFiles(TestEnv.Dir, "test_*.ifc").Single
    End Function

    <Fact>
    Public Sub ExportWritesOneSpacePerRoomWithItsStoreyAndProperties()
        Start()
        ' named after the drawing and the export's date and time
        Dim stamp As String = Regex.Match(IO.Path.GetFileName(ExportedFile()), "^test_(\d{14})\.ifc$").Groups(1).Value
        ' The 14 digits are read as yyyyMMddHHmmss in the invariant culture and must fall within
        ' the last minute.
        Assert.InRange(Date.ParseExact(stamp, "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture), Now.AddMinutes(-1), Now)
        Dim text As String = IO.File.ReadAllText(ExportedFile())
        Assert.StartsWith("ISO-10303-21;", text)
        Assert.Contains("FILE_SCHEMA(('IFC2X3'));", text)
        ' Maps each "#n=" entity id to its body without the closing semicolon; the optional \r
        ' allows CRLF line ends.
        Dim lines As Dictionary(Of String, String) = Regex.Matches(text, "^(#\d+)=(.*);\r?$", RegexOptions.Multiline).Cast(Of Match).ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
        Dim refs = Function(s As String) Regex.Matches(s, "#\d+").Cast(Of Match).Select(Function(m) m.Value).ToList
        ' Tokens are quoted strings (with doubled quotes) or runs without commas and parentheses.
        ' Skip(1) drops the entity name, so for IFCSPACE('g',#5,'N',...) attribute 2 is 'N'. For a
        ' space, 2 is the name and 7 the long name.
        Dim attr = Function(id As String, n As Integer) Regex.Matches(lines(id), "'(?:[^']|'')*'|[^,()]+").Cast(Of Match).Skip(1).ElementAt(n).Value

        ' storey name → its spaces "name|long name", through IfcRelAggregates
        Dim storeys As New Dictionary(Of String, String)
        For Each rel In lines.Where(Function(l) l.Value.StartsWith("IFCRELAGGREGATES("))
            ' The first reference of a relation is its owner history, so r(1) is the relating
            ' object and r(2) on are the related ones.
            Dim r = refs(rel.Value)
            If lines(r(1)).StartsWith("IFCBUILDINGSTOREY(") Then
                storeys.Add(attr(r(1), 2), String.Join(";", r.Skip(2).Select(Function(s) attr(s, 2) & "|" & attr(s, 7))))
            End If
        Next
        ' The umlaut is written as \X2\00FC\X0\ and the apostrophe doubled, as the exchange format
        ' needs.
        Assert.Equal("'000117-001-100-001'|'B\X2\00FC\X0\ro Nord'", storeys("'000117-001-100'"))
        Assert.Equal("'000117-001-200-007'|'Lager ''A'''", storeys("'000117-001-200'"))

        ' space name → its property values, through IfcRelDefinesByProperties
        Dim props As New Dictionary(Of String, String)
        For Each rel In lines.Where(Function(l) l.Value.StartsWith("IFCRELDEFINESBYPROPERTIES("))
            Dim r = refs(rel.Value)
            ' Here r(1) is the one related space and r(2) the property set; Skip(1) drops the
            ' set's owner history and leaves its property lines.
            props.Add(attr(r(1), 2), String.Join(";", refs(lines(r(2))).Skip(1).Select(Function(p) lines(p))))
        Next
        Assert.Equal("IFCPROPERTYSINGLEVALUE('Nutzung',$,IFCLABEL('B\X2\00FC\X0\ro'),$);IFCPROPERTYSINGLEVALUE('Fl\X2\00E4\X0\che',$,IFCLABEL('12,5'),$)", props("'000117-001-100-001'"))
        ' A backslash is doubled in the file.
        Assert.Equal("IFCPROPERTYSINGLEVALUE('Nutzung',$,IFCLABEL('Lager\\Keller'),$)", props("'000117-001-200-007'"))

        ' each space is the room outline extruded by the default height
        Assert.Equal(2, lines.Values.Where(Function(l) Regex.IsMatch(l, "^IFCEXTRUDEDAREASOLID\(#\d+,#\d+,#\d+,10\.\)$")).Count)
        ' Five points with the first equal to the last make a closed outline with four corners.
        Assert.Equal(2, lines.Values.Where(Function(l) l.StartsWith("IFCPOLYLINE(") AndAlso refs(l).Count = 5 AndAlso refs(l)(0) = refs(l)(4)).Count)
    End Sub

    <Fact>
    Public Sub OpeningTheDrawingWithItsIfcPublishesTheValuesPerRoom()
        Dim ext As GarlaRen.GenericExtensions = Start()
        ' Only a file named like the drawing with .ifc is read, so the timestamped export is
        ' renamed to test.ifc.
        IO.File.Move(ExportedFile(), IO.Path.Combine(TestEnv.Dir, "test.ifc"))
        Dim rec As New Recorder
        PlugInManager.Instance.PlugIns.Add(rec)

        ' The recorder is added before the document change, so it sees every publication the read
        ' makes.
        ext.XMLDocChanged(ISH.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc)

        ' Joins category, display name and value of each value collected for a room; the file's
        ' encoded umlauts come back decoded.
        Dim values = Function(rkvId As String) String.Join(";", PlugInManager.Instance.GetCollectedData(rkvId).Values.Select(Function(v) v.Category & ":" & v.DisplayName & "=" & Convert.ToString(v.Value)))
        Assert.Equal("IFC:Nutzung=Büro;IFC:Fläche=12,5", values("000117-001-100-001"))
        Assert.Equal("IFC:Nutzung=Lager\Keller", values("000117-001-200-007"))
        Dim ifc As List(Of String) = rec.Published.Where(Function(p) p.Contains("|IFC|")).ToList
        ' Exactly three publications come from sender IFC, and the last goes to
        ' "Eigenschaftenfärbung".
        Assert.Equal(3, ifc.Count)
        Assert.Equal("Eigenschaftenfärbung|IFC|", ifc.Last)
    End Sub

    <Fact>
    Public Sub AMissingFileDoesNothingABrokenFileIsShown()
        Dim ext As GarlaRen.GenericExtensions = Start()
        Dim ifcFile As String = IO.Path.Combine(TestEnv.Dir, "test.ifc")
        Dim errors As New List(Of String)
        ' Only errors raised for the IFC type are counted, so errors from other sources don't fail
        ' the test.
        Dim onError As LogHandler.ErrorShownEventHandler = Sub(source, message, ex) If source Is GetType(GarlaRen.IFC) Then errors.Add(message)
        AddHandler LogHandler.ErrorShown, onError
        Try
            ' test.ifc is absent here, and the timestamped export beside it is ignored: nothing is
            ' logged or collected.
            ext.XMLDocChanged(ISH.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc)
            Assert.Empty(errors)
            Assert.Empty(PlugInManager.Instance.GetCollectedData("000117-001-100-001"))

            ' the exported file cut off in the middle of the data section
            Dim text As String = IO.File.ReadAllText(ExportedFile())
            ' Cutting before the first IFCRELDEFINESBYPROPERTIES drops every property relation and
            ' the end of the file.
            IO.File.WriteAllText(ifcFile, text.Substring(0, text.IndexOf("IFCRELDEFINESBYPROPERTIES")))
            ext.XMLDocChanged(ISH.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc)
            Assert.Equal({"Fehler beim Lesen der IFC Daten!"}, errors)
            Assert.Empty(PlugInManager.Instance.GetCollectedData("000117-001-100-001"))
        Finally
            ' ErrorShown is a shared event, so the handler is removed even when an assertion
            ' fails, to keep it out of later tests.
            RemoveHandler LogHandler.ErrorShown, onError
        End Try
    End Sub

End Class
