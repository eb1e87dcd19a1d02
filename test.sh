#!/usr/bin/env bash
# Builds and runs every test of the repository: 002_DalteTia (C#, dotnet test) and
# 001_PisCofinsPisCofins (VB under Mono and Xvfb). Ends with one line "N passed, N failed".
cd "$(dirname "$0")"
out="$(mktemp)"
bash 002_DalteTia/test.sh 2>&1 | tee "$out"; rc=${PIPESTATUS[0]}
bash 001_PisCofinsPisCofins/test.sh 2>&1 | tee -a "$out"; [ "${PIPESTATUS[0]}" = 0 ] || rc=1
p2=$(grep -oE "Passed: +[0-9]+" "$out" | tail -1 | grep -oE "[0-9]+"); f2=$(grep -oE "Failed: +[0-9]+," "$out" | tail -1 | grep -oE "[0-9]+")
p1=$(grep -oE "^001: [0-9]+ passed" "$out" | grep -oE "[0-9]+ passed" | grep -oE "[0-9]+"); f1=$(grep -oE "^001: [0-9]+ passed, [0-9]+ failed" "$out" | grep -oE "[0-9]+ failed" | grep -oE "[0-9]+")
[ -n "$p1" ] && [ -n "$p2" ] || rc=1
echo "$(( ${p1:-0} + ${p2:-0} )) passed, $(( ${f1:-0} + ${f2:-0} )) failed"
exit $rc
