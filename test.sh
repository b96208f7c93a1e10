#!/usr/bin/env bash
# Builds every part and runs every test; ends with 'N passed, N failed'.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
log=$(mktemp)
trap 'rm -f "$log"' EXIT
status=0
run() { "$@" 2>&1 | tee -a "$log" || { status=1; echo "FAILED: $*"; }; }

# --- 003_PelveDex ---
run dotnet test 003_PelveDex/tests/PelveDex.Tests.csproj
run dotnet run --project 003_PelveDex/example

# --- 001_StockChart ---
run dotnet build 001_StockChart/StockChart.csproj

# --- 002_TaldeDex ---
# The add-in keeps $TaldeDex.ini in its base directory: the tests run from a scratch copy of their output.
run dotnet build 002_TaldeDex/tests/Tests.vbproj -c Release
taldedex=$(mktemp -d)
cp -r 002_TaldeDex/tests/bin/Release/net48/. "$taldedex"
run env HOME="$taldedex" xvfb-run -a mono "$taldedex/xunit.console.exe" "$taldedex/TaldeDex.Tests.dll" -noappdomain
rm -rf "$taldedex"

# --- summary: dotnet test's and xunit.console's closing lines ---
read -r passed failed < <({
  sed -nE 's/.*Failed: +([0-9]+), Passed: +([0-9]+).*/\2 \1/p' "$log"
  sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/p' "$log" |
    awk '{print $1-$2-$3-$4, $2+$3}'
} | awk '{p+=$1; f+=$2} END {print p+0, f+0}')
[ "$status" = 0 ] || failed=$((failed > 0 ? failed : 1))
echo "$passed passed, $failed failed"
exit $status
