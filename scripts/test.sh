#!/usr/bin/env bash
# Builds the solution and runs every test project (dotnet test, net48 under Mono). Ends with one line
# "tests: N passed, N failed" summed over the runner's per-assembly summaries; exits non-zero if the build
# failed, a test failed or the runner failed.
set -uo pipefail

ROOT=$(cd "$(dirname "$0")/.." && pwd)
cd "$ROOT"
log=$(mktemp)
trap 'rm -f "$log"' EXIT

if ! dotnet build Autoprov.slnx -nologo -v:q; then
    echo "build failed"
    echo "tests: 0 passed, 0 failed"
    exit 1
fi

dotnet test Autoprov.slnx --no-build -nologo 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}

summary=$(grep -E '^\s*(Passed|Failed)!\s+- Failed:' "$log" | sed -E 's/.*Failed: *([0-9]+), Passed: *([0-9]+).*/\2 \1/')
passed=$(awk '{p += $1} END {print p + 0}' <<<"$summary")
failed=$(awk '{f += $2} END {print f + 0}' <<<"$summary")
if [ "$rc" -ne 0 ] && [ "$failed" -eq 0 ]; then echo "test runner failed (exit $rc)"; fi
echo "tests: $passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ]
