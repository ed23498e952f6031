#!/usr/bin/env bash
# Builds and runs every test: loads the database afresh, then runs the xunit tests under Mono.
set -euo pipefail
cd "$(dirname "$0")"
export PATH="$PWD/stubs:$PATH"
db/setup.sh
dotnet test tests/TransformXml.Tests
