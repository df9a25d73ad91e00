#!/bin/bash
# Builds everything (native stand-ins included) and runs every test project under Xvfb,
# then prints one line "N passed, N failed" for the whole run.
cd "$(dirname "$0")"
dotnet build FrontEnd.sln -v q -nologo || exit 1
export MONO_IOMAP=all
log=$(mktemp)
xvfb-run -a dotnet test FrontEnd.sln --no-build -nologo 2>&1 | tee "$log"
status=${PIPESTATUS[0]}
grep -E '^(Passed|Failed)! ' "$log" | awk -F'[:,]' '{ f += $2; p += $4 } END { print p + 0 " passed, " f + 0 " failed" }'
rm -f "$log"
exit $status
