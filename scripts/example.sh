#!/usr/bin/env bash
# Runs one example by name: bash scripts/example.sh appxml|xmlutility|clsprint
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
run() { # project folder, program name
  bash scripts/install.sh
  dotnet build "examples/$1" -nologo -v q -clp:NoSummary
  mono "examples/$1/bin/Debug/net48/$2.exe"
}
case "${1:-}" in
  appxml) run AppXmlExample AppXmlExample ;;
  xmlutility) # needs the database: services started, sample rows loaded
    trap 'bash scripts/services.sh stop' EXIT
    bash scripts/services.sh start
    mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe --load examples/XMLUtilityExample/SampleRows.sql
    run XMLUtilityExample XMLUtilityExample ;;
  clsprint) # needs the database and a display: the program loads its SampleData.sql, then prints a KOT and a coupon
    trap 'bash scripts/services.sh stop' EXIT
    bash scripts/install.sh
    bash scripts/services.sh start
    dotnet build examples/clsPrintExample -nologo -v q -clp:NoSummary
    xvfb-run -a mono examples/clsPrintExample/bin/Debug/net48/clsPrintExample.exe ;;
  *) echo "usage: bash scripts/example.sh appxml|xmlutility|clsprint" >&2; exit 2 ;;
esac
