#!/usr/bin/env bash
# Builds Backend.sln and runs every test assembly under tests/ with xunit under Mono (in a
# virtual X display, for the Windows Forms tests). Needs MariaDB started and set up
# (start-mariadb.sh, eTimeTrackLiteLibrary/setup-db.sh). Prints "N passed, N failed" last.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Backend.sln -v q -nologo || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
results=$(mktemp -d)
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  xvfb-run -a mono "$runner" "$dll" -noshadow -parallel none -xml "$results/$(basename "$dll").xml"
done
python3 - "$results" <<'PY'
import glob, sys, xml.etree.ElementTree as ET
passed = failed = skipped = 0
for f in glob.glob(sys.argv[1] + "/*.xml"):
    for a in ET.parse(f).getroot().iter("assembly"):
        passed += int(a.get("passed", 0)); failed += int(a.get("failed", 0)) + int(a.get("errors", 0)); skipped += int(a.get("skipped", 0))
print(f"{passed} passed, {failed} failed" + (f", {skipped} skipped" if skipped else ""))
sys.exit(1 if failed or not passed else 0)
PY
