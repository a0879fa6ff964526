' Lets the user build Word and Excel report templates from dataset definitions in
' T_REPORT_DATASETS and from the column list returned by UniversHelper.GetUniverseColumns. The
' selected template type decides the template folder, the file extensions and which sub-datasets
' appear. Picking a dataset fills a tree with its main and sub-datasets, filters the column grid
' and lists the template files named "<DATASET_NAME>_*". In Word mode the user composes {{...}}
' placeholder strings for single fields or sub-tables and copies or drags them out. In Excel mode
' each worksheet of an .xlsx template is edited as a grid of columns and written back with
' OfficeOpenXml. m_SelectedTemplateType must be set through cmbTemplateTypes before any
' type-dependent property is read, and DataSource must be set before datasets can load.
Imports System.IO
Imports System.Reflection
Imports ISH
Imports ISH.BLL
Imports ISH.XMLStructure
Imports Microsoft.CAL

Public Class ucReportDesigner

#Region "private consts"
    'Drag and Drop
    Private Const DROPDATA_FileDrop As String = "FileDrop"
    Private Const DROPDATA_FileGroupDescriptorW As String = "FileGroupDescriptorW"

    'Tabellenart struktur
    Private Const TABLETYPE_MainTable As String = "MAINTABLE"
    Private Const TABLETYPE_SubTable As String = "SUBTABLE"

    'text messages
    Private Const FILE_EXISTING_MSG As String = "Eine Vorlage mit dem selben Namen ({0}) existiert bereits. " &
                                                "Möchten Sie die vorhandene Datei überschreiben?"
    Private Const WORD_TABLE_ERRORTEXT As String = "Beheben Sie Bitte zuerst die Fehler."

    'Word Vorlagen Erweiterung
    Private Const WORD_TEMPLATE_EXT As String = ".dotx"
    Private Const EXCEL_TEMPLATE_EXT As String = ".xltx"
    Private Const EXCEL_EXT As String = ".xlsx"

    'Datenbankfeldbezeichnungen
    Private Const COLUMN_ID As String = "ID"
    Private Const COLUMN_DATASET_NAME As String = "DATASET_NAME"
    Private Const COLUMN_DISPLAY_NAME As String = "DISPLAY_NAME"
    Private Const COLUMN_COLUMN_DISPLAY_NAME As String = "COLUMN_DISPLAY_NAME"
    Private Const COLUMN_PARENT_DATASET_ID As String = "PARENT_DATASET_ID"
    Private Const COLUMN_REPORT_COLUMN_NAME As String = "REPORT_COLUMN_NAME"

    'Excel Template Name
    Private Const EXCEL_ISH_TEMPLATE_FILENAME As String = "ISH_TEMPLATE.xlsx"

    'Templatearten
    Private Const TEMPLATETYPE_WORD As String = "Word"
    Private Const TEMPLATETYPE_EXCEL As String = "Excel"
#End Region

#Region "private member variables"
    ''' <summary>
    ''' The template folders are set in Initialize under PlugInManager.ReportsPath; the exe paths
    ''' and arguments come from the registry in LoadTemplateRegistrySettings and stay unset if no
    ''' Edit command is found.
    ''' </summary>
    Private m_WordTemplatePath As String
    Private m_WordExePath As String
    Private m_WordArgument As String
    Private m_ExcelTemplatePath As String
    Private m_ExcelExePath As String
    Private m_ExcelArgument As String
    ''' <summary>
    ''' Backing table of the Word sub-table grid, declared WithEvents so that ColumnChanged can
    ''' validate WIDTH and rebuild the table string.
    ''' </summary>
    Private WithEvents m_WordTable As DataTable
    Private m_ColumnTableView As DataView
    ''' <summary>
    ''' Built by LoadDataSets. This map takes each main dataset ID to its tree nodes, with the main
    ''' node at index 0 and its sub-dataset nodes after it. The reverse map gives the dataset ID of
    ''' every node for the column filter.
    ''' </summary>
    Private m_DataSetNodes As Dictionary(Of Guid, List(Of TreeNode))
    Private m_DataSetNodeIDs As Dictionary(Of TreeNode, Guid)
    ''' <summary>
    ''' Index of the Word table row that Up and Down move; it is set on mouse down and kept inside
    ''' the table after deletes.
    ''' </summary>
    Private m_CurrentRowIndex As Integer
    ''' <summary>
    ''' Context menu from the last format request, kept so it can be disposed when the next one is
    ''' built.
    ''' </summary>
    Private m_FormatMenuStrip As ContextMenuStrip
    Private m_SelectedDataSet As DataRowView
    ''' <summary>
    ''' DATATYPE of the last uniform column selection; the format combo is reloaded only when this
    ''' changes, so a chosen format survives selection changes within one type.
    ''' </summary>
    Private m_LastDataType As String = String.Empty
    ''' <summary>
    ''' Last generated placeholder strings, used by the copy buttons and as drag data.
    ''' </summary>
    Private m_SingleFieldString As String = ""
    Private m_TableString As String = ""
    ''' <summary>
    ''' Format choices for "dat", "dez" and every other data type; the empty first entry of
    ''' m_otherFormats adds no format part to a placeholder.
    ''' </summary>
    Private m_DatFormats As List(Of String)
    Private m_DezFormats As List(Of String)
    Private m_otherFormats As List(Of String)
    Private m_Separators As List(Of String)
    ''' <summary>
    ''' Text of cmbTemplateTypes; every type-dependent property below switches on it.
    ''' </summary>
    Private m_SelectedTemplateType As String
    ''' <summary>
    ''' Display texts of the selected dataset's tree nodes; they become the worksheet names of new
    ''' Excel templates and decide which worksheets of an existing template are shown.
    ''' </summary>
    Private m_ActualDataSetNames As HashSet(Of String) = New HashSet(Of String)
#End Region

#Region "properties"
    Friend Property DataSource As ISHDataSource
    ''' <summary>
    ''' Extensions listed and accepted for the current type, lower-cased so they match
    ''' FileInfo.Extension.ToLower: Word gives {".dotx"}, Excel gives {".xltx", ".xlsx"}, and any
    ''' other type gives Nothing.
    ''' </summary>
    Private ReadOnly Property Template_Ext As String()
        Get
            Select Case m_SelectedTemplateType.ToLower
                Case TEMPLATETYPE_WORD.ToLower
                    Return {WORD_TEMPLATE_EXT.ToLower}
                Case TEMPLATETYPE_EXCEL.ToLower
                    Return {EXCEL_TEMPLATE_EXT.ToLower, EXCEL_EXT.ToLower}
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Folder of the current type's templates; an empty string for any other type.
    ''' </summary>
    Private ReadOnly Property Template_Path As String
        Get
            Select Case m_SelectedTemplateType.ToLower
                Case TEMPLATETYPE_WORD.ToLower
                    Return m_WordTemplatePath
                Case TEMPLATETYPE_EXCEL.ToLower
                    Return m_ExcelTemplatePath
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Executable parsed by LoadTemplateRegistrySettings for the current type; OpenTemplate starts
    ''' it with the template path.
    ''' </summary>
    Private ReadOnly Property Exe_Path As String
        Get
            Select Case m_SelectedTemplateType.ToLower
                Case TEMPLATETYPE_WORD.ToLower
                    Return m_WordExePath
                Case TEMPLATETYPE_EXCEL.ToLower
                    Return m_ExcelExePath
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Argument text from the same registry command; it may contain "%1", which OpenTemplate
    ''' replaces with the file path.
    ''' </summary>
    Private ReadOnly Property Exe_Arguments As String
        Get
            Select Case m_SelectedTemplateType.ToLower
                Case TEMPLATETYPE_WORD.ToLower
                    Return m_WordArgument
                Case TEMPLATETYPE_EXCEL.ToLower
                    Return m_ExcelArgument
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property
#End Region

#Region "constructor"
    ''' <summary>
    ''' Designer constructor: DataSource stays Nothing, so the template-type handler raised from
    ''' Initialize skips loading data.
    ''' </summary>
    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        Initialize()

    End Sub

    ''' <summary>
    ''' DataSource is assigned before Initialize, so selecting the first template type inside
    ''' Initialize already loads datasets and templates.
    ''' </summary>
    Sub New(ByVal ds As ISHDataSource)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        DataSource = ds
        Initialize()
    End Sub
#End Region

