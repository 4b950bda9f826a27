#!/bin/bash
# Stops the slapd that ldap/start-slapd.sh [port] started (default port 3890).
PID="/tmp/security-slapd-${1:-3890}/slapd.pid"
if [ -f "$PID" ]; then
  kill "$(cat "$PID")" 2>/dev/null || true
  for i in $(seq 50); do [ -f "$PID" ] || break; sleep 0.1; done
fi
