#!/usr/bin/env bash
# Builds everything and runs all tests under Mono (inside Xvfb for the WinForms parts).
# Needs: dotnet SDK, mono-complete, xvfb, PostgreSQL 15 (stubs/db/setup.sh loads the schema).
set -euo pipefail
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
export MONO_IOMAP=all
bash "$here/stubs/db/setup.sh"
dotnet build "$here/tests/GarlaRen.Tests/GarlaRen.Tests.vbproj" -c Release -nologo -v q
out="$here/tests/GarlaRen.Tests/bin/Release/net48"
runner="$(ls -d "$HOME"/.nuget/packages/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe)"
log="$(mktemp)"
# the tests run with a home of their own, so that no saved state of Mono's dialogs (~/.mono) carries over
testhome="$(mktemp -d)"
set +e
HOME="$testhome" timeout 1500 xvfb-run -a mono "$runner" "$out/GarlaRen.Tests.dll" -parallel none -noshadow "$@" 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
set -e
# the plain closing line: N passed, N failed
total=$(grep -oE 'Total: [0-9]+' "$log" | tail -1 | grep -oE '[0-9]+' || echo 0)
failed=$(grep -oE 'Failed: [0-9]+' "$log" | tail -1 | grep -oE '[0-9]+' || echo 0)
skipped=$(grep -oE 'Skipped: [0-9]+' "$log" | tail -1 | grep -oE '[0-9]+' || echo 0)
rm -rf "$log" "$testhome"
echo "$((total - failed - skipped)) passed, $failed failed, $skipped skipped"
exit $rc
