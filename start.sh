#!/usr/bin/env bash
# Starts the host stand-in (stubs/RKVView) with the plug-ins, the demo database and the demo
# drawing. Installs mono, Xvfb and PostgreSQL when missing; without a display it runs inside Xvfb.
set -euo pipefail
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
export MONO_IOMAP=all
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v pg_ctlcluster >/dev/null; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth postgresql >/dev/null
fi
bash "$here/stubs/db/setup.sh" --demo
dotnet build "$here/stubs/RKVView/RKVView.vbproj" -c Release -nologo -v q
work="${TMPDIR:-/tmp}/rkvview-demo"
mkdir -p "$work"
sed "s#DEMO_DIR#$work#g" "$here/stubs/RKVView/demo.settings" > "$work/demo.settings"
cp "$here/stubs/RKVView/demo.rkvv" "$work/demo.rkvv"
cp "$here/stubs/RKVView/demo.ifc" "$work/demo.ifc"
# the demo documents the demo links name (their paths are relative to the work folder)
mkdir -p "$work/documents"
cp "$here/stubs/RKVView/documents/"* "$work/documents/"
cd "$work"
# reports folder: the demo reports, and the template folders of the report designer
mkdir -p "$work/Reports/Word" "$work/Reports/Excel"
cp "$here"/stubs/RKVView/Reports/*.sql "$work/Reports/"
exe="$here/stubs/RKVView/bin/Release/net48/RKVView.exe"
if [ -n "${DISPLAY:-}" ]; then
    exec mono "$exe" "$work/demo.settings" "$work/demo.rkvv"
else
    exec xvfb-run -a mono "$exe" "$work/demo.settings" "$work/demo.rkvv"
fi
