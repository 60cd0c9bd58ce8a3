#!/usr/bin/env bash
# Starts the SQL Server stand-in: a PostgreSQL of its own (port 54330, data in /tmp) with a fresh
# database edoka loaded from schema.sql, and the TDS server in the background on the localhost
# port that src/App.config names. Run it again to start afresh.
set -e
here=$(cd "$(dirname "$0")" && pwd)
port=$(grep -o 'localhost,[0-9]*' "$here/../../src/App.config" | head -1 | cut -d, -f2)
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
data=/tmp/bribevik-standin
as_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

pkill -f SqlServerStandIn.dll || true
[ -f "$data/pg/postmaster.pid" ] && as_postgres "$pgbin/pg_ctl" -D "$data/pg" -m immediate stop >/dev/null || true
rm -rf "$data" && mkdir -p "$data/pg"
[ "$(id -u)" = 0 ] && chown -R postgres "$data"
as_postgres "$pgbin/initdb" -D "$data/pg" -A trust -U postgres >/dev/null
as_postgres "$pgbin/pg_ctl" -D "$data/pg" -o "-p 54330 -k $data/pg -c listen_addresses=localhost" -l "$data/pg/log" -w start >/dev/null
psql -h localhost -p 54330 -U postgres -qc "create database edoka"
psql -h localhost -p 54330 -U postgres -d edoka -q -v ON_ERROR_STOP=1 -f "$here/schema.sql"

dotnet build "$here/SqlServer.vbproj" -o "$here/bin/out" -v q -nologo >/dev/null
nohup dotnet "$here/bin/out/SqlServerStandIn.dll" "$port" "Host=localhost;Port=54330;Username=postgres;Database=edoka" \
    > "$data/standin.log" 2>&1 &
for i in $(seq 50); do grep -q "stand-in on" "$data/standin.log" 2>/dev/null && exit 0; sleep 0.2; done
cat "$data/standin.log"; exit 1
