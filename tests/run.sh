#!/usr/bin/env bash
# Builds the site, serves a copy of it on a fresh database of its own on 127.0.0.1:$TEST_PORT (8090),
# runs the tests against it and stops it.
set -eu
top=$(cd "$(dirname "$0")/.." && pwd)
port=${TEST_PORT:-8090}
site=$(mktemp -d)
dotnet build "$top/src/App.vbproj" -nologo -v q
cp -r "$top/src/web.config" "$top/src/VitalsNsNew.aspx" "$top/src/bin" "$site/"
mkdir "$site/App_Data" && cp "$top/src/App_Data/Schema.sql" "$site/App_Data/"
WEB_ROOT=$site PORT=$port setsid bash "$top/start.sh" > "$site/start.log" 2>&1 &
server=$!
trap 'kill -- -$server 2>/dev/null; rm -rf "$site"' EXIT
for i in $(seq 60); do
    code=$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$port/SignIn.ashx" || true)
    [ "$code" = 000 ] || [ "$code" = 502 ] || break
    sleep 1
done
VITALS_URL=http://127.0.0.1:$port/ VITALS_DB=$site/App_Data/Vitals.db dotnet test "$top/tests/Tests.vbproj"
