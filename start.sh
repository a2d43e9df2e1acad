#!/usr/bin/env bash
# Starts the site on 127.0.0.1, port $PORT (8080 if unset): builds it, makes the SQLite database
# from the schema where there is none yet, then runs fastcgi-mono-server4 (on 127.0.0.1:9000) and
# nginx in the background. Stop both with: kill $(cat run/*.pid)
set -e
cd "$(dirname "$0")"
dotnet build src/App.vbproj
[ -f src/App_Data/hospital.db ] || sqlite3 src/App_Data/hospital.db < src/App_Data/schema.sql
mkdir -p run/tmp
sed "s/8080/${PORT:-8080}/" nginx.conf > run/nginx.conf
fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:9000 > run/fastcgi.log 2>&1 &
echo $! > run/fastcgi.pid
nginx -p "$PWD/run/" -c nginx.conf > run/nginx.log 2>&1 &
echo "Serving http://127.0.0.1:${PORT:-8080}/PP/PayUFailure.aspx; stop with: kill \$(cat run/*.pid)"
