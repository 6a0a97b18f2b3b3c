#!/usr/bin/env bash
# Sets up the machine, builds every project in the solution and runs all tests under Mono and Xvfb.
# Ends with "N passed, N failed"; exits non-zero when a test fails.
set -uo pipefail
cd "$(dirname "$0")/.."
root=$(pwd)
bash scripts/setup.sh || exit 1
dotnet build backend.slnx -nologo -v q 2>&1 | grep -E "error|Build succeeded" | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "build failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :97 -screen 0 1280x1024x24 >/dev/null 2>&1 & xvfb=$!
  export DISPLAY=:97
  sleep 1
fi
# The SMTP stand-in, unless one already listens.
if ! (exec 3<>/dev/tcp/127.0.0.1/2525) 2>/dev/null; then
  /usr/bin/python3 -W ignore stubs/Smtp/serve.py >/tmp/tellatra_smtp.log 2>&1 & smtp=$!
fi
cd bin
rm -f "$root/bin/results.xml"
mono "$runner" Tests.dll -parallel none -noshadow -xml "$root/bin/results.xml" "$@"
status=$?
[ -n "${xvfb:-}" ] && kill "$xvfb"
[ -n "${smtp:-}" ] && kill "$smtp"
python3 - "$root/bin/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    a = ET.parse(sys.argv[1]).getroot().find("assembly")
    print(f"{a.get('passed')} passed, {a.get('failed')} failed")
except Exception as e:
    print("0 passed, 1 failed")
PY
exit $status
