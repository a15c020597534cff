#!/usr/bin/env bash
# Builds everything and runs all the tests under Xvfb and Mono; MONO_IOMAP=all lets the program's
# Windows paths (C:\PelviLor\...) stand.
set -eu
cd "$(dirname "$0")"
dotnet build tests/JalveTec.Tests/JalveTec.Tests.vbproj
MONO_IOMAP=all xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
  tests/JalveTec.Tests/bin/Debug/net48/JalveTec.Tests.dll
