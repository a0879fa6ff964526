Imports System.IO
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.Base.lib
Imports ISH.BLL
Imports ISH.BLL.Common
Imports ISH.CollectedData
Imports ISH.ISHCollections
Imports ISH.CollectedData.XDIN
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports ISH.XMLStructure.SAIModel
Imports ISH.XMLStructure.XMLDocument
Imports WeifenLuo.WinFormsUI.Docking


''' <summary>
''' IFC Plugin
''' </summary>
<PlugInInfo(IFC.ProvidedName, False, "", True, "_B")>
Public Class IFC
    Implements IPlugIn

    Private Const IFCDefaultHeight As Double = 10.0 ' Meter
    Private Const IFCDataCollector As String = "GarlaRen.IFCDataCollector" ' Empfänger der IFC Eigenschaften
    Private m_ds As ISHDataSource
    Private m_Pthread As Threading.Thread
    Private m_PluginManager As PlugInManager

    ''' <summary>
    ''' The plug-in name is a constant because the PlugInInfo attribute on this class takes it
    ''' as an argument, and attribute arguments must be known at compile time.
    ''' </summary>
    Friend Const ProvidedName As String = "IFC"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="IFC"/> class.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="IFC"/> class.
    ''' </summary>
    ''' <param name="ds">The ds.</param>
    Public Sub New(ds As ISHDataSource)
        ' The parameterless constructor runs first, so any setup placed there also applies
        ' when a data source is passed in.
        Me.New()
        m_ds = ds
    End Sub

    ''' <summary>
    ''' Collecteds the data changed.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    Public Sub CollectedDataChanged(sender As Object) Implements IPlugIn.CollectedDataChanged

    End Sub

    ''' <summary>
    ''' Gets or sets the container form.
    ''' </summary>
    ''' <value>
    ''' The container form.
    ''' </value>
    Public Property ContainerForm() As Windows.Forms.Form Implements IPlugIn.ContainerForm
        Get
            ' The plug-in has no window of its own. The setter discards the assigned value, so
            ' this getter always returns Nothing.
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the container form menu.
    ''' </summary>
    ''' <value>
    ''' The container form menu.
    ''' </value>
    Public Property ContainerFormMenu() As System.Windows.Forms.MenuStrip Implements IPlugIn.ContainerFormMenu
        Get
            ' The plug-in has no menu. A menu assigned here is discarded, so Nothing is always
            ' returned.
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the docking form.
    ''' </summary>
    ''' <value>
    ''' The docking form.
    ''' </value>
    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements IPlugIn.DockingForm
        Get
            ' The plug-in offers no docking content. The setter ignores its value, so the host
            ' always gets Nothing back.
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Graphs the document changed.
    ''' </summary>
    ''' <param name="GraphDoc">The graph document.</param>
    Public Sub GraphDocChanged(GraphDoc As ISHGDocument) Implements IPlugIn.GraphDocChanged
    End Sub

    ''' <summary>
    ''' Initializes the container form.
    ''' </summary>
    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm
    End Sub

    ''' <summary>
    ''' Initializes the plug in.
    ''' </summary>
    ''' <param name="GraphDoc">The graph document.</param>
    ''' <param name="CurrXMLDoc">The current XML document.</param>
    ''' <returns></returns>
    Public Function InitializePlugIn(GraphDoc As ISHGDocument, CurrXMLDoc As XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn
    End Function


    ''' <summary>
    ''' Occurs when the plug in is closed.
    ''' </summary>
    Public Event PlugInClosed As PlugInClosedHandler Implements IPlugIn.PlugInClosed


    ''' <summary>
    ''' Occurs when an error occurs in the plug in.
    ''' </summary>
    Public Event PlugInError As PlugInErrorHandler Implements IPlugIn.PlugInError

    ''' <summary>
    ''' Publishes the information.
    ''' </summary>
    ''' <param name="Receiver">The receiver.</param>
    ''' <param name="Sender">The sender.</param>
    ''' <param name="Key">The key.</param>
    ''' <param name="Data">The data.</param>
    Public Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object) Implements IPlugIn.PublishInformation
    End Sub

    ''' <summary>
    ''' Queries the information.
    ''' </summary>
    ''' <param name="Key">The key.</param>
    ''' <param name="Queried">The queried module.</param>
    ''' <param name="sender">The sender.</param>
    ''' <returns>the data</returns>
    Public Function QueryInformation(Key As String, Queried As String, sender As String) As Object Implements IPlugIn.QueryInformation
    End Function

    ''' <summary>
    ''' Selecteds the graph elements changed.
    ''' </summary>
    ''' <param name="Elements">The elements.</param>
    Public Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged

    End Sub

    ''' <summary>
    ''' Shuts down plug in.
    ''' </summary>
    ''' <returns></returns>
    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        ' The plug-in holds no thread or window to release, so it always agrees to shut down.
        Return True
    End Function

    ''' <summary>
    ''' Upgrades the type descriptor before select.
    ''' </summary>
    ''' <param name="SelectedObject">The selected object.</param>
    Public Sub UpgradeTypeDescriptorBeforSelect(SelectedObject As ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    ''' <summary>
    ''' Gets or sets the plug in manager.
    ''' </summary>
    ''' <value>
    ''' The plug in manager.
    ''' </value>
    Public Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Get
            Return m_PluginManager
        End Get
        Set(value As PlugInManager)
            m_PluginManager = value
        End Set
    End Property

    ''' <summary>
    ''' Files the opened.
    ''' </summary>
    ''' <param name="CurrXMLDoc">The current XML document.</param>
    Public Sub XMLDocChanged(CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged
        ' Every exception here is logged rather than raised, so a failing model file does not
        ' propagate to the host that is opening the drawing. A Nothing XMLPath also lands in
        ' this handler, because GetDirectoryName returns Nothing and Path.Combine then throws.
        Try

            'Datei suchen
            Dim ifcFile As String = Path.Combine(Path.GetDirectoryName(CurrXMLDoc.XMLPath), Path.GetFileNameWithoutExtension(CurrXMLDoc.XMLPath)) & ".ifc"

            ' The model file must sit beside the drawing with the same base name. For example,
            ' "C:\Plans\EG.xml" looks for "C:\Plans\EG.ifc". If that file is missing, the
            ' drawing opens without any message.
            If File.Exists(ifcFile) Then
                ReadIfc(CurrXMLDoc, ifcFile)
            End If

        Catch ex As Exception
            ' This type is passed as the log source, so the message can be traced back to this
            ' plug-in.
            ISH.LogHandler.ShowError(GetType(IFC), "Fehler beim Lesen der IFC Daten!", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Upgrades the element properties.
    ''' </summary>
    ''' <param name="BaseElement">The base element.</param>
    ''' <param name="Values">The values.</param>
    Public Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties
    End Sub

    ''' <summary>
    ''' Reads the ifc.
    ''' </summary>
    ''' <param name="xMLDoc">The XML document.</param>
    ''' <param name="ifcPath">The ifc path.</param>
    ''' <remarks>
    ''' Every IfcSpace carries the RKV id of its room in its Name. The values of the property sets
    ''' attached to a space (IfcRelDefinesByProperties) are published for that RKV id. The whole
    ''' file is parsed before anything is published, so a broken file publishes nothing and its
    ''' exception goes to the caller (XMLDocChanged shows it).
    ''' </remarks>
    Public Shared Sub ReadIfc(ByVal xMLDoc As XMLDoc, ByVal ifcPath As String)
        Dim entities As Dictionary(Of Integer, StepEntity) = StepReader.ReadFile(ifcPath)

        'Eigenschaften je Raum sammeln (RKV-Id -> Eigenschaften)
        Dim rooms As New Dictionary(Of String, Dictionary(Of String, ISH.PropertyValue))
        For Each rel As StepEntity In entities.Values
            If rel.Type <> "IFCRELDEFINESBYPROPERTIES" Then Continue For

            ' RelatedObjects is the fifth attribute, RelatingPropertyDefinition the sixth. Only
            ' property sets are read; quantities and types are skipped.
            Dim pset As StepEntity = entities(DirectCast(rel.Params(5), StepRef).Id)
            If pset.Type <> "IFCPROPERTYSET" Then Continue For
            Dim psetName As String = Convert.ToString(pset.Params(2))

            For Each obj As StepRef In DirectCast(rel.Params(4), List(Of Object))
                Dim space As StepEntity = entities(obj.Id)
                If space.Type <> "IFCSPACE" OrElse Not TypeOf space.Params(2) Is String Then Continue For
                Dim rkvId As String = space.Params(2)

                If Not rooms.ContainsKey(rkvId) Then rooms.Add(rkvId, New Dictionary(Of String, ISH.PropertyValue))
                For Each propRef As StepRef In DirectCast(pset.Params(4), List(Of Object))
                    Dim prop As StepEntity = entities(propRef.Id)
                    If prop.Type <> "IFCPROPERTYSINGLEVALUE" Then Continue For
                    Dim propName As String = Convert.ToString(prop.Params(0))
                    ' The key holds the set's name as well, so equal names from two sets stay
                    ' apart and never replace the room's own theme fields in the host's grid.
                    Dim pv As New ISH.PropertyValue("IFC_" & psetName & "_" & propName, StepReader.ValueText(prop.Params(2)), psetName, ProvidedName, propName, GetType(String).FullName)
                    rooms(rkvId)(pv.Name) = pv
                Next
            Next
        Next

        'Veröffentlichen
        Dim published As Boolean = False
        For Each room In rooms
            If room.Value.Count > 0 Then
                ISH.PlugInLib.PlugInManager.Instance.PublishInformation(IFCDataCollector, ProvidedName, room.Key, room.Value)
                published = True
            End If
        Next
        ' The colouring is told once, after all rooms, as the other publishers do.
        If published Then
            ISH.PlugInLib.PlugInManager.Instance.PublishInformation("Eigenschaftenfärbung", ProvidedName, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Writes the ifc.
    ''' </summary>
    ''' <param name="ifcPath">The ifc path.</param>
    ''' <remarks>
    ''' The file (IFC2X3, ISO 10303-21) holds the project, one site and one building named after
    ''' the drawing, one storey per floor id (the first 14 characters of the RKV id) and one
    ''' space per room (GewerkID 49) of the current drawing. A space's Name is the RKV id, its
    ''' LongName the element name; the room's theme field values become the property set
    ''' "RKVView", and the room outline is extruded by IFCDefaultHeight. Rooms without RKV id
    ''' are left out, because ReadIfc could not assign them again.
    ''' </remarks>
    Public Shared Sub WriteIfc(ByVal ifcPath As String)
        Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
        Dim drawingName As String = Path.GetFileNameWithoutExtension(doc.XMLPath)
        Dim rooms As List(Of ISHGBase) = (From b As ISHGBase In doc.GraphDoc.Elements Where b.GewerkID = 49 AndAlso Not String.IsNullOrEmpty(b.RKVId)).ToList

        Dim userName As String = ""
        If ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser IsNot Nothing Then
            userName = ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.Name
        End If

        Dim w As New StepWriter

        'Besitzer, Anwendung und Einheiten
        Dim person As String = w.Add("IFCPERSON", "$", StepWriter.Text(userName), "$", "$", "$", "$", "$", "$")
        Dim organization As String = w.Add("IFCORGANIZATION", "$", StepWriter.Text("GarlaRen"), "$", "$", "$")
        Dim personOrg As String = w.Add("IFCPERSONANDORGANIZATION", person, organization, "$")
        Dim application As String = w.Add("IFCAPPLICATION", organization, StepWriter.Text("1.0"), StepWriter.Text("GarlaRen IFC-Export"), StepWriter.Text("GarlaRen"))
        Dim created As Long = CLng((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
        Dim owner As String = w.Add("IFCOWNERHISTORY", personOrg, application, "$", ".ADDED.", "$", "$", "$", created.ToString)
        Dim units As String = w.Add("IFCUNITASSIGNMENT", StepWriter.List({
            w.Add("IFCSIUNIT", "*", ".LENGTHUNIT.", "$", ".METRE."),
            w.Add("IFCSIUNIT", "*", ".AREAUNIT.", "$", ".SQUARE_METRE."),
            w.Add("IFCSIUNIT", "*", ".VOLUMEUNIT.", "$", ".CUBIC_METRE."),
            w.Add("IFCSIUNIT", "*", ".PLANEANGLEUNIT.", "$", ".RADIAN.")}))

        'Koordinatensystem
        Dim origin As String = w.Add("IFCCARTESIANPOINT", StepWriter.List({StepWriter.Real(0), StepWriter.Real(0), StepWriter.Real(0)}))
        Dim zAxis As String = w.Add("IFCDIRECTION", StepWriter.List({StepWriter.Real(0), StepWriter.Real(0), StepWriter.Real(1)}))
        Dim xAxis As String = w.Add("IFCDIRECTION", StepWriter.List({StepWriter.Real(1), StepWriter.Real(0), StepWriter.Real(0)}))
        ' One axis placement at the origin serves every placement and extrusion, because all
        ' coordinates are the drawing's own.
        Dim axes As String = w.Add("IFCAXIS2PLACEMENT3D", origin, zAxis, xAxis)
        Dim context As String = w.Add("IFCGEOMETRICREPRESENTATIONCONTEXT", "$", StepWriter.Text("Model"), "3", StepWriter.Real(0.00001), axes, "$")

        'Projekt, Grundstück, Gebäude
        Dim project As String = w.Add("IFCPROJECT", StepWriter.NewGlobalId, owner, StepWriter.Text(drawingName), "$", "$", "$", "$", StepWriter.List({context}), units)
        Dim sitePlacement As String = w.Add("IFCLOCALPLACEMENT", "$", axes)
        Dim site As String = w.Add("IFCSITE", StepWriter.NewGlobalId, owner, StepWriter.Text(drawingName), "$", "$", sitePlacement, "$", "$", ".ELEMENT.", "$", "$", "$", "$", "$")
        Dim buildingPlacement As String = w.Add("IFCLOCALPLACEMENT", sitePlacement, axes)
        Dim building As String = w.Add("IFCBUILDING", StepWriter.NewGlobalId, owner, StepWriter.Text(drawingName), "$", "$", buildingPlacement, "$", "$", ".ELEMENT.", "$", "$", "$")
        w.Add("IFCRELAGGREGATES", StepWriter.NewGlobalId, owner, "$", "$", project, StepWriter.List({site}))
        w.Add("IFCRELAGGREGATES", StepWriter.NewGlobalId, owner, "$", "$", site, StepWriter.List({building}))

        'Geschosse (erste 14 Zeichen der RKV-Id) mit ihren Räumen
        Dim storeys As New List(Of String)
        For Each floor In rooms.GroupBy(Function(b) Strings.Left(b.RKVId, 14))
            Dim storeyPlacement As String = w.Add("IFCLOCALPLACEMENT", buildingPlacement, axes)
            Dim storey As String = w.Add("IFCBUILDINGSTOREY", StepWriter.NewGlobalId, owner, StepWriter.Text(floor.Key), "$", "$", storeyPlacement, "$", "$", ".ELEMENT.", StepWriter.Real(0))
            storeys.Add(storey)

            Dim spaces As New List(Of String)
            For Each room As ISHGBase In floor
                Dim shape As String = "$"
                ' An outline needs at least three points; a room without one gets no geometry.
                If room.Points.Count >= 3 Then
                    Dim corners As New List(Of String)
                    For Each p As ISH.ISHGeometrics.ISHPoint In room.Points
                        corners.Add(w.Add("IFCCARTESIANPOINT", StepWriter.List({StepWriter.Real(p.X), StepWriter.Real(p.Y)})))
                    Next
                    ' The polyline is closed by repeating its first point, unless the outline
                    ' already ends where it starts.
                    If room.Points(0).X <> room.Points(room.Points.Count - 1).X OrElse room.Points(0).Y <> room.Points(room.Points.Count - 1).Y Then
                        corners.Add(corners(0))
                    End If
                    Dim outline As String = w.Add("IFCPOLYLINE", StepWriter.List(corners))
                    Dim profile As String = w.Add("IFCARBITRARYCLOSEDPROFILEDEF", ".AREA.", "$", outline)
                    Dim solid As String = w.Add("IFCEXTRUDEDAREASOLID", profile, axes, zAxis, StepWriter.Real(IFCDefaultHeight))
                    Dim body As String = w.Add("IFCSHAPEREPRESENTATION", context, StepWriter.Text("Body"), StepWriter.Text("SweptSolid"), StepWriter.List({solid}))
                    shape = w.Add("IFCPRODUCTDEFINITIONSHAPE", "$", "$", StepWriter.List({body}))
                End If

                Dim spacePlacement As String = w.Add("IFCLOCALPLACEMENT", storeyPlacement, axes)
                Dim space As String = w.Add("IFCSPACE", StepWriter.NewGlobalId, owner, StepWriter.Text(room.RKVId), "$", "$", spacePlacement, shape, StepWriter.Text(room.Name), ".ELEMENT.", ".INTERNAL.", "$")
                spaces.Add(space)

                'Themenfelder als Eigenschaften
                Dim node As ISHGraphNode = TryCast(room.AttachedObjects, ISHGraphNode)
                If node IsNot Nothing AndAlso node.Theme.FieldTable.Rows.Count > 0 Then
                    Dim props As New List(Of String)
                    For Each field As DataRow In node.Theme.FieldTable.Rows
                        Dim fieldName As String = field.Item(ISHTheme.ThemeFieldCols.FieldName).ToString
                        Dim value As String = Convert.ToString(node.ThemeFieldValues(fieldName))
                        ' IfcLabel holds at most 255 characters; longer values go as IfcText.
                        Dim nominal As String = If(value.Length <= 255, "IFCLABEL(", "IFCTEXT(") & StepWriter.Text(value) & ")"
                        props.Add(w.Add("IFCPROPERTYSINGLEVALUE", StepWriter.Text(fieldName), "$", nominal, "$"))
                    Next
                    Dim pset As String = w.Add("IFCPROPERTYSET", StepWriter.NewGlobalId, owner, StepWriter.Text("RKVView"), "$", StepWriter.List(props))
                    w.Add("IFCRELDEFINESBYPROPERTIES", StepWriter.NewGlobalId, owner, "$", "$", StepWriter.List({space}), pset)
                End If
            Next
            w.Add("IFCRELAGGREGATES", StepWriter.NewGlobalId, owner, "$", "$", storey, StepWriter.List(spaces))
        Next
        If storeys.Count > 0 Then
            w.Add("IFCRELAGGREGATES", StepWriter.NewGlobalId, owner, "$", "$", building, StepWriter.List(storeys))
        End If

        w.Save(ifcPath, userName)
    End Sub

    ''' <summary>
    ''' Collects the entity instances of an ISO 10303-21 file and writes the file.
    ''' </summary>
    Private Class StepWriter
        Private Const GlobalIdChars As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_$"
        Private ReadOnly m_Lines As New List(Of String)

        ''' <summary>
        ''' Adds an instance, e.g. Add("IFCDIRECTION", "(0.,0.,1.)") gives "#5=IFCDIRECTION((0.,0.,1.));",
        ''' and returns its reference ("#5").
        ''' </summary>
        Public Function Add(ByVal entity As String, ParamArray args As String()) As String
            Dim id As String = "#" & (m_Lines.Count + 1).ToString
            m_Lines.Add(id & "=" & entity & "(" & String.Join(",", args) & ");")
            Return id
        End Function

        ''' <summary>
        ''' Writes header and data section. Every string is escaped, so the file is plain ASCII.
        ''' </summary>
        Public Sub Save(ByVal ifcPath As String, ByVal author As String)
            Using sw As New StreamWriter(ifcPath, False, System.Text.Encoding.ASCII)
                sw.WriteLine("ISO-10303-21;")
                sw.WriteLine("HEADER;")
                sw.WriteLine("FILE_DESCRIPTION((" & Text("ViewDefinition [CoordinationView]") & ")," & Text("2;1") & ");")
                sw.WriteLine("FILE_NAME(" & Text(Path.GetFileName(ifcPath)) & "," & Text(Now.ToString("yyyy-MM-ddTHH:mm:ss")) & ",(" & Text(author) & "),(" & Text("") & ")," & Text("GarlaRen") & "," & Text("RKVView") & "," & Text("") & ");")
                sw.WriteLine("FILE_SCHEMA((" & Text("IFC2X3") & "));")
                sw.WriteLine("ENDSEC;")
                sw.WriteLine("DATA;")
                For Each line As String In m_Lines
                    sw.WriteLine(line)
                Next
                sw.WriteLine("ENDSEC;")
                sw.WriteLine("END-ISO-10303-21;")
            End Using
        End Sub

        ''' <summary>
        ''' A string literal: ' and \ are doubled, characters outside printable ASCII go as
        ''' \X2\ with four hex digits each, e.g. "Büro" gives 'B\X2\00FC\X0\ro'.
        ''' </summary>
        Public Shared Function Text(ByVal value As String) As String
            Dim sb As New System.Text.StringBuilder("'")
            Dim i As Integer = 0
            While i < value.Length
                Dim c As Char = value(i)
                If c = "'"c Then
                    sb.Append("''")
                    i += 1
                ElseIf c = "\"c Then
                    sb.Append("\\")
                    i += 1
                ElseIf AscW(c) >= 32 AndAlso AscW(c) <= 126 Then
                    sb.Append(c)
                    i += 1
                Else
                    ' A run of such characters shares one \X2\ ... \X0\.
                    sb.Append("\X2\")
                    While i < value.Length AndAlso (AscW(value(i)) < 32 OrElse AscW(value(i)) > 126)
                        sb.Append(AscW(value(i)).ToString("X4"))
                        i += 1
                    End While
                    sb.Append("\X0\")
                End If
            End While
            Return sb.Append("'").ToString
        End Function

        ''' <summary>
        ''' A real: always with a decimal point (10 gives "10.", 1E-05 gives "1.E-05").
        ''' </summary>
        Public Shared Function Real(ByVal value As Double) As String
            Dim s As String = value.ToString("R", Globalization.CultureInfo.InvariantCulture)
            If Not s.Contains(".") Then
                s = If(s.Contains("E"), s.Replace("E", ".E"), s & ".")
            End If
            Return s
        End Function

        ''' <summary>
        ''' An aggregate: "(a,b,c)".
        ''' </summary>
        Public Shared Function List(ByVal items As IEnumerable(Of String)) As String
            Return "(" & String.Join(",", items) & ")"
        End Function

        ''' <summary>
        ''' A new IfcGloballyUniqueId: the 128 bits of a GUID in 22 characters of the IFC base-64
        ''' alphabet (the first byte in two characters, then three bytes in four each).
        ''' </summary>
        Public Shared Function NewGlobalId() As String
            Dim hex As String = Guid.NewGuid.ToString("N")
            Dim sb As New System.Text.StringBuilder("'")
            sb.Append(Base64(Convert.ToInt32(hex.Substring(0, 2), 16), 2))
            For i As Integer = 2 To 30 Step 6
                sb.Append(Base64(Convert.ToInt32(hex.Substring(i, 6), 16), 4))
            Next
            Return sb.Append("'").ToString
        End Function

        Private Shared Function Base64(ByVal value As Integer, ByVal digits As Integer) As String
            Dim chars(digits - 1) As Char
            For i As Integer = digits - 1 To 0 Step -1
                chars(i) = GlobalIdChars(value Mod 64)
                value \= 64
            Next
            Return New String(chars)
        End Function
    End Class

    ''' <summary>
    ''' An entity instance read from the file: its type in capitals and its attributes.
    ''' </summary>
    Private Class StepEntity
        Public ReadOnly Type As String
        Public ReadOnly Params As List(Of Object)

        Public Sub New(ByVal type As String, ByVal params As List(Of Object))
            Me.Type = type
            Me.Params = params
        End Sub
    End Class

    ''' <summary>
    ''' A reference to an entity instance (#id).
    ''' </summary>
    Private Class StepRef
        Public ReadOnly Id As Integer

        Public Sub New(ByVal id As Integer)
            Me.Id = id
        End Sub
    End Class

    ''' <summary>
    ''' A typed value such as IFCLABEL('Büro').
    ''' </summary>
    Private Class StepTyped
        Public ReadOnly Type As String
        Public ReadOnly Value As Object

        Public Sub New(ByVal type As String, ByVal value As Object)
            Me.Type = type
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Reads the statements of an ISO 10303-21 file. Attribute values become String (string
    ''' literals, decoded), Double (numbers), StepRef, StepTyped, List(Of Object) (aggregates),
    ''' the enumeration text (".T.") or Nothing ($ and *). Anything else throws an
    ''' InvalidDataException naming the position.
    ''' </summary>
    Private Class StepReader
        Private ReadOnly m_Text As String
        Private m_Pos As Integer

        Private Sub New(ByVal text As String)
            m_Text = text
        End Sub

        ''' <summary>
        ''' Reads the file and returns its entity instances by id; header statements are read
        ''' and passed over.
        ''' </summary>
        Public Shared Function ReadFile(ByVal ifcPath As String) As Dictionary(Of Integer, StepEntity)
            Dim r As New StepReader(File.ReadAllText(ifcPath))
            Dim entities As New Dictionary(Of Integer, StepEntity)
            If r.ReadKeyword() <> "ISO-10303-21" Then r.Fail("ISO-10303-21 erwartet")
            r.Expect(";")
            Do
                r.SkipSpace()
                If r.Peek() = "#"c Then
                    r.m_Pos += 1
                    Dim id As Integer = r.ReadId()
                    r.Expect("=")
                    Dim type As String = r.ReadKeyword()
                    r.SkipSpace()
                    If r.Peek() <> "("c Then r.Fail("( erwartet")
                    entities.Add(id, New StepEntity(type, DirectCast(r.ReadValue(), List(Of Object))))
                Else
                    ' HEADER, DATA, ENDSEC and the header entries
                    Dim keyword As String = r.ReadKeyword()
                    If keyword = "END-ISO-10303-21" Then Return entities
                    r.SkipSpace()
                    If r.Peek() = "("c Then r.ReadValue()
                End If
                r.Expect(";")
            Loop
        End Function

        ''' <summary>
        ''' The text of a property's nominal value: IFCLABEL('x') gives "x", IFCREAL(2.5) gives "2.5".
        ''' </summary>
        Public Shared Function ValueText(ByVal value As Object) As String
            If TypeOf value Is StepTyped Then value = DirectCast(value, StepTyped).Value
            If TypeOf value Is Double Then Return DirectCast(value, Double).ToString(Globalization.CultureInfo.InvariantCulture)
            Return Convert.ToString(value)
        End Function

        Private Sub Fail(ByVal message As String)
            Throw New InvalidDataException(String.Format("IFC-Datei ungültig an Position {0}: {1}", m_Pos, message))
        End Sub

        Private Function Peek() As Char
            If m_Pos >= m_Text.Length Then Fail("unerwartetes Dateiende")
            Return m_Text(m_Pos)
        End Function

        Private Function Follows(ByVal s As String) As Boolean
            Return String.CompareOrdinal(m_Text, m_Pos, s, 0, s.Length) = 0
        End Function

        Private Sub Expect(ByVal s As String)
            SkipSpace()
            If Not Follows(s) Then Fail(s & " erwartet")
            m_Pos += s.Length
        End Sub

        ''' <summary>
        ''' Passes over white space and /* comments */.
        ''' </summary>
        Private Sub SkipSpace()
            Do
                While m_Pos < m_Text.Length AndAlso Char.IsWhiteSpace(m_Text(m_Pos))
                    m_Pos += 1
                End While
                If Not Follows("/*") Then Exit Do
                Dim endPos As Integer = m_Text.IndexOf("*/", m_Pos + 2)
                If endPos < 0 Then Fail("Kommentar ohne Ende")
                m_Pos = endPos + 2
            Loop
        End Sub

        Private Function ReadKeyword() As String
            SkipSpace()
            Dim start As Integer = m_Pos
            While m_Pos < m_Text.Length AndAlso (Char.IsLetterOrDigit(m_Text(m_Pos)) OrElse m_Text(m_Pos) = "_"c OrElse m_Text(m_Pos) = "-"c)
                m_Pos += 1
            End While
            If m_Pos = start Then Fail("Schlüsselwort erwartet")
            Return m_Text.Substring(start, m_Pos - start).ToUpperInvariant
        End Function

        Private Function ReadId() As Integer
            Dim start As Integer = m_Pos
            While m_Pos < m_Text.Length AndAlso Char.IsDigit(m_Text(m_Pos))
                m_Pos += 1
            End While
            If m_Pos = start Then Fail("Nummer erwartet")
            Return Integer.Parse(m_Text.Substring(start, m_Pos - start))
        End Function

        Private Function ReadValue() As Object
            SkipSpace()
            Dim c As Char = Peek()
            If c = "'"c Then
                Return ReadString()
            ElseIf c = "#"c Then
                m_Pos += 1
                Return New StepRef(ReadId())
            ElseIf c = "$"c OrElse c = "*"c Then
                m_Pos += 1
                Return Nothing
            ElseIf c = "("c Then
                m_Pos += 1
                Dim items As New List(Of Object)
                SkipSpace()
                If Peek() = ")"c Then
                    m_Pos += 1
                    Return items
                End If
                Do
                    items.Add(ReadValue())
                    SkipSpace()
                    If Peek() = ")"c Then
                        m_Pos += 1
                        Return items
                    End If
                    Expect(",")
                Loop
            ElseIf c = "."c Then
                Dim endPos As Integer = m_Text.IndexOf("."c, m_Pos + 1)
                If endPos < 0 Then Fail("Aufzählung ohne Ende")
                Dim enumText As String = m_Text.Substring(m_Pos, endPos + 1 - m_Pos)
                m_Pos = endPos + 1
                Return enumText
            ElseIf c = """"c Then
                ' binary: passed on as its hex text
                Dim endPos As Integer = m_Text.IndexOf(""""c, m_Pos + 1)
                If endPos < 0 Then Fail("Binärwert ohne Ende")
                Dim binary As String = m_Text.Substring(m_Pos + 1, endPos - m_Pos - 1)
                m_Pos = endPos + 1
                Return binary
            ElseIf Char.IsLetter(c) Then
                Dim type As String = ReadKeyword()
                Expect("(")
                Dim typed As New StepTyped(type, ReadValue())
                Expect(")")
                Return typed
            ElseIf Char.IsDigit(c) OrElse c = "-"c OrElse c = "+"c Then
                Dim start As Integer = m_Pos
                While m_Pos < m_Text.Length AndAlso (Char.IsDigit(m_Text(m_Pos)) OrElse "+-.Ee".IndexOf(m_Text(m_Pos)) >= 0)
                    m_Pos += 1
                End While
                Dim number As Double
                If Not Double.TryParse(m_Text.Substring(start, m_Pos - start), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then Fail("Zahl erwartet")
                Return number
            End If
            Fail("Wert erwartet")
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads a string literal and decodes '' and the escapes \\, \X2\...\X0\, \X4\...\X0\,
        ''' \X\hh and \S\c; page directives (\P?\) and line breaks inside the literal are dropped.
        ''' </summary>
        Private Function ReadString() As String
            Dim sb As New System.Text.StringBuilder
            m_Pos += 1
            Do
                Dim c As Char = Peek()
                m_Pos += 1
                If c = "'"c Then
                    If m_Pos < m_Text.Length AndAlso m_Text(m_Pos) = "'"c Then
                        sb.Append("'"c)
                        m_Pos += 1
                    Else
                        Return sb.ToString
                    End If
                ElseIf c = "\"c Then
                    If Follows("\") Then
                        sb.Append("\"c)
                        m_Pos += 1
                    ElseIf Follows("X2\") OrElse Follows("X4\") Then
                        ' \X2\ holds UTF-16 units (four digits), \X4\ code points (eight digits).
                        Dim wide As Boolean = Follows("X4\")
                        m_Pos += 3
                        While Not Follows("\X0\")
                            If wide Then
                                sb.Append(Char.ConvertFromUtf32(Convert.ToInt32(ReadHex(8), 16)))
                            Else
                                sb.Append(ChrW(Convert.ToInt32(ReadHex(4), 16)))
                            End If
                        End While
                        m_Pos += 4
                    ElseIf Follows("X\") Then
                        m_Pos += 2
                        sb.Append(ChrW(Convert.ToInt32(ReadHex(2), 16)))
                    ElseIf Follows("S\") Then
                        m_Pos += 2
                        sb.Append(ChrW(AscW(Peek()) + 128))
                        m_Pos += 1
                    ElseIf Follows("P") AndAlso m_Pos + 2 < m_Text.Length AndAlso m_Text(m_Pos + 2) = "\"c Then
                        m_Pos += 3
                    Else
                        Fail("unbekannte Zeichenfolge \")
                    End If
                ElseIf c <> vbCr AndAlso c <> vbLf Then
                    sb.Append(c)
                End If
            Loop
        End Function

        Private Function ReadHex(ByVal digits As Integer) As String
            If m_Pos + digits > m_Text.Length Then Fail("unerwartetes Dateiende")
            Dim hex As String = m_Text.Substring(m_Pos, digits)
            If Not System.Text.RegularExpressions.Regex.IsMatch(hex, "^[0-9A-Fa-f]+$") Then Fail("Hexziffern erwartet")
            m_Pos += digits
            Return hex
        End Function
    End Class

End Class
