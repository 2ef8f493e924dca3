#!/usr/bin/env bash
# Starts the sign-in page: PostgreSQL with the CRM database, the build, Mono's FastCGI server and
# nginx, in the background. Run it again to restart the site.
set -e
cd "$(dirname "$0")"
root=$PWD

pg_ctlcluster 15 main start 2>/dev/null || true
until pg_isready -q -h 127.0.0.1; do sleep 1; done
psql_admin() { runuser -u postgres -- psql -qtAc "$1"; }
[ "$(psql_admin "SELECT 1 FROM pg_roles WHERE rolname = 'crm'")" = 1 ] || psql_admin "CREATE ROLE crm LOGIN PASSWORD 'crm'"
[ "$(psql_admin "SELECT 1 FROM pg_database WHERE datname = 'crm'")" = 1 ] || psql_admin "CREATE DATABASE crm OWNER crm"
PGPASSWORD=crm psql -q -h 127.0.0.1 -U crm -d crm -v ON_ERROR_STOP=1 -f src/App_Data/crm.sql

dotnet build src/App.vbproj

mkdir -p .run/logs .run/tmp
nginx -p "$root/.run/" -c "$root/nginx.conf" -s stop 2>/dev/null || true
if [ -f .run/mono.pid ] && kill "$(cat .run/mono.pid)" 2>/dev/null; then tail --pid="$(cat .run/mono.pid)" -f /dev/null; fi
fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 > .run/logs/mono.log 2>&1 &
echo $! > .run/mono.pid
for try in 1 2 3 4 5; do nginx -p "$root/.run/" -c "$root/nginx.conf" 2>/dev/null && break; sleep 1; done
url=http://127.0.0.1:8080/CRM/Login.aspx
curl -sf --retry 60 --retry-all-errors --retry-delay 1 -o /dev/null "$url"
echo "The sign-in page: $url"
