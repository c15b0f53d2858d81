#!/usr/bin/env bash
# Builds every part and runs every test (the stand-ins started first).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export PATH="$PWD/stubs/notepad:$PATH"
dotnet build Solution.slnx
bash stubs/SqlServer/start.sh 14330
trap 'kill $(cat "${TMPDIR:-/tmp}/sqlserver-standin-14330.pid") 2>/dev/null || true' EXIT
dotnet test Solution.slnx --no-build
