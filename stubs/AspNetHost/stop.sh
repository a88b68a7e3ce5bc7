#!/bin/sh
# Stand-in for IIS: stops the site that start.sh started, by its pids.
run=${ASPNET_RUN:-/tmp/parts-aspnet}
for p in nginx fastcgi; do
  [ -f "$run/$p.pid" ] || continue
  pid=$(cat "$run/$p.pid"); kill "$pid" 2>/dev/null
  while kill -0 "$pid" 2>/dev/null; do sleep 0.1; done
  rm -f "$run/$p.pid"
done
