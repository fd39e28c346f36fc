#!/bin/bash
# Builds the site and starts it: PostgreSQL with the schema and the sample loaded afresh, fastcgi-mono-server4 and nginx.
set -e
cd "$(dirname "$0")"
root=$PWD
dotnet build src -nologo -v q
service postgresql start
if [ -z "$(su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'ipbilling'\"")" ]; then
    su postgres -c "psql -c \"CREATE ROLE ipbilling LOGIN PASSWORD 'ipbilling'\" -c 'CREATE DATABASE ipbilling OWNER ipbilling'"
fi
PGPASSWORD=ipbilling PGOPTIONS='-c client_min_messages=warning' psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U ipbilling ipbilling -f db/schema.sql -f db/sample.sql
mkdir -p run
nginx -p "$root" -c nginx.conf -s stop 2>/dev/null || true
pkill -f "applications=/:$root/src" || true
PATH="$root/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9087 > run/fastcgi.log 2>&1 &
nginx -p "$root" -c nginx.conf
url=http://127.0.0.1:8087/IP_ipPackageBilling.aspx
curl -sf --retry 60 --retry-connrefused --retry-delay 1 -o /dev/null "$url"
echo "$url"
