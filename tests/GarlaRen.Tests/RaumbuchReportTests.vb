' The settings menu's report entries: the Raumbuch report (plan images and visibility flags added
' to its data set), the room-list export and the inventory comparison, on rows the tests load.
Imports ISH.PlugInLib
Imports OfficeOpenXml

''' <summary>
''' The constructor runs before each test, so each one starts on a reset environment with the
''' settings menu found again.
''' </summary>
Public Class RaumbuchReportTests
    Implements IDisposable

    ''' <summary>
    ''' The where clause compares the first 14 characters of Col13 with the floor ids, so R1's floor
    ''' is "000117-001-001".
    ''' </summary>
    Private Const R1 As String = "000117-001-001-001-001"
    Private ReadOnly m_Settings As ToolStripMenuItem
    ''' <summary>
    ''' The first room-list click shows that the file dialog counts as cancelled while FileName is
    ''' unset; the file names set later are the ones the menu entries write.
    ''' </summary>
    Private ReadOnly m_Dialogs As New ReportDialogs

    Public Sub New()
        TestEnv.Reset({"RaumbuchBericht:r", "VELDALIX_Raumliste_Inventarvergleich:rw"})
        TestEnv.StartGenericExtensions()
        ' Menu items are matched by the end of their text.
        m_Settings = TestEnv.AnnounceMainMenu().Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text.EndsWith("mnuSettings"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Dialogs.Dispose()
        ' Report forms left open would make Show's Single fail in the next test.
        CloseReports()
    End Sub

    Private Shared Sub CloseReports()
        ' ToList copies the forms first, because disposing one removes it from
        ' Application.OpenForms.
        For Each f In Application.OpenForms.OfType(Of ISH.BLL.DRARALIO.FReports).ToList
            f.Dispose()
        Next
    End Sub

    Private Sub Click(ByVal key As String)
        m_Settings.DropDownItems.OfType(Of ToolStripMenuItem).First(Function(i) i.Text.EndsWith(key)).PerformClick()
    End Sub

    ''' <summary>Writes a report file: its data set and rows (Col1, Col12, Col13, Filter) on the drawing's floors.</summary>
    Private Shared Sub Report(ByVal name As String, ByVal dataSet As String, ParamArray rows As String())
        IO.Directory.CreateDirectory(PlugInManager.ReportsPath)
        ' The first line names the data set, and {FLOORIDS} is filled with the drawing's floor
        ' ids, so rows of other floors drop out.
        IO.File.WriteAllLines(IO.Path.Combine(PlugInManager.ReportsPath, name & ".sql"), {"-- DataSet: " & dataSet,
            "select * from (values " & String.Join(", ", rows.Select(Function(r) "(" & r & ")")) & ") as t(""Col1"", ""Col12"", ""Col13"", ""Filter"")",
            "where left(""Col13"", 14) in ({FLOORIDS})"})
    End Sub

    ''' <summary>Opens the Raumbuch entry on a drawing with rooms R1..R3 and shows the named report.</summary>
    Private Function Show(ByVal name As String) As DataTable
        ' All three rooms lie on R1's floor, which the report's floor filter keeps.
        TestEnv.OpenDrawing(R1 & "|E.01", "000117-001-001-001-002|E.02", "000117-001-001-001-003|E.03")
        Click("mnuRaumbuchBericht")
        Dim f = Application.OpenForms.OfType(Of ISH.BLL.DRARALIO.FReports).Single
        f.ShowReport(name)
        ' The test reads the report's data table, so the assertions see the columns the extension
        ' added.
        Return f.ShownData
    End Function

    Private Shared Function Flags(ByVal row As DataRow) As String
        ' Each of the five <name>Visible columns becomes its first letter when true and "-"
        ' otherwise; all true gives "K,M,F,E,H".
        Return String.Join(",", {"Kostenstelle", "Mietflaeche", "Flaeche", "Elektro", "Haustechnisch"}.Select(Function(c) If(CBool(row(c & "Visible")), c(0), "-")))
    End Function

    <Fact>
    Public Sub RaumbuchAddsFlagsPerRoomAndPlanImages()
        ' Thirteen rows, one of them on floor "000117-001-002". Room 002 has LÜFTUNG and
        ' lower-case elektro, so it gets H but not E. Room 003 gets H from SANITÄR, room 004 only
        ' has Raum, so it gets no flag.
        Report("Raumbuch", "FM_LIEG_T_Raumbuch",
               "'Raum', '6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', '" & R1 & "', 1", "'Kosten', NULL, '" & R1 & "', 0", "'Mietareal', NULL, '" & R1 & "', 0",
               "'Flächennutzung', NULL, '" & R1 & "', 0", "'Elektro', NULL, '" & R1 & "', 0", "'HEIZUNG', NULL, '" & R1 & "', 0",
               "'Raum', '', '000117-001-001-001-002', 1", "'LÜFTUNG', NULL, '000117-001-001-001-002', 0", "'elektro', NULL, '000117-001-001-001-002', 0",
               "'Raum', '6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a03', '000117-001-001-001-003', 0", "'SANITÄR', NULL, '000117-001-001-001-003', 0",
               "'Raum', '6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a04', '000117-001-001-001-004', 1",
               "'Raum', '6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a05', '000117-001-002-001-001', 1")
        Dim dt = Show("Raumbuch")

        ' rows of the drawing's floor only; the flags follow the room's Col1 kinds (written exactly)
        Assert.Equal(12, dt.Rows.Count)
        Assert.Equal({"K,M,F,E,H"}, dt.Select("Col13 = '" & R1 & "'").Select(Function(r) Flags(r)).Distinct)
        Assert.Equal({"-,-,-,-,H"}, dt.Select("Col13 = '000117-001-001-001-002'").Select(Function(r) Flags(r)).Distinct)
        Assert.Equal({"-,-,-,-,H"}, dt.Select("Col13 = '000117-001-001-001-003'").Select(Function(r) Flags(r)).Distinct)
        Assert.Equal({"-,-,-,-,-"}, dt.Select("Col13 = '000117-001-001-001-004'").Select(Function(r) Flags(r)).Distinct)

        ' plan images only for Filter 1 rows with a room id; the geometry query fails, so the default extent gives 1400 x 662
        Dim withImages = dt.Rows.Cast(Of DataRow).Where(Function(r) Not IsDBNull(r("ImgGrundriss"))).ToList
        ' R1 and room 004 have Filter 1 and an id in Col12. Room 002 has Filter 1 but an empty id,
        ' and room 003 has an id but Filter 0.
        Assert.Equal({R1, "000117-001-001-001-004"}, withImages.Select(Function(r) CStr(r("Col13"))))
        For Each col In {"ImgGrundriss", "ImgLageplan"}
            ' The bytes are decoded as an image, so the check proves both columns hold valid
            ' pictures of the expected size.
            Using ms As New IO.MemoryStream(CType(withImages(0)(col), Byte())), img = Image.FromStream(ms)
                Assert.Equal(New Size(1400, 662), img.Size)
            End Using
        Next
        ' No row has a site plan without a floor plan.
        Assert.True(dt.Rows.Cast(Of DataRow).Where(Function(r) IsDBNull(r("ImgGrundriss"))).All(Function(r) IsDBNull(r("ImgLageplan"))))
    End Sub

    <Fact>
    Public Sub OtherReportsAndDataSetsAndBadRoomIdsStayUntouched()
        Report("Flaechen", "FM_LIEG_T_Raumbuch", "'Kosten', NULL, '" & R1 & "', 0")
        Report("Raumbuch Liste", "FM_LIEG_T_Liste", "'Kosten', NULL, '" & R1 & "', 0")
        ' Each report differs from the first test's in one respect: its name, its data set, or a
        ' Col12 value that is not a GUID in a Filter 1 row.
        Report("Raumbuch Fehler", "FM_LIEG_T_Raumbuch", "'Kosten', NULL, '" & R1 & "', 0", "'Raum', 'keine-guid', '" & R1 & "', 1")
        For Each name In {"Flaechen", "Raumbuch Liste", "Raumbuch Fehler"}
            Dim dt = Show(name)
            ' Only the query's own four columns come back, so no flag or image column was added.
            Assert.Equal({"Col1", "Col12", "Col13", "Filter"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            ' Closing each report lets Show find the single new form on the next pass.
            CloseReports()
        Next
    End Sub

    <Fact>
    Public Sub RoomListExportWritesActiveRoomsTabSeparated()
        ' A-1 has an active row and an ended row, and C-3 has another gewerk_id. The expected
        ' output keeps only the active A-1 and B-2, with A-1 first although it was inserted after
        ' B-2.
        TestEnv.Exec("INSERT INTO rkv.t_items_area (rkv_id, attributes, dwg_name, update_date, update_time, update_user, gewerk_id, end_date) VALUES " &
                     "('B-2', 'NUTZUNG:Lager', 'b.dwg', '2021-03-16', '14:06:00', 'anna', 49, NULL), " &
                     "('A-1', 'NUTZUNG:Büro;ZUSATZINFORMATION_3:Empfang', 'a.dwg', '2021-03-15', '09:30:00', 'max', 49, NULL), " &
                     "('A-1', 'ZUSATZINFORMATION_3:alt', 'a.dwg', '2019-01-10', '08:00:00', 'max', 49, '2021-03-15'), " &
                     "('C-3', 'ZUSATZINFORMATION_3:Fläche', 'c.dwg', '2021-03-17', '10:00:00', 'max', 188, NULL)")
        Click("mnuVELDALIXRaumliste") ' cancelled: nothing written
        Assert.Empty(IO.Directory.GetFiles(TestEnv.Dir, "*.rkvdb"))
        m_Dialogs.FileName = IO.Path.Combine(TestEnv.Dir, "raeume.rkvdb")
        Click("mnuVELDALIXRaumliste")
        Dim bytes = IO.File.ReadAllBytes(m_Dialogs.FileName)
        ' The file starts with the UTF-8 byte order mark EF BB BF, and the text after it is
        ' checked.
        Assert.Equal({&HEF, &HBB, &HBF}, bytes.Take(3).Select(Function(b) CInt(b)))
        ' zus3 comes from the ZUSATZINFORMATION_3 attribute and stays empty for B-2, which has
        ' none; the date is written with Date.ToString in the current culture.
        Assert.Equal("zus3" & vbTab & "rkv_id" & vbTab & "dwg_name" & vbTab & "update_date" & vbTab & "update_time" & vbTab & "update_user" & vbCrLf &
                     "Empfang" & vbTab & "A-1" & vbTab & "a.dwg" & vbTab & New Date(2021, 3, 15).ToString & vbTab & "09:30:00" & vbTab & "max" & vbCrLf &
                     vbTab & "B-2" & vbTab & "b.dwg" & vbTab & New Date(2021, 3, 16).ToString & vbTab & "14:06:00" & vbTab & "anna" & vbCrLf,
                     Text.Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3))

        ' without active rooms the chosen file (overwrite: OK) is only deleted
        TestEnv.Exec("UPDATE rkv.t_items_area SET end_date = now()")
        Click("mnuVELDALIXRaumliste")
        Assert.False(IO.File.Exists(m_Dialogs.FileName))
    End Sub

    Private Shared Function Column(ByVal sheet As ExcelWorksheet, ByVal header As String) As String()
        ' Takes the first column whose row-1 text equals the header, then the text of each row
        ' from 2 to the last used row.
        Dim col = Enumerable.Range(1, sheet.Dimension.End.Column).First(Function(c) sheet.Cells(1, c).Text = header)
        Return Enumerable.Range(2, sheet.Dimension.End.Row - 1).Select(Function(r) sheet.Cells(r, col).Text).ToArray
    End Function

    <Fact>
    Public Sub InventoryComparisonWritesSixSheets()
        ' In the plan, room R-A is E.01 and R-B is E.02; the inventory rooms below are compared
        ' with these.
        TestEnv.Exec("INSERT INTO qrr_raum (id, rkv_id, tuersnr) VALUES (1, 'R-A', 'E.01'), (2, 'R-B', 'E.02')")
        TestEnv.Exec("INSERT INTO qrr_moebel (inventarnummer, zu_raum_id) VALUES (NULL, 'R-A'), ('4711', 'R-B'), ('10000001', 'R-A'), " &
                     "('10000002', 'R-A'), ('10000002', 'R-B'), ('10000003', NULL), ('10000004', 'R-B'), ('10000050', 'R-A')")
        TestEnv.Exec("INSERT INTO di.inventar_2021 (inventar, zugeordnet, raum) VALUES ('10000001', 'zugeordnet', 'E.02'), ('10000002', 'zugeordnet', 'E.01'), " &
                     "('10000004', 'zugeordnet', 'e.02'), ('10000005', 'Ausgeschieden', 'E.01'), ('10000099', 'zugeordnet', 'E.01')")
        m_Dialogs.FileName = IO.Path.Combine(TestEnv.Dir, "vergleich.xlsx")
        Click("mnuVELDALIXInventarVergl")
        Using p As New ExcelPackage(New IO.FileInfo(m_Dialogs.FileName))
            Dim ws = p.Workbook.Worksheets
            ' The sheets are indexed from 1 below, in this order.
            Assert.Equal({"Plan_keine_InventarNr", "Plan_doppelte_InventarId", "Inventar_nicht_im_Plan", "Inventar_nicht_in_Liste", "Inventar_zusammen_Raum_ungleich", "Plan_ZuRaumId_leer"}, ws.Select(Function(w) w.Name))
            ' The missing number and 4711 land on the first sheet, while 10000003 and 10000050,
            ' also not in the inventory, land on the fourth.
            Assert.Equal({"", "4711"}, Column(ws(1), "inventarnummer").OrderBy(Function(x) x))
            ' 10000002 is in the plan twice, once for each room, so it is listed twice.
            Assert.Equal({"10000002", "10000002"}, Column(ws(2), "inventarnummer"))
            ' 10000099 is assigned in the inventory but not in the plan. 10000005, marked
            ' Ausgeschieden, is not listed.
            Assert.Equal({"10000099"}, Column(ws(3), "inventar"))
            Assert.Equal({"10000003", "10000050"}, Column(ws(4), "inventarnummer").OrderBy(Function(x) x))
            ' 10000001 sits in R-A (E.01) but the inventory says E.02, and R-B's 10000002 differs
            ' likewise. 10000004 in R-B against "e.02" is not listed, so rooms compare without
            ' case.
            Assert.Equal({"R-A|10000001|E.02", "R-B|10000002|E.01"}, Enumerable.Range(0, 2).Select(Function(i) Column(ws(5), "plan_rkv_id")(i) & "|" & Column(ws(5), "inventar")(i) & "|" & Column(ws(5), "raum")(i)))
            ' 10000003 is the only plan row with no room id.
            Assert.Equal({"10000003"}, Column(ws(6), "inventarnummer"))
        End Using
    End Sub
End Class
