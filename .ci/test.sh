#!/usr/bin/env bash
# Installs what is needed (Mono, Xvfb, ...), builds all four parts and runs every test project.
# Ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")/.."

bash .ci/install.sh || exit 1
source .ci/env.sh

dotnet build AlreTix.slnx -nologo -v q || exit 1

passed=0; failed=0
for proj in tests/*/*.Tests.vbproj; do
  out=$(dotnet test "$proj" --no-build -nologo 2>&1); rc=$?
  echo "$out" | grep -vE '^\s*$' | tail -n 40
  p=$(echo "$out" | sed -n 's/.*Passed: *\([0-9]*\).*/\1/p' | tail -n1)
  f=$(echo "$out" | sed -n 's/.*Failed: *\([0-9]*\),.*/\1/p' | tail -n1)
  if [ -z "$p$f" ] && [ $rc -ne 0 ]; then f=1; fi
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
