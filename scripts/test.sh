#!/usr/bin/env bash
# Builds every project and runs the tests (xunit under Mono).
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Excise.sln -nologo -v q
dotnet test Excise.sln --no-build -nologo
