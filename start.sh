#!/usr/bin/env bash
# Builds the page and the sign-in stand-in, prepares jQuery and the database,
# and serves http://127.0.0.1:8080/ in the foreground; ending it ends the servers it started.
set -euo pipefail
cd "$(dirname "$0")"
root=$(pwd)

dotnet build src/App.vbproj -nologo -v quiet
dotnet build stubs/Stubs.vbproj -nologo -v quiet

npm ci --no-audit --no-fund --silent
mkdir -p src/jqueryui/js
cp node_modules/jquery/jquery.js src/jqueryui/js/jquery-1.9.0.js

pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait' EXIT
trap 'exit 0' INT TERM

if ! mariadb-admin ping --silent >/dev/null 2>&1; then
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    mariadbd --user=mysql & pids+=($!)
    until mariadb-admin ping --silent >/dev/null 2>&1; do sleep 1; done
fi
mariadb -e "CREATE DATABASE IF NOT EXISTS lab;
    CREATE USER IF NOT EXISTS 'lab'@'localhost' IDENTIFIED BY 'lab';
    CREATE USER IF NOT EXISTS 'lab'@'127.0.0.1' IDENTIFIED BY 'lab';
    GRANT ALL ON lab.* TO 'lab'@'localhost';
    GRANT ALL ON lab.* TO 'lab'@'127.0.0.1';"
mariadb lab < db/schema.sql

MONO_IOMAP=all fastcgi-mono-server4 --applications=/:"$root/src" --socket=tcp:127.0.0.1:9000 & pids+=($!)
nginx -p "$root" -c "$root/nginx.conf" & pids+=($!)
echo "Serving http://127.0.0.1:8080/"
wait
