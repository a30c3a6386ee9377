#!/usr/bin/env bash
# Builds and starts the site in the background (./start.sh), loads the tests' own data, runs the tests
# (tests/, xunit over HTTP), stops what it started and exits with the tests' status.
set -u
cd "$(dirname "$0")"
mkdir -p .run
./start.sh >.run/start.log 2>&1 &
site=$!
for _ in $(seq 300); do
    curl -fs -o /dev/null "http://127.0.0.1:8080/PrintBarcode.aspx?InvenID=1" && break
    kill -0 $site 2>/dev/null || break
    sleep 1
done
if mariadb -h127.0.0.1 -P3306 -upos -ppos pos <tests/data.sql; then
    dotnet test tests/Tests.vbproj 2>&1 | tee .run/test.log
    status=${PIPESTATUS[0]}
    summary=$(grep -oE 'Failed: +[0-9]+, Passed: +[0-9]+' .run/test.log | tail -1)
    [ -z "$summary" ] || echo "$summary" | awk -F'[:, ]+' '{print $4 " passed, " $2 " failed"}'
else
    cat .run/start.log
    status=1
fi
kill $site 2>/dev/null
wait $site 2>/dev/null
exit $status
