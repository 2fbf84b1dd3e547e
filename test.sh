#!/usr/bin/env bash
# Builds everything (add-in, host stand-in, user32 stand-in, tests) and runs the tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build uStnQCInspector.sln
export MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/src/bin/Debug/net48"
xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/uStnQCInspector.Tests/bin/Debug/net48/uStnQCInspector.Tests.dll -parallel none -noshadow -noappdomain
