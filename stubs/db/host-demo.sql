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
