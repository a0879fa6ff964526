' The new property grid as GenericExtensions installs it in the host, the "Eigenschaften" panel
' as the host loads it, and the rules they rest on.
Imports System.ComponentModel
Imports System.Reflection
Imports ISH
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine.ISHGraphObjects

''' <summary>
''' xUnit makes one instance per test and disposes it afterwards, so each test starts its own host
''' and Dispose closes it.
''' </summary>
Public Class PropertyGridTests
    Implements IDisposable

    Private m_Host As RKVView.MainForm

    ''' <summary>A host start on a drawing of the given rooms ("rkvid|name|Key=Val;...").</summary>
    Private Function StartHost(ByVal settings As String(), ParamArray rooms As String()) As RKVView.MainForm
        TestEnv.Reset({}, settings)
        ' The grid keeps the host's panel per process; a new host start announces it again.
        For Each f As String In {"m_PropertyGridMainWindow", "m_PropertyGridToolStrip", "m_PropertyGridApplied"}
            ' GetField returns Nothing for a renamed field, and SetValue then throws, so these
            ' names must match the grid's private shared fields exactly.
            GetType(GarlaRen.PropertyGrid).GetField(f, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Next
        ' The drawing is written from the room strings first; the new host then opens that file,
        ' so its grid is announced on this drawing.
        Dim file As String = TestEnv.OpenDrawing(rooms).XMLPath
        m_Host = New RKVView.MainForm
        m_Host.OpenDrawing(file)
        Return m_Host
    End Function

    Private Shared Function Grid() As GarlaRen.PropertyGrid
        ' DirectCast throws if the host kept its own grid, so the test with the setting off
        ' compares the host's grid instead.
        Return DirectCast(PlugInManager.Instance.PropertyGrid, GarlaRen.PropertyGrid)
    End Function

    Private Shared Function Inner(ByVal g As GarlaRen.PropertyGrid) As ISHPropertyGrid
        Return g.Controls.OfType(Of ISHPropertyGrid).First
    End Function

    Private Shared Sub SelectRooms(ParamArray ids As String())
        Dim gd = XMLDoc.CurrentXMLDoc.GraphDoc
        ' First throws for an id that has no element, so every id passed must be one of the
        ' started rooms.
        gd.SelectObjects(ids.Select(Function(id) gd.Elements.Cast(Of ISHGBase).First(Function(b) b.RKVId = id)))
    End Sub

    Private Shared Function Categories(ByVal g As GarlaRen.PropertyGrid) As Dictionary(Of String, Boolean)
        ' Maps each top-level category label to its expanded state; ToDictionary throws if two
        ' categories share a label.
        Return Inner(g).PropertyGrid.RootGridEntry.Children.Cast(Of GridItem).ToDictionary(Function(c) c.Label, Function(c) c.Expanded)
    End Function

    ''' <summary>Publishes room data (category "Raumdaten") for each room, which the host adds to the selected rooms.</summary>
    Private Shared Sub PublishRoomData(ParamArray ids As String())
        For Each id As String In ids
            ' One string value named Raumnr, equal to the room id, under category Raumdaten, so a
            ' multi-selection of different rooms differs in it.
            Dim data As New Dictionary(Of String, PropertyValue) From {{"Raumnr", New PropertyValue("Raumnr", id, "", "Raumdaten", "Raumnr", "String")}}
            PlugInManager.Instance.PublishInformation("Raumdaten", "Test", id, data)
        Next
    End Sub

    <Fact>
    Public Sub GridShowsDrawingThenSharedValuesAndKeepsExpandedCategories()
        ' Both rooms share Nutzung and differ in Fläche, so the shared value and the varying mark
        ' show side by side.
        Dim host = StartHost({}, "A|Empfang|Nutzung=Büro;Fläche=24", "B|Lager|Nutzung=Büro;Fläche=16")
        ' installed in the host's panel, with the host's tool items from index 5 on
        Assert.Same(host.PropertyPanel, Grid.Parent)
        ' With the setting off the host strip keeps 6 items, here 5, and the inner grid's strip
        ' has "Hilfe" at index 5.
        Assert.Equal(5, host.PropertyToolStrip.Items.Count)
        Assert.Equal("Hilfe", Inner(Grid).PropertyGrid.ToolStrip.Items(5).Text)
        ' Before any selection the grid shows the drawing document itself.
        Assert.Same(XMLDoc.CurrentXMLDoc, Grid.SelectedObject)

        SelectRooms("A", "B")
        Dim td As ISHTypeDescriptor = DirectCast(Grid.SelectedObject, ISHTypeDescriptor)
        Assert.Equal("Büro", td("Nutzung"))
        ' Differing values show as **VARIIERT**, and the row's converter offers each distinct
        ' value. A is 24 and B is 16, yet the list reads 16 then 24, so it is sorted.
        Assert.Equal("**VARIIERT**", td("Fläche"))
        Dim conv As TypeConverter = td.GetProperty("Fläche").Converter
        Assert.Equal({"16", "24"}, conv.GetStandardValues(Nothing).Cast(Of String).ToArray)
        Assert.Equal(New Dictionary(Of String, Boolean) From {{"Themenfelder", True}}, Categories(Grid))

        ' the user's choice stays on the next selections
        PublishRoomData("A", "B")
        ' Published values add the Raumdaten category, which starts collapsed while Themenfelder
        ' is open.
        SelectRooms("A")
        Assert.Equal("24", DirectCast(Grid.SelectedObject, ISHTypeDescriptor)("Fläche"))
        Assert.Equal(New Dictionary(Of String, Boolean) From {{"Themenfelder", True}, {"Raumdaten", False}}, Categories(Grid))
        For Each c As GridItem In Inner(Grid).PropertyGrid.RootGridEntry.Children
            ' Only Raumdaten is expanded here, the user's choice that the next selection must
            ' keep.
            c.Expanded = (c.Label = "Raumdaten")
        Next
        SelectRooms("B")
        Assert.Equal(New Dictionary(Of String, Boolean) From {{"Themenfelder", False}, {"Raumdaten", True}}, Categories(Grid))

        ' after a drawing change the theme category opens again
        host.OpenDrawing(XMLDoc.CurrentXMLDoc.XMLPath)
        Assert.Same(XMLDoc.CurrentXMLDoc, Grid.SelectedObject)
        SelectRooms("A")
        ' Reopening the drawing resets the grid to the document and opens Themenfelder again,
        ' while Raumdaten keeps its state.
        Assert.Equal(New Dictionary(Of String, Boolean) From {{"Themenfelder", True}, {"Raumdaten", True}}, Categories(Grid))
    End Sub

    <Fact>
    Public Sub PublishedValuesShowForAWorkplaceAndInAMultiSelection()
        ' W has no theme values, so anything it shows comes from the published data alone.
        Dim host = StartHost({}, "W|Arbeitsplatz E.01", "A|Empfang|Nutzung=Büro", "B|Lager|Nutzung=Lager")
        ' The Eigenschaften panel is the grid inside the WPFPropertyDoc plug-in, a second instance
        ' beside the installed grid.
        Dim panel As GarlaRen.PropertyGrid = host.PlugIns.OfType(Of GarlaRen.WPFPropertyDoc).Single.Controls.OfType(Of GarlaRen.PropertyGrid).Single
        PublishRoomData("W", "A", "B")
        ' an element with published values only: both grids show them
        SelectRooms("W")
        Assert.Equal("W", DirectCast(Grid.SelectedObject, ISHTypeDescriptor)("Raumnr"))
        Assert.Equal("W", DirectCast(panel.SelectedObject, ISHTypeDescriptor)("Raumnr"))
        ' rooms never selected alone share their published values too
        SelectRooms("A", "B")
        ' A and B were never selected alone, and their published Raumnr differs, so the merged
        ' value comes out as **VARIIERT**.
        Assert.Equal("**VARIIERT**", DirectCast(Grid.SelectedObject, ISHTypeDescriptor)("Raumnr"))
    End Sub

    <Fact>
    Public Sub HostGridStaysWhenTheSettingIsOff()
        Dim host = StartHost({"RKVView.Core.UseNewPropertyGrid = false"}, "A|Empfang|Nutzung=Büro")
        ' With the setting off the host's own grid stays the manager's grid, and the host strip
        ' keeps its 6 items.
        Assert.Same(host.PropertyGrid, PlugInManager.Instance.PropertyGrid)
        Assert.Equal(6, host.PropertyToolStrip.Items.Count)
    End Sub

    <Fact>
    Public Sub ColourByPropertySetsTheSessionValues()
        StartHost({}, "A|Empfang|Nutzung=Büro", "B|Lager|Nutzung=Lager")
        SelectRooms("A", "B")
        Dim prop = DirectCast(Grid.SelectedObject, ISHTypeDescriptor).GetProperty("Nutzung")
        Dim item = prop.PropertyValueUIItems.Single(Function(i) i.ToolTip = "Färben nach dieser Eigenschaft")
        ' A value set beforehand proves that the handler removes the clear-list key, not merely
        ' leaves it unset.
        SessionService.Set("PropertyColor_ClearPropertyList", "x")
        item.InvokeHandler.Invoke(Nothing, prop, item)
        Assert.Null(SessionService.Get("PropertyColor_ClearPropertyList"))
        ' The colour property is written as category;name, and coloring is switched on with the
        ' string "True".
        Assert.Equal("Themenfelder;Nutzung", SessionService.Get("PropertyColor_SetColorProperty"))
        Assert.Equal("True", SessionService.Get("PropertyColor_SetColoringOnOff"))
    End Sub

    <Fact>
    Public Sub EditWritesEverySelectedRoomIntoTheDrawing()
        StartHost({}, "A|Empfang|Nutzung=Büro;Fläche=24", "B|Lager|Nutzung=Lager;Fläche=16", "C|Flur|Nutzung=Flur;Fläche=9")
        PublishRoomData("A", "B")
        SelectRooms("A", "B")
        ' the value typed into the grid row (Mono's grid entry takes it as below)
        Dim row As GridItem = Inner(Grid).PropertyGrid.RootGridEntry.Children.Cast(Of GridItem).First(Function(c) c.Label = "Themenfelder").GridItems.Cast(Of GridItem).First(Function(g) g.Label = "Fläche")
        ' Finds SetValue(Object, ByRef String) by reflection, the way Mono's grid entry takes a
        ' typed value; its Boolean result says whether the value was taken.
        Dim setValue = row.GetType.GetMethod("SetValue", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {GetType(Object), GetType(String).MakeByRefType}, Nothing)
        Assert.True(CBool(setValue.Invoke(row, {"20", Nothing})))
        ' The file is loaded again from disk, so the check covers what was saved, not what is in
        ' memory: A and B get 20, and C, not selected, keeps 9.
        Dim saved = XMLDoc.Load(XMLDoc.CurrentXMLDoc.XMLPath).GraphDoc.Elements.Cast(Of ISHGBase).ToDictionary(Function(b) b.RKVId, Function(b) DirectCast(b.AttachedObjects, ISHGraphNode).ThemeFieldValues("Fläche"))
        Assert.Equal(New Dictionary(Of String, Object) From {{"A", "20"}, {"B", "20"}, {"C", "9"}}, saved)
        ' the published values stay out of the file
        Assert.Equal({"Fläche", "Nutzung"}, Xml.Linq.XDocument.Load(XMLDoc.CurrentXMLDoc.XMLPath).Descendants("Value").Select(Function(v) CStr(v.Attribute("Name"))).Distinct.OrderBy(Function(n) n).ToArray)
    End Sub

    <Fact>
    Public Sub PanelShowsTheSelectionAndRedrawsOnDrawingChange()
        Dim host = StartHost({}, "A|Empfang|Nutzung=Büro;Fläche=24", "B|Lager|Nutzung=Lager")
        Dim panel As GarlaRen.PropertyGrid = host.PlugIns.OfType(Of GarlaRen.WPFPropertyDoc).Single.Controls.OfType(Of GarlaRen.PropertyGrid).Single
        ' Like the installed grid, the panel shows the document before any selection.
        Assert.Same(XMLDoc.CurrentXMLDoc, panel.SelectedObject)
        SelectRooms("A")
        Dim td As ISHTypeDescriptor = DirectCast(panel.SelectedObject, ISHTypeDescriptor)
        Assert.Equal({"Büro", "24"}, {td("Nutzung"), td("Fläche")})
        ' one room shows its own values as they are
        Assert.Same(DirectCast(XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0).AttachedObjects, ISHGraphNode).ThemeFieldValues, td)
        SelectRooms("A", "B")
        td = DirectCast(panel.SelectedObject, ISHTypeDescriptor)
        ' A multi-selection gives one merged descriptor, which is also the panel's only selected
        ' object.
        Assert.Same(td, panel.SelectedObjects.Single)
        Assert.Equal("**VARIIERT**", td("Nutzung"))
        ' Fläche exists only on A, so it is left out: the merge shows only properties every
        ' selected room has.
        Assert.Null(td.GetProperty("Fläche"))
        host.OpenDrawing(XMLDoc.CurrentXMLDoc.XMLPath)
        Assert.Same(XMLDoc.CurrentXMLDoc, panel.SelectedObject)
    End Sub

    <Fact>
    Public Sub WithoutSharedPropertyTheFirstRoomIsShown()
        StartHost({}, "A|Empfang|Nutzung=Büro", "D|Schacht|Farbe=rot")
        SelectRooms("A", "D")
        ' A and D share no property, so the grid falls back to the first selected room's attached
        ' object.
        Assert.Same(XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0).AttachedObjects, Grid.SelectedObject)
    End Sub

    <Fact>
    Public Sub MultiSelectValueRules()
        Dim v As New GarlaRen.MultiSelectValue
        ' An empty value has no text at all.
        Assert.Null(v.ToString)
        v.AddRange({Nothing, 1, "1"})
        ' Nothing and the Integer 1 and the String "1" give "1": Nothing counts as empty, and
        ' values compare by their text, so they don't differ.
        Assert.Equal("1", v.ToString)
        ' The tooltip stays Nothing while every value agrees.
        Assert.Null(v.ToolTip)
        Assert.Equal({"", "1", "1"}, v.ToStringArray)
        v.Add("2")
        Assert.Equal("**VARIIERT**", v.ToString)
        ' Once "2" differs, the text becomes **VARIIERT**, and the tooltip lists every entry, the
        ' empty one too, one per line.
        Assert.Equal(String.Join(vbCrLf, {"", "1", "1", "2"}), v.ToolTip)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Host IsNot Nothing Then m_Host.Dispose()
    End Sub
End Class
