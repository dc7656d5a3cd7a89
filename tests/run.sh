#!/usr/bin/env bash
# Builds both parts and the tests, starts the stand-in printer and runs every test under Mono
# on a virtual display.
set -e
cd "$(dirname "$0")"
dotnet build EditorTests.vbproj -nologo -v q
bash ../stubs/pdf-printer.sh
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
log=$(mktemp)
status=0
xvfb-run -a -s "-screen 0 1280x1024x24" env MONO_IOMAP=all \
    mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    bin/Debug/net48/EditorTests.dll -parallel none -noshadow > "$log" 2>&1 || status=$?
grep -v '^SendMessage (' "$log"
read -r total errors failed skipped < <(grep -oE '(Total|Errors|Failed|Skipped): [0-9]+' "$log" | awk '{ printf "%s ", $2 } END { print "" }')
echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed, ${skipped:-0} skipped"
exit $status
