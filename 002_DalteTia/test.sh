#!/usr/bin/env bash
# Builds the 002 library, its stand-ins (stubs/Unimake.SAT, the native stubs/satdevice) and runs its tests.
set -euo pipefail
cd "$(dirname "$0")"
command -v gcc >/dev/null || { echo "gcc is needed (apt-get install -y gcc)" >&2; exit 1; }
dotnet test tests/DalteTia.Tests.csproj --logger "console;verbosity=normal"