#Region "private methods"


    Private Sub Initialize()
        ' Grid columns come from the designer; with auto generation off, binding the DataTables
        ' adds no extra columns.
        adgColumns.AutoGenerateColumns = False
        adgTable.AutoGenerateColumns = False

        ' Word and Excel templates live in subfolders named after the type constants.
        m_WordTemplatePath = Path.Combine(PlugInLib.PlugInManager.ReportsPath, TEMPLATETYPE_WORD)
        m_ExcelTemplatePath = Path.Combine(PlugInLib.PlugInManager.ReportsPath, TEMPLATETYPE_EXCEL)

        ' These lists feed both cmbFormat and the format context menu of the table grid; each
        ' string is inserted verbatim into the placeholder text.
        m_DatFormats = New List(Of String)
        m_DatFormats.Add("dd.MM.yyyy")
        m_DatFormats.Add("dd.MM.yyyy hh:mm:ss")
        m_DatFormats.Add("dddd, dd. MMMM yyyy")
        m_DatFormats.Add("yyyy-MM-dd hh:mm:ss")
        m_DatFormats.Add("dd. MM. yyyy hh:mm")
        m_DatFormats.Add("[h]:mm")

        m_DezFormats = New List(Of String)
        m_DezFormats.Add("#,###.##")
        m_DezFormats.Add("0.00")
        m_DezFormats.Add("0.00€")
        m_DezFormats.Add("???.???")
        m_DezFormats.Add("#.0#")
        m_DezFormats.Add("#.000")
        m_DezFormats.Add("[Red][<0]0;[Blue][>=0]0")

        m_otherFormats = New List(Of String)
        m_otherFormats.Add("")
        m_otherFormats.Add("'Beispieltext' @_")

        ' The first entry, ";", becomes the initial separator in cmbSeparator.
        m_Separators = New List(Of String)
        m_Separators.Add(";")
        m_Separators.Add(",")
        m_Separators.Add("/")
        m_Separators.Add(".")

        cmbSeparator.DataSource = m_Separators

        InitializeWordTable()

        ' Setting the index raises cmbTemplateTypes_SelectedIndexChanged, which stores
        ' m_SelectedTemplateType; the type-dependent properties call ToLower on that field and
        ' cannot be read while it is Nothing.
        cmbTemplateTypes.SelectedIndex = 0
    End Sub

    Private Sub InitializeWordTable()
        ' Columns are added without a type, so they hold strings. WIDTH is checked as an integer
        ' in m_WordTable_ColumnChanged, and DATATYPE is copied from the dropped column.
        m_WordTable = New DataTable
        m_WordTable.Columns.Add("COLUMNNAME")
        m_WordTable.Columns.Add("DISPLAYNAME")
        m_WordTable.Columns.Add("WIDTH")
        m_WordTable.Columns.Add("FORMAT")
        m_WordTable.Columns.Add("DATATYPE")
        adgTable.DataSource = m_WordTable
        'ADD DELETE BUTTON
        Dim btn As New DataGridViewImageColumn
        btn.Image = My.Resources.i_del
        btn.Name = "colDelete"
        btn.Width = 30
        btn.HeaderText = ""
        adgTable.Columns.Add(btn)
        adgTable.Columns("colDelete").DisplayIndex = 0
    End Sub

    ''' <summary>
    ''' Rebuilds both node maps, the column grid source and the dataset combo for the current
    ''' template type. Only rows without PARENT_DATASET_ID become main nodes. For Word their
    ''' sub-datasets are limited to names containing "_tab_", and for Excel to names not containing
    ''' it. In DataTable expressions only % and * are wildcards, so the underscores are literal.
    ''' Errors are shown and leave whatever was built so far.
    ''' </summary>
    Private Sub LoadDataSets()
        Try
            'Load Images and Tables

            m_DataSetNodes = New Dictionary(Of Guid, List(Of TreeNode))
            m_DataSetNodeIDs = New Dictionary(Of TreeNode, Guid)

            Dim dsSQL As String = "SELECT * FROM T_REPORT_DATASETS order by DISPLAY_NAME"
            Dim dsTable As DataTable = DataSource.RunQuery(dsSQL)
            ' {0} receives the main dataset ID; the type-specific condition is appended once,
            ' before the loop.
            Dim subTableSQL As String = "PARENT_DATASET_ID = '{0}'"

            Select Case m_SelectedTemplateType.ToLower
                Case TEMPLATETYPE_WORD.ToLower
                    subTableSQL += " AND DATASET_NAME like '%_tab_%'"
                Case TEMPLATETYPE_EXCEL.ToLower
                    subTableSQL += " AND DATASET_NAME not like '%_tab_%'"
            End Select


            For Each dsRow As DataRow In dsTable.Select(COLUMN_PARENT_DATASET_ID & " IS NULL")
                Dim ID As Guid = CType(dsRow(COLUMN_ID), Guid)
                Dim DatasetName As String = dsRow(COLUMN_DATASET_NAME).ToString
                Dim DatasetDisplayName As String = dsRow(COLUMN_DISPLAY_NAME).ToString
                ' A repeated ID is skipped, so each main dataset gets exactly one node list and
                ' Dictionary.Add cannot throw on a duplicate key.
                If m_DataSetNodes.ContainsKey(ID) Then Continue For

                Dim lstTreeNodes As New List(Of TreeNode)
                Dim mainTable As New TreeNode(DatasetDisplayName)
                mainTable.Name = DatasetName
                mainTable.Tag = TABLETYPE_MainTable
                lstTreeNodes.Add(mainTable)

                ' Every node, main or sub, is mapped to its own dataset ID; tvDataSets_AfterSelect
                ' looks it up to filter the columns.
                m_DataSetNodeIDs.Add(mainTable, ID)

                For Each dsSubTableRow As DataRow In dsTable.Select(String.Format(subTableSQL, ID.ToString))
                    Dim subID As Guid = CType(dsSubTableRow(COLUMN_ID), Guid)
                    Dim SubDatasetName As String = dsSubTableRow(COLUMN_DATASET_NAME).ToString
                    Dim SubDatasetDisplayName As String = dsSubTableRow(COLUMN_DISPLAY_NAME).ToString

                    Dim subTableNode As New TreeNode(SubDatasetDisplayName)
                    subTableNode.Name = SubDatasetName
                    subTableNode.Tag = TABLETYPE_SubTable
                    lstTreeNodes.Add(subTableNode)

                    m_DataSetNodeIDs.Add(subTableNode, subID)
                Next
                ' Added after all sub-datasets are collected, so the list starts with the main
                ' node, which cmbDataSets_SelectedIndexChanged selects.
                m_DataSetNodes.Add(ID, lstTreeNodes)
            Next

            'Columns
            Dim columns As DataTable = UniversHelper.GetUniverseColumns(DataSource)

            ' Readable type names are added before the view is bound, so the grid can show them.
            addTypeNamesToUniverseTable(columns)

            ' Sorted by data source and column name. Filtering per dataset happens later through
            ' dgfbColumns.ManualFilter.
            m_ColumnTableView = New DataView(columns, "", "DATASOURCE_DISPLAYNAME,COLUMN_NAME", DataViewRowState.CurrentRows)
            ' The dataset combo is bound after this point, when the node maps already exist,
            ' because binding can raise cmbDataSets_SelectedIndexChanged, which reads
            ' m_DataSetNodes.
            adgColumns.DataSource = m_ColumnTableView

            'Add DataSets to Dropdown
            cmbDataSets.DataSource = New DataView(dsTable, COLUMN_PARENT_DATASET_ID & " IS NULL", COLUMN_DISPLAY_NAME, DataViewRowState.CurrentRows)

        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Laden der Datenquellen.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts DATATYPE_NAME directly after DATATYPE and fills it with a label per type code. For
    ''' example, "dez" becomes "Dezimalzahl", and an unknown or empty code becomes "Andere". Returns
    ''' the same table it changed.
    ''' </summary>
    Private Function addTypeNamesToUniverseTable(table As DataTable)
        table.Columns.Add("DATATYPE_NAME").SetOrdinal(table.Columns("DATATYPE").Ordinal + 1)

        Dim nameOfType As String = "Andere"

        For Each row In table.Rows

            Select Case row("DATATYPE").ToString
                Case "txt"
                    nameOfType = "Text"
                Case "wahr"
                    nameOfType = "Wahrheitswert"
                Case "num"
                    nameOfType = "Zahl"
                Case "dez"
                    nameOfType = "Dezimalzahl"
                Case "pnr"
                    nameOfType = "Personalnummer"
                Case "dat"
                    nameOfType = "Datum"
                Case "int"
                    nameOfType = "Ganzzahl"
                Case Else
                    nameOfType = "Andere"
            End Select
            row("DATATYPE_NAME") = nameOfType
        Next

        Return table
    End Function

    ''' <summary>
    ''' On a dataset choice this fills the tree with the dataset's node list and records the node
    ''' texts in m_ActualDataSetNames. It then selects the main node, which runs
    ''' tvDataSets_AfterSelect, and lists the dataset's templates. The Excel designer is reset on
    ''' every choice: File.Exists returns False for an empty string, so SetExcelTemplateFile only
    ''' clears it.
    ''' </summary>
    Private Sub cmbDataSets_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDataSets.SelectedIndexChanged


        If cmbDataSets.SelectedIndex > -1 Then

            If TypeOf cmbDataSets.SelectedItem Is DataRowView Then
                'Find DataSet TreeNodes
                m_SelectedDataSet = CType(cmbDataSets.SelectedItem, DataRowView)
                If m_DataSetNodes.ContainsKey(CType(m_SelectedDataSet(COLUMN_ID), Guid)) Then
                    Dim lstTreeNodes As List(Of TreeNode) = m_DataSetNodes(CType(m_SelectedDataSet(COLUMN_ID), Guid))

                    m_ActualDataSetNames.Clear()
                    For Each node As TreeNode In lstTreeNodes
                        m_ActualDataSetNames.Add(node.Text)
                    Next

                    'DESIGN WORD Bereich
                    tvDataSets.Nodes.Clear()
                    ' The same TreeNode objects are reused each time a dataset is chosen; Clear
                    ' detaches them first, because a node can belong to only one tree at a time.
                    tvDataSets.Nodes.AddRange(lstTreeNodes.ToArray)
                    tvDataSets.SelectedNode = lstTreeNodes(0)

                    LoadExistingTemplates()

                End If

            End If

            SetExcelTemplateFile(String.Empty)

        End If

    End Sub
    Private Sub tvDataSets_AfterSelect(sender As Object, e As TreeViewEventArgs) _
    Handles tvDataSets.AfterSelect
        ' Shows only the columns of the selected node's dataset and hides columns of type "tab".
        ' For example: DATASET_ID = '<guid of the node>' and DATATYPE <> 'tab'.
        dgfbColumns.ManualFilter =
            String.Format("DATASET_ID = '{0}' and DATATYPE <> 'tab'",
                          m_DataSetNodeIDs(e.Node))
        ' A main node leads to the single-field tab, and a sub-table node to the table tab.
        Select Case e.Node.Tag
            Case TABLETYPE_MainTable
                ActivateSingle()
            Case TABLETYPE_SubTable
                ActivateTable()
        End Select
    End Sub
    ''' <summary>
    ''' Offers format choices only when every selected column has the same DATATYPE, compared
    ''' case-insensitively. Two "dat" columns load m_DatFormats, while a "dat" column together with
    ''' a "num" column clears and disables the combo. The single-field string is rebuilt in every
    ''' case, including an empty selection.
    ''' </summary>
    Private Sub adgColumns_SelectionChanged(sender As Object, e As EventArgs) Handles adgColumns.SelectionChanged
        If adgColumns.SelectedRows.Count > 0 Then
            Dim DataType As String = String.Empty
            Dim sameDataType As Boolean = True
            For Each row As DataGridViewRow In adgColumns.SelectedRows
                Dim drv As DataRowView = CType(row.DataBoundItem, DataRowView)
                If DataType = String.Empty Then
                    DataType = CType(drv("DATATYPE"), String)
                ElseIf DataType.ToLower <> drv("DATATYPE").ToString.ToLower Then
                    sameDataType = False
                    Exit For
                End If
            Next
            If sameDataType Then
                ' Reloading only on a type change keeps the chosen format while the user adds
                ' columns of the same type.
                If DataType.ToLower <> m_LastDataType.ToLower Then
                    'add formatting
                    ClearFormatCombo()
                    Select Case DataType.ToLower
                        Case "dat"
                            cmbFormat.DataSource = m_DatFormats
                            cmbFormat.Enabled = True
                        Case "dez"
                            cmbFormat.DataSource = m_DezFormats
                            cmbFormat.Enabled = True
                        Case Else
                            cmbFormat.DataSource = m_otherFormats
                            cmbFormat.Enabled = True
                    End Select
                    m_LastDataType = DataType
                End If
            Else
                'remove formatting 
                ClearFormatCombo()
                cmbFormat.Enabled = False
                ' Resetting the field makes the next uniform selection reload the list, even if it
                ' has the earlier type.
                m_LastDataType = String.Empty
            End If
        End If
        CreateSingleFieldString()
    End Sub

    ''' <summary>
    ''' Registry lookup and data loading happen at load; the table tab starts disabled, so the
    ''' single-field tab is the only reachable one until a sub-table is selected.
    ''' </summary>
    Private Sub ucReportDesigner_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadWordTemplateRegistrySettings()
        LoadDataSets()
        'deactivate table tab
        tabTable.Enabled = False
    End Sub

#Region "select Word tab on dataset select"
    ''' <summary>
    ''' The target tab is enabled before it is selected, because tabWord_Selecting cancels selection
    ''' of disabled tabs; disabling the other tab afterwards keeps the user from switching by hand.
    ''' </summary>
    Private Sub ActivateSingle()
        If tabWord.SelectedTab IsNot tabSingle Then
            tabSingle.Enabled = True
            tabWord.SelectedTab = tabSingle
            tabTable.Enabled = False
        End If
    End Sub
    Private Sub ActivateTable()
        If tabWord.SelectedTab IsNot tabTable Then
            tabTable.Enabled = True
            tabWord.SelectedTab = tabTable
            tabSingle.Enabled = False
        End If
    End Sub

#End Region

#Region "sort buttons"
    ''' <summary>
    ''' Shows the Word tab control or the Excel panel for the current type; any other type changes
    ''' nothing.
    ''' </summary>
    Private Sub SwitchDesigners()
        Select Case m_SelectedTemplateType.ToLower
            Case TEMPLATETYPE_WORD.ToLower
                tabWord.Visible = True
                panExcelDesigner.Visible = False
                tvDataSets.Enabled = True
            Case TEMPLATETYPE_EXCEL.ToLower
                panExcelDesigner.Visible = True
                tabWord.Visible = False
                ' Only one designer is visible at a time.
                tvDataSets.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Remembers the clicked row for the Up and Down buttons; header clicks (row -1) are ignored.
    ''' </summary>
    Private Sub adgTable_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles adgTable.CellMouseDown
        If e.RowIndex > -1 Then
            m_CurrentRowIndex = e.RowIndex
            EnableSortButtons()
        End If
    End Sub

    ''' <summary>
    ''' With 3 rows, index 0 enables only Down, index 2 only Up and index 1 both; with a single row
    ''' neither is enabled.
    ''' </summary>
    Private Sub EnableSortButtons()
        btnUp.Enabled = (m_CurrentRowIndex > 0)
        btnDown.Enabled = (m_CurrentRowIndex < m_WordTable.Rows.Count - 1)
    End Sub

    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        MoveColumnRowUpDown(-1)
    End Sub

    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        MoveColumnRowUpDown(1)
    End Sub

    ''' <summary>
    ''' Moves the current row by change, -1 for up and +1 for down. The row's values are copied into
    ''' a new row, the old row is removed and the copy is inserted at the new index. For example,
    ''' index 2 with change -1 ends at index 1. The buttons are disabled at the ends, which keeps
    ''' the new index inside the table. Selection, buttons and the table string then follow the new
    ''' position.
    ''' </summary>
    Private Sub MoveColumnRowUpDown(ByVal change As Integer)
        Dim drv As DataRowView = CType(adgTable.Rows(m_CurrentRowIndex).DataBoundItem, DataRowView)
        'Copy Item
        Dim newRow As DataRow = m_WordTable.NewRow
        newRow.ItemArray = drv.Row.ItemArray
        'Remove 
        m_WordTable.Rows.RemoveAt(m_CurrentRowIndex)
        'Add 
        m_CurrentRowIndex += change
        m_WordTable.Rows.InsertAt(newRow, m_CurrentRowIndex)
        adgTable.ClearSelection()
        adgTable.Rows(m_CurrentRowIndex).Selected = True
        EnableSortButtons()
        CreateTableString()
    End Sub

#End Region

#End Region

#Region "Table creation"

    ''' <summary>
    ''' Builds the sub-table placeholder from the selected tree node's Name and the rows in table
    ''' order. Each column name is followed by "(format)" when set and by "[width]" when WIDTH is
    ''' not DBNull, and the columns are joined by "|". Node "A_tab_B" with rows NR (width 20) and
    ''' DAT (format dd.MM.yyyy) gives "{{A_tab_B(NR[20]|DAT(dd.MM.yyyy))}}". An empty table gives an
    ''' empty string.
    ''' </summary>
    Private Sub CreateTableString()
        Dim tablestring As String = ""
        ' HasErrors is set only by the WIDTH check in m_WordTable_ColumnChanged. A non-numeric width
        ' replaces the whole string with the error text and also blocks dragging.
        If m_WordTable.HasErrors Then
            tablestring = WORD_TABLE_ERRORTEXT
        Else
            If m_WordTable.Rows.Count > 0 Then
                tablestring = "{{" + tvDataSets.SelectedNode.Name + "("
                For Each dr As DataRow In m_WordTable.Select("", "", DataViewRowState.CurrentRows)
                    tablestring += dr("COLUMNNAME").ToString
                    If dr("FORMAT").ToString <> String.Empty Then
                        tablestring &= "(" + dr("FORMAT").ToString + ")"
                    End If
                    If Not IsDBNull(dr("WIDTH")) Then
                        tablestring = tablestring & "[" & dr("WIDTH") & "]"
                    End If
                    tablestring += "|"
                Next
                ' Drops the separator left after the last column.
                tablestring = tablestring.TrimEnd("|"c)
                tablestring += ")}}"
            End If
        End If
        m_TableString = tablestring
        tbTable.Text = m_TableString
    End Sub

    ''' <summary>
    ''' Runs on every column change of any row, so the WIDTH check repeats on each edit. "25" or an
    ''' empty value clears the row's errors, while "25px" sets a column error that makes HasErrors
    ''' true. ClearErrors removes all errors of the row.
    ''' </summary>
    Private Sub m_WordTable_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs) Handles m_WordTable.ColumnChanged
        If Not e.Row("WIDTH").ToString = String.Empty Then
            Dim width As String = e.Row("WIDTH").ToString
            Dim test As Integer = 0
            If Not Int32.TryParse(width, test) Then
                e.Row.SetColumnError("WIDTH", "Bitte eine Zahl eingeben.")
            Else
                e.Row.ClearErrors()
            End If
        Else
            e.Row.ClearErrors()
        End If
        CreateTableString()

    End Sub

    ''' <summary>
    ''' Rows deleted through the grid or removed from m_WordTable also rebuild the string here.
    ''' </summary>
    Private Sub adgTable_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles adgTable.RowsRemoved
        CreateTableString()
    End Sub

    ''' <summary>
    ''' Builds a Format menu for FORMAT cells of "dat" and "dez" rows only; other rows and cells get
    ''' no menu. Each item carries the row's DataRowView in its Tag for FormatItemClicked.
    ''' </summary>
    Private Sub adgTable_CellContextMenuStripNeeded(sender As Object, e As DataGridViewCellContextMenuStripNeededEventArgs) Handles adgTable.CellContextMenuStripNeeded
        If e.ColumnIndex = colTabFormat.Index And e.RowIndex >= 0 Then
            Dim drv As DataRowView = CType(adgTable.Rows(e.RowIndex).DataBoundItem, DataRowView)
            Dim datatype As String = drv("DATATYPE").ToString.ToLower
            If datatype = "dat" OrElse datatype = "dez" Then
                If e.ContextMenuStrip Is Nothing Then
                    ' The strip built for the previous request is released before a new one.
                    If m_FormatMenuStrip IsNot Nothing Then m_FormatMenuStrip.Dispose()
                    m_FormatMenuStrip = New ContextMenuStrip
                    e.ContextMenuStrip = m_FormatMenuStrip
                    Dim formatMenu As New ToolStripMenuItem("Format")
                    AddHandler formatMenu.DropDownItemClicked, AddressOf FormatItemClicked

                    Select Case datatype
                        Case "dat"
                            AddFormatItems(formatMenu, m_DatFormats, drv)
                        Case "dez"
                            AddFormatItems(formatMenu, m_DezFormats, drv)
                        Case Else
                            AddFormatItems(formatMenu, m_otherFormats, drv)
                    End Select
                    e.ContextMenuStrip.Items.Add(formatMenu)
                End If
            End If
        End If
    End Sub
    Private Sub AddFormatItems(menuItem As ToolStripMenuItem, formats As List(Of String), drv As DataRowView)
        For Each format As String In formats
            menuItem.DropDownItems.Add(format).Tag = drv
        Next
    End Sub
    ''' <summary>
    ''' Writing FORMAT through the DataRowView raises m_WordTable.ColumnChanged, which rebuilds the
    ''' table string.
    ''' </summary>
    Private Sub FormatItemClicked(sender As Object, e As ToolStripItemClickedEventArgs)
        If TypeOf e.ClickedItem.Tag Is DataRowView Then
            Dim drv As DataRowView = CType(e.ClickedItem.Tag, DataRowView)
            drv("FORMAT") = e.ClickedItem.Text
        End If
    End Sub

    ''' <summary>
    ''' Copies the last built string, which is the error text while WIDTH errors exist.
    ''' </summary>
    Private Sub btnCopyTable_Click(sender As Object, e As EventArgs) Handles btnCopyTable.Click
        Try
            Utilites.Clipboard.SetText(m_TableString)
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Kopieren in die Zwischenablage.", ex)
        End Try
    End Sub

#End Region

#Region "Single String creation"
    ''' <summary>
    ''' Builds one {{REPORT_COLUMN_NAME(format)}} per selected column, joined by the separator text,
    ''' from the highest SelectedRows index down to 0. With SelectedRows(1)=X, SelectedRows(0)=Y,
    ''' format "0.00" and separator ";", it builds "{{X(0.00)}};{{Y(0.00)}};", and trimming the
    ''' separator's length gives "{{X(0.00)}};{{Y(0.00)}}". The same format applies to every field,
    ''' an empty format adds no brackets, and an empty separator trims nothing.
    ''' </summary>
    Private Sub CreateSingleFieldString()
        Dim FieldString As String = ""
        If adgColumns.SelectedRows.Count > 0 Then
            For i As Integer = adgColumns.SelectedRows.Count - 1 To 0 Step -1
                Dim drv As DataRowView = CType(adgColumns.SelectedRows(i).DataBoundItem, DataRowView)
                FieldString &= "{{" + drv(COLUMN_REPORT_COLUMN_NAME).ToString

                If cmbFormat.Text <> String.Empty Then
                    FieldString &= "(" + cmbFormat.Text + ")"
                End If

                FieldString &= "}}" + cmbSeparator.Text

            Next

            'remove last separator
            FieldString = FieldString.Substring(0, FieldString.Length - cmbSeparator.Text.Length)
        End If
        m_SingleFieldString = FieldString
        tbSingleField.Text = m_SingleFieldString
    End Sub

    ''' <summary>
    ''' Both the format combo and the separator combo rebuild the string on each text change, typed
    ''' text included.
    ''' </summary>
    Private Sub cmbFormat_TextChanged(sender As Object, e As EventArgs) Handles cmbFormat.TextChanged, cmbSeparator.TextChanged
        CreateSingleFieldString()
    End Sub

    ''' <summary>
    ''' Unbinds the list and empties the text, so no earlier format stays in the placeholder.
    ''' </summary>
    Private Sub ClearFormatCombo()
        cmbFormat.DataSource = Nothing
        cmbFormat.Text = String.Empty
    End Sub

    Private Sub btnCopySingle_Click(sender As Object, e As EventArgs) Handles btnCopySingle.Click
        Try
            Utilites.Clipboard.SetText(m_SingleFieldString)
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Kopieren in die Zwischenablage.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a text drag, so a target that accepts text receives the placeholder; nothing happens
    ''' while the string is empty.
    ''' </summary>
    Private Sub lbDragSingle_MouseDown(sender As Object, e As MouseEventArgs) Handles lbDragSingle.MouseDown
        If m_SingleFieldString <> String.Empty Then
            lbDragSingle.DoDragDrop(m_SingleFieldString, DragDropEffects.Copy)
        End If
    End Sub
#End Region

#Region "Table drag /drop"
    ''' <summary>
    ''' Empty marker type: the drag carries only its type, and the drop handlers read
    ''' adgColumns.SelectedRows at drop time. The Word table and the Excel grids accept only this
    ''' type, so they refuse drags of other data.
    ''' </summary>
    Private Class InternalDataRowViewDragDrop
    End Class
    ''' <summary>
    ''' The drag starts only from a data row while rows are selected.
    ''' </summary>
    Private Sub adgColumns_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles adgColumns.CellMouseDown
        If e.RowIndex >= 0 AndAlso adgColumns.SelectedRows.Count > 0 Then
            adgColumns.DoDragDrop(New InternalDataRowViewDragDrop, DragDropEffects.Copy)
        End If
    End Sub
    Private Sub adgTable_DragEnter(sender As Object, e As DragEventArgs) Handles adgTable.DragEnter
        If e.Data.GetDataPresent(GetType(InternalDataRowViewDragDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Adds one row per selected column, from the highest SelectedRows index down, with an empty
    ''' FORMAT and a DBNull WIDTH, so no width bracket appears until one is entered. Rows are added
    ''' only when the column source has both name columns. The sort buttons are refreshed only when
    ''' both are off, as after the first drop into an empty table.
    ''' </summary>
    Private Sub adgTable_DragDrop(sender As Object, e As DragEventArgs) Handles adgTable.DragDrop
        If e.Data.GetDataPresent(GetType(InternalDataRowViewDragDrop)) Then
            If (adgColumns.SelectedRows.Count > 0) Then
                For i As Integer = adgColumns.SelectedRows.Count - 1 To 0 Step -1
                    Dim drv As DataRowView = CType(adgColumns.SelectedRows(i).DataBoundItem, DataRowView)
                    If drv.Row.Table.Columns.Contains(COLUMN_REPORT_COLUMN_NAME) AndAlso drv.Row.Table.Columns.Contains(COLUMN_COLUMN_DISPLAY_NAME) Then
                        m_WordTable.Rows.Add(
                            drv(COLUMN_REPORT_COLUMN_NAME).ToString,
                            drv(COLUMN_COLUMN_DISPLAY_NAME).ToString,
                            DBNull.Value,
                            String.Empty,
                            drv("DATATYPE").ToString
                            )
                    End If
                Next
                If Not btnUp.Enabled AndAlso Not btnDown.Enabled Then
                    EnableSortButtons()
                End If
                CreateTableString()
            End If
        End If
    End Sub
    Private Sub lbDropTable_DragEnter(sender As Object, e As DragEventArgs)

    End Sub
    ''' <summary>
    ''' No drag while WIDTH errors exist or while no table string has been built.
    ''' </summary>
    Private Sub lbDragTable_MouseDown(sender As Object, e As MouseEventArgs) Handles lbDragTable.MouseDown
        If Not m_WordTable.HasErrors AndAlso m_TableString <> String.Empty Then
            lbDragTable.DoDragDrop(m_TableString, DragDropEffects.Copy)
        End If
    End Sub
