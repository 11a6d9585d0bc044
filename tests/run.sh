#!/usr/bin/env bash
# Builds and runs every test under Xvfb. Mono's Windows Forms (X11 and libgdiplus) rarely dies
# natively (SIGSEGV) in a long run; a run whose test host crashed is run once more. A failing test
# is never run again: it fails the run.
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
log=$(mktemp)
for attempt in 1 2; do
  xvfb-run -a dotnet test CloudAdmin.sln "$@" 2>&1 | tee "$log"
  rc=${PIPESTATUS[0]}
  if [ "$rc" = 0 ] || ! grep -q "Test host process crashed" "$log" || grep -q "\[FAIL\]" "$log"; then break; fi
  echo "The test host crashed (Mono); running the tests again."
done
rm -f "$log"
exit "$rc"
