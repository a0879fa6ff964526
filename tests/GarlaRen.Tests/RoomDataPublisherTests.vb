' The room data publishers as GenericExtensions creates and forwards to them: a drawing with two
' rooms on one floor opens, the parts query their rows and publish one set per room.
Imports System.Reflection
Imports ISH
Imports ISH.PlugInLib
Imports ISH.ISHCollections
Imports ISH.ISH2DEngine.ISHGraphObjects

''' <summary>
''' Each test resets the environment, loads Rows, starts the host with a Recorder plug-in and opens
''' a drawing, then checks the sets left in PlugInManager's CollectedData through Pub and the calls
''' passed through the manager through m_Calls.
''' </summary>
Public Class RoomDataPublisherTests
    ''' <summary>
    ''' R1 and R2 share the prefix 000117-001-001 and are the drawing's rooms; R9 differs in its
    ''' third segment, so its rows test that rooms outside the drawing stay unpublished.
    ''' </summary>
    Private Const R1 As String = "000117-001-001-001-001", R2 As String = "000117-001-001-001-002", R9 As String = "000117-001-009-001-001"
    ''' <summary>
    ''' Receiver names under which Pub looks up published sets; they also appear as the first field
    ''' of recorded calls.
    ''' </summary>
    Private Const LROOE As String = "GarlaRen.LROOEDataCollector", DRARALIO As String = "GarlaRen.DRARALIODataCollector"

    ' Rows of every publisher for R1 and R2 (and R9 on a floor not in view); a second unit of R1
    ' and a second employee at R1's workplace come after R2's rows.
    Private Const Rows As String = "
INSERT INTO qrr_raum VALUES (1,'" & R1 & "','E.01','RB1'), (2,'" & R2 & "','E.02','RB2');
INSERT INTO t_fm_version VALUES (1,2,1);
INSERT INTO t_fm_belegpers_raum VALUES (1,7,'" & R1 & "');
INSERT INTO t_fm_belegpers VALUES (1,7,0,'1234','01');
INSERT INTO applix_assets VALUES ('p123401',NULL,'RZ1','Latitude ','Notebook','Rechner'), ('X','" & R2 & "','RZ2','Drucker M404','Drucker','Etage'), ('X','" & R2 & "','','ohne Nummer','Drucker','Etage');
INSERT INTO t_inv_quadriga VALUES ('" & R1 & "','Medien','Beamer','SN1'), ('" & R1 & "','Medien','Telefon',''), ('" & R2 & "','Netz','Switch','');
INSERT INTO t_um_inventar_sap VALUES ('500001','Schreibtisch','" & R1 & "'), ('500002','Drehstuhl','" & R1 & "'), ('500003','Regal ','" & R2 & "'), ('500009','Tresor','" & R9 & "');
INSERT INTO pitfm.rkv_oe VALUES (1,'Personal'), (2,'Technik');
INSERT INTO pitfm.rkv_raeume VALUES ('" & R1 & "',1,'7.1','Büro','Büro','Einzel'), ('" & R2 & "',2,'9.1','Lager','Lager','Material'), ('" & R1 & "',2,'7.1','Büro','Büro','Einzel');
INSERT INTO t_kosten VALUES (10,'Verwaltung'), (11,'Technik');
INSERT INTO wave.map_oe_kst VALUES (10,100), (11,110);
INSERT INTO wave.rkv_kst VALUES (100,'4711','Zentrale','M1',5), (110,'4720','Haustechnik','M2',6);
INSERT INTO wave.rkv_abteilungen VALUES (5,'Verwaltung','AV'), (6,'Technik','AT');
INSERT INTO t_fm_belegkosten VALUES (1,10,'" & R1 & "',100), (1,10,'" & R2 & "',30), (1,10,'" & R2 & "',20), (1,11,'" & R2 & "',50);
INSERT INTO t_pvadw_remedy_mitarbeiter VALUES ('PC1','ABC1234'), ('PC2','ABC2345'), ('PC4','ABC4567'), ('PC9','ABC9999');
INSERT INTO t_pvadw_remedy VALUES ('B1','PC1','S1',' Latitude ','Notebook','',''), ('B2','PC2','S2','M70','PC','',''), ('B4','PC4','S4','T14','Notebook','',''), ('B9','PC9','S9','M90','PC','','');
INSERT INTO t_telvz_vwmitarbeitererw VALUES ('0001234','Erika','Muster','11'), ('0002345','Max','Muster','12'), ('0004567','Zoe','Muster','11'), ('0009999','Ida','Muster','19');
INSERT INTO t_fm_beleg_apklappen_zuweisung VALUES ('11','" & R1 & "-AP01'), ('12','" & R2 & "-AP01'), ('19','" & R9 & "-AP01');
INSERT INTO t_items_point VALUES ('" & R1 & "-AP01',NULL,196), ('" & R2 & "-AP01',NULL,196), ('" & R9 & "-AP01',NULL,196);"

    ''' <summary>
    ''' Kept so tests can forward host events (CollectedDataChanged, SelectedGraphElementsChanged)
    ''' and so WaitForPublishers can read its plug-in dictionary.
    ''' </summary>
    Private m_Ext As GarlaRen.GenericExtensions
    ''' <summary>
    ''' Its graph elements are the rooms the export test selects.
    ''' </summary>
    Private m_Doc As ISH.XMLStructure.XMLDocument.XMLDoc
    ''' <summary>
    ''' Shared with the Recorder; tests clear it to look only at calls made after that point.
    ''' </summary>
    Private ReadOnly m_Calls As New List(Of String)
    ''' <summary>
    ''' Each entry is "id|name" for OpenDrawing; the last test empties it before its second Open so
    ''' that drawing has no rooms.
    ''' </summary>
    Private m_Rooms As String() = {R1 & "|Büro", R2 & "|Lager"}

    ''' <summary>Records every publish call the manager hands to the plug-ins ("receiver|sender|key|data?").</summary>
    Private Class Recorder
        Inherits AbstractPlugInUC
        ''' <summary>
        ''' The test's own list, so entries the Recorder adds are seen by the assertions directly.
        ''' </summary>
        Public ReadOnly Calls As List(Of String)
        Public Sub New(ByVal calls As List(Of String))
            Me.Calls = calls
        End Sub
        ''' <summary>
        ''' Data is reduced to "+" or "-" so assertions compare plain strings; "-" marks a call
        ''' without data, such as a withdrawal or a bare notification.
        ''' </summary>
        Public Overrides Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object)
            ' Publishers call from their worker threads, so additions to the shared list are
            ' serialized.
            SyncLock Calls
                Calls.Add(String.Join("|", Receiver, Sender, Key, If(Data Is Nothing, "-", "+")))
            End SyncLock
        End Sub
    End Class

    ''' <summary>Starts the host, opens the drawing of R1 and R2 and waits for the publishers' worker threads.</summary>
    Private Sub Open(ByVal rights As String(), ParamArray settings As String())
        ' Reset comes first so the rows land in a fresh database with the given rights and
        ' settings.
        TestEnv.Reset(rights, settings)
        TestEnv.Exec(Rows)
        m_Ext = TestEnv.StartGenericExtensions()
        ' Added after the host starts but before the drawing opens, so every publish the opening
        ' causes passes the Recorder.
        PlugInManager.Instance.PlugIns.Add(New Recorder(m_Calls))
        m_Doc = TestEnv.OpenDrawing(m_Rooms)
        ' This notification is what starts the publishers for the opened drawing.
        m_Ext.XMLDocChanged(m_Doc)
        ' Assertions may only read CollectedData once the worker threads are done.
        WaitForPublishers()
    End Sub

    Private Sub WaitForPublishers()
        ' Reads the host's private m_Extensions dictionary by reflection; the field name must
        ' match the host's code.
        Dim exts = CType(GetType(GarlaRen.GenericExtensions).GetField("m_Extensions", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m_Ext), Dictionary(Of String, IPlugIn))
        For Each e As IPlugIn In exts.Values
            Dim f As FieldInfo = e.GetType.GetField("m_Pthread", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' Plug-ins without an m_Pthread field, or with no thread in it, are skipped.
            Dim t As Threading.Thread = If(f Is Nothing, Nothing, TryCast(f.GetValue(e), Threading.Thread))
            ' Joins for at most 30 seconds and fails with the plug-in's type name instead of
            ' hanging the run.
            If t IsNot Nothing Then Assert.True(t.Join(30000), e.GetType.Name & " still running")
        Next
    End Sub

    ''' <summary>The set published to the receiver for the key as "Name=Value|Description|Category".</summary>
    Private Shared Function Pub(ByVal receiver As String, ByVal key As String) As String()
        Dim r As Dictionary(Of String, Object) = Nothing
        ' Returns an empty array for an unknown receiver or key, so Assert.Empty covers rooms
        ' never published.
        If Not PlugInManager.Instance.CollectedData.TryGetValue(receiver, r) OrElse Not r.ContainsKey(key) Then Return {}
        ' Order follows the dictionary's enumeration; Convert.ToString turns a Nothing value into
        ' an empty string.
        Return CType(r(key), Dictionary(Of String, PropertyValue)).Values.Select(Function(v) v.Name & "=" & Convert.ToString(v.Value) & "|" & v.Description & "|" & v.Category).ToArray
    End Function

    <Fact>
    Public Sub ApplixDraralioPublishesPersonsRoomsAndLrgZimmer()
        Open({"Applixdaten:r@000117-001"})
        ' The asset p123401 has no room id; it joins R1 through R1's occupant, whose values '1234'
        ' and '01' make up that key, and 'Latitude ' appears trimmed.
        Assert.Equal({"APXLDesc0=Notebook - Latitude (RZ1)|Rechner|Inventar EDV"}, Pub(DRARALIO, R1))
        ' The second printer of R2 has an empty number field and is not published.
        Assert.Equal({"APXLDesc0=Drucker M404 (RZ2)|Inventar|Inventar EDV"}, Pub(DRARALIO, R2))
        ' A data-less call telling the colouring plug-in the assets are ready.
        Assert.Contains("Eigenschaftenfärbung|ApplixAssets_DRARALIO||-", m_Calls)
    End Sub

    <Fact>
    Public Sub ApplixModeStringWithCategoryRunsTorretec()
        ' The unknown token is passed over, and the text in parentheses becomes the category of
        ' every entry.
        Open({"Applixdaten:r"}, "RKVView.ApplixAssets.Mode = unbekannt;TorreTec(EDV Geräte)")
        ' Serial numbers appear only where non-empty; the Complete entry joins all items of the
        ' room with line breaks.
        Assert.Equal({"APXQDesc0=Telefon|Medien|EDV Geräte", "APXQDesc1=Beamer|Medien|EDV Geräte", "APXQComplete=Telefon" & vbNewLine & "Beamer (SN1)" & vbNewLine & "|EDV Inventar|EDV Geräte"}, Pub(DRARALIO, R1))
        Assert.Equal({"APXQDesc0=Switch|Netz|EDV Geräte", "APXQComplete=Switch" & vbNewLine & "|EDV Inventar|EDV Geräte"}, Pub(DRARALIO, R2))
        ' In this mode the colouring notification is not sent.
        Assert.DoesNotContain(m_Calls, Function(c) c.Contains("ApplixAssets_DRARALIO"))
    End Sub

    <Fact>
    Public Sub SAPInventoryPublishesPerRoomUnderTheSetCategory()
        Open({"SAPInventar:r@000117-001"}, "RKVView.SAPInventar.Category = SAP Anlagen")
        ' Items are numbered from 0 in name order, so Drehstuhl precedes Schreibtisch.
        Assert.Equal({"SAPDesc0=Drehstuhl (500002)|Inventar|SAP Anlagen", "SAPDesc1=Schreibtisch (500001)|Inventar|SAP Anlagen"}, Pub(LROOE, R1))
        Assert.Equal({"SAPDesc0=Regal (500003)|Inventar|SAP Anlagen"}, Pub(LROOE, R2))
        ' R9 has an inventory row but is not in the drawing.
        Assert.Empty(Pub(LROOE, R9))
    End Sub

    <Fact>
    Public Sub PitFMPublishesTheLinkedServerRooms()
        Open({"PitFMOE:r"}, "RKVView.GenericExtensions.PublishPitFM = true")
        ' R1's two units, whose rows came apart, in one set
        Assert.Equal({"PitFM_DINName_0=Büro|DIN13080 Name|Flächenutzung", "PitFM_DINName_1=Büro|DIN13080 Name|Flächenutzung",
                      "PitFM_DINNr_0=7.1|DIN13080 Nummer|Flächenutzung", "PitFM_DINNr_1=7.1|DIN13080 Nummer|Flächenutzung",
                      "PitFM_RKatUnter_0=Einzel|Raum Kategorie Unterteilung|Flächenutzung", "PitFM_RKatUnter_1=Einzel|Raum Kategorie Unterteilung|Flächenutzung",
                      "PitFM_RKat_0=Büro|Raum Kategorie|Flächenutzung", "PitFM_RKat_1=Büro|Raum Kategorie|Flächenutzung"},
                     Pub(LROOE, R1).Where(Function(s) Not s.StartsWith("PitFM_OE_")).OrderBy(Function(s) s, StringComparer.Ordinal))
        ' Organisation units are compared as a sorted value list, leaving their index numbering
        ' out of the check.
        Assert.Equal({"Personal", "Technik"}, Pub(LROOE, R1).Where(Function(s) s.StartsWith("PitFM_OE_")).Select(Function(s) s.Split("="c, "|"c)(1)).OrderBy(Function(s) s))
        ' R2 has the single unit 2, so its one entry is numbered 0.
        Assert.Contains("PitFM_OE_0=Technik|Organisationseinheit|PitFM Organisationseinheiten", Pub(LROOE, R2))
    End Sub

    <Fact>
    Public Sub WaveOEPublishesCostCentresAndDepartments()
        Open({"WaveOE:r"}, "RKVView.GenericExtensions.PublishWaveOE = true")
        ' R1's one cost row of 100 maps kosten 10 to centre 100 (Zentrale 4711) and department 5
        ' (Verwaltung), hence 100.00% everywhere.
        Assert.Equal({"Wave_KST=Zentrale (4711)|Kostenstelle|IXMETEC Kostenstellen", "Wave_KSTs=Zentrale (4711)|Kostenstellen|IXMETEC Kostenstellen",
                      "Wave_KSTsProz=Zentrale (4711) (100.00%)|Kostenstellen (%)|IXMETEC Kostenstellen", "Wave_ABT=Verwaltung (AV)|Abteilung|IXMETEC Abteilungen",
                      "Wave_ABTs=Verwaltung (AV)|Abteilungen|IXMETEC Abteilungen", "Wave_ABTsProz=Verwaltung (AV) (100.00%)|Abteilungen (%)|IXMETEC Abteilungen"}, Pub(LROOE, R1))
        ' R2: centre 4711 in two rows (30 + 20) and 4720 (50).
        Assert.Equal({"Wave_KST=**MB**", "Wave_KSTs=Haustechnik (4720),Zentrale (4711)", "Wave_KSTsProz=Haustechnik (4720) (50%),Zentrale (4711) (50%)",
                      "Wave_ABT=**MB**", "Wave_ABTs=Technik (AT),Verwaltung (AV)", "Wave_ABTsProz=Technik (AT) (50%),Verwaltung (AV) (50%)"},
                     Pub(LROOE, R2).Select(Function(s) s.Substring(0, s.IndexOf("|"))))
        ' The data-less call asking the labelling plug-in to refresh.
        Assert.Contains("Beschriften|WaveOE||-", m_Calls)
    End Sub

    <Fact>
    Public Sub WaveOERefreshFromKOSTManWithdrawsEarlierRoomsAndSums()
        Open({"WaveOE:r"}, "RKVView.GenericExtensions.PublishWaveOE = true")
        ' Leaves only R2's rows 30 and 20 of centre 4711.
        TestEnv.Exec("DELETE FROM t_fm_belegkosten WHERE rkv_id = '" & R1 & "' OR kosten_id = 11")
        m_Calls.Clear()
        ' A change from any other source than KOSTMan publishes nothing.
        m_Ext.CollectedDataChanged("Andere")
        Assert.Empty(m_Calls)
        m_Ext.CollectedDataChanged("KOSTMan")
        ' R1's earlier set is withdrawn with a call carrying no data.
        Assert.Contains("GarlaRen.LROOEDataCollector|WaveOE|" & R1 & "|-", m_Calls)
        Assert.Empty(Pub(LROOE, R1))
        ' With only one centre left, Wave_KST holds its name instead of **MB**.
        Assert.Equal({"Wave_KST=Zentrale", "Wave_KSTs=Zentrale (4711)", "Wave_KSTsProz=Zentrale (4711) (50%)"}, Pub(LROOE, R2).Take(3).Select(Function(s) s.Substring(0, s.IndexOf("|"))))
    End Sub

    <Fact>
    Public Sub RemedyPublishesDevicesPerWorkplace()
        ' The Remedy publisher runs under the SAPInventar right.
        Open({"SAPInventar:r"}, "RKVView.GenericExtensions.PublishREMEDY = true")
        ' R1's workplace with the devices of both its employees; none on floors not in view
        Assert.Equal({"REMEDYDesc_Notebook_0=Notebook - Latitude (PC1)|Inventar|Remedy Daten", "REMEDYNode=PC1|Node|Remedy Daten",
                      "REMEDYDesc_Notebook_1=Notebook - T14 (PC4)|Inventar|Remedy Daten"}, Pub(DRARALIO, R1 & "-AP01"))
        Assert.Equal({"REMEDYDesc_PC_0=PC - M70 (PC2)|Inventar|Remedy Daten", "REMEDYNode=PC2|Node|Remedy Daten"}, Pub(DRARALIO, R2 & "-AP01"))
        ' R9's workplace has rows and a point but lies outside the drawing.
        Assert.Empty(Pub(DRARALIO, R9 & "-AP01"))
    End Sub

    <Fact>
    Public Sub RoomExportWritesTheSingleSelectedRoom()
        Dim file As String = IO.Path.Combine(TestEnv.Dir, "room.txt")
        ' No rights are granted; the export depends only on the two settings.
        Open({}, "RKVView.IXTENOR.RoomRkvIdExportEnabled = true", "RKVView.IXTENOR.RoomExportPath = " & file)
        ' Elements are taken in drawing order, so rooms(1) is R2.
        Dim rooms = m_Doc.GraphDoc.Elements.Cast(Of ISHGBase).ToArray
        m_Ext.SelectedGraphElementsChanged(New ISHHashArrayList({rooms(1)}))
        Assert.Equal({R2}, IO.File.ReadAllLines(file))
        ' two rooms, or one element that is no room, leave the file as it is
        m_Ext.SelectedGraphElementsChanged(New ISHHashArrayList(rooms))
        ' An element with a workplace id and GewerkID 196, like the workplace points in Rows, is
        ' not treated as a room.
        m_Ext.SelectedGraphElementsChanged(New ISHHashArrayList({New ISHGBase With {.RKVId = R1 & "-AP01", .GewerkID = 196}}))
        Assert.Equal({R2}, IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub WithoutReadRightOrFloorsNothingIsPublished()
        Dim all As String() = {"RKVView.GenericExtensions.PublishPitFM = true", "RKVView.GenericExtensions.PublishWaveOE = true", "RKVView.GenericExtensions.PublishREMEDY = true", "RKVView.ApplixAssets.Mode = draralio;torretec"}
        ' Read rights restricted to another prefix, and WaveOE with only a write right, leave
        ' every publisher silent.
        Open({"Applixdaten:r@000999", "SAPInventar:r@000999", "PitFMOE:r@000999", "WaveOE:w"}, all)
        Assert.Empty(PlugInManager.Instance.CollectedData.Values.SelectMany(Function(r) r.Keys))
        ' a drawing without rooms gives no floors
        m_Rooms = {}
        ' Full read rights but a drawing without rooms also publish nothing.
        Open({"Applixdaten:r", "SAPInventar:r", "PitFMOE:r", "WaveOE:r"}, all)
        Assert.Empty(PlugInManager.Instance.CollectedData.Values.SelectMany(Function(r) r.Keys))
    End Sub
End Class
