#!/bin/bash
# Starts the stand-ins the DB library and the EES email need on this machine, in the background:
# the SQL Server stand-in (this folder, 127.0.0.1:${EES_SQL_PORT:-1433}, on a fresh SQLite file made
# from 001_DB/sql/EES.sql) and Debian's python3-aiosmtpd as SMTP server on 127.0.0.1:25.
# Waits until both listen. Idempotent: what already listens is left as it is.
# "start.sh stop" ends the processes this script started.
here="$(cd "$(dirname "$0")" && pwd)"
root="$(cd "$here/../.." && pwd)"
port="${EES_SQL_PORT:-1433}"
run="${EES_RUN_DIR:-/tmp/ees-standin}"
mkdir -p "$run"
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

if [ "$1" = stop ]; then
  for p in "$run"/*.pid; do [ -f "$p" ] && kill "$(cat "$p")" 2>/dev/null; rm -f "$p"; done
  exit 0
fi

if ! listening "$port"; then
  dotnet build "$here/SqlServerStandIn.vbproj" -nologo -v q >"$run/build.log" 2>&1 || { cat "$run/build.log" >&2; exit 1; }
  rm -f "$run/ees.db"
  nohup mono "$here/bin/SqlServerStandIn.exe" --port "$port" --db "$run/ees.db" \
    --schema "$root/001_DB/sql/EES.sql" >"$run/sqlserver.log" 2>&1 &
  echo $! >"$run/sqlserver.pid"
fi
if ! listening 25; then
  nohup /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 >"$run/smtp.log" 2>&1 &
  echo $! >"$run/smtp.pid"
fi
for _ in $(seq 1 150); do
  if listening "$port" && listening 25; then exit 0; fi
  sleep 0.2
done
echo "stand-ins did not start; see $run/*.log" >&2
exit 1
