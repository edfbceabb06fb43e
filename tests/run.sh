#!/usr/bin/env bash
# The project's test command: builds the solution and runs every test project under Mono and
# Xvfb. Its last line is "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
bash tests/make-cert.sh
bash stubs/registry/install.sh
log=$(mktemp)
if dotnet build Security.sln -v q -nologo > "$log" 2>&1; then
  xvfb-run -a dotnet test Security.sln --no-build --blame-hang-timeout 120s 2>&1 | tee "$log"
  rc=${PIPESTATUS[0]}
else
  cat "$log"; rc=1
fi
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
[ "$rc" -ne 0 ] && [ "$failed" -eq 0 ] && failed=1
rm -f "$log"
echo "$passed passed, $failed failed"
exit "$rc"
