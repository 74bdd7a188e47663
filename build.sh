#!/usr/bin/env bash
# Builds every part, the stand-ins and the tests, then runs each test project under Mono inside
# xvfb-run, and prints the totals as "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export NTLM_USER_FILE="$PWD/stubs/ntlm-user"
status=0
for proj in stubs/*/*.vbproj */src/*.vbproj tests/*/*.vbproj; do
    [ -f "$proj" ] || continue
    dotnet build -nologo -v q "$proj" || exit 1
done
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0
for dll in tests/*/bin/*.Tests.dll; do
    [ -f "$dll" ] || continue
    # -noreset: Xvfb would otherwise reset when its last client leaves, refusing the next program that starts then
    out=$(xvfb-run -a -s "-screen 0 1280x1024x8 -noreset" mono "$runner" "$dll" -noshadow -parallel none 2>&1); rc=$?
    echo "$out"
    [ $rc -eq 0 ] || status=1
    line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -1)
    num() { echo "$line" | grep -oE "$1: [0-9]+" | grep -oE '[0-9]+' || echo 1; }
    passed=$(( passed + $(num Total) - $(num Failed) - $(num Skipped) ))
    failed=$(( failed + $(num Failed) + $(num Errors) ))
done
echo "$passed passed, $failed failed"
exit $status
