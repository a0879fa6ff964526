-- Demo rows for the stand-in database (load after compat.sql and schema.sql).
-- One property 000117 with one building 000117-001 and two floors:
--   floor 000117-001-001 (Erdgeschoss):     rooms 000117-001-001-001-001 (E.01), 000117-001-001-001-002 (E.02)
--   floor 000117-001-002 (1. Obergeschoss): rooms 000117-001-002-001-001 (1.01), 000117-001-002-001-002 (1.02)
-- RKV ids have the form LLLLLL-OOO-GGG-BBB-RRR: the first 6 characters are the property
-- (Liegenschaft), the first 10 the building (Objekt), the first 14 the floor. Rooms carry
-- GewerkID 49. Workplaces are points (GEWERK_ID 196) with the room id plus "-APnn".

-- Properties and rooms -------------------------------------------------------------------

INSERT INTO t_liegenschaft (liegid, wirtschaftskoerper) VALUES
    ('000117', 'Verwaltungszentrum Nord');

INSERT INTO t_objekt (liegid, objid, bez) VALUES
    ('000117', '001', 'Hauptgebäude');

INSERT INTO qrr_raum (id, rkv_id, tuersnr, raumbuchnummer) VALUES
    (1, '000117-001-001-001-001', 'E.01', 'RB-0001'),
    (2, '000117-001-001-001-002', 'E.02', 'RB-0002'),
    (3, '000117-001-002-001-001', '1.01', 'RB-0101'),
    (4, '000117-001-002-001-002', '1.02', 'RB-0102');

INSERT INTO t_gewerk (gewerk_id, gewerk_untergruppe) VALUES
    (0, 'Allgemein'),
    (49, 'Räume'),
    (188, 'Flächen'),
    (196, 'Arbeitsplätze');

INSERT INTO rkv.t_items_area (rkv_id, attributes, dwg_name, update_date, update_time, update_user, gewerk_id, end_date) VALUES
    ('000117-001-001-001-001', 'NUTZUNG:Büro;ZUSATZINFORMATION_1:Altbau;ZUSATZINFORMATION_3:Empfang', '000117-001-001.dwg', '2021-03-15', '09:30:00', 'demo', 49, NULL),
    ('000117-001-001-001-002', 'NUTZUNG:Besprechung;ZUSATZINFORMATION_3:Besprechung klein', '000117-001-001.dwg', '2021-03-15', '09:31:00', 'demo', 49, NULL),
    ('000117-001-002-001-001', 'NUTZUNG:Büro;ZUSATZINFORMATION_3:Leitung', '000117-001-002.dwg', '2021-03-16', '14:05:00', 'demo', 49, NULL),
    ('000117-001-002-001-002', 'NUTZUNG:Lager', '000117-001-002.dwg', '2021-03-16', '14:06:00', 'demo', 49, NULL),
    -- an earlier version of room E.01, no longer valid
    ('000117-001-001-001-001', 'NUTZUNG:Archiv;ZUSATZINFORMATION_3:alt', '000117-001-001.dwg', '2019-01-10', '08:00:00', 'demo', 49, '2021-03-15');

INSERT INTO t_items_point (rkv_id, end_date, gewerk_id) VALUES
    ('000117-001-001-001-001-AP01', NULL, 196),
    ('000117-001-002-001-001-AP01', NULL, 196);

-- Occupancy and cost centres ---------------------------------------------------------------

INSERT INTO t_fm_version (id, ber_id, bestand) VALUES
    (1, 2, 1);

INSERT INTO t_fm_belegpers_raum (version_id, raumnr, rkv_id) VALUES
    (1, 1, '000117-001-001-001-001'),
    (1, 2, '000117-001-002-001-001');

-- logon ids P12341 (pnr 1234, dvernr 1) and P23451
INSERT INTO t_fm_belegpers (version_id, raumnr, apfrei, pnr, dvernr) VALUES
    (1, 1, 0, '1234', '1'),
    (1, 2, 0, '2345', '1');

INSERT INTO t_kosten (id, name) VALUES
    (10, 'Verwaltung'),
    (11, 'Technik');

INSERT INTO t_fm_belegkosten (vers_id, kosten_id, rkv_id, prozent) VALUES
    (1, 10, '000117-001-001-001-001', 100),
    (1, 10, '000117-001-001-001-002', 60),
    (1, 11, '000117-001-001-001-002', 40),
    (1, 11, '000117-001-002-001-001', 100),
    (1, 10, '000117-001-002-001-002', 100);

INSERT INTO wave.map_oe_kst (kosten_id, kosten_id_wave) VALUES
    (10, 100),
    (11, 110);

