' Stand-in for the host framework's WinForms controls, editors and type converters, which are
' not to be had: thin subclasses of the WinForms controls with the few members the plug-ins set.
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace ISH

    Public Class ISH_DataGridView
        Inherits DataGridView

        ''' <summary>
        ''' A row begun in the new-row line becomes a new row of the bound list, and the current
        ''' cell moves into it (Mono's grid swaps the line for the list's row while its current
        ''' cell still sits in the line, and loses its place).
        ''' </summary>
        Protected Overrides Sub OnUserAddedRow(ByVal e As DataGridViewRowEventArgs)
            Dim cm As CurrencyManager = If(DataSource Is Nothing, Nothing, TryCast(BindingContext(DataSource, DataMember), CurrencyManager))
            Dim column As Integer = CurrentCellAddress.X
            If cm Is Nothing OrElse column < 0 Then
                MyBase.OnUserAddedRow(e)
                Return
            End If
            CurrentCell = Nothing
            cm.AddNew()
            CurrentCell = Rows(cm.Position).Cells(column)
        End Sub

        ''' <summary>
        ''' A right click on a cell asks for that cell's menu through CellContextMenuStripNeeded
        ''' (starting from the cell's own menu) and shows the menu handed back at the click, as the
        ''' grid does on .NET (Mono's grid never raises the event).
        ''' </summary>
        Protected Overrides Sub OnCellMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim needed As New DataGridViewCellContextMenuStripNeededEventArgs(e.ColumnIndex, e.RowIndex) With {.ContextMenuStrip = Rows(e.RowIndex).Cells(e.ColumnIndex).ContextMenuStrip}
            OnCellContextMenuStripNeeded(needed)
            If needed.ContextMenuStrip Is Nothing Then Return
            Dim cell As Rectangle = GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
            needed.ContextMenuStrip.Show(Me, cell.X + e.X, cell.Y + e.Y)
        End Sub

        ''' <summary>Leaving the grid (for a button or a dialog) commits the row being edited to the bound list.</summary>
        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            Dim cm As CurrencyManager = If(DataSource Is Nothing, Nothing, TryCast(BindingContext(DataSource, DataMember), CurrencyManager))
            If cm IsNot Nothing AndAlso EndEdit() Then cm.EndCurrentEdit()
        End Sub
    End Class

    Public Class ISH_ListView
        Inherits ListView
    End Class

    Public Class ISH_TreeView
        Inherits TreeView

        ''' <summary>
        ''' A right click on a node makes this tree the source control of the node's menu, as the
        ''' WinForms tree does on .NET (Mono's tree leaves the menu's SourceControl empty).
        ''' </summary>
        Protected Overrides Sub OnNodeMouseClick(e As TreeNodeMouseClickEventArgs)
            MyBase.OnNodeMouseClick(e)
            Dim setSource = GetType(ContextMenuStrip).GetMethod("SetSourceControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If e.Button = MouseButtons.Right AndAlso e.Node.ContextMenuStrip IsNot Nothing AndAlso setSource IsNot Nothing Then
                setSource.Invoke(e.Node.ContextMenuStrip, {Me})
            End If
        End Sub
    End Class

    ''' <summary>A grid column whose cells edit dates.</summary>
    Public Class CalendarColumn
        Inherits DataGridViewTextBoxColumn
        Public Property EditOnEnter As Boolean
        Public Sub New()
            DefaultCellStyle.Format = "d"
        End Sub
    End Class

    ''' <summary>
    ''' A check-box column whose cells keep their value type (no three-state): a tick writes
    ''' TrueValue, an untick FalseValue, and a value equal to TrueValue shows as ticked.
    ''' </summary>
    Public Class DataGridViewFixedCheckBoxColumn
        Inherits DataGridViewCheckBoxColumn
        Public Sub New()
            CellTemplate = New DataGridViewFixedCheckBoxCell
            ThreeState = False
        End Sub
    End Class

    Public Class DataGridViewFixedCheckBoxCell
        Inherits DataGridViewCheckBoxCell

        Private ReadOnly Property Column As DataGridViewCheckBoxColumn
            Get
                Return TryCast(OwningColumn, DataGridViewCheckBoxColumn)
            End Get
        End Property

        ''' <summary>The value held, as the tick it stands for (Mono's cell draws only True and False).</summary>
        Protected Overrides Function GetValue(ByVal rowIndex As Integer) As Object
            Dim v As Object = MyBase.GetValue(rowIndex)
            If Column Is Nothing OrElse Column.TrueValue Is Nothing OrElse v Is Nothing OrElse IsDBNull(v) OrElse TypeOf v Is Boolean Then Return v
            Return Convert.ToString(v) = Convert.ToString(Convert.ChangeType(Column.TrueValue, v.GetType))
        End Function

        ''' <summary>A tick as the value it writes: TrueValue or FalseValue.</summary>
        Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As TypeConverter, ByVal valueTypeConverter As TypeConverter) As Object
            If Column IsNot Nothing AndAlso Column.TrueValue IsNot Nothing AndAlso TypeOf formattedValue Is Boolean Then
                Return If(CBool(formattedValue), Column.TrueValue, Column.FalseValue)
            End If
            Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End Function
    End Class

    ''' <summary>
    ''' A text box that filters a grid bound to a DataView or DataTable: ManualFilter and the
    ''' typed text (matched in every text column, excluding ExcludeColumns) become the RowFilter.
    ''' </summary>
    Public Class DataGridFilterBox
        Inherits UserControl

        Private ReadOnly m_Text As New TextBox With {.Dock = DockStyle.Fill}
        Private m_ManualFilter As String

        Public Property Datagrid As DataGridView
        Public Property ExcludeColumns As String() = New String() {}
        Public Property FilterDelay As Integer
        Public Property FilterLabel As Label
        Public Property FilterPrefix As String
        Public Property FilterPrefixOr As Boolean
        Public Property ManualFilterOr As Boolean

        Public Sub New()
            Controls.Add(m_Text)
            AddHandler m_Text.TextChanged, Sub() ApplyFilter()
        End Sub

        Public Property SetFiltertext As String
            Get
                Return m_Text.Text
            End Get
            Set(value As String)
                m_Text.Text = value
            End Set
        End Property

        Public Property ManualFilter As String
            Get
                Return m_ManualFilter
            End Get
            Set(value As String)
                m_ManualFilter = value
                ApplyFilter()
            End Set
        End Property

        Private Function View() As DataView
            If Datagrid Is Nothing Then Return Nothing
            Dim src As Object = Datagrid.DataSource
            If TypeOf src Is BindingSource Then src = DirectCast(src, BindingSource).List
            If TypeOf src Is DataView Then Return DirectCast(src, DataView)
            If TypeOf src Is DataTable Then Return DirectCast(src, DataTable).DefaultView
            Return Nothing
        End Function

        ''' <summary>Sets the grid's RowFilter from ManualFilter and the typed text.</summary>
        Public Sub ApplyFilter()
            Dim dv As DataView = View()
            If dv Is Nothing Then Return
            Dim parts As New List(Of String)
            If Not String.IsNullOrEmpty(m_ManualFilter) Then parts.Add("(" & m_ManualFilter & ")")
            If m_Text.Text <> "" Then
                Dim t As String = m_Text.Text.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
                Dim cols As New List(Of String)
                For Each c As DataColumn In dv.Table.Columns
                    If c.DataType Is GetType(String) AndAlso Not ExcludeColumns.Contains(c.ColumnName) Then cols.Add(String.Format("[{0}] LIKE '%{1}%'", c.ColumnName, t))
                Next
                If cols.Count > 0 Then parts.Add("(" & String.Join(" OR ", cols) & ")")
            End If
            dv.RowFilter = String.Join(" AND ", parts)
            If FilterLabel IsNot Nothing Then FilterLabel.Text = String.Format("{0} / {1}", dv.Count, dv.Table.Rows.Count)
        End Sub
    End Class

    ''' <summary>The host's property panel grid: a PropertyGridEx with the grid's value-changed event, refresh hook and the properties' value UI items.</summary>
    Public Class ISHPropertyGrid
        Inherits UserControl

        Public Class ISHPropertyValueChangedEventArgs
            Inherits EventArgs
            Public ReadOnly Property PropertyName As String
            Public ReadOnly Property NewValue As Object
            Public ReadOnly Property OldValue As Object
            Public Sub New(ByVal propertyName As String, ByVal newValue As Object, ByVal oldValue As Object)
                Me.PropertyName = propertyName
                Me.NewValue = newValue
                Me.OldValue = oldValue
            End Sub
        End Class

        Public Event PropertyValueChanged(ByVal sender As Object, ByVal e As ISHPropertyValueChangedEventArgs)

        Public ReadOnly Property PropertyGrid As New PropertyGridEx.PropertyGridEx
        Public ReadOnly Property EditorDefinitions As New List(Of Microsoft.Windows.Controls.PropertyGrid.EditorDefinition)
        Public Property RefreshProperties As Action
        Public Property IsMarkupActive As Boolean
        Public ReadOnly Property Title As String

        Public Sub New(ByVal title As String)
            Me.Title = title
            PropertyGrid.Dock = DockStyle.Fill
            Controls.Add(PropertyGrid)
            AddHandler PropertyGrid.PropertyValueChanged, Sub(s, e)
                                                             RaiseEvent PropertyValueChanged(Me, New ISHPropertyValueChangedEventArgs(e.ChangedItem.PropertyDescriptor.Name, e.ChangedItem.Value, e.OldValue))
                                                         End Sub
            ' The selected property's value UI items (which the Mono grid does not draw) are offered in its context menu.
            Dim menu As New ContextMenuStrip
            AddHandler menu.Opening, Sub(s, e)
                                         menu.Items.Clear()
                                         Dim pd = TryCast(PropertyGrid.SelectedGridItem?.PropertyDescriptor, ISH.XMLStructure.ISHTypeDescriptor.cISHProperty)
                                         If pd IsNot Nothing Then
                                             For Each item As PropertyValueUIItem In pd.PropertyValueUIItems
                                                 menu.Items.Add(item.ToolTip, item.Image, Sub() item.InvokeHandler.Invoke(Nothing, pd, item))
                                             Next
                                         End If
                                         e.Cancel = menu.Items.Count = 0
                                     End Sub
            SetMenu(PropertyGrid, menu)
        End Sub

        Private Shared Sub SetMenu(ByVal c As Control, ByVal menu As ContextMenuStrip)
            c.ContextMenuStrip = menu
            For Each child As Control In c.Controls
                SetMenu(child, menu)
            Next
        End Sub

        Public Property SelectedObject As Object
            Get
                Return PropertyGrid.SelectedObject
            End Get
            Set(value As Object)
                PropertyGrid.SelectedObject = value
            End Set
        End Property
    End Class

