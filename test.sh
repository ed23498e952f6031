#!/usr/bin/env bash
# Builds and runs every test: loads the database afresh, runs the xunit tests under Mono, then
# serves the web page and requests it.
set -euo pipefail
cd "$(dirname "$0")"
export PATH="$PWD/stubs:$PATH"
db/setup.sh
dotnet test tests/TransformXml.Tests

# The web page, served the way start.sh serves it: status 200, the form form1, and nothing
# logged by the program (it logs only its failures).
log=$(mktemp)
page=$(mktemp)
trap 'rm -f "$log" "$page"' EXIT
./start.sh > "$log" 2>&1 &
host=$!
status=000
for _ in $(seq 90); do
    sleep 2
    status=$(curl -s -o "$page" -w '%{http_code}' http://127.0.0.1:8080/Default.aspx) || true
    [ "$status" = 200 ] && break
done
kill "$host"
wait "$host" || true
if [ "$status" = 200 ] && grep -q 'id="form1"' "$page" && ! grep -q clsLog4Net "$log"; then
    echo "Web page: passed (status 200, form form1, no error logged)"
else
    cat "$log" "$page"
    echo "Web page: failed (status $status)"
    exit 1
fi
