-- Stand-in for the host's SQL Server database: the tables the plug-ins' queries use, with
-- only the columns those queries name or read from their results. Load after compat.sql.
-- Names are unquoted, so PostgreSQL folds them to lower case exactly as it folds the
-- queries. Views of the original database (QRR_RAUM, QRR_MOEBEL, lag.vi_cafm_rz_raum,
-- T_telvz_vwMitarbeiterErw) are plain tables here. Linked-server names such as
-- [fmserver.example].pitfm.pitfm.rkv_raeume reach PostgreSQL as pitfm.rkv_raeume.
-- Text columns are varchar with the database's default collation. The queries match many
-- of them with LIKE, which PostgreSQL 15 does not allow on a nondeterministic collation, so
-- the case-insensitive latin1_general_ci_as is given only to columns that are never used
-- with LIKE and whose comparisons depend on case (compared with a default-collation column,
-- the column's collation wins).

CREATE SCHEMA IF NOT EXISTS rkv;
CREATE SCHEMA IF NOT EXISTS lag;
CREATE SCHEMA IF NOT EXISTS wave;
CREATE SCHEMA IF NOT EXISTS di;
CREATE SCHEMA IF NOT EXISTS pitfm;
CREATE SCHEMA IF NOT EXISTS torterio_dox;

-- ---------------------------------------------------------------------------------------
-- Rooms, floors, properties
-- ---------------------------------------------------------------------------------------

-- Room view of the drawing data. ApplixAssets (joins on rkv_id), InventorySearchProvider
-- (tuersnr, raumbuchnummer, rkv_id), LAGRaumdatenSearchProvider (raumbuchnummer), GenericExtensions (inventory comparison: RKV_ID,
-- TUERSNR; Raumbuch plan images: ID, RKV_ID).
CREATE TABLE qrr_raum (
    id             integer,
    rkv_id         varchar(50),
    tuersnr        varchar(50),
    raumbuchnummer varchar(50)
);

-- Furniture view of the drawing data. GenericExtensions.VELDALIXInventarVergleich.
CREATE TABLE qrr_moebel (
    inventarnummer varchar(50),
    zu_raum_id     varchar(50)
);

-- Properties (Liegenschaften): liegid is the first 6 characters of an RKV id.
-- InventorySearchProvider, LAGRaumdatenSearchProvider.
CREATE TABLE t_liegenschaft (
    liegid             varchar(6),
    wirtschaftskoerper varchar(200)
);

-- Buildings/objects: liegid + '-' + objid is the first 10 characters of an RKV id.
-- InventorySearchProvider, LAGRaumdatenSearchProvider.
CREATE TABLE t_objekt (
    liegid varchar(6),
    objid  varchar(3),
    bez    varchar(200)
);

-- Drawing areas of the host (one row per area version). GenericExtensions room-list export
-- (OnOpenVELDALIXExport): ATTRIBUTES read through rkv.GetAttValue.
CREATE TABLE rkv.t_items_area (
    rkv_id      varchar(50),
    attributes  text,
    dwg_name    varchar(260),
    update_date date,
    update_time time,
    update_user varchar(100),
    gewerk_id   integer,
    end_date    timestamp
);

-- Drawing points (workplaces, GEWERK_ID 196). RemedyInventory, RemedySearchProvider.
CREATE TABLE t_items_point (
    rkv_id    varchar(50),
    end_date  timestamp,
    gewerk_id integer
);

-- Geometry of drawing items. Only the Raumbuch plan-image query in GenericExtensions reads
-- it, with SQL Server geometry methods (STPointN, STEnvelope, MakeValid) that PostgreSQL
-- has not; that query fails and the code keeps its default view. The geometry columns hold
-- WKT text here.
CREATE TABLE rkv.t_items_geom (
    id        integer,
    geom_type varchar(1),
    geom      text,
    geomann   text
);

-- Trades (Gewerke) of drawing elements. ucServerFiles.FillGewerkList.
CREATE TABLE t_gewerk (
    gewerk_id          integer PRIMARY KEY,
    gewerk_untergruppe varchar(100)
);

-- ---------------------------------------------------------------------------------------
-- Occupancy (Belegung) and cost centres
-- ---------------------------------------------------------------------------------------

-- Occupancy versions. ApplixAssets (ber_id 2, bestand <> 0), InventorySearchProvider
-- (ID, Bestand), Wave_OE (ID, Bestand).
CREATE TABLE t_fm_version (
    id      integer PRIMARY KEY,
    ber_id  integer,
    bestand integer
);

-- Persons placed in rooms of a version: pnr + dvernr after a 'P' is the logon id.
-- ApplixAssets, InventorySearchProvider.
CREATE TABLE t_fm_belegpers (
    version_id integer,
    raumnr     integer,
    apfrei     integer,
    pnr        varchar(20),
    dvernr     varchar(10)
);

-- Rooms of an occupancy version. ApplixAssets, InventorySearchProvider.
CREATE TABLE t_fm_belegpers_raum (
    version_id integer,
    raumnr     integer,
    rkv_id     varchar(50)
);

-- Cost-centre shares of rooms. IXMETEC.Wave_OE (belkst.*: PROZENT, rkv_id read).
CREATE TABLE t_fm_belegkosten (
    vers_id   integer,
    kosten_id integer,
    rkv_id    varchar(50),
    prozent   numeric(5,2)
);

-- Cost centres of the occupancy module. IXMETEC.Wave_OE.
CREATE TABLE t_kosten (
    id   integer PRIMARY KEY,
    name varchar(200)
);

-- Mapping of cost centres to WAVE cost centres. IXMETEC.Wave_OE.
CREATE TABLE wave.map_oe_kst (
    kosten_id      integer,
    kosten_id_wave integer
);

-- WAVE cost centres. IXMETEC.Wave_OE.
CREATE TABLE wave.rkv_kst (
    kst_id   integer PRIMARY KEY,
    kst_nr   varchar(20),
    kst_name varchar(200),
    m        varchar(50),
    abt_id   integer
);

-- WAVE departments. IXMETEC.Wave_OE.
CREATE TABLE wave.rkv_abteilungen (
    abt_id       integer PRIMARY KEY,
    abt_name     varchar(200),
    abt_namekurz varchar(50)
);

-- Rooms of the PitFM system (linked server [fmserver.example].pitfm.pitfm). PitFM_OE.
CREATE TABLE pitfm.rkv_raeume (
    raum_planid                varchar(50),
    oe_pitid                   integer,
    din13080_nr                varchar(20),
    din13080_name              varchar(200),
    raum_kategorie             varchar(100),
    raum_kategorieunterteilung varchar(100)
);

-- Organisational units of the PitFM system. PitFM_OE.
CREATE TABLE pitfm.rkv_oe (
    oe_pitid integer PRIMARY KEY,
    oe_name  varchar(200)
);

-- ---------------------------------------------------------------------------------------
-- Inventory
-- ---------------------------------------------------------------------------------------

-- IT assets (Applix). ApplixAssets, InventorySearchProvider. logon_id is 'P' + PNR +
-- DVERNR of the user; lrg_zimmer is the RKV id of the room the asset stands in.
CREATE TABLE applix_assets (
    logon_id       varchar(20),
    lrg_zimmer     varchar(50),
    lrg_rz_inf_nr  varchar(50),
    bezeichnung    varchar(200),
    asset_category varchar(100),
    ident          varchar(100)
);

-- IT inventory (Quadriga). ApplixAssets.PublishInfo_TORRETEC.
CREATE TABLE t_inv_quadriga (
    raum              varchar(50),
    komponentengruppe varchar(100),
    bezeichnung_1     varchar(200),
    seriennummer      varchar(100)
);

-- SAP inventory. SAPInventory, InventorySearchProvider.
CREATE TABLE t_um_inventar_sap (
    inventarnummer varchar(50),
    bezeichnung    varchar(200),
    ixfms_rkvid    varchar(50)
);

-- Inventory list 2021. GenericExtensions.VELDALIXInventarVergleich (written [DI].[INVENTAR_2021]).
-- inventar holds digits only: the query converts it to int. zugeordnet (compared with
-- 'ausgeschieden') and raum (compared with QRR_RAUM.TUERSNR) compare case-insensitively as
-- in SQL Server.
CREATE TABLE di.inventar_2021 (
    inventar   varchar(50),
    zugeordnet varchar(50) COLLATE latin1_general_ci_as,
    raum       varchar(50) COLLATE latin1_general_ci_as
);

-- Remedy: which PC (pcnn) a user code belongs to. RemedyInventory, RemedySearchProvider.
CREATE TABLE t_pvadw_remedy_mitarbeiter (
    pcnn         varchar(100),
    benutzercode varchar(20)
);

-- Remedy: IT devices. RemedyInventory, RemedySearchProvider.
CREATE TABLE t_pvadw_remedy (
    barcode      varchar(50),
    nodename     varchar(100),
    seriennummer varchar(100),
    type         varchar(100),
    kategorie    varchar(100),
    standortl    varchar(200),
    anmerkung    varchar(500)
);

-- Telephone directory view: id is the personnel number padded to 7 digits, klappe the
-- extension. RemedyInventory, RemedySearchProvider.
CREATE TABLE t_telvz_vwmitarbeitererw (
    id       varchar(7),
    vorname  varchar(100),
    nachname varchar(100),
    klappe   varchar(20)
);

-- Workplaces (RKV ids of points) by telephone extension. RemedyInventory,
-- RemedySearchProvider.
CREATE TABLE t_fm_beleg_apklappen_zuweisung (
    klappe varchar(20),
    rkv_id varchar(50)
);

-- Room data of the LAG system. LAGRaumdatenSearchProvider (vr.*: the columns below are shown
-- in the search result).
CREATE TABLE lag.vi_cafm_rz_raum (
    raum_id                   varchar(20),
    rkv_id                    varchar(50),
    raum_schl                 varchar(50),
    raum_name                 varchar(200),
    raum_flaeche_ausw_verw_wt varchar(50),
    din277_ftyp_na_kurz_name  varchar(100),
    raum_flaetyp_din277_text  varchar(200),
    raum_achsen_anz           varchar(20),
    raum_anmerk_text          varchar(500)
);

-- Further room texts of the LAG system. LAGRaumdatenSearchProvider.
CREATE TABLE lag.tb_cafm_raum (
    raum_id              varchar(20),
    raum_bodenbelag_text varchar(200),
    raum_verwendung_text varchar(200)
);

-- ---------------------------------------------------------------------------------------
-- Documents (file links)
-- ---------------------------------------------------------------------------------------

-- Document categories. FDocAdd (CATEGORYID must read back as Integer), ucServerFiles.
-- CategoryId is given by the code (e.g. 1950), not generated.
CREATE TABLE t_doc_cat (
    categoryid   integer PRIMARY KEY,
    category     varchar(200),
    catdir       varchar(260),
    providedname varchar(200)
);

-- Subcategories (words) of a category. FDocAdd, ucServerFiles.
CREATE TABLE t_doc_wordtocat (
    categoryid integer,
    wid        integer,
    word       varchar(200)
);

-- Document links: one row per linked file. ucServerFiles inserts without ID and reads
-- max(ID) back.
CREATE TABLE ixdoc (
    id         integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    objid      integer,
    rkv        varchar(20),
    rkvid      varchar(260),
    name       varchar(260),
    label      varchar(260),
    tooltip    varchar(500),
    path       varchar(1000),
    ext        varchar(20),
    type       varchar(10),
    words      varchar(200),
    categories varchar(200),
    uid        integer,
    contextid  integer
);

-- Extended link data. ucServerFiles. The four dates are written as text parameters
-- ('dd.MM.yyyy' or ''), which SQL Server converts; here they are kept as that text.
CREATE TABLE t_doc_ext (
    categoryid       integer,
    wid              integer,
    rkv_id           varchar(260),
    docid            integer,
    bezeichnung      varchar(1000),
    az               varchar(100),
    datum_vertrag    varchar(20),
    datum_beginn     varchar(20),
    datum_ende       varchar(20),
    datum_erinnerung varchar(20)
);

-- Document contents stored in the database. ucServerFiles (DocumentData for the preview).
CREATE TABLE t_doc_bin (
    docid        integer,
    documentdata bytea
);

-- ---------------------------------------------------------------------------------------
-- System messages, users, groups, reports
-- ---------------------------------------------------------------------------------------

-- System messages. FSysMsgList (m.*; the grid binds SUBJECT, MSG, CATEGORY, START_DATE,
-- STATE, FROM_USER; USERS/GROUPS/DOXGROUPS hold comma-separated ids; STATE 10 = normal,
-- 20 = deleted). Rows are inserted without ID.
CREATE TABLE t_fm_sysmsg (
    id         integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    subject    varchar(200),
    msg        text,
    category   varchar(100),
    from_user  integer,
    start_date timestamp,
    state      integer,
    users      text,
    groups     text,
    doxgroups  text,
    cruid      integer,
    crdat      timestamp,
    chuid      integer,
    chdat      timestamp
);

-- Users. FSysMsgList (join on ID for the sender name; FSelectNewUser lists ID, Name,
-- DSTNRZK, Organisation).
CREATE TABLE ixuser (
    id           integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    name         varchar(200),
    email        varchar(200),
    dstnrzk      varchar(50),
    organisation varchar(200)
);

-- User groups. FSysMsgList (FSelectNewUser lists ID, Name, Remark).
CREATE TABLE ixgroup (
    id     integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    name   varchar(200),
    remark varchar(500)
);

-- Groups of the document system. FSysMsgList (FSelectNewUser on TORTERIO_DOX.GROUPS lists
-- ID, Name, Description).
CREATE TABLE torterio_dox.groups (
    id          integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    name        varchar(200),
    description varchar(500)
);

-- Group memberships: users in ixGroup groups and in groups of the document system.
-- DBLayerSYSMSG (messages addressed through GROUPS or DOXGROUPS).
CREATE TABLE ixusergroup (
    user_id  integer NOT NULL,
    group_id integer NOT NULL,
    PRIMARY KEY (user_id, group_id)
);

CREATE TABLE torterio_dox.groupusers (
    group_id integer NOT NULL,
    user_id  integer NOT NULL,
    PRIMARY KEY (group_id, user_id)
);

-- Report data sets. ucReportDesigner.LoadDataSets (ID and PARENT_DATASET_ID read as Guid).
CREATE TABLE t_report_datasets (
    id                uuid PRIMARY KEY,
    dataset_name      varchar(200),
    display_name      varchar(200),
    parent_dataset_id uuid
);

-- ---------------------------------------------------------------------------------------
-- tables of the host framework stand-in
-- ---------------------------------------------------------------------------------------
