#!/usr/bin/env bash
# Builds the site and serves the search page at http://127.0.0.1:8080/SearchTranferOrRequestDocument.aspx:
# MariaDB, fastcgi-mono-server4 and nginx on 127.0.0.1, with what this machine lacks installed from Debian's packages.
set -euo pipefail
cd "$(dirname "$0")"
setting() { sed -n "s/.*key=\"$1\" value=\"\([^\"]*\)\".*/\1/p" src/Web.config; }

if ! command -v mysqld >/dev/null || ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server mono-fastcgi-server4 nginx-light
fi

mysqladmin ping >/dev/null 2>&1 || service mariadb start >/tmp/inventory-mariadb.log 2>&1
mysql <<SQL
CREATE DATABASE IF NOT EXISTS \`$(setting DBName)\`;
CREATE USER IF NOT EXISTS '$(setting DBUser)'@'%' IDENTIFIED BY '$(setting DBPassword)';
GRANT ALL ON \`$(setting DBName)%\`.* TO '$(setting DBUser)'@'%';
SQL
mysql "$(setting DBName)" < db/schema.sql

dotnet build src/App.vbproj

[ -f /tmp/inventory-fastcgi.pid ] && pkill -F /tmp/inventory-fastcgi.pid -f "fastcgi-mono-server4.* /socket=tcp:127.0.0.1:9000$" && sleep 1
MONO_IOMAP=all setsid nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > /tmp/inventory-fastcgi.log 2>&1 &
echo $! > /tmp/inventory-fastcgi.pid
[ -f /tmp/inventory-nginx.pid ] && nginx -p "$PWD/" -c deploy/nginx.conf -s stop && sleep 1
nginx -p "$PWD/" -c deploy/nginx.conf 2>/tmp/inventory-nginx.log

for i in $(seq 1 60); do
    curl -sf -o /dev/null --max-time 60 http://127.0.0.1:8080/SearchTranferOrRequestDocument.aspx && break
    sleep 1
done
echo "Serving http://127.0.0.1:8080/SearchTranferOrRequestDocument.aspx"