#End Region

#Region "template view Drag / Drop"

    ''' <summary>
    ''' Accepts file lists and virtual file descriptors; for other data the effect is left
    ''' unchanged.
    ''' </summary>
    Private Sub tvTemplates_DragEnter(sender As Object, e As DragEventArgs) Handles tvTemplates.DragEnter

        Dim formats As String() = e.Data.GetFormats()
        If formats.Contains(DROPDATA_FileDrop) OrElse formats.Contains(DROPDATA_FileGroupDescriptorW) Then
            e.Effect = DragDropEffects.All
        End If

    End Sub

    ''' <summary>
    ''' Copies dropped templates into Template_Path and reloads the list. Files from disk are taken
    ''' only with a matching extension, only from a folder other than Template_Path (compared
    ''' case-insensitively), and only if that folder exists. Virtual files are read by index: the
    ''' i-th descriptor name pairs with the i-th "FileContents" stream, whose bytes are written to
    ''' Template_Path. In both cases an existing file is replaced only after the user confirms.
    ''' </summary>
    Private Sub tvTemplates_DragDrop(sender As Object, e As DragEventArgs) Handles tvTemplates.DragDrop
        Try
            Dim formats As String() = e.Data.GetFormats()
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then 'Desktop

                Dim file_list As String() = e.Data.GetData(DROPDATA_FileDrop)

                For Each filestr As String In file_list
                    Dim droppedFile As New IO.FileInfo(filestr)

                    If Template_Ext.Contains(droppedFile.Extension.ToLower) AndAlso
                        droppedFile.DirectoryName.ToLower <> Template_Path.ToLower Then
                        If Directory.Exists(Template_Path) Then
                            Dim newFile As String = Path.Combine(Template_Path, droppedFile.Name)
                            ' OrElse asks only when the target already exists; a missing target is
                            ' copied without a question.
                            If Not File.Exists(newFile) OrElse MsgBox(String.Format(FILE_EXISTING_MSG, droppedFile.Name), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                                droppedFile.CopyTo(newFile, True)
                            End If
                        End If
                    End If

                Next

            ElseIf e.Data.GetDataPresent(DROPDATA_FileGroupDescriptorW) Then 'OUTLOOK ATTACMENT
                Dim outlookDataObj As New ISH.DragDrop.OutlookDataObject(CType(e.Data, System.Windows.Forms.DataObject))

                Dim filenames As String() = outlookDataObj.GetData(DROPDATA_FileGroupDescriptorW)

                For i As Integer = 0 To filenames.Length() - 1
                    Dim attachedFile As New IO.FileInfo(filenames(i))
                    If Template_Ext.Contains(attachedFile.Extension.ToLower) Then
                        Dim filestream As IO.MemoryStream = outlookDataObj.GetData("FileContents", i)

                        If Not filestream Is Nothing Then

                            Dim newFile As String = Path.Combine(Template_Path, filenames(i))
                            If Not File.Exists(newFile) OrElse MsgBox(String.Format(FILE_EXISTING_MSG, filenames(i)), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                                ' A VB array bound is the last index, so Length - 1 gives an array
                                ' of exactly Length bytes.
                                Dim ary(filestream.Length - 1) As Byte
                                filestream.Read(ary, 0, filestream.Length)
                                File.WriteAllBytes(newFile, ary)
                            End If

                        End If

                    End If

                Next

            End If
            ' Reloads after every drop, so copied or overwritten files appear with their nodes and
            ' context menus.
            LoadExistingTemplates()
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Hinzufügen der Vorlagen.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the Edit commands for the Word and Excel template extensions; the .xltx result also
    ''' serves .xlsx files, because Exe_Path depends only on the type.
    ''' </summary>
    Private Sub LoadWordTemplateRegistrySettings()
        LoadTemplateRegistrySettings(WORD_TEMPLATE_EXT, m_WordExePath, m_WordArgument)
        LoadTemplateRegistrySettings(EXCEL_TEMPLATE_EXT, m_ExcelExePath, m_ExcelArgument)
    End Sub

    ''' <summary>
    ''' Reads the class name from the default value of HKEY_CLASSES_ROOT\&lt;ext&gt;, then the
    ''' default value of &lt;class&gt;\shell\Edit\command, and splits that command at its first two
    ''' quotes. "\"C:\app\x.exe\" /n \"%1\"" yields exePath C:\app\x.exe and arguments " /n \"%1\"".
    ''' If either value is empty, the ByRef targets keep their old values; errors are shown.
    ''' </summary>
    Private Sub LoadTemplateRegistrySettings(ext As String, ByRef exePath As String, ByRef arguments As String)
        Try

            Dim wordtype As String = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & ext, "", String.Empty).ToString
            If Not String.IsNullOrEmpty(wordtype) Then
                Dim openCommand As String = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & wordtype & "\shell\Edit\command", "", String.Empty).ToString
                If Not String.IsNullOrEmpty(openCommand) Then
                    Dim index1 As Integer = openCommand.IndexOf("""", 0)
                    Dim index2 As Integer = openCommand.IndexOf("""", index1 + 1)
                    exePath = openCommand.Substring(index1 + 1, index2 - index1 - 1)
                    arguments = openCommand.Substring(index2 + 1, openCommand.Length - index2 - 1)
                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Abfragen der Konfiguration für Word Vorlagen.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists files named "&lt;DATASET_NAME&gt;_*&lt;ext&gt;" for each extension of the current
    ''' type, skipping names that start with "~$". Each node's Name is the file name, used as the
    ''' key by open, rename, delete and the Excel designer; its Text is the name without dataset
    ''' prefix and extension. Nothing changes when no dataset is selected or its name is empty, and
    ''' a missing folder leaves the list empty.
    ''' </summary>
    Private Sub LoadExistingTemplates()
        Try
            If (Not m_SelectedDataSet Is Nothing) AndAlso (m_SelectedDataSet(COLUMN_DATASET_NAME).ToString <> String.Empty) Then
                tvTemplates.Nodes.Clear()
                If System.IO.Directory.Exists(Template_Path) Then
                    Dim templateFolderInfo As New IO.DirectoryInfo(Template_Path)
                    Dim correctFiles As New List(Of IO.FileInfo)
                    For Each ext As String In Template_Ext
                        correctFiles.AddRange(templateFolderInfo.GetFiles(m_SelectedDataSet(COLUMN_DATASET_NAME).ToString & "_*" & ext))
                    Next

                    For Each templateFile As IO.FileInfo In correctFiles
                        'ignore temp files
                        If Not templateFile.Name.StartsWith("~$") Then
                            addContextMenuToTreeNodes(tvTemplates.Nodes.Add(templateFile.Name, GetTemplateNameWithoutPrefixAndExtension(templateFile.Name)))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Laden der Vorlagen.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected template with the registry Edit command of the current type.
    ''' </summary>
    Private Sub tvTemplates_DoubleClick(sender As Object, e As EventArgs) Handles tvTemplates.DoubleClick
        If Not tvTemplates.SelectedNode Is Nothing Then
            OpenTemplate(Path.Combine(Template_Path, tvTemplates.SelectedNode.Name), Exe_Path, Exe_Arguments)
        End If
    End Sub

    ''' <summary>
    ''' "%1" in the arguments is replaced by the path; otherwise the path is appended in quotes. For
    ''' example, " /n \"%1\"" with C:\r\A_x.dotx gives " /n \"C:\r\A_x.dotx\"". Errors go to
    ''' LogHandler.LogError rather than ShowError.
    ''' </summary>
    Private Sub OpenTemplate(ByVal fileName As String, exePath As String, ByVal arguments As String)
        Try
            ' Opening the document in the associated application
            Dim myprocess As New Process()
            myprocess.StartInfo.FileName = exePath
            If arguments.Contains("%1") Then
                myprocess.StartInfo.Arguments = arguments.Replace("%1", fileName)
            Else
                myprocess.StartInfo.Arguments = arguments & " """ & fileName & """"
            End If

            myprocess.Start()

        Catch ex As Exception
            LogHandler.LogError(GetType(ucReportDesigner), "Fehler beim Öffnen der Vorlage.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 after the file is deleted and its node removed, or 1 after a logged failure;
    ''' conMenu_Click tests for 0. The node is removed only if File.Delete did not throw.
    ''' </summary>
    Function deleteTemplate(ByVal fileName As String, ByVal node As TreeNode)
        Try
            File.Delete(fileName)
            tvTemplates.Nodes.Remove(node)
            Return 0
        Catch ex As Exception
            LogHandler.LogError(GetType(ucReportDesigner), "Fehler beim Löschen der Vorlage.", ex)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Creates "&lt;DATASET_NAME&gt;_TEMPLATE" with .dotx or .xlsx and puts its node into label
    ''' edit, so the user names it at once through tvTemplates_AfterLabelEdit. A Word template
    ''' starts as an empty file. An Excel workbook gets one worksheet per name in
    ''' m_ActualDataSetNames, which SetExcelTemplateFile later shows as editable tabs. An existing
    ''' file is replaced only after confirmation.
    ''' </summary>
    Private Sub btnNewTemplate_Click(sender As Object, e As EventArgs) Handles btnNewTemplate.Click
        Try
            Dim fileName As String = String.Empty

            If m_SelectedTemplateType = TEMPLATETYPE_WORD Then
                fileName = m_SelectedDataSet(COLUMN_DATASET_NAME).ToString & "_TEMPLATE.dotx"
            ElseIf m_SelectedTemplateType = TEMPLATETYPE_EXCEL Then
                fileName = m_SelectedDataSet(COLUMN_DATASET_NAME).ToString & "_TEMPLATE.xlsx"
            End If

            Dim filePath As String = Path.Combine(Template_Path, fileName)

            If (Not File.Exists(filePath)) OrElse MsgBox(String.Format(FILE_EXISTING_MSG, fileName), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then

                'create file
                If m_SelectedTemplateType.ToLower = TEMPLATETYPE_WORD.ToLower Then

                    ' File.Create truncates an existing file, and Close releases the handle so the
                    ' file can be opened or renamed.
                    File.Create(filePath).Close()

                ElseIf m_SelectedTemplateType.ToLower = TEMPLATETYPE_EXCEL.ToLower Then

                    ' The old workbook is deleted so that ExcelPackage starts an empty workbook
                    ' instead of opening the existing one.
                    If File.Exists(filePath) Then
                        File.Delete(filePath)
                    End If

                    Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(filePath))

                        For Each setName In m_ActualDataSetNames
                            p.Workbook.Worksheets.Add(setName)
                        Next

                        p.Save()
                    End Using
                End If

                Dim newNode As TreeNode = Nothing
                ' An overwritten template already has a node under its file name, and that node is
                ' reused.
                If tvTemplates.Nodes.ContainsKey(fileName) Then
                    newNode = tvTemplates.Nodes(fileName)
                Else
                    newNode = tvTemplates.Nodes.Add(fileName, GetTemplateNameWithoutPrefixAndExtension(fileName))
                    addContextMenuToTreeNodes(newNode)
                End If

                newNode.BeginEdit()

            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Erstellen der Vorlage.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Gives each template node its own menu with Öffnen, Umbenennen and Löschen; conMenu_Click
    ''' dispatches on the item text, so the texts here and there must match.
    ''' </summary>
    Private Sub addContextMenuToTreeNodes(node As TreeNode)
        Dim conMenu As New ContextMenuStrip
        Dim openToolStrip As New ToolStripMenuItem
        openToolStrip.Text = "Öffnen"
        Dim renameToolStrip As New ToolStripMenuItem
        renameToolStrip.Text = "Umbenennen"
        Dim deleteToolStrip As New ToolStripMenuItem
        deleteToolStrip.Text = "Löschen"

        AddHandler conMenu.ItemClicked, AddressOf conMenu_Click


        conMenu.Items.AddRange(New ToolStripMenuItem() {openToolStrip, renameToolStrip, deleteToolStrip})
        node.ContextMenuStrip = conMenu
    End Sub

    ''' <summary>
    ''' Strips "&lt;DATASET_NAME&gt;_" and the extension with Replace, which removes every
    ''' occurrence, not only the leading one. With dataset ORDERS, "ORDERS_TEMPLATE.xlsx" becomes
    ''' "TEMPLATE". Needs a selected dataset.
    ''' </summary>
    Private Function GetTemplateNameWithoutPrefixAndExtension(fileName As String) As String
        Dim fInfo As New FileInfo(Path.Combine(Template_Path, fileName))

        Return fInfo.Name.Replace(m_SelectedDataSet(COLUMN_DATASET_NAME).ToString & "_", "").Replace(fInfo.Extension, "")
    End Function

    ''' <summary>
    ''' Renames the file to "&lt;DATASET_NAME&gt;_&lt;label&gt;&lt;old extension&gt;" and updates
    ''' the node's Name key; the tree then shows the new label. Label "Monat" on
    ''' ORDERS_TEMPLATE.dotx gives ORDERS_Monat.dotx. Invalid file-name characters, an existing
    ''' target or a missing source cancel the edit, which restores the old label. An edit without
    ''' changes passes Nothing as Label, which VB's = treats as equal to String.Empty, so nothing
    ''' happens.
    ''' </summary>
    Private Sub tvTemplates_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles tvTemplates.AfterLabelEdit
        Try
            If Not e.Label = String.Empty Then
                ' Rename Node
                Dim bHasInvalidChars As Boolean = False
                Dim sInvalChars As Char() = Path.GetInvalidFileNameChars()
                For Each c As Char In sInvalChars
                    If e.Label.Contains(c) = True Then
                        bHasInvalidChars = True
                        MsgBox("Der neue Name enthält ein ungültiges Zeichen.", MsgBoxStyle.Exclamation)
                        Exit For
                    End If
                Next
                If bHasInvalidChars = False Then
                    Dim actualFilePath As String = Path.Combine(Template_Path, e.Node.Name)
                    Dim fi As New FileInfo(actualFilePath)
                    Dim newFilePath As String = Path.Combine(Template_Path,
                        m_SelectedDataSet(COLUMN_DATASET_NAME).ToString & "_" & e.Label & fi.Extension)
                    If File.Exists(actualFilePath) Then
                        If Not File.Exists(newFilePath) Then
                            fi.MoveTo(newFilePath)
                            e.Node.Name = fi.Name
                        Else
                            MsgBox("Die Datei kann nicht umbenannt werden, da eine Datei mit dem selben Dateinamen bereits existiert.", MsgBoxStyle.Information)
                            e.CancelEdit = True
                        End If
                    Else
                        MsgBox("Die Datei existiert nicht mehr.", MsgBoxStyle.Information)
                        e.CancelEdit = True
                    End If
                Else
                    e.CancelEdit = True
                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Umbenennen der Vorlage.", ex)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' The type is stored before LoadDataSets, because the sub-dataset filter, Template_Path and
    ''' Template_Ext all read it. Templates are reloaded explicitly, so the list follows the new
    ''' folder even when the dataset choice stays the same. Nothing loads while DataSource is unset.
    ''' </summary>
    Private Sub cmbTemplateTypes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTemplateTypes.SelectedIndexChanged
        m_SelectedTemplateType = cmbTemplateTypes.Text

        'LoadTemplates
        If DataSource IsNot Nothing Then
            LoadDataSets()
            LoadExistingTemplates()
            SwitchDesigners()
        End If
    End Sub


    ''' <summary>
    ''' Loads the chosen file into the Excel designer; for a .dotx or .xltx file the designer shows
    ''' lbMsgXltx instead of tables.
    ''' </summary>
    Private Sub tvTemplates_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvTemplates.AfterSelect

        SetExcelTemplateFile(Path.Combine(Template_Path, tvTemplates.SelectedNode.Name))

    End Sub

#Region "Excel templates"

    ''' <summary>
    ''' Full path of the file shown in the Excel designer, or empty when none is shown;
    ''' cmdSaveExcel_Click writes back to it.
    ''' </summary>
    Private m_ActualExcelFile As String

    ''' <summary>
    ''' Clears all Excel tabs and maps first, so a missing file or an error leaves an empty designer
    ''' with saving disabled. Only .xlsx files are read. Every worksheet named like an entry of
    ''' m_ActualDataSetNames becomes a tab whose grid gets one row per used column, with the display
    ''' name from row 2 and the column name from row 1. A1 "NR" and A2 "Nummer" become the row
    ''' (Nummer, NR). Other worksheets are neither shown nor touched on save.
    ''' </summary>
    Public Sub SetExcelTemplateFile(fileName As String)

        m_ActualExcelFile = String.Empty
        cmdSaveExcel.Enabled = False
        ClearExcelTablesDicts()
        noFileLabel.BringToFront()

        Try

            If Not File.Exists(fileName) Then Return

            m_ActualExcelFile = fileName

            Dim xlInfo As New FileInfo(m_ActualExcelFile)

            If xlInfo.Extension.ToLower = EXCEL_EXT.ToLower Then
                Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(m_ActualExcelFile))

                    For Each sheet In p.Workbook.Worksheets
                        Dim sheetName As String = sheet.Name
                        If m_ActualDataSetNames.Contains(sheetName) Then
                            'create Tab
                            Dim newPage As New TabPage(sheetName)

                            tabExcelTables.TabPages.Add(newPage)

                            Dim dgv = AddExcelDataGridView(newPage)

                            'add up/down buttons
                            AddUpDownButtons(newPage, dgv)

                            ' Dimension is Nothing for an empty worksheet, which then gets an
                            ' empty grid.
                            If Not sheet.Dimension Is Nothing Then
                                For colNumber As Integer = 1 To sheet.Dimension.End.Column
                                    'Cells are one based
                                    dgv.Rows.Add(sheet.Cells(2, colNumber).Text, sheet.Cells(1, colNumber).Text)
                                Next
                            End If

                            ' Keyed by worksheet name; cmdSaveExcel_Click writes one worksheet per
                            ' key.
                            m_ExcelTableGridViews.Add(sheet.Name, dgv)
                        End If

                    Next
                End Using


                tabExcelTables.Visible = True
                lbMsgXltx.Visible = False
                noFileLabel.Visible = False
                cmdSaveExcel.Enabled = True

            Else
                tabExcelTables.Visible = False
                lbMsgXltx.Visible = True
                noFileLabel.BringToFront()
            End If


        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Laden der Vorlage.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps each Up/Down button to the grid it moves rows in; ExcelUpDown_Click looks the grid up
    ''' here.
    ''' </summary>
    Private m_ExcelUpDownButtonDGVDict As New Dictionary(Of Button, DataGridView)
    ''' <summary>
    ''' Maps a grid to {up, down}; EnableExcelSortButtons reads index 0 as up and index 1 as down.
    ''' </summary>
    Private m_ExcelDGVUpDownButtonsDict As New Dictionary(Of DataGridView, Button())
    ''' <summary>
    ''' Current row per grid; -1 means no row has been clicked yet.
    ''' </summary>
    Private m_ExcelCurrentRowDict As New Dictionary(Of DataGridView, Integer)
    ''' <summary>
    ''' Worksheet name to grid; also decides which datasets can still be dropped as new tabs.
    ''' </summary>
    Private m_ExcelTableGridViews As New Dictionary(Of String, DataGridView)

    ''' <summary>
    ''' Disposing the grids and clearing all four maps before another file loads keeps buttons and
    ''' row indexes from pointing at removed grids.
    ''' </summary>
    Private Sub ClearExcelTablesDicts()
        tabExcelTables.TabPages.Clear()

        For Each dgv In m_ExcelTableGridViews.Values
            dgv.Dispose()
        Next

        m_ExcelTableGridViews.Clear()
        m_ExcelUpDownButtonDGVDict.Clear()

        m_ExcelDGVUpDownButtonsDict.Clear()
        m_ExcelCurrentRowDict.Clear()
    End Sub

    ''' <summary>
    ''' Places the new buttons at the positions of btnUp and btnDown. Their Tag holds the move
    ''' direction (-1 or +1) that ExcelUpDown_Click passes on. Both start disabled until a row is
    ''' clicked.
    ''' </summary>
    Private Sub AddUpDownButtons(tabPage As TabPage, dgv As DataGridView)
        Dim upButton As New Button
        upButton.Enabled = False
        upButton.Font = New Drawing.Font("Microsoft Sans Serif", 11.0!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
        upButton.Height = btnUp.Height
        upButton.Left = btnUp.Left
        upButton.Name = "btnUp"
        upButton.Size = New Drawing.Size(23, 23)
        upButton.TabIndex = 5
        upButton.Tag = -1
        upButton.Text = "˄"
        upButton.Top = btnUp.Top
        upButton.UseVisualStyleBackColor = True
        upButton.Width = 23
        ToolTip1.SetToolTip(upButton, ToolTip1.GetToolTip(btnUp))

        Dim downButton As New Button
        downButton.Enabled = False
        downButton.Font = New Drawing.Font("Microsoft Sans Serif", 11.0!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
        downButton.Height = btnDown.Height
        downButton.Left = btnDown.Left
        downButton.Name = "btnDown"
        downButton.Size = btnDown.Size
        downButton.TabIndex = 6
        downButton.Tag = 1
        downButton.Text = btnDown.Text
        downButton.Top = btnDown.Top
        downButton.UseVisualStyleBackColor = True
        ToolTip1.SetToolTip(downButton, ToolTip1.GetToolTip(btnDown))

        AddHandler upButton.Click, AddressOf ExcelUpDown_Click
        AddHandler downButton.Click, AddressOf ExcelUpDown_Click

        tabPage.Controls.Add(upButton)
        tabPage.Controls.Add(downButton)

        m_ExcelUpDownButtonDGVDict.Add(upButton, dgv)
        m_ExcelUpDownButtonDGVDict.Add(downButton, dgv)

        m_ExcelDGVUpDownButtonsDict.Add(dgv, {upButton, downButton})

    End Sub

    Private Sub ExcelUpDown_Click(sender As Object, e As EventArgs)
        MoveExcelColumnRowUpDown(CType(CType(sender, Button).Tag, Integer), m_ExcelUpDownButtonDGVDict(CType(sender, Button)))
    End Sub

    ''' <summary>
    ''' Removes the current row object and inserts the same object at the current index plus change;
    ''' index 0 with +1 ends at index 1. This relies on the buttons being enabled only while the
    ''' target index exists.
    ''' </summary>
    Private Sub MoveExcelColumnRowUpDown(ByVal change As Integer, dgv As DataGridView)

        'Copy Item
        Dim newRow As DataGridViewRow = dgv.Rows(m_ExcelCurrentRowDict(dgv))


        'Remove 
        dgv.Rows.RemoveAt(m_ExcelCurrentRowDict(dgv))

        m_ExcelCurrentRowDict(dgv) += change

        dgv.Rows.Insert(m_ExcelCurrentRowDict(dgv), newRow)

        dgv.ClearSelection()
        dgv.Rows(m_ExcelCurrentRowDict(dgv)).Selected = True
        EnableExcelSortButtons(dgv)
        CreateTableString()
    End Sub

    ''' <summary>
    ''' Registers -1 for a grid with no current row; at -1 the buttons keep their current state.
    ''' </summary>
    Private Sub EnableExcelSortButtons(dgv As DataGridView)

        If Not m_ExcelCurrentRowDict.ContainsKey(dgv) Then m_ExcelCurrentRowDict.Add(dgv, -1)

        If m_ExcelCurrentRowDict(dgv) > -1 Then

            Dim upButton As Button = m_ExcelDGVUpDownButtonsDict(dgv)(0)
            Dim downButton As Button = m_ExcelDGVUpDownButtonsDict(dgv)(1)

            upButton.Enabled = (m_ExcelCurrentRowDict(dgv) > 0)
            downButton.Enabled = (m_ExcelCurrentRowDict(dgv) < dgv.Rows.Count - 1)
        End If

    End Sub

    ''' <summary>
    ''' Creates an unbound grid sized to the tab page and placed like adgTable. Its columns are the
    ''' display name, the read-only column name, a fill column and a delete image column shown
    ''' first. Sorting is disabled, so rows keep the order set by drops and Up/Down, which is the
    ''' worksheet column order written on save. The drag, mouse-down and click handlers are attached
    ''' here.
    ''' </summary>
    Private Function AddExcelDataGridView(tabPage As TabPage) As DataGridView
        Dim dgvExcelTable As New DataGridView

        dgvExcelTable.Anchor = adgTable.Anchor
        dgvExcelTable.Top = adgTable.Top
        dgvExcelTable.Left = adgTable.Left
        dgvExcelTable.Width = tabPage.Width - 12
        dgvExcelTable.Height = tabPage.Height - 5

        'Table DGV Style
        dgvExcelTable.AllowUserToAddRows = False
        dgvExcelTable.AllowDrop = True
        dgvExcelTable.AllowUserToDeleteRows = True
        dgvExcelTable.AllowUserToResizeRows = False

        Dim DefaultCellStyle1 As New DataGridViewCellStyle()
        Dim ColumnHeadersDefaultCellStyle1 As New DataGridViewCellStyle()
        Dim DefaultCellStyle2 As New DataGridViewCellStyle()
        Dim RowHeadersDefaultCellStyle1 As New DataGridViewCellStyle()

        DefaultCellStyle1.BackColor = Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(223, Byte), Integer))

        dgvExcelTable.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        dgvExcelTable.BackgroundColor = Color.White
        dgvExcelTable.BorderStyle = BorderStyle.None

        ColumnHeadersDefaultCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        ColumnHeadersDefaultCellStyle1.BackColor = Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        ColumnHeadersDefaultCellStyle1.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        ColumnHeadersDefaultCellStyle1.ForeColor = SystemColors.WindowText
        ColumnHeadersDefaultCellStyle1.SelectionBackColor = SystemColors.Highlight
        ColumnHeadersDefaultCellStyle1.SelectionForeColor = SystemColors.HighlightText
        ColumnHeadersDefaultCellStyle1.WrapMode = DataGridViewTriState.[True]

        dgvExcelTable.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DefaultCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft
        DefaultCellStyle2.BackColor = SystemColors.Window
        DefaultCellStyle2.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        DefaultCellStyle2.ForeColor = SystemColors.ControlText
        DefaultCellStyle2.SelectionBackColor = Color.Khaki
        DefaultCellStyle2.SelectionForeColor = SystemColors.ControlText
        DefaultCellStyle2.WrapMode = DataGridViewTriState.[False]

        dgvExcelTable.EnableHeadersVisualStyles = False
        RowHeadersDefaultCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        RowHeadersDefaultCellStyle1.BackColor = SystemColors.Control
        RowHeadersDefaultCellStyle1.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        RowHeadersDefaultCellStyle1.ForeColor = SystemColors.WindowText
        RowHeadersDefaultCellStyle1.SelectionBackColor = SystemColors.Highlight
        RowHeadersDefaultCellStyle1.SelectionForeColor = SystemColors.HighlightText
        RowHeadersDefaultCellStyle1.WrapMode = DataGridViewTriState.[True]

        dgvExcelTable.RowHeadersWidth = 25
        dgvExcelTable.MultiSelect = True

        'TABLE COLUMNS
        dgvExcelTable.Columns.Add("colExcelDisplayName", "Name")
        dgvExcelTable.Columns.Add("colExcelColumnName", "Spaltenname")
        dgvExcelTable.Columns.Add("colExcelFill", "")
        dgvExcelTable.Columns("colExcelColumnName").ReadOnly = True
        dgvExcelTable.Columns("colExcelFill").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        'ADD DELETE BUTTON
        Dim btn As New DataGridViewImageColumn
        btn.Image = My.Resources.i_del
        btn.Name = "colDelete"
        btn.Width = 30
        btn.HeaderText = ""
        dgvExcelTable.Columns.Add(btn)
        dgvExcelTable.Columns("colDelete").DisplayIndex = 0

        For Each col As DataGridViewColumn In dgvExcelTable.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        AddHandler dgvExcelTable.DragEnter, AddressOf dgExcelTable_DragEnter
        AddHandler dgvExcelTable.DragDrop, AddressOf dgExcelTable_DragDrop
        AddHandler dgvExcelTable.CellMouseDown, AddressOf Excel_CellMouseDown
        AddHandler dgvExcelTable.CellClick, AddressOf dgExcelTable_CellClick

        tabPage.Controls.Add(dgvExcelTable)
        Return dgvExcelTable
    End Function

    ''' <summary>
    ''' Stores the clicked row for this grid; header rows (-1) are ignored.
    ''' </summary>
    Private Sub Excel_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.RowIndex > -1 Then
            If Not m_ExcelCurrentRowDict.ContainsKey(CType(sender, DataGridView)) Then
                m_ExcelCurrentRowDict.Add(CType(sender, DataGridView), e.RowIndex)
            Else
                m_ExcelCurrentRowDict(CType(sender, DataGridView)) = e.RowIndex
            End If

            EnableExcelSortButtons(CType(sender, DataGridView))
        End If
    End Sub


    Private Sub dgExcelTable_DragEnter(sender As Object, e As DragEventArgs)
        If e.Data.GetDataPresent(GetType(InternalDataRowViewDragDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Adds one grid row per selected column as (display name, report column name), matching the
    ''' grid's first two columns. The buttons are refreshed only when both are off; with no current
    ''' row yet, EnableExcelSortButtons registers -1 and leaves them off.
    ''' </summary>
    Private Sub dgExcelTable_DragDrop(sender As Object, e As DragEventArgs)
        If e.Data.GetDataPresent(GetType(InternalDataRowViewDragDrop)) Then
            If (adgColumns.SelectedRows.Count > 0) Then
                For i As Integer = adgColumns.SelectedRows.Count - 1 To 0 Step -1
                    Dim drv As DataRowView = CType(adgColumns.SelectedRows(i).DataBoundItem, DataRowView)
                    CType(sender, DataGridView).Rows.Add(
                        drv(COLUMN_COLUMN_DISPLAY_NAME).ToString,
                        drv(COLUMN_REPORT_COLUMN_NAME).ToString
                        )
                Next
                If Not m_ExcelDGVUpDownButtonsDict(CType(sender, DataGridView))(0).Enabled _
                    AndAlso Not m_ExcelDGVUpDownButtonsDict(CType(sender, DataGridView))(1).Enabled Then
                    EnableExcelSortButtons(CType(sender, DataGridView))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Header clicks are ignored, and a click in colDelete removes that row at once.
    ''' </summary>
    Private Sub dgExcelTable_CellClick(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex = CType(sender, DataGridView).NewRowIndex Or e.RowIndex < 0 Then Return
        'remove Row
        If e.ColumnIndex = CType(sender, DataGridView).Columns("colDelete").Index Then
            CType(sender, DataGridView).Rows.RemoveAt(e.RowIndex)
            ' The current row stays inside the grid, so that Up and Down move an existing row.
            If m_ExcelCurrentRowDict.ContainsKey(CType(sender, DataGridView)) Then m_ExcelCurrentRowDict(CType(sender, DataGridView)) = Math.Min(m_ExcelCurrentRowDict(CType(sender, DataGridView)), CType(sender, DataGridView).Rows.Count - 1)
            EnableExcelSortButtons(CType(sender, DataGridView))
        End If
    End Sub

    ''' <summary>
    ''' In Excel mode a left-drag over the tree offers the selected dataset as a new worksheet tab,
    ''' unless a tab with its node text already exists.
    ''' </summary>
    Private Sub tvDataSets_MouseMove(sender As Object, e As MouseEventArgs) Handles tvDataSets.MouseMove
        If e.Button = MouseButtons.Left AndAlso m_SelectedTemplateType.ToLower = TEMPLATETYPE_EXCEL.ToLower AndAlso
        tvDataSets.SelectedNode IsNot Nothing AndAlso
            Not m_ExcelTableGridViews.ContainsKey(tvDataSets.SelectedNode.Text) Then
            tvDataSets.DoDragDrop(New InternalDataSetDragDrop, DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Marker type for dataset drags; the dataset itself is read from tvDataSets.SelectedNode at
    ''' drop time.
    ''' </summary>
    Private Class InternalDataSetDragDrop
    End Class

    ''' <summary>
    ''' Both the tab control and the surrounding panel accept the drop, so a designer without tabs
    ''' can still take one.
    ''' </summary>
    Private Sub tabExcelTables_DragEnter(sender As Object, e As DragEventArgs) Handles tabExcelTables.DragEnter, panExcelDesigner.DragEnter
        e.Effect = DragDropEffects.None
        If e.Data.GetDataPresent(GetType(InternalDataSetDragDrop)) AndAlso
            tvDataSets.SelectedNode IsNot Nothing AndAlso
            Not m_ExcelTableGridViews.ContainsKey(tvDataSets.SelectedNode.Text) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub
    ''' <summary>
    ''' Adds an empty tab and grid named after the node text; the worksheet itself is created only
    ''' when cmdSaveExcel_Click runs. The repeated key check prevents a second tab for the same
    ''' dataset.
    ''' </summary>
    Private Sub tabExcelTables_DragDrop(sender As Object, e As DragEventArgs) Handles tabExcelTables.DragDrop, panExcelDesigner.DragDrop


        If e.Data.GetDataPresent(GetType(InternalDataSetDragDrop)) AndAlso
            tvDataSets.SelectedNode IsNot Nothing AndAlso
            Not m_ExcelTableGridViews.ContainsKey(tvDataSets.SelectedNode.Text) Then

            Dim key = tvDataSets.SelectedNode.Text
            Dim tabPage As New TabPage(key)

            tabExcelTables.TabPages.Add(tabPage)

            Dim newDGV As DataGridView = AddExcelDataGridView(tabPage)

            AddUpDownButtons(tabPage, newDGV)

            m_ExcelTableGridViews.Add(key, newDGV)

        End If
    End Sub
    ''' <summary>
    ''' Writes each grid to its worksheet, adding the worksheet when the lookup gives Nothing. Cells
    ''' are cleared first; then column i+1 gets the column name in row 1 and the display name in row
    ''' 2. Rows (Nummer, NR) and (Datum, DAT) give A1 NR, A2 Nummer, B1 DAT and B2 Datum, the layout
    ''' SetExcelTemplateFile reads back. Nothing is written when no file is loaded or the file no
    ''' longer exists.
    ''' </summary>
    Private Sub cmdSaveExcel_Click(sender As Object, e As EventArgs) Handles cmdSaveExcel.Click
        Try
            If m_ActualExcelFile <> String.Empty Then
                If File.Exists(m_ActualExcelFile) Then
                    Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(m_ActualExcelFile))

                        For Each sheetName In m_ExcelTableGridViews.Keys

                            Dim dgv As DataGridView = m_ExcelTableGridViews(sheetName)

                            Dim worksheet As OfficeOpenXml.ExcelWorksheet = p.Workbook.Worksheets(sheetName)
                            If worksheet Is Nothing Then
                                worksheet = p.Workbook.Worksheets.Add(sheetName)
                            End If
                            worksheet.Cells.Clear()

                            For i As Integer = 0 To dgv.Rows.Count - 1
                                Dim colName As String = CType(dgv.Rows(i).Cells("colExcelColumnName").Value, String)
                                Dim displayName As String = CType(dgv.Rows(i).Cells("colExcelDisplayName").Value, String)

                                worksheet.Cells(1, i + 1).Value = colName
                                worksheet.Cells(2, i + 1).Value = displayName

                            Next

                        Next
                        p.Save()
                        MsgBox("Die Vorlage wurde erfolgreich gespeichert.", MsgBoxStyle.Information, "Vorlage speichern...")
                    End Using
                End If
            End If

        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Speichern der Vorlage.", ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reads every public property of the source by reflection and writes it to the target wherever
    ''' a setter, public or not, exists. Each PropertyInfo belongs to the source's type, so the
    ''' target must be of a type that has those properties.
    ''' </summary>
    Public Sub copyControl(sourceCtrl As Control, targetCtrl As Control)
        Dim prop As PropertyInfo()
        prop = sourceCtrl.GetType().GetProperties()
        For Each prp As PropertyInfo In prop
            Dim val As Object = prp.GetValue(sourceCtrl)
            If Not prp.GetSetMethod(True) Is Nothing Then
                prp.SetValue(targetCtrl, val)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Selects the node on every mouse click, right-click included, because the context menu
    ''' commands act on SelectedNode.
    ''' </summary>
    Private Sub tvTemplatesNodeClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvTemplates.NodeMouseClick
        sender.SelectedNode = e.Node
    End Sub

    Private Sub tabExcelTables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabExcelTables.SelectedIndexChanged

    End Sub

    Private Sub dgfbColumns_Load(sender As Object, e As EventArgs) Handles dgfbColumns.Load

    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFormat.SelectedIndexChanged

    End Sub

    Private Sub SplitContainer2_Panel1_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer2.Panel1.Paint

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles lblFilter.Click

    End Sub

    Private Sub tabWord_Selected(sender As Object, e As TabControlEventArgs) Handles tabWord.Selected
    End Sub

    ''' <summary>
    ''' Cancels moving to a disabled tab, so only ActivateSingle and ActivateTable decide which tab
    ''' is shown.
    ''' </summary>
    Private Sub tabWord_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles tabWord.Selecting
        If e.TabPage.Enabled = False Then e.Cancel = True
    End Sub

    Private Sub Label1_Click_1(sender As Object, e As EventArgs) Handles templateViewDropText.Click

    End Sub

    Private Sub adgTable_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles adgTable.CellContentClick

    End Sub

    ''' <summary>
    ''' Removing a row from m_WordTable also removes the grid row, and adgTable_RowsRemoved then
    ''' rebuilds the table string. With 3 rows, current row 2 and row 0 deleted, the index becomes
    ''' Min(2, 1) = 1.
    ''' </summary>
    Private Sub adgTable_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles adgTable.CellClick
        If e.RowIndex = adgTable.NewRowIndex Or e.RowIndex < 0 Then Return
        'remove Row
        If e.ColumnIndex = adgTable.Columns("colDelete").Index Then
            m_WordTable.Rows.RemoveAt(e.RowIndex)
            ' The current row stays inside the table, so that Up and Down move an existing row.
            m_CurrentRowIndex = Math.Min(m_CurrentRowIndex, m_WordTable.Rows.Count - 1)
            EnableSortButtons()
        End If
    End Sub

#Region "context menu strip and doubleklick"
    ''' <summary>
    ''' sender is the ContextMenuStrip; its SourceControl is tvTemplates, reached late-bound, and
    ''' SelectedNode is the clicked node thanks to tvTemplatesNodeClick. Delete closes the menu and
    ''' reports success only when deleteTemplate returns 0.
    ''' </summary>
    Private Sub conMenu_Click(sender As Object, e As ToolStripItemClickedEventArgs)
        Select Case e.ClickedItem.Text
            Case "Öffnen"
                OpenTemplate(Path.Combine(Template_Path, sender.SourceControl.SelectedNode.Name), Exe_Path, Exe_Arguments)
            Case "Umbenennen"
                sender.SourceControl.SelectedNode.BeginEdit()
            Case "Löschen"
                If CInt(deleteTemplate(Path.Combine(Template_Path, sender.SourceControl.SelectedNode.Name), sender.SourceControl.SelectedNode)) = 0 Then
                    sender.Close()
                    MsgBox("Die Vorlage wurde erfolgreich gelöscht", MsgBoxStyle.Information)
                End If
        End Select
    End Sub
#End Region

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub
#Region "open templates"
    ''' <summary>
    ''' Opens the folder of the current template type in Windows Explorer.
    ''' </summary>
    Private Sub openTemplateFolder_Click(sender As Object, e As EventArgs) Handles openTemplateFolder.Click
        Try
            Process.Start("explorer.exe", Template_Path)
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucReportDesigner), "Fehler beim Öffnen des Ordners.", ex)
        End Try
    End Sub

#End Region

End Class
