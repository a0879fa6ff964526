' The search providers as GenericExtensions registers them in PlugInManager.SearchProviders,
' run on rows the test loads.
Imports ISH.PlugInLib
Imports ISH.Search

''' <summary>
''' Checks the search providers that GenericExtensions registers under
''' PlugInManager.SearchProviders, running each against the fixed rows in Rows. Each test first
''' calls Start, which resets rights and settings, loads the rows, clears the providers' shared
''' Instance fields and starts GenericExtensions, so registration happens afresh for every test.
''' Search then fetches the registered provider by its Id, fills in its parameters and flattens
''' every result entry to one string. Expected strings are the requested columns joined by "|",
''' followed by the attached RKVElement jump targets written as DisplayText&gt;RKVId.
''' </summary>
Public Class SearchProviderTests
    ''' <summary>
    ''' Four room RKV ids. R1 and R2 differ only in the last segment. R3 lies in 000117-002. R4
    ''' stays in 000117-001 but has 002 in the third segment, so it falls outside the 000117-001-001
    ''' prefix that the LAG test grants.
    ''' </summary>
    Private Const R1 As String = "000117-001-001-001-001", R2 As String = "000117-001-001-001-002", R3 As String = "000117-002-001-001-001", R4 As String = "000117-001-002-001-001"

    ''' <summary>
    ''' R1 carries a room, inventory in both sources, an occupancy and a flap whose point is
    ''' R1-AP01. R3 carries inventory in both sources. R2 and R4 exist only in the lag views, and
    ''' only R1 has a lag.tb_cafm_raum row. The first applix_assets row has a NULL room, yet the
    ''' tests expect it under R1.
    ''' </summary>
    Private Const Rows As String = "
