' Stand-in for the host program (RKVView), which is not to be had: a short WinForms window that
' does the host's part for the plug-ins in GarlaRen.dll and no more. It loads the plug-in classes
' by reflection, announces its extension points (main menu, status strip, file-link container,
' property panel and its tool strip), opens the drawing named on the command line, shows its
' elements to select, shows the selection's properties with the collected data published for it,
' offers the search providers, and calls the IPlugIn members as the real host does.
' Usage: RKVView.exe <settings file> <drawing file>
Imports System.ComponentModel
Imports System.Reflection
Imports ISH
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHCollections

Namespace RKVView

    Public Module Program
        <STAThread>
        Public Sub Main(ByVal args As String())
            If args.Length > 0 Then PropertyService.Load(args(0))
            PlugInManager.ReportsPath = PropertyService.Get("RKVView.Core.ReportsPath", PlugInManager.ReportsPath)
            ' The program runs in the culture of its language setting (dates as dd.MM.yyyy).
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(PropertyService.Get("RKVView.Core.Language", "de-AT"))
            Application.EnableVisualStyles()
            AddHandler LogHandler.ErrorShown, Sub(t, msg, ex) MessageBox.Show(msg & If(ex Is Nothing, "", vbNewLine & ex.Message), "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' An error a click leaves unhandled is shown, and the host keeps running.
            AddHandler Application.ThreadException, Sub(s, e) LogHandler.ShowError(GetType(Program), "Fehler", e.Exception)
            Dim host As New MainForm
            If args.Length > 1 Then host.OpenDrawing(args(1))
            Application.Run(host)
        End Sub
    End Module

    ''' <summary>Shows an element's theme values (or the drawing) in the host's own property grid.</summary>
    Public Class HostPropertyGrid
        Inherits System.Windows.Forms.PropertyGrid
        Implements IPropertyGrid

        Public Shadows Property SelectedObject As Object Implements IPropertyGrid.SelectedObject
            Get
                Return MyBase.SelectedObject
            End Get
            Set(value As Object)
                MyBase.SelectedObject = value
            End Set
        End Property
        Public Shadows Property SelectedObjects As Object() Implements IPropertyGrid.SelectedObjects
            Get
                Return MyBase.SelectedObjects
            End Get
            Set(value As Object())
                MyBase.SelectedObjects = If(value, New Object() {})
            End Set
        End Property
        Public Property SelectedBaseElement As Object Implements IPropertyGrid.SelectedBaseElement
        Public Sub DrawingChanged() Implements IPropertyGrid.DrawingChanged
            MyBase.SelectedObject = XMLDoc.CurrentXMLDoc
        End Sub
    End Class

    ''' <summary>Writes edited theme values back to the drawing file.</summary>
    Public Class BaseObjectDataProvider
        Implements IElementsDataProvider
        Public Sub PublishData(Elements As List(Of ISHGBase)) Implements IElementsDataProvider.PublishData
            If XMLDoc.CurrentXMLDoc IsNot Nothing Then XMLDoc.CurrentXMLDoc.Save()
        End Sub
    End Class

    Public Class MainForm
        Inherits Form

        Public ReadOnly MainMenu As New MenuStrip With {.Name = "MainMenu"}
        Public ReadOnly StatusBar As New StatusStrip With {.Name = "StatusStrip"}
        Public ReadOnly FileLinkContainer As New Panel With {.Dock = DockStyle.Fill, .Name = "FileLinkContainer"}
        Public ReadOnly PropertyPanel As New Panel With {.Dock = DockStyle.Fill, .Name = "PropertyDoc"}
        Public ReadOnly PropertyToolStrip As New ToolStrip With {.Name = "PropertyToolStrip"}
        Public ReadOnly PropertyGrid As New HostPropertyGrid With {.Dock = DockStyle.Fill}
        Public ReadOnly ElementList As New ListBox With {.Dock = DockStyle.Fill, .SelectionMode = SelectionMode.MultiExtended}
        Public ReadOnly PanelTabs As New TabControl With {.Dock = DockStyle.Fill}
        Public ReadOnly SearchPanel As New SearchPanel(Me) With {.Dock = DockStyle.Fill}
        Public ReadOnly PlugIns As New List(Of IPlugIn)
        Private m_Selecting As Boolean

        Public Sub New()
            Text = "RKVView"
            Width = 1400
            Height = 900
            MainMenu.Items.Add(New ToolStripMenuItem("Datei") With {.Name = "DateiToolStripMenuItem"})
            MainMenu.Items.Add(New ToolStripMenuItem("Ansicht") With {.Name = "AnsichtToolStripMenuItem"})
            StatusBar.Items.Add(New ToolStripLabel("") With {.Name = "tlblUserInfo"})
            StatusBar.Items.Add(New ToolStripLabel("") With {.Name = "tlblCustomerInfo"})
            StatusBar.Items.Add(New ToolStripLabel("Bereit") With {.Name = "tlblStatus"})
            StatusBar.Items.Add(New ToolStripLabel("") With {.Name = "tlblDrawing"})
            For Each t As String In {"Kategorisiert", "Alphabetisch", "Auswahlmodus", "Alle abwählen", "Fangmodus", "Hilfe"}
                PropertyToolStrip.Items.Add(New ToolStripButton(t))
            Next
            PropertyPanel.Controls.Add(PropertyGrid)

            Dim left As New TabControl With {.Dock = DockStyle.Fill}
            left.TabPages.Add(New TabPage("Elemente"))
            left.TabPages(0).Controls.Add(ElementList)
            left.TabPages.Add(New TabPage("Suche"))
            left.TabPages(1).Controls.Add(SearchPanel)
            Dim right As New TabControl With {.Dock = DockStyle.Fill}
            Dim propHost As New Panel With {.Dock = DockStyle.Fill}
            propHost.Controls.Add(PropertyPanel)
            propHost.Controls.Add(PropertyToolStrip)
            right.TabPages.Add(New TabPage("Eigenschaften"))
            right.TabPages(0).Controls.Add(propHost)
            right.TabPages.Add(New TabPage("Dateiverknüpfungen"))
            right.TabPages(1).Controls.Add(FileLinkContainer)
            Dim middle As New SplitContainer With {.Dock = DockStyle.Fill}
            middle.Panel1.Controls.Add(PanelTabs)
            middle.Panel2.Controls.Add(right)
            Dim outer As New SplitContainer With {.Dock = DockStyle.Fill}
            outer.Panel1.Controls.Add(left)
            outer.Panel2.Controls.Add(middle)
            Controls.Add(outer)
            Controls.Add(MainMenu)
            Controls.Add(StatusBar)
            MainMenuStrip = MainMenu

            PlugInManager.Instance.PropertyGrid = PropertyGrid
            PlugInManager.Instance.ElementsDataProviders("BaseObjectData") = New BaseObjectDataProvider
            LoadPlugIns()
            AddHandler ElementList.SelectedIndexChanged, Sub() SelectFromList()
        End Sub

        ''' <summary>Creates the plug-in classes of GarlaRen.dll, hands them the manager and announces the extension points.</summary>
        Private Sub LoadPlugIns()
            Dim asm As Assembly = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GarlaRen.dll"))
            Dim types As Type()
            Try
                types = asm.GetExportedTypes
            Catch ex As ReflectionTypeLoadException
                ' The WPF parts can't load under Mono; the other classes still can.
                types = ex.Types.Where(Function(x) x IsNot Nothing AndAlso x.IsPublic).ToArray
            End Try
            For Each t As Type In types
                If t.GetCustomAttributes(GetType(PlugInInfoAttribute), False).Length = 0 OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
                If Not GetType(IPlugIn).IsAssignableFrom(t) Then Continue For
                Dim p As IPlugIn = CType(Activator.CreateInstance(t), IPlugIn)
                p.PlugInManager = PlugInManager.Instance
                PlugIns.Add(p)
                PlugInManager.Instance.PlugIns.Add(p)
                If TypeOf p Is AbstractPlugInUC Then
                    Dim info = CType(t.GetCustomAttributes(GetType(PlugInInfoAttribute), False)(0), PlugInInfoAttribute)
                    Dim page As New TabPage(info.Name)
                    Dim uc As Control = CType(p, Control)
                    uc.Dock = DockStyle.Fill
                    page.Controls.Add(uc)
                    PanelTabs.TabPages.Add(page)
                End If
            Next
            Dim mgr As PlugInManager = PlugInManager.Instance
            mgr.RegisterExtensionPoint(ExtensionPoints.RKVView_MainMenu, MainMenu)
            mgr.RegisterExtensionPoint(ExtensionPoints.RKVView_StatusStrip, StatusBar)
            mgr.RegisterExtensionPoint(ExtensionPoints.RKVView_FileLinkContainer_Main, FileLinkContainer)
            mgr.RegisterExtensionPoint(ExtensionPoints.RKVView_PropertyDoc_MainWindow, PropertyPanel)
            mgr.RegisterExtensionPoint(ExtensionPoints.RKVView_PropertyDoc_Toolstrip, PropertyToolStrip)
            For Each p As IPlugIn In PlugIns
                p.InitializeContainerForm()
            Next
        End Sub

        ''' <summary>Opens a drawing and tells the plug-ins.</summary>
        Public Sub OpenDrawing(ByVal path As String)
            Dim doc As XMLDoc = XMLDoc.Load(path)
            XMLDoc.CurrentXMLDoc = doc
            AddHandler doc.GraphDoc.SelectionChanged, Sub() OnSelectionChanged()
            StatusBar.Items("tlblDrawing").Text = IO.Path.GetFileName(path)
            ElementList.Items.Clear()
            For Each b As ISHGBase In doc.GraphDoc.Elements
                ElementList.Items.Add(b)
            Next
            For Each p As IPlugIn In PlugIns
                p.InitializePlugIn(doc.GraphDoc, doc)
            Next
            For Each p As IPlugIn In PlugIns
                p.XMLDocChanged(doc)
            Next
            For Each p As IPlugIn In PlugIns
                p.GraphDocChanged(doc.GraphDoc)
            Next
            PlugInManager.Instance.PropertyGrid.DrawingChanged()
        End Sub

        ''' <summary>Selects the drawing's elements with this RKV id ("Gehe zu ...").</summary>
        Public Sub SelectByRKVId(ByVal rkvId As String)
            If XMLDoc.CurrentXMLDoc Is Nothing Then Return
            XMLDoc.CurrentXMLDoc.GraphDoc.SelectObjects(XMLDoc.CurrentXMLDoc.GraphDoc.Elements.Cast(Of ISHGBase).Where(Function(b) b.RKVId = rkvId))
        End Sub

        Private Sub SelectFromList()
            If m_Selecting OrElse XMLDoc.CurrentXMLDoc Is Nothing Then Return
            XMLDoc.CurrentXMLDoc.GraphDoc.SelectObjects(ElementList.SelectedItems.Cast(Of ISHGBase))
        End Sub

        ''' <summary>
        ''' A new selection: each selected element's node gets the collected data published for its
        ''' RKV id beside its theme values, the plug-ins are told, the list follows, and the
        ''' property grid shows one element's values, or the selection.
        ''' </summary>
        Private Sub OnSelectionChanged()
            Dim sel As ISHHashArrayList = XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects
            m_Selecting = True
            ElementList.ClearSelected()
            For Each b As Object In sel
                ElementList.SelectedItems.Add(b)
            Next
            m_Selecting = False
            Dim shown As Object = Nothing
            For Each b As ISHGBase In sel
                If Not TypeOf b.AttachedObjects Is ISHGraphNode Then Continue For
                Dim td As ISHTypeDescriptor = WithCollectedData(b)
                If sel.Count = 1 Then
                    For Each p As IPlugIn In PlugIns
                        p.UpgradeTypeDescriptorBeforSelect(td)
                    Next
                    shown = td
                End If
            Next
            For Each p As IPlugIn In PlugIns
                p.SelectedGraphElementsChanged(sel)
            Next
            If PlugInManager.Instance.PropertyGrid Is PropertyGrid Then
                PropertyGrid.SelectedObject = If(shown, XMLDoc.CurrentXMLDoc)
            Else
                PlugInManager.Instance.PropertyGrid.SelectedObject = shown
            End If
        End Sub

        ''' <summary>The element's theme values plus the values published for its RKV id, owned by its node as its theme values are.</summary>
        Public Shared Function WithCollectedData(ByVal b As ISHGBase) As ISHTypeDescriptor
            Dim node As ISHGraphNode = DirectCast(b.AttachedObjects, ISHGraphNode)
            Dim td As ISHTypeDescriptor = node.ThemeFieldValues
            For Each pd As ISHTypeDescriptor.cISHProperty In td.GetProperties.Cast(Of ISHTypeDescriptor.cISHProperty).ToList
                If pd.Category <> ISHGraphNode.ThemeCategory Then td.RemoveProperty(pd.Name)
            Next
            For Each v As PropertyValue In PlugInManager.Instance.GetCollectedData(b.RKVId).Values
                td.AddProperty(v.Name, If(String.IsNullOrEmpty(v.DisplayName), v.Name, v.DisplayName), GetType(String), v.Description, Convert.ToString(v.Value), v.Category, Nothing, Nothing, False, True, node)
            Next
            Return td
        End Function

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            For Each p As IPlugIn In PlugIns
                p.ShutDownPlugIn()
            Next
            MyBase.OnFormClosing(e)
        End Sub
    End Class

    ''' <summary>
    ''' The host's search: a provider list, the chosen provider's parameters, a result grid with
    ''' "Gehe zu ..." entries, and a quick search that asks each provider's pattern.
    ''' </summary>
    Public Class SearchPanel
        Inherits UserControl

        Private ReadOnly m_Host As MainForm
        Public ReadOnly Providers As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "DisplayName"}
        Public ReadOnly Parameters As New DataGridView With {.Dock = DockStyle.Top, .Height = 180, .AllowUserToAddRows = False, .RowHeadersVisible = False}
        Public ReadOnly QuickSearch As New TextBox With {.Dock = DockStyle.Top}
        Public ReadOnly Results As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        Public ReadOnly GoTo_ As New ComboBox With {.Dock = DockStyle.Bottom, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "DisplayText"}
        Private m_Result As ISH.Search.ISearchResultList

        Public Sub New(ByVal host As MainForm)
            m_Host = host
            Dim run As New Button With {.Text = "Suchen", .Dock = DockStyle.Top}
            Dim go As New Button With {.Text = "Gehe zu", .Dock = DockStyle.Bottom}
            Parameters.Columns.Add("Name", "Parameter")
            Parameters.Columns.Add("Value", "Wert")
            Parameters.Columns(0).ReadOnly = True
            Controls.AddRange(New Control() {Results, GoTo_, go, run, Parameters, Providers, QuickSearch})
            AddHandler Providers.DropDown, Sub() FillProviders()
            AddHandler Providers.SelectedIndexChanged, Sub() ShowParameters()
            AddHandler run.Click, Sub() RunSearch()
            AddHandler QuickSearch.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then RunQuickSearch(QuickSearch.Text)
            AddHandler Results.SelectionChanged, Sub() ShowGoTo()
            AddHandler go.Click, Sub() If TypeOf GoTo_.SelectedItem Is ISH.Search.RKVElement Then m_Host.SelectByRKVId(DirectCast(GoTo_.SelectedItem, ISH.Search.RKVElement).RKVId)
        End Sub

        Private Sub FillProviders()
            If Providers.Items.Count = PlugInManager.Instance.SearchProviders.Count Then Return
            Providers.Items.Clear()
            Providers.Items.AddRange(PlugInManager.Instance.SearchProviders.Values.ToArray)
        End Sub

        Private ReadOnly Property Provider As ISH.Search.SearchProviderBase
            Get
                Return TryCast(Providers.SelectedItem, ISH.Search.SearchProviderBase)
            End Get
        End Property

        Private Sub ShowParameters()
            Parameters.Rows.Clear()
            If Provider Is Nothing Then Return
            For Each p As ISH.Search.ISearchParameter In Provider.Parameters
                Parameters.Rows.Add(p.DisplayName, p.Value)
            Next
        End Sub

        ''' <summary>Runs the chosen provider with the values typed into the parameter grid.</summary>
        Public Sub RunSearch()
            If Provider Is Nothing Then Return
            For i As Integer = 0 To Provider.Parameters.Count - 1
                Provider.Parameters(i).Value = Convert.ToString(Parameters.Rows(i).Cells(1).Value)
            Next
            ShowResult(Provider.Search(Provider.Parameters))
        End Sub

        ''' <summary>Runs the first provider whose pattern matches the text, with the text as that parameter's value.</summary>
        Public Sub RunQuickSearch(ByVal text As String)
            FillProviders()
            For Each sp As ISH.Search.SearchProviderBase In PlugInManager.Instance.SearchProviders.Values
                Dim m As KeyValuePair(Of String, String()) = sp.SearchStringMatchesSearchPattern(text)
                If m.Key Is Nothing Then Continue For
                For Each p As ISH.Search.ISearchParameter In sp.Parameters
                    p.Value = If(p.Name = m.Key, text, "")
                Next
                Providers.SelectedItem = sp
                ShowParameters()
                ShowResult(sp.Search(sp.Parameters))
                Return
            Next
        End Sub

        Private Sub ShowResult(ByVal result As ISH.Search.ISearchResultList)
            m_Result = result
            Dim dt As New DataTable
            If result IsNot Nothing Then
                For Each c As ISH.Search.SearchResultColumn In result.Columns
                    dt.Columns.Add(c.Name).Caption = c.DisplayName
                Next
                For Each en As ISH.Search.ISearchResultEntry In result.Entries
                    dt.Rows.Add((From c As ISH.Search.SearchResultColumn In result.Columns Select Convert.ToString(en.GetValue(c.Name))).ToArray)
                Next
            End If
            Results.DataSource = dt
            For Each c As DataGridViewColumn In Results.Columns
                c.HeaderText = dt.Columns(c.DataPropertyName).Caption
            Next
        End Sub

        Private Sub ShowGoTo()
            GoTo_.Items.Clear()
            If m_Result Is Nothing OrElse Results.CurrentRow Is Nothing OrElse Results.CurrentRow.Index >= m_Result.Entries.Count Then Return
            GoTo_.Items.AddRange(m_Result.Entries(Results.CurrentRow.Index).AttachedObjects.Where(Function(a) a IsNot Nothing).ToArray)
            If GoTo_.Items.Count > 0 Then GoTo_.SelectedIndex = 0
        End Sub
    End Class

End Namespace
