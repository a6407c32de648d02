-- Valis GIS schema for PostgreSQL (load after oracle_compat.sql, as the owner of the database).
-- One set of V_<ID>_* tables per Valis database/project <ID>; here project 1. Names are unquoted (PostgreSQL keeps
-- them lower-case, the Oracle client replacement reports them upper-case as Oracle does), except the columns
-- "USER" and "DATE", which the code quotes upper-case. Types follow the readers in the code: IDs bigint (read as
-- Int64), counts/codes integer, coordinates double precision, point/line lists VARRAY_LONG (read as Integer()),
-- geometry SDO_GEOMETRY (window queries with SDO_ANYINTERACT).
-- GIS tables have a LAYER column (and no OBJ_TYPE); object tables have OBJ_TYPE, SEGMENT_ID and SEGMENT_TYPE
-- (SEGMENT_TYPE: 0 PUNKT, 1 BESCH, 2 SYMBOL, 3 HEKTAR, 4 GRAFIK, 5 BEMASS, 6 FLAECHE, 8 RASTER) and no LAYER.

-- List of Valis databases/projects (setting VALIS_SQL_DbTablesQueryUser: SELECT ID, NAME FROM V_DATENBANK ORDER BY ID)
CREATE TABLE V_DATENBANK (
    ID integer PRIMARY KEY,
    NAME varchar(64) NOT NULL
);

-- Object types (NAME = suffix of the object table V_<ID>_<NAME>) and their fields
CREATE TABLE V_1_OBJEKTTYP (
    ID integer PRIMARY KEY, NAME varchar(30) NOT NULL, LAGE integer, VERSION integer,
    USER_ERSTELLT integer, DATUM_ERSTELLT timestamp(0), USER_GEAENDERT integer, DATUM_GEAENDERT timestamp(0),
    LAENGE integer, FELD_ANZ integer, INDEX_ANZ integer
);
CREATE TABLE V_1_OBJEKTTYPFELD (
    NUMMER integer PRIMARY KEY, OBJTYP_ID integer NOT NULL REFERENCES V_1_OBJEKTTYP (ID),
    NAME varchar(30) NOT NULL, MSK varchar(30), TYP integer, WERT varchar(255), COL integer, ROW integer
);

-- GIS base geometry. PLAN: 0/3 model space, 2 layout (PLA). PROJEKTION must be 3.
CREATE TABLE V_1_PUNKT (
    ID bigint PRIMARY KEY, X double precision NOT NULL, Y double precision NOT NULL, Z double precision,
    PLAN integer NOT NULL DEFAULT 0, MODE integer NOT NULL DEFAULT 0, LAYER integer NOT NULL,
    PROJEKTION integer NOT NULL DEFAULT 3, SDO sdo_geometry
);
-- Lines: ANZ points PUNKT_ID (V_1_PUNKT.ID) joined by KONSTART (1-8 straight, 10-12 arc/spline)
CREATE TABLE V_1_GRAFIK (
    ID bigint PRIMARY KEY, ANZ integer NOT NULL, PUNKT_ID varray_long NOT NULL, KONSTART integer NOT NULL DEFAULT 1,
    PLAN integer NOT NULL DEFAULT 0, LAYER integer NOT NULL, STIL integer, FARBE integer, BREITE double precision,
    SDO sdo_geometry
);
-- Symbols placed on a point (HOOK_ID = V_1_PUNKT.ID), scale factor and rotation (radians)
CREATE TABLE V_1_SYMBOL (
    ID bigint PRIMARY KEY, HOOK_ID bigint NOT NULL, CODE varchar(20) NOT NULL, FAKTOR double precision DEFAULT 1,
    WINKEL double precision DEFAULT 0, PLAN integer NOT NULL DEFAULT 0, LAYER integer NOT NULL, SDO sdo_geometry
);
-- Hectometre marks
CREATE TABLE V_1_HEKTAR (
    ID bigint PRIMARY KEY, X double precision NOT NULL, Y double precision NOT NULL, Z double precision,
    WERT varchar(20), WINKEL double precision DEFAULT 0, PLAN integer NOT NULL DEFAULT 0, LAYER integer NOT NULL,
    PROJEKTION integer NOT NULL DEFAULT 3, SDO sdo_geometry
);
-- Labels (TEXTCODE refers to the TEXTTABELLE of the environment)
CREATE TABLE V_1_BESCH (
    ID bigint PRIMARY KEY, X double precision NOT NULL, Y double precision NOT NULL, Z double precision,
    TEXT varchar(255), TEXTCODE varchar(20), WINKEL double precision DEFAULT 0, PLAN integer NOT NULL DEFAULT 0,
    LAYER integer NOT NULL, PROJEKTION integer NOT NULL DEFAULT 3, SDO sdo_geometry
);
-- Dimensions (always drawn in model space)
CREATE TABLE V_1_BEMASS (
    ID bigint PRIMARY KEY, ANZ integer NOT NULL, PUNKT_ID varray_long NOT NULL, PLAN integer NOT NULL DEFAULT 0,
    LAYER integer NOT NULL, SDO sdo_geometry
);
-- Areas bounded by the lines VERB_ID (V_1_GRAFIK.ID)
CREATE TABLE V_1_FLAECHE (
    ID bigint PRIMARY KEY, VERB_ANZ integer NOT NULL, VERB_ID varray_long NOT NULL, PLAN integer NOT NULL DEFAULT 0,
    LAYER integer NOT NULL, SDO sdo_geometry
);

-- Object tables (one per V_1_OBJEKTTYP row)
CREATE TABLE V_1_GRENZE (
    ID bigint PRIMARY KEY, OBJ_TYPE integer NOT NULL, SEGMENT_ID varray_long, SEGMENT_TYPE varray_long,
    BEZEICHNUNG varchar(40), "USER" integer DEFAULT 0, "DATE" timestamp(0),
    PUBL_USER1 integer DEFAULT 0, PUBL_USER2 integer DEFAULT 0,
    PUBL_DATE1 timestamp(0) DEFAULT '1970-01-01', PUBL_DATE2 timestamp(0) DEFAULT '1970-01-01'
);
CREATE TABLE V_1_BAUM (
    ID bigint PRIMARY KEY, OBJ_TYPE integer NOT NULL, SEGMENT_ID varray_long, SEGMENT_TYPE varray_long,
    ART varchar(40), "USER" integer DEFAULT 0, "DATE" timestamp(0),
    PUBL_USER1 integer DEFAULT 0, PUBL_USER2 integer DEFAULT 0,
    PUBL_DATE1 timestamp(0) DEFAULT '1970-01-01', PUBL_DATE2 timestamp(0) DEFAULT '1970-01-01'
);
