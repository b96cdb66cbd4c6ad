#!/usr/bin/env bash
# Builds TalviNor, its stand-ins and its tests, then runs the tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/TalviNor.Tests.vbproj
gcc -shared -fPIC -o stubs/scanner/tiocm.so stubs/scanner/tiocm.c -ldl
timeout 900 xvfb-run -a env MONO_IOMAP=all LD_PRELOAD="$PWD/stubs/scanner/tiocm.so" \
  mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/TalviNor.Tests.dll -noshadow
