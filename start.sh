#!/usr/bin/env bash
# Builds, loads the database afresh and serves src/ with Mono's ASP.NET: fastcgi-mono-server4
# behind nginx on 127.0.0.1:8080. Stopping this script stops both.
set -euo pipefail
cd "$(dirname "$0")"
export PATH="$PWD/stubs:$PATH"
dotnet build src
db/setup.sh
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
fastcgi=$!
nginx -p "$PWD/" -c host/nginx.conf -e stderr &
web=$!
trap 'kill $fastcgi $web; wait' EXIT
trap 'exit 0' INT TERM
echo "Open http://127.0.0.1:8080/Default.aspx"
wait