INSERT INTO t_liegenschaft VALUES ('000117','Nord');
INSERT INTO t_objekt VALUES ('000117','001','Haupthaus'), ('000117','002','Anbau');
INSERT INTO qrr_raum VALUES (1,'" & R1 & "','E.01','RB1'), (3,'" & R3 & "','A.01','RB3');
INSERT INTO t_um_inventar_sap VALUES ('500001','Schreibtisch','" & R1 & "'), ('500003','Regal','" & R3 & "');
INSERT INTO t_fm_version VALUES (1,2,1);
INSERT INTO t_fm_belegpers_raum VALUES (1,7,'" & R1 & "');
INSERT INTO t_fm_belegpers VALUES (1,7,0,'1234','01');
INSERT INTO applix_assets VALUES ('P12341',NULL,'RZ1','Notebook','Notebook',''), ('P12341','" & R3 & "','RZ3','Drucker','Drucker','');
INSERT INTO t_pvadw_remedy_mitarbeiter VALUES ('PC1','ABC1234'), ('PC2','ABC2345');
INSERT INTO t_pvadw_remedy VALUES ('B1','PC1','S1','Latitude','Notebook','',NULL), ('B2','PC2','S2','M70','PC','','Dock');
INSERT INTO t_telvz_vwmitarbeitererw VALUES ('0001234','Erika','Muster','11'), ('0002345','Max','Muster','12');
INSERT INTO t_fm_beleg_apklappen_zuweisung VALUES ('11','" & R1 & "-AP01');
INSERT INTO t_items_point VALUES ('" & R1 & "-AP01',NULL,196);
INSERT INTO lag.vi_cafm_rz_raum (raum_id, rkv_id, raum_schl, raum_name) VALUES ('1','" & R1 & "','E.01','Büro'), ('2','" & R2 & "','E.02','Besprechung'), ('4','" & R4 & "','1.01','Büro');
INSERT INTO lag.tb_cafm_raum VALUES ('1','Teppich','Einzelbüro');"

    ''' <summary>A fresh start with the rows; GenericExtensions registers the providers the rights and settings allow.</summary>
    Private Shared Sub Start(ByVal rights As String(), ParamArray settings As String())
        ' Reset comes first, so the rights and settings are in place before the rows load and
        ' before the providers decide whether to register.
        TestEnv.Reset(rights, settings)
        TestEnv.Exec(Rows)
        ' The providers keep a shared Instance. Clearing it means a provider that this start does
        ' not create reads as Nothing, rather than as one left over from an earlier test.
        GarlaRen.InventorySearchProvider.Instance = Nothing
        GarlaRen.RemedySearchProvider.Instance = Nothing
        GarlaRen.LAGRaumdatenSearchProvider.Instance = Nothing
        TestEnv.StartGenericExtensions()
    End Sub

    ''' <summary>Runs the registered provider with the given "NAME=value" parameters (the others empty).</summary>
    Private Shared Function Search(ByVal provider As SearchProviderBase, ByVal columns As String, ParamArray values As String()) As String()
        ' Search goes through the manager's registered object. The argument only supplies the Id,
        ' and a Nothing argument fails here.
        Dim registered As SearchProviderBase = PlugInManager.Instance.SearchProviders(provider.Id)
        For Each p As ISearchParameter In registered.Parameters
            ' Each parameter takes the text after "NAME=" from the first matching value, or an
            ' empty string. For example, "OBJBEZ=Haupt*" sets OBJBEZ to Haupt* and leaves every
            ' other parameter empty.
            p.Value = values.Where(Function(v) v.StartsWith(p.Name & "=")).Select(Function(v) v.Substring(p.Name.Length + 1)).DefaultIfEmpty("").First
        Next
        Dim result As ISearchResultList = registered.Search(registered.Parameters)
        ' Each entry becomes its column values joined by "|", then "|", then its RKVElement
        ' attachments joined by ";". An entry without attachments therefore ends in a bare "|".
        Return result.Entries.Select(Function(e) String.Join("|", columns.Split(","c).Select(Function(c) Convert.ToString(e.GetValue(c)))) & "|" &
                                         String.Join(";", e.AttachedObjects.OfType(Of RKVElement).Select(Function(a) a.DisplayText & ">" & a.RKVId))).ToArray
    End Function

    <Fact>
    Public Sub InventorySearchMergesApplixBeforeSAP()
        Start({"SAPInventar:r", "Applixdaten:r"})
        ' The order is part of the assertion: both applix rows (RZ3, RZ1) come before both SAP
        ' rows, and Anbau comes before Haupthaus within each source.
        Assert.Equal({"RZ3|Drucker|Anbau|Gehe zu Raum (A.01)>" & R3, "RZ1|Notebook|Haupthaus|Gehe zu Raum (E.01)>" & R1,
                      "500003|Regal|Anbau|Gehe zu Raum (A.01)>" & R3, "500001|Schreibtisch|Haupthaus|Gehe zu Raum (E.01)>" & R1},
                     Search(GarlaRen.InventorySearchProvider.Instance, "INVNR,BEZ,OBJBEZ"))
        ' Haupt* matches Haupthaus, so the Anbau rows of R3 drop out in both sources.
        Assert.Equal({"RZ1|Gehe zu Raum (E.01)>" & R1, "500001|Gehe zu Raum (E.01)>" & R1}, Search(GarlaRen.InventorySearchProvider.Instance, "INVNR", "OBJBEZ=Haupt*"))
    End Sub

    <Fact>
    Public Sub InventorySearchKeepsRowsOfReadableSourcesAndProjects()
        ' SAP readable except in building 000117-002; Applix only per project, so not in general
        Start({"SAPInventar:r", "SAPInventar:@000117-002", "Applixdaten:r@000117-001"})
        ' Only the SAP row of R1 remains. Row 500003 lies in the excluded 000117-002, and both
        ' applix rows disappear.
        Assert.Equal({"500001|Gehe zu Raum (E.01)>" & R1}, Search(GarlaRen.InventorySearchProvider.Instance, "INVNR"))
    End Sub

    <Fact>
    Public Sub RemedySearchListsEmployeesDevicesWithTheirWorkplace()
        Start({"Applixdaten:r"}, "RKVView.Remedy.Datensuche = true")
        ' The fixture chains PC1 through t_pvadw_remedy_mitarbeiter and t_telvz_vwmitarbeitererw
        ' to flap 11, which maps to point R1-AP01 and becomes the attachment. Flap 12 has no
        ' zuweisung row, so the second entry ends in "|".
        Assert.Equal({"Erika Muster|Notebook|11|Gehe zu Arbeitsplatz (" & R1 & "-AP01)>" & R1 & "-AP01", "Max Muster|PC|12|"}, Search(GarlaRen.RemedySearchProvider.Instance, "NAME,KATEGORIE,KLAPPE"))
        ' The two patterns must hold together: M* fits both names, but only the second device row
        ' carries Dock.
        Assert.Equal({"Max Muster|"}, Search(GarlaRen.RemedySearchProvider.Instance, "NAME", "NAME=M*", "ANMERKUNG=Do*"))
    End Sub

    <Fact>
    Public Sub RegistrationAndRemedyFollowRightsAndSettings()
        Start({"SAPInventar:r"}, "RKVView.Remedy.Datensuche = true")
        ' Search dereferences Instance, so the provider is registered here. Without the
        ' Applixdaten right it still returns no rows.
        Assert.Empty(Search(GarlaRen.RemedySearchProvider.Instance, "NAME"))
        ' Without the RKVView.LAG.Raumsuche setting this provider is never created, so the
        ' Instance cleared in Start stays Nothing.
        Assert.Null(GarlaRen.LAGRaumdatenSearchProvider.Instance)
        Start({})
        ' With no rights at all, not a single provider registers.
        Assert.Empty(PlugInManager.Instance.SearchProviders)
    End Sub

    <Fact>
    Public Sub LAGRoomSearchFiltersByParametersAndDataSearchRight()
        ' The DataSearch right covers 000117-001-001, which holds R1 and R2 but not R4.
        Start({"DataSearch:r@000117-001-001"}, "RKVView.LAG.Raumsuche = true")
        Dim lag As GarlaRen.LAGRaumdatenSearchProvider = GarlaRen.LAGRaumdatenSearchProvider.Instance
        ' The results are sorted because their order is not asserted. R2 has no lag.tb_cafm_raum
        ' row, so its floor-covering column is empty.
        Assert.Equal({"E.01|Teppich|Nord|Haupthaus|Gehe zu Raum>" & R1, "E.02||Nord|Haupthaus|Gehe zu Raum>" & R2}, Search(lag, "raum_schl,RAUM_BODENBELAG_TEXT,LiegBez,ObjBez").OrderBy(Function(s) s))
        ' R4 is named Büro too, but it lies outside the right, so only R1 is left.
        Assert.Equal({"E.01|Gehe zu Raum>" & R1}, Search(lag, "raum_schl", "NUTZUNG=Bü*"))
        ' RB1 is R1's entry in qrr_raum.
        Assert.Equal({"E.01|Gehe zu Raum>" & R1}, Search(lag, "raum_schl", "RBNR=RB1"))
        ' the quick search: an RKV id pattern names the parameter to search with
        Assert.Equal("RKVID", lag.SearchStringMatchesSearchPattern("000117-001-*2").Key)
        ' The wildcard sits inside the id: 000117-001-*2 fits R2, which ends in 002, but not R1 or
        ' R4, which end in 001.
        Assert.Equal({"E.02|Gehe zu Raum>" & R2}, Search(lag, "raum_schl", "RKVID=000117-001-*2"))
    End Sub

    <Fact>
    Public Sub OnlyRKVIdPatternsMatchTheLAGQuickSearch()
        ' The pattern check is exercised on a provider built directly, outside registration.
        Dim lag As New GarlaRen.LAGRaumdatenSearchProvider(Nothing)
        ' Accepted inputs are a full id, ids cut off after a dash or inside a segment, and a
        ' trailing wildcard. Each of them starts with six digits and a dash.
        For Each s As String In {R1, "000117-001-001-001-*", "000117-001-001-0", "000117-001-9", "000117-"}
            Assert.Equal("RKVID", lag.SearchStringMatchesSearchPattern(s).Key)
        Next
        ' Rejected inputs are six digits without a dash, a five-digit first segment, and a room
        ' number or a room name.
        For Each s As String In {"000117", "00011-001-001", "E.01", "Büro"}
            Assert.Null(lag.SearchStringMatchesSearchPattern(s).Key)
        Next
        ' The inventory provider offers no quick-search key, even for a full RKV id.
        Assert.Null(New GarlaRen.InventorySearchProvider(Nothing).SearchStringMatchesSearchPattern(R1).Key)
    End Sub
End Class
