#!/usr/bin/env bash
# Builds and starts the site as start.sh does (port 8180, a new database of its own), runs the
# tests in tests/ against it over HTTP, and stops it. Exits non-zero when a test fails.
# The SQL Server stand-in takes 127.0.0.1:1433: stop a running start.sh first.
set -uo pipefail
root=$(cd "$(dirname "$0")" && pwd)
work=$(mktemp -d)
export PORT=8180 DBDEMO_DATA="$work/DBDemo.db" SITE_URL="http://localhost:8180/"
"$root/start.sh" > "$work/site.log" 2>&1 &
site=$!
trap 'kill $site; wait $site; rm -rf "$work"' EXIT
for i in $(seq 180); do
    curl -sf -o /dev/null "${SITE_URL}BookMarkList.aspx" && break
    kill -0 $site 2>/dev/null || break
    sleep 1
done
curl -sf -o /dev/null "${SITE_URL}BookMarkList.aspx" || { echo "The site did not start:"; cat "$work/site.log"; exit 1; }
dotnet test "$root/tests" -nologo 2>&1 | tee "$work/test.log"
status=${PIPESTATUS[0]}
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\).*/\2 passed, \1 failed/p' "$work/test.log"
exit $status
