#!/bin/bash
# Builds both programs and the tests, then runs the tests under Mono and Xvfb in a fresh home
# folder (settings, registry, key container, Desktop), so every run starts as a first run.
set -eu
cd "$(dirname "$0")/.."
dotnet build tests/AutoCrypto.Tests/AutoCrypto.Tests.vbproj -nologo -v q -clp:ErrorsOnly
# The runner is copied beside the programs so that they find their own folder as when started.
out=tests/AutoCrypto.Tests/bin/Debug/net48
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$out"/
testhome=$(mktemp -d)
result=$(mktemp)
status=0
HOME="$testhome" MONO_IOMAP=all timeout 1200 xvfb-run -a -s "-screen 0 1280x1024x24" \
  mono "$out"/xunit.console.exe "$out"/AutoCrypto.Tests.dll -noappdomain -parallel none -xml "$result" || status=$?
python3 - "$result" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
PY
rm -rf "$testhome" "$result"
exit $status
