#!/usr/bin/env bash
# Builds the solution and runs every test assembly under Mono and Xvfb; ends with "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build APKit.sln -nologo -v quiet || exit 1
. ./servers.sh
# The runner is copied beside the tests, so the program's folder (App.Path) is theirs.
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/*.* tests/APKit.Tests/bin/Debug/net48/
runner=tests/APKit.Tests/bin/Debug/net48/xunit.console.exe
log=$(mktemp)
# -noappdomain: under Mono, unloading a test app domain can hang the runner.
MONO_IOMAP=all timeout 1200 xvfb-run -a mono "$runner" tests/APKit.Tests/bin/Debug/net48/APKit.Tests.dll tests/AxVSPrinter8Lib.Tests/bin/Debug/net48/AxVSPrinter8Lib.Tests.dll -parallel none -noappdomain 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
awk '/Total: +[0-9]+, Errors: +[0-9]+, Failed: +[0-9]+, Skipped: +[0-9]+/ {
       gsub(/,/, ""); for (i = 1; i <= NF; i++) { if ($i == "Total:") t += $(i+1); if ($i == "Errors:") e += $(i+1); if ($i == "Failed:") f += $(i+1); if ($i == "Skipped:") s += $(i+1) } }
     END { printf "%d passed, %d failed\n", t - e - f - s, e + f }' "$log"
rm -f "$log"
[ "$rc" = 0 ]
