#!/usr/bin/env bash
# Builds every part (RenreDex.sln) and runs the tests under Mono, with a virtual display where none is set.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build RenreDex.sln -nologo -v q -clp:ErrorsOnly
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
xml="$(mktemp -d)/results.xml"
x=""; [ -n "${DISPLAY:-}" ] || x="xvfb-run -a"
status=0
MONO_IOMAP=all $x mono "$runner" tests/RenreDex.Tests/bin/Debug/RenreDex.Tests.dll -noappdomain -xml "$xml" || status=$?
if [ -f "$xml" ]; then
  python3 - "$xml" <<'PY'
import sys, xml.etree.ElementTree as E
a = E.parse(sys.argv[1]).getroot().find("assembly")
print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
PY
fi
exit $status
