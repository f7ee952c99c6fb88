#!/bin/bash
# Builds the site, creates its database and serves it on http://127.0.0.1:8080/ until stopped;
# "./run.sh test" runs the tests against it instead.
set -e
cd "$(dirname "$0")"
dotnet build src
rm -f src/App_Data/samm.db
sqlite3 src/App_Data/samm.db < src/App_Data/samm.sql
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
nginx -p "$PWD" -c nginx.conf -g "daemon off;" &
trap 'kill %1 %2' EXIT
until (: >/dev/tcp/127.0.0.1/9000) 2>/dev/null; do sleep 1; done
if [ "$1" = test ]; then dotnet test tests; else wait; fi
