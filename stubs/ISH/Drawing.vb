' Stand-in for the host framework's project, drawing and property model (ISH.XMLStructure and
' ISH.ISH2DEngine), which is not to be had. A drawing is a plain XML file:
'   <Drawing><Element RKVId=".." GewerkID="49" Name=".." AcadHandle="..">
'       <Point X="0" Y="0"/>...  <Value Name="Nutzung">Büro</Value>...  </Element></Drawing>
' Each element's values are its theme field values (category "Themenfelder").
Imports System.ComponentModel
Imports System.Xml.Linq
Imports ISH.ISHCollections
Imports ISH.ISHGeometrics
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.XMLStructure

Namespace ISH.XMLStructure

    ''' <summary>The open project: its default data source comes from the setting RKVView.Database.ConnectionString.</summary>
    Public Class XMLProject
        Private Shared m_Active As XMLProject
        Public Property DefaultDataSource As ISHDataSource

        Public Shared Property ActiveProject As XMLProject
            Get
                If m_Active Is Nothing Then
                    m_Active = New XMLProject With {.DefaultDataSource = New ISHDataSource(PropertyService.Get("RKVView.Database.ConnectionString", ""))}
                End If
                Return m_Active
            End Get
            Set(value As XMLProject)
                m_Active = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A property bag that the property grid shows: each cISHProperty has a value, category,
    ''' editor and converter.
    ''' </summary>
    Public Class ISHTypeDescriptor
        Inherits CustomTypeDescriptor

        Private ReadOnly m_Properties As New List(Of cISHProperty)
        Private ReadOnly m_Values As New Dictionary(Of String, Object)
        Public Property Site As ISite

        ''' <summary>The categories of the properties, in order of first appearance.</summary>
        Public ReadOnly Property Categories As List(Of String)
            Get
                Return m_Properties.Select(Function(p) p.Category).Distinct.ToList
            End Get
        End Property

        Default Public Property Item(ByVal name As String) As Object
            Get
                Return If(m_Values.ContainsKey(name), m_Values(name), Nothing)
            End Get
            Set(value As Object)
                m_Values(name) = value
            End Set
        End Property

        Public Function AddProperty(ByVal name As String, ByVal displayName As String, ByVal type As Type, ByVal description As String, ByVal value As Object, ByVal category As String,
                                    Optional ByVal editor As Object = Nothing, Optional ByVal converter As TypeConverter = Nothing, Optional ByVal browsable As Boolean = False, Optional ByVal [readOnly] As Boolean = False,
                                    Optional ByVal callerClass As Object = Nothing) As cISHProperty
            Dim p As New cISHProperty(name, displayName, type, description, category, editor, converter, [readOnly], callerClass)
            m_Properties.RemoveAll(Function(x) x.Name = name)
            m_Properties.Add(p)
            m_Values(name) = value
            Return p
        End Function

        Public Sub RemoveProperty(ByVal name As String)
            m_Properties.RemoveAll(Function(x) x.Name = name)
            m_Values.Remove(name)
        End Sub

        Public Function GetProperty(ByVal name As String) As cISHProperty
            Return m_Properties.FirstOrDefault(Function(p) p.Name = name)
        End Function

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return New PropertyDescriptorCollection(m_Properties.ToArray)
        End Function

        Public Overrides Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection
            Return GetProperties()
        End Function

        Public Overrides Function GetPropertyOwner(pd As PropertyDescriptor) As Object
            Return Me
        End Function

        ''' <summary>One property of the bag.</summary>
        Public Class cISHProperty
            Inherits PropertyDescriptor

            Private ReadOnly m_Type As Type
            Private ReadOnly m_DisplayName As String
            Private ReadOnly m_Description As String
            Private ReadOnly m_Category As String
            Private ReadOnly m_ReadOnly As Boolean
            Private ReadOnly m_Converter As TypeConverter

            Public Property Editor As Object
            Public Property ISHTypeConverter As TypeConverter
            Public Property CallerClass As Object
            Public ReadOnly Property PropertyValueUIItems As New List(Of System.Drawing.Design.PropertyValueUIItem)

            Public Sub New(ByVal name As String, ByVal displayName As String, ByVal type As Type, ByVal description As String, ByVal category As String, ByVal editor As Object, ByVal converter As TypeConverter, ByVal [readOnly] As Boolean, ByVal callerClass As Object)
                MyBase.New(name, Nothing)
                m_Type = If(type, GetType(String))
                m_DisplayName = If(String.IsNullOrEmpty(displayName), name, displayName)
                m_Description = description
                m_Category = category
                Me.Editor = editor
                m_Converter = converter
                m_ReadOnly = [readOnly]
                Me.CallerClass = callerClass
            End Sub

            Public Overrides ReadOnly Property DisplayName As String
                Get
                    Return m_DisplayName
                End Get
            End Property
            Public Overrides ReadOnly Property Description As String
                Get
                    Return m_Description
                End Get
            End Property
            Public Overrides ReadOnly Property Category As String
                Get
                    Return m_Category
                End Get
            End Property
            Public Overrides ReadOnly Property Converter As TypeConverter
                Get
                    Return If(m_Converter, MyBase.Converter)
                End Get
            End Property
            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return GetType(ISHTypeDescriptor)
                End Get
            End Property
            Public Overrides ReadOnly Property IsReadOnly As Boolean
                Get
                    Return m_ReadOnly
                End Get
            End Property
            Public Overrides ReadOnly Property PropertyType As Type
                Get
                    Return m_Type
                End Get
            End Property
            Public Overrides Function GetEditor(editorBaseType As Type) As Object
                If Editor IsNot Nothing AndAlso editorBaseType.IsInstanceOfType(Editor) Then Return Editor
                Return MyBase.GetEditor(editorBaseType)
            End Function
            Public Overrides Function CanResetValue(component As Object) As Boolean
                Return False
            End Function
            Public Overrides Function GetValue(component As Object) As Object
                Return DirectCast(component, ISHTypeDescriptor)(Name)
            End Function
            Public Overrides Sub ResetValue(component As Object)
            End Sub
            Public Overrides Sub SetValue(component As Object, value As Object)
                DirectCast(component, ISHTypeDescriptor)(Name) = value
                OnValueChanged(component, EventArgs.Empty)
            End Sub
            Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
                Return False
            End Function
        End Class
    End Class

End Namespace

Namespace ISH.XMLStructure.XMLDocument

    ''' <summary>An open drawing file.</summary>
    Public Class XMLDoc
        Public Shared Property CurrentXMLDoc As XMLDoc

        Public Property XMLPath As String
        Public Property GraphDoc As ISHGDocument

        ''' <summary>Reads a drawing file.</summary>
        Public Shared Function Load(ByVal path As String) As XMLDoc
            Dim doc As New XMLDoc With {.XMLPath = path, .GraphDoc = New ISHGDocument}
            Dim x As XDocument = XDocument.Load(path)
            For Each e As XElement In x.Root.Elements("Element")
                Dim b As New ISHGBase With {
                    .RKVId = CStr(e.Attribute("RKVId")),
                    .GewerkID = CInt(If(CStr(e.Attribute("GewerkID")), "0")),
                    .Name = If(CStr(e.Attribute("Name")), ""),
                    .AcadHandle = If(CStr(e.Attribute("AcadHandle")), "")}
                For Each p As XElement In e.Elements("Point")
                    b.Points.Add(New ISHPoint(Double.Parse(CStr(p.Attribute("X")), Globalization.CultureInfo.InvariantCulture), Double.Parse(CStr(p.Attribute("Y")), Globalization.CultureInfo.InvariantCulture)))
                Next
                Dim node As New ISHGraphNode(b)
                For Each v As XElement In e.Elements("Value")
                    node.SetThemeValue(CStr(v.Attribute("Name")), v.Value)
                Next
                b.AttachedObjects = node
                doc.GraphDoc.Elements.Add(b)
            Next
            Return doc
        End Function

        ''' <summary>Writes the elements with their theme values (and no other values) back to the file.</summary>
        Public Sub Save()
            Dim root As New XElement("Drawing")
            For Each b As ISHGBase In GraphDoc.Elements
                Dim e As New XElement("Element", New XAttribute("RKVId", If(b.RKVId, "")), New XAttribute("GewerkID", b.GewerkID), New XAttribute("Name", b.Name), New XAttribute("AcadHandle", b.AcadHandle))
                For Each p As ISHPoint In b.Points
                    e.Add(New XElement("Point", New XAttribute("X", p.X.ToString(Globalization.CultureInfo.InvariantCulture)), New XAttribute("Y", p.Y.ToString(Globalization.CultureInfo.InvariantCulture))))
                Next
                Dim node As ISHGraphNode = TryCast(b.AttachedObjects, ISHGraphNode)
                If node IsNot Nothing Then
                    For Each pd As ISHTypeDescriptor.cISHProperty In node.ThemeFieldValues.GetProperties
                        ' the values published for the element (the host shows them beside its theme values) stay out of the file
                        If pd.Category <> ISHGraphNode.ThemeCategory Then Continue For
                        e.Add(New XElement("Value", New XAttribute("Name", pd.Name), Convert.ToString(node.ThemeFieldValues(pd.Name))))
                    Next
                End If
                root.Add(e)
            Next
            Call New XDocument(root).Save(XMLPath)
        End Sub
    End Class

End Namespace

Namespace ISH.ISH2DEngine.ISHGraphObjects

    ''' <summary>A drawing element.</summary>
    Public Class ISHGBase
        Public Property RKVId As String = ""
        Public Property GewerkID As Integer
        Public Property Name As String = ""
        Public Property AcadHandle As String = ""
        Public ReadOnly Property Points As New List(Of ISHPoint)
        Public Property AttachedObjects As Object

        Public Overrides Function ToString() As String
            Return String.Format("{0} {1}", RKVId, Name)
        End Function
    End Class

    ''' <summary>The theme data of an element: its theme field values and the theme's field table.</summary>
    Public Class ISHGraphNode
        Public Const ThemeCategory As String = "Themenfelder"
        Public ReadOnly Property BaseElement As ISHGBase
        Public ReadOnly Property ThemeFieldValues As New ISHTypeDescriptor
        Public ReadOnly Property Theme As New ISHTheme

        Public Sub New(ByVal baseElement As ISHGBase)
            Me.BaseElement = baseElement
        End Sub

        Public Sub SetThemeValue(ByVal name As String, ByVal value As String)
            ThemeFieldValues.AddProperty(name, name, GetType(String), "", value, ThemeCategory, Nothing, Nothing, False, False, Me)
            If Theme.FieldTable.Select("FieldName = '" & name.Replace("'", "''") & "'").Length = 0 Then
                Theme.FieldTable.Rows.Add(name, "Zeichenfolge")
            End If
        End Sub
    End Class

    ''' <summary>A theme: its field table lists each field's name and type.</summary>
    Public Class ISHTheme
        Public Enum ThemeFieldCols
            FieldName = 0
            Type = 1
        End Enum

        Public ReadOnly Property FieldTable As New DataTable("Fields")

        Public Sub New()
            FieldTable.Columns.Add("FieldName", GetType(String))
            FieldTable.Columns.Add("Type", GetType(String))
        End Sub
    End Class

End Namespace

Namespace ISH.ISH2DEngine.ISHDocuments

    ''' <summary>The graphic side of a drawing: its elements and the selection.</summary>
    Public Class ISHGDocument
        Public Enum SelectionModeEnum
            [Select]
            Deselect
        End Enum

        Public Event SelectionChanged As EventHandler

        Public ReadOnly Property Elements As New ISHHashArrayList
        Public ReadOnly Property SelectedObjects As New ISHHashArrayList
        Public Property SelectionMode As SelectionModeEnum = SelectionModeEnum.Select
        Public Property SnapMode As Integer

        ''' <summary>Selects the given elements in place of the current selection.</summary>
        Public Sub SelectObjects(ByVal elements As IEnumerable(Of ISHGBase))
            SelectedObjects.Clear()
            SelectedObjects.AddRange(elements.ToList)
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub DeselectObjects()
            SelectedObjects.Clear()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
