#!/usr/bin/env bash
# Builds everything, starts the stand-ins and runs the xunit tests under Mono on a virtual display.
# Ends with "N passed, N failed"; exits non-zero when a test failed or none ran.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build JKImportKiPKierowcy.slnx -v q -nologo || exit 1
bash stubs/start.sh 14330 || exit 1
home=$(mktemp -d)   # a registry (~/.mono/registry) and log folder of the tests' own
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)/xunit.console.exe
out=$(mktemp)
HOME=$home LANG=pl_PL.UTF-8 LC_ALL=pl_PL.UTF-8 MONO_IOMAP=all \
OPTIMA_SQL_CONNECTION="Data Source=127.0.0.1,14330;User ID=optima;Password=optima" \
  xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" tests/bin/Debug/net48/Tests.dll -noappdomain -parallel none -xml "$out" "$@"
python3 - "$out" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    a = ET.parse(sys.argv[1]).getroot().find("assembly")
    passed, failed = int(a.get("passed")), int(a.get("failed")) + int(a.get("errors", 0))
except Exception:
    passed, failed = 0, 1
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed or not passed else 0)
PY
