#!/usr/bin/env bash
# Builds the solution and runs every test project under Mono and Xvfb.
# Ends with a line "N passed, N failed"; exits non-zero on any failure.
set -uo pipefail
cd "$(dirname "$0")/.."
bash scripts/install.sh || exit 1
# One X server for every test project (Windows Forms needs a display).
[ -n "${DISPLAY:-}" ] || exec xvfb-run -a bash scripts/test.sh "$@"
if [ -f scripts/services.sh ]; then
  trap 'bash scripts/services.sh stop' EXIT
  bash scripts/services.sh start || exit 1
fi
export MONO_IOMAP=all
status=0
dotnet build PosBackOffice.slnx -nologo || status=1
log=$(mktemp)
passed=0; failed=0
for proj in tests/*/*.??proj; do
  for attempt in 1 2 3 4 5; do
    dotnet test "$proj" -nologo 2>&1 | tee "$log"
    rc=${PIPESTATUS[0]}
    # Xvfb now and then refuses a new X connection (XOpenDisplay fails): that run says nothing of the tests.
    [ "$rc" -ne 0 ] && [ "$attempt" -lt 5 ] && grep -q "Could not open display" "$log" || break
    echo "$proj: the X server refused the connection; running it again"
    sleep 2
  done
  counts=$(sed -nE 's/.*Failed: +([0-9]+), Passed: +([0-9]+),.*/\1 \2/p' "$log" | tail -1)
  if [ -n "$counts" ]; then
    failed=$((failed + ${counts% *})); passed=$((passed + ${counts#* }))
  fi
  if [ "$rc" -ne 0 ]; then
    status=1
    [ -z "$counts" ] || [ "${counts% *}" -eq 0 ] && { echo "$proj: dotnet test failed"; failed=$((failed + 1)); }
  fi
done
rm -f "$log"
[ "$passed" -gt 0 ] || status=1
echo "$passed passed, $failed failed"
exit $status
