#!/usr/bin/env bash
# Builds every part and runs every test under mono, with the stand-ins that the tests use
# (feed host on 127.0.0.1:8082, SQL Server stand-in on 127.0.0.1:1433); prints "N passed, N failed".
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
cd "$ROOT"
if ! command -v mono >/dev/null || ! command -v nginx >/dev/null || ! command -v fastcgi-mono-server4 >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mono-fastcgi-server4 nginx-light >/dev/null
fi
TESTS=(tests/AtomTests/AtomTests.csproj tests/SamplesSamplesAtomTests/SamplesSamplesAtomTests.vbproj)
for project in AtomConvert/Example/AtomConvertExample.csproj SamplesSamplesAtom/SamplesSamplesAtom.vbproj "${TESTS[@]}"; do
  dotnet build -nologo -v q "$project"
done

bash run.sh stubs &
STUBS=$!
trap 'kill $STUBS 2>/dev/null; wait $STUBS 2>/dev/null || true' EXIT
for _ in $(seq 1 120); do
  if curl -s -o /dev/null http://127.0.0.1:8082/ && (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then break; fi
  sleep 1
done

RUNNER="$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
RESULTS=$(mktemp)
status=0
mono "$RUNNER" tests/AtomTests/bin/AtomTests.dll tests/SamplesSamplesAtomTests/bin/SamplesSamplesAtomTests.dll \
  -noshadow | tee "$RESULTS" || status=$?
total=0; failed=0; skipped=0
while read -r t e f s; do
  total=$((total + t)); failed=$((failed + f + e)); skipped=$((skipped + s))
done < <(sed -n 's/.*Total: *\([0-9]*\), Errors: *\([0-9]*\), Failed: *\([0-9]*\), Skipped: *\([0-9]*\).*/\1 \2 \3 \4/p' "$RESULTS")
echo "$((total - failed - skipped)) passed, $failed failed, $skipped skipped"
[ "$total" -gt 0 ] && [ "$failed" -eq 0 ] && [ "$status" -eq 0 ]
