#!/bin/sh
# Starts the SQL Server stand-in (Server.cs) on 127.0.0.1:1433 with the schema scripts of 004 (Pubs)
# and 029 (SnakeLab); builds it first if needed. Stop with stop.sh (by pid).
set -e
root=$(cd "$(dirname "$0")/../.." && pwd)
run=${SQLSERVER_RUN:-/tmp/parts-sqlserver}
exe=$root/stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe
mkdir -p "$run"
[ -f "$exe" ] || dotnet build -v q -nologo "$root/stubs/SqlServer/SqlServer.csproj" >&2
mono "$exe" "$root/004_PdaData/src/Pubs.sql" "$root/029_SnakeScores/src/SnakeLab.sql" > "$run/server.log" 2>&1 &
echo $! > "$run/server.pid"
for i in $(seq 100); do
  grep -q listening "$run/server.log" && exit 0
  kill -0 "$(cat "$run/server.pid")" 2>/dev/null || break
  sleep 0.1
done
cat "$run/server.log" >&2; rm -f "$run/server.pid"; exit 1
