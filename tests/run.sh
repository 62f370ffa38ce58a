#!/usr/bin/env bash
# Builds every project (parts, examples, tests) and runs every test under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build ministatnet.slnx
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
log=$(mktemp)
trap 'rm -f "$log"' EXIT
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/*/bin/Debug/net48/*Tests.dll | tee "$log"
awk '/GRAND TOTAL:/ { print $3 - $4 - $5 - $6 " passed, " $4 + $5 " failed, " $6 " skipped" }' "$log"
