#!/usr/bin/env bash
# Starts SK0305: sets up the database when needed, builds when needed, runs the program under Mono
# (under Xvfb where there is no display).
set -euo pipefail
cd "$(dirname "$0")"
pg_lsclusters -h 2>/dev/null | grep -q online || pg_ctlcluster "$(ls /usr/lib/postgresql | sort -n | tail -1)" main start
db/setup.sh sk0305
[ -f src/bin/Release/net48/SK0305.exe ] || dotnet build -v q -c Release src/SK0305.vbproj
export MONO_IOMAP=all
cd src/bin/Release/net48
if [ -n "${DISPLAY:-}" ]; then exec mono SK0305.exe "$@"; else exec xvfb-run -a -s "-screen 0 1280x1024x24" mono SK0305.exe "$@"; fi
