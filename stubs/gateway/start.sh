#!/bin/bash
# Start the gateway stand-in in the background (unless it already runs) and wait until it
# listens on 127.0.0.1:443. Runs setup.sh first and builds the server when needed.
# The server works on state/accounts.txt (a copy of accounts.txt made on first start) and
# state/outbox.txt, unless options are given: start.sh --accounts=FILE [--outbox=FILE]
# Log: state/gateway.log; pid: state/gateway.pid. Stop with stop.sh.
set -e
here=$(cd "$(dirname "$0")" && pwd)
state="$here/state"
"$here/setup.sh"
if [ ! -f "$here/bin/Gateway.exe" ] || [ "$here/Gateway.vb" -nt "$here/bin/Gateway.exe" ]; then
  dotnet build "$here/Gateway.vbproj" -nologo -v q >/dev/null
fi
[ -f "$state/accounts.txt" ] || cp "$here/accounts.txt" "$state/accounts.txt"
if [ -f "$state/gateway.pid" ] && kill -0 "$(cat "$state/gateway.pid")" 2>/dev/null; then
  echo "gateway stand-in already running (pid $(cat "$state/gateway.pid"))"
  exit 0
fi
nohup mono "$here/bin/Gateway.exe" "$@" >>"$state/gateway.log" 2>&1 </dev/null &
echo $! >"$state/gateway.pid"
for i in $(seq 1 100); do
  if (exec 3<>/dev/tcp/127.0.0.1/443) 2>/dev/null; then
    echo "gateway stand-in listening on 127.0.0.1:443 (pid $(cat "$state/gateway.pid"))"
    exit 0
  fi
  kill -0 "$(cat "$state/gateway.pid")" 2>/dev/null || break
  sleep 0.2
done
echo "gateway stand-in did not start; see $state/gateway.log" >&2
exit 1
