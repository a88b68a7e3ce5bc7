#!/bin/sh
# Stops the SQL Server stand-in that start.sh started, by its pid.
run=${SQLSERVER_RUN:-/tmp/parts-sqlserver}
[ -f "$run/server.pid" ] || exit 0
pid=$(cat "$run/server.pid"); kill "$pid" 2>/dev/null
while kill -0 "$pid" 2>/dev/null; do sleep 0.1; done
rm -f "$run/server.pid"
