#!/bin/bash
# Stand-in for SQL Server (not the real server): starts PostgreSQL in stubs/SqlServer/data and the
# TDS stand-in in front of it; on the first run creates the login and the database and loads the
# schema. Run as root.   run.sh        start (harmless when already running)
#                        run.sh stop   stop the stand-in and PostgreSQL
# Settings: PGPORT (55432), SQLSERVER_PORT (1433), CBS_DB (cbs), CBS_USER (cbsuser), CBS_PASSWORD (cbs#2026)
set -e
DIR=$(cd "$(dirname "$0")" && pwd)
DATA=$DIR/data
PGBIN=/usr/lib/postgresql/15/bin
PGPORT=${PGPORT:-55432}
SQLSERVER_PORT=${SQLSERVER_PORT:-1433}
CBS_DB=${CBS_DB:-cbs}
CBS_USER=${CBS_USER:-cbsuser}
CBS_PASSWORD=${CBS_PASSWORD:-cbs#2026}
DB=$(echo "$CBS_DB" | tr '[:upper:]' '[:lower:]')
DLL=$DIR/bin/Release/net10.0/SqlServer.dll
PIDFILE=$DATA/sqlserver.pid

pg() { runuser -u postgres -- "$PGBIN/$1" "${@:2}"; }
psql_admin() { runuser -u postgres -- "$PGBIN/psql" -h "$DATA" -p "$PGPORT" -d postgres -v ON_ERROR_STOP=1 -qtA "$@"; }

if [ "$1" = stop ]; then
  if [ -f "$PIDFILE" ] && kill -0 "$(cat "$PIDFILE")" 2>/dev/null; then kill "$(cat "$PIDFILE")"; fi
  rm -f "$PIDFILE"
  if [ -f "$DATA/pg/postmaster.pid" ]; then pg pg_ctl -D "$DATA/pg" -m fast -w stop >/dev/null; fi
  exit 0
fi

[ -x "$PGBIN/initdb" ] || { apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null; }

mkdir -p "$DATA"
chown postgres "$DATA"
if [ ! -f "$DATA/pg/PG_VERSION" ]; then
  pg initdb -D "$DATA/pg" -U postgres --auth-local=trust --auth-host=scram-sha-256 -E UTF8 --locale=C.UTF-8 >/dev/null
fi
if ! pg pg_ctl -D "$DATA/pg" status >/dev/null 2>&1; then
  pg pg_ctl -D "$DATA/pg" -l "$DATA/postgresql.log" -w start \
    -o "-c listen_addresses=127.0.0.1 -p $PGPORT -c unix_socket_directories='$DATA' -c password_encryption=scram-sha-256 -c \"DateStyle=ISO, MDY\"" >/dev/null
fi

# the SQL login as a PostgreSQL role with that password; the database owned by it
if [ -z "$(psql_admin -v u="$CBS_USER" <<<"SELECT 1 FROM pg_roles WHERE rolname = :'u'")" ]; then
  psql_admin -v u="$CBS_USER" -v p="$CBS_PASSWORD" <<<"CREATE ROLE :\"u\" LOGIN PASSWORD :'p'"
else
  psql_admin -v u="$CBS_USER" -v p="$CBS_PASSWORD" <<<"ALTER ROLE :\"u\" PASSWORD :'p'"
fi
CREATED=
if [ -z "$(psql_admin -v d="$DB" <<<"SELECT 1 FROM pg_database WHERE datname = :'d'")" ]; then
  psql_admin -v d="$DB" -v u="$CBS_USER" <<<"CREATE DATABASE :\"d\" OWNER :\"u\""
  CREATED=1
fi

(cd "$DIR" && dotnet build -c Release -nologo -v q >"$DATA/build.log" 2>&1) || { cat "$DATA/build.log"; exit 1; }

if [ -n "$CREATED" ]; then
  fail() { echo "schema load failed; the database is dropped so the next run loads it again" >&2
           psql_admin -v d="$DB" <<<"DROP DATABASE :\"d\""; exit 1; }
  if [ -f "$DIR/compat.sql" ]; then
    PGPASSWORD=$CBS_PASSWORD "$PGBIN/psql" -h 127.0.0.1 -p "$PGPORT" -U "$CBS_USER" -d "$DB" -v ON_ERROR_STOP=1 -q -f "$DIR/compat.sql" || fail
  fi
  # a string put into a number column (INSERT, UPDATE) converts as in T-SQL; casts between built-in
  # types are the superuser's to make
  psql_admin -d "$DB" <<'SQL' || fail
DO $$ DECLARE s text; t text; BEGIN
  FOREACH s IN ARRAY ARRAY['text', 'varchar', 'bpchar'] LOOP
    FOREACH t IN ARRAY ARRAY['smallint', 'integer', 'bigint', 'numeric', 'real', 'double precision'] LOOP
      IF NOT EXISTS (SELECT 1 FROM pg_cast WHERE castsource = s::regtype AND casttarget = t::regtype) THEN
        EXECUTE format('CREATE CAST (%s AS %s) WITH INOUT AS ASSIGNMENT', s, t);
      END IF;
    END LOOP;
  END LOOP;
END $$;
SQL
  shopt -s nullglob; export LC_COLLATE=C
  FILES=("$DIR"/../../008_SolrozaBankingCBSCBSData/db/*.sql)
  if [ ${#FILES[@]} -gt 0 ]; then
    PGHOST=127.0.0.1 PGPORT=$PGPORT dotnet "$DLL" load "$CBS_DB" "$CBS_USER" "$CBS_PASSWORD" "${FILES[@]}" || fail
  fi
fi

if [ -f "$PIDFILE" ] && kill -0 "$(cat "$PIDFILE")" 2>/dev/null; then exit 0; fi
PGHOST=127.0.0.1 PGPORT=$PGPORT SQLSERVER_PORT=$SQLSERVER_PORT nohup dotnet "$DLL" >"$DATA/sqlserver.log" 2>&1 &
echo $! >"$PIDFILE"
for _ in $(seq 1 60); do
  if (exec 3<>"/dev/tcp/127.0.0.1/$SQLSERVER_PORT") 2>/dev/null; then exit 0; fi
  kill -0 "$(cat "$PIDFILE")" 2>/dev/null || break
  sleep 0.5
done
echo "the SQL Server stand-in did not start; see $DATA/sqlserver.log" >&2
exit 1
