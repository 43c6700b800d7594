#!/bin/bash
# Builds the solution and runs every test assembly under tests/ with xunit's console runner on Mono.
set -o pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Security.sln -v q -nologo || exit 1

if [ -z "$DISPLAY" ]; then
	for n in $(seq 90 120); do
		if [ ! -e /tmp/.X11-unix/X$n ] && [ ! -e /tmp/.X$n-lock ]; then break; fi
	done
	Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 &
	XVFB_PID=$!
	trap 'kill $XVFB_PID 2>/dev/null' EXIT
	export DISPLAY=:$n
	sleep 1
fi

RUNNER=$(ls ${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe)
DLLS=""
for proj in tests/*/*.*proj; do
	name=$(basename "$proj"); name=${name%.*}
	DLLS="$DLLS $(dirname "$proj")/bin/Debug/net48/$name.dll"
done
mono "$RUNNER" $DLLS -noshadow -parallel none 2>&1 | tee /tmp/xunit-$$.log
status=${PIPESTATUS[0]}
passed=0; failed=0
while read -r t e f k; do
	failed=$((failed + e + f)); passed=$((passed + t - f - k))
done < <(sed -nE 's/.*Total: *([0-9]+), Errors: *([0-9]+), Failed: *([0-9]+), Skipped: *([0-9]+).*/\1 \2 \3 \4/p' /tmp/xunit-$$.log)
rm -f /tmp/xunit-$$.log
[ $status -ne 0 ] && [ $failed -eq 0 ] && failed=1
echo "$passed passed, $failed failed"
[ $status -eq 0 ] && [ $failed -eq 0 ]
