#!/usr/bin/env bash
# Stand-in for SQL Server: builds stubs/SqlServer and starts it in the background on 127.0.0.1:PORT.
# Usage: stubs/SqlServer/run.sh PORT [--db file.sqlite] [--schema schema.sql] [--data data.sql] [--verbose]
# The schema defaults to 001_PisCofinsPisCofins/db/schema.sql; without --db each start gets a fresh database.
# Returns once the server listens; its pid goes to $SQLSERVER_PID (default stubs/SqlServer/sqlserver.pid) and
# its output to $SQLSERVER_LOG (default stubs/SqlServer/sqlserver.log). Stop it with: kill "$(cat <pid file>)".
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
root="$(cd "$here/../.." && pwd)"
port="${1:?usage: run.sh PORT [--db file.sqlite] [--schema schema.sql] [--data data.sql] [--verbose]}"
shift
args=("$@")
schema="$root/001_PisCofinsPisCofins/db/schema.sql"
if [[ " $* " != *" --schema "* && -f "$schema" ]]; then args+=(--schema "$schema"); fi
log="${SQLSERVER_LOG:-$here/sqlserver.log}"
pidf="${SQLSERVER_PID:-$here/sqlserver.pid}"
dll="$here/bin/out/SqlServer.dll"
# One build at a time, and only when a source is newer than the last build.
exec 9>"$here/.build.lock"
flock 9
if [[ ! -f "$dll" || -n "$(find "$here" -maxdepth 1 -newer "$dll" \( -name '*.cs' -o -name '*.csproj' \))" ]]; then
  out="$(dotnet build "$here/SqlServer.csproj" -c Release -o "$here/bin/out" -nologo 2>&1)" || { echo "$out" >&2; exit 1; }
fi
flock -u 9
dotnet "$dll" --port "$port" "${args[@]}" >"$log" 2>&1 &
pid=$!
echo "$pid" >"$pidf"
for _ in $(seq 1 150); do
  if grep -q "listening on" "$log"; then
    echo "SqlServer stand-in ready on 127.0.0.1:$port (pid $pid, log $log)"
    exit 0
  fi
  kill -0 "$pid" 2>/dev/null || break
  sleep 0.2
done
cat "$log" >&2
echo "SqlServer stand-in did not start" >&2
exit 1
