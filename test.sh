#!/usr/bin/env bash
# Compila todos los proyectos y pasa las pruebas de RenmeVex y GetStrokes con mono.
# Sin DISPLAY arranca su propio Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build RenmeVex.slnx -nologo -v q
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :77 -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 &
  xvfb=$!
  trap 'kill $xvfb 2>/dev/null || true' EXIT
  export DISPLAY=:77
  sleep 2
fi
export MONO_IOMAP=all
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
status=0
for pruebas in RenmeVex/tests/bin/Debug/RenmeVex.Tests.dll GetStrokes/tests/bin/Debug/GetStrokes.Tests.dll; do
  [ -f "$pruebas" ] || continue
  mono "$runner" "$pruebas" -xml "${pruebas%.dll}.xml" || status=1
done
python3 - GetStrokes/tests/bin/Debug/*.xml RenmeVex/tests/bin/Debug/*.xml <<'PY'
import sys, xml.etree.ElementTree as ET, os
total = failed = skipped = 0
for f in sys.argv[1:]:
    if os.path.exists(f):
        for a in ET.parse(f).getroot().iter('assembly'):
            total += int(a.get('total')); failed += int(a.get('failed')) + int(a.get('errors', 0)); skipped += int(a.get('skipped'))
print(f"{total - failed - skipped} passed, {failed} failed, {skipped} skipped")
PY
exit $status
