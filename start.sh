#!/usr/bin/env bash
# Starts FenteRixConfig (default) or, with "service", the FenteRix service from the install folder
# bin/, with the shared event-log folder and the gateway stand-in; the service set to EES in ev.xml
# also gets the SQL Server and SMTP stand-ins.
cd "$(dirname "$0")"
export MONO_IOMAP=all MONO_EVENTLOG_TYPE=local:$PWD/bin/eventlog
mkdir -p bin/eventlog/Application bin/eventlog/System
bash stubs/gateway/start.sh >/dev/null || exit 1
if [ "${1:-}" = service ]; then
  if grep -q '<SendVia>EES</SendVia>' bin/ev.xml; then bash stubs/sqlserver/start.sh || exit 1; fi
  exec mono-service -l:bin/FenteRix.lock bin/FenteRix.exe
elif [ -n "${DISPLAY:-}" ]; then
  exec mono bin/FenteRixConfig.exe
else
  exec xvfb-run -a mono bin/FenteRixConfig.exe
fi
