#!/bin/sh
# Builds everything, installs it into /Pronto (the tests read its data there), then runs the xunit
# projects (tests/CsTests, tests/VbTests) under Mono with a display. Each test file runs in its own
# test process: the program keeps its state per process (one RunPronto), as on the device.
set -e
cd "$(dirname "$0")"
./build.sh
./install.sh
export MONO_IOMAP=all
failed=""
for f in tests/*/*Tests.cs tests/*/*Tests.vb; do
  classes=$(grep -ohE '^\s*(Public |public |internal )?(sealed )?(Class|class) [A-Za-z0-9_]+Tests\b' "$f" | awk '{print $NF}')
  filter=$(for c in $classes; do printf 'FullyQualifiedName~%s.|' "$c"; done | sed 's/|$//')
  echo "== $f"
  # A test host that crashes (Mono, at times when the program shuts down) gets one more run; a failed test doesn't.
  ./with-display.sh dotnet test "$(dirname "$f")" -nologo --no-build --filter "$filter" "$@" > /tmp/test-run.log 2>&1 \
    || { cat /tmp/test-run.log; grep -q "Test host process crashed" /tmp/test-run.log \
         && ./with-display.sh dotnet test "$(dirname "$f")" -nologo --no-build --filter "$filter" "$@"; } \
    || failed="$failed $f"
  grep -E "Passed!|Failed!" /tmp/test-run.log || true
done
[ -z "$failed" ] || { echo "Failed:$failed"; exit 1; }
