#!/bin/bash
# Starts PostgreSQL and the site on http://127.0.0.1:8080 (as root on Debian 12).
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main status > /dev/null || pg_ctlcluster 15 main start
if [ -z "$(runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'emr'")" ]; then
    runuser -u postgres -- psql -c "CREATE ROLE emr LOGIN PASSWORD 'emr'"
    runuser -u postgres -- createdb -O emr emr
    PGPASSWORD=emr psql -h localhost -U emr -d emr -f db/schema.sql
fi
dotnet build src/App.vbproj -nologo -v q
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
trap "kill $!" EXIT
nginx -p "$PWD" -c nginx.conf
