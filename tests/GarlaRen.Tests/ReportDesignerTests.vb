' The report designer as the settings menu opens it: Word placeholders, template files and
' Excel templates on the test's data sets and universe columns.
Imports System.Reflection
Imports ISH.PlugInLib
Imports OfficeOpenXml

Public Class ReportDesignerTests
    Implements IDisposable

    Private m_Form As Form
    Private m_Uc As Control
    Private ReadOnly m_MenuItem As ToolStripItem

    ''' <summary>Loads the data sets and columns, then opens the designer from the settings menu.</summary>
    Public Sub New()
        TestEnv.Reset({"ReportDesigner:rw"})
        ' data sets: RB with a Word ("_tab_") and an Excel sub data set, and ZZ; the columns of each
        For Each d In {"1|RB|Raumbuch|NULL", "2|RB_tab_INV|Inventar|'" & Id(1) & "'", "3|RB_FL|Flächen|'" & Id(1) & "'", "4|ZZ|Zähler|NULL"}
            TestEnv.Exec(String.Format("INSERT INTO t_report_datasets VALUES ('{0}', '{1}', '{2}', {3})", Id(CInt(d.Split("|"c)(0))), d.Split("|"c)(1), d.Split("|"c)(2), d.Split("|"c)(3)))
        Next
        For Each u In {"1|RAUM|Raumname|txt", "1|FLAECHE|Fläche|dez", "1|VON|Gültig von|dat", "1|BIS|Gültig bis|dat", "1|INV|Inventar|tab", "2|NR|Nummer|txt", "2|DATUM|Datum|dat", "3|NUTZUNG|Nutzung|txt"}
            TestEnv.Exec(String.Format("INSERT INTO rkvview.t_universe_columns VALUES ('{0}', '{1}', '{2}', 'Quelle', '{1}', '{3}')", Id(CInt(u.Split("|"c)(0))), u.Split("|"c)(1), u.Split("|"c)(2), u.Split("|"c)(3)))
        Next
        ' templates: RB_ files of the data set, one of another data set, an Office temp file
        For Each f In {"Word/RB_Alt.dotx", "Word/ZZ_Fremd.dotx", "Word/~$RB_Alt.dotx", "Excel/RB_Vorlage.xltx"}
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Tpl(f)))
            IO.File.WriteAllText(Tpl(f), "")
        Next
        Using p As New ExcelPackage(New IO.FileInfo(Tpl("Excel/RB_Liste.xlsx")))
            p.Workbook.Worksheets.Add("Raumbuch").Cells("A1:B2").LoadFromArrays({New Object() {"RAUM", "FLAECHE"}, New Object() {"Raum", "Fläche"}})
            p.Workbook.Worksheets.Add("Fremd").Cells("A1").Value = "bleibt"
            p.Save()
        End Using
        TestEnv.StartGenericExtensions()
        Dim settings = TestEnv.AnnounceMainMenu().Items.OfType(Of ToolStripMenuItem).Last
        m_MenuItem = settings.DropDownItems.OfType(Of ToolStripMenuItem).First(Function(i) i.Text.EndsWith("mnuReportdesigner"))
        Open()
    End Sub

    Private Sub Open()
        m_MenuItem.PerformClick()
        m_Form = Application.OpenForms.OfType(Of GarlaRen.FReportDesigner).Single
        m_Uc = m_Form.Controls.Find("UcReportDesigner1", True)(0)
    End Sub

    Private Shared Function Id(ByVal n As Integer) As String
        Return "6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a0" & n
    End Function

    Private Shared Function Tpl(ByVal name As String) As String
        Return IO.Path.Combine(PlugInManager.ReportsPath, name)
    End Function

    Private Function Nodes(ByVal treeName As String) As String()
        Return C(Of TreeView)(treeName).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray
    End Function

    ''' <summary>Ends a label edit of the templates tree with the given text, as the user does.</summary>
    Private Sub Rename(ByVal node As TreeNode, ByVal label As String)
        If Not node.IsEditing Then node.BeginEdit()
        C(Of TreeView)("tvTemplates").Controls.OfType(Of TextBox).Single.Text = label
        node.EndEdit(False)
    End Sub

    ''' <summary>
    ''' Right-clicks a template node and clicks the menu entry.
    ''' </summary>
    Private Sub MenuClick(ByVal node As TreeNode, ByVal entry As String)
        Dim tree = C(Of TreeView)("tvTemplates")
        tree.SelectedNode = node
        Dim menu = node.ContextMenuStrip
        menu.Show(tree, Point.Empty)
        Raise(tree, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(node, MouseButtons.Right, 1, 0, 0))
        Raise(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(menu.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = entry)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Mono's grid raises RowsRemoved while disposing; an empty table string needs no tree node
        DirectCast(C(Of DataGridView)("adgTable").DataSource, DataTable).Rows.Clear()
        m_Form.Dispose()
    End Sub

    Private Function C(Of T As Control)(ByVal name As String) As T
        Return DirectCast(m_Uc.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Raises a control's event as a user action would (OnDragDrop, OnCellClick ...).</summary>
    Private Shared Sub Raise(ByVal ctl As Control, ByVal onEvent As String, ByVal args As EventArgs)
        ctl.GetType.GetMethods(BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(m) m.Name = onEvent AndAlso m.GetParameters.Length = 1).Invoke(ctl, {args})
    End Sub

    ''' <summary>Drops the designer's own drag marker (InternalDataRowViewDragDrop ...) on a control.</summary>
    Private Shared Sub Drop(ByVal target As Control, ByVal marker As String)
        Dim data As New DataObject(Activator.CreateInstance(GetType(GarlaRen.ucReportDesigner).GetNestedType(marker, BindingFlags.NonPublic), True))
        Raise(target, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Private Sub SelectColumns(ParamArray names As String())
        Dim grid = C(Of DataGridView)("adgColumns")
        grid.ClearSelection()
        For Each n In names
            grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("colColName").Value) = n).Selected = True
        Next
    End Sub

    Private Function Shown(ByVal gridName As String, ByVal col As String) As String()
        Return C(Of DataGridView)(gridName).Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(col).Value)).ToArray
    End Function

    <Fact>
    Public Sub WordModeBuildsFieldAndTableStrings()
        ' the tree holds the main data set and its "_tab_" sub data set; the grid the main set's columns
        Dim tree = C(Of TreeView)("tvDataSets")
        Assert.Equal({"Raumbuch", "Inventar"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"BIS", "FLAECHE", "RAUM", "VON"}, Shown("adgColumns", "colColName").OrderBy(Function(x) x))
        C(Of ISH.DataGridFilterBox)("dgfbColumns").SetFiltertext = "Gültig"
        Assert.Equal({"BIS", "VON"}, Shown("adgColumns", "colColName").OrderBy(Function(x) x))

        SelectColumns("VON", "BIS")
        Assert.Equal("{{VON(dd.MM.yyyy)}};{{BIS(dd.MM.yyyy)}}", C(Of TextBox)("tbSingleField").Text)
        C(Of ComboBox)("cmbSeparator").SelectedIndex = 1
        Raise(C(Of Button)("btnCopySingle"), "OnClick", EventArgs.Empty)
        Assert.Equal("{{VON(dd.MM.yyyy)}},{{BIS(dd.MM.yyyy)}}", Clipboard.GetText)

        ' the sub data set: dropped columns build the table string
        C(Of ISH.DataGridFilterBox)("dgfbColumns").SetFiltertext = ""
        tree.SelectedNode = tree.Nodes(1)
        Assert.Equal({"DATUM", "NR"}, Shown("adgColumns", "colColName").OrderBy(Function(x) x))
        SelectColumns("NR", "DATUM")
        Dim table = C(Of DataGridView)("adgTable")
        Drop(table, "InternalDataRowViewDragDrop")
        Assert.Equal("{{RB_tab_INV(NR|DATUM)}}", C(Of TextBox)("tbTable").Text)
        Dim rows = DirectCast(table.DataSource, DataTable).Rows
        rows(1)("WIDTH") = "30"
        Assert.Equal("{{RB_tab_INV(NR|DATUM[30])}}", C(Of TextBox)("tbTable").Text)

        ' a right click on the date row's format cell shows its formats
        Dim menu As ContextMenuStrip = Nothing
        AddHandler table.CellContextMenuStripNeeded, Sub(s, e) menu = e.ContextMenuStrip
        Raise(table, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(table.Columns("colTabFormat").Index, 1, 2, 2, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
        Assert.True(menu.Visible)
        DirectCast(menu.Items(0), ToolStripMenuItem).DropDownItems(0).PerformClick()
        menu.Close()
        Assert.Equal("{{RB_tab_INV(NR|DATUM(dd.MM.yyyy)[30])}}", C(Of TextBox)("tbTable").Text)

        ' up moves the picked row, the delete column removes one; the last row, picked and deleted,
        ' leaves nothing to move
        Raise(table, "OnCellMouseDown", New DataGridViewCellMouseEventArgs(1, 1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Raise(C(Of Button)("btnUp"), "OnClick", EventArgs.Empty)
        Assert.Equal("{{RB_tab_INV(DATUM(dd.MM.yyyy)[30]|NR)}}", C(Of TextBox)("tbTable").Text)
        Raise(table, "OnCellMouseDown", New DataGridViewCellMouseEventArgs(table.Columns("colDelete").Index, 1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Raise(table, "OnCellClick", New DataGridViewCellEventArgs(table.Columns("colDelete").Index, 1))
        Assert.Equal("{{RB_tab_INV(DATUM(dd.MM.yyyy)[30])}}", C(Of TextBox)("tbTable").Text)
        Assert.False(C(Of Button)("btnUp").Enabled)
        Raise(C(Of Button)("btnCopyTable"), "OnClick", EventArgs.Empty)
        Assert.Equal("{{RB_tab_INV(DATUM(dd.MM.yyyy)[30])}}", Clipboard.GetText)
    End Sub
    <Fact>
    Public Sub TemplatesAreCreatedRenamedDroppedAndDeleted()
        Dim tree = C(Of TreeView)("tvTemplates")
        Assert.Equal({"Alt"}, Nodes("tvTemplates"))
        Using dlg As New ReportDialogs
            Raise(C(Of Button)("btnNewTemplate"), "OnClick", EventArgs.Empty)
            Assert.Equal(0, New IO.FileInfo(Tpl("Word/RB_TEMPLATE.dotx")).Length)
            Dim node = tree.Nodes("RB_TEMPLATE.dotx")
            Assert.True(node.IsEditing)
            Rename(node, "Bericht")
            Assert.True(IO.File.Exists(Tpl("Word/RB_Bericht.dotx")))
            Assert.Equal("RB_Bericht.dotx", node.Name)

            ' files dropped from the desktop are copied in; only .dotx, only RB_ ones are listed
            Dim desk = IO.Path.Combine(TestEnv.Dir, "Desktop")
            IO.Directory.CreateDirectory(desk)
            For Each f In {"RB_Neu.dotx", "Sonst.dotx", "RB_Text.txt"}
                IO.File.WriteAllText(IO.Path.Combine(desk, f), f)
            Next
            Dim files As New DataObject(DataFormats.FileDrop, IO.Directory.GetFiles(desk))
            Raise(tree, "OnDragDrop", New DragEventArgs(files, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
            Assert.Equal({"RB_Alt.dotx", "RB_Bericht.dotx", "RB_Neu.dotx", "Sonst.dotx", "ZZ_Fremd.dotx", "~$RB_Alt.dotx"}, IO.Directory.GetFiles(Tpl("Word")).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(x) x, StringComparer.Ordinal))
            Assert.Equal({"Alt", "Bericht", "Neu"}, Nodes("tvTemplates").OrderBy(Function(x) x))

            ' delete from the node's context menu
            MenuClick(tree.Nodes("RB_Neu.dotx"), "Löschen")
            Assert.False(IO.File.Exists(Tpl("Word/RB_Neu.dotx")))
            Assert.Equal({"Alt", "Bericht"}, Nodes("tvTemplates").OrderBy(Function(x) x))
            Assert.Equal({"Die Vorlage wurde erfolgreich gelöscht"}, dlg.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ExcelTemplatesMapColumnsToSheets()
        C(Of ComboBox)("cmbTemplateTypes").SelectedIndex = 1
        ' Mono's combo raises no SelectedIndexChanged when its new list keeps index 0: the user picks the data set again
        C(Of ComboBox)("cmbDataSets").SelectedIndex = 1
        C(Of ComboBox)("cmbDataSets").SelectedIndex = 0
        Assert.Equal({"Raumbuch", "Flächen"}, Nodes("tvDataSets"))
        Assert.True(C(Of TreeView)("tvDataSets").Enabled)
        Assert.Equal({"Liste", "Vorlage"}, Nodes("tvTemplates").OrderBy(Function(x) x))
        Dim tree = C(Of TreeView)("tvDataSets")
        Dim tabs = C(Of TabControl)("tabExcelTables")

        ' the known sheet becomes a tab with its columns; dropped columns and a dropped data set add to it
        C(Of TreeView)("tvTemplates").SelectedNode = C(Of TreeView)("tvTemplates").Nodes("RB_Liste.xlsx")
        Assert.Equal({"Raumbuch"}, tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
        Dim grid = tabs.TabPages(0).Controls.OfType(Of DataGridView).Single
        SelectColumns("VON")
        Drop(grid, "InternalDataRowViewDragDrop")
        Assert.Equal({"RAUM", "FLAECHE", "VON"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("colExcelColumnName").Value)))
        tree.SelectedNode = tree.Nodes(1)
        Drop(tabs, "InternalDataSetDragDrop")
        Dim grid2 = tabs.TabPages(1).Controls.OfType(Of DataGridView).Single
        SelectColumns("NUTZUNG")
        Drop(grid2, "InternalDataRowViewDragDrop")

        Using dlg As New ReportDialogs
            Raise(C(Of Button)("cmdSaveExcel"), "OnClick", EventArgs.Empty)
            Assert.Equal({"Die Vorlage wurde erfolgreich gespeichert."}, dlg.Messages)
        End Using
        Using p As New ExcelPackage(New IO.FileInfo(Tpl("Excel/RB_Liste.xlsx")))
            Dim ws = p.Workbook.Worksheets
            Assert.Equal({"RAUM", "FLAECHE", "VON", "Raum", "Fläche", "Gültig von"}, ws("Raumbuch").Cells("A1:C2").Select(Function(c) c.Text))
            Assert.Equal({"NUTZUNG", "Nutzung"}, ws("Flächen").Cells("A1:A2").Select(Function(c) c.Text))
            Assert.Equal("bleibt", ws("Fremd").Cells("A1").Text)
        End Using
        ' the picked last row deleted, Up moves the row that is last now
        Raise(grid, "OnCellMouseDown", New DataGridViewCellMouseEventArgs(grid.Columns("colDelete").Index, 2, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Raise(grid, "OnCellClick", New DataGridViewCellEventArgs(grid.Columns("colDelete").Index, 2))
        Raise(tabs.TabPages(0).Controls.OfType(Of Button).Single(Function(b) CInt(b.Tag) = -1), "OnClick", EventArgs.Empty)
        Assert.Equal({"FLAECHE", "RAUM"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("colExcelColumnName").Value)))

        ' a .xltx shows the read-only hint; "new" writes one sheet per data set node
        C(Of TreeView)("tvTemplates").SelectedNode = C(Of TreeView)("tvTemplates").Nodes("RB_Vorlage.xltx")
        Assert.True(C(Of Label)("lbMsgXltx").Visible)
        Assert.False(C(Of Button)("cmdSaveExcel").Enabled)
        Assert.Equal(0, tabs.TabPages.Count)
        Raise(C(Of Button)("btnNewTemplate"), "OnClick", EventArgs.Empty)
        Using p As New ExcelPackage(New IO.FileInfo(Tpl("Excel/RB_TEMPLATE.xlsx")))
            Assert.Equal({"Raumbuch", "Flächen"}, p.Workbook.Worksheets.Select(Function(w) w.Name))
        End Using
    End Sub

    <Fact>
    Public Sub StringRules()
        ' the format list follows the data type; an empty format writes no parentheses
        SelectColumns("FLAECHE")
        Assert.Equal(7, C(Of ComboBox)("cmbFormat").Items.Count)
        Assert.Equal("{{FLAECHE(#,###.##)}}", C(Of TextBox)("tbSingleField").Text)
        SelectColumns("RAUM")
        Assert.Equal({"", "'Beispieltext' @_"}, C(Of ComboBox)("cmbFormat").Items.Cast(Of String))
        Assert.Equal("{{RAUM}}", C(Of TextBox)("tbSingleField").Text)
        ' mixed types: no format; the separator joins
        C(Of ComboBox)("cmbSeparator").SelectedIndex = 2
        SelectColumns("RAUM", "BIS")
        Assert.False(C(Of ComboBox)("cmbFormat").Enabled)
        Assert.Equal("{{RAUM}}/{{BIS}}", C(Of TextBox)("tbSingleField").Text)

        ' a width that is no number replaces the table string by the error text; text rows get no format menu
        Dim tree = C(Of TreeView)("tvDataSets")
        SelectColumns() ' Mono's grid would keep rows of the old filter selected
        tree.SelectedNode = tree.Nodes(1)
        SelectColumns("NR")
        Dim table = C(Of DataGridView)("adgTable")
        Drop(table, "InternalDataRowViewDragDrop")
        Dim row = DirectCast(table.DataSource, DataTable).Rows(0)
        row("WIDTH") = "breit"
        Assert.Equal("Beheben Sie Bitte zuerst die Fehler.", C(Of TextBox)("tbTable").Text)
        row("WIDTH") = "12"
        Assert.Equal("{{RB_tab_INV(NR[12])}}", C(Of TextBox)("tbTable").Text)
        Dim needed As New DataGridViewCellContextMenuStripNeededEventArgs(table.Columns("colTabFormat").Index, 0)
        Raise(table, "OnCellContextMenuStripNeeded", needed)
        Assert.Null(needed.ContextMenuStrip)
    End Sub

    <Fact>
    Public Sub TemplateRenameRefusalsAndOpen()
        Dim tree = C(Of TreeView)("tvTemplates")
        Using dlg As New ReportDialogs
            MenuClick(tree.Nodes("RB_Alt.dotx"), "Umbenennen")
            Rename(tree.Nodes("RB_Alt.dotx"), "a/b")
            Raise(C(Of Button)("btnNewTemplate"), "OnClick", EventArgs.Empty)
            Rename(tree.Nodes("RB_TEMPLATE.dotx"), "Alt")
            IO.File.Delete(Tpl("Word/RB_TEMPLATE.dotx"))
            MenuClick(tree.Nodes("RB_TEMPLATE.dotx"), "Umbenennen")
            Rename(tree.Nodes("RB_TEMPLATE.dotx"), "Neu")
            Assert.Equal({"Der neue Name enthält ein ungültiges Zeichen.",
                          "Die Datei kann nicht umbenannt werden, da eine Datei mit dem selben Dateinamen bereits existiert.",
                          "Die Datei existiert nicht mehr."}, dlg.Messages)
            Assert.Equal({"Alt", "TEMPLATE"}, Nodes("tvTemplates"))
            Assert.Equal({"RB_Alt.dotx", "ZZ_Fremd.dotx", "~$RB_Alt.dotx"}, IO.Directory.GetFiles(Tpl("Word")).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(x) x, StringComparer.Ordinal))

            ' without a registered edit command "Öffnen" is only logged; with one it runs
            MenuClick(tree.Nodes("RB_Alt.dotx"), "Öffnen")
            Dim opened = IO.Path.Combine(TestEnv.Dir, "geoeffnet.dotx")
            Try
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".dotx").SetValue("", "GarlaRenTest.Vorlage")
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("GarlaRenTest.Vorlage\shell\Edit\command").SetValue("", """/bin/cp"" ""%1"" """ & opened & """")
                m_Form.Dispose()
                Open()
                MenuClick(C(Of TreeView)("tvTemplates").Nodes("RB_Alt.dotx"), "Öffnen")
                Dim until = Now.AddSeconds(10)
                While Not IO.File.Exists(opened) AndAlso Now < until
                    Threading.Thread.Sleep(50)
                End While
                Assert.True(IO.File.Exists(opened))
            Finally
                Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(".dotx", False)
                Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("GarlaRenTest.Vorlage", False)
            End Try
            Assert.Equal(3, dlg.Messages.Count)
        End Using
    End Sub
End Class
