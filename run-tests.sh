#!/bin/bash
# Builds the solution and runs every test assembly with xunit's console runner under Mono.
# Needs the setup of README.md: a display (DISPLAY), MONO_IOMAP=all, and the update server's setup.
set -u
cd "$(dirname "$0")"
dotnet build RxConnect.sln -nologo -v q || exit 1
# stubs/ gives taskkill; the programs' shared folder (ApplicationData) is a new one for each run.
export PATH="$PWD/stubs:$PATH" XDG_CONFIG_HOME="$(mktemp -d)"
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0 failed=0
for tests in 001_RxConnect/tests/bin/Debug/net48/RxConnect.Tests.dll \
             002_LanbeVik/tests/bin/Debug/net48/LanbeVik.Tests.dll \
             003_LorvaLin/tests/bin/Debug/net48/rxconnectupdater.Tests.dll; do
    (cd "$(dirname "$tests")" && mono "$runner" "$(basename "$tests")" -parallel none) | tee /tmp/xunit-$$.out
    read -r total errors failures < <(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' /tmp/xunit-$$.out)
    if [ -z "${total:-}" ]; then
        failed=$((failed + 1))  # the runner ended without a summary
    else
        passed=$((passed + total - failures))
        failed=$((failed + errors + failures))
    fi
done
rm -f /tmp/xunit-$$.out
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
