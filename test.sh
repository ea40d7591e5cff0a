#!/usr/bin/env bash
# Builds the solution and runs the Visual Basic xunit tests under Mono and Xvfb.
# Last line: "N passed, N failed".
set -u
cd "$(dirname "$0")"
need=""
command -v mono >/dev/null || need="$need mono-devel"
[ -d /usr/lib/mono/gac/System.Windows.Forms ] || need="$need libmono-system-windows-forms4.0-cil"
command -v xvfb-run >/dev/null || need="$need xvfb"
command -v xauth >/dev/null || need="$need xauth"
if [ -n "$need" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null || { echo "install of$need failed"; exit 1; }
fi
export MONO_IOMAP=all
dotnet build VScodePrint.sln -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
xml=$(mktemp)
xvfb-run -a mono "$runner" tests/bin/Debug/VScodePrint.Tests.dll -noshadow -parallel none -xml "$xml"
rc=$?
total=$(grep -o 'total="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
failed=$(grep -o 'failed="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
errors=$(grep -o 'errors="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
passed=$(grep -o 'passed="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
rm -f "$xml"
failed=$(( ${failed:-0} + ${errors:-0} ))
[ -z "${total:-}" ] && { passed=0; failed=1; }
echo "${passed:-0} passed, ${failed} failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ]
