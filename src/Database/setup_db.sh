#!/bin/sh
# Creates the Valis sample database on a running local PostgreSQL: role, database, then loads
# oracle_compat.sql, valis_schema.sql and valis_sample.sql, then the traffic database verkehr_schema.sql and
# verkehr_sample.sql (an existing database of that name is dropped first).
# Defaults match the plug-in's settings (VALIS_ORA_ConnIP/Port/SID, user, password):
#   PGHOST=localhost PGPORT=5432 VALIS_DB=hmapvalis VALIS_USER=hmap VALIS_PWD=hmap
# Administrative steps run as the PostgreSQL superuser: through `su postgres` when started as root, else as the
# current user (or PGADMIN=<role>, with PGPASSWORD if needed). Names and password: no blanks or quotes.
set -e
DIR=$(cd "$(dirname "$0")" && pwd)
PGHOST=${PGHOST:-localhost}
PGPORT=${PGPORT:-5432}
VALIS_DB=${VALIS_DB:-hmapvalis}
VALIS_USER=${VALIS_USER:-hmap}
VALIS_PWD=${VALIS_PWD:-hmap}

VARS="-v valis_db=$VALIS_DB -v valis_user=$VALIS_USER -v valis_pwd=$VALIS_PWD"
admin() {
    if [ -n "$PGADMIN" ]; then psql -h "$PGHOST" -p "$PGPORT" -U "$PGADMIN" -d postgres -v ON_ERROR_STOP=1 -q $VARS
    elif [ "$(id -u)" = 0 ]; then su postgres -c "psql -p $PGPORT -d postgres -v ON_ERROR_STOP=1 -q $VARS"
    else psql -p "$PGPORT" -d postgres -v ON_ERROR_STOP=1 -q $VARS; fi
}

admin <<'SQL'
SELECT format('CREATE ROLE %I LOGIN', :'valis_user')
 WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = :'valis_user') \gexec
ALTER ROLE :"valis_user" LOGIN PASSWORD :'valis_pwd';
DROP DATABASE IF EXISTS :"valis_db" WITH (FORCE);
CREATE DATABASE :"valis_db" OWNER :"valis_user" ENCODING 'UTF8' TEMPLATE template0;
SQL

for f in oracle_compat.sql valis_schema.sql valis_sample.sql verkehr_schema.sql verkehr_sample.sql; do
    PGPASSWORD="$VALIS_PWD" psql -h "$PGHOST" -p "$PGPORT" -U "$VALIS_USER" -d "$VALIS_DB" \
        -v ON_ERROR_STOP=1 -q -1 -f "$DIR/$f"
done
echo "Valis database '$VALIS_DB' ready on $PGHOST:$PGPORT (user $VALIS_USER)."
