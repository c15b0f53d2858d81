#!/usr/bin/env bash
# Builds every part and runs every test (the stand-ins started first).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export PATH="$PWD/stubs/notepad:$PATH"
dotnet build Solution.slnx
dotnet test Solution.slnx --no-build
