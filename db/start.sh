#!/bin/bash
# Instala PostgreSQL donde falta, lo arranca, recrea la base "facultad" y carga db/schema.sql.
# La conexión por omisión de la biblioteca: Host=localhost;Username=postgres;Password=postgres;Database=facultad
set -e
cd "$(dirname "$0")"
if ! ls /usr/lib/postgresql/*/bin/pg_ctl >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y postgresql
fi
version=$(ls /usr/lib/postgresql | sort -n | tail -1)
[ -d "/etc/postgresql/$version/main" ] || pg_createcluster "$version" main
pg_ctlcluster "$version" main status >/dev/null || pg_ctlcluster "$version" main start
su postgres -c "psql -q -c \"ALTER USER postgres PASSWORD 'postgres'\""
su postgres -c "dropdb --if-exists facultad && createdb facultad"
su postgres -c "psql -q -v ON_ERROR_STOP=1 -d facultad" < schema.sql
echo "base facultad lista"
