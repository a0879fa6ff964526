-- Demo rows of the host framework stand-in: the demo user (ixUser 1) has read and write on
-- every right the plug-ins ask for; texts for every localisation key in de-AT.
INSERT INTO rkvview.t_rights (user_id, policy, project, allow_read, allow_write, group_level) VALUES
    (1, 'SystemMeldungen', NULL, true, true, 100),
    (1, 'ReportDesigner', NULL, true, true, 100),
    (1, 'RaumbuchBericht', NULL, true, true, 100),
    (1, 'VELDALIX_Raumliste_Inventarvergleich', NULL, true, true, 100),
    (1, 'SAPInventar', NULL, true, true, 100),
    (1, 'Applixdaten', NULL, true, true, 100),
    (1, 'Dokumentenserver', NULL, true, true, 100),
    (1, 'DataSearch', NULL, true, true, 100),
    (1, 'PitFMOE', NULL, true, true, 100),
    (1, 'WaveOE', NULL, true, true, 100),
    (1, 'IFC', NULL, true, true, 100);

INSERT INTO rkvview.t_resources (reskey, lang, text) VALUES
    ('GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuReportdesigner', 'de-AT', 'Reportdesigner'),
    ('GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuSysMeldunganz', 'de-AT', 'Systemmeldungen anzeigen'),
    ('GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuSysMeldungverw', 'de-AT', 'Systemmeldungen verwalten'),
    ('GarlaRen.GenericExtensions.ToolStripLabel$tlblCustomerInfo', 'de-AT', 'Kunde:'),
    ('GarlaRen.GenericExtensions.ToolStripLabel$tlblUserInfo', 'de-AT', 'Benutzer:'),
    ('GarlaRen.GenericExtensions.ToolStripMenuItem$mnuSettings', 'de-AT', 'Einstellungen'),
    ('GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuRaumbuchBericht', 'de-AT', 'Raumbuch Bericht'),
    ('GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuVELDALIXInventarVergl', 'de-AT', 'Inventarvergleich'),
    ('GarlaRen.GenericExtensions.ToolStripDropDownItem$mnuVELDALIXRaumliste', 'de-AT', 'Raumliste exportieren');

-- Plan transfers of the demo property: one released and carried over, one waiting.
INSERT INTO rkvview.t_plan_uebernahme (autoid, crdat, plan, freigegeben, uebertragen) VALUES
    (1, '2024-03-04 09:15', '000117-001-001 EG.dwg', '2024-03-05 10:00', '2024-03-05 10:05'),
    (2, '2024-04-11 14:30', '000117-001-002 OG1.dwg', NULL, NULL);
SELECT setval('rkvview.t_plan_uebernahme_autoid_seq', 2);

INSERT INTO rkvview.t_plan_changes (uebernahme_id, rkv_id, ueb_user, source, date_ueb, area_new, area_changed, area_deleted) VALUES
    (1, '000117-001-001-001-001', 'mhuber', 'AutoCAD', '2024-03-04 09:15', false, true, false),
    (1, '000117-001-001-001-002', 'mhuber', 'AutoCAD', '2024-03-04 09:15', true, false, false),
    (2, '000117-001-002-001-001', 'akern', 'AutoCAD', '2024-04-11 14:30', false, true, false),
    (2, '000117-001-002-001-002', 'akern', 'IFC', '2024-04-11 14:31', false, false, true),
    (2, '000117-001-002-001-003', 'mhuber', 'IFC', '2024-04-11 14:31', true, false, false);

-- Report universe of the demo data sets in t_report_datasets (demo.sql): Raumbuch, its table
-- sub data set (Word) and its Flächen sub data set (Excel).
INSERT INTO rkvview.t_universe_columns (dataset_id, report_column_name, column_display_name, datasource_displayname, column_name, datatype) VALUES
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', 'RB_RKV_ID', 'RKV-Id', 'Raum', 'RKV_ID', 'txt'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', 'RB_RAUMNAME', 'Raumname', 'Raum', 'RAUMNAME', 'txt'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', 'RB_NETTOFLAECHE', 'Nettofläche', 'Raum', 'NETTOFLAECHE', 'dez'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', 'RB_PERSONEN', 'Personen', 'Raum', 'PERSONEN', 'int'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', 'RB_STICHTAG', 'Stichtag', 'Bericht', 'STICHTAG', 'dat'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', 'RB_INVENTAR', 'Inventar', 'Raum', 'INVENTAR', 'tab'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a02', 'INV_NR', 'Inventarnummer', 'Inventar', 'INVENTARNUMMER', 'txt'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a02', 'INV_BEZ', 'Bezeichnung', 'Inventar', 'BEZEICHNUNG', 'txt'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a02', 'INV_ANSCHAFFUNG', 'Anschaffung', 'Inventar', 'ANSCHAFFUNG', 'dat'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a02', 'INV_WERT', 'Wert', 'Inventar', 'WERT', 'dez'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a03', 'FL_NUTZUNG', 'Nutzung', 'Flächen', 'NUTZUNG', 'txt'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a03', 'FL_FLAECHE', 'Fläche', 'Flächen', 'FLAECHE', 'dez');