INSERT INTO wave.rkv_kst (kst_id, kst_nr, kst_name, m, abt_id) VALUES
    (100, '4711', 'Zentrale Verwaltung', 'M1', 5),
    (110, '4720', 'Gebäudetechnik', 'M2', 6);

INSERT INTO wave.rkv_abteilungen (abt_id, abt_name, abt_namekurz) VALUES
    (5, 'Abteilung Verwaltung', 'AV'),
    (6, 'Abteilung Technik', 'AT');

INSERT INTO pitfm.rkv_oe (oe_pitid, oe_name) VALUES
    (1, 'Personalabteilung'),
    (2, 'Haustechnik');

INSERT INTO pitfm.rkv_raeume (raum_planid, oe_pitid, din13080_nr, din13080_name, raum_kategorie, raum_kategorieunterteilung) VALUES
    ('000117-001-001-001-001', 1, '7.1', 'Büroräume', 'Büro', 'Einzelbüro'),
    ('000117-001-001-001-002', 1, '7.2', 'Besprechungsräume', 'Besprechung', 'klein'),
    ('000117-001-002-001-001', 2, '7.1', 'Büroräume', 'Büro', 'Leitung'),
    ('000117-001-002-001-002', 2, '9.1', 'Lagerräume', 'Lager', 'Material');

-- Inventory --------------------------------------------------------------------------------

INSERT INTO applix_assets (logon_id, lrg_zimmer, lrg_rz_inf_nr, bezeichnung, asset_category, ident) VALUES
    ('P12341', NULL, 'RZ4711', 'Dell Latitude 5420', 'Notebook', 'Arbeitsplatzrechner'),
    ('P12341', NULL, 'RZ4712', 'Dell P2419H', 'Monitor', 'Bildschirm'),
    ('P23451', '000117-001-002-001-002', 'RZ4720', 'HP LaserJet M404', 'Drucker', 'Etagendrucker'),
    ('P23451', NULL, 'RZ4721', 'Lenovo ThinkCentre M70', 'PC', 'Arbeitsplatzrechner');

INSERT INTO t_inv_quadriga (raum, komponentengruppe, bezeichnung_1, seriennummer) VALUES
    ('000117-001-001-001-002', 'Medientechnik', 'Beamer Epson EB-W51', 'X5QK123456'),
    ('000117-001-001-001-002', 'Medientechnik', 'Konferenztelefon', ''),
    ('000117-001-002-001-002', 'Netzwerk', 'Switch 24 Port', 'SW-0815');

INSERT INTO t_um_inventar_sap (inventarnummer, bezeichnung, ixfms_rkvid) VALUES
    ('500001', 'Schreibtisch 160x80', '000117-001-001-001-001'),
    ('500002', 'Bürodrehstuhl', '000117-001-001-001-001'),
    ('500003', 'Besprechungstisch', '000117-001-001-001-002'),
    ('500004', 'Aktenschrank', '000117-001-002-001-001'),
    ('500005', 'Schwerlastregal', '000117-001-002-001-002');

-- Furniture in the plan against the inventory list 2021: every sheet of the comparison
-- gets at least one row.
INSERT INTO qrr_moebel (inventarnummer, zu_raum_id) VALUES
    (NULL,       '000117-001-001-001-001'),   -- no number
    ('4711',     '000117-001-001-001-002'),   -- number too short
    ('10000001', '000117-001-001-001-001'),   -- in the list, but there in room E.02
    ('10000002', '000117-001-002-001-001'),   -- number twice in the plan
    ('10000002', '000117-001-002-001-002'),
    ('10000003', NULL),                       -- no room
    ('10000004', '000117-001-001-001-002'),   -- in the list, same room
    ('10000050', '000117-001-002-001-001');   -- not in the list

INSERT INTO di.inventar_2021 (inventar, zugeordnet, raum) VALUES
    ('10000001', 'zugeordnet', 'E.02'),
    ('10000002', 'zugeordnet', '1.01'),
    ('10000004', 'zugeordnet', 'e.02'),
    ('10000005', 'Ausgeschieden', 'E.01'),
    ('10000099', 'zugeordnet', '1.02');       -- not in the plan

INSERT INTO t_pvadw_remedy_mitarbeiter (pcnn, benutzercode) VALUES
    ('PC0815', 'ABC1234'),
    ('PC0816', 'ABC2345');

