#!/usr/bin/env bash
# The project's test command: builds the solution and runs every test project under Mono and
# Xvfb. Its last line is "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
bash tests/make-cert.sh
bash stubs/registry/install.sh
# The SQL Server stand-in (stubs/TdsServer) on a free port, GarbeVik's schema loaded; stopped on exit.
db=$(mktemp) tds=$(mktemp)
dotnet build stubs/TdsServer -v q -nologo > "$tds" 2>&1 || cat "$tds"
dotnet stubs/TdsServer/bin/Debug/net10.0/TdsServer.dll 0 "$db" 002_GarbeVik/src/sql/schema.sql > "$tds" 2>&1 &
tds_pid=$!
trap 'kill $tds_pid; rm -f "$db" "$tds"' EXIT
for _ in $(seq 150); do grep -q "TdsServer on" "$tds" && break; sleep 0.2; done
export GARBEVIK_SQL_SERVER=$(grep -o "127.0.0.1,[0-9]*" "$tds")
log=$(mktemp)
if dotnet build Security.sln -v q -nologo > "$log" 2>&1; then
  # -m:1: one test assembly at a time (Mono's key store and the dialogs are not safe in parallel).
  xvfb-run -a dotnet test Security.sln --no-build -m:1 --blame-hang-timeout 120s 2>&1 | tee "$log"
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
