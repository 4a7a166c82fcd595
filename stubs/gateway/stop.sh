#!/bin/sh
# Stop the gateway stand-in started by start.sh.
pidfile="$(cd "$(dirname "$0")" && pwd)/state/gateway.pid"
if [ -f "$pidfile" ] && kill "$(cat "$pidfile")" 2>/dev/null; then echo "gateway stand-in stopped"; fi
rm -f "$pidfile"
