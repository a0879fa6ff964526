<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucReportDesigner
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucReportDesigner))
        Me.tvTemplates = New ISH.ISH_TreeView()
        Me.tvDataSets = New ISH.ISH_TreeView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.cmbTemplateTypes = New System.Windows.Forms.ComboBox()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.openTemplateFolder = New System.Windows.Forms.Button()
        Me.templateViewDropText = New System.Windows.Forms.Label()
        Me.btnNewTemplate = New System.Windows.Forms.Button()
        Me.lbTemplType = New System.Windows.Forms.Label()
        Me.lbDataSet = New System.Windows.Forms.Label()
        Me.cmbDataSets = New System.Windows.Forms.ComboBox()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblFilter = New System.Windows.Forms.Label()
        Me.dgfbColumns = New ISH.DataGridFilterBox()
        Me.adgColumns = New ISH.ADGV.AdvancedDataGridView()
        Me.colDisplayName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colColName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDataSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDataType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataTypName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tabWord = New System.Windows.Forms.TabControl()
        Me.tabSingle = New System.Windows.Forms.TabPage()
        Me.trennzeichenHelp = New System.Windows.Forms.Label()
        Me.formatHelp = New System.Windows.Forms.Label()
        Me.btnCopySingle = New System.Windows.Forms.Button()
        Me.tbSingleField = New System.Windows.Forms.TextBox()
        Me.cmbSeparator = New System.Windows.Forms.ComboBox()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.lbDragSingle = New System.Windows.Forms.Label()
        Me.lbSeparator = New System.Windows.Forms.Label()
        Me.lbFormat = New System.Windows.Forms.Label()
        Me.tabTable = New System.Windows.Forms.TabPage()
        Me.btnCopyTable = New System.Windows.Forms.Button()
        Me.tbTable = New System.Windows.Forms.TextBox()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.adgTable = New ISH.ISH_DataGridView()
        Me.coltabName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTabColName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTabWidth = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTabFormat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTabFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lbDragTable = New System.Windows.Forms.Label()
        Me.panExcelDesigner = New System.Windows.Forms.Panel()
        Me.lbMsgXltx = New System.Windows.Forms.Label()
        Me.tabExcelTables = New System.Windows.Forms.TabControl()
        Me.noFileLabel = New System.Windows.Forms.Label()
        Me.cmdSaveExcel = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.adgColumns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabWord.SuspendLayout()
        Me.tabSingle.SuspendLayout()
        Me.tabTable.SuspendLayout()
        CType(Me.adgTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panExcelDesigner.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tvTemplates
        '
        Me.tvTemplates.AllowDrop = True
        Me.tvTemplates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tvTemplates.LabelEdit = True
        Me.tvTemplates.Location = New System.Drawing.Point(0, 32)
        Me.tvTemplates.Name = "tvTemplates"
        Me.tvTemplates.ShowRootLines = False
        Me.tvTemplates.Size = New System.Drawing.Size(325, 660)
        Me.tvTemplates.TabIndex = 0
        '
        'tvDataSets
        '
        Me.tvDataSets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvDataSets.Location = New System.Drawing.Point(0, 0)
        Me.tvDataSets.Name = "tvDataSets"
        Me.tvDataSets.ShowRootLines = False
        Me.tvDataSets.Size = New System.Drawing.Size(325, 421)
        Me.tvDataSets.TabIndex = 1
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Panel1.Controls.Add(Me.cmbTemplateTypes)
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lbTemplType)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lbDataSet)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cmbDataSets)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(2091, 1183)
        Me.SplitContainer1.SplitterDistance = 334
        Me.SplitContainer1.TabIndex = 1
        '
        'cmbTemplateTypes
        '
        Me.cmbTemplateTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTemplateTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemplateTypes.FormattingEnabled = True
        Me.cmbTemplateTypes.Items.AddRange(New Object() {"Word", "Excel"})
        Me.cmbTemplateTypes.Location = New System.Drawing.Point(74, 4)
        Me.cmbTemplateTypes.Name = "cmbTemplateTypes"
        Me.cmbTemplateTypes.Size = New System.Drawing.Size(255, 21)
        Me.cmbTemplateTypes.TabIndex = 2
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer3.Location = New System.Drawing.Point(4, 58)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.tvDataSets)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.BackColor = System.Drawing.Color.White
        Me.SplitContainer3.Panel2.Controls.Add(Me.openTemplateFolder)
        Me.SplitContainer3.Panel2.Controls.Add(Me.templateViewDropText)
        Me.SplitContainer3.Panel2.Controls.Add(Me.tvTemplates)
        Me.SplitContainer3.Panel2.Controls.Add(Me.btnNewTemplate)
        Me.SplitContainer3.Size = New System.Drawing.Size(325, 1122)
        Me.SplitContainer3.SplitterDistance = 421
        Me.SplitContainer3.TabIndex = 3
        '
        'openTemplateFolder
        '
        Me.openTemplateFolder.Image = My.Resources.Resources.FolderOpen
        Me.openTemplateFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.openTemplateFolder.Location = New System.Drawing.Point(185, 3)
        Me.openTemplateFolder.Name = "openTemplateFolder"
        Me.openTemplateFolder.Size = New System.Drawing.Size(137, 23)
        Me.openTemplateFolder.TabIndex = 12
        Me.openTemplateFolder.Text = "Vorlagenordner öffnen"
        Me.openTemplateFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.openTemplateFolder.UseVisualStyleBackColor = True
        '
        'templateViewDropText
        '
        Me.templateViewDropText.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.templateViewDropText.AutoSize = True
        Me.templateViewDropText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.templateViewDropText.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.templateViewDropText.Location = New System.Drawing.Point(88, 627)
        Me.templateViewDropText.MaximumSize = New System.Drawing.Size(150, 0)
        Me.templateViewDropText.Name = "templateViewDropText"
        Me.templateViewDropText.Size = New System.Drawing.Size(140, 26)
        Me.templateViewDropText.TabIndex = 2
        Me.templateViewDropText.Text = "Eigene Vorlage hier hinein ziehen, um sie hinzuzufügen"
        Me.templateViewDropText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnNewTemplate
        '
        Me.btnNewTemplate.Image = My.Resources.Resources.add
        Me.btnNewTemplate.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.btnNewTemplate.Location = New System.Drawing.Point(3, 3)
        Me.btnNewTemplate.Name = "btnNewTemplate"
        Me.btnNewTemplate.Size = New System.Drawing.Size(148, 23)
        Me.btnNewTemplate.TabIndex = 1
        Me.btnNewTemplate.Text = "Neue Vorlage hinzufügen"
        Me.btnNewTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnNewTemplate.UseVisualStyleBackColor = True
        '
        'lbTemplType
        '
        Me.lbTemplType.AutoSize = True
        Me.lbTemplType.Location = New System.Drawing.Point(4, 7)
        Me.lbTemplType.Name = "lbTemplType"
        Me.lbTemplType.Size = New System.Drawing.Size(61, 13)
        Me.lbTemplType.TabIndex = 2
        Me.lbTemplType.Text = "Vorlagenart"
        '
        'lbDataSet
        '
        Me.lbDataSet.AutoSize = True
        Me.lbDataSet.Location = New System.Drawing.Point(4, 34)
        Me.lbDataSet.Name = "lbDataSet"
        Me.lbDataSet.Size = New System.Drawing.Size(36, 13)
        Me.lbDataSet.TabIndex = 2
        Me.lbDataSet.Text = "Modul"
        '
        'cmbDataSets
        '
        Me.cmbDataSets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDataSets.DisplayMember = "DISPLAY_NAME"
        Me.cmbDataSets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDataSets.FormattingEnabled = True
        Me.cmbDataSets.Location = New System.Drawing.Point(74, 31)
        Me.cmbDataSets.Name = "cmbDataSets"
        Me.cmbDataSets.Size = New System.Drawing.Size(255, 21)
        Me.cmbDataSets.TabIndex = 1
        Me.cmbDataSets.ValueMember = "DATASET_NAME"
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitContainer2.Panel1.Controls.Add(Me.Label2)
        Me.SplitContainer2.Panel1.Controls.Add(Me.lblFilter)
        Me.SplitContainer2.Panel1.Controls.Add(Me.dgfbColumns)
        Me.SplitContainer2.Panel1.Controls.Add(Me.adgColumns)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.tabWord)
        Me.SplitContainer2.Panel2.Controls.Add(Me.panExcelDesigner)
        Me.SplitContainer2.Size = New System.Drawing.Size(1753, 1183)
        Me.SplitContainer2.SplitterDistance = 564
        Me.SplitContainer2.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(174, 18)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Verfügbare Platzhalter"
        '
        'lblFilter
        '
        Me.lblFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFilter.AutoSize = True
        Me.lblFilter.BackColor = System.Drawing.Color.Transparent
        Me.lblFilter.Font = New System.Drawing.Font("Arial", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFilter.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblFilter.Location = New System.Drawing.Point(1410, 14)
        Me.lblFilter.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(135, 15)
        Me.lblFilter.TabIndex = 19
        Me.lblFilter.Text = "keine Daten gefunden!"
        '
        'dgfbColumns
        '
        Me.dgfbColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgfbColumns.Datagrid = Me.adgColumns
        Me.dgfbColumns.ExcludeColumns = New String(-1) {}
        Me.dgfbColumns.FilterDelay = 500
        Me.dgfbColumns.FilterLabel = Me.lblFilter
        Me.dgfbColumns.FilterPrefix = Nothing
        Me.dgfbColumns.FilterPrefixOr = False
        Me.dgfbColumns.Location = New System.Drawing.Point(1552, 11)
        Me.dgfbColumns.ManualFilter = Nothing
        Me.dgfbColumns.ManualFilterOr = False
        Me.dgfbColumns.Margin = New System.Windows.Forms.Padding(4)
        Me.dgfbColumns.MinimumSize = New System.Drawing.Size(0, 22)
        Me.dgfbColumns.Name = "dgfbColumns"
        Me.dgfbColumns.SetFiltertext = ""
        Me.dgfbColumns.Size = New System.Drawing.Size(197, 22)
        Me.dgfbColumns.TabIndex = 1
        '
        'adgColumns
        '
        Me.adgColumns.AllowUserToAddRows = False
        Me.adgColumns.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.adgColumns.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.adgColumns.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.adgColumns.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.adgColumns.BackgroundColor = System.Drawing.Color.White
        Me.adgColumns.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.adgColumns.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.adgColumns.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.adgColumns.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDisplayName, Me.colColName, Me.colDataSource, Me.colDataType, Me.DataTypName, Me.colFill})
        Me.adgColumns.DefaultCellBehavior = CType(4, ISH.ADGV.ADGVColumnHeaderCellBehavior)
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.Khaki
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.adgColumns.DefaultCellStyle = DataGridViewCellStyle3
        Me.adgColumns.DefaultDateTimeGrouping = CType(6, ISH.ADGV.ADGVFilterMenuDateTimeGrouping)
        Me.adgColumns.EnableHeadersVisualStyles = False
        Me.adgColumns.Location = New System.Drawing.Point(0, 35)
        Me.adgColumns.Name = "adgColumns"
        Me.adgColumns.ReadOnly = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.adgColumns.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.adgColumns.RowHeadersWidth = 25
        Me.adgColumns.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.adgColumns.Size = New System.Drawing.Size(1749, 625)
        Me.adgColumns.SortDescription = CType(resources.GetObject("adgColumns.SortDescription"),System.Collections.Generic.Dictionary(Of String,System.String))
        Me.adgColumns.TabIndex = 0
        '
        'colDisplayName
        '
        Me.colDisplayName.DataPropertyName = "COLUMN_DISPLAY_NAME"
        Me.colDisplayName.HeaderText = "Name"
        Me.colDisplayName.MinimumWidth = 24
        Me.colDisplayName.Name = "colDisplayName"
        Me.colDisplayName.ReadOnly = True
        Me.colDisplayName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colDisplayName.Width = 64
        '
        'colColName
        '
        Me.colColName.DataPropertyName = "REPORT_COLUMN_NAME"
        Me.colColName.HeaderText = "Spaltenname"
        Me.colColName.MinimumWidth = 24
        Me.colColName.Name = "colColName"
        Me.colColName.ReadOnly = True
        Me.colColName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colColName.Width = 105
        '
        'colDataSource
        '
        Me.colDataSource.DataPropertyName = "DATASOURCE_DISPLAYNAME"
        Me.colDataSource.HeaderText = "Bereich"
        Me.colDataSource.MinimumWidth = 24
        Me.colDataSource.Name = "colDataSource"
        Me.colDataSource.ReadOnly = True
        Me.colDataSource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colDataSource.Width = 75
        '
        'colDataType
        '
        Me.colDataType.DataPropertyName = "DATATYPE"
        Me.colDataType.HeaderText = "Typ"
        Me.colDataType.MinimumWidth = 24
        Me.colDataType.Name = "colDataType"
        Me.colDataType.ReadOnly = True
        Me.colDataType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colDataType.Width = 53
        '
        'DataTypName
        '
        Me.DataTypName.DataPropertyName = "DATATYPE_NAME"
        Me.DataTypName.HeaderText = "Typbezeichnung"
        Me.DataTypName.MinimumWidth = 24
        Me.DataTypName.Name = "DataTypName"
        Me.DataTypName.ReadOnly = True
        Me.DataTypName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.DataTypName.Width = 125
        '
        'colFill
        '
        Me.colFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFill.HeaderText = ""
        Me.colFill.MinimumWidth = 24
        Me.colFill.Name = "colFill"
        Me.colFill.ReadOnly = True
        Me.colFill.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'tabWord
        '
        Me.tabWord.Controls.Add(Me.tabSingle)
        Me.tabWord.Controls.Add(Me.tabTable)
        Me.tabWord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabWord.Location = New System.Drawing.Point(0, 0)
        Me.tabWord.Name = "tabWord"
        Me.tabWord.SelectedIndex = 0
        Me.tabWord.Size = New System.Drawing.Size(1753, 615)
        Me.tabWord.TabIndex = 0
        '
        'tabSingle
        '
        Me.tabSingle.Controls.Add(Me.trennzeichenHelp)
        Me.tabSingle.Controls.Add(Me.formatHelp)
        Me.tabSingle.Controls.Add(Me.btnCopySingle)
        Me.tabSingle.Controls.Add(Me.tbSingleField)
        Me.tabSingle.Controls.Add(Me.cmbSeparator)
        Me.tabSingle.Controls.Add(Me.cmbFormat)
        Me.tabSingle.Controls.Add(Me.lbDragSingle)
        Me.tabSingle.Controls.Add(Me.lbSeparator)
        Me.tabSingle.Controls.Add(Me.lbFormat)
        Me.tabSingle.Location = New System.Drawing.Point(4, 22)
        Me.tabSingle.Name = "tabSingle"
        Me.tabSingle.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSingle.Size = New System.Drawing.Size(1745, 589)
        Me.tabSingle.TabIndex = 0
        Me.tabSingle.Text = "Einzelfeld"
        Me.tabSingle.UseVisualStyleBackColor = True
        '
        'trennzeichenHelp
        '
        Me.trennzeichenHelp.Image = CType(resources.GetObject("trennzeichenHelp.Image"),System.Drawing.Image)
        Me.trennzeichenHelp.Location = New System.Drawing.Point(291, 38)
        Me.trennzeichenHelp.Name = "trennzeichenHelp"
        Me.trennzeichenHelp.Size = New System.Drawing.Size(22, 21)
        Me.trennzeichenHelp.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.trennzeichenHelp, "Trennzeichen zwischen mehreren Platzhaltern")
        '
        'formatHelp
        '
        Me.formatHelp.Image = CType(resources.GetObject("formatHelp.Image"),System.Drawing.Image)
        Me.formatHelp.Location = New System.Drawing.Point(291, 6)
        Me.formatHelp.Name = "formatHelp"
        Me.formatHelp.Size = New System.Drawing.Size(22, 21)
        Me.formatHelp.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.formatHelp, "Office-kompatibles Format für Ausgabe")
        '
        'btnCopySingle
        '
        Me.btnCopySingle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopySingle.Image = My.Resources.Resources.copy
        Me.btnCopySingle.Location = New System.Drawing.Point(225, 80)
        Me.btnCopySingle.Name = "btnCopySingle"
        Me.btnCopySingle.Size = New System.Drawing.Size(29, 29)
        Me.btnCopySingle.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.btnCopySingle, "in Zwischenablage kopieren")
        Me.btnCopySingle.UseVisualStyleBackColor = True
        '
        'tbSingleField
        '
        Me.tbSingleField.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSingleField.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbSingleField.Location = New System.Drawing.Point(6, 112)
        Me.tbSingleField.Multiline = True
        Me.tbSingleField.Name = "tbSingleField"
        Me.tbSingleField.ReadOnly = True
        Me.tbSingleField.Size = New System.Drawing.Size(1733, 471)
        Me.tbSingleField.TabIndex = 4
        '
        'cmbSeparator
        '
        Me.cmbSeparator.FormattingEnabled = True
        Me.cmbSeparator.Location = New System.Drawing.Point(87, 38)
        Me.cmbSeparator.Name = "cmbSeparator"
        Me.cmbSeparator.Size = New System.Drawing.Size(198, 21)
        Me.cmbSeparator.TabIndex = 3
        '
        'cmbFormat
        '
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Location = New System.Drawing.Point(87, 6)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(198, 21)
        Me.cmbFormat.TabIndex = 3
        '
        'lbDragSingle
        '
        Me.lbDragSingle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbDragSingle.Location = New System.Drawing.Point(6, 80)
        Me.lbDragSingle.Name = "lbDragSingle"
        Me.lbDragSingle.Size = New System.Drawing.Size(213, 29)
        Me.lbDragSingle.TabIndex = 2
        Me.lbDragSingle.Text = "Von hier in die geöffnete Vorlage ziehen"
        Me.lbDragSingle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbSeparator
        '
        Me.lbSeparator.AutoSize = True
        Me.lbSeparator.Location = New System.Drawing.Point(6, 41)
        Me.lbSeparator.Name = "lbSeparator"
        Me.lbSeparator.Size = New System.Drawing.Size(75, 13)
        Me.lbSeparator.TabIndex = 0
        Me.lbSeparator.Text = "Trennzeichen:"
        '
        'lbFormat
        '
        Me.lbFormat.AutoSize = True
        Me.lbFormat.Location = New System.Drawing.Point(6, 9)
        Me.lbFormat.Name = "lbFormat"
        Me.lbFormat.Size = New System.Drawing.Size(42, 13)
        Me.lbFormat.TabIndex = 0
        Me.lbFormat.Text = "Format:"
        '
        'tabTable
        '
        Me.tabTable.Controls.Add(Me.btnCopyTable)
        Me.tabTable.Controls.Add(Me.tbTable)
        Me.tabTable.Controls.Add(Me.btnDown)
        Me.tabTable.Controls.Add(Me.btnUp)
        Me.tabTable.Controls.Add(Me.adgTable)
        Me.tabTable.Controls.Add(Me.lbDragTable)
        Me.tabTable.Location = New System.Drawing.Point(4, 22)
        Me.tabTable.Name = "tabTable"
        Me.tabTable.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTable.Size = New System.Drawing.Size(1745, 589)
        Me.tabTable.TabIndex = 1
        Me.tabTable.Text = "Tabelle"
        Me.tabTable.UseVisualStyleBackColor = True
        '
        'btnCopyTable
        '
        Me.btnCopyTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopyTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyTable.Image = CType(resources.GetObject("btnCopyTable.Image"),System.Drawing.Image)
        Me.btnCopyTable.Location = New System.Drawing.Point(226, 480)
        Me.btnCopyTable.Name = "btnCopyTable"
        Me.btnCopyTable.Size = New System.Drawing.Size(29, 29)
        Me.btnCopyTable.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.btnCopyTable, "in Zwischenablage kopieren")
        Me.btnCopyTable.UseVisualStyleBackColor = True
        '
        'tbTable
        '
        Me.tbTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbTable.Location = New System.Drawing.Point(6, 512)
        Me.tbTable.Multiline = True
        Me.tbTable.Name = "tbTable"
        Me.tbTable.ReadOnly = True
        Me.tbTable.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbTable.Size = New System.Drawing.Size(1582, 66)
        Me.tbTable.TabIndex = 7
        '
        'btnDown
        '
        Me.btnDown.Enabled = False
        Me.btnDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDown.Location = New System.Drawing.Point(6, 52)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(23, 23)
        Me.btnDown.TabIndex = 6
        Me.btnDown.Text = "˅"
        Me.ToolTip1.SetToolTip(Me.btnDown, "Augewählte Zeile nach unten verschieben")
        Me.btnDown.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        Me.btnUp.Enabled = False
        Me.btnUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUp.Location = New System.Drawing.Point(6, 23)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(23, 23)
        Me.btnUp.TabIndex = 5
        Me.btnUp.Text = "˄"
        Me.ToolTip1.SetToolTip(Me.btnUp, "Ausgewählte Zeile nach oben verschieben")
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'adgTable
        '
        Me.adgTable.AllowDrop = True
        Me.adgTable.AllowUserToAddRows = False
        Me.adgTable.AllowUserToOrderColumns = True
        Me.adgTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.adgTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.adgTable.BackgroundColor = System.Drawing.Color.White
        Me.adgTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.adgTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.adgTable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.coltabName, Me.colTabColName, Me.colTabWidth, Me.colTabFormat, Me.colTabFill})
        Me.adgTable.EnableHeadersVisualStyles = False
        Me.adgTable.Location = New System.Drawing.Point(35, 6)
        Me.adgTable.Name = "adgTable"
        Me.adgTable.RowHeadersWidth = 25
        Me.adgTable.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.adgTable.Size = New System.Drawing.Size(1553, 471)
        Me.adgTable.TabIndex = 4
        '
        'coltabName
        '
        Me.coltabName.DataPropertyName = "DISPLAYNAME"
        Me.coltabName.HeaderText = "Name"
        Me.coltabName.MinimumWidth = 24
        Me.coltabName.Name = "coltabName"
        Me.coltabName.ReadOnly = True
        Me.coltabName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.coltabName.Width = 45
        '
        'colTabColName
        '
        Me.colTabColName.DataPropertyName = "COLUMNNAME"
        Me.colTabColName.HeaderText = "Spaltenname"
        Me.colTabColName.MinimumWidth = 24
        Me.colTabColName.Name = "colTabColName"
        Me.colTabColName.ReadOnly = True
        Me.colTabColName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colTabColName.Width = 86
        '
        'colTabWidth
        '
        Me.colTabWidth.DataPropertyName = "WIDTH"
        Me.colTabWidth.HeaderText = "Breite"
        Me.colTabWidth.MinimumWidth = 24
        Me.colTabWidth.Name = "colTabWidth"
        Me.colTabWidth.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colTabWidth.Width = 46
        '
        'colTabFormat
        '
        Me.colTabFormat.DataPropertyName = "FORMAT"
        Me.colTabFormat.HeaderText = "Format"
        Me.colTabFormat.MinimumWidth = 24
        Me.colTabFormat.Name = "colTabFormat"
        Me.colTabFormat.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTabFormat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colTabFormat.Width = 51
        '
        'colTabFill
        '
        Me.colTabFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colTabFill.HeaderText = ""
        Me.colTabFill.MinimumWidth = 24
        Me.colTabFill.Name = "colTabFill"
        Me.colTabFill.ReadOnly = True
        Me.colTabFill.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'lbDragTable
        '
        Me.lbDragTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbDragTable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbDragTable.Location = New System.Drawing.Point(6, 480)
        Me.lbDragTable.Name = "lbDragTable"
        Me.lbDragTable.Size = New System.Drawing.Size(214, 29)
        Me.lbDragTable.TabIndex = 3
        Me.lbDragTable.Text = "Von hier in die geöffnete Vorlage ziehen"
        Me.lbDragTable.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panExcelDesigner
        '
        Me.panExcelDesigner.AllowDrop = True
        Me.panExcelDesigner.Controls.Add(Me.lbMsgXltx)
        Me.panExcelDesigner.Controls.Add(Me.tabExcelTables)
        Me.panExcelDesigner.Controls.Add(Me.noFileLabel)
        Me.panExcelDesigner.Controls.Add(Me.cmdSaveExcel)
        Me.panExcelDesigner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panExcelDesigner.Location = New System.Drawing.Point(0, 0)
        Me.panExcelDesigner.Name = "panExcelDesigner"
        Me.panExcelDesigner.Size = New System.Drawing.Size(1753, 615)
        Me.panExcelDesigner.TabIndex = 1
        Me.panExcelDesigner.Visible = False
        '
        'lbMsgXltx
        '
        Me.lbMsgXltx.AutoSize = True
        Me.lbMsgXltx.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMsgXltx.ForeColor = System.Drawing.Color.Red
        Me.lbMsgXltx.Location = New System.Drawing.Point(6, 6)
        Me.lbMsgXltx.Name = "lbMsgXltx"
        Me.lbMsgXltx.Size = New System.Drawing.Size(575, 16)
        Me.lbMsgXltx.TabIndex = 2
        Me.lbMsgXltx.Text = "Die ausgewählte Datei kann nicht bearbeitet werden. Erstellen Sie zuerst eine .xls" &
    "x Datei daraus."
        Me.lbMsgXltx.Visible = False
        '
        'tabExcelTables
        '
        Me.tabExcelTables.AllowDrop = True
        Me.tabExcelTables.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabExcelTables.Location = New System.Drawing.Point(0, 0)
        Me.tabExcelTables.Name = "tabExcelTables"
        Me.tabExcelTables.SelectedIndex = 0
        Me.tabExcelTables.Size = New System.Drawing.Size(1753, 480)
        Me.tabExcelTables.TabIndex = 0
        '
        'noFileLabel
        '
        Me.noFileLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.noFileLabel.AutoSize = True
        Me.noFileLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.noFileLabel.ForeColor = System.Drawing.Color.Red
        Me.noFileLabel.Location = New System.Drawing.Point(735, 274)
        Me.noFileLabel.Name = "noFileLabel"
        Me.noFileLabel.Size = New System.Drawing.Size(240, 20)
        Me.noFileLabel.TabIndex = 9
        Me.noFileLabel.Text = "Wählen Sie eine Vorlage aus"
        '
        'cmdSaveExcel
        '
        Me.cmdSaveExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveExcel.Location = New System.Drawing.Point(1591, 486)
        Me.cmdSaveExcel.Name = "cmdSaveExcel"
        Me.cmdSaveExcel.Size = New System.Drawing.Size(159, 23)
        Me.cmdSaveExcel.TabIndex = 1
        Me.cmdSaveExcel.Text = "In Vorlage übernehmen"
        Me.cmdSaveExcel.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ucReportDesigner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "ucReportDesigner"
        Me.Size = New System.Drawing.Size(2091, 1183)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.Panel2.PerformLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.adgColumns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabWord.ResumeLayout(False)
        Me.tabSingle.ResumeLayout(False)
        Me.tabSingle.PerformLayout()
        Me.tabTable.ResumeLayout(False)
        Me.tabTable.PerformLayout()
        CType(Me.adgTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panExcelDesigner.ResumeLayout(False)
        Me.panExcelDesigner.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents tvTemplates As System.Windows.Forms.TreeView
    Friend WithEvents tvDataSets As System.Windows.Forms.TreeView
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents adgColumns As ISH.ADGV.AdvancedDataGridView
    Friend WithEvents tabWord As System.Windows.Forms.TabControl
    Friend WithEvents tabSingle As System.Windows.Forms.TabPage
    Friend WithEvents lbDragSingle As System.Windows.Forms.Label
    Friend WithEvents lbFormat As System.Windows.Forms.Label
    Friend WithEvents tabTable As System.Windows.Forms.TabPage
    Friend WithEvents lbDragTable As System.Windows.Forms.Label
    Friend WithEvents adgTable As ISH.ISH_DataGridView
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnNewTemplate As System.Windows.Forms.Button
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents lbDataSet As Label
    Friend WithEvents cmbDataSets As ComboBox
    Friend WithEvents cmbFormat As ComboBox
    Friend WithEvents tbSingleField As System.Windows.Forms.TextBox
    Friend WithEvents tbTable As TextBox
    Friend WithEvents dgfbColumns As ISH.DataGridFilterBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents cmbSeparator As System.Windows.Forms.ComboBox
    Friend WithEvents lbSeparator As System.Windows.Forms.Label
    Friend WithEvents cmbTemplateTypes As System.Windows.Forms.ComboBox
    Friend WithEvents panExcelDesigner As System.Windows.Forms.Panel
    Friend WithEvents tabExcelTables As System.Windows.Forms.TabControl
    Friend WithEvents lbTemplType As System.Windows.Forms.Label
    Friend WithEvents cmdSaveExcel As System.Windows.Forms.Button
    Friend WithEvents lbMsgXltx As System.Windows.Forms.Label
    Friend WithEvents coltabName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTabColName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTabWidth As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTabFormat As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTabFill As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnCopySingle As System.Windows.Forms.Button
    Friend WithEvents btnCopyTable As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblFilter As System.Windows.Forms.Label
    Friend WithEvents templateViewDropText As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents noFileLabel As System.Windows.Forms.Label
    Friend WithEvents trennzeichenHelp As System.Windows.Forms.Label
    Friend WithEvents formatHelp As System.Windows.Forms.Label
    Friend WithEvents openTemplateFolder As System.Windows.Forms.Button
    Friend WithEvents colDisplayName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colColName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDataSource As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDataType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataTypName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFill As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
