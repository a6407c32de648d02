-- Oracle compatibility part of the Valis schema for PostgreSQL (load first, as the owner of the database).
-- The plug-in's SQL is Oracle SQL and stays as written; what PostgreSQL cannot take as written is given here:
-- Oracle's types (NUMBER, VARRAY_LONG, SDO_GEOMETRY and its arrays) with their constructors, the spatial operator
-- the code uses, the data dictionary views with Oracle's column names (upper-case names, as
-- Oracle stores unquoted names), DUAL, NVL and TRUNC(date). The rest (ROWNUM, TABLE(..) COLUMN_VALUE, PL/SQL
-- functions, :name binds, array binding, SYSDATE) is rewritten by the Oracle client replacement (stubs/Oracle).
-- Spatial tests use PostgreSQL's built-in geometric types (no PostGIS needed).

-- ---- Types ------------------------------------------------------------------------------------------------------
CREATE DOMAIN number AS numeric;
CREATE DOMAIN varray_long AS integer[];
CREATE DOMAIN sdo_elem_info_array AS numeric[];
CREATE DOMAIN sdo_ordinate_array AS numeric[];
CREATE TYPE sdo_point_type AS (x numeric, y numeric, z numeric);
CREATE TYPE sdo_geometry AS (sdo_gtype numeric, sdo_srid numeric, sdo_point sdo_point_type,
                             sdo_elem_info sdo_elem_info_array, sdo_ordinates sdo_ordinate_array);

-- Constructors, called as in Oracle: SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(x, y, NULL), NULL, NULL), VARRAY_LONG(1, 2)
CREATE FUNCTION varray_long(VARIADIC v integer[]) RETURNS varray_long
    LANGUAGE sql IMMUTABLE AS 'SELECT v::varray_long';
CREATE FUNCTION sdo_elem_info_array(VARIADIC v numeric[]) RETURNS sdo_elem_info_array
    LANGUAGE sql IMMUTABLE AS 'SELECT v::sdo_elem_info_array';
CREATE FUNCTION sdo_ordinate_array(VARIADIC v numeric[]) RETURNS sdo_ordinate_array
    LANGUAGE sql IMMUTABLE AS 'SELECT v::sdo_ordinate_array';
CREATE FUNCTION sdo_point_type(x numeric, y numeric, z numeric) RETURNS sdo_point_type
    LANGUAGE sql IMMUTABLE AS 'SELECT ROW(x, y, z)::sdo_point_type';
CREATE FUNCTION sdo_geometry(gtype numeric, srid numeric, pnt sdo_point_type, elem sdo_elem_info_array,
                             ords sdo_ordinate_array) RETURNS sdo_geometry
    LANGUAGE sql IMMUTABLE AS 'SELECT ROW(gtype, srid, pnt, elem, ords)::sdo_geometry';

-- ---- Spatial operators -----------------------------------------------------------------------------------------
-- The parts of a geometry as PostgreSQL geometric values: points (SDO_POINT or element type 1), line segments
-- (element type 2; arcs by their chords) and polygons (element types 1003/2003; interpretation 3 = rectangle
-- given by two corners).
CREATE FUNCTION sdo_parts(g sdo_geometry, OUT pnt point, OUT seg lseg, OUT poly polygon) RETURNS SETOF record
    LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
    ei numeric[] := g.sdo_elem_info;
    o numeric[] := g.sdo_ordinates;
    d integer := coalesce(floor(g.sdo_gtype / 1000), 2);   -- dimensions: 2001 = 2D point, 3002 = 3D line ...
    n integer := coalesce(array_length(g.sdo_elem_info, 1), 0) / 3;
    k integer; s integer; e integer; etype integer; interp integer; i integer; pts text;
