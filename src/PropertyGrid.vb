' Shows the current drawing's selection in an embedded ISHPropertyGrid and chooses what to
' display. With nothing selected it shows the document. With one object it shows the object handed
' in through SelectedObject. With several it shows a merged descriptor of the properties all of
' them share, or the first object's attached object if they share none. Edits are written back to
' every selected graph node's theme field values and published once through the "BaseObjectData"
' provider. Expanded categories are remembered by label across reselections, and shared fields let
' one instance be swapped into a registered host window once.
Imports ISH.Classes
Imports ISH.PlugInLib
Imports ISH.UIEditors
Imports ISH.TypeConverters
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.XMLStructure.Enums
Imports System.ComponentModel
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISH2DEngine
Imports System.Drawing.Design
Imports System.Reflection
Imports ISH.ISHCollections
Imports ISH.ISH2DEngine.Commands
Imports ISH.PlugInLib.Commands
Imports ISH.PlugInLib.Classes
Imports ISH.Commands
Imports ISH.PlugInLib.Infrastructure
Imports ISH.Enums
Imports ISH.LogHandler
Imports ISH.Models
Imports ISH.Classes.ISHPropertyGrid
Imports ISH.ISH_Theming

Public Class PropertyGrid
    Inherits UserControl
    Implements ISH.PlugInLib.IPropertyGrid


    ''' <summary>
    ''' Holds the labels of top-level categories the user left expanded, with the label as both key
    ''' and value, so two categories with the same label share one state.
    ''' </summary>
    Private m_UserExpendedElements As New Dictionary(Of String, String)
    Private pDropEvent As Boolean
    Private m_PropGrid As New ISH.ISHPropertyGrid("Eigenschaften")
    Private m_SelectedObject As Object
    ''' <summary>
    ''' Stays true until the first descriptor is shown after construction or DrawingChanged; while
    ''' it is true, theme categories are added to the expanded set.
    ''' </summary>
    Private m_FirstSelectedObject As Boolean = True

    ''' <summary>
    ''' These are shared by all instances: RegisterNewPropertyGrid fills the window and toolstrip,
    ''' and ApplyNewPropertyGrid reads them; the flag makes applying happen at most once.
    ''' </summary>
    Private Shared m_PropertyGridMainWindow As Control
    Private Shared m_PropertyGridToolStrip As ToolStrip
    Private Shared m_PropertyGridApplied As Boolean

    ''' <summary>
    ''' Takes a snapshot of the expansion state before a new object replaces the grid items. Each
    ''' label is removed first and re-added only if expanded, so a collapsed category drops out.
    ''' Labels of categories not shown now stay stored and reopen when they come back. Errors are
    ''' ignored.
    ''' </summary>
    Private Sub GetLastExpandedGridItems()
        Try
            If m_PropGrid.PropertyGrid.RootGridEntry IsNot Nothing Then
                For Each o As GridItem In m_PropGrid.PropertyGrid.RootGridEntry.Children
                    If m_UserExpendedElements.ContainsKey(o.Label) Then
                        m_UserExpendedElements.Remove(o.Label)
                    End If
                    If o.Expanded Then
                        m_UserExpendedElements.Add(o.Label, o.Label)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ExpandLastExpandedGridItems(ByVal value As ISHTypeDescriptor)
        Try
            ' Restoring only runs for descriptors that have a "Themenfelder" category; the
            ' first-selection flag is still cleared below in every non-failing case.
            If m_PropGrid.PropertyGrid.RootGridEntry IsNot Nothing AndAlso value.Categories.Contains("Themenfelder") Then
                For Each o As GridItem In m_PropGrid.PropertyGrid.RootGridEntry.Children
                    If m_FirstSelectedObject Then
                        ' On the first selection, labels containing "themen" or starting with
                        ' "thema" are forced open, compared in lower case; for example
                        ' "Themenfelder" matches "*themen*".
                        If o.Label.ToLower Like "*themen*" OrElse o.Label.ToLower Like "thema*" Then
                            If Not m_UserExpendedElements.ContainsKey(o.Label) Then
                                m_UserExpendedElements.Add(o.Label, o.Label)
                            End If
                        End If
                    End If
                    ' Every top-level item is set explicitly, so a category missing from the set
                    ' is collapsed even if the grid opened it by default.
                    If m_UserExpendedElements.ContainsKey(o.Label) Then
                        o.Expanded = True
                    Else
                        o.Expanded = False
                    End If
                Next
            End If
            m_FirstSelectedObject = False
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>Ruft das aktuell ausgewählte Objekt ab oder legt dieses fest</summary>
    ''' <value>Das ausgewählte Objekt</value>
    ''' <returns>Das ausgewählte Objekt</returns>
    ''' <remarks>Wird meist zur Übergabe der selektierten Objekt aus einem Grid an das aktuell aktive verwendet</remarks>
    Public Property SelectedObject Implements ISH.PlugInLib.IPropertyGrid.SelectedObject
        Get
            ' Returns what the inner grid currently shows, which may be the document, a merged
            ' descriptor or the stored object rather than the value last assigned.
            Return m_PropGrid.SelectedObject
        End Get
        Set(ByVal value As Object)
            ' The stored value is used only when exactly one graph object is selected;
            ' SelectObject decides what is displayed.
            m_SelectedObject = value
            SelectObject()
        End Set
    End Property


    ''' <summary>Ruft die aktuell ausgewählten Objekte ab oder legt diese fest</summary>
    ''' <value>Die ausgewählten Objekte</value>
    ''' <returns>Die ausgewählten Objekte</returns>
    Public Property SelectedObjects() As Object() Implements IPropertyGrid.SelectedObjects
        Get
            Return m_PropGrid.PropertyGrid.SelectedObjects
        End Get
        Set(ByVal value As Object())
            ' The passed array is not stored; the grid is rebuilt from the drawing's current
            ' selection.
            SelectObject()
        End Set
    End Property

    Public Property SelectedBaseElement() As Object Implements IPropertyGrid.SelectedBaseElement
        Get
            Return Nothing
        End Get
        Set(value As Object)
            ' Writes straight to the inner grid and bypasses SelectObject, so there is no merging,
            ' no state icons and no expansion restore.
            m_PropGrid.SelectedObject = value
        End Set
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        HelpProvider1.HelpNamespace = PlugInManager.OnlineHelpURL & "Eigenschaften/Eigenschaften"
        ' Properties typed MultiSelectValue are edited with MultiSelectEditor.
        Dim ed As New Microsoft.Windows.Controls.PropertyGrid.EditorDefinition
        ed.EditorType = GetType(MultiSelectEditor)
        ed.TargetType = GetType(MultiSelectValue)
        m_PropGrid.EditorDefinitions.Add(ed)
        m_PropGrid.Dock = DockStyle.Fill
        ' Lets the inner grid request a full rebuild from the current selection.
        m_PropGrid.RefreshProperties = AddressOf SelectObject
        Controls.Add(m_PropGrid)
        SetPropertyGridDesignerProperties()
        AddHandler m_PropGrid.PropertyValueChanged, AddressOf m_PropGrid_PropertyValueChanged
    End Sub

    ''' <summary>
    ''' Applies fixed layout values to the description area and the toolbar, then applies the theme
    ''' colours.
    ''' </summary>
    Sub SetPropertyGridDesignerProperties()
        With m_PropGrid
            .PropertyGrid.DocCommentDescription.AutoEllipsis = True
            .PropertyGrid.DocCommentDescription.Cursor = System.Windows.Forms.Cursors.Default
            .PropertyGrid.DocCommentDescription.Location = New System.Drawing.Point(3, 18)
            .PropertyGrid.DocCommentDescription.Name = ""
            .PropertyGrid.DocCommentDescription.Size = New System.Drawing.Size(314, 37)
            .PropertyGrid.DocCommentDescription.TabIndex = 1
            .PropertyGrid.DocCommentDescription.UseCompatibleTextRendering = True
            .PropertyGrid.DocCommentImage = Nothing
            .PropertyGrid.DocCommentTitle.Cursor = System.Windows.Forms.Cursors.Default
            .PropertyGrid.DocCommentTitle.Location = New System.Drawing.Point(3, 3)
            .PropertyGrid.DocCommentTitle.Name = ""
            .PropertyGrid.DocCommentTitle.Size = New System.Drawing.Size(314, 15)
            .PropertyGrid.DocCommentTitle.TabIndex = 0
            .PropertyGrid.DocCommentTitle.UseCompatibleTextRendering = True
            .PropertyGrid.DocCommentTitle.UseMnemonic = False
            .PropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
            .PropertyGrid.Location = New System.Drawing.Point(0, 0)
            .PropertyGrid.PropertySort = System.Windows.Forms.PropertySort.Categorized
            .PropertyGrid.Size = New System.Drawing.Size(320, 505)
            .PropertyGrid.TabIndex = 5
            .PropertyGrid.ToolStrip.CanOverflow = True
            .PropertyGrid.UseCompatibleTextRendering = True
            .PropertyGrid.DrawFlatToolbar = True

        End With

        SetPropertyGridDesignerPropertiesJessica()
    End Sub


    Sub SetPropertyGridDesignerPropertiesJessica()
        ' The dark colour is used for the grid, its lines and its toolbar; the light colour for
        ' the value, help and description areas; the theme text colour for all text, with the
        ' title in a bold copy of the theme font.
        Dim bc1 As Color = Theming.CurrentTheme.BackColorDark
        Dim fc1 As Color = Theming.CurrentTheme.TextColor
        Dim bc2 As Color = Theming.CurrentTheme.BackColorLight
        Dim fo1 As Font = Theming.CurrentTheme.DefaultFont

        With m_PropGrid
            .PropertyGrid.BackColor = bc1
            .PropertyGrid.CategoryForeColor = fc1
            .PropertyGrid.LineColor = bc1
            .PropertyGrid.Font = fo1

            .PropertyGrid.ViewBackColor = bc2
            .PropertyGrid.ViewBorderColor = bc2
            .PropertyGrid.ViewForeColor = fc1

            .PropertyGrid.ToolStrip.BackColor = bc1
            .PropertyGrid.ToolStrip.Font = fo1

            .PropertyGrid.HelpBackColor = bc2
            .PropertyGrid.HelpForeColor = fc1
            .PropertyGrid.HelpBorderColor = bc2

            .PropertyGrid.DocCommentTitle.BackColor = bc2
            .PropertyGrid.DocCommentTitle.ForeColor = fc1
            .PropertyGrid.DocCommentTitle.Font = New Font(fo1, FontStyle.Bold)

            .PropertyGrid.DocCommentDescription.BackColor = bc2
            .PropertyGrid.DocCommentDescription.ForeColor = fc1
            .PropertyGrid.DocCommentDescription.Font = fo1
        End With
    End Sub

    Private Sub AddSelItem2DropDown()
    End Sub

    Private Sub tsbSelectMode_Click(ByVal sender As Object, ByVal e As EventArgs)
        If XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing Then
            ' Toggles between Select and Deselect; any mode other than Deselect becomes Deselect.
            If XMLDoc.CurrentXMLDoc.GraphDoc.SelectionMode = ISHGDocument.SelectionModeEnum.Deselect Then
                XMLDoc.CurrentXMLDoc.GraphDoc.SelectionMode = ISHGDocument.SelectionModeEnum.Select
            Else
                XMLDoc.CurrentXMLDoc.GraphDoc.SelectionMode = ISHGDocument.SelectionModeEnum.Deselect
            End If
        End If
    End Sub

    Private Sub setSelectButtonState()
    End Sub

    Private Sub tsbDeselectAll_Click(ByVal sender As Object, ByVal e As EventArgs)
        If XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing Then
            XMLDoc.CurrentXMLDoc.GraphDoc.DeselectObjects()
        End If
    End Sub

    Private Sub tsbSwitchGraphEditMode_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub tsbObjectSnap_Click(ByVal sender As Object, ByVal e As EventArgs)
        If XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing Then
            ' The dialog starts from the current snap mode, and its result is written back only on
            ' OK; the form is disposed explicitly because a form shown with ShowDialog is not
            ' disposed on close.
            Dim fmSnapP As New FSnapPointMode(XMLDoc.CurrentXMLDoc.GraphDoc)
            fmSnapP.SnapMode = XMLDoc.CurrentXMLDoc.GraphDoc.SnapMode
            If fmSnapP.ShowDialog() = DialogResult.OK Then
                XMLDoc.CurrentXMLDoc.GraphDoc.SnapMode = fmSnapP.SnapMode
            End If
            fmSnapP.Dispose()
        End If
    End Sub

    ''' <summary>Wird beim Aktivieren einer Zeichnung aufgerufen</summary>
    ''' <remarks>Einfach nur an diese Methode anpassen und die Funktionen in diese packen</remarks>
    Sub DrawingChanged2()
        ' Any error while updating the button state is ignored.
        Try
            If XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing Then
                setSelectButtonState()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub tsbHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        PlugInManager.ShowHelp(Me, "ms-its:hilfesystem.chm::/eigenschaften.chm::/eigenschaften.htm#EigenschaftenUeberschrift")
    End Sub

    Private Sub PropertyDoc_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        m_PropGrid.PropertyGrid.UseCompatibleTextRendering = True
        m_PropGrid.PropertyGrid.UseCompatibleTextRendering = False

        ' Needs a parent form at load time; afterwards the grid is filled from the current
        ' selection for its first display.
        Me.ParentForm.Icon = System.Drawing.Icon.FromHandle(My.Resources.PlugInIcon.GetHicon)
        SelectObject()

    End Sub

    ''' <summary>Wird nach Ändern eines Attributwertes aufgerufen</summary>
    Private Sub m_PropGrid_PropertyValueChanged(sender As Object, e As ISH.ISHPropertyGrid.ISHPropertyValueChangedEventArgs)
        Try
            If PlugInManager.Instance.ElementsDataProviders.ContainsKey("BaseObjectData") Then
                Dim dataProvider As IElementsDataProvider = PlugInManager.Instance.ElementsDataProviders("BaseObjectData")
                ' An edit is written to every selected object's descriptor and then published
                ' once. Each object must carry a ISHGraphNode. If one does not, the cast
                ' throws and is logged, nothing is published, and the objects already handled keep
                ' the new value.
                If TypeOf SelectedObject Is ISHTypeDescriptor AndAlso XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count >= 1 Then
                    Dim Objects As New List(Of ISHGBase)
                    For Each ObjectBase As ISHGBase In XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects
                        ' The edited property is looked up by name on each node's own descriptor,
                        ' so every node gets the new value, not only the one displayed.
                        Dim TypeDescriptor As ISHTypeDescriptor = DirectCast(ObjectBase.AttachedObjects, ISHGraphNode).ThemeFieldValues
                        TypeDescriptor.GetProperty(e.PropertyName).SetValue(TypeDescriptor, e.NewValue)
                        Objects.Add(ObjectBase)
                    Next
                    ' Publishes once, with the whole list of changed objects.
                    dataProvider.PublishData(Objects)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the grid shows no failure.
            ISH.LogHandler.LogError(GetType(WPFPropertyDoc), ex.ToString, ex)
        End Try
    End Sub


    Private Sub SelectObject()
        ' With no current document, selectedObj stays Nothing and the grid is cleared.
        Dim selectedObj As Object = Nothing
        If XMLDoc.CurrentXMLDoc IsNot Nothing Then
            If XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count >= 1 Then
                ' SingleSelect stays 0 when no object was handed in, so even one selected object
                ' then takes the merge path: GetCommonProperties returns all its properties and
                ' each merged value holds one entry.
                Dim SingleSelect As Integer
                If m_SelectedObject IsNot Nothing Then
                    SingleSelect = XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count
                End If
                Select Case SingleSelect
                    Case 1
                        selectedObj = m_SelectedObject
                    Case Else
                        Dim Properties As Dictionary(Of String, ISHTypeDescriptor.cISHProperty) = Me.GetCommonProperties(XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
                        ' Without shared properties the first object's attached object is shown as
                        ' it is.
                        If Properties.Count = 0 Then ' kein gemeinsames Attribut
                            selectedObj = XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0).AttachedObjects
                        Else
                            selectedObj = Me.CreateMultiSelectTypeDescriptor(XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects, Properties)
                        End If
                End Select
            Else
                ' With an empty selection the document itself is shown.
                selectedObj = XMLDoc.CurrentXMLDoc
            End If
        End If
        ' Must run before the assignment below, which replaces the grid items whose expansion is
        ' being read.
        GetLastExpandedGridItems()
        m_PropGrid.SelectedObject = selectedObj
        ' State icons and expansion restore apply only to descriptors.
        If TypeOf selectedObj Is ISHTypeDescriptor Then
            AddPropertyStateImage(selectedObj)
            ExpandLastExpandedGridItems(selectedObj)
        End If
    End Sub

    ''' <summary>Ermittelt aus einer Liste von Objekten alle Attribute, die bei ALLEN Objekten verfügbar sind.</summary>
    ''' <param name="Objects">Liste mit ausgewählten Objekten</param>
    ''' <returns>Gemeinsame Attribute der ausgewählten Objekte</returns>
    Private Function GetCommonProperties(ByVal Objects As ISHHashArrayList) As Dictionary(Of String, ISHTypeDescriptor.cISHProperty)
        ' Counts, per property name, how many objects carry it and keeps the first cISHProperty
        ' seen for that name.
        Dim PropertyCount As New Dictionary(Of String, Integer)
        Dim Props As New Dictionary(Of String, ISHTypeDescriptor.cISHProperty)

        For Each ObjectBase As ISHGBase In Objects
            If TypeOf ObjectBase.AttachedObjects Is ISHGraphNode Then
                Dim typeDescriptor As ISHTypeDescriptor = DirectCast(ObjectBase.AttachedObjects, ISHGraphNode).ThemeFieldValues
                If typeDescriptor IsNot Nothing Then
                    For Each PropertyRoot As ISHTypeDescriptor.cISHProperty In typeDescriptor.GetProperties()

                        If PropertyCount.ContainsKey(PropertyRoot.Name) Then
                            PropertyCount(PropertyRoot.Name) += 1
                        Else
                            PropertyCount.Add(PropertyRoot.Name, 1)
                            Props.Add(PropertyRoot.Name, PropertyRoot)
                        End If
                    Next
                End If
            End If
        Next
        Dim CommonProperties As New Dictionary(Of String, ISHTypeDescriptor.cISHProperty)
        For Each PropertyName As String In PropertyCount.Keys
            ' Compares against all objects, including ones without a graph node or descriptor, so
            ' a single such object empties the result. With three objects, a name seen three times
            ' is kept and one seen twice is dropped.
            If PropertyCount.Item(PropertyName) = Objects.Count Then
                CommonProperties.Add(PropertyName, Props(PropertyName))
            End If
        Next
        Return CommonProperties
    End Function

    ''' <summary>Erstellt einen TypeDescriptor mit allen Attributen der übergebenen Objekte. Als Wert kann dabei allerdings
    ''' immer nur eine Zeichenkette angezeigt werden, die die Inhalte ALLER Objekte enthält</summary>
    ''' <param name="Objects">Liste mit ausgewählten Objekten</param>
    ''' <param name="Properties">Dictionary mit gemeinsamen Attributen der übergebenen Objekte</param>
    ''' <returns>TypeDescriptor mit Attributen und deren Multiselect-Inhalte als Wert</returns>
    Private Function CreateMultiSelectTypeDescriptor(ByVal Objects As ISHHashArrayList, ByVal Properties As Dictionary(Of String, ISHTypeDescriptor.cISHProperty)) As ISHTypeDescriptor
        Dim TypeDescriptor As New ISHTypeDescriptor
        ' Requires every selected object to carry an ISHGraphNode; otherwise the cast throws out
        ' of SelectObject.
        Dim TDs As List(Of ISHTypeDescriptor) = (From Base As ISHGBase In Objects Select DirectCast(Base.AttachedObjects, ISHGraphNode).ThemeFieldValues).ToList
        ' Pairs every common property with every descriptor and reads that descriptor's value by
        ' name; two properties on two objects give four entries.
        Dim batchedProps = From Prop As ISHTypeDescriptor.cISHProperty In Properties.Values
                                     From TFV As ISHTypeDescriptor In TDs
                                     Select New With {.Prop = Prop, .Value = TFV(Prop.Name)}
        ' Groups the entries by property name, so each name gets one sorted MultiSelectValue
        ' holding all objects' values.
        Dim groupedPropVal = From entry In batchedProps Group By PropertyName = entry.Prop.Name Into Group
        Dim groupedValues = From e In groupedPropVal Select PropertyName = e.PropertyName, Value = ConcatValues(e.Group)
        Dim FieldTable As DataTable = Nothing
        For Each e In groupedValues
            Dim ChosenProperty As ISHTypeDescriptor.cISHProperty = Properties(e.PropertyName)
            ' The field table comes from the theme of the first property's owner and is used for
            ' all properties.
            If FieldTable Is Nothing Then FieldTable = DirectCast(ChosenProperty.CallerClass, ISHGraphNode).Theme.FieldTable
            Dim editor As Object = ChosenProperty.Editor
            Dim converter As TypeConverter = ChosenProperty.Converter
            Dim [readonly] As Boolean = True
            Dim hasDefinedEditor As Boolean = Not ChosenProperty.Editor Is Nothing
            Dim hasISHConverter As Boolean = Not ChosenProperty.ISHTypeConverter Is Nothing

            ' With markup active, a field found exactly once whose type is "Zeichenfolge" or
            ' "Datenbankfeld" becomes editable, and one of any other type stays read-only; a
            ' missing or duplicate field falls back to the property's own flag.
            If m_PropGrid.IsMarkupActive Then
                ' Single quotes are doubled for the DataTable filter syntax, so O'Name becomes
                ' 'O''Name'.
                Dim SearchedRows() As DataRow = (FieldTable.Select("FieldName = '" & ChosenProperty.Name.Replace("'", "''") & "'"))
                If SearchedRows IsNot Nothing AndAlso SearchedRows.Length = 1 Then
                    If SearchedRows(0).Item(ISHTheme.ThemeFieldCols.Type).ToString = "Zeichenfolge" OrElse SearchedRows(0).Item(ISHTheme.ThemeFieldCols.Type).ToString = "Datenbankfeld" Then
                        [readonly] = False
                    End If
                Else
                    [readonly] = ChosenProperty.IsReadOnly
                End If
            Else
                [readonly] = ChosenProperty.IsReadOnly
            End If

            ' Only properties without their own editor or ISH converter, and with more than one
            ' value, get a converter offering those values as choices.
            If Not hasISHConverter AndAlso Not hasDefinedEditor AndAlso e.Value.Count > 1 Then
                converter = GetTypeConverter(e.Value)
            End If

            ' Every property is added as String with the merged value's text, keeping the original
            ' editor and converter unless replaced above.
            TypeDescriptor.AddProperty(ChosenProperty.Name, ChosenProperty.DisplayName, GetType(String), _
                                                                ChosenProperty.Description, e.Value.ToString, _
                                                                ChosenProperty.Category, editor, converter, False, [readonly])
        Next

        Return TypeDescriptor
    End Function

    Private Function GetMultiSelectEditor(ByVal Value As MultiSelectValue) As MultiSelectEditorClass
        ' Builds an editor listing each collected value.
        Return New MultiSelectEditorClass With {.AllValues = Value.ToStringArray}
    End Function

    Private Function GetTypeConverter(ByVal Value As MultiSelectValue) As ISH.TypeConverters.StringSepSelectConverter
        ' The converter receives the values joined with ";" as its standard values.
        Return New StringSepSelectConverter With {.StdValues = Join(Value.ToStringArray, ";")}
    End Function

    ''' <summary>
    ''' The group is untyped, so Entry.Value is resolved by late binding. Sorting makes the result
    ''' independent of selection order.
    ''' </summary>
    Private Function ConcatValues(ByVal Group) As MultiSelectValue
        Dim MSV As New MultiSelectValue
        For Each Entry In Group
            MSV.Add(Entry.Value)
        Next
        MSV.Sort()
        Return MSV
    End Function

    Private Sub AddPropertyStateImage(ByVal typeDescriptor As ISHTypeDescriptor)
        ' Attaches the colouring icon to each displayed property, then hands the descriptor's Site
        ' to the inner grid.
        For Each prop As ISHTypeDescriptor.cISHProperty In typeDescriptor.GetProperties
            prop.PropertyValueUIItems.Add(New PropertyValueUIItem(My.Resources.PropertyStateColor, New PropertyValueUIItemInvokeHandler(AddressOf PropertyValueUIHandler), "Färben nach dieser Eigenschaft"))
        Next
        m_PropGrid.PropertyGrid.Site = typeDescriptor.Site
    End Sub

    Private Sub PropertyValueUIHandler(ByVal context As ITypeDescriptorContext, ByVal pd As System.ComponentModel.PropertyDescriptor, ByVal item As PropertyValueUIItem)
        Try
            ' Clicking the icon clears the colour list, stores "Category;Name" as the colour
            ' property and switches colouring on, in that order; a failed cast or call is ignored.
            Dim prop As ISHTypeDescriptor.cISHProperty = DirectCast(pd, ISHTypeDescriptor.cISHProperty)
            ISH.SessionService.Set("PropertyColor_ClearPropertyList", Nothing)
            ISH.SessionService.Set("PropertyColor_SetColorProperty", prop.Category & ";" & prop.Name)
            ISH.SessionService.Set("PropertyColor_SetColoringOnOff", "True")
        Catch ex As Exception
        End Try
    End Sub


#Region "Implementation of IPropertyGrid"

    Sub DrawingChanged() Implements IPropertyGrid.DrawingChanged
        ' Assigning through SelectedObject stores the document as the handed-in object, so with
        ' one selected object the document is shown. The flag is reset afterwards, so theme
        ' categories open on the next descriptor shown.
        If m_PropGrid IsNot Nothing AndAlso XMLDoc.CurrentXMLDoc IsNot Nothing Then SelectedObject = XMLDoc.CurrentXMLDoc
        m_FirstSelectedObject = True
    End Sub

#End Region


    Friend Shared Sub RegisterNewPropertyGrid(e As ExtensionPointChangedEventArgs)
        ' Only the two known extension point names are stored; other names are ignored.
        If e.Name = ExtensionPoints.RKVView_PropertyDoc_MainWindow Then
            m_PropertyGridMainWindow = DirectCast(e.ExtensionPoint, Control)
        ElseIf e.Name = ExtensionPoints.RKVView_PropertyDoc_Toolstrip Then
            m_PropertyGridToolStrip = DirectCast(e.ExtensionPoint, ToolStrip)
        End If
    End Sub

    Public Shared Sub ApplyNewPropertyGrid(newGrid As PropertyGrid)
        ' Runs only once, and only after both the window and the toolstrip are registered.
        If Not m_PropertyGridApplied AndAlso m_PropertyGridMainWindow IsNot Nothing AndAlso
           m_PropertyGridToolStrip IsNot Nothing Then
            ' Existing children are hidden rather than removed.
            For Each c In m_PropertyGridMainWindow.Controls
                DirectCast(c, Control).Visible = False
            Next
            newGrid.Parent = m_PropertyGridMainWindow
            newGrid.Dock = DockStyle.Fill
            newGrid.Visible = True
            newGrid.m_PropGrid.PropertyGrid.ToolStrip.ImageList = m_PropertyGridToolStrip.ImageList
            newGrid.m_PropGrid.PropertyGrid.ToolStrip.Height = 27
            newGrid.m_PropGrid.PropertyGrid.ToolStrip.ImageScalingSize = New Size(20, 20)
            ' Moves the host's items from index 5 onward into this grid's toolbar after its first
            ' five items. Walking backward keeps the source indexes valid as each item leaves its
            ' old strip, and inserting each one at 5 restores the original order: for items 5, 6
            ' and 7, item 7 goes in first and ends up last. The grid's toolbar must already hold
            ' at least five items.
            For itemcount As Integer = m_PropertyGridToolStrip.Items.Count - 1 To 5 Step -1
                newGrid.m_PropGrid.PropertyGrid.ToolStrip.Items.Insert(5, m_PropertyGridToolStrip.Items(itemcount))
            Next

            m_PropertyGridApplied = True
        End If
    End Sub

End Class