End Namespace

Namespace ISH.PropertyGridEx

    ''' <summary>
    ''' A PropertyGrid with the panels the designers set, that can show a set of CustomProperty
    ''' items (ItemSet(0), or Item) instead of a selected object.
    ''' </summary>
    Public Class PropertyGridEx
        Inherits PropertyGrid

        Public ReadOnly Property DocCommentDescription As New Label
        Public ReadOnly Property DocCommentTitle As New Label
        Public Property DocCommentImage As Image
        Public Property DrawFlatToolbar As Boolean
        Public Shadows Property HelpBorderColor As Color
        Public Shadows Property ViewBorderColor As Color
        Public Shadows Property DisabledItemForeColor As Color
        ''' <summary>
        ''' Kept here and not handed to Mono's grid, which fills the category rows with this colour
        ''' (it would paint them in the text colour).
        ''' </summary>
        Public Shadows Property CategoryForeColor As Color
        ''' <summary>The grid's own tool strip: sort buttons and separators, as the WinForms grid shows them.</summary>
        Public ReadOnly Property ToolStrip As New ToolStrip
        Public Property ShowCustomProperties As Boolean

        Public Sub New()
            ToolStrip.Items.Add(New ToolStripButton("Kategorisiert", Nothing, Sub() PropertySort = PropertySort.Categorized))
            ToolStrip.Items.Add(New ToolStripButton("Alphabetisch", Nothing, Sub() PropertySort = PropertySort.Alphabetical))
            ToolStrip.Items.Add(New ToolStripSeparator)
            ToolStrip.Items.Add(New ToolStripButton("Eigenschaftenseiten") With {.Enabled = False})
            ToolStrip.Items.Add(New ToolStripSeparator)
            ToolStrip.Dock = DockStyle.Top
            Controls.Add(ToolStrip)
        End Sub
        Public Property ShowCustomPropertiesSet As Boolean
        Public ReadOnly Property Item As New CustomPropertyCollection
        Public ReadOnly Property ItemSet As New CustomPropertyCollectionSet

        ''' <summary>The top grid entry: its children are the categories.</summary>
        Public ReadOnly Property RootGridEntry As RootEntry
            Get
                Dim g As GridItem = SelectedGridItem
                If g Is Nothing Then Return Nothing
                While g.Parent IsNot Nothing
                    g = g.Parent
                End While
                Return New RootEntry(g)
            End Get
        End Property

        Public Class RootEntry
            Public ReadOnly Property Item As GridItem
            Public Sub New(ByVal item As GridItem)
                Me.Item = item
            End Sub
            Public ReadOnly Property Children As GridItemCollection
                Get
                    Return Item.GridItems
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Reports the value a CustomProperty had before the edit as OldValue, as the .NET grid
        ''' does (Mono's grid reports the new value there).
        ''' </summary>
        Protected Overrides Sub OnPropertyValueChanged(e As PropertyValueChangedEventArgs)
            Dim d As CustomProperty.CustomPropertyDescriptor = If(e.ChangedItem Is Nothing, Nothing, TryCast(e.ChangedItem.PropertyDescriptor, CustomProperty.CustomPropertyDescriptor))
            If d IsNot Nothing Then e = New PropertyValueChangedEventArgs(e.ChangedItem, d.PreviousValue)
            MyBase.OnPropertyValueChanged(e)
        End Sub

        Public Overrides Sub Refresh()
            If ShowCustomProperties Then
                Dim items As CustomPropertyCollection = If(ShowCustomPropertiesSet AndAlso ItemSet.Count > 0, ItemSet(0), Item)
                SelectedObject = If(items.Count > 0, New CustomPropertyCollection.Descriptor(items), Nothing)
            End If
            MyBase.Refresh()
        End Sub
    End Class

    Public Class CustomPropertyCollectionSet
        Inherits List(Of CustomPropertyCollection)
        Public Shadows Function Add() As Integer
            MyBase.Add(New CustomPropertyCollection)
            Return Count - 1
        End Function
    End Class

    Public Class CustomPropertyCollection
        Inherits List(Of CustomProperty)

        ''' <summary>A property bound to a DataRow column.</summary>
        Public Shadows Function Add(ByVal name As String, ByVal row As DataRow, ByVal column As String, ByVal [readOnly] As Boolean, ByVal category As String, ByVal description As String, ByVal visible As Boolean, ByVal key As String) As Integer
            MyBase.Add(New CustomProperty(name, row, column, [readOnly], category, description, visible, key))
            Return Count - 1
        End Function

        ''' <summary>A property holding its own value.</summary>
        Public Shadows Function Add(ByVal name As String, ByVal value As Object, ByVal [readOnly] As Boolean, ByVal category As String, ByVal description As String, ByVal visible As Boolean, ByVal key As String) As Integer
            MyBase.Add(New CustomProperty(name, value, [readOnly], category, description, visible, key))
            Return Count - 1
        End Function

        Public Shadows Function Add(ByVal prop As CustomProperty) As Integer
            MyBase.Add(prop)
            Return Count - 1
        End Function

        ''' <summary>Shows the visible items of a collection in a PropertyGrid.</summary>
        Public Class Descriptor
            Inherits CustomTypeDescriptor
            Private ReadOnly m_Items As CustomPropertyCollection
            Public Sub New(ByVal items As CustomPropertyCollection)
                m_Items = items
            End Sub
            Public Overrides Function GetProperties() As PropertyDescriptorCollection
                Return New PropertyDescriptorCollection((From p In m_Items Where p.Visible Select New CustomProperty.CustomPropertyDescriptor(p)).ToArray)
            End Function
            Public Overrides Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection
                Return GetProperties()
            End Function
            Public Overrides Function GetPropertyOwner(pd As PropertyDescriptor) As Object
                Return Me
            End Function
        End Class
    End Class

    ''' <summary>
    ''' One item of a PropertyGridEx: bound to a DataRow column, holding its own value, or a choice
    ''' from a list (a DataTable with display and value members; SelectedValue follows Value).
    ''' </summary>
    Public Class CustomProperty
        Private ReadOnly m_Row As DataRow
        Private ReadOnly m_Column As String
        Private m_Value As Object

        Public Property Name As String
        Public Property IsReadOnly As Boolean
        Public Property Category As String
        Public Property Description As String
        Public Property Visible As Boolean = True
        Public Property Key As String
        Public Property CustomEditor As UITypeEditor
        Public Property Datasource As DataTable
        Public Property DisplayMember As String
        Public Property ValueMember As String
        Public Property SelectedValue As Object

        Public Sub New(ByVal name As String, ByVal row As DataRow, ByVal column As String, ByVal [readOnly] As Boolean, ByVal category As String, ByVal description As String, ByVal visible As Boolean, ByVal key As String)
            Me.New(name, Nothing, [readOnly], category, description, visible, key)
            m_Row = row
            m_Column = column
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object, ByVal [readOnly] As Boolean, ByVal category As String, ByVal description As String, ByVal visible As Boolean, ByVal key As String)
            Me.Name = name
            m_Value = value
            IsReadOnly = [readOnly]
            Me.Category = category
            Me.Description = description
            Me.Visible = visible
            Me.Key = key
        End Sub

        Public Sub New(ByVal name As String, ByVal category As String, ByVal description As String, ByVal datasource As DataTable, ByVal displayMember As String, ByVal valueMember As String, ByVal [readOnly] As Boolean, ByVal key As String)
            Me.New(name, Nothing, [readOnly], category, description, True, key)
            Me.Datasource = datasource
            Me.DisplayMember = displayMember
            Me.ValueMember = valueMember
        End Sub

        Public Property Value As Object
            Get
                If m_Row IsNot Nothing Then Return m_Row(m_Column)
                Return m_Value
            End Get
            Set(value As Object)
                If m_Row IsNot Nothing Then
                    m_Row(m_Column) = If(value, DBNull.Value)
                Else
                    m_Value = value
                End If
                If Datasource IsNot Nothing Then
                    For Each r As DataRow In Datasource.Rows
                        If Convert.ToString(r(DisplayMember)) = Convert.ToString(value) Then SelectedValue = r(ValueMember)
                    Next
                End If
            End Set
        End Property

        ''' <summary>The grid's descriptor of a CustomProperty; choice lists offer the display members.</summary>
        Public Class CustomPropertyDescriptor
            Inherits PropertyDescriptor
            Public ReadOnly Property CustomProperty As CustomProperty

            Public Sub New(ByVal prop As CustomProperty)
                MyBase.New(prop.Name, New Attribute() {New CategoryAttribute(prop.Category), New DescriptionAttribute(prop.Description)})
                CustomProperty = prop
            End Sub

            Public Overrides ReadOnly Property Converter As TypeConverter
                Get
                    If CustomProperty.Datasource IsNot Nothing Then
                        Return New ISH.TypeConverters.StringSepSelectConverter With {.StdValues = String.Join(";", From r As DataRow In CustomProperty.Datasource.Rows Select Convert.ToString(r(CustomProperty.DisplayMember)))}
                    End If
                    Return New StringConverter
                End Get
            End Property
            Public Overrides Function GetEditor(editorBaseType As Type) As Object
                If CustomProperty.CustomEditor IsNot Nothing Then Return CustomProperty.CustomEditor
                Return MyBase.GetEditor(editorBaseType)
            End Function
            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return GetType(CustomPropertyCollection.Descriptor)
                End Get
            End Property
            Public Overrides ReadOnly Property IsReadOnly As Boolean
                Get
                    Return CustomProperty.IsReadOnly
                End Get
            End Property
            Public Overrides ReadOnly Property PropertyType As Type
                Get
                    Return GetType(String)
                End Get
            End Property
            Public Overrides Function CanResetValue(component As Object) As Boolean
                Return False
            End Function
            Public Overrides Function GetValue(component As Object) As Object
                Return Convert.ToString(CustomProperty.Value)
            End Function
            Public Overrides Sub ResetValue(component As Object)
            End Sub
            ''' <summary>The value shown before the last SetValue.</summary>
            Public Property PreviousValue As Object

            Public Overrides Sub SetValue(component As Object, value As Object)
                PreviousValue = GetValue(component)
                CustomProperty.Value = value
            End Sub
            Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
                Return False
            End Function
        End Class
    End Class

End Namespace

Namespace ISH.ADGV
    Public Enum ADGVColumnHeaderCellBehavior
        DisabledHidden = 0
        SortingFiltering = 4
    End Enum
    Public Enum ADGVFilterMenuDateTimeGrouping
        Year = 0
        Second = 6
    End Enum

    ''' <summary>A DataGridView with the sort and filter settings the designer sets.</summary>
    Public Class AdvancedDataGridView
        Inherits DataGridView
        Public Property DefaultCellBehavior As ADGVColumnHeaderCellBehavior
        Public Property DefaultDateTimeGrouping As ADGVFilterMenuDateTimeGrouping
        Public Property SortDescription As Dictionary(Of String, String)
    End Class
