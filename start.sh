#!/usr/bin/env bash
# Starts the site: the SQL Server stand-in, fastcgi-mono-server4 and nginx, at http://127.0.0.1:8080/.
# Usage: ./start.sh [database file]   (default: data/MyInventory.db, made with the sample data when new)
# Stopping this script (Ctrl+C or a signal) stops all three.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
db=$(realpath -m "${1:-$root/data/MyInventory.db}")
mkdir -p "$(dirname "$db")"
dotnet build -v q -nologo "$root/src/MyInventory.vbproj" >/dev/null
dotnet build -v q -nologo "$root/stubs/SqlServerStandIn/SqlServerStandIn.vbproj" >/dev/null
run=$(mktemp -d)
chmod 755 "$run"
trap 'kill $(jobs -p) 2>/dev/null; nginx -p "$run/" -c "$root/nginx.conf" -s stop 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
port=$(grep -o 'Data Source=[^;]*' "$root/src/Web.config" | grep -o '[0-9]*$')
dotnet "$root/stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll" "$port" "$db" \
    "$root/src/App_Data/MyInventory.sql" "$root/stubs/SqlServerStandIn/SampleData.sql" &
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9090 /printlog=False &
nginx -p "$run/" -c "$root/nginx.conf" -g "daemon off;" &
echo "MyInventory at http://127.0.0.1:8080/"
wait
