#!/usr/bin/env bash
# Builds the program and its tests, starts the SQL Server stand-in on a fresh database and runs the
# VB tests under Mono and Xvfb. Prints "N passed, N failed" and exits non-zero on a failure.
set -uo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
root="$(cd "$here/.." && pwd)"
port="${TEST_SQL_PORT:-$((20000 + RANDOM % 20000))}"
dotnet build "$here/tests/PisCofins.Tests.vbproj" -nologo -v q || exit 1
work="$(mktemp -d)"
sed "s/^Servidor=.*/Servidor=127.0.0.1,$port\r/" "$here/siga2.ini" > "$work/siga2.ini"
SQLSERVER_LOG="$work/sql.log" SQLSERVER_PID="$work/sql.pid" bash "$root/stubs/SqlServer/run.sh" "$port" --db "$work/erp.sqlite" || exit 1
trap 'kill "$(cat "$work/sql.pid")" 2>/dev/null' EXIT
runner="$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 2>/dev/null || ls -d /opt/nuget/packages/xunit.runner.console/2.9.3/tools/net48)"
cd "$work"
WINDIR="$work" LANG=pt_BR.UTF-8 xvfb-run -a mono "$runner/xunit.console.exe" "$here/tests/bin/Debug/net48/PisCofins.Tests.dll" -noshadow -parallel none ${TEST_FILTER:-} | tee "$work/out.txt"
rc=${PIPESTATUS[0]}
line=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" "$work/out.txt" | tail -1)
total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); failed=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
[ -n "$line" ] && echo "001: $((total - failed)) passed, $failed failed"
exit $rc
