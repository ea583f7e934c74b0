#!/usr/bin/env bash
# Builds the two plug-ins, the stand-ins and the tests, then runs the tests under Mono
# (a display is needed for the forms: run under Xvfb or set DISPLAY).
set -uo pipefail
cd "$(dirname "$0")"
dotnet build UKIE.slnx -nologo -v q -clp:ErrorsOnly || exit 1
export MONO_IOMAP=all
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
mono "$runner" Tests/bin/Debug/net48/UKIE.Tests.dll -parallel none -noshadow "$@" | tee /tmp/ukie-tests.log
status=${PIPESTATUS[0]}
summary=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" /tmp/ukie-tests.log | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
[ -n "$summary" ] && [ "$status" -eq 0 ]