INSERT INTO t_pvadw_remedy (barcode, nodename, seriennummer, type, kategorie, standortl, anmerkung) VALUES
    ('BC-100815', 'PC0815', 'SN-8815', ' Latitude 5420 ', 'Notebook', 'Hauptgebäude EG', NULL),
    ('BC-100816', 'PC0816', 'SN-8816', 'ThinkCentre M70', 'PC', 'Hauptgebäude 1. OG', 'mit Dockingstation');

INSERT INTO t_telvz_vwmitarbeitererw (id, vorname, nachname, klappe) VALUES
    ('0001234', 'Erika', 'Mustermann', '4711'),
    ('0002345', 'Max', 'Mustermann', '4720');

INSERT INTO t_fm_beleg_apklappen_zuweisung (klappe, rkv_id) VALUES
    ('4711', '000117-001-001-001-001-AP01'),
    ('4720', '000117-001-002-001-001-AP01');

INSERT INTO lag.vi_cafm_rz_raum (raum_id, rkv_id, raum_schl, raum_name, raum_flaeche_ausw_verw_wt, din277_ftyp_na_kurz_name, raum_flaetyp_din277_text, raum_achsen_anz, raum_anmerk_text) VALUES
    ('1001', '000117-001-001-001-001', 'E.01', 'Büro', '18,50', 'NUF 2', 'Büroarbeit', '2', NULL),
    ('1002', '000117-001-001-001-002', 'E.02', 'Besprechung', '24,00', 'NUF 2', 'Besprechung', '3', 'Beamer an der Decke'),
    ('1101', '000117-001-002-001-001', '1.01', 'Büro Leitung', '22,75', 'NUF 2', 'Büroarbeit', '3', NULL),
    ('1102', '000117-001-002-001-002', '1.02', 'Lager', '12,00', 'NUF 4', 'Lagern', '1', NULL);

INSERT INTO lag.tb_cafm_raum (raum_id, raum_bodenbelag_text, raum_verwendung_text) VALUES
    ('1001', 'Teppich', 'Einzelbüro'),
    ('1002', 'Parkett', 'Besprechungsraum'),
    ('1101', 'Teppich', 'Leitungsbüro'),
    ('1102', 'Estrich', 'Lager');

-- Documents --------------------------------------------------------------------------------

INSERT INTO t_doc_cat (categoryid, category, catdir, providedname) VALUES
    (1, 'Verträge', 'Vertraege', 'Dokumentenserver'),
    (2, 'Pläne', 'Plaene', 'Dokumentenserver'),
    (1950, 'DocDateiverknuepfung', 'DocDateiverknuepfung', 'Dokumentenserver');

INSERT INTO t_doc_wordtocat (categoryid, wid, word) VALUES
    (1, 1, 'Mietvertrag'),
    (1, 2, 'Wartungsvertrag'),
    (2, 3, 'Grundriss'),
    (1950, 10, 'Dateiverknuepfung');

-- Links as the server files panel keys them: a room by its RKV id and GewerkID, the plan by its
-- file name. Paths are relative to the folder the start command runs in (its demo documents).
INSERT INTO ixdoc (id, objid, rkv, rkvid, name, label, tooltip, path, ext, type, words, categories, uid, contextid) VALUES
    (1, 126, 'RKV', '000117-001-001-001-001_49', 'Mietvertrag_E01', 'Mietvertrag Büro E.01', 'Mietvertrag des Büros', 'documents', 'txt', 'A', 'Mietvertrag', 'Verträge', 1, 0),
    (2, 126, 'RKV', '000117-001-002-001-001_49', 'Grundriss_101', 'Grundriss 1.01', 'Grundriss Leitung', 'documents', 'png', 'A', 'Grundriss', 'Pläne', 1, 0),
    (3, 126, 'RKV', 'demo', 'Planbeschreibung', 'Planbeschreibung', 'Beschreibung der Pläne', 'documents', 'txt', 'A', '', 'Pläne', 1, 0),
    (4, 126, 'RKV', '000117-001-001-001-002_49', 'Ausstattung_E02', 'Ausstattung E.02', 'Foto und Ausstattung', 'documents', 'txt', 'A', 'Dateiverknuepfung', 'DocDateiverknuepfung', 2, 0);

INSERT INTO t_doc_ext (categoryid, wid, rkv_id, docid, bezeichnung, az, datum_vertrag, datum_beginn, datum_ende, datum_erinnerung) VALUES
    (1, 1, '000117-001-001-001-001_49', 1, 'Mietvertrag für das Büro E.01', 'MV-2021/07', '01.02.2021', '01.03.2021', '28.02.2026', ''),
    (2, 3, '000117-001-002-001-001_49', 2, 'Grundriss Stand 2021', '', '', '', '', ''),
    (1950, 10, '000117-001-001-001-002_49', 4, 'Besprechungsraum klein', '', '', '', '', '');

