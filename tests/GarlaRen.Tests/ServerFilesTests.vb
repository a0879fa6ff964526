' The server files panel (ucServerFiles) as GenericExtensions puts it into the file-link
' container: list, add, delete, edit, preview and open document links; the rights rule and the
' date check of the property grid.
Imports System.Reflection
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine.ISHGraphObjects

''' <summary>
''' Drives the document-link panel that GenericExtensions adds to the RKVView_FileLinkContainer_Main
''' extension point, working through its real controls inside a shown form. Start switches to the
''' de-AT culture, resets rights and document settings, and seeds categories, links and extended
''' rows. It then opens a drawing with two rooms and registers the container so the panel gets
''' created, then announces the drawing and a room selection. Tests select list items, press buttons
''' and commit property-grid rows by reflection. Answer runs an action while a timer answers the
''' message boxes and dialogs it opens, and Value reads the first row of a query to check stored
''' state. Dispose closes the form and restores the culture.
''' </summary>
Public Class ServerFilesTests
    Implements IDisposable

    ''' <summary>
    ''' These flags reach the private members of WinForms types (PropertyGrid, the message box form,
    ''' GridItem) that the tests read or call by reflection.
    ''' </summary>
    Private Const Any As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    ''' <summary>
    ''' The culture is captured when the class is constructed, so Dispose can restore the one Start
    ''' replaces.
    ''' </summary>
    Private ReadOnly m_Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private m_Form As Form
    Private m_Uc As Control

    ''' <summary>
    ''' Links of the plan "test" and of the room 000117-001-001-001-001 (one of them owned by
    ''' user 2), the panel in a shown window, the given rooms selected; sql runs before the start.
    ''' </summary>
    Private Sub Start(ByVal rights As String, Optional ByVal sql As String = "", Optional ByVal picked As Integer() = Nothing)
        ' Under de-AT the panel reads and prints dates as dd.MM.yyyy, which the date tests depend
        ' on.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-AT")
        ' DocumentFolder is the target that added files are copied into. OpenWith names the script
        ' that a double-click runs.
        TestEnv.Reset({"Dokumentenserver:" & rights}, "RKVView.Documents.DocumentFolder = " & IO.Path.Combine(TestEnv.Dir, "docs"),
                      "RKVView.Documents.OpenWith = " & IO.Path.Combine(TestEnv.Dir, "open.sh"))
        ' Links 2 to 4 belong to the first room's id with suffix _49, matching gewerk 49. Link 2
        ' alone is owned by user 2 and has a t_doc_ext row, and link 5 belongs to the second room.
        ' The sequence is set to 5, so the next link gets id 6. The sql argument runs after this
        ' seed, so it can change seeded rows.
        TestEnv.Exec("INSERT INTO t_gewerk VALUES (49, 'Räume');
            INSERT INTO t_doc_cat VALUES (1, 'Verträge', 'Vertraege', 'Dokumentenserver'), (2, 'Pläne', 'Plaene', 'Dokumentenserver'), (3, 'Sonstiges', 'Sonstiges', 'Dokumentenserver');
            INSERT INTO t_doc_wordtocat VALUES (1, 1, 'Mietvertrag'), (1, 2, 'Wartungsvertrag'), (2, 3, 'Grundriss');
            INSERT INTO ixdoc (id, objid, rkv, rkvid, name, label, tooltip, path, ext, type, words, categories, uid, contextid) VALUES
             (1, 126, 'RKV', 'test', 'Plan', 'Planlink', '', '', 'pdf', 'A', '', '', 1, 0),
             (2, 126, 'RKV', '000117-001-001-001-001_49', 'Vertrag', 'Mietvertrag', 'MV', '', 'pdf', 'A', 'Mietvertrag', 'Verträge', 2, 0),
             (3, 126, 'RKV', '000117-001-001-001-001_49', 'Foto', 'Foto', '', '" & TestEnv.Dir & "', 'jpg', 'A', '', 'Fotos', 1, 0),
             (4, 126, 'RKV', '000117-001-001-001-001_49', 'Notiz', 'Notiz', '', '', 'txt', 'A', '', '', 1, 0),
             (5, 126, 'RKV', '000117-001-001-001-002_49', 'Link', 'Verknüpfung', '', '', 'txt', 'A', '', '', 1, 0);
            INSERT INTO t_doc_ext VALUES (1, 1, '000117-001-001-001-001_49', 2, 'Büro', 'AZ1', '01.02.2021', '', '', ''),
             (1950, 10, '000117-001-001-001-002_49', 5, '', '', '', '', '', '');
            SELECT setval(pg_get_serial_sequence('ixdoc', 'id'), 5);" & sql)
        ' Drawing element 0 is the first room and element 1 the second; picked indexes into this
        ' order.
        Dim doc As XMLDoc = TestEnv.OpenDrawing("000117-001-001-001-001|Empfang", "000117-001-001-001-002|Besprechung")
        Dim ext As GarlaRen.GenericExtensions = TestEnv.StartGenericExtensions()
        Dim container As New Panel With {.Dock = DockStyle.Fill}
        If m_Form IsNot Nothing Then m_Form.Dispose()
        m_Form = New Form
        m_Form.Controls.Add(container)
        ' Registering the container is what makes GenericExtensions add the panel, so Controls(0)
        ' can only be read after this call.
        PlugInManager.Instance.RegisterExtensionPoint(ExtensionPoints.RKVView_FileLinkContainer_Main, container)
        m_Uc = container.Controls(0)
        m_Form.Show()
        ext.XMLDocChanged(doc)
        ' Without picked, only the first room is selected, so the list starts on its links 2 to 4.
        doc.GraphDoc.SelectObjects(If(picked, {0}).Select(Function(i) CType(doc.GraphDoc.Elements(i), ISHGBase)))
        ext.SelectedGraphElementsChanged(doc.GraphDoc.SelectedObjects)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Form IsNot Nothing Then m_Form.Dispose()
        Threading.Thread.CurrentThread.CurrentCulture = m_Culture
    End Sub

    Private Function Ctl(Of T As Control)(ByVal name As String) As T
        ' The search covers the whole panel. A missing name fails at (0) of the empty result.
        Return CType(m_Uc.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The list as "group:text" entries.</summary>
    Private Function Shown() As String()
        ' Links without a category sit in a group whose header starts with a space, which sorts it
        ' after the named groups in the expected lists.
        Return Ctl(Of ListView)("lstItems").Items.Cast(Of ListViewItem).Select(Function(i) i.Group.Header & ":" & i.Text).ToArray
    End Function

    Private Sub SelectLink(ByVal label As String)
        Ctl(Of ListView)("lstItems").Items.Cast(Of ListViewItem).First(Function(i) i.Text = label).Selected = True
    End Sub

    Private Function Grid(ByVal label As String) As GridItem
        ' The root item lives in a private field of the PropertyGrid implementation in use.
        ' Walking it recursively also reaches rows nested inside categories.
        Dim root As GridItem = CType(GetType(System.Windows.Forms.PropertyGrid).GetField("root_grid_item", Any).GetValue(Ctl(Of System.Windows.Forms.PropertyGrid)("prgItem")), GridItem)
        Dim all As Func(Of GridItem, IEnumerable(Of GridItem)) = Nothing
        ' all is declared first and assigned afterwards, so the lambda can call itself through the
        ' variable.
        all = Function(g) {g}.Concat(g.GridItems.Cast(Of GridItem).SelectMany(all))
        Return all(root).First(Function(i) i.Label = label)
    End Function

    ''' <summary>Enters a value in the property grid row with this label, as the grid does on Enter.</summary>
    Private Sub Edit(ByVal label As String, ByVal value As String)
        Dim item As GridItem = Grid(label)
        ' The SetValue overload is looked up by its exact signature, (Object, ByRef String). Its
        ' error slot is passed as Nothing.
        item.GetType().GetMethod("SetValue", {GetType(Object), GetType(String).MakeByRefType}).Invoke(item, {value, Nothing})
    End Sub

    ''' <summary>Runs the action, answering each message box it shows; returns the last box's text (Nothing without one).</summary>
    Private Shared Function Answer(ByVal result As DialogResult, ByVal action As Action, Optional ByVal dialog As Action(Of Form) = Nothing) As String
        Dim text As String = Nothing
        Dim handled As New List(Of Form)
        ' A WinForms Timer ticks through this thread's message loop. That loop keeps running while
        ' a message box or modal dialog blocks inside action, so the tick handler can answer them.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' Forms handled once are skipped. A box that is still closing is
                               ' not answered twice, and the dialog callback runs once per dialog.
                               For Each f As Form In Application.OpenForms.Cast(Of Form).Except(handled).ToArray
                                   If f.GetType().Name = "MessageBoxForm" Then
                                       handled.Add(f)
                                       ' Each box overwrites text, so the caller receives the text
                                       ' of the last box shown.
                                       text = CStr(f.GetType().GetField("msgbox_text", Any).GetValue(f))
                                       ' Setting DialogResult closes the modal box and becomes its
                                       ' return value.
                                       f.DialogResult = result
                                   ElseIf dialog IsNot Nothing AndAlso f.Modal Then
                                       handled.Add(f)
                                       ' BeginInvoke runs the callback after the tick returns. The
                                       ' timer therefore keeps answering the boxes that the
                                       ' callback's OK presses open.
                                       f.BeginInvoke(dialog, f)
                                   End If
                               Next
                           End Sub
        t.Start()
        action()
        ' The timer stops once action returns, so boxes opened later are not answered.
        t.Stop()
        Return text
    End Function

    Private Shared Function Value(ByVal sql As String) As String
        Dim dt As DataTable = TestEnv.Query(sql)
        ' Only the first row is used. DBNull turns into an empty part, as in "|31.12.2030", and no
        ' row at all gives Nothing.
        Return If(dt.Rows.Count = 0, Nothing, String.Join("|", dt.Rows(0).ItemArray))
    End Function

    <Fact>
    Public Sub ListShowsTheLinksOfTheChosenEntryByCategory()
        Start("rw", picked:={0, 1})
        Dim cmb As ComboBox = Ctl(Of ComboBox)("cmbRange")
        ' With both rooms picked, the range box lists the current plan, all elements, then one
        ' entry per picked room, and it starts on the first room.
        Assert.Equal({"Aktueller Plan", "Alle Elemente", "000117-001-001-001-001 - Räume", "000117-001-001-001-002 - Räume"}, cmb.Items.Cast(Of Object).Select(Function(o) cmb.GetItemText(o)))
        ' Link 3's category Fotos has no t_doc_cat row but still gets its own group.
        Assert.Equal({"Fotos:Foto", "Verträge:Mietvertrag", " keine Kategorie definiert:Notiz"}, Shown())
        cmb.SelectedIndex = 0
        ' The current plan shows only link 1, which has the rkvid test.
        Assert.Equal({" keine Kategorie definiert:Planlink"}, Shown())
        cmb.SelectedIndex = 1
        Assert.Equal({"DocDateiverknuepfung:Verknüpfung"}, Shown())
        ' Under Alle Elemente the add button stays disabled.
        Assert.False(Ctl(Of Button)("cmdAddLink").Enabled)
    End Sub

    <Fact>
    Public Sub AddCopiesTheFileAndListsTheNewLink()
        Start("rw")
        Dim src As String = IO.Path.Combine(TestEnv.Dir, "Angebot.pdf")
        IO.File.WriteAllText(src, "pdf")
        ' After each OK press, errors records the error shown on one field, so the list traces the
        ' dialog's checks in order.
        Dim preset As String = Nothing, errors As New List(Of String)
        Dim box As String = Answer(DialogResult.OK, Sub() Ctl(Of Button)("cmdAddLink").PerformClick(),
            Sub(f)
                Dim c As Func(Of String, Control) = Function(n) f.Controls.Find(n, True)(0)
                ' errProv is read by reflection because the dialog does not expose it publicly.
                Dim ep As ErrorProvider = CType(f.GetType().GetProperty("errProv", Any).GetValue(f), ErrorProvider)
                Dim ok As Action(Of String) = Sub(n)
                                                  CType(c("OK_Button"), Button).PerformClick()
                                                  errors.Add(ep.GetError(c(n)))
                                              End Sub
                preset = c("txtMail1").Text
                ' The first press has no file set and reports the file error.
                ok("txtFile")
                ' Tag holds the source path and Text the base name. Name is still empty, so the
                ' next press reports Bitte ausfüllen.
                c("txtFile").Tag = src
                c("txtFile").Text = "Angebot"
                ok("txtName")
                c("txtName").Text = "Angebot 2026"
                ' Category 3 has no words in t_doc_wordtocat, so no subcategory can be chosen and
                ' the press fails on cmbWords.
                CType(c("cmbKategories"), ComboBox).SelectedValue = 3
                ok("cmbWords")
                ' Category 1 with word 2 is Wartungsvertrag, which the words column of the new
                ' link shows.
                CType(c("cmbKategories"), ComboBox).SelectedValue = 1
                CType(c("cmbWords"), ComboBox).SelectedValue = 2
                c("txtMail2").Text = "keine Adresse"
                ok("txtMail2")
                c("txtMail2").Text = "zweite@example.org"
                ' The last press finds no error and records "". The box text returned is the one
                ' from the earlier failed presses.
                c("txtDatErinnerung").Text = "31.12.2026"
                ok("txtMail2")
            End Sub)

        Assert.Equal("test@example.org", preset)
        Assert.Equal({"Datei konnte nicht gefunden oder gelesen werden!", "Bitte ausfüllen.", "Bitte wählen Sie eine Unterkategorie aus.", "Diese E-Mail Adresse ist nicht gültig!", ""}, errors)
        Assert.StartsWith("Ein oder mehrere Eingaben", box)
        ' New links get id 6 because of the sequence, and uid 1 is the current user.
        Assert.Equal("RKV|000117-001-001-001-001_49|Angebot|Angebot 2026|Wartungsvertrag|Verträge|1", Value("SELECT rkv, rkvid, name, label, words, categories, uid FROM ixdoc WHERE id = 6"))
        Assert.Equal("1|2|31.12.2026", Value("SELECT categoryid, wid, datum_erinnerung FROM t_doc_ext WHERE docid = 6"))
        ' The source file is copied into DocumentFolder under its own file name.
        Assert.True(IO.File.Exists(IO.Path.Combine(TestEnv.Dir, "docs", "Angebot.pdf")))
        Assert.Contains("Verträge:Angebot 2026", Shown())
        ' the reminder's appointment, for both addresses; an edit of the date moves it
        Dim appointments As String = "SELECT count(*), min(text), min(to_char(datum, 'YYYY-MM-DD')), min(mail) FROM rkvview.t_termine WHERE zu_id = 6 AND bereich = 'Allgemeine Dokumente' AND typ = 'Dokumente'"
        ' One appointment row holds both addresses joined by ";", with the user's preset mail
        ' first.
        Assert.Equal("1|Angebot|2026-12-31|test@example.org;zweite@example.org", Value(appointments))
        SelectLink("Angebot 2026")
        ' Changing the reminder in the grid moves the existing appointment; the count stays 1.
        Edit("Datum Erinnerung", "15.01.2027")
        Assert.Equal("1|Angebot|2027-01-15|test@example.org;zweite@example.org", Value(appointments))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheLinkAfterYes()
        Start("rw")
        SelectLink("Mietvertrag")
        Dim delete As Button = Ctl(Of Button)("cmdDelete")
        ' No keeps the link, and the question box names it.
        Assert.Contains("Mietvertrag", Answer(DialogResult.No, Sub() delete.PerformClick()))
        Assert.NotNull(Value("SELECT id FROM ixdoc WHERE id = 2"))

        ' Yes removes the link row, its t_doc_ext row and its list item.
        Answer(DialogResult.Yes, Sub() delete.PerformClick())
        Assert.Null(Value("SELECT id FROM ixdoc WHERE id = 2"))
        Assert.Null(Value("SELECT docid FROM t_doc_ext WHERE docid = 2"))
        Assert.Equal({"Fotos:Foto", " keine Kategorie definiert:Notiz"}, Shown())
    End Sub

    <Fact>
    Public Sub EditWritesTheLinkAndTheReminder()
        Start("rw")
        SelectLink("Mietvertrag")
        Edit("Kurzinfo", "Neu")
        Edit("Bezeichnung", "Mietvertrag neu")
        ' Choosing Pläne resets the subcategory to Grundriss, the only word of category 2, and the
        ' dropdown offers only that word.
        Edit("Kategorie", "Pläne")
        Assert.Equal("Grundriss", Grid("Unterkategorie").Value)
        Assert.Equal({"Grundriss"}, Grid("Unterkategorie").PropertyDescriptor.Converter.GetStandardValues().Cast(Of String))
        Edit("Datum Erinnerung", "31.12.2026")

        ' categories stores the category name and words the subcategory. The owner stays uid 2.
        Assert.Equal("Mietvertrag neu|Neu|Grundriss|Pläne|2", Value("SELECT label, tooltip, words, categories, uid FROM ixdoc WHERE id = 2"))
        Assert.Equal("2|3|31.12.2026", Value("SELECT categoryid, wid, datum_erinnerung FROM t_doc_ext WHERE docid = 2"))
        ' The appointment text combines the description, the AZ and the short info. The mail is
        ' the current user's.
        Assert.Equal("Büro AZ: AZ1 Kurzinfo: Neu|2026-12-31|test@example.org", Value("SELECT text, to_char(datum, 'YYYY-MM-DD'), mail FROM rkvview.t_termine WHERE zu_id = 2"))
        Assert.Contains("Verträge:Mietvertrag neu", Shown())
    End Sub

    <Fact>
    Public Sub EditOfALinkWithoutExtendedInfoIsSaved()
        Start("rw")
        ' Foto has no T_DOC_EXT row: no category id, description or AZ
        SelectLink("Foto")
        ' A link with no t_doc_ext row still gets a subcategory list.
        Assert.NotNull(Grid("Unterkategorie").PropertyDescriptor.Converter.GetStandardValues())
        Edit("Kurzinfo", "Neu")
        Assert.Equal("Neu|Fotos|1", Value("SELECT tooltip, categories, uid FROM ixdoc WHERE id = 3"))
        ' Without a description, the appointment text starts with the link name Foto.
        Assert.Equal("Foto Kurzinfo: Neu", Value("SELECT text FROM rkvview.t_termine WHERE zu_id = 3"))
    End Sub

    <Fact>
    Public Sub ClickPreviewsTheImageAndDoubleClickOpensTheFile()
        Using ms As New IO.MemoryStream, img As New Bitmap(30, 20)
            img.Save(ms, Imaging.ImageFormat.Png)
            ' The stored binary of link 2 is a 30x20 PNG, written as hex for decode(..., 'hex').
            Start("rw", "INSERT INTO t_doc_bin VALUES (2, decode('" & BitConverter.ToString(ms.ToArray).Replace("-", "") & "', 'hex'))")
        End Using
        Using img As New Bitmap(100, 50)
            ' Link 3's file on disk is 100x50, while the preview is expected at 500x250.
            img.Save(IO.Path.Combine(TestEnv.Dir, "Foto.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        Dim script As String = IO.Path.Combine(TestEnv.Dir, "open.sh"), opened As String = IO.Path.Combine(TestEnv.Dir, "opened.txt")
        ' The script writes its first argument to opened.txt, which shows the path the panel
        ' passed.
        IO.File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo ""$1"" > '" & opened & "'" & vbLf)
        ' chmod makes the script executable; this requires a Unix-like host.
        Process.Start("chmod", "+x " & script).WaitForExit()
        Dim lst As ListView = Ctl(Of ListView)("lstItems")
        Dim preview As PictureBox = Ctl(Of PictureBox)("imgPreview")
        ' OnMouseClick is protected, so it is invoked directly to trigger the list's click
        ' handling without a real mouse.
        Dim click As Action = Sub() GetType(Control).GetMethod("OnMouseClick", Any).Invoke(lst, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})

        SelectLink("Mietvertrag")
        click()
        Assert.Equal(New Size(30, 20), preview.Image.Size)
        SelectLink("Foto")
        ' another program holds the file open and lets others only read it
        Using IO.File.Open(IO.Path.Combine(TestEnv.Dir, "Foto.jpg"), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            click()
        End Using
        Assert.Equal(New Size(500, 250), preview.Image.Size)

        GetType(Control).GetMethod("OnDoubleClick", Any).Invoke(lst, {EventArgs.Empty})
        ' The script runs in another process, so the test polls for its output for up to ten
        ' seconds. It then waits briefly so the write can finish before the file is read.
        Dim until As Date = Now.AddSeconds(10)
        While Not IO.File.Exists(opened) AndAlso Now < until
            Threading.Thread.Sleep(50)
        End While
        Threading.Thread.Sleep(100)
        Assert.Equal(IO.Path.Combine(TestEnv.Dir, "Foto.jpg"), IO.File.ReadAllText(opened).Trim)
    End Sub

    ''' <summary>After a start with these rights: delete enabled, the fields editable (all or none), add enabled (for Mietvertrag of user 2).</summary>
    Private Function Allowed(ByVal rights As String, ByVal sql As String) As Boolean()
        Start(rights, sql)
        SelectLink("Mietvertrag")
        ' Distinct.Single throws if the seven rows disagree, which forces all of them to be
        ' editable or all read-only.
        Dim editable As Boolean = {"Bezeichnung", "Kurzinfo", "Kategorie", "Unterkategorie", "Beschreibung", "Aktenzeichen", "Datum Ende"}.Select(Function(l) Not Grid(l).PropertyDescriptor.IsReadOnly).Distinct.Single
        Return {Ctl(Of Button)("cmdDelete").Enabled, editable, Ctl(Of Button)("cmdAddLink").Enabled}
    End Function

    <Fact>
    Public Sub DeleteAndEditFollowGroupLevelOwnerAndWrite()
        Assert.Equal({True, True, True}, Allowed("rw", ""))
        ' At group_level 500, delete and edit are withdrawn on link 2, which user 2 owns.
        ' Ownership by user 1 brings them back at 500 but not at 300. Adding needs only write, and
        ' read alone disables all three.
        Assert.Equal({False, False, True}, Allowed("rw", "UPDATE rkvview.t_rights SET group_level = 500"))
        Assert.Equal({True, True, True}, Allowed("rw", "UPDATE rkvview.t_rights SET group_level = 500; UPDATE ixdoc SET uid = 1"))
        Assert.Equal({False, False, True}, Allowed("rw", "UPDATE rkvview.t_rights SET group_level = 300; UPDATE ixdoc SET uid = 1"))
        Assert.Equal({False, False, False}, Allowed("r", ""))
    End Sub

    <Fact>
    Public Sub DatesTakeDdMmYyyyOrEmptyAndRestoreOtherInput()
        Start("rw")
        SelectLink("Mietvertrag")
        ' A date not in dd.MM.yyyy is refused with a message, and the old value is restored both
        ' in the grid and in t_doc_ext.
        Assert.Equal("Das eingegebene Datum ist leider nicht gültig!", Answer(DialogResult.OK, Sub() Edit("Datum Abschluß", "2021-02-01")))
        Assert.Equal("01.02.2021", Grid("Datum Abschluß").Value)
        Assert.Equal("01.02.2021", Value("SELECT datum_vertrag FROM t_doc_ext WHERE docid = 2"))

        ' Empty input is accepted without a message and clears the date.
        Assert.Null(Answer(DialogResult.OK, Sub() Edit("Datum Abschluß", "")))
        Assert.Null(Answer(DialogResult.OK, Sub() Edit("Datum Ende", "31.12.2030")))
        Assert.Equal("|31.12.2030", Value("SELECT datum_vertrag, datum_ende FROM t_doc_ext WHERE docid = 2"))
    End Sub

    <Fact>
    Public Sub WithoutAppointmentAndUserMailTheMessageShows()
        Start("rw", "UPDATE ixuser SET email = ''")
        SelectLink("Mietvertrag")
        ' Without a user mail the edit is still saved, but no appointment is written, and the
        ' message says so.
        Assert.StartsWith("Es wurde leider beim Erstellen kein Termindatum", Answer(DialogResult.OK, Sub() Edit("Kurzinfo", "Neu")))
        Assert.Equal("Neu", Value("SELECT tooltip FROM ixdoc WHERE id = 2"))
        Assert.Null(Value("SELECT id FROM rkvview.t_termine"))
    End Sub

End Class
