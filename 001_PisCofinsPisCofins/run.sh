#!/usr/bin/env bash
# Starts the program: the SQL Server stand-in (stubs/SqlServer) on the port that siga2.ini names, on a
# fresh database with db/schema.sql and the sample rows of db/dados-exemplo.sql, Xvfb when there is no
# display, then the program under Mono. The generated file lands in ./C:/SpedPisCofins/ under the
# working directory.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
dotnet build "$here/src/PisCofinsPisCofins.vbproj" -nologo -v q
port="$(grep -o '^Servidor=[^,]*,[0-9]*' "$here/siga2.ini" | grep -o '[0-9]*$')"
work="$(mktemp -d)"
SQLSERVER_LOG="$work/sql.log" SQLSERVER_PID="$work/sql.pid" bash "$here/../stubs/SqlServer/run.sh" "$port" --db "$work/erp.sqlite" --data "$here/db/dados-exemplo.sql"
trap 'kill "$(cat "$work/sql.pid")" 2>/dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :77 -screen 0 1280x800x24 >/dev/null 2>&1 &
  export DISPLAY=:77
  sleep 1
fi
WINDIR="$here" LANG=pt_BR.UTF-8 mono "$here/src/bin/Debug/net48/PisCofinsPisCofins.exe"
