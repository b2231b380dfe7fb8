#!/usr/bin/env bash
# Builds everything and runs all tests under Mono and Xvfb; ends with the plain line "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build ALTEREL-bralano.slnx -nologo -v q 2>&1 | grep -E "error|Build succeeded" ; [ "${PIPESTATUS[0]}" = 0 ] || { echo "0 passed, 1 failed"; exit 1; }
rm -rf TestResults; passed=0; failed=0; rc=0
for proj in tests/*/*.vbproj; do
  name=$(basename "$proj" .vbproj)
  timeout 1500 xvfb-run -a dotnet test "$proj" --no-build --logger "trx;LogFileName=$name.trx" --results-directory TestResults 2>&1 | grep -vE "^\s*$" | tail -5 || true
  trx="TestResults/$name.trx"
  if [ -f "$trx" ]; then
    p=$(grep -o 'passed="[0-9]*"' "$trx" | head -1 | grep -o '[0-9]*'); f=$(grep -o 'failed="[0-9]*"' "$trx" | head -1 | grep -o '[0-9]*')
    passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
  else failed=$((failed + 1)); fi
done
echo "$passed passed, $failed failed"
[ "$failed" = 0 ]
