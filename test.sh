#!/usr/bin/env bash
# Builds both programs and their tests, then runs every test with the xunit console runner under
# Mono and Xvfb, one at a time (the forms share one display and one message loop).
set -euo pipefail
cd "$(dirname "$0")"
vb=001_WindowsApplication2/tests
cs=002_SIDSTAR/tests
dotnet build -nologo -v q "$vb/WindowsApplication2.Tests.vbproj"
dotnet build -nologo -v q "$cs/SIDSTAR.Tests.csproj"
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
MONO_IOMAP=all xvfb-run -a mono "$runner" "$vb/bin/Debug/net48/WindowsApplication2.Tests.dll" \
  "$cs/bin/Debug/net48/SIDSTAR.Tests.dll" -parallel none
