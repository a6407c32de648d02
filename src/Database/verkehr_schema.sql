-- Traffic database (Verkehrsdatenbank, HMapVerkDB2.DBConn) for PostgreSQL: load after oracle_compat.sql, as the owner of
-- the database (same database as Valis). Names are unquoted (the Oracle client replacement reports them upper-case).
-- Masts (Befestigung) carry views (Betrachtung/Mastsicht), views carry signs (Verkehrszeichen); the IDs are the block
-- attributes MAST_ID, MASTSICHT_ID and DB_ID. Coordinates are drawing coordinates, rotations radians.

CREATE TABLE VERK_MAST (
    VS_ID bigint PRIMARY KEY,
    VS_GEOM2D_X double precision, VS_GEOM2D_Y double precision, VS_ROTATION double precision,
    VS_BLOCKNAME varchar(64), VS_LAYER varchar(255), VS_DATUM timestamp(0)
);

CREATE TABLE VERK_MASTSICHT (
    MS_ID bigint PRIMARY KEY,
    VS_ID bigint REFERENCES VERK_MAST (VS_ID) ON DELETE CASCADE,
    MS_GEOM2D_X double precision, MS_GEOM2D_Y double precision, MS_ROTATION double precision,
    MS_DATUM timestamp(0)
);

CREATE TABLE VERK_VZ (
    VZ_ID bigint PRIMARY KEY,
    VS_ID bigint REFERENCES VERK_MAST (VS_ID) ON DELETE CASCADE,
    MS_ID bigint REFERENCES VERK_MASTSICHT (MS_ID) ON DELETE CASCADE,
    VZ_BLOCKNAME varchar(64),
    VZ_GEOM2D_X double precision, VZ_GEOM2D_Y double precision, VZ_ROTATION double precision, VZ_SCALE double precision,
    VZ_LAYER varchar(255),
    VZ_IDSTR varchar(1000),          -- attribute DB_IDSTR (e.g. "OLDID:12|GZ:A-12")
    VZ_DATUM timestamp(0)
);

-- Road markings (Bodenmarkierungen): key of the marking in the drawing, type ID (Verkehr\HMapVerkTypes.csv), points "x,y;x,y"
CREATE TABLE VERK_BM (
    BM_KEY varchar(255) PRIMARY KEY,
    BM_TYPE varchar(20), BM_LAYER varchar(255), BM_GEOM text, BM_DATUM timestamp(0)
);

-- Layer structure: a traffic block whose name matches BLOCK_FILTER must lie on a layer matching LAYER_FILTER
-- (VB Like patterns, case-insensitive; the first matching BLOCK_FILTER in SORT_NR order counts)
CREATE TABLE VERK_LAYER (
    SORT_NR integer PRIMARY KEY,
    BLOCK_FILTER varchar(64) NOT NULL,
    LAYER_FILTER varchar(255) NOT NULL
);
