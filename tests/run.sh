#!/usr/bin/env bash
# Builds everything, starts the gateway, SQL Server and SMTP stand-ins (a running one is left as it
# is) and runs the tests under Mono, the windows under Xvfb, with a fresh event-log folder.
# Prints the closing line "N passed, N failed"; exits non-zero when a test fails.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/Tests.vbproj -nologo -v quiet || exit 1
bash stubs/gateway/start.sh || exit 1
bash stubs/sqlserver/start.sh || exit 1
rm -rf tests/bin/eventlog && mkdir -p tests/bin/eventlog/Application tests/bin/eventlog/System
export MONO_IOMAP=all MONO_EVENTLOG_TYPE=local:$PWD/tests/bin/eventlog
xvfb-run -a mono tests/bin/xunit.console.exe tests/bin/Tests.dll -noappdomain -parallel none -xml tests/bin/results.xml
status=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
a = ET.parse("tests/bin/results.xml").getroot().find("assembly")
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors'))} failed, {a.get('skipped')} skipped")
PY
exit $status
