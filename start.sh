#!/usr/bin/env bash
# Builds what is missing and starts the add-in in the host stand-in: ./start.sh [SOLUTION.sln]
# (default: the sample solution in stubs/VisualStudio/Sample). Runs under xvfb-run -a when DISPLAY is unset.
set -eu
args=()
[ $# -gt 0 ] && args=("$(realpath "$1")")
cd "$(dirname "$0")"
dotnet build VScodePrint.sln -nologo -v q
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a mono stubs/VisualStudio/bin/Debug/VsHost.exe "${args[@]}"
fi
exec mono stubs/VisualStudio/bin/Debug/VsHost.exe "${args[@]}"
