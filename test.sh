#!/usr/bin/env bash
# README's test command: builds everything, then runs every test assembly under Mono on an
# Xvfb display. Last line: "N passed, N failed"; exits non-zero on any failure.
set -uo pipefail
cd "$(dirname "$0")"
bash build.sh || { echo "0 passed, 1 failed"; exit 1; }
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :97 -screen 0 1280x1024x24 >/dev/null 2>&1 & xvfb=$!
  trap 'kill $xvfb 2>/dev/null' EXIT
  export DISPLAY=:97; sleep 1
fi
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
tests=(
  003_TrustInstaller/tests/bin/Debug/net48/TrustInstaller.Tests.dll
  001_Marshalling/tests/bin/Debug/net48/Marshalling.Tests.dll
  004_ExcelJSVR2007/tests/bin/Debug/net48/ExcelJSVR2007.Tests.dll
  002_PPointJSVR2007/tests/bin/Debug/net48/PPointJSVR2007.Tests.dll
  005_WordJSVR2007/tests/bin/Debug/net48/WordJSVR2007.Tests.dll
)
passed=0; failed=0
for t in "${tests[@]}"; do
  out=$(mono "$runner" "$t" -parallel none -noshadow 2>&1); rc=$?
  echo "$out"
  line=$(grep -E 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' <<<"$out" | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); continue; fi
  total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line")
  errs=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line")
  fails=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line")
  skips=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
  passed=$((passed + total - fails - skips)); failed=$((failed + fails + errs))
  [ $rc -eq 0 ] || [ $((fails + errs)) -gt 0 ] || failed=$((failed + 1))
done
echo "$passed passed, $failed failed"
[ $failed -eq 0 ]