-- A photo kept in the database (the preview shows it).
INSERT INTO t_doc_bin (docid, documentdata) VALUES
    (4, decode('89504e470d0a1a0a0000000d49484452000000780000005008020000005df926de0000008a4944415478daedd04111000004003089c511471c39b4701ebb5b8245f570201488168d68d1a22d88168d68d1a22d88168d68d1a2112d1ad1a245235a34a2458b46b468448b168d68d188162d1ad1a2112d5a34a245235ab468448b46f4bbe8aee48068d1a2112d5ab402d1a2112d5ab405d1a2112d5ab405d1a2112d5a34a245235ab468448b46f44b0b5fe2ebf551cd1e640000000049454e44ae426082', 'hex'));

-- System messages, users, groups, reports --------------------------------------------------

INSERT INTO ixuser (id, name, email, dstnrzk, organisation) VALUES
    (1, 'Demo Benutzer', 'demo@example.org', 'FM1', 'Facility Management'),
    (2, 'Erika Mustermann', 'erika.mustermann@example.org', 'V2', 'Verwaltung');

INSERT INTO ixgroup (id, name, remark) VALUES
    (1, 'Administratoren', 'Verwaltung der Anwendung'),
    (2, 'Facility Management', 'Alle Mitarbeiter im FM');

INSERT INTO torterio_dox.groups (id, name, description) VALUES
    (1, 'Dokumentenverwaltung', 'Bearbeiter der Dokumente');

INSERT INTO t_fm_sysmsg (id, subject, msg, category, from_user, start_date, state, users, groups, doxgroups, cruid, crdat, chuid, chdat) VALUES
    (1, 'Willkommen', 'Die Raumdaten des Hauptgebäudes sind aktualisiert.', 'Info', 2, localtimestamp - interval '1 day', 10, '1', NULL, NULL, 2, localtimestamp - interval '1 day', 2, localtimestamp - interval '1 day'),
    (2, 'Wartung', 'Am Freitag ist das System ab 18 Uhr nicht erreichbar.', 'Wartung', 1, localtimestamp - interval '2 hours', 10, NULL, '2', NULL, 1, localtimestamp - interval '2 hours', 1, localtimestamp - interval '2 hours'),
    (3, 'Alte Meldung', 'Diese Meldung ist gelöscht.', 'Info', 1, localtimestamp - interval '30 days', 20, '1,2', NULL, NULL, 1, localtimestamp - interval '30 days', 1, localtimestamp - interval '30 days');

-- The demo user is in the FM group and in the DOX group; message 4 reaches him through the DOX group.
INSERT INTO ixusergroup (user_id, group_id) VALUES (1, 2), (2, 1);
INSERT INTO torterio_dox.groupusers (group_id, user_id) VALUES (1, 1);
INSERT INTO t_fm_sysmsg (id, subject, msg, category, from_user, start_date, state, users, groups, doxgroups, cruid, crdat, chuid, chdat) VALUES
    (4, 'Dokumente', 'Die Vorlagen für Mietverträge sind neu abgelegt.', 'Info', 2, localtimestamp - interval '3 hours', 10, NULL, NULL, '1', 2, localtimestamp - interval '3 hours', 2, localtimestamp - interval '3 hours');

INSERT INTO t_report_datasets (id, dataset_name, display_name, parent_dataset_id) VALUES
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01', 'FM_LIEG_T_Raumbuch', 'Raumbuch', NULL),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a02', 'FM_LIEG_T_Raumbuch_tab_Inventar', 'Raumbuch Inventar', '6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01'),
    ('6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a03', 'FM_LIEG_T_Raumbuch_Flaechen', 'Raumbuch Flächen', '6f1c2a9e-0b1d-4c51-9a47-3d2f0c8b1a01');

-- Rows above were given explicit ids; later inserts without id continue after them.
SELECT setval(pg_get_serial_sequence('ixdoc', 'id'), (SELECT max(id) FROM ixdoc));
SELECT setval(pg_get_serial_sequence('t_fm_sysmsg', 'id'), (SELECT max(id) FROM t_fm_sysmsg));
SELECT setval(pg_get_serial_sequence('ixuser', 'id'), (SELECT max(id) FROM ixuser));
SELECT setval(pg_get_serial_sequence('ixgroup', 'id'), (SELECT max(id) FROM ixgroup));
SELECT setval(pg_get_serial_sequence('torterio_dox.groups', 'id'), (SELECT max(id) FROM torterio_dox.groups));
