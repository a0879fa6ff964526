' The server files panel (ucServerFiles) as GenericExtensions puts it into the file-link
' container: list, add, delete, edit, preview and open document links.
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine.ISHGraphObjects

Public Class ServerFilesTests

    Private m_Doc As XMLDoc
    Private m_Ext As GarlaRen.GenericExtensions
    Private m_Form As Form
    Private m_Uc As Control

    ''' <summary>Categories, trades and links for the plan "test" and the room 000117-001-001-001-001.</summary>
    Private Sub Start(ByVal rights As String, ParamArray picked As Integer())
        TestEnv.Reset({"Dokumentenserver:" & rights}, "RKVView.Documents.DocumentFolder = " & IO.Path.Combine(TestEnv.Dir, "docs"))
        TestEnv.Exec("INSERT INTO t_gewerk VALUES (49, 'Räume');
            INSERT INTO t_doc_cat VALUES (1, 'Verträge', 'Vertraege', 'Dokumentenserver'), (2, 'Pläne', 'Plaene', 'Dokumentenserver');
            INSERT INTO t_doc_wordtocat VALUES (1, 1, 'Mietvertrag'), (1, 2, 'Wartungsvertrag'), (2, 3, 'Grundriss');
            INSERT INTO ixdoc (id, objid, rkv, rkvid, name, label, tooltip, path, ext, type, words, categories, uid, contextid) VALUES
             (1, 126, 'RKV', 'test', 'Plan', 'Planlink', '', 'x', 'pdf', 'A', '', '', 1, 0),
             (2, 126, 'RKV', '000117-001-001-001-001_49', 'Vertrag', 'Mietvertrag', 'MV', 'x', 'pdf', 'A', 'Mietvertrag', 'Verträge', 2, 0),
             (3, 126, 'RKV', '000117-001-001-001-001_49', 'Foto', 'Foto', '', 'x', 'jpg', 'A', '', 'Fotos', 1, 0),
             (4, 126, 'RKV', '000117-001-001-001-001_49', 'Notiz', 'Notiz', '', 'x', 'txt', 'A', '', '', 1, 0);
            INSERT INTO t_doc_ext VALUES (1, 1, '000117-001-001-001-001_49', 2, 'Büro', 'AZ1', '01.02.2021', '', '', '');
            SELECT setval(pg_get_serial_sequence('ixdoc', 'id'), 4)")
        m_Doc = TestEnv.OpenDrawing("000117-001-001-001-001|Empfang", "000117-001-001-001-002|Besprechung")
        m_Ext = TestEnv.StartGenericExtensions()
        Dim container As New Panel With {.Dock = DockStyle.Fill}
        m_Form = New Form
        m_Form.Controls.Add(container)
        PlugInManager.Instance.RegisterExtensionPoint(ExtensionPoints.RKVView_FileLinkContainer_Main, container)
        m_Uc = container.Controls(0)
        m_Form.Show()
        m_Ext.XMLDocChanged(m_Doc)
        m_Doc.GraphDoc.SelectObjects(picked.Select(Function(i) CType(m_Doc.GraphDoc.Elements(i), ISHGBase)))
        m_Ext.SelectedGraphElementsChanged(m_Doc.GraphDoc.SelectedObjects)
    End Sub

    Private Function Ctl(Of T As Control)(ByVal name As String) As T
        Return CType(m_Uc.Controls.Find(name, True)(0), T)
    End Function

    Private Function Shown() As String()
        Return Ctl(Of ListView)("lstItems").Items.Cast(Of ListViewItem).Select(Function(i) i.Group.Header & ":" & i.Text).ToArray
    End Function


    Private Shared Function All(ByVal item As GridItem) As IEnumerable(Of GridItem)
        Return {item}.Concat(item.GridItems.Cast(Of GridItem).SelectMany(Function(c) All(c)))
    End Function

    Private Function Root() As GridItem
        Return CType(GetType(System.Windows.Forms.PropertyGrid).GetField("root_grid_item", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Ctl(Of System.Windows.Forms.PropertyGrid)("prgItem")), GridItem)
    End Function

    ''' <summary>Enters a value in the property grid row with this label, as the grid does on Enter.</summary>
    Private Sub Edit(ByVal label As String, ByVal value As String)
        Dim item As GridItem = All(Root()).First(Function(i) i.Label = label)
        item.GetType().GetMethod("SetValue", {GetType(Object), GetType(String).MakeByRefType}).Invoke(item, {value, Nothing})
    End Sub

    ''' <summary>Runs the action and answers the message box it shows; returns the box's text (Nothing without a box).</summary>
    Private Shared Function Answer(ByVal result As DialogResult, ByVal action As Action) As String
        Dim text As String = Nothing
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = "MessageBoxForm")
                               If f Is Nothing Then Return
                               t.Stop()
                               text = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                               f.DialogResult = result
                           End Sub
        t.Start()
        action()
        t.Stop()
        Return text
    End Function

    Private Sub SelectLink(ByVal label As String)
        Ctl(Of ListView)("lstItems").Items.Cast(Of ListViewItem).First(Function(i) i.Text = label).Selected = True
    End Sub

    Private Sub Dump(ByVal sql As String)
        For Each r As DataRow In TestEnv.Query(sql).Rows : Console.WriteLine(String.Join("|", r.ItemArray)) : Next
    End Sub
    Private Sub DumpGrid()
        Console.WriteLine(String.Join(",", All(Root()).Select(Function(i) i.Label & "=" & Convert.ToString(i.Value))))
    End Sub

    <Fact>
    Public Sub Explore()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-AT")
        Try
            Dim o As Object = "31.12.2026"
            Dim d As Date? = o
            Console.WriteLine("conv ok " & d.ToString)
        Catch ex As Exception
            Console.WriteLine("conv " & ex.ToString)
        End Try
        Start("rw", 0)
        SelectLink("Mietvertrag")
        Dim grid As System.Windows.Forms.PropertyGrid = Ctl(Of System.Windows.Forms.PropertyGrid)("prgItem")
        Console.WriteLine("sel " & (grid.SelectedGridItem Is Nothing))
        DumpGrid()
        Edit("Kurzinfo", "Neu")
        Dump("select tooltip from ixdoc where id=2")
        Dump("select * from rkvview.t_termine")
        Edit("Kategorie", "Pläne")
        Dump("select * from t_doc_ext")
        DumpGrid()
        Console.WriteLine("msg: " & Answer(DialogResult.OK, Sub() Edit("Datum Beginn", "2026-12-31")))
        Dump("select * from t_doc_ext")
        Console.WriteLine("msg: " & Answer(DialogResult.OK, Sub() Edit("Datum Erinnerung", "31.12.2026")))
        Dump("select * from t_doc_ext")
        Dump("select * from rkvview.t_termine")
        DumpGrid()
        m_Form.Close()
    End Sub

    <Fact>
    Public Sub ListShowsTheLinksOfTheChosenEntryByCategory()
        Start("rw", 0, 1)
        Dim cmb As ComboBox = Ctl(Of ComboBox)("cmbRange")
        Console.WriteLine(String.Join("|", cmb.Items.Cast(Of Object).Select(Function(o) cmb.GetItemText(o))))
        Console.WriteLine(cmb.SelectedValue)
        Console.WriteLine(String.Join("|", Shown()))
        cmb.SelectedIndex = 0
        Console.WriteLine(String.Join("|", Shown()))
        m_Form.Close()
    End Sub

End Class
