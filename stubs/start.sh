#!/usr/bin/env bash
# Starts the stand-ins that the program needs (stubs/README in the main README):
# PostgreSQL with the stand-in databases, the SQL Server stand-in on 127.0.0.1, and a connection
# file that points at it: .run/Reporting20.conn. Run again, it starts afresh.
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
run="$top/.run"
pgport=${REPORTING20_PGPORT:-55432}
port=${REPORTING20_PORT:-14330}
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
login=$(id -un)

[ -f "$run/standin.pid" ] && kill "$(cat "$run/standin.pid")" 2>/dev/null || true
[ -d "$run/pg" ] && runuser -u postgres -- "$pgbin/pg_ctl" -D "$run/pg" -m fast stop >/dev/null 2>&1 || true
rm -rf "$run" && mkdir -p "$run/pg" && chown postgres "$run/pg"
runuser -u postgres -- "$pgbin/initdb" -D "$run/pg" -A trust -U postgres >/dev/null
runuser -u postgres -- "$pgbin/pg_ctl" -D "$run/pg" -l "$run/pg/server.log" -w \
  -o "-p $pgport -k $run/pg -c listen_addresses=127.0.0.1" start >/dev/null

psql=(psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$pgport" -U postgres)
"${psql[@]}" -d postgres -c "CREATE ROLE reporting LOGIN PASSWORD 'reporting'" \
  -c "CREATE DATABASE reporting OWNER reporting" -c "CREATE DATABASE reporting_txp OWNER reporting"
for db in reporting reporting_txp; do
  "${psql[@]}" -d $db -c "SET ROLE reporting" -f "$top/stubs/SqlServer/db/common.sql"
done
"${psql[@]}" -d reporting -v login="$login" -c "SET ROLE reporting" -f "$top/stubs/SqlServer/db/database.sql"
"${psql[@]}" -d reporting_txp -c "SET ROLE reporting" -f "$top/stubs/SqlServer/db/txp.sql"

dotnet build -v q --nologo "$top/stubs/SqlServer/SqlServerStandin.vbproj" -o "$run/standin" >/dev/null
nohup dotnet "$run/standin/SqlServerStandin.dll" "$port" "Host=127.0.0.1;Port=$pgport" > "$run/standin.log" 2>&1 &
echo $! > "$run/standin.pid"
for _ in $(seq 50); do grep -q listening "$run/standin.log" && break; sleep 0.2; done

cs="Data Source=127.0.0.1,$port;User ID=reporting;Password=reporting"
printf '%s\n%s\n' "$cs;Initial Catalog=reporting" "$cs;Initial Catalog=reporting_txp" > "$run/Reporting20.conn"
echo "stand-ins started; connection file: $run/Reporting20.conn"
