#!/usr/bin/env bash
# Builds everything and runs all tests against a local PostgreSQL test database (sk0305_test, or
# $SK0305_TEST_DB) under Xvfb. An argument runs only the tests whose full name matches it (a
# regular expression).
set -euo pipefail
cd "$(dirname "$0")"
pg_lsclusters -h 2>/dev/null | grep -q online || pg_ctlcluster "$(ls /usr/lib/postgresql | sort -n | tail -1)" main start
export SK0305_TEST_DB=${SK0305_TEST_DB:-sk0305_test}
db/setup.sh "$SK0305_TEST_DB"
dotnet build -v q -nologo tests/SK0305.Tests.vbproj > build.log || { grep -E "error" build.log; exit 1; }
cd tests/bin/Debug/net48
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono SK0305.Tests.exe "$@"
