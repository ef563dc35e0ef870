#!/usr/bin/env bash
# Builds everything and runs all tests (tests/RenleTec.Tests under Mono) against the database
# deployed through the SQL Server stand-in; ends with the line "N passed, N failed".
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
scripts/services.sh
exec tests/run.sh
