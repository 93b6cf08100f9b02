#!/usr/bin/env bash
# Builds everything and runs the tests under Mono and a virtual display with a window manager.
set -eo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/SpamMover.Tests/SpamMover.Tests.vbproj -c Release -nologo -v q
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net462/xunit.console.exe
export MONO_IOMAP=all PATH="$PWD/stubs/browser:$PATH"
xvfb-run -a -s "-screen 0 1024x768x24" bash -c "openbox >/dev/null 2>&1 & sleep 1; mono '$runner' tests/SpamMover.Tests/bin/Release/net48/SpamMover.Tests.dll -noshadow -parallel none $*" | tee /tmp/spammover-tests.log
summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' /tmp/spammover-tests.log | tail -n 1)
read -r total errors failed skipped <<< "$(echo "$summary" | tr -dc '0-9 ' | tr -s ' ')"
echo "tests: $((total - errors - failed - skipped)) passed, $((errors + failed)) failed"
[ -n "$summary" ] && [ "$((errors + failed))" -eq 0 ]
