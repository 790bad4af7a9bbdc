#!/bin/bash
# Starts UI.VelvaVio.Web: the SQL Server stand-in (schema and sample data, or the SQL files given),
# mono-fastcgi-server4 serving src/, and nginx; prints the address. "./start.sh stop" stops them.
set -e
cd "$(dirname "$0")"
mkdir -p .run
for p in .run/*.pid; do [ -f "$p" ] && { kill "$(cat "$p")" 2>/dev/null || true; }; rm -f "$p"; done
[ "$1" = stop ] && exit 0
if ! command -v fastcgi-mono-server4 nginx > /dev/null; then
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-fastcgi-server4 libmono-system-web4.0-cil libmono-i18n4.0-all mono-mcs nginx-light
fi
dotnet build stubs/SqlServer > .run/build.log && dotnet build src >> .run/build.log || { cat .run/build.log; exit 1; }
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 127.0.0.1:14330 DB.VelvaVio.DAT/schema.sql "${@:-stubs/sample-data.sql}" > .run/sql.log 2>&1 &
echo $! > .run/sql.pid
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > .run/fastcgi.log 2>&1 &
echo $! > .run/fastcgi.pid
nginx -p "$PWD/" -c host/nginx.conf -e .run/nginx-error.log
for i in $(seq 90); do
    curl -sf -o /dev/null http://127.0.0.1:8080/FrmM1GroupSearch.aspx && break
    [ "$i" = 90 ] && { cat .run/*.log; echo "UI.VelvaVio.Web did not start"; exit 1; }
    sleep 1
done
echo "UI.VelvaVio.Web: http://127.0.0.1:8080/FrmActMain1AssSearch.aspx"
