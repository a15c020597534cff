#!/usr/bin/env bash
# Builds everything, starts the stand-ins of stubs/ on a fresh database, runs all the tests under
# Xvfb and Mono (MONO_IOMAP=all lets the program's Windows paths stand), then stops the stand-ins.
set -eu
cd "$(dirname "$0")"
dotnet build tests/JalveTec.Tests/JalveTec.Tests.vbproj
export JALVETEC_STATE=$(mktemp -d)
trap 'stubs/services.sh stop; rm -rf "$JALVETEC_STATE"' EXIT
stubs/services.sh start
# The runner gets the test assembly alone: forms read their arguments from the command line.
MONO_IOMAP=all timeout 1200 xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
  tests/JalveTec.Tests/bin/Debug/net48/JalveTec.Tests.dll
