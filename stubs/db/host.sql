-- Tables of the host framework stand-in (stubs/ISH): rights, texts, appointments, plan
-- transfers, the report universe. Loaded after schema.sql.
CREATE SCHEMA IF NOT EXISTS rkvview;

-- SecurityProvider: rights per user and policy; project null = everywhere, else ids starting with it.
CREATE TABLE rkvview.t_rights (
    user_id     integer NOT NULL,
    policy      varchar(100) NOT NULL,
    project     varchar(30),
    allow_read  boolean NOT NULL DEFAULT false,
    allow_write boolean NOT NULL DEFAULT false,
    group_level integer NOT NULL DEFAULT 0
);

-- ISHResourceManager: texts by key and language.
CREATE TABLE rkvview.t_resources (
    reskey varchar(200) NOT NULL,
    lang   varchar(10) NOT NULL,
    text   varchar(500),
    PRIMARY KEY (reskey, lang)
);

-- FMTerminLayer: appointments (reminders) by the id of what they belong to.
CREATE TABLE rkvview.t_termine (
    id      serial PRIMARY KEY,
    zu_id   integer NOT NULL,
    bereich varchar(100),
    typ     varchar(100),
    text    varchar(1000),
    datum   timestamp,
    mail    varchar(200)
);

-- FMDwgChange: plan transfers and their changes. FREIGEGEBEN and UEBERTRAGEN hold when the
-- transfer was released and carried over (null = not yet), as the review filters them.
CREATE TABLE rkvview.t_plan_uebernahme (
    autoid      serial PRIMARY KEY,
    crdat       timestamp NOT NULL DEFAULT now(),
    plan        varchar(200),
    freigegeben timestamp,
    uebertragen timestamp
);

CREATE TABLE rkvview.t_plan_changes (
    id            serial PRIMARY KEY,
    uebernahme_id integer NOT NULL REFERENCES rkvview.t_plan_uebernahme (autoid),
    rkv_id        varchar(30),
    ueb_user      varchar(100),
    source        varchar(100),
    date_ueb      timestamp,
    area_new      boolean NOT NULL DEFAULT false,
    area_changed  boolean NOT NULL DEFAULT false,
    area_deleted  boolean NOT NULL DEFAULT false
);

-- UniversHelper: the columns each report data set offers.
CREATE TABLE rkvview.t_universe_columns (
    dataset_id             uuid NOT NULL,
    report_column_name     varchar(200),
    column_display_name    varchar(200),
    datasource_displayname varchar(200),
    column_name            varchar(200),
    datatype               varchar(50)
);
