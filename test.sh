#!/usr/bin/env bash
# Builds the library, its tests and the example, then runs the tests under Mono and Xvfb.
# On a machine without Mono or Xvfb it installs them first (Debian packages, as root).
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb
fi
dotnet build tests/FlickGrid.Tests.vbproj
dotnet build example/FlickGridExample.vbproj
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
xvfb-run -a mono "$runner" tests/bin/Debug/net48/FlickGrid.Tests.dll
