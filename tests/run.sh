#!/bin/bash
# Runs the test suite under Mono; the last line reads "N passed, N failed".
cd "$(dirname "$0")/.." || exit 1
export MONO_IOMAP="${MONO_IOMAP:-all}"
out=$(mktemp)
dotnet test tests/RenleTec.Tests "$@" 2>&1 | tee "$out"
status=${PIPESTATUS[0]}
summary=$(grep -E '(Passed|Failed)! +- Failed: +[0-9]+, Passed: +[0-9]+' "$out" | tail -1)
rm -f "$out"
failed=$(echo "$summary" | sed -nE 's/.*Failed: +([0-9]+),.*/\1/p')
passed=$(echo "$summary" | sed -nE 's/.*Passed: +([0-9]+),.*/\1/p')
echo "${passed:-0} passed, ${failed:-0} failed"
if [ "$status" -ne 0 ] || [ -z "$summary" ] || [ "${failed:-0}" -ne 0 ]; then exit 1; fi
