#!/usr/bin/env bash
# Runs one example by name: bash scripts/example.sh appxml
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
  *) echo "usage: bash scripts/example.sh appxml|xmlutility" >&2; exit 2 ;;
esac
