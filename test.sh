#!/usr/bin/env bash
# Restores and builds every project, then runs all tests; the last line is "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
log=$(mktemp -d)
if ! dotnet build DalreLia.slnx -nologo -v q -clp:ErrorsOnly; then echo "0 passed, 1 failed"; exit 1; fi
passed=0; failed=0
# 001: the label library's tests (C#, xunit, dotnet test)
dotnet test 001_ValtatiaRetailMobilityLabelLayou/tests --no-build -nologo -v q | tee "$log/001.txt"
p=$(grep -oE 'Passed: +[0-9]+' "$log/001.txt" | grep -oE '[0-9]+' | tail -1); f=$(grep -oE 'Failed: +[0-9]+' "$log/001.txt" | grep -oE '[0-9]+' | tail -1)
[ -z "$p$f" ] && f=1
passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
# 002: the VB program's tests (xunit 2 console runner under Mono and Xvfb), against the SQL Server stand-in
db=$(mktemp -d)
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 "$db" >"$log/sql.txt" 2>&1 &
sqlpid=$!
sleep 2
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48*/xunit.console.exe | head -1)
# The tests write settings.xml: as root they get a private folder over the program's settings folder
isolate() {
  if mkdir -p /usr/share/Valtatia 2>/dev/null && unshare -m true 2>/dev/null; then
    unshare -m sh -c 'mount --bind "$0" /usr/share/Valtatia && exec "$@"' "$(mktemp -d)" "$@"
  else "$@"; fi
}
DALRELIA_TEST_SQL="Data Source=127.0.0.1,14330;Initial Catalog=DalreLiaTest;User ID=sa;Password=test" \
  isolate xvfb-run -a mono "$runner" 002_DalreLia/tests/bin/Debug/net48/DalreLia.Tests.dll -noshadow | tee "$log/002.txt"
kill $sqlpid 2>/dev/null
t=$(grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' "$log/002.txt" | tail -1)
if [ -z "$t" ]; then failed=$((failed + 1)); else
  set -- $(echo "$t" | grep -oE '[0-9]+'); passed=$((passed + $1 - $2 - $3)); failed=$((failed + $2 + $3)); fi
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
