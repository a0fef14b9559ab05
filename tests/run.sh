#!/usr/bin/env bash
# Builds the solution and runs the tests under Mono (Windows Forms under Xvfb).
# Prints the plain line "N passed, N failed"; exits non-zero on a failed build or test.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build Multicorp.sln -c Release -nologo -v q || exit 1
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
export MONO_IOMAP=all
out=$(mktemp)
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" bin/Release/Tests.dll -noshadow -parallel none "$@" | tee "$out"
rc=${PIPESTATUS[0]}
line=$(grep -aE "Total: [0-9]+" "$out" | tail -1)
total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
failed=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
errors=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
failed=$((${failed:-0} + ${errors:-0}))
echo "$(( ${total:-0} - failed - ${skipped:-0} )) passed, ${failed} failed"
[ -n "$line" ] && [ "$rc" -eq 0 ] && [ "$failed" -eq 0 ]