BEGIN
    IF g IS NULL THEN RETURN; END IF;
    IF (g.sdo_point).x IS NOT NULL THEN
        pnt := point((g.sdo_point).x, (g.sdo_point).y); RETURN NEXT;
    END IF;
    FOR k IN 0 .. n - 1 LOOP
        s := ei[k * 3 + 1]; etype := ei[k * 3 + 2]; interp := ei[k * 3 + 3];
        e := CASE WHEN k < n - 1 THEN ei[k * 3 + 4] - 1 ELSE array_length(o, 1) END;
        pnt := NULL; seg := NULL; poly := NULL;
        IF etype = 1 THEN
            FOR i IN s .. e - 1 BY d LOOP pnt := point(o[i], o[i + 1]); RETURN NEXT; END LOOP;
        ELSIF etype = 2 THEN
            FOR i IN s .. e - 2 * d + 1 BY d LOOP
                seg := lseg(point(o[i], o[i + 1]), point(o[i + d], o[i + d + 1])); RETURN NEXT;
            END LOOP;
        ELSIF etype IN (1003, 2003) AND interp = 3 THEN
            poly := polygon(box(point(o[s], o[s + 1]), point(o[s + d], o[s + d + 1]))); RETURN NEXT;
        ELSIF etype IN (1003, 2003) THEN
            pts := '';
            FOR i IN s .. e - 1 BY d LOOP
                pts := pts || CASE WHEN pts = '' THEN '' ELSE ',' END || '(' || o[i] || ',' || o[i + 1] || ')';
            END LOOP;
            poly := ('(' || pts || ')')::polygon; RETURN NEXT;
        END IF;
    END LOOP;
END $$;

-- Minimum bounding rectangle of a geometry.
CREATE FUNCTION sdo_mbr(g sdo_geometry) RETURNS box LANGUAGE sql IMMUTABLE AS $$
    SELECT box(point(min(v.p[0]), min(v.p[1])), point(max(v.p[0]), max(v.p[1])))
      FROM sdo_parts(g) s, LATERAL (VALUES (s.pnt), (s.seg[0]), (s.seg[1]), ((box(s.poly))[0]), ((box(s.poly))[1])) v(p)
     WHERE v.p IS NOT NULL
$$;

-- SDO_ANYINTERACT(geometry, window) = 'TRUE' when the two touch or overlap (the window is taken by its rectangle).
CREATE FUNCTION sdo_anyinteract(geom sdo_geometry, win sdo_geometry) RETURNS varchar
    LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN EXISTS (SELECT 1 FROM sdo_parts(geom) p, sdo_mbr(win) w
                              WHERE (p.pnt IS NOT NULL AND p.pnt <@ w)
                                 OR (p.seg IS NOT NULL AND p.seg ?# w)
                                 OR (p.poly IS NOT NULL AND p.poly && polygon(w)))
                THEN 'TRUE' ELSE 'FALSE' END
$$;

-- ---- Functions and DUAL ----------------------------------------------------------------------------------------
CREATE VIEW dual AS SELECT 'X'::varchar(1) AS dummy;
CREATE FUNCTION nvl(a anycompatible, b anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS 'SELECT coalesce(a, b)';
CREATE FUNCTION trunc(d timestamp) RETURNS timestamp
    LANGUAGE sql IMMUTABLE AS 'SELECT date_trunc(''day'', d)';

-- ---- Data dictionary (names upper-case, as Oracle reports unquoted names) --------------------------------------
-- Tables of ordinary schemas plus this session's temporary tables (Oracle's global temporary tables).
CREATE VIEW all_tables AS
    SELECT upper(pg_get_userbyid(c.relowner))::varchar AS owner, upper(c.relname)::varchar AS table_name,
           CASE WHEN c.relpersistence = 't' THEN 'Y' ELSE 'N' END::varchar(1) AS temporary
      FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
     WHERE c.relkind IN ('r', 'p')
       AND (n.nspname NOT IN ('pg_catalog', 'information_schema') AND n.nspname NOT LIKE 'pg\_%'
            OR n.oid = pg_my_temp_schema())
       AND has_table_privilege(c.oid, 'SELECT');

CREATE VIEW user_tables AS
    SELECT table_name, temporary FROM all_tables WHERE owner = upper(current_user);

CREATE VIEW all_tab_columns AS
    SELECT upper(pg_get_userbyid(c.relowner))::varchar AS owner, upper(c.relname)::varchar AS table_name,
           upper(a.attname)::varchar AS column_name, upper(format_type(a.atttypid, NULL))::varchar AS data_type,
           a.attnum::integer AS column_id, CASE WHEN a.attnotnull THEN 'N' ELSE 'Y' END::varchar(1) AS nullable
      FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace JOIN pg_attribute a ON a.attrelid = c.oid
     WHERE c.relkind IN ('r', 'p', 'v') AND a.attnum > 0 AND NOT a.attisdropped
       AND (n.nspname NOT IN ('pg_catalog', 'information_schema') AND n.nspname NOT LIKE 'pg\_%'
            OR n.oid = pg_my_temp_schema())
       AND has_table_privilege(c.oid, 'SELECT');

CREATE VIEW user_tab_columns AS
    SELECT table_name, column_name, data_type, column_id, nullable FROM all_tab_columns WHERE owner = upper(current_user);
