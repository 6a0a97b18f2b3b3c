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
rm -rf "$root/bin/results" && mkdir -p "$root/bin/results"
status=0
if [ $# -gt 0 ]; then
  mono "$runner" Tests.dll -parallel none -noshadow -xml "$root/bin/results/run.xml" "$@" || status=1
else
  # One runner process per test class: the 012 classes drive the screens on a thread with a message loop, and Mono's
  # WinForms keeps the state of one class's dialogs for the next. A class counts by its results: one that hangs (after
  # 300 s Mono prints its threads' stacks, then it is ended) or that Mono fails natively (its crash report can hang too)
  # runs once more, then counts as failed.
  for class in $(sed -n 's/^Public Class \([A-Za-z0-9_]*\).*/\1/p' "$root"/tests/*.vb); do
    # 007's workers compare times of day as text, and its tests' windows (hours around now) must not cross midnight.
    clock=(); [ "$class" = MelteRexTests ] && clock=(faketime -f "@$(date +%F) 12:00:00")
    # TellatraTests' map test leaves threads that Mono may fail the process on when it unloads the tests' domain: no
    # domain there; at exit the monitor's threads restart themselves and the runner ends non-zero after its results.
    domain=(); [ "$class" = TellatraTests ] && domain=(-noappdomain)
    for try in 1 2; do
      timeout -s QUIT -k 30 300 "${clock[@]}" mono "$runner" Tests.dll -parallel none -noshadow "${domain[@]}" -class "$class" -xml "$root/bin/results/$class.xml"
      [ -s "$root/bin/results/$class.xml" ] && break
      echo "$class: no results (ended or crashed), try $try"
    done
  done
fi
[ -n "${xvfb:-}" ] && kill "$xvfb"
[ -n "${smtp:-}" ] && kill "$smtp"
python3 - "$root"/tests/*.vb <<'PY'
import sys, re, os, xml.etree.ElementTree as ET
passed = failed = 0
classes = [m for f in sys.argv[1:] for m in re.findall(r"^Public Class (\w+)", open(f, encoding="utf-8-sig").read(), re.M)]
files = ["results/run.xml"] if os.path.exists("results/run.xml") else ["results/%s.xml" % c for c in classes]
for f in files:
    try:
        a = ET.parse(f).getroot().find("assembly")
        passed += int(a.get("passed")); failed += int(a.get("failed"))
    except Exception:
        failed += 1
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed else 0)
PY
[ $? -eq 0 ] || status=1
exit $status
