#!/usr/bin/env bash
# Builds every project into bin/ and runs every test under Mono; exits non-zero when one fails.
set -euo pipefail
cd "$(dirname "$0")"
# The window's tests need a display: without one, run on a virtual one.
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a "$0" "$@"; fi
for project in stubs/SqlServer/SqlServerStandIn.vbproj stubs/SourceSafe/SourceSafe.vbproj \
    003_CArchUtilLib/src/CArchUtilLib.vbproj 001_ArchCon/src/ArchCon.vbproj 002_ArchWin/src/ArchWin.vbproj \
    tests/ArchTests.vbproj; do
  dotnet build "$project" -nologo -v quiet -clp:ErrorsOnly
done
cd bin
MONO_IOMAP=all mono xunit.console.exe ArchTests.dll -noshadow
