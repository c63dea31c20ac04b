#!/usr/bin/env bash
# Starts the site: nginx on 127.0.0.1:PORT in front of fastcgi-mono-server4, also on 127.0.0.1.
# Stops both when it ends. The database is made from src/App_Data/schema.sql when there is none.
# Usage: host/start.sh [PORT, 8080] [DATA_FOLDER, src/App_Data]  (build first: dotnet build src/App.vbproj)
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
site=$(cd "$here/../src" && pwd)
port=${1:-8080}
data=$(mkdir -p "${2:-$site/App_Data}" && cd "${2:-$site/App_Data}" && pwd)
[ -f "$site/bin/App.dll" ] || { echo "App.dll is missing: run dotnet build src/App.vbproj first" >&2; exit 1; }
[ -f "$data/hospital.db" ] || sqlite3 "$data/hospital.db" < "$site/App_Data/schema.sql"
run=$(mktemp -d) && chmod 755 "$run"
fastcgi_port=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
sed -e "s|@PORT@|$port|g; s|@FASTCGI_PORT@|$fastcgi_port|g; s|@SITE@|$site|g; s|@RUN@|$run|g" "$here/nginx.conf" > "$run/nginx.conf"
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
APP_DATA_DIR=$data MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:"$fastcgi_port" &
nginx -e "$run/error.log" -c "$run/nginx.conf" -p "$run" &
echo "serving http://127.0.0.1:$port/ with the data of $data"
wait