End Namespace

Namespace ISH.BLL
    Public Class ISHHelpProvider
        Inherits HelpProvider
    End Class
End Namespace

Namespace ISH.UIEditors

    ''' <summary>Edits a long text in a multi-line box.</summary>
    Public Class LongTextEditorClass
        Inherits UITypeEditor
        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function
        Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
            Using f As New Form With {.Text = If(context IsNot Nothing AndAlso context.PropertyDescriptor IsNot Nothing, context.PropertyDescriptor.DisplayName, ""), .Width = 400, .Height = 300}
                Dim t As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .Text = Convert.ToString(value), .ScrollBars = ScrollBars.Vertical}
                Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
                f.Controls.Add(t)
                f.Controls.Add(ok)
                f.AcceptButton = ok
                If f.ShowDialog() = DialogResult.OK Then Return t.Text
            End Using
            Return value
        End Function
    End Class

    ''' <summary>Picks a date in a calendar; the text is dd.MM.yyyy.</summary>
    Public Class DateTypeEditor
        Inherits UITypeEditor
        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function
        Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
            Dim svc As Windows.Forms.Design.IWindowsFormsEditorService = If(provider Is Nothing, Nothing, TryCast(provider.GetService(GetType(Windows.Forms.Design.IWindowsFormsEditorService)), Windows.Forms.Design.IWindowsFormsEditorService))
            If svc Is Nothing Then Return value
            Dim cal As New MonthCalendar With {.MaxSelectionCount = 1}
            If IsDate(value) Then cal.SetDate(CDate(value))
            AddHandler cal.DateSelected, Sub() svc.CloseDropDown()
            svc.DropDownControl(cal)
            Return cal.SelectionStart.ToString("dd.MM.yyyy")
        End Function
    End Class

    ''' <summary>Offers a list of values to choose from.</summary>
    Public Class MultiSelectEditorClass
        Inherits UITypeEditor
        Public Property AllValues As String()
        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function
        Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
            Dim svc As Windows.Forms.Design.IWindowsFormsEditorService = If(provider Is Nothing, Nothing, TryCast(provider.GetService(GetType(Windows.Forms.Design.IWindowsFormsEditorService)), Windows.Forms.Design.IWindowsFormsEditorService))
            If svc Is Nothing OrElse AllValues Is Nothing Then Return value
            Dim lb As New ListBox
            lb.Items.AddRange(AllValues)
            AddHandler lb.Click, Sub() svc.CloseDropDown()
            svc.DropDownControl(lb)
            Return If(lb.SelectedItem, value)
        End Function
    End Class

End Namespace

Namespace ISH.TypeConverters
    ''' <summary>A string converter whose standard values are StdValues split at ";".</summary>
    Public Class StringSepSelectConverter
        Inherits StringConverter
        Public Property StdValues As String = ""
        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(StdValues.Split(";"c))
        End Function
    End Class
End Namespace
