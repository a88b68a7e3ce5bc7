#!/bin/sh
# Stand-in for IIS: hosts the ASP.NET web services 004 (/PdaData) and 029 (/snakescores) in Debian's
# mono-fastcgi-server4 behind nginx on 127.0.0.1:$PORT (80); builds them first if needed. Stop with stop.sh.
set -e
root=$(cd "$(dirname "$0")/../.." && pwd)
for p in 004_PdaData/src/PdaData 029_SnakeScores/src/SnakeScores; do
  [ -f "$root/${p%/*}/bin/${p##*/}.dll" ] || dotnet build -v q -nologo "$root/$p.csproj" >&2
done
run=${ASPNET_RUN:-/tmp/parts-aspnet}
mkdir -p "$run"
chmod go+x "$run"  # nginx's workers reach fcgi.sock through it
sed -e "s|@RUN@|$run|g" -e "s|@PORT@|${PORT:-80}|g" "$root/stubs/AspNetHost/nginx.conf" > "$run/nginx.conf"
rm -f "$run/fcgi.sock" "$run/nginx.master.pid"
MONO_IOMAP=all fastcgi-mono-server4 --socket="unix://666@localhost$run/fcgi.sock" \
  --applications="/PdaData:$root/004_PdaData/src,/snakescores:$root/029_SnakeScores/src" > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
nginx -c "$run/nginx.conf" -p "$run" > "$run/nginx.log" 2>&1 &
echo $! > "$run/nginx.pid"
for i in $(seq 100); do
  [ -S "$run/fcgi.sock" ] && [ -s "$run/nginx.master.pid" ] && exit 0
  kill -0 "$(cat "$run/nginx.pid")" 2>/dev/null || break
  sleep 0.2
done
echo "site did not start; see $run" >&2; "$root/stubs/AspNetHost/stop.sh"; exit 1
