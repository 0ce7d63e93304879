#!/bin/bash
# Starts the site on http://127.0.0.1:8080/: installs what it needs, builds, loads the database, starts the host.
set -e
cd "$(dirname "$0")"
if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! command -v mariadb >/dev/null; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-fastcgi-server4 nginx-light mariadb-server
fi
npm ci --no-audit --no-fund
dotnet build src
service mariadb start
mariadb < src/App_Data/Cssd.sql
mkdir -p logs
[ -f logs/fastcgi.pid ] && kill "$(cat logs/fastcgi.pid)" 2>/dev/null && sleep 1
setsid fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 >logs/fastcgi.log 2>&1 </dev/null &
echo $! >logs/fastcgi.pid
nginx -p . -c nginx.conf -s reload 2>/dev/null || nginx -p . -c nginx.conf
for i in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/ErrorForm.aspx && exit 0
    sleep 2
done
echo "the site did not answer" >&2; exit 1
